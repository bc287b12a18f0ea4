' Copies one named setting, given as a pair of name and text value, onto the matching property of
' a PlanItem. It turns the text into the property's type with the Visual Basic conversion
' functions CBool, CDec, CShort, CInt or CDate. Several older or alternative names are routed onto
' current properties, so data written under those names still loads. A group of retired names is
' accepted and dropped with Exit Sub. Names that match no case change nothing, and a message box
' reports them only when InDevEnv() is true.
Partial Friend Class PlanItem : Implements IComparable

#Region "Set Data Item"
    ''' <summary>
    ''' Each call handles exactly one pair, so loading a whole item means calling this once per
    ''' stored setting, and the order of those calls matters where two names write the same
    ''' property. Only the birthdate case catches a conversion error. For every other case, a value
    ''' that cannot be converted (CBool("abc"), or CShort("40000") overflowing the -32768 to 32767
    ''' range) raises an exception to the caller, and the property keeps its earlier value.
    ''' </summary>
    Sub SetDataItem(ByVal dataname As String, ByVal datavalue As String)
        ' The name is lowercased before matching, so "Title", "TITLE" and "title" all reach the
        ' same case. Every Case label must therefore be written in lowercase, or it can never
        ' match.
        Select Case dataname.ToLower
            ' CBool accepts "True" or "False" in any letter case, and also numeric text, where "0"
            ' gives False and any other number gives True. Text such as "yes" throws.
            Case "decisionrulesinitialized" : Me.DecisionRulesInitialized = CBool(datavalue)
            Case "decisionrulesprofile" : Me.DecisionRulesProfile = datavalue
            ' CDec, like the other conversion functions, reads the text using the current culture.
            ' So "1,5" parses differently depending on whether the comma is that culture's decimal
            ' or group separator.
            Case "decisionrulessuccessrate" : Me.DecisionRulesSuccessRate = CDec(datavalue)
            Case "decisionrulesexceeds" : Me.DecisionRulesExceeds = CDec(datavalue)
            Case "decisionrulescut" : Me.DecisionRulesCut = CDec(datavalue)
            Case "decisionrulesfall" : Me.DecisionRulesFall = CDec(datavalue)
            Case "decisionrulesraise" : Me.DecisionRulesRaise = CDec(datavalue)
            Case "preservationenabled" : Me.PreservationEnabled = CBool(datavalue)
            Case "prosperityenabled" : Me.ProsperityEnabled = CBool(datavalue)
            Case "freezingenabled" : Me.FreezingEnabled = CBool(datavalue)
            Case "seeduseiscorrect" : Me.SeedUseIsCorrect = CBool(datavalue)
            ' Both version strings are stored exactly as read, with no parsing or checking.
            Case "filemadewiththisforecasterversion" : Me.FileMadeWithThisForecasterVersion = datavalue   'aka MadeWithVersion
            Case "filesavedwiththisforecasterversion" : Me.FileSavedWithThisForecasterVersion = datavalue   'aka SavedWithVersion
            Case "objectidstamp" : Me.ObjectIDStamp = datavalue
            Case "description" : Me.Description = datavalue
            Case "showdescription" : Me.ShowDescription = CBool(datavalue)
            Case "title"
                ' Title is assigned first and then read back into aaTitle, so aaTitle receives
                ' whatever value the Title property holds after its setter has run.
                Me.Title = datavalue
                ' now due to Easy Mode screws
                Me.aaTitle = Me.Title
            Case "marketsimulationassetclassname" : Me.MarketSimulationAssetClassName = datavalue  'Eg "HomeEquity"
            Case "decisionrulesassetclassname" : Me.DecisionRulesAssetClassName = datavalue
            Case "owner" : Me.Owner = datavalue
            ' "initialowner" also overwrites Owner. When both "owner" and "initialowner" appear,
            ' whichever arrives later decides Owner.
            Case "initialowner" : Me.InitialOwner = datavalue : Me.Owner = datavalue
            ' Likewise, "initialjointowner" sets JointOwner as well, so it overrides any
            ' JointOwner value set earlier.
            Case "initialjointowner" : Me.InitialJointOwner = datavalue : Me.JointOwner = datavalue
            Case "startingvalue" : Me.StartingValue = CDec(datavalue)
            Case "dotransferbeforeearningscalc" : Me.DoTransferBeforeEarningsCalc = CBool(datavalue)

            Case "startingcontributionvalue" : Me.StartingContributionValue = CDec(datavalue)
            ' Year fields are read with CShort, which rounds fractional text to the nearest whole
            ' number, with halves going to the even number.
            Case "annuitycommencementyear" : Me.AnnuityCommencementYear = CShort(datavalue)
            Case "annuitizationinterestrate" : Me.AnnuitizationInterestRate = CDec(datavalue)
            Case "normalannuity" : Me.NormalAnnuity = CBool(datavalue)
            Case "variableannuity" : Me.VariableAnnuity = CBool(datavalue)
            Case "singlelifeannuitypolicy" : Me.SingleLifeAnnuityPolicy = CBool(datavalue)
            Case "singlelifeannuityamount" : Me.SingleLifeAnnuityAmount = CDec(datavalue)
            Case "termcertainannuitypolicy" : Me.TermCertainAnnuityPolicy = CBool(datavalue)
            Case "termcertainperiod" : Me.TermCertainPeriod = CShort(datavalue)
            Case "termcertainamount" : Me.TermCertainAmount = CDec(datavalue)
            Case "contingentannuitantpolicy" : Me.ContingentAnnuitantPolicy = CBool(datavalue)
            Case "contingentannuitantlifeannuityamount" : Me.ContingentAnnuitantLifeAnnuityAmount = CDec(datavalue)
            Case "contingentbeneficiarypercentage" : Me.ContingentBeneficiaryPercentage = CDec(datavalue)
            Case "totalbalanceisspentyearly" : Me.TotalBalanceIsSpentYearly = CBool(datavalue)

            ' The older name "jointtrustconverting" lands on the same property as
            ' "jointtrustterminating". If both are present, the later one wins.
            Case "jointtrustconverting" : Me.JointTrustTerminating = CBool(datavalue)   ' old file format
            Case "jointtrustterminating" : Me.JointTrustTerminating = CBool(datavalue)
            Case "irrevocabletrust" : Me.IrrevocableTrust = CBool(datavalue)
            Case "withdrawalsforplanpayoutareunrestricted" : Me.WithdrawalsForPlanPayoutAreUnrestricted = CBool(datavalue)
            Case "withdrawalsforplanpayoutasspecified" : Me.WithdrawalsForPlanPayoutAsSpecified = CBool(datavalue)
            Case "withdrawalsforplanpayoutnotallowed" : Me.WithdrawalsForPlanPayoutNotAllowed = CBool(datavalue)

            Case "costbasis" : Me.CostBasis = CDec(datavalue)
            Case "taxnormal" : Me.TaxNormal = CBool(datavalue)
            Case "taxnormaldeferred" : Me.TaxNormalDeferred = CBool(datavalue)
            Case "taxexemptstate" : Me.TaxExemptState = CBool(datavalue)
            Case "taxexemptfed" : Me.TaxExemptFed = CBool(datavalue)
            ' Both old names feed one conversion. Tracing "True": TaxNormalLongTerm becomes True,
            ' TaxNormalLongTermRealizedGains is set True, and TaxNormalLongTerm is then reset to
            ' False. Tracing "False": only TaxNormalLongTerm is written (False), and
            ' TaxNormalLongTermRealizedGains keeps whatever value it already had. So a True under
            ' either name survives a later False.
            Case "taxnormallongterm", "taxnormallongtermrealizedgains"
                ' old items "taxnormallongterm" and "taxnormallongtermrealizedgains" had same meaning
                ' old item "taxnormallongterm" did not have same meaning as new item "taxnormallongterm"
                Me.TaxNormalLongTerm = CBool(datavalue)
                ' TaxNormalLongTermRealizedGains is written only when the incoming value is True,
                ' never cleared from here.
                If Me.TaxNormalLongTerm Then Me.TaxNormalLongTermRealizedGains = Me.TaxNormalLongTerm
                ' After this case, TaxNormalLongTerm is always False, whatever the stored value
                ' was.
                Me.TaxNormalLongTerm = False    ' no longer real
            Case "realizedgainpercentage" : Me.RealizedGainPercentage = CDec(datavalue)
            Case "realizedgaindividendpercentage" : Me.RealizedGainDividendPercentage = CDec(datavalue)
            Case "realizedgainlongtermpercentage" : Me.RealizedGainLongTermPercentage = CDec(datavalue)
            Case "realizedgaintaxfreepercentage" : Me.RealizedGainTaxFreePercentage = CDec(datavalue)
            Case "realizedgaintaxnormalpercentage" : Me.RealizedGainTaxNormalPercentage = CDec(datavalue)
            Case "longtermcapitalgainpercentage" : Me.LongTermCapitalGainPercentage = CDec(datavalue)
            Case "midtermcapitalgainpercentage" : Me.MidTermCapitalGainPercentage = CDec(datavalue)

            Case "insuredperson" : Me.InsuredPerson = datavalue
            Case "jointinsuredperson" : Me.JointInsuredPerson = datavalue
            Case "benefitamount" : Me.BenefitAmount = CDec(datavalue)
            Case "premiumamount" : Me.PremiumAmount = CDec(datavalue)
            Case "straightlifepolicy" : Me.StraightLifePolicy = CBool(datavalue)
            Case "secondtodiepolicy" : Me.SecondToDiePolicy = CBool(datavalue)
            Case "variablepolicy" : Me.VariablePolicy = CBool(datavalue)
            ' "presentvalue" writes StartingValue, the same property as "startingvalue". Whichever
            ' name is read later determines the starting value.
            Case "presentvalue" : Me.StartingValue = CDec(datavalue)

            Case "specificstartpayoutyear" : Me.SpecificStartPayoutYear = CShort(datavalue)
            Case "singlelifeexpectancypayoutoption" : Me.SingleLifeExpectancyPayoutOption = CBool(datavalue)
            Case "jointlifeexpectancywithspouseoption" : Me.JointLifeExpectancyWithSpouseOption = CBool(datavalue)
            Case "jointlifeexpectancywithbrotheroption" : Me.JointLifeExpectancyWithBrotherOption = CBool(datavalue)
            Case "jointlifeexpectancywithchildoption" : Me.JointLifeExpectancyWithChildOption = CBool(datavalue)
            Case "termcertainlifeexpectancycalculation" : Me.TermCertainLifeExpectancyCalculation = CBool(datavalue)
            Case "recalculationlifeexpectancycalculation" : Me.RecalculationLifeExpectancyCalculation = CBool(datavalue)

            ' separate from IRA PV to be intended to be deposited into IRA
            Case "rothira" : Me.RothIRA = CBool(datavalue)
            Case "normal401kplan" : Me.Normal401kPlan = CBool(datavalue)
            Case "roth401kplan" : Me.Roth401kPlan = CBool(datavalue)
            Case "normal457plan" : Me.Normal457Plan = CBool(datavalue)
            ' The Roth IRA names share the plain IRA properties. Every name listed in one Case
            ' sets the same field, and the last one read wins.
            Case "irataxfromothersourceoption", "rothirataxfromothersourceoption" : Me.IRATaxFromOtherSourceOption = CBool(datavalue)
            ' Three names, including the mixed "irataxfromrothiraoption", all set
            ' IRATaxFromIRAFundsOption.
            Case "irataxfromirafundsoption", "rothirataxfromrothiraoption", "irataxfromrothiraoption" : Me.IRATaxFromIRAFundsOption = CBool(datavalue)
            Case "irataxfromselectedaccountoption", "rothirataxfromselectedaccountoption" : Me.IRATaxFromSelectedAccountOption = CBool(datavalue)
            ' The Roth "selected account" rate name is folded into the single
            ' IRATaxSpecifiedTaxRate.
            Case "irataxspecifiedtaxrate", "rothirataxselectedaccountspecifiedtaxrate" : Me.IRATaxSpecifiedTaxRate = CDec(datavalue)
            Case "irataxsourcetitle", "rothirataxsourcetitle" : Me.IRATaxSourceTitle = datavalue

            Case "pensionstartyear" : Me.PensionStartYear = CShort(datavalue)
            ' These payout option flags are still stored when present, so their values are kept on
            ' the item.
            Case "singlelifeannuitypayoutoption" : Me.SingleLifeAnnuityPayoutOption = CBool(datavalue)   ' not used
            Case "termcertainpayoutoption" : Me.TermCertainPayoutOption = CBool(datavalue)  ' not used
            Case "contingentannuitantpayoutoption" : Me.ContingentAnnuitantPayoutOption = CBool(datavalue)   ' not used
            Case "socialsecuritybenefit" : Me.SocialSecurityBenefit = CBool(datavalue)

            Case "indexrate" : Me.IndexRate = CDec(datavalue)
            Case "ignorenow" : Me.IgnoreNow = CBool(datavalue)    'Eg "SS not inflation protected" (doesn't ever get sold)
            Case "indexcontinues" : Me.IndexContinues = CBool(datavalue)    'Eg "Shopping Expense"
            Case "otherincome" : Me.OtherIncome = CBool(datavalue)    'Eg "Shopping Expense" (doesn't get sold)
            ' The date is the one conversion handled locally, so a badly formatted date does not
            ' stop the rest of the load.
            Case "birthdate"
                Try
                    ' CDate reads the text using the current culture's date format. For example,
                    ' "03/04/1950" can mean 4 March or 3 April depending on that culture.
                    Me.BirthDate = CDate(datavalue)

                Catch ex As Exception
                    ' On failure, BirthDate keeps its previous value and a message names the bad
                    ' text and the item's Title. If "title" has not been read before "birthdate",
                    ' the message shows whatever Title held at that point.
                    TestCultureInfo.WrongDateFormatErrorMsg("Birthday", datavalue, Me.Title)
                End Try
            Case "lifeexpectancy" : Me.LifeExpectancy = CShort(datavalue)

            Case "isaspouse" : Me.IsASpouse = CBool(datavalue)
            Case "isasourceofpayoutfunds" : Me.IsASourceOfPayoutFunds = CBool(datavalue)    ' needs to get "asset" depleted
            Case "isdisabled" : Me.IsDisabled = CBool(datavalue)
            Case "expensesreductionrate" : Me.ExpensesReductionRate = CDec(datavalue)
            Case "principalcount" : Me.PrincipalCount = CShort(datavalue)
            Case "planyearlybuyingpower" : Me.PlanYearlyBuyingPower = CDec(datavalue)
            Case "plancalculationstartyear" : Me.PlanCalculationStartYear = CShort(datavalue)
            Case "planpayoutstartyear" : Me.PlanPayoutStartYear = CShort(datavalue)
            Case "costoflivingadjustment" : Me.CostOfLivingAdjustment = CDec(datavalue)

            ' The reserved values are still converted. A malformed number here therefore raises an
            ' exception just as it would for a live setting.
            Case "yourestimatedroi" : Me.YourEstimatedROI = CDec(datavalue)   ' no longer used, but reserved
            Case "yourfederaltaxrate" : Me.YourFederalTaxRate = CDec(datavalue)   ' no longer used, but reserved
            Case "yourstatetaxrate" : Me.YourStateTaxRate = CDec(datavalue)   ' no longer used, but reserved
            Case "yourstateofresidence" : Me.YourStateOfResidence = datavalue     ' only used at load level

            Case "surpluspayoutdestinationtitle" : Me.SurplusPayoutDestinationTitle = datavalue
            Case "assignedsourcerankconversiondone" : Me.AssignedSourceRankConversionDone = CBool(datavalue)
            ' Rank, cycle, seed and trial counts use CInt (32-bit) rather than CShort. They accept
            ' larger values, but CInt still rounds fractional text.
            Case "assignedsourcerankyear" : Me.AssignedSourceRankYear = CInt(datavalue)
            Case "assignedsourcerank" : Me.AssignedSourceRank = CInt(datavalue)
            Case "instructioncycleyears" : Me.InstructionCycleYears = CInt(datavalue)
            Case "taxact2001rescindedatsunsetyear" : Me.TaxAct2001RescindedAtSunsetYear = CBool(datavalue)
            Case "roisd" : Me.ROIsd = CDec(datavalue)   'no longer used, but reserved
            Case "colasd" : Me.COLAsd = CDec(datavalue)   'no longer used, but reserved
            ' Seed and Trials are stored as given. No range or positivity check is made here, so
            ' zero or negative text is accepted.
            Case "seed" : Me.Seed = CInt(datavalue)
            Case "trials" : Me.Trials = CInt(datavalue) 'Eg 500

            Case "isspecifiedpayoutsequence" : Me.IsSpecifiedPayoutSequence = CBool(datavalue)
            Case "pendingspecifiedpayoutsequence" : Me.PendingSpecifiedPayoutSequence = CBool(datavalue)

            Case "taxact2003rescindedatsunsetyear" : Me.TaxAct2003RescindedAtSunsetYear = CBool(datavalue)  '(A)
            Case "saveddate" : Me.SavedDate = datavalue  'no longer used, but reserved
            Case "userregistrationdate" : Me.UserRegistrationDate = datavalue  'no longer used, but reserved
            Case "userregistrationcode", "prouserregistrationcode" : Me.UserRegistrationCode = datavalue 'no longer used, but reserved
            Case "userid" : Me.UserID = datavalue  'no longer used, but reserved
            Case "examplefile" : Me.ExampleFile = CBool(datavalue)  'no longer used, but reserved

            'MY
            Case "specificroiforthisaccount" : Me.SpecificROIForThisAccount = CDec(datavalue)
            Case "specificlongtermtaxrateforthisaccount" : Me.SpecificLongTermTaxRateForThisAccount = CDec(datavalue)
            ' The older name "specifictaxrateforthisaccount" is read into the federal rate field.
            Case "specificfedtaxrateforthisaccount", "specifictaxrateforthisaccount" : Me.SpecificFedTaxRateForThisAccount = CDec(datavalue)
            Case "specificstatetaxrateforthisaccount" : Me.SpecificStateTaxRateForThisAccount = CDec(datavalue)
            Case "specificsdforthisaccountroi" : Me.SpecificSDForThisAccountROI = CDec(datavalue)   'no longer used, but reserved

            'LE
            Case "shortfallpayoutrank" : Me.ShortfallPayoutRank = CShort(datavalue)

            ' The old name "spousal" goes to ObsoleteSpousal and sets no other property.
            Case "spousal" : Me.ObsoleteSpousal = CBool(datavalue) 'old parmchange name
            Case "parenttitle" : Me.ParentTitle = datavalue
            ' "priority" and "allocationpriority" both set AllocationPriority, so the later one
            ' read wins.
            Case "priority" : Me.AllocationPriority = CShort(datavalue)
            Case "allocationpriority" : Me.AllocationPriority = CShort(datavalue)
            Case "beneficiaryname" : Me.BeneficiaryName = datavalue
            Case "beneficiarypercent" : Me.BeneficiaryPercent = CDec(datavalue)
            Case "beneficiaryamount" : Me.BeneficiaryAmount = CDec(datavalue)

            Case "destinationtitle" : Me.DestinationTitle = datavalue
            Case "transferincomeonly" : Me.TransferIncomeOnly = CBool(datavalue)
            Case "sweepbalance" : Me.SweepBalance = CBool(datavalue)
            Case "transferpercent" : Me.TransferPercent = CDec(datavalue)
            ' The older "transferamount" fills TransferWithdrawalAmount and does not touch
            ' TransferDeliveryAmount.
            Case "transferamount" : Me.TransferWithdrawalAmount = CDec(datavalue)
            Case "transferwithdrawalamount" : Me.TransferWithdrawalAmount = CDec(datavalue)
            Case "transferdeliveryamount" : Me.TransferDeliveryAmount = CDec(datavalue)
            Case "transferstartyear" : Me.TransferStartYear = CShort(datavalue)
            ' Both period names set TransferPeriodYears.
            Case "transferperiodlimityears", "transferperiodyears" : Me.TransferPeriodYears = CShort(datavalue)

            Case "depositamount" : Me.DepositAmount = CDec(datavalue)
            ' Exit Sub accepts the name and discards its value. Because nothing follows End
            ' Select, this behaves like an empty case, and no development message is shown.
            Case "deposittoira" : Exit Sub
            Case "depositaddstocostbasis" : Me.DepositAddsToCostBasis = CBool(datavalue)
            Case "depositstartyear" : Me.DepositStartYear = CShort(datavalue)
            Case "depositperiodyears" : Me.DepositPeriodYears = CShort(datavalue)

            Case "payinamount" : Me.PayinAmount = CDec(datavalue)
            Case "payinstartyear" : Me.PayinStartYear = CShort(datavalue)
            Case "payinperiodyears" : Me.PayinPeriodYears = CShort(datavalue)

            Case "payoutamount" : Me.PayoutAmount = CDec(datavalue)
            Case "payoutincomeonly" : Me.PayoutIncomeOnly = CBool(datavalue)
            Case "payoutstartyear" : Me.PayoutStartYear = CShort(datavalue)
            Case "payoutperiodyears" : Me.PayoutPeriodYears = CShort(datavalue)
            Case "payoutpercent" : Me.PayoutPercent = CDec(datavalue)

            ' Discarded the same way as "deposittoira": the name is recognised, so it never
            ' reaches Case Else.
            Case "distributionfromira" : Exit Sub
            Case "distributionhasnopenaltytax" : Me.DistributionHasNoPenaltyTax = CBool(datavalue)

            Case "parmchangeeffectiveyear" : Me.ParmChangeEffectiveYear = CShort(datavalue)
            Case "parmchangeearningsrate" : Me.ParmChangeEarningsRate = CDec(datavalue)
            Case "parmchangefederalincometax" : Me.ParmChangeFederalIncomeTax = CDec(datavalue)
            Case "parmchangestateincometax" : Me.ParmChangeStateIncomeTax = CDec(datavalue)
            Case "parmchangecapitalgainstax" : Me.ParmChangeCapitalGainsTax = CDec(datavalue)
            Case "parmchangeinflationrate" : Me.ParmChangeInflationRate = CDec(datavalue)
            Case "parmchangelivingexpensespecified" : Me.ParmChangeLivingExpenseSpecified = CDec(datavalue)
            Case "parmchangelivingexpensechangefactor" : Me.ParmChangeLivingExpenseChangeFactor = CDec(datavalue)
            Case "parmchangelifetimegifttaxexclusion" : Me.ParmChangeLifeTimeGiftTaxExclusion = CDec(datavalue)
            Case "parmchangeindividualyearlygifttaxexclusion" : Me.ParmChangeIndividualYearlyGiftTaxExclusion = CDec(datavalue)

            ' These six names are recognised and ignored. Their values are not even converted, so
            ' malformed text here never throws.
            Case "assetclassname" : Exit Sub
            Case "dividendpaidrate" : Exit Sub
            Case "taxcustomspecification" : Exit Sub
            Case "taxlongtermallocatedrealizedgains" : Exit Sub
            Case "allowearlywithdrawals" : Exit Sub
            Case "treeviewsequence" : Exit Sub

            ' Any other name leaves the item unchanged. The message, which shows the name in its
            ' original casing, appears only when InDevEnv() is true; otherwise the pair is skipped
            ' silently.
            Case Else : If InDevEnv() Then MyMsgBox("In SetDataItem(), unhandled dataname: """ & dataname & """ was seen.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Select
    End Sub
#End Region

End Class
