' Builds the label-and-value rows that describe one plan item by passing each pair to a
' LineManager through its Add method; the same rows serve a data grid or a print list, whichever
' the LineManager carries. FormatDisplayLines branches on the item's ObjectType string and mostly
' reads the item's own properties. Transfers, deposits, withdrawals and parameter changes also
' read the grandparent item reached through Parent.Parent to choose wording or decide which rows
' apply. The summary branch first zeroes the class's running totals, refills them through
' CollectSummaryTotals and then sets TotalAssets, so calling it changes state that other code can
' read. Rows come out in the order the Add calls run, and the QuickbuildFormat flag drops some
' rows from the summary and parameter displays.
Partial Class PlanItem

    Implements IComparable

    ''' <summary>
    ''' Adds this item's rows to LineManager in display order. No row is added when ObjectType
    ''' matches none of the cases, or is "planresults" or "montecarloresults". QuickbuildFormat
    ''' changes only the "summary" and "params" branches.
    ''' </summary>
    Private Sub FormatDisplayLines(ByVal LineManager As LineManager, Optional ByVal QuickbuildFormat As Boolean = False)
        'This is the central facility for generating the display properties of a plan item.
        Dim msg As String = ""
        With LineManager
            ' Each Case compares the exact ObjectType string, so the chosen branch depends
            ' entirely on how that string was set for the item.
            Select Case ObjectType
                Case "summary"
                    'The first plan item is always the summary.
                    'Compute the totals before anything in case something has been changed.
                    RetirementLivingExpense = 0
                    TotalIRA401k = 0
                    TotalRoth = 0
                    TotalOtherAsset = 0
                    TotalLongTermAsset = 0
                    TotalCost = 0
                    TotalPension = 0
                    TotalIncome = 0
                    TotalInsuranceBenefit = 0
                    TotalAnnuityBenefit = 0
                    ' A False result takes the no-data path: a placeholder row, possibly a
                    ' file-limit alert, then an early return that skips every total and the plan
                    ' description row.
                    If CollectSummaryTotals() = False Then
                        ' The placeholder is added only when the LineManager has a print list, or
                        ' a grid that already has columns; with neither, the summary produces no
                        ' rows at all. AndAlso keeps Columns from being read when there is no
                        ' grid.
                        If LineManager.PrintArrayList IsNot Nothing OrElse (LineManager.DataGrid IsNot Nothing AndAlso LineManager.DataGrid.Columns.Count > 0) Then
                            .Add("  - - No Data Yet - -", " ")
                            ' When PlanList.LimitCheck returns False, the alert is appended as an
                            ' ordinary row, with the title as label and the multi-line message as
                            ' value, so it appears wherever the summary rows are shown. The
                            ' message embeds PlanList.FileNumberLimit; a limit of 5 reads "your
                            ' limit of 5 saved plans."
                            If Not PlanList.LimitCheck() Then
                                Dim myMessage As String
                                myMessage = "You are using the unregistered, free version of Forecaster,"
                                myMessage &= " and you have reached your limit of " & CStr(PlanList.FileNumberLimit) & " saved plans."
                                myMessage &= vbCrLf & vbCrLf & "If you intend to save a new plan, you will have to delete an old file,"
                                myMessage &= " one that you previously saved."
                                ' The doubled quotation marks inside the literal produce a quoted
                                ' menu path, which sits on its own line between two line breaks.
                                myMessage &= vbCrLf & vbCrLf & "Click on the" & vbCrLf & """Tools/Allowed Files...""" & vbCrLf & "menu selection to do this."
                                Dim myTitle As String = "   ALERT"
                                .Add(myTitle, myMessage)
                            End If
                        End If
                        Exit Sub
                    End If
                    ' The quick-build layout keeps only a divider here, dropping the "Selective
                    ' Summary" heading and the living-expense row. Further down it also drops the
                    ' other-income, insurance and annuity totals.
                    If QuickbuildFormat Then
                        .Add("  - - - - - - - - - - - - - -", " ")
                    Else
                        .Add("  - - Selective Summary - -", " ")
                        .Add("  - - - - - - - - - - - - - -", " ")
                        ' Every amount row uses the pattern {0:###,###,###,##0}: digits grouped in
                        ' thousands, no decimals, and at least one digit. So 1234567.4 shows as
                        ' "1,234,567", 0 shows as "0", and a negative amount keeps its minus sign.
                        .Add(" Retirement Living Expenses", String.Format("{0:###,###,###,##0}", RetirementLivingExpense))
                        .Add("  - - - - - - - - - - - - - -", " ")
                    End If
                    'These totals for the main available-to-spend categories
                    If TotalCost > 0 Then
                        .Add(" Total Recurring Costs (For Two Or More Years)", String.Format("{0:###,###,###,##0}", TotalCost))
                        .Add("  - - - - - - - - - - - - - -", " ")
                    End If
                    .Add(" Total Traditional IRAs + 401(k)s", String.Format("{0:###,###,###,##0}", TotalIRA401k))
                    .Add(" Total Roth IRAs", String.Format("{0:###,###,###,##0}", TotalRoth))
                    ' The short-term figure is derived, not stored: the code treats
                    ' TotalOtherAsset as including the long-term assets and subtracts them out.
                    ' With TotalOtherAsset 100,000 and TotalLongTermAsset 30,000, this row shows
                    ' 70,000 and the next row 30,000, which add back to 100,000.
                    .Add(" Total Tax Normal Short Term Assets", String.Format("{0:###,###,###,##0}", TotalOtherAsset - TotalLongTermAsset))
                    .Add(" Total Long-Term Capital Gain Assets", String.Format("{0:###,###,###,##0}", TotalLongTermAsset))
                    .Add(" Total Pensions + Social Security", String.Format("{0:###,###,###,##0}", TotalPension))
                    ' These three totals are computed in both layouts but shown only in the full
                    ' one.
                    If Not QuickbuildFormat Then
                        .Add(" Total Other Incomes", String.Format("{0:###,###,###,##0}", TotalIncome))
                        .Add(" Total Insurance Benefits", String.Format("{0:###,###,###,##0}", TotalInsuranceBenefit))
                        .Add(" Total Annuity Benefits", String.Format("{0:###,###,###,##0}", TotalAnnuityBenefit))
                    End If
                    ' TotalAssets is set only here, after the totals are refilled. Long-term
                    ' assets are not added separately because they already sit inside
                    ' TotalOtherAsset. Pensions, other incomes, insurance and annuity benefits are
                    ' left out. Example: 200,000 traditional plus 50,000 Roth plus 100,000 other
                    ' gives 350,000.
                    TotalAssets = TotalIRA401k + TotalRoth + TotalOtherAsset
                    ' The plan description comes from the first item of
                    ' objectRoutines.ParametersCollection, indexed from 1. Len returns 0 for both
                    ' an empty and a Nothing string, so either case falls to the placeholder text.
                    If Len(objectRoutines.ParametersCollection.Item(1).Title) > 0 Then
                        .Add(" The Plan's Description", objectRoutines.ParametersCollection.Item(1).Title)
                    Else
                        .Add(" The Plan's Description", " - No Description -")
                    End If
                Case "annuity"
                    '----------------------------------------------------------------------------------------------
                    .Add(" Annuity's Title", Title)
                    .Add(" Owner", InitialOwner)
                    ' An annuity's joint-owner row appears whenever a joint-owner name exists,
                    ' even one equal to the owner. The account branch additionally hides a joint
                    ' owner identical to the owner.
                    If Len(InitialJointOwner) > 0 Then
                        .Add(" Joint Owner", InitialJointOwner)
                    End If
                    .Add(" A Variable Annuity", VariableAnnuity)
                    ' A variable annuity is described by its account and contribution values plus
                    ' an optional annuitization. A fixed one is described by purchase cost, start
                    ' year and the payout policy chosen below.
                    Select Case VariableAnnuity
                        Case True
                            .Add(" Starting Total Value Of Account", String.Format("{0:###,###,###,##0}", StartingValue))
                            .Add(" Starting Value Of Your Contributions", String.Format("{0:###,###,###,##0}", StartingContributionValue))
                            ' A commencement year of zero or less means not annuitized. The
                            ' interest-rate row is still added, blank, so both variants list the
                            ' same two labels. When annuitized, a rate of zero or less shows as
                            ' "Missing" rather than as 0%.
                            If AnnuityCommencementYear > 0 Then
                                .Add(" Annuity Commencement Year", AnnuityCommencementYear)
                                If AnnuitizationInterestRate > 0 Then
                                    .Add(" Assumed Annuitization Interest Rate", FormatPercent(AnnuitizationInterestRate))
                                Else
                                    .Add(" Assumed Annuitization Interest Rate", "Missing")
                                End If
                            Else
                                .Add(" Annuity Commencement Year", "Not Annuitized")
                                .Add(" Assumed Annuitization Interest Rate", "")
                            End If
                        Case False
                            ' For a fixed annuity the purchase cost is read from
                            ' StartingContributionValue, the same field the variable branch labels
                            ' as the value of contributions.
                            .Add(" Purchase Cost Of Annuity", String.Format("{0:###,###,###,##0}", StartingContributionValue))
                            .Add(" Annuity Commencement Year", AnnuityCommencementYear)
                            ' Select Case True runs the first policy whose flag is True, checked
                            ' in the order single life, term certain, contingent annuitant. If
                            ' several flags are set, only the first is shown; if none is set, no
                            ' policy rows are added.
                            Select Case True
                                Case SingleLifeAnnuityPolicy
                                    .Add(" Single Life Annuity Policy", SingleLifeAnnuityPolicy)
                                    .Add(" Single Life Annuity Amount", String.Format("{0:###,###,###,##0}", SingleLifeAnnuityAmount))
                                Case TermCertainAnnuityPolicy
                                    .Add(" Term Certain Annuity Policy", TermCertainAnnuityPolicy)
                                    .Add(" Term Certain Period", TermCertainPeriod)
                                    .Add(" Term Certain Annuity Amount", String.Format("{0:###,###,###,##0}", TermCertainAmount))
                                Case ContingentAnnuitantPolicy
                                    .Add(" Contingent Annuitant Policy", ContingentAnnuitantPolicy)
                                    .Add(" Contingent Policy Life Annuity Amount", String.Format("{0:###,###,###,##0}", ContingentAnnuitantLifeAnnuityAmount))
                                    ' FormatPercent multiplies by 100 and appends a percent sign,
                                    ' with decimals per the regional settings. A stored 0.5 shows
                                    ' as 50% and 0.05 as 5%, so percentages throughout this
                                    ' routine are held as fractions.
                                    .Add(" Contingent Beneficiary Percentage", FormatPercent(ContingentBeneficiaryPercentage))
                            End Select
                    End Select
                    ' A value of exactly -1.0 in these account-specific fields is treated as "no
                    ' specific value", and its row is left out. The standard-deviation row is
                    ' nested, so it can appear only when a specific earnings rate is also shown.
                    If SpecificROIForThisAccount <> -1.0 Then                                           'MODIFIED 6/20/06
                        .Add(" Specific Earnings Percentage Rate", FormatPercent(SpecificROIForThisAccount))
                        If SpecificSDForThisAccountROI <> -1.0 Then                                     'ADDED 6/20/06
                            .Add(" Specific Earnings Rate Standard Deviation", FormatPercent(SpecificSDForThisAccountROI))
                        End If
                    End If
                    If SpecificFedTaxRateForThisAccount <> -1.0 Then        'MODIFIED 7/15/06
                        .Add(" Specific Federal Income Tax Rate", FormatPercent(SpecificFedTaxRateForThisAccount))
                    End If
                    If SpecificStateTaxRateForThisAccount <> -1.0 Then        'MODIFIED 7/15/06
                        .Add(" Specific State Income Tax Rate", FormatPercent(SpecificStateTaxRateForThisAccount))
                    End If
                    ' The Description row is added even when the text is empty, with a blank
                    ' value, so the label is present whether or not a description was entered.
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    ' A single rank is shown only when each rank dictionary holds at most one
                    ' entry. Once either holds two or more, the rank is reported as varying by
                    ' year instead of picking one value.
                    If SourceRankAssignedDictionary.Count <= 1 AndAlso SourceRankDefaultDictionary.Count <= 1 Then
                        .Add(" Shortfall Withdrawal Rank", ShortfallPayoutRank.ToString)
                    Else
                        .Add(" Shortfall Withdrawal Rank", "Varies by year")
                    End If
                    '----------------------------------------------------------------------------------------------
                Case "account"
                    '----------------------------------------------------------------------------------------------
                    .Add(" Account's Title", Title)
                    .Add(" Owner", InitialOwner)
                    ' The joint-owner row needs a non-empty name that differs from the owner, so
                    ' an account with the same person in both fields lists that person once.
                    If Len(InitialJointOwner) > 0 AndAlso InitialJointOwner <> InitialOwner Then
                        .Add(" Joint Owner", InitialJointOwner)
                    End If
                    ' A negative starting value shows a blank value rather than a negative amount;
                    ' zero is displayed as "0".
                    If StartingValue >= 0 Then
                        .Add(" Starting Value", String.Format("{0:###,###,###,##0}", StartingValue))
                    Else
                        .Add(" Starting Value", "")
                    End If
                    ' Exactly one trust row is shown: the first true flag wins, terminating joint
                    ' trust before irrevocable. An account with neither flag falls through to the
                    ' normal row.
                    If JointTrustTerminating Then
                        .Add(" Joint Trust (Terminating)", "True")
                    ElseIf IrrevocableTrust Then
                        .Add(" Irrevocable Trust", "True")
                    Else
                        .Add(" Normal Account Or Trust", "True")
                    End If
                    ' The payout rules are tested in a fixed order and only the first true one is
                    ' shown. If all four flags are False, no withdrawal row appears.
                    If WithdrawalsForPlanPayoutAreUnrestricted Then
                        .Add(" Withdrawals Are Unrestricted", "True")
                    ElseIf WithdrawalsForPlanPayoutAsSpecified Then
                        .Add(" Withdrawals Only As Specified", "True")
                    ElseIf WithdrawalsForPlanPayoutNotAllowed Then
                        .Add(" Withdrawals Are Not Allowed", "True")
                    ElseIf TotalBalanceIsSpentYearly Then
                        .Add(" Total Balance Is Used Up Yearly", "True")
                    End If
                    ' The order matters here. The combined federal-and-state exemption is tested
                    ' before the single exemptions; otherwise an account exempt from both would
                    ' show only as federally exempt. Only the first matching tax treatment is
                    ' displayed.
                    If TaxNormal Then
                        .Add(" Tax Normal", "True")
                    ElseIf TaxNormalDeferred Then
                        .Add(" Tax Normal - Deferred", "True")
                    ElseIf TaxExemptFed And TaxExemptState Then
                        .Add(" Tax Exempt Federal And State", "True")
                    ElseIf TaxExemptFed Then
                        .Add(" Tax Exempt Federal", "True")
                    ElseIf TaxExemptState Then
                        .Add(" Tax Exempt State", "True")
                    ElseIf TaxNormalLongTermRealizedGains Then           'ADDED 3/17/06  'MODIFIED 3/22/06
                        .Add(" Tax Normal - Long-Term Capital Gain", "True")
                        If RealizedGainPercentage <> -1.0 Then
                            .Add(" Realized Gain Percentage", FormatPercent(RealizedGainPercentage)) 'MODIFIED 3/22/06
                            If RealizedGainDividendPercentage <> -1.0 Then '                            'MODIFIED 6/18/06 (added if)
                                .Add(" Realized Gain's Qualified Dividend Percentage", FormatPercent(RealizedGainDividendPercentage)) 'ADDED 3/22/06
                            Else
                                .Add(" Realized Gain's Qualified Dividend Percentage", FormatPercent(0))
                            End If
                            If RealizedGainLongTermPercentage <> -1.0 Then '                            'MODIFIED 6/18/06 (added if)
                                .Add(" Realized Gain's Long-Term Percentage", FormatPercent(RealizedGainLongTermPercentage)) 'MODIFIED 3/22/06
                            Else
                                .Add(" Realized Gain's Long-Term Percentage", FormatPercent(0))
                            End If
                            If RealizedGainTaxFreePercentage <> -1.0 Then '                             'MODIFIED 6/18/06 (added if)
                                .Add(" Realized Gain's Tax-Free Percentage", FormatPercent(RealizedGainTaxFreePercentage)) 'MODIFIED 3/22/06
                            Else
                                .Add(" Realized Gain's Tax-Free Percentage", FormatPercent(0))
                            End If
                            If RealizedGainTaxNormalPercentage <> -1.0 Then '                           'MODIFIED 6/18/06 (added if)
                                .Add(" Realized Gain's Ordinary Income Percentage", FormatPercent(RealizedGainTaxNormalPercentage)) 'MODIFIED 3/22/06
                            Else
                                .Add(" Realized Gain's Ordinary Income Percentage", FormatPercent(0))
                            End If
                        Else
                            .Add(" Realized Gain Percentage", FormatPercent(0))
                        End If
                        ' The cost basis belongs to the long-term capital-gain branch. A value of
                        ' -1.0 leaves it blank, while any other figure, including 0, is formatted
                        ' as an amount.
                        If CostBasis <> -1.0 Then
                            .Add(" Cost Basis", String.Format("{0:###,###,###,##0}", CostBasis)) 'MODIFIED 3/22/06
                        Else
                            .Add(" Cost Basis", "")                         'MODIFIED 3/22/06
                        End If
                    End If
                    If SpecificROIForThisAccount <> -1.0 Then                                           'MODIFIED 6/20/06
                        .Add(" Specific Earnings Percentage Rate", FormatPercent(SpecificROIForThisAccount))
                        If SpecificSDForThisAccountROI <> -1.0 Then                                     'MODIFIED 6/20/06
                            .Add(" Specific Earnings Rate Standard Deviation", FormatPercent(SpecificSDForThisAccountROI))
                        End If
                    End If
                    If SpecificFedTaxRateForThisAccount <> -1.0 Then        'MODIFIED 7/15/06
                        .Add(" Specific Federal Income Tax Rate", FormatPercent(SpecificFedTaxRateForThisAccount))
                    End If
                    If SpecificStateTaxRateForThisAccount <> -1.0 Then        'MODIFIED 7/15/06
                        .Add(" Specific State Income Tax Rate", FormatPercent(SpecificStateTaxRateForThisAccount))
                    End If
                    If SpecificLongTermTaxRateForThisAccount <> -1.0 Then        'MODIFIED 7/15/06
                        .Add(" Specific Federal Long-Term Tax Rate", FormatPercent(SpecificLongTermTaxRateForThisAccount))
                    End If
                    ' Unlike the -1.0 tests around it, this percentage is shown only when strictly
                    ' positive, so both zero and negative values hide the row.
                    If LongTermCapitalGainPercentage > 0 Then        'ADDED 10/2/09
                        .Add(" % Of Income As Long-term Capital Gain", FormatPercent(LongTermCapitalGainPercentage))
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    If SourceRankAssignedDictionary.Count <= 1 AndAlso SourceRankDefaultDictionary.Count <= 1 Then
                        .Add(" Shortfall Withdrawal Rank", ShortfallPayoutRank.ToString)
                    Else
                        .Add(" Shortfall Withdrawal Rank", "Varies by year")
                    End If
                    '----------------------------------------------------------------------------------------------
                Case "insurance"
                    '----------------------------------------------------------------------------------------------
                    .Add(" Insurance Policy's Title", Title)
                    .Add(" Owner", Owner)
                    ' Only the first matching policy type gets a row. A policy with none of the
                    ' three flags set shows no type row.
                    If StraightLifePolicy Then
                        .Add(" Straight Life Policy", "True")
                    ElseIf SecondToDiePolicy Then
                        .Add(" Second-To-Die Policy", "True")
                    ElseIf VariablePolicy Then          'MODIFIED ON 1/23/06
                        .Add(" Variable Policy", "True") 'MODIFIED ON 1/23/06
                    End If
                    .Add(" Insured Person", InsuredPerson)
                    ' The joint insured person is listed only for a second-to-die policy, matching
                    ' the type row above.
                    If SecondToDiePolicy Then
                        .Add(" Joint Insured Person", JointInsuredPerson)
                    End If
                    .Add(" Benefit Amount", String.Format("{0:###,###,###,##0}", BenefitAmount))
                    .Add(" Premium Amount", String.Format("{0:###,###,###,##0}", PremiumAmount))
                    ' The cash-value and earnings rows apply only to a variable policy. Its cash
                    ' value is held in StartingValue, the same field accounts use for their
                    ' starting value.
                    If VariablePolicy Then
                        .Add(" Present Cash Value Of Variable Policy", String.Format("{0:###,###,###,##0}", StartingValue))
                        If SpecificROIForThisAccount <> -1.0 Then                                           'MODIFIED 6/20/0
                            .Add(" Specific Earnings Percentage Rate:", FormatPercent(SpecificROIForThisAccount)) 'MODIFIED ON 6/20/06
                            If SpecificSDForThisAccountROI <> -1.0 Then 'ADDED 6/20/0
                                .Add(" Specific Earnings Rate Standard Deviation:", FormatPercent(SpecificSDForThisAccountROI)) 'MODIFIED ON 6/20/06
                            End If
                        End If                                                                              'MODIFIED ON 6/20/06
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    '--------------------------------------------------------------------------------------------------
                Case "ira"
                    '----------------------------------------------------------------------------------
                    .Add(" IRA or Other Plan Title", Title)
                    .Add(" Owner", Owner)
                    If StartingValue >= 0 Then
                        .Add(" Starting Value", String.Format("{0:###,###,###,##0}", StartingValue))
                    Else
                        .Add(" Starting Value", "")
                    End If
                    ' An IRA-type item is treated as traditional only when none of the Roth IRA,
                    ' 401(k), Roth 401(k) and 457 flags is set. Only a traditional one gets a
                    ' cost-basis row, which is left blank unless the basis is above zero.
                    If Not RothIRA AndAlso Not Normal401kPlan AndAlso Not Roth401kPlan AndAlso Not Normal457Plan Then '  MODIFIED 11/5/05
                        If CostBasis > 0 Then
                            .Add(" Cost Basis", String.Format("{0:###,###,###,##0}", CostBasis)) 'MODIFIED 11/5/05
                        Else
                            .Add(" Cost Basis", "")
                        End If
                        .Add(" This is a traditional IRA account", "True")
                    End If
                    ' These plan-type rows are independent Ifs, not an ElseIf chain, so each set
                    ' flag adds its own row. CStr of a True flag yields the text "True".
                    If RothIRA Then
                        .Add(" This is a Roth IRA account", CStr(RothIRA))
                    End If
                    If Normal401kPlan Then
                        .Add(" This is a 401(k) account", CStr(Normal401kPlan))
                    End If
                    If Roth401kPlan Then
                        .Add(" This is a Roth 401(k) account", CStr(Roth401kPlan))
                    End If
                    If Normal457Plan Then
                        .Add(" This is a 457 plan account", CStr(Normal457Plan))
                    End If
                    If SpecificROIForThisAccount <> -1.0 Then                                           'MODIFIED 6/20/06
                        .Add(" Specific Earnings Percentage Rate", FormatPercent(SpecificROIForThisAccount))
                        If SpecificSDForThisAccountROI <> -1.0 Then                                     'ADDED 6/20/06
                            .Add(" Specific Earnings Rate Standard Deviation", FormatPercent(SpecificSDForThisAccountROI))
                        End If
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    If SourceRankAssignedDictionary.Count <= 1 AndAlso SourceRankDefaultDictionary.Count <= 1 Then
                        .Add(" Shortfall Withdrawal Rank", ShortfallPayoutRank.ToString)
                    Else
                        .Add(" Shortfall Withdrawal Rank", "Varies by year")
                    End If
                    '------------------------------------------------------------------------------------------
                Case "pension"
                    '------------------------------------------------------------------------------------
                    If OtherIncome Then
                        .Add(" Other Income Title", Title)
                        .Add(" Owner", Owner)
                        .Add(" Income Start Year", PensionStartYear)
                        .Add(" Income Period", TermCertainPeriod)
                        .Add(" Income Amount", String.Format("{0:###,###,###,##0}", TermCertainAmount))
                    Else
                        .Add(" Pension's Title", Title)
                        .Add(" Owner", Owner)
                        .Add(" Pension Start Year", PensionStartYear)
                        ' The payout option is chosen in the order term certain, then contingent
                        ' annuitant. Single life is the fallback when neither flag is set.
                        If TermCertainPayoutOption Then
                            .Add(" Term Certain Pension Option", "True")
                            .Add(" Term Certain Period", TermCertainPeriod)
                            .Add(" Pension Amount", String.Format("{0:###,###,###,##0}", TermCertainAmount))
                        ElseIf ContingentAnnuitantPayoutOption Then
                            ' A Social Security benefit is stored through the contingent-annuitant
                            ' fields. Its amount is ContingentAnnuitantLifeAnnuityAmount and its
                            ' survivor share is ContingentBeneficiaryPercentage, the same fields
                            ' an ordinary contingent pension shows under other labels.
                            If SocialSecurityBenefit Then
                                .Add(" Social Security Benefit", "True")
                                .Add(" Benefit Amount", String.Format("{0:###,###,###,##0}", ContingentAnnuitantLifeAnnuityAmount))
                                .Add(" Survivor Benefit Percentage", FormatPercent(ContingentBeneficiaryPercentage))
                            Else
                                .Add(" Contingent Annuitant Pension Option", "True")
                                .Add(" Pension Amount", String.Format("{0:###,###,###,##0}", ContingentAnnuitantLifeAnnuityAmount)) 'MODIFIED 11/1/05
                                .Add(" Contingent Beneficiary Percentage", FormatPercent(ContingentBeneficiaryPercentage)) 'MODIFIED 11/1/05
                            End If
                        Else
                            .Add(" Single Life Pension Option", "True")
                            .Add(" Pension Amount", String.Format("{0:###,###,###,##0}", SingleLifeAnnuityAmount)) 'MODIFIED 11/1/05
                        End If
                        ' Social Security gets an index row either way: its own rate when
                        ' positive, otherwise text pointing to the plan's cost-of-living setting.
                        ' Other pensions show the row only for a rate that is positive and not
                        ' -1.0. In every case "Index Continues" appears only when the survivor
                        ' percentage is positive.
                        If SocialSecurityBenefit Then
                            If IndexRate > 0 Then
                                .Add(" Index Rate", FormatPercent(IndexRate))
                            Else
                                .Add(" Index Rate", "Based On Plan's Global COLA")
                            End If
                            If ContingentBeneficiaryPercentage > 0 Then
                                .Add(" Index Continues", IndexContinues) 'ADDED 11/1/06
                            End If
                        Else
                            If IndexRate <> -1.0 Then                                                       'MODIFIED 6/20/06
                                If IndexRate > 0 Then
                                    .Add(" Index Rate", FormatPercent(IndexRate))
                                    If ContingentBeneficiaryPercentage > 0 Then
                                        .Add(" Index Continues", IndexContinues) 'ADDED 11/1/06
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If SpecificFedTaxRateForThisAccount <> -1.0 Then        'MODIFIED 7/15/06
                        .Add(" Specific Federal Income Tax Rate", FormatPercent(SpecificFedTaxRateForThisAccount))
                    End If
                    If SpecificStateTaxRateForThisAccount <> -1.0 Then        'MODIFIED 7/15/06
                        .Add(" Specific State Income Tax Rate", FormatPercent(SpecificStateTaxRateForThisAccount))
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    '----------------------------------------------------------------------------------------
                Case "person"
                    '----------------------------------------------------------------------------------------------
                    .Add(" Person's Name", Title)
                    ' The birth date is shown as an abbreviated month name, the day without a
                    ' leading zero, and a four-digit year.
                    .Add(" Birth Date", String.Format("{0:MMM d yyyy}", BirthDate))
                    ' The "###" pattern drops decimals and shows no digit for zero. So 85.4 shows
                    ' as "85", and a life expectancy of 0 gives an empty value.
                    .Add(" Age At End Of Life Expectancy", Format(LifeExpectancy, "###"))
                    .Add(" This Person Is A Principal", IsASpouse)
                    ' The funding, disability and expense-reduction rows are shown only for a
                    ' principal. ExpensesReductionRate is a fraction, so 0.3 reads as 30%.
                    If IsASpouse Then
                        .Add(" Is A Source Of Expense Funds", IsASourceOfPayoutFunds)
                        .Add(" Is Totally And Permanently Disabled", IsDisabled)
                        .Add(" At Death, Reduce Retirement Expenses By", FormatPercent(ExpensesReductionRate))
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    '----------------------------------------------------------------------------------------------
                Case "params"
                    '----------------------------------------------------------------------------------------------
                    .Add(" Living Expenses (Excluding Taxes) At Start Of Calculations:", String.Format("{0:###,###,###,##0}", PlanYearlyBuyingPower)) 'MODIFIED ON 9/25/06
                    .Add(" The Calculation Start Year", PlanCalculationStartYear) 'MODIFIED ON 9/25/06
                    .Add(" Retirement Payout Start Year", PlanPayoutStartYear)   'MODIFIED ON 9/25/06
                    .Add(" Cost Of Living Adjustment Percentage", FormatPercent(CostOfLivingAdjustment))
                    .Add(" Earnings Rate For All Accounts", FormatPercent(YourEstimatedROI))
                    .Add(" Effective Federal Tax Rate", FormatPercent(YourFederalTaxRate))
                    If Not QuickbuildFormat Then
                        .Add(" Effective State Tax Rate", FormatPercent(YourStateTaxRate))
                        ' The sunset year is concatenated into the label itself, so the label text
                        ' changes with TaxAct2001SunsetYear while the value is the rescinded flag.
                        .Add(" Tax Relief Act of 2001 Rescinded in " & TaxAct2001SunsetYear, TaxAct2001RescindedAtSunsetYear)
                        .Add(" Tax Relief Act of 2003 Rescinded in " & TaxAct2003SunsetYear, TaxAct2003RescindedAtSunsetYear)
                        If Len(SurplusPayoutDestinationTitle) > 0 Then
                            .Add(" Surplus Payout Destination Account", SurplusPayoutDestinationTitle)
                        Else
                            .Add(" Surplus Payout Destination Account", " - - Not Specified - - ")
                        End If
                        ' The flag is negated for display: IsSpecifiedPayoutSequence True shows as
                        ' False here.
                        .Add(" Using Default Shortfall Sequence", Not IsSpecifiedPayoutSequence)
                        ' The deviation, seed and trial rows appear as a group when either
                        ' standard deviation is positive. With both at zero or below, none of the
                        ' four is shown.
                        If ROIsd > 0 Or COLAsd > 0 Then
                            .Add(" ROI Standard Deviation", FormatPercent(ROIsd))
                            .Add(" COLA Standard Deviation", FormatPercent(COLAsd))
                            .Add(" Random Number Seed", Seed)
                            .Add(" Number Of Trials", Trials)
                        End If
                        If Len(Description) > 0 Then
                            .Add(" Parameters' Description", Description)
                        Else
                            .Add(" Parameters' Description", "")
                        End If
                    End If
                    '----------------------------------------------------------------------------------------------
                Case "planresults"
                    '----------------------------------------------------------------------------------------------
                Case "montecarloresults"
                    '----------------------------------------------------------------------------------------------
                Case "beneficiary"
                    '----------------------------------------------------------------------------------------------
                    .Add(" Beneficiary Name", BeneficiaryName)
                    ' The percentage and amount rows appear only when positive, so a beneficiary
                    ' can show either one, both or neither.
                    If BeneficiaryPercent > 0 Then
                        .Add(" Beneficiary's Percentage", FormatPercent(BeneficiaryPercent))
                    End If
                    If BeneficiaryAmount > 0 Then
                        .Add(" Beneficiary's Amount", String.Format("{0:###,###,###,##0}", BeneficiaryAmount))
                    End If
                    If SweepBalance Then
                        .Add(" Sweep Balance To Pay All Remaining", SweepBalance)
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    ' The status row reads "Disabled" when IgnoreNow is True and "Enabled"
                    ' otherwise. The transfer, deposit, cost, withdrawal and parameter-change
                    ' branches end the same way.
                    If IgnoreNow Then
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If
                    '----------------------------------------------------------------------------------------------
                Case "transfer"
                    '-YY--------------------------------------------------------------------------------------------
                    .Add(" Destination Title", DestinationTitle)
                    ' The income-only wording depends on the grandparent item reached through
                    ' Parent.Parent. If that item uses long-term realized gains, the row reads as
                    ' a realized-gain transfer; otherwise it reads as income only. The value shown
                    ' is the same flag either way.
                    If TransferIncomeOnly Then
                        If Parent.Parent.TaxNormalLongTermRealizedGains Then
                            '-YY-----ADDED 10/2/09
                            .Add(" Transfer Realized Gain", TransferIncomeOnly) 'ADDED 10/2/09
                        Else
                            '-YY-----ADDED 10/2/09
                            .Add(" Transfer Income Only", TransferIncomeOnly)
                        End If
                    End If
                    If SweepBalance Then
                        .Add(" Sweep Balance To Withdraw All Remaining", SweepBalance)
                    End If
                    ' Each amount, year and period row of a transfer is shown only when positive,
                    ' so a zero setting is simply absent from the display.
                    If TransferPercent > 0 Then
                        .Add(" Transfer Percentage", FormatPercent(TransferPercent))
                    End If
                    If TransferWithdrawalAmount > 0 Then
                        .Add(" Transfer Withdrawal Amount", String.Format("{0:###,###,###,##0}", TransferWithdrawalAmount))
                    End If
                    If TransferDeliveryAmount > 0 Then
                        .Add(" Transfer Delivery Amount", String.Format("{0:###,###,###,##0}", TransferDeliveryAmount))
                    End If
                    If TransferStartYear > 0 Then
                        .Add(" Transfer Start Year", TransferStartYear)
                    End If
                    If TransferPeriodYears > 0 Then
                        .Add(" Transfer Duration Years", TransferPeriodYears)
                    End If
                    If InstructionCycleYears > 0 Then
                        .Add(" Transfer Cycle Years", InstructionCycleYears)
                    End If
                    ' For a transfer, the penalty-free row needs both the IRA-distribution flag
                    ' and the no-penalty flag, so it only ever shows True. The withdrawal branch
                    ' shows the same row for any IRA distribution, True or False.
                    If DistributionFromIRA AndAlso DistributionHasNoPenaltyTax Then
                        .Add(" Special Early Distribution With No Penalty Tax", DistributionHasNoPenaltyTax)
                    End If
                    If IndexRate > 0 Then
                        .Add(" Index Rate", FormatPercent(IndexRate))
                    End If
                    If DoTransferBeforeEarningsCalc Then
                        .Add(" Transfer Before Year's Earnings Are Calculated", DoTransferBeforeEarningsCalc)
                    End If                      'MODIFIED 10/31/05

                    If DistributionFromIRA Then
                        'ADD THE TAX PAYMENT INFORMATION.
                        With Parent.Parent
                            ' The tax-source row is built only when the source plan is not a Roth
                            ' IRA, Roth 401(k) or 457 plan.
                            If Not .RothIRA AndAlso Not .Roth401kPlan AndAlso Not .Normal457Plan Then
                                ' The outside-source option is tested first and wins over the
                                ' others. It never gets a rate appended, because the rate step
                                ' sits in the other branch.
                                If IRATaxFromOtherSourceOption Then
                                    msg = " Pay from outside source, no accounts reduced."
                                Else
                                    ' When none of the three tax-source options is set, the text
                                    ' falls back to paying from the distributed amount, the same
                                    ' text shown when that option is chosen explicitly.
                                    If IRATaxFromIRAFundsOption OrElse _
                                         Not (IRATaxFromOtherSourceOption OrElse IRATaxFromIRAFundsOption OrElse IRATaxFromSelectedAccountOption) Then
                                        msg = " Pay from distributed amount."
                                    ElseIf IRATaxFromSelectedAccountOption Then
                                        msg = " Pay from account: " & IRATaxSourceTitle
                                    End If
                                    ' A positive specified rate is appended to either remaining
                                    ' choice. For example, a selected account titled Savings with
                                    ' rate 0.25 yields " Pay from account: Savings at rate = 25%",
                                    ' with decimals per regional settings.
                                    If IRATaxSpecifiedTaxRate > 0 Then
                                        msg &= " at rate = " & FormatPercent(IRATaxSpecifiedTaxRate)
                                    End If
                                End If
                                If msg.Length > 0 Then
                                    LineManager.Add(" If Any Distribution Income Tax Due", msg)
                                End If
                            End If
                        End With
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    If IgnoreNow Then
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If                      'ADDED ON 12/03/05
                    '----------------------------------------------------------------------------------------------
                Case "deposit"
                    '-YY--------------------------------------------------------------------------------------------
                    .Add(" Deposit Amount", String.Format("{0:###,###,###,##0}", DepositAmount))
                    If DepositStartYear > 0 Then
                        .Add(" Deposit Start Year", DepositStartYear)
                    End If
                    If DepositPeriodYears > 0 Then
                        .Add(" Deposit Duration Years", DepositPeriodYears)
                    End If
                    If InstructionCycleYears > 0 Then
                        .Add(" Deposit Cycle Years", InstructionCycleYears)
                    End If

                    Dim IRAdestination As Boolean
                    With Parent.Parent
                        ' The cost-basis row applies only when the grandparent item is of type
                        ' "ira" and none of its Roth IRA, Roth 401(k) or 457 flags is set. Unlike
                        ' the "ira" branch, the 401(k) flag is not tested here.
                        IRAdestination = (.ObjectType = "ira") AndAlso (Not .RothIRA AndAlso Not .Roth401kPlan AndAlso Not .Normal457Plan)
                    End With

                    If IRAdestination Then
                        .Add(" Adds To Cost Basis", DepositAddsToCostBasis) 'MODIFIED 11/5/05
                    End If
                    If IndexRate > 0 Then
                        .Add(" Index Rate", FormatPercent(IndexRate))
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    If IgnoreNow Then
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If
                    '----------------------------------------------------------------------------------------------
                Case "cost"
                    '-YY--------------------------------------------------------------------------------------------
                    .Add(" Amount Of Cost", String.Format("{0:###,###,###,##0}", PayinAmount))
                    If PayinStartYear > 0 Then
                        .Add(" Start Year Of Cost", PayinStartYear)
                    End If
                    If PayinPeriodYears > 0 Then
                        .Add(" Cost Duration Years", PayinPeriodYears)
                    End If
                    If InstructionCycleYears > 0 Then
                        .Add(" Cost Cycle Years", InstructionCycleYears)
                    End If
                    If IndexRate > 0 Then
                        .Add(" Index Rate", FormatPercent(IndexRate))
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    If IgnoreNow Then
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If
                    '----------------------------------------------------------------------------------------------
                Case "withdrawal"
                    '-YY--------------------------------------------------------------------------------------------
                    If PayoutAmount > 0 Then
                        .Add(" Withdrawal Amount", String.Format("{0:###,###,###,##0}", PayoutAmount))
                    End If
                    If PayoutIncomeOnly Then
                        ' As with transfers, the grandparent's long-term realized-gain flag
                        ' decides whether this row speaks of realized gain or of income only.
                        If Parent.Parent.TaxNormalLongTermRealizedGains Then
                            '-YY--- ADDED ON 10/2/09
                            .Add(" Withdraw Realized Gain", PayoutIncomeOnly) 'MODIFIED ON 10/2/09
                        Else
                            '-YY--- ADDED ON 10/2/09
                            .Add(" Withdraw Income Only", PayoutIncomeOnly)
                        End If
                    End If
                    If SweepBalance Then
                        .Add(" Sweep Balance To Take All Remaining", SweepBalance)
                    End If
                    If PayoutPercent > 0 Then
                        .Add(" Withdrawal Percentage", FormatPercent(PayoutPercent))
                    End If
                    If PayoutStartYear > 0 Then
                        .Add(" Withdrawal Start Year", PayoutStartYear)
                    End If
                    If PayoutPeriodYears > 0 Then
                        .Add(" Withdrawal Duration Years", PayoutPeriodYears)
                    End If
                    If InstructionCycleYears > 0 Then
                        .Add(" Withdrawal Cycle Years", InstructionCycleYears)
                    End If
                    If DistributionFromIRA Then
                        .Add(" Special Early Distribution With No Penalty Tax", DistributionHasNoPenaltyTax)
                    End If
                    If IndexRate > 0 Then
                        .Add(" Index Rate", FormatPercent(IndexRate))
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    If IgnoreNow Then
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If
                    '----------------------------------------------------------------------------------------------
                Case "parameterchange"
                    '----------------------------------------------------------------------------------------------
                    Dim ItemFlag As Boolean = False
                    Dim IsAUniquePlan As Boolean = False
                    ' Parent.Parent is cast to PlanItem to read the owning item's type. An owner
                    ' that cannot convert to PlanItem makes CType throw InvalidCastException.
                    If CType(Parent.Parent, PlanItem).ObjectType = "params" Then
                        'For this to work, and to be most effective, this routine must run after the params plan item.
                        ItemFlag = True
                    End If
                    Select Case CType(Parent.Parent, PlanItem).ObjectType
                        ' The earnings-rate and capital-gains rows are shown only for changes
                        ' owned by the params item or by an annuity, account, insurance or IRA
                        ' item. The federal and state income-tax rows are shown for every owner.
                        Case "params", "annuity", "account", "insurance", "ira" 'MODIFIED ON 12/4/05
                            IsAUniquePlan = True
                        Case Else
                            'No change
                    End Select

                    If ParmChangeEffectiveYear > 0 Then
                        .Add(" Effective Year", ParmChangeEffectiveYear)
                    End If
                    If IsAUniquePlan Then
                        ' Each rate shows as a percent when zero or above, and as "-" when
                        ' negative, so a negative value reads as no entry in the display.
                        If ParmChangeEarningsRate >= 0 Then
                            .Add(" Earnings Rate", FormatPercent(ParmChangeEarningsRate)) 'ADDED ON 3/17/06
                        Else
                            .Add(" Earnings Rate", "-") 'ADDED ON 3/17/06
                        End If
                    End If
                    If ParmChangeFederalIncomeTax >= 0 Then
                        .Add(" Federal Income Tax", FormatPercent(ParmChangeFederalIncomeTax)) 'ADDED ON 3/17/06
                    Else
                        .Add(" Federal Income Tax", "-") 'ADDED ON 3/17/06
                    End If
                    If ParmChangeStateIncomeTax >= 0 Then
                        .Add(" State Income Tax", FormatPercent(ParmChangeStateIncomeTax)) 'ADDED ON 3/17/06
                    Else
                        .Add(" State Income Tax", "-") 'ADDED ON 3/17/06
                    End If
                    If IsAUniquePlan Then
                        If ParmChangeCapitalGainsTax >= 0 Then
                            .Add(" Capital Gains Tax", FormatPercent(ParmChangeCapitalGainsTax))
                        Else
                            .Add(" Capital Gains Tax", "-")  'ADDED ON 3/17/06
                        End If
                    End If
                    ' The inflation, living-expense and gift-exclusion rows exist only when the
                    ' owner is the params item.
                    If ItemFlag Then 'SHOW ONLY FOR A PARAMS PLAN ITEM.
                        If ParmChangeInflationRate >= 0 Then
                            .Add(" Inflation Rate", FormatPercent(ParmChangeInflationRate)) 'ADDED ON 3/17/06
                        Else
                            .Add(" Inflation Rate", "-") 'ADDED ON 3/17/06
                        End If
                        If ParmChangeLivingExpenseChangeFactor >= 0 Then
                            ' A non-negative factor is a multiplier shown as a signed change: 1.05
                            ' gives 5%, and 0.9 gives "-" followed by 10%. The factor takes
                            ' priority; the specified amount is examined only when the factor is
                            ' negative.
                            If ParmChangeLivingExpenseChangeFactor >= 1 Then
                                .Add(" Living Expense Change Percent", FormatPercent(ParmChangeLivingExpenseChangeFactor - 1)) 'ADDED ON 3/17/06
                            Else
                                .Add(" Living Expense Change Percent", "-" & FormatPercent(1 - ParmChangeLivingExpenseChangeFactor)) 'ADDED ON 3/17/06
                            End If
                        ElseIf ParmChangeLivingExpenseSpecified <> -1 Then
                            ' A positive amount gets an explicit "+". A negative amount already
                            ' carries its minus sign from the format, so -12000 shows as
                            ' "-12,000". An amount of exactly 0 adds no living-expense row at all.
                            If ParmChangeLivingExpenseSpecified > 0 Then
                                .Add(" Living Expense Change Amount", "+" & String.Format("{0:###,###,###,##0}", ParmChangeLivingExpenseSpecified)) 'ADDED ON 3/17/06
                            ElseIf ParmChangeLivingExpenseSpecified < 0 Then
                                .Add(" Living Expense Change Amount", String.Format("{0:###,###,###,##0}", ParmChangeLivingExpenseSpecified)) 'ADDED ON 3/17/06
                            End If
                        Else
                            ' This "-" row is reached only when the factor is negative and the
                            ' specified amount is exactly -1.
                            .Add(" Living Expense Change", "-") 'ADDED ON 3/17/06
                        End If
                        If ParmChangeIndividualYearlyGiftTaxExclusion >= 0 Then
                            .Add(" Individual Yearly Gift Tax Exclusion", String.Format("{0:###,###,###,##0}", ParmChangeIndividualYearlyGiftTaxExclusion)) 'ADDED ON 3/17/06
                        Else
                            .Add(" Individual Yearly Gift Tax Exclusion", "-") 'ADDED ON 3/17/06
                        End If
                    End If
                    If Len(Description) > 0 Then
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If
                    If IgnoreNow Then
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If                      'ADDED ON 11/6/05
                    '----------------------------------------------------------------------------------------------
                Case "collection"
                    '----------------------------------------------------------------------------------------------
                    Select Case CollectionType
                        Case "account"
                            .Add(" Number of Accounts", myCollection.Count)
                        Case "annuity"
                            .Add(" Number of Annuities", myCollection.Count)
                        Case "insurance"
                            .Add(" Number of Insurances", myCollection.Count)
                        Case "ira"
                            .Add(" Number of IRAs or Other Plans", myCollection.Count)
                        Case "pension"
                            .Add(" Number of Pensions or Other Incomes", myCollection.Count)
                        Case "person"
                            .Add(" Number of Persons", myCollection.Count)
                        Case "params"
                            .Add(" Parameters", "None")
                        Case "beneficiary"
                            .Add(" Number of Beneficiaries", myCollection.Count)
                        Case "transfer"
                            .Add(" Number of Transfers", myCollection.Count)
                        Case "deposit"
                            .Add(" Number of Deposits", myCollection.Count)
                        Case "cost"
                            .Add(" Number of Costs", myCollection.Count)
                        Case "withdrawal"
                            .Add(" Number of Withdrawals", myCollection.Count)
                        Case "parameterchange"
                            .Add(" Number of Parameter Changes", myCollection.Count)
                    End Select
                    '----------------------------------------------------------------------------------------------
            End Select
        End With
    End Sub

End Class
