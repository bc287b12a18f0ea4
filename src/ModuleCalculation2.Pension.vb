' Runs one pension, Social Security or other-income account through the yearly simulation,
' handling one transaction code per call. PensionAcctCalc does the work for each code:
' StartingBalance clears the account, BeginAYear loads the year's rates and tests whether the
' owner has died, SpecialAccountDeposit pays the year's income and feeds the payout balance passed
' in by reference, EndOfTheYear posts the year's rows, and FinalizeResults trims the arrays.
' Yearly totals are held on the PlanItem, so they must be zeroed at BeginAYear before the deposit
' step adds to them. The three message helpers each raise their user error once, guarded by a flag
' on the account.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Friend Module ModuleCalculation2

	''' <summary>
	''' Only CurrentPayOutBalance is written back through the ByRef arguments. CurrentPayOutTarget
	''' is only read, to work out the shortfall and any surplus.
	''' </summary>
	Private Function PensionAcctCalc(ByRef AcctObject As PlanItem, ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal TransferInAmount As Decimal, Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal

		Dim ReasonText As String
		Dim BeneficiaryObject As PlanItem
		' Static, so its value lasts between calls for every account. BeginAYear sets it to zero
		' and each deposit step overwrites it from the pension lookup.
		Static Income As Decimal
		Dim TaxPayment As Decimal
		Dim NetPayment As Decimal
		Dim COLA As Decimal
		Dim IncomeName As String
		Dim DollarsNeededForPayouts As Decimal
		Dim Obj As PensionIncome
		With AcctObject
			'
			BeneficiaryObject = Nothing
			' An account goes dormant only for years after its dormant year. For example, dormant
			' in 2030 still runs in 2030 but skips 2031 onward. StartingBalance and
			' FinalizeResults are exempt, so the reset and the array trimming still happen.
			ReasonText = ""
			'
			If .AccountIsDormantInYear > 0 AndAlso .AccountIsDormantInYear < CurrentYear AndAlso TransCode <> TransactionCodes.StartingBalance AndAlso TransCode <> TransactionCodes.FinalizeResults Then
				'account is dormant this year...nothing to do
			Else
				' Stored before the Select, so the code is recorded even for the many codes whose
				' branches do nothing.
				.TransactionCode = TransCode
				'
				Select Case TransCode

					Case TransactionCodes.StartingBalance

						' Clears every death marker, error flag, record array and count, so a
						' second run on the same account does not inherit results from the first.
						MergeParamChangeDictionaries(AcctObject)
						.OwnerDetailsObject = Nothing
						'
						.AccountIsDormantInYear = 0
						.OwnerDied = False
						.OwnerDeathYear = 0
						.JointOwnerDied = False
						.JointOwnerDeathYear = 0
						.BeneficialOwnerDied = False
						.BeneficialOwnerDeathYear = 0
						.DeathNoticeRecieved = False
						'
						.MissingBeneficiary = False
						'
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
						'
						.YearsStartingBalance = 0
						.ReDimGraphLabelText(0)
						.ReDimYearlyData(0)
						.ReDimYearEndRecords(0)
						.YearEndRecordCount = 0
						'
						.ReDimTransactionRecords(0)
						.TransactionRecordCount = 0
						'
						.ClearErrorLog()
						'
						If .SingleLifeAnnuityPayoutOption OrElse .OtherIncome Then
							' A beneficiary on a single life annuity or other-income account can
							' never be paid, so it is reported as an input error. If both flags
							' are set, the other-income wording wins because it is assigned last.
							BeneficiaryObject = ReturnBeneficiaryObject(CurrentYear, AcctObject, False)
							If BeneficiaryObject IsNot Nothing Then
								If .SingleLifeAnnuityPayoutOption Then
									ReasonText = "a single life annuity payout option pension"
								End If
								If .OtherIncome Then
									ReasonText = "an other income payout option"
								End If
								UserErrorMsg(CurrentYear, "You have mistakenly specified a beneficiary for " & .Title & ". Since this is " & ReasonText & ", payments will never be made to this beneficiary." & vbCrLf & "Please correct.", AcctObject, CalculationCancelled)
								' Stops the whole function if the user cancels from the error
								' message.
								If CalculationCancelled Then Exit Function
							End If
						End If

					Case TransactionCodes.BeginAYear

						' get ParamData record and save
						.ParamData = GetThisYearsParamData(CurrentYear, AcctObject)
						.TaxRateForThisAccount = GetPlanTaxRate(.ParamData)
						'
						If .IndexRate >= 0 Then
							' A zero or positive IndexRate is used as entered. A negative one asks
							' for a computed rate, but only Social Security accounts compute it;
							' any other account keeps the previous EffectiveIndexRate.
							.EffectiveIndexRate = .IndexRate
						ElseIf .SocialSecurityBenefit Then
							'COLA entered is not to be used...get calculated rate for this year..
							If .IndexRate < 0 Then
								' The automatic rate is clamped to the range 0.017 to 0.047, so a
								' computed 0.052 becomes 0.047 and 0.010 becomes 0.017.
								COLA = GetPlanCOLA(CurrentYear)
								'follow SS style limits on automatic COLA
								If COLA < 0.017 Then COLA = 0.017
								If COLA > 0.047 Then COLA = 0.047
								.EffectiveIndexRate = COLA
							End If
						End If
						'
						'
						Income = 0
						' Zeroes the yearly totals and clears CurrentBeneficialOwner, so the
						' deposit step starts each year from nothing.
						InitializeYearlyVariables(AcctObject)
						'
						.AccountIsSourceOfPayoutFunds = False
						If .OwnerDied = False Then
							' Tested only while the owner is alive, so the first death year found
							' is kept for the rest of the run.
							.OwnerDied = TestForPersonDeath(.Owner, CurrentYear, AcctObject, False)
							If .OwnerDied Then
								.OwnerDeathYear = CShort(CurrentYear)
							End If
						End If
						'
					Case TransactionCodes.EndOfTheYear
						'
						If .OwnerDeathYear = CurrentYear Then
							' The death is logged only in the year it happened, which EndOfTheYear
							' sees after every deposit step for that year has run.
							LogOwnerDeath(CurrentYear, AcctObject, "")
						End If
						.DeathNoticeRecieved = False
						'
						'End of year...all owners have been set correctly...
						'   no more testing is necessary
						'
						If .BeneficialOwnerDeathYear = CurrentYear Then
							LogOwnerDeath(CurrentYear, AcctObject, .CurrentBeneficialOwner)
						End If
						'post the end of year numbers
						.YearEndRecordCount = .YearEndRecordCount + 1
						'End of year
						Trace(CurrentYear, .Title & ", " & "YEAR END NUMBERS")
						Trace(CurrentYear, .Title & ", " & "Years Starting Balance = " & FormatDollars(.YearsStartingBalance, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", " & "Years Earnings = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", " & "Years Receipts = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", " & "Years Tax Payments = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", " & "Years Transfers = " & FormatDollars(.YearsTransfers, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", " & "Years Retiree Payout = " & FormatDollars(.YearsNetPayout, "###,###,###,##0"))
						Trace(CurrentYear, .Title & ", " & "Years Ending Balance = " & FormatDollars(.YearsEndingBalance, "###,###,###,##0"))
						' When the count passes the upper bound, each array grows to count plus
						' 20, so it is resized about once every twenty years rather than every
						' year.
						If .YearEndRecordCount > .UboundGraphLabelText() Then .ReDimGraphLabelText(CShort(.YearEndRecordCount + 20))
						If .YearEndRecordCount > .UboundYearlyData() Then .ReDimYearlyData(CShort(.YearEndRecordCount + 20))
						If .YearEndRecordCount > .UboundYearEndRecords() Then .ReDimYearEndRecords(CShort(.YearEndRecordCount + 20))
						'
						If .YearEndRecordCount = 1 Then
							' Row 0 is a header, written only when the first year's row is posted.
							' Its last column is named after whether the owner funds the
							' retirement payouts.
							If ReturnOwnerDetailObject(AcctObject, True).OwnerIsSourceOfFunds Then
								IncomeName = "Retiree Payout"
							Else
								IncomeName = "Kept For Self"
							End If
							.PostYearEndRecords(0, "Year" & vbTab & "Income" & vbTab & "Tax Payment" & vbTab & IncomeName)
						End If
						.PostYearEndRecords(CShort(.YearEndRecordCount), Format(CurrentYear, "") & vbTab & Format(.YearsIncome, "###,###,###,##0") & vbTab & Format(.YearsTaxPayments, "###,###,###,##0") & vbTab & Format(.YearsNetPayout, "###,###,###,##0"))
						' Gross outflow is passed as tax plus net payout. For example, 4,000 tax
						' and 26,000 net post as 30,000.
						.PostYearlyData(CShort(.YearEndRecordCount), CurrentYear, 0, .YearsIncome, .YearsTaxPayments + .YearsNetPayout, .YearsNetPayout, 0)
						.PostGraphLabelText(.YearEndRecordCount, Format(CurrentYear, ""))
						PlanResults.PostResultRecord(CurrentYear, 0, .YearsIncome, .YearsTaxPayments + .YearsNetPayout, .YearsNetPayout, 0)

					Case TransactionCodes.FinalizeResults

						' the beneficiary array can be up to two larger that the parent object array, so resize it now
						.ReDimGraphLabelText(.YearEndRecordCount)
						.ReDimYearlyData(.YearEndRecordCount)
						.ReDimYearEndRecords(.YearEndRecordCount)
						.ReDimTransactionRecords(.TransactionRecordCount)
						'
					Case TransactionCodes.ProcessContributions
						'
					Case TransactionCodes.TransferIn
						'
					Case TransactionCodes.ReceivedAnteRemDeposit
						'
					Case TransactionCodes.SaveTimeWithdrawal
						'
					Case TransactionCodes.RetirementPayout
						'
					Case TransactionCodes.MakeAnteRemittumDeposit
						'

					Case TransactionCodes.SpecialAccountDeposit
						' Payments start only in and after PensionStartYear; earlier years leave
						' the totals at zero.
						If CurrentYear >= .PensionStartYear Then
							'yes, we need retirement age or status or position check
							'
							DollarsNeededForPayouts = CurrentPayOutTarget - CurrentPayOutBalance

							Obj = GetPensionAndIncomeValues(CurrentYear, AcctObject, True)
							' A failed lookup, or income of zero or less below, leaves without
							' touching any total or the payout balance.
							If Obj.Success = False Then
								Exit Function
							Else
								Income = Obj.CurrentPayment
								TaxPayment = Obj.TaxPayment
								NetPayment = Obj.NetPayment
							End If
							If Income <= 0 Then Exit Function
							'
							.AccountIsSourceOfPayoutFunds = TestForPersonIsSourceOfPayoutFunds(.CurrentBeneficialOwner)
							If .AccountIsSourceOfPayoutFunds Then
								' Int truncates the sum toward minus infinity. For example,
								' 10,000.60 plus 2,500.75 gives 12,501.35, which is stored as
								' 12,501.
								CurrentPayOutBalance = Int(CurrentPayOutBalance + NetPayment)
							End If
							'
							.YearsIncome = .YearsIncome + Income
							.YearsTaxPayments = .YearsTaxPayments + TaxPayment
							.YearsNetPayout = .YearsNetPayout + NetPayment
							'
							Trace(CurrentYear, .Title & ", " & "Income = " & FormatDollars(Income, "###,###,###,##0"))
							' The running total is traced only when an earlier payment in the same
							' year has already been added.
							If .YearsIncome > Income Then Trace(CurrentYear, .Title & ", " & "Income running total = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
							If TaxPayment > 0 Then
								Trace(CurrentYear, .Title & ", " & "Current income tax rate = " & FormatPercent(GetOrdinaryIncomeTaxRate(AcctObject, False, False)))
								Trace(CurrentYear, .Title & ", " & "Tax amount = " & FormatDollars(TaxPayment, "###,###,###,##0"))
								Trace(CurrentYear, .Title & ", " & "Net earnings = " & FormatDollars(NetPayment, "###,###,###,##0"))
								If .YearsNetPayout > NetPayment Then Trace(CurrentYear, .Title & ", " & "Net income running total = " & FormatDollars(.YearsIncome - .YearsTaxPayments, "###,###,###,##0"))
								If .YearsTaxPayments > TaxPayment Then Trace(CurrentYear, .Title & ", " & "Taxes running total = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
							End If
							If .AccountIsSourceOfPayoutFunds Then
								Trace(CurrentYear, .Title & ", " & "Ammount added to retirement expense pool = " & FormatDollars(NetPayment, "###,###,###,##0"))
								Trace(CurrentYear, .Title & ", " & "Retirement expense pool funding balance is = " & FormatDollars(CurrentPayOutBalance, "###,###,###,##0"))
								Trace(CurrentYear, .Title & ", " & "Retirement expense pool current target balance = " & FormatDollars(CurrentPayOutTarget, "###,###,###,##0"))
							Else
								Trace(CurrentYear, .Title & ", " & "Not used for retirement expenses")
							End If
							'
							If .SocialSecurityBenefit Then
								' Social Security logs its tax and net lines only when tax is due.
								' Other income and pension always log all three lines, even a zero
								' tax.
								Call .LogJournalEntry(CurrentYear, Income, "Social Security payment to " & .CurrentBeneficialOwner)
								If TaxPayment > 0 Then
									Call .LogJournalEntry(CurrentYear, TaxPayment, "Tax payment due on Social Security")
									Call .LogJournalEntry(CurrentYear, NetPayment, "Net Social Security payout to " & .CurrentBeneficialOwner)
								End If
							ElseIf .OtherIncome Then
								Call .LogJournalEntry(CurrentYear, Income, "Other Income payment to " & .CurrentBeneficialOwner)
								Call .LogJournalEntry(CurrentYear, TaxPayment, "Tax payment due for Other Income")
								Call .LogJournalEntry(CurrentYear, NetPayment, "Net Other Income payout to " & .CurrentBeneficialOwner)
							Else
								Call .LogJournalEntry(CurrentYear, Income, "Pension payment to " & .CurrentBeneficialOwner)
								Call .LogJournalEntry(CurrentYear, TaxPayment, "Tax payment due for pension")
								Call .LogJournalEntry(CurrentYear, NetPayment, "Net pension payout to " & .CurrentBeneficialOwner)
							End If
							' For example, with a target of 50,000 and a balance of 45,000 the
							' need is 5,000, so a net payment of 8,000 logs a 3,000 surplus. This
							' is logged whether or not the account funds payouts.
							If DollarsNeededForPayouts > 0 AndAlso NetPayment > DollarsNeededForPayouts Then
								Call .LogJournalEntry(CurrentYear, NetPayment - DollarsNeededForPayouts, "Surplus payout transferred to " & Parameters.SurplusPayoutDestinationTitle)
							End If

							'
							If Obj.CurrentBeneficialOwner <> .Owner Then
								' Death is tested only for a payee other than the owner, and only
								' until the first death is found.
								If .BeneficialOwnerDied = False Then
									.BeneficialOwnerDied = TestForPersonDeath(.CurrentBeneficialOwner, CurrentYear, AcctObject, False)
									If .BeneficialOwnerDied Then
										.BeneficialOwnerDeathYear = CShort(CurrentYear)
									End If
								End If
							End If
						End If
					Case TransactionCodes.MakeDistribution
						'
					Case TransactionCodes.ReceivedFromSaveTime
						'
					Case TransactionCodes.ReceivedSpawThreshold
						'
					Case TransactionCodes.ReceivedHomeInsAmount
						'
					Case TransactionCodes.LowerCashReserves
						'
					Case TransactionCodes.RaiseCashReserves
						'
					Case TransactionCodes.MakeSaveTimeDeposit
						'
					Case TransactionCodes.MakeSpawDeposit
						'
					Case TransactionCodes.PayNoncashExpense
						'
					Case TransactionCodes.ReceiveNoncashIncome
						'
					Case TransactionCodes.FlatDollarPayout
						'
					Case TransactionCodes.PensionAddedSource
						'
					Case TransactionCodes.CreateInsurancePolicy
						'


				End Select
			End If
		End With
		'
	End Function

	''' <summary>
	''' Called at each BeginAYear. It zeroes the totals that EndOfTheYear reports and clears the
	''' beneficiary pass flag and the current payee name.
	''' </summary>
	Private Sub InitializeYearlyVariables(ByRef AcctObject As PlanItem)
		With AcctObject
			.YearsIncome = 0
			.YearsReceipts = 0
			.YearsTaxPayments = 0
			.YearsTransfers = 0
			.YearsNetPayout = 0
			.YearsEndingBalance = 0
			'
			.YearlyPremiumReceipts = 0
			.YearsNetEarnings = 0
			.TotalBeneficiaryAmount = 0
			.CumulativeBenefitPaid = 0
			.FirstBeneficiaryPassDone = False
			'
			.CurrentBeneficialOwner = ""
			'
		End With
	End Sub

	''' <summary>
	''' OwnerError is set before the message is shown, so repeated calls for the same account show
	''' it only once while the flag stays set.
	''' </summary>
	Private Sub WrongOwnerMsg(ByVal AcctObject As PlanItem, ByVal CurrentYear As Integer, ByVal NeedsToBePrincipal As Boolean)

		With AcctObject
			'
			If Not .OwnerError Then
				.OwnerError = True
				If NeedsToBePrincipal Then
					UserErrorMsg(CurrentYear, "Owner of " & .ObjectType & " " & .Title & " must be a principal. Payments are not made. Results are in error.", AcctObject, CalculationCancelled)
				Else
					UserErrorMsg(CurrentYear, "Owner of " & .ObjectType & " " & .Title & " must be a principal, or an asset owned by a principal. Payments are not made. Results are in error.", AcctObject, CalculationCancelled)
				End If
			End If
		End With
		'
	End Sub

	''' <summary>
	''' BeneficiaryError is cleared at StartingBalance, so this message appears at most once per
	''' run. It names the year before CurrentYear as the last one paid, so a call in 2040 reports
	''' payments after 2039 as lost.
	''' </summary>
	Friend Sub WrongBeneficiaryMsg(ByVal AcctObject As PlanItem, ByVal CurrentYear As Integer, ByVal NeedsToBePrincipal As Boolean)

		With AcctObject
			'
			If Not .BeneficiaryError Then
				.BeneficiaryError = True
				If NeedsToBePrincipal Then
					UserErrorMsg(CurrentYear, "Beneficiary for " & .ObjectType & " " & .Title & " must be a spouse. Payments after " & Format(CurrentYear - 1, "") & " are lost. Results are in error.", AcctObject, CalculationCancelled)
				Else
					UserErrorMsg(CurrentYear, "Beneficiary for " & .ObjectType & " " & .Title & " must be a spouse, or an asset owned by a spouse. Payments after " & Format(CurrentYear - 1, "") & " are lost. Results are in error.", AcctObject, CalculationCancelled)
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Guarded by MissingBeneficiary, which StartingBalance clears, so it reports at most once per
	''' run and uses the same previous-year wording.
	''' </summary>
	Friend Sub MissingBeneficiaryMsg(ByRef AcctObject As PlanItem, ByVal CurrentYear As Integer)
		With AcctObject
			'
			If Not .MissingBeneficiary Then
				.MissingBeneficiary = True
				UserErrorMsg(CurrentYear, "Beneficiary for " & .ObjectType & " " & .Title & " not found. Payments after " & Format(CurrentYear - 1, "") & " are lost. Results are in error.", AcctObject, CalculationCancelled)
			End If
		End With
	End Sub

End Module
