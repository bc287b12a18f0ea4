' Pays out the transfers scheduled from one plan item for one year, or reports whether an
' income-only transfer is due. PayOutAllTransfers first works out the source's available amount
' and resets its running totals. It then filters each transfer by pass, active window, cycle and
' validity rules. For each transfer that passes, it packs source, destination, grantor and
' recipient details into a TransferDetails and hands it to PayOutTransfer. Any ForecasterException
' ends the loop, marks the source with TransferError and reports through UserErrorMsg.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module ModuleCalculation2

    ''' <summary>
    ''' Returns 0 except in the realized-gain test mode. In that mode the first transfer active this
    ''' year decides the result: NetRealizedGain for an end-of-year income-only transfer, otherwise
    ''' -1. Callers must run the pre-earnings pass (TransCode 24) and the later pass separately,
    ''' because each call handles only one group.
    ''' </summary>
    Private Function PayOutAllTransfers(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByVal SourceObject As PlanItem) As Decimal
        Dim TransferCollection As PlanItemList = Nothing
        Dim DestinationName As String
        Dim DestinationObject As PlanItem
        Dim ErrorMsg As String = ""
        Dim DebugMsg As String
        Dim GrantorDetailsObject As OwnerDetails = Nothing
        Dim LastYear As Integer
        Dim NextYear As Integer
        Dim RecipientDetailsObject As OwnerDetails = Nothing
        Dim Transfer As PlanItem = Nothing
        Dim TransferDetailsObject As TransferDetails
        Dim TransfersOnlyFlag As Boolean = False
        Dim YearPeriod As Integer
        Dim YearStart As Integer

        Try
            With SourceObject
                TransferCollection = .Transfers
                ' Nothing is paid when the source has no transfers, TestSpousesOfPlan reports zero
                ' for this year, or the owner is not alive. In that case the result stays 0.
                If ((TransferCollection Is Nothing) OrElse TransferCollection.Count = 0) OrElse (TestSpousesOfPlan(CurrentYear, False) = 0) OrElse (Not OwnerAlive(CurrentYear, SourceObject)) Then
                    Exit Function
                End If
                ' Defaulting the beneficial owner to the owner gives later owner lookups a value
                ' even when none was set.
                If Len(.CurrentBeneficialOwner) = 0 Then
                    .CurrentBeneficialOwner = .Owner
                End If
                If TransCode = 24 Then
                    TransfersOnlyFlag = True
                End If
                ' This balance is fixed once for the whole loop. For example, a starting balance
                ' of 1000 with 200 added and 300 withdrawn makes 900 available to every transfer
                ' this year. The moveout and allocation totals restart at zero on each call, so
                ' the check after the loop covers only this year's transfers.
                .TransferAvailableAmount = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals
                .MoveoutPercentageTotal = 0
                .MoveoutAmountTotal = 0
                .TransferAllocatedAmount = 0
                ' Counts income-only transfers in this call, so that at most one is allowed per
                ' source per year.
                Dim IncomeOnlyAlreadyDone As Integer = 0

                ' Open-ended transfers run to the end of the longest life in the plan, measured
                ' from the calculation start year.
                LastYear = Parameters.PlanCalculationStartYear + FindLongestLifePeriod(Parameters.PlanCalculationStartYear)

                For Each Transfer In TransferCollection.theCollection

                    If Transfer.IgnoreNow Then
                        'Transfer is ignored this year.
                        Continue For
                    End If
                    ' Code 24 selects only transfers marked to run before earnings. Any other code
                    ' selects only those marked to run after, so each transfer is handled in
                    ' exactly one pass.
                    If TransfersOnlyFlag AndAlso (Not Transfer.DoTransferBeforeEarningsCalc) Then
                        'All transfers are pay out transfers.
                        Continue For
                    ElseIf (Not TransfersOnlyFlag) AndAlso Transfer.DoTransferBeforeEarningsCalc Then
                        'Second pass on pay out transfers is bypassed.
                        Continue For
                    End If

                    ' A start year of zero or less means the transfer begins with the plan
                    ' calculation.
                    If Transfer.TransferStartYear > 0 Then
                        YearStart = Transfer.TransferStartYear
                    Else
                        YearStart = Parameters.PlanCalculationStartYear
                    End If

                    ' For example, a transfer starting in 2030 with a 5-year period is active from
                    ' 2030 through 2034. With no period, it runs through LastYear inclusive.
                    If Transfer.TransferPeriodYears > 0 Then
                        NextYear = YearStart + Transfer.TransferPeriodYears - 1
                        YearPeriod = Transfer.TransferPeriodYears
                    Else
                        NextYear = LastYear
                        YearPeriod = NextYear - YearStart + 1
                    End If

                    If (YearStart > CurrentYear) OrElse (CurrentYear >= YearStart + YearPeriod) Then
                        Continue For
                    End If

                    ' With a 3-year cycle starting in 2030, the transfer fires in 2030, 2033, 2036
                    ' and so on. Other years are skipped.
                    If (Transfer.InstructionCycleYears > 0) AndAlso ((CurrentYear - YearStart) Mod Transfer.InstructionCycleYears) <> 0 Then
                        Continue For
                    End If

                    ' This test runs before the balance and validity checks, so the query never
                    ' throws for those reasons.
                    If TransCode = TESTFORREMOVALOFREALIZEDGAIN Then
                        If Transfer.TransferIncomeOnly AndAlso (Not Transfer.DoTransferBeforeEarningsCalc) Then
                            PayOutAllTransfers = .NetRealizedGain
                            Exit Function
                        Else
                            PayOutAllTransfers = -1
                            Exit Function
                        End If
                    End If

                    ' Income-only transfers may run on a zero or negative balance. Other transfers
                    ' are skipped silently during Monte Carlo, decision-rule or market simulation
                    ' runs. Outside those runs, the empty balance is traced, journaled and raised
                    ' as an error.
                    If (.TransferAvailableAmount <= 0) AndAlso (Not Transfer.TransferIncomeOnly) Then
                        'Do not make transfers when there is no balance
                        If RunningMonteCarlo OrElse RunningDecisionRules OrElse RunningMarketSim Then
                            Continue For
                        End If
                        Trace(CurrentYear, .Title & ", Attempted transfer of funds when no balance is available")
                        .LogJournalEntry(CurrentYear, 0, "Zero balance at transfer attempt, no transfer was done.")
                        ErrorMsg = "There is a transfer scheduled from " & .Title & " in " & CStr(CurrentYear) & "," & vbCrLf & "when no balance is available."
                        Throw New ForecasterException(ErrorMsg)
                    End If

                    ' Accounts that spend their whole balance yearly, pensions, fixed annuities,
                    ' and variable annuities already in their distribution phase cannot be
                    ' transfer sources.
                    Select Case .ObjectType
                        Case "account"
                            If .TotalBalanceIsSpentYearly Then
                                Throw New ForecasterException("There is a transfer scheduled from " & .Title & " in " & CStr(CurrentYear) & ", but total balance is spent yearly so there is never money to transfer.")
                            End If
                        Case "pension"
                            Throw New ForecasterException("There is a transfer scheduled from " & .Title & " in " & CStr(CurrentYear) & ", but this source can not make transfers.")
                        Case "annuity"
                            If Not .VariableAnnuity Then
                                Throw New ForecasterException("There is a transfer scheduled from " & .Title & " in " & CStr(CurrentYear) & ", but this source can not make transfers.")
                            End If
                            If (.AnnuityCommencementYear <> 0) AndAlso (.AnnuityCommencementYear <= CurrentYear) Then
                                Throw New ForecasterException("The variable annuity " & .Title & " was annuitized in " & Format(.AnnuityCommencementYear) & " and started its distribution phase. There is a transfer scheduled from this source in " & Format(CurrentYear) & ".")
                            End If
                    End Select

                    ' Income-only transfers must come from an account and must run after earnings,
                    ' when realized gain is known. A source taxed on normal long-term gains also
                    ' needs a positive realized-gain percentage.
                    If Transfer.TransferIncomeOnly Then
                        If SourceObject.ObjectType <> "account" Then
                            Throw New ForecasterException("There is a transfer of income only scheduled from " & .Title & ". A transfer of income only is not allowed from a " & SourceObject.ObjectType & " asset.")
                        End If

                        If SourceObject.TaxNormalLongTermRealizedGains AndAlso (SourceObject.RealizedGainPercentage <= 0) Then
                            Throw New ForecasterException(LongTermWithdrawalErrorMessage(.Title, "Withdraw Income Only", "transfer"))
                        End If
                        If Transfer.DoTransferBeforeEarningsCalc Then
                            Throw New ForecasterException("There is a transfer of income only scheduled from " & .Title & " at the start of year " & CStr(CurrentYear) & ", before the calculation of realized gain. The transfer was not done.")
                        End If
                        If IncomeOnlyAlreadyDone = 1 Then
                            Throw New ForecasterException("There are two conflicting transfers of income scheduled from " & .Title & " in " & CStr(CurrentYear) & ". The second transfer was not done.")
                        End If
                        IncomeOnlyAlreadyDone = IncomeOnlyAlreadyDone + 1
                    End If

                    ' The grantor details depend only on the source, so they are looked up once
                    ' and reused for every transfer in the loop.
                    If GrantorDetailsObject Is Nothing Then
                        'returns null for destination additions and returns owner details for account
                        GrantorDetailsObject = ReturnOwnerDetailObject(SourceObject, True)
                    End If
                    DestinationName = Transfer.DestinationTitle
                    ' Destinations are found by their title, so a renamed or deleted destination
                    ' ends the loop with an error.
                    DestinationObject = ReturnNamedObject(DestinationName)
                    If DestinationObject Is Nothing Then
                        Throw New ForecasterException("Unable to find transfer destination """ & DestinationName & """.")
                    End If

                    ' A single-life policy stops receiving transfers once the insured has died. A
                    ' second-to-die policy stops receiving them once both insured persons have
                    ' died.
                    If DestinationObject.ObjectType = "insurance" Then
                        With DestinationObject
                            If Not .SecondToDiePolicy Then
                                If PersonDead(.InsuredPerson, CurrentYear) Then
                                    Continue For
                                End If
                            ElseIf PersonDead(.InsuredPerson, CurrentYear) AndAlso PersonDead(.JointInsuredPerson, CurrentYear) Then
                                Continue For
                            End If
                        End With

                    End If

                    ' Unlike the grantor lookup, recipient details are fetched per transfer
                    ' because each transfer can target a different destination.
                    RecipientDetailsObject = ReturnOwnerDetailObject(DestinationObject, True)
                    If RecipientDetailsObject Is Nothing Then
                        Throw New ForecasterException("Unable to find owner of transfer destination """ & DestinationName & """.")
                    End If

                    ' Each payout gets a new TransferDetails object, so no field carries over from
                    ' one transfer to the next.
                    TransferDetailsObject = New TransferDetails
                    With TransferDetailsObject
                        .TransCode = TransCode
                        .CurrentYear = CurrentYear
                        .SourceObject = SourceObject
                        .DestinationObject = DestinationObject
                        .GrantorDetailsObject = GrantorDetailsObject
                        .RecipientDetailsObject = RecipientDetailsObject
                    End With
                    Call PayOutTransfer(TransferDetailsObject, Transfer)
                Next Transfer

                ' TransferAllocatedAmount was reset before the loop, so it holds only what was
                ' allocated during this call. Sources already flagged with TransferError are not
                ' reported a second time.
                If (.TransferAvailableAmount < .TransferAllocatedAmount) AndAlso (Not .TransferError) Then
                    Throw New ForecasterException("The total of transfer amounts specified from " & .Title & " exceeds the amount available in " & CStr(CurrentYear) & ". Plan calculation is in error.")
                End If

            End With    'SourceObject
        Catch myException As ForecasterException
            ' Setting TransferError also turns off the over-allocation check on this source. The
            ' message passed to UserErrorMsg adds a note that the transfer was not made.
            SourceObject.TransferError = True
            DebugMsg = myException.Message
            DebugMsg = DebugMsg & vbCrLf & "Transfer was not made." & vbCrLf & "Plan results are not as expected."
            UserErrorMsg(CurrentYear, DebugMsg, SourceObject, CalculationCancelled)
        Catch myException As System.ApplicationException 'replaces vb runtime errors
            ExceptionManager.Publish(myException)
            ShowMsgBox(myException.Message & vbCrLf & vbCrLf & "1. PayOutAllTransfers.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
            Exit Function
        Catch myException As Exception
            ExceptionManager.Publish(myException)
            ShowMsgBox(myException.Message & vbCrLf & vbCrLf & "2. PayOutAllTransfers.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
            Exit Function
        End Try
    End Function

End Module
