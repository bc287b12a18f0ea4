' Advances one asset account through the yearly calculation cycle, one transaction code per call,
' keeping its running totals in the account's Years* fields. Code 1 resets the account before a
' run. Code 2 loads the year's parameters and rate of return and tests for deaths. The in-year
' codes then add earnings, pay-ins, payouts, transfers and receipts. Code 3 closes the year, posts
' its records and carries the ending balance into the next year. Code 2 must run before 16 because
' 16 uses the ROI set there, and death flags set in 2 are only acted on in 3.
Option Strict Off
Option Explicit On

Partial Module ModuleCalculation2

	'REMARK 2.1.72 not tax relevant
	Private Function AssetAcctCalc(ByRef AcctObject As PlanItem, ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal TransferInAmount As Decimal, Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal
		'TransferInAmount - when receiving a transfer, this function does not determine this amount
		Dim FundSource As String
		' All locals start at zero on each call, so tax totals such as StTaxAmount never carry
		' over between calls.
		Dim BaseValue As Decimal
		Dim CurrentYearOwner As String
		Dim WithdrawalBalance As Decimal
		Dim RealizedGain, DividendPart As Decimal
		Dim StTaxAmount As Decimal
		Dim LtTaxAmount, LtTaxRate As Decimal
		Dim DvTaxAmount As Decimal
		Dim StTaxableGainNet As Decimal
		Dim DividendTaxRate, StTaxRate, ShortTermTaxAmount As Decimal
		Dim LongTermGainPart, ShortTermGainPart, TaxFreeGainPart As Decimal
		Dim CollectedPayoutAmount, CollectedAmount As Decimal

		With AcctObject

			'REMARK 2.1.73 not tax relevant
			If .AccountIsDormantInYear > 0 Then
				' An account goes dormant in code 21, once beneficiaries are paid. In any later
				' year only reset (1) and finalisation (5) still run; for example, dormant in 2030
				' means a code 16 call for 2031 returns 0 at once.
				If .AccountIsDormantInYear < CurrentYear Then
					If Not TransCode = 1 Then
						If Not TransCode = 5 Then
							Exit Function
						End If
					End If
				End If
			End If

			' Stored before dispatch, so even codes with no work below leave the latest code on
			' the account.
			.TransactionCode = TransCode
			Select Case TransCode

				Case 1

					' Parameter changes are merged first, before the account is reset to its
					' initial state.
					MergeParamChangeDictionaries(AcctObject)

					' Owner details are dropped because the owner and joint owner are reset to
					' their initial values just below.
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

					' The adjusted basis restarts from the entered cost basis. Case 16 and case 26
					' add to it during the run.
					.AdjustedCostBasis = .CostBasis
					.YearsStartingBalance = .StartingValue

					' A negative entered start value is treated as an empty account.
					If .YearsStartingBalance < 0 Then
						.YearsStartingBalance = 0
					End If

					' Trust totals are assigned, not added, from this account's clamped start
					' value. Value and basis both start at that figure.
					If .IrrevocableTrust Then
						OverAllIrrevocableTrustStartValue = .YearsStartingBalance
						OverAllIrrevocableTrustBasis = .YearsStartingBalance
					End If

					' All record arrays are cut back to index 0 and their counts zeroed. Case 3
					' grows them again year by year.
					.ReDimGraphLabelText(0)
					.ReDimYearlyData(0)
					.ReDimYearEndRecords(0)
					.YearEndRecordCount = 0
					.ReDimTransactionRecords(0)
					.TransactionRecordCount = 0
					.ClearErrorLog()

					TestAssetAccountSpecifications(CurrentYear, AcctObject)

					' A third-party owner error only raises the module-level cancel flag; this
					' call still finishes normally.
					If ThirdPartyOwnerError(AcctObject) Then CalculationCancelled = True

				Case 2

					' The tax rate and the default ROI both come from this year's parameter set.
					.ParamData = GetThisYearsParamData(CurrentYear, AcctObject)

					.TaxRateForThisAccount = ModuleSubRoutines.GetPlanTaxRate(.ParamData)

					.ROIForThisAccount = .ParamData.EarningsRate

					' The simulation modes override the parameter ROI in order. If several flags
					' are on, the decision-rules rate is the one kept.
					If RunningMonteCarlo Then
						.ROIForThisAccount = ModuleNormalDistribution.GetRandomizedROI(AcctObject)
					End If

					If RunningMarketSim Then
						.ROIForThisAccount = MarketSimulation.GetMarketSimulationROI(CurrentYear, AcctObject)
					End If

					If RunningDecisionRules Then
						.ROIForThisAccount = DecisionRules.GetDecisionRulesROI(CurrentYear, AcctObject)
					End If

					r = 0

					' Zeroed each year because case 16 accumulates the after-tax realized gain
					' into it.
					.NetRealizedGain = 0

					InitializeYearlyVariables(AcctObject)

					' The joint owner is only tested while the owner is alive, a joint owner is
					' named and that joint owner is not yet marked dead.
					If Not .OwnerDied Then
						If Len(.JointOwner) > 0 Then
							If Not .JointOwnerDied Then
								If TestForPersonDeath(.JointOwner, CurrentYear, AcctObject, False) Then

									'If this account is set for a joint trust to succede
									'then give the account to the joint owner and switch names
									If .JointTrustTerminating Then
										CurrentYearOwner = .JointOwner
										.JointOwner = .Owner
										.Owner = CurrentYearOwner

										'Place the account as owner Being dead in order 
										'for the joint owner to now be the beneficial owner
										.OwnerDied = True
										.OwnerDeathYear = CurrentYear
									Else
										' Otherwise only the joint owner is marked dead.
										' LogJointOwnerDeath makes case 3 log it later in the same
										' year.
										If Not .JointOwnerDied Then
											.JointOwnerDied = True
											.JointOwnerDeathYear = CurrentYear
											.LogJointOwnerDeath = True
										End If
									End If
								End If
							End If
						End If
					End If

					' The owner is tested only if not already dead, including deaths just recorded
					' by the joint-trust swap above.
					If Not .OwnerDied Then
						.OwnerDied = TestForPersonDeath(.Owner, CurrentYear, AcctObject, False)
						If .OwnerDied Then
							If Len(.JointOwner) = 0 Then
								.OwnerDeathYear = CurrentYear
							Else
								'If this account is set for a joint trust to succede
								'then don't change the owner-name. Leave it as the dead person
								'to carry out annuity payments                               
								If .JointTrustTerminating Then
									.OwnerDeathYear = CurrentYear
								Else
									.OwnerDeathYear = CurrentYear
									If Not .JointOwnerDied Then
										.SwitchToJointOwner = True
									End If
								End If
							End If
						End If
					End If

				Case 3

					' The owner's death is logged here before any swap below, while the dead owner
					' is still in the Owner slot.
					If .OwnerDeathYear = CurrentYear Then
						LogOwnerDeath(CurrentYear, AcctObject, "")
					End If

					' A joint owner's death is logged under the joint owner's name, and the notice
					' flag is cleared afterwards.
					If .LogJointOwnerDeath Then
						.LogJointOwnerDeath = False
						LogOwnerDeath(CurrentYear, AcctObject, .JointOwner)
						.DeathNoticeRecieved = False
					End If

					' The deferred swap makes the survivor the owner. The dead person's flags and
					' death year move to the joint slots, so next year's code 2 tests only the
					' survivor.
					If .SwitchToJointOwner Then
						.SwitchToJointOwner = False
						CurrentYearOwner = .JointOwner
						.JointOwner = .Owner
						.Owner = CurrentYearOwner
						.JointOwnerDied = .OwnerDied
						.JointOwnerDeathYear = .OwnerDeathYear
						.OwnerDeathYear = 0
						.OwnerDied = False
						.DeathNoticeRecieved = False
					End If

					'Set ending balance item
					.YearsEndingBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

					' An ending balance is never negative. An account whose total balance is spent
					' yearly always ends at zero.
					If .YearsEndingBalance < 0 Then
						.YearsEndingBalance = 0
					End If

					If .TotalBalanceIsSpentYearly Then
						.YearsEndingBalance = 0
					End If

					Trace(CurrentYear, .Title & ", YEAR END NUMBERS")
					Trace(CurrentYear, .Title & ", Years Starting Balance = " & FormatDollars(.YearsStartingBalance, "###,###,###,##0"))
					Trace(CurrentYear, .Title & ", Years Gross Earnings = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
					Trace(CurrentYear, .Title & ", Years Net Earnings = " & FormatDollars(.YearsNetEarnings, "###,###,###,##0"))
					Trace(CurrentYear, .Title & ", Years Receipts = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
					Trace(CurrentYear, .Title & ", Years Tax Payments = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
					Trace(CurrentYear, .Title & ", Years Transfers = " & FormatDollars(.YearsTransfers, "###,###,###,##0"))
					Trace(CurrentYear, .Title & ", Years Retiree Payout = " & FormatDollars(.YearsNetPayout, "###,###,###,##0"))
					Trace(CurrentYear, .Title & ", Years Ending Balance = " & FormatDollars(.YearsEndingBalance, "###,###,###,##0"))
					If .AdjustedCostBasis > 0 Then
						Trace(CurrentYear, .Title & ", Years Ending Cost Basis = " & FormatDollars(.AdjustedCostBasis, "###,###,###,##0"))
					End If

					' One year-end record is added per year. The three arrays grow in steps: count
					' 1 over upper bound 0 resizes to 21, and the next resize comes at count 22,
					' to 42.
					.YearEndRecordCount = .YearEndRecordCount + 1

					If .YearEndRecordCount > .UboundGraphLabelText() Then
						.ReDimGraphLabelText(CShort(.YearEndRecordCount + 20))
					End If

					If .YearEndRecordCount > .UboundYearlyData() Then
						.ReDimYearlyData(CShort(.YearEndRecordCount + 20))
					End If

					If .YearEndRecordCount > .UboundYearEndRecords() Then
						.ReDimYearEndRecords(CShort(.YearEndRecordCount + 20))
					End If

					' The header row goes at index 0 with the first year only. Its earnings and
					' payout column titles depend on the account flags, and CurrentYearOwner is
					' reused here only to hold a column title.
					If .YearEndRecordCount = 1 Then

						FundSource = ""
						CurrentYearOwner = ""

						If .TaxNormalLongTermRealizedGains Then
							FundSource = "Asset Gain"
						Else
							FundSource = "Earnings"
						End If

						If .AccountIsSourceOfPayoutFunds Then
							CurrentYearOwner = "Retiree Payout"
						Else
							CurrentYearOwner = "Payout To Self"
						End If

						.PostYearEndRecords(0, "Year" & vbTab & "Start Balance" & vbTab & FundSource & vbTab & "Receipts" & vbTab & "Tax Payments" & vbTab & "Transfers Out" & vbTab & CurrentYearOwner & vbTab & "End Balance")

					End If

					' Each year gets one tab-separated row at the index of its record count,
					' matching the header's eight columns.
					.PostYearEndRecords(CShort(.YearEndRecordCount), Format(CurrentYear, "") & vbTab & Format(.YearsStartingBalance, "###,###,###,##0") & vbTab & Format(.YearsIncome, "###,###,###,##0") & vbTab & Format(.YearsReceipts, "###,###,###,##0") & vbTab & Format(.YearsTaxPayments, "###,###,###,##0") & vbTab & Format(.YearsTransfers, "###,###,###,##0") & vbTab & Format(.YearsNetPayout, "###,###,###,##0") & vbTab & Format(.YearsEndingBalance, "###,###,###,##0"))

					'Post Yearly data
					.PostYearlyData(CShort(.YearEndRecordCount), CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
					.PostGraphLabelText(.YearEndRecordCount, Format(CurrentYear, ""))

					' A spent-yearly account also reports its receipts as outflow, and logs them
					' as spent.
					If .TotalBalanceIsSpentYearly Then
						PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsReceipts + .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
						If .YearsReceipts > 0 Then
							.LogJournalEntry(CurrentYear, .YearsReceipts, "Withdrawn and spent this year")
						End If
					Else
						' Non-trust accounts owned by a spouse report full figures. All others
						' report only their payout, with zero balances and growth.
						If Not .IrrevocableTrust AndAlso ReturnOwnerDetailObject(AcctObject, True).OwnerIsASpouse Then
							PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
						Else
							PlanResults.PostResultRecord(CurrentYear, 0, 0, .YearsNetPayout, .YearsNetPayout, 0)
						End If
					End If

					' This rolls the year forward: the next year starts from this ending balance
					' and fresh yearly totals.
					.YearsStartingBalance = .YearsEndingBalance

					InitializeYearlyVariables(AcctObject)

				Case 5

					' By finalisation, YearsStartingBalance holds the last ending balance, so that
					' is what is added to the overall trust value.
					If .IrrevocableTrust AndAlso Not .TotalBalanceIsSpentYearly Then
						OverAllIrrevocableTrustFinalValue = OverAllIrrevocableTrustFinalValue + .YearsStartingBalance
					End If

					'UPGRADE_WARNING: Couldn't resolve default property of object AcctObject.YearEndRecordCount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					.ReDimGraphLabelText(.YearEndRecordCount)
					'UPGRADE_WARNING: Couldn't resolve default property of object AcctObject.YearEndRecordCount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					.ReDimYearlyData(.YearEndRecordCount)
					'UPGRADE_WARNING: Couldn't resolve default property of object AcctObject.YearEndRecordCount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					.ReDimYearEndRecords(.YearEndRecordCount)
					'UPGRADE_WARNING: Couldn't resolve default property of object AcctObject.TransactionRecordCount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					.ReDimTransactionRecords(.TransactionRecordCount)

				Case 6

					' This keeps a running mean across non-trust accounts. Example: a mean of
					' 0.050 over 2 accounts plus 0.080 gives (0.100+0.080)/3 = 0.060, rounded to
					' three places at each step.
					If Not .IrrevocableTrust Then
						AssetROI = AssetROI * AssetCount
						AssetROI = AssetROI + .ROIForThisAccount
						AssetCount = AssetCount + 1
						AssetROI = System.Math.Round(AssetROI / AssetCount, 3)
					End If

					' Separate running means are kept for long-term-gain accounts and tax-exempt
					' accounts, counting only those with unrestricted payout withdrawals.
					If .TaxNormalLongTermRealizedGains Then
						If .WithdrawalsForPlanPayoutAreUnrestricted Then
							If Not .IrrevocableTrust Then
								'UPGRADE_NOTE: This part for long term gains, not used in trusts
								AssetLongTermROI = AssetLongTermROI * AssetLongTermCount
								AssetLongTermROI = AssetLongTermROI + .ROIForThisAccount
								AssetLongTermCount = AssetLongTermCount + 1
								AssetLongTermROI = System.Math.Round(AssetLongTermROI / AssetLongTermCount, 3)
							End If
						End If
					End If

					If .TaxExemptFed OrElse .TaxExemptState Then
						If .WithdrawalsForPlanPayoutAreUnrestricted Then
							If Not .IrrevocableTrust Then
								'UPGRADE_NOTE: This part for tax exempt gains, not used in trusts
								AssetTaxFreeROI = AssetTaxFreeROI * AssetTaxFreeCount
								AssetTaxFreeROI = AssetTaxFreeROI + .ROIForThisAccount
								AssetTaxFreeCount = AssetTaxFreeCount + 1
								AssetTaxFreeROI = System.Math.Round(AssetTaxFreeROI / AssetTaxFreeCount, 3)
							End If
						End If
					End If

				Case 12

					CollectedPayoutAmount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)

				Case 15

					' Deposits are collected with code 15 passed as a literal.
					CollectedPayoutAmount = CollectDeposits(15, CurrentYear, AcctObject)

				Case 60

					If Calculation.OwnerAlive(CurrentYear, AcctObject) Then

						' The current value is the year's running balance, counting every flow
						' posted so far this year.
						BaseValue = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

						' Only the gap left to the payout target is taken, capped at the account's
						' current value. Example: target 5,000 and balance 3,200 need 1,800; with
						' only 1,000 in the account, 1,000 is paid.
						CollectedPayoutAmount = CurrentPayOutTarget - CurrentPayOutBalance

						If BaseValue < CollectedPayoutAmount Then
							CollectedPayoutAmount = BaseValue
						End If

						If CollectedPayoutAmount > 0 Then
							' The payout balance is ByRef, so the caller sees the increase. The
							' amount is booked as a tax payment, which lowers this account's
							' ending balance.
							CurrentPayOutBalance = CurrentPayOutBalance + CollectedPayoutAmount
							.YearsTaxPayments = .YearsTaxPayments + CollectedPayoutAmount
							Trace(CurrentYear, .Title & ", Pays " & FormatDollars(CollectedPayoutAmount, "###,###,###,##0") & " towards IRA distribution tax")
							.LogJournalEntry(CurrentYear, CollectedPayoutAmount, "Withdrawal towards an IRA distribution tax")
						End If
					End If

				Case 16

					If Calculation.OwnerAlive(CurrentYear, AcctObject) Then

						' Earnings are computed on the running balance, so flows posted earlier in
						' the year change the base.
						BaseValue = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

						' In the first plan year, earnings are scaled by the fraction of that year
						' being calculated. Results are rounded to whole dollars.
						If AddThisYearRoi Then
							CollectedAmount = System.Math.Round(BaseValue * .ROIForThisAccount, 0)
						Else
							CollectedAmount = System.Math.Round(FractionalPartOfFirstYearCalculated * BaseValue * .ROIForThisAccount, 0)
							Trace(CurrentYear, .Title & ", First plan year only gets " & ModuleSubRoutines.FormatPercent(FractionalPartOfFirstYearCalculated) & " fraction part of earnings")
						End If

						Trace(CurrentYear, .Title & ", Current balance = " & FormatDollars(BaseValue, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", Current ROI rate = " & ModuleSubRoutines.FormatPercent(.ROIForThisAccount))

						If .TaxNormalLongTermRealizedGains Then

							Trace(CurrentYear, .Title & ", Long-term asset gain = " & FormatDollars(CollectedAmount, "###,###,###,##0"))

							RealizedGain = 0
							' Only the realized share of the gain is taxed here; the unrealized
							' rest of CollectedAmount is left untaxed.
							If .RealizedGainPercentage > 0 Then
								RealizedGain = System.Math.Round(.RealizedGainPercentage * CollectedAmount, 0)
							End If

							If RealizedGain > 0 Then

								Trace(CurrentYear, .Title & ", Realized gain = " & FormatDollars(RealizedGain, "###,###,###,##0"))

								DividendPart = 0
								LongTermGainPart = 0
								TaxFreeGainPart = 0
								ShortTermGainPart = 0

								If .RealizedGainDividendPercentage > 0 Then
									DividendPart = System.Math.Round(.RealizedGainDividendPercentage * RealizedGain, 0)
								End If

								If .RealizedGainLongTermPercentage > 0 Then
									LongTermGainPart = System.Math.Round(.RealizedGainLongTermPercentage * RealizedGain, 0)
								End If

								If .RealizedGainTaxFreePercentage > 0 Then
									TaxFreeGainPart = System.Math.Round(.RealizedGainTaxFreePercentage * RealizedGain, 0)
								End If

								' The short-term part is whatever the other three parts leave.
								' Example: gain 10,000 at 40% realized is 4,000; dividend 25% is
								' 1,000, long-term 50% is 2,000, tax-free 10% is 400, leaving 600
								' short-term. If the three percentages add to more than 100%, the
								' remainder is negative and the short-term block is skipped.
								ShortTermGainPart = RealizedGain - DividendPart - LongTermGainPart - TaxFreeGainPart

								If DividendPart > 0 Then
									DividendTaxRate = GetDividendTaxRate(CurrentYear, AcctObject)
									DvTaxAmount = System.Math.Round(DividendPart * DividendTaxRate, 0)
									.NetRealizedGain = .NetRealizedGain + (DividendPart - DvTaxAmount)
									' StTaxAmount collects the tax on every part, not just the
									' short-term part, and becomes the year's tax payment below.
									StTaxAmount = StTaxAmount + DvTaxAmount
									Trace(CurrentYear, .Title & ", Dividend income = " & FormatDollars(DividendPart, "###,###,###,##0"))
									Trace(CurrentYear, .Title & ", Current dividend tax rate = " & ModuleSubRoutines.FormatPercent(DividendTaxRate))
									Trace(CurrentYear, .Title & ", Net dividend = " & FormatDollars(DividendPart - DvTaxAmount, "###,###,###,##0"))
									.LogJournalEntry(CurrentYear, DividendPart, "Dividend received")
									.LogJournalEntry(CurrentYear, DvTaxAmount, "Tax payment due for dividend")
								End If

								If LongTermGainPart > 0 Then
									LtTaxRate = GetLongTermTaxRate(AcctObject, True)
									LtTaxAmount = System.Math.Round(LongTermGainPart * LtTaxRate, 0)
									.NetRealizedGain = .NetRealizedGain + (LongTermGainPart - LtTaxAmount)
									StTaxAmount = StTaxAmount + LtTaxAmount
									Trace(CurrentYear, .Title & ", Long-term realized gain = " & FormatDollars(LongTermGainPart, "###,###,###,##0"))
									Trace(CurrentYear, .Title & ", Current long-term tax rate = " & ModuleSubRoutines.FormatPercent(LtTaxRate))
									Trace(CurrentYear, .Title & ", Net long-term realized gain = " & FormatDollars(LongTermGainPart - LtTaxAmount, "###,###,###,##0"))
									.LogJournalEntry(CurrentYear, LongTermGainPart, "Long-term realized gain")
									.LogJournalEntry(CurrentYear, LtTaxAmount, "Tax payment due for Long-term realized gain")
								End If

								If TaxFreeGainPart > 0 Then
									.NetRealizedGain = .NetRealizedGain + TaxFreeGainPart
									Trace(CurrentYear, .Title & ", Tax-free realized gain = " & FormatDollars(TaxFreeGainPart, "###,###,###,##0"))
									.LogJournalEntry(CurrentYear, TaxFreeGainPart, "Tax-free realized gain")
								End If

								If ShortTermGainPart > 0 Then
									StTaxRate = GetOrdinaryIncomeTaxRate(AcctObject, False, True)
									ShortTermTaxAmount = System.Math.Round(ShortTermGainPart * StTaxRate, 0)
									.NetRealizedGain = .NetRealizedGain + (ShortTermGainPart - ShortTermTaxAmount)
									StTaxAmount = StTaxAmount + ShortTermTaxAmount
									Trace(CurrentYear, .Title & ", Short-term realized gain = " & FormatDollars(ShortTermGainPart, "###,###,###,##0"))
									Trace(CurrentYear, .Title & ", Current short-term tax rate = " & ModuleSubRoutines.FormatPercent(StTaxRate))
									Trace(CurrentYear, .Title & ", Net short-term realized gain = " & FormatDollars(ShortTermGainPart - ShortTermTaxAmount, "###,###,###,##0"))
									.LogJournalEntry(CurrentYear, ShortTermGainPart, "Short-term realized gain")
									.LogJournalEntry(CurrentYear, ShortTermTaxAmount, "Tax payment due for short-term realized gain")
								End If

								Trace(CurrentYear, .Title & ", Total after-tax realized gain = " & FormatDollars(.NetRealizedGain, "###,###,###,##0"))

								' Both calls use the realized-gain test code. A positive result
								' from either means the realized gain was withdrawn.
								CollectedPayoutAmount = CollectPayouts(TESTFORREMOVALOFREALIZEDGAIN, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject)

								WithdrawalBalance = PayOutAllTransfers(TESTFORREMOVALOFREALIZEDGAIN, CurrentYear, AcctObject)

								If CollectedPayoutAmount <= 0 And WithdrawalBalance <= 0 Then
									' The after-tax realized gain raises the cost basis only when
									' neither call reports a withdrawal.
									.AdjustedCostBasis = .AdjustedCostBasis + .NetRealizedGain
									Trace(CurrentYear, .Title & ", Adjusted cost basis increase = " & FormatDollars(.NetRealizedGain, "###,###,###,##0"))
									Trace(CurrentYear, .Title & ", New cost basis = " & FormatDollars(.AdjustedCostBasis, "###,###,###,##0"))
								Else
									'Do nothing because just withdrawn money
									'gets returned to the same account to be compounded.
									'Money goes back to the account and should not increase the 
									'cost basis or the adjusted cost basis
									.AdjustedCostBasis = .AdjustedCostBasis + 0
								End If

							Else

								' With no realized gain, no tax is due and the basis is unchanged.
								.AdjustedCostBasis = .AdjustedCostBasis + 0
								StTaxAmount = StTaxAmount + 0

							End If ' IF REALIZED GAIN > 0 

						Else

							Trace(CurrentYear, .Title & ", Earned income = " & FormatDollars(CollectedAmount, "###,###,###,##0"))
							Trace(CurrentYear, .Title & ", Current income tax rate = " & ModuleSubRoutines.FormatPercent(GetOrdinaryIncomeTaxRate(AcctObject, False, False)))
							' For accounts not using long-term gains, the whole earnings amount is
							' taxed as ordinary income.
							StTaxAmount = GetTaxAmountOnIncome(CollectedAmount, AcctObject)

						End If

						' Net growth is earnings less all the taxes summed above. All three yearly
						' totals accumulate across calls within the year.
						StTaxableGainNet = CollectedAmount - StTaxAmount
						.YearsIncome = .YearsIncome + CollectedAmount
						.YearsTaxPayments = .YearsTaxPayments + StTaxAmount
						.YearsNetEarnings = .YearsNetEarnings + StTaxableGainNet

						If .TaxNormalLongTermRealizedGains Then

							' A running total is traced only when an earlier call this year
							' already added to it.
							If .YearsIncome > CollectedAmount Then
								Trace(CurrentYear, .Title & ", Before-tax growth running total = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
							End If

							Trace(CurrentYear, .Title & ", Tax amount = " & FormatDollars(StTaxAmount, "###,###,###,##0"))
							Trace(CurrentYear, .Title & ", Net growth = " & FormatDollars(StTaxableGainNet, "###,###,###,##0"))

							If .YearsNetEarnings > StTaxableGainNet Then
								Trace(CurrentYear, .Title & ", Net growth running total = " & FormatDollars(.YearsNetEarnings, "###,###,###,##0"))
							End If

						Else

							If .YearsIncome > CollectedAmount Then
								Trace(CurrentYear, .Title & ", Earnings running total = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
							End If

							Trace(CurrentYear, .Title & ", Tax amount = " & FormatDollars(StTaxAmount, "###,###,###,##0"))
							Trace(CurrentYear, .Title & ", Net earnings = " & FormatDollars(StTaxableGainNet, "###,###,###,##0"))

							If .YearsNetEarnings > StTaxableGainNet Then
								Trace(CurrentYear, .Title & ", Net earnings running total = " & FormatDollars(.YearsNetEarnings, "###,###,###,##0"))
							End If

						End If

						If .YearsTaxPayments > StTaxAmount Then
							Trace(CurrentYear, .Title & ", Taxes running total = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
						End If

						' The new balance uses the same formula as the ending balance in case 3.
						Trace(CurrentYear, .Title & ", New balance = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))

					End If ' IF OWNER IS ALIVE

				' Codes 17, 41, 45, 46, 47 and 53 are accepted but only set TransactionCode.
				Case 17

				Case 21

					If Not Calculation.OwnerAlive(CurrentYear, AcctObject) Then

						' Beneficiaries are paid only in the year after the owner's death year,
						' from the balance that year started with.
						If .OwnerDeathYear + 1 = CurrentYear Then

							.CurrentBeneficialOwner = .Owner
							.TotalBeneficiaryAmount = .YearsStartingBalance
							PayOutAllBeneficiaries(TransCode, CurrentYear, AcctObject)
							' Marking the account dormant stops every later year at the top of
							' this function, except codes 1 and 5.
							.AccountIsDormantInYear = CurrentYear

						End If

					End If

				Case 22, 24

					.CurrentBeneficialOwner = .Owner
					PayOutAllTransfers(TransCode, CurrentYear, AcctObject)

				Case 41

				Case 43

					.CurrentBeneficialOwner = .Owner
					CollectedPayoutAmount = CollectPayouts(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject)

				Case 45

				Case 46

				Case 47

				Case 51

					' Codes 51, 55 and 52 cover shortfalls from ordinary taxable, long-term-gain
					' and tax-exempt accounts in turn. All three require unrestricted payout
					' withdrawals and exclude trusts.
					If Not .TaxNormalLongTermRealizedGains AndAlso Not .TaxExemptFed AndAlso Not .TaxExemptState AndAlso .WithdrawalsForPlanPayoutAreUnrestricted AndAlso Not .IrrevocableTrust Then
						.CurrentBeneficialOwner = .Owner
						CollectedPayoutAmount = CollectPayOutForShortfall(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
						' Only in this mode does the function return a nonzero amount. Every other
						' path leaves the Decimal return at its default of zero.
						If SwitchToReturnWithAmount Then
							'Function ends here and switches to return withAmount value
							AssetAcctCalc = CollectedPayoutAmount
							Exit Function
						End If
					End If

				Case 55

					If .TaxNormalLongTermRealizedGains AndAlso .WithdrawalsForPlanPayoutAreUnrestricted AndAlso Not .IrrevocableTrust Then
						.CurrentBeneficialOwner = .Owner
						CollectedPayoutAmount = CollectPayOutForShortfall(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
						If SwitchToReturnWithAmount Then
							'Function ends here and switches to return withAmount value
							AssetAcctCalc = CollectedPayoutAmount
							Exit Function
						End If
					End If

				Case 52

					If (.TaxExemptFed OrElse .TaxExemptState) AndAlso .WithdrawalsForPlanPayoutAreUnrestricted AndAlso Not .IrrevocableTrust Then
						.CurrentBeneficialOwner = .Owner
						CollectedPayoutAmount = CollectPayOutForShortfall(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
						If SwitchToReturnWithAmount Then
							'Function ends here and switches to return withAmount value
							AssetAcctCalc = CollectedPayoutAmount
							Exit Function
						End If
					End If

				Case 53

				Case 62

					CollectedPayoutAmount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)

				Case 26

					' The amount is set by the caller. A zero or negative amount changes nothing.
					If TransferInAmount > 0 Then
						.YearsReceipts = .YearsReceipts + TransferInAmount
						Trace(CurrentYear, .Title & ", Received transfer = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
						If .YearsReceipts > TransferInAmount Then
							Trace(CurrentYear, .Title & ", Receipts running total = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
						End If

						' The beneficiary total grows only while one is already being paid out,
						' that is, once code 21 has set it.
						If .TotalBeneficiaryAmount > 0 Then
							.TotalBeneficiaryAmount = .TotalBeneficiaryAmount + TransferInAmount
						End If

						' For long-term-gain accounts, money received adds to the adjusted cost
						' basis one for one.
						If .TaxNormalLongTermRealizedGains Then
							.AdjustedCostBasis = .AdjustedCostBasis + TransferInAmount
							Trace(CurrentYear, .Title & ", Adjusted cost basis increase = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
							Trace(CurrentYear, .Title & ", New cost basis = " & FormatDollars(.AdjustedCostBasis, "###,###,###,##0"))
						End If

						If .IrrevocableTrust Then
							OverAllIrrevocableTrustBasis = OverAllIrrevocableTrustBasis + TransferInAmount
						End If

					End If

			End Select

		End With

	End Function


End Module
