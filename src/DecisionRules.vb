''' <summary>
''' Runs a Monte Carlo search for a first-year retirement payout under withdrawal decision rules,
''' recording payout and portfolio values per trial and per year, divided by compounded inflation.
''' The code needs its calls in this order: InitilizeDecisionRulesSimulations once, then for each
''' run StartDecisionRulesSimulationRun, for each trial StartDecisionRulesTrial, and for each year
''' StartDecisionRulesYear, ApplyDecisionRulesToGetThisYearPayOutTarget and EndDecisionRulesYear,
''' followed by EndDecisionRulesTrial and EndDecisionRulesSimulationRun. Each run fills the Working
''' collections. A run judged worth keeping has those copied into the published collections by
''' UpdateDictionary and UpdateArrayList. Between runs TestSimulationResults moves
''' OurCurrentPayOutTarget by a fixed step and may retune the rule thresholds, all through
''' module-level state that every method shares.
''' </summary>
Module DecisionRules

    Private SP500Mean As Decimal = 0.0962D
    Private SP500StdDev As Decimal = 0.195D
    ''' <summary>
    ''' When True, InitilizeDecisionRulesSimulations sets up the trace and
    ''' FinalizeDecisionRulesSimulations closes it; it is forced to True whenever InDevEnv reports
    ''' True.
    ''' </summary>
    Public DRTrace As Boolean = False

    ''' <summary>
    ''' When True, yearly values are recorded in nominal dollars in the per-trial dictionaries, and
    ''' GetDecisionRulesROI returns the account's fixed ROI instead of a randomized one.
    ''' </summary>
    Public CloneCalculate As Boolean = False
    ''' <summary>
    ''' Holds four of the five profile constants; CustomProfile is not listed. PlanPayoutProfile is
    ''' Private, but its text is still reachable through this Public array.
    ''' </summary>
    Public DecisionRulesProfileNames As String() = _
                                        {UniformProfile, ProgressiveProfile, AggressiveProfile, PlanPayoutProfile}
    Public TheDecisionRulesProfile As String 'The profile we are using
    Public Const UniformProfile As String = " Uniform - Steady Payout"
    Public Const ProgressiveProfile As String = " Progressive - Increasing Payout"
    Public Const AggressiveProfile As String = " Aggressive - Decreasing Payout"
    Private Const PlanPayoutProfile As String = " Plan's Specified Payout Value"
    Public Const CustomProfile As String = " Custom Profile"

    ''' <summary>
    ''' Rule thresholds as fractions, e.g. Exceeds 0.2 means the proposed rate is 20% above the
    ''' initial rate. A negative Exceeds or Fall makes that rule fire every year, which is why the
    ''' accounting rows print "Always" for them.
    ''' </summary>
    Public TheDecisionRulesSuccessRate, DecisionRulesExceeds, DecisionRulesCut, DecisionRulesFall, DecisionRulesRaise As Decimal
    ''' <summary>
    ''' Each flag gates one rule in ApplyDecisionRulesToGetThisYearPayOutTarget: Preservation the
    ''' cut, Prosperity the raise, Freezing the payout freeze.
    ''' </summary>
    Public PreservationEnabled, ProsperityEnabled, FreezingEnabled As Boolean
    Public DecisionRulesSimulationRunLimit As Integer = 150
    Public SimulationDataExists As Boolean

    ''' <summary>
    ''' Loads the CustomProfile settings into the plan item. CustomProfile falls into the Case Else
    ''' branch of GetWithdrawalParameters, so these are the default values. It then marks the item
    ''' as initialized.
    ''' </summary>
    Public Sub InitializeDecisionRulesParameters(ByVal Parameters As PlanItem)
        Dim DRInfo As WithdrawalParameters = GetWithdrawalParameters(CustomProfile)
        Parameters.DecisionRulesProfile = CustomProfile
        Parameters.DecisionRulesSuccessRate = DRInfo.DecisionRulesSuccessRate
        Parameters.DecisionRulesExceeds = DRInfo.DecisionRulesExceeds
        Parameters.DecisionRulesCut = DRInfo.DecisionRulesCut
        Parameters.DecisionRulesFall = DRInfo.DecisionRulesFall
        Parameters.DecisionRulesRaise = DRInfo.DecisionRulesRaise
        Parameters.PreservationEnabled = DRInfo.PreservationEnabled
        Parameters.ProsperityEnabled = DRInfo.ProsperityEnabled
        Parameters.FreezingEnabled = DRInfo.FreezingEnabled
        Parameters.DecisionRulesInitialized = True

    End Sub

    ''' <summary>
    ''' Only Progressive and Aggressive get their own values. Uniform, Custom, the plan payout
    ''' profile and any unknown string all get the Case Else defaults. Progressive lowers Fall to
    ''' 0.05 and raises Raise to 0.2, so the prosperity raise fires sooner and is larger. Aggressive
    ''' lowers Exceeds to 0.05, so the preservation cut fires sooner.
    ''' </summary>
    Public Function GetWithdrawalParameters(ByVal Profile As String) As WithdrawalParameters
        Dim ReturnValue As New WithdrawalParameters

        Select Case Profile
            Case ProgressiveProfile
                ReturnValue.DecisionRulesSuccessRate = 0.99
                ReturnValue.DecisionRulesExceeds = 0.2
                ReturnValue.DecisionRulesCut = 0.1
                ReturnValue.DecisionRulesFall = 0.05
                ReturnValue.DecisionRulesRaise = 0.2
                ReturnValue.PreservationEnabled = True
                ReturnValue.ProsperityEnabled = True
                ReturnValue.FreezingEnabled = True
            Case AggressiveProfile
                ReturnValue.DecisionRulesSuccessRate = 0.99
                ReturnValue.DecisionRulesExceeds = 0.05
                ReturnValue.DecisionRulesCut = 0.1
                ReturnValue.DecisionRulesFall = 0.1
                ReturnValue.DecisionRulesRaise = 0.1
                ReturnValue.PreservationEnabled = True
                ReturnValue.ProsperityEnabled = True
                ReturnValue.FreezingEnabled = True
            Case Else
                ReturnValue.DecisionRulesSuccessRate = 0.99 'Default
                ReturnValue.DecisionRulesExceeds = 0.2
                ReturnValue.DecisionRulesCut = 0.1
                ReturnValue.DecisionRulesFall = 0.1
                ReturnValue.DecisionRulesRaise = 0.1
                ReturnValue.PreservationEnabled = True
                ReturnValue.ProsperityEnabled = True
                ReturnValue.FreezingEnabled = True

        End Select

        Return ReturnValue
    End Function


    ''' <summary>
    ''' Every member is a distinct power of two, so TestSimulationResults can add members into one
    ''' Integer like an Or and test each one with And.
    ''' </summary>
    Private Enum Action
        increaseExceeds = 1
        decreaseExceeds = 2
        increaseCut = 4
        decreaseCut = 8
        increaseFall = 16
        decreaseFall = 32
        increaseRaise = 64
        decreaseRaise = 128
        startFreeze = 256
        stopFreeze = 512
        increasePayout = 1024
        decreasePayout = 2048
    End Enum
    ''' <summary>
    ''' Shows where the median final-year payout falls against the expense target in
    ''' TestSimulationResults. Flat means within plus or minus 10%; Downward means below that band
    ''' and Upward means above it.
    ''' </summary>
    Private Enum Slope
        Flat = 1
        Upward = 2
        Downward = 3
    End Enum

    ''' <summary>
    ''' Keep means EndDecisionRulesSimulationRun copies the working collections into the published
    ''' ones. Stop means it returns True so the search ends. The two choices are independent.
    ''' </summary>
    Private Enum SimulationResult
        KeepRunAgain = 1
        DiscardRunAgain = 2
        KeepStop = 3
        DiscardStop = 4
    End Enum

#Region "DecisionRulesArrays"
    ''' <summary>
    ''' Keyed by zero-based trial index; each list holds one value per plan year of that trial.
    ''' PortfolioDictionary has the same layout. These published copies change only when a run is
    ''' kept.
    ''' </summary>
    Public PayOutDictionary As Dictionary(Of Integer, ArrayList)
    Public PortfolioDictionary As Dictionary(Of Integer, ArrayList)
    Public WithdrawalAccounting As ArrayList

    ''' <summary>
    ''' Filled by EndDecisionRulesYear during the current run and replaced with new instances in
    ''' StartDecisionRulesSimulationRun.
    ''' </summary>
    Private WorkingPayOutDictionary As Dictionary(Of Integer, ArrayList)
    Private WorkingPortfolioDictionary As Dictionary(Of Integer, ArrayList)
    Public WorkingWithdrawalAccounting As ArrayList

    ''' <summary>
    ''' Keyed by calendar year; each list holds that year's deflated value from every trial, so a
    ''' median across trials can be taken per year.
    ''' </summary>
    Public AggressivePayOutDictionary, _
            UniformPayOutDictionary, _
            ProgressivePayOutDictionary, _
            CustomPayOutDictionary As Dictionary(Of Integer, ArrayList)

    ''' <summary>
    ''' One entry per year from PlanPayoutStartYear to LastPlanYear, holding the median across
    ''' trials, or -1 where a year has no data.
    ''' </summary>
    Public AggressiveMedianPayOutPV, _
            UniformMedianPayOutPV, _
            ProgressiveMedianPayOutPV, _
            CustomMedianPayOutPV As ArrayList

    ''' <summary>
    ''' The sum of the per-year median payouts for the profile, taken from the matching Working
    ''' total when a run is kept.
    ''' </summary>
    Public TotalAggressiveMedianPayOutPV, _
            TotalUniformMedianPayOutPV, _
            TotalProgressiveMedianPayOutPV, _
            TotalCustomMedianPayOutPV As Decimal

    Public AggressivePortfolioDictionary, _
            UniformPortfolioDictionary, _
            ProgressivePortfolioDictionary, _
            CustomPortfolioDictionary As Dictionary(Of Integer, ArrayList)

    Public AggressiveMedianPortfolioPV, _
            UniformMedianPortfolioPV, _
            ProgressiveMedianPortfolioPV, _
            CustomMedianPortfolioPV As ArrayList
#End Region

#Region "Working Arrays"
    ''' <summary>
    ''' Working counterparts of the published per-profile collections.
    ''' LoadWorkingArraysForMedianValues fills the median arrays and totals only for the active
    ''' profile; the PlanPayout profile shares the Uniform set.
    ''' </summary>
    Public WorkingAggressivePortfolioDictionary, _
            WorkingUniformPortfolioDictionary, _
            WorkingProgressivePortfolioDictionary, _
            WorkingCustomPortfolioDictionary As Dictionary(Of Integer, ArrayList)

    Public WorkingAggressiveMedianPortfolioPV, _
            WorkingUniformMedianPortfolioPV, _
            WorkingProgressiveMedianPortfolioPV, _
            WorkingCustomMedianPortfolioPV As ArrayList

    Public WorkingAggressivePayOutDictionary, _
            WorkingUniformPayOutDictionary, _
            WorkingProgressivePayOutDictionary, _
            WorkingCustomPayOutDictionary As Dictionary(Of Integer, ArrayList)

    Public WorkingAggressiveMedianPayOutPV, _
            WorkingUniformMedianPayOutPV, _
            WorkingProgressiveMedianPayOutPV, _
            WorkingCustomMedianPayOutPV As ArrayList

    Public WorkingTotalAggressiveMedianPayOutPV, _
            WorkingTotalUniformMedianPayOutPV, _
            WorkingTotalProgressiveMedianPayOutPV, _
            WorkingTotalCustomMedianPayOutPV As Decimal
