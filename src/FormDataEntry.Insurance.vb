' Drives a three-page data-entry wizard for one insurance policy held in myObject, one step per
' call, chosen by the shared NextStep state. Each setup step rebuilds the panel's controls from
' DataEntryFieldDefArray, sets which toolbar buttons are enabled, points NextStep at the matching
' response step and returns WAITFORBUTTON. Each response step reads DataEntryActionCode and
' validates with TestDataEntered. It then copies field values back into myObject in the same index
' order used to build them. It returns CANCELLED, FINISHED, WAITFORBUTTON to stay on the page, or
' RECURSIVE after pointing NextStep at another setup step.
Option Strict Off
Option Explicit On

Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    ''' <summary>  Insurance data entry.  </summary>
    Private Function DataEntryForInsurance() As DataEntryAction
        ' Cnt indexes DataEntryFieldDefArray; each setup step and its response step must advance
        ' it over the same entries, spacers included, or values land in the wrong myObject
        ' members.
        Dim Cnt As Integer
        Dim BottomControl As Integer
        Dim HelpMessage As String
        Dim ListOfChoices As Integer
        Dim TopControl As Integer
        Dim IsOK As Boolean
        Dim SDForThisAccount As Decimal
        Dim ReturnThisAccount As Decimal

        ' NextStep carries the wizard position between calls: setup steps move it to their
        ' response step, and response steps move it to another setup step or leave it unchanged
        ' while waiting for a correction.
        Select Case NextStep
            Case DataEntryStep.SETUPPAGE1
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpInsurances1
                Me.Text = "Forecaster Data Entry - Insurance Data"

                ' An empty title is taken as a new policy: it defaults to straight life, and the
                ' four account-specific rates get -1, which page 3 shows as an empty field.
                If Len(myObject.Title) = 0 Then
                    InitialEmptyForm = True
                    myObject.StraightLifePolicy = True
                    myObject.SpecificROIForThisAccount = -1
                    myObject.SpecificSDForThisAccountROI = -1
                    myObject.SpecificFedTaxRateForThisAccount = -1
                    myObject.SpecificStateTaxRateForThisAccount = -1
                Else
                    InitialEmptyForm = False
                End If

                ' The previous page's controls are cleared first so that each page starts from an
                ' empty Panel1 before the prompt label and Panel2 are created.
                RemoveDataEntryControls(Panel1)
                ListOfChoices = 20
                HelpMessage = "An insurance policy can have a special significance in your retirement planning."
                HelpMessage = HelpMessage & vbCrLf
                HelpMessage = HelpMessage & "It can be owned by a third party outside your estate so that your estate taxes are minimized."
                HelpMessage = HelpMessage & vbCrLf & vbCrLf
                HelpMessage = HelpMessage & "Enter information about your retirement plan insurance policy."
                HelpMessage = HelpMessage & vbCrLf
                HelpMessage = HelpMessage & "Please indicate below the type of insurance policy this is."
                HelpMessage = HelpMessage & vbCrLf
                LabelPrompt = CreateLabel(Panel1, HelpMessage, ListOfChoices, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                BottomControl = LabelPrompt.Height
                ' Panel2 is created from Panel1 and the prompt label, and the fields below are
                ' laid out into it rather than into Panel1.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                ListOfChoices = 7
                ' ReDim without Preserve gives 51 fresh entries with no leftover values from an
                ' earlier page; the array is trimmed to the used entries once all fields are
                ' defined.
                ReDim DataEntryFieldDefArray(50)

                Cnt = 0
                ' The title field takes the initial focus on this page.
                DataEntryFieldDefArray(Cnt).FieldHasFocus = True
                DataEntryFieldDefArray(Cnt).FieldLabel = "Insurance Policy's Title:"
                DataEntryFieldDefArray(Cnt).FieldInitialValue = myObject.Title
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPETEXT
                ' String up to 150 chars
                DataEntryFieldDefArray(Cnt).FieldEditTest = 151

                Cnt = Cnt + 1
                DataEntryFieldDefArray(Cnt).FieldLabel = "Owner:"
                DataEntryFieldDefArray(Cnt).FieldInitialValue = CStr(myObject.Owner)
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(Cnt).FieldFillListOption = FILLLISTALLFORINSURANCE
                DataEntryFieldDefArray(Cnt).FieldEditTest = 136

                Cnt = Cnt + 1
                DataEntryFieldDefArray(Cnt).FieldLabel = "Insured Person:"
                DataEntryFieldDefArray(Cnt).FieldInitialValue = CStr(myObject.InsuredPerson)
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(Cnt).FieldFillListOption = FILLLISTPERSONS
                DataEntryFieldDefArray(Cnt).FieldEditTest = 143

                ' The spacer uses index 3, and the retrieval code skips this index without reading
                ' it.
                Cnt = Cnt + 1
                DataEntryFieldDefArray(Cnt).FieldAsInteger = 1
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDNONE

                ' The three policy types are stored as Booleans; CStr turns them into "True" or
                ' "False" for the initial value, and FieldAsBoolean reads them back.
                Cnt = Cnt + 1
                DataEntryFieldDefArray(Cnt).FieldLabel = "Straight Life Policy:"
                DataEntryFieldDefArray(Cnt).FieldInitialValue = CStr(myObject.StraightLifePolicy)
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDOPTION

                Cnt = Cnt + 1
                DataEntryFieldDefArray(Cnt).FieldLabel = "Second-To-Die Policy:"
                DataEntryFieldDefArray(Cnt).FieldInitialValue = CStr(myObject.SecondToDiePolicy)
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDOPTION

                Cnt = Cnt + 1
                DataEntryFieldDefArray(Cnt).FieldLabel = "Variable Policy:"
                DataEntryFieldDefArray(Cnt).FieldInitialValue = CStr(myObject.VariablePolicy)
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDOPTION

                ' The second spacer uses index 7, which retrieval also skips, so Description ends
                ' up at index 8.
                Cnt = Cnt + 1
                DataEntryFieldDefArray(Cnt).FieldAsInteger = 1
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDNONE

                Cnt = Cnt + 1
                DataEntryFieldDefArray(Cnt).FieldLabel = "Description:"
                DataEntryFieldDefArray(Cnt).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPEDESCRIPTION
                ' String presented as a list box
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDTEXT

                ' Trimming to Cnt keeps indices 0 through 8 (nine entries), so LayOutControls sees
                ' only the defined fields.
                ReDim Preserve DataEntryFieldDefArray(Cnt)
                TopControl = LayOutControls(Panel2, ListOfChoices, DataEntryFieldDefArray)

                ' Finish starts disabled when a value that only page 2 collects is still missing:
                ' a zero benefit amount, or a second-to-die policy with no joint insured person.
                ' For example, a new policy has BenefitAmount 0, so it must go through More first.
                If CType(myObject.BenefitAmount = 0, Boolean) OrElse (myObject.SecondToDiePolicy = True AndAlso (myObject.JointInsuredPerson Is Nothing OrElse Len(myObject.JointInsuredPerson) = 0)) Then
                    FinishToolStripButton.Enabled = False
                Else
                    FinishToolStripButton.Enabled = True
                End If
                CancelToolStripButton.Enabled = True
                ' Back is disabled because this is the first page.
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE1
                DataEntryForInsurance = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1
                ' DataEntryActionCode holds the toolbar button that led to this call.
                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON
                        DataEntryForInsurance = DataEntryAction.CANCELLED

                    Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON
                        ' TestDataEntered checks the fields against their FieldEditTest values; on
                        ' failure NextStep stays on this response step, so the same controls
                        ' remain for correction.
                        IsOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not IsOK Then
                            ' Wait for correction
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntryForInsurance = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Retrieve entered data
                            Cnt = 0
                            ' Values are read back at the build indices: 0 title, 1 owner, 2
                            ' insured person, 4 to 6 policy types, and 8 description.
                            myObject.Title = DataEntryFieldDefArray(Cnt).FieldAsString
                            Cnt = Cnt + 1
                            myObject.Owner = DataEntryFieldDefArray(Cnt).FieldAsString
                            Cnt = Cnt + 1
                            myObject.InsuredPerson = DataEntryFieldDefArray(Cnt).FieldAsString
                            Cnt = Cnt + 1

                            Cnt = Cnt + 1
                            myObject.StraightLifePolicy = DataEntryFieldDefArray(Cnt).FieldAsBoolean
                            Cnt = Cnt + 1
                            myObject.SecondToDiePolicy = DataEntryFieldDefArray(Cnt).FieldAsBoolean
                            Cnt = Cnt + 1
                            myObject.VariablePolicy = DataEntryFieldDefArray(Cnt).FieldAsBoolean
                            Cnt = Cnt + 1

                            Cnt = Cnt + 1
                            myObject.Description = DataEntryFieldDefArray(Cnt).FieldAsString

                            ' Finish from page 1 runs the second-to-die test here, because the
                            ' joint insured person is only entered on page 2. More goes on to page
                            ' 2 without this test.
                            Select Case DataEntryActionCode
                                Case DataEntryAction.FINISHBUTTON
                                    ' Lastly, do not accept null SECOND-TO-DIE policies; no one would issue such a policy having neither a primary insured or a joint insured person.
                                    IsOK = TestSecondToDieInsurance(myObject)
                                    If Not IsOK Then
                                        ' Wait for correction
                                        NextStep = NextStep
                                        DataEntryForInsurance = DataEntryAction.WAITFORBUTTON
                                    Else
                                        DataEntryForInsurance = DataEntryAction.FINISHED
                                    End If

                                Case DataEntryAction.MOREBUTTON
                                    ' RECURSIVE is returned after NextStep is pointed at
                                    ' SETUPPAGE2, so the next step builds page 2.
                                    NextStep = DataEntryStep.SETUPPAGE2
                                    DataEntryForInsurance = DataEntryAction.RECURSIVE
                            End Select
                        End If
                End Select


            Case DataEntryStep.SETUPPAGE2
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpInsurances2
                RemoveDataEntryControls(Panel1)
                ListOfChoices = 20
                ' The doubled quotes put literal quotation marks around the policy title in the
                ' prompt.
                HelpMessage = "Enter more information about insurance policy """ & myObject.Title & """."
                HelpMessage = HelpMessage & vbCrLf & "The premium amount is the yearly payment amount."
                If myObject.SecondToDiePolicy = True Then
                    HelpMessage = HelpMessage & vbCrLf & vbCrLf
                    HelpMessage = HelpMessage & "A ""Second-To-Die Policy"" needs a joint insured person, normally the other spouse."
                End If
                HelpMessage = HelpMessage & vbCrLf
                LabelPrompt = CreateLabel(Panel1, HelpMessage, ListOfChoices, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                BottomControl = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                ListOfChoices = 7
                ReDim DataEntryFieldDefArray(50)

                Cnt = 0
                ' The joint insured field appears only for second-to-die policies, which shifts
                ' the later indices. With it, benefit is at 1 and premium at 2; without it, they
                ' are at 0 and 1. The response step tests the same flag to read them back.
                If myObject.SecondToDiePolicy = True Then
                    DataEntryFieldDefArray(Cnt).FieldLabel = "Joint Insured Person:"
                    DataEntryFieldDefArray(Cnt).FieldInitialValue = CStr(myObject.JointInsuredPerson)
                    DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPECOMBO
                    DataEntryFieldDefArray(Cnt).FieldFillListOption = FILLLISTPERSONS
                    DataEntryFieldDefArray(Cnt).FieldEditTest = 144
                    Cnt = Cnt + 1
                End If

                DataEntryFieldDefArray(Cnt).FieldLabel = "Benefit Amount:"
                ' Amounts are prefilled only when positive, so a zero amount leaves the field
                ' blank rather than showing 0.
                If CType(myObject.BenefitAmount > 0, Boolean) Then DataEntryFieldDefArray(Cnt).FieldInitialValue = FormatDollars(myObject.BenefitAmount, "###,###,###,##0")
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(Cnt).FieldEditTest = 133
                Cnt = Cnt + 1

                DataEntryFieldDefArray(Cnt).FieldLabel = "Premium Amount:"
                If CType(myObject.PremiumAmount > 0, Boolean) Then DataEntryFieldDefArray(Cnt).FieldInitialValue = FormatDollars(myObject.PremiumAmount, "###,###,###,##0")
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDMONEY

                ' Trimming leaves two or three entries, depending on whether the joint insured
                ' field was added.
                ReDim Preserve DataEntryFieldDefArray(Cnt)
                TopControl = LayOutControls(Panel2, ListOfChoices, DataEntryFieldDefArray)

                ' Finish is always enabled here, because the response step runs the second-to-die
                ' test before finishing.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                ' More is enabled only for variable policies, so other policies end on this page.
                If myObject.VariablePolicy = True Then
                    MoreToolStripButton.Enabled = True
                Else
                    MoreToolStripButton.Enabled = False
                End If
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE2
                DataEntryForInsurance = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE2
                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON
                        DataEntryForInsurance = DataEntryAction.CANCELLED

                    ' Back rebuilds page 1 from myObject; values typed on page 2 are not stored,
                    ' because retrieval runs only for More and Finish.
                    Case DataEntryAction.BACKBUTTON
                        NextStep = DataEntryStep.SETUPPAGE1
                        DataEntryForInsurance = DataEntryAction.RECURSIVE

                    Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON
                        IsOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not IsOK Then
                            ' Wait for correction
                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            DataEntryForInsurance = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Retrieve entered data
                            Cnt = 0
                            ' The condition must match the one used when building the page, so
                            ' that Cnt lands on the benefit field in both cases.
                            If myObject.SecondToDiePolicy = True Then
                                myObject.JointInsuredPerson = DataEntryFieldDefArray(Cnt).FieldAsString
                                Cnt = Cnt + 1
                            End If

                            myObject.BenefitAmount = DataEntryFieldDefArray(Cnt).FieldAsCurrency
                            Cnt = Cnt + 1

                            ' Premium is the last entry, at index 1 or 2.
                            myObject.PremiumAmount = DataEntryFieldDefArray(Cnt).FieldAsCurrency

                            ' Lastly, do not accept null SECOND-TO-DIE policies; no one would issue such a policy having neither a primary insured or a joint insured person.
                            IsOK = TestSecondToDieInsurance(myObject)
                            If Not IsOK Then
                                ' Wait for correction
                                NextStep = NextStep
                                DataEntryForInsurance = DataEntryAction.WAITFORBUTTON
                            Else

                                Select Case DataEntryActionCode
                                    Case DataEntryAction.FINISHBUTTON
                                        DataEntryForInsurance = DataEntryAction.FINISHED

                                    Case DataEntryAction.MOREBUTTON
                                        ' Page 3 is reached only from here, after the
                                        ' second-to-die test has passed.
                                        NextStep = DataEntryStep.SETUPPAGE3
                                        DataEntryForInsurance = DataEntryAction.RECURSIVE
                                End Select
                            End If
                        End If
                End Select



            Case DataEntryStep.SETUPPAGE3
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpInsurances3
                RemoveDataEntryControls(Panel1)
                ListOfChoices = 20
                ' The prompt explains that the rates entered here override the plan's global
                ' values for this account only.
                HelpMessage = "Enter more information about Insurance account """ & myObject.Title & """."
                HelpMessage = HelpMessage & vbCrLf & vbCrLf
                HelpMessage = HelpMessage & "You will be asked to estimate the yearly earnings percentage rate and standard deviation for all your investment accounts. These are the plan's global values that will be applied to each account, unless you indicate differently here."
                HelpMessage = HelpMessage & vbCrLf & vbCrLf
                HelpMessage = HelpMessage & "If the earnings rate in this insurance account is different than the global earnings rate, indicate this specific rate below."
                HelpMessage = HelpMessage & " If the standard deviation of this earnings rate is different than the global value, indicate this specific value below."
                HelpMessage = HelpMessage & vbCrLf
                LabelPrompt = CreateLabel(Panel1, HelpMessage, ListOfChoices, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                BottomControl = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                ListOfChoices = 7
                ReDim DataEntryFieldDefArray(50)

                Cnt = 0
                DataEntryFieldDefArray(Cnt).FieldLabel = "Present Cash Value Of Variable Policy:"
                ' The present cash value is prefilled only when it is positive.
                If CType(myObject.StartingValue > 0, Boolean) Then DataEntryFieldDefArray(Cnt).FieldInitialValue = FormatDollars(myObject.StartingValue, "###,###,###,##0")
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDMONEY
                Cnt = Cnt + 1

                ' Focus goes to the earnings rate field, not the first field.
                DataEntryFieldDefArray(Cnt).FieldHasFocus = True
                DataEntryFieldDefArray(Cnt).FieldLabel = "Specific Earnings Percentage Rate:"
                ' A stored rate of -1 shows as an empty field; any other value is formatted with
                ' ModuleSubRoutines.FormatPercent, named in full rather than VB's built-in
                ' FormatPercent.
                If CType(myObject.SpecificROIForThisAccount = -1, Boolean) Then DataEntryFieldDefArray(Cnt).FieldInitialValue = "" Else DataEntryFieldDefArray(Cnt).FieldInitialValue = ModuleSubRoutines.FormatPercent(myObject.SpecificROIForThisAccount)
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDPERCENT
                Cnt = Cnt + 1

                DataEntryFieldDefArray(Cnt).FieldLabel = "Specific Earnings Standard Deviation:"
                ' The standard deviation is shown only when both values are set: if either is -1,
                ' the field is blank, so a deviation with no rate is never displayed.
                If CType(myObject.SpecificROIForThisAccount = -1 Or myObject.SpecificSDForThisAccountROI = -1, Boolean) Then DataEntryFieldDefArray(Cnt).FieldInitialValue = "" Else DataEntryFieldDefArray(Cnt).FieldInitialValue = ModuleSubRoutines.FormatPercent(myObject.SpecificSDForThisAccountROI)
                DataEntryFieldDefArray(Cnt).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(Cnt).FieldEditTest = FIELDPERCENT

                ReDim Preserve DataEntryFieldDefArray(Cnt)
                TopControl = LayOutControls(Panel2, ListOfChoices, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                ' More is disabled because this is the last page.
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE3
                DataEntryForInsurance = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE3
                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON
                        DataEntryForInsurance = DataEntryAction.CANCELLED

                    Case DataEntryAction.BACKBUTTON
                        ' Back rebuilds page 2 from myObject and drops any values typed on this
                        ' page.
                        NextStep = DataEntryStep.SETUPPAGE2
                        DataEntryForInsurance = DataEntryAction.RECURSIVE

                    Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON
                        IsOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not IsOK Then
                            ' Wait for correction
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            DataEntryForInsurance = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Retrieve entered data
                            SDForThisAccount = CType(DataEntryFieldDefArray(2).FieldAsSingle, Decimal)
                            ReturnThisAccount = CType(DataEntryFieldDefArray(1).FieldAsSingle, Decimal)
                            ' A deviation with no rate is rejected. For example, a rate read as -1
                            ' with a deviation of 2 shows the message and waits, while a rate of 5
                            ' with a deviation of -1 is accepted.
                            If SDForThisAccount >= 0 And ReturnThisAccount < 0 Then
                                ShowMsgBox("You mistakenly have specified a standard deviation without a corresponding specific earnings rate.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE3
                                DataEntryForInsurance = DataEntryAction.WAITFORBUTTON
                            Else
                                ' Cash value, rate and deviation are stored from indices 0, 1 and
                                ' 2, with each Single converted to Decimal.
                                Cnt = 0
                                myObject.StartingValue = DataEntryFieldDefArray(Cnt).FieldAsCurrency
                                Cnt = Cnt + 1

                                myObject.SpecificROIForThisAccount = CType(DataEntryFieldDefArray(Cnt).FieldAsSingle, Decimal)
                                Cnt = Cnt + 1

                                myObject.SpecificSDForThisAccountROI = CType(DataEntryFieldDefArray(Cnt).FieldAsSingle, Decimal)

                                ' Apart from Cancel and Back, this page always ends the wizard,
                                ' because More is disabled here.
                                DataEntryForInsurance = DataEntryAction.FINISHED
                            End If
                        End If
                End Select

        End Select
    End Function

End Class
