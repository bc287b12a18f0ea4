' Runs three data-entry screens on the form: one for a beneficiary, one for a deposit and one for
' a cost (payin). Each is a two-step state machine driven by the shared NextStep field.
' STARTDATAENTRY clears Panel1, builds a prompt label and a DataEntryFieldDefArray of field
' definitions seeded from myObject, lays them out in Panel2 and returns WAITFORBUTTON.
' PROCESSRESPONSE1 then reads DataEntryActionCode, checks the fields with TestDataEntered, copies
' them back into myObject by array position and applies cross-field rules. The read-back indices
' must match the build order exactly, padding rows included.
Option Strict Off
Option Explicit On
Partial Friend Class FormDataEntry
	Inherits System.Windows.Forms.Form
	
	Private n As Decimal
	
	''' <summary>
	''' Builds and then processes the beneficiary screen, chosen by NextStep. The result tells the
	''' caller whether to wait for input, wait for a button, or treat the entry as finished or
	''' cancelled.
	''' </summary>
	Private Function DataEntryForBeneficiary() As DataEntryAction
		
		Dim FinalControlsTop As Integer
		Dim Index, SpacingOption As Integer
		Dim Prompt As String
		
        ' Default result. It is returned unchanged when a button code matches one of the empty
        ' cases below, for example NEXT or BACK.
        DataEntryForBeneficiary = DataEntryAction.WAITFORINPUT
		
		Select Case NextStep
			
			Case DataEntryStep.STARTDATAENTRY
				
				DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpBeneficiaries1
				Me.Text = "Forecaster Data Entry - Beneficiary Data"
				
				' The form counts as empty when the beneficiary has no name yet. This is the only
				' screen here that tests a string rather than an amount.
				InitialEmptyForm = (Len(myObject.BeneficiaryName) = 0)
				
				' Removes the controls left by any earlier screen so that the new prompt and
				' fields are laid out from scratch in Panel1.
				RemoveDataEntryControls(Panel1)
				
				' SpacingOption is 20 when the prompt label is created and 7 when the field rows
				' are laid out at the LayOutControls call.
				SpacingOption = 20
				Prompt = "You can name one or more beneficiaries for your accounts."
				Prompt = Prompt & " For your spouse, this should be the name of an account owned by your spouse."
				Prompt = Prompt & vbCrLf & vbCrLf
				Prompt = Prompt & " Specify a percentage or an amount for each beneficiary."
				Prompt = Prompt & " Each beneficiary is allocated a share of the bequeath according to the percentage or amount indicated, unless the money is exhausted."
				Prompt = Prompt & vbCrLf & vbCrLf
				Prompt = Prompt & "Enter information about a beneficiary for this account."
				Prompt = Prompt & vbCrLf
				
				LabelPrompt = CreateLabel(Panel1, Prompt, SpacingOption, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
				FinalControlsTop = LabelPrompt.Height
				' Panel2 is created in Panel1 relative to LabelPrompt, and all field controls go
				' into Panel2.
				Panel2 = CreatePanel2(Panel1, LabelPrompt)
				
				SpacingOption = 7
				
				' The array is sized generously to 51 slots, filled in order, and trimmed to the
				' used count before layout. Each slot's position is what the response step uses to
				' read its value back.
				ReDim DataEntryFieldDefArray(50)

                Index = 0
                With DataEntryFieldDefArray(Index)
                    .FieldHasFocus = True
                    .FieldLabel = "Beneficiary:"
                    .FieldInitialValue = myObject.BeneficiaryName
                    .FieldType = VariableType.GROUP_BENEFICIARYNAME
                    .FieldFillListOption = FillListOption.BENEFICIARY
                    .FieldEditTest = EditMask.NAME_NOT_BLANK_OR_MY_PARENT
                End With
				
                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Beneficiary's Amount:"
                    ' A zero amount leaves the initial value unset, so the box starts blank
                    ' instead of showing 0. The percentage field below sets an explicit empty
                    ' string for the same case.
                    If myObject.BeneficiaryAmount > 0 Then .FieldInitialValue = FormatDollars(myObject.BeneficiaryAmount, "###,###,###,##0")
                    .FieldType = VariableType.GROUP_DOLLARS_8
                    .FieldEditTest = EditMask.CURRENCY_POSITIVE
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Beneficiary's Percentage:"
                    If myObject.BeneficiaryPercent > 0 Then .FieldInitialValue = FormatPercent(myObject.BeneficiaryPercent) Else .FieldInitialValue = ""
                    .FieldType = VariableType.GROUP_PERCENT
                    .FieldEditTest = EditMask.PERCENT_POSITIVE
                End With
				
                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Sweep Balance To Pay All Remaining:"
                    ' The check box starts ticked only when SweepBalance is already set. Otherwise
                    ' its initial value is left unset.
                    If myObject.SweepBalance Then .FieldInitialValue = "1"
                    .FieldType = VariableType.GROUP_BOOLEAN
                    .FieldEditTest = EditMask.CHECK_BOX
                End With
				
                ' Padding row. It takes up an array slot without mapping to any property, so the
                ' read-back must step over it.
                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldAsInteger = 1
                    .FieldType = VariableType.GROUP_PADDING
                    .FieldEditTest = EditMask.ANY_VALUE
                End With
				
                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Description:"
                    .FieldInitialValue = myObject.Description
                    .FieldType = VariableType.GROUP_LONG_TEXT
                    .FieldEditTest = EditMask.DESCRIPTION
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Disabled:"
                    .FieldInitialValue = myObject.IgnoreNow
                    .FieldType = VariableType.GROUP_BOOLEAN
                    .FieldEditTest = EditMask.CHECK_BOX
                End With

                ' Shrinks the array to Index + 1 entries, so LayOutControls and TestDataEntered
                ' see only the seven defined rows.
                ReDim Preserve DataEntryFieldDefArray(Index)
				FinalControlsTop = LayOutControls(Panel2, SpacingOption, DataEntryFieldDefArray)
				
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                ' Back and More are disabled on this screen, and Finish and Cancel are enabled.
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
				
				' After layout, the next call handles the button the user pressed.
				NextStep = DataEntryStep.PROCESSRESPONSE1
                DataEntryForBeneficiary = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1
                ' Select Case takes the first matching Case. A NEXT code therefore lands in the
                ' empty NEXT case, and BACK in its empty case. Both leave NextStep alone and
                ' return WAITFORINPUT.
                Select Case DataEntryActionCode
					
                    Case ToolStripButtonCodes.NEXT
						
					Case ToolStripButtonCodes.CANCEL
                        DataEntryForBeneficiary = DataEntryAction.CANCELLED
						
					Case ToolStripButtonCodes.BACK
						
                    Case ToolStripButtonCodes.FINISH, ToolStripButtonCodes.NEXT, ToolStripButtonCodes.MORE
                        ' When TestDataEntered rejects the fields, the screen stays at
                        ' PROCESSRESPONSE1 and waits for another button. myObject is not touched.
                        If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntryForBeneficiary = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Copies fields back by position in the same order they were built:
                            ' name 0, amount 1, percent 2, sweep 3, padding 4, description 5,
                            ' disabled 6.
                            Index = 0
                            myObject.BeneficiaryName = DataEntryFieldDefArray(Index).FieldAsString
                            Index = Index + 1
                            myObject.BeneficiaryAmount = DataEntryFieldDefArray(Index).FieldAsCurrency
                            Index = Index + 1
                            myObject.BeneficiaryPercent = DataEntryFieldDefArray(Index).FieldAsSingle
                            Index = Index + 1
                            myObject.SweepBalance = DataEntryFieldDefArray(Index).FieldAsBoolean
                            Index = Index + 1
                            ' The second increment skips the padding row at position 4, so
                            ' Description is read from slot 5.
                            Index = Index + 1
                            myObject.Description = DataEntryFieldDefArray(Index).FieldAsString
                            Index = Index + 1
                            myObject.IgnoreNow = DataEntryFieldDefArray(Index).FieldAsBoolean

                            ' The values are already stored on myObject before these checks. A
                            ' rejected entry therefore still leaves the edited values on the
                            ' object while the screen waits.
                            Dim Invalid As Boolean
                            ' Exactly one payment method must be chosen: sweep, a positive
                            ' percent, or a positive amount. Example: sweep off, percent 0 and
                            ' amount 0 gives Invalid = True and the first message.
                            Invalid = (Not myObject.SweepBalance) AndAlso (myObject.BeneficiaryPercent <= 0) AndAlso (myObject.BeneficiaryAmount <= 0)
                            If Invalid Then
                                ShowMsgBox("You have mistakenly specified no payment for this beneficiary. Please specify one.", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                DataEntryForBeneficiary = DataEntryAction.WAITFORBUTTON
                            ElseIf (myObject.SweepBalance) AndAlso ((myObject.BeneficiaryPercent > 0) OrElse (myObject.BeneficiaryAmount > 0)) Then
                                ShowMsgBox("You have mistakenly specified multiple payments for this beneficiary. Please specify one only.", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                DataEntryForBeneficiary = DataEntryAction.WAITFORBUTTON
                            ElseIf (myObject.BeneficiaryPercent > 0) AndAlso (myObject.BeneficiaryAmount > 0) Then
                                ShowMsgBox("You have mistakenly specified both a percentage amount and a dollar amount for this beneficiary. Please specify one only.", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                DataEntryForBeneficiary = DataEntryAction.WAITFORBUTTON
                            ElseIf (myObject.BeneficiaryName = myObject.Parent.Parent.Title) Then

                                ShowMsgBox("You have mistakenly specified the beneficiary for this asset to be the asset itself. Please pick another beneficiary.", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                DataEntryForBeneficiary = DataEntryAction.WAITFORBUTTON
                            Else
                                ' Only an entry that passes every rule above reports FINISHED.
                                DataEntryForBeneficiary = DataEntryAction.FINISHED
                            End If
                        End If

		
				End Select
		End Select
	End Function
    ''' <summary>
    ''' Builds and then processes the deposit screen. It follows the same two-step pattern as the
    ''' beneficiary screen, with one optional field whose presence depends on the owning account.
    ''' </summary>
    Private Function DataEntryForDeposit() As DataEntryAction

        Dim FinalControlsTop As Integer
        Dim Index, SpacingOption As Integer
        Dim ReturnCode As Boolean
        Dim Prompt As String
        Dim IsBoolean As Boolean

        DataEntryForDeposit = DataEntryAction.WAITFORINPUT

        Select Case NextStep

            Case DataEntryStep.STARTDATAENTRY

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpDeposits1
                Me.Text = "Forecaster Data Entry - Deposit Data"

                ' A zero deposit amount marks the form as empty. In that case the start year is
                ' pre-filled with the current calendar year before the field is seeded.
                InitialEmptyForm = (myObject.DepositAmount = 0)
                If InitialEmptyForm Then
                    myObject.DepositStartYear = Year(Now)
                End If

                RemoveDataEntryControls(Panel1)

                SpacingOption = 20
                Prompt = "Deposits are new money from sources outside the accounts in your retirement plan. In other words, they are not transfers from another of your accounts. Deposits cause an increase in the amount of money in your forecast."
                Prompt = Prompt & vbCrLf & vbCrLf
                Prompt = Prompt & "Enter information about this deposit into your account."
                Prompt = Prompt & " All figures are on an annual basis."
                Prompt = Prompt & vbCrLf

                LabelPrompt = CreateLabel(Panel1, Prompt, SpacingOption, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                FinalControlsTop = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                SpacingOption = 7

                ReDim DataEntryFieldDefArray(50)

                Index = 0
                With DataEntryFieldDefArray(Index)
                    .FieldHasFocus = True
                    .FieldLabel = "Deposit Amount:"
                    If myObject.DepositAmount > 0 Then .FieldInitialValue = FormatDollars(myObject.DepositAmount, "###,###,###,##0")
                    .FieldType = VariableType.GROUP_DOLLARS_8
                    ' Unlike the beneficiary amount, this mask also requires the field to be
                    ' non-blank.
                    .FieldEditTest = EditMask.CURRENCY_POSITIVE_NOT_BLANK
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Deposit Start Year:"
                    ' Start year and duration are shown only when positive, so zero values appear
                    ' as blank boxes.
                    If myObject.DepositStartYear > 0 Then .FieldInitialValue = CStr(myObject.DepositStartYear)
                    .FieldType = VariableType.GROUP_YEAR_8
                    .FieldEditTest = EditMask.YEAR
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Deposit Duration Years:"
                    If myObject.DepositPeriodYears > 0 Then .FieldInitialValue = CStr(myObject.DepositPeriodYears)
                    .FieldType = VariableType.GROUP_YEAR_8
                    .FieldEditTest = EditMask.PERIOD_YEARS
                End With

                ' The cost-basis check box is added only when the grandparent's ObjectType is
                ' "ira" and none of RothIRA, Roth401kPlan or Normal457Plan is set. Every later
                ' field shifts down one slot when it is present.
                IsBoolean = (myObject.Parent.Parent.ObjectType = "ira") AndAlso (Not myObject.Parent.Parent.RothIRA) AndAlso (Not myObject.Parent.Parent.Roth401kPlan) AndAlso (Not myObject.Parent.Parent.Normal457Plan)
                If IsBoolean Then
                    Index = Index + 1
                    With DataEntryFieldDefArray(Index)
                        .FieldLabel = "This Is An After-Tax Contribution," & vbCrLf & "       Adding To Cost Basis:"
                        .FieldInitialValue = myObject.DepositAddsToCostBasis
                        .FieldType = VariableType.GROUP_BOOLEAN
                        .FieldEditTest = EditMask.CHECK_BOX
                    End With
                End If

                ' Padding rows here and below take up array slots and are skipped by double
                ' increments in the read-back.
                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldAsInteger = 1
                    .FieldType = VariableType.GROUP_PADDING
                    .FieldEditTest = EditMask.ANY_VALUE
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "If This Deposit Is Indexed, Enter Annual Rate:"
                    If myObject.IndexRate > 0 Then .FieldInitialValue = FormatPercent(myObject.IndexRate) Else .FieldInitialValue = ""
                    .FieldType = VariableType.GROUP_PERCENT
                    .FieldEditTest = EditMask.PERCENT_POSITIVE
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldAsInteger = 1
                    .FieldType = VariableType.GROUP_PADDING
                    .FieldEditTest = EditMask.ANY_VALUE
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Description:"
                    .FieldInitialValue = myObject.Description
                    .FieldType = VariableType.GROUP_LONG_TEXT
                    .FieldEditTest = EditMask.DESCRIPTION
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Disabled:"
                    .FieldInitialValue = myObject.IgnoreNow
                    .FieldType = VariableType.GROUP_BOOLEAN
                    .FieldEditTest = EditMask.CHECK_BOX
                End With

                ' Trims the array to 8 or 9 entries, depending on whether the cost-basis row was
                ' added.
                ReDim Preserve DataEntryFieldDefArray(Index)
                FinalControlsTop = LayOutControls(Panel2, SpacingOption, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE1
                DataEntryForDeposit = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1
                ' As on the beneficiary screen, NEXT and BACK match empty cases first and return
                ' WAITFORINPUT without moving on.
                Select Case DataEntryActionCode

                    Case ToolStripButtonCodes.NEXT

                    Case ToolStripButtonCodes.CANCEL
                        DataEntryForDeposit = DataEntryAction.CANCELLED

                    Case ToolStripButtonCodes.BACK

                    Case ToolStripButtonCodes.FINISH, ToolStripButtonCodes.NEXT, ToolStripButtonCodes.MORE
                        ReturnCode = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        ' When the check fails, the screen stays on the same step and myObject is
                        ' left unchanged.
                        If Not ReturnCode Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntryForDeposit = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Read-back order: amount 0, start year 1, duration 2, optional cost
                            ' basis, then padding, rate, padding, description and disabled.
                            Index = 0
                            myObject.DepositAmount = DataEntryFieldDefArray(Index).FieldAsCurrency
                            Index = Index + 1
                            myObject.DepositStartYear = DataEntryFieldDefArray(Index).FieldAsInteger
                            Index = Index + 1
                            myObject.DepositPeriodYears = DataEntryFieldDefArray(Index).FieldAsInteger
                            ' The condition is recomputed from the same properties used at build
                            ' time. If they changed between the two calls, every later index would
                            ' point at the wrong row.
                            IsBoolean = (myObject.Parent.Parent.ObjectType = "ira") AndAlso (Not myObject.Parent.Parent.RothIRA) AndAlso (Not myObject.Parent.Parent.Roth401kPlan) AndAlso (Not myObject.Parent.Parent.Normal457Plan)
                            If IsBoolean Then
                                Index = Index + 1
                                myObject.DepositAddsToCostBasis = DataEntryFieldDefArray(Index).FieldAsBoolean
                            End If
                            ' Skips the padding row that follows the year fields or the optional
                            ' check box.
                            Index = Index + 1
                            Index = Index + 1
                            myObject.IndexRate = DataEntryFieldDefArray(Index).FieldAsSingle
                            Index = Index + 1
                            ' Skips the second padding row before Description.
                            Index = Index + 1
                            myObject.Description = DataEntryFieldDefArray(Index).FieldAsString
                            Index = Index + 1
                            myObject.IgnoreNow = DataEntryFieldDefArray(Index).FieldAsBoolean

                            ' Deposits have no cross-field rules, so any entry accepted by
                            ' TestDataEntered finishes immediately.
                            DataEntryForDeposit = DataEntryAction.FINISHED
                        End If


                End Select
        End Select
    End Function

    ''' <summary>
    ''' Builds and then processes the cost screen. On top of the common pattern, it checks that the
    ''' cycle length fits the cost's active years.
    ''' </summary>
    Private Function DataEntryForPayin() As DataEntryAction

        Dim FinalControlsTop As Integer
        Dim ErrorMessage As String
        Dim Index, SpacingOption As Integer
        Dim ReturnCode As Boolean
        Dim Prompt As String
        Dim EndYear As Integer
        Dim StartYear As Integer
        Dim EndLifeYears As Integer

        DataEntryForPayin = DataEntryAction.WAITFORINPUT

        Select Case NextStep

            Case DataEntryStep.STARTDATAENTRY

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpCosts1
                Me.Text = "Forecaster Data Entry - Cost Data"

                ' A zero cost amount marks the form as empty. The start year then defaults to the
                ' current calendar year.
                InitialEmptyForm = (myObject.PayinAmount = 0)
                If InitialEmptyForm Then
                    myObject.PayinStartYear = Year(Now)
                End If

                RemoveDataEntryControls(Panel1)

                SpacingOption = 20
                Prompt = "Costs are expenses covered by funding from the amount collected for your yearly expenses."
                Prompt = Prompt & " The amount collected is increased beyond your living expenses by the amount needed to cover all costs."
                Prompt = Prompt & " Use costs to cover special purpose expenses by setting up a special account"
                Prompt = Prompt & " and specifing the yearly payments and duration as a cost instruction for the account."
                Prompt = Prompt & " To activate costs periodically use the yearly cycle parameter."
                Prompt = Prompt & " The cost will be active once each cycle, beginning with the start year."
                Prompt = Prompt & vbCrLf & vbCrLf
                Prompt = Prompt & "Enter information about this cost for your account."
                Prompt = Prompt & " All figures are on an annual basis."
                Prompt = Prompt & vbCrLf

                LabelPrompt = CreateLabel(Panel1, Prompt, SpacingOption, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                FinalControlsTop = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                SpacingOption = 7

                ReDim DataEntryFieldDefArray(50)

                Index = 0
                With DataEntryFieldDefArray(Index)
                    .FieldHasFocus = True
                    .FieldLabel = "Amount Of Cost:"
                    If myObject.PayinAmount > 0 Then .FieldInitialValue = FormatDollars(myObject.PayinAmount, "###,###,###,##0")
                    .FieldType = VariableType.GROUP_DOLLARS_8
                    .FieldEditTest = EditMask.CURRENCY_POSITIVE_NOT_BLANK
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Start Year Of Cost:"
                    If myObject.PayinStartYear > 0 Then .FieldInitialValue = CStr(myObject.PayinStartYear)
                    .FieldType = VariableType.GROUP_YEAR_8
                    .FieldEditTest = EditMask.YEAR
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Cost Duration Years:"
                    If myObject.PayinPeriodYears > 0 Then .FieldInitialValue = CStr(myObject.PayinPeriodYears)
                    .FieldType = VariableType.GROUP_YEAR_8
                    .FieldEditTest = EditMask.PERIOD_YEARS
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    ' The cycle uses the same PERIOD_YEARS mask as the duration. Zero leaves the
                    ' box blank, which the checks below treat as "no cycle".
                    .FieldLabel = "Cost Cycle Years:  Y =" & vbCrLf & "( Active every Y years )  "
                    If myObject.InstructionCycleYears > 0 Then .FieldInitialValue = CStr(myObject.InstructionCycleYears)
                    .FieldType = VariableType.GROUP_YEAR_8
                    .FieldEditTest = EditMask.PERIOD_YEARS
                End With

                ' Padding row. The read-back skips it with a double increment.
                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldAsInteger = 1
                    .FieldType = VariableType.GROUP_PADDING
                    .FieldEditTest = EditMask.ANY_VALUE
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "If This Cost Is Indexed, Enter Annual Rate:"
                    If myObject.IndexRate > 0 Then .FieldInitialValue = FormatPercent(myObject.IndexRate) Else .FieldInitialValue = ""
                    .FieldType = VariableType.GROUP_PERCENT
                    .FieldEditTest = EditMask.PERCENT_POSITIVE
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldAsInteger = 1
                    .FieldType = VariableType.GROUP_PADDING
                    .FieldEditTest = EditMask.ANY_VALUE
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Description:"
                    .FieldInitialValue = myObject.Description
                    .FieldType = VariableType.GROUP_LONG_TEXT
                    .FieldEditTest = EditMask.DESCRIPTION
                End With

                Index = Index + 1
                With DataEntryFieldDefArray(Index)
                    .FieldLabel = "Disabled:"
                    .FieldInitialValue = myObject.IgnoreNow
                    .FieldType = VariableType.GROUP_BOOLEAN
                    .FieldEditTest = EditMask.CHECK_BOX
                End With

                ' Trims the array to the nine rows built above.
                ReDim Preserve DataEntryFieldDefArray(Index)
                FinalControlsTop = LayOutControls(Panel2, SpacingOption, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE1
                DataEntryForPayin = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1
                ' The error text is cleared on every response. A non-empty message at the end is
                ' the single signal that the entry is rejected.
                ErrorMessage = ""
                ' NEXT and BACK match their empty cases first and return WAITFORINPUT.
                Select Case DataEntryActionCode

                    Case ToolStripButtonCodes.NEXT

                    Case ToolStripButtonCodes.CANCEL
                        DataEntryForPayin = DataEntryAction.CANCELLED

                    Case ToolStripButtonCodes.BACK

                    Case ToolStripButtonCodes.FINISH, ToolStripButtonCodes.NEXT, ToolStripButtonCodes.MORE
                        ReturnCode = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not ReturnCode Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntryForPayin = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Read-back order: amount 0, start 1, duration 2, cycle 3, padding 4,
                            ' rate 5, padding 6, description 7, disabled 8.
                            Index = 0
                            myObject.PayinAmount = DataEntryFieldDefArray(Index).FieldAsCurrency
                            Index = Index + 1
                            myObject.PayinStartYear = DataEntryFieldDefArray(Index).FieldAsInteger
                            Index = Index + 1
                            myObject.PayinPeriodYears = DataEntryFieldDefArray(Index).FieldAsInteger
                            Index = Index + 1
                            myObject.InstructionCycleYears = DataEntryFieldDefArray(Index).FieldAsInteger
                            Index = Index + 1
                            Index = Index + 1
                            myObject.IndexRate = DataEntryFieldDefArray(Index).FieldAsSingle
                            Index = Index + 1
                            Index = Index + 1
                            myObject.Description = DataEntryFieldDefArray(Index).FieldAsString
                            Index = Index + 1
                            myObject.IgnoreNow = DataEntryFieldDefArray(Index).FieldAsBoolean

                            ' A zero start year falls back to Parameters.PlanCalculationStartYear
                            ' for the range calculation only. The stored PayinStartYear stays 0.
                            If myObject.PayinStartYear > 0 Then
                                StartYear = myObject.PayinStartYear
                            Else
                                StartYear = Parameters.PlanCalculationStartYear
                            End If

                            ' With a fixed duration, the last active year is inclusive. Example:
                            ' start year S and duration 10 give EndYear S + 9 and EndLifeYears 10.
                            If (myObject.PayinPeriodYears > 0) Then
                                EndYear = StartYear + CInt(myObject.PayinPeriodYears) - 1
                                EndLifeYears = myObject.PayinPeriodYears
                            Else
                                ' With no duration, the range runs to the plan start year plus
                                ' FindLongestLifePeriod, and EndLifeYears counts both end years
                                ' inclusively.
                                EndYear = Parameters.PlanCalculationStartYear + FindLongestLifePeriod(Parameters.PlanCalculationStartYear)
                                EndLifeYears = CInt(EndYear - StartYear) + 1
                            End If

                            ' With a cycle and a fixed duration, the cost must fire in its last
                            ' year, so the span after the first year must be a multiple of the
                            ' cycle. Example: duration 10 gives span 9. Cycle 3 gives 9 Mod 3 = 0
                            ' and passes; cycle 4 gives 9 Mod 4 = 1 and is rejected.
                            If (myObject.InstructionCycleYears > 0) AndAlso (myObject.PayinPeriodYears > 0) AndAlso ((EndYear - StartYear) Mod myObject.InstructionCycleYears) <> 0 Then
                                ErrorMessage = "You have mistakenly specified a cycle that does not trigger a Cost in the instruction's last year."
                                ErrorMessage = ErrorMessage & vbCrLf & vbCrLf
                                ' The message repeats the arithmetic: the duration minus one is
                                ' the span that must divide evenly by the cycle.
                                ErrorMessage = ErrorMessage & "Note that a duration of " & CStr(CInt(myObject.PayinPeriodYears)) & " years only gives " & CStr(CInt(myObject.PayinPeriodYears) - 1) & " years after the first year. This is not a multiple of a cycle of " & CStr(myObject.InstructionCycleYears) & " years."
                                ErrorMessage = ErrorMessage & vbCrLf & vbCrLf
                                ErrorMessage = ErrorMessage & "Please correct."
                            ElseIf (myObject.InstructionCycleYears > 0) AndAlso Not (EndLifeYears >= myObject.InstructionCycleYears) Then
                                ErrorMessage = "You have mistakenly specified a cycle greater than the duration of this instruction. Please correct."
                            End If

                            ' Any message blocks completion and keeps the screen waiting on the
                            ' same step. As on the other screens, myObject already holds the
                            ' entered values.
                            If ErrorMessage.Length > 0 Then
                                ShowMsgBox(ErrorMessage, MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                DataEntryForPayin = DataEntryAction.WAITFORBUTTON
                            Else
                                DataEntryForPayin = DataEntryAction.FINISHED
                            End If
                        End If


                End Select
        End Select
    End Function
    
End Class