#End Region


#Region "Simulation declarations"
    ''' <summary>
    ''' One-based count of trials started in the current run; EndDecisionRulesYear subtracts one to
    ''' get the dictionary key.
    ''' </summary>
    Public DecisionRulesTrialCount As Integer

    Private DecisionRulesSuccessfulTrialCount As Integer
    ''' <summary>
    ''' Year set by FlagDecisionRulesStepChange. In that year GetWithdrawalRate resets the initial
    ''' rate, as a change in costs also does.
    ''' </summary>
    Private StepChangeByExpenseChangeYear As Integer
    Public ZeroCount As Integer

    ''' <summary>
    ''' Success rate the run could still reach if every remaining trial succeeds; set in
    ''' EndDecisionRulesTrial.
    ''' </summary>
    Private BestPossibleSuccessRate As Decimal

    ''' <summary>
    ''' Used only by TestSimulationResults to shift the expense target: the percentage as a
    ''' multiplier when positive, the amount as an addend when nonzero.
    ''' </summary>
    Public AggregateExpenseChangePercentageAtPlanEnd As Decimal
    Public AggregateExpenseChangeAmountAtPlanEnd As Decimal

    Public SimulationRunCount As Integer

    ''' <summary>
    ''' Run number of the last run whose data was copied to the published collections.
    ''' </summary>
    Public LastGoodSimulationRunCount As Integer
    Private NumberOfSimulationTrials As Integer


    ''' <summary>
    ''' Product of (1 + ThisYearCola) for every year after PlanPayoutStartYear; reset to 1 each
    ''' trial. Recorded values are divided by it to express them in first-year dollars.
    ''' </summary>
    Private CompoundedInflationRate, StaticCola As Decimal
    ''' <summary>
    ''' Rule firings in the current trial; EndDecisionRulesTrial keeps the largest of each in the
    ''' Max fields for the run.
    ''' </summary>
    Private NumberOfCuts, NumberOfRaises, NumberOfFreezes As Integer
    Public AdjustedFirstPayOutTarget As Decimal
    Private LastYearTaxAdjustedIncome As Decimal
    ''' <summary>
    ''' Both start each trial at OurCurrentPayOutTarget. ThisYearPayOutTarget is replaced every year
    ''' by ApplyDecisionRulesToGetThisYearPayOutTarget and is what EndDecisionRulesYear records.
    ''' </summary>
    Private FirstYearPayOutTarget, ThisYearPayOutTarget As Decimal
    ''' <summary>
    ''' Costs seen when the initial rate was last set. StartDecisionRulesTrial resets it to 0, so
    ''' the first call with nonzero costs resets the rate.
    ''' </summary>
    Private TheTotalCosts As Decimal
    ''' <summary>
    ''' Set once the portfolio reaches zero or less in any year and kept for the rest of the trial,
    ''' so every later year records a portfolio of 0.
    ''' </summary>
    Private PortfolioValueTrialFailed As Boolean
    ''' <summary>
    ''' One deflated final-year payout per trial in the current run; sorted in
    ''' EndDecisionRulesSimulationRun to take its median.
    ''' </summary>
    Private TrialEndPayout As ArrayList

#Region "Public Variables"
    ''' <summary>
    ''' True only between the first StartDecisionRulesTrial of a run, which writes the accounting
    ''' header, and the following EndDecisionRulesYear, so only that first year's rows are
    ''' collected.
    ''' </summary>
    Public CollectingWithdrawalAccounting As Boolean
    Public TotalWithdrawalAmount, TotalIncomeAmount As Decimal
#End Region

    ''' <summary>
    ''' DecisionRulesIWR is the baseline rate that the preservation and prosperity tests divide by.
    ''' It is set at trial start and reset by GetWithdrawalRate when costs change or in a flagged
    ''' step-change year.
    ''' </summary>
    Private DecisionRulesIWR, LastDecisionRulesIWR, YearStartPortfolioValue, LastYearStartPortfolioValue As Decimal
    ''' <summary>
    ''' Portfolio plus tax-adjusted income from the previous year; the freeze rule fires only when
    ''' this year's value is below it.
    ''' </summary>
    Private LastPortfolioAdjustedValue, LastWithdrawalRatio As Decimal

    ''' <summary>
    ''' Set by EndDecisionRulesTrial once the best reachable success rate drops below the required
    ''' rate, and cleared only at the next run start.
    ''' </summary>
    Private FailedSimulationRun As Boolean


    ''' <summary>
    ''' On the first run it comes from TestSimulationResults or the rounded start target. It is the
    ''' tested target of the last kept run, or 0 after a discarded one, and is returned by
    ''' GetFinalPayOutTarget.
    ''' </summary>
    Private LastGoodPayoutTarget As Decimal
    Private DecisionRulesPVfinal, DecisionRulesPVtotal, DecisionRulesPVtotalMax As Decimal

    ''' <summary>
    ''' Largest per-trial counts of cuts, raises and freezes in the current run, shown in the
    ''' accounting rows of a kept run.
    ''' </summary>
    Private NumberOfCutsMax As Integer
    Private NumberOfRaisesMax As Integer
    Private NumberOfFreezesMax As Integer
