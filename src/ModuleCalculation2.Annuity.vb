Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop

Partial Module ModuleCalculation2


    '    The Annuity account is treated differently than the other account types,
    '   as the name implies. After the annuity is constituted (it can be constituted
    '   only once; in subsequent years it simply obeys the rules for the stipulated type),
    '   the rest of its behavior is determined by one of five options: Single Life Annuity,
    '   Term Certain Annuity, Variable Annuity, Contingent Annuitant Policy, or Program
    '   Exhausting Annuity. All of these types except contingent annuitants result in
    '   a lifetime annuitization. The program exhausting annuity is fundamentally different
    '   than single life, term certain, or variable annuities; these three kinds of life
    '   annuities return the annuity owners initial contribution value over the actuarial
    '   life expectancy of the account owner. These three types of annuities differ only
    '   in the way the annual payment is determined. In most instances, these annuities
    '   return an income on which tax is assessed. Variable annuities, however, can perform
    '   as a non-taxed item if the calculated payouts do not exceed the cumulative
    '   contribution amount. The contingent annuitant policy works in a different direction;
    '   it returns the annuity owner's initial contribution over his life expectancy
    '   to a beneficiary on the owner's death. Upon receipt of the cumulative contribution,
    '   any earnings present in the account are distributed and treated as income in the
    '   first year that the annnuity pays out, and the annuity is considered "exhausted"
    '   when the cumulative contribution amount found in the account is matched by the
    '   tax-free payouts made to the owner. The program exhausting annuity distributes
    '   its existing account balance plus earnings between the account owner's current
    '   age and an arbitrary age (program asks age 99 as the age when the annuity account
    '   balance would be presumed zero). The payout amounts that are treated as tax-free
    '   are based on the exclusion ratio , the ratio of cumulative contibutions made to
    '   the annuity to the account balance plus cumulative payouts made from the account.


    Private Function AnnuityAcctCalc(ByRef AcctObject As PlanItem, ByVal TransCode As Integer, ByVal CurrentYear As Integer, _
                   ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal TransferInAmount As Decimal, _
                   Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal
        '--------------------------------------------------------------------------------
        ' This function returns the money to be taken out of an Annuity account
        ' (usually transferred to another account, used as payout)
        '--------------------------------------------------------------------------------

        Dim TaxPayment, NetPayOut, AnnuityExpectedValue, AnnuityPayoutAmount As Decimal
        Dim i, j, secondbirthyear, ClientAge, SpouseLifeExpectancyAge As Integer
        Dim DepositAmount As Decimal
        Dim BeneficiaryObject As PlanItem
        Dim BeneficiaryLifeExpectancy As Integer
        Dim AnnuitantsLifeExpectancyAge As Integer
        Dim Reason As String
        Dim ObjectWithBirthDate As PlanItem
        Dim TransferOutTaxableAmount, TransferOutNonTaxableAmount As Decimal
        Dim SingleLifeAnnuityReturn As Decimal
        Dim OversizedAnnuityAmount As Decimal
        Dim AnnuitizationRate As Decimal
        Dim AnnuityIsTaxDeferred, AnnuitantIsBeneficiary As Boolean
        Dim m As Integer
        Dim ContingentPayDecimal As Decimal

        With AcctObject
            Reason = ""

            ' An account made dormant in an earlier year skips every transaction and returns 0.
            ' Only the reset (1) and preprocessing (5) steps still run. The test is strictly less
            ' than, so the year in which the account goes dormant still finishes its own
            ' transactions.
            If .AccountIsDormantInYear > 0 AndAlso .AccountIsDormantInYear < CurrentYear AndAlso TransCode <> 1 AndAlso TransCode <> 5 Then
                GoTo LeavePoint
            End If

            .TransactionCode = TransCode
            Select Case TransCode
                Case 1 'transaction cycle start (new year)
                    MergeParamChangeDictionaries(AcctObject)

                    ' This code will be executed twice, once for annuity plans, once for investment plans.
                    ' Due to the extra year processed, no testing and setting of values will be done here.
                    ' All this should have been done for initial processing of the plan.
                    .OwnerDetailsObject = Nothing
                    .Owner = .InitialOwner
                    .JointOwner = .InitialJointOwner
                    .AccountIsDormantInYear = 0
                    .OwnerDied = False
                    .OwnerDeathYear = 0
                    .JointOwnerDied = False
                    .JointOwnerDeathYear = 0
                    .DeathNoticeRecieved = False
                    .MissingBeneficiary = False
                    .OwnerError = False
                    .TransferError = False
                    .BeneficiaryError = False
                    .PayinError = False
                    .PayoutError = False
                    .TaxRateError = False
                    .ContributionError = False
                    .WithdrawalError = False
                    .ReceiveTransferError = False
                    .SendTransferError = False
                    .DepositError = False

                    ' This value stays with annuity
                    .CumulativeContributionValue = .StartingContributionValue
                    ' Negative starting values are floored at 0 so the contribution basis and the
                    ' balance never start below zero.
                    If .CumulativeContributionValue < 0 Then
                        .CumulativeContributionValue = 0
                    End If

                    .YearsStartingBalance = .StartingValue
                    If .YearsStartingBalance < 0 Then
                        .YearsStartingBalance = 0
                    End If

                    ' reset the arrays used to build the results
                    .ReDimGraphLabelText(0)
                    .ReDimYearlyData(0)
                    .ReDimYearEndRecords(0)
                    .YearEndRecordCount = 0
                    .ReDimTransactionRecords(0)
                    .TransactionRecordCount = 0

                    .ClearErrorLog()

                    ' A third-party owner error cancels the whole calculation, not just this
                    ' account.
                    If ThirdPartyOwnerError(AcctObject) = True Then
                        CalculationCancelled = True
                    End If

                Case 2 'Calc Opening Values process
                    ' The ROI sources are applied in sequence, so the last active mode wins.
                    ' Decision rules override market simulation, which overrides Monte Carlo,
                    ' which overrides the plan's earnings rate.
                    .ParamData = GetThisYearsParamData(CurrentYear, AcctObject)
                    .TaxRateForThisAccount = GetPlanTaxRate(.ParamData)
                    .ROIForThisAccount = .ParamData.EarningsRate
                    If RunningMonteCarlo Then .ROIForThisAccount = GetRandomizedROI(AcctObject)
                    If RunningMarketSim Then .ROIForThisAccount = MarketSimulation.GetMarketSimulationROI(CurrentYear, AcctObject)
                    If RunningDecisionRules Then .ROIForThisAccount = DecisionRules.GetDecisionRulesROI(CurrentYear, AcctObject)
                    AnnuityPayoutAmount = 0
                    InitializeYearlyVariables(AcctObject)
                    ' Death is tested only while the owner is still alive, so OwnerDeathYear keeps
                    ' the first year death was found.
                    If Not .OwnerDied Then
                        .OwnerDied = TestForPersonDeath(.Owner, CurrentYear, AcctObject, False)
                        If .OwnerDied Then .OwnerDeathYear = CurrentYear
                    End If

                Case 3 'transaction cycle end (year end processing, display)
                    If .OwnerDeathYear = CurrentYear Then
                        LogOwnerDeath(CurrentYear, AcctObject, "")
                    End If

                    ' For example, 100,000 + 5,000 + 2,000 - 1,000 - 0 - 9,000 = 97,000. A
                    ' negative result is floored at 0 so the next year never starts below zero.
                    .YearsEndingBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                    If .YearsEndingBalance < 0 Then
                        .YearsEndingBalance = 0
                    End If

                    Trace(CurrentYear, .Title & ", YEAR END NUMBERS")

                    Trace(CurrentYear, .Title & ", Years Starting Balance = " & FormatDollars(.YearsStartingBalance, "###,###,###,##0"))

                    Trace(CurrentYear, .Title & ", Years Earnings = " & FormatDollars(.YearsIncome, "###,###,###,##0"))

                    Trace(CurrentYear, .Title & ", Years Receipts = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))

                    Trace(CurrentYear, .Title & ", Years Tax Payments = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))

                    Trace(CurrentYear, .Title & ", Years Transfers = " & FormatDollars(.YearsTransfers, "###,###,###,##0"))

                    Trace(CurrentYear, .Title & ", Years Retiree Payout = " & FormatDollars(.YearsNetPayout, "###,###,###,##0"))

                    Trace(CurrentYear, .Title & ", Years Ending Balance = " & FormatDollars(.YearsEndingBalance, "###,###,###,##0"))

                    If .CumulativeContributionValue > 0 Then
                        Trace(CurrentYear, .Title & ", Years Ending Cumulative Contribution Value = " & FormatDollars(.CumulativeContributionValue, "###,###,###,##0"))
                    End If

                    ' Index 0 of each result array is reserved for the column header row, so
                    ' records start at 1. When the count passes the upper bound, the array grows
                    ' to count + 20 to avoid resizing every year. For example, count 1 over bound
                    ' 0 gives bound 21.
                    .YearEndRecordCount += 1
                    If .YearEndRecordCount > .UboundGraphLabelText() Then .ReDimGraphLabelText(.YearEndRecordCount + 20)
                    If .YearEndRecordCount > .UboundYearlyData() Then .ReDimYearlyData(.YearEndRecordCount + 20)
                    If .YearEndRecordCount > .UboundYearEndRecords() Then .ReDimYearEndRecords(.YearEndRecordCount + 20)

                    ' Include column headers on first year end record
                    If .YearEndRecordCount = 1 Then
                        If .AccountIsSourceOfPayoutFunds Then
                            Reason = "Retiree Payout"
                        Else
                            Reason = "Payout To Self"
                        End If
                        .PostYearEndRecords(0, "Year" & vbTab & "Start Balance" & vbTab & "Earnings" & vbTab & "Receipts" & vbTab & "Tax Payments" & vbTab & "Transfers Out" & vbTab & Reason & vbTab & "End Balance")
                    End If

                    .PostYearEndRecords(.YearEndRecordCount, Format(CurrentYear, "") & vbTab _
                                      & Format(.YearsStartingBalance, "###,###,###,##0") & vbTab _
                                      & Format(.YearsIncome, "###,###,###,##0") & vbTab _
                                      & Format(.YearsReceipts, "###,###,###,##0") & vbTab _
                                      & Format(.YearsTaxPayments, "###,###,###,##0") & vbTab _
                                      & Format(.YearsTransfers, "###,###,###,##0") & vbTab _
                                      & Format(.YearsNetPayout, "###,###,###,##0") & vbTab _
                                      & Format(.YearsEndingBalance, "###,###,###,##0"))

                    .PostYearlyData(.YearEndRecordCount, CurrentYear, .YearsStartingBalance, _
                                    .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, _
                                    .YearsNetPayout, .YearsEndingBalance)

                    .PostGraphLabelText(.YearEndRecordCount, Format(CurrentYear, ""))

                    PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, _
                                                   .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, _
                                                   .YearsNetPayout, .YearsEndingBalance)

                    ' The results must be posted before InitializeYearlyVariables clears the
                    ' yearly totals they are built from. The ending balance becomes next year's
                    ' starting balance.
                    .YearsStartingBalance = .YearsEndingBalance
                    Call InitializeYearlyVariables(AcctObject)

                Case 5 'Preprocessing
                    ' clear out postings from pass #1 (1955 data was entered)
                    .ReDimGraphLabelText(.YearEndRecordCount)
                    .ReDimYearlyData(.YearEndRecordCount)
                    .ReDimYearEndRecords(.YearEndRecordCount)
                    .ReDimTransactionRecords(.TransactionRecordCount)

                Case 6 'process rate of return average
                    ' used only for debugging - display the ROI that is processed for the plan
                    AnnuityROI = AnnuityROI * AnnuityCount
                    AnnuityROI += .ROIForThisAccount
                    ' increment the average counter
                    AnnuityCount += 1
                    ' calculate the average
                    AnnuityROI = Math.Round(AnnuityROI / AnnuityCount, 3)

                Case 12 'collect payins
                    TransferOutTaxableAmount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)

                Case 15 'collect contributions
                    DepositAmount = CollectDeposits(15, CurrentYear, AcctObject)

                Case 16 'accrue earnings
                    ' Earnings accrue only on a variable annuity with a living owner that has not
                    ' been annuitized yet. Other annuity types earn nothing here.
                    If OwnerAlive(CurrentYear, AcctObject) AndAlso .VariableAnnuity AndAlso (CurrentYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0) Then
                        ' To calculate earnings at end of year
                        TransferOutNonTaxableAmount = .YearsStartingBalance + .YearsIncome + .YearsReceipts - _
                                                      .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

                        If AddThisYearRoi Then
                            TransferOutTaxableAmount = Math.Round(TransferOutNonTaxableAmount * .ROIForThisAccount, 0)
                        Else
                            ' earnings percentage reflect only the part of the year that the account was active
                            TransferOutTaxableAmount = Math.Round(FractionalPartOfFirstYearCalculated * TransferOutNonTaxableAmount * .ROIForThisAccount, 0)
                            Trace(CurrentYear, .Title & ", First plan year only gets " & _
                                  FormatPercent(FractionalPartOfFirstYearCalculated) & " fraction part of earnings")
                        End If
                        .YearsIncome = .YearsIncome + TransferOutTaxableAmount
                        Trace(CurrentYear, .Title & ", Current balance = " & FormatDollars(TransferOutNonTaxableAmount, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Current ROI rate = " & FormatPercent(.ROIForThisAccount))
                        Trace(CurrentYear, .Title & ", Earned income = " & FormatDollars(TransferOutTaxableAmount, "###,###,###,##0"))
                        ' The running total is traced only when earnings were already accrued
                        ' earlier this year.
                        If .YearsIncome > TransferOutTaxableAmount Then Trace(CurrentYear, .Title & ", Earnings running total = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
                        ' Balance now includes earnings
                        Trace(CurrentYear, .Title & ", New balance = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - _
                        .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))

                    End If

                Case 17

                Case 20 'take the distribution made after owner died

                    If .OwnerDeathYear + 1 = CurrentYear Then
                        .CurrentBeneficialOwner = .Owner
                        ' allow all beneficiaries access
                        .TotalBeneficiaryAmount = .YearsStartingBalance + .YearsIncome + .YearsReceipts - _
                                                  .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                        PayOutAllBeneficiaries(TransCode, CurrentYear, AcctObject)
                    End If

                Case 22, 24 'transfer to source of retiree funds
                    .CurrentBeneficialOwner = .Owner

                    PayOutAllTransfers(TransCode, CurrentYear, AcctObject) ' Entire account value is transferred

                Case 41 ' Execute Payout Rules

                Case 42 'Find payout amount for this year
                    ' The beneficial owner is cleared first so an owner name from an earlier step
                    ' cannot carry into a year with no payee.
                    AnnuityPayoutAmount = 0
                    .CurrentBeneficialOwner = ""

                    If OwnerAlive(CurrentYear, AcctObject) = False Then
                        ' If account's lifetime beneficiary is the annuity owner...
                        If (.OwnerDeathYear + 1) = CurrentYear AndAlso (.OwnerDeathYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0) Then
                            ' the stream of payments from the annuity owner's death until the end of the year are associated with the annuity account
                            ' make the annuity account dormant, the payouts during this year are rolled into the estate of the deceased owner (handled
                            ' in code in other sections)
                            .AccountIsDormantInYear = CurrentYear
                        ' Only a contingent annuitant policy, or a term certain policy whose owner
                        ' died inside the term, keeps paying after the owner's death. It does so
                        ' only once annuitized and only while TestSpousesOfPlan reports a value
                        ' above zero.
                        ElseIf .AccountIsDormantInYear = 0 AndAlso _
                        (.ContingentAnnuitantPolicy OrElse (.TermCertainAnnuityPolicy AndAlso .OwnerDeathYear < (.AnnuityCommencementYear + .TermCertainPeriod))) AndAlso _
                        (CurrentYear >= .AnnuityCommencementYear AndAlso .AnnuityCommencementYear <> 0 AndAlso TestSpousesOfPlan(CurrentYear, False) > 0) Then
                            ' The owner is either dead up to this point, or is dead the year this annuity is annuitized; calculate the
                            ' amount to be transferred, or recognized as the beneficiaries' responsibility to draw out
                            BeneficiaryObject = ReturnBeneficiaryObject(CurrentYear, AcctObject, False)
                            If BeneficiaryObject IsNot Nothing Then
                                .CurrentBeneficialOwner = BeneficiaryObject.BeneficiaryName
                                ' Test if beneficiary is person or asset. "AccountIsSourceOfPayoutFunds" applies to a person or an asset if the
                                ' owner of an account withdrawing funds is a person, so we set the value as applicable
                                If .TermCertainAnnuityPolicy Then
                                    AnnuityIsTaxDeferred = False
                                    .AccountIsSourceOfPayoutFunds = TestForAssetIsSourceOfPayoutFunds(CStr(.CurrentBeneficialOwner))
                                Else
                                    AnnuityIsTaxDeferred = True
                                    .AccountIsSourceOfPayoutFunds = TestForPersonIsSourceOfPayoutFunds(CStr(.CurrentBeneficialOwner))
                                End If
                                If Not .AccountIsSourceOfPayoutFunds Then
                                    ' WrongBeneficiaryMsg can cancel the calculation, and a
                                    ' cancelled run leaves the function at once.
                                    WrongBeneficiaryMsg(AcctObject, CurrentYear, AnnuityIsTaxDeferred)
                                    If CalculationCancelled Then GoTo LeavePoint
                                End If

                                If .ContingentAnnuitantPolicy Then
                                    ' The beneficiary receives the stated percentage of the
                                    ' owner's life amount. For example, 12,000 * 0.5 = 6,000.
                                    AnnuityPayoutAmount = Math.Round(.ContingentAnnuitantLifeAnnuityAmount * .ContingentBeneficiaryPercentage, 0)
                                ' Term certain pays only for years before commencement plus the
                                ' period. With commencement in 2030 and a period of 10, the last
                                ' payment falls in 2039.
                                ElseIf .TermCertainAnnuityPolicy AndAlso CurrentYear < .AnnuityCommencementYear + .TermCertainPeriod Then
                                    AnnuityPayoutAmount = .TermCertainAmount
                                End If

                            Else
                                If .ContingentAnnuitantPolicy Then
                                    MissingBeneficiaryMsg(AcctObject, CurrentYear)
                                    If CalculationCancelled Then GoTo LeavePoint

                                ElseIf .TermCertainAnnuityPolicy AndAlso CurrentYear < .AnnuityCommencementYear + .TermCertainPeriod Then
                                    MissingBeneficiaryMsg(AcctObject, CurrentYear)
                                    If CalculationCancelled Then GoTo LeavePoint

                                End If
                            End If

                        End If

                        ' Do not change this to an ElseIf
                    Else
                        ' annuity owner checking in
                        If CurrentYear >= .AnnuityCommencementYear AndAlso .AnnuityCommencementYear <> 0 Then
                            ' this is the year the annuity is created, testing for dormant account rules does not apply (if one succeeds, the account won't make it to these tests in future years)
                            If CurrentYear = .AnnuityCommencementYear Then
                                ' Test that annuitization requirements are met, and annuitize if these requirements have been met

                                Reason = ""
                                ObjectWithBirthDate = ReturnNamedObject(.Owner)
                                If ObjectWithBirthDate IsNot Nothing Then
                                    If ObjectWithBirthDate.ObjectType = "person" Then
                                        ' Determine life expectancy of annuity owner
                                        ClientAge = CurrentYear - Year(ObjectWithBirthDate.BirthDate)
                                        ' The age is clamped to the last index of
                                        ' BestGuessLifeExpectancy so older owners reuse the final
                                        ' table entry. The entry is rounded up to whole years in
                                        ' i.
                                        m = ClientAge
                                        If m > UBound(BestGuessLifeExpectancy, 1) Then m = UBound(BestGuessLifeExpectancy, 1)
                                        i = CInt(Math.Ceiling(BestGuessLifeExpectancy(m)))
                                        ' Despite its name, this holds the years remaining: the
                                        ' person's LifeExpectancy minus the current age.
                                        AnnuitantsLifeExpectancyAge = ObjectWithBirthDate.LifeExpectancy - ClientAge

                                        If .VariableAnnuity = True Then
                                            'determine value of yearly payment
                                            AnnuitizationRate = .AnnuitizationInterestRate
                                            If .AnnuityCommencementYear > 0 AndAlso .AnnuitizationInterestRate <= 0 Then
                                                UserErrorMsg(CurrentYear, "You have specified that your variable annuity " & .Title & _
                                                             " is annuitized in " & Format(.AnnuityCommencementYear, "") & _
                                                             ", but there is no specified interest rate for Forecaster to use when calculating the annuity payments. Please edit the specifications for this annuity and enter the assumed interest rate to use." & _
                                                             " Until an interest rate is provided, a default value of 5% is used.", AcctObject, CalculationCancelled)
                                                If CalculationCancelled Then GoTo LeavePoint
                                                AnnuitizationRate = 0.05D
                                            End If

                                            ' These four steps build the present-value factor of
                                            ' an annuity paid over i - 1 years at
                                            ' AnnuitizationRate, (1 - (1 + r)^-(i - 1)) / r. With
                                            ' r = 0.05 and i = 21 the factor is (1 - 1.05^-20) /
                                            ' 0.05, about 12.462. The factor is positive only when
                                            ' i is at least 2.
                                            AnnuityExpectedValue = 1 / (1 + AnnuitizationRate)
                                            AnnuityExpectedValue = AnnuityExpectedValue ^ (i - 1)
                                            AnnuityExpectedValue = 1 - AnnuityExpectedValue
                                            AnnuityExpectedValue /= AnnuitizationRate

                                            SingleLifeAnnuityReturn = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments _
                                            - .YearsTransfers - .YearsNetPayout

                                            AcctObject.LogJournalEntry(CurrentYear, SingleLifeAnnuityReturn, "Annuitized at " _
                                            & FormatPercent(AnnuitizationRate) & " for age " & Format(ClientAge + i, "") & " life expectancy, as per IRS table")

                                            ' The yearly benefit is the balance divided by the
                                            ' factor. For example, 200,000 / 12.462 gives about
                                            ' 16,049 a year.
                                            .AnnuitizedSingleLifeBenefitAmount = Math.Round(SingleLifeAnnuityReturn / AnnuityExpectedValue, 0)
                                            OversizedAnnuityAmount = (AnnuitantsLifeExpectancyAge - 1) * .AnnuitizedSingleLifeBenefitAmount

                                            ' The exclusion ratio is cumulative contributions over
                                            ' the expected total payout for the remaining years
                                            ' minus one. For example, 150,000 / (19 * 16,049 =
                                            ' 304,931) gives about 0.492. This is the share of
                                            ' each payment that
                                            ' GetTaxAmountOnPayoutAndAdjustCostBasis can treat as
                                            ' untaxed.
                                            .ExclusionRatio = .CumulativeContributionValue / OversizedAnnuityAmount

                                            ' The balance has been converted into the yearly
                                            ' benefit, so the account carries no starting balance
                                            ' from here on. Later payments come from
                                            ' AnnuitizedSingleLifeBenefitAmount, not from a
                                            ' balance.
                                            .YearsStartingBalance = 0

                                        ElseIf .SingleLifeAnnuityPolicy Then
                                            ' Single life and term certain ratios use
                                            ' StartingContributionValue, not the cumulative value.
                                            ' For example, a term certain policy with 100,000 /
                                            ' (10 * 12,000) gives about 0.833.
                                            .ExclusionRatio = .StartingContributionValue / ((AnnuitantsLifeExpectancyAge - 1) * .SingleLifeAnnuityAmount)
                                        ElseIf .TermCertainAnnuityPolicy Then
                                            .ExclusionRatio = .StartingContributionValue / (.TermCertainPeriod * .TermCertainAmount)
                                        ElseIf .ContingentAnnuitantPolicy Then
                                            ' need to know age of beneficiary to derive their life expectancy
                                            AnnuitantIsBeneficiary = False
                                            ' The expected total payout starts with the owner's
                                            ' own years. The beneficiary's share is added below,
                                            ' at the contingent percentage.
                                            ContingentPayDecimal = (AnnuitantsLifeExpectancyAge - 1) * .ContingentAnnuitantLifeAnnuityAmount
                                            BeneficiaryObject = ReturnBeneficiaryObject(CurrentYear, AcctObject, False)
                                            If BeneficiaryObject Is Nothing OrElse ReturnNamedObject(BeneficiaryObject.BeneficiaryName) Is Nothing Then
                                                If .BeneficiaryError = False Then
                                                    .BeneficiaryError = True
                                                    UserErrorMsg(CurrentYear, "Can't find a beneficiary for " & .Title _
                                                                & ". You have specified this annuity as a contingent annuity policy, so a beneficiary is required." _
                                                                    & " Plan calculation is in error.", AcctObject, CalculationCancelled)
                                                    If CalculationCancelled Then GoTo LeavePoint
                                                End If
                                                ' alternative: use current owners age for calculation
                                                AnnuitantIsBeneficiary = True
                                                ' we will plug 5 years below his life expectancy into the contingency calc
                                                secondbirthyear = ClientAge + AnnuitantsLifeExpectancyAge - 5
                                            Else
                                                ObjectWithBirthDate = ReturnNamedObject(BeneficiaryObject.BeneficiaryName)
                                                If ObjectWithBirthDate.ObjectType = "person" Then
                                                    ' Determine life expectancy of annuity beneficiary
                                                    SpouseLifeExpectancyAge = CurrentYear + AnnuitantsLifeExpectancyAge - Year(ObjectWithBirthDate.BirthDate)
                                                Else
                                                    ' A beneficiary that is not a person falls back to
                                                    ' the birth date of that object's owner.
                                                    ObjectWithBirthDate = ReturnNamedObject(ObjectWithBirthDate.Owner)
                                                    If ObjectWithBirthDate.ObjectType = "person" Then
                                                        ' Determine life expectancy of annuity beneficiary
                                                        SpouseLifeExpectancyAge = CurrentYear + AnnuitantsLifeExpectancyAge - Year(ObjectWithBirthDate.BirthDate)
                                                    Else
                                                        ' alternative: use current owners age for calculation
                                                        AnnuitantIsBeneficiary = True
                                                        ' we will plug 5 years below the life expectancy into the contingency calc
                                                        secondbirthyear = ClientAge + AnnuitantsLifeExpectancyAge - 5
                                                    End If
                                                End If
                                            End If ' end of logic for deriving age of beneficiary

                                            If AnnuitantIsBeneficiary Then
                                                ' secondbirthyear is used as an age index into the
                                                ' table, so it gets the same upper clamp as the
                                                ' owner's age.
                                                If secondbirthyear > UBound(BestGuessLifeExpectancy, 1) Then secondbirthyear = UBound(BestGuessLifeExpectancy, 1)
                                                ' Use actuary's best guess life expectancy
                                                j = CInt(Math.Ceiling(BestGuessLifeExpectancy(secondbirthyear)))
                                                ContingentPayDecimal = ContingentPayDecimal + (j - 1) * .ContingentAnnuitantLifeAnnuityAmount * .ContingentBeneficiaryPercentage
                                            Else
                                                BeneficiaryLifeExpectancy = ObjectWithBirthDate.LifeExpectancy - SpouseLifeExpectancyAge
                                                ContingentPayDecimal = ContingentPayDecimal + (BeneficiaryLifeExpectancy - 1) * .ContingentAnnuitantLifeAnnuityAmount * .ContingentBeneficiaryPercentage
                                            End If
                                            ' For example, 100,000 / (19 * 12,000 + 10 * 12,000 *
                                            ' 0.5) = 100,000 / 288,000, about 0.347.
                                            .ExclusionRatio = .StartingContributionValue / ContingentPayDecimal

                                        End If

                                    Else
                                        Reason = "You have mistakenly not specified a person as the owner of " & .Title & ". Annuity benefits cannot be paid."
                                    End If
                                Else
                                    Reason = "Can't find " & .Owner & ", the owner of the " & .Title & " annuity. Annuity benefits cannot be paid."
                                End If ' end if recipient of annuity is an object

                                ' Reason is set only when the owner is missing or is not a person.
                                ' Each of these is reported, and payment setup then continues
                                ' without an exclusion ratio.
                                If Len(Reason) > 0 Then
                                    ' routine sends msg to user on first occurance of error only
                                    UserErrorMsg(CurrentYear, Reason, AcctObject, CalculationCancelled)
                                    If CalculationCancelled Then GoTo LeavePoint
                                End If
                            End If ' end of logic for processing annuity in its first year of collecting payouts

                            ' While the owner is alive, payments go to the owner in every year
                            ' from commencement on.
                            .CurrentBeneficialOwner = .Owner

                            If .TermCertainAnnuityPolicy Then
                                AnnuityIsTaxDeferred = False
                                .AccountIsSourceOfPayoutFunds = TestForAssetIsSourceOfPayoutFunds(CStr(.CurrentBeneficialOwner))
                            Else
                                AnnuityIsTaxDeferred = True
                                .AccountIsSourceOfPayoutFunds = TestForPersonIsSourceOfPayoutFunds(CStr(.CurrentBeneficialOwner))
                            End If
                            ' This will never execute currently, but allows for possibility of a tax-deferred third party beneficiary for an annuity
                            If Not .AccountIsSourceOfPayoutFunds Then
                                WrongOwnerMsg(AcctObject, CurrentYear, AnnuityIsTaxDeferred)
                                If CalculationCancelled Then GoTo LeavePoint
                            End If

                            ' The policy flags are checked in this order, so variable annuity
                            ' takes precedence if more than one flag is set.
                            If .VariableAnnuity = True Then
                                AnnuityPayoutAmount = .AnnuitizedSingleLifeBenefitAmount

                            ElseIf .SingleLifeAnnuityPolicy = True Then
                                AnnuityPayoutAmount = .SingleLifeAnnuityAmount

                            ElseIf .TermCertainAnnuityPolicy AndAlso CurrentYear < .AnnuityCommencementYear + .TermCertainPeriod Then
                                AnnuityPayoutAmount = .TermCertainAmount

                            ElseIf .ContingentAnnuitantPolicy Then
                                AnnuityPayoutAmount = .ContingentAnnuitantLifeAnnuityAmount
                            End If
                            ' END OF ALL LOGIC RELATED TO ANNUITY ACCOUNT RECODED TO RESIDE WITHIN A TEST FOR OWNER ALIVE
                        End If
                    End If ' End of logic processing the various paths to deriving an account's payout amount

                    If AnnuityPayoutAmount > 0 Then
                        Trace(CurrentYear, .Title & ", Annuity retiree payout = " & FormatDollars(AnnuityPayoutAmount, "###,###,###,##0"))

                        ' The tax helper receives the gross payout and returns the tax. The net
                        ' payout is what remains after it.
                        TaxPayment = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, AnnuityPayoutAmount, CurrentYear, AcctObject, False, True, 0)
                        NetPayOut = AnnuityPayoutAmount - TaxPayment

                        .YearsTaxPayments = .YearsTaxPayments + TaxPayment
                        .YearsNetPayout = .YearsNetPayout + NetPayOut

                        AcctObject.LogJournalEntry(CurrentYear, AnnuityPayoutAmount, "Annuity payment to " & .CurrentBeneficialOwner)
                        AcctObject.LogJournalEntry(CurrentYear, TaxPayment, "Tax payment due for annuity payment")
                        AcctObject.LogJournalEntry(CurrentYear, NetPayOut, "Net annuity payout to " & .CurrentBeneficialOwner)

                        If .AccountIsSourceOfPayoutFunds = True Then
                            ' Int truncates the updated pool balance to whole dollars. Only a
                            ' payout-funding account adds to the pool.
                            CurrentPayOutBalance = Int(CurrentPayOutBalance + NetPayOut)
                        End If

                        Trace(CurrentYear, .Title & ", Current income tax rate = " & _
                                           FormatPercent(GetOrdinaryIncomeTaxRate(AcctObject, True, False)))
                        Trace(CurrentYear, .Title & ", Annuity tax amount = " & FormatDollars(TaxPayment, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Net annuity retiree payout = " & FormatDollars(NetPayOut, "###,###,###,##0"))

                        ' The running total is traced only when earlier tax payments this year
                        ' already exist.
                        If .YearsTaxPayments > TaxPayment Then
                            Trace(CurrentYear, .Title & ", Taxes running total = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
                        End If

                        If .AccountIsSourceOfPayoutFunds Then
                            Trace(CurrentYear, .Title & ", Ammount added to retirement expense pool = " & _
                                               FormatDollars(NetPayOut, "###,###,###,##0"))
                            Trace(CurrentYear, .Title & ", Retirement expense pool funding balance is = " & _
                                               FormatDollars(CurrentPayOutBalance, "###,###,###,##0"))
                            Trace(CurrentYear, .Title & ", Retirement expense pool current target balance = " & _
                                               FormatDollars(CurrentPayOutTarget, "###,###,###,##0"))
                        Else
                            Trace(CurrentYear, .Title & ", Not added to retirement expense pool")
                        End If
                    End If

                Case 43 'collect payouts
                    .CurrentBeneficialOwner = .Owner
                    NetPayOut = CollectPayouts(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject)

                Case 55 'fund account check
                Case 45 'reduce account balance
                Case 46 'reduce account income
                Case 47 'zero account balance
                Case 51 'cancel expected transfer in
                Case 52 'cancel expected transfer out
                Case 53 'account needs money
                    ' A shortfall has occurred during the year, and the account that needs the money wants to collect what is required
                    If OwnerAlive(CurrentYear, AcctObject) AndAlso .VariableAnnuity AndAlso (CurrentYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0) Then
                        .CurrentBeneficialOwner = .Owner

                        TransferOutTaxableAmount = CollectPayOutForShortfall(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)

                        If SwitchToReturnWithAmount = True Then
                            ' This is the only path that returns a nonzero amount. Every other
                            ' transaction returns the Decimal default of 0.
                            AnnuityAcctCalc = TransferOutTaxableAmount
                            GoTo LeavePoint
                        End If
                    End If

                Case 62 'collect payins into the annuity
                    TransferOutTaxableAmount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)
                    ' Payins raise the cumulative contribution basis, so they enlarge the untaxed
                    ' share at annuitization.
                    .CumulativeContributionValue += TransferOutTaxableAmount
                    Trace(CurrentYear, .Title & ", Cumulative contribution value increase = " & FormatDollars(TransferOutTaxableAmount, "###,###,###,##0"))
                    Trace(CurrentYear, .Title & ", New cumulative contribution value = " & FormatDollars(.CumulativeContributionValue, "###,###,###,##0"))

                Case 26 'receive transfers
                    If OwnerAlive(CurrentYear, AcctObject) AndAlso TransferInAmount > 0 Then
                        ' Only a variable annuity that has not been annuitized yet accepts transfers.
                        If .VariableAnnuity AndAlso (CurrentYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0) Then
                            ' An incoming transfer adds to both this year's receipts and the
                            ' contribution basis used for the exclusion ratio.
                            .YearsReceipts += TransferInAmount
                            .CumulativeContributionValue += TransferInAmount
                            Trace(CurrentYear, .Title & ", Received transfer = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
                            If .YearsReceipts > TransferInAmount Then Trace(CurrentYear, .Title & ", Receipts running total = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
                            Trace(CurrentYear, .Title & ", Cumulative contribution value increase = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
                            Trace(CurrentYear, .Title & ", New cumulative contribution value = " & FormatDollars(.CumulativeContributionValue, "###,###,###,##0"))
                        Else
                            .ReceiveTransferError = True
                            If .VariableAnnuity Then
                                UserErrorMsg(CurrentYear, "The variable annuity " & .Title & _
                                    " was annuitized in " & Format(.AnnuityCommencementYear, "") & " and started its distribution phase." & _
                                    " You have mistakenly specified a transfer from another account to this annuity in " & Format(CurrentYear, "") & "." & vbCrLf & "This transfer is ignored." & vbCrLf & "Plan calculation is in error.", AcctObject, CalculationCancelled)
                            Else
                                UserErrorMsg(CurrentYear, "The annuity " & .Title & _
                                    " can not receive transfers. You have mistakenly specified a transfer from another account to this annuity in " & Format(CurrentYear, "") _
                                    & "." & vbCrLf & "This transfer is ignored." & vbCrLf & "Plan calculation is in error.", AcctObject, CalculationCancelled)
                            End If
                            If CalculationCancelled Then GoTo LeavePoint
                        End If
                    End If
            End Select
        End With

LeavePoint:
    End Function

End Module
