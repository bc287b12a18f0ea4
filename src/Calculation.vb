Module Calculation

    ''' <summary>
    ''' Estate totals summed over every spouse's death by CalculateInheritance. Only the full reset
    ''' in ClearCumulativeAmounts(False) clears them, and the final CalculateInheritance pass reads
    ''' them to build the grand totals and the closing report lines.
    ''' </summary>
    Public OverAllEstateBeneficiaryAvailableAmount As Decimal
    Public OverallEstateBeneficiaryNetPayoutAmounts As Decimal
    Public OverallEstateBeneficiaryWithdrawalTaxes As Decimal
    Public OverallEstateBeneficiaryEstateTaxes As Decimal
    Public OverAllEstateValueRemaining As Decimal
    Public OverAllTaxAmountPending As Decimal
    Public OverAllLifeTimeGifts As Decimal
    Public OverAllGiftTaxAmountPaid As Decimal
    Public OverAllInsurancePremiumPaymentGifts As Decimal
    Public OverAllInsurancePremiumPaymentGiftTaxPaid As Decimal
    Public OverAllNetGiftsToRecipientsAfterTaxes As Decimal
    ''' <summary>
    ''' IRA value, pending income tax and pending estate tax left at each death. After adding a
    ''' person's IRA figures here, CalculateInheritance zeroes them on the person, so a later pass
    ''' cannot count the same death twice.
    ''' </summary>
    Public OverAllIraValueRemaining As Decimal
    Public OverAllIraTaxAmountPending As Decimal
    Public OverAllIraEstateTaxAmountPending As Decimal
    Public OverAllCumulativeInheritance As Decimal
    Public OverAllAfterTaxInsurancePayouts As Decimal ' Includes after-tax including 2001 Act gift taxes to none spouses
    Public OverAllTaxPaymentsForInsurancePayouts As Decimal
    ''' <summary>
    ''' Irrevocable trust figures. This module only reads them, in the final CalculateInheritance
    ''' pass where gain is final value minus basis, and clears them in the full reset.
    ''' </summary>
    Public OverAllIrrevocableTrustBasis As Decimal
    Public OverAllIrrevocableTrustFinalValue As Decimal
    Public OverAllIrrevocableTrustStartValue As Decimal
    ''' <summary>
    ''' Pie-chart slices. They are assigned only in the final CalculateInheritance pass from the
    ''' overall totals, and ClearCumulativeAmounts does not clear them.
    ''' </summary>
    Public PieChartNetEstateAmount As Decimal
    Public PieChartEstateTaxAmount As Decimal
    Public PieChartNetGiftAmount As Decimal
    Public PieChartGiftTaxAmount As Decimal
    Public PieChartInsurancePremiumGifts As Decimal
    Public PieChartInsurancePremiumsGiftTax As Decimal
    Public PieChartInsurancePayout As Decimal
    Public PieChartIrrevocableTrustGain As Decimal
    ''' <summary>
    ''' Insurance payout totals for the death being summarized. CalculateInheritance logs them under
    ''' that person and then zeroes them, so each death's summary starts from zero. This module only
    ''' reads and resets them.
    ''' </summary>
    Public TotalAfterTaxInsurancePayouts As Decimal
    Public TotalInsurancePayoutTaxes As Decimal
    Public YearlyBeneficiaryAvailableAmount As Decimal ' Does not include any 2001 Act taxes because not available for heirs
    Public YearlyBeneficiaryNetPayoutAmount As Decimal ' Estate assets actually distributed to heirs
    ''' <summary>
    ''' The yearly beneficiary figures are rebuilt from the dying person's beneficiary totals on
    ''' each CalculateInheritance call for a person, and they are zeroed at the end of every call.
    ''' </summary>
    Public YearlyBeneficiaryWithdrawalTaxes As Decimal
    Public YearlyBeneficiaryEstateTaxes As Decimal
    Public GiftThresholdDelta As Integer
    Public GiftThresholdAmount As Decimal
    ''' <summary>
    ''' Grand totals computed in the final CalculateInheritance pass. GrandTotalTaxAmount also feeds
    ''' the tax caption text after the run.
    ''' </summary>
    Public GrandTotalGiftsToRecipients As Decimal = 0
    Public GrandTotalTaxAmount As Decimal = 0
    Public GrandTotalIrrevocableTrustGain As Decimal = 0
    Public GrandTotalIrrevocableTrustNonGiftValue As Decimal = 0

    ''' <summary>
    ''' Runs the plan and turns exceptions into a False result. A ForecasterException with a
    ''' non-empty message is published and shown; one with an empty message returns False quietly.
    ''' DoShortfallTransaction throws a ForecasterException on cancellation. Any other exception is
    ''' published and the function ends without a Return, which in Visual Basic yields the Boolean
    ''' default False. On success it returns whatever DoTheCalculations returns.
    ''' </summary>
    Public Function TryTheCalculations() As Boolean

        'added error handling for an important calc error
        Try
            Return DoTheCalculations()
        Catch ex1 As ForecasterException
            Dim errorMsg As String = ex1.Message
            If errorMsg.Length > 0 Then
                ExceptionManager.Publish(ex1)
                ShowMsgBox(errorMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            End If
            Return False
        Catch ex2 As ApplicationException
            ExceptionManager.Publish(ex2)
        Catch ex3 As Exception
            ExceptionManager.Publish(ex3)
        End Try
    End Function

    ''' <summary>
    ''' Drives one full plan calculation and returns whether the trial ended. A plain run returns
    ''' True after the inheritance summary, and a decision-rules run returns EndDecisionRulesTrial's
    ''' answer. Any cancellation jumps to CalculationsFinished with EndOfTrial still False. The
    ''' running payout balance and target are locals passed ByRef into every transaction call, so
    ''' each stage sees what earlier stages added or changed.
    ''' </summary>
    Private Function DoTheCalculations() As Boolean

        ' Funds gathered so far this year toward expenses. It is reset to zero each year just
        ' before required distributions, then raised by distributions, payments, withdrawals and
        ' shortfall payouts, and cut back to the target after a surplus transfer.
        Dim ThisYearPayOutBalance As Decimal
        ' Target before any principal-death reduction. It carries from one year into the next, so
        ' next year's proposed target is built from it.
        Dim ThisYearPayOutTarget As Decimal
        ' Amount actually required this year after reductions. It is zero in every year before the
        ' payout start year.
        Dim ThisYearPayOutFinalTarget As Decimal
        Dim ThisYearProposedPayOutTarget As Decimal

        ' Sum of every expense reduction from principal deaths so far. Outside decision-rules runs
        ' it scales the final target; for example, a total of 0.25 turns a 60,000 target into
        ' 45,000.
        Dim LastPrincipalExpensesReduction As Decimal
        Dim CurrentExpensesPercentageChange As Decimal
        Dim CurrentExpensesAmountChange As Decimal
        Dim CurrentYear As Integer
        Dim WStatus As Integer
        Dim TotalCalculatedYears As Integer
        Dim PlanDuration As Integer
        Dim SurplusObject As PlanItem = Nothing
        Dim ExcessPayoutAmount As Decimal
        Dim PayoutMessage As String = ""
        ' Together with ExcessPayoutMessage, limits a message to its first occurrence in a run:
        ' this flag for the shortfall error, the other for the surplus-account lookup.
        Dim AlreadyMadeAutoTransfer As Boolean
        Dim ExpensesReduction As Decimal
        Dim DidPayoutTransaction As Boolean
        Dim ExcessPayoutMessage As Boolean
        Dim FormPROGRESS As FormProgress

        'clears out any old values
        Dim ReportDetail As Boolean = Not (RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules)

        If ReportDetail Then
            PlanResults = Nothing
            PlanResults = New PlanItem("planresults", False)
        End If
        ' Per-run state reset. The death-test cache and its year marker must be cleared so a new
        ' run does not reuse the previous run's death results.
        CalculationError = False
        CalculationCancelled = False
        AlreadyMadeAutoTransfer = False
        LastCurrentYearPersonDeathTest = 0
        DictionaryOfPersonDeathTestedThisYear.Clear()
        LastYearTestedPayoutSources = 0
        LastCurrentYearExpensesReduction = 0
        DoneOnceTaxAct2001Rescinded = False
        DoneOnceTaxAct2003Rescinded = False

        ClearAllPersonsDeath()

        ' A negative COLA parameter is clamped to zero and written back into Parameters, so the
        ' change outlives this run.
        If Parameters.CostOfLivingAdjustment < 0 Then
            Parameters.CostOfLivingAdjustment = 0.0
        End If

        ' Full reset of estate, gift and per-person beneficiary totals. It must happen before any
        ' transaction adds to them.
        ClearCumulativeAmounts(False)

        CurrentYear = Parameters.PlanCalculationStartYear
        ' A missing payout start year prompts the user: Cancel sets CalculationCancelled and jumps
        ' to the end, while OK continues. With a start year of zero or less, no year falls before
        ' it, so payouts are required from the first calculated year.
        If Parameters.PlanPayoutStartYear <= 0 Then
            PayoutMessage = "You mistakenly have forgotten to specify when to start account withdrawals for retirement expenses."
            PayoutMessage &= vbNewLine & vbNewLine & "Click ""Cancel"" to stop the calculations so you can return to the Parameters data entry window now to specify your desired retirement payout start year."
            PayoutMessage &= " Otherwise click ""OK"" to continue the calculations, and your retirement will be calculated as starting now (" & Year(Now) & ")."

            ' The problem is logged before the prompt, so it reaches the error log whichever
            ' button is chosen.
            Summary.ErrorLog(CurrentYear, "Calculation Result", PayoutMessage, False)
            WStatus = ShowMsgBox(PayoutMessage, MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            If WStatus = MsgBoxResult.Cancel Then
                CalculationCancelled = True
            End If
            If CalculationCancelled Then
                '40 found at end of calculations.
                GoTo CalculationsFinished
            Else
            End If
        End If

        AddThisYearRoi = True

        ' Seeds each person's IRA cost basis, balance and basis-to-balance ratio from starting
        ' values before any transaction moves money.
        SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear)

        ' this handles the initial iteration of the simulation
        If Not (RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules) Then
            AggregateExpenseChangePercentageAtPlanEnd = 1.0
            AggregateExpenseChangeAmountAtPlanEnd = 0.0
        End If

        ' these are inital calls to establish the expenses and sources
        DoAllAccountsTransaction(TransType.Initialize, CurrentYear)
        If CalculationCancelled Then
            '10 found at end of calculations.
            GoTo CalculationsFinished
        Else
        End If

        ' LastPlanYear is the start year plus the longest life period, and the loop includes both
        ' ends. For example, a 2025 start with a duration of 30 runs 2025 through 2055, which is
        ' 31 years.
        PlanDuration = FindLongestLifePeriod(Parameters.PlanCalculationStartYear)
        LastPlanYear = Parameters.PlanCalculationStartYear + PlanDuration
        ' OldestSpouse decides which IRAs and accounts DoTopLevelCollAllAccountsForOldest1st
        ' visits first in every pass.
        OldestSpouse = FindOldestSpouse(Parameters.PlanCalculationStartYear)

        If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
            ' Progress display is used only by simulation runs, and both bars start blue.
            FormPROGRESS = DialogFormProgress
            FormPROGRESS.SetProgressBarColor(FormPROGRESS.ProgressBarCalculation, Color.DodgerBlue)
            FormPROGRESS.SetProgressBarColor(FormPROGRESS.ProgressBarMonteCarlo, Color.DodgerBlue)

        End If

        ' The main calculation that steps through the years
        For CurrentYear = Parameters.PlanCalculationStartYear To LastPlanYear
            TotalCalculatedYears = CurrentYear - Parameters.PlanCalculationStartYear
            If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
                DialogFormProgress.BumpLabelCalcYear(CurrentYear)
                ' The calculation progress bar advances once per year only when the plan spans
                ' more than one year.
                If PlanDuration > 0 Then
                    DialogFormProgress.BumpCalculationProgressBar()
                End If
            End If
            ' COLA for the year. Plain runs use the plan's value. Monte Carlo and decision rules,
            ' except clone calculations, draw from a normal distribution around it using COLAsd,
            ' rounded to three decimals. Market simulation uses its own source. Any negative
            ' result becomes zero, so a base of 0.03 drawn as -0.012 is used as 0.
            ThisYearCola = GetPlanCOLA(CurrentYear)
            If RunningMonteCarlo Then
                ThisYearCola = Math.Round(Normal_Distribution(ThisYearCola, Parameters.COLAsd, Integer.MaxValue, Integer.MaxValue), 3)
            ElseIf RunningMarketSim Then
                ThisYearCola = GetMarketSimulationCOLA(ThisYearCola)
            ElseIf RunningDecisionRules AndAlso Not CloneCalculate Then
                ThisYearCola = Math.Round(Normal_Distribution(ThisYearCola, Parameters.COLAsd, Integer.MaxValue, Integer.MaxValue), 3)

            End If

            If ThisYearCola < 0 Then ThisYearCola = 0.0

            ' A positive reduction means a principal died this year. It is added to the running
            ' total that scales the final target below and is traced with that new total.
            ExpensesReduction = TestExpensesReduction(CurrentYear)
            If ExpensesReduction > 0 Then
                LastPrincipalExpensesReduction += ExpensesReduction
                Trace(CurrentYear, "------------- Principal Died, Retirement Expenses Reduction of " & LastPrincipalExpensesReduction)
            Else
            End If
            GetYearlyGiftLimit(CurrentYear, False)

            ' Get the values for next year
            DoAllAccountsTransaction(TransType.SetupNextYear, CurrentYear)

            If CalculationCancelled Then
                '20 found at end of calculations.
                GoTo CalculationsFinished
            End If

            Trace(CurrentYear, "------------- Process All Death Benefits That Add To Account Balances In Year Following Death")
            ' These two passes receive the balance and final target left from the previous year,
            ' or zero in the first year, because both are recalculated only further down in the
            ' loop.
            DoAllAccountsTransaction(TransType.ProcessDeathBenefitsPaidNextYear, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '23 found at end of calculations.
                GoTo CalculationsFinished
            End If

            DoAllAccountsTransaction(TransType.PayNondeficients, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '24 found at end of calculations.
                GoTo CalculationsFinished
            End If

            ' This must follow the death-benefit passes. A spouse who died last year is summarized
            ' now, so benefits paid in the year after a death are included in the summary.
            LogPersonDeathBequests(CurrentYear)

            GrossTaxableIncome = GetGrossTaxableIncome(CurrentYear)
            If Not (RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules) Then
                ' AdjustedFirstPayOutTarget is captured once, in the payout start year, and only
                ' in the plain run.
                If CurrentYear = Parameters.PlanPayoutStartYear Then
                    AdjustedFirstPayOutTarget = GetPlanYearlyBuyingPower(CurrentYear)
                End If
            End If

            ' Proposed target is last year's target grown by this year's COLA and truncated toward
            ' zero. For example, 50,000 at 0.03 gives 51,500. Only the simulation branches below
            ' use it.
            ThisYearProposedPayOutTarget = Fix((1 + ThisYearCola) * ThisYearPayOutTarget)
            ' this block returns values that hold control settings that may differ throughout the payout period
            CurrentExpensesPercentageChange = GetParmChangeExpenseChangeFactor(CurrentYear)
            CurrentExpensesAmountChange = GetParmChangeExpenseChangeSpecified(CurrentYear)

            ' Changes to the parameters by year go to the decision rules specific at end of plan when run
            If Not RunningMonteCarlo AndAlso Not RunningMarketSim AndAlso Not RunningDecisionRules Then
                If ExpensesReduction > 0 Then
                    AggregateExpenseChangePercentageAtPlanEnd *= (1 - ExpensesReduction)
                End If
                If CurrentExpensesPercentageChange > 0 Then
                    AggregateExpenseChangePercentageAtPlanEnd *= CurrentExpensesPercentageChange
                End If
                If CurrentExpensesAmountChange <> 0 Then
                    AggregateExpenseChangeAmountAtPlanEnd += CurrentExpensesAmountChange / ((1 + ThisYearCola) ^ (CurrentYear - Parameters.PlanPayoutStartYear))
                End If
            End If

            'returns the final payout value based upon CurrentSpendingPower
            If RunningDecisionRules Then
                If CurrentYear = Parameters.PlanPayoutStartYear Then
                    ThisYearPayOutTarget = GetProposedPayOutTarget()
                ElseIf CurrentYear > Parameters.PlanPayoutStartYear Then
                    If ExpensesReduction > 0 Then
                        ThisYearProposedPayOutTarget = Fix((1 - ExpensesReduction) * ThisYearProposedPayOutTarget)
                        FlagDecisionRulesStepChange(CurrentYear)
                    End If
                    If CurrentExpensesPercentageChange > 0 Then
                        ThisYearProposedPayOutTarget = Fix(CurrentExpensesPercentageChange * ThisYearProposedPayOutTarget)
                        FlagDecisionRulesStepChange(CurrentYear)
                    End If
                    If CurrentExpensesAmountChange <> 0 Then
                        ThisYearProposedPayOutTarget = Fix(ThisYearProposedPayOutTarget + CurrentExpensesAmountChange)
                        FlagDecisionRulesStepChange(CurrentYear)
                    End If
                    ThisYearPayOutTarget = ApplyDecisionRulesToGetThisYearPayOutTarget(CurrentYear, ThisYearPayOutTarget, ThisYearProposedPayOutTarget)
                End If
                ThisYearPayOutFinalTarget = ThisYearPayOutTarget
            Else
                ' Other runs: the start year uses the parameter buying power. After that, Monte
                ' Carlo and market simulation grow the target by their own COLA each year and
                ' apply the percentage and amount changes, while the plain run takes
                ' GetPlanYearlyBuyingPower for the year.
                If CurrentYear = Parameters.PlanCalculationStartYear Then
                    ThisYearPayOutTarget = Parameters.PlanYearlyBuyingPower
                Else
                    If RunningMonteCarlo OrElse RunningMarketSim Then
                        If CurrentExpensesPercentageChange > 0 Then
                            ThisYearProposedPayOutTarget = Fix(CurrentExpensesPercentageChange * ThisYearProposedPayOutTarget)
                        End If
                        If CurrentExpensesAmountChange <> -1 Then
                            ThisYearProposedPayOutTarget = Fix(ThisYearProposedPayOutTarget + CurrentExpensesAmountChange)
                        End If
                        ThisYearPayOutTarget = ThisYearProposedPayOutTarget
                    Else
                        ThisYearPayOutTarget = GetPlanYearlyBuyingPower(CurrentYear)
                    End If
                End If
                ' Principal-death reductions apply only to the final target. ThisYearPayOutTarget
                ' therefore keeps growing unreduced, and each later year reapplies the accumulated
                ' reduction to it.
                If LastPrincipalExpensesReduction = 0 Then
                    ThisYearPayOutFinalTarget = ThisYearPayOutTarget
                Else
                    ThisYearPayOutFinalTarget = Math.Round((1 - LastPrincipalExpensesReduction) * ThisYearPayOutTarget, 0)
                End If
            End If

            ' Before the payout start year nothing is required, whatever branch ran above.
            If CurrentYear < Parameters.PlanPayoutStartYear Then
                ThisYearPayOutFinalTarget = 0.0
            End If

            ' The decision-rules trial starts in the payout start year, and each year is opened
            ' here before money moves; EndDecisionRulesYear closes the year at the bottom of the
            ' loop.
            If RunningDecisionRules Then
                If CurrentYear = Parameters.PlanPayoutStartYear Then
                    StartDecisionRulesTrial(CurrentYear)
                End If
                StartDecisionRulesYear(CurrentYear)
            End If

            Trace(CurrentYear, "------------- Beginning Required Funds For Retirement Expenses = " & FormatDollars(ThisYearPayOutFinalTarget, "###,###,###,##0"))


            ' The balance restarts at zero so only this year's distributions, payments and
            ' withdrawals count toward the target.
            ThisYearPayOutBalance = 0.0
            If CalculationCancelled Then
                '30 found at end of calculations.
                GoTo CalculationsFinished
            End If

            Trace(CurrentYear, "------------- Process All IRA Minimum Required Distributions That Add To Available Retirement Expense Funds")

            ' The order of stages matters. Required distributions and transfers out come before
            ' expenses are tallied, earnings come before deposits, and every income source is
            ' tried before GetShortfallPayouts covers any remaining gap.
            DoAllAccountsTransaction(TransType.GetRequiredMinimumDistributions, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '40 found at end of calculations.
                GoTo CalculationsFinished
            End If

            Trace(CurrentYear, "------------- Process All Transfers From Accounts Before Adding To Balances")
            DoAllAccountsTransaction(TransType.TransferOutBeforeDeposits, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '40 found at end of calculations.
                GoTo CalculationsFinished
            End If

            'get the amount to pay expenses
            'get the change in COLA
            'get biases for a COLA change

            Trace(CurrentYear, "------------- Process All Costs That Add To The Total Of Retirement Expenses")
            DoAllAccountsTransaction(TransType.CalculateExpenses, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '50 found at end of calculations.
                GoTo CalculationsFinished
            End If

            'OK get all the growth for the tax-deferred account balances

            Trace(CurrentYear, "------------- Process All Earnings That Add To Account Balances")

            DoAllAccountsTransaction(TransType.GetEarnings, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '60 found at end of calculations.
                GoTo CalculationsFinished
            End If

            DoAllAccountsTransaction(TransType.PayLoanInterest, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '70 found at end of calculations.
                GoTo CalculationsFinished
            End If
            Trace(CurrentYear, "------------- Process All Deposits That Add To Account Balances")
            DoAllAccountsTransaction(TransType.PayDeposits, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '80 found at end of calculations.
                GoTo CalculationsFinished
            End If

            AddThisYearRoi = True
            Trace(CurrentYear, "------------- Process All Transfers From Accounts After Adding To Balances")
            DoAllAccountsTransaction(TransType.TransferOut, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '83 found at end of calculations.
                GoTo CalculationsFinished
            End If

            Trace(CurrentYear, "------------- Process All Payments That Add To Available Retirement Expense Funds")
            DoAllAccountsTransaction(TransType.GetPayment, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '83 found at end of calculations.
                GoTo CalculationsFinished
            Else
            End If

            DoAllAccountsTransaction(TransType.GetUnrestrictedPayment, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '83 found at end of calculations.
                GoTo CalculationsFinished
            Else
            End If

            Trace(CurrentYear, "------------- Process All Withdrawals That Add To Available Retirement Expense Funds")
            DoAllAccountsTransaction(TransType.WithdrawFunds, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '85 found at end of calculations.
                GoTo CalculationsFinished
            End If


            Trace(CurrentYear, "------------- Process Shortfall Payouts From Accounts To Add To Available Retirement Expense Funds")
            ' Draws from accounts to cover whatever the earlier stages left short of the final
            ' target.
            GetShortfallPayouts(CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget, False)
            If CalculationCancelled Then
                '90 found at end of calculations.
                GoTo CalculationsFinished
            End If

            ' check for the differing actions necessary when over funded
            ' trigger account overage only when truly excessive
            If (ThisYearPayOutFinalTarget >= 0 AndAlso ThisYearPayOutBalance > ThisYearPayOutFinalTarget + 1000) Then
                'message identifies this problem so it's easy to fix
                If Not ExcessPayoutMessage Then
                    ' Surplus handling starts only when the balance exceeds the target by more
                    ' than 1,000. With a 40,000 target, a 41,500 balance moves 1,500 to the
                    ' surplus account, while 40,900 stays in place. The destination lookup and its
                    ' error message run only in the first surplus year of a run, and later years
                    ' reuse the SurplusObject found then.
                    PayoutMessage = ""
                    ExcessPayoutMessage = True
                    If Len(Parameters.SurplusPayoutDestinationTitle) > 0 Then
                        SurplusObject = ReturnNamedObject(Parameters.SurplusPayoutDestinationTitle)
                        If SurplusObject Is Nothing Then
                            ' No account matches the configured name, so SurplusObject stays
                            ' Nothing and surplus funds stay in the year's balance for the rest of
                            ' the run.
                            PayoutMessage = "Unable to find account " & Parameters.SurplusPayoutDestinationTitle &
                            " to receive any excess funds from withdrawal instructions, pension or annuity payments, required IRA distributions, or external income beyond retirement expense requirements." &
                            vbNewLine & vbNewLine &
                            "Plan results may be in error." &
                            vbNewLine & vbNewLine &
                            "This account's name is specified in the Parameters data entry window."
                        End If
                    Else
                        PayoutMessage = "You mistakenly forgot to specify an account to receive any excess funds from withdrawal instructions, pension or annuity payments, required IRA distributions, or external income." &
                        " You potentially have excess funds beyond retirement expense requirements in " & CurrentYear & "." &
                        vbNewLine & vbNewLine &
                        "Plan results may be in error." &
                        vbNewLine & vbNewLine &
                        "This missing account can be specified in the Parameters data entry window."
                    End If
                    If Len(PayoutMessage) > 0 Then
                        Summary.ErrorLog(CurrentYear, "Calculation Result", PayoutMessage, False)
                        ' Flags the run so the end-of-run prompt offers the error report.
                        CalculationError = True
                        If CalculationCancelled Then
                            '90 found at end of calculations.
                            GoTo CalculationsFinished
                        End If
                    End If
                End If
                ' The balance is brought down to the target only when the transfer actually paid
                ' something in; otherwise the surplus stays in the year's balance.
                If SurplusObject IsNot Nothing Then
                    Trace(CurrentYear, "------------- Process Any Surplus Available Retirement Expense Funds")
                    ExcessPayoutAmount = ThisYearPayOutBalance - ThisYearPayOutFinalTarget
                    DidPayoutTransaction = PayoutTheExcess(TransType.TransferIn, CurrentYear, ExcessPayoutAmount, SurplusObject)
                    If DidPayoutTransaction Then
                        ThisYearPayOutBalance = ThisYearPayOutFinalTarget
                    Else
                        Application.DoEvents()
                    End If

                End If

            Else
            End If

            ' Shortfall checks skip the last plan year. Simulation runs turn the progress bar red
            ' when funds fall 1,000 or more short. The plain run logs an error only for the first
            ' year funds fall more than 1,000 short, for example 48,500 against a 50,000 target.
            If CurrentYear < Parameters.PlanCalculationStartYear + PlanDuration Then
                If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
                    If ThisYearPayOutBalance + 1000 <= ThisYearPayOutFinalTarget Then
                        DialogFormProgress.SetProgressBarColor(DialogFormProgress.ProgressBarCalculation, Color.Red)
                    Else
                        DialogFormProgress.SetProgressBarColor(DialogFormProgress.ProgressBarCalculation, Color.DodgerBlue)
                        DialogFormProgress.SetProgressBarColor(DialogFormProgress.ProgressBarMonteCarlo, Color.DodgerBlue)
                    End If
                End If
                If ThisYearPayOutBalance + 1000 < ThisYearPayOutFinalTarget Then
                    If Not AlreadyMadeAutoTransfer AndAlso Not (RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules) Then
                        AlreadyMadeAutoTransfer = True
                        PayoutMessage = "Unable to provide required payout of " & Format(ThisYearPayOutFinalTarget, "###,###,###,##0") & " in " & Format(CurrentYear, "") & ". Only " & Format(ThisYearPayOutBalance, "###,###,###,##0") & " available."
                        Summary.ErrorLog(CurrentYear, "Calculation Result", PayoutMessage, False)
                        CalculationError = True
                    Else
                    End If

                End If
            End If

            '90 found in TransferInOutAllAccounts for the failed transfer for TransferInitial etc.

            Trace(CurrentYear, "------------- Process Payments Into Accounts Having Cost Requirements")

            ' Payments into accounts with cost requirements come after the year's payout, surplus
            ' and shortfall have been settled.
            DoAllAccountsTransaction(TransType.PayTransfers, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '100 found at end of calculations.
                GoTo CalculationsFinished
            End If

            Trace(CurrentYear, "------------- Show All Year End Numbers")

            ' Year-end values. After the IRAs are shown, DoAllAccountsTransaction also traces IRA
            ' cost basis for the traced year.
            DoAllAccountsTransaction(TransType.ShowYearEndValues, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
            If CalculationCancelled Then
                '110 found at end of calculations.
                GoTo CalculationsFinished
            Else
            End If

            ' In the last plan year, the plan's net worth is either logged as one Monte Carlo
            ' iteration or, in the plain run, stored as MonteCarloTarget.
            If CurrentYear = LastPlanYear Then
                If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
                    MonteCarloResults.LogMonteCarloIteration(GetNetWorthOfPlan(CurrentYear))
                Else
                    MonteCarloTarget = GetNetWorthOfPlan(CurrentYear)
                End If
            End If


            Trace(CurrentYear, "------------- Total Funds Available For Retirement Expenses = " & FormatDollars(ThisYearPayOutBalance, "###,###,###,##0"))

            ' Yearly gift stores are folded into each person's lifetime totals and cleared, so
            ' next year starts empty.
            ClearCumulativeAmounts(True)

            ' Market-simulation parameters for next year are set only after this year is complete.
            If RunningMarketSim Then
                SetNextYearMarketSimulationParameters()
            End If
            If RunningDecisionRules AndAlso CurrentYear >= Parameters.PlanPayoutStartYear Then
                EndDecisionRulesYear(CurrentYear)
            End If
            Application.DoEvents()
        Next

        ' After the loop, CurrentYear is LastPlanYear + 1. Death benefits, nondeficient payments
        ' and final transfers are therefore processed for the year after the plan, and
        ' LogPersonDeathBequests catches a spouse who died in the last plan year.
        Trace(CurrentYear, "------------- Process Death Benefits Paid After Final Year")

        DoAllAccountsTransaction(TransType.ProcessDeathBenefitsPaidNextYear, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
        If CalculationCancelled Then
            '120 found at end of calculations.
            GoTo CalculationsFinished
        End If

        DoAllAccountsTransaction(TransType.PayNondeficients, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
        If CalculationCancelled Then
            '130 found at end of calculations.
            GoTo CalculationsFinished
        End If

        DoAllAccountsTransaction(TransType.DoTransfersAndWithdrawals, CurrentYear, ThisYearPayOutBalance, ThisYearPayOutFinalTarget)
        If CalculationCancelled Then
            '140 found at end of calculations.
            GoTo CalculationsFinished
        End If

        LogPersonDeathBequests(CurrentYear)

        Dim EndOfTrial As Boolean
        ' Decision-rules runs end the trial here. Other runs produce the final inheritance summary
        ' with no person, which computes the grand totals used in the two captions.
        If RunningDecisionRules Then
            EndOfTrial = EndDecisionRulesTrial(CurrentYear)
        Else
            CalculateInheritance(CurrentYear)

            LabelTaxCaption = "Estate/IRA/Gift taxes were = $" & Format(GrandTotalTaxAmount, "###,###,###,##0")
            LabelInheritanceCaption = "Heirs got = $" & Format(OverAllCumulativeInheritance, "###,###,###,##0")

            ' The error prompt appears only in the plain run. Answering Yes closes an open error
            ' log file before the log is displayed.
            If CalculationError AndAlso Not (RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules) Then
                PayoutMessage = "The calculation had problems." &
                vbNewLine &
                "Plan results are not as expected." &
                vbNewLine & vbNewLine &
                "Show the report now?"
                If MsgBoxResult.Yes = MyMsgBox(PayoutMessage, MsgBoxStyle.YesNo + MsgBoxStyle.Question,
                "Forecaster - Show Report?", MessageBoxButtons.OK) Then
                    If ErrorLogFileOpen Then
                        CloseErrorLog()
                    End If
                    FormMDI.DisplayErrorLog()
                Else
                End If
            Else
            End If
            EndOfTrial = True
        End If

CalculationsFinished:
        Return EndOfTrial
    End Function

    ''' <summary>
    ''' Runs one transaction type across every collection, but only while the target still exceeds
    ''' the balance. For example, 30,000 collected against 32,000 runs it; 32,000 against 32,000
    ''' does not. A cancellation is raised as a ForecasterException, which TryTheCalculations turns
    ''' into False. Otherwise it returns True whether or not anything ran.
    ''' </summary>
    Private Function DoShortfallTransaction(ByVal TransCode As Integer, ByVal CurrentYear As Integer,
ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal) As Boolean
        If (CurrentPayOutTarget > CurrentPayOutBalance) Then

            DoAllAccountsTransaction(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
            If CalculationCancelled Then
                '30 found at end of calculations.
                Throw New ForecasterException
            Else
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' With Yearly False this is a full reset: module estate totals, grand totals and EstateTaxRate
    ''' go to zero. Every person's gift, beneficiary, IRA and estate tallies are also cleared, the
    ''' death-journal flag is reset, and the yearly gift stores are dimensioned with
    ''' LastRecipientIndex + 1. With Yearly True, each person's yearly premium-gift and gift-bequest
    ''' amounts are only moved into the lifetime totals; module totals are untouched.
    ''' </summary>
    Public Sub ClearCumulativeAmounts(ByVal Yearly As Boolean)
        If Not Yearly Then
            EstateTaxRate = 0
            OverAllEstateValueRemaining = 0
            OverAllTaxAmountPending = 0
            OverAllEstateBeneficiaryAvailableAmount = 0
            OverallEstateBeneficiaryNetPayoutAmounts = 0
            OverallEstateBeneficiaryWithdrawalTaxes = 0
            OverallEstateBeneficiaryEstateTaxes = 0
            OverAllLifeTimeGifts = 0
            OverAllGiftTaxAmountPaid = 0
            OverAllInsurancePremiumPaymentGifts = 0
            OverAllInsurancePremiumPaymentGiftTaxPaid = 0
            OverAllNetGiftsToRecipientsAfterTaxes = 0
            OverAllIraValueRemaining = 0
            OverAllIraTaxAmountPending = 0
            OverAllIraEstateTaxAmountPending = 0
            OverAllCumulativeInheritance = 0
            OverAllAfterTaxInsurancePayouts = 0
            OverAllTaxPaymentsForInsurancePayouts = 0
            OverAllIrrevocableTrustStartValue = 0
            OverAllIrrevocableTrustBasis = 0
            OverAllIrrevocableTrustFinalValue = 0

            GrandTotalGiftsToRecipients = 0
            GrandTotalTaxAmount = 0
            GrandTotalIrrevocableTrustGain = 0
            GrandTotalIrrevocableTrustNonGiftValue = 0
        End If

        For Each ThePerson As PlanItem In Persons.theCollection
            With ThePerson
                If Yearly Then
                    ' Add before clear: clearing first would lose the year's gifts. Recipient
                    ' indexes run from 1 to LastRecipientIndex.
                    For j As Integer = 1 To LastRecipientIndex
                        .CumulativeInsurancePremiumPaymentGifts += .GetTheCumulativeYearlyPremiumPaymentGifts(j)
                        .CumulativeGiftBequests += .GetTheCumulativeYearlyGiftBequests(j)
                        .ClearTheCumulativeYearlyPremiumPaymentGifts(j)
                        .ClearTheCumulativeYearlyGiftBequests(j)
                    Next
                Else
                    ' DeathNoticeJournaled is reset so each death is journaled to the estate log
                    ' once in every new run.
                    .DeathNoticeJournaled = False
                    .DimensionCumulativeYearlyPremiumPaymentGifts(LastRecipientIndex + 1)
                    .DimensionCumulativeYearlyGiftBequests(LastRecipientIndex + 1)
                    .CumulativeGiftBequests = 0
                    .CumulativeGiftTaxPaid = 0
                    .CumulativeInsurancePremiumPaymentGifts = 0
                    .CumulativeInsurancePremiumPaymentGiftTaxPaid = 0
                    .TotalCumulative2001TaxActGifts = 0

                    .xTotalIraBeneficiaryAvailableAmount = 0
                    .TotalIraBeneficiaryNetDistribution = 0
                    .TotalIraBeneficiaryWithdrawalTax = 0
                    .TotalIraBeneficiaryEstateTax = 0
                    .xTotalCapGainBeneficiaryAvailableAmount = 0
                    .xTotalCapGainBeneficiaryNetDistribution = 0
                    .xTotalCapGainBeneficiaryWithdrawalTax = 0
                    .xTotalCapGainBeneficiaryEstateTax = 0
                    .xTotalDeferredBeneficiaryAvailableAmount = 0
                    .xTotalDeferredBeneficiaryNetDistribution = 0
                    .xTotalDeferredBeneficiaryWithdrawalTax = 0
                    .xTotalDeferredBeneficiaryEstateTax = 0
                    .xTotalNormalBeneficiaryAvailableAmount = 0
                    .xTotalNormalBeneficiaryNetDistribution = 0
                    .xTotalNormalBeneficiaryEstateTax = 0
                    .xTotalSpousalBeneficiaryDistribution = 0
                    .TotalBeneficiaryEstateTax = 0

                    .xTotalIraAccountValueRemaining = 0
                    .xTotalIraWithdrawalTaxPending = 0
                    .xTotalAssetAccountValueRemaining = 0
                    .xTotalEstateTaxPending = 0


                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Sets withdrawal permissions and the required-distribution divisor on an IRA from its owner's
    ''' age, taken as current year minus birth year. A dead owner leaves the IRA untouched, and an
    ''' unknown owner logs an error and stops. Except that Roth IRAs and Roth 401(k)s get
    ''' MustWithdraw False, these flags are only switched on here, so a flag set in an earlier year
    ''' stays set.
    ''' </summary>
    Public Sub DetermineDivisorForIraWithdrawals(ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem)
        Dim AgeMale As Integer
        Dim TableAge As Integer
        Dim BeneficiaryPerson As Integer
        Dim Divisor As Decimal
        Dim BirthMonth As Integer
        Dim CallerObjectOwner As PlanItem
        Dim Beneficiary As PlanItem
        Dim BeneficiaryObject As PlanItem
        Dim NonBeneficiaryObject As PlanItem
        Dim BeneficiaryAgeIf5YearsYounger As Integer

        'assumes ira rmd specified, else why in this section?
        With CallerObject
            CallerObjectOwner = ReturnNamedObject(.Owner)
            If CallerObjectOwner IsNot Nothing Then
                If CallerObjectOwner.Dead Then
                    '10 found at end of calculations.
                    Exit Sub
                End If
                AgeMale = CurrentYear - Year(CallerObjectOwner.BirthDate)
                TableAge = AgeMale

                ' Age is capped at the single-life table's upper bound, and the same capped age
                ' indexes the joint table.
                If TableAge > UBound(IRAsSingleLifeExpectancy) Then
                    TableAge = UBound(IRAsSingleLifeExpectancy)
                End If
                ' Years left is life expectancy minus age; for example, 85 - 72 = 13.
                .OwnerYearsLeft = CShort(CallerObjectOwner.LifeExpectancy - AgeMale)
                BirthMonth = Month(CallerObjectOwner.BirthDate)
                ' Birth month stands in for the half year. An owner born in March 1960 may
                ' withdraw from 2019 (age 59, born before July), but one born in September 1960
                ' only from 2020. Disability allows withdrawals at any age.
                If AgeMale > 59 OrElse
                (AgeMale = 59 AndAlso BirthMonth < 7) Then

                    .MayWithdraw = True
                End If
                If CallerObjectOwner.IsDisabled Then
                    .MayWithdraw = True
                End If
                ' Required withdrawals follow the same rule at 70: an owner born in May is
                ' switched on at age 70, one born in October at 71. Roth plans never require
                ' withdrawals.
                If .RothIRA OrElse .Roth401kPlan Then
                    .MustWithdraw = False
                ElseIf AgeMale > 70 OrElse
             (AgeMale = 70 AndAlso BirthMonth < 7) Then
                    .MustWithdraw = True
                End If
            Else
                UserErrorMsg(CurrentYear, "Can't find " & .Owner & ", the owner of " & .Title & ". This IRA is ignored and the plan's calculation is in error.", CallerObject, CalculationCancelled)
                Exit Sub
            End If

            ' The divisor table depends on the payout option. Joint spouse or brother options use
            ' the two-age table; single-life and child options use one-age tables. If no option
            ' matches, Divisor keeps the zero it starts with in each call and PayoutDivisor is set
            ' to zero.
            If .MustWithdraw Then
                'won't take an IRA divisor unless the withdrawal is mandatory
                If .JointLifeExpectancyWithSpouseOption OrElse .JointLifeExpectancyWithBrotherOption Then
                    'will first look for a beneficiary, the owner's spouse and then get both's age. Caution.
                    BeneficiaryPerson = 0
                    ' Beneficiary age is the named beneficiary's own age if it is a person.
                    ' Otherwise it is the age of that named item's owner, if that owner is a
                    ' person. Failing both, it is the owner's age minus 5. A missing or dead first
                    ' beneficiary also falls back to owner age minus 5, after a one-time error per
                    ' IRA.
                    BeneficiaryObject = ReturnBeneficiaryObject(CurrentYear, CallerObject, False)
                    If BeneficiaryObject Is Nothing OrElse ReturnNamedObject(BeneficiaryObject.BeneficiaryName) Is Nothing Then
                        If Not .BeneficiaryError Then
                            .BeneficiaryError = True
                            UserErrorMsg(CurrentYear, "Can't find a beneficiary for " & .Title & ". You have specified this IRA as a joint life expectancy option, so a beneficiary is required. Plan calculation is in error.", CallerObject, CalculationCancelled)
                            If CalculationCancelled Then
                                Exit Sub
                            End If
                        End If
                        BeneficiaryAgeIf5YearsYounger = AgeMale - 5 ' construction to view different age tables than default
                    Else
                        NonBeneficiaryObject = ReturnNamedObject(BeneficiaryObject.BeneficiaryName)
                        If NonBeneficiaryObject.ObjectType = "person" Then
                            BeneficiaryAgeIf5YearsYounger = CurrentYear - Year(NonBeneficiaryObject.BirthDate)
                        Else
                            Beneficiary = ReturnNamedObject(NonBeneficiaryObject.Owner)
                            If Beneficiary.ObjectType = "person" Then
                                BeneficiaryAgeIf5YearsYounger = CurrentYear - Year(Beneficiary.BirthDate)
                            Else
                                BeneficiaryAgeIf5YearsYounger = AgeMale - 5 ' construction to view different age tables than default
                            End If
                        End If
                    End If
                    ' Outside the development environment, a failed table lookup, such as an age
                    ' beyond the table's bounds, is skipped and Divisor keeps zero; On Error GoTo
                    ' 0 restores normal error handling right after.
                    If Not InDevEnv() Then
                        On Error Resume Next
                    End If
                    Divisor = IRAsWithSpouseLifeExpectancy(TableAge, BeneficiaryAgeIf5YearsYounger)
                    On Error GoTo 0
                ElseIf .SingleLifeExpectancyPayoutOption Then
                    If Not InDevEnv() Then
                        On Error Resume Next
                    End If
                    Divisor = IRAsSingleLifeExpectancy(TableAge)
                    On Error GoTo 0
                ElseIf .JointLifeExpectancyWithChildOption Then
                    If Not InDevEnv() Then
                        On Error Resume Next
                    End If

                    Divisor = IRAsNonSpouseLifeExpectancy(TableAge)
                    On Error GoTo 0
                End If
                .RecalculationLifeExpectancyCalculation = True
                .PayoutDivisor = Divisor
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns only the first beneficiary (collection item 1), or Nothing when there are none.
    ''' PersonDead counts someone as dead only from the year after their death year, so a
    ''' beneficiary who dies this year is still returned. A dead beneficiary yields Nothing plus one
    ''' error per caller, tracked by BeneficiaryError, unless SkipPersonDeadError asks for the
    ''' object anyway.
    ''' </summary>
    Public Function ReturnBeneficiaryObject(ByVal CurrentYear As Integer, ByRef CallerObject As PlanItem, Optional ByVal SkipPersonDeadError As Boolean = False) As PlanItem
        Dim BO As PlanItem
        Dim ErrorMsg() As String
        Dim BeneficiaryColl As PlanItem

        BeneficiaryColl = CallerObject.Beneficiaries
        If BeneficiaryColl.Count = 0 Then
            Return Nothing
        Else
            BO = BeneficiaryColl.Item(1)
            If Not PersonDead(BO.BeneficiaryName, CurrentYear) Then
                Return BO
            Else
                If SkipPersonDeadError Then
                    Return BO
                Else
                    If Not CallerObject.BeneficiaryError Then
                        ErrorMsg = {"You have mistakenly specified a beneficiary, " & BO.BeneficiaryName & ", for " & CallerObject.Title & " who is not alive when beneficiaries are required. Results are in error."}
                        UserErrorMsg(CurrentYear, String.Join("", ErrorMsg), CallerObject, CalculationCancelled)

                        CallerObject.BeneficiaryError = True
                    End If
                    Return Nothing
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Reorders the collection in place by tree view sequence. Items are copied into an ArrayList
    ''' and sorted by their own IComparable implementation, with the module-wide CurrentSortTarget
    ''' set to TREEVIEWSEQUENCE only while Sort runs. The collection is then cleared and refilled in
    ''' sorted order.
    ''' </summary>
    Public Sub SortCollectionByTreeviewSequence(ByRef CollectionObject As PlanItem)
        Dim SortedList As New ArrayList

        For Each T As PlanItem In CollectionObject.theCollection
            SortedList.Add(T)
        Next
        CurrentSortTarget = SortTarget.TREEVIEWSEQUENCE
        SortedList.Sort()
        CurrentSortTarget = SortTarget.NOTARGET
        With CollectionObject
            .Clear()
            For X As Integer = 0 To SortedList.Count - 1
                .AddNewItem(CType(SortedList(X), PlanItem))

            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns False for any input; the body has no other logic, and the same holds for
    ''' TestForIrrevocableTrustDeath below.
    ''' </summary>
    Public Function TestFor3rdPartyDeath(ByVal CurrentYear As Integer, ByRef CallerObject As PlanItem) As Boolean
        'not called: therefore this routine not tested.
        Return False
    End Function

    Public Function TestForIrrevocableTrustDeath(ByVal CurrentYear As Integer, ByRef CallerObject As PlanItem) As Boolean
        'not called: therefore this routine not tested.
        Return False
    End Function

    ''' <summary>
    ''' Runs the death test for SpecifiedName, or the caller's Owner when none is given, with
    ''' journaling on. A death found in this year or earlier is then traced, written once to the
    ''' caller's journal, and written once per person to the estate log.
    ''' </summary>
    Public Sub LogOwnerDeath(ByVal CurrentYear As Integer, ByRef CallerObject As PlanItem, Optional ByVal SpecifiedName As String = "")
        'examines all accounts to see if any are the accounts of the specified name
        'gets the current beneficiary or advances the beneficiary to the current beneficiary.
        Dim Person As String
        If SpecifiedName.Length > 0 Then
            Person = SpecifiedName
        Else
            Person = CallerObject.Owner
        End If
        TestForPersonDeath(Person, CurrentYear, CallerObject, True)
    End Sub

    ''' <summary>
    ''' True only for someone whose death year is before CurrentYear; TestForPersonDeath also
    ''' reports the death year itself, and this narrows it. With a life expectancy of 85 and a 1950
    ''' birth year, 2035 is the death year and gives False, while 2036 gives True because DeathYear
    ''' 2035 &lt; 2036. The dictionary read relies on TestForPersonDeath having cached the person
    ''' this year, which it always does when it returns True.
    ''' </summary>
    Public Function PersonDead(ByVal PersonName As String, ByVal CurrentYear As Integer) As Boolean
        Dim PlanTrialObject As PlanItem
        Dim b As Boolean

        b = TestForPersonDeath(PersonName, CurrentYear)
        If b Then
            'if true, try to retreive it to test it
            PlanTrialObject = CType(DictionaryOfPersonDeathTestedThisYear(PersonName), PlanItem)
            b = (PlanTrialObject.DeathYear < CurrentYear)
        End If
        Return b
    End Function

    ''' <summary>
    ''' Returns True when the named person dies this year or has already died, comparing age
    ''' (current year minus birth year) with LifeExpectancy. An age above it sets Dead; an age equal
    ''' to it sets DeathYear to this year and leaves Dead False; a lower age clears both. Results
    ''' are cached per year, and a new year clears the cache. Empty and unknown names return False,
    ''' and unknown names are never cached.
    ''' </summary>
    Public Function TestForPersonDeath(ByVal PersonName As String, ByVal CurrentYear As Integer,
        Optional ByRef CallerObject As PlanItem = Nothing, Optional ByVal LogJournalReport As Boolean = False
        ) As Boolean
        'examines all persons to see if any are the principals of the accounts and insurance.
        'flags as dead any that has passed the particular year of their age.

        '-------------------------------------------
        'This takes quite a bit of processing time
        'and can be redesigned with faster steps.
        '-------------------------------------------

        'Added dictionary so that you do not have to look up the same person
        'again when testing for their death. The dictionary is cleared when the year changes
        Dim PlanTrialObject As PlanItem = Nothing
        Dim PersonAge As Integer
        Dim ErrorMsg() As String
        Dim YearlyDeathLogMessage As String
        Dim ActualCurrentYear As Short
        Dim ActualZeroAmount As Decimal
        Dim FoundPerson As Boolean

        If Len(PersonName) = 0 Then
            Return False
        End If

        ' Cache hit: a person who is dead or dying this year counts as found. Anyone else returns
        ' False without a rescan.
        If LastCurrentYearPersonDeathTest = CurrentYear Then
            If DictionaryOfPersonDeathTestedThisYear.ContainsKey(PersonName) Then
                PlanTrialObject = CType(DictionaryOfPersonDeathTestedThisYear(PersonName), PlanItem)
                If PlanTrialObject.Dead OrElse PlanTrialObject.DeathYear = CurrentYear Then
                    FoundPerson = True
                End If
            End If
        Else
            LastCurrentYearPersonDeathTest = CurrentYear
            DictionaryOfPersonDeathTestedThisYear.Clear()
        End If


        ' Scans only on a cache miss, and the matching person is added to the cache so later calls
        ' this year hit it.
        If PlanTrialObject Is Nothing Then

            For Each PlanTrialObject In Persons.theCollection
                If PlanTrialObject.Title = PersonName Then

                    PersonAge = CurrentYear - Year(PlanTrialObject.BirthDate)
                    If PersonAge > PlanTrialObject.LifeExpectancy Then
                        PlanTrialObject.Dead = True
                        FoundPerson = True
                    ElseIf PersonAge = PlanTrialObject.LifeExpectancy Then
                        PlanTrialObject.DeathYear = CurrentYear
                        PlanTrialObject.Dead = False
                        FoundPerson = True
                        ' A life expectancy under 30 raises a warning only in the death year, and
                        ' only when a caller item is given.
                        If PlanTrialObject.LifeExpectancy < 30 AndAlso CallerObject IsNot Nothing Then
                            ErrorMsg = {"Unusually low life expectancy of " & CStr(PlanTrialObject.LifeExpectancy) & " years for " & PersonName & ". Please change if this is not correct."}
                            UserErrorMsg(CurrentYear, String.Join("", ErrorMsg), CallerObject, CalculationCancelled)
                        End If
                    Else
                        PlanTrialObject.DeathYear = 0
                        PlanTrialObject.Dead = False
                    End If
                    DictionaryOfPersonDeathTestedThisYear.Add(PersonName, PlanTrialObject)

                    Exit For
                End If
            Next
        End If

        ' Journaling needs journaling to be requested, a caller item, and a caller that has not
        ' yet received a notice. The estate log line is written once per person through
        ' DeathNoticeJournaled, while every caller gets its own journal line.
        If FoundPerson AndAlso LogJournalReport AndAlso CallerObject IsNot Nothing AndAlso Not CallerObject.DeathNoticeRecieved Then
            'year end based just for the owner of this account.
            CallerObject.DeathNoticeRecieved = True

            YearlyDeathLogMessage = "Death of " & PersonName & " at end of year, age " & Format(PlanTrialObject.LifeExpectancy, "")
            Trace(CurrentYear, YearlyDeathLogMessage)

            'do the log death here
            If Not PlanTrialObject.DeathNoticeJournaled Then
                PlanTrialObject.DeathNoticeJournaled = True

                PlanResults.LogEstateEntry(CurrentYear, -1, YearlyDeathLogMessage)
            End If
            ' The joint-owner suffix is added after the estate log line is written, so only the
            ' caller's journal shows it.
            If CallerObject.ObjectType = "account" AndAlso CallerObject.JointOwner = PersonName Then
                YearlyDeathLogMessage &= ", joint owner"
            End If
            ' The journal entry gets the year as a Short and -1 as the amount, the same -1 that
            ' the estate log headings in this module pass.
            ActualCurrentYear = CShort(CurrentYear)
            ActualZeroAmount = -1
            CallerObject.LogJournalEntry(ActualCurrentYear, ActualZeroAmount, YearlyDeathLogMessage)
            CurrentYear = ActualCurrentYear
        End If

        Return FoundPerson
    End Function

    ''' <summary>
    ''' An owner counts as alive through the death year and dead only from the following year. For
    ''' example, OwnerDeathYear 2040 gives True for 2040 and False for 2041. An item with no
    ''' recorded owner death is always alive.
    ''' </summary>
    Public Function OwnerAlive(ByVal CurrentYear As Integer, ByVal theObject As PlanItem) As Boolean

        With theObject
            If .OwnerDied AndAlso .OwnerDeathYear < CurrentYear Then
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Moves a surplus into the destination account through CollectPayins and reports success only
    ''' when the amount paid in is above zero. If OwnerAlive says the destination's owner is dead,
    ''' nothing is paid and an error is raised once per destination through TransferError. The
    ''' caller then keeps the surplus in the year's balance.
    ''' </summary>
    Private Function PayoutTheExcess(ByVal TransCode As Integer, ByVal CurrentYear As Integer,
ByVal Surplus As Decimal, ByVal DestObject As PlanItem) As Boolean
        Dim AmountSaved As Decimal
        Dim PayinAmount As Decimal
        Dim PayoutMessage As String
        Dim PayoutOccurred As Boolean
        AmountSaved = 0.0
        If Not OwnerAlive(CurrentYear, DestObject) Then
            PayoutMessage = "Owner of " & DestObject.Title & " died, can't pay surplus payout amount to this account."
            PayoutOccurred = False
            If Not DestObject.TransferError Then
                DestObject.TransferError = True
                PayoutMessage &= " Your plan results are in error."
                UserErrorMsg(CurrentYear, PayoutMessage, DestObject, CalculationCancelled)
            End If
        Else
            PayinAmount = CollectPayins(TransCode, CurrentYear, DestObject, Surplus, AmountSaved)

            If PayinAmount > 0 Then
                PayoutOccurred = True
            End If
        End If
        Return PayoutOccurred
    End Function

    ''' <summary>
    ''' Sums the gross current payment of every pension owned by a spouse, always leaving Social
    ''' Security out of the total. ExcludeSocialSecurity only decides whether Social Security rows
    ''' appear in the decision-rules withdrawal accounting. When that accounting is collected, each
    ''' pension with a payment adds a blank row and three rows (income, tax and net) and adds its
    ''' net payment to DecisionRules.TotalIncomeAmount. Returning Nothing from a Decimal function
    ''' gives 0.
    ''' </summary>
    Public Function CollectPensionIncomeAccountingData(ByVal CurrentYear As Integer, Optional ByVal ExcludeSocialSecurity As Boolean = False) As Decimal
        Dim PensionColl As PlanItem = Pensions
        Dim SSTitle As String = "Social Security"
        Dim PensionTotal As Decimal = 0
        Dim thisPerson As PlanItem
        Dim thisPension As PlanItem
        Dim PensionPersonDetails As OwnerDetails
        Dim PensionPerson As String
        Dim PensionSortedTitle As String
        Dim PensionIncomes As PensionIncome
        Dim sourceList As ArrayList

        If Persons Is Nothing Then Return Nothing

        For Each thisPerson In Persons.theCollection
            If thisPerson.IsASpouse Then
                For Each thisPension In PensionColl.theCollection
                    PensionPersonDetails = ReturnOwnerDetailObject(thisPension, True)
                    ' Pensions whose owner cannot be resolved are skipped.
                    If PensionPersonDetails.OwnerNotFound Then Continue For

                    If thisPension.ObjectType = "pension" AndAlso PensionPersonDetails.OwnerPersonName = thisPerson.Title Then
                        PensionSortedTitle = thisPension.Title
                        If thisPension.SocialSecurityBenefit Then
                            If ExcludeSocialSecurity Then
                                Continue For
                            Else
                                PensionPerson = SSTitle
                            End If
                        ElseIf thisPension.OtherIncome Then
                            PensionPerson = "Other"
                        Else
                            PensionPerson = "Pension"
                        End If

                        ' The same pension values feed both the accounting rows and the total, so
                        ' the rows and the sum stay consistent for a given year.
                        PensionIncomes = GetPensionAndIncomeValues(CurrentYear, thisPension, False)

                        If RunningDecisionRules AndAlso DecisionRules.CollectingWithdrawalAccounting _
                        AndAlso PensionIncomes.CurrentPayment > 0 Then
                            sourceList = DecisionRules.WorkingWithdrawalAccounting
                            sourceList.Add(New WithdrawalAccountingRowData("", ""))
                            sourceList.Add(New WithdrawalAccountingRowData("First Year " & PensionPerson & " Income From " &
                                PensionSortedTitle, FormatDollars(PensionIncomes.CurrentPayment, "###,###,###,##0")))
                            sourceList.Add(New WithdrawalAccountingRowData("Tax Paid For " & PensionPerson & " Income From " &
                                PensionSortedTitle, FormatDollars(PensionIncomes.TaxPayment, "###,###,###,##0")))
                            sourceList.Add(New WithdrawalAccountingRowData("Net Expenses Payout From " & PensionPerson & " Income From " &
                                PensionSortedTitle, FormatDollars(PensionIncomes.NetPayment, "###,###,###,##0")))
                            sourceList = Nothing
                            DecisionRules.TotalIncomeAmount += PensionIncomes.NetPayment
                        End If

                        ' Other income and ordinary pensions count toward the total; Social
                        ' Security never does, even when its rows were written above.
                        If PensionPerson <> SSTitle Then
                            PensionTotal += PensionIncomes.CurrentPayment
                        End If
                    End If
                Next
            End If
        Next

        Return PensionTotal
    End Function

    ''' <summary>
    ''' For each spouse, adds the net payment of every pension they own, Social Security included;
    ''' other item types add nothing. Returns 0 when Persons is Nothing.
    ''' </summary>
    Public Function GetTaxAdjustedIncome(ByVal CurrentYear As Integer) As Decimal
        Dim ReturnValue As Decimal
        Dim thisPerson As PlanItem

        ReturnValue = 0
        If Persons Is Nothing Then Return ReturnValue
        For Each thisPerson In Persons.theCollection
            If thisPerson.IsASpouse Then

                ReturnValue += GetTaxAdjustedIncomeOfPerson(CurrentYear, thisPerson.Title)
            End If
        Next
        Return ReturnValue
    End Function

    Private Function GetTaxAdjustedIncomeOfPerson(ByVal CurrentYear As Integer, ByVal PersonName As String) As Decimal
        Dim ReturnValue As Decimal
        ReturnValue = 0

        ReturnValue += GetTaxAdjustedIncomeOfPersonObjects(
        CurrentYear, Pensions, PersonName)

        Return ReturnValue
    End Function
    Private Function GetTaxAdjustedIncomeOfPersonObjects(ByVal CurrentYear As Integer,
            ByVal Coll1 As PlanItem, ByVal PersonName As String) As Decimal

        Dim thisObject As PlanItem
        Dim thisOwner As OwnerDetails
        Dim ReturnValue As Decimal
        Dim PI As PensionIncome

        ReturnValue = 0

        For Each thisObject In Coll1.theCollection
            With thisObject
                thisOwner = ReturnOwnerDetailObject(thisObject, True)
                If thisOwner.OwnerNotFound Then Continue For

                ' The owner is matched by the resolved person name, not by the raw Owner field.
                If .ObjectType = "pension" AndAlso thisOwner.OwnerPersonName = PersonName Then
                    PI = GetPensionAndIncomeValues(CurrentYear, thisObject, False)
                    ReturnValue += PI.NetPayment
                End If
            End With
        Next
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Sums the year-starting balances of spouse-owned items that can fund payouts, across
    ''' annuities, accounts, insurances and IRAs. Negative balances count as zero; for example,
    ''' balances of 120,000 and -5,000 add up to 120,000.
    ''' </summary>
    Public Function GetPortfolioValueOfPlan(ByVal CurrentYear As Integer) As Decimal
        Dim ReturnValue As Decimal
        Dim thisPerson As PlanItem

        ReturnValue = 0
        If Persons Is Nothing Then Return ReturnValue
        For Each thisPerson In Persons.theCollection
            If thisPerson.IsASpouse Then

                ReturnValue += GetTotalValueOfPerson(CurrentYear, thisPerson.Title)
            End If
        Next
        Return ReturnValue
    End Function

    Private Function GetTotalValueOfPerson(ByVal CurrentYear As Integer, ByVal PersonName As String) As Decimal
        Dim ReturnValue As Decimal
        ReturnValue = 0
        ReturnValue += GetTotalValueOfPersonObjects(
        CurrentYear, Annuities, PersonName)
        ReturnValue += GetTotalValueOfPersonObjects(
        CurrentYear, Accounts, PersonName)
        ReturnValue += GetTotalValueOfPersonObjects(
        CurrentYear, Insurances, PersonName)
        ReturnValue += GetTotalValueOfPersonObjects(
        CurrentYear, IRAs, PersonName)
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Skips fixed annuities and annuitized variable annuities, irrevocable trust accounts, and
    ''' items whose beneficial owner is not a payout source. It also skips items owned by an
    ''' irrevocable trust or an unresolved owner, and ordinary accounts without unrestricted plan
    ''' withdrawals. Among annuities, only a variable annuity with no annuitized benefit is counted.
    ''' </summary>
    Private Function GetTotalValueOfPersonObjects(ByVal CurrentYear As Integer,
        ByVal Coll1 As PlanItem, ByVal PersonName As String) As Decimal

        Dim thisObject As PlanItem
        Dim PersonDetail As OwnerDetails
        Dim ReturnValue As Decimal
        Dim AccountValue As Decimal
        Dim thisAccount As PlanItem

        For Each thisObject In Coll1.theCollection
            thisAccount = thisObject

            With thisAccount
                If thisAccount.ObjectType = "annuity" _
                      AndAlso (Not thisAccount.VariableAnnuity _
                      OrElse thisAccount.AnnuitizedSingleLifeBenefitAmount > 0) Then

                    Continue For
                End If

                If thisAccount.ObjectType = "account" AndAlso thisAccount.IrrevocableTrust Then
                    'handled in IrrevocableTrustDistribution
                    Continue For
                End If
                ' An empty beneficial owner is filled in with the owner, and the change stays on
                ' the item after this call.
                If thisAccount.CurrentBeneficialOwner = "" Then
                    thisAccount.CurrentBeneficialOwner = thisAccount.Owner
                End If
                If Not TestForPersonIsSourceOfPayoutFunds(
                  thisAccount.CurrentBeneficialOwner) Then
                    Continue For
                End If

                PersonDetail = ReturnOwnerDetailObject(thisObject, True)
                If Not PersonDetail.OwnerNotFound AndAlso
                   Not PersonDetail.OwnerIsIrrevocableTrust Then
                    If PersonDetail.OwnerPersonName = PersonName Then
                        If thisAccount.ObjectType = "account" AndAlso Not thisAccount.WithdrawalsForPlanPayoutAreUnrestricted Then
                            Continue For
                        End If

                        AccountValue = thisAccount.YearsStartingBalance
                        If AccountValue < 0 Then
                            AccountValue = 0.0
                        End If

                        ReturnValue += AccountValue
                    End If
                End If

            End With
        Next
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Sums net worth over spouses. A spouse who died in the last plan year is still valued, at
    ''' LastPlanYear, when a later year is asked for. Otherwise only spouses not flagged Dead count;
    ''' TestForPersonDeath sets Dead only from the year after the death year, so a spouse dying in
    ''' the current year is included.
    ''' </summary>
    Public Function GetNetWorthOfPlan(ByVal CurrentYear As Integer) As Decimal
        Dim PersonNetWorth As Decimal
        Dim ReturnValue As Decimal
        Dim thisPerson As PlanItem

        ReturnValue = 0

        If Persons Is Nothing Then
            Return ReturnValue
        End If
        For Each thisPerson In Persons.theCollection
            If thisPerson.IsASpouse And
                thisPerson.DeathYear = LastPlanYear And
                CurrentYear > LastPlanYear Then

                PersonNetWorth = GetNetWorthOfPerson(LastPlanYear, thisPerson.Title)
                ReturnValue += PersonNetWorth
            ElseIf thisPerson.IsASpouse And Not thisPerson.Dead Then

                PersonNetWorth = GetNetWorthOfPerson(CurrentYear, thisPerson.Title)
                ReturnValue += PersonNetWorth
            End If
        Next
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Adds the person's share of annuities, accounts, insurances and IRAs and traces each
    ''' subtotal. CurrentYear is used only for the trace. EstateValueAtDeath changes how jointly
    ''' owned items are shared.
    ''' </summary>
    Public Function GetNetWorthOfPerson(ByVal CurrentYear As Integer, ByVal PersonName As String, Optional ByVal EstateValueAtDeath As Boolean = False) As Decimal
        Dim PersonValue As Decimal
        Dim ReturnValue As Decimal
        ReturnValue = 0
        PersonValue = GetNetWorthOfPersonObjects(
        Annuities, PersonName, EstateValueAtDeath)
        ReturnValue += PersonValue
        Trace(CurrentYear, "------------- Net worth of " & PersonName & "'s annuities = " & PersonValue)
        PersonValue = GetNetWorthOfPersonObjects(
        Accounts, PersonName, EstateValueAtDeath)
        ReturnValue += PersonValue
        Trace(CurrentYear, "------------- Net worth of " & PersonName & "'s accounts = " & PersonValue)
        PersonValue = GetNetWorthOfPersonObjects(
        Insurances, PersonName, EstateValueAtDeath)
        ReturnValue += PersonValue
        Trace(CurrentYear, "------------- Net worth of " & PersonName & "'s insurances = " & PersonValue)
        PersonValue = GetNetWorthOfPersonObjects(
        IRAs, PersonName, EstateValueAtDeath)
        ReturnValue += PersonValue
        Trace(CurrentYear, "------------- Net worth of " & PersonName & "'s IRAs/401(k)s = " & PersonValue)
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Values each item at its running year-end figure: starting balance plus income plus receipts,
    ''' minus tax payments, transfers and net payout. Fixed or annuitized annuities, pensions, and
    ''' accounts that are irrevocable trusts or terminating joint trusts are skipped. Solely owned
    ''' items, and items whose joint owner is dead, count in full for the owner.
    ''' </summary>
    Private Function GetNetWorthOfPersonObjects(ByVal Coll1 As PlanItem, ByVal PersonName As String, ByVal EstateValueAtDeath As Boolean) As Decimal

        Dim thisObject As PlanItem
        Dim thisOwner As OwnerDetails
        Dim ReturnValue As Decimal
        Dim thisAccount As PlanItem
        Dim thisAccountValue As Decimal
        Dim HasJointOwner As Boolean
        Dim TwoPersonJointOwnership As Boolean

        For Each thisObject In Coll1.theCollection
            thisAccount = thisObject
            With thisAccount
                If thisAccount.ObjectType = "annuity" _
                AndAlso (Not thisAccount.VariableAnnuity _
                OrElse thisAccount.AnnuitizedSingleLifeBenefitAmount > 0) Then

                    Continue For
                End If

                If thisAccount.ObjectType = "pension" Then
                    Continue For
                Else
                    thisOwner = ReturnOwnerDetailObject(thisObject, True)

                    If Not (thisAccount.ObjectType = "account" AndAlso _
                       (thisAccount.IrrevocableTrust OrElse thisAccount.JointTrustTerminating)) Then

                        thisAccountValue = .YearsStartingBalance + .YearsIncome + .YearsReceipts - _
                        .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

                        If Not (thisOwner.OwnerNotFound OrElse thisOwner.OwnerIsIrrevocableTrust) Then
                            If thisOwner.OwnerPersonName = PersonName Then
                            'this code will check for joint owner dead and 
                            HasJointOwner = (thisOwner.JointOwnerExists AndAlso _
                       Not thisOwner.JointOwnerDead)
                            ' A joint item with both owners living splits in half; for example,
                            ' 200,000 gives 100,000 to each. In estate mode, neither living joint
                            ' owner's half is counted. Once the owner has died, the surviving
                            ' joint owner gets the full 200,000 in either mode.
                            If HasJointOwner Then
                                'we want to determine if this is an estate value, then
                                'we want to prorate the amount
                                'mark check joint account here for other joint account owner
                                If EstateValueAtDeath Then
                                Else
                                    'this will always be joint, be sure
                                    ReturnValue += thisAccountValue / 2
                                End If
                            Else
                                ReturnValue += thisAccountValue
                            End If
                        End If
                    End If

                    If thisOwner.JointOwnerExists AndAlso Not thisOwner.OwnerIsIrrevocableTrust Then
                        TwoPersonJointOwnership = thisOwner.JointOwnerPersonName = PersonName AndAlso Not thisOwner.OwnerDead

                        If TwoPersonJointOwnership Then
                            If EstateValueAtDeath Then
                                'mark not joint account here for other joint acct owner
                            Else
                                ReturnValue += thisAccountValue / 2
                            End If
                        ElseIf thisOwner.JointOwnerPersonName = PersonName AndAlso thisOwner.OwnerDead Then
                            ReturnValue += thisAccountValue
                        Else

                        End If
                    End If
                End If
                End If
            End With
        Next
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Traces each person's total year-end balance of traditional IRAs (not Roth IRA, Roth 401(k)
    ''' or 457) and, when positive, their cost basis. It runs only in plain runs with tracing on,
    ''' and only for the traced year. Persons with no such IRA get no line.
    ''' </summary>
    Public Sub TraceYearEndIraCostBasisAndBalanceAmounts(ByVal CurrentYear As Integer)
        Dim IraAmount As Decimal
        Dim TraOccurred As Boolean

        If TraceOff Then Exit Sub
        If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then Exit Sub
        If Not CurrentYear = TraceYear Then Exit Sub
        Dim CostBasis As Decimal
        For Each Iraowner As PlanItem In Persons.theCollection
            With Iraowner
                TraOccurred = False
                CostBasis = .CurrentIraCostBasis
                IraAmount = 0.0
                For Each theObject As PlanItem In IRAs.theCollection
                    If .Title = theObject.Owner AndAlso
       Not theObject.RothIRA AndAlso Not theObject.Roth401kPlan AndAlso Not theObject.Normal457Plan Then
                        TraOccurred = True
                        IraAmount += theObject.YearsEndingBalance
                    End If
                Next
                If TraOccurred Then
                    Trace(CurrentYear, .Title & ", Years Ending Traditional+Rollover IRA Balance = " & FormatDollars(IraAmount, "###,###,###,##0"))
                    If CostBasis > 0 Then
                        Trace(CurrentYear, .Title & ", Years Ending Traditional+Rollover IRA Cost Basis = " & FormatDollars(CostBasis, "###,###,###,##0"))
                    End If
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Keeps each person's after-tax IRA cost basis and basis-to-balance ratio over their
    ''' traditional IRAs, excluding Roth IRAs, Roth 401(k)s and 457 plans. With no caller, every
    ''' person is reset from starting values. With a caller, only its owner changes: Amount 0
    ''' recomputes the ratio from current running balances, a positive after-tax Amount adds to the
    ''' basis, and a negative Amount on a traditional IRA lowers the basis in proportion. A positive
    ''' Amount not flagged AfterTax changes nothing. No result is ever assigned, so the function
    ''' returns 0.
    ''' </summary>
    Public Function SetCurrentIraCostBasisAndBalanceAmounts(ByVal CurrentYear As Integer,
        Optional ByVal Amount As Decimal = 0,
        Optional ByVal CallerObject As PlanItem = Nothing,
        Optional ByVal AfterTax As Boolean = False) As Decimal
        Dim IraOwner As PlanItem
        Dim Iras As PlanItem

        If CallerObject Is Nothing Then
            For Each IraOwner In Persons.theCollection
                With IraOwner
                    .CurrentIraCostBasis = 0
                    .CurrentIraBalance = 0
                    For Each theObject As PlanItem In objectRoutines.IRAs.theCollection
                        If .Title = theObject.Owner AndAlso
                           Not theObject.RothIRA AndAlso Not theObject.Roth401kPlan AndAlso Not theObject.Normal457Plan Then
                            .CurrentIraCostBasis += theObject.CostBasis
                            .CurrentIraBalance += theObject.StartingValue
                        End If
                    Next
                    ' The ratio is basis divided by balance, capped at 1; for example, 20,000 /
                    ' 100,000 = 0.2. With a zero balance the ratio is left as it was.
                    If .CurrentIraBalance > 0 Then
                        .CurrentIraCostBasisToBalanceRatio = .CurrentIraCostBasis / .CurrentIraBalance
                        If .CurrentIraCostBasisToBalanceRatio > 1 Then
                            .CurrentIraCostBasisToBalanceRatio = 1
                        End If
                    End If
                End With
            Next
        Else
            With CallerObject
                Dim Owner As String = .Owner
                For Each IraOwner In Persons.theCollection
                    Iras = IraOwner
                    If Iras.Title = CallerObject.Owner Then
                        ' A zero basis forces the ratio to zero without summing balances.
                        If Amount = 0 Then
                            If Iras.CurrentIraCostBasis = 0 Then
                                Iras.CurrentIraCostBasisToBalanceRatio = 0
                            Else
                                Iras.CurrentIraBalance = 0
                                For Each t As PlanItem In objectRoutines.IRAs.theCollection
                                    'exclude other taxable IRAs, 457s, and 401(k)s from balance
                                    If Iras.Title = t.Owner _
                                     AndAlso Not t.RothIRA AndAlso Not t.Roth401kPlan AndAlso Not t.Normal457Plan Then
                                        ' The running balance uses the same year-end formula as
                                        ' the net-worth calculation, so it reflects money already
                                        ' moved this year.
                                        Iras.CurrentIraBalance += (t.YearsStartingBalance + t.YearsIncome + t.YearsReceipts -
                                         t.YearsTaxPayments - t.YearsTransfers - t.YearsNetPayout)
                                    End If
                                Next
                                If Iras.CurrentIraBalance > 0 Then
                                    Iras.CurrentIraCostBasisToBalanceRatio = Iras.CurrentIraCostBasis / Iras.CurrentIraBalance
                                    If Iras.CurrentIraCostBasisToBalanceRatio > 1 Then
                                        Iras.CurrentIraCostBasisToBalanceRatio = 1
                                    End If
                                Else
                                    Iras.CurrentIraCostBasisToBalanceRatio = 0
                                End If
                            End If
                        ElseIf Amount > 0 AndAlso AfterTax Then
                            Iras.CurrentIraCostBasis += Amount
                            Trace(CurrentYear, CallerObject.Owner & ", All IRAs: " &
                                  "Adjusted Cost Basis = " & FormatDollars(Iras.CurrentIraCostBasis, "###,###,###,##0"))
                        ElseIf Amount < 0 AndAlso
                         Iras.CurrentIraCostBasis > 0 AndAlso
                         Not .RothIRA AndAlso Not .Roth401kPlan AndAlso Not .Normal457Plan Then
                            'exclude other taxable IRAs, 457s, and 401(k)s from balance
                            Iras.CurrentIraBalance = 0
                            For Each t As PlanItem In objectRoutines.IRAs.theCollection
                                If Iras.Title = t.Owner _
                                 AndAlso Not t.RothIRA AndAlso Not t.Roth401kPlan AndAlso Not t.Normal457Plan Then
                                    Iras.CurrentIraBalance += t.YearsStartingBalance + t.YearsIncome + t.YearsReceipts -
                                     t.YearsTaxPayments - t.YearsTransfers - t.YearsNetPayout
                                End If
                            Next
                            ' A withdrawal lowers the basis by the amount times the ratio already
                            ' held, rounded to whole dollars. For example, a 20,000 basis at ratio
                            ' 0.2 less a 10,000 withdrawal leaves 18,000. Withdrawing more than
                            ' the combined running balance wipes out the basis, and a basis at or
                            ' below zero also clears the ratio. The ratio itself is not recomputed
                            ' here.
                            If Math.Abs(Amount) > Iras.CurrentIraBalance Then
                                Iras.CurrentIraCostBasis = 0
                            ElseIf Iras.CurrentIraBalance > 0 Then
                                Iras.CurrentIraCostBasis =
                            Math.Round(Iras.CurrentIraCostBasis - Math.Abs(Amount) * Iras.CurrentIraCostBasisToBalanceRatio, 0)

                            End If
                            If Iras.CurrentIraCostBasis <= 0 Then
                                Iras.CurrentIraCostBasis = 0
                                Iras.CurrentIraCostBasisToBalanceRatio = 0
                            End If
                            Trace(CurrentYear, CallerObject.Owner & ", All IRAs: " &
                                  "Adjusted Cost Basis = " & FormatDollars(Iras.CurrentIraCostBasis, "###,###,###,##0"))
                        End If
                        Exit For
                    End If
                Next
            End With
        End If
    End Function

    ''' <summary>
    ''' Writes the estate summary for each spouse whose death year was last year, so death benefits
    ''' paid in the year after the death are already in the figures. DoTheCalculations calls it
    ''' after the death-benefit and nondeficient passes each year, and once more after the loop.
    ''' </summary>
    Private Sub LogPersonDeathBequests(ByVal CurrentYear As Integer)
        'to get total inheritance at death on year later, we need the totals of death benefits accounted for after they are finally paid
        'the spousal inheritance has already been determined by the amount left when the principal has died
        'this works because when these death benefits are paid in the year preceding death, they are also summed in inheritance
        'the issue though is showing the total inheritance after the non spousal beneficiaries passed on
        'the amounts for later gifting are summed in inheritance and recorded plus the taxes based upon their withdrawals
        Dim PersonObject As PlanItem = Persons
        For Each Person As PlanItem In PersonObject.theCollection
            If Person.IsASpouse Then
                If Person.DeathYear = CurrentYear - 1 Then
                    CalculateInheritance(CurrentYear, Person)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' With a person, summarizes that person's nonspousal bequests and adds them to the overall
    ''' totals. With no person, turns the overall totals into grand totals, the final report lines
    ''' and the pie-chart values. In both cases the yearly insurance and beneficiary figures are
    ''' zeroed at the end, ready for the next death.
    ''' </summary>
    Public Sub CalculateInheritance(ByVal CurrentYear As Integer, Optional ByVal PersonObject As PlanItem = Nothing)
        Dim TaxableEstateAmount As Decimal
        Dim IraTaxableEstateAmount As Decimal
        Dim BeneficiaryYearlyInheritance As Decimal
        Dim PersonName As String
        Dim TotalAllGiftsMinusInsuranceAfterTaxes As Decimal
        Dim NonSpousalEstateValueRemaining As Decimal

        BeneficiaryYearlyInheritance = 0

        Dim YearlyNonSpousalGiftsAndTaxesPaid As Decimal
        Dim YearlyNonSpousalGiftTaxesPaid As Decimal
        Dim YearlyNonSpousalInsurance2001TaxActTaxes As Decimal
        Dim YearlyNonSpousalInsurance2001TaxActGifts As Decimal

        If PersonObject IsNot Nothing Then
            With PersonObject
                PersonName = .Title
                PlanResults.LogEstateEntry(CurrentYear, -1, "Summary Of Estate's NonSpousal Bequests At The Death Of " & PersonName)
                ' The estate remaining is the net worth in estate mode less the IRA value
                ' remaining, which is taxed separately. The IRA is subtracted only when it does
                ' not exceed the net worth, so this step cannot push the estate part below zero.
                NonSpousalEstateValueRemaining = GetNetWorthOfPerson(CurrentYear, PersonName, True)
                If .IraValueRemaining > 0 AndAlso NonSpousalEstateValueRemaining >= .IraValueRemaining Then

                    NonSpousalEstateValueRemaining -= .IraValueRemaining

                End If

                ' GetEstateTax's result is used as the tax owed. The IRA's estate tax is figured
                ' on its value net of pending income tax.
                TaxableEstateAmount = GetEstateTax(CurrentYear, NonSpousalEstateValueRemaining)

                If .IraValueRemaining > 0 Then
                    IraTaxableEstateAmount =
             GetEstateTax(CurrentYear, .IraValueRemaining - .IraTaxAmountPending)
                End If

                YearlyNonSpousalGiftsAndTaxesPaid = .CumulativeGiftBequests
                YearlyNonSpousalGiftTaxesPaid = .CumulativeGiftTaxPaid
                YearlyNonSpousalInsurance2001TaxActGifts = .CumulativeInsurancePremiumPaymentGifts
                YearlyNonSpousalInsurance2001TaxActTaxes = .CumulativeInsurancePremiumPaymentGiftTaxPaid
                ' Net gifts are gifts less gift tax, minus the net of gifts spent on insurance
                ' premiums. For example, (100,000 - 20,000) - (30,000 - 5,000) = 55,000.
                TotalAllGiftsMinusInsuranceAfterTaxes =
                    (YearlyNonSpousalGiftsAndTaxesPaid - YearlyNonSpousalGiftTaxesPaid) -
                    (YearlyNonSpousalInsurance2001TaxActGifts - YearlyNonSpousalInsurance2001TaxActTaxes)

                ' Available amount is before any tax. Withdrawal tax has no normal-account term,
                ' and only net payouts feed the inheritance below.
                YearlyBeneficiaryAvailableAmount =
             .xTotalIraBeneficiaryAvailableAmount +
             .xTotalCapGainBeneficiaryAvailableAmount +
             .xTotalDeferredBeneficiaryAvailableAmount +
             .xTotalNormalBeneficiaryAvailableAmount

                YearlyBeneficiaryEstateTaxes =
             .TotalIraBeneficiaryEstateTax +
             .xTotalCapGainBeneficiaryEstateTax +
             .xTotalDeferredBeneficiaryEstateTax +
             .xTotalNormalBeneficiaryEstateTax

                YearlyBeneficiaryWithdrawalTaxes =
                        .TotalIraBeneficiaryWithdrawalTax +
                        .xTotalCapGainBeneficiaryWithdrawalTax +
                        .xTotalDeferredBeneficiaryWithdrawalTax

                YearlyBeneficiaryNetPayoutAmount =
                .TotalIraBeneficiaryNetDistribution +
                .xTotalCapGainBeneficiaryNetDistribution +
                .xTotalDeferredBeneficiaryNetDistribution +
                .xTotalNormalBeneficiaryNetDistribution

                ' Inheritance is net beneficiary payouts plus net gifts, plus the estate remaining
                ' after its tax, plus the IRA remaining after income and estate tax. For example,
                ' an estate of 500,000 with 50,000 tax and an IRA of 200,000 with 40,000 pending
                ' income tax and 16,000 estate tax, with no payouts or gifts, gives 450,000 +
                ' 144,000 = 594,000.
                BeneficiaryYearlyInheritance += YearlyBeneficiaryNetPayoutAmount
                'gifts
                BeneficiaryYearlyInheritance += TotalAllGiftsMinusInsuranceAfterTaxes
                BeneficiaryYearlyInheritance += NonSpousalEstateValueRemaining - TaxableEstateAmount
                BeneficiaryYearlyInheritance += .IraValueRemaining - .IraTaxAmountPending - IraTaxableEstateAmount

                ' IRA lines appear only when IRA value remains, and each tax line only when that
                ' tax is positive.
                If .IraValueRemaining > 0 Then

                    PlanResults.LogEstateEntry(CurrentYear, .IraValueRemaining, "Total amount remaining in IRA assets")
                    If .IraTaxAmountPending > 0 Then _
                     PlanResults.LogEstateEntry(CurrentYear, .IraTaxAmountPending, "Total income taxes due on pending withdrawals from remaining IRA assets")
                    If IraTaxableEstateAmount > 0 Then _
                 PlanResults.LogEstateEntry(CurrentYear, IraTaxableEstateAmount, "Total estate taxes due on pending distribution from remaining IRA assets")
                    If .IraTaxAmountPending > 0 OrElse IraTaxableEstateAmount > 0 Then _
                     PlanResults.LogEstateEntry(CurrentYear, .IraValueRemaining - .IraTaxAmountPending - IraTaxableEstateAmount,
                      "Net pending benefit to heirs from remaining IRA assets")

                End If

                If NonSpousalEstateValueRemaining > 0 Then

                    PlanResults.LogEstateEntry(CurrentYear, NonSpousalEstateValueRemaining, "Total of estate assets remaining in accounts")
                    If TaxableEstateAmount > 0 Then
                        PlanResults.LogEstateEntry(CurrentYear, TaxableEstateAmount, "Total estate taxes due on remaining assets")
                        PlanResults.LogEstateEntry(CurrentYear, NonSpousalEstateValueRemaining - TaxableEstateAmount,
                                    "Net pending benefit to heirs from assets remaining in accounts")

                    End If

                End If

                If YearlyBeneficiaryNetPayoutAmount > 0 Then
                    PlanResults.LogEstateEntry(CurrentYear, YearlyBeneficiaryNetPayoutAmount,
                                     "Net estate assets distributed to nonspousal beneficiaries")
                    If YearlyBeneficiaryEstateTaxes > 0 Then
                        PlanResults.LogEstateEntry(CurrentYear, YearlyBeneficiaryEstateTaxes, "Estate taxes paid on the assets distributed")
                    End If

                End If
                If TotalAllGiftsMinusInsuranceAfterTaxes > 0 Then
                    PlanResults.LogEstateEntry(CurrentYear, TotalAllGiftsMinusInsuranceAfterTaxes, "Total of lifetime gifts to recipients, after taxes paid")
                    PlanResults.LogEstateEntry(CurrentYear, YearlyNonSpousalGiftTaxesPaid - YearlyNonSpousalInsurance2001TaxActTaxes, "Total of lifetime taxes paid for gifts to recipients")
                End If

                ' The total line is written only when payouts or gifts make the inheritance differ
                ' from the two remaining amounts alone; in the example above no total line
                ' appears.
                If (NonSpousalEstateValueRemaining - TaxableEstateAmount) +
                (.IraValueRemaining - .IraTaxAmountPending - IraTaxableEstateAmount) <> BeneficiaryYearlyInheritance Then
                    If YearlyNonSpousalInsurance2001TaxActGifts = 0 Then
                        PlanResults.LogEstateEntry(CurrentYear, BeneficiaryYearlyInheritance, "Total distributions after taxes, including to trusts and lifetime gifts")
                    Else
                        PlanResults.LogEstateEntry(CurrentYear, BeneficiaryYearlyInheritance, "Total distributions after taxes, including to trusts and lifetime gifts, excluding insurance premiums")
                    End If
                End If
                If YearlyNonSpousalInsurance2001TaxActGifts > 0 Then
                    PlanResults.LogEstateEntry(CurrentYear, YearlyNonSpousalInsurance2001TaxActGifts,
                                    "Amount of lifetime gifts paid for insurance premiums including taxes")
                End If

            ' Insurance payouts gathered for this death are logged under this person and zeroed at
            ' the end of the call.
            If TotalAfterTaxInsurancePayouts > 0 Then
                PlanResults.LogEstateEntry(CurrentYear, TotalAfterTaxInsurancePayouts,
                           "Total payments to non-spousal beneficiaries from insurances")
                If TotalInsurancePayoutTaxes > 0 Then
                    PlanResults.LogEstateEntry(CurrentYear, TotalInsurancePayoutTaxes,
                               "Taxes paid for payments to non-spousal beneficiaries from insurances")
                End If
            End If


            ' A blank entry separates this person's summary from whatever follows in the estate
            ' log.
            PlanResults.LogEstateEntry(CurrentYear, -1, "")


                ' Each death adds its figures to the overall totals. The person's IRA figures are
                ' then zeroed so a later pass cannot count them again.
                OverAllEstateBeneficiaryAvailableAmount += YearlyBeneficiaryAvailableAmount
                OverallEstateBeneficiaryNetPayoutAmounts += YearlyBeneficiaryNetPayoutAmount
                OverallEstateBeneficiaryWithdrawalTaxes += YearlyBeneficiaryWithdrawalTaxes
                OverallEstateBeneficiaryEstateTaxes += YearlyBeneficiaryEstateTaxes
                OverAllEstateValueRemaining += NonSpousalEstateValueRemaining
                OverAllTaxAmountPending += TaxableEstateAmount
                OverAllLifeTimeGifts += YearlyNonSpousalGiftsAndTaxesPaid
                OverAllGiftTaxAmountPaid += YearlyNonSpousalGiftTaxesPaid
                OverAllInsurancePremiumPaymentGifts += YearlyNonSpousalInsurance2001TaxActGifts
                OverAllInsurancePremiumPaymentGiftTaxPaid += YearlyNonSpousalInsurance2001TaxActTaxes
                OverAllNetGiftsToRecipientsAfterTaxes += TotalAllGiftsMinusInsuranceAfterTaxes
                OverAllIraValueRemaining += .IraValueRemaining
                OverAllIraTaxAmountPending += .IraTaxAmountPending
                OverAllIraEstateTaxAmountPending += IraTaxableEstateAmount
                OverAllCumulativeInheritance += BeneficiaryYearlyInheritance
                OverAllAfterTaxInsurancePayouts += TotalAfterTaxInsurancePayouts
                OverAllTaxPaymentsForInsurancePayouts += TotalInsurancePayoutTaxes

                .IraValueRemaining = 0
                .IraTaxAmountPending = 0
            End With
        Else
            'Only code beyond this point will be seeen in the final pass as the 
            'first pass, the personobject is not nothing, and only one person
            'who dies first is registered here.

            GrandTotalGiftsToRecipients =
              (OverAllLifeTimeGifts - OverAllGiftTaxAmountPaid) -
              (OverAllInsurancePremiumPaymentGifts - OverAllInsurancePremiumPaymentGiftTaxPaid)

            ' The grand tax total adds pending estate tax, pending IRA income and estate taxes,
            ' gift taxes, taxes on beneficiary distributions, and taxes on insurance payouts. The
            ' net-gift figure just above uses the same formula as the per-person net gifts.
            GrandTotalTaxAmount =
                OverAllTaxAmountPending +
                OverAllIraTaxAmountPending +
                OverAllIraEstateTaxAmountPending +
                OverAllGiftTaxAmountPaid +
                OverallEstateBeneficiaryWithdrawalTaxes +
                OverallEstateBeneficiaryEstateTaxes +
                OverAllTaxPaymentsForInsurancePayouts

            ' Trust gain is final value minus basis, and the non-gift value adds the start value
            ' to that gain.
            GrandTotalIrrevocableTrustGain =
             OverAllIrrevocableTrustFinalValue - OverAllIrrevocableTrustBasis
            GrandTotalIrrevocableTrustNonGiftValue =
             OverAllIrrevocableTrustStartValue + GrandTotalIrrevocableTrustGain

            PlanResults.LogEstateEntry(CurrentYear, -1, "Summary Of Overall Estate's NonSpousal Bequests At End Of The Plan")
            If OverAllEstateValueRemaining > 0 Then
                PlanResults.LogEstateEntry(CurrentYear, OverAllEstateValueRemaining, "Estate assets remaining in undistributed accounts")
                PlanResults.LogEstateEntry(CurrentYear, OverAllTaxAmountPending, "Total taxes due on undistributed estate assets")
                PlanResults.LogEstateEntry(CurrentYear, OverAllEstateValueRemaining - OverAllTaxAmountPending, "Net estate balance from undistributed estate assets after taxes")
            End If

            If OverAllEstateBeneficiaryAvailableAmount > 0 Then
                PlanResults.LogEstateEntry(CurrentYear, OverAllEstateBeneficiaryAvailableAmount, "Total estate assets earmarked for heirs and trusts, before any taxes")
                PlanResults.LogEstateEntry(CurrentYear, OverallEstateBeneficiaryWithdrawalTaxes, "Income taxes paid on assets liquidated for bequests")
                PlanResults.LogEstateEntry(CurrentYear, OverallEstateBeneficiaryEstateTaxes, "Estate taxes paid on assets distributed for bequests")
                PlanResults.LogEstateEntry(CurrentYear, OverallEstateBeneficiaryNetPayoutAmounts, "Net estate assets distributed to heirs and trusts, after taxes")
            End If

            If GrandTotalGiftsToRecipients > 0 Then
                PlanResults.LogEstateEntry(CurrentYear, GrandTotalGiftsToRecipients, "Net lifetime gifts to recipients, after taxes")
                PlanResults.LogEstateEntry(CurrentYear, OverAllGiftTaxAmountPaid - OverAllInsurancePremiumPaymentGiftTaxPaid, "Lifetime taxes paid for gifts to recipients")
            End If

            ' A Decimal used as a condition is true when it is nonzero, so these lines appear
            ' whenever any after-tax insurance payout was recorded.
            If OverAllAfterTaxInsurancePayouts Then
                PlanResults.LogEstateEntry(CurrentYear, OverAllInsurancePremiumPaymentGifts,
                               "Lifetime gift payments for insurance premiums, including taxes")
                PlanResults.LogEstateEntry(CurrentYear, OverAllAfterTaxInsurancePayouts, "Payments to heirs from insurance benefits, after taxes")
            End If

            If OverAllIraValueRemaining > 0 Then

                PlanResults.LogEstateEntry(CurrentYear, OverAllIraValueRemaining, "IRA assets left undistributed in accounts")
                If OverAllIraTaxAmountPending > 0 Then _
             PlanResults.LogEstateEntry(CurrentYear, OverAllIraTaxAmountPending, "Income taxes pending on withdrawal of remaining IRA assets")
                If OverAllIraEstateTaxAmountPending > 0 Then _
             PlanResults.LogEstateEntry(CurrentYear, OverAllIraEstateTaxAmountPending, "Estate taxes pending on bequest of remaining IRA assets")
                PlanResults.LogEstateEntry(CurrentYear, OverAllIraValueRemaining - OverAllIraTaxAmountPending - OverAllIraEstateTaxAmountPending,
                             "Net pending benefit to heirs from the remaining IRA assets")

            End If


            If OverAllIrrevocableTrustFinalValue > 0 Then

                PlanResults.LogEstateEntry(CurrentYear, OverAllIrrevocableTrustFinalValue,
                                     "Final value of assets in irrevocable trusts - includes initial funding, earnings, plus any gifts")
            End If

            ' The grand total to heirs is cumulative inheritance plus trust non-gift value plus
            ' after-tax insurance payouts, the same sum used for the net-estate pie slice.
            PlanResults.LogEstateEntry(CurrentYear, OverAllCumulativeInheritance + GrandTotalIrrevocableTrustNonGiftValue + OverAllAfterTaxInsurancePayouts,
                         "Grand total of benefits (due or paid) to heirs, after taxes, including trusts, gifts and life insurance benefits")
            PlanResults.LogEstateEntry(CurrentYear, GrandTotalTaxAmount,
                                 "Grand total of gift taxes, estate taxes, and income taxes (due or paid)")
            PlanResults.LogEstateEntry(0, -1, "  ----IMPORTANT NOTE----")
            PlanResults.LogEstateEntry(0, -2, "These calculations are for federal gift and estate taxes only")
            PlanResults.LogEstateEntry(0, -2, "The federal tax calculations assume zero offset for state estate taxes")
            PlanResults.LogEstateEntry(0, -2, "Any additional effect of your state's estate tax is not included")

            ' The estate-tax slice gathers withdrawal and estate taxes on distributions plus every
            ' pending estate and IRA tax. The gift-tax and premium-gift slices separate out the
            ' insurance premium part.
            PieChartNetEstateAmount = OverAllCumulativeInheritance + GrandTotalIrrevocableTrustNonGiftValue +
                          OverAllAfterTaxInsurancePayouts
            PieChartEstateTaxAmount = OverallEstateBeneficiaryWithdrawalTaxes + OverallEstateBeneficiaryEstateTaxes +
                          OverAllTaxAmountPending
            PieChartEstateTaxAmount += (OverAllIraTaxAmountPending + OverAllIraEstateTaxAmountPending)
            PieChartNetGiftAmount = GrandTotalGiftsToRecipients
            PieChartGiftTaxAmount = OverAllGiftTaxAmountPaid - OverAllInsurancePremiumPaymentGiftTaxPaid
            PieChartInsurancePremiumGifts = OverAllInsurancePremiumPaymentGifts - OverAllInsurancePremiumPaymentGiftTaxPaid
            PieChartInsurancePremiumsGiftTax = OverAllInsurancePremiumPaymentGiftTaxPaid
            PieChartInsurancePayout = OverAllAfterTaxInsurancePayouts
            PieChartIrrevocableTrustGain = GrandTotalIrrevocableTrustNonGiftValue

        End If

        ' The yearly figures reset in both modes, so the next death's summary starts from zero.
        TotalAfterTaxInsurancePayouts = 0
        TotalInsurancePayoutTaxes = 0
        YearlyBeneficiaryAvailableAmount = 0
        YearlyBeneficiaryNetPayoutAmount = 0
        YearlyBeneficiaryWithdrawalTaxes = 0
        YearlyBeneficiaryEstateTaxes = 0

    End Sub

    ''' <summary>
    ''' Applies one transaction type to every plan item in a fixed order: insurances, pensions,
    ''' IRAs, accounts, then annuities. The balance and target are passed ByRef down to each item,
    ''' so an amount a pension adds is visible to IRA withdrawals later in the same call. The tax
    ''' act switches are set for the year first, and a cancellation stops before the next
    ''' collection.
    ''' </summary>
    Public Sub DoAllAccountsTransaction(ByVal TransCode As Integer, ByVal CurrentYear As Integer,
       Optional ByRef CurrentPayOutBalance As Decimal = 0, Optional ByRef CurrentPayOutTarget As Decimal = 0)
        'executes each account in the system for each cycle

        SetTaxAct2001Switch(CurrentYear, True)
        SetTaxAct2003Switch(CurrentYear, True)

        ' Outside the development environment, a runtime error in one collection's pass skips to
        ' the next statement, so later collections still run.
        If Not InDevEnv() Then
            On Error Resume Next
        End If

        Dim BO As PlanItem = Insurances
        DoTopLevelCollAllAccounts(BO,
                                 TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
        If CalculationCancelled Then Exit Sub

        BO = Pensions
        DoTopLevelCollAllAccounts(BO, TransCode,
                                        CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
        If CalculationCancelled Then Exit Sub


        BO = IRAs
        DoTopLevelCollAllAccountsForOldest1st(BO, TransCode,
            CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
        If CalculationCancelled Then Exit Sub

        ' The IRA cost-basis trace follows the IRA pass, so it reports the balances just shown.
        If TransCode = TransType.ShowYearEndValues Then
            TraceYearEndIraCostBasisAndBalanceAmounts(CurrentYear)
        End If

        BO = Accounts
        DoTopLevelCollAllAccountsForOldest1st(BO,
          TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
        If CalculationCancelled Then Exit Sub

        BO = Annuities
        DoTopLevelCollAllAccounts(BO,
                                 TransCode, CurrentYear, CurrentPayOutBalance,
                                 CurrentPayOutTarget)
        If CalculationCancelled Then Exit Sub
    End Sub

    ''' <summary>
    ''' Makes two passes so items owned or jointly owned by the oldest spouse are processed before
    ''' all others. The two conditions are complementary, so each item is processed exactly once,
    ''' and collection order is kept within each pass.
    ''' </summary>
    Private Sub DoTopLevelCollAllAccountsForOldest1st(ByRef Coll As PlanItem, ByVal TransCode As Integer,
       ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal)
        If Coll Is Nothing Then Exit Sub

        For Each ThisDataItem As PlanItem In Coll.theCollection
            If ThisDataItem.Owner = OldestSpouse OrElse ThisDataItem.JointOwner = OldestSpouse Then
                DoOneAccountTransaction(ThisDataItem, TransCode,
                   CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, 0, False)
            End If
            If CalculationCancelled Then Exit Sub
        Next

        For Each ThisDataItem As PlanItem In Coll.theCollection
            If Not ThisDataItem.Owner = OldestSpouse AndAlso Not ThisDataItem.JointOwner = OldestSpouse Then
                DoOneAccountTransaction(ThisDataItem, TransCode,
                   CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, 0, False)
            End If
            If CalculationCancelled Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Processes each item in collection order and sums the amounts DoOneAccountTransaction
    ''' returns. A cancellation exits without assigning a result, so the function then returns 0.
    ''' DoAllAccountsTransaction does not use the total.
    ''' </summary>
    Friend Function DoTopLevelCollAllAccounts(ByRef Coll As PlanItem, ByVal TransCode As Integer,
ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal) As Decimal
        Dim TotalAmount As Decimal = 0.0
        Dim ThisDataItem As PlanItem
        If Coll Is Nothing Then Return TotalAmount

        For Each ThisDataItem In Coll.theCollection
            TotalAmount += DoOneAccountTransaction(ThisDataItem,
                 TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, 0, False)
            If CalculationCancelled Then
                Exit Function
            End If

        Next
        Return TotalAmount
    End Function


End Module
