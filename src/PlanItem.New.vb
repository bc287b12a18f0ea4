' Builds one node of a plan tree, and the string passed to the constructor decides which kind of
' node it is. The same PlanItem class stands for assets, persons, single instructions, parameter
' sets, result pages, the summary and the collections that group them. The constructor fills in
' only the fields that kind of node needs. An asset builds its own child collections through this
' same constructor and links each one back through Parent, so creating one asset creates several
' more PlanItems. Running counters hand out IDs and recipient indexes, so build order decides
' these numbers, and ParametersCollection must exist before an item is built if it is to get a
' Parameters entry.
Partial Friend Class PlanItem
    Implements IComparable

    ''' <summary>
    ''' The constructor sets this only for the summary, the shortfall account and the grouping
    ''' collections.
    ''' </summary>
    Private ModName As String

    ''' <summary>
    ''' Taken from mLastId after it drops by one, so IDs handed out here are negative and distinct:
    ''' the first item built gets -1, the next -2, and so on.
    ''' </summary>
    Public MyID As Integer
    ''' <summary>
    ''' Shared by all instances and only ever decremented here, so each construction moves it down
    ''' by exactly one.
    ''' </summary>
    Private Shared mLastId As Integer

    Public aaTitle As String
    Public ParamChangeDictionary As New Dictionary(Of Integer, ParmChange)
    Public MergedParamChangeDictionary As New Dictionary(Of Integer, ParmChange)
    Public AssignedSourceRankDictionary As New Dictionary(Of Integer, SourceRank)
    ''' <summary>
    ''' Set to 0 for the five asset types, which matches the Integer default that other types keep.
    ''' </summary>
    Public ShortFallTransCode As Integer
    ''' <summary>
    ''' Holds either a fresh value from GLobalIdString (for assets, persons and single instructions)
    ''' or a fixed label such as "Summary", "Parameters" or "Accounts" (for single or grouping
    ''' nodes).
    ''' </summary>
    Public ObjectIDStamp As String
    ''' <summary>
    ''' True for assets, single instructions, persons, params and every collection, and the summary
    ''' sets it False; other types keep the Boolean default.
    ''' </summary>
    Public HasParent As Boolean
    ''' <summary>
    ''' Set True only for the asset types and params.
    ''' </summary>
    Public HasInstructions As Boolean
    Private myCollection As New Microsoft.VisualBasic.Collection
    Public SortedDictionary As New Dictionary(Of Integer, PlanItem)
    ''' <summary>
    ''' Filled only for assets and persons, which both draw from one LastRecipientIndex sequence, so
    ''' a person built right after an account gets the next number after the account's.
    ''' </summary>
    Public RecipientIndex As Integer
    ''' <summary>
    ''' An instance field with no initializer, so the += 10 in the constructor leaves every new item
    ''' at 10 instead of advancing from one item to the next.
    ''' </summary>
    Public TreeviewSequence As Integer
    ''' <summary>
    ''' Every asset type starts this and the state rate below at -1, not the Decimal default of 0.
    ''' </summary>
    Public SpecificLongTermTaxRateForThisAccount As Decimal
    Public SpecificStateTaxRateForThisAccount As Decimal
    ''' <summary>
    ''' Both user-specified rates also start at -1 for each asset type.
    ''' </summary>
    Public UserSpecifiedFedTaxRate, UserSpecifiedStateTaxRate As Decimal
    Public MarketSimulationAssetClassName As String = ""
    Public DecisionRulesAssetClassName As String = ""

    'Annuity specific items.
    'Account specific items.
    Public RealizedGainPercentage As Decimal
    ''' <summary>
    ''' These fields, together with RealizedGainPercentage above, start at -1 only when the item is
    ''' an account; other types leave them at 0.
    ''' </summary>
    Public RealizedGainDividendPercentage As Decimal
    Public RealizedGainLongTermPercentage As Decimal
    Public RealizedGainTaxFreePercentage As Decimal
    Public RealizedGainTaxNormalPercentage As Decimal

    'Insurance specific items.
    'IRA specific items.
    Public AllowEarlyWithdrawalsWithPenalty As Boolean

    'Pension Specific Items
    Public EffectiveIndexRate As Decimal

    'Person Specific Items.

    Public ParmChanges As PlanItem
    ''' <summary>
    ''' Left Nothing for pensions, which get no assigned source rank collection, so callers must
    ''' check it before use. ParmChanges above is created both for assets and for params.
    ''' </summary>
    Public SourceRanks As PlanItem
    Public PlanPayoutStartYear As Short = 0
    Public ResultsCount As Integer = 0

    'ParamChange specific items
    Public ParmChangeLifeTimeGiftTaxExclusion As Decimal

    ''' <summary>
    ''' True for assets, persons and single instructions, and False for the summary, params and
    ''' every grouping collection.
    ''' </summary>
    Public ToolStripButtonShortText As Boolean

    ''' <summary>
    ''' The constructor sets this True only for the summary item.
    ''' </summary>
    Public IsMarried As Boolean

    ''' <summary>
    ''' Item_ID names the item's type, or, when IsCollection is True, the type of item the new
    ''' collection will hold. The body runs in a fixed order: take an ID, set the type fields, add
    ''' an optional Parameters entry, apply shared setup for assets and instructions, apply
    ''' type-specific setup, and finally copy aaTitle.
    ''' </summary>
    Sub New(ByVal Item_ID As String, Optional ByVal IsCollection As Boolean = False)
        TreeviewSequence += 10

        ' The counter drops before it is read, so no item receives 0, and any PlanItems built
        ' later in this body (such as child collections) take lower numbers than this item.
        mLastId -= 1
        MyID = mLastId

        ' A collection is recognised by ObjectType "collection" alone, and CollectionType records
        ' what it holds. For example, New PlanItem("deposit", True) gives ObjectType "collection"
        ' and CollectionType "deposit", while New PlanItem("deposit") gives ObjectType "deposit".
        If (IsCollection = True) Then
            ObjectType = "collection"
            CollectionType = Item_ID
        Else
            ObjectType = Item_ID
        End If

        'All ApplicationTypes sub-level object will have by default a new Parameters Type as the initial object.
        If Not ParametersCollection Is Nothing AndAlso
           Not Item_ID = "params" AndAlso
           Not Item_ID = "parameterchange" AndAlso
        True Then
            ' The test above uses Item_ID rather than ObjectType, so params and parameterchange
            ' items, and collections of them, all skip this step. Every other item, including the
            ' beneficiary, cost and other child collections made below, gets its own Parameters
            ' entry, but only if ParametersCollection is already set; items built while it is
            ' Nothing get none.
            Me.Parameters = ParametersCollection.AddNewItem(Nothing)
        End If

        ' The first pass applies setup shared by the five asset types and the seven single
        ' instruction types. Every type matched here is matched again by the second Select below,
        ' which adds the fields specific to that type.
        Select Case ObjectType
            Case "annuity", "account", "insurance", "ira", "pension"
                'Needs a branch.
                ObjectIDStamp = GLobalIdString()
                HasInstructions = True
                HasParent = True
                ' The counter is raised before it is copied, so each asset gets one more than the
                ' last number handed out; persons raise the same counter in the second pass.
                LastRecipientIndex += 1
                RecipientIndex = LastRecipientIndex
                ' These overrides and StartingValue begin at -1 for every asset type, pensions
                ' included.
                SpecificROIForThisAccount = -1
                SpecificSDForThisAccountROI = -1
                SpecificLongTermTaxRateForThisAccount = -1
                SpecificFedTaxRateForThisAccount = -1
                SpecificStateTaxRateForThisAccount = -1
                StartingValue = -1
                UserSpecifiedFedTaxRate = -1
                UserSpecifiedStateTaxRate = -1
                ShortFallTransCode = 0

                '4/3/2017 This is a central location.  All 'Asset' Objects have these 'Beneficiares', etc., collections.
                Me.Beneficiaries = New PlanItem("beneficiary", True)
                ' Each child here is a collection built by this same constructor, so each runs its
                ' own ID decrement and Parameters step before this asset continues. An account,
                ' annuity, insurance policy or IRA ends up with seven child collections, and a
                ' pension with six because it gets no SourceRanks.
                Me.Payins = New PlanItem("cost", True)
                Me.Payouts = New PlanItem("withdrawal", True)
                Me.Transfers = New PlanItem("transfer", True)
                Me.Deposits = New PlanItem("deposit", True)
                Me.ParmChanges = New PlanItem("parameterchange", True)
                ' Pensions are the only asset type without an assigned source rank collection.
                If ObjectType <> "pension" Then Me.SourceRanks = New PlanItem("assignedsourcerank", True)

                ' Parent has to be assigned here because the collection branches for these
                ' instruction types do not set one, unlike the top-level collections, which point
                ' to Assets.
                Me.Beneficiaries.Parent = Me
                Me.Payins.Parent = Me
                Me.Payouts.Parent = Me
                Me.Transfers.Parent = Me
                Me.Deposits.Parent = Me
                Me.ParmChanges.Parent = Me
                ' This guard is needed because SourceRanks stays Nothing for pensions.
                If Not Me.SourceRanks Is Nothing Then Me.SourceRanks.Parent = Me

                ' Only the first two button texts and images are set here; the second pass adds
                ' each asset type's tooltip texts.
                ToolStripButtonShortText = True
                ToolStripButtonCount = 8
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditAccount36
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteAccount36

            ' Single instructions get a fresh stamp and a parent flag but are marked as carrying
            ' no instructions of their own.
            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange", "assignedsourcerank"
                'Needs a branch.
                ObjectIDStamp = GLobalIdString()
                HasInstructions = False
                HasParent = True

        End Select
        ' The second pass runs for every type after the first, so assets and instructions get
        ' their specific defaults on top of the shared setup; types named in neither pass keep
        ' only their field defaults.
        Select Case ObjectType
            Case "summary"
                ' The summary is the only type that sets HasParent False explicitly.
                ObjectIDStamp = "Summary"
                HasInstructions = False
                HasParent = False
                Title = "Plan Outline"
                IsMarried = True
                ModName = "Summary class module."
                ToolStripButtonShortText = False

            Case "annuity"
                SingleLifeAnnuityPolicy = True
                ToolTipText1 = "Edit This Annuity"
                ToolTipText2 = "Delete This Annuity"
            Case "account"
                TaxNormal = True
                TaxNormalLongTermRealizedGains = False
                RealizedGainPercentage = -1
                RealizedGainDividendPercentage = -1
                RealizedGainLongTermPercentage = -1
                RealizedGainTaxFreePercentage = -1
                RealizedGainTaxNormalPercentage = -1
                ToolTipText1 = "Edit This Account"
                ToolTipText2 = "Delete This Account"
            Case "insurance"
                StraightLifePolicy = True
                ToolTipText1 = "Edit This Insurance Policy"
                ToolTipText2 = "Delete This Insurance Policy"
            Case "ira"
                SingleLifeExpectancyPayoutOption = True
                RecalculationLifeExpectancyCalculation = True
                AllowEarlyWithdrawalsWithPenalty = True
                ToolTipText1 = "Edit This IRA or Other Plan"
                ToolTipText2 = "Delete This IRA or Other Plan"

            Case "pension"
                EffectiveIndexRate = -1
                SingleLifeAnnuityPayoutOption = True
                IndexRate = -1
                IndexContinues = True
                ToolTipText1 = "Edit This Pension or Other Income"
                ToolTipText2 = "Delete This Pension or Other Income"
            Case "person"
                ' Persons get their stamp, parent flag and recipient index here instead of in the
                ' first pass, and they draw the index from the same counter as assets.
                LifeExpectancy = -1
                ExpensesReductionRate = -1
                ObjectIDStamp = GLobalIdString()
                HasInstructions = False
                HasParent = True
                LastRecipientIndex += 1
                RecipientIndex = LastRecipientIndex
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Person's Data"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditPerson36
                ToolTipText2 = "Delete This Person"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeletePerson36
            Case "params"
                Title = "Plan Details"
                Seed = -1
                Trials = -1
                ObjectIDStamp = "Parameters"
                HasInstructions = True
                HasParent = True
                ' A params item owns its own parameterchange collection, and because that child's
                ' Item_ID is "parameterchange", building it skips the
                ' ParametersCollection.AddNewItem step.
                ParmChanges = New PlanItem("parameterchange", True)
                ParmChanges.Parent = Me
                ToolStripButtonShortText = False
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit Your Global Retirement Plan Parameters"
                ToolStripButtonText1 = "Edit Global Plan Parameters"
                ToolStripButtonImage1 = My.Resources.EditParameters36
                ToolTipText2 = "Add New Parameter Change Instruction"
                ToolStripButtonText2 = "Add New Parameter Change"
                ToolStripButtonImage2 = My.Resources.parameterchange36
            Case "planresults"
                Title = "Plan Overall Results"
                InitializeAllResults()
            Case "montecarloresults", "decisionrulesresults"
                Title = "Monte Carlo Simulation"
                ResultsCount = 0
                HeadingCol1 = "Probability Is"
                HeadingCol2 = "That Estate Is More Than"
            Case "shortfallaccount"
                ModName = "ShortfallAccount class module."
            Case "plandescription"
                ObjectIDStamp = "PlanDescription"
            ' Each single instruction type gets the same two-button Edit/Delete layout, differing
            ' only in tooltip texts and images.
            Case "beneficiary"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Beneficiary Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditBeneficiary36
                ToolTipText2 = "Delete This Beneficiary Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteBeneficiary36
            Case "transfer"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Transfer Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditTransfer36
                ToolTipText2 = "Delete This Transfer Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteTransfer36
            Case "deposit"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Deposit Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditDeposit36
                ToolTipText2 = "Delete This Deposit Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteDeposit36
            Case "cost"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Cost Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditCost36
                ToolTipText2 = "Delete This Cost Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteCost36
            Case "withdrawal"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Withdrawal Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditWithdrawal36
                ToolTipText2 = "Delete This Withdrawal Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteWithdrawal36
            Case "parameterchange"
                'Default values.  PC added here will take on the settings of these when the collection of changes takes place.
                ParmChangeEffectiveYear = -1 '2002
                ' Every parameter change field, including the effective year above and the two
                ' gift tax exclusions below, starts at -1.
                ParmChangeEarningsRate = -1 '0.06
                ParmChangeFederalIncomeTax = -1 '0.25
                ParmChangeStateIncomeTax = -1 '0.06
                ParmChangeCapitalGainsTax = -1 '0.15
                ParmChangeInflationRate = -1 '0.03
                ParmChangeLivingExpenseSpecified = -1 '50000
                ParmChangeLivingExpenseChangeFactor = -1 '0.03
                ParmChangeLifeTimeGiftTaxExclusion = -1
                ParmChangeIndividualYearlyGiftTaxExclusion = -1
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Parameter Change Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.editparameterchange36
                ToolTipText2 = "Delete This Parameter Change Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.deleteparameterchange36
            ' HasParent True and HasInstructions False hold for every collection whatever its
            ' CollectionType; the inner Select then adds a stamp, a title and, for top-level
            ' kinds, a Parent.
            Case "collection"
                HasParent = True
                HasInstructions = False
                Select Case Me.CollectionType
                    Case "account"
                        ObjectIDStamp = "Accounts"
                        Title = "Accounts"
                        HasParent = True
                        ' Parent takes whatever Assets holds when this runs, so a top-level
                        ' collection built before Assets is set is left with Parent as Nothing.
                        Parent = Assets
                        ModName = "Accounts class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Account"
                        ToolStripButtonText1 = "Add New Account"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "annuity"
                        ObjectIDStamp = "Annuities"
                        Title = "Annuities"
                        HasParent = True
                        Parent = Assets
                        ModName = "Annuities class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Annuity"
                        ToolStripButtonText1 = "Add New Annuity"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "insurance"
                        ObjectIDStamp = "Insurances"
                        Title = "Insurances"
                        HasParent = True
                        Parent = Assets
                        ModName = "Insurances class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Insurance Policy"
                        ToolStripButtonText1 = "Add New Insurance Policy"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "ira"
                        ObjectIDStamp = "IRAs"
                        Title = "IRAs"
                        HasParent = True
                        Parent = Assets
                        ModName = "IRAs class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New IRA or Other Plan"
                        ToolStripButtonText1 = "Add New IRA or Other Plan"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "pension"
                        ObjectIDStamp = "Pensions"
                        Title = "Pensions"
                        HasParent = True
                        Parent = Assets
                        ModName = "Pensions class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Pension or Other Income"
                        ToolStripButtonText1 = "Add New Pension or Other Income"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "person"
                        ObjectIDStamp = "Persons"
                        Title = "Persons"
                        HasParent = True
                        Parent = Assets
                        ModName = "Persons class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Person"
                        ToolStripButtonText1 = "Add New Person"
                        ToolStripButtonImage1 = My.Resources.Person36
                    Case "params"
                        ' The params collection gets a button count but no tooltip, text or image.
                        ObjectIDStamp = "ParametersCollection"
                        Title = "ParametersCollection"
                        HasParent = True
                        Parent = Assets
                        ModName = "ParametersCollection class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                    Case "beneficiary"
                        ObjectIDStamp = "Beneficiaries"
                        Title = "Beneficiaries"
                        ModName = "Beneficiaries class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Beneficiary Instruction"
                        ToolStripButtonText1 = "Add New Beneficiary Instruction"
                        ToolStripButtonImage1 = My.Resources.Beneficiary36
                    Case "transfer"
                        ObjectIDStamp = "Transfers"
                        Title = "Transfers"
                        ModName = "Transfers class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Transfer Instruction"
                        ToolStripButtonText1 = "Add New Transfer Instruction"
                        ToolStripButtonImage1 = My.Resources.Transfer36
                    Case "deposit"
                        ObjectIDStamp = "Deposits"
                        Title = "Deposits"
                        ModName = "Deposits class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Deposit Instruction"
                        ToolStripButtonText1 = "Add New Deposit Instruction"
                        ToolStripButtonImage1 = My.Resources.Deposit36
                    Case "cost"
                        ' Cost collections are labelled Payins and withdrawal collections Payouts,
                        ' matching the asset properties they are stored in.
                        ObjectIDStamp = "Payins"
                        Title = "Payins"
                        ModName = "Payins class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Cost Instruction"
                        ToolStripButtonText1 = "Add New Cost Instruction"
                        ToolStripButtonImage1 = My.Resources.Cost36
                    Case "withdrawal"
                        ObjectIDStamp = "Payouts"
                        Title = "Payouts"
                        ModName = "Payouts class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Withdrawal Instruction"
                        ToolStripButtonText1 = "Add New Withdrawal Instruction"
                        ToolStripButtonImage1 = My.Resources.Withdrawal36
                    Case "parameterchange"
                        ObjectIDStamp = "Paramchanges"
                        Title = "Parmchanges"
                        ModName = "Parmchanges class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Parameter Change Instruction"
                        ToolStripButtonText1 = "Add New Parameter Change"
                        ToolStripButtonImage1 = My.Resources.parameterchange36
                    Case "assignedsourcerank"
                        ' Source rank collections set no toolbar fields, so those keep their
                        ' defaults.
                        ObjectIDStamp = "AssignedSourceRanks"
                        Title = "AssignedSourceRanks"
                        ModName = "AssignedSourceRanks class module."
                End Select
        End Select
        ' This copies Title as the branches above left it, so it must remain the last step; for
        ' types that set no title, aaTitle receives whatever Title held before.
        Me.aaTitle = Me.Title

    End Sub

End Class
