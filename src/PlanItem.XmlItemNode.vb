' Turns one PlanItem into an XML element whose tag is the lowercased ObjectType and whose id
' attribute holds the caller's item number, then hands each field that matters for that item type
' to BuildXMLLeafNode. The Select Case on ObjectType decides which fields go out and in what fixed
' order, and every leaf call gets the same document, item node and optional clone target. When a
' ClonedObject is passed, no element is created or attached, so the leaf calls receive Nothing as
' their node and the function returns Nothing. Option Strict Off applies to the whole file, so
' implicit narrowing conversions and late binding are allowed here.
Option Strict Off
Option Explicit On

Partial Friend Class PlanItem
    Implements IComparable

#Region "I/O Functions"

#Region "XML"
    ''' <summary>
    ''' Runs in three steps: build and attach the element unless a clone target was given, write the
    ''' leaves for the current ObjectType, then return the element. XMLDoc and XMLParentNode are
    ''' passed ByRef but never reassigned here, so only the objects they point at change. ItemNumber
    ''' feeds only the id attribute; for example 7 gives an id of 7.
    ''' </summary>
    Public Function BuildXMLItemNode(ByRef XMLDoc As Xml.XmlDocument, ByRef XMLParentNode As Xml.XmlNode, ByVal ItemNumber As Integer, Optional ByRef ClonedObject As PlanItem = Nothing) As Xml.XmlNode
        ' Assigned only in the non-clone branch and returned at the end, so a call with a
        ' ClonedObject returns Nothing and also passes Nothing as the node to every leaf call.
        Dim XMLItemNode As Xml.XmlNode = Nothing
        Dim XMLNodeAttr As Xml.XmlAttribute

        ' With a clone target the whole block is skipped: the parent node is left untouched and no
        ' id attribute is written anywhere.
        If ClonedObject Is Nothing Then
            'Create a item XML node and append it to the parent node
            XMLItemNode = XMLDoc.CreateElement(LCase(ObjectType))
            ' The id attribute is built from the document so it can be attached to an element of
            ' that same document.
            XMLNodeAttr = XMLDoc.CreateAttribute("id")
            XMLNodeAttr.Value = CStr(ItemNumber)
            ' SetNamedItem would replace an existing attribute with the same name, but a freshly
            ' created element has none, so this simply adds id.
            XMLItemNode.Attributes.SetNamedItem(XMLNodeAttr)
            ' The element joins the parent as its last child before any leaf is written, so
            ' sibling item elements end up in the order callers invoke this function.
            XMLParentNode.AppendChild(XMLItemNode)
        End If

        ' An ObjectType that matches no label gets no leaf calls, and neither do summary,
        ' planresults and montecarloresults. That leaves only the bare element with its id, or
        ' nothing at all when cloning.
        Select Case ObjectType     'add data to the item node as child nodes
            ' Summary items carry no fields here; without a clone target the element is still
            ' created and attached with its id.
            Case "summary"
            Case "annuity"
                ' ObjectIDStamp, Description and Title open most branches. String properties are
                ' passed as they are, while other values go through CStr first, which turns
                ' Booleans into True or False.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Title", Title, ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "InitialOwner", InitialOwner, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "InitialJointOwner", InitialJointOwner, ClonedObject)
                ' CStr formats numbers with the current culture, so StartingValue 1500.5 would be
                ' written as 1500,5 under a culture that uses a comma as the decimal separator.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "StartingValue", CStr(StartingValue), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "StartingContributionValue", CStr(StartingContributionValue), ClonedObject)
                ' The commencement year and annuitization rate sit between the starting values and
                ' the annuity-type flags; each branch keeps its own fixed leaf order.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "AnnuityCommencementYear", CStr(AnnuityCommencementYear), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "AnnuitizationInterestRate", CStr(AnnuitizationInterestRate), ClonedObject)

                ' NormalAnnuity and VariableAnnuity are saved as two independent flags; nothing
                ' here checks that exactly one of them is set.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "NormalAnnuity", CStr(NormalAnnuity), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "VariableAnnuity", CStr(VariableAnnuity), ClonedObject)

                ' Each policy flag is followed by its own amounts, so all the amounts are saved
                ' whichever policy flag is True. The pension branch uses different tag names for
                ' the matching options.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SingleLifeAnnuityPolicy", CStr(SingleLifeAnnuityPolicy), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SingleLifeAnnuityAmount", CStr(SingleLifeAnnuityAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TermCertainAnnuityPolicy", CStr(TermCertainAnnuityPolicy), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TermCertainPeriod", CStr(TermCertainPeriod), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TermCertainAmount", CStr(TermCertainAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ContingentAnnuitantPolicy", CStr(ContingentAnnuitantPolicy), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ContingentAnnuitantLifeAnnuityAmount", CStr(ContingentAnnuitantLifeAnnuityAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ContingentBeneficiaryPercentage", CStr(ContingentBeneficiaryPercentage), ClonedObject)

                ' The per-account ROI, federal and state tax rates and ROI standard deviation
                ' recur under the same tag names in the account, insurance and ira branches.
                ' Pension writes only the two tax rates.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificROIForThisAccount", CStr(SpecificROIForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificFedTaxRateForThisAccount", CStr(SpecificFedTaxRateForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificStateTaxRateForThisAccount", CStr(SpecificStateTaxRateForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificSDForThisAccountROI", CStr(SpecificSDForThisAccountROI), ClonedObject)

                ' ShortfallPayoutRank is written for annuity, account and ira items only.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ShortfallPayoutRank", CStr(ShortfallPayoutRank), ClonedObject)

            ' Account and ira are the only branches that save MarketSimulationAssetClassName and
            ' DecisionRulesAssetClassName.
            Case "account"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Title", Title, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "MarketSimulationAssetClassName", MarketSimulationAssetClassName, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DecisionRulesAssetClassName", DecisionRulesAssetClassName, ClonedObject)

                ' Accounts record InitialOwner and InitialJointOwner, as annuities do, whereas
                ' insurance, ira and pension items record a single Owner.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "InitialOwner", InitialOwner, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "InitialJointOwner", InitialJointOwner, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "StartingValue", CStr(StartingValue), ClonedObject)

                ' Spending, trust and payout-withdrawal settings are saved as separate flags. The
                ' three WithdrawalsForPlanPayout options get one leaf each, and nothing here
                ' checks which of them are set together.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TotalBalanceIsSpentYearly", CStr(TotalBalanceIsSpentYearly), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "JointTrustTerminating", CStr(JointTrustTerminating), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IrrevocableTrust", CStr(IrrevocableTrust), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "WithdrawalsForPlanPayoutAreUnrestricted", CStr(WithdrawalsForPlanPayoutAreUnrestricted), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "WithdrawalsForPlanPayoutAsSpecified", CStr(WithdrawalsForPlanPayoutAsSpecified), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "WithdrawalsForPlanPayoutNotAllowed", CStr(WithdrawalsForPlanPayoutNotAllowed), ClonedObject)

                ' The tax-treatment flags are written one by one, with the long-term capital gain
                ' percentage right after them.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TaxNormal", CStr(TaxNormal), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TaxNormalDeferred", CStr(TaxNormalDeferred), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TaxExemptState", CStr(TaxExemptState), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TaxExemptFed", CStr(TaxExemptFed), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "LongTermCapitalGainPercentage", CStr(LongTermCapitalGainPercentage), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificROIForThisAccount", CStr(SpecificROIForThisAccount), ClonedObject)
                ' SpecificLongTermTaxRateForThisAccount and MidTermCapitalGainPercentage appear
                ' only in the account branch.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificLongTermTaxRateForThisAccount", CStr(SpecificLongTermTaxRateForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificFedTaxRateForThisAccount", CStr(SpecificFedTaxRateForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificStateTaxRateForThisAccount", CStr(SpecificStateTaxRateForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "MidTermCapitalGainPercentage", CStr(MidTermCapitalGainPercentage), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificSDForThisAccountROI", CStr(SpecificSDForThisAccountROI), ClonedObject)

                ' TaxNormalLongTerm and TaxNormalLongTermRealizedGains are also account-only
                ' leaves.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TaxNormalLongTerm", CStr(TaxNormalLongTerm), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TaxNormalLongTermRealizedGains", CStr(TaxNormalLongTermRealizedGains), ClonedObject)

                ' The five RealizedGain percentages are saved as separate values; nothing here
                ' checks that they add up to any total.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "RealizedGainPercentage", CStr(RealizedGainPercentage), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "RealizedGainDividendPercentage", CStr(RealizedGainDividendPercentage), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "RealizedGainLongTermPercentage", CStr(RealizedGainLongTermPercentage), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "RealizedGainTaxFreePercentage", CStr(RealizedGainTaxFreePercentage), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "RealizedGainTaxNormalPercentage", CStr(RealizedGainTaxNormalPercentage), ClonedObject)

                ' CostBasis is written for account and ira items only.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "CostBasis", CStr(CostBasis), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ShortfallPayoutRank", CStr(ShortfallPayoutRank), ClonedObject)

            ' Insurance items have no ShortfallPayoutRank or CostBasis leaf. BenefitAmount and
            ' PremiumAmount come before the policy-type flags, and StartingValue comes after them.
            Case "insurance"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Title", Title, ClonedObject)
                ' Owner, InsuredPerson and JointInsuredPerson are passed without CStr, so they
                ' reach BuildXMLLeafNode in whatever form the properties hold them.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Owner", Owner, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "InsuredPerson", InsuredPerson, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "JointInsuredPerson", JointInsuredPerson, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "BenefitAmount", CStr(BenefitAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PremiumAmount", CStr(PremiumAmount), ClonedObject)

                ' StraightLifePolicy, SecondToDiePolicy and VariablePolicy are each written as
                ' their own flag.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "StraightLifePolicy", CStr(StraightLifePolicy), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SecondToDiePolicy", CStr(SecondToDiePolicy), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "VariablePolicy", CStr(VariablePolicy), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "StartingValue", CStr(StartingValue), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificROIForThisAccount", CStr(SpecificROIForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificFedTaxRateForThisAccount", CStr(SpecificFedTaxRateForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificStateTaxRateForThisAccount", CStr(SpecificStateTaxRateForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificSDForThisAccountROI", CStr(SpecificSDForThisAccountROI), ClonedObject)

            ' IRA items save the asset class names, a single Owner, payout timing and options,
            ' plan-type flags, CostBasis and ShortfallPayoutRank.
            Case "ira"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Title", Title, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "MarketSimulationAssetClassName", MarketSimulationAssetClassName, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DecisionRulesAssetClassName", DecisionRulesAssetClassName, ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Owner", Owner, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "StartingValue", CStr(StartingValue), ClonedObject)

                ' SpecificStartPayoutYear is the only payout-timing value saved for ira items.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificStartPayoutYear", CStr(SpecificStartPayoutYear), ClonedObject)

                ' The four life expectancy payout options and the two calculation methods are each
                ' saved as their own leaf; no combination of them is enforced here.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SingleLifeExpectancyPayoutOption", CStr(SingleLifeExpectancyPayoutOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "JointLifeExpectancyWithSpouseOption", CStr(JointLifeExpectancyWithSpouseOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "JointLifeExpectancyWithBrotherOption", CStr(JointLifeExpectancyWithBrotherOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "JointLifeExpectancyWithChildOption", CStr(JointLifeExpectancyWithChildOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TermCertainLifeExpectancyCalculation", CStr(TermCertainLifeExpectancyCalculation), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "RecalculationLifeExpectancyCalculation", CStr(RecalculationLifeExpectancyCalculation), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificROIForThisAccount", CStr(SpecificROIForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificFedTaxRateForThisAccount", CStr(SpecificFedTaxRateForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificStateTaxRateForThisAccount", CStr(SpecificStateTaxRateForThisAccount), ClonedObject)

                ' RothIRA, Normal401kPlan, Roth401kPlan and Normal457Plan are written
                ' independently. SpecificSDForThisAccountROI follows them here rather than sitting
                ' beside the other per-account rates.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "RothIRA", CStr(RothIRA), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Normal401kPlan", CStr(Normal401kPlan), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Roth401kPlan", CStr(Roth401kPlan), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Normal457Plan", CStr(Normal457Plan), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificSDForThisAccountROI", CStr(SpecificSDForThisAccountROI), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "CostBasis", CStr(CostBasis), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ShortfallPayoutRank", CStr(ShortfallPayoutRank), ClonedObject)

            ' Pension items write neither StartingValue nor a per-account ROI. They save a start
            ' year, the payout options with their amounts, index settings and OtherIncome.
            Case "pension"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Title", Title, ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Owner", Owner, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PensionStartYear", CStr(PensionStartYear), ClonedObject)

                ' These option tags end in PayoutOption, while the annuity branch names the
                ' matching flags SingleLifeAnnuityPolicy, TermCertainAnnuityPolicy and
                ' ContingentAnnuitantPolicy. The amount and period tags are shared with annuity.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SingleLifeAnnuityPayoutOption", CStr(SingleLifeAnnuityPayoutOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SingleLifeAnnuityAmount", CStr(SingleLifeAnnuityAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TermCertainPayoutOption", CStr(TermCertainPayoutOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TermCertainPeriod", CStr(TermCertainPeriod), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TermCertainAmount", CStr(TermCertainAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ContingentAnnuitantPayoutOption", CStr(ContingentAnnuitantPayoutOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ContingentAnnuitantLifeAnnuityAmount", CStr(ContingentAnnuitantLifeAnnuityAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ContingentBeneficiaryPercentage", CStr(ContingentBeneficiaryPercentage), ClonedObject)

                ' SocialSecurityBenefit is a pension-only leaf.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SocialSecurityBenefit", CStr(SocialSecurityBenefit), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificFedTaxRateForThisAccount", CStr(SpecificFedTaxRateForThisAccount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SpecificStateTaxRateForThisAccount", CStr(SpecificStateTaxRateForThisAccount), ClonedObject)

                ' IndexContinues is written only for pensions, while IndexRate also appears in the
                ' transfer, deposit, cost and withdrawal branches.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IndexRate", CStr(IndexRate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IndexContinues", CStr(IndexContinues), ClonedObject)

                ' OtherIncome closes the pension branch.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "OtherIncome", CStr(OtherIncome), ClonedObject)

            ' Person items save dates and life expectancy, role flags and two household values,
            ' with no owner or balance leaves.
            Case "person"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Title", Title, ClonedObject)

                ' BirthDate goes through CStr; if it holds a Date, the text follows the current
                ' culture's date format.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "BirthDate", CStr(BirthDate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "LifeExpectancy", CStr(LifeExpectancy), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IsASpouse", CStr(IsASpouse), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IsASourceOfPayoutFunds", CStr(IsASourceOfPayoutFunds), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IsDisabled", CStr(IsDisabled), ClonedObject)

                ' PrincipalCount and ExpensesReductionRate are the last two person leaves.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PrincipalCount", CStr(PrincipalCount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ExpensesReductionRate", CStr(ExpensesReductionRate), ClonedObject)

            ' Params holds plan-wide settings and is the longest branch. It writes calculation
            ' inputs, simulation settings, save and user details, version strings and
            ' decision-rule settings, in that order.
            Case "params"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Title", Title, ClonedObject)

                ' The buying power, the calculation and payout start years, and the rates that
                ' follow are all converted with CStr.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PlanYearlyBuyingPower", CStr(PlanYearlyBuyingPower), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PlanCalculationStartYear", CStr(PlanCalculationStartYear), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PlanPayoutStartYear", CStr(PlanPayoutStartYear), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "CostOfLivingAdjustment", CStr(CostOfLivingAdjustment), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "YourEstimatedROI", CStr(YourEstimatedROI), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "YourFederalTaxRate", CStr(YourFederalTaxRate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "YourStateTaxRate", CStr(YourStateTaxRate), ClonedObject)
                ' YourStateOfResidence and SurplusPayoutDestinationTitle are strings passed as
                ' they are.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "YourStateOfResidence", YourStateOfResidence, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SurplusPayoutDestinationTitle", SurplusPayoutDestinationTitle, ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TaxAct2001RescindedAtSunsetYear", CStr(TaxAct2001RescindedAtSunsetYear), ClonedObject)

                ' ROIsd, COLAsd, Seed and Trials are written as four adjacent leaves, followed by
                ' the two specified-payout-sequence values.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ROIsd", CStr(ROIsd), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "COLAsd", CStr(COLAsd), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Seed", CStr(Seed), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Trials", CStr(Trials), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IsSpecifiedPayoutSequence", CStr(IsSpecifiedPayoutSequence), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PendingSpecifiedPayoutSequence", CStr(PendingSpecifiedPayoutSequence), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TaxAct2003RescindedAtSunsetYear", CStr(TaxAct2003RescindedAtSunsetYear), ClonedObject)

                ' SavedDate and UserRegistrationDate are passed without CStr, unlike BirthDate in
                ' the person branch.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SavedDate", SavedDate, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "UserRegistrationDate", UserRegistrationDate, ClonedObject)
                ' The tag ProUserRegistrationCode differs from the property UserRegistrationCode
                ' that supplies the value. Changing the tag string changes the written format,
                ' while renaming the property does not.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ProUserRegistrationCode", UserRegistrationCode, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "UserID", UserID, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ExampleFile", CStr(ExampleFile), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "AssignedSourceRankConversionDone", CStr(AssignedSourceRankConversionDone), ClonedObject)

                ' The made-with and saved-with version strings are two separate leaves, so one
                ' file can carry both values.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "FileMadeWithThisForecasterVersion", FileMadeWithThisForecasterVersion, ClonedObject)  'don't translate this line to German
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "FileSavedWithThisForecasterVersion", FileSavedWithThisForecasterVersion, ClonedObject)  'don't translate this line to German

                ' SeedUseIsCorrect is converted with CStr like the other flags.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SeedUseIsCorrect", CStr(SeedUseIsCorrect), ClonedObject)

                'don't translate these lines to German
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DecisionRulesProfile", DecisionRulesProfile, ClonedObject)
                ' DecisionRulesProfile above is passed as it is, while the success rate and the
                ' exceeds, cut, fall and raise values that follow go through CStr.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DecisionRulesSuccessRate", CStr(DecisionRulesSuccessRate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DecisionRulesExceeds", CStr(DecisionRulesExceeds), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DecisionRulesCut", CStr(DecisionRulesCut), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DecisionRulesFall", CStr(DecisionRulesFall), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DecisionRulesRaise", CStr(DecisionRulesRaise), ClonedObject)
                ' The preservation, prosperity and freezing switches are saved as three
                ' independent flags.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PreservationEnabled", CStr(PreservationEnabled), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ProsperityEnabled", CStr(ProsperityEnabled), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "FreezingEnabled", CStr(FreezingEnabled), ClonedObject)
                ' DecisionRulesInitialized is the last params leaf.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DecisionRulesInitialized", CStr(DecisionRulesInitialized), ClonedObject)

            ' One Case carries two labels, so planresults and montecarloresults both take this
            ' empty branch and get no leaves, like summary.
            Case "planresults", "montecarloresults"
            ' Beneficiary, transfer, deposit, cost, withdrawal and parameterchange items write
            ' ParentTitle and IgnoreNow and never write Title.
            Case "beneficiary"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)

                ' BeneficiaryName is a string passed as it is. SweepBalance and AllocationPriority
                ' use the same tag names as in the transfer branch.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "BeneficiaryName", BeneficiaryName, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SweepBalance", CStr(SweepBalance), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "AllocationPriority", CStr(AllocationPriority), ClonedObject)

                ' BeneficiaryPercent and BeneficiaryAmount are both saved; nothing here makes one
                ' exclude the other.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "BeneficiaryPercent", CStr(BeneficiaryPercent), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "BeneficiaryAmount", CStr(BeneficiaryAmount), ClonedObject)

                ' Beneficiary items write no ShowDescription leaf, unlike transfer, deposit, cost
                ' and withdrawal.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IgnoreNow", CStr(IgnoreNow), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParentTitle", ParentTitle, ClonedObject)

            ' Transfer is the largest of the instruction branches, adding destination, IRA
            ' distribution and IRA-tax settings to the shared instruction leaves.
            Case "transfer"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DestinationTitle", DestinationTitle, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TransferIncomeOnly", CStr(TransferIncomeOnly), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SweepBalance", CStr(SweepBalance), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "AllocationPriority", CStr(AllocationPriority), ClonedObject)

                ' The transfer percent and the delivery and withdrawal amounts are all saved,
                ' followed by the start year, period and cycle.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TransferPercent", CStr(TransferPercent), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TransferDeliveryAmount", CStr(TransferDeliveryAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TransferWithdrawalAmount", CStr(TransferWithdrawalAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TransferStartYear", CStr(TransferStartYear), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "TransferPeriodYears", CStr(TransferPeriodYears), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "InstructionCycleYears", CStr(InstructionCycleYears), ClonedObject)

                ' DistributionFromIRA and DistributionHasNoPenaltyTax appear only in the transfer
                ' and withdrawal branches.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DistributionFromIRA", CStr(DistributionFromIRA), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DistributionHasNoPenaltyTax", CStr(DistributionHasNoPenaltyTax), ClonedObject)

                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IndexRate", CStr(IndexRate), ClonedObject)

                ' DoTransferBeforeEarningsCalc is written only for transfers.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DoTransferBeforeEarningsCalc", CStr(DoTransferBeforeEarningsCalc), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IgnoreNow", CStr(IgnoreNow), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParentTitle", ParentTitle, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ShowDescription", CStr(ShowDescription), ClonedObject)

                ' The three IRA-tax source options are separate flags. IRATaxSourceTitle is passed
                ' as a string without CStr.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IRATaxFromOtherSourceOption", CStr(IRATaxFromOtherSourceOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IRATaxFromIRAFundsOption", CStr(IRATaxFromIRAFundsOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IRATaxFromSelectedAccountOption", CStr(IRATaxFromSelectedAccountOption), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IRATaxSpecifiedTaxRate", CStr(IRATaxSpecifiedTaxRate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IRATaxSourceTitle", IRATaxSourceTitle, ClonedObject)

            ' Deposit items save an amount, a start year, a period and a cycle, plus the two
            ' deposit flags and the shared IndexRate, IgnoreNow, ParentTitle and ShowDescription
            ' leaves.
            Case "deposit"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DepositAmount", CStr(DepositAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DepositStartYear", CStr(DepositStartYear), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DepositPeriodYears", CStr(DepositPeriodYears), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "InstructionCycleYears", CStr(InstructionCycleYears), ClonedObject)
                ' DepositToIRA and DepositAddsToCostBasis are deposit-only flags.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DepositToIRA", CStr(DepositToIRA), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DepositAddsToCostBasis", CStr(DepositAddsToCostBasis), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IndexRate", CStr(IndexRate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IgnoreNow", CStr(IgnoreNow), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParentTitle", ParentTitle, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ShowDescription", CStr(ShowDescription), ClonedObject)

            ' Cost items follow the deposit layout under Payin tag names, with no flags of their
            ' own.
            Case "cost"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PayinAmount", CStr(PayinAmount), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PayinStartYear", CStr(PayinStartYear), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PayinPeriodYears", CStr(PayinPeriodYears), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "InstructionCycleYears", CStr(InstructionCycleYears), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IndexRate", CStr(IndexRate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IgnoreNow", CStr(IgnoreNow), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParentTitle", ParentTitle, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ShowDescription", CStr(ShowDescription), ClonedObject)

            ' Withdrawal items mirror transfer's amount, sweep and IRA-distribution leaves under
            ' Payout tag names, but have no destination or IRA-tax leaves.
            Case "withdrawal"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PayoutAmount", CStr(PayoutAmount), ClonedObject)
                ' PayoutIncomeOnly here matches TransferIncomeOnly in the transfer branch under a
                ' different tag name.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PayoutIncomeOnly", CStr(PayoutIncomeOnly), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "SweepBalance", CStr(SweepBalance), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PayoutPercent", CStr(PayoutPercent), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PayoutStartYear", CStr(PayoutStartYear), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "PayoutPeriodYears", CStr(PayoutPeriodYears), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "InstructionCycleYears", CStr(InstructionCycleYears), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DistributionFromIRA", CStr(DistributionFromIRA), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "DistributionHasNoPenaltyTax", CStr(DistributionHasNoPenaltyTax), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IndexRate", CStr(IndexRate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IgnoreNow", CStr(IgnoreNow), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParentTitle", ParentTitle, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ShowDescription", CStr(ShowDescription), ClonedObject)

            ' Parameterchange items have no ShowDescription leaf; they write the effective year
            ' first, then each changed rate or amount.
            Case "parameterchange"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ObjectIDStamp", ObjectIDStamp, ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "Description", Description, ClonedObject)

                ' The effective year leads, followed by the earnings rate, the federal, state and
                ' capital gains taxes, inflation, the two living-expense values and the two
                ' gift-tax exclusions.
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeEffectiveYear", CStr(ParmChangeEffectiveYear), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeEarningsRate", CStr(ParmChangeEarningsRate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeFederalIncomeTax", CStr(ParmChangeFederalIncomeTax), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeStateIncomeTax", CStr(ParmChangeStateIncomeTax), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeCapitalGainsTax", CStr(ParmChangeCapitalGainsTax), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeInflationRate", CStr(ParmChangeInflationRate), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeLivingExpenseSpecified", CStr(ParmChangeLivingExpenseSpecified), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeLivingExpenseChangeFactor", CStr(ParmChangeLivingExpenseChangeFactor), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeLifeTimeGiftTaxExclusion", CStr(ParmChangeLifeTimeGiftTaxExclusion), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParmChangeIndividualYearlyGiftTaxExclusion", CStr(ParmChangeIndividualYearlyGiftTaxExclusion), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "IgnoreNow", CStr(IgnoreNow), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "ParentTitle", ParentTitle, ClonedObject)

            ' This is the only branch with leaves that writes neither ObjectIDStamp nor
            ' Description; it saves just a year and a rank.
            Case "assignedsourcerank"
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "AssignedSourceRankYear", CStr(AssignedSourceRankYear), ClonedObject)
                BuildXMLLeafNode(XMLDoc, XMLItemNode, "AssignedSourceRank", CStr(AssignedSourceRank), ClonedObject)

        End Select

        ' Returns the attached element on the normal save path, or Nothing when a clone target was
        ' given, so callers that use the result must handle Nothing.
        Return XMLItemNode
    End Function '(BuildXMLItemNode)
#End Region
#End Region
End Class
