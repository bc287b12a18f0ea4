' Checks plan accounts for conflicting settings and withdraws from one account to cover a yearly
' payout shortfall. CollectPayOutForShortfall takes the gap between the payout target and what has
' been collected so far, grosses it up for tax according to the account type, and caps it at the
' account's balance. It then adds the net amount to the caller's running balance and records
' journal, trace and withdrawal-accounting rows. TestExpensesReduction caches a per-year expense
' reduction for spouses who died the year before. The two Test routines report bad account or
' life-expectancy settings through UserErrorMsg and CalculationCancelled.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module ModuleCalculation2

	''' <summary>
	''' Returns the net amount added to CurrentPayOutBalance, or the gross withdrawal when
	''' SwitchToReturnWithAmount is set; every early exit and any caught exception return 0.
	''' CurrentPayOutBalance is raised in both modes, while CurrentPayOutTarget is only read. The
	''' item's yearly totals, journal and withdrawal accounting are updated only when
	''' SwitchToReturnWithAmount is False.
	''' </summary>
	Public Function CollectPayOutForShortfall(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal CallerObject As PlanItem, Optional ByRef SwitchToReturnWithAmount As Boolean = False) As Decimal
		Dim ShortfallFlag As Boolean
        Dim TotalAvailableToPayout As Decimal
        Dim AccountBalance As Decimal
		Dim preamble As String
		Dim ShortfallPayout As Decimal
		Dim ShortfallAmount As Decimal
		Dim Shortfall As String
		Dim TaxRate As Decimal
		Dim WithdrawalTaxAmount As Decimal
		Dim GrossedUpPayout As Decimal

		'CollectFundsForRetirementExpenses
		
		'Reduces the named account: TotalAvailabletoPayout
		'Adds to theRunningPLanPayout: CurrentPayOutBalance
		
		Try
            preamble = "Tax payment due for "

			' When TestPayoutSources reports zero for the year, nothing is withdrawn.
			If TestPayoutSources(CurrentYear) = 0 Then
				Exit Function
			Else
				' Example: a target of 50,000 with 30,000 already collected leaves a 20,000
				' shortfall. If nothing has been collected yet, the shortfall equals the target
				' and ShortfallFlag is set, which drops the "shortfall " word from the journal
				' text further down.
				ShortfallAmount = CurrentPayOutTarget - CurrentPayOutBalance
				If decimal.Compare(ShortfallAmount, 0) <= 0 Then
					Exit Function
				ElseIf decimal.Compare(ShortfallAmount, CurrentPayOutTarget) = 0 Then 
					ShortfallFlag = True
				End If
			End If
				
			With CallerObject
			    ' The checks are tried in order and any failing one returns 0: the account is not
			    ' a payout source, its owner is not a source of funds, or it is an account whose
			    ' whole balance is spent yearly.
			    If Not .AccountIsSourceOfPayoutFunds Then
				    Exit Function
			    ElseIf Not ReturnOwnerDetailObject(CallerObject, True).OwnerIsSourceOfFunds Then
				    Exit Function
			    ElseIf .ObjectType = "account" Then
                    If .TotalBalanceIsSpentYearly Then Exit Function
			    End If
				
				' Gives an empty beneficial owner the account owner as its default before tax
				' rates are looked up.
				If .CurrentBeneficialOwner = "" Then .CurrentBeneficialOwner = .Owner

                ' Starts as the net amount needed. The branches below raise it so that the amount
                ' left after tax still covers the shortfall.
                TotalAvailableToPayout = ShortfallAmount

                ' this takes account of taxes on "annuity" types
                'the ones only partially taxable from contributions and gains
                If .ObjectType = "annuity" Then
                    ' Only the gain (balance minus cumulative contributions) is taxable. Example
                    ' at a 25% rate with a 10,000 need: if the gain is at least 13,333, the full
                    ' grossed-up 13,333 is taken. If the gain is 4,000, the withdrawal becomes
                    ' 10,000 + 4,000 × 0.25 = 11,000, capped at the balance. With no gain, the
                    ' amount stays 10,000.
                    TaxRate = GetOrdinaryIncomeTaxRate(CallerObject, True, False)
                    AccountBalance = (.YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals)
                    ' if there is no gain.. than the withdrawal is untaxed so 
                    'grossed up
                    If decimal.Compare(AccountBalance - .CumulativeContributionValue, System.Math.Round(TotalAvailableToPayout / (1 - TaxRate), 0)) >= 0 Then
                        TotalAvailableToPayout = System.Math.Round(TotalAvailableToPayout / (1 - TaxRate), 0)
                    ElseIf decimal.Compare(AccountBalance - .CumulativeContributionValue, 0) > 0 Then
                        If decimal.Compare(AccountBalance, System.Math.Round(TotalAvailableToPayout + ((AccountBalance - .CumulativeContributionValue) * TaxRate), 0)) >= 0 Then
                            TotalAvailableToPayout = System.Math.Round(TotalAvailableToPayout + ((AccountBalance - .CumulativeContributionValue) * TaxRate), 0)
                        Else
                            ' this is the cliff point at which you can't get it all
                            TotalAvailableToPayout = AccountBalance
                        End If
                    End If
                ElseIf .ObjectType = "account" Then
                    'and the types that tax short term gain differently
                    If .TaxNormalDeferred Then
                        ' A deferred account is taxed in full, so the need is divided by (1 −
                        ' rate): 10,000 at 25% gives 13,333.
                        TaxRate = GetOrdinaryIncomeTaxRate(CallerObject, True, False)
                        TotalAvailableToPayout = System.Math.Round(TotalAvailableToPayout / (1 - TaxRate), 0)
                    ElseIf .TaxNormalLongTermRealizedGains Then
                        TaxRate = GetLongTermTaxRate(CallerObject, True)
                        AccountBalance = (.YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals)
                        ' A cost basis of zero or less means the whole withdrawal is gain, so it
                        ' gets the full gross-up and a journal preamble naming the entire amount.
                        If decimal.Compare(.AdjustedCostBasis, 0) <= 0 Then
                            TotalAvailableToPayout = System.Math.Round(TotalAvailableToPayout / (1 - TaxRate), 0)
                            preamble = "Capital gain tax payment due for entire "
                        ElseIf decimal.Compare(AccountBalance - .AdjustedCostBasis, 0) > 0 Then
                            ' Solves G − G × rate × (1 − basis/balance) = need. Example: balance
                            ' 100,000, basis 60,000, rate 15%, need 10,000 gives a divisor of 0.85
                            ' + 0.09 = 0.94, so G = 10,638. Balance is positive here because it
                            ' exceeds a positive basis, so the division cannot be by zero.
                            GrossedUpPayout = System.Math.Round(TotalAvailableToPayout / ((1 - TaxRate) + (TaxRate * .AdjustedCostBasis / AccountBalance)), 0)
                            If decimal.Compare(AccountBalance, GrossedUpPayout) >= 0 Then
                                TotalAvailableToPayout = GrossedUpPayout
                            Else
                                '  this floors it... no use for negative balances
                                TotalAvailableToPayout = AccountBalance
                            End If
                            ' The preamble embeds the grossed-up figure, so the tax journal entry
                            ' reads as tax on that portion of the withdrawal.
                            preamble = "Capital gain tax payment due for " & Format(TotalAvailableToPayout, "###,###,###,##0") & " of "
                        Else
                            ' this is negative gain, no tax
                        End If
                    End If
                End If
				
				'  this takes account of only taking a payout if it can be made up later for negative balance accts
				If decimal.Compare(TotalAvailableToPayout, .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals) > 0 Then
					TotalAvailableToPayout = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals
				End If
				
				' An empty or overdrawn balance leaves nothing to withdraw.
				If decimal.Compare(TotalAvailableToPayout, 0) <= 0 Then Exit Function

                ' The sixth argument is the inverse of SwitchToReturnWithAmount. The net payout is
                ' the gross withdrawal minus this tax.
                WithdrawalTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, TotalAvailableToPayout, CurrentYear, CallerObject, False, Not SwitchToReturnWithAmount, 0)
                ShortfallPayout = TotalAvailableToPayout - WithdrawalTaxAmount

                ' Int floors the sum, so 30,000 + 9,999.60 becomes 39,999.
                CurrentPayOutBalance = Int(CurrentPayOutBalance + ShortfallPayout)

                'changing "shortfall" qualifier to blank
                If SwitchToReturnWithAmount Then
                    ' Gives back the gross amount without touching the item's yearly totals,
                    ' journal or withdrawal accounting.
                    Return TotalAvailableToPayout
                Else
                    ' These accumulate across every payout the item makes in the year, which is
                    ' why the running total below can exceed this single payout.
                    .YearsNetPayout += ShortfallPayout
                    .YearsTaxPayments += WithdrawalTaxAmount
                    If ShortfallFlag Then
                        Shortfall = ""
                    Else
                        Shortfall = "shortfall "
                    End If

                    Trace(CurrentYear, ((CallerObject.Title & ", Withdrawal for " & "shortfall payout = ") & FormatDollars(TotalAvailableToPayout, "###,###,###,##0")))
                    If decimal.Compare(WithdrawalTaxAmount, 0) > 0 Then
                        Trace(CurrentYear, ((CallerObject.Title & ", Applied income tax rate = ") & ModuleSubRoutines.FormatPercent(TaxRate)))
                        Trace(CurrentYear, ((CallerObject.Title & ", Shortfall payout tax amount = ") & FormatDollars(WithdrawalTaxAmount, "###,###,###,##0")))
                        Trace(CurrentYear, ((CallerObject.Title & ", Net Shortfall payout = ") & FormatDollars(ShortfallPayout, "###,###,###,##0")))
                        ' A taxed withdrawal writes three journal entries (gross, tax and net); an
                        ' untaxed one writes only the gross.
                        .LogJournalEntry(CurrentYear, TotalAvailableToPayout, "Withdrawal for payout " & Shortfall & "contribution")
                        .LogJournalEntry(CurrentYear, WithdrawalTaxAmount, preamble & Shortfall & "withdrawal")
                        .LogJournalEntry(CurrentYear, ShortfallPayout, "Retiree Payout " & Shortfall & "contribution")
                    Else
                        .LogJournalEntry(CurrentYear, TotalAvailableToPayout, "Withdrawal for payout " & Shortfall & "contribution, not taxed")
                    End If
                    ' Traced only when earlier payouts this year have already added to the item's
                    ' net total.
                    If decimal.Compare(.YearsNetPayout, ShortfallPayout) > 0 Then
                        Trace(CurrentYear, ((CallerObject.Title & ", Net payout running total = ") & FormatDollars(.YearsNetPayout, "###,###,###,##0")))
                    End If

                    Trace(CurrentYear, (.Title & ", Total added to retirement expense pool = " & FormatDollars(ShortfallPayout, "###,###,###,##0")))
                    Trace(CurrentYear, (.Title & ", Retirement expense pool funding balance is = " & FormatDollars(CurrentPayOutBalance, "###,###,###,##0")))
                    Trace(CurrentYear, (.Title & ", Retirement expense pool current target balance = " & FormatDollars(CurrentPayOutTarget, "###,###,###,##0")))
						
                    ' Each qualifying withdrawal adds a blank separator row and then one row
                    ' (untaxed) or three rows (gross, tax, net). TotalWithdrawalAmount accumulates
                    ' the gross amount.
                    If CollectingWithdrawalAccounting AndAlso .AccountIsSourceOfPayoutFunds Then
                        WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("", ""))
                        TotalWithdrawalAmount += TotalAvailableToPayout
                        If decimal.Compare(WithdrawalTaxAmount, 0) <= 0 Then
                            WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Withdrawal For Expenses From " & .Title & ", No Tax Due", FormatDollars(TotalAvailableToPayout, "###,###,###,##0")))
                        Else
                            WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Withdrawal For Expenses From " & .Title, FormatDollars(TotalAvailableToPayout, "###,###,###,##0")))
                            WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Tax Paid For Withdrawal From " & .Title, FormatDollars(WithdrawalTaxAmount, "###,###,###,##0")))
                            WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Net Expenses Payout From " & .Title, FormatDollars(ShortfallPayout, "###,###,###,##0")))
                        End If
                    End If
                    Return ShortfallPayout
                End If
            End With

        Catch ex As Exception
            ' Any error is published and shown, then CalculationCancelled is set so the run stops;
            ' the function returns 0.
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message & vbNewLine & vbNewLine & _
              "1. CollectForPayOutShortfall.", vbCritical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
		End Try

	End Function
	
	
	''' <summary>
	''' Reports at most one conflicting setting per call, because the ElseIf chain stops at the
	''' first match. Outside the development environment, errors are skipped by On Error Resume
	''' Next.
	''' </summary>
	Public Sub TestAssetAccountSpecifications(ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem)
		Dim LastMessage As String

        '  this routine tests for asset accounts, and places annually
        ' the remaining balance 
        If Not InDevEnv() Then On Error Resume Next

        ' The counts of beneficiaries, transfers and payouts are read once so each "spent yearly"
        ' check below can test for any entries.
        Dim BeneficiaryCount As Integer
        BeneficiaryCount = CallerObject.Beneficiaries.Count
        Dim xferCount As Integer
        xferCount = CallerObject.Transfers.Count
        Dim withdrawalCount As Integer
        withdrawalCount = CallerObject.Payouts.Count

        ' The first five checks apply only to accounts whose total balance is spent yearly; later
        ' ones cover irrevocable trusts and third-party owners.
        If CallerObject.TotalBalanceIsSpentYearly AndAlso BeneficiaryCount > 0 Then
            LastMessage = "You mistakenly have added beneficiaries to an account you specified as ""Total Balance Is Spent Yearly"". These beneficiaries will never receive any benefits."
            LastMessage = LastMessage & "  The account title is """ & CallerObject.Title & """."
            UserErrorMsg(CurrentYear, LastMessage, CallerObject, CalculationCancelled)
        ElseIf CallerObject.TotalBalanceIsSpentYearly AndAlso xferCount > 0 Then
            LastMessage = "You mistakenly have added money transfer instructions to an account you specified as ""Total Balance Is Spent Yearly"". These money tranfers will never be made."
            LastMessage = LastMessage & "  The account title is """ & CallerObject.Title & """."
            UserErrorMsg(CurrentYear, LastMessage, CallerObject, CalculationCancelled)
        ElseIf CallerObject.TotalBalanceIsSpentYearly AndAlso withdrawalCount > 0 Then
            LastMessage = "You mistakenly have added withdrawal instructions to an account you specified as ""Total Balance Is Spent Yearly"". These payouts will never be made."
            LastMessage = LastMessage & "  The account title is """ & CallerObject.Title & """."
            UserErrorMsg(CurrentYear, LastMessage, CallerObject, CalculationCancelled)
        ElseIf CallerObject.TotalBalanceIsSpentYearly AndAlso CallerObject.WithdrawalsForPlanPayoutAreUnrestricted Then
            LastMessage = "You mistakenly have specified ""Withdrawals For Plan Payout Are Unrestricted"" in an account you specified as ""Total Balance Is Spent Yearly"". This account will never contribute to the requested plan payout."
            LastMessage = LastMessage & "  The account title is """ & CallerObject.Title & """."
            UserErrorMsg(CurrentYear, LastMessage, CallerObject, CalculationCancelled)
        ElseIf CallerObject.TotalBalanceIsSpentYearly AndAlso CallerObject.WithdrawalsForPlanPayoutAsSpecified Then
            LastMessage = "You mistakenly have specified ""Withdrawals For Plan Payout As Specified"" in an account you specified as ""Total Balance Is Spent Yearly"". This account will never contribute to the requested plan payout."
            LastMessage = LastMessage & "  The account title is """ & CallerObject.Title & """."
            UserErrorMsg(CurrentYear, LastMessage, CallerObject, CalculationCancelled)
        ElseIf CallerObject.IrrevocableTrust AndAlso CallerObject.WithdrawalsForPlanPayoutAreUnrestricted Then
            LastMessage = "You mistakenly have specified ""Withdrawals For Plan Payout Are Unrestricted"" in an account you specified as an ""Irrevocable Trust"". This account will never contribute to the requested plan payout."
            LastMessage = LastMessage & "  The account title is """ & CallerObject.Title & """."
            UserErrorMsg(CurrentYear, LastMessage, CallerObject, CalculationCancelled)
        ElseIf CallerObject.IrrevocableTrust AndAlso CallerObject.JointTrustTerminating Then
            LastMessage = "You mistakenly have specified ""Joint Trust Converting To Family Trust"" in an account you specified as an ""Irrevocable Trust"". This account will not be handled correctly."
            LastMessage = LastMessage & "  The account title is """ & CallerObject.Title & """."
            UserErrorMsg(CurrentYear, LastMessage, CallerObject, CalculationCancelled)
        ElseIf Not CallerObject.IrrevocableTrust AndAlso CallerObject.Owner = "Third Party" Then
            LastMessage = "You mistakenly have specified ""Third Party"" as owner of an account that is not specified as an ""Irrevocable Trust"". This account will not be handled correctly."
            LastMessage = LastMessage & "  The account title is """ & CallerObject.Title & """."
            UserErrorMsg(CurrentYear, LastMessage, CallerObject, CalculationCancelled)
        Else
        End If

    End Sub

    ''' <summary>
    ''' Caches its result per year in the static CurrentExpensesReduction, keyed on the module-level
    ''' LastCurrentYearExpensesReduction. A repeat call for the same year returns the cached sum
    ''' even if Persons has changed since.
    ''' </summary>
    Public Function TestExpensesReduction(ByVal CurrentYear As Integer) As Decimal

        Dim myItem As PlanItem
        Dim myCollection As PlanItems

        ' cloning note; cloning doesn't seem appropriate for this static var
        Static CurrentExpensesReduction As Decimal

        If CurrentYear = LastCurrentYearExpensesReduction Then
            Return CurrentExpensesReduction
        End If

        ' The year is recorded and the sum reset before Persons is checked. When there are no
        ' persons, later calls for that year return the cached 0.
        LastCurrentYearExpensesReduction = CurrentYear
        CurrentExpensesReduction = 0
        myCollection = Persons
        If myCollection Is Nothing Then
            'DoNothing! there are no persons yet.
        Else
            ' note loop tests for death this year so as to pick up correct value for next year
            For Each myItem In myCollection.theCollection
                With myItem
                    ' Only a spouse who died exactly in the previous year counts. For year Y, a
                    ' spouse with DeathYear Y − 1 adds their ExpensesReductionRate, and deaths in
                    ' earlier years add nothing.
                    If (.IsASpouse AndAlso (CurrentYear - 1) = .DeathYear) Then
                        CurrentExpensesReduction += .ExpensesReductionRate
                    End If
                End With
            Next
            Return CurrentExpensesReduction
        End If

    End Function

    ''' <summary>
    ''' Returns 0 for a non-positive amount or an account taxed on long-term realized gains.
    ''' Otherwise it applies the ordinary rate with its second flag False, unlike the shortfall
    ''' path, which passes True.
    ''' </summary>
    Private Function GetTaxAmountOnIncome(ByVal Amount As Decimal, ByVal CallerObject As PlanItem) As Decimal
        ' routine calculates taxes on PlanPayout.  It is only used here.
        ' it also allows for an account owners tax rates.

        Dim TotalTaxes As Decimal
        Dim TaxRate As Decimal

        ' First test for negative amount of flat out taxed account, avoids accessing more tax options
        If decimal.Compare(Amount, 0) <= 0 Then
            GetTaxAmountOnIncome = 0

            ' Next test for long term capital gain on single day gain and exit if so taxable
        ElseIf CallerObject.TaxNormalLongTermRealizedGains Then
            GetTaxAmountOnIncome = 0
        Else
            ' Simplified code does not account for changes in tax
            ' brackets during life of plan or for changes 
            ' in property values

            TaxRate = ModuleTaxData.GetOrdinaryIncomeTaxRate(CallerObject, False, False)

            ' Example: 12,345 × 0.22 = 2,715.9 rounds to 2,716; Int then leaves the whole number
            ' as it is.
            TotalTaxes = System.Math.Round((Amount * TaxRate), 0)

            GetTaxAmountOnIncome = Int(TotalTaxes)

        End If

    End Function

    Private Sub TestLifeExpectancyOptions(ByVal CurrentYear As Integer, ByVal myObject As PlanItem)
        ' routine tests life expectancy options to ensure there is at most one option specified for an account
        ' and that beneficiaries exist if there is a joint option specified that requires same.

        With myObject
            Dim myBeneficiaryObject As PlanItem
            Dim MyVoice As String = ""

            ' A missing owner is reported and the account is marked dormant from this year;
            ' OwnerAge then stays 0.
            Dim myBennyOwnerObject As PlanItem = ReturnNamedObject(.Owner)
            Dim OwnerAge As Integer
            If myBennyOwnerObject Is Nothing Then
                UserErrorMsg(CurrentYear, "You have mistakenly omitted the owner of " & .Title & ".", myObject, CalculationCancelled)
                .AccountIsDormantInYear = CurrentYear
            Else
                ' Age is the difference of calendar years only, so the birth month and day are
                ' ignored.
                OwnerAge = CurrentYear - Year(myBennyOwnerObject.BirthDate)
            End If

            ' Counts how many of the four life-expectancy options are set; more than one is an
            ' error.
            Dim LifeExpectanctyCount As Integer
            If .SingleLifeExpectancyPayoutOption Then
                LifeExpectanctyCount += 1
            End If

            If .JointLifeExpectancyWithSpouseOption Then
                LifeExpectanctyCount += 1
            End If

            If .JointLifeExpectancyWithBrotherOption Then
                LifeExpectanctyCount += 1
            End If

            If .JointLifeExpectancyWithChildOption Then
                LifeExpectanctyCount += 1
            End If

            If LifeExpectanctyCount > 1 Then
                MyVoice = "You have mistakenly specified more than one life expectancy payout option."
                MyVoice = MyVoice & "  The account title is """ & .Title & """."
                UserErrorMsg(CurrentYear, MyVoice, myObject, CalculationCancelled)

                ' Checking continues unless UserErrorMsg has cancelled the calculation.
                If CalculationCancelled Then Exit Sub

            End If


            If .JointLifeExpectancyWithSpouseOption OrElse .JointLifeExpectancyWithBrotherOption OrElse .JointLifeExpectancyWithChildOption Then
                ' The beneficiary's BeneficiaryName is resolved to a plan item. A person supplies
                ' the age directly; any other item supplies it through its owner, who must be a
                ' person.
                myBeneficiaryObject = Calculation.ReturnBeneficiaryObject(CurrentYear, myObject, False)
                Dim myBennyAge As Integer
                Dim IsaSpouseFlag As Boolean

                MyVoice = ""
                If myBeneficiaryObject Is Nothing Then
                    MyVoice = "Can't find a beneficiary for an IRA that you have specified as a joint life expectancy option. A beneficiary is required."
                Else
                    Dim myBennyChildsBeneficiaryObject As PlanItem
                    myBennyChildsBeneficiaryObject = ReturnNamedObject(myBeneficiaryObject.BeneficiaryName)
                    If myBennyChildsBeneficiaryObject Is Nothing Then
                        MyVoice = "Can't find the beneficiary that you specified with a joint life expectancy option."
                    ElseIf myBennyChildsBeneficiaryObject.ObjectType = "person" Then
                        myBennyAge = CurrentYear - Year(myBennyChildsBeneficiaryObject.BirthDate)
                    Else

                        Dim myBennyChildsBeneficiaryOwnerObject As PlanItem
                        myBennyChildsBeneficiaryOwnerObject = ReturnNamedObject(myBennyChildsBeneficiaryObject.Owner)
                        If myBennyChildsBeneficiaryOwnerObject Is Nothing Then
                            MyVoice = "Can't find owner of the beneficiary account that you specified as beneficiary with a joint life expectancy option."
                        ElseIf myBennyChildsBeneficiaryOwnerObject.ObjectType = "person" Then
                            ' With the spouse option and an IRA as beneficiary, the IRA's owner
                            ' must be a spouse. IsaSpouseFlag then exempts it from the age-gap
                            ' check below.
                            If myBennyChildsBeneficiaryObject.ObjectType = "ira" AndAlso .JointLifeExpectancyWithSpouseOption Then
                                If myBennyChildsBeneficiaryOwnerObject.IsASpouse Then
                                    IsaSpouseFlag = True
                                    myBennyAge = CurrentYear - Year(myBennyChildsBeneficiaryOwnerObject.BirthDate)
                                Else
                                    MyVoice = "Owner of the IRA that you specified as beneficiary with Joint Life Expectancy With Spouse Option is not a spouse."
                                End If
                            Else
                                myBennyAge = CurrentYear - Year(myBennyChildsBeneficiaryOwnerObject.BirthDate)
                            End If
                        Else
                            MyVoice = "The owner of the beneficiary account that you specified as beneficiary with a joint life expectancy option is not a person."
                        End If

                    End If

                End If
                ' Only one message is possible here, because each branch above sets at most one.
                If Len(MyVoice) > 0 Then
                    MyVoice = MyVoice & "  The IRA account title is """ & .Title & """."
                    UserErrorMsg(CurrentYear, MyVoice, myObject, CalculationCancelled)
                    If CalculationCancelled Then Exit Sub
                End If


                ' The age gap applies only when the flags rule out a single-life option, a child
                ' option and a confirmed spouse. Example: owner 70 and beneficiary 55 gives a gap
                ' of 15, above 10, so an error is raised.
                If myBeneficiaryObject IsNot Nothing AndAlso OwnerAge - myBennyAge > 10 AndAlso Not IsaSpouseFlag AndAlso Not .SingleLifeExpectancyPayoutOption AndAlso Not .JointLifeExpectancyWithChildOption Then
                    MyVoice = "The beneficiary, " & myBeneficiaryObject.BeneficiaryName & ", for " & .Title & "is too young for the joint life expectancy option you specified."
                    MyVoice = MyVoice & "  The account title is """ & .Title & """."
                    UserErrorMsg(CurrentYear, MyVoice, myObject, CalculationCancelled)
                    If CalculationCancelled Then Exit Sub

                End If

                ' When the single-life option is set alongside a joint one and the run was not
                ' cancelled, the single-life option wins and the joint flags are cleared.
                If .SingleLifeExpectancyPayoutOption Then
                    .JointLifeExpectancyWithSpouseOption = False
                    .JointLifeExpectancyWithBrotherOption = False
                    .JointLifeExpectancyWithChildOption = False
                End If

            End If
        End With
    End Sub

End Module
