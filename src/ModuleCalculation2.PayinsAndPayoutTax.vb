' Moves plan money into accounts and works out the tax on money taken out of them. CollectPayins
' walks an account's payin instructions for one year: cost instructions raise the caller's payout
' target, sale-of-asset instructions move money out of the payout balance into the account, and
' the surplus-gap code moves the whole remaining balance into it.
' GetTaxAmountOnPayoutAndAdjustCostBasis picks a tax rule by object type and can reduce cost basis
' or contribution figures as it goes; for non-Roth IRAs it hands off to
' GetTaxAmountOnIRADistribution, which uses a basis ratio held on the owner's person object.
' GetNecessaryWithdrawalAmount grosses a needed net amount up by the same rates. The code shares
' the flags CalculationCancelled and RunningDecisionRules, Globals.GrossTaxableIncome and
' PlanResults.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module ModuleCalculation2

    Private r As Decimal

    ''' <summary>
    ''' Returns the total collected for the account in CurrentYear. The ByRef arguments are updated
    ''' as a side effect: CurrentPayOutTarget for cost instructions and CurrentPayOutBalance for
    ''' sale-of-asset receipts. Every early Exit Function returns the Decimal default of 0 and
    ''' leaves both ByRef values unchanged.
    ''' </summary>
    Friend Function CollectPayins(ByVal TransCode As Integer, ByVal CurrentYear As Integer, _
                            ByRef CallerObject As PlanItem, ByRef CurrentPayOutBalance As Decimal, _
                            ByRef CurrentPayOutTarget As Decimal) As Decimal

        Dim TotalAmountCollected As Decimal
        Dim ReceivedSurplusFunds As Boolean
        Dim Payins As PlanItem = Nothing
        ' Starts as the caller's payout balance. Sale-of-asset payins draw it down, and the
        ' surplus-gap branch hands out whatever is left.
        Dim RemainingPayoutGap As Decimal = CurrentPayOutBalance
        Dim Instruction As String = ""
        Dim PayinStartYear, PayinEndYear, TargetYear, PayinDurationYears As Integer
        Dim PayinItem As PlanItem
        Dim OwnerDeets As OwnerDetails
        Dim OwnerIsSpouse As Boolean
        Dim OwnerIsIrrevocable As Boolean
        Dim CurOwner As String
        Dim Amount As Decimal
        Dim PayinsAreRestricted As Boolean
        Dim SinceStart As Integer
        Dim ThisAccount As PlanItem = CallerObject

        ' A dead owner, or a year with no payout sources, ends the call with 0 before any
        ' instruction is read.
        If OwnerAlive(CurrentYear, CallerObject) = False Then Exit Function
        If TestPayoutSources(CurrentYear) = TestPayoutSourcesResult.ThereAreNoSources Then Exit Function

        'make sure this account has payin instructions 
        If TransCode = TI.CostAmountListed OrElse TransCode = TI.MoneyReceivedFromSaleOfAsset _
          Then Payins = ThisAccount.Payins

        ' An account with no payin instructions has nothing to collect for either payin code, so
        ' the call returns 0.
        If TransCode = TI.CostAmountListed OrElse TransCode = TI.MoneyReceivedFromSaleOfAsset Then
            If Payins.Count = 0 Then
                Payins = Nothing
                Exit Function
            End If
        End If
        OwnerDeets = ReturnOwnerDetailObject(CallerObject, True)
        ' An empty beneficial owner falls back to the account's Owner, so later lookups by
        ' CurrentBeneficialOwner always get a name.
        If Len(ThisAccount.CurrentBeneficialOwner) = 0 Then
            ThisAccount.CurrentBeneficialOwner = ThisAccount.Owner
        End If
        CurOwner = OwnerDeets.OwnerPersonName
        OwnerIsSpouse = OwnerDeets.OwnerIsASpouse
        OwnerIsIrrevocable = OwnerDeets.OwnerIsIrrevocableTrust


        If TransCode = TI.CostAmountListed OrElse TransCode = TI.MoneyReceivedFromSaleOfAsset Then

            'using cost payment instruction since payments are restricted
            TargetYear = (Parameters.PlanCalculationStartYear _
              + FindLongestLifePeriod(Parameters.PlanCalculationStartYear))
            ' Instructions flagged IgnoreNow are skipped entirely. The others are checked one at a
            ' time, and the first one that produces an error message stops the whole collection.
            For Each PayinItem In Payins.theCollection
                If PayinItem.IgnoreNow = True Then GoTo Skip_Payin

                'first do start year 
                If PayinItem.PayinStartYear > 0 Then
                    PayinStartYear = PayinItem.PayinStartYear
                Else
                    PayinStartYear = Parameters.PlanCalculationStartYear
                End If

                'second do end year 
                If PayinItem.PayinPeriodYears > 0 Then
                    ' A fixed period counts the start year itself. For example, start 2020 with 5
                    ' years gives an end of 2024 and a duration of 5.
                    PayinEndYear = PayinStartYear + PayinItem.PayinPeriodYears - 1
                    PayinDurationYears = PayinItem.PayinPeriodYears
                Else PayinEndYear = TargetYear
                    PayinDurationYears = PayinEndYear - PayinStartYear + 1
                End If

                ' Skips any year before the start, any year at or after start plus duration, and,
                ' when InstructionCycleYears is positive, any year that is not a whole number of
                ' cycles from the start. For example, start 2020, duration 10 and cycle 3 pay in
                ' 2020, 2023, 2026 and 2029, but not in 2030.
                If CurrentYear < PayinStartYear _
                  OrElse CurrentYear >= PayinStartYear + PayinDurationYears _
                  OrElse (Not PayinItem.InstructionCycleYears <= 0 _
                  AndAlso (CurrentYear - PayinStartYear) Mod PayinItem.InstructionCycleYears <> 0) _
                  Then GoTo Skip_Payin

                'in this case, the current year is when this cost should be paid 
                PayinsAreRestricted = False
                ' Only cost instructions are restricted. Sale-of-asset receipts still run through
                ' the checks below, but they never trace or raise a user error when a check fails.
                If TransCode = TI.CostAmountListed Then PayinsAreRestricted = True

                ' The checks run in this order, and only the first one that matches sets
                ' Instruction. An unrestricted payout-source account is rejected first, then any
                ' owner who is not a spouse, then persons, irrevocable trust accounts, fixed
                ' annuities, annuitized variable annuities, pensions, and finally an owner who
                ' could not be found.
                If ThisAccount.WithdrawalsForPlanPayoutAreUnrestricted Then
                    If PayinsAreRestricted Then Trace(CurrentYear, _
                      ThisAccount.Title & ", " & "Attempted cost specification for inappropriate account")
                    ' This branch appends to Instruction, while the other branches overwrite it.
                    ' In every case the non-empty text causes an exit at the check below, before
                    ' the next payin is read.
                    Instruction = Instruction & "You have mistakenly specified a cost instruction in " _
                      & CurrentYear & " for the account " _
                      & ThisAccount.Title & ", which is an eligible source account " _
                      & "for funding your retirement expenses."
                    Instruction = Instruction & vbCrLf & vbCrLf & "Costs are paid from amounts that are collected from all the eligible source accounts " _
                    & "while covering your retirement living expenses. The money to cover " _
                    & "this cost amount is drawn from this or another eligible account, and " _
                    & "should not be paid back into an eligible account." & vbCrLf

                ElseIf Not OwnerDeets.OwnerIsASpouse Then
                    If PayinsAreRestricted Then Trace(CurrentYear, _
                      ThisAccount.Title & ", " & "Attempted cost specification fot inappropriate account")

                    Instruction = "You mistakenly specified the account" _
                      & " " & ThisAccount.Title & " in " & CurrentYear _
                      & ", as a receiver of cost amounts."
                    Instruction = Instruction _
                    & " " & "This account is not owned by a principal and is not part of your estate," _
                    & " " & "so gift tax consequences can not be calculated correctly." _
                    & " " & "To correctly fund the expenses for this account, specify one or more transfer instructions" _
                    & " " & "from other accounts." _
                    & " " & "Then gift taxes can be determined correctly."

                ElseIf ThisAccount.ObjectType = "person" Then
                    If PayinsAreRestricted Then Trace(CurrentYear, _
                      ThisAccount.Title & ", " & "Attempted cost specification for person directly")
                    Instruction = "You have mistakenly specified a person, " _
                    & CallerObject.Title & " in " & CurrentYear _
                    & ", to directly receive a cost. Instead, in order to correctly maintain the assets of this estate, " _
                    & "please specify an account owned by this person to be the receiver."

                ElseIf ThisAccount.ObjectType = "account" AndAlso ThisAccount.IrrevocableTrust Then
                    If PayinsAreRestricted Then Trace(CurrentYear, _
                      ThisAccount.Title & ", " & "Irrevocable trust can not receive cost payments")

                    Instruction = "Irrevocable trust " & ThisAccount.Title & ", can not receive cost payments, use transfer or deposit."

                ElseIf ThisAccount.ObjectType = "annuity" AndAlso Not ThisAccount.VariableAnnuity Then
                    If PayinsAreRestricted Then Trace(CurrentYear, _
                      ThisAccount.Title & ", " & "Annuity can not receive cost payments")

                    Instruction = "Annuity " & ThisAccount.Title & ", can not receive cost payments, use transfer or deposit."

                ElseIf ThisAccount.ObjectType = "annuity" AndAlso ThisAccount.AnnuityCommencementYear <> Nothing _
                      AndAlso ThisAccount.AnnuityCommencementYear <= CurrentYear Then
                    If PayinsAreRestricted Then Trace(CurrentYear, _
                      ThisAccount.Title & ", " & "Variable annuity can not receive cost payments during distribution phase")

                    Instruction = "The variable annuity " & ThisAccount.Title & " was annuitized in " _
                      & VB.Format(ThisAccount.AnnuityCommencementYear) _
                      & " and started its distribution phase. You have mistakenly specified a cost payment for this annuity in " & VB.Format(CurrentYear) & "."

                ElseIf ThisAccount.ObjectType = "pension" Then
                    If PayinsAreRestricted Then Trace(CurrentYear, _
                      ThisAccount.Title & ", " & "Pension can not receive cost payments")
                    Instruction = "Pension " & ThisAccount.Title & ", can not receive cost payments."

                ElseIf OwnerDeets.OwnerNotFound Then
                    If PayinsAreRestricted Then Trace(CurrentYear, _
                      ThisAccount.Title & ", " & "No payment was made")

                    Instruction = OwnerDeets.OwnerNotFoundErrMsg & " " _
                    & "No payment was made in " & CurrentYear & "."


                End If
                ' Any message aborts the function with a 0 result. Totals already gathered from
                ' earlier payins are dropped, and the payout target and balance stay as they were.
                ' The user error, which passes CalculationCancelled, is raised only for cost
                ' instructions.
                If Len(Instruction) > 0 Then
                    Instruction = Instruction _
                      & vbCrLf & " " & "The cost was not processed." _
                      & vbCrLf & " " & "Your plan results are in error."
                    If PayinsAreRestricted Then _
                    UserErrorMsg(CurrentYear, Instruction, CallerObject, CalculationCancelled)
                    Exit Function

                Else
                    ' An indexed payin grows yearly from its own start year. For example, 1000 at
                    ' a rate of 0.03 started in 2020 gives 1000 × 1.03² = 1060.9, which rounds to
                    ' 1061, in 2022.
                    If PayinItem.IndexRate > 0 Then
                        SinceStart = CurrentYear - PayinItem.PayinStartYear
                        ' When the item's own start year is 0, the difference equals CurrentYear.
                        ' Resetting it to 0 means such an item is never indexed, even though its
                        ' effective start fell back to the plan start year.
                        If SinceStart = CurrentYear Then SinceStart = 0
                        Amount = System.Math.Round(CDbl(PayinItem.PayinAmount) * (1 + PayinItem.IndexRate) ^ SinceStart, 0)
                    Else
                        Amount = PayinItem.PayinAmount
                    End If
                    ' Cost amounts are added in full, with no cap and no journal entry.
                    ' Sale-of-asset amounts are limited by what is left of the payout gap.
                    If TransCode = TI.CostAmountListed Then
                        TotalAmountCollected = TotalAmountCollected + Amount
                    Else
                        ' Caps the receipt at the remaining gap. For example, a gap of 500 and an
                        ' amount of 800 collect 500 and leave the gap at 0; later payins in the
                        ' same loop then collect 0 and log nothing.
                        If Amount > RemainingPayoutGap Then
                            Amount = RemainingPayoutGap
                            RemainingPayoutGap = 0
                        Else
                            RemainingPayoutGap = RemainingPayoutGap - Amount
                        End If
                        TotalAmountCollected = TotalAmountCollected + Amount

                        If Amount > 0 Then

                            ThisAccount.LogJournalEntry(CurrentYear, Amount, "Addition to account specified by cost instruction")
                        End If
                    End If
                End If
