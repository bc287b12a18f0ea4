' Drives a multi-page wizard that gathers an annuity account's settings into myObject, handling
' one step per call. The form-level NextStep picks either a SETUPPAGE step or a PROCESSRESPONSE
' step. A setup step clears Panel1, adds a prompt label, fills DataEntryFieldDefArray with field
' definitions and lays them out. A response step reacts to DataEntryActionCode: it validates with
' TestDataEntered, copies field values back into myObject in the index order the page was built
' with, then waits again, moves pages by returning RECURSIVE with a new NextStep, or returns
' FINISHED or CANCELLED. Normal annuities pass through pages 1, 2, 3 and optionally 4, while
' variable annuities skip page 2.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns WAITFORBUTTON after building a page or rejecting input, RECURSIVE after pointing
    ''' NextStep at another page, CANCELLED on Cancel and FINISHED once the last accepted page is
    ''' stored. Locals, including the index counter i, start fresh on every call. Everything carried
    ''' from one step to the next therefore lives in NextStep, DataEntryFieldDefArray and myObject.
    ''' </summary>
    Private Function DataEntryForAnnuity() As DataEntryAction

        '----------------------------------------------------------------------------------------
        ' Name:     DataEntryForAnnuity()
        '
        ' Abstract: Entry point to collect data for an annuity account
        '
        ' Calls to:
        '   Public routines
        '       ModuleDataEntryRoutines.RemoveDataEntryControls()
        '       ModuleDataEntryRoutines.CreateLabel()
        '       ModuleDataEntryRoutines.CreatePanel2()
        '       ModuleDataEntryRoutines.LayOutControls()
        '       ModuleDataEntryRoutines.TestDataEntered()
        '
        ' Inputs:  DataEntryActionCode & NextStep
        '
        ' Outputs: DataEntryAction upon return from this or any called subroutine
        '
        '----------------------------------------------------------------------------------------

        Dim i As Integer, LabelHeight As Integer
        Dim PromptHeight As Integer, ControlY As Integer
        Dim DefaultLabel As String
        Dim ProcessThisEntry As Boolean

        ' Each call runs exactly one branch chosen by NextStep. Every setup branch ends by
        ' pointing NextStep at its own response branch: SETUPPAGE1 leads to PROCESSRESPONSE1, and
        ' so on up to 4.
        Select Case NextStep

            ' Page 1 collects the title, owner, joint owner, the variable-annuity flag and the
            ' description.
            Case DataEntryStep.SETUPPAGE1
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpAnnuities1
                Me.Text = "Forecaster Data Entry - Annuity Data"
                ' An empty title marks a new account. The -1 values are the unset markers that
                ' page 4 tests for: SpecificFedTaxRateForThisAccount = -1, for example, shows as
                ' an empty box rather than a percentage. SingleLifeAnnuityPolicy starts True, so
                ' page 2's first option button receives the initial value "True".
                If Len(myObject.Title) = 0 Then
                    InitialEmptyForm = True
                    myObject.SingleLifeAnnuityPolicy = True
                    myObject.SpecificROIForThisAccount = -1
                    myObject.SpecificSDForThisAccountROI = -1
                    myObject.SpecificFedTaxRateForThisAccount = -1
                    myObject.SpecificStateTaxRateForThisAccount = -1

                Else
                    InitialEmptyForm = False
                End If
                ' Clears whatever page was shown before from Panel1, before this page's prompt and
                ' fields are created.
                RemoveDataEntryControls(Panel1)

                LabelHeight = 20
                DefaultLabel = "Enter information about an annuity account of the retirement plan."
                DefaultLabel = DefaultLabel & vbCrLf
                ' LabelHeight holds 20 for the prompt label and is reassigned 7 before it is
                ' passed to LayOutControls. The two uses must not be merged. Panel2 is created
                ' from Panel1 and the prompt label, and the fields go into Panel2.
                LabelPrompt = CreateLabel(Panel1, DefaultLabel, LabelHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                PromptHeight = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                '
                'Setup data entry array
                LabelHeight = 7
                ' Allocates 51 slots (indices 0 to 50), and the ReDim Preserve after the last
                ' field trims the array, so its upper bound equals the last index filled.
                ' Positions matter because PROCESSRESPONSE1 reads the values back by the same
                ' indices.
                ReDim DataEntryFieldDefArray(50)
                '
                i = 0
                ' Only the first field is given FieldHasFocus. The other entries keep the default
                ' the ReDim gave them.
                DataEntryFieldDefArray(i).FieldHasFocus = True
                DataEntryFieldDefArray(i).FieldLabel = "Annuity's Title:"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.Title
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_Text
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_Title
                '
                i = i + 1
                DataEntryFieldDefArray(i).FieldLabel = "Owner:"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.InitialOwner
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_Combo
                DataEntryFieldDefArray(i).FieldFillListOption = DataEntryFillListOption.fill_names_without_thirdparty
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_owner_class_annuity
                '
                i = i + 1
                DataEntryFieldDefArray(i).FieldLabel = "Joint Owner:"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.InitialJointOwner
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_Combo
                DataEntryFieldDefArray(i).FieldFillListOption = DataEntryFillListOption.fill_names_without_thirdparty
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_joint_owner_annuity

                i = i + 1
                ' Entries 3 and 5 are dentry_Notused placeholders with etest_junk that sit between
                ' the real fields. PROCESSRESPONSE1 steps over them with its extra increments.
                ' Adding or removing one shifts every index read back after it.
                DataEntryFieldDefArray(i).FieldAsInteger = 1
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_Notused
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_junk

                i = i + 1
                DataEntryFieldDefArray(i).FieldLabel = "This Is A Variable Annuity:"
                ' The checkbox receives "1" only when VariableAnnuity is already True. Otherwise
                ' its initial value is not assigned.
                If myObject.VariableAnnuity Then
                    DataEntryFieldDefArray(i).FieldInitialValue = "1"
                End If
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_ChkBox
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_Retirement

                i = i + 1
                DataEntryFieldDefArray(i).FieldAsInteger = 1
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_Notused
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_junk
                '
                i = i + 1
                DataEntryFieldDefArray(i).FieldLabel = "Description:"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_RichTextbox
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_Description_Annuities
                '
                ReDim Preserve DataEntryFieldDefArray(i)
                ' After the trim the array holds indices 0 to 6: title, owner, joint owner,
                ' placeholder, variable flag, placeholder and description.
                ControlY = LayOutControls(Panel2, LabelHeight, DataEntryFieldDefArray)

                ' Back is disabled on the first page, and PROCESSRESPONSE1 has no BACKBUTTON case
                ' to match. Finish is also disabled, so the ways out of this page are More and
                ' Cancel.
                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                '
                ' Set up to process response of page completion
                NextStep = DataEntryStep.PROCESSRESPONSE1
                ' With NextStep now PROCESSRESPONSE1, the next call treats DataEntryActionCode as
                ' the response to this page.
                DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON

            ' Handles page 1's response. UNAVAILABLE, RECURSIVE and unlisted codes change neither
            ' NextStep nor the return value.
            Case DataEntryStep.PROCESSRESPONSE1

                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON
                        ' Cancel returns CANCELLED, and nothing from this page is stored.
                        DataEntryForAnnuity = DataEntryAction.CANCELLED

                    Case DataEntryAction.UNAVAILABLE

                    Case DataEntryAction.RECURSIVE

                    Case DataEntryAction.MOREEDITSNEEDED
                        '
                        ' More button pushed for more information
                        ' Test data entered on the page is appropriate
                        ProcessThisEntry = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        ' On failed validation NextStep points back at this same response step.
                        ' The page's controls stay in place, and the next button press is checked
                        ' again.
                        If Not ProcessThisEntry Then

                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON
                            Exit Function

                        Else
                            ' Reads the fields in the order SETUPPAGE1 defined them. Owner and
                            ' JointOwner are set equal to their Initial counterparts, so an edit
                            ' here overwrites both.
                            i = 0
                            myObject.Title = DataEntryFieldDefArray(i).FieldAsString
                            i = i + 1
                            myObject.InitialOwner = DataEntryFieldDefArray(i).FieldAsString
                            myObject.Owner = myObject.InitialOwner
                            i = i + 1
                            myObject.InitialJointOwner = DataEntryFieldDefArray(i).FieldAsString
                            myObject.JointOwner = myObject.InitialJointOwner

                            ' Index 3 is the first placeholder, so the variable flag is read from
                            ' index 4.
                            i = i + 1  ' Skip zero length item
                            i = i + 1
                            ' When the variable flag differs from the stored value, the
                            ' type-specific values are reset to -1 and the policy choice returns
                            ' to single life only. Pages 2 and 3 show amounts only when they are
                            ' above zero, so the reset leaves those fields blank. Example: an
                            ' account stored as a normal annuity with StartingContributionValue
                            ' 50000, once switched to variable, opens page 3 with an empty
                            ' contributions box.
                            If myObject.VariableAnnuity <> DataEntryFieldDefArray(i).FieldAsBoolean Then
                                ' Reset parameters if the variable type has changed
                                myObject.VariableAnnuity = DataEntryFieldDefArray(i).FieldAsBoolean
                                ' Set initial default values if the annuity type is switched after initial definition
                                myObject.StartingValue = -1
                                myObject.StartingContributionValue = -1
                                myObject.AnnuityCommencementYear = -1
                                myObject.AnnuitizationInterestRate = -1
                                myObject.SingleLifeAnnuityPolicy = True
                                myObject.TermCertainAnnuityPolicy = False
                                myObject.ContingentAnnuitantPolicy = False
                                myObject.SingleLifeAnnuityAmount = -1
                                myObject.TermCertainPeriod = -1
                                myObject.TermCertainAmount = -1
                                myObject.ContingentAnnuitantLifeAnnuityAmount = -1
                                myObject.ContingentBeneficiaryPercentage = -1
                            End If
                            ' NormalAnnuity is kept as the inverse of VariableAnnuity whether or
                            ' not the flag changed.
                            myObject.NormalAnnuity = Not myObject.VariableAnnuity
                            i = i + 1 'Skip zero length item
                            i = i + 1
                            ' Index 5 is the second placeholder, so the description comes from
                            ' index 6.
                            myObject.Description = DataEntryFieldDefArray(i).FieldAsString

                            ' Runs only after the page values are already stored in myObject, and
                            ' only when a joint owner is given. Owner "Third Party" with an empty
                            ' joint owner passes. Any joint owner together with owner "Third
                            ' Party", or a joint owner named "Third Party", shows the message and
                            ' keeps the page waiting.
                            If Len(myObject.InitialJointOwner) > 0 AndAlso
                            (myObject.InitialOwner = "Third Party" OrElse myObject.InitialJointOwner = "Third Party") Then
                                ShowMsgBox("Joint owners must be persons, not a third party.", MsgBoxStyle.Exclamation, _
                                           "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON
                                Exit Function
                            Else
                                ' The enclosing case already limits DataEntryActionCode to
                                ' MOREEDITSNEEDED, so that arm is the one that runs.
                                Select Case DataEntryActionCode
                                    Case DataEntryAction.UNAVAILABLE

                                    Case DataEntryAction.MOREEDITSNEEDED
                                        ' Variable annuities bypass page 2 and go straight to the
                                        ' variable version of page 3. Normal annuities continue to
                                        ' page 2.
                                        If myObject.VariableAnnuity Then
                                            NextStep = DataEntryStep.SETUPPAGE3
                                        Else
                                            NextStep = DataEntryStep.SETUPPAGE2
                                        End If
                                        DataEntryForAnnuity = DataEntryAction.RECURSIVE
                                        Exit Function

                                    Case Else

                                End Select
                            End If
                        End If

                    Case Else

                End Select

            ' Page 2 asks for the income option as three option buttons, plus the purchase cost
            ' and the commencement year. The shown routing reaches it only for normal annuities.
            Case DataEntryStep.SETUPPAGE2
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpAnnuities2
                '
                ' Collect information about the annuity income option
                '
                RemoveDataEntryControls(Panel1)

                LabelHeight = 20
                DefaultLabel = "Enter more information about annuity account """ & myObject.Title & """."
                DefaultLabel = DefaultLabel & vbCrLf & vbCrLf
                DefaultLabel = DefaultLabel & "Please indicate below the annuity income option that you selected."
                DefaultLabel = DefaultLabel & vbCrLf
                LabelPrompt = CreateLabel(Panel1, DefaultLabel, LabelHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                PromptHeight = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                '
                'Setup data entry array
                LabelHeight = 7
                ReDim DataEntryFieldDefArray(50)
                '
                i = 0
                DataEntryFieldDefArray(i).FieldLabel = "Single Life Annuity Policy:"
                ' CStr of a Boolean yields "True" or "False", which becomes the option button's
                ' initial value. After a page-1 reset, only the single-life button starts as
                ' "True".
                DataEntryFieldDefArray(i).FieldInitialValue = CStr(myObject.SingleLifeAnnuityPolicy)
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_OptionButton
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_AnnuityPolicyType
                '
                i = i + 1
                DataEntryFieldDefArray(i).FieldLabel = "Term Certain Annuity Policy:"
                DataEntryFieldDefArray(i).FieldInitialValue = CStr(myObject.TermCertainAnnuityPolicy)
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_OptionButton
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_AnnuityPolicyType
                '
                i = i + 1
                DataEntryFieldDefArray(i).FieldLabel = "Contingent Annuitant Policy:"
                DataEntryFieldDefArray(i).FieldInitialValue = CStr(myObject.ContingentAnnuitantPolicy)
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_OptionButton
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_AnnuityPolicyType
                '
                i = i + 1
                DataEntryFieldDefArray(i).FieldLabel = "Purchase Cost Of Annuity:"
                ' Amounts and years of zero or less, including the -1 marker, leave the field
                ' blank instead of being displayed.
                If myObject.StartingContributionValue > 0 Then
                    DataEntryFieldDefArray(i).FieldInitialValue = FormatDollars(myObject.StartingContributionValue, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_NumericText
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_SingleLifeAnnuityAmount
                '
                i = i + 1
                DataEntryFieldDefArray(i).FieldLabel = "Annuity Commencement Year:"
                If myObject.AnnuityCommencementYear > 0 Then
                    DataEntryFieldDefArray(i).FieldInitialValue = CStr(myObject.AnnuityCommencementYear)
                End If
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_NumericText
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_annuity_commencement_year
                '
                ReDim Preserve DataEntryFieldDefArray(i)
                ' After the trim the array holds indices 0 to 4: three policy options, the
                ' purchase cost and the commencement year.
                ControlY = LayOutControls(Panel2, LabelHeight, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                ' Back is enabled from this page onward, and PROCESSRESPONSE2 sends it to page 1.
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                '
                ' Set up to process response of page completion
                NextStep = DataEntryStep.PROCESSRESPONSE2
                DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON

            ' Handles page 2's response. Back returns to page 1 without storing this page, while
            ' More validates and stores the page before moving on.
            Case DataEntryStep.PROCESSRESPONSE2

                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON
                        DataEntryForAnnuity = DataEntryAction.CANCELLED

                    Case DataEntryAction.UNAVAILABLE

                    Case DataEntryAction.BACKBUTTON
                        NextStep = DataEntryStep.SETUPPAGE1
                        DataEntryForAnnuity = DataEntryAction.RECURSIVE

                    Case DataEntryAction.MOREEDITSNEEDED
                        '
                        ' More button pushed for more information
                        '
                        ' Test data entered on the page is appropriate
                        ProcessThisEntry = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not ProcessThisEntry Then

                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON
                            Exit Function

                        Else
                            '
                            ' Single life annuity/term certain annuity/contigent policy
                            i = 0
                            ' Each option button's FieldAsBoolean goes into its own flag. Pages 3
                            ' later take the first True flag in the order single life, term
                            ' certain, contingent.
                            myObject.SingleLifeAnnuityPolicy = DataEntryFieldDefArray(i).FieldAsBoolean
                            i = i + 1
                            myObject.TermCertainAnnuityPolicy = DataEntryFieldDefArray(i).FieldAsBoolean
                            i = i + 1
                            myObject.ContingentAnnuitantPolicy = DataEntryFieldDefArray(i).FieldAsBoolean
                            i = i + 1
                            ' The purchase cost is stored in StartingContributionValue, the same
                            ' property the variable version of page 3 labels as contributions. The
                            ' commencement year likewise shares AnnuityCommencementYear with that
                            ' page.
                            myObject.StartingContributionValue = DataEntryFieldDefArray(i).FieldAsCurrency
                            i = i + 1
                            myObject.AnnuityCommencementYear = DataEntryFieldDefArray(i).FieldAsInteger
                            ' Once validation passes, the move to page 3 has no further checks.
                            NextStep = DataEntryStep.SETUPPAGE3
                            DataEntryForAnnuity = DataEntryAction.RECURSIVE
                        End If

                    Case Else

                End Select

            ' Page 3's fields depend on the annuity type, so both the help text and the field list
            ' are chosen from VariableAnnuity and the policy flags.
            Case DataEntryStep.SETUPPAGE3

                If myObject.VariableAnnuity Then
                    DataEntryRichTextBox.Rtf = My.Resources.MyResources.helpannuitiesvariables3
                Else
                    DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpAnnuities3
                End If
                RemoveDataEntryControls(Panel1)

                LabelHeight = 20
                DefaultLabel = "Enter more information about annuity account """ & myObject.Title & """."
                DefaultLabel = DefaultLabel & vbCrLf & vbCrLf
                DefaultLabel = DefaultLabel & "Please indicate below the details about the annuity income option that you selected."
                DefaultLabel = DefaultLabel & vbCrLf
                LabelPrompt = CreateLabel(Panel1, DefaultLabel, LabelHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                PromptHeight = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                '
                'Setup data entry array
                LabelHeight = 7
                ReDim DataEntryFieldDefArray(50)

                ' Select Case True pattern: each Case compares True with a Boolean property, and
                ' the first property that is True picks the branch. VariableAnnuity is tested
                ' first and wins even if a policy flag is also True. Example: with VariableAnnuity
                ' False and TermCertainAnnuityPolicy True, the first two cases are skipped and the
                ' two term-certain fields are built. If no listed flag is True, no field is
                ' defined and i stays 0.
                ProcessThisEntry = True
                Select Case ProcessThisEntry
                    ' Variable annuity gets four fields at indices 0 to 3: total value,
                    ' contributions, optional commencement year and annuitization rate.
                    ' PROCESSRESPONSE3 reads them back in this same order.
                    Case myObject.VariableAnnuity
                        '
                        ' Variable annuity inputs
                        '
                        i = 0
                        DataEntryFieldDefArray(i).FieldHasFocus = True
                        DataEntryFieldDefArray(i).FieldLabel = "Starting Total Value Of Account:"
                        If myObject.StartingValue > 0 Then
                            DataEntryFieldDefArray(i).FieldInitialValue = FormatDollars(myObject.StartingValue, "###,###,###,##0")
                        End If
                        DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_NumericText
                        DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_InstantAmount
                        '
                        i = i + 1
                        DataEntryFieldDefArray(i).FieldLabel = "Starting Value Of Your Contributions:"
                        If myObject.StartingContributionValue > 0 Then
                            DataEntryFieldDefArray(i).FieldInitialValue = FormatDollars(myObject.StartingContributionValue, "###,###,###,##0")
                        End If
                        DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_NumericText
                        DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_InstantAmount
                        '
                        i = i + 1
                        DataEntryFieldDefArray(i).FieldLabel = "Annuity Commencement Year (If Any):"
                        If myObject.AnnuityCommencementYear > 0 Then
                            DataEntryFieldDefArray(i).FieldInitialValue = CStr(myObject.AnnuityCommencementYear)
                        End If
                        DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_NumericText
                        DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_Year
                        '
                        i = i + 1
                        DataEntryFieldDefArray(i).FieldLabel = "Assumed Annuitization Interest Rate:"
                        ' The rate is formatted with FormatPercent only when it is above zero, so
                        ' the -1 marker leaves the box empty.
                        If myObject.AnnuitizationInterestRate > 0 Then
                            DataEntryFieldDefArray(i).FieldInitialValue = FormatPercent(myObject.AnnuitizationInterestRate)
                        End If
                        DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_PercentText
                        DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_Percentage_Not_Required

                    ' Single life gets one amount field at index 0.
                    Case myObject.SingleLifeAnnuityPolicy
                        '
                        ' Normal annuity inputs
                        '
                        ' Amount
                        '
                        i = 0
                        DataEntryFieldDefArray(i).FieldHasFocus = True
                        DataEntryFieldDefArray(i).FieldLabel = "Single Life Annuity Amount:"
                        If myObject.SingleLifeAnnuityAmount > 0 Then
                            DataEntryFieldDefArray(i).FieldInitialValue = FormatDollars(myObject.SingleLifeAnnuityAmount, "###,###,###,##0")
                        End If
                        DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_NumericText
                        DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_SingleLifeAnnuityAmount

                    ' Term certain gets the period at index 0 and the amount at index 1.
                    Case myObject.TermCertainAnnuityPolicy
                        i = 0
                        DataEntryFieldDefArray(i).FieldHasFocus = True
                        DataEntryFieldDefArray(i).FieldLabel = "Term Certain Period:"
                        If myObject.TermCertainPeriod > 0 Then
                            DataEntryFieldDefArray(i).FieldInitialValue = Format(myObject.TermCertainPeriod)
                        End If
                        DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_NumericText
                        DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_TermCertainPeriod

                        i = i + 1
                        DataEntryFieldDefArray(i).FieldLabel = "Term Certain Annuity Amount:"
                        If myObject.TermCertainAmount > 0 Then
                            DataEntryFieldDefArray(i).FieldInitialValue = FormatDollars(myObject.TermCertainAmount, "###,###,###,##0")
                        End If
                        DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_NumericText
                        DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_SingleLifeAnnuityAmount

                    ' Contingent annuitant gets the life annuity amount at index 0 and the
                    ' beneficiary percentage at index 1.
                    Case myObject.ContingentAnnuitantPolicy
                        '
                        ' Contigent policy
                        i = 0
                        DataEntryFieldDefArray(i).FieldHasFocus = True
                        DataEntryFieldDefArray(i).FieldLabel = "Contingent Policy Life Annuity Amount:"
                        If myObject.ContingentAnnuitantLifeAnnuityAmount > 0 Then
                            DataEntryFieldDefArray(i).FieldInitialValue = FormatDollars(myObject.ContingentAnnuitantLifeAnnuityAmount, "###,###,###,##0")

                        End If
                        DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_NumericText
                        DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_SingleLifeAnnuityAmount
                        '
                        i = i + 1
                        DataEntryFieldDefArray(i).FieldLabel = "Contingent Beneficiary Percentage:"
                        ' The percentage is explicitly blanked when it is zero or less.
                        If myObject.ContingentBeneficiaryPercentage > 0 Then
                            DataEntryFieldDefArray(i).FieldInitialValue = FormatPercent(myObject.ContingentBeneficiaryPercentage)
                        Else
                            DataEntryFieldDefArray(i).FieldInitialValue = ""
                        End If
                        DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_PercentText
                        DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_ContingentBeneficiaryPercentage
                End Select

                ' Trims the array to the chosen branch. The upper bound becomes 3 for variable, 0
                ' for single life, and 1 for term certain or contingent.
                ReDim Preserve DataEntryFieldDefArray(i)
                ControlY = LayOutControls(Panel2, LabelHeight, DataEntryFieldDefArray)

                ' Finish is enabled from page 3 onward, which makes page 4 optional. Finish here
                ' ends the wizard and More leads to page 4.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                '
                ' Set up to process response of page completion
                NextStep = DataEntryStep.PROCESSRESPONSE3
                DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON

            ' Handles page 3's response.
            Case DataEntryStep.PROCESSRESPONSE3

                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON
                        DataEntryForAnnuity = DataEntryAction.CANCELLED

                    Case DataEntryAction.UNAVAILABLE

                    Case DataEntryAction.BACKBUTTON
                        ' Back mirrors the forward route: variable annuities came from page 1 and
                        ' normal annuities from page 2.
                        If myObject.VariableAnnuity Then
                            NextStep = DataEntryStep.SETUPPAGE1
                        Else
                            NextStep = DataEntryStep.SETUPPAGE2
                        End If
                        DataEntryForAnnuity = DataEntryAction.RECURSIVE

                    ' Finish and More share validation and storing. Only the final Select Case on
                    ' DataEntryActionCode decides between FINISHED and page 4.
                    Case DataEntryAction.FINISHBUTTON, DataEntryAction.MOREEDITSNEEDED
                        '
                        ' Finish or More button pushed
                        '
                        ' Test data entered on the page is appropriate
                        ProcessThisEntry = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not ProcessThisEntry Then
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If
                        ' Uses the same True-matching order as SETUPPAGE3, so the branch that
                        ' reads values lines up with the field list that was laid out.
                        Dim ProcessAnnuityTypeHere As Boolean = True
                        Select Case ProcessAnnuityTypeHere
                            Case myObject.VariableAnnuity
                                i = 0
                                myObject.StartingValue = DataEntryFieldDefArray(i).FieldAsCurrency
                                i = i + 1
                                myObject.StartingContributionValue = DataEntryFieldDefArray(i).FieldAsCurrency
                                i = i + 1
                                ' CShort narrows the integer year, and CDec converts the Single
                                ' rate to Decimal for storage.
                                myObject.AnnuityCommencementYear = CShort(DataEntryFieldDefArray(i).FieldAsInteger)
                                i = i + 1
                                myObject.AnnuitizationInterestRate = CDec(DataEntryFieldDefArray(i).FieldAsSingle)
                                ' A commencement year above zero paired with a rate of zero or
                                ' less shows the message and keeps the page waiting. The other
                                ' page-3 values are already stored by then. A year of zero or less
                                ' passes with any rate.
                                If myObject.AnnuityCommencementYear > 0 AndAlso myObject.AnnuitizationInterestRate <= 0 Then
                                    ShowMsgBox("You have specified that your variable annuity is annuitized in " & Format(myObject.AnnuityCommencementYear) & ", but you have mistakenly not specified the interest rate for Forecaster to use when calculating the annuity payments. Please specify the assumed interest rate to use.", _
                                               MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                    NextStep = DataEntryStep.PROCESSRESPONSE3
                                    DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON
                                    Exit Function
                                End If
                            Case myObject.SingleLifeAnnuityPolicy
                                i = 0
                                ' Single life reads only index 0. The term-certain and contingent
                                ' values keep whatever they held before.
                                myObject.SingleLifeAnnuityAmount = DataEntryFieldDefArray(i).FieldAsCurrency
                            Case myObject.TermCertainAnnuityPolicy
                                i = 0
                                myObject.TermCertainPeriod = CShort(DataEntryFieldDefArray(i).FieldAsInteger)
                                i = i + 1
                                myObject.TermCertainAmount = DataEntryFieldDefArray(i).FieldAsCurrency
                            Case myObject.ContingentAnnuitantPolicy
                                i = 0
                                myObject.ContingentAnnuitantLifeAnnuityAmount = DataEntryFieldDefArray(i).FieldAsCurrency
                                i = i + 1
                                myObject.ContingentBeneficiaryPercentage = CDec(DataEntryFieldDefArray(i).FieldAsSingle)
                        End Select

                        ' After storing, Finish returns FINISHED, and More points NextStep at page
                        ' 4 and returns RECURSIVE.
                        Select Case DataEntryActionCode
                            Case DataEntryAction.UNAVAILABLE

                            Case DataEntryAction.RECURSIVE

                            Case DataEntryAction.FINISHBUTTON
                                DataEntryForAnnuity = DataEntryAction.FINISHED

                            Case DataEntryAction.MOREEDITSNEEDED
                                NextStep = DataEntryStep.SETUPPAGE4
                                DataEntryForAnnuity = DataEntryAction.RECURSIVE

                        End Select
                End Select

            ' Page 4 holds optional per-account overrides. Variable annuities get an earnings rate
            ' and a standard deviation ahead of the two tax rates. Normal annuities get only the
            ' tax rates, so the field indices differ by type.
            Case DataEntryStep.SETUPPAGE4
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpAnnuities4
                RemoveDataEntryControls(Panel1)

                LabelHeight = 20
                DefaultLabel = "Enter more information about annuity account """ & myObject.Title & """."
                ' The paragraphs about earnings rate and deviation are added only for variable
                ' annuities, matching the extra fields below.
                If myObject.VariableAnnuity Then
                    DefaultLabel = DefaultLabel & vbCrLf & vbCrLf
                    DefaultLabel = DefaultLabel & "You will be asked to estimate the yearly earnings percentage rate and standard deviation for all your investment accounts. These are the plan's global values that will be applied to each account, unless you indicate differently here."
                    DefaultLabel = DefaultLabel & vbCrLf & vbCrLf
                    DefaultLabel = DefaultLabel & "If the earnings rate in this annuity account is different than the global earnings rate, indicate this specific rate below."
                    DefaultLabel = DefaultLabel & " If the standard deviation of this earnings rate is different than the global value, indicate this specific value below."
                End If
                DefaultLabel = DefaultLabel & vbCrLf & vbCrLf
                DefaultLabel = DefaultLabel & "You will be asked to estimate the effective income tax rate for all your investment accounts. This is the plan's global tax rate that will be applied to each account, unless you indicate differently."
                DefaultLabel = DefaultLabel & vbCrLf & vbCrLf
                DefaultLabel = DefaultLabel & "If the tax rate for this annuity account is different than the global tax rate, indicate this specific rate below."
                DefaultLabel = DefaultLabel & vbCrLf
                LabelPrompt = CreateLabel(Panel1, DefaultLabel, LabelHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                PromptHeight = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                '
                'Setup data entry array
                LabelHeight = 7

                ReDim DataEntryFieldDefArray(50)
                i = 0
                ' The variable-annuity fields take indices 0 and 1, which pushes the tax fields to
                ' 2 and 3. Otherwise the tax fields start at 0. PROCESSRESPONSE4 repeats this
                ' offset when reading back.
                If myObject.VariableAnnuity Then
                    DataEntryFieldDefArray(i).FieldHasFocus = True
                    DataEntryFieldDefArray(i).FieldLabel = "Specific Earnings Percentage Rate:"
                    If myObject.SpecificROIForThisAccount = -1 Then
                        DataEntryFieldDefArray(i).FieldInitialValue = ""
                    Else
                        DataEntryFieldDefArray(i).FieldInitialValue = FormatPercent(myObject.SpecificROIForThisAccount)
                    End If
                    DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_PercentText
                    DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_Percentage_Not_Required

                    i = i + 1
                    DataEntryFieldDefArray(i).FieldLabel = "Specific Earnings Standard Deviation:"
                    ' The deviation is shown only when both it and the earnings rate are set.
                    ' Example: a rate of -1 with a deviation of 0.15 shows an empty deviation box.
                    If myObject.SpecificROIForThisAccount = -1 Or myObject.SpecificSDForThisAccountROI = -1 Then
                        DataEntryFieldDefArray(i).FieldInitialValue = ""
                    Else
                        DataEntryFieldDefArray(i).FieldInitialValue = FormatPercent(myObject.SpecificSDForThisAccountROI)
                    End If
                    DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_PercentText
                    DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_Percentage_Not_Required

                    i = i + 1

                End If

                ' i is 2 here for variable annuities and 0 otherwise.
                DataEntryFieldDefArray(i).FieldLabel = "Specific Federal Income Tax Rate:"
                If myObject.SpecificFedTaxRateForThisAccount = -1 Then
                    DataEntryFieldDefArray(i).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(i).FieldInitialValue = FormatPercent(myObject.SpecificFedTaxRateForThisAccount)

                End If
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_PercentText
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_Percentage_Not_Required
                '
                i = i + 1
                DataEntryFieldDefArray(i).FieldLabel = "Specific State Income Tax Rate:"
                If myObject.SpecificStateTaxRateForThisAccount = -1 Then
                    DataEntryFieldDefArray(i).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(i).FieldInitialValue = FormatPercent(myObject.SpecificStateTaxRateForThisAccount)
                End If
                DataEntryFieldDefArray(i).FieldType = DataEntryTypeEnumerated.dentry_PercentText
                DataEntryFieldDefArray(i).FieldEditTest = DataEntryEditTestEnumerated.etest_Percentage_Not_Required
                '
                ReDim Preserve DataEntryFieldDefArray(i)
                ' The trimmed upper bound is 3 for variable annuities and 1 otherwise.
                ControlY = LayOutControls(Panel2, LabelHeight, DataEntryFieldDefArray)
                '
                ' Enable Finish, Cancel and Back; disable More
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                ' Page 4 is the last page. PROCESSRESPONSE4 still treats MOREEDITSNEEDED like
                ' FINISHBUTTON.
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                '
                ' Set up to process response of page completion
                NextStep = DataEntryStep.PROCESSRESPONSE4
                DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON

            ' Handles page 4's response. Back returns to page 3, which is rebuilt from the stored
            ' type flags.
            Case DataEntryStep.PROCESSRESPONSE4

                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON
                        DataEntryForAnnuity = DataEntryAction.CANCELLED

                    Case DataEntryAction.UNAVAILABLE

                    Case DataEntryAction.BACKBUTTON
                        NextStep = DataEntryStep.SETUPPAGE3
                        DataEntryForAnnuity = DataEntryAction.RECURSIVE

                    Case DataEntryAction.FINISHBUTTON, DataEntryAction.MOREEDITSNEEDED
                        '
                        ' Test data entered on the page is appropriate
                        ProcessThisEntry = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not ProcessThisEntry Then
                            NextStep = DataEntryStep.PROCESSRESPONSE4
                            DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If
                        i = 0
                        '
                        ' If variable annuity, specific earnings values first; then specific tax information
                        If myObject.VariableAnnuity Then
                            ' The fixed indices 0 and 1 hold only in this variable branch, where
                            ' the earnings rate and deviation are the first two fields.
                            Dim earningsrate As Decimal = CDec(DataEntryFieldDefArray(0).FieldAsSingle)
                            Dim standarddeviation As Decimal = CDec(DataEntryFieldDefArray(1).FieldAsSingle)
                            ' A negative earnings rate with a deviation of zero or more is
                            ' rejected before any page-4 value is stored. Example: rate -1 with
                            ' deviation 0.1 fails, while rate 0.06 with deviation -1 passes.
                            If standarddeviation >= 0 And earningsrate < 0 Then
                                ShowMsgBox("You mistakenly have specified a standard deviation without a corresponding specific earnings rate.", _
                                           MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE4
                                DataEntryForAnnuity = DataEntryAction.WAITFORBUTTON
                                Exit Function
                            End If

                            ' Both values go through CDec from Single, so a -1 read back is stored
                            ' as -1 and page 4 will show the box empty again.
                            myObject.SpecificROIForThisAccount = CDec(DataEntryFieldDefArray(i).FieldAsSingle)
                            i = i + 1
                            myObject.SpecificSDForThisAccountROI = CDec(DataEntryFieldDefArray(i).FieldAsSingle)
                            i = i + 1
                        End If
                        ' i is 2 for variable annuities and 0 otherwise, matching where SETUPPAGE4
                        ' placed the tax fields.
                        myObject.SpecificFedTaxRateForThisAccount = CDec(DataEntryFieldDefArray(i).FieldAsSingle)
                        i = i + 1
                        myObject.SpecificStateTaxRateForThisAccount = CDec(DataEntryFieldDefArray(i).FieldAsSingle)
                        ' Page 4 is the last page, so Finish and More both end the wizard with
                        ' FINISHED.
                        DataEntryForAnnuity = DataEntryAction.FINISHED

                End Select

        End Select

    End Function

End Class
