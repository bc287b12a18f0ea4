' Runs a two-page wizard inside the data entry form that edits one transfer instruction held in
' myObject, one step per call, driven by the shared NextStep state. Each setup step fills
' DataEntryFieldDefArray, lays the controls out on Panel2, sets which tool strip buttons work,
' then returns WAITFORBUTTON after pointing NextStep at its matching response step. Each response
' step reads DataEntryActionCode and runs TestDataEntered. It then copies field values back into
' myObject by walking the array in exactly the order the setup step built it, and runs cross-field
' checks. It then waits again, finishes, cancels, or returns RECURSIVE after moving NextStep to
' another setup step. The second page, about paying income tax on the distribution, is reached
' from the first only for traditional IRA sources.
Option Strict Off
Option Explicit On

Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Returns what the form should do next. WAITFORBUTTON keeps the current controls and expects
    ''' another button press, FINISHED and CANCELLED end entry, and RECURSIVE means NextStep was
    ''' moved to a setup step that has not yet been run. The result depends on NextStep and, in
    ''' response steps, on DataEntryActionCode, both of which are set outside this function.
    ''' </summary>
    Private Function DataEntryForTransfer() As DataEntryAction
        Dim MaxField As Integer, FixedHeight As Integer, AvailableHeight As Integer
        Dim TopMargin As Integer
        ' The grandparent of the instruction is treated as the source of the transfer. Its
        ' ObjectType and its Roth and 457 flags decide which fields appear and whether the tax
        ' page can be reached, and its Title is compared with the chosen destination.
        Dim SourceOfTransfer As PlanItem = myObject.Parent.Parent
        Dim ErrorMessage As String, ResponseOK As Boolean, DestinationFirstYear As Integer
        Dim DestinationPeriodYears As Integer, DestinationFinalYear As Integer
        Dim LocalErrorMessage As String, DestinationObject As PlanItem

        Select Case NextStep
            Case DataEntryStep.SETUPPAGE1
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpTransfers1
                Me.Text = "Forecaster Data Entry - Transfer Data"
                ' An empty destination marks a new instruction, so defaults are seeded before the
                ' fields are built. The start year is the current year and tax is paid from the
                ' IRA funds. The specified rate is set to -1, so the rate field on page 2 shows
                ' blank, because any rate of zero or less is shown as empty there.
                If Len(myObject.DestinationTitle) = 0 Then
                    InitialEmptyForm = True
                    myObject.TransferStartYear = Year(Now)
                    myObject.IRATaxFromIRAFundsOption = True
                    myObject.IRATaxSpecifiedTaxRate = -1
                Else
                    InitialEmptyForm = False
                End If
                ' This step also runs again after Back from page 2 or after Cancel in the
                ' IRA-to-IRA message, so old controls are removed first and the fields are rebuilt
                ' from myObject's current values.
                RemoveDataEntryControls(Panel1)
                Me.Height = CInt(670 * ScalePercentageVertical)
                Panel1.Height += 130
                TopMargin = 12
                ' ErrorMessage here only holds the prompt text shown in the label above the
                ' fields; it is not an error.
                ErrorMessage = "You can add instructions for transfers from this account into another account."
                ErrorMessage = ErrorMessage & " Specify a percentage or an amount for each transfer."
                ErrorMessage = ErrorMessage & " Dollar amounts can be delivery amounts where withdrawals are increased to cover taxes due,"
                ErrorMessage = ErrorMessage & " or else withdrawal amounts where deliveries are reduced by taxes due."
                ErrorMessage = ErrorMessage & " Another option is to transfer all the income only."
                ErrorMessage = ErrorMessage & " To activate transfers periodically use the yearly cycle parameter."
                ErrorMessage = ErrorMessage & " The transfer will be active once each cycle, beginning with the start year."
                ErrorMessage = ErrorMessage & " All figures are on an annual basis."
                ErrorMessage = ErrorMessage & vbCrLf

                LabelPrompt = CreateLabel(Panel1, ErrorMessage, TopMargin, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                FixedHeight = LabelPrompt.Height

                ' Panel2 is created under the prompt label and receives every field control from
                ' LayOutControls.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                TopMargin = 2
                ' 51 slots are reserved as scratch room, and the array is trimmed at the end to
                ' the highest index actually used.
                ReDim DataEntryFieldDefArray(50)

                'load up the array values
                MaxField = 0
                ' Field 0 is always the destination combo and takes the initial focus. Its list
                ' leaves out the entry named by ParentTitle, so the owner is not offered as its
                ' own destination.
                DataEntryFieldDefArray(MaxField).FieldHasFocus = True
                DataEntryFieldDefArray(MaxField).FieldLabel = "Destination Title:"
                DataEntryFieldDefArray(MaxField).FieldInitialValue = myObject.DestinationTitle
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(MaxField).FieldFillListOption = FILLLISTACCOUNTSDESTINATIONS
                DataEntryFieldDefArray(MaxField).FieldFillListException = myObject.ParentTitle
                DataEntryFieldDefArray(MaxField).FieldEditTest = 141

                ' The income-only checkbox exists only when the source's ObjectType is "account".
                ' For every other source the flag is cleared here, because it will not be read
                ' back from the form and a stale True would otherwise trip the amount checks after
                ' Finish.
                If SourceOfTransfer.ObjectType = "account" Then
                    TransferIncomeOnlyAllowed = True
                Else
                    TransferIncomeOnlyAllowed = False
                    myObject.TransferIncomeOnly = False
                End If

                ' Because this field is optional, every later field moves up one index when it is
                ' present. The read-back under PROCESSRESPONSE1 tests TransferIncomeOnlyAllowed
                ' the same way, and the two must stay in step or values land in the wrong
                ' properties.
                If TransferIncomeOnlyAllowed Then
                    MaxField = MaxField + 1
                    DataEntryFieldDefArray(MaxField).FieldLabel = "Withdraw Realized Gain Only:"
                    If myObject.TransferIncomeOnly Then DataEntryFieldDefArray(MaxField).FieldInitialValue = "1"
                    DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDCHECK
                End If
                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Withdraw This Amount Only:"
                ' Amounts of zero or less are left blank rather than shown as 0, so an empty box
                ' means this option is not used.
                If myObject.TransferWithdrawalAmount > 0 Then
                    DataEntryFieldDefArray(MaxField).FieldInitialValue = FormatDollars(myObject.TransferWithdrawalAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDMONEY

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Withdraw Enough To Deliver This Amount:"
                If myObject.TransferDeliveryAmount > 0 Then
                    DataEntryFieldDefArray(MaxField).FieldInitialValue = FormatDollars(myObject.TransferDeliveryAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDMONEY

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Withdraw This Percentage:"
                If myObject.TransferPercent > 0 Then
                    DataEntryFieldDefArray(MaxField).FieldInitialValue = FormatPercent(myObject.TransferPercent)
                Else
                    DataEntryFieldDefArray(MaxField).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDPERCENT

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Sweep Balance To Withdraw All Remaining:"
                If myObject.SweepBalance Then DataEntryFieldDefArray(MaxField).FieldInitialValue = "1"
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDCHECK

                ' Spacers take a slot in the array like real fields. The read-back steps over them
                ' with an extra increment, so adding or removing a spacer here needs the same
                ' change there.
                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldAsInteger = 1
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDNONE

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Transfer Start Year:"
                ' With income-only present, the indices run 0 destination, 1 income-only, 2
                ' withdrawal, 3 delivery, 4 percent, 5 sweep, 6 spacer, 7 start year, 8 duration,
                ' 9 cycle, 10 spacer, 11 penalty or index rate, 12 before earnings, 13
                ' description, 14 disabled. Without income-only, each index from 1 on drops by
                ' one.
                If myObject.TransferStartYear > 0 Then DataEntryFieldDefArray(MaxField).FieldInitialValue = CStr(myObject.TransferStartYear)
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDSTARTYEAR

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Transfer Duration Years:"
                If myObject.TransferPeriodYears > 0 Then
                    DataEntryFieldDefArray(MaxField).FieldInitialValue = CStr(myObject.TransferPeriodYears)
                End If
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(MaxField).FieldEditTest = 7

                MaxField = MaxField + 1
                ' The cycle sets how often the transfer fires. The checks after Finish require the
                ' last year of an explicit duration to fall on a cycle.
                DataEntryFieldDefArray(MaxField).FieldLabel = "Transfer Cycle Years:  Y =" & vbCrLf & "( Active every Y years )  "
                If myObject.InstructionCycleYears > 0 Then DataEntryFieldDefArray(MaxField).FieldInitialValue = CStr(myObject.InstructionCycleYears)
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(MaxField).FieldEditTest = 7

                'spacer
                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldAsInteger = 1
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDNONE

                ' A traditional IRA here means ObjectType "ira" that is none of Roth IRA, Roth
                ' 401k or 457 plan. Such sources get the no-penalty checkbox, and all others get
                ' the index rate field, in the same slot. The same test is repeated when the
                ' buttons are enabled and when values are read back, and all three must match.
                If SourceOfTransfer.ObjectType = "ira" AndAlso Not (SourceOfTransfer.RothIRA OrElse SourceOfTransfer.Roth401kPlan OrElse SourceOfTransfer.Normal457Plan) Then
                    MaxField = MaxField + 1
                    DataEntryFieldDefArray(MaxField).FieldLabel = "Special Early Distribution With No Penalty Tax:" & vbCrLf _
                        & "      (e.g. IRS 72( t)/(q) Distribution)"
                    DataEntryFieldDefArray(MaxField).FieldInitialValue = CStr(myObject.DistributionHasNoPenaltyTax)
                    DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDCHECK
                Else
                    MaxField = MaxField + 1
                    DataEntryFieldDefArray(MaxField).FieldLabel = "If This Transfer Is Indexed, Enter Annual Rate:"
                    If myObject.IndexRate > 0 Then
                        DataEntryFieldDefArray(MaxField).FieldInitialValue = FormatPercent(myObject.IndexRate)
                    Else
                        DataEntryFieldDefArray(MaxField).FieldInitialValue = ""
                    End If
                    DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPEPERCENT
                    DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDPERCENT
                End If
                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Transfer Before Year's Earnings Are Calculated:" & vbCrLf _
                    & "   (Default: Transfer After Earnings Are Added)"
                DataEntryFieldDefArray(MaxField).FieldInitialValue = CStr(myObject.DoTransferBeforeEarningsCalc)
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDCHECK

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Description:"
                DataEntryFieldDefArray(MaxField).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDTEXT

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Disabled:"
                DataEntryFieldDefArray(MaxField).FieldInitialValue = CStr(myObject.IgnoreNow)
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDCHECK

                ' The array is trimmed so LayOutControls and TestDataEntered see only the defined
                ' fields, 15 entries when income-only is present.
                ReDim Preserve DataEntryFieldDefArray(MaxField)
                AvailableHeight = LayOutControls(Panel2, TopMargin, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                ' More is enabled only for traditional IRA sources, so only they can reach the tax
                ' page. For every other source, Finish is the only way forward.
                If SourceOfTransfer.ObjectType = "ira" AndAlso Not (SourceOfTransfer.RothIRA OrElse SourceOfTransfer.Roth401kPlan OrElse SourceOfTransfer.Normal457Plan) Then
                    MoreToolStripButton.Enabled = True
                Else
                    MoreToolStripButton.Enabled = False
                End If
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE1
                DataEntryForTransfer = DataEntryAction.WAITFORBUTTON

            ' LocalErrorMessage is reset on each pass so a message from an earlier attempt does
            ' not block a corrected entry.
            Case DataEntryStep.PROCESSRESPONSE1
                LocalErrorMessage = ""
                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON
                        DataEntryForTransfer = DataEntryAction.CANCELLED
                    Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON
                        ' TestDataEntered checks each field against its own edit test. On failure
                        ' the step stays at PROCESSRESPONSE1 and the existing controls are kept
                        ' for the user to correct.
                        ResponseOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not ResponseOK Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntryForTransfer = DataEntryAction.WAITFORBUTTON
                        Else
                            ' MaxField is reused as a read cursor that walks the array in the same
                            ' order it was built, so each property takes the value of its own
                            ' field.
                            MaxField = 0
                            myObject.DestinationTitle = DataEntryFieldDefArray(MaxField).FieldAsString
                            If TransferIncomeOnlyAllowed Then
                                MaxField = MaxField + 1
                                myObject.TransferIncomeOnly = DataEntryFieldDefArray(MaxField).FieldAsBoolean
                            End If
                            MaxField = MaxField + 1
                            myObject.TransferWithdrawalAmount = DataEntryFieldDefArray(MaxField).FieldAsCurrency
                            MaxField = MaxField + 1
                            myObject.TransferDeliveryAmount = DataEntryFieldDefArray(MaxField).FieldAsCurrency
                            MaxField = MaxField + 1
                            myObject.TransferPercent = DataEntryFieldDefArray(MaxField).FieldAsSingle
                            MaxField = MaxField + 1
                            myObject.SweepBalance = DataEntryFieldDefArray(MaxField).FieldAsBoolean
                            ' Two increments step over the spacer slot to reach the start year.
                            MaxField = MaxField + 1
                            MaxField = MaxField + 1
                            myObject.TransferStartYear = DataEntryFieldDefArray(MaxField).FieldAsInteger
                            MaxField = MaxField + 1
                            myObject.TransferPeriodYears = DataEntryFieldDefArray(MaxField).FieldAsInteger
                            MaxField = MaxField + 1
                            myObject.InstructionCycleYears = DataEntryFieldDefArray(MaxField).FieldAsInteger
                            ' This increment steps over the second spacer before the slot holding
                            ' either the penalty checkbox or the index rate.
                            MaxField = MaxField + 1
                            If SourceOfTransfer.ObjectType = "ira" AndAlso Not (SourceOfTransfer.RothIRA OrElse SourceOfTransfer.Roth401kPlan OrElse SourceOfTransfer.Normal457Plan) Then
                                MaxField = MaxField + 1
                                myObject.DistributionHasNoPenaltyTax = DataEntryFieldDefArray(MaxField).FieldAsBoolean
                            Else
                                MaxField = MaxField + 1
                                myObject.IndexRate = DataEntryFieldDefArray(MaxField).FieldAsSingle
                            End If
                            MaxField = MaxField + 1
                            myObject.DoTransferBeforeEarningsCalc = DataEntryFieldDefArray(MaxField).FieldAsBoolean
                            MaxField = MaxField + 1
                            myObject.Description = DataEntryFieldDefArray(MaxField).FieldAsString
                            MaxField = MaxField + 1
                            myObject.IgnoreNow = DataEntryFieldDefArray(MaxField).FieldAsBoolean
                            ' The checks below do not stop at the first failure. Each one
                            ' overwrites LocalErrorMessage, so only the last failing check's
                            ' message is shown. For example, with both a percent and a delivery
                            ' amount set and the destination equal to the source, only the
                            ' same-destination message appears.
                            If Not myObject.TransferIncomeOnly And Not myObject.SweepBalance And myObject.TransferPercent <= 0 And myObject.TransferDeliveryAmount <= 0 And myObject.TransferWithdrawalAmount <= 0 Then
                                LocalErrorMessage = "You have not specified a transfer of any amount for this transfer. Please specify one."
                            End If
                            If myObject.TransferIncomeOnly And (myObject.SweepBalance Or myObject.TransferPercent > 0 Or myObject.TransferDeliveryAmount > 0 Or myObject.TransferWithdrawalAmount > 0) Then
                                LocalErrorMessage = "You have mistakenly specified a transfer of income only together with another amount for this transfer. Please specify one only."
                            End If
                            If myObject.SweepBalance And (myObject.TransferPercent > 0 Or myObject.TransferDeliveryAmount > 0 Or myObject.TransferWithdrawalAmount > 0) Then
                                LocalErrorMessage = "You have mistakenly specified a sweep balance transfer together with another amount for this transfer. Please specify one only."
                            End If
                            If myObject.TransferPercent > 0 And (myObject.TransferDeliveryAmount > 0 Or myObject.TransferWithdrawalAmount > 0) Then
                                LocalErrorMessage = "You have mistakenly specified both a percentage amount and a dollar amount for this transfer. Please specify one only."
                            End If
                            If myObject.TransferDeliveryAmount > 0 And myObject.TransferWithdrawalAmount > 0 Then
                                LocalErrorMessage = "You have mistakenly specified two dollar amounts for this transfer. Please specify one only."
                            End If
                            ' An index rate is accepted only with a withdrawal amount. A percent
                            ' or delivery amount combined with a rate is refused.
                            If myObject.IndexRate > 0 And myObject.TransferWithdrawalAmount <= 0 Then
                                LocalErrorMessage = "You have mistakenly specified an index rate for this transfer, but indexed transfers must be specifed as ""Withdraw This Amount Only"". Please corrent your choices."
                            End If
                            If myObject.DestinationTitle = SourceOfTransfer.Title Then
                                LocalErrorMessage = "You have mistakenly specified the destination for this transfer to be the same as its source. Please pick another destination."
                            End If
                            ' The transfer's first year defaults to the plan's calculation start
                            ' year when no start year was given.
                            If myObject.TransferStartYear > 0 Then
                                DestinationFirstYear = myObject.TransferStartYear
                            Else
                                DestinationFirstYear = Parameters.PlanCalculationStartYear
                            End If
                            ' With an explicit duration, the final year is first + duration - 1;
                            ' start 10 with duration 5 gives years 10 to 14. Without one, the
                            ' final year runs to the plan start plus FindLongestLifePeriod, and
                            ' the period counts both ends inclusively.
                            If myObject.TransferPeriodYears > 0 Then
                                DestinationFinalYear = DestinationFirstYear + (myObject.TransferPeriodYears - 1)
                                DestinationPeriodYears = myObject.TransferPeriodYears
                            Else
                                DestinationFinalYear = Parameters.PlanCalculationStartYear + FindLongestLifePeriod(Parameters.PlanCalculationStartYear)
                                DestinationPeriodYears = DestinationFinalYear - DestinationFirstYear + 1
                            End If
                            ' Only an explicit duration is tested for landing on a cycle. Duration
                            ' 5 with cycle 2 gives (14 - 10) Mod 2 = 0 and passes, while duration
                            ' 4 with cycle 2 gives 3 Mod 2 = 1 and fails. Duration 1 with cycle 5
                            ' passes this test (0 Mod 5 = 0), but then fails the ElseIf because 1
                            ' year is shorter than the 5-year cycle.
                            If myObject.InstructionCycleYears > 0 And myObject.TransferPeriodYears > 0 AndAlso (DestinationFinalYear - DestinationFirstYear) Mod myObject.InstructionCycleYears <> 0 Then
                                LocalErrorMessage = "You have mistakenly specified a cycle that does not trigger a transfer in the instruction's last year." & vbCrLf & vbCrLf
                                LocalErrorMessage = LocalErrorMessage & "Note that a duration of " & CStr(myObject.TransferPeriodYears) & " years only gives " & CStr(myObject.TransferPeriodYears - 1) & " years after the first year. This is not a multiple of a cycle of " & CStr(myObject.InstructionCycleYears) & " years."
                                LocalErrorMessage = LocalErrorMessage & vbCrLf & vbCrLf & "Please correct."
                            ElseIf myObject.InstructionCycleYears > 0 AndAlso DestinationPeriodYears < myObject.InstructionCycleYears Then
                                LocalErrorMessage = "You have mistakenly specified a cycle greater than the duration of this instruction. Please correct."
                            End If
                            ' By this point myObject already holds the entered values. On any
                            ' message the user stays on page 1 with the same controls and must
                            ' press a button again.
                            If LocalErrorMessage.Length > 0 Then
                                ShowMsgBox(LocalErrorMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                DataEntryForTransfer = DataEntryAction.WAITFORBUTTON
                            Else
                                Select Case DataEntryActionCode
                                    Case DataEntryAction.FINISHBUTTON
                                        DataEntryForTransfer = DataEntryAction.FINISHED
                                    Case DataEntryAction.MOREBUTTON
                                        ' The destination is found by its title. If it is also a
                                        ' traditional IRA, no tax page is needed. OK in the
                                        ' message box finishes, while Cancel rebuilds page 1 from
                                        ' the values just saved.
                                        DestinationObject = ReturnNamedObject(myObject.DestinationTitle)
                                        If DestinationObject IsNot Nothing AndAlso DestinationObject.ObjectType = "ira" AndAlso Not (DestinationObject.RothIRA OrElse DestinationObject.Roth401kPlan OrElse DestinationObject.Normal457Plan) Then
                                            If MsgBoxResult.Cancel = MyMsgBox("There is no tax due for this distribution" & vbCrLf _
                                               & "from one traditional IRA to another." & vbCrLf & vbCrLf _
                                               & "You are finished with the transfer specification.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OKCancel) Then
                                                NextStep = DataEntryStep.SETUPPAGE1
                                                DataEntryForTransfer = DataEntryAction.RECURSIVE
                                            Else
                                                DataEntryForTransfer = DataEntryAction.FINISHED
                                            End If
                                        Else
                                            ' Any other destination, including one not found by
                                            ' title, goes on to the tax page.
                                            NextStep = DataEntryStep.SETUPPAGE2
                                            DataEntryForTransfer = DataEntryAction.RECURSIVE
                                        End If
                                End Select
                            End If
                        End If
                End Select

            ' The tax page is built by the same pattern as page 1, with a fresh scratch array that
            ' replaces page 1's field definitions.
            Case DataEntryStep.SETUPPAGE2
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpIras2
                RemoveDataEntryControls(Panel1)
                TopMargin = 20
                ErrorMessage = "Enter more information about this distribution from a traditional IRA account."
                ErrorMessage = ErrorMessage & vbCrLf & vbCrLf

                DestinationObject = ReturnNamedObject(myObject.DestinationTitle)
                ' The prompt wording depends only on whether the destination is a Roth IRA or Roth
                ' 401k conversion. The field set is the same either way.
                If DestinationObject.RothIRA OrElse DestinationObject.Roth401kPlan Then
                    ErrorMessage = ErrorMessage & " When a Roth IRA account is funded by a transfer from a traditional IRA"
                    ErrorMessage = ErrorMessage & " (a conversion rollover), then income tax will be due on the distributed amount."
                    ErrorMessage = ErrorMessage & " You can pay the tax from either the distributed amount"
                    ErrorMessage = ErrorMessage & " (thereby reducing the converted funds), or from other sources."
                Else
                    ErrorMessage = ErrorMessage & " An IRA distribution will have income tax due on the distributed amount."
                    ErrorMessage = ErrorMessage & " You can pay the tax from either the distributed amount or from other sources."
                End If
                ErrorMessage = ErrorMessage & vbCrLf & vbCrLf
                ErrorMessage = ErrorMessage & " Tax consequences from a large distribution might best be modeled using the marginal tax rate for the resulting bracket."
                ErrorMessage = ErrorMessage & vbCrLf & vbCrLf
                ErrorMessage = ErrorMessage & " Indicate below the source of a required income tax payment."
                ErrorMessage = ErrorMessage & vbCrLf & vbCrLf
                ErrorMessage = ErrorMessage & " If the tax rate for this IRA distribution is different than the source account's tax rate, indicate the specific rate below, else leave blank."
                ErrorMessage = ErrorMessage & vbCrLf & vbCrLf
                ErrorMessage = ErrorMessage & vbCrLf
                ErrorMessage = ErrorMessage & "For any tax due:"

                LabelPrompt = CreateLabel(Panel1, ErrorMessage, TopMargin, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                FixedHeight = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                TopMargin = 7
                ReDim DataEntryFieldDefArray(50)

                'load up the array values
                MaxField = 0

                ' The first three entries are option fields showing the three tax-source flags.
                ' For a new instruction only the IRA-funds flag was set true on page 1.
                DataEntryFieldDefArray(MaxField).FieldLabel = "Pay from outside source, no accounts reduced:"
                DataEntryFieldDefArray(MaxField).FieldInitialValue = CStr(myObject.IRATaxFromOtherSourceOption)
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDOPTION

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Pay from rolled-over IRA amount:"
                DataEntryFieldDefArray(MaxField).FieldInitialValue = CStr(myObject.IRATaxFromIRAFundsOption)
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDOPTION

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldLabel = "Pay from the account selected below:"
                DataEntryFieldDefArray(MaxField).FieldInitialValue = CStr(myObject.IRATaxFromSelectedAccountOption)
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDOPTION

                ' The account combo only matters when the third option is chosen. The checks after
                ' Finish enforce that a title is filled in exactly when that option is selected.
                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldHasFocus = False
                DataEntryFieldDefArray(MaxField).FieldLabel = "Pay From:"
                DataEntryFieldDefArray(MaxField).FieldInitialValue = myObject.IRATaxSourceTitle
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(MaxField).FieldFillListOption = FILLLISTACCOUNTSNOIRASNOPENSIONS
                DataEntryFieldDefArray(MaxField).FieldEditTest = 13

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldAsInteger = 1
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDNONE

                MaxField = MaxField + 1
                DataEntryFieldDefArray(MaxField).FieldHasFocus = False
                DataEntryFieldDefArray(MaxField).FieldLabel = "Use This Specific Tax Rate:"
                ' Zero or less, including the -1 seeded for new instructions, shows as blank,
                ' meaning no specific rate.
                If myObject.IRATaxSpecifiedTaxRate <= 0 Then
                    DataEntryFieldDefArray(MaxField).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(MaxField).FieldInitialValue = FormatPercent(myObject.IRATaxSpecifiedTaxRate)
                End If
                DataEntryFieldDefArray(MaxField).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(MaxField).FieldEditTest = FIELDPERCENT

                ReDim Preserve DataEntryFieldDefArray(MaxField)
                AvailableHeight = LayOutControls(Panel2, TopMargin, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                ' Back is enabled on this page, and More is disabled, so the page is normally left
                ' by Finish, Back or Cancel.
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE2
                DataEntryForTransfer = DataEntryAction.WAITFORBUTTON
            Case DataEntryStep.PROCESSRESPONSE2
                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON
                        DataEntryForTransfer = DataEntryAction.CANCELLED
                    ' Back rebuilds page 1 from myObject. Anything entered on this page but not
                    ' yet accepted through Finish is not saved.
                    Case DataEntryAction.BACKBUTTON
                        NextStep = DataEntryStep.SETUPPAGE1
                        DataEntryForTransfer = DataEntryAction.RECURSIVE
                    Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON
                        ResponseOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not ResponseOK Then
                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            DataEntryForTransfer = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Indices here are 0 outside source, 1 IRA funds, 2 selected account,
                            ' 3 account title, 4 spacer, 5 tax rate. The double increment below
                            ' steps over the spacer.
                            MaxField = 0
                            myObject.IRATaxFromOtherSourceOption = DataEntryFieldDefArray(MaxField).FieldAsBoolean
                            MaxField = MaxField + 1
                            myObject.IRATaxFromIRAFundsOption = DataEntryFieldDefArray(MaxField).FieldAsBoolean
                            MaxField = MaxField + 1
                            myObject.IRATaxFromSelectedAccountOption = DataEntryFieldDefArray(MaxField).FieldAsBoolean
                            MaxField = MaxField + 1
                            myObject.IRATaxSourceTitle = DataEntryFieldDefArray(MaxField).FieldAsString
                            MaxField = MaxField + 1
                            MaxField = MaxField + 1
                            myObject.IRATaxSpecifiedTaxRate = DataEntryFieldDefArray(MaxField).FieldAsSingle
                            ' Unlike page 1, these checks form an ElseIf chain, so only the first
                            ' failing rule is reported. Each failure keeps the user on this page
                            ' with the values already written into myObject.
                            If Len(myObject.IRATaxSourceTitle) > 0 AndAlso Not myObject.IRATaxFromSelectedAccountOption Then
                                ShowMsgBox("You mistakenly have specified one of your plan's accounts as a source of the income tax due, but have not selected that as an option.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE2
                                DataEntryForTransfer = DataEntryAction.WAITFORBUTTON
                            ElseIf Len(myObject.IRATaxSourceTitle) = 0 AndAlso myObject.IRATaxFromSelectedAccountOption Then
                                ShowMsgBox("You mistakenly have not specified which of your plan's accounts is the source of the income tax due.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE2
                                DataEntryForTransfer = DataEntryAction.WAITFORBUTTON
                            ElseIf Not (myObject.IRATaxFromIRAFundsOption OrElse myObject.IRATaxFromSelectedAccountOption) AndAlso myObject.IRATaxSpecifiedTaxRate > 0 Then
                                ShowMsgBox("You mistakenly have specified an income tax rate, but you indicate that tax is paid from an outside source, so the tax rate is not used.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE2
                                DataEntryForTransfer = DataEntryAction.WAITFORBUTTON
                            Else
                                ' Finish ends entry. More moves NextStep to SETUPPAGE3 and returns
                                ' RECURSIVE, although the More button itself is disabled on this
                                ' page.
                                Select Case DataEntryActionCode
                                    Case DataEntryAction.FINISHBUTTON
                                        DataEntryForTransfer = DataEntryAction.FINISHED
                                    Case DataEntryAction.MOREBUTTON
                                        NextStep = DataEntryStep.SETUPPAGE3
                                        DataEntryForTransfer = DataEntryAction.RECURSIVE
                                End Select
                            End If
                        End If
                End Select
        End Select
    End Function
End Class
