' Runs the withdrawal (payout) step of the data entry dialog as a small state machine driven by
' NextStep, for the withdrawal item held in myObject. On the PAYOUTINSTRUCTIONS call it fills
' DataEntryFieldDefArray with ten field definitions, lays them out in Panel2 and returns
' WAITFORBUTTON. On the PROCESSRESPONSE1 call it reacts to DataEntryActionCode: it validates the
' fields, copies them back into myObject by the same index order, and then checks that exactly one
' kind of withdrawal was chosen. The build and read-back orders must stay aligned, including the
' seventh field, which depends on the account type.
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    '########################## ACCOUNT WITHDRAWAL ########################'

    Private Function DataEntryForPayout() As DataEntryAction
        Dim MyAccount As PlanItem
        Dim PanelHeight As Integer
        Dim LabelPromptBottom As Integer
        Dim Panel2Bottom As Integer
        Dim Index As Integer
        Dim VerticalSkip As Integer
        Dim PromptText As String
        Dim OKFlag As Boolean
        Dim ReturnedAction As DataEntryAction

        ' The account is the grandparent of the withdrawal item; only its type flags are used, to
        ' choose which field goes in slot 6, both when building the fields and when reading them
        ' back.
        MyAccount = myObject.Parent.Parent

        Select Case NextStep
            '******************************************
            Case DataEntryStep.PAYOUTINSTRUCTIONS
                'Enter withdrawal instructions into the data.

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpWithdrawals1
                Me.Text = "Forecaster Data Entry - Withdrawal Data"

                ' A start year of zero or less marks a new, empty instruction, so the start year
                ' defaults to the current year and is prefilled in field 4; for example a new item
                ' opened this year shows this year.
                If myObject.PayoutStartYear <= 0 Then
                    InitialEmptyForm = True
                    myObject.PayoutStartYear = Year(Now)

                Else
                    InitialEmptyForm = False
                End If

                ' Controls from any earlier step are removed so the new fields do not stack on top
                ' of them.
                Call RemoveDataEntryControls(Panel1)

                ' The base height is scaled for the display, e.g. a vertical scale of 1.25 gives
                ' CInt(712.5) = 712, since CInt rounds halves to even.
                Me.Height = CInt(570.0F * ScalePercentageVertical)
                Panel1.Height = Panel1.Height + 30

                PanelHeight = 20

                PromptText = "Specific withdrawals from an account can be used as part of the total amount collected for your yearly living expenses."
                PromptText = PromptText & " The amount collected from other accounts is decreased by the amount specifically withdrawn by this instruction."
                PromptText = PromptText & " Normally, this instruction is not needed, as your living expenses are collected automatically from all ellgible accounts."
                PromptText = PromptText & " Use this to cover special payments that you want to include in the amount collected for your total yearly living expenses."
                PromptText = PromptText & vbCrLf & vbCrLf
                PromptText = PromptText & "Enter information about this withdrawal from your account."
                PromptText = PromptText & " All figures are on an annual basis."
                PromptText = PromptText & vbCrLf

                ' The prompt label is created with its top at PanelHeight (20) and a width 60 less
                ' than Panel1.
                LabelPrompt = CreateLabel(Panel1, PromptText, PanelHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                LabelPromptBottom = LabelPrompt.Height

                ' Panel2 is created relative to the prompt label, and PanelHeight is reset to 7 as
                ' the starting vertical offset handed to LayOutControls.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                PanelHeight = 7

                ' Fifty-one slots are allocated up front and trimmed at the end to just the fields
                ' defined.
                ReDim DataEntryFieldDefArray(50)

                Index = 0
                ' Remembers the slot of the income-only checkbox (0) so TestDataEntered can be
                ' told which field it is.
                WithdrawIncomeOnlyIndex = Index
                DataEntryFieldDefArray(Index).FieldLabel = "Withdraw Realized Gain Only:"
                If myObject.PayoutIncomeOnly Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = "1"
                End If
                DataEntryFieldDefArray(Index).FieldType = ControlArray.CHECKBOXINPUT
                DataEntryFieldDefArray(Index).FieldEditTest = TestIsBool

                Index = Index + 1
                ' The amount field is the one that receives focus when the controls are laid out.
                DataEntryFieldDefArray(Index).FieldHasFocus = True
                DataEntryFieldDefArray(Index).FieldLabel = "Amount To Withdraw:"
                ' Zero or negative amounts leave the field blank rather than showing 0, and the
                ' same applies to the other numeric fields below.
                If myObject.PayoutAmount > 0 Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = FormatDollars(myObject.PayoutAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(Index).FieldType = ControlArray.STRINGINPUT
                DataEntryFieldDefArray(Index).FieldEditTest = TestIsDollarAmount

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Withdraw This Percentage:"
                If myObject.PayoutPercent > 0 Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = FormatPercent(myObject.PayoutPercent)
                Else
                    DataEntryFieldDefArray(Index).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(Index).FieldType = ControlArray.PERCENTINPUT
                DataEntryFieldDefArray(Index).FieldEditTest = TestIsPercent

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Sweep Balance To Take All Remaining:"
                If myObject.SweepBalance Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = "1"
                End If
                DataEntryFieldDefArray(Index).FieldType = ControlArray.CHECKBOXINPUT
                DataEntryFieldDefArray(Index).FieldEditTest = TestIsBool

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Withdrawal Start Year:"
                If myObject.PayoutStartYear > 0 Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = CType(myObject.PayoutStartYear, String)
                End If
                DataEntryFieldDefArray(Index).FieldType = ControlArray.STRINGINPUT
                DataEntryFieldDefArray(Index).FieldEditTest = TestIsStartYear

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Withdrawal Duration Years:"
                If myObject.PayoutPeriodYears > 0 Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = CType(myObject.PayoutPeriodYears, String)
                End If
                DataEntryFieldDefArray(Index).FieldType = ControlArray.STRINGINPUT
                DataEntryFieldDefArray(Index).FieldEditTest = TestIsInteger

                ' Only a traditional IRA (not a Roth IRA, Roth 401k or 457 plan) gets the
                ' no-penalty distribution checkbox in slot 6; every other account gets the
                ' index-rate field there instead. Either way the list ends with ten entries,
                ' indices 0 to 9.
                If MyAccount.ObjectType = "ira" AndAlso MyAccount.RothIRA = False AndAlso MyAccount.Roth401kPlan = False AndAlso MyAccount.Normal457Plan = False Then
                    Index = Index + 1
                    DataEntryFieldDefArray(Index).FieldLabel = "Special Early Distribution With No Penalty Tax:" & vbCrLf & _
                                                                "      (e.g. IRS 72( t)/(q) Distribution)"
                    DataEntryFieldDefArray(Index).FieldInitialValue = CStr(myObject.DistributionHasNoPenaltyTax)
                    DataEntryFieldDefArray(Index).FieldType = ControlArray.CHECKBOXINPUT
                    DataEntryFieldDefArray(Index).FieldEditTest = TestIsBool

                Else
                    Index = Index + 1
                    DataEntryFieldDefArray(Index).FieldLabel = "If This Withdrawal Is Indexed, Enter Annual Rate:"
                    If myObject.IndexRate > 0 Then
                        DataEntryFieldDefArray(Index).FieldInitialValue = FormatPercent(myObject.IndexRate)
                    Else
                        DataEntryFieldDefArray(Index).FieldInitialValue = ""
                    End If
                    DataEntryFieldDefArray(Index).FieldType = ControlArray.PERCENTINPUT
                    DataEntryFieldDefArray(Index).FieldEditTest = TestIsPercent
                End If

                Index = Index + 1
                ' Slot 7 is a separator line with no input; it still takes a slot, so the
                ' read-back must step over it.
                DataEntryFieldDefArray(Index).FieldAsInteger = 1
                DataEntryFieldDefArray(Index).FieldType = ControlArray.LINE
                DataEntryFieldDefArray(Index).FieldEditTest = TestIsNoEditTest

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Description:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(Index).FieldType = ControlArray.MULTILINEINPUT
                DataEntryFieldDefArray(Index).FieldEditTest = TestIsAnyString

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Disabled:"
                DataEntryFieldDefArray(Index).FieldInitialValue = CStr(myObject.IgnoreNow)
                DataEntryFieldDefArray(Index).FieldType = ControlArray.CHECKBOXINPUT
                DataEntryFieldDefArray(Index).FieldEditTest = TestIsBool

                ' Trims the array to Index + 1 = 10 entries so LayOutControls sees only defined
                ' fields.
                ReDim Preserve DataEntryFieldDefArray(Index)
                Panel2Bottom = LayOutControls(Panel2, PanelHeight, DataEntryFieldDefArray)

                ' The instruction is a single page, so only Finish and Cancel are offered; Back
                ' and More stay disabled.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                ' The next call to this method handles the button press, and WAITFORBUTTON tells
                ' the caller to wait for the user meanwhile.
                NextStep = DataEntryStep.PROCESSRESPONSE1
                ReturnedAction = DataEntryAction.WAITFORBUTTON

                '******************************************
            Case DataEntryStep.PROCESSRESPONSE1
                'Process responses from the data entry dialog.

                Select Case DataEntryActionCode
                    '##############################################################
                    Case DataEntryButtonName.Cancelled
                        'Give up.

                        ReturnedAction = DataEntryAction.CANCELLED

                        '##############################################################
                    Case DataEntryButtonName.Finish, DataEntryButtonName.Proceed
                        'Finish inputting data for a planitem.

                        OKFlag = TestDataEntered(myObject, DataEntryFieldDefArray, -1, WithdrawIncomeOnlyIndex)
                        ' When the field-level edit tests fail, the step stays at PROCESSRESPONSE1
                        ' so the same controls remain open for correction.
                        If OKFlag = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            ReturnedAction = DataEntryAction.WAITFORBUTTON

                        Else
                            ' Values are read back in exactly the order they were defined above,
                            ' slot by slot.
                            Index = 0
                            myObject.PayoutIncomeOnly = DataEntryFieldDefArray(Index).FieldAsBoolean

                            Index = Index + 1
                            myObject.PayoutAmount = DataEntryFieldDefArray(Index).FieldAsCurrency

                            Index = Index + 1
                            ' Percent fields come back as Single and are converted to Decimal for
                            ' storage.
                            myObject.PayoutPercent = CType(DataEntryFieldDefArray(Index).FieldAsSingle, Decimal)

                            Index = Index + 1
                            myObject.SweepBalance = DataEntryFieldDefArray(Index).FieldAsBoolean

                            Index = Index + 1
                            myObject.PayoutStartYear = DataEntryFieldDefArray(Index).FieldAsInteger

                            Index = Index + 1
                            myObject.PayoutPeriodYears = DataEntryFieldDefArray(Index).FieldAsInteger

                            ' Repeats the test from the build step so slot 6 is read as the same
                            ' kind of field that was created there.
                            If MyAccount.ObjectType = "ira" AndAlso MyAccount.RothIRA = False AndAlso MyAccount.Roth401kPlan = False AndAlso MyAccount.Normal457Plan = False Then
                                Index = Index + 1
                                myObject.DistributionHasNoPenaltyTax = DataEntryFieldDefArray(Index).FieldAsBoolean
                            Else
                                Index = Index + 1
                                myObject.IndexRate = CType(DataEntryFieldDefArray(Index).FieldAsSingle, Decimal)
                            End If

                            ' The first increment steps past the separator line in slot 7, leaving
                            ' Index at 8 for the description.
                            Index = Index + 1
                            Index = Index + 1
                            myObject.Description = DataEntryFieldDefArray(Index).FieldAsString

                            Index = Index + 1
                            myObject.IgnoreNow = DataEntryFieldDefArray(Index).FieldAsBoolean

                            ' These checks run after myObject has already been updated, so a
                            ' rejected entry stays in myObject while the dialog waits for the user
                            ' to correct it.
                            If myObject.PayoutStartYear <= 0 Then
                                ShowMsgBox("You have mistakenly specified a withdrawal without a start year. Please specify a year.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                ReturnedAction = DataEntryAction.WAITFORBUTTON

                            ElseIf myObject.SweepBalance AndAlso (myObject.PayoutPercent > 0 OrElse myObject.PayoutIncomeOnly OrElse (myObject.PayoutAmount > 0)) Then
                                ' Sweeping the balance excludes every other withdrawal kind; for
                                ' example, sweep plus an amount of 5,000 lands here.
                                ShowMsgBox("You have mistakenly specified multiple withdrawals. Please specify one only.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                ReturnedAction = DataEntryAction.WAITFORBUTTON

                            ElseIf (myObject.PayoutPercent > 0 AndAlso (myObject.PayoutIncomeOnly OrElse myObject.PayoutAmount > 0)) Then
                                ' By this point sweep is off, so this catches a percentage
                                ' combined with income-only or with a fixed amount.
                                ShowMsgBox("You have mistakenly specified both a percentage amount and another amount for this withdrawal. Please specify one only.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                ReturnedAction = DataEntryAction.WAITFORBUTTON

                            ElseIf myObject.PayoutIncomeOnly And myObject.PayoutAmount > 0 Then
                                ' And evaluates both sides without short-circuiting, but the
                                ' result is the same as AndAlso here.
                                ShowMsgBox("You have mistakenly specified" & " a withdrawal of income only together with specified amount for this withdrawal. Please specify one only.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                ReturnedAction = DataEntryAction.WAITFORBUTTON

                            ElseIf myObject.SweepBalance = False AndAlso myObject.PayoutIncomeOnly = False AndAlso myObject.PayoutAmount <= 0 AndAlso myObject.PayoutPercent <= 0 Then
                                ' Catches the case where all four withdrawal kinds are off or
                                ' zero.
                                ShowMsgBox("You have not specified any withdrawal. Please specify one.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                ReturnedAction = DataEntryAction.WAITFORBUTTON

                            Else
                                ' Reaching here means exactly one of sweep, percentage,
                                ' income-only or fixed amount was chosen.
                                ReturnedAction = DataEntryAction.FINISHED

                            End If
                        End If

                End Select

        End Select

        ' If DataEntryActionCode or NextStep matches no case, ReturnedAction is returned with its
        ' default enum value.
        Return ReturnedAction

    End Function


End Class