#End Region

    ''' <summary>
    ''' Lets callers stop running trials early once the required success rate is already out of
    ''' reach.
    ''' </summary>
    Public Function IsFailedSimulationRun() As Boolean
        Return FailedSimulationRun
    End Function

    'WithdrawalAmount functions
    Private OurCurrentPayOutTarget As Decimal

    ''' <summary>
    ''' Must run before any run starts: it sets the starting payout target and the trial count that
    ''' EndDecisionRulesTrial divides by, so SimulationTrials must be positive. It also replaces the
    ''' published collections, which otherwise persist across runs.
    ''' </summary>
    Public Sub InitilizeDecisionRulesSimulations( _
                ByVal SimulationTrials As Integer)

        If InDevEnv() Then
            DRTrace = True
        End If

        ' Trace indices of -1 and a year of 0 are written before InitializeTrace opens the trace.
        If DRTrace Then
            TraceDRSimulation = -1
            TraceDRTrial = -1
            TraceDRYear = 0
            InitializeTrace()
        End If


        StaticCola = Parameters.CostOfLivingAdjustment
        AdjustedFirstPayOutTarget = GetPlanYearlyBuyingPower(Parameters.PlanPayoutStartYear)
        OurCurrentPayOutTarget = AdjustedFirstPayOutTarget
        ' Rounds down to whole thousands, e.g. 43,750 gives Int(43.75) * 1000 = 43,000.
        LastGoodPayoutTarget = Int(OurCurrentPayOutTarget / 1000) * 1000
        NumberOfSimulationTrials = SimulationTrials

        SimulationRunCount = 0
        LastGoodSimulationRunCount = 0

        SimulationDataExists = False

        ' These published collections are recreated only here, so they keep the last kept run's
        ' data until the next initialization.
        PayOutDictionary = New Dictionary(Of Integer, ArrayList)
        PortfolioDictionary = New Dictionary(Of Integer, ArrayList)
        WithdrawalAccounting = New ArrayList

        AggressivePortfolioDictionary = New Dictionary(Of Integer, ArrayList)
        UniformPortfolioDictionary = New Dictionary(Of Integer, ArrayList)
        ProgressivePortfolioDictionary = New Dictionary(Of Integer, ArrayList)
        CustomPortfolioDictionary = New Dictionary(Of Integer, ArrayList)

        AggressivePayOutDictionary = New Dictionary(Of Integer, ArrayList)
        UniformPayOutDictionary = New Dictionary(Of Integer, ArrayList)
        ProgressivePayOutDictionary = New Dictionary(Of Integer, ArrayList)
        CustomPayOutDictionary = New Dictionary(Of Integer, ArrayList)

        AggressiveMedianPayOutPV = New ArrayList
        UniformMedianPayOutPV = New ArrayList
        ProgressiveMedianPayOutPV = New ArrayList
        CustomMedianPayOutPV = New ArrayList

        AggressiveMedianPortfolioPV = New ArrayList
        ProgressiveMedianPortfolioPV = New ArrayList
        UniformMedianPortfolioPV = New ArrayList
        CustomMedianPortfolioPV = New ArrayList
        TotalAggressiveMedianPayOutPV = 0
        TotalUniformMedianPayOutPV = 0
        TotalProgressiveMedianPayOutPV = 0
        TotalCustomMedianPayOutPV = 0

        If TestMCDR2 Then
            Debug.Print("InitilizeDecisionRulesSimulations - OurCurrentPayOutTarget=" + OurCurrentPayOutTarget.ToString)
        End If

    End Sub


    ''' <summary>
    ''' Resets the per-run counters and gives every Working collection a new instance. New
    ''' instances, not cleared lists, matter: the published collections from a kept run share the
    ''' old ArrayList objects.
    ''' </summary>
    Public Sub StartDecisionRulesSimulationRun()

        TrialEndPayout = New ArrayList

        DecisionRulesTrialCount = 0

        DecisionRulesSuccessfulTrialCount = 0
        FailedSimulationRun = False

        DecisionRulesPVfinal = 0
        DecisionRulesPVtotal = 0
        DecisionRulesPVtotalMax = 0
        NumberOfCutsMax = 0
        NumberOfRaisesMax = 0
        NumberOfFreezesMax = 0

        ' The run count is raised before any trial, so the first run is numbered 1, which
        ' TestSimulationResults relies on to reset its Static state.
        SimulationRunCount += 1

        WorkingPayOutDictionary = New Dictionary(Of Integer, ArrayList)
        WorkingPortfolioDictionary = New Dictionary(Of Integer, ArrayList)
        WorkingWithdrawalAccounting = New ArrayList

        WorkingAggressivePortfolioDictionary = New Dictionary(Of Integer, ArrayList)
        WorkingUniformPortfolioDictionary = New Dictionary(Of Integer, ArrayList)
        WorkingProgressivePortfolioDictionary = New Dictionary(Of Integer, ArrayList)
        WorkingCustomPortfolioDictionary = New Dictionary(Of Integer, ArrayList)

        WorkingAggressivePayOutDictionary = New Dictionary(Of Integer, ArrayList)
        WorkingUniformPayOutDictionary = New Dictionary(Of Integer, ArrayList)
        WorkingProgressivePayOutDictionary = New Dictionary(Of Integer, ArrayList)
        WorkingCustomPayOutDictionary = New Dictionary(Of Integer, ArrayList)

        WorkingAggressiveMedianPayOutPV = New ArrayList
        WorkingUniformMedianPayOutPV = New ArrayList
        WorkingProgressiveMedianPayOutPV = New ArrayList
        WorkingCustomMedianPayOutPV = New ArrayList

        WorkingAggressiveMedianPortfolioPV = New ArrayList
        WorkingUniformMedianPortfolioPV = New ArrayList
        WorkingProgressiveMedianPortfolioPV = New ArrayList
        WorkingCustomMedianPortfolioPV = New ArrayList

        WorkingTotalAggressiveMedianPayOutPV = 0
        WorkingTotalUniformMedianPayOutPV = 0
        WorkingTotalProgressiveMedianPayOutPV = 0
        WorkingTotalCustomMedianPayOutPV = 0

        If TestMCDR2 Then
            Debug.Print( _
                "StartSimulationRun " + SimulationRunCount.ToString + _
                ", OurCurrentPayOutTarget=" + FormatDollars(OurCurrentPayOutTarget.ToString, "###,###,###,##0") _
                + " ==========================================================================")
        End If

        ZeroCount = 0
    End Sub


    ''' <summary>
    ''' Resets per-trial state and sets the baseline rate from the current target. The portfolio
    ''' plus tax-adjusted income taken here is the first reference value for the freeze rule.
    ''' </summary>
    Public Sub StartDecisionRulesTrial(ByVal CurrentYear As Integer)

        TheTotalCosts = 0

        FirstYearPayOutTarget = OurCurrentPayOutTarget
        ThisYearPayOutTarget = OurCurrentPayOutTarget
        CompoundedInflationRate = 1
        DecisionRulesTrialCount += 1

        NumberOfCuts = 0
        NumberOfRaises = 0
        NumberOfFreezes = 0
        StepChangeByExpenseChangeYear = 0
        PortfolioValueTrialFailed = False
        ' The portfolio value is kept for the first-year accounting rows written in
        ' EndDecisionRulesYear.
        YearStartPortfolioValue = GetPortfolioValueOfPlan(CurrentYear)

        LastPortfolioAdjustedValue = YearStartPortfolioValue + GetTaxAdjustedIncome(CurrentYear)

        DecisionRulesIWR = GetWithdrawalRate(CurrentYear, OurCurrentPayOutTarget)
        ' The rate is left at 0 here, as when nothing is withdrawn. The preservation and
        ' prosperity tests divide by it, so they are left out while it is 0.
        If DecisionRulesIWR = 0 Then
            If InDevEnv() Then
                MyMsgBox(CurrentYear.ToString + " StartDecisionRulesTrial: DecisionRulesIWR = 0", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
            DecisionRulesIWR = 0
        End If
        ' LastWithdrawalRatio starts each trial equal to the baseline rate.
        LastWithdrawalRatio = DecisionRulesIWR

        If TestMCDR2 Then
            Debug.Print(vbCrLf)
        End If

        If TestMCDR2 Then
            Debug.Print("Start Trial: year=" + CurrentYear.ToString + " Portfolio=" + YearStartPortfolioValue.ToString + _
                " PayOutTarget=" + OurCurrentPayOutTarget.ToString)
        End If

        ' The working accounting list is empty only at the first trial of a run, so the header and
        ' pension rows are written once per run.
        With WorkingWithdrawalAccounting
            If .Count = 0 Then
                CollectingWithdrawalAccounting = True
                TotalWithdrawalAmount = 0
                .Add(New WithdrawalAccountingRowData("For Your Retirement Starting In Year " + CurrentYear.ToString + ", This Is The Year " + CurrentYear.ToString + " Withdrawal Accounting Information", "Amount"))
                TotalIncomeAmount = 0
                CollectPensionIncomeAccountingData(CurrentYear, False)
            End If
        End With
        If WorkingWithdrawalAccounting.Count > 1000 Then
            Dim KK As Integer = 0
        End If
    End Sub

    ''' <summary>
    ''' Inflation is compounded only for years after PlanPayoutStartYear. With 3% each year, the
    ''' factor is 1.03 in the second year and 1.0609 in the third.
    ''' </summary>
    Public Sub StartDecisionRulesYear(ByVal CurrentYear As Integer)
        If SimulationRunCount = 11 Then
            SimulationRunCount = SimulationRunCount
        End If

        If CurrentYear > Parameters.PlanPayoutStartYear Then
            CompoundedInflationRate *= 1 + ThisYearCola
        End If
    End Sub

    ''' <summary>
    ''' Records this year's payout target and portfolio value into the per-trial dictionaries and
    ''' the active profile's per-year dictionaries. It needs StartDecisionRulesTrial to have raised
    ''' the trial count first.
    ''' </summary>
    Public Sub EndDecisionRulesYear(ByVal CurrentYear As Integer)
        ' Zero-based key matching the first trial, whose count is 1.
        Dim TrialIndex As Integer = DecisionRulesTrialCount - 1
        Dim ThePortfolioValueForThisYear As Decimal = GetPortfolioValueOfPlan(CurrentYear)

        ' Closes the first-year accounting block started in StartDecisionRulesTrial and clears the
        ' flag so later years add nothing.
        If CollectingWithdrawalAccounting Then
            With WorkingWithdrawalAccounting
                .Add(New WithdrawalAccountingRowData("", ""))
                .Add(New WithdrawalAccountingRowData("First Year's Total Portfolio Withdrawal", FormatDollars(TotalWithdrawalAmount, "###,###,###,##0")))
                .Add(New WithdrawalAccountingRowData("First Year's Beginning Portfolio Value", FormatDollars(YearStartPortfolioValue, "###,###,###,##0")))
                .Add(New WithdrawalAccountingRowData("First Year's Ending Portfolio Value", FormatDollars(ThePortfolioValueForThisYear, "###,###,###,##0")))
                .Add(New WithdrawalAccountingRowData("First Year's Portfolio Withdrawal Percentage", FormatPercent(Math.Round(DecisionRulesIWR, 3))))
                .Add(New WithdrawalAccountingRowData("", ""))

                CollectingWithdrawalAccounting = False
            End With
        End If

        If WorkingWithdrawalAccounting.Count > 1000 Then
            Dim KK As Integer = 0
        End If

        If CurrentYear = 2038 Then
            CurrentYear = CurrentYear
        End If

        ' A zero or negative value marks the trial as failed for every later year, not just this
        ' one.
        If ThePortfolioValueForThisYear <= 0 Then
            PortfolioValueTrialFailed = True
        End If

        ' Adds a trial's list on its first year; each later year appends one value. With
        ' CloneCalculate off, a 50,000 payout in a year with factor 1.0609 is stored as about
        ' 47,130.
        With WorkingPayOutDictionary
            If Not .ContainsKey(TrialIndex) Then
                .Add(TrialIndex, New ArrayList)
            End If

            If CloneCalculate Then
                .Item(TrialIndex).Add(ThisYearPayOutTarget)
            Else
                .Item(TrialIndex).Add(ThisYearPayOutTarget / CompoundedInflationRate)
            End If
        End With

        With WorkingPortfolioDictionary
            If Not .ContainsKey(TrialIndex) Then
                .Add(TrialIndex, New ArrayList)
            End If

            ' After a failure the per-trial portfolio list gets 0 for the year, while the per-year
            ' profile dictionary below still gets the deflated actual value.
            If PortfolioValueTrialFailed Then
                .Item(TrialIndex).Add(CDec(0.0))
            Else
                If CloneCalculate Then
                    .Item(TrialIndex).Add(ThePortfolioValueForThisYear)
                Else
                    .Item(TrialIndex).Add(ThePortfolioValueForThisYear / CompoundedInflationRate)
                End If
            End If
        End With

        Dim TheYear As Integer = CurrentYear
        ' These locals share names with the module-level PortfolioDictionary and PayOutDictionary
        ' and hide them in this method; only the Working per-profile dictionaries are written
        ' here.
        Dim PortfolioDictionary As Dictionary(Of Integer, ArrayList) = Nothing
        Dim PayOutDictionary As Dictionary(Of Integer, ArrayList) = Nothing

        ' The plan payout profile shares the Uniform dictionaries. A profile string matching no
        ' case leaves both locals Nothing, and the With blocks below would then throw.
        Select Case TheDecisionRulesProfile
            Case PlanPayoutProfile
                PortfolioDictionary = WorkingUniformPortfolioDictionary
                PayOutDictionary = WorkingUniformPayOutDictionary
            Case UniformProfile
                PortfolioDictionary = WorkingUniformPortfolioDictionary
                PayOutDictionary = WorkingUniformPayOutDictionary

            Case ProgressiveProfile
                PortfolioDictionary = WorkingProgressivePortfolioDictionary
                PayOutDictionary = WorkingProgressivePayOutDictionary

            Case AggressiveProfile
                PortfolioDictionary = WorkingAggressivePortfolioDictionary
                PayOutDictionary = WorkingAggressivePayOutDictionary

            Case CustomProfile
                PortfolioDictionary = WorkingCustomPortfolioDictionary
                PayOutDictionary = WorkingCustomPayOutDictionary

        End Select
        ' Keyed by calendar year, with one entry per trial; these values are always deflated,
        ' whatever CloneCalculate is set to.
        With PortfolioDictionary
            If Not .ContainsKey(TheYear) Then
                .Add(TheYear, New ArrayList)
            End If
            .Item(TheYear).Add(ThePortfolioValueForThisYear / CompoundedInflationRate)
        End With

        With PayOutDictionary
            If Not .ContainsKey(TheYear) Then
                .Add(TheYear, New ArrayList)
            End If
            .Item(TheYear).Add(ThisYearPayOutTarget / CompoundedInflationRate)
        End With
    End Sub

    ''' <summary>
    ''' Folds the trial into the run totals and checks whether the required success rate can still
    ''' be reached; it returns True in every case.
    ''' </summary>
    Public Function EndDecisionRulesTrial(ByVal CurrentYear As Integer) As Boolean
        Dim TheSuccessFlag As Boolean
        Dim outstring As String

        If NumberOfCutsMax < NumberOfCuts Then
            NumberOfCutsMax = NumberOfCuts
        End If

        If NumberOfRaisesMax < NumberOfRaises Then
            NumberOfRaisesMax = NumberOfRaises
        End If

        If NumberOfFreezesMax < NumberOfFreezes Then
            NumberOfFreezesMax = NumberOfFreezes
        End If

        ' A trial counts as successful only if the portfolio stayed above zero in every year.
        If Not PortfolioValueTrialFailed Then
            DecisionRulesSuccessfulTrialCount += 1
        End If

        If SimulationRunCount = 11 Then
            SimulationRunCount = SimulationRunCount
        End If

        ' The final year's payout target is deflated before it goes into TrialEndPayout.
        With TrialEndPayout
            .Add(ThisYearPayOutTarget / CompoundedInflationRate)
        End With

        TheSuccessFlag = True


        ' Assumes every remaining trial succeeds. With 1000 trials planned, 7 done and 5 good, it
        ' gives (1000 - 2) / 1000 = 0.998, and a 0.99 requirement is broken at the eleventh
        ' failure.
        BestPossibleSuccessRate = (NumberOfSimulationTrials - (DecisionRulesTrialCount - DecisionRulesSuccessfulTrialCount)) / NumberOfSimulationTrials
        ' The plan payout profile never fails a run this way; for every other profile the flag
        ' stays set until the next run.
        If BestPossibleSuccessRate < TheDecisionRulesSuccessRate AndAlso Not TheDecisionRulesProfile = PlanPayoutProfile Then
            FailedSimulationRun = True
        End If

        If TestMCDR2 Then
            outstring = "End Trial" + DecisionRulesTrialCount.ToString + ", SimRun" + SimulationRunCount.ToString + _
                                    ": year=" + CurrentYear.ToString + _
                                     " Success=" + TheSuccessFlag.ToString + _
                                     " BestSuccessRate=" + FormatPercent(BestPossibleSuccessRate) + _
                                     " FirstYearPayOut=" + FirstYearPayOutTarget.ToString
            Debug.Print(outstring)
        End If

        Return TheSuccessFlag
    End Function


    ''' <summary>
    ''' Computes the run's medians, lets TestSimulationResults judge the run and move the target,
    ''' copies the working data into the published collections for a kept run, and returns True when
    ''' the search should stop.
    ''' </summary>
    Public Function EndDecisionRulesSimulationRun() As Boolean

        Dim TotalPV As Decimal
        Dim PVPayoutMedian As Decimal
        Dim TheResult As SimulationResult

        TotalPV = LoadWorkingArraysForMedianValues()
        ' Needs at least one trial. Count / 2 is a Double, and using it as an index converts it
        ' with round-half-to-even: 1000 values give index 500 and 7 give index 4. Int then drops
        ' the cents.
        With TrialEndPayout
            .Sort()
            PVPayoutMedian = CDec(Int(.Item(.Count / 2)))
        End With
        ' This call also changes OurCurrentPayOutTarget and possibly the rule thresholds for the
        ' next run.
        TheResult = TestSimulationResults(TotalPV, PVPayoutMedian)

        Select Case TheResult
            Case SimulationResult.KeepRunAgain, SimulationResult.KeepStop

                'Set flag that some simulation data exists
                SimulationDataExists = True

                'Copy the original arrays into the global arrays
                LastGoodSimulationRunCount = SimulationRunCount

                ' The baseline rate of the last trial is kept for the trace in
                ' FinalizeDecisionRulesSimulations.
                LastDecisionRulesIWR = DecisionRulesIWR

                With WorkingWithdrawalAccounting
                    .Add(New WithdrawalAccountingRowData("Success Rate", FormatPercent(BestPossibleSuccessRate)))
                    ' A negative threshold makes its rule fire every year, so "Always" is shown in
                    ' place of a percentage.
                    If DecisionRulesFall < 0 Then
                        .Add(New WithdrawalAccountingRowData("Fall ", "Always"))
                    Else
                        .Add(New WithdrawalAccountingRowData("Fall ", FormatPercent(DecisionRulesFall)))
                    End If
                    .Add(New WithdrawalAccountingRowData("Raise ", FormatPercent(DecisionRulesRaise)))

                    If DecisionRulesExceeds < 0 Then
                        .Add(New WithdrawalAccountingRowData("Exceeds ", "Always"))
                    Else
                        .Add(New WithdrawalAccountingRowData("Exceeds ", FormatPercent(DecisionRulesExceeds)))
                    End If
                    .Add(New WithdrawalAccountingRowData("Cut ", FormatPercent(DecisionRulesCut)))

                    .Add(New WithdrawalAccountingRowData("maximum Cuts (Capital Preservation Rule) Per Trial", NumberOfCutsMax.ToString))
                    .Add(New WithdrawalAccountingRowData("maximum Raises (Prosperity Rule) Per Trial", NumberOfRaisesMax.ToString))
                    .Add(New WithdrawalAccountingRowData("maximum Freezes (Modified Withdrawal Rule) Per Trial", NumberOfFreezesMax.ToString))


                    ' LastGoodPayoutTarget was just set by TestSimulationResults to the target
                    ' this run tested, so the excess row compares first-year income with that
                    ' target.
                    If TotalIncomeAmount > LastGoodPayoutTarget Then
                        .Add(New WithdrawalAccountingRowData("First Year's Excess Income Deposited Into Portfolio Accounts", FormatDollars(TotalIncomeAmount - LastGoodPayoutTarget, "###,###,###,##0")))
                    End If

                    .Add(New WithdrawalAccountingRowData("First Year's Total Funds For Retirement Expenses (After-Tax)", FormatDollars(LastGoodPayoutTarget, "###,###,###,##0")))
                    .Add(New WithdrawalAccountingRowData("Final Year's Median Value Of Funds For Retirement Expenses (After-Tax, Current Dollars)", FormatDollars(PVPayoutMedian, "###,###,###,##0")))
                    .Add(New WithdrawalAccountingRowData("Total Value Of Funds For Retirement Expenses Over Whole Retirement (After-Tax, Current Dollars)", FormatDollars(Int(TotalPV), "###,###,###,##0")))
                End With

                ' The ByRef arguments are module fields, so each call replaces the published field
                ' with a new collection built from the working one.
                UpdateDictionary(PayOutDictionary, WorkingPayOutDictionary)
                UpdateDictionary(PortfolioDictionary, WorkingPortfolioDictionary)
                UpdateArrayList(WithdrawalAccounting, WorkingWithdrawalAccounting)

                UpdateDictionary(AggressivePayOutDictionary, WorkingAggressivePayOutDictionary)
                UpdateDictionary(UniformPayOutDictionary, WorkingUniformPayOutDictionary)
                UpdateDictionary(ProgressivePayOutDictionary, WorkingProgressivePayOutDictionary)
                UpdateDictionary(CustomPayOutDictionary, WorkingCustomPayOutDictionary)

                UpdateArrayList(AggressiveMedianPayOutPV, WorkingAggressiveMedianPayOutPV)
                UpdateArrayList(UniformMedianPayOutPV, WorkingUniformMedianPayOutPV)
                UpdateArrayList(ProgressiveMedianPayOutPV, WorkingProgressiveMedianPayOutPV)
                UpdateArrayList(CustomMedianPayOutPV, WorkingCustomMedianPayOutPV)

                UpdateArrayList(AggressiveMedianPortfolioPV, WorkingAggressiveMedianPortfolioPV)
                UpdateArrayList(UniformMedianPortfolioPV, WorkingUniformMedianPortfolioPV)
                UpdateArrayList(ProgressiveMedianPortfolioPV, WorkingProgressiveMedianPortfolioPV)
                UpdateArrayList(CustomMedianPortfolioPV, WorkingCustomMedianPortfolioPV)

                TotalAggressiveMedianPayOutPV = WorkingTotalAggressiveMedianPayOutPV
                TotalUniformMedianPayOutPV = WorkingTotalUniformMedianPayOutPV
                TotalProgressiveMedianPayOutPV = WorkingTotalProgressiveMedianPayOutPV
                TotalCustomMedianPayOutPV = WorkingTotalCustomMedianPayOutPV
        End Select

        ' Whether the run was kept is independent of the return value: KeepStop and DiscardStop
        ' both stop the search.
        Select Case TheResult
            Case SimulationResult.KeepStop, SimulationResult.DiscardStop
                Return True
            Case Else
                Return False

        End Select


    End Function

    ''' <summary>
    ''' Decides whether to keep the run and whether to stop, and moves OurCurrentPayOutTarget for
    ''' the next run. The target tested by this run is captured first in ThePayoutTarget, because
    ''' the adjustments below change the module field.
    ''' </summary>
    Private Function TestSimulationResults( _
                    ByVal TotalPV As Decimal, _
                    ByVal PVPayoutMedian As Decimal) As SimulationResult

        ' Static locals keep their values between calls and are reset only when SimulationRunCount
        ' is 1.
        Static PVtotalFirstPass, PVpayoutMedianFirstPass, DeltaAmount As Decimal
        Static NumberOfGoodRuns, NumberOfFailedRuns, NumberOfExcessRuns, NumberOfShortfallRuns As Integer

        Dim ResetBestPayOutTarget, CheckPayoutAmountRange As Boolean
        Dim TraceResults As Boolean = False
        Dim ResultValue As SimulationResult
        Dim SimulationSlope As Slope
        Dim ActionValue As Integer
        Dim ThePayoutTarget As Decimal = OurCurrentPayOutTarget
        Dim TheProfile As String
        Dim TheExpensesTarget As Decimal

        If SimulationRunCount = 1 Then
            PVtotalFirstPass = TotalPV
            PVpayoutMedianFirstPass = PVPayoutMedian
            ' The step is fixed at 10% of the first run's target for the whole search, e.g. 43,750
            ' gives 4,375.
            DeltaAmount = Math.Round(OurCurrentPayOutTarget * 0.1D, 0)
            NumberOfGoodRuns = 0
            NumberOfFailedRuns = 0
            NumberOfExcessRuns = 0
            NumberOfShortfallRuns = 0
        End If

        TraceResults = True

        If TraceResults Then
            Debug.Print(vbCrLf)
        End If

        If TraceResults Then
            Debug.Print("EndSimulationRun " + SimulationRunCount.ToString + ", Success=" + (Not FailedSimulationRun).ToString + _
                " PayOutTarget=" + OurCurrentPayOutTarget.ToString + ", TotalPV=" + _
                FormatDollars(TotalPV, "###,###,###,##0") + _
                ", PVPayoutMedian=" + FormatDollars(PVPayoutMedian, "###,###,###,##0") + _
                " DeltaAmount=" + DeltaAmount.ToString + _
                " LastGoodPayoutTarget=" + LastGoodPayoutTarget.ToString)
        End If

        TheProfile = TheDecisionRulesProfile

        ' The expense target starts as the target under test. A positive percentage is applied as
        ' a multiplier and a nonzero amount is added: 40,000 with 1.25 and 2,000 gives 52,000.
        TheExpensesTarget = OurCurrentPayOutTarget
        If AggregateExpenseChangePercentageAtPlanEnd > 0 Then
            TheExpensesTarget *= AggregateExpenseChangePercentageAtPlanEnd
        End If
        If Not AggregateExpenseChangeAmountAtPlanEnd = 0 Then
            TheExpensesTarget += AggregateExpenseChangeAmountAtPlanEnd
        End If

        'see if payout matches expenses, within some range
        If TheExpensesTarget * 1.1D >= PVPayoutMedian AndAlso _
                        PVPayoutMedian >= TheExpensesTarget * 0.9D Then
            SimulationSlope = Slope.Flat
        Else
            ' With an expense target of 40,000 the band is 36,000 to 44,000: a median of 35,000 is
            ' Downward and 45,000 is Upward; an equal value counts as Flat.
            If TheExpensesTarget * 0.9D > PVPayoutMedian Then
                SimulationSlope = Slope.Downward
                NumberOfExcessRuns += 1
            ElseIf TheExpensesTarget * 1.1D < PVPayoutMedian Then
                SimulationSlope = Slope.Upward
                NumberOfShortfallRuns += 1
            End If
        End If

        ' A run that failed its success rate lowers the target by one step and is not kept. A run
        ' that passed raises the target by one step and is kept.
        If FailedSimulationRun Then
            ResetBestPayOutTarget = False
            NumberOfGoodRuns += 1
            ActionValue = Action.decreasePayout

        Else
            ResetBestPayOutTarget = True
            NumberOfFailedRuns += 1
            ActionValue = Action.increasePayout
            ' After more than five passing runs, the next passing run also stops the search.
            If NumberOfFailedRuns > 5 Then
                CheckPayoutAmountRange = True
            End If
        End If

        ' Only the Uniform profile turns the slope into threshold changes; the other profiles
        ' change only the payout target.
        Select Case TheProfile

            Case UniformProfile
                Select Case SimulationSlope
                    Case Slope.Flat
                        'Nothing to do
                    Case Slope.Upward
                        'Payout too high, lower it
                        ActionValue += Action.increaseFall + Action.decreaseRaise
                    Case Slope.Downward
                        'Payout too low, raise it
                        ActionValue += Action.increaseExceeds + Action.decreaseCut
                End Select

            Case ProgressiveProfile
                Select Case SimulationSlope
                    Case Slope.Flat
                        'Nothing to do
                    Case Slope.Upward
                    Case Slope.Downward
                End Select

            Case AggressiveProfile
                Select Case SimulationSlope
                    Case Slope.Flat
                        'Nothing to do
                    Case Slope.Upward
                    Case Slope.Downward
                End Select

            Case CustomProfile
        End Select

        ' Both payout bits can't be set together, since exactly one was assigned above.
        If (ActionValue And Action.decreasePayout) = Action.decreasePayout Then
            OurCurrentPayOutTarget -= DeltaAmount
        End If

        If (ActionValue And Action.increasePayout) = Action.increasePayout Then
            OurCurrentPayOutTarget += DeltaAmount
        End If

        ' The step grows with the count of Downward runs: on the second one Exceeds 0.2 becomes
        ' 0.3. It is applied only while Exceeds is at most 0.5.
        If (ActionValue And Action.increaseExceeds) = Action.increaseExceeds Then
            If CDbl(DecisionRulesExceeds) <= 0.5 Then
                DecisionRulesExceeds += (NumberOfExcessRuns * 0.05D)
            End If
        End If

        ' Cut is lowered by the same growing step while it is at least 0.1, e.g. 0.1 becomes 0.05
        ' on the first Downward run.
        If (ActionValue And Action.decreaseCut) = Action.decreaseCut Then
            If CDbl(DecisionRulesCut) >= 0.1 Then
                DecisionRulesCut -= (NumberOfExcessRuns * 0.05D)
            End If
        End If

        ' Fall jumps to 0.4 if it is at most 0.2, and Raise drops to 0.05 below if it is at least
        ' 0.1; the later prosperity raises become rarer and smaller.
        If (ActionValue And Action.increaseFall) = Action.increaseFall Then
            If CDbl(DecisionRulesFall) <= 0.2 Then
                DecisionRulesFall = 0.4
            End If
        End If

        If (ActionValue And Action.decreaseRaise) = Action.decreaseRaise Then
            If CDbl(DecisionRulesRaise) >= 0.1 Then
                DecisionRulesRaise = 0.05
            End If
        End If

        ' The first run is always kept and always stops the search, whether or not it failed.
        If SimulationRunCount = 1 Then
            ResetBestPayOutTarget = True
            CheckPayoutAmountRange = True
        End If

        ' A kept run sets LastGoodPayoutTarget to the target it tested, not to the target as moved
        ' above.
        If ResetBestPayOutTarget Then
            PVtotalFirstPass = TotalPV
            PVpayoutMedianFirstPass = PVPayoutMedian
            LastGoodPayoutTarget = ThePayoutTarget
            If CheckPayoutAmountRange Then
                ResultValue = SimulationResult.KeepStop
            Else
                ResultValue = SimulationResult.KeepRunAgain
            End If
        Else
            ' A discarded run sets LastGoodPayoutTarget to 0, so GetFinalPayOutTarget returns 0
            ' until another run is kept.
            LastGoodPayoutTarget = 0

            If CheckPayoutAmountRange Then
                ResultValue = SimulationResult.DiscardStop
            Else
                ResultValue = SimulationResult.DiscardRunAgain
            End If
        End If

        Return ResultValue
    End Function

    ''' <summary>
    ''' Another form of the end-of-run step. It maps the profile to a search strategy, steps the
    ''' payout target, retunes thresholds for Progressive and Aggressive, copies working data when
    ''' the run is marked good, and returns whether the best target was reset. It keeps its own
    ''' Static counters, separate from those in TestSimulationResults.
    ''' </summary>
    Public Function EndDecisionRulesSimulationRunXXX() As Boolean

        Static StepNumber As Integer
        Static PVpayoutMedianFirstPass As Decimal
        Static NumberOfFailedRuns As Integer
        Static LastGoodSimulationTotalPV As Decimal
        Static DeltaAmount As Decimal

        Dim Result, ResetBestPayOutTarget, CheckPayoutAmountRange As Boolean
        Dim ThePayoutTarget As Decimal = OurCurrentPayOutTarget
        Dim TheProfile As String
        Dim TraceResults As Boolean
        Dim ThePVPayoutMedian As Decimal
        Dim TotalPV As Decimal

        Result = False
        TraceResults = False
        ResetBestPayOutTarget = False
        CheckPayoutAmountRange = False

        TotalPV = LoadWorkingArraysForMedianValues()

        TraceResults = True

        If TraceResults Then
            Debug.Print(vbCrLf)
        End If

        If TraceResults Then
            Debug.Print("EndSimulationRun" + SimulationRunCount.ToString + _
                                            ", TotalPV=" + FormatDollars(TotalPV, "###,###,###,##0") + _
                                            ", Success=" + (Not FailedSimulationRun).ToString + _
                                            " PayOutTarget=" + OurCurrentPayOutTarget.ToString + _
                                            " DeltaAmount=" + DeltaAmount.ToString + _
                                            " LastGoodPayoutTarget=" + LastGoodPayoutTarget.ToString)
        End If

        TheProfile = TheDecisionRulesProfile

        ' With CloneCalculate set, every run is treated as the plan payout profile, which is
        ' always kept.
        If CloneCalculate Then
            TheProfile = PlanPayoutProfile
        End If


        ' A custom profile is searched like the profile its thresholds look like: Exceeds below
        ' 0.1 as Aggressive, otherwise Fall below 0.1 as Progressive, otherwise Uniform.
        If TheProfile = CustomProfile Then
            If DecisionRulesExceeds < 0.1D Then

                TheProfile = AggressiveProfile
            ElseIf DecisionRulesFall < 0.1D Then
                TheProfile = ProgressiveProfile
            Else
                TheProfile = UniformProfile
            End If
        End If

        ' Same median choice as in EndDecisionRulesSimulationRun: index Count / 2 after sorting,
        ' whole dollars.
        With TrialEndPayout
            .Sort()
            ThePVPayoutMedian = CDec(Int(.Item(.Count / 2)))
        End With

        If SimulationRunCount = 0 Then
            LastGoodSimulationTotalPV = TotalPV
        End If


        Select Case TheProfile
            Case PlanPayoutProfile
                Result = True
                ResetBestPayOutTarget = True

            Case UniformProfile

                ' A failed run clears the remembered medians and lowers the target. StepNumber
                ' counts steps down since the last reset and is 1 on the first failure.
                If FailedSimulationRun Then
                    'The plan runs out of money before the payouts are done
                    PVpayoutMedianFirstPass = 0
                    LastGoodSimulationTotalPV = 0 'Reset 
                    If NumberOfFailedRuns = 0 Then
                        'The plan fails first time
                        StepNumber = 1
                        'So reduce the payout the amount of one step
                    Else
                        StepNumber += 1
                    End If
                    'The plan fails so the target is too high

                    OurCurrentPayOutTarget -= DeltaAmount
                    Result = False
                Else
                    'The plan is successful
                    TraceDR(0, "Good Simulation, FirstYearPayOut=" + FirstYearPayOutTarget.ToString + _
                                            ", PVPayoutMedian=" + ThePVPayoutMedian.ToString + ", TotalPV=" + Int(TotalPV).ToString, True)

                    If TraceResults Then Debug.Print( _
                                           "FirstYearPayOut=" + FirstYearPayOutTarget.ToString + _
                                             ", PVPayoutMedian=" + ThePVPayoutMedian.ToString + _
                                                   ", TotalPV=" + Int(TotalPV).ToString)

                    ' The final-year median must lie strictly within 10% of the first-year payout
                    ' for the target to be accepted; e.g. 40,000 accepts medians from 36,001 to
                    ' 43,999.
                    If FirstYearPayOutTarget * 1.1D > ThePVPayoutMedian AndAlso _
                                    ThePVPayoutMedian > FirstYearPayOutTarget * 0.9D Then
                        CheckPayoutAmountRange = True
                    Else
                        CheckPayoutAmountRange = False
                    End If
                    If PVpayoutMedianFirstPass > ThePVPayoutMedian Then
                    Else
                        'Payout is too low, so save for next pass through
                        PVpayoutMedianFirstPass = ThePVPayoutMedian
                    End If

                    ' A total below the best one seen so far still resets the best target; a
                    ' better total moves the search on.
                    If LastGoodSimulationTotalPV > TotalPV Then
                        ResetBestPayOutTarget = True
                    Else
                        'This simulation is successful, the total amount of money left at the
                        'end of the simulation is a better number
                        LastGoodSimulationTotalPV = TotalPV
                        ' With no failure yet, the target keeps rising a step at a time; once a
                        ' failure has occurred, a target in range is kept and one out of range is
                        ' lowered again.
                        If StepNumber = 0 Then
                            NumberOfFailedRuns += 1
                            'The payout target is too low, so raise it
                            OurCurrentPayOutTarget += DeltaAmount
                            If TraceResults Then _
                                        Debug.Print("ThePayOutTarget is too low, see if higher will work")
                        Else
                            If CheckPayoutAmountRange Then
                                'This payout target is worth keeping
                                Result = True
                                ResetBestPayOutTarget = True

                            Else
                                NumberOfFailedRuns += 1
                                'The payout is good, but the final amount of payout is not in
                                'the range expected, so the initial payout should be reduced in the 
                                'hope that the final payout can be increased
                                OurCurrentPayOutTarget -= DeltaAmount

                                If TraceResults Then _
                                    Debug.Print( _
                                        "ThePayOutTarget is good, but final payout is not in range, so reduce initial payout some more")
                            End If
                        End If
                        Result = True
                    End If
                End If

            ' Progressive and Aggressive lower the target on failure. When a good target existed
            ' before, they retune the rules or stop instead of stepping down.
            Case ProgressiveProfile, AggressiveProfile
                If FailedSimulationRun Then
                    'The plan runs out of money before the payouts are done
                    If NumberOfFailedRuns > 0 AndAlso StepNumber > 0 AndAlso LastGoodPayoutTarget > 0 Then
                        'Depending on the decision rules profile, adjust the decision rules
                        'or throw away the simulation

                        Dim GoodRatio As Decimal = ThePVPayoutMedian / OurCurrentPayOutTarget

                        ' GoodRatio is the final median payout over the current target.
                        ' Progressive stops without keeping the run when the ratio is above 1.2,
                        ' and Aggressive when it is below 0.8.
                        If TheProfile = ProgressiveProfile Then
                            If GoodRatio > 1.2 Then
                                'so discard this simulation and don't rerun
                                Return True
                            Else
                                ' Raises now fire sooner and go higher: Fall 0.05 becomes 0.04 and
                                ' Raise 0.2 becomes 0.24. Resetting the counters restarts the step
                                ' search.
                                DecisionRulesFall *= 0.8D
                                DecisionRulesRaise *= 1.2D

                                'Reset Runcounts
                                NumberOfFailedRuns = 0 'Reset number of failed runs
                                StepNumber = 0 'Reset 
                                If TraceResults Then Debug.Print( _
                                    "ThePayOutTarget is too high, but ok before. Change decision rules and reset counts")

                            End If

                        Else
                            If GoodRatio < 0.8 Then
                                'so discard this simulation and don't rerun
                                Return True
                            End If
                            ' Cuts now fire sooner and go deeper: Exceeds 0.05 becomes 0.04 and
                            ' Cut 0.1 becomes 0.12.
                            DecisionRulesExceeds *= 0.8D
                            DecisionRulesCut *= 1.2D

                            'Reset Runcounts
                            NumberOfFailedRuns = 0 'Reset number of failed runs
                            StepNumber = 0 'Reset 
                            If TraceResults Then Debug.Print( _
                                "ThePayOutTarget is too high, but ok before. Change decision rules and reset counts")

                        End If

                    Else
                        If NumberOfFailedRuns = 0 Then
                            StepNumber = 1
                        Else
                            StepNumber += 1
                        End If
                        OurCurrentPayOutTarget -= DeltaAmount

                        If TraceResults Then Debug.Print( _
                            "ThePayOutTarget is too high, so lower it")
                    End If
                Else
                    ' A passing run is marked good and the target is raised a step for the next
                    ' run.
                    If StepNumber = 0 Then
                        NumberOfFailedRuns = 1
                    Else
                        NumberOfFailedRuns += 1
                    End If
                    Result = True

                    If TraceResults Then Debug.Print("OK PayOutTarget is too low, see if higher will work, PayOutTarget=" + OurCurrentPayOutTarget.ToString + _
                                            ", PVPayputMedian=" + ThePVPayoutMedian.ToString)

                    OurCurrentPayOutTarget += DeltaAmount
                End If
        End Select

        ' Cleared here and set again only for a good run, so a run not marked good leaves it at 0.
        LastGoodPayoutTarget = 0

        If Result Then

            If SimulationRunCount = 11 Then
                SimulationRunCount = SimulationRunCount
                ThePVPayoutMedian = ThePVPayoutMedian
            End If
            'Set flag that some simulation data exists
            SimulationDataExists = True

            'Copy the original arrays into the global arrays
            LastGoodSimulationRunCount = SimulationRunCount

            ' The stored target is the tested one rounded down to thousands: 43,750 becomes
            ' 43,000.
            LastGoodPayoutTarget = _
                    Int(ThePayoutTarget / 1000) * 1000

            PVpayoutMedianFirstPass = ThePVPayoutMedian

            With WorkingWithdrawalAccounting
                .Add(New WithdrawalAccountingRowData("Success Rate", FormatPercent(BestPossibleSuccessRate)))

                .Add(New WithdrawalAccountingRowData("maximum Withdrawal Percentage Cuts (Capital Preservation Rule) Per Trial", NumberOfCutsMax.ToString))
                .Add(New WithdrawalAccountingRowData("maximum Withdrawal Percentage Raises (Prosperity Rule) Per Trial", NumberOfRaisesMax.ToString))
                .Add(New WithdrawalAccountingRowData("maximum Withdrawal Percentage Freezes (Modified Withdrawal Rule) Per Trial", NumberOfFreezesMax.ToString))

                If TotalIncomeAmount > LastGoodPayoutTarget Then
                    .Add(New WithdrawalAccountingRowData("First Year's Excess Income Deposited Into Portfolio Accounts", FormatDollars(TotalIncomeAmount - LastGoodPayoutTarget, "###,###,###,##0")))
                End If

                .Add(New WithdrawalAccountingRowData("First Year's Total Funds (After-Tax) For Retirement Expenses", FormatDollars(LastGoodPayoutTarget, "###,###,###,##0")))
                .Add(New WithdrawalAccountingRowData("Final Year's Median Value (In Current Dollars) Of Funds (After-Tax) For Retirement Expenses", FormatDollars(ThePVPayoutMedian, "###,###,###,##0")))
                .Add(New WithdrawalAccountingRowData("Total Value (In Current Dollars) Of Funds (After-Tax) For Retirement Expenses Over Whole Retirement", FormatDollars(Int(TotalPV), "###,###,###,##0")))
            End With

            LastDecisionRulesIWR = DecisionRulesIWR

            UpdateDictionary(PayOutDictionary, WorkingPayOutDictionary)
            UpdateDictionary(PortfolioDictionary, WorkingPortfolioDictionary)
            UpdateArrayList(WithdrawalAccounting, WorkingWithdrawalAccounting)

            If WorkingWithdrawalAccounting.Count > 1000 Then
                Dim KK As Integer = 0
            End If
            UpdateDictionary(AggressivePayOutDictionary, WorkingAggressivePayOutDictionary)
            UpdateDictionary(UniformPayOutDictionary, WorkingUniformPayOutDictionary)
            UpdateDictionary(ProgressivePayOutDictionary, WorkingProgressivePayOutDictionary)
            UpdateDictionary(CustomPayOutDictionary, WorkingCustomPayOutDictionary)



            UpdateArrayList(AggressiveMedianPayOutPV, WorkingAggressiveMedianPayOutPV)
            UpdateArrayList(UniformMedianPayOutPV, WorkingUniformMedianPayOutPV)
            UpdateArrayList(ProgressiveMedianPayOutPV, WorkingProgressiveMedianPayOutPV)
            UpdateArrayList(CustomMedianPayOutPV, WorkingCustomMedianPayOutPV)

            UpdateArrayList(AggressiveMedianPortfolioPV, WorkingAggressiveMedianPortfolioPV)
            UpdateArrayList(UniformMedianPortfolioPV, WorkingUniformMedianPortfolioPV)
            UpdateArrayList(ProgressiveMedianPortfolioPV, WorkingProgressiveMedianPortfolioPV)
            UpdateArrayList(CustomMedianPortfolioPV, WorkingCustomMedianPortfolioPV)

            TotalAggressiveMedianPayOutPV = WorkingTotalAggressiveMedianPayOutPV
            TotalUniformMedianPayOutPV = WorkingTotalUniformMedianPayOutPV
            TotalProgressiveMedianPayOutPV = WorkingTotalProgressiveMedianPayOutPV
            TotalCustomMedianPayOutPV = WorkingTotalCustomMedianPayOutPV

        End If

        Return ResetBestPayOutTarget
    End Function


    ''' <summary>
    ''' Replaces the caller's dictionary with a new one holding the same keys and the same ArrayList
    ''' objects as the source. Later changes to those lists would show in both, which the new lists
    ''' made by StartDecisionRulesSimulationRun prevent.
    ''' </summary>
    Private Sub UpdateDictionary(ByRef DestDict As Dictionary(Of Integer, ArrayList), _
                                ByVal SourceDict As Dictionary(Of Integer, ArrayList))

        DestDict = New Dictionary(Of Integer, ArrayList)
        For Each LoopItem As KeyValuePair(Of Integer, ArrayList) In SourceDict
            DestDict.Add(LoopItem.Key, LoopItem.Value)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the caller's list with a new ArrayList holding the source's elements in the same
    ''' order.
    ''' </summary>
    Private Sub UpdateArrayList(ByRef DestArrayList As ArrayList, ByVal SourceArrayList As ArrayList)

        DestArrayList = New ArrayList

        For Each LoopItem As Object In SourceArrayList
            DestArrayList.Add(LoopItem)
        Next
    End Sub


    ''' <summary>
    ''' Counts the lists in the dictionary whose last value is 0, such as trials recorded as failed.
    ''' Each list must hold at least one value, or indexing Count - 1 throws.
    ''' </summary>
    Public Function TestDictionary( _
                ByVal TheDictionary As Dictionary(Of Integer, ArrayList), _
                Optional ByVal SimulationRunCount As Integer = 0, _
                Optional ByVal ID As String = "No ID") As Integer

        Dim TheValueArray As New ArrayList
        Dim TheCount As Decimal
        Dim TheZeroCount As Integer

        For Each LoopItem As KeyValuePair(Of Integer, ArrayList) In TheDictionary
            TheValueArray = LoopItem.Value
            TheCount = TheValueArray(TheValueArray.Count - 1)
            If TheCount = 0 Then
                TheZeroCount += 1
            End If

        Next

        ' The message box appears for run 9 and later, and also when no run number is passed,
        ' since the default is 0.
        If SimulationRunCount >= 9 OrElse SimulationRunCount = 0 Then
            MyMsgBox(ID + ": TestDictionary: SimulationRun " _
                        + SimulationRunCount.ToString + _
                         " ZeroCount " _
                        + TheZeroCount.ToString, _
                            MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End If

        Return TheZeroCount
    End Function


    ''' <summary>
    ''' Closes the trace opened by InitilizeDecisionRulesSimulations when DRTrace is set.
    ''' </summary>
    Public Sub FinalizeDecisionRulesSimulations()
        If DRTrace Then CloseTrace()
        If TestMCDR2 Then
            Debug.Print( _
            "FinalizeDecisionRulesSimulations: PayOutTarget=" + _
            LastGoodPayoutTarget.ToString + _
            " Last withdrawal percentage=" + _
            FormatPercent(Math.Round(LastDecisionRulesIWR, 3)))

        End If

    End Sub

    ''' <summary>
    ''' The payout of the last kept run as set by the search, or 0 after a discarded run.
    ''' </summary>
    Public Function GetFinalPayOutTarget() As Decimal
        Return LastGoodPayoutTarget
    End Function

    ''' <summary>
    ''' The target the next run would test, including any step made after the last run.
    ''' </summary>
    Public Function GetProposedPayOutTarget() As Decimal
        Return OurCurrentPayOutTarget
    End Function

    ''' <summary>
    ''' Makes GetWithdrawalRate reset DecisionRulesIWR when it is called for this year.
    ''' </summary>
    Public Sub FlagDecisionRulesStepChange(ByVal CurrentYear As Integer)
        StepChangeByExpenseChangeYear = CurrentYear
    End Sub

    ''' <summary>
    ''' Applies the preservation, prosperity and freeze rules to set this year's payout. Rule tests
    ''' compare the proposed withdrawal rate with the initial rate DecisionRulesIWR, a divisor here;
    ''' while it is 0 the ratio tests are left out.
    ''' </summary>
    Public Function ApplyDecisionRulesToGetThisYearPayOutTarget( _
            ByVal CurrentYear As Integer, _
            ByVal OldPayOutTarget As Decimal, _
            ByVal AdjustedPayOutTarget As Decimal) As Decimal

        Dim NewWithdrawalRatio As Decimal
        Dim ProsperityRuleChanged, CapitalPreservationRuleChanged As Boolean
        Dim LifeTime As Integer

        LifeTime = CurrentYear - Parameters.PlanPayoutStartYear + 1

        If SimulationRunCount = 4 AndAlso DecisionRulesTrialCount = 500 AndAlso CurrentYear = 2022 Then
            CurrentYear = CurrentYear
        End If

        If CurrentYear = 2030 Then
            CurrentYear = CurrentYear
        End If
        ' The rate this year if the inflation-adjusted target were paid. As a side effect, this
        ' call can reset DecisionRulesIWR in a step-change year or when costs differ.
        Dim ProposedWithdrawalRatio As Decimal = GetWithdrawalRate(CurrentYear, AdjustedPayOutTarget)

        TraceDR(CurrentYear, "ProposedWithdrawalRatio=" + FormatPercent(ProposedWithdrawalRatio) + ", AdjustedPayOutTarget=" + AdjustedPayOutTarget.ToString + _
                        ", OldPayOutTarget=" + OldPayOutTarget.ToString, False)
        Dim ThePortfolioValueForThisYear As Decimal = GetPortfolioValueOfPlan(CurrentYear)

        ' Portfolio plus tax-adjusted income: the base for the new target and for the freeze
        ' comparison with last year.
        Dim ThePortfolioAdjustedValue As Decimal = _
                ThePortfolioValueForThisYear + _
                GetTaxAdjustedIncome(CurrentYear)

        'Do Preservation
        If PreservationEnabled AndAlso _
                (DecisionRulesExceeds < 0 OrElse (DecisionRulesIWR <> 0 AndAlso (ProposedWithdrawalRatio / DecisionRulesIWR) - 1 > DecisionRulesExceeds)) AndAlso _
                Globals.LastPlanYear - CurrentYear > 15 Then

            'Do cut
            CapitalPreservationRuleChanged = True
            ' Example: with IWR 4% and a proposed 5%, 5 / 4 - 1 = 0.25 exceeds 0.2, so the rate is
            ' cut 10% to 4.5%. The cut applies only while more than 15 years remain before
            ' LastPlanYear, and it excludes the raise the same year.
            NewWithdrawalRatio = ProposedWithdrawalRatio * (1 - DecisionRulesCut)
            NumberOfCuts += 1
            TraceDR(CurrentYear, "IWR=" + FormatPercent(DecisionRulesIWR) + ", ProposedRatio=" + FormatPercent(ProposedWithdrawalRatio) + _
                                ", Busts Exceeds=" + FormatPercent(DecisionRulesExceeds) + ", Cut By=" + FormatPercent(DecisionRulesCut) + _
                                ", NewWithdrawalRatio=" + FormatPercent(NewWithdrawalRatio), False)

            If TestMCDR2 Then Debug.Print(CurrentYear.ToString + " capital preservation rule")
        ElseIf ProsperityEnabled AndAlso _
                (DecisionRulesFall < 0 OrElse (DecisionRulesIWR <> 0 AndAlso (1 - (ProposedWithdrawalRatio / DecisionRulesIWR)) > DecisionRulesFall)) Then

            ProsperityRuleChanged = True
            ' Example: with IWR 4% and a proposed 3.5%, 1 - 0.875 = 0.125 exceeds 0.1, so the rate
            ' is raised 10% to 3.85%. If the portfolio was zero, GetWithdrawalRate returned IWR
            ' itself, the ratio is 1 and neither rule fires unless its threshold is negative.
            NewWithdrawalRatio = ProposedWithdrawalRatio * (1 + DecisionRulesRaise)
            NumberOfRaises += 1
            TraceDR(CurrentYear, "IWR=" + FormatPercent(DecisionRulesIWR) + ", ProposedRatio=" + FormatPercent(ProposedWithdrawalRatio) + _
                                ", Busts Fall=" + FormatPercent(DecisionRulesFall) + ", Raise By=" + FormatPercent(DecisionRulesRaise) + _
                                ", NewWithdrawalRatio=" + FormatPercent(NewWithdrawalRatio), False)

            If TestMCDR2 Then Debug.Print(CurrentYear.ToString + " prosperity rule")
        Else
            'Use same ratio
            NewWithdrawalRatio = ProposedWithdrawalRatio
        End If

        ' A freeze needs the adjusted portfolio to have fallen since last year and the new rate to
        ' be above the baseline. It keeps last year's target and takes back the cut or raise
        ' counted above, so a year counts as a freeze only.
        If FreezingEnabled _
            AndAlso (ThePortfolioAdjustedValue < LastPortfolioAdjustedValue) _
            AndAlso (NewWithdrawalRatio > DecisionRulesIWR) Then
            ThisYearPayOutTarget = OldPayOutTarget
            If CapitalPreservationRuleChanged Then
                NumberOfCuts -= 1
            End If
            If ProsperityRuleChanged Then
                NumberOfRaises -= 1
            End If
            NumberOfFreezes += 1

            TraceDR(CurrentYear, "FreezingEnabled, PortfolioValueShrank, KeepingSamePayOutTarget=" + _
                        ThisYearPayOutTarget.ToString, False)
            If TestMCDR2 Then _
                        Debug.Print(CurrentYear.ToString + " freeze withdrawal rule")

        Else
            ' Without a freeze, the target is searched for so that its withdrawal matches the
            ' adjusted portfolio times the new rate. LastWithdrawalRatio changes only on this
            ' path.
            ThisYearPayOutTarget = GetNewPayOutTarget(CurrentYear, _
                                    ThePortfolioAdjustedValue, AdjustedPayOutTarget, NewWithdrawalRatio)
            LastWithdrawalRatio = NewWithdrawalRatio
            TraceDR(CurrentYear, "NewPayOutTarget=" + ThisYearPayOutTarget.ToString, False)
        End If

        If ThisYearPayOutTarget < 0 AndAlso CurrentYear > Parameters.PlanPayoutStartYear Then
            If InDevEnv() Then
                MyMsgBox(CurrentYear.ToString + " ThisYearPayOutTarget < 0 ", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
            CurrentYear = CurrentYear
        End If

        ' Updated every year, frozen or not, so the next freeze test compares with this year.
        LastPortfolioAdjustedValue = ThePortfolioAdjustedValue
        If TestMCDR2 Then

            If TestMCDR2 Then
                Debug.Print(CurrentYear.ToString + " Cola=" + FormatPercent(ThisYearCola) + _
                    " ThePortfolioAdjustedValue=" + _
                    FormatDollars(ThePortfolioAdjustedValue, "###,###,###,##0") + _
                    " ThisYearPayOutTarget=" + _
                    FormatDollars(ThisYearPayOutTarget, "###,###,###,##0"))
            End If
        End If


        Return ThisYearPayOutTarget
    End Function


    ''' <summary>
    ''' Finds the payout target whose withdrawal comes within 1,000 of TotalPortfolioValue times
    ''' NewWithdrawalRatio. It starts from CurrentPayOutTarget and steps it by 1,000 at a time.
    ''' </summary>
    Public Function GetNewPayOutTarget( _
                    ByVal CurrentYear As Integer, _
                    ByVal TotalPortfolioValue As Decimal, _
                    ByVal CurrentPayOutTarget As Decimal, _
                    ByVal NewWithdrawalRatio As Decimal) As Decimal

        Dim TempWithdrawalAmount0, NewPayoutTarget, PreviousPayOutTarget As Decimal
        Dim TempWithdrawalAmount As Decimal
        Dim TheLoopCount As Integer

        Dim TheWithdrawalAmount, TotalCosts, TheProposedIncomeAmount As Decimal

        If CurrentYear = 2010 Then
            TheLoopCount = 0
        End If
        TotalCosts = GetTotalCosts(CurrentYear)

        PreviousPayOutTarget = CurrentPayOutTarget
        ' E.g. 1,000,000 at 4% gives a withdrawal goal of 40,000.
        TheWithdrawalAmount = TotalPortfolioValue * NewWithdrawalRatio
        TheProposedIncomeAmount = GetTaxAdjustedIncome(CurrentYear)

        ' Each pass prices the candidate target plus this year's costs. If it over-withdraws by
        ' more than 1,000 the candidate drops 1,000; if it under-withdraws by more than 1,000 it
        ' rises 1,000; otherwise the search ends.
        Do
            TempWithdrawalAmount = _
                GetWithdrawalAmount(CurrentYear, PreviousPayOutTarget + TotalCosts, TheProposedIncomeAmount)
            ' Ends when a pass gives the same withdrawal as the one before. The prior value starts
            ' at 0, so a first withdrawal of 0 ends the search at once with the starting target.
            If TempWithdrawalAmount0 = TempWithdrawalAmount Then
                'Exit loop if result does converge
                NewPayoutTarget = PreviousPayOutTarget
                Exit Do
            End If
            If TempWithdrawalAmount - TheWithdrawalAmount > 1000 Then
                PreviousPayOutTarget -= 1000
            ElseIf TempWithdrawalAmount - TheWithdrawalAmount < -1000 Then
                PreviousPayOutTarget += 1000
            Else
                NewPayoutTarget = PreviousPayOutTarget
                Exit Do
            End If
            TempWithdrawalAmount0 = TempWithdrawalAmount
            TheLoopCount += 1
            ' Caps the search at 10,000 passes, which also ends a candidate that alternates
            ' between two values, returning the last candidate.
            If TheLoopCount > 10000 Then
                NewPayoutTarget = PreviousPayOutTarget
                Exit Do
            End If
        Loop

        Return NewPayoutTarget

    End Function


    ''' <summary>
    ''' Returns the withdrawal the target plus costs needs, divided by the portfolio plus
    ''' tax-adjusted income. It also resets the baseline DecisionRulesIWR when costs differ from the
    ''' last baseline or the year was flagged as a step change.
    ''' </summary>
    Public Function GetWithdrawalRate(ByVal CurrentYear As Integer, ByVal PayOutTarget As Decimal) As Decimal

        Dim TheWithdrawalRate, TotalCosts, TotalPayOutTarget, _
                            ThePortfolio, TheAdjustedPortfolioValue As Decimal

        TotalCosts = GetTotalCosts(CurrentYear)
        TotalPayOutTarget = PayOutTarget + TotalCosts

        If TotalCosts > 0 Then
            TotalCosts = TotalCosts
        End If

        ThePortfolio = GetPortfolioValueOfPlan(CurrentYear)

        ' This variable holds tax-adjusted income, not a portfolio value. It is added to the
        ' divisor and passed to GetWithdrawalAmount as the income that can cover the payout.
        TheAdjustedPortfolioValue = GetTaxAdjustedIncome(CurrentYear)
        ThePortfolio += TheAdjustedPortfolioValue

        ' A zero or negative base returns the current baseline instead of dividing, so the rule
        ' ratios come out at exactly 1.
        If ThePortfolio <= 0 Then
            Return DecisionRulesIWR
        End If

        If CurrentYear > 2009 Then
            CurrentYear = CurrentYear
        End If

        Dim WithdrawalAmount As Decimal = _
            GetWithdrawalAmount(CurrentYear, _
                        TotalPayOutTarget, TheAdjustedPortfolioValue)
        ' E.g. a 45,000 withdrawal against 900,000 plus 100,000 of income gives 4.5%.
        TheWithdrawalRate = WithdrawalAmount / ThePortfolio

        ' E.g. costs going from 0 to 5,000 in some year make that year's rate the new baseline for
        ' the preservation and prosperity tests.
        If TheTotalCosts <> TotalCosts OrElse StepChangeByExpenseChangeYear = CurrentYear Then

            DecisionRulesIWR = TheWithdrawalRate
            TheTotalCosts = TotalCosts

        End If
        Return TheWithdrawalRate

    End Function

    ''' <summary>
    ''' Adds up what the IRA accounts give for this payout, then balances the result against the
    ''' required payout and the tax-adjusted income. The function name starts at 0, so the result is
    ''' the final PortfolioWithdrawalAmount.
    ''' </summary>
    Private Function GetWithdrawalAmount( _
                            ByVal CurrentYear As Integer, _
                            ByVal PayOutAmount As Decimal, _
                            ByVal TaxAdjustedIncome As Decimal _
                            ) As Decimal

        Dim PortfolioIncomeAmount, PortfolioWithdrawalAmount, TempDecimal As Decimal
        PortfolioIncomeAmount = 0
        PortfolioWithdrawalAmount = 0
        Dim BeginningPayOutAmount As Decimal = PayOutAmount

        For Each AcctObject As PlanItem In IRAs.theCollection
            PortfolioWithdrawalAmount += IraAcctCalc(AcctObject, 45, CurrentYear, PortfolioIncomeAmount, BeginningPayOutAmount, 0, True)
        Next

        ' When accounts were drawn and income exceeds the payout, the excess is taken back: income
        ' 55,000 against a 50,000 payout and 20,000 withdrawn leaves 15,000 withdrawn and income
        ' at 50,000.
        If PortfolioWithdrawalAmount > 0 AndAlso PortfolioIncomeAmount > BeginningPayOutAmount Then
            TempDecimal = PortfolioIncomeAmount - BeginningPayOutAmount
            PortfolioWithdrawalAmount -= TempDecimal
            PortfolioIncomeAmount = BeginningPayOutAmount
        End If

        'Set income to required payout if required payout exceeds income
        If BeginningPayOutAmount > PortfolioIncomeAmount Then
            ' The gap between payout and income. E.g. payout 50,000, income 30,000 and
            ' tax-adjusted income 25,000 gives a gap of 20,000, which fits in the 25,000, so
            ' 20,000 is added to the withdrawal.
            TempDecimal = BeginningPayOutAmount - PortfolioIncomeAmount
            ' A gap larger than the tax-adjusted income adds all of that income and then whatever
            ' GetShortfallPayouts gives for the rest.
            If TempDecimal > TaxAdjustedIncome Then
                'Had to withdraw more than the net pension, so withdraw the 
                'extra so that the beginning value of the portfolio is at least
                'equal to the payout amount.
                'Now the ending portfolio will have had this extra amount withdrawn and then
                'reinvested
                PortfolioIncomeAmount += TaxAdjustedIncome
                PortfolioWithdrawalAmount += TaxAdjustedIncome
                PortfolioWithdrawalAmount += GetShortfallPayouts(CurrentYear, PortfolioIncomeAmount, BeginningPayOutAmount, True)
            Else
                'Could not withdraw the whole net pension.  So set the withdrawal to the 
                'amount of that was required
                PortfolioIncomeAmount = BeginningPayOutAmount
                PortfolioWithdrawalAmount += TempDecimal

            End If
        End If

        GetWithdrawalAmount += PortfolioWithdrawalAmount

    End Function


    ''' <summary>
    ''' CloneCalculate gives a repeatable return from the account's own ROI; otherwise each call
    ''' gets a randomized return.
    ''' </summary>
    Public Function GetDecisionRulesROI(ByVal CurrentYear As Integer, ByVal AcctObject As PlanItem) As Decimal

        If CloneCalculate Then
            Return AcctObject.ROIForThisAccount
        Else
            Return GetRandomizedROI(AcctObject)
        End If
    End Function


    ''' <summary>
    ''' Builds one value per year: for each year index it gathers that year from every trial, sorts,
    ''' and takes the value at the given percentile. Trial 0 must exist, since it sets the number of
    ''' years.
    ''' </summary>
    Public Function GetArrayForPercentilePayouts( _
            ByVal TheDictionary As Dictionary(Of Integer, ArrayList), _
            ByVal Percentile As Decimal) As ArrayList

        Dim Index As Integer
        Dim TheReturnValue As ArrayList
        Dim ThePVPayout As Decimal

        Dim TheTrialArray As New ArrayList
        Dim TheYearArray As New ArrayList
        TheReturnValue = New ArrayList

        Dim NumberOfTrials As Integer = TheDictionary.Count
        TheDictionary.TryGetValue(0, TheYearArray)
        Dim NumberOfYears As Integer = TheYearArray.Count

        ' Trials are looked up by keys 0 to Count - 1; each found list must have at least as many
        ' years as trial 0.
        For YearNumber As Integer = 0 To NumberOfYears - 1
            TheTrialArray.Clear()

            For TrialNumber As Integer = 0 To NumberOfTrials - 1
                If TheDictionary.TryGetValue(TrialNumber, TheYearArray) Then
                    TheTrialArray.Add(TheYearArray(YearNumber))
                End If
            Next

            TheTrialArray.Sort()
            ' Index is Int(count * Percentile): 1000 trials at 0.5 give 500, and at 0.1 give 100.
            ' Percentile must be from 0 up to but not including 1, since 1 would give Count, past
            ' the end.
            Index = Convert.ToInt32(Int(New Decimal(TheTrialArray.Count) * Percentile))
            ThePVPayout = TheTrialArray(Index)
            TheReturnValue.Add(ThePVPayout)
        Next


        Return TheReturnValue

    End Function

    ''' <summary>
    ''' Returns the floored median of each trial's last value. When PercentageToPrune is positive it
    ''' also removes from the dictionary the trials with the highest last values, after the median
    ''' has been taken.
    ''' </summary>
    Public Function ProcessTrials( _
                    ByVal TheDictionary As Dictionary(Of Integer, ArrayList), _
                    Optional ByVal PercentageToPrune As Decimal = 0D) As Decimal

        ' Convert.ToInt32 rounds half to even, e.g. 200 trials at 0.05 give 10 to prune.
        Dim NumberToPrune As Integer = _
            Convert.ToInt32(TheDictionary.Count * PercentageToPrune)

        Dim ThePValue, ThePV, MedianPV As Decimal
        Dim TheTrialNumber As Integer
        Dim PVList As New ArrayList
        Dim PVSortList As New SortedDictionary(Of Decimal, Integer)

        For Each LoopItem As KeyValuePair(Of Integer, ArrayList) In TheDictionary
            ThePValue = LoopItem.Value(LoopItem.Value.Count - 1)
            'Below can occur when things go really wrong or when aggressive decision rules are used
            'and the final payout for the simulation runs out of money and the rest of the simulation years have
            'a zero amount, which equals the final payout amount.
            'don't throw out most aggressive runs this way
            While PVSortList.ContainsKey(ThePValue)
                ' Equal last values, such as several trials ending at 0, are nudged up by a cent
                ' until unique, so each trial keeps its own key in the sorted map instead of
                ' throwing on a duplicate.
                ThePValue += 0.01D
            End While
            ' The sorted map orders trials by last value, so PVList below is ascending and its end
            ' holds the largest values.
            PVSortList.Add(ThePValue, LoopItem.Key)
        Next

        For Each ThePV In PVSortList.Keys
            PVList.Add(ThePV)
        Next

        ' Needs at least one trial; Count / 2 as an index rounds half to even, so 1000 values pick
        ' index 500.
        MedianPV = _
            Math.Floor(PVList.Item(PVList.Count / 2))

        If NumberToPrune > 0 Then
            ' Any positive prune count below 2 is raised to 2, so a small percentage still removes
            ' the two highest trials.
            If NumberToPrune < 2 Then
                NumberToPrune = 2
            End If
            ' Walks down from the top of the sorted list and removes the trial each value maps to
            ' from the caller's dictionary.
            For I As Integer = 1 To NumberToPrune
                ThePV = PVList(PVList.Count - I)
                TheTrialNumber = PVSortList(ThePV)
                TheDictionary.Remove(TheTrialNumber)
            Next
        End If

        ProcessTrials = MedianPV

    End Function

    ''' <summary>
    ''' For the active profile, takes the per-year medians of portfolio and payout from the Working
    ''' per-year dictionaries. It appends them to that profile's Working median arrays and returns
    ''' the sum of the payout medians, also stored in the profile's Working total.
    ''' </summary>
    Private Function LoadWorkingArraysForMedianValues() As Decimal
        Dim TempPortfolioArray As ArrayList = Nothing
        Dim TempPayoutArray As ArrayList = Nothing
        Dim PayoutMedianArray As ArrayList = Nothing
        Dim PortfolioMedianArray As ArrayList = Nothing
        Dim TheWorkingPortfolioDictionary As Dictionary(Of Integer, ArrayList) = Nothing
        Dim TheWorkingPayoutDictionary As Dictionary(Of Integer, ArrayList) = Nothing
        Dim TempPortfolioValueArray As New ArrayList
        'Must be reset when simulation starts
        Dim TotalMedianPayoutPV As Decimal = 0
        Dim MedianPortfolioPV, MedianPayoutPV As Decimal
        Dim YearIndex As Integer

        ' The plan payout profile uses the Uniform collections. An unmatched profile leaves these
        ' Nothing and the loops below would throw.
        Select Case TheDecisionRulesProfile
            Case PlanPayoutProfile
                TheWorkingPortfolioDictionary = WorkingUniformPortfolioDictionary
                TheWorkingPayoutDictionary = WorkingUniformPayOutDictionary

                PayoutMedianArray = WorkingUniformMedianPayOutPV
                PortfolioMedianArray = WorkingUniformMedianPortfolioPV

            Case UniformProfile
                TheWorkingPortfolioDictionary = WorkingUniformPortfolioDictionary
                TheWorkingPayoutDictionary = WorkingUniformPayOutDictionary

                PayoutMedianArray = WorkingUniformMedianPayOutPV
                PortfolioMedianArray = WorkingUniformMedianPortfolioPV

            Case ProgressiveProfile
                TheWorkingPortfolioDictionary = WorkingProgressivePortfolioDictionary
                TheWorkingPayoutDictionary = WorkingProgressivePayOutDictionary

                PayoutMedianArray = WorkingProgressiveMedianPayOutPV
                PortfolioMedianArray = WorkingProgressiveMedianPortfolioPV

            Case AggressiveProfile
                TheWorkingPortfolioDictionary = WorkingAggressivePortfolioDictionary
                TheWorkingPayoutDictionary = WorkingAggressivePayOutDictionary

                PayoutMedianArray = WorkingAggressiveMedianPayOutPV
                PortfolioMedianArray = WorkingAggressiveMedianPortfolioPV

            Case CustomProfile
                TheWorkingPortfolioDictionary = WorkingCustomPortfolioDictionary
                TheWorkingPayoutDictionary = WorkingCustomPayOutDictionary

                PayoutMedianArray = WorkingCustomMedianPayOutPV
                PortfolioMedianArray = WorkingCustomMedianPortfolioPV

        End Select
        ' Years run from PlanPayoutStartYear to LastPlanYear inclusive, so the median arrays line
        ' up with plan years by position.
        With TheWorkingPortfolioDictionary
            For YearIndex = Parameters.PlanPayoutStartYear To Globals.LastPlanYear
                If .TryGetValue(YearIndex, TempPortfolioArray) Then
                    With TempPortfolioArray
                        .Sort()
                        ' Sorting happens in place in the per-year lists, the same objects that
                        ' may later be published. With 1000 trials the portfolio median is index
                        ' 500.
                        MedianPortfolioPV = TempPortfolioArray( _
                            .Count / 2)
                    End With
                    PortfolioMedianArray.Add(MedianPortfolioPV)
                Else
                    ' -1 marks a year with no recorded data, keeping later years in their
                    ' positions.
                    PortfolioMedianArray.Add(-1)
                End If
            Next
        End With

        With TheWorkingPayoutDictionary
            For YearIndex = Parameters.PlanPayoutStartYear To Globals.LastPlanYear
                If .TryGetValue(YearIndex, TempPayoutArray) Then
                    With TempPayoutArray
                        .Sort()
                        ' The payout median uses Count / 2 - 1, one below the portfolio's choice:
                        ' 1000 trials give index 499. A year with a single value gives index -0.5,
                        ' which rounds to 0.
                        MedianPayoutPV = TempPayoutArray( _
                            .Count / 2 - 1)
                    End With

                    PayoutMedianArray.Add(MedianPayoutPV)
                    TotalMedianPayoutPV += MedianPayoutPV

                Else
                    PayoutMedianArray.Add(-1)
                End If
            Next
        End With

        ' Only the active profile's Working total is set; the others keep what the current run
        ' left in them.
        Select Case TheDecisionRulesProfile
            Case PlanPayoutProfile
                WorkingTotalUniformMedianPayOutPV = TotalMedianPayoutPV
            Case UniformProfile
                WorkingTotalUniformMedianPayOutPV = TotalMedianPayoutPV
            Case ProgressiveProfile
                WorkingTotalProgressiveMedianPayOutPV = TotalMedianPayoutPV
            Case AggressiveProfile
                WorkingTotalAggressiveMedianPayOutPV = TotalMedianPayoutPV
            Case CustomProfile
                WorkingTotalCustomMedianPayOutPV = TotalMedianPayoutPV
        End Select

        Return TotalMedianPayoutPV

    End Function

End Module
