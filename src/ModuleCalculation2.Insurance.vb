' Advances one insurance account through a yearly plan simulation, one transaction code per call.
' Code 1 resets the account and code 2 loads the year's parameters and rate of return. Codes 12,
' 62 and 26 take premiums or transfers in, 16 adds earnings on variable policies, and 20 tests for
' deaths and pays benefits. Code 3 closes the year and posts its records, 5 trims the record
' arrays, and 6 folds the account's rate into a global average. The year's running totals build up
' between code 2 and code 3, and InitializeYearlyVariables resets them.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.Office.Interop


Partial Module ModuleCalculation2

    ''' <summary>
    ''' Module-level day counter that code 2 clears at the start of every plan year.
    ''' </summary>
    Private FirstYearDayCount As Decimal
    Private LastYearDayCount As Decimal

    ''' <summary>
    ''' Returns the earnings from code 16 or whatever CollectPayins returns for codes 12 and 62, and
    ''' zero for every other code. The two ByRef payout values are only passed on to CollectPayins,
    ''' and TransferInAmount is read only by code 26.
    ''' </summary>
    Private Function InsuranceAcctCalc(ByRef AcctObject As PlanItem, ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal TransferInAmount As Decimal, Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal

        Dim CalculateEarnedInterest As Decimal

        With AcctObject
            ' Dormancy is checked against years strictly before the current one, so the year
            ' benefits are paid still runs its later codes, including the code 3 close. For
            ' example, dormant in 2030 means 2030 closes normally, while from 2031 only codes 1
            ' and 5 do anything.
            If .AccountIsDormantInYear > 0 AndAlso .AccountIsDormantInYear < CurrentYear AndAlso TransCode <> 1 AndAlso TransCode <> 5 Then
                'no transactions are allowed after account dormancy year, with the exceptions of initialization and summary calculations
            Else
                ' Stored on the account before branching, so the current code is on the object
                ' passed to the helpers below.
                .TransactionCode = TransCode
                Select Case TransCode
                    Case 1 'initialize
                        ' Parameter changes are merged before every death, error and benefit flag
                        ' is cleared, so a re-run starts from the same state as a fresh account.
                        MergeParamChangeDictionaries(AcctObject)
                        .OwnerDetailsObject = Nothing
                        .BenefitsDue = Nothing
                        .InsuredDied = False
                        .InsuredDeathYear = Nothing
                        .JointInsuredDied = False
                        .JointInsuredDeathYear = Nothing
                        .AccountIsDormantInYear = Nothing
                        .OwnerDied = False
                        .OwnerDeathYear = Nothing
                        .JointOwnerDied = False
                        .JointOwnerDeathYear = Nothing
                        .DeathNoticeRecieved = False
                        .MissingBeneficiary = False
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
                        .YearsStartingBalance = .StartingValue
                        ' A negative starting value is floored to zero because Nothing sets a
                        ' Decimal to 0.
                        If .YearsStartingBalance < 0 Then .YearsStartingBalance = Nothing
                        ' Arrays are shrunk to index 0 and their counts zeroed; code 3 grows them
                        ' again as years are posted.
                        .ReDimGraphLabelText(0)
                        .ReDimYearlyData(0)
                        .ReDimYearEndRecords(0)
                        .YearEndRecordCount = Nothing
                        .ReDimTransactionRecords(0)
                        .TransactionRecordCount = Nothing
                        .ClearErrorLog()
                    Case 2 'populate start values at the beginning of the plan year
                        .ParamData = GetThisYearsParamData(CurrentYear, AcctObject)
                        .TaxRateForThisAccount = GetPlanTaxRate(.ParamData)
                        .ROIForThisAccount = .ParamData.EarningsRate
                        ' These overrides run in sequence, so when several simulation modes are
                        ' set, the decision-rules rate wins over market simulation, which wins
                        ' over Monte Carlo.
                        If Globals.RunningMonteCarlo Then .ROIForThisAccount = GetRandomizedROI(AcctObject)
                        If Globals.RunningMarketSim Then .ROIForThisAccount = GetMarketSimulationROI(CurrentYear, AcctObject)
                        If Globals.RunningDecisionRules Then .ROIForThisAccount = GetDecisionRulesROI(CurrentYear, AcctObject)
                        FirstYearDayCount = Nothing

                        InitializeYearlyVariables(AcctObject)
                        .AccountIsSourceOfPayoutFunds = False
                        ' The owner is tested for death only until a death is found, so the first
                        ' death year is kept and never overwritten.
                        If .OwnerDied = False Then
                            .OwnerDied = TestForPersonDeath(.Owner, CurrentYear, AcctObject, False)
                            If .OwnerDied = True Then .OwnerDeathYear = CurrentYear
                        End If
                    Case 3 'end of the plan year
                        ' InsuredDeathYear is 0 until a death is recorded in code 20, so this
                        ' matches only in the actual year of death.
                        If .InsuredDeathYear = CurrentYear Then
                            LogOwnerDeath(CurrentYear, AcctObject, .InsuredPerson)
                            ' On a second-to-die policy where the other insured still lives, the
                            ' notice flag is cleared again, since no benefit is due yet.
                            If .SecondToDiePolicy = True AndAlso .JointInsuredDied = False Then .DeathNoticeRecieved = False
                        End If
                        If .JointInsuredDeathYear = CurrentYear Then
                            LogOwnerDeath(CurrentYear, AcctObject, .JointInsuredPerson)
                            If .SecondToDiePolicy = True AndAlso .InsuredDied = False Then .DeathNoticeRecieved = False
                        End If
                        ' Only variable policies recompute the ending balance from the year's
                        ' totals; other policies keep whatever ending balance was already set.
                        If .VariablePolicy = True Then
                            .YearsEndingBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                        End If
                        ' A negative ending balance is floored to zero before it is traced, posted
                        ' and carried forward.
                        If .YearsEndingBalance < 0 Then .YearsEndingBalance = Nothing

                        Trace(CurrentYear, .Title & ", YEAR END NUMBERS")
                        Trace(CurrentYear, .Title & ", Years Starting Balance = " & FormatDollars(.YearsStartingBalance, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Years Earnings = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Years Receipts = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Years Tax Payments = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Years Transfers = " & FormatDollars(.YearsTransfers, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Years Retiree Payout = " & FormatDollars(.YearsNetPayout, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & ", Years Ending Balance = " & FormatDollars(.YearsEndingBalance, "###,###,###,##0"))

                        ' Row 0 of the year-end array holds the header, so the first year lands in
                        ' row 1.
                        .YearEndRecordCount += 1

                        'redim the arrays if record count is higher than array element count
                        If .YearEndRecordCount > .UboundGraphLabelText() Then .ReDimGraphLabelText(.YearEndRecordCount + 20)
                        ' Arrays grow with 20 spare slots. For example, count 1 exceeds bound 0,
                        ' so the arrays become 21 long, and the next growth happens at count 22.
                        If .YearEndRecordCount > .UboundYearlyData() Then .ReDimYearlyData(.YearEndRecordCount + 20)
                        If .YearEndRecordCount > .UboundYearEndRecords() Then .ReDimYearEndRecords(.YearEndRecordCount + 20)

                        'post header row to year end array
                        If .YearEndRecordCount = 1 Then .PostYearEndRecords(0, "Year" & vbTab & "Start Balance" & vbTab & "Earnings" & vbTab & "Receipts" & vbTab & "Tax Payments" & vbTab & "Transfers Out" & vbTab & "Retiree Payout" & vbTab & "End Balance")

                        'post this year's values to result array
                        .PostYearEndRecords(CShort(.YearEndRecordCount), VB.Format(CurrentYear) & vbTab & VB.Format(.YearsStartingBalance, "###,###,###,##0") & vbTab & VB.Format(.YearsIncome, "###,###,###,##0") & vbTab & VB.Format(.YearsReceipts, "###,###,###,##0") & vbTab & VB.Format(.YearsTaxPayments, "###,###,###,##0") & vbTab & VB.Format(.YearsTransfers, "###,###,###,##0") & vbTab & VB.Format(.YearsNetPayout, "###,###,###,##0") & vbTab & VB.Format(.YearsEndingBalance, "###,###,###,##0"))

                        ' Inflows are earnings plus receipts, and outflows are taxes plus
                        ' transfers plus payout.
                        .PostYearlyData(CShort(.YearEndRecordCount), CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)

                        .PostGraphLabelText(.YearEndRecordCount, VB.Format(CurrentYear))

                        If .VariablePolicy Then
                            PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
                        Else
                            ' Non-variable policies leave transfers out of the outflow column of
                            ' the plan result record.
                            PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + 0 + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
                        End If

                        ' The closing balance becomes next year's opening balance before the
                        ' totals are cleared, so this ordering must be kept.
                        .YearsStartingBalance = .YearsEndingBalance
                        InitializeYearlyVariables(AcctObject)
                    Case 5 'final summary calculations
                        'resize the arrays to save storage space
                        .ReDimGraphLabelText(.YearEndRecordCount)
                        .ReDimYearlyData(.YearEndRecordCount)
                        .ReDimYearEndRecords(.YearEndRecordCount)
                        .ReDimTransactionRecords(.TransactionRecordCount)
                    Case 6 'running average of the insurance rate of return
                        ' Rebuilds the sum from the previous average and count, adds this rate,
                        ' then divides by the new count. For example, average 0.050 over 2
                        ' accounts plus 0.080 gives 0.180 / 3 = 0.060. The result is rounded to
                        ' three decimals on every call.
                        Globals.InsuranceROI = Globals.InsuranceROI * Globals.InsuranceCount
                        Globals.InsuranceROI = Globals.InsuranceROI + .ROIForThisAccount
                        Globals.InsuranceCount += 1
                        Globals.InsuranceROI = System.Math.Round(Globals.InsuranceROI / Globals.InsuranceCount, 3)
                    ' Premium collection and its return value are handled entirely by
                    ' CollectPayins.
                    Case 12
                        'collect premiums paid into the account
                        CalculateEarnedInterest = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)
                    ' Codes with empty branches are accepted and change nothing except
                    ' TransactionCode, and they return zero.
                    Case 15
                    Case 16
                        ' Earnings accrue only for variable policies whose owner is alive this
                        ' year.
                        If OwnerAlive(CurrentYear, AcctObject) = True AndAlso .VariablePolicy = True Then
                            Dim CurrentBalance As Decimal
                            ' The balance includes everything already posted this year, so
                            ' earnings depend on whether receipts were recorded before this code.
                            ' For example, a start of 10,000 plus receipts of 2,000 at a rate of
                            ' 0.05 earns 600.
                            CurrentBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                            If Globals.AddThisYearRoi = True Then
                                CalculateEarnedInterest = System.Math.Round(CurrentBalance * .ROIForThisAccount, 0)
                            Else
                                ' In the first plan year the earnings are scaled by the fraction
                                ' of the year covered. For example, 0.5 times 12,000 times 0.05
                                ' gives 300.
                                CalculateEarnedInterest = System.Math.Round(Globals.FractionalPartOfFirstYearCalculated * CurrentBalance * .ROIForThisAccount, 0)
                                Trace(CurrentYear, .Title & ", First plan year only gets " & FormatPercent(Globals.FractionalPartOfFirstYearCalculated) & " fraction part of earnings")
                            End If
                            .YearsIncome += CalculateEarnedInterest

                            Trace(CurrentYear, .Title & ", Current balance = " & FormatDollars(CurrentBalance, "###,###,###,##0"))
                            Trace(CurrentYear, .Title & ", Current ROI rate = " & FormatPercent(.ROIForThisAccount))
                            Trace(CurrentYear, .Title & ", Earned income = " & FormatDollars(CalculateEarnedInterest, "###,###,###,##0"))
                            ' The running total is traced only when earlier earnings were already
                            ' posted this year.
                            If .YearsIncome > CalculateEarnedInterest Then Trace(CurrentYear, .Title & ", Earnings running total = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
                            Trace(CurrentYear, .Title & ", New balance = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))
                        End If
                    Case 17
                    Case 20
                        ' BenefitsDue stays 0 until a benefit year is set, and once it is set, no
                        ' more deaths are tested.
                        If .BenefitsDue = 0 Then
                            If .InsuredDied = False Then
                                ' When the owner is not the insured, the notice flag is reset
                                ' before each yearly death test.
                                If .Owner <> .InsuredPerson Then .DeathNoticeRecieved = False
                                .InsuredDied = TestForPersonDeath(.InsuredPerson, CurrentYear, Nothing, False)
                                If .InsuredDied = True Then .InsuredDeathYear = CurrentYear
                            End If
                            If .JointInsuredDied = False AndAlso .SecondToDiePolicy = True Then
                                If .Owner <> .JointInsuredPerson Then .DeathNoticeRecieved = False
                                .JointInsuredDied = TestForPersonDeath(.JointInsuredPerson, CurrentYear, Nothing, False)
                                If .JointInsuredDied Then .JointInsuredDeathYear = CurrentYear
                            End If

                            ' Benefits fall due the year after the death. For example, an insured
                            ' dying in 2030 triggers payment in 2031. Straight life requires a
                            ' single-insured policy, and variable policies need only the insured's
                            ' death. Second-to-die policies need both deaths, with one of them in
                            ' the prior year.
                            If .InsuredDied = True AndAlso .InsuredDeathYear + 1 = CurrentYear AndAlso .StraightLifePolicy = True AndAlso .SecondToDiePolicy = False Then
                                .BenefitsDue = CurrentYear
                            ElseIf .InsuredDied = True AndAlso .InsuredDeathYear + 1 = CurrentYear AndAlso .VariablePolicy = True Then
                                .BenefitsDue = CurrentYear
                            ElseIf .InsuredDied = True AndAlso .JointInsuredDied = True AndAlso .SecondToDiePolicy = True AndAlso (.InsuredDeathYear + 1 = CurrentYear OrElse .JointInsuredDeathYear + 1 = CurrentYear) Then
                                .BenefitsDue = CurrentYear
                            End If
                        End If
                        ' The payout happens once, because setting the dormancy year blocks all
                        ' later years' codes.
                        If .BenefitsDue = CurrentYear Then
                            .CurrentBeneficialOwner = .Owner
                            .TotalBeneficiaryAmount = FigureInsuranceBenefitAmount(AcctObject)
                            PayOutAllBeneficiaries(TransCode, CurrentYear, AcctObject)
                            ' Marks the account dormant in the payout year, so later years accept
                            ' only codes 1 and 5.
                            .AccountIsDormantInYear = CurrentYear
                        End If
                    Case 22, 24
                    Case 41
                    Case 43
                    Case 55
                    Case 45
                    Case 46
                    Case 47
                    Case 51
                    Case 52
                    Case 53
                    Case 62
                        'collect premiums paid into the account
                        CalculateEarnedInterest = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)
                    Case 26
                        If TransferInAmount > 0 Then
                            Trace(CurrentYear, .Title & ", Received transfer = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
                            ' The premium total before this transfer is kept so that the
                            ' running-total trace fires only when an earlier premium was already
                            ' received this year.
                            Dim PreviousYearsPremiumTotal As Decimal = .YearlyPremiumReceipts
                            'if this is a universal policy and the deposit was too big for a premium payment update the cash value
                            'with any excess money.
                            If .VariablePolicy = True AndAlso TransferInAmount > .PremiumAmount - .YearlyPremiumReceipts Then
                                Dim ExcessMoney As Decimal
                                ExcessMoney = TransferInAmount - (.PremiumAmount - .YearlyPremiumReceipts)
                                .YearsReceipts += ExcessMoney
                                .YearlyPremiumReceipts = .PremiumAmount
                                Trace(CurrentYear, .Title & ", Excess payment = " & FormatDollars(ExcessMoney, "###,###,###,##0"))
                                If .YearsReceipts > ExcessMoney Then Trace(CurrentYear, .Title & ", Excess payment (cash value) running total = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
                                ' The premium share is traced only when part of the transfer went
                                ' to the remaining premium.
                                If TransferInAmount > ExcessMoney Then Trace(CurrentYear, .Title & ", Premium payment = " & FormatDollars(TransferInAmount - ExcessMoney, "###,###,###,##0"))
                            Else
                                Trace(CurrentYear, .Title & ", Premium payment = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
                                .YearlyPremiumReceipts += TransferInAmount
                            End If

                            'record premiums only documentation
                            If PreviousYearsPremiumTotal > 0 AndAlso .YearlyPremiumReceipts > PreviousYearsPremiumTotal Then
                                Trace(CurrentYear, .Title & ", Premiums running total = " & FormatDollars(.YearlyPremiumReceipts, "###,###,###,##0"))
                            End If

                        End If
                End Select
            End If
        End With

        ' CalculateEarnedInterest is only assigned in codes 12, 16 and 62, so all other codes
        ' return its default of zero.
        Return CalculateEarnedInterest
    End Function

End Module
