' Runs a multi-page wizard that edits one pension, Social Security or other-income record held in
' myObject, one step per call. Each call reads the form-level NextStep and does one of two things.
' It either builds a page (help text, prompt label, a DataEntryFieldDefArray laid out into Panel2,
' toolbar states) and returns WAITFORBUTTON, or it handles the press stored in DataEntryActionCode
' for the page just shown. Each handler validates with TestDataEntered and then reads the array
' back by the same indexes its page builder used, so a builder and its handler must list fields in
' the same order. Handlers then set NextStep and return RECURSIVE, or end with FINISHED or
' CANCELLED; the first page leads to page 2 for pensions, page 5 for Social Security and page 3
' for other income.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic 'VbStrConv.Uppercase To convert to uppercase, for example
Imports System.IO           'used for Directory, Path,...
Imports Forecaster3.My.Resources

Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns what the caller should do next: WAITFORBUTTON after a page is built or when input
    ''' fails validation, RECURSIVE after NextStep has been moved to another page, and FINISHED or
    ''' CANCELLED to end the wizard.
    ''' </summary>
    Private Function DataEntryForPension() As DataEntryAction
        ' The first page is built when NextStep holds this value; every other case is matched
        ' against DataEntryStep members.
        Const PENSIONMETHODBASESET As Integer = 11

        Dim FieldNdx, TopOfControls, LabelVOffset, DataEntryOffset As Integer
        Dim HelpString As String
        ' These are plain locals, so they start False on every call. tTermCertainOption and
        ' SocialSecuritySet therefore only hold what PROCESSRESPONSE1 works out from the record's
        ' old type during that same call.
        Dim DataEntered, lSingleLifeOption, tTermCertainOption, pTotalSet As Boolean
        Dim DE As DataEntryAction
        Dim TempStep As DataEntryStep
        Dim LineNumber, FieldLeft, FieldWidth As Integer
        Dim LabelLeft, LabelWidth As Integer
        Dim IsAJoint As Boolean
        Dim LabelTop As Integer
        Dim SocialSecuritySet As Boolean

        ' NextStep is form state kept between calls, so each call runs exactly one page build or
        ' one response handler.
        Select Case NextStep
            Case PENSIONMETHODBASESET

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions1
                Me.Text = "Forecaster Data Entry - Pension Or Other Income Data"
                ' An empty Title marks a new record. It starts as a single life annuity, with both
                ' tax rates and the index rate at -1, the value the later pages treat as unset and
                ' show as an empty field. InitialEmptyForm keeps this outcome for the rest of the
                ' form.
                If Len(myObject.Title) = 0 Then
                    InitialEmptyForm = True
                    myObject.SingleLifeAnnuityPayoutOption = True
                    myObject.SpecificFedTaxRateForThisAccount = -1
                    myObject.SpecificStateTaxRateForThisAccount = -1
                    myObject.IndexRate = -1
                    myObject.IndexContinues = True
                Else
                    InitialEmptyForm = False
                End If

                ' Removes the previous page's controls from Panel1 before a new prompt label and
                ' Panel2 are created; every page build repeats this first.
                RemoveDataEntryControls(Panel1)

                LabelVOffset = 20
                HelpString = "A pension is a tax deferred account that provides payouts that have special rules regarding distributions and taxes."
                HelpString = HelpString & " An other income source provides payouts that are treated as tax normal payments."
                HelpString = HelpString & vbCrLf & vbCrLf
                HelpString = HelpString & "Both pension and other income payouts are used to meet your specified Buying Power amount. If these payouts exceed the amount required, the surplus amount is transferred into another of your accounts as specified in the Parameters data entry window."
                HelpString = HelpString & vbCrLf & vbCrLf
                HelpString = HelpString & "Enter information about pension or other income payments."
                HelpString = HelpString & vbCrLf
                ' The prompt label is as wide as Panel1 less a DataEntryLeft margin on each side.
                Me.LabelPrompt = CreateLabel(Panel1, HelpString, LabelVOffset, DataEntryLeft, Panel1.Width - (2 * DataEntryLeft), ContentAlignment.TopLeft)
                TopOfControls = LabelPrompt.Height
                Me.Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'fill the Fielddefarray with the edit fields and prompts in this dialog
                LabelVOffset = 7
                ' The array is oversized to 50 entries while fields are added, then trimmed with
                ' ReDim Preserve to FieldNdx so LayOutControls gets only filled entries; on this
                ' page that is indexes 0 to 7.
                ReDim DataEntryFieldDefArray(50)
                FieldNdx = 0

                DataEntryFieldDefArray(FieldNdx).FieldHasFocus = True
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Title:"
                DataEntryFieldDefArray(FieldNdx).FieldInitialValue = myObject.Title
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.StringType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestTitle

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Owner:"
                DataEntryFieldDefArray(FieldNdx).FieldInitialValue = myObject.Owner
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.ListOfOwnersType
                DataEntryFieldDefArray(FieldNdx).FieldFillListOption = FILLLISTPERSONS
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestOwner

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Payment Start Year:"
                ' A zero start year leaves the initial value unassigned instead of offering 0 as a
                ' year.
                If myObject.PensionStartYear > 0 Then _
                  DataEntryFieldDefArray(FieldNdx).FieldInitialValue = CInt(myObject.PensionStartYear)
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.IntegerType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestPositiveInteger

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Payment Amount:"
                ' The handlers below zero two of the three amount fields and put the payment in
                ' the third, so the first positive one in this order is shown. For example,
                ' SingleLifeAnnuityAmount 0 and TermCertainAmount 12000 shows 12000 with thousands
                ' grouping.
                If myObject.SingleLifeAnnuityAmount > 0 Then
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = FormatDollars(myObject.SingleLifeAnnuityAmount, "###,###,###,##0")
                ElseIf myObject.TermCertainAmount > 0 Then
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = FormatDollars(myObject.TermCertainAmount, "###,###,###,##0")
                ElseIf myObject.ContingentAnnuitantLifeAnnuityAmount > 0 Then
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = FormatDollars(myObject.ContingentAnnuitantLifeAnnuityAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.IntegerType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestPositiveCurrency

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Payments Are Pension Receipts:"
                ' A pension is implied when neither other flag is set. Not binds tighter than And,
                ' so the box starts ticked only when OtherIncome and SocialSecurityBenefit are
                ' both False.
                DataEntryFieldDefArray(FieldNdx).FieldInitialValue = (Not myObject.OtherIncome And Not myObject.SocialSecurityBenefit)
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.BooleanType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestBoolean

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Payments Are Social Security Receipts:"
                DataEntryFieldDefArray(FieldNdx).FieldInitialValue = myObject.SocialSecurityBenefit
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.BooleanType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestBoolean

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Payments Are Other Income Receipts:"
                DataEntryFieldDefArray(FieldNdx).FieldInitialValue = myObject.OtherIncome
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.BooleanType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestBoolean

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Description:"
                DataEntryFieldDefArray(FieldNdx).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.MultilineStringType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestDescr


                ReDim Preserve DataEntryFieldDefArray(FieldNdx)

                DataEntryOffset = LayOutControls(Panel2, LabelVOffset, DataEntryFieldDefArray)

                ' Finish stays disabled on the first three pages; only pages 4 and 5, which end
                ' the wizard, enable it and disable More.
                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False  'this is the first step, no back button here
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True


                'wait for data entry response from minidialog
                NextStep = DataEntryStep.PROCESSRESPONSE1
                ' WAITFORBUTTON ends this call with the page on screen; the handler named in
                ' NextStep runs on the next call and reads the press from DataEntryActionCode.
                DE = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1

                Select Case DataEntryActionCode
                    Case CANCELPRESSED
                        DE = DataEntryAction.CANCELLED
                    ' Accept acts like More on this page. Both validate and move on to a
                    ' type-specific page, since no record is finished from the first page.
                    Case MOREPRESSED, ACCEPTPRESSED

                        ' Checks each field against its FieldEditTest; the FieldAs values read
                        ' below come from the array after this call. On failure NextStep stays on
                        ' this handler, so the same page waits for another press.
                        DataEntered = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)

                        If Not DataEntered Then
                            'try again
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DE = DataEntryAction.WAITFORBUTTON
                        Else
                            'get the dialog data

                            'fill fields from datentryfielddefarray
                            FieldNdx = 0
                            ' Indexes match the order the page build added fields: 0 title, 1
                            ' owner, 2 start year, 3 amount, 4 pension box, 5 Social Security box,
                            ' 6 other income box, 7 description.
                            myObject.Title = DataEntryFieldDefArray(FieldNdx).FieldAsString

                            FieldNdx = FieldNdx + 1
                            myObject.Owner = DataEntryFieldDefArray(FieldNdx).FieldAsString

                            FieldNdx = FieldNdx + 1
                            myObject.PensionStartYear = DataEntryFieldDefArray(FieldNdx).FieldAsInteger

                            FieldNdx = FieldNdx + 1
                            ' All three amounts are cleared and the entered figure is kept in
                            ' PensionSaveAmount. It is then routed by the record's old flags,
                            ' which still hold their values from before this page. The two locals
                            ' set here remember an old other income or Social Security type, so
                            ' the code below can detect a change of type.
                            myObject.TermCertainAmount = 0
                            myObject.ContingentAnnuitantLifeAnnuityAmount = 0
                            myObject.SingleLifeAnnuityAmount = 0
                            myObject.PensionSaveAmount = DataEntryFieldDefArray(FieldNdx).FieldAsCurrency
                            ' Other income is tested before Social Security and before the payout
                            ' options, so a record flagged both ways is treated as other income,
                            ' matching the page order chosen at the end of this handler.
                            If myObject.OtherIncome Then
                                tTermCertainOption = True
                                myObject.TermCertainAmount = myObject.PensionSaveAmount
                                myObject.TermCertainPayoutOption = False
                                myObject.ContingentAnnuitantPayoutOption = False
                                myObject.SingleLifeAnnuityPayoutOption = False
                            ElseIf myObject.SocialSecurityBenefit Then
                                SocialSecuritySet = True
                                myObject.ContingentAnnuitantLifeAnnuityAmount = myObject.PensionSaveAmount
                                myObject.TermCertainPayoutOption = False
                                myObject.ContingentAnnuitantPayoutOption = True
                                myObject.SingleLifeAnnuityPayoutOption = False
                            ElseIf myObject.TermCertainPayoutOption Then
                                myObject.TermCertainAmount = myObject.PensionSaveAmount
                            ElseIf myObject.ContingentAnnuitantPayoutOption Then
                                myObject.ContingentAnnuitantLifeAnnuityAmount = myObject.PensionSaveAmount
                            ElseIf myObject.SingleLifeAnnuityPayoutOption Then
                                myObject.SingleLifeAnnuityAmount = myObject.PensionSaveAmount
                            End If

                            ' The pension box at index 4 is stepped over and never read; a pension
                            ' is implied by the two flags read next both being False.
                            FieldNdx = FieldNdx + 1
                            'don't change amounts until after payment type determined

                            FieldNdx = FieldNdx + 1
                            myObject.SocialSecurityBenefit = DataEntryFieldDefArray(FieldNdx).FieldAsBoolean

                            FieldNdx = FieldNdx + 1
                            myObject.OtherIncome = DataEntryFieldDefArray(FieldNdx).FieldAsBoolean

                            FieldNdx = FieldNdx + 1
                            myObject.Description = DataEntryFieldDefArray(FieldNdx).FieldAsString


                            ' When the new type is Social Security, the amount goes to the
                            ' contingent annuitant slot with that payout option, and both specific
                            ' tax rates return to -1.
                            If myObject.SocialSecurityBenefit Then
                                'it is an annual amount that is indexed by social security COLA
                                SocialSecuritySet = True
                                myObject.TermCertainAmount = 0
                                myObject.ContingentAnnuitantLifeAnnuityAmount = myObject.PensionSaveAmount
                                myObject.SingleLifeAnnuityAmount = 0
                                myObject.TermCertainPayoutOption = False
                                myObject.ContingentAnnuitantPayoutOption = True
                                myObject.SingleLifeAnnuityPayoutOption = False
                                myObject.SpecificFedTaxRateForThisAccount = -1
                                myObject.SpecificStateTaxRateForThisAccount = -1

                            ElseIf SocialSecuritySet Then
                                SocialSecuritySet = False
                                'we are switching from a SS to another type of pension, return to key field values
                                myObject.IndexRate = -1
                                myObject.IndexContinues = False
                                myObject.ContingentAnnuitantLifeAnnuityAmount = 0
                                myObject.ContingentAnnuitantPayoutOption = False
                                If Not myObject.OtherIncome Then
                                    'default to Single Life if a different pension type is specified from SS
                                    myObject.SingleLifeAnnuityPayoutOption = True
                                    myObject.SingleLifeAnnuityAmount = myObject.PensionSaveAmount
                                End If
                            End If

                            ' This runs after the Social Security branch, so with both boxes
                            ' ticked other income overrides it. All three payout options become
                            ' False, the payment is held in TermCertainAmount and indexing is
                            ' reset.
                            If myObject.OtherIncome Then
                                ' tTermCertainOption is True here only if the record was already
                                ' other income before this page, so the tax rates reset only on a
                                ' switch into other income.
                                If Not tTermCertainOption Then
                                    'we are switching from a SS or a pension to an income event
                                    'need to return tax and indexing to default values
                                    myObject.SpecificFedTaxRateForThisAccount = -1
                                    myObject.SpecificStateTaxRateForThisAccount = -1
                                End If
                                tTermCertainOption = True
                                myObject.TermCertainPayoutOption = False
                                myObject.ContingentAnnuitantPayoutOption = False
                                myObject.SingleLifeAnnuityPayoutOption = False
                                myObject.TermCertainAmount = myObject.PensionSaveAmount
                                myObject.ContingentAnnuitantLifeAnnuityAmount = 0
                                myObject.SingleLifeAnnuityAmount = 0
                                myObject.IndexRate = -1
                                myObject.IndexContinues = False
                            Else
                                ' Example: an other income record whose box is now cleared has
                                ' tTermCertainOption True from above. Its tax rates go back to -1,
                                ' and unless Social Security was ticked it becomes a single life
                                ' annuity for the entered amount.
                                If tTermCertainOption Then
                                    'switching from income to something else
                                    'go to single life annuity unless ss
                                    tTermCertainOption = False
                                    myObject.SpecificFedTaxRateForThisAccount = -1
                                    myObject.SpecificStateTaxRateForThisAccount = -1
                                    If Not myObject.SocialSecurityBenefit Then
                                        'if none are specified and it is not ss, default to single life annuity
                                        myObject.SingleLifeAnnuityPayoutOption = True
                                        myObject.SingleLifeAnnuityAmount = myObject.PensionSaveAmount
                                    End If
                                End If
                            End If


                            ' Order matters: other income is assigned last, so with both Social
                            ' Security and other income ticked the wizard goes to page 3, not page
                            ' 5.
                            NextStep = DataEntryStep.SETUPPAGE2

                            If myObject.SocialSecurityBenefit Then
                                NextStep = DataEntryStep.SETUPPAGE5
                            End If

                            If myObject.OtherIncome Then
                                NextStep = DataEntryStep.SETUPPAGE3
                            End If
                            ' RECURSIVE hands back control with NextStep already set to the page
                            ' to build next.
                            DE = DataEntryAction.RECURSIVE

                        End If

                End Select

            ' Page 2 asks which pension payout option applies and for an optional index rate.
            Case DataEntryStep.SETUPPAGE2

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions2
                RemoveDataEntryControls(Panel1)

                LabelVOffset = 20
                HelpString = "Enter more information about Pension account """ & myObject.Title & """."
                HelpString = HelpString & vbCrLf & vbCrLf
                HelpString = HelpString & "Please indicate below the Pension income option that you selected."
                HelpString = HelpString & vbCrLf
                Me.LabelPrompt = CreateLabel(Panel1, HelpString, LabelVOffset, DataEntryLeft, Panel1.Width - (2 * DataEntryLeft), ContentAlignment.TopLeft)
                TopOfControls = LabelPrompt.Height
                Me.Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'fill the Fielddefarray with the edit fields and prompts in this dialog
                LabelVOffset = 7
                ReDim DataEntryFieldDefArray(50)
                FieldNdx = 0

                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Single Life Pension Option:"
                DataEntryFieldDefArray(FieldNdx).FieldInitialValue = myObject.SingleLifeAnnuityPayoutOption
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.BooleanType

                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestBoolean

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Term Certain Pension Option:"
                DataEntryFieldDefArray(FieldNdx).FieldInitialValue = myObject.TermCertainPayoutOption
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.BooleanType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestBoolean

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Contingent Annuitant Pension Option:"
                DataEntryFieldDefArray(FieldNdx).FieldInitialValue = myObject.ContingentAnnuitantPayoutOption
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.BooleanType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestBoolean

                'Next Eldercare column if appropriate
                FieldNdx = FieldNdx + 1
                ' The line-break entry at index 3 has no label or value to read back, but it takes
                ' up a slot in the array. PROCESSRESPONSE2 therefore steps over index 3 before it
                ' reads the rate.
                DataEntryFieldDefArray(FieldNdx).FieldAsInteger = 2
                'note: this directive following this one, Eldercare, could react to the above index value of 2
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.LineBreakType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestNotBool

                'Field for indexing rate for this account for social security or other pension payments
                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "If This Pension Is Indexed, Enter Rate:"
                ' Only a positive index rate is shown; zero or the -1 unset value gives an empty
                ' field.
                If myObject.IndexRate > 0 Then
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = FormatPercent(myObject.IndexRate)
                Else
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.RatePercentType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestRate

                ' Trimmed to indexes 0 to 4: three option boxes, the line break and the index
                ' rate.
                ReDim Preserve DataEntryFieldDefArray(FieldNdx)

                DataEntryOffset = LayOutControls(Panel2, LabelVOffset, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True


                'wait for data entry response from minidialog
                NextStep = DataEntryStep.PROCESSRESPONSE2
                DE = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE2

                Select Case DataEntryActionCode
                    Case CANCELPRESSED
                        DE = DataEntryAction.CANCELLED
                    Case BACKPRESSED
                        ' Back returns to the first page without storing anything entered on this
                        ' page.
                        NextStep = DataEntryStep.SETUPPAGE1
                        DE = DataEntryAction.RECURSIVE

                    Case MOREPRESSED, ACCEPTPRESSED
                        DataEntered = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)

                        If Not DataEntered Then
                            'try again
                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            DE = DataEntryAction.WAITFORBUTTON
                        Else
                            'get the dialog data

                            'fill fields from DatentryFielddefarray
                            FieldNdx = 0
                            ' Read in build order: options at 0 to 2, the line break at 3 skipped,
                            ' the index rate at 4.
                            myObject.SingleLifeAnnuityPayoutOption = DataEntryFieldDefArray(FieldNdx).FieldAsBoolean

                            FieldNdx = FieldNdx + 1
                            myObject.TermCertainPayoutOption = DataEntryFieldDefArray(FieldNdx).FieldAsBoolean

                            FieldNdx = FieldNdx + 1
                            myObject.ContingentAnnuitantPayoutOption = DataEntryFieldDefArray(FieldNdx).FieldAsBoolean

                            'move to field on next column if it exists
                            FieldNdx = FieldNdx + 1

                            FieldNdx = FieldNdx + 1
                            ' The rate comes back as a Single and is stored as a Decimal. A rate
                            ' not above zero turns IndexContinues off; page 3 offers beneficiary
                            ' indexing only when IndexRate is positive.
                            myObject.IndexRate = CDec(DataEntryFieldDefArray(FieldNdx).FieldAsSingle)
                            If myObject.IndexRate <= 0 Then myObject.IndexContinues = False

                            ' Amounts are rebuilt from PensionSaveAmount by priority: term certain
                            ' first, then contingent annuitant, and single life otherwise. So with
                            ' no option ticked the payment still lands in SingleLifeAnnuityAmount.
                            ' Only the contingent annuitant path leaves IndexContinues unchanged.
                            myObject.TermCertainAmount = 0
                            myObject.ContingentAnnuitantLifeAnnuityAmount = 0
                            myObject.SingleLifeAnnuityAmount = 0
                            If myObject.TermCertainPayoutOption Then
                                myObject.TermCertainAmount = myObject.PensionSaveAmount
                                'if social security, then there is no inflation indexing, and Benefit
                                'amounts are proscribed in the Forecaster Parameters
                                myObject.IndexContinues = False
                            ElseIf myObject.ContingentAnnuitantPayoutOption Then
                                myObject.ContingentAnnuitantLifeAnnuityAmount = myObject.PensionSaveAmount
                            Else
                                myObject.SingleLifeAnnuityAmount = myObject.PensionSaveAmount
                                myObject.IndexContinues = False
                            End If

                            ' Accept finishes here. More goes to page 4 for a single life annuity,
                            ' which has no page 3 detail, and to page 3 otherwise.
                            Select Case DataEntryActionCode
                                Case ACCEPTPRESSED
                                    DE = DataEntryAction.FINISHED
                                Case MOREPRESSED
                                    NextStep = DataEntryStep.SETUPPAGE3
                                    If myObject.SingleLifeAnnuityPayoutOption Then
                                        NextStep = DataEntryStep.SETUPPAGE4
                                    End If
                                    DE = DataEntryAction.RECURSIVE
                            End Select

                        End If
                End Select

            ' Page 3 asks for the one detail the payout type needs. That is the period for term
            ' certain or other income, or the beneficiary percentage for a contingent annuitant,
            ' with an indexing choice added when the pension is indexed.
            Case DataEntryStep.SETUPPAGE3

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions3
                RemoveDataEntryControls(Panel1)

                LabelVOffset = 20

                If myObject.OtherIncome Then
                    HelpString = "Enter more information about the other income """ & myObject.Title & """."
                    HelpString = HelpString & vbCrLf & vbCrLf
                    HelpString = HelpString & "Please indicate below the final detail about the other income."
                Else
                    HelpString = "Enter more information about Pension account """ & myObject.Title & """."
                    HelpString = HelpString & vbCrLf & vbCrLf
                    HelpString = HelpString & "Please indicate below the final detail about the pension option that you selected."
                End If
                HelpString = HelpString & vbCrLf
                Me.LabelPrompt = CreateLabel(Panel1, HelpString, LabelVOffset, DataEntryLeft, Panel1.Width - (2 * DataEntryLeft), ContentAlignment.TopLeft)
                TopOfControls = LabelPrompt.Height
                Me.Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'fill the Fielddefarray with the edit fields and prompts in this dialog
                LabelVOffset = 7
                ReDim DataEntryFieldDefArray(50)

                ' Select Case True runs only the first case whose expression is True, so single
                ' life wins over the others. Other income records reach the second case because
                ' the first page's handler cleared all three option flags for them.
                Select Case True

                    Case myObject.SingleLifeAnnuityPayoutOption
                        FieldNdx = 0
                        DataEntryFieldDefArray(FieldNdx).FieldLabel = "Single Life Pension Option:"
                        DataEntryFieldDefArray(FieldNdx).FieldInitialValue = myObject.SingleLifeAnnuityPayoutOption
                        DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.BooleanType
                        DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestBoolean

                    Case myObject.TermCertainPayoutOption, myObject.OtherIncome
                        FieldNdx = 0
                        DataEntryFieldDefArray(FieldNdx).FieldHasFocus = True
                        If myObject.OtherIncome Then
                            DataEntryFieldDefArray(FieldNdx).FieldLabel = "Other Income Period:"
                        Else
                            DataEntryFieldDefArray(FieldNdx).FieldLabel = "Term Certain Period:"
                        End If
                        DataEntryFieldDefArray(FieldNdx).FieldInitialValue = Format(myObject.TermCertainPeriod, "####")
                        DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.IntegerType
                        DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestTermCertainPeriod

                    Case myObject.ContingentAnnuitantPayoutOption
                        FieldNdx = 0
                        DataEntryFieldDefArray(FieldNdx).FieldLabel = "Contingent Beneficiary Percentage:"
                        ' A zero or negative percentage shows as an empty field here, while page 5
                        ' shows zero as a value.
                        If myObject.ContingentBeneficiaryPercentage > 0 Then
                            DataEntryFieldDefArray(FieldNdx).FieldInitialValue = FormatPercent(myObject.ContingentBeneficiaryPercentage)
                        Else
                            DataEntryFieldDefArray(FieldNdx).FieldInitialValue = ""
                        End If
                        DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.RatePercentType
                        DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestPercentage
                        'if indexed, then show Indexing continues for beneficiary field
                        If myObject.IndexRate > 0 Then

                            'Next Eldercare column if appropriate
                            FieldNdx = FieldNdx + 1
                            DataEntryFieldDefArray(FieldNdx).FieldAsInteger = 1
                            'note: column break setting following this one, Eldercare, could react to the above index value of 1
                            DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.LineBreakType
                            DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestNotBool

                            FieldNdx = FieldNdx + 1
                            DataEntryFieldDefArray(FieldNdx).FieldLabel = "Indexing Continues For Beneficiary:"
                            ' The checkbox starts checked through the string "1" when indexing
                            ' continues, and its initial value stays unassigned otherwise.
                            If myObject.IndexContinues Then DataEntryFieldDefArray(FieldNdx).FieldInitialValue = "1"
                            DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.CheckBoxType
                            DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestCheckBox
                        End If

                End Select

                ' FieldNdx is reset to 0 inside each case, so the trim leaves one entry, or three
                ' when the indexing checkbox was added.
                ReDim Preserve DataEntryFieldDefArray(FieldNdx)

                DataEntryOffset = LayOutControls(Panel2, LabelVOffset, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE3
                DE = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE3

                Select Case DataEntryActionCode
                    Case CANCELPRESSED
                        DE = DataEntryAction.CANCELLED
                    Case BACKPRESSED

                        ' Back returns to the page that led here: the first page for other income,
                        ' page 2 for pensions.
                        If myObject.OtherIncome Then
                            NextStep = DataEntryStep.SETUPPAGE1
                        Else
                            NextStep = DataEntryStep.SETUPPAGE2
                        End If
                        DE = DataEntryAction.RECURSIVE
                    Case MOREPRESSED, ACCEPTPRESSED

                        ' A single life page holds only its option box, so it skips validation and
                        ' reads nothing back. The early Return keeps NextStep on this handler so
                        ' the page waits for another press.
                        If Not myObject.SingleLifeAnnuityPayoutOption Then
                            DataEntered = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)

                            If Not DataEntered Then
                                NextStep = DataEntryStep.PROCESSRESPONSE3
                                Return DataEntryAction.WAITFORBUTTON
                            End If
                        End If

                        'get the dialog data
                        Select Case True

                            Case myObject.SingleLifeAnnuityPayoutOption

                            Case myObject.TermCertainPayoutOption, myObject.OtherIncome
                                'Number Of years this pension is paid
                                FieldNdx = 0
                                myObject.TermCertainPeriod = DataEntryFieldDefArray(FieldNdx).FieldAsInteger

                            Case myObject.ContingentAnnuitantPayoutOption
                                FieldNdx = 0
                                ' The percentage is stored as a Decimal converted from the Single
                                ' the rate field returns.
                                myObject.ContingentBeneficiaryPercentage = CDec(DataEntryFieldDefArray(FieldNdx).FieldAsSingle)

                                ' This is the same test the page build used, so index 2 is read
                                ' only when the checkbox was created; index 1 is the line break.
                                If myObject.IndexRate > 0 Then
                                    'Next Eldercare parameter if appropriate
                                    FieldNdx = FieldNdx + 1

                                    'Next Eldercare parameter if appropriate
                                    FieldNdx = FieldNdx + 1
                                    myObject.IndexContinues = DataEntryFieldDefArray(FieldNdx).FieldAsBoolean
                                End If

                        End Select

                        ' As on page 2, Accept ends the wizard here and More moves on to the tax
                        ' rate page.
                        Select Case DataEntryActionCode
                            Case ACCEPTPRESSED
                                DE = DataEntryAction.FINISHED
                            Case MOREPRESSED
                                NextStep = DataEntryStep.SETUPPAGE4
                                DE = DataEntryAction.RECURSIVE
                        End Select

                End Select

            ' Page 4 asks for tax rates that replace the plan's global rate for this payment only.
            Case DataEntryStep.SETUPPAGE4

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions4
                RemoveDataEntryControls(Panel1)

                LabelVOffset = 20

                If myObject.OtherIncome Then
                    HelpString = "Enter more information about other income """ & myObject.Title & """."
                Else
                    HelpString = "Enter more information about pension account """ & myObject.Title & """."
                End If
                HelpString = HelpString & vbCrLf & vbCrLf
                HelpString = HelpString & "You will be asked to estimate the effective income tax rate for all your accounts. This is the plan's global tax rate that will be applied to each account, unless you indicate differently."
                HelpString = HelpString & vbCrLf & vbCrLf
                HelpString = HelpString & "If the tax rate for this payment is different than the global tax rate, indicate this specific rate below."
                HelpString = HelpString & vbCrLf
                Me.LabelPrompt = CreateLabel(Panel1, HelpString, LabelVOffset, DataEntryLeft, Panel1.Width - (2 * DataEntryLeft), ContentAlignment.TopLeft)
                TopOfControls = LabelPrompt.Height
                Me.Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'fill the Fielddefarray with the edit fields and prompts in this dialog
                LabelVOffset = 7
                ReDim DataEntryFieldDefArray(50)
                FieldNdx = 0

                DataEntryFieldDefArray(FieldNdx).FieldHasFocus = True
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Specific Federal Income Tax Rate:"
                ' -1 is the unset value the type-change logic restores, and it is shown as an
                ' empty field. Any other value, including 0, is shown as a percentage.
                If myObject.SpecificFedTaxRateForThisAccount = -1 Then
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = FormatPercent(myObject.SpecificFedTaxRateForThisAccount)
                End If
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.RatePercentType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestRate

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldHasFocus = True
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Specific State Income Tax Rate:"
                If myObject.SpecificStateTaxRateForThisAccount = -1 Then
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = FormatPercent(myObject.SpecificStateTaxRateForThisAccount)
                End If
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.RatePercentType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestRate

                ReDim Preserve DataEntryFieldDefArray(FieldNdx)

                DataEntryOffset = LayOutControls(Panel2, LabelVOffset, DataEntryFieldDefArray)

                ' This page ends the wizard: Finish is enabled, More is disabled, and
                ' PROCESSRESPONSE4 returns FINISHED for either accepted press.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE4
                DE = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE4

                Select Case DataEntryActionCode
                    Case CANCELPRESSED
                        DE = DataEntryAction.CANCELLED
                    Case BACKPRESSED

                        ' Back returns to page 3 when the type has a page 3 detail, otherwise to
                        ' page 2, since a single life annuity came to page 4 straight from page 2.
                        If myObject.OtherIncome Or myObject.TermCertainPayoutOption Or myObject.ContingentAnnuitantPayoutOption Then
                            NextStep = DataEntryStep.SETUPPAGE3
                        Else
                            NextStep = DataEntryStep.SETUPPAGE2
                        End If
                        DE = DataEntryAction.RECURSIVE
                    Case MOREPRESSED, ACCEPTPRESSED
                        DataEntered = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)

                        If Not DataEntered Then
                            NextStep = DataEntryStep.PROCESSRESPONSE4
                            Return DataEntryAction.WAITFORBUTTON
                        End If

                        'get the dialog data
                        FieldNdx = 0
                        ' Read at indexes 0 and 1 in build order and stored as Decimal.
                        myObject.SpecificFedTaxRateForThisAccount = CDec(DataEntryFieldDefArray(FieldNdx).FieldAsSingle)

                        FieldNdx = FieldNdx + 1
                        myObject.SpecificStateTaxRateForThisAccount = CDec(DataEntryFieldDefArray(FieldNdx).FieldAsSingle)

                        DE = DataEntryAction.FINISHED

                End Select

            ' Page 5 is the only detail page for Social Security. It asks for an optional index
            ' rate that replaces the plan's cost of living adjustment and for the survivor
            ' percentage, with a line break at index 1 between them.
            Case DataEntryStep.SETUPPAGE5

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions5
                RemoveDataEntryControls(Panel1)

                LabelVOffset = 20
                HelpString = "Enter the more information about Social Security pension account """ & myObject.Title & """."
                HelpString = HelpString & vbCrLf & vbCrLf
                HelpString = HelpString & "This Is a Social Security benefit, and is indexed by the Cost Of Living Adjustment Rate In the plan parameters, unless specified differently below."
                HelpString = HelpString & vbCrLf

                Me.LabelPrompt = CreateLabel(Panel1, HelpString, LabelVOffset, DataEntryLeft, Panel1.Width - (2 * DataEntryLeft), ContentAlignment.TopLeft)
                TopOfControls = LabelPrompt.Height
                Me.Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'fill the Fielddefarray with the edit fields and prompts in this dialog
                LabelVOffset = 7
                ReDim DataEntryFieldDefArray(50)
                FieldNdx = 0

                DataEntryFieldDefArray(FieldNdx).FieldLabel = "If not indexed by COLA, enter rate:"
                If myObject.IndexRate > 0 Then
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = FormatPercent(myObject.IndexRate)
                Else
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.RatePercentType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestRate

                'Next Eldercare column if appropriate
                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldAsInteger = 1
                'note: column break setting following this one, Eldercare, could react to the above index value of 1
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.LineBreakType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestNotBool

                FieldNdx = FieldNdx + 1
                DataEntryFieldDefArray(FieldNdx).FieldLabel = "Survivor benefit percentage:"
                ' Unlike page 3, a zero percentage shows here as a value; only a negative one
                ' gives an empty field.
                If myObject.ContingentBeneficiaryPercentage >= 0 Then
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = FormatPercent(myObject.ContingentBeneficiaryPercentage)
                Else
                    DataEntryFieldDefArray(FieldNdx).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(FieldNdx).FieldType = DataEntryType.RatePercentType
                DataEntryFieldDefArray(FieldNdx).FieldEditTest = EditTestType.TestPercentage

                ' Set while the page is built, before any answer, so the record keeps
                ' IndexContinues True whichever button is pressed next.
                myObject.IndexContinues = True '9/30/03 just set it here

                ReDim Preserve DataEntryFieldDefArray(FieldNdx)

                DataEntryOffset = LayOutControls(Panel2, LabelVOffset, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE5
                DE = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE5

                Select Case DataEntryActionCode
                    Case CANCELPRESSED
                        DE = DataEntryAction.CANCELLED
                    Case BACKPRESSED
                        ' Back returns to the first page, where the Social Security box can be
                        ' changed.
                        NextStep = DataEntryStep.SETUPPAGE1
                        DE = DataEntryAction.RECURSIVE
                    Case MOREPRESSED, ACCEPTPRESSED
                        DataEntered = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)

                        If Not DataEntered Then
                            NextStep = DataEntryStep.PROCESSRESPONSE5
                            Return DataEntryAction.WAITFORBUTTON
                        End If

                        'get the dialog data
                        FieldNdx = 0
                        ' Indexes follow the build: 0 index rate, 1 line break, 2 survivor
                        ' percentage.
                        myObject.IndexRate = CDec(DataEntryFieldDefArray(FieldNdx).FieldAsSingle)

                        FieldNdx = FieldNdx + 1
                        'Next Eldercare parameter if appropriate
                        FieldNdx = FieldNdx + 1
                        myObject.ContingentBeneficiaryPercentage = CDec(DataEntryFieldDefArray(FieldNdx).FieldAsSingle)

                        ' Page 5 ends the wizard for both More and Accept, even though More is
                        ' disabled on this page.
                        DE = DataEntryAction.FINISHED

                End Select

        End Select

        ' DE is assigned only inside the handled cases; the early Returns above leave with
        ' WAITFORBUTTON without reaching this line.
        Return DE

    End Function

End Class
