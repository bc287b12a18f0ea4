' IraAcctCalc applies one transaction code per call to an IRA-style account, changing that year's
' running totals: starting balance, income, receipts, tax payments, transfers and net payout. The
' caller drives the codes in order. Initialization resets the flags and records. GetParmInfo loads
' the year's rates and checks for the owner's death. Earnings, payout, tax and transfer codes then
' adjust the totals. YearEndProcessing computes the ending balance, posts the records and rolls
' that balance into next year's start. CurrentPayOutBalance and CurrentPayOutTarget are passed by
' reference, so amounts collected here raise the caller's running payout toward its target.
Option Strict Off
Option Explicit On

Partial Module ModuleCalculation2
	''' <summary>
	''' Module-level value shared across this partial module; it is reset to zero each time a year's
	''' parameters are loaded.
	''' </summary>
	Private t As Decimal

#Region "IRA transactions"
	''' <summary>
	''' Returns a nonzero amount only for codes 44 to 47 when SwitchToReturnWithAmount is True;
	''' every other path leaves the Decimal default of zero.
	''' </summary>
	Friend Function IraAcctCalc(ByRef AcctObject As PlanItem, ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal TransferInAmount As Decimal, Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal
		
		Dim IraSourceBalance As Decimal
		Dim IraTaxes As Decimal
		Dim PayInAmount As Decimal
		Dim PayInString As String
		
		With AcctObject
			
			' Once an account has gone dormant, every later year skips all codes except
			' initialization and XCurrentPayout. Because the test is "less than", codes in the
			' dormant year itself still run: dormant in 2030 means 2030 is processed and 2031
			' onward is skipped.
			If .AccountIsDormantInYear > 0 And .AccountIsDormantInYear < CurrentYear And TransCode <> TransCodes.InitializeTransferAccount And TransCode <> TransCodes.XCurrentPayout Then
				'If chase date has happened the transactions dissolve
			Else
				' Recorded for every processed code, including codes that fall through to Case
				' Else or to the empty cases.
				.TransactionCode = TransCode
				Select Case TransCode
						
					Case TransCodes.InitializeTransferAccount '1 'Initialize/Reset variables
						'Reset some flags to initial states
						
						'merge any pending account paramater changes in here
						MergeParamChangeDictionaries(AcctObject)
						
						.OwnerDetailsObject = Nothing
						
						' Every payout, death and error flag is cleared so that a rerun of the
						' plan starts from the same state as the first run.
						.PayoutOptionError = False
						.PayoutStartYear = 0
						.PayoutDivisor = 0
						.MayWithdraw = False
						.MustWithdraw = False
						.MustWithdrawAll = False
						.ElectivePayoutDivisor = 0
						.OwnerYearsLeft = 0
						' Clearing the dormant year here reactivates the account; initialization
						' is reachable because it is exempt from the dormancy test above.
						.AccountIsDormantInYear = 0
						.OwnerDied = False
						.OwnerDeathYear = 0
						.JointOwnerDied = False
						.JointOwnerDeathYear = 0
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
						
						'Sets IRS cost basis info
						.AdjustedCostBasis = .CostBasis
						.YearsStartingBalance = .StartingValue
						' A negative starting value is clamped to zero before any earnings or
						' payouts are computed from it.
						If .YearsStartingBalance < 0 Then .YearsStartingBalance = 0
						
						' Arrays shrink to zero and the counts reset, so the first year-end record
						' lands at index 1 and index 0 stays free for the header row.
						.ReDimGraphLabelText(0)
						
						.ReDimYearlyData(0)
						.ReDimYearEndRecords(0)
						.YearEndRecordCount = 0
						.ReDimTransactionRecords(0)
						.TransactionRecordCount = 0
						.ClearErrorLog()
						
						TestLifeExpectancyOptions(CurrentYear, AcctObject)
						
					Case TransCodes.GetParmInfo '2
						.ParamData = GetThisYearsParamData(CurrentYear, AcctObject)
						.TaxRateForThisAccount = GetPlanTaxRate(.ParamData)
						.ROIForThisAccount = .ParamData.EarningsRate
						
						If RunningMonteCarlo Then .ROIForThisAccount = GetRandomizedROI(AcctObject)
						If RunningMarketSim Then .ROIForThisAccount = GetMarketSimulationROI(CurrentYear, AcctObject)
						
						If RunningDecisionRules Then .ROIForThisAccount = DecisionRules.GetDecisionRulesROI(CurrentYear, AcctObject)
						
						' Yearly totals and the elective amount are zeroed before the death test
						' and the divisor calculation run for this year.
						t = 0
						InitializeYearlyVariables(AcctObject)
						.YearsElectiveMoneyAmount = 0
						
						'Make sure that we can still use the previous death year if there is one
						If .OwnerDied = False Then
							.OwnerDied = TestForPersonDeath(.Owner, CurrentYear, AcctObject, False)
							If .OwnerDied = True Then
								.OwnerDeathYear = CurrentYear
							End If
						End If
						
						' Runs after the death test so the withdrawal divisor sees this year's
						' death status.
						DetermineDivisorForIraWithdrawals(CurrentYear, AcctObject)
						
					Case TransCodes.YearEndProcessing '3 'Wrap up calcluations, write year end records
						If .OwnerDeathYear = CurrentYear Then
							LogOwnerDeath(CurrentYear, AcctObject, "")
						End If
						
						' Example: start 10,000 + income 700 + receipts 0 - taxes 200 - transfers
						' 0 - payout 1,500 = 9,000. A negative result is clamped to zero.
						.YearsEndingBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
						If .YearsEndingBalance < 0 Then .YearsEndingBalance = 0
						
						Trace(CurrentYear, .Title & ", YEAR END NUMBERS")
						Trace(CurrentYear, .Title & ", Years Starting Balance = " & FormatDollars(.YearsStartingBalance, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", Years Earnings = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", Years Receipts = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", Years Tax Payments = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", Years Transfers = " & FormatDollars(.YearsTransfers, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", Years Retiree Payout = " & FormatDollars(.YearsNetPayout, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", Years Ending Balance = " & FormatDollars(.YearsEndingBalance, "###,###,###,##0"))
						
						.YearEndRecordCount = .YearEndRecordCount + 1 'Increment the year end record count
						' Arrays grow 20 slots past the count, so they are resized only about once
						' every 20 years of records.
						If .YearEndRecordCount > .UboundGraphLabelText Then .ReDimGraphLabelText(.YearEndRecordCount + 20)
						If .YearEndRecordCount > .UboundYearlyData Then .ReDimYearlyData(.YearEndRecordCount + 20)
						If .YearEndRecordCount > .UboundYearEndRecords Then .ReDimYearEndRecords(.YearEndRecordCount + 20)
						
						' The tab-separated header goes to index 0 only with the first year-end
						' record; its payout column label depends on whether this account funds
						' the retiree payout.
						If .YearEndRecordCount = 1 Then
							
							If .AccountIsSourceOfPayoutFunds Then
								PayInString = "Retiree Payout"
							Else
								PayInString = "Payout To Self"
							End If
							
							.PostYearEndRecords(0, "Year" & Chr(9) & "Start Balance" & Chr(9) & "Earnings" & Chr(9) & "Receipts" & Chr(9) & "Tax Payments" & Chr(9) & _
							"Transfers Out" & Chr(9) & PayInString & Chr(9) & "End Balance")
							
						End If
						
						.PostYearEndRecords(CShort(.YearEndRecordCount), Format(CurrentYear) & Chr(9) & Format(.YearsStartingBalance, "###,###,###,##0") & Chr(9) & Format(.YearsIncome, "###,###,###,##0") & Chr(9) & Format(.YearsReceipts, "###,###,###,##0") & Chr(9) & Format(.YearsTaxPayments, "###,###,###,##0") & Chr(9) & Format(.YearsTransfers, "###,###,###,##0") & Chr(9) & Format(.YearsNetPayout, "###,###,###,##0") & Chr(9) & Format(.YearsEndingBalance, "###,###,###,##0"))
						
						' Inflows are posted as income plus receipts and outflows as taxes plus
						' transfers plus payout, with net payout also posted on its own.
						.PostYearlyData(CShort(.YearEndRecordCount), CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
						.PostGraphLabelText(.YearEndRecordCount, Format(CurrentYear))
						
						PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
						
						'Setup starting data for next year
						.YearsStartingBalance = .YearsEndingBalance
						
						InitializeYearlyVariables(AcctObject)
						
					Case TransCodes.XCurrentPayout '5
						
						' Trims the record arrays to their used counts; like initialization, this
						' code is exempt from the dormancy test.
						.ReDimGraphLabelText(.YearEndRecordCount)
						.ReDimYearlyData(.YearEndRecordCount)
						.ReDimYearEndRecords(.YearEndRecordCount)
						.ReDimTransactionRecords(.TransactionRecordCount)
						
					Case TransCodes.MakeContributions ' = 6
						
						' Keeps a running average ROI per group, Roth or other, rounded to three
						' places. Example: average 0.05 over 2 accounts plus a new 0.08 gives
						' (0.10 + 0.08) / 3 = 0.06.
						If .RothIRA Or .Roth401kPlan Then
							IraRothROI = IraRothROI * IraRothCount
							IraRothROI = IraRothROI + .ROIForThisAccount
							IraRothCount = IraRothCount + 1
							IraRothROI = System.Math.Round(IraRothROI / IraRothCount, 3)
						Else
							IraNormalROI = IraNormalROI * IraNormalCount
							IraNormalROI = IraNormalROI + .ROIForThisAccount
							IraNormalCount = IraNormalCount + 1
							IraNormalROI = System.Math.Round(IraNormalROI / IraNormalCount, 3)
						End If
						
					Case TransCodes.OwnerWithdrawaAllMoney '12 'Self payouts
						PayInAmount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)
						
					Case TransCodes.TestForTaxCalc ' = 60
						' Applies only to a Roth IRA with a living owner. It covers the shortfall
						' between target and balance, capped at the account's current balance.
						' Example: target 5,000, balance 3,000 and 1,200 available pays 1,200. A
						' shortfall of zero or less pays nothing.
						If OwnerAlive(CurrentYear, AcctObject) = True AndAlso .RothIRA Then
							
							IraSourceBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
							IraTaxes = CurrentPayOutTarget - CurrentPayOutBalance
							If IraSourceBalance < IraTaxes Then IraTaxes = IraSourceBalance
							
							If IraTaxes > 0 Then
								CurrentPayOutBalance = CurrentPayOutBalance + IraTaxes
								.YearsTaxPayments = .YearsTaxPayments + IraTaxes
								Trace(CurrentYear, .Title & ", Pays " & FormatDollars(IraTaxes, "###,###,###,##0") & " towards IRA distribution tax")
								.LogJournalEntry(CurrentYear, IraTaxes, "Withdrawal towards an IRA distribution tax")
							End If
							
						End If
						
					Case TransCodes.AccountMultiplier '15
						PayInAmount = CollectDeposits(TransCode, CurrentYear, AcctObject)
						
					Case TransCodes.CalculateEarnings ' = 16
						If OwnerAlive(CurrentYear, AcctObject) = True Then
							
							' The balance already includes earnings added earlier this year, so a
							' second call in the same year compounds on them.
							IraSourceBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
							
							' In a partial first year, earnings are prorated. Example: balance
							' 10,000, ROI 0.06 and fraction 0.5 give 300. Both branches round to
							' whole dollars.
							If AddThisYearRoi Then
								'if adding ROI this year then add in plan time gone by back in
								PayInAmount = Math.Round(IraSourceBalance * .ROIForThisAccount, 0)
							Else
								'adding in ROI to only fraction part of the year since plan start
								PayInAmount = Math.Round(FractionalPartOfFirstYearCalculated * IraSourceBalance * .ROIForThisAccount, 0)
								Trace(CurrentYear, .Title & ", First plan year only gets " & FormatPercent(FractionalPartOfFirstYearCalculated) & " fraction part of earnings")
							End If
							
							.YearsIncome = .YearsIncome + PayInAmount
							Trace(CurrentYear, .Title & ", Current balance = " & FormatDollars(IraSourceBalance, "###,###,###,##0"))
							Trace(CurrentYear, .Title & ", Current ROI rate = " & FormatPercent(.ROIForThisAccount))
							Trace(CurrentYear, .Title & ", Earned income = " & FormatDollars(PayInAmount, "###,###,###,##0"))
							' The running-total trace appears only when earlier earnings were
							' already added this year.
							If .YearsIncome > PayInAmount Then
								Trace(CurrentYear, .Title & ", Earnings running total = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
							End If
							Trace(CurrentYear, .Title & ", New balance = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))
							
						End If
						
					' Rollover has no action here; the code is only recorded on the account.
					Case TransCodes.Rollover '17
					Case TransCodes.DeathWithdrawal '21
						' Pays beneficiaries from the starting balance only in the year after the
						' owner's death. For example, a death in 2030 pays out in 2031. The
						' account is then marked dormant, which stops processing from 2032 on.
						If OwnerAlive(CurrentYear, AcctObject) = False And .OwnerDeathYear + 1 = CurrentYear Then
							.CurrentBeneficialOwner = .Owner
							.TotalBeneficiaryAmount = .YearsStartingBalance
							PayOutAllBeneficiaries(TransCode, CurrentYear, AcctObject)
							.AccountIsDormantInYear = CurrentYear
						End If
						
					' Transfer and AccountMaxCheck share one path, with the owner set as the
					' beneficial owner before transfers are paid out.
					Case TransCodes.Transfer, TransCodes.AccountMaxCheck ' = 22, 24 IRA TRANSFER
						.CurrentBeneficialOwner = .Owner
						PayOutAllTransfers(TransCode, CurrentYear, AcctObject)
						
					Case TransCodes.AddTransferIn ' = 41
						
					Case TransCodes.CollectPayouts '43 'PayOutBalance
						.CurrentBeneficialOwner = .Owner
						PayInAmount = CollectPayouts(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject)
						
					Case TransCodes.CollectIRASustainedPayout ' = 44 'Sustained Payout
						
						.CurrentBeneficialOwner = .Owner
						' When SwitchToReturnWithAmount is True, the amount collected becomes the
						' function's return value. Codes 44 to 47 all follow this same pattern.
						PayInAmount = CollectPayOutFromIRA(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
						If SwitchToReturnWithAmount = True Then
							IraAcctCalc = PayInAmount
							GoTo IraXit
						End If
						
					Case TransCodes.CollectIRAElectivePayout ' = 45 'Desired IRA Payout
						.CurrentBeneficialOwner = .Owner
						PayInAmount = CollectPayOutFromIRA(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
						If SwitchToReturnWithAmount = True Then
							IraAcctCalc = PayInAmount
							GoTo IraXit
						End If
						
					Case TransCodes.CollectIRAMustWithdrawAmount ' = 46
						.CurrentBeneficialOwner = .Owner
						PayInAmount = CollectPayOutFromIRA(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
						If SwitchToReturnWithAmount = True Then
							IraAcctCalc = PayInAmount
							GoTo IraXit
						End If
						
					Case TransCodes.CollectIRARequiredMinPayout ' = 47 'Required Minimum Payout (IRS regulations)
						.CurrentBeneficialOwner = .Owner
						PayInAmount = CollectPayOutFromIRA(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
						If SwitchToReturnWithAmount = True Then
							IraAcctCalc = PayInAmount
							GoTo IraXit
						End If
						
					' The premium codes 51, 52, 53 and 55 are deliberately left without action for
					' this account type.
					Case TransCodes.XPayLtcPremiumFromIraA ' = 51 'Skip these codes
					Case TransCodes.XPayLtcPremiumFromIraMinDist ' = 52 'Skip these codes
					Case TransCodes.XPayLtcPremiumFromIraSustained ' = 53 'Skip these codes
					Case TransCodes.XPayLtcPremiumFromIraRule ' = 55 'Skip these codes
						
					Case TransCodes.ReceiveTransfer '26 'Receive Transfer
						
						' A transfer amount of zero or less leaves receipts unchanged.
						If TransferInAmount > 0 Then
							
							.YearsReceipts = .YearsReceipts + TransferInAmount
							
							Trace(CurrentYear, .Title & ", Received transfer = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
							' The running-total trace appears only when earlier receipts were
							' already added this year.
							If .YearsReceipts > TransferInAmount Then
								Trace(CurrentYear, .Title & ", Receipts running total = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
							End If
							
						End If
						
					Case TransCodes.CollectTransferIn '62
						PayInAmount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)
					' Unlisted codes do nothing beyond the TransactionCode already recorded above.
					Case Else
				End Select
			End If
			
		End With
IraXit: 
	End Function
#End Region
	
End Module
