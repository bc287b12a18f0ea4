' Runs the IRA and retirement-plan data entry as a small state machine driven by NextStep,
' advancing one step per call. Each setup step clears Panel1, writes a help text and prompt, fills
' DataEntryFieldDefArray with field definitions, lays them out in Panel2, sets NextStep to the
' matching process step and returns WAITFORBUTTON. Each process step reads DataEntryActionCode,
' runs TestDataEntered, then copies the field values into myObject by position, so the index order
' in a setup step must match the order its process step reads. The value -1 in the
' account-specific rate properties means no account-specific value, and it is shown as a blank
' field.
Partial Class FormDataEntry
    Inherits System.Windows.Forms.Form

    Private Function DataEntryForIra() As DataEntryAction

        Dim DataEntryResponse As DataEntryAction

        Dim iCtl As Integer
        Dim YPos As Integer
        Dim xSize As Integer
        Dim ySize As Integer
        Dim PanelSize As Integer

        Dim TestResponse As Boolean
        Dim ResponseMessage As String

        ' Page 3 reads the earnings rate and deviation into these locals first, so it can check
        ' them together before anything is written to myObject.
        Dim SpecificROI As Decimal
        Dim SpecificSD As Decimal

        ' NextStep was set by the previous call, so each call either builds a page or handles the
        ' button click for the page built last time.
        Select Case NextStep

            Case DataEntryStep.SETUPPAGE1

                DataEntryRichTextBox.Rtf = My.Resources.HelpIras1

                Me.Text = "Forecaster Data Entry - IRA-401(k) Data"

                ' An empty Title means the account is new, so defaults are set here instead of
                ' loading existing values into the page.
                If Len(Me.myObject.Title) = 0 Then
                    InitialEmptyForm = True

                    Me.myObject.SingleLifeExpectancyPayoutOption = True
                    Me.myObject.RecalculationLifeExpectancyCalculation = True

                    ' -1 marks each rate as not set for this account, and page 3 shows such values
                    ' as blank fields.
                    Me.myObject.SpecificROIForThisAccount = -1
                    Me.myObject.SpecificSDForThisAccountROI = -1
                    Me.myObject.SpecificFedTaxRateForThisAccount = -1
                    Me.myObject.SpecificStateTaxRateForThisAccount = -1

                    Me.myObject.UserSpecifiedFedTaxRate = -1
                    Me.myObject.UserSpecifiedStateTaxRate = -1
                Else
                    InitialEmptyForm = False

                    ' For a non-Roth account, the account's own tax rates are copied into the
                    ' UserSpecified pair. PROCESSRESPONSE1 restores from that pair when the
                    ' account is not Roth, so a saved rate such as 0.25 is still there after page
                    ' 1 is accepted.
                    If (Me.myObject.RothIRA = False AndAlso Me.myObject.Roth401kPlan = False) Then
                        Me.myObject.UserSpecifiedFedTaxRate = Me.myObject.SpecificFedTaxRateForThisAccount
                        Me.myObject.UserSpecifiedStateTaxRate = Me.myObject.SpecificStateTaxRateForThisAccount
                    End If
                End If

                ' Removes the controls of whatever page was shown before, because each setup step
                ' builds its page from scratch.
                RemoveDataEntryControls(Me.Panel1)

                ' The form height is scaled by the vertical scale factor, while Panel1 grows by
                ' 130 from its current height each time this step runs.
                Me.Height = 620 * Globals.ScalePercentageVertical
                Me.Panel1.Height += 130

                PanelSize = 12
                ResponseMessage = "IRA and other retirement plans have special rules regarding distributions and taxes. For example: "
                ResponseMessage &= " A 457 plan is not subject to an early withdrawal penalty tax."
                ResponseMessage &= " A 401(k) plan is normally transferred in whole to an IRA account when you retire."
                ResponseMessage &= " (Specify a transfer instructions in order for Forecaster to show this.)"
                ResponseMessage &= " Roth 401(k)s are transferred to Roth IRAs."
                ResponseMessage &= " Roth IRAs do not have minimum distribution requirements."
                ResponseMessage &= vbCrLf
                ResponseMessage &= vbCrLf
                ResponseMessage &= " For traditional IRAs, minimum distribution withdrawals start automatically in the year you are 70½."
                ResponseMessage &= " Withdrawals normally start after age 59½  after tax normal accounts are exhausted."
                ResponseMessage &= " Earlier withdrawals before age 59½, if needed to fund living expenses, will be done with penalty tax."
                ' The prompt label is placed at left 12 and top 30 and spans the panel width less
                ' 60. Panel2 is then created relative to this label.
                LabelPrompt = CreateLabel(Me.Panel1, ResponseMessage, PanelSize, 30, Me.Panel1.Width - 60, ContentAlignment.TopLeft)
                ySize = LabelPrompt.Height

                Panel2 = CreatePanel2(Me.Panel1, LabelPrompt)

                PanelSize = 7

                ' The array is first made large enough for any page, then trimmed to the fields
                ' actually defined before layout.
                ReDim Me.DataEntryFieldDefArray(50)

                iCtl = 0
                ' The first field gets the initial input focus.
                Me.DataEntryFieldDefArray(iCtl).FieldHasFocus = True

                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "IRA Or Other Plan Title:"
                Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = Me.myObject.Title
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.TEXTBOX
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.NOTBLANK_TEST_EDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "Owner:"
                Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = Me.myObject.Owner
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.COMBOBOX
                Me.DataEntryFieldDefArray(iCtl).FieldFillListOption = DataEntryFillListOption.OWNERNAMELIST
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.DEFINED_TESTOWNERNAME

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "Starting Value:"
                ' A zero starting value is left out, so a new account shows an empty box and not
                ' "0".
                If Me.myObject.StartingValue > 0 Then
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(Me.myObject.StartingValue, "###,###,###,##0")
                End If
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.CURRENCYTEXTBOX
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.CURRENCY_TEST_EDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "Cost Basis For This" & vbCrLf & "Traditional IRA, If Any: "
                If Me.myObject.CostBasis > 0 Then
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(Me.myObject.CostBasis, "###,###,###,##0")
                End If
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.CURRENCYTEXTBOX
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.CURRENCY_TEST_EDIT

                iCtl = iCtl + 1
                ' This is a static entry with no edit test. The process step skips its index
                ' without reading it.
                Me.DataEntryFieldDefArray(iCtl).FieldAsInteger = 1
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.STATICTEXTBOX
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.NULLEDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "This Is A Traditional IRA:"
                ' The traditional button is preselected only when none of the four other plan
                ' flags is set. No property stores "traditional"; it is implied when all four
                ' flags are false.
                If (Me.myObject.RothIRA = False AndAlso _
                    Me.myObject.Normal401kPlan = False AndAlso _
                    Me.myObject.Roth401kPlan = False AndAlso _
                    Me.myObject.Normal457Plan = False) Then
                    ' "1" as the initial value marks this radio button as the selected one in its
                    ' group.
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = "1"
                End If
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.RADIOBUTTON
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.RADIOBUTTON_TEST_EDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "This Is A Roth IRA:"
                If Me.myObject.RothIRA = True Then
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = "1"
                End If
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.RADIOBUTTON
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.RADIOBUTTON_TEST_EDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "This Is A 401(k) Account:"
                If Me.myObject.Normal401kPlan = True Then
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = "1"
                End If
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.RADIOBUTTON
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.RADIOBUTTON_TEST_EDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "This Is A Roth 401(k) Account:"
                If Me.myObject.Roth401kPlan = True Then
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = "1"
                End If
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.RADIOBUTTON
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.RADIOBUTTON_TEST_EDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "This Is A 457 Account:"
                If Me.myObject.Normal457Plan = True Then
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = "1"
                End If
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.RADIOBUTTON
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.RADIOBUTTON_TEST_EDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldAsInteger = 1
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.STATICTEXTBOX
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.NULLEDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "Description:"
                Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = Me.myObject.Description
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.MULTILINETEXTBOX
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.ANYTEXT_TEST_EDIT

                ' Trims the array to the last index used, 11 here, so it holds 12 entries and
                ' LayOutControls sees no unused slots.
                ReDim Preserve Me.DataEntryFieldDefArray(iCtl)

                YPos = LayOutControls(Me.Panel2, _
                                      PanelSize, _
                                      Me.DataEntryFieldDefArray)

                ' Back is disabled because this is the first page. More leads on to the rate page.
                Me.FinishToolStripButton.Enabled = True
                Me.CancelToolStripButton.Enabled = True
                Me.BackToolStripButton.Enabled = False
                Me.MoreToolStripButton.Enabled = True

                Me.ToolStrip1.Enabled = True

                Me.NextStep = DataEntryStep.PROCESSRESPONSE1

                DataEntryResponse = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1

                ' DataEntryActionCode holds the toolbar button the user clicked.
                Select Case Me.DataEntryActionCode

                    Case ToolStripItemClicked.CancelToolStripButton
                        DataEntryResponse = DataEntryAction.CANCELLED

                    Case ToolStripItemClicked.FinishToolStripButton, ToolStripItemClicked.MoreToolStripButton

                        ' If this check fails, the page stays up and nothing is copied into
                        ' myObject.
                        TestResponse = TestDataEntered(Me.myObject, _
                                                      Me.DataEntryFieldDefArray, _
                                                      -1, _
                                                      -1)

                        If Not TestResponse Then
                            Me.NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntryResponse = DataEntryAction.WAITFORBUTTON
                        Else

                            ' These indices must follow the order used in SETUPPAGE1: 0 Title, 1
                            ' Owner, 2 StartingValue, 3 CostBasis, 5 to 9 the plan-type buttons,
                            ' 11 Description.
                            iCtl = 0
                            Me.myObject.Title = Me.DataEntryFieldDefArray(iCtl).FieldAsString

                            iCtl = iCtl + 1
                            Me.myObject.Owner = Me.DataEntryFieldDefArray(iCtl).FieldAsString

                            iCtl = iCtl + 1
                            Me.myObject.StartingValue = Me.DataEntryFieldDefArray(iCtl).FieldAsCurrency

                            iCtl = iCtl + 1
                            Me.myObject.CostBasis = Me.DataEntryFieldDefArray(iCtl).FieldAsCurrency
                            ' This overwrites any earlier adjusted basis each time page 1 is
                            ' accepted.
                            Me.myObject.AdjustedCostBasis = Me.myObject.CostBasis    ' this was original basis for new account, init to be same as current cost basis

                            ' Index 4 is the static entry, so it is skipped.
                            iCtl = iCtl + 1

                            ' Index 5 is the traditional button. It is skipped because traditional
                            ' is stored as all four flags being false.
                            iCtl = iCtl + 1

                            iCtl = iCtl + 1
                            Me.myObject.RothIRA = Me.DataEntryFieldDefArray(iCtl).FieldAsBoolean

                            iCtl = iCtl + 1
                            Me.myObject.Normal401kPlan = Me.DataEntryFieldDefArray(iCtl).FieldAsBoolean

                            iCtl = iCtl + 1
                            Me.myObject.Roth401kPlan = Me.DataEntryFieldDefArray(iCtl).FieldAsBoolean

                            iCtl = iCtl + 1
                            Me.myObject.Normal457Plan = Me.DataEntryFieldDefArray(iCtl).FieldAsBoolean

                            ' Index 10 is the second static entry.
                            iCtl = iCtl + 1

                            iCtl = iCtl + 1
                            Me.myObject.Description = Me.DataEntryFieldDefArray(iCtl).FieldAsString

                            ' A cost basis is only accepted for traditional IRAs and normal
                            ' 401(k)s. The values above are already written to myObject when this
                            ' check returns the user to the page.
                            If Me.myObject.CostBasis > 0 AndAlso (Me.myObject.RothIRA OrElse Me.myObject.Roth401kPlan OrElse Me.myObject.Normal457Plan) Then

                                ShowMsgBox("You have mistakenly specified a cost basis for a Roth account or a 457 account.", _
                                       MsgBoxStyle.Exclamation, _
                                       "Forecaster", _
                                       MessageBoxButtons.OK)

                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                Return DataEntryAction.WAITFORBUTTON

                            End If

                            ' A basis larger than the starting value needs confirmation. For
                            ' example, a basis of 50,000 against a value of 40,000 asks the
                            ' question. Answering Yes continues, and answering No keeps the page.
                            If Me.myObject.CostBasis > 0 AndAlso Me.myObject.CostBasis > Me.myObject.StartingValue Then

                                If MsgBoxResult.No = ShowMsgBox("You have specified a cost basis greater than the starting value." & vbCrLf & _
                                                        "Is this correct?", _
                                                                   MsgBoxStyle.Exclamation, _
                                                                   "Forecaster", _
                                                                   MessageBoxButtons.YesNo) Then

                                    NextStep = DataEntryStep.PROCESSRESPONSE1
                                    Return DataEntryAction.WAITFORBUTTON

                                End If

                            End If

                            ' Roth accounts always get 0 for both tax rates. Other accounts get
                            ' the UserSpecified rates, which are -1 for a new account or the
                            ' values last saved on page 3.
                            If Me.myObject.RothIRA = True OrElse Me.myObject.Roth401kPlan = True Then
                                Me.myObject.SpecificFedTaxRateForThisAccount = 0
                                Me.myObject.SpecificStateTaxRateForThisAccount = 0
                            Else
                                Me.myObject.SpecificFedTaxRateForThisAccount = Me.myObject.UserSpecifiedFedTaxRate
                                Me.myObject.SpecificStateTaxRateForThisAccount = Me.myObject.UserSpecifiedStateTaxRate
                            End If

                            ' Finish ends the entry. More moves to the rate page and returns
                            ' RECURSIVE instead of waiting for a button.
                            Select Case Me.DataEntryActionCode
                                Case Is = ToolStripItemClicked.FinishToolStripButton
                                    DataEntryResponse = DataEntryAction.FINISHED
                                Case Is = ToolStripItemClicked.MoreToolStripButton
                                    Me.NextStep = DataEntryStep.SETUPPAGE3
                                    DataEntryResponse = DataEntryAction.RECURSIVE
                            End Select

                        End If

                End Select

            ' The rate page always has the two earnings fields. It has two tax-rate fields as well
            ' only for non-Roth accounts.
            Case DataEntryStep.SETUPPAGE3

                DataEntryRichTextBox.Rtf = My.Resources.HelpIras3

                RemoveDataEntryControls(Me.Panel1)

                PanelSize = 20
                ' The prompt names the account using the title just saved from page 1.
                ResponseMessage = "Enter more information about your account """ & Me.myObject.Title & """."
                ResponseMessage &= vbCrLf & vbCrLf
                ResponseMessage &= "You will be asked to estimate the yearly earnings percentage rate for all your investment accounts. This is the plan's global earnings rate that will be applied to each account, unless you indicate differently."
                ResponseMessage &= vbCrLf & vbCrLf
                ResponseMessage &= "If the earnings rate in this retirement plan account is different than the global earnings rate, indicate this specific rate below."
                ResponseMessage &= " If the standard deviation of this earnings rate is different than the global value, indicate this specific value below."
                ResponseMessage &= vbCrLf & vbCrLf
                ResponseMessage &= "You also will be asked to estimate the effective income tax rate for all your investment accounts. This is the plan's global tax rate that will be applied to each account, unless you indicate differently."
                ResponseMessage &= vbCrLf & vbCrLf
                ResponseMessage &= "If the tax rate for distributions from this IRA account is different than the global tax rate, indicate this specific rate below."
                ResponseMessage &= vbCrLf
                LabelPrompt = CreateLabel(Me.Panel1, ResponseMessage, PanelSize, 30, Me.Panel1.Width - 60, ContentAlignment.TopLeft)
                ySize = LabelPrompt.Height

                Panel2 = CreatePanel2(Me.Panel1, LabelPrompt)

                PanelSize = 7

                ReDim Me.DataEntryFieldDefArray(50)

                iCtl = 0
                Me.DataEntryFieldDefArray(iCtl).FieldHasFocus = True
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "Specific Earnings Percentage Rate:"

                ' The -1 marker is shown as an empty box, and a real rate is formatted as a
                ' percent.
                If Me.myObject.SpecificROIForThisAccount = -1 Then
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ""
                Else
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ModuleSubRoutines.FormatPercent(Me.myObject.SpecificROIForThisAccount)
                End If

                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.PERCENTTEXTBOX
                ' All four fields on this page use the same percent edit test.
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.FEDTAXRATE_TEST_EDIT

                iCtl = iCtl + 1
                Me.DataEntryFieldDefArray(iCtl).FieldLabel = "Specific Earnings Standard Deviation:"
                ' The deviation is shown blank whenever the earnings rate is unset, even if a
                ' deviation is stored.
                If Me.myObject.SpecificROIForThisAccount = -1 Or _
                   Me.myObject.SpecificSDForThisAccountROI = -1 Then
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ""
                Else
                    Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ModuleSubRoutines.FormatPercent(Me.myObject.SpecificSDForThisAccountROI)
                End If
                Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.PERCENTTEXTBOX
                Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.FEDTAXRATE_TEST_EDIT

                ' For Roth accounts, the tax rates are forced to 0 and no tax fields are added, so
                ' the array ends with only indices 0 and 1.
                If Me.myObject.RothIRA = True OrElse Me.myObject.Roth401kPlan = True Then
                    Me.myObject.SpecificFedTaxRateForThisAccount = 0
                    Me.myObject.SpecificStateTaxRateForThisAccount = 0
                Else

                    iCtl = iCtl + 1
                    Me.DataEntryFieldDefArray(iCtl).FieldLabel = "Specific Federal Income Tax Rate:"
                    If Me.myObject.SpecificFedTaxRateForThisAccount = -1 Then
                        Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ""
                    Else
                        Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ModuleSubRoutines.FormatPercent(Me.myObject.SpecificFedTaxRateForThisAccount)
                    End If
                    Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.PERCENTTEXTBOX
                    Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.FEDTAXRATE_TEST_EDIT

                    iCtl = iCtl + 1
                    Me.DataEntryFieldDefArray(iCtl).FieldLabel = "Specific State Income Tax Rate:"
                    If Me.myObject.SpecificStateTaxRateForThisAccount = -1 Then
                        Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ""
                    Else
                        Me.DataEntryFieldDefArray(iCtl).FieldInitialValue = ModuleSubRoutines.FormatPercent(Me.myObject.SpecificStateTaxRateForThisAccount)
                    End If
                    Me.DataEntryFieldDefArray(iCtl).FieldType = DataEntryFieldType.PERCENTTEXTBOX
                    Me.DataEntryFieldDefArray(iCtl).FieldEditTest = DataEntryEditTest.FEDTAXRATE_TEST_EDIT

                End If

                ' The trim leaves 2 entries for Roth accounts and 4 for others. PROCESSRESPONSE3
                ' relies on the same Roth test to know how many entries to read.
                ReDim Preserve Me.DataEntryFieldDefArray(iCtl)

                YPos = LayOutControls(Me.Panel2, _
                                      PanelSize, _
                                      Me.DataEntryFieldDefArray)

                Me.FinishToolStripButton.Enabled = True
                Me.CancelToolStripButton.Enabled = True
                ' This is the last page, so Back is enabled and More is disabled.
                Me.BackToolStripButton.Enabled = True
                Me.MoreToolStripButton.Enabled = False

                Me.ToolStrip1.Enabled = True

                Me.NextStep = DataEntryStep.PROCESSRESPONSE3

                DataEntryResponse = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE3

                Select Case Me.DataEntryActionCode

                    Case ToolStripItemClicked.CancelToolStripButton
                        DataEntryResponse = DataEntryAction.CANCELLED

                    ' Back rebuilds page 1 from myObject. Anything typed on this page but not yet
                    ' accepted is lost.
                    Case ToolStripItemClicked.BackToolStripButton
                        Me.NextStep = DataEntryStep.SETUPPAGE1
                        DataEntryResponse = DataEntryAction.RECURSIVE

                    Case ToolStripItemClicked.FinishToolStripButton, ToolStripItemClicked.MoreToolStripButton

                        TestResponse = TestDataEntered(Me.myObject, _
                                                      Me.DataEntryFieldDefArray, _
                                                      -1, _
                                                      -1)

                        If Not TestResponse Then
                            Me.NextStep = DataEntryStep.PROCESSRESPONSE3
                            DataEntryResponse = DataEntryAction.WAITFORBUTTON
                        Else

                            ' Both values are read before any write so they can be checked as a
                            ' pair.
                            SpecificROI = CDec(Me.DataEntryFieldDefArray(0).FieldAsSingle)
                            SpecificSD = CDec(Me.DataEntryFieldDefArray(1).FieldAsSingle)

                            ' A deviation without a rate is rejected, and nothing on this page is
                            ' written to myObject. For example, a deviation of 0.12 with a rate of
                            ' -1 is refused, while a rate of 0.07 with a deviation of -1 is
                            ' accepted.
                            If SpecificSD >= 0 And SpecificROI < 0 Then

                                ShowMsgBox("You mistakenly have specified a standard deviation without a corresponding specific earnings rate.", _
                                   MsgBoxStyle.Exclamation, _
                                   "Forecaster", _
                                   MessageBoxButtons.OK)

                                NextStep = DataEntryStep.PROCESSRESPONSE3
                                Return DataEntryAction.WAITFORBUTTON

                            End If

                            iCtl = 0
                            Me.myObject.SpecificROIForThisAccount = CDec(Me.DataEntryFieldDefArray(iCtl).FieldAsSingle)

                            iCtl = iCtl + 1
                            Me.myObject.SpecificSDForThisAccountROI = CDec(Me.DataEntryFieldDefArray(iCtl).FieldAsSingle)

                            ' This must be the same Roth test used in SETUPPAGE3. For a Roth
                            ' account the array has only indices 0 and 1, so reading index 2 would
                            ' go past its end.
                            If Me.myObject.RothIRA = False AndAlso Me.myObject.Roth401kPlan = False Then

                                iCtl = iCtl + 1
                                Me.myObject.SpecificFedTaxRateForThisAccount = CDec(Me.DataEntryFieldDefArray(iCtl).FieldAsSingle)

                                ' The user's rate is also kept in UserSpecifiedFedTaxRate, so
                                ' accepting page 1 again copies it back rather than losing it.
                                Me.myObject.UserSpecifiedFedTaxRate = Me.myObject.SpecificFedTaxRateForThisAccount

                                iCtl = iCtl + 1
                                Me.myObject.SpecificStateTaxRateForThisAccount = CDec(Me.DataEntryFieldDefArray(iCtl).FieldAsSingle)

                                Me.myObject.UserSpecifiedStateTaxRate = Me.myObject.SpecificStateTaxRateForThisAccount

                            End If

                            ' Finish and More both complete the entry here, because this is the
                            ' last page.
                            DataEntryResponse = DataEntryAction.FINISHED

                        End If

                End Select

            Case Else

        End Select

        ' The value returned tells the caller whether to wait for a button, run the next step,
        ' finish or cancel.
        Return DataEntryResponse

    End Function

End Class
