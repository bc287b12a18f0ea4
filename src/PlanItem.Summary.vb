Option Strict Off
Option Explicit On

#Region "Imports statements"

Imports VB = Microsoft.VisualBasic

#End Region

Partial Friend Class PlanItem
	Implements IComparable
	
#Region "Public data members"
	
	'This collection
	
	'This collection member's data
	
	'the subsubitem of the Parameters member
	
	'subsubitems of annuities and insurances collections
	
#End Region

#Region "Private data members"
	Private RetirementPlanDescription As String
	Private RetirementLivingExpense As Decimal
	Private TotalIRA401k As Decimal
	Private TotalRoth As Decimal
	Private TotalOtherAsset As Decimal
	Private TotalLongTermAsset As Decimal
	Private TotalCost As Decimal
	Private TotalPension As Decimal
	Private TotalIncome As Decimal
	Private TotalInsuranceBenefit As Decimal
	Private TotalAnnuityBenefit As Decimal
	
#End Region

#Region "Quick start plan members"
	
#End Region

#Region "Private methods"
	
	''' <summary>
	''' On a virgin plan, button 1 builds the whole quick-start plan for a couple and returns Me,
	''' and button 2 adds a parameters item. Otherwise button 1 returns a new PlanItem. Any other
	''' button number returns Nothing.
	''' </summary>
	Private Function GetDataEntryTargetObjectFromSummary(ByVal ButtonNumber As Integer) As PlanItem 'The only time the virgin collections are filled is on start from scratch.
		Dim ptiNew As PlanItem
		ptiNew = Nothing
		If IsVirginPlan() Then
			Select Case ButtonNumber
				Case 1
					
					' Load spouse records
					Person1 = Persons.AddNewItem(Nothing)
					Person1.IsASpouse = True
					Person1.IsASourceOfPayoutFunds = True
					Person2 = Persons.AddNewItem(Nothing)
					Person2.IsASpouse = True
					Person2.IsASourceOfPayoutFunds = True
					
					'add all parameters
					Parameters = ParametersCollection.AddNewItem(Nothing)
					' Each amount the user has not entered yet is filled with -1. The summary
					' totals add only amounts above zero, but PlanYearlyBuyingPower is copied into
					' RetirementLivingExpense as it stands.
					Parameters.PlanYearlyBuyingPower = -1
					Parameters.CostOfLivingAdjustment = -1
					Parameters.PlanCalculationStartYear = VB.Year(Now)
					Parameters.PlanPayoutStartYear = -1
					Parameters.YourEstimatedROI = -1
					Parameters.YourFederalTaxRate = -1
					Parameters.Description = "Quick Start Parameters"
					
					'Add a cost account
					CostAccount = Accounts.AddNewItem(Nothing)
					CostAccount.Title = "Retirement Fixed Costs"
					CostAccount.TotalBalanceIsSpentYearly = True
					CostAccount.Description = "This account represents all your fixed costs."
					
					' transfer/payin instruction
					CostInstruction = CostAccount.Payins.AddNewItem(Nothing)
					CostInstruction.PayinAmount = -1
					CostInstruction.Description = "This amount is paid yearly to the fixed cost account."
					
					'Add the normal accounts
					NormalAccount = Accounts.AddNewItem(Nothing)
					
					NormalAccount.Title = "Tax-Normal Asset Account"
					NormalAccount.WithdrawalsForPlanPayoutAreUnrestricted = True
					NormalAccount.Description = "This account represents all your tax-normal money assets."
					
					'deposit/payin instructions
					Deposit1Instruction = NormalAccount.Deposits.AddNewItem(Nothing)
					Deposit1Instruction.DepositAmount = -1
					Deposit1Instruction.Description = "This amount is deposited yearly until retirement."
					
					Deposit2Instruction = NormalAccount.Deposits.AddNewItem(Nothing)
					Deposit2Instruction.DepositAmount = -1 'How much
					Deposit2Instruction.Description = "This amount is a windfall amount deposited once."
					' A period of one year makes this a single windfall deposit, unlike the yearly
					' deposit above, which sets no period.
					Deposit2Instruction.DepositPeriodYears = 1
					
					'Add the tax-deferred accounts
					
					NormalIra1Account = IRAs.AddNewItem(Nothing)
					' All six tax-deferred accounts go into the IRAs collection, and the summary
					' splits them only by the RothIRA flag. So both 401(k) accounts count toward
					' TotalIRA401k.
					NormalIra2Account = IRAs.AddNewItem(Nothing)
					NormalIra1Account.Title = "Your IRA"
					NormalIra2Account.Title = "Spouse IRA"
					'deposit instructions
					DepositNormalIra1Instruction = NormalIra1Account.Deposits.AddNewItem(Nothing)
					DepositNormalIra2Instruction = NormalIra2Account.Deposits.AddNewItem(Nothing)
					DepositNormalIra1Instruction.DepositAmount = -1 'How much
					DepositNormalIra2Instruction.DepositAmount = -1 'How much
					DepositNormalIra1Instruction.Description = "This is the yearly contribution to your traditional IRA"
					DepositNormalIra2Instruction.Description = "This is the yearly contribution to your spouse's traditional IRA"
					
					'Add the Inside build up accounts
					RothIra1Account = IRAs.AddNewItem(Nothing)
					RothIra2Account = IRAs.AddNewItem(Nothing)
					RothIra1Account.Title = "Your Roth IRA"
					RothIra2Account.Title = "Spouse Roth IRA"
					' This flag is what moves these balances into TotalRoth instead of
					' TotalIRA401k.
					RothIra1Account.RothIRA = True
					RothIra2Account.RothIRA = True
					'deposit instructions
					DepositRothIra1Instruction = RothIra1Account.Deposits.AddNewItem(Nothing)
					DepositRothIra2Instruction = RothIra2Account.Deposits.AddNewItem(Nothing)
					DepositRothIra1Instruction.DepositAmount = -1 'How much
					DepositRothIra2Instruction.DepositAmount = -1 'How much
					DepositRothIra1Instruction.Description = "This is the yearly contribution to your Roth IRA"
					DepositRothIra2Instruction.Description = "This is the yearly contribution to your spouse's Roth IRA"
					
					'Add the 401(k) accounts
					a401k1Account = IRAs.AddNewItem(Nothing)
					a401k2Account = IRAs.AddNewItem(Nothing)
					a401k1Account.Title = "Your 401(k)"
					a401k2Account.Title = "Spouse 401(k)"
					'deposit instructions
					Deposit401k1Instruction = a401k1Account.Deposits.AddNewItem(Nothing)
					Deposit401k2Instruction = a401k2Account.Deposits.AddNewItem(Nothing)
					Deposit401k1Instruction.DepositAmount = -1 'How much
					Deposit401k2Instruction.DepositAmount = -1 'How much
					Deposit401k1Instruction.Description = "This is the yearly contribution to your 401(k) plan"
					Deposit401k2Instruction.Description = "This is the yearly contribution to your spouse's 401(k) plan"
					
					'Add the  social security pension
					PensionSS1Account = Pensions.AddNewItem(Nothing)
					PensionSS2Account = Pensions.AddNewItem(Nothing)
					PensionSS1Account.Title = "Your Social Security"
					PensionSS2Account.Title = "Spouse Social Security"
					PensionSS1Account.SocialSecurityBenefit = True
					PensionSS2Account.SocialSecurityBenefit = True
					' For pensions with this option the summary reads
					' ContingentAnnuitantLifeAnnuityAmount, unless TermCertainPayoutOption is also
					' set, which is checked first.
					PensionSS1Account.ContingentAnnuitantPayoutOption = True
					PensionSS2Account.ContingentAnnuitantPayoutOption = True
					
					'Add the  private pension
					Pension1Account = Pensions.AddNewItem(Nothing)
					Pension2Account = Pensions.AddNewItem(Nothing)
					Pension1Account.Title = "Your Pension"
					Pension2Account.Title = "Spouse Pension"
					' With neither the term-certain nor the contingent option set, the summary
					' falls to its last branch and totals SingleLifeAnnuityAmount.
					Pension1Account.SingleLifeAnnuityPayoutOption = True
					Pension2Account.SingleLifeAnnuityPayoutOption = True
					
					ptiNew = Me
					
				Case 2 'PLAN PARAMETERS
					ptiNew = ParametersCollection.AddNewItem(Nothing)
			End Select
		Else ' if we are adding people
			Select Case ButtonNumber
				Case 1 'PLAN PARAMETERS		Add people logic not completely implemented as we are not using it.
					ptiNew = New PlanItem("plandescription", False)
			End Select
		End If
		Return ptiNew
	End Function
	
	''' <summary>
	''' Adds each collection's values onto the private totals and returns True. It returns False
	''' only when ParametersCollection is empty, and no totals are reset here.
	''' </summary>
	Private Function CollectSummaryTotals() As Boolean
		
		'Collect expense
		Dim pi As PlanItem
		pi = ParametersCollection
		' Without a parameters record no totals are gathered, and False tells the caller.
		If pi.Count = 0 Then Return False
		' Only the first parameters record is read.
		RetirementPlanDescription = pi.Item(1).Title
		RetirementLivingExpense = pi.Item(1).PlanYearlyBuyingPower
		GetCollectionTotals(Accounts)
		GetCollectionTotals(Annuities)
		GetCollectionTotals(Insurances)
		GetCollectionTotals(IRAs)
		GetCollectionTotals(Pensions)
		Return True
		
	End Function
	
	Private Sub GetCollectionTotals(ByRef Collection1 As PlanItem)
		Dim pi As PlanItem
		' A collection that is Nothing adds nothing to any total.
		If Collection1 Is Nothing Then Exit Sub
		For	Each pi In Collection1.theCollection
			With pi
				'Add the existing assets
				Select Case Collection1.CollectionType
					
					Case "account" 'In the old program, it is cash(collection of accounts)
						
						If .StartingValue > 0 Then
							TotalOtherAsset = TotalOtherAsset + .StartingValue
							' Long-term assets are a part of TotalOtherAsset, so the same
							' StartingValue goes into both sums.
							If .TaxNormalLongTermRealizedGains Then
								TotalLongTermAsset = TotalLongTermAsset + .StartingValue
							End If
						End If
						
					Case "annuity"
						' Only one amount counts per annuity. Term certain is checked first, then
						' single life, then variable, so when several flags are set the earlier
						' one wins.
						If .TermCertainAnnuityPolicy Then
							If .TermCertainAmount > 0 Then TotalAnnuityBenefit = TotalAnnuityBenefit + .TermCertainAmount
						ElseIf .SingleLifeAnnuityPolicy Then 
							If .SingleLifeAnnuityAmount > 0 Then TotalAnnuityBenefit = TotalAnnuityBenefit + .SingleLifeAnnuityAmount
						ElseIf .VariableAnnuity Then 
							If .StartingValue > 0 Then TotalAnnuityBenefit = TotalAnnuityBenefit + .StartingValue
						End If
						
					Case "insurance"
						' A variable policy adds both its StartingValue and its BenefitAmount.
						If .VariablePolicy Then
							If .StartingValue > 0 Then TotalInsuranceBenefit = TotalInsuranceBenefit + .StartingValue
						End If
						If .BenefitAmount > 0 Then TotalInsuranceBenefit = TotalInsuranceBenefit + .BenefitAmount
						
					Case "ira" 'In the old program, it is tax-deferred (collection of tax-deferred accounts)
						If .RothIRA Then
							If .StartingValue > 0 Then TotalRoth = TotalRoth + .StartingValue
						Else
							If .StartingValue > 0 Then TotalIRA401k = TotalIRA401k + .StartingValue
						End If
					' An OtherIncome pension always goes to TotalIncome as its term-certain
					' amount, whatever payout option is set. Otherwise the options are checked in
					' order: term certain, then contingent annuitant, then single life.
					Case "pension" 'INSIDEBUILDUP DELAYED PAYOUT
						'If delayed pension
						'Add the future income pension (including SS)
						If .OtherIncome Then
							' this pension is some source of income -sure it is very delayed by human standards
							'Regardless of the users choice we enter the term certain benefit in the total income
							If .TermCertainAmount > 0 Then TotalIncome = TotalIncome + .TermCertainAmount
						Else
							'If the pension income starts at retirement, may be we should start paying the person in retirement.
							If .TermCertainPayoutOption Then
								If .TermCertainAmount > 0 Then TotalPension = TotalPension + .TermCertainAmount
							ElseIf .ContingentAnnuitantPayoutOption Then 
								If .ContingentAnnuitantLifeAnnuityAmount > 0 Then TotalPension = TotalPension + .ContingentAnnuitantLifeAnnuityAmount
							Else
								'single life annuity users choice
								If .SingleLifeAnnuityAmount > 0 Then TotalPension = TotalPension + .SingleLifeAnnuityAmount
							End If
						End If
				End Select
				
				'Collect instruction totals
				CollectInstructionTotals(.Payins)
				' All four instruction collections of each item are totalled, and
				' CollectInstructionTotals skips any that is Nothing.
				CollectInstructionTotals(.Payouts)
				CollectInstructionTotals(.Transfers)
				CollectInstructionTotals(.Deposits)
				
			End With
			
		Next pi
		
	End Sub
	
	Private Sub CollectInstructionTotals(ByRef Collection1 As PlanItem)
		Dim pi As PlanItem
		If Collection1 Is Nothing Then Exit Sub
		For	Each pi In Collection1.theCollection
			With pi
				'Do nothing with transfers, collect deposits
				Select Case Collection1.CollectionType
					' Transfer, deposit and withdrawal instructions fall through these empty cases
					' and add to no total.
					Case "transfer"
					Case "deposit"
					Case "cost"
						' Only cost payins that set no period, or a PayinPeriodYears above 1,
						' reach TotalCost. A payin for one year adds nothing, and neither does an
						' amount of zero or below, such as the -1 set at quick start.
						If .PayinPeriodYears = 0 OrElse .PayinPeriodYears > 1 Then
							If .PayinAmount > 0 Then TotalCost = TotalCost + .PayinAmount
						End If
					Case "withdrawal"
				End Select
			End With
		Next pi
		
	End Sub
	
#End Region
	
End Class
