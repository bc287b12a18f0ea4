' Runs one plan item's yearly withdrawal instructions and adds their after-tax amounts to the
' shared pool that funds retirement living expenses. It also copies tax-source settings from Roth
' destinations onto IRA transfers. CollectPayouts first decides whether the item can pay at all
' and takes one snapshot of the item's funds. It then works through the instructions in collection
' order: it checks each one, works out a gross amount, deducts tax through
' GetTaxAmountOnPayoutAndAdjustCostBasis, and adds the net amount to the item's yearly totals and
' to a running total. Every rule violation is raised as a ForecasterException and reported by a
' single handler at the end of the method. Option Strict Off allows implicit conversions, such as
' the Double returned by Math.Pow being stored in a Decimal.
Option Strict Off
Option Explicit On

Imports Forecaster3.ExceptionManagement
Partial Module ModuleCalculation2

    ''' <summary>
    ''' Returns the net amount added to the pool this year and adds the same amount to
    ''' CurrentPayOutBalance by reference. CurrentPayOutTarget is only read, for log text. When
    ''' TransCode is TESTFORREMOVALOFREALIZEDGAIN, nothing is withdrawn and the return value is a
    ''' query result instead.
    ''' </summary>
    Public Function CollectPayouts(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal CallerObject As PlanItem) As Decimal
        ' Checks for and collects contributions to the payout pool.
        ' Assumes payout source owner had life so far in year
        Dim ThisPayout, WithdrawalAmount As Decimal
        Dim TotalPayout As Decimal
        Dim thePayouts As PlanItem
        Dim anItem As PlanItem
        Dim WithdrawalMessage As String = ""
        Dim TaxPaid As Decimal
        Dim VariableAnnuityStatus As Boolean
        Dim IndexInterval As Integer
        Dim LocalFunds, PayoutTaxRate As Decimal
        ' The result stays 0 unless the end of the Try block is reached, so every early exit and
        ' every caught exception gives the caller 0.
        CollectPayouts = 0
        Try
            thePayouts = CallerObject.Payouts
            ' An item with no instructions contributes nothing.
            If thePayouts Is Nothing OrElse thePayouts.Count = 0 Then Exit Function
            If ModuleDataSubRoutines.TestPayoutSources(CurrentYear) = ModuleEnums.YesNoType.ynNo Then Exit Function
            ' Instructions are only run while the item's owner is alive in CurrentYear, as
            ' Calculation.OwnerAlive judges it.
            If Not Calculation.OwnerAlive(CurrentYear, CallerObject) Then Exit Function
            If CallerObject.ObjectType = "account" Then
                ' An account whose whole balance is spent each year contributes nothing, and none
                ' of its instructions are checked.
                If CallerObject.TotalBalanceIsSpentYearly Then Exit Function
            End If
            ' Get remaining amount required for retirement living expenses
            Dim GapPool As Decimal = CurrentPayOutTarget - CurrentPayOutBalance
            ' An empty beneficial owner falls back to the item's owner before any instruction
            ' runs.
            If CallerObject.CurrentBeneficialOwner = "" Then CallerObject.CurrentBeneficialOwner = CallerObject.Owner
            ' Snapshot of the funds available at the start of the sequence. For example, starting
            ' balance 50000 plus income 2000 minus taxes 500 minus transfers 1500 gives 50000. It
            ' is not recomputed inside the loop, so sweep and percentage instructions all measure
            ' against this value even after earlier instructions have paid out.
            LocalFunds = (CallerObject.YearsStartingBalance + CallerObject.YearsIncome + CallerObject.YearsReceipts) - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - CallerObject.YearsNetPayout
            ' Per-call accumulators: the percent total feeds the 100% checks below, and the amount
            ' total records whether any amount was already taken this year.
            CallerObject.MoveoutPercentageTotal = 0
            CallerObject.MoveoutAmountTotal = 0
            For Each anItem In thePayouts.theCollection
                ' An active instruction has no lower bound when its start year is 0 and no end
                ' when its period is 0. For example, start 2025 with period 3 is active from 2025
                ' through 2027.
                If anItem.IgnoreNow Then
                    ' Instruction is ignored
                ElseIf (CurrentYear < anItem.PayoutStartYear AndAlso anItem.PayoutStartYear <> 0) OrElse (CurrentYear >= (anItem.PayoutStartYear + anItem.PayoutPeriodYears) AndAlso anItem.PayoutPeriodYears <> 0) Then
                    ' Nothing to do because payout is either scheduled later or permanently stopped at this time
                ElseIf TransCode = TESTFORREMOVALOFREALIZEDGAIN Then
                    ' Query mode: the first active instruction settles the answer with no
                    ' withdrawal. It returns the item's NetRealizedGain for an income-only
                    ' instruction and -1 for any other kind.
                    If anItem.PayoutIncomeOnly Then
                        CollectPayouts = CallerObject.NetRealizedGain
                        Exit Function
                    Else
                        CollectPayouts = -1D
                        Exit Function
                    End If
                Else
                    ' The messages below only trace which flag applies. The flags are tested in
                    ' the order income-only, sweep, percent, amount.
                    Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", --Starting Withdrawal Instruction--")
                    ThisPayout = 0D
                    If anItem.PayoutIncomeOnly Then
                        If CallerObject.TaxNormalLongTermRealizedGains Then
                            Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Request to withdraw net realized gain only")
                        Else
                            Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Request to withdraw income only")
                        End If
                    ElseIf anItem.SweepBalance Then
                        Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Request to sweep balance and withdraw all available")
                    ElseIf anItem.PayoutPercent > 0D Then
                        Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Request to withdraw percentage amount")
                    ElseIf anItem.PayoutAmount > 0D Then
                        Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Request to withdraw specific amount")
                    End If
                    ' Checks run in a fixed order: withdrawals forbidden on the item, then a year
                    ' before the plan's payout start year, then the rules for the item type. Each
                    ' failure throws, which ends processing of every remaining instruction.
                    If CallerObject.WithdrawalsForPlanPayoutNotAllowed Then
                        Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Attempted withdrawal not allowed by specification of this account")
                        Call CallerObject.LogJournalEntry(CurrentYear, 0D, "Attempted withdrawal of funds not allowed by specification of this account.")
                        WithdrawalMessage = "You have mistakenly specified a withdrawal from " & CallerObject.Title & " in " & CStr(CurrentYear) & ", but withdrawals from this account are specified by you as not allowed." & vbCrLf & "Please correct."
                        Throw New ForecasterException(WithdrawalMessage)
                    ElseIf CurrentYear < objectRoutines.Parameters.PlanPayoutStartYear Then
                        Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Attempted withdrawal of funds before you retire")
                        Call CallerObject.LogJournalEntry(CurrentYear, 0D, "Attempted withdrawal of funds before you retire, no withdrawals were done.")
                        WithdrawalMessage = WithdrawalMessage & "You have mistakenly specified a withdrawal instruction for the account " & CallerObject.Title & " for " & CStr(CurrentYear) & ", which is before you retire."
                        WithdrawalMessage = WithdrawalMessage & vbCrLf & vbCrLf & "Withdrawals are put into the pool of money that is collected to cover your retirement living expenses. If you are not yet retired (in the plan's calculations) then there is no need for these funds to be withdrawn for retirement living expenses."
                        WithdrawalMessage = WithdrawalMessage & vbCrLf & vbCrLf & "In each of your retirement year calculations, the plan collects the sum of the plan's withdrawals. The sum is put into the plan's pool of money for retirement living expenses before any money is gathered from available accounts. This reduces the balance required to be collected from the available accounts."
                        WithdrawalMessage = WithdrawalMessage & vbCrLf
                        Throw New ForecasterException(WithdrawalMessage)
                    Else
                        ' Pensions never allow withdrawals. Annuities allow them only when they
                        ' are variable annuities that have not yet reached their commencement
                        ' year.
                        Select Case CallerObject.ObjectType
                            Case "account"
                                If CallerObject.TotalBalanceIsSpentYearly Then Throw New ForecasterException("You mistakenly specified a withdrawal from " & CallerObject.Title & " in " & CStr(CurrentYear) & ", but total balance is spent yearly so there is never money to withdraw.")
                            Case "pension"
                                Throw New ForecasterException("You mistakenly specified a withdrawal from " & CallerObject.Title & " in " & CStr(CurrentYear) & ", but this source can not do withdrawals.")
                            Case "annuity"
                                If Not CallerObject.VariableAnnuity Then Throw New ForecasterException("You mistakenly specified a withdrawal from " & CallerObject.Title & " in " & CStr(CurrentYear) & ", but this source can not do withdrawals.")
                                ' A commencement year of 0 means the annuity was never annuitized,
                                ' so withdrawals stay allowed.
                                If CallerObject.AnnuityCommencementYear <> 0 AndAlso CallerObject.AnnuityCommencementYear <= CurrentYear Then Throw New ForecasterException("The variable annuity " & CallerObject.Title & " was annuitized in " & Format(CallerObject.AnnuityCommencementYear, "") & " and started its distribution phase. You have mistakenly specified a withdrawal from this source in " & Format(CurrentYear, "") & ".")
                        End Select
                    End If

                    ' For income-only instructions the gross amount is income, not principal.
                    ' Long-term gain accounts use NetRealizedGain; other items use YearsIncome.
                    If anItem.PayoutIncomeOnly Then
                        ' A long-term account whose realized gain percentage is zero or less has
                        ' no distribution parameters set, so an income-only request is an error
                        ' rather than a skip.
                        If CallerObject.TaxNormalLongTermRealizedGains AndAlso CallerObject.RealizedGainPercentage <= 0D Then
                            Throw New ForecasterException(LongTermWithdrawalErrorMessage(CallerObject.Title, "Withdraw Income Only", "withdrawal"))
                        ElseIf CallerObject.TaxNormalLongTermRealizedGains Then
                            If CallerObject.NetRealizedGain <= 0D Then
                                Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Zero net realized gain at attempted withdrawal, no withdrawal was done")
                                Call CallerObject.LogJournalEntry(CurrentYear, 0D, "Zero net realized gain at attempted withdrawal, no withdrawal was done.")
                                Continue For
                            Else
                                ' Zeroing the gain means a second income-only instruction in the
                                ' same year finds nothing and is skipped at the check above.
                                ThisPayout = CallerObject.NetRealizedGain
                                CallerObject.NetRealizedGain = 0D
                                CallerObject.MoveoutAmountTotal += 0D
                            End If
                        Else
                            ' When there is no income, the instruction is skipped with a zero
                            ' journal entry instead of raising an error.
                            If CallerObject.YearsIncome <= 0D Then
                                Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Zero income at attempted withdrawal, no withdrawal was done")
                                Call CallerObject.LogJournalEntry(CurrentYear, 0D, "Zero income at attempted withdrawal, no withdrawal was done.")
                                Continue For
                            Else
                                ThisPayout = CallerObject.YearsIncome
                                CallerObject.MoveoutAmountTotal += ThisPayout
                            End If
                        End If
                    End If

                    ' check for balance zero or negative
                    If LocalFunds <= 0D Then
                        ' Interactive runs treat a withdrawal from an empty item as an input
                        ' error. Monte Carlo, decision-rule and market simulation runs skip the
                        ' instruction silently instead.
                        If Not (Globals.RunningMonteCarlo OrElse Globals.RunningDecisionRules OrElse Globals.RunningMarketSim) Then
                            Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Attempted withdrawal of funds when no balance is available")
                            Call CallerObject.LogJournalEntry(CurrentYear, 0D, "Zero balance at attempted withdrawal, no withdrawals were done.")
                            WithdrawalMessage = "You have mistakenly specified a withdrawal from " & CallerObject.Title
                            WithdrawalMessage = WithdrawalMessage & " in " & CStr(CurrentYear) & "," & vbCrLf & "when no balance is available."
                            Throw New ForecasterException(WithdrawalMessage)
                        End If
                        Continue For
                    ElseIf anItem.SweepBalance Then
                        ' A sweep takes the entire snapshot, whatever earlier instructions in this
                        ' call have paid.
                        ThisPayout = LocalFunds
                    ElseIf anItem.PayoutPercent > 0D Then
                        ' Percentages add up across the item's instructions and each one applies
                        ' to the snapshot. For example, 30% of 10000 gives Round(3000.0) = 3000.
                        CallerObject.MoveoutPercentageTotal += anItem.PayoutPercent
                        ' When the percent total reaches exactly 100% and no fixed amount has been
                        ' taken, the full unrounded snapshot is used, so rounding cannot leave a
                        ' remainder.
                        If CallerObject.MoveoutPercentageTotal = 1D AndAlso CallerObject.MoveoutAmountTotal = 0D Then
                            ThisPayout = LocalFunds
                        Else
                            ThisPayout = System.Math.Round(LocalFunds * anItem.PayoutPercent, 0)
                        End If
                    End If
                    ' This test sits outside the chain above, so a positive fixed amount replaces
                    ' any value set by the income-only, sweep or percent branches.
                    If anItem.PayoutAmount > 0D Then
                        If anItem.IndexRate > 0D Then
                            ' Years elapsed since the start year. For example, 10000 indexed at
                            ' 0.03 with start 2020 gives Round(10000 × 1.03^2) = 10609 in 2022.
                            IndexInterval = CurrentYear - anItem.PayoutStartYear
                            ' A start year of 0 makes the difference equal CurrentYear, so the
                            ' interval is reset to 0 and the amount stays unindexed.
                            If IndexInterval = CurrentYear Then IndexInterval = 0
                            ThisPayout = System.Math.Round(anItem.PayoutAmount * System.Math.Pow(1D + anItem.IndexRate, IndexInterval), 0)
                        Else
                            ThisPayout = anItem.PayoutAmount
                        End If
                        ' Simulation runs clamp a fixed amount to the snapshot instead of letting
                        ' the balance check below throw.
                        If Globals.RunningMonteCarlo OrElse Globals.RunningDecisionRules OrElse Globals.RunningMarketSim Then
                            If ThisPayout > LocalFunds Then ThisPayout = LocalFunds
                        End If
                        CallerObject.MoveoutAmountTotal += ThisPayout
                    End If
                    ' Raised once the running percent total passes 100%. The longer explanation is
                    ' added only when this single instruction asks for 100% or more.
                    If CallerObject.MoveoutPercentageTotal > 1D Then
                        WithdrawalMessage = "The sum of all withdrawal percentages specified from " & CallerObject.Title & " in " & CStr(CurrentYear) & " is " & ModuleSubRoutines.FormatPercent(CallerObject.MoveoutPercentageTotal) & ", exceeding 100%. Withdrawal was not done."
                        If anItem.PayoutPercent >= 1D Then
                            WithdrawalMessage = WithdrawalMessage & vbCrLf & vbCrLf
                            WithdrawalMessage = WithdrawalMessage & "This could be because your plan might be using the old logic of using 100% to sweep last remaining money after prior withdrawals. A change has been made to how the program handles withdrawals specified by percentages."
                            WithdrawalMessage = WithdrawalMessage & vbCrLf & vbCrLf
                            WithdrawalMessage = WithdrawalMessage & "The old way applied the specified percentage to the remaining account balance, after any prior withdrawal was handled. So a final 100% always got whatever remained. "
                            WithdrawalMessage = WithdrawalMessage & vbCrLf & vbCrLf
                            WithdrawalMessage = WithdrawalMessage & "The new way applies the specified percentage to the beginning balance as it was at the start of the sequence of withdrawals. So a sequence of two withdrawal instructions for 50% and then 100% will generate an error, since they are asking for more than 100% in total."
                            WithdrawalMessage = WithdrawalMessage & vbCrLf & vbCrLf
                            WithdrawalMessage = WithdrawalMessage & "Use the new ""Sweep Balance"" withdrawal parameter to accomplish this objective."
                            WithdrawalMessage = WithdrawalMessage & vbCrLf & vbCrLf
                            WithdrawalMessage = WithdrawalMessage & "Browse on the Web to ""http://www.planhelp.example/newrule.html"" for more information."
                            WithdrawalMessage = WithdrawalMessage & vbCrLf
                            WithdrawalMessage = WithdrawalMessage & Chr(35) & Chr(35) & Chr(35) & Chr(35)
                        End If
                        Throw New ForecasterException(WithdrawalMessage)
                    End If
                    ' The capacity test uses the starting balance plus total additions minus total
                    ' withdrawals, not the snapshot. A gross amount above that figure stops the
                    ' whole call.
                    If ThisPayout > CallerObject.YearsStartingBalance + CallerObject.YearsTotalAdditions - CallerObject.YearsTotalWithdrawals Then
                        Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Attempted withdrawal of " & ModuleDataSubRoutines.FormatDollars(ThisPayout, "###,###,###,##0") & " exceeds balance. Withdrawal was not done.")
                        Call CallerObject.LogJournalEntry(CurrentYear, 0D, "Attempted withdrawal of " & ModuleDataSubRoutines.FormatDollars(ThisPayout, "###,###,###,##0") & " exceeds balance. Withdrawal was not done.")
                        WithdrawalMessage = "You have mistakenly specified more withdrawal amounts in " & CStr(CurrentYear) & " than can be paid from " & CallerObject.Title
                        WithdrawalMessage = WithdrawalMessage & ". Check each withdrawal's specified percentage or amount."
                        WithdrawalMessage = WithdrawalMessage & " Your plan results could change if all withdrawals were paid."
                        Throw New ForecasterException(WithdrawalMessage)
                    ElseIf ThisPayout > 0D Then
                        Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Current balance = " & ModuleDataSubRoutines.FormatDollars((CallerObject.YearsStartingBalance + CallerObject.YearsIncome + CallerObject.YearsReceipts) - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - CallerObject.YearsNetPayout, "###,###,###,##0"))
                        Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Withdrawal for retirement expenses = " & ModuleDataSubRoutines.FormatDollars(ThisPayout, "###,###,###,##0"))
                        CallerObject.LogJournalEntry(CurrentYear, ThisPayout, "Withdrawal for retirement expenses contribution")
                        ' Tax depends on the item type. IRAs and accounts with ordinary taxation
                        ' go through GetTaxAmountOnPayoutAndAdjustCostBasis with the gross amount.
                        ' An income-only withdrawal from a long-term gain account is untaxed here.
                        ' PayoutTaxRate is fetched only for the trace line.
                        If CallerObject.ObjectType = "ira" Then
                            ' This flag combines the instruction's no-penalty setting with the
                            ' 457-plan setting and is passed to the tax routine.
                            VariableAnnuityStatus = anItem.DistributionHasNoPenaltyTax Or CallerObject.Normal457Plan
                            TaxPaid = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, ThisPayout, CurrentYear, CallerObject, VariableAnnuityStatus, True, 0D)
                            PayoutTaxRate = ModuleTaxData.GetOrdinaryIncomeTaxRate(CallerObject, False, True)
                        ElseIf CallerObject.ObjectType = "account" AndAlso CallerObject.TaxNormalLongTermRealizedGains AndAlso anItem.PayoutIncomeOnly Then
                            ' long-term CGs account, income only box is checked
                            ' no taxes on income only
                            TaxPaid = 0D
                        ElseIf CallerObject.ObjectType = "account" AndAlso CallerObject.TaxNormalLongTermRealizedGains Then
                            ' long-term CGs account, income only box is unchecked, so sell shares to get net cash
                            TaxPaid = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, ThisPayout, CurrentYear, CallerObject, False, True, 0D)
                            PayoutTaxRate = ModuleTaxData.GetLongTermTaxRate(CallerObject, True)
                        Else
                            TaxPaid = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, ThisPayout, CurrentYear, CallerObject, False, True, 0D)
                            PayoutTaxRate = ModuleTaxData.GetOrdinaryIncomeTaxRate(CallerObject, False, True)
                        End If
                        ' Net equals gross minus tax. For example, 10000 gross with 2200 tax adds
                        ' 7800 to the pool, and the 2200 is added to the item's tax payments for
                        ' the year.
                        If TaxPaid > 0D Then
                            WithdrawalAmount = ThisPayout - TaxPaid
                            CallerObject.YearsTaxPayments += TaxPaid
                            Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Applied tax rate = " & ModuleSubRoutines.FormatPercent(PayoutTaxRate))
                            Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Withdrawal tax amount = " & ModuleDataSubRoutines.FormatDollars(TaxPaid, "###,###,###,##0"))
                            Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Net Withdrawal payout = " & ModuleDataSubRoutines.FormatDollars(WithdrawalAmount, "###,###,###,##0"))
                            ' The running total is traced only when taxes from earlier steps this
                            ' year already exist.
                            If CallerObject.YearsTaxPayments > TaxPaid Then Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Taxes running total = " & ModuleDataSubRoutines.FormatDollars(CallerObject.YearsTaxPayments, "###,###,###,##0"))
                            Call CallerObject.LogJournalEntry(CurrentYear, TaxPaid, "Tax payment due for withdrawal")
                            Call CallerObject.LogJournalEntry(CurrentYear, WithdrawalAmount, "Net contribution toward " & Format(GapPool, "###,###,###,##0") & " needed for retirement expenses")
                        Else
                            ' For untaxed income-only withdrawals from items that are not
                            ' long-term gain accounts, the year's accumulated tax payments are
                            ' subtracted from the income. For example, income 3000 with 400 in tax
                            ' payments gives 2600.
                            If anItem.PayoutIncomeOnly AndAlso Not CallerObject.TaxNormalLongTermRealizedGains Then
                                WithdrawalAmount = ThisPayout - CallerObject.YearsTaxPayments
                            Else
                                WithdrawalAmount = ThisPayout
                            End If

                            Call CallerObject.LogJournalEntry(CurrentYear, WithdrawalAmount, "Net contribution toward " & Format(GapPool, "###,###,###,##0") & " needed for retirement expenses" & ", not taxed")
                        End If
                        ' Adding to YearsNetPayout lowers the balance formula used in the trace
                        ' lines, but not the snapshot used by later instructions in this loop.
                        CallerObject.YearsNetPayout += WithdrawalAmount
                        If CallerObject.YearsNetPayout > WithdrawalAmount Then Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Net payout running total = " & ModuleDataSubRoutines.FormatDollars(CallerObject.YearsNetPayout, "###,###,###,##0"))
                        Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", New balance = " & ModuleDataSubRoutines.FormatDollars((CallerObject.YearsStartingBalance + CallerObject.YearsIncome + CallerObject.YearsReceipts) - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - CallerObject.YearsNetPayout, "###,###,###,##0"))
                        ' Only net amounts are summed, so the pool receives after-tax money.
                        TotalPayout = TotalPayout + WithdrawalAmount
                    End If
                End If
            Next anItem

            ' Int floors the sum. For example, 120000 plus 7800.4 becomes 127800.
            CurrentPayOutBalance = Int(CurrentPayOutBalance + TotalPayout)
            If TotalPayout > 0D Then
                Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Total added to retirement expense pool = " & ModuleDataSubRoutines.FormatDollars(TotalPayout, "###,###,###,##0"))
                Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Retirement expense pool funding balance is = " & ModuleDataSubRoutines.FormatDollars(CurrentPayOutBalance, "###,###,###,##0"))
                Call ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & ", Retirement expense pool current target balance = " & ModuleDataSubRoutines.FormatDollars(CurrentPayOutTarget, "###,###,###,##0"))
            End If
            thePayouts = Nothing
            CollectPayouts = TotalPayout
        Catch FEx As ForecasterException
            CallerObject.WithdrawalError = True
            Dim msg As String = FEx.Message
            msg = msg & vbCrLf & "Withdrawal was not made." & vbCrLf & "Plan results are in error."
            Call UserErrorMsg(CurrentYear, msg, CallerObject, Globals.CalculationCancelled)
        Catch ex As System.ApplicationException
            ExceptionManager.Publish(ex)
            Call ShowMsgBox(ex.Message & vbCrLf & vbCrLf & "1. CollectPayouts.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Forecaster3.Globals.CalculationCancelled = True
        Catch ex As System.Exception
            ExceptionManager.Publish(ex)
            Call ShowMsgBox(ex.Message & vbCrLf & vbCrLf & "2. CollectPayouts.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Forecaster3.Globals.CalculationCancelled = True
        End Try
    End Function


    ''' <summary>
    ''' Builds the user message for an instruction on a long-term capital gain account that lacks
    ''' its distribution parameters. The label and type are inserted into the text, and the message
    ''' ends with a line break.
    ''' </summary>
    Private Function LongTermWithdrawalErrorMessage(ByVal AccountTitle As String, ByVal InstructionLabel As String, ByVal InstructionType As String) As String
        Dim Msg As String = ""
        Msg = Msg & "Error in a " & InstructionType & " instruction. "
        Msg = Msg & "Your long-term capital gain account, """ & AccountTitle & """ has "
        Msg = Msg & "a """ & InstructionLabel & """ " & InstructionType & " instruction specified. "
        Msg = Msg & vbCrLf & vbCrLf
        Msg = Msg & "But the parameters of the account's income distribution are not "
        Msg = Msg & "specified in the long-term capital gain account definition. "
        Msg = Msg & vbCrLf & vbCrLf
        Msg = Msg & "Factors such as the amount of a qualified dividend or the amount of a "
        Msg = Msg & "long-term gain distribution affect the taxes and the after-tax amount available "
        Msg = Msg & "for this instruction. "
        Msg = Msg & "Please edit your account to define these distribution parameters."
        Msg = Msg & vbCrLf & vbCrLf
        Msg = Msg & "Browse on the Web to"
        Msg = Msg & vbCrLf
        Msg = Msg & Chr(34) & "http://www.planhelp.example/kbrealizedgain.html" & Chr(34)
        Msg = Msg & vbCrLf
        Msg = Msg & "for more information."
        Msg = Msg & vbCrLf
        Return Msg
    End Function


    ''' <summary>
    ''' For every item in the IRA collection, each transfer whose destination is a Roth IRA or Roth
    ''' 401(k) receives that destination's tax-source settings. Returns True if at least one
    ''' transfer was updated.
    ''' </summary>
    Public Function FixupRothConversionData() As Boolean
        Dim anRoth, anItem As PlanItem
        Dim anIra As PlanItem
        Dim theDestination As PlanItem
        FixupRothConversionData = False
        anIra = objectRoutines.IRAs
        ' With no IRAs there is nothing to update, so the result is False.
        If anIra Is Nothing OrElse anIra.Count = 0 Then Exit Function
        For Each anRoth In anIra.theCollection
            anItem = anRoth.Transfers
            If Not (anItem Is Nothing OrElse anItem.Count = 0) Then
                For Each aTransfer As PlanItem In anItem.theCollection
                    ' Destinations are found by title, and a transfer whose title matches no
                    ' object is left unchanged.
                    theDestination = objectRoutines.ReturnNamedObject(aTransfer.DestinationTitle)
                    If Not theDestination Is Nothing Then
                        If theDestination.ObjectType = "ira" Then
                            If theDestination.RothIRA OrElse theDestination.Roth401kPlan Then
                                With aTransfer
                                    ' Five settings are copied in a block so the transfer uses the
                                    ' same option for where conversion tax is paid from, along
                                    ' with its source account title and specified rate, as the
                                    ' destination Roth.
                                    .IRATaxFromOtherSourceOption = theDestination.IRATaxFromOtherSourceOption
                                    .IRATaxFromIRAFundsOption = theDestination.IRATaxFromIRAFundsOption
                                    .IRATaxFromSelectedAccountOption = theDestination.IRATaxFromSelectedAccountOption
                                    .IRATaxSourceTitle = theDestination.IRATaxSourceTitle
                                    .IRATaxSpecifiedTaxRate = theDestination.IRATaxSpecifiedTaxRate
                                    FixupRothConversionData = True
                                End With
                            End If
                        End If
                    End If
                Next aTransfer
            End If
        Next anRoth
    End Function
End Module