Skip_Payin:     Next
            ' Int drops any fraction, so a target of 1000.6 becomes 1000 after the cost is added.
            If TransCode = TI.CostAmountListed Then
                CurrentPayOutTarget = Int(CurrentPayOutTarget + TotalAmountCollected)
                Trace(CurrentYear, ThisAccount.Title _
                  & ", " & "Total added to retirement expense target = " & FormatDollars(TotalAmountCollected, "###,###,###,##0"))
                Trace(CurrentYear, ThisAccount.Title _
                  & ", " & "Retirement expense pool target now increased to = " & FormatDollars(CurrentPayOutTarget, "###,###,###,##0"))

            ElseIf TransCode = TI.MoneyReceivedFromSaleOfAsset Then
                'the cost payer is in fact a recipient of investment funds from the sale of a payback asset
                CallerObject.YearsReceipts = CallerObject.YearsReceipts + TotalAmountCollected
                Trace(CurrentYear, CallerObject.Title _
                & ", " & "Received cost payin = " & FormatDollars(TotalAmountCollected, "###,###,###,##0"))
                ' The running total is traced only when the account already had receipts this year
                ' before this collection.
                If CallerObject.YearsReceipts > TotalAmountCollected Then _
                  Trace(CurrentYear, CallerObject.Title _
                  & ", " & "Receipts running total = " & FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))
                ' A receipt into an account whose owner is not a spouse is flagged here. The flag
                ' triggers the termination message after the branches below.
                If OwnerIsSpouse = False Then ReceivedSurplusFunds = True
                ' For a spouse-owned receiver, the receipt is posted to the year's results as a
                ' negative figure in three of the record's amount positions.
                If OwnerIsSpouse Then _
                PlanResults.PostResultRecord(CurrentYear, 0, -TotalAmountCollected, -TotalAmountCollected, -TotalAmountCollected, 0)

                ' The collected amount leaves the retirement expense pool, and Int truncates the
                ' result to a whole number.
                CurrentPayOutBalance = Int(CurrentPayOutBalance - TotalAmountCollected)

                Trace(CurrentYear, ThisAccount.Title _
                  & ", " & "Total removed from retirement expense pool = " & FormatDollars(TotalAmountCollected, "###,###,###,##0"))
                Trace(CurrentYear, ThisAccount.Title _
                  & ", " & "Retirement expense pool now decreased to = " & FormatDollars(CurrentPayOutBalance, "###,###,###,##0"))
            End If
        End If


        ' Surplus allocation accepts only spouse-owned accounts. Any other account raises a user
        ' error and returns 0 without moving money.
        If TransCode = TI.AllocateCollectedPayoutGap Then
            If OwnerDeets.OwnerIsASpouse = False Then
                Instruction = "You mistakenly specified surplus plan amounts to be transferred to the account" _
                  & " " & ThisAccount.Title & ", which is not part of your estate." _
                  & " " & "Gift tax consequences can not be calculated correctly." _
                  & " " & "Please use the plan parameters data entry window to change your specification to another account."
                Instruction = Instruction _
                  & vbCrLf & " " & "The transaction was not processed." _
                  & vbCrLf & " " & "Your plan results are in error."
                UserErrorMsg(CurrentYear, Instruction, CallerObject, CalculationCancelled)
                Exit Function
            End If
            ' The whole caller balance is taken, because RemainingPayoutGap has not been reduced
            ' on this path. The caller's CurrentPayOutBalance itself is not changed here.
            TotalAmountCollected = RemainingPayoutGap

            CallerObject.YearsReceipts = CallerObject.YearsReceipts + TotalAmountCollected

            Trace(CurrentYear, CallerObject.Title _
              & ", " & "Received surplus funds payin = " & FormatDollars(TotalAmountCollected, "###,###,###,##0"))
            If CallerObject.YearsReceipts > TotalAmountCollected Then _
            Trace(CurrentYear, CallerObject.Title _
              & ", " & "Receipts running total = " & FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))

            ' Posted the same way as a spouse-owned sale-of-asset receipt: negative in the same
            ' three positions.
            PlanResults.PostResultRecord(CurrentYear, 0, -TotalAmountCollected, -TotalAmountCollected, -TotalAmountCollected, 0)
            ' Only accounts taxed on long-term realized gains track a cost basis, so the deposit
            ' raises it one for one. For example, a basis of 20,000 plus 5,000 collected gives
            ' 25,000.
            If CallerObject.TaxNormalLongTermRealizedGains Then
                CallerObject.AdjustedCostBasis = CallerObject.AdjustedCostBasis + TotalAmountCollected
                Trace(CurrentYear, CallerObject.Title _
                  & ", " & "New cost basis = " & FormatDollars(CallerObject.AdjustedCostBasis, "###,###,###,##0"))
                ThisAccount.LogJournalEntry(CurrentYear, TotalAmountCollected, _
                "Addition to account " _
                & "as per surplus expense money instruction. New cost basis = " _
                & FormatDollars(CallerObject.AdjustedCostBasis, "###,###,###,##0"))
            Else
                ThisAccount.LogJournalEntry(CurrentYear, TotalAmountCollected, _
                "Addition to account " _
                & "as per surplus expense money instruction.")
            End If
        End If

        ' The payin collection is only a reference to the account's Payins. Clearing it does not
        ' change the account.
        Payins = Nothing

        ' Both conditions must hold for the run to end. After logging, a message box is shown and
        ' the global cancel flag is set, while the collected total is still returned.
        If ReceivedSurplusFunds AndAlso TotalAmountCollected > 0 Then
            Instruction = "Gift taxes were not calculated for the funds collected from principals for this cost."
            Instruction = Instruction & " " & "Plan calculation is terminated."
            Instruction = Instruction & " " & _
              "To correctly fund the expenses for this account, please specify one or more transfer instructions " _
              & "from other accounts."
            CallerObject.ErrorLog(CurrentYear, CallerObject.Title, Instruction, False)
            ShowMsgBox(Instruction, MessageBoxIcon.Error, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True

        End If
        CollectPayins = TotalAmountCollected

        ' Clears only the local alias, not the caller's object.
        ThisAccount = Nothing
    End Function
    ''' <summary>
    ''' Returns the tax on a payout of Amount from CallerObject, truncated to whole units. When
    ''' adjustments are on, it also writes the withdrawal's effect into the object's cost basis or
    ''' contribution figures. Amount is ByRef, but no path here assigns to it.
    ''' </summary>
    Public Function GetTaxAmountOnPayoutAndAdjustCostBasis(ByVal TransCode As Integer, _
                    ByRef Amount As Decimal, ByVal CurrentYear As Integer, ByRef CallerObject As PlanItem, _
                    Optional ByVal NoPenaltyTax As Boolean = False, _
                    Optional ByVal DoCostBasisAdjustments As Boolean = True, _
                    Optional ByVal SpecificTaxRate As Decimal = 0.0) As Decimal
        Dim AdjustedCostBasisRatio As Decimal
        Dim PayoutTax As Decimal
        Dim TaxableAmount As Decimal
        Dim IraBalance As Decimal
        Dim ReportAmount As Decimal
        Dim PayoutTaxRate As Decimal
        Dim ThisOwnerObject As PlanItem
        Dim CurrentAge As Integer
        Dim TaxPenalty As Decimal
        Dim DoAdjust As Boolean = DoCostBasisAdjustments

        ' During decision-rule runs the function only estimates: no basis or contribution changes
        ' and no penalty journal entries are made.
        If RunningDecisionRules Then DoAdjust = False
        ' The ordinary-income rate, including state tax, is read once here and is used by the
        ' pension and annuity cases.
        PayoutTaxRate = GetOrdinaryIncomeTaxRate(CallerObject, False, False)    'Include state taxes on ordinary income

        With CallerObject
            Select Case .ObjectType
                Case "ira"
                    If .RothIRA Then
                        PayoutTax = 0.0 'NEW 6/21/05
                    Else
                        ' The tax is figured between these two helper calls. The first passes a
                        ' zero amount; only afterwards, and only when adjusting, is the withdrawal
                        ' passed as -Amount.
                        Call SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, 0, CallerObject, False)
                        PayoutTax = GetTaxAmountOnIRADistribution( _
                          .CurrentBeneficialOwner, CurrentYear, Amount, CallerObject, _
                          NoPenaltyTax Or .Normal457Plan, 0, SpecificTaxRate, DoAdjust)
                        If DoAdjust Then Call SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, -Amount, CallerObject, False)
                    End If

                Case "pension"             'NEW 6/21/05 ENTIRE PENSION CASE OVERHAULED
                    ' A Social Security benefit is taxed on a portion that depends on which
                    ' threshold the year's gross taxable income exceeds. Income at or below the
                    ' first threshold leaves the tax at 0.
                    If .SocialSecurityBenefit Then
                        If Globals.GrossTaxableIncome > SocialSecurityThreshold2 Then
                            PayoutTax = System.Math.Round(SocialSecurityInclude2 * Amount * PayoutTaxRate, 0)
                        ElseIf Globals.GrossTaxableIncome > SocialSecurityThreshold1 Then
                            PayoutTax = System.Math.Round(SocialSecurityInclude1 * Amount * PayoutTaxRate, 0)
                        End If
                    Else
                        PayoutTax = System.Math.Round(Amount * PayoutTaxRate, 0)
                    End If

                Case "annuity"

                    ' Applies to variable annuities that have not yet annuitized (commencement
                    ' year of 0 or still in the future). They are taxed like an account:
                    ' contributions come out last.
                    If .VariableAnnuity AndAlso ((CurrentYear < .AnnuityCommencementYear) OrElse .AnnuityCommencementYear = Nothing) Then
                        'account or annuity mechanism:  use last years ending balance as a reference for current values
                        'the principal of reference -- not reduced amounts caused by withdrawals - used for calculating exclusion rations
                        IraBalance = (.YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals)

                        ' With no remaining balance, the whole withdrawal is taxable and the
                        ' contribution record is cleared.
                        If IraBalance <= 0 Then
                            'the balance consists of pretax and taxable amounts, in the same proportion 
                            '  that the current total ORIGINAL contributions are
                            'the entire amount is taxable, regardless of the prior used contributions 
                            ReportAmount = Amount
                            'Set taxable proportion 
                            If DoAdjust Then .CumulativeContributionValue = 0
                        Else
                            ' For example, with a balance of 100,000 and contributions of 60,000,
                            ' there are 40,000 of gains. A withdrawal of 30,000 is all taxable. A
                            ' withdrawal of 50,000 taxes 40,000 and leaves contributions at
                            ' 50,000. A withdrawal of 120,000 taxes 40,000 and clears
                            ' contributions.
                            If (IraBalance - .CumulativeContributionValue > Amount) Then
                                ReportAmount = Amount ' the withdrawal is taxable, coming solely from taxable funds 
                            ElseIf IraBalance >= Amount AndAlso (IraBalance - .CumulativeContributionValue) > 0 Then
                                ' the withdrawal is partially taxable, partially non-taxable 
                                ReportAmount = (IraBalance - .CumulativeContributionValue)
                                If DoAdjust Then _
                                  .CumulativeContributionValue = (IraBalance - Amount)
                            ElseIf IraBalance < Amount AndAlso (IraBalance - .CumulativeContributionValue) > 0 Then
                                'balance is less than the amount withdrawn, and existing cumulative contributions are less
                                'than the total balance.  So reduction is by the remaining gap in contributions.  
                                ReportAmount = IraBalance - .CumulativeContributionValue
                                If DoAdjust Then
                                    .CumulativeContributionValue = 0.0
                                End If
                            ElseIf (IraBalance < Amount) Then
                                ReportAmount = Amount - .CumulativeContributionValue
                                If DoAdjust Then
                                    .CumulativeContributionValue = 0
                                End If
                            Else
                                'the withdrawal is completely nontaxable, not requiring any taxable withdrawals 
                                ReportAmount = 0
                                ' When contributions cover the balance and the withdrawal fits
                                ' within it, nothing is taxed and contributions drop by the
                                ' withdrawal. A balance of 50, contributions of 60 and a
                                ' withdrawal of 20 leave contributions at 30.
                                If DoAdjust Then _
                                  .CumulativeContributionValue = (IraBalance - Amount)
                            End If
                        End If

                        PayoutTax = System.Math.Round(ReportAmount * PayoutTaxRate, 0)
                        'If first payment after an annuitization has occured, early withdrawal penalties have already been judged
                        'at the time of annuitization.
                        If TransCode = TI.RecalculateInvestmentsForInflation Then
                            'don't adjust cumulative contributions for recalculates after inflation is applied
                        Else
                            ' Skipped for inflation recalculations, so those reruns never add an
                            ' early-withdrawal penalty.
                            ThisOwnerObject = ReturnNamedObject(.CurrentBeneficialOwner)
                            If ThisOwnerObject IsNot Nothing Then
                                If ThisOwnerObject.ObjectType = "person" Then
                                    'Check for payment penalty regardless of whether this is last investment payout year
                                    CurrentAge = CurrentYear - Year(ThisOwnerObject.BirthDate)
                                    If CurrentAge < 59 OrElse _
                                    (CurrentAge = 59 AndAlso _
                                     Month(ThisOwnerObject.BirthDate) > 6) Then
                                        ' The penalty applies only to the taxable part. It is
                                        ' added to the tax whether or not adjustments are on, but
                                        ' it is journaled only when they are.
                                        TaxPenalty = System.Math.Round(ReportAmount * EarlyWithdrawalPenaltyTax, 0)
                                        PayoutTax = PayoutTax + Int(TaxPenalty)

                                        If DoAdjust Then CallerObject.LogJournalEntry(CurrentYear, TaxPenalty, _
                                          "Penalty tax due for early withdrawal of taxable amount: " _
                                          & Format(ReportAmount, "###,###,###,##0"))
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' ExclusionsRatio was set by calling routine ApplyInvestmentChanges
                        ReportAmount = Amount * (1 - .ExclusionRatio)
                        ' Used for fixed or annuitized annuities. The taxable share is what the
                        ' exclusion ratio leaves: a ratio of 0.4 on 10,000 taxes 6,000.
                        PayoutTax = System.Math.Round(ReportAmount * PayoutTaxRate, 0)
                    End If

                Case "account"
                    If .TaxNormalLongTermRealizedGains Then
                        'Logic applied here does not match the logic at collection time recalculation, which reports taxable amounts proportionally 
                        'AND considers early withdrawal penalties applied to the applied withdrawal from IRA accounts.
                        'these discrepancies  OK (and make no real difference).
                        'Two ways to handle this discrepancy:  
                        ' 1)  retrieve reporting information from the account object as it was attributed at collect time.  This is 
                        '     the method chosen, and implemented here.
                        ' 2)  Look up the accounts attributes at collect time, and compare both the method used to determine the 
                        '     taxable vs. cost basis amounts from those, and the early withdrawal penalty items.  
                        '     This could be done by tracing transactions IN OTHER YEARS of the account object

                        ' use last years ending balance as a reference for current values
                        ' the principal of reference -- not reduced amounts caused by withdrawals - used for calculating exclusion rations
                        IraBalance = (.YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals)

                        ' Let's update the costbasis values to reflect the proportionate part of the withdrawal that is taxable 
                        '  as long term gain. We'll calc all the tax here, because splitting up the reporting confuses the rest 
                        '  of the program

                        If .AdjustedCostBasis <= 0 Then

                            'basis is 0, assume the value of the withdrawal is all longterm capital gains
                            TaxableAmount = Amount
                            ' Zero or negative basis makes the whole withdrawal a gain, and the
                            ' basis is pinned at 0.
                            If DoAdjust Then
                                CallerObject.LogJournalEntry(CurrentYear, Amount, _
                                  "Withdrawal is all long term investment gain, with no cost basis amount")
                                Trace(CurrentYear, .Title & ", " & "Withdrawal of " & Format(Amount, "###,###,###,##0") & " is all long term investment gain, with no cost basis amount")
                                .AdjustedCostBasis = 0
                            End If
                        ' When the basis is at or above the reference balance, the whole
                        ' withdrawal is treated as a return of basis, and the basis drops by the
                        ' full amount.
                        ElseIf .AdjustedCostBasis >= IraBalance Then

                            'assume value of withdrawal is nothing but costbasis
                            TaxableAmount = 0
                            If DoAdjust Then
                                .LogJournalEntry(CurrentYear, Amount, _
                                  "Withdrawal has no taxable amount, payout is all cost basis")
                                Trace(CurrentYear, .Title & ", " & _
                                  "Withdrawal of " & _
                                   Format(Amount, "###,###,###,##0") & _
                                 " has no taxable amount, payout is all cost basis")
                                .AdjustedCostBasis = .AdjustedCostBasis - Amount
                            End If
                        Else
                            'portion of assets that are cost basis
                            AdjustedCostBasisRatio = .AdjustedCostBasis / IraBalance
                            If AdjustedCostBasisRatio > 1 Then AdjustedCostBasisRatio = 1
                            'portion of value that is cost basis
                            ReportAmount = System.Math.Round(Amount * AdjustedCostBasisRatio, 0)
                            TaxableAmount = Amount - ReportAmount
                            If DoAdjust Then
                                .LogJournalEntry(CurrentYear, Amount, _
                                     "Withdrawal has long term taxable amount of " _
                                     & Format(TaxableAmount, "###,###,###,##0") & " and cost basis amount of " _
                                     & Format(ReportAmount, "###,###,###,##0"))
                                Trace(CurrentYear, .Title & ", " & _
                                  "Withdrawal of " & _
                                   Format(Amount, "###,###,###,##0") & _
                                   " has long term taxable amount of " & _
                                   Format(TaxableAmount, "###,###,###,##0") & _
                                   " and cost basis amount of " & _
                                   Format(ReportAmount, "###,###,###,##0"))
                                .AdjustedCostBasis = (.AdjustedCostBasis - ReportAmount)

                                Trace(CurrentYear, .Title & ", " & "New cost basis = " & Format(.AdjustedCostBasis, "###,###,###,##0"))
                            End If
                        End If
                        ' Only the gain part is taxed, at the long-term rate. This replaces the
                        ' ordinary rate fetched at the top.
                        PayoutTax = System.Math.Round(TaxableAmount _
                                        * (GetLongTermTaxRate(CallerObject, True)), 0)

                    ' Deferred accounts are taxed on the whole withdrawal at an ordinary rate
                    ' fetched with different flags from the one at the top.
                    ElseIf .TaxNormalDeferred Then
                        'Added 11/09
                        PayoutTax = System.Math.Round(Amount * GetOrdinaryIncomeTaxRate(CallerObject, True, False), 0)
                    Else

                        PayoutTax = 0.0

                    End If

                Case Else
                    ' Object types other than the four handled above carry no payout tax.
                    PayoutTax = 0.0

            End Select

        End With

        ' Int drops any fraction left after rounding and penalty addition.
        GetTaxAmountOnPayoutAndAdjustCostBasis = Int(PayoutTax)
    End Function
    ''' <summary>
    ''' Returns the tax on an IRA payment for the named owner. The cost basis ratio comes from the
    ''' owner's person object, which covers all their IRAs, not just CallerObject. When the payment
    ''' is reduced by basis, it also writes a journal entry on CallerObject, unless LogJournal is
    ''' False (the caller's adjustments are off).
    ''' </summary>
    Public Function GetTaxAmountOnIRADistribution( _
                    ByVal Owner As String, ByVal CurrentYear As Integer, ByVal ThisPayment As Decimal, _
                    ByVal CallerObject As PlanItem, Optional ByVal NoPenaltyTax As Boolean = False, _
                    Optional ByVal CurrentIraCostBasisToBalanceRatio As Decimal = 0, _
                    Optional ByVal SpecificTaxRate As Decimal = 0.0, Optional ByVal LogJournal As Boolean = True) As Decimal

        ' Starts equal to the payment. A drop below the payment at the check further down is what
        ' signals that cost basis reduced the taxable part.
        Dim OriginalIraPayment As Decimal = ThisPayment
        Dim OwnerObject As PlanItem
        Dim IraTaxRate As Decimal
        With CallerObject
            ' The owner is looked up by name among persons, and the basis ratio is read from that
            ' owner rather than from the account.
            OwnerObject = CheckCollectionForNamedObject(Persons, Owner)

            IraTaxRate = GetIRADistributionTaxRate(OwnerObject, CurrentYear, CallerObject, SpecificTaxRate)
            ' This full-payment tax is the result for Roth 401k plans and for owners with no basis
            ' ratio. It is overwritten below when basis lowers the taxable part.
            GetTaxAmountOnIRADistribution = System.Math.Round(OriginalIraPayment _
                                             * IraTaxRate, 0)

            If OwnerObject.CurrentIraCostBasis > 0 Then

                Trace(CurrentYear, .Owner & ", " & _
                  "All IRAs: Total Cost Basis = " & _
                   FormatDollars(OwnerObject.CurrentIraCostBasis, "###,###,###,##0"))
                Trace(CurrentYear, .Owner & ", " & _
                  "All IRAs: Total Balance = " & _
                   FormatDollars(OwnerObject.CurrentIraBalance, "###,###,###,##0"))
                Trace(CurrentYear, .Owner & ", " & _
                  "All IRAs: CostBasis/Balance Ratio = " & _
                   Format(System.Math.Round(OwnerObject.CurrentIraCostBasisToBalanceRatio, 4)))

            End If

            'If IRA or 401k is traditional, adjust taxable amount by premiums already taxed.
            'Insurance premiums will have already been taxed when deducted from the account, and thus 
            'only have to be reported to the IRS, not taxed
            If Not (.RothIRA OrElse .Roth401kPlan) Then 'NEW 6/21/05
                ' Only the non-basis share is taxable. A payment of 10,000 with a ratio of 0.25
                ' gives 7,500, and the tax is 7,500 times the distribution rate.
                OriginalIraPayment = System.Math.Round((ThisPayment * (1 - OwnerObject.CurrentIraCostBasisToBalanceRatio)), 0)
            End If

            If OriginalIraPayment < ThisPayment Then
                GetTaxAmountOnIRADistribution = _
                System.Math.Round(OriginalIraPayment * IraTaxRate, 0)

                ' LogJournal receives the caller's adjust flag, so estimates leave no journal
                ' entry. The trace below is written either way.
                If LogJournal Then CallerObject.LogJournalEntry(CurrentYear, ThisPayment, _
                  "Withdrawal has taxable amount of " & Format(OriginalIraPayment, "###,###,###,##0") _
                  & " by cost basis ratio of " & Format(System.Math.Round(OwnerObject.CurrentIraCostBasisToBalanceRatio, 4)))

                Trace(CurrentYear, .Title & ", " & "Withdrawal of " & Format(ThisPayment, "###,###,###,##0") & " has taxable amount of " & _
                   Format(OriginalIraPayment, "###,###,###,##0"))

            End If

        End With

    End Function
    ''' <summary>
    ''' Returns the gross withdrawal whose after-tax value equals NeededAmount, rounded to whole
    ''' units.
    ''' </summary>
    Public Function GetNecessaryWithdrawalAmount(ByVal PersonObject As PlanItem, ByVal CurrentYear As Integer, _
                    ByVal NeededAmount As Decimal, ByVal CallerObject As PlanItem) As Decimal
        Dim PayoutTaxRate As Decimal
        Dim DistTaxRate As Decimal
        Dim Balance As Decimal

        With CallerObject
            PayoutTaxRate = GetOrdinaryIncomeTaxRate(CallerObject, False, True)
            Select Case .ObjectType
                Case "ira"

                    ' This refresh call, with a zero amount, happens before the IRA rate is
                    ' combined with the owner's basis ratio.
                    Call SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, 0, CallerObject, False)
                    DistTaxRate = GetIRADistributionTaxRate(PersonObject, CurrentYear, CallerObject, 0)
                    'state tax included in PayoutTaxRate 
                    PayoutTaxRate = DistTaxRate * (1 - PersonObject.CurrentIraCostBasisToBalanceRatio)
                Case Else
                    PayoutTaxRate = GetOrdinaryIncomeTaxRate(CallerObject, False, True)
            End Select
            ' Grosses up by the effective rate. A need of 8,000 at 0.2 requires 8,000 / 0.8 =
            ' 10,000.
            Balance = System.Math.Round(NeededAmount / (1 - PayoutTaxRate), 0)
            GetNecessaryWithdrawalAmount = Balance
        End With
    End Function

End Module
