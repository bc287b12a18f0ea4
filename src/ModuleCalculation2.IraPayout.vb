' Moves money between plan items for one simulated year. One routine credits a transfer into a
' destination account it finds by title, and another draws a distribution from a retirement
' account toward an expense pool. TransferAmountToDest chooses what to do by the destination's
' object type. It posts through DoOneAccountTransaction and writes a journal entry, and it reports
' a failure only if the caller's TransferError flag is not yet set. CollectPayOutFromIRA sizes a
' withdrawal by transaction code, caps it at the account's current balance, subtracts tax, and
' adds the net amount to the pool balance passed ByRef. When SwitchToReturnWithAmount is True, it
' still adds to that balance but returns the gross amount and skips the year's totals, traces and
' withdrawal accounting.
Option Strict Off
Option Explicit On

Partial Module ModuleCalculation2

    ''' <summary>
    ''' Returns True when the destination took the money. The checks run in this order: the
    ''' destination exists, the owner is alive (non-person destinations only), then insurance, then
    ''' other accounts, then persons.
    ''' </summary>
    Public Function TransferAmountToDest(ByVal Amount As Decimal, ByVal DestAccountTitle As String, ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem, Optional ByVal DestIsBeneficiary As Boolean = False) As Boolean
        Dim DestAccount As PlanItem
        Dim ErrorMessage As String = ""
        DestAccount = objectRoutines.ReturnNamedObject(DestAccountTitle)
        Dim PremiumBalanceDue As Decimal

        If Not DestAccount Is Nothing Then
            With DestAccount
                ' Persons skip the owner-alive check, so a beneficiary transfer to a person is
                ' never refused here because of a death.
                If .ObjectType <> "person" AndAlso Not OwnerAlive(CurrentYear, DestAccount) Then
                    ErrorMessage = "Owner of " & DestAccountTitle & " died, can't do transfer from " & CallerObject.Title & "."
                    TransferAmountToDest = False
                ElseIf .ObjectType = "insurance" Then
                    'Amount of the yearly premium not yet received
                    PremiumBalanceDue = .PremiumAmount - .YearlyPremiumReceipts
                    ' A non-zero BenefitsDue year at or before the current year means the policy
                    ' has already paid out, so the premium is refused before any amount test.
                    If .BenefitsDue > 0 AndAlso .BenefitsDue <= CurrentYear Then
                        ErrorMessage = "A premium payment was specified as a transfer to " & DestAccountTitle & " from " & CallerObject.Title & ". The insured has died and this insurance policy has paid its benefits. The premium was lost."
                        TransferAmountToDest = False
                    ElseIf Amount <= PremiumBalanceDue Then
                        ' Amounts up to the outstanding premium are posted whole. For example, a
                        ' 1,200 premium with 800 received leaves 400 due, so a 300 transfer lands
                        ' here.
                        DoOneAccountTransaction(DestAccount, 26, CurrentYear, 0, 0, Amount, False)
                        .LogJournalEntry(CurrentYear, Amount, "Received a money transfer from " & CallerObject.Title & ", for premium payment.")
                        TransferAmountToDest = True
                    ' Variable policies take the whole amount in one posting but record it as two
                    ' journal lines: the part covering the premium and the remainder added to cash
                    ' value.
                    ElseIf .VariablePolicy Then
                        'Excess over the premium goes to the cash value
                        DoOneAccountTransaction(DestAccount, 26, CurrentYear, 0, 0, Amount, False)
                        .LogJournalEntry(CurrentYear, PremiumBalanceDue, "Received a money transfer from " & CallerObject.Title & ", for premium payment.")
                        .LogJournalEntry(CurrentYear, Amount - PremiumBalanceDue, "Received a money transfer from " & CallerObject.Title & ", for addition to cash value.")
                        TransferAmountToDest = True
                    Else
                        ' Fixed policies post only the outstanding premium and drop the rest with
                        ' an error. With 400 due, a 500 transfer posts 400 and loses 100. If
                        ' nothing is due, nothing is posted.
                        If PremiumBalanceDue > 0 Then
                            DoOneAccountTransaction(DestAccount, 26, CurrentYear, 0, 0, PremiumBalanceDue, False)
                            .LogJournalEntry(CurrentYear, PremiumBalanceDue, "Received part of a money transfer from " & CallerObject.Title & ", for premium payment. Balance was excess and lost.")
                        End If
                        ErrorMessage = "An excess premium payment was specified as a transfer to " & DestAccountTitle & " from " & CallerObject.Title & ". Transfers should total the yearly premium. The excess amount over that required for the premium was lost. Plan results are in error."
                        TransferAmountToDest = False
                    End If
                ElseIf .ObjectType <> "person" Then
                    ' Any other account type receives the full amount with no upper limit.
                    DoOneAccountTransaction(DestAccount, 26, CurrentYear, 0, 0, Amount, False)
                    .LogJournalEntry(CurrentYear, Amount, "Received money transfer from " & CallerObject.Title)
                    TransferAmountToDest = True
                ElseIf DestIsBeneficiary Then
                    ' A transfer to a person who is a beneficiary succeeds without posting
                    ' anything to the person.
                    TransferAmountToDest = True
                Else
                    ErrorMessage = "Can't do a transfer directly to a person. Transfer to " & DestAccountTitle & " from " & CallerObject.Title & " was not done. Transfers should go to an account owned by " & DestAccountTitle & " instead."
                    TransferAmountToDest = False
                End If
            End With
        Else
            ' A title that resolves to no object fails without touching any account.
            ErrorMessage = "Unable to find " & DestAccountTitle & " account, can't do transfer from " & CallerObject.Title & "."
            TransferAmountToDest = False
        End If

        ' Only the first failure per caller reaches the user. While TransferError is set, later
        ' failures from the same caller return False silently.
        If Len(ErrorMessage) > 0 AndAlso Not CallerObject.TransferError Then
            CallerObject.TransferError = True
            ErrorMessage &= " Your plan results are in error."
            ModuleSubRoutines.UserErrorMsg(CurrentYear, ErrorMessage, CallerObject, Globals.CalculationCancelled)
        End If
    End Function

    ''' <summary>
    ''' Returns the net payout after tax, or the gross amount when SwitchToReturnWithAmount is True.
    ''' It returns 0 on any jump to PayoutFromIRANotPossible, because the result is never assigned
    ''' on that path.
    ''' </summary>
    Public Function CollectPayOutFromIRA(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal CallerObject As PlanItem, Optional ByRef SwitchToReturnWithAmount As Boolean = False) As Decimal
        Dim UsingThisValue As Decimal
        Dim ReasonMsg As String = ""
        Dim DistributionTitle As String
        Dim PayOutTypeAmount As Decimal
        Dim CurrentCreditTarget As Decimal
        Dim PayOutAmount As Decimal
        Dim PayOutTargetBalanceDeltaAmount As Decimal
        Dim PayOutNetAmount As Decimal
        Dim excess As Decimal
        Dim TaxPaidOnPayout As Decimal
        Dim TotalWithdrawal As Decimal
        Dim CollectAmount As Decimal
        Dim PayOutTaxRate As Decimal
        Dim IRAplanIRAplanItem As PlanItem
        With CallerObject
            ' A dead owner means no distribution.
            If Not OwnerAlive(CurrentYear, CallerObject) Then GoTo PayoutFromIRANotPossible
            CurrentCreditTarget = CurrentPayOutBalance

            ' Shortfall between the pool's target and its funded balance. For example, a target of
            ' 50,000 with 42,000 funded gives 8,000. Accounts that must withdraw carry on even
            ' with no shortfall, and all others stop.
            PayOutTargetBalanceDeltaAmount = CurrentPayOutTarget - CurrentPayOutBalance
            If .MustWithdraw = True Then
                'Do nothing yet, wait and see if what is left over is what applies

            ElseIf PayOutTargetBalanceDeltaAmount <= 0 Then
                GoTo PayoutFromIRANotPossible
            End If

            'Get the dollar value of the distribution rate
            Select Case TransCode
                Case 45, 46, 47
                    ' The owner is found among persons by beneficial owner. The withdrawal size
                    ' and tax rate are both figured for that person against the current shortfall.
                    ' The rate is used below only in trace text.
                    IRAplanIRAplanItem = objectRoutines.CheckCollectionForNamedObject(objectRoutines.Persons, .CurrentBeneficialOwner)
                    PayOutTypeAmount = GetNecessaryWithdrawalAmount(IRAplanIRAplanItem, CurrentYear, PayOutTargetBalanceDeltaAmount, CallerObject)

                    PayOutTaxRate = GetIRADistributionTaxRate(IRAplanIRAplanItem, CurrentYear, CallerObject, 0)
                    'Distribution taxation and tax rate: If age is less than 59, then a penalty should be added depending on the withdrawal - but not for Roth payout.
                    'This is done downstream.

            End Select


            'Under certain situations, vary the amounts and target balance delta.
            Select Case TransCode
                Case 45
                    ' Code 45 applies only to accounts under a withdrawal requirement.
                    If .MustWithdraw OrElse .MustWithdrawAll Then
                        'drop through
                    Else
                        GoTo PayoutFromIRANotPossible
                    End If

                    ' *** 2.0.63 addition: A government stimulus act waives the 2009 Required Minimum Distribution (RMD).
                    If CurrentYear = 2009 Then
                        If SwitchToReturnWithAmount = False Then
                            .LogJournalEntry(CurrentYear, -1, "Special 2008 govt act waives 2009 Required Minimum Distributions")
                        End If
                        GoTo PayoutFromIRANotPossible
                    End If

                    'Set the amount to the required distribution, based on last year's ending balance
                    If .PayoutDivisor > 0 Then
                        ' The required amount is the starting balance divided by PayoutDivisor,
                        ' falling back to OwnerYearsLeft, and rounded to whole dollars. For
                        ' example, 200,000 / 25 gives 8,000.
                        PayOutAmount = System.Math.Round(.YearsStartingBalance / .PayoutDivisor, 0)
                    Else
                        PayOutAmount = System.Math.Round(.YearsStartingBalance / CDec(.OwnerYearsLeft), 0)
                    End If
                    ReasonMsg = "Minimum required "
                    ' Must-withdraw-all takes the entire remaining balance and ignores the divisor
                    ' result.
                    If .MustWithdrawAll Then
                        PayOutAmount = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals
                    ElseIf PayOutAmount <= .YearsElectiveMoneyAmount Then
                        GoTo PayoutFromIRANotPossible
                    ElseIf PayOutAmount > .YearsElectiveMoneyAmount AndAlso .YearsElectiveMoneyAmount > 0 Then
                        PayOutAmount = PayOutAmount - .YearsElectiveMoneyAmount
                        ReasonMsg = "Minimum (reduced by earlier) "
                    End If

                    UsingThisValue = PayOutAmount

                Case 46
                    ' Roth accounts never take code 46, while code 47 allows them whenever a
                    ' withdrawal permission flag is set.
                    If .RothIRA OrElse .Roth401kPlan Then
                        GoTo PayoutFromIRANotPossible
                    ElseIf .Normal457Plan OrElse .AllowEarlyWithdrawalsWithPenalty OrElse .MayWithdraw Then
                    Else
                        GoTo PayoutFromIRANotPossible
                    End If

                    ' The wording marks a discretionary draw made on top of a required or earlier
                    ' elective one.
                    If .MustWithdraw OrElse .MustWithdrawAll OrElse .YearsElectiveMoneyAmount > 0 Then
                        ReasonMsg = "Another (discretionary) "
                    Else
                        ReasonMsg = "Discretionary "
                    End If
                    UsingThisValue = PayOutTypeAmount

                Case 47
                    If .Normal457Plan OrElse .AllowEarlyWithdrawalsWithPenalty OrElse .MayWithdraw Then
                    Else
                        GoTo PayoutFromIRANotPossible
                    End If
                    ReasonMsg = "Unrestricted (discretionary) "
                    UsingThisValue = PayOutTypeAmount

            End Select

            ' Caps the draw at the balance left this year (start plus additions minus
            ' withdrawals). A zero or negative result ends the call with nothing drawn.
            If UsingThisValue > .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals Then UsingThisValue = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals
            If UsingThisValue <= 0 Then GoTo PayoutFromIRANotPossible

            'Determine if it is an original Pay out amount Or a retest for available money to pay out (to return only)
            If SwitchToReturnWithAmount = False Then
                ' Gross withdrawal journal entries are written only on a real payout, not on a
                ' measuring pass.
                If .AccountIsSourceOfPayoutFunds Then
                    .LogJournalEntry(CurrentYear, UsingThisValue, ReasonMsg & "withdrawal from IRA. Available for expenses payout contribution")
                Else
                    .LogJournalEntry(CurrentYear, UsingThisValue, ReasonMsg & "withdrawal from IRA. Paid to self, not used for expenses")
                End If
            End If

            'Adjustments for Income Taxes due, a hit against earned income require additional
            'out flow of monies to cover the tax
            TaxPaidOnPayout = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, UsingThisValue, CurrentYear, CallerObject, .Normal457Plan, Not SwitchToReturnWithAmount, 0)

            ' Net is gross less tax. Int then truncates the running pool balance to whole dollars,
            ' so 42,000 plus 5,600.75 becomes 47,600.
            PayOutNetAmount = UsingThisValue - TaxPaidOnPayout
            'Update running balance to include added amount
            CurrentPayOutBalance = Int(CurrentPayOutBalance + PayOutNetAmount)

            If SwitchToReturnWithAmount = True Then
                ' A measuring pass returns the gross amount and leaves the account's yearly totals
                ' alone.
                CollectPayOutFromIRA = UsingThisValue
            Else
                ' The year's net payout and tax accumulate across every call for this account.
                .YearsNetPayout = .YearsNetPayout + PayOutNetAmount
                .YearsTaxPayments = .YearsTaxPayments + TaxPaidOnPayout
                Trace(CurrentYear, CallerObject.Title & ", Distribution payout = " & FormatDollars(UsingThisValue, "###,###,###,##0"))
                If TaxPaidOnPayout > 0 Then
                    ' A rate above the owner's ordinary income rate is labelled as including a
                    ' penalty.
                    If PayOutTaxRate > ModuleTaxData.GetOrdinaryIncomeTaxRate(CallerObject, False, True) Then
                        Trace(CurrentYear, CallerObject.Title & ", Distribution's tax rate (includes penalty tax) = " & FormatPercent(PayOutTaxRate))
                    Else
                        Trace(CurrentYear, CallerObject.Title & ", Distribution's tax rate = " & FormatPercent(PayOutTaxRate))
                    End If
                    Trace(CurrentYear, CallerObject.Title & ", Distribution tax amount = " & FormatDollars(TaxPaidOnPayout, "###,###,###,##0"))
                    Trace(CurrentYear, CallerObject.Title & ", Net Distribution payout = " & FormatDollars(PayOutNetAmount, "###,###,###,##0"))
                    .LogJournalEntry(CurrentYear, TaxPaidOnPayout, "Tax payment due for IRA withdrawal")
                    If .AccountIsSourceOfPayoutFunds Then
                        ' With a shortfall, the net is logged against it, and any part above the
                        ' shortfall is logged as surplus sent to the surplus destination. For
                        ' example, 8,000 needed and 9,500 net logs 1,500 surplus. With no
                        ' shortfall, the whole net is logged as surplus.
                        If PayOutTargetBalanceDeltaAmount > 0 Then
                            .LogJournalEntry(CurrentYear, PayOutNetAmount, "Net withdrawal for expenses payout contribution toward " & Format(PayOutTargetBalanceDeltaAmount, "###,###,###,##0") & " needed")

                            If PayOutNetAmount > PayOutTargetBalanceDeltaAmount Then
                                .LogJournalEntry(CurrentYear, PayOutNetAmount - PayOutTargetBalanceDeltaAmount, "Surplus payout transferred to " & objectRoutines.Parameters.SurplusPayoutDestinationTitle)
                            End If

                        Else
                            .LogJournalEntry(CurrentYear, PayOutNetAmount, "Net withdrawal not needed for expenses payout contribution")
                            .LogJournalEntry(CurrentYear, PayOutNetAmount, "Surplus payout transferred to " & objectRoutines.Parameters.SurplusPayoutDestinationTitle)
                        End If
                    End If
                End If

                ' The running total is traced only once it includes an earlier payout this year.
                If .YearsNetPayout > PayOutNetAmount Then Trace(CurrentYear, CallerObject.Title & ", Net payout running total = " & FormatDollars(.YearsNetPayout, "###,###,###,##0"))

                If PayOutNetAmount > 0 Then
                    If .AccountIsSourceOfPayoutFunds Then
                        Trace(CurrentYear, .Title & ", Total added to retirement expense pool = " & FormatDollars(PayOutNetAmount, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Retirement expense pool funded balance is = " & FormatDollars(CurrentPayOutBalance, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Retirement expense pool current target balance = " & FormatDollars(CurrentPayOutTarget, "###,###,###,##0"))

                    Else
                        Trace(CurrentYear, .Title & ", Total payout (but not for expense pool) = " & FormatDollars(PayOutNetAmount, "###,###,###,##0"))

                    End If
                End If

                ' Withdrawal accounting rows are collected only while that collection is switched
                ' on and only for accounts that fund the pool. Each payout begins with a blank
                ' spacer row.
                If DecisionRules.CollectingWithdrawalAccounting AndAlso .AccountIsSourceOfPayoutFunds Then
                    DistributionTitle = ""
                    Select Case TransCode
                        Case 45
                            DistributionTitle = "Minimum Required Distribution From " & .Title & " (based on plan's current balance)"
                        Case 46, 47
                            DistributionTitle = "Discretionary Distribution From " & .Title
                    End Select
                    DecisionRules.WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("", ""))
                    DecisionRules.WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData(DistributionTitle, FormatDollars(UsingThisValue, "###,###,###,##0")))
                    DecisionRules.WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Tax Paid For Withdrawal From " & .Title, FormatDollars(TaxPaidOnPayout, "###,###,###,##0")))
                    ' A required distribution that exceeds the shortfall has its surplus reported
                    ' as returned to the portfolio, and TotalWithdrawalAmount gets gross minus
                    ' surplus. For example, gross 10,000, net 8,500 and shortfall 6,000 give
                    ' excess 2,500, add 7,500 to the total, and show 6,000 net for expenses. A
                    ' negative shortfall makes the whole net excess.
                    If PayOutNetAmount > PayOutTargetBalanceDeltaAmount AndAlso TransCode = 45 Then
                        If PayOutTargetBalanceDeltaAmount < 0 Then excess = PayOutNetAmount Else excess = PayOutNetAmount - PayOutTargetBalanceDeltaAmount
                        TotalWithdrawal = PayOutNetAmount - excess
                        DecisionRules.WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Excess Amount Over Expense Target, Returned To Portfolio", FormatDollars(excess, "###,###,###,##0")))
                        'Add any forced withdrawal to the total
                        DecisionRules.TotalWithdrawalAmount = DecisionRules.TotalWithdrawalAmount + (UsingThisValue - excess)
                        DecisionRules.WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Net Payout For Expenses From " & .Title, FormatDollars(TotalWithdrawal, "###,###,###,##0")))
                    Else
                        'Add any forced withdrawal to the total
                        DecisionRules.TotalWithdrawalAmount = DecisionRules.TotalWithdrawalAmount + UsingThisValue
                        ' All other cases add the full gross amount to the running withdrawal
                        ' total.
                        DecisionRules.WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Net Payout For Expenses From " & .Title, FormatDollars(PayOutNetAmount, "###,###,###,##0")))
                    End If
                End If

                ' A normal pass returns the net amount that went to the pool.
                CollectPayOutFromIRA = PayOutNetAmount
            End If
' Every early exit lands here with the result at its default of 0 and CurrentPayOutBalance
' unchanged.
PayoutFromIRANotPossible:
        End With

    End Function
End Module
