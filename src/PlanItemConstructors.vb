Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Partial Friend Class PlanItem
    Implements IComparable

    'Variables associated with a specific instance of the class

    'Definition of variables exposed as part of a class
    'These change under program control
    'Basic source objects properties

    'Objects and General
    Public ParamData As ParmChange
    Public TaxRateForThisAccount As Decimal
    Public ROIForThisAccount As Decimal
    'dictionary of the source year for each year that has a source rank
    'the year not the rank serves as the key for the dictionary, since rank is not unique
    Public LastAssignedSourceRankObject As SourceRank
    'Shortfall source rank and priority values
    Public ShortFallAccountRankLevel As Decimal
    Public ShortFallDefaultSortIndex As Decimal
    Public LastShortFallDefaultSortIndex As Decimal
    Public AssignedSourceRankConversionDone As Boolean
    Public OwnerDetailsObject As OwnerDetails
    'Objects and Collections Maintained via Control Program
    'Parentage testing variable
    'Objects and Collections Only
    '
    'This object variable stores a collection of objects
    'If this object has instance variables and is also able to contain
    'other objects, then it is defined as both an object AND a collection. Otherwise
    'it is defined as only an object. If it is declared as a collection, it must
    'also have "Collection" appended to it in the code. This CollectionType is allowed for in
    'the class code in the Add and Item functions.
    'The sorted dictionary list

    'Text display properties
    Public TransactionCode As Integer
    Public AccountIsDormantInYear As Short
    Public AccountIsSourceOfPayoutFunds As Boolean
    Public CurrentBeneficialOwner As String
    'Each asset has four state initial and final values for the yearendcalculation
    'In the Beginning State, they are loaded from the payin file
    Public TransferAvailableAmount As Decimal  'Total amount available to transfer in current year
    'and may also include the current income for the account
    Public TransferAllocatedAmount As Decimal  'Total amount already transfered in current year
    Public OwnerDied As Boolean  'Owner is assumed to die before the next yearly cash flow
    Public OwnerDeathYear As Short
    Public JointOwnerDied As Boolean  'Bookkeeping flag used to protect against multiple deaths
    Public JointOwnerDeathYear As Short
    'Assumption: logging these allows us to recalculate joint trust death logging for 0 and 1 year
    'during error processing - the log has not been written to disk.
    Public LogJointOwnerDeath As Boolean
    Public BeneficialOwnerDied As Boolean  'Bookkeeping flag used to protect beneficiary fund transfers
    Public BeneficialOwnerDeathYear As Short
    'Assumption: logging these allows us to recalculate joint trust death logging for zero year
    'during error processing - the log has not been written to disk.
    Public LogBeneficialOwnerDeath As Boolean
    'Flag used to protect fund transfers when a beneficial owner has already died and funds
    'transferred in cycle end, but the death is not reported until cycle end loop
    Public DeathNoticeRecieved As Boolean
    'Lets user know that the beneficiary that has been specified for an account hasnot been filled in on the Decision rules page
    Public MissingBeneficiary As Boolean
    Public TotalBeneficiaryAmount As Decimal
    'Tracks total received by a beneficiary to prevent over
    'payment to a beneficiary in a sequentially processed estate
    Public CumulativeBenefitPaid As Decimal
    'A flag used to stop the double posting of the cumulativefundstobeneficiaries
    'just used with smallfund estate closeout at start of year
    Public FirstBeneficiaryPassDone As Boolean
    Public TransferError As Boolean 'Error flag for bad return from transaction control
    Public BeneficiaryError As Boolean 'Error flag for bad return from beneficiary transfers in transfer
    'Error flag for no reported beneficiaries for a type if it is a mandatory beneficiary transfer
    Public PayinError As Boolean 'Error flag for bad return from transaction control
    Public PayoutError As Boolean 'Error flag for bad return from transaction control
    Public TaxRateError As Boolean 'Error flag for bad tax return value
    Public SwitchToJointOwner As Boolean
    Public YearsNetEarnings As Decimal
    'Counter present in accounts to make the selection of beneficiaries equitable on a round-robin basis
    'To calculate total percentage moved out of an account for a complete year
    Public MoveoutPercentageTotal As Decimal
    Public MoveoutAmountTotal As Decimal
    'Results storage items
    'Account balance stored at the beginning of the initial run
    'Temporary shortfall and sorting values
    'Deemed obsolete with the flat tax introduction
    'This is the fed and state tax maybe indexed rate - it is not the specified one in the params
    'Deemed obsolete with the flat tax introduction
    'Needed for market information subsystems
    'Declare a variable for storing the Year-End Cycle Reports
    Public YearEndRecordCount As Integer

    'These variables are used to store the information in the annuity information form

    'Specified amount variables
    Public AnnuitySaveAmount As Decimal
    Public CumulativeContributionValue As Decimal
    Public AnnuitizationInterestRate As Decimal
    Public AnnuitizedSingleLifeBenefitAmount As Decimal
    Public ExclusionRatio As Decimal
    'Flag for the Validate Payinprocessor class
    Public ContributionError As Boolean
    Public WithdrawalError As Boolean
    'Flag for the Validate transferprocessor class
    Public ReceiveTransferError As Boolean
    Public SendTransferError As Boolean
    'Flag for the Validate Deposit Processor Class
    Public DepositError As Boolean
    'Flag for the ValidatePayroll Processor Class
    Public OwnerError As Boolean
    'Flags used in autoallocation of cost basis to traditional iras
    'this flag is used to empty the account every year by applying a 100% multiplier
    'This flag is used to control move out of joint accounts from one owner to the other
    'if one of the owners is disabled - then the money will move to the other owner slowly
    'one year at a time, rather than all within the same year as it is distributed to an heir
    'This flag is used to determine when outflows from iras are allowed to fund expense instructions
    'Utilities to help account certain irrevocability rules
    'If an account is irrevocable, it first has to be advanced to terminated, and null, expire status
    'which allows it to be accounted for like any other inheritance estate, included in consolidation
    'and then, when the instructions have been executed, then the irrevocability is asserted.
    'This flag lets one know when the irrevocability is still pending and allows special exceptions to the rule
    'Irrevocability is applied to any account that has instructions placed in the document and it is a trust
    '(ie. NOT any IRA or plan)

    'Uncontrolled withdrawals for plan payout gives the planner complete control over the
    'inflows and outflows. The IRA wrapper makes sure that the proper taxes are applied
    'so that no payment is made until the taxes have been recognized. In return, all
    'payout event withdrawals are reported as income and the instruction taxrate and tax
    'account parameters are ignored. All tax is paid on the IRA.
    'This forces all IRA withdrawals to be reported in the year that money is withdrawn from
    'the IRA providing that inflow has been requested and is available.
    'original logic: 'WithdrawalsForPlanPayoutNotInOrderRequested - all withdrawal instructions as offered in order programmed
    'but money withdrawn and taxes paid as determined by the planner through
    'the instructions. Taxes are debited to the designated tax account (eg. CPI)
    'new logic as best understand logic is applied
    Public TaxNormalLongTerm As Boolean
    'These rates were actually depreciated in 2003 but they were used during the year and
    'so these stored values are NOT the ones that are in use currently as specified in the
    'form or saved with the account parameters in a file.
    'These are to be used for preliminary calculations.
    'These rates were actually depreciated in 2003 but they were used during the year and
    'so these stored values are NOT the ones that are in use currently as specified in the
    'form or saved with the account parameters in a file.
    'This value stores the net realized gain of the account for use in the year end income calculation procedure
    Public NetRealizedGain As Decimal
    'Insurance variables

    '0 if none are left,
    '1 if insured is alive but joint insured has died, and
    '2 if both are alive, 3 if both died
    Public BenefitsDue As Short
    Public InsuredDied As Boolean
    Public InsuredDeathYear As Integer
    Public JointInsuredDied As Boolean
    Public JointInsuredDeathYear As Integer
    'Used to store premiums paid in year
    Public YearlyPremiumReceipts As Decimal
    Public PremiumAmount As Decimal

    'Needed for the creation of specific types of instructions from the dialog
    'or else we will have to create a new decision rules set variable

    Public Normal401kPlan As Boolean
    Public Roth401kPlan As Boolean

    'Selected when the employer match is unchecked.
    'This is done to prevent employer matches from being made.
    Public Normal457Plan As Boolean
    Public IRATaxSpecifiedTaxRate As Decimal
    'Life Expectancy tables and calculations

    'used in the minimum payout test
    Public PayoutOptionError As Boolean 'set to true by validatepayoutprocessor if errors occur
    'NOT used in this version
    Public PayoutDivisor As Decimal
    'Must take is the controlling factor - select the max sources
    Public MayWithdraw As Boolean 'if has accessibiity does not have to be in payout to tap
    Public ElectivePayoutDivisor As Decimal
    Public YearsElectiveMoneyAmount As Decimal
    'A critical flag that controls which source accounts get tapped. Must take forces
    'the account to be tapped but only up to the required amount, not the maximum.
    'Can be used with May take to drain account when it drops below some dollar amount
    Public MustWithdraw As Boolean 'Select one source only from the tree for guarantee of enough money year by year
    Public MustWithdrawAll As Boolean 'select only one source from the tree
    Public OwnerYearsLeft As Short 'Life expectancy of the owner in years
    Public PensionSaveAmount As Decimal
    'Deemed obsolete with the flat tax introduction
    'Used in the annuity calculation procedures for:
    'a) indexing amounts by the specific commencement year and indexing after commencing - this is not a problem - the deferred annuity handles this correctly
    'b) ignoring index for specific commencement year and all payouts would have to be set equal -
    'this is what we do with the deferred commencement year business plan - so this takes care of the other problem
    'We need to keep track of all of the past years' gifts since subsequent
    'gifts have to be checked against them
    'Array storing the running total of 1 year or less bequests per cycle year
    'Array storing the running total of 1 year or less gift premium payments per cycle year
    'Running total of 1 year or less bequests made since cycle start
    'running total of tax paid on the bequests - this is not included in the estate tax calculation
    'and is added directly to tax summary for the year. This is different from estate taxes
    'since it represents gift taxes that comes off the top of the estate rather than
    'estate taxes that are levied after the estate has been calculated (even if those
    'taxes come from the estate itself to pay them)
    Public CumulativeGiftBequests As Decimal
    Public CumulativeGiftTaxPaid As Decimal
    'Running total of 1 year or less insurance premium payment gifts made since cycle start
    Public CumulativeInsurancePremiumPaymentGifts As Decimal
    'running total of tax paid on the bequests - this is not included in the estate tax calculation
    'and is added directly to tax summary for the year. This is different from estate taxes
    'since it represents gift taxes that comes off the top of the estate rather than
    'estate taxes that are levied after the estate has been calculated (even if those
    'taxes come from the estate itself to pay them)
    Public CumulativeInsurancePremiumPaymentGiftTaxPaid As Decimal
    'Accounting variables for allocating deathestate assets to the beneficiary
    'accounts in the cycleend loop

    'Temporary work variable that stores the current IRA balance that a beneficiary IRA is liquidating
    Public IraValueRemaining As Decimal
    'Temporary work variable that stores the current IRA balance's tax obligation return value
    'from a deduction request from a post death inherited IRA distribution that is directed at a
    'taxable account from an IRA account
    Public IraTaxAmountPending As Decimal

    'New variables to keep the totals for distribution to the different classes of beneficairies during
    'the deathestate allocation procedure that runs in cycleend

    'IRA funds are distributed in cycleend according to their IRA rules - total stored in the IRA account
    Public xTotalIraBeneficiaryAvailableAmount As Decimal 'Actual amount of funds that is TAXABLE given to the IRA beneficiary
    Public TotalIraBeneficiaryNetDistribution As Decimal 'actual amount of funds that is NOT TAXED deposited into the non IRA beneficiary's account
    Public TotalIraBeneficiaryWithdrawalTax As Decimal 'the amount of tax needed to be paid by the non IRA beneficiary account and charged by the IRA
    ' the deduction is not made until the cycle end account sweep procedure in cycleend
    Public TotalIraBeneficiaryEstateTax As Decimal 'amount of non capital gain estate tax collected by beneficiary's IRA not included in the IRA's withdrawal tx
    'Non-IRA cash proceeds or receivables as well as tangible assets that have a market value or
    'market value less concomittant selling costs are distributed to non-IRA beneficiaries in cycleend
    'Non-IRA capital gains beneficiary's have their account value as the estate's cumulative value before tax - this is stored in this long term capital gain beneficiary account total

    Public xTotalCapGainBeneficiaryAvailableAmount As Decimal ' This amount corresponds to the dollar total due the long term capital gain beneficiaries
    Public xTotalCapGainBeneficiaryNetDistribution As Decimal 'Column total for beneficiary distributions after withdrawal tx taken from cycle end loop
    Public xTotalCapGainBeneficiaryWithdrawalTax As Decimal 'total of the withdrawal tax withheld from beneficiary distributions of all accounts
    Public xTotalCapGainBeneficiaryEstateTax As Decimal

    '   Non-IRA normal value beneficiary's have their account value reported as their
    'account value after sale at its current market value less selling costs
    'Its corresponding value is stored in the normal value beneficiary account total
    Public xTotalDeferredBeneficiaryAvailableAmount As Decimal ' This amount corresponds to the dollar total due the long term capital gain beneficiaries
    Public xTotalDeferredBeneficiaryNetDistribution As Decimal 'Column total for beneficiary distributions after withdrawal tx taken from cycle end loop
    Public xTotalDeferredBeneficiaryWithdrawalTax As Decimal 'total of the withdrawal tax withheld from beneficiary distributions of all accounts
    Public xTotalDeferredBeneficiaryEstateTax As Decimal

    'Normal estate assets that are not subject to income tax are paid to the estate's beneficiaries in cycleend
    Public xTotalNormalBeneficiaryAvailableAmount As Decimal 'Actual amount of funds that is TAXABLE given to the IRA beneficiary
    Public xTotalNormalBeneficiaryNetDistribution As Decimal 'actual amount of funds that is NOT TAXED deposited into the non IRA beneficiary's account
    Public xTotalNormalBeneficiaryEstateTax As Decimal

    '   Spousal assets that are set up only for IRAs are paid to the estate's spousal beneficiaries in cycleend
    Public xTotalSpousalBeneficiaryDistribution As Decimal 'amount of funds that is tax deferred based on the value of the INHERITED IRA account
    'that goes all into the spousal IRA account. The xbalance/xundistributed total corresponds
    ' to the actual account value of the corresponding account - not its value for distribution to
    'a beneficiary - unless it is a non IRA beneficiary's capital gain account - its value is
    ' set to the value the account had prior to sale - then the capital gain portion is included in estate tax
    Public TotalBeneficiaryEstateTax As Decimal 'amount of non withdrawal estate tax collected by each beneficiary to pay part of the tax bills

    'Death estate account totals, accumulate all of the different account types the estate owned

    'For authorized Iras - normal, roth, deferred, owned by the decedent at death.
    'Current balance of all estate iras as of the beginning of the year after the owner's death
    'corresponds to the earning rate from the prior to death year transferred to either a beneficiary
    'who has a pending distribution as shown in the xtotaliara account that reports on withdrawal taxes and
    'what the owner would receive eventually would pay withholding tax only when he or she accesses the IRA
    'this balance is distributed through totaliranetbalancedistributed to beneficiary iras in the ending allocation procedure
    Public xTotalIraAccountValueRemaining As Decimal
    Public xTotalIraWithdrawalTaxPending As Decimal 'balance of withholding tax immediately paid on any pending iras belonging
    'to beneficiaries that are estate iras - it is just the initial payment based on the last deposit minus the return of cost basis
    'used as an income amount in the beneficiary accounts but is not paid until the beneficiary account is sweeped

    'Current balance of all remaining assets except for IRAs as of the beginning of the year after the owner's death are
    'distributed to beneficiaries either by the catchall account to beneficiary distribution that includes nonowner accounts
    'payment of the account itself AND specific transfers from non Ira assets OR the total balance distribution to every beneficiary
    'that was set up when roundrobin distribution was performed at deathnotice in the datentrysettings routine.
    'This total goes into the estate total tax calculation.

    'All proceeds from the sale of assets remaining in estate as of the beginning of the year after the owner's death
    'plus the estate money account balance is both increased by the result of the killestate routine
    'and reduced as the funds are distributed in the ending allocation procedure
    Public xTotalAssetAccountValueRemaining As Decimal 'This non-IRA estate total corresponds to account's normal balance at cycle end, which is the value that either capital gain or non capital gain beneficiaries get, and values upon which estate tax is taken before distributions - separate taxable estates allocation designates taxable estate amounts that go to capital gain beneficiaries AFTER they pay their share of the withholding tax from the account
    'amount of total money left in the estate at the end of the processing year including the estatemoney account
    'Based upon the xTotalNormalBeneficiaryNetDistribution value, which is the
    'sum of the immediately left to be paid non capital gain beneficiary accounts

    'Amount of withholding tax immediately due from pending withdrawals plus the
    'non deferred beneficiary account tax amount, which revs it up to anticipated total taxes for all assets
    Public xTotalEstateTaxPending As Decimal

    'Other non death related individual Ira and Account related variables

    'Used for traditional ira basis splitting for excess liquidation amounts
    'at year end. To deal with this, one has to have an array that will store the
    'nondeductible asset balance. Since the balance is then liquidated from the
    'bottom up, and the balance never repopulated, the balance begin just allocates
    'its entirity to the cost basis for that year
    Public CurrentIraCostBasis As Decimal
    Public CurrentIraBalance As Decimal
    Public CurrentIraCostBasisToBalanceRatio As Decimal
    Public Dead As Boolean
    Public DeathYear As Integer
    'Semaphore used to keep track of the last deaths processed through the ledger
    Public DeathNoticeJournaled As Boolean
    'Used in the Validate class to set the error flag
    Public IsDisabled As Boolean

    'Allow the user to turn off prosperity and turn on living expense reduction for any (or all) accounts
    'Used in the tree maintenance for new principals
    'First dimension of the tree view
    Public AssetCollection As PlanItem
    'Plan specific data items
    'Program generated plan variables
    'User selected tax act effective years
    'User specified value
    'Deprecated functions, but kept so that old DB will still run
    'corresponds to the index in the file when run thru the montecarlo or historical
    'run is made. Each trial in an n trial run is based on a random start in the data so get the 50th value means run for 50 years
    'from a start year between 1900 and the year that is 50 years before the last lastSP500year stored
    Public DecisionRulesInitialized As Boolean
    Public DecisionRulesProfile As String
    Public DecisionRulesSuccessRate As Decimal
    Public DecisionRulesExceeds As Decimal
    Public DecisionRulesCut As Decimal
    Public DecisionRulesFall As Decimal
    Public DecisionRulesRaise As Decimal
    Public PreservationEnabled As Boolean
    Public ProsperityEnabled As Boolean
    Public FreezingEnabled As Boolean
    Public ParameterDataEditChange As Boolean
    Public SavedDate As String
    Public UserRegistrationDate As String
    Public UserRegistrationCode As String
    Public UserID As String
    Public ExampleFile As Boolean
    Public FileMadeWithThisForecasterVersion As String
    Public FileSavedWithThisForecasterVersion As String
    'Marks an older account that needs a redefined seed
    Public SeedUseIsCorrect As Boolean

    'Data display variables

    'Pending is the instruction priority, success is the shortfall sweep result original priority
    'These are to be used to generate temporary instruction priority changes to create iteratively failed trial runs
    'Upon completed success, they are used to correct the permanent priority by knowing which are iterations of
    'the original and which themselves are original but have no iterations - :)
    'Develop a method of type of Pending Instruction that is registered locally and
    'globally and implement it for all Instructions: Payin, Payout, Transfer, PersonalExpense
    'And/Or changing the sort key so that it uses date ranking and retaining the priority
    'We are constructing a temporary incremental priority scheme for these data classes and other collectibles used in
    'support of the PlanItem/Treeview/item relationship
    'This will make it possible to create temporary instructions and ignore them

    'The only one needed is the changes that can be made permanent
    'original - PendingPriorityAssignedInstruction
    'new - PendingSpecifiedPayoutSequence
    'Used to sort the "Specified sequence of payout" in the treeview
    Public PendingSpecifiedPayoutSequence As Boolean

    'Variables to cross reference windows
    'Should keep track of these values for the sake of the forms so that they don't get created
    'over and over - instead we will have the object keep track of what forms belong to it
    'Pointer to this object's management form
    Public myDisplayForm As Form

    'Data arrays to handle growing series data

    'Graph data for charting one value segmented by growth, principal, and withdrawls
    Private HistogramArray() As String
    'This is the common journal array not the private per year one

    'Graph data for charting two variables against each other - obsolete

    'These variables contain a text label for each variable or series

    'Work variables for general external use
    Public IgnoreNow As Boolean

    'Instruction variables
    'Payin, Payout, Transfer, Beneficiary, DeathSettings, AccountOwnerShip
    'Deposit, Cost, PersonalExpense, SocialSecurity, Pension, OtherIncome,
    'InsurancePremiumPayment, RequiredDistribution

    ''' <summary>
    ''' On a collection item, this flag is copied to each instruction the collection creates through
    ''' GetDataEntryTargetObject button 1.
    ''' </summary>
    Public DistributionFromIRA As Boolean
    Public DistributionHasNoPenaltyTax As Boolean
    ''' <summary>
    ''' On a collection item, this flag is copied to each instruction the collection creates through
    ''' GetDataEntryTargetObject button 1.
    ''' </summary>
    Public DepositToIRA As Boolean
    Public DepositAddsToCostBasis As Boolean

    'Beneficiary instruction variables

    'Deposit variables
    'Used in validation of the yearly contribution limits before deposits or rollovers into the account are allowed
    Public DepositPeriodError As Boolean

    'Transfer variables
    'Indicates that the transfer request should be blocked if the source doesn't have enough
    'principal - transfer only income beyond the minimum required distribution
    Public DoTransferBeforeEarningsCalc As Boolean 'Depreciated value as of Jan.2003

    'Payin variables

    'Payout variables
    'Indicates that the payout request should be blocked if the source doesn't have enough
    'principal - payout only income beyond the minimum required distribution

    'SourceRank variables
    Public AssignedSourceRankYear As Integer
    Public AssignedSourceRank As Integer

    Public ParmChangeReset As Boolean

    'Public Property declarations for the itemization class from MDIMain
    'during the treeview initialization we have to decide which strings will go into what
    'collection. Here are the rules: If toolsbarbutton  = 1 - individual object with instructions,
    'if < 1 individual object with no instructions or a formbutton and if toolstripbutton > 1 then it is
    'the indicator for a collection
    'toolstripbutton > 1 has the rootparent release names in common. This goes into the
    'collectiontreeitem object.
    'The adding of items to the menu still happens off of the Button number and its parsed title.
    'The titles themselves are parsed out of the string and the collections are then stored
    'elsewhere for retrieval when the menu nodes are clicked - namely in the mdi parent.
    'The treeview would then retain each of the oddly named items and the collections and their
    'parent relationships - although we could possibly kill the tree eventually and use for clarity only - control
    'would come from the item dictionary classes which are filled on startup from the users custom profile file.
    'The toolsripbutton properties would also come in as part of that file or be rewritten to it.

    'Beginning of withdrawal variables needed for the personalexpense instruction
    'Retirement variables used only in the personal expense instruction
    Private TotalAssets As Decimal

    'The following code applies to the couple of people management form
    'Pension accounts
    'Beneficiary variables

    ''' <summary>
    ''' The Integer result is used directly as a condition; nonzero counts as True under the
    ''' implicit conversion that Option Strict Off allows.
    ''' </summary>
    Private Declare Function GetInputState Lib "user32" () As Integer

    'This function compares the current object with other similar objects
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        Dim ob As PlanItem

        ' Nothing fails this test as well and goes straight to the exception.
        If TypeOf obj Is PlanItem Then
            'object to object comparison
            ob = CType(obj, PlanItem)
            ' The order depends on CurrentSortTarget at the moment of each comparison, not on the
            ' items themselves. It has to be set before a sort and left unchanged until the sort
            ' completes, or the comparisons will disagree with each other.
            Select Case CurrentSortTarget
                Case Constants.SortTarget.ByTreeviewSequence
                    ' Ascending order. For sequences 3 and 5 the result is negative and 3 sorts
                    ' first; equal sequences give 0.
                    Return Me.TreeviewSequence.CompareTo(ob.TreeviewSequence)
                Case Constants.SortTarget.ByParamChangeEffectiveYear
                    Return Me.ParmChangeEffectiveYear.CompareTo(ob.ParmChangeEffectiveYear)
                Case Constants.SortTarget.NoTarget
                    ' Every pair compares as equal, so the resulting order is whatever the sort
                    ' leaves. Array.Sort and List.Sort are not stable and may reorder the items.
                    Return 0
                Case Else

            End Select
        End If
        ' Reached both when obj is Nothing or not a PlanItem and when CurrentSortTarget holds any
        ' value other than the three handled above, even though the message names only the
        ' parameter.
        Throw New ArgumentException("CompareTo() object parameter is not a correct PlanItem")

    End Function

    'Since this is a long running loop, give control busy as a display
    Public Sub GiveUpControl()

        ' DoEvents pumps the whole message queue, so click and other event handlers can execute
        ' in the middle of the calculation before this returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub
    'This routine controls the error log
    '1. If the currentyear equals 0 then empty the arraylist
    '2. Make sure that the errmsg does not incorporate the integer value of currentyear within it
    '3. Populate the arraylist
    '4. Return true if the errormessage already existed in the arraylist
    Public Sub ClearErrorLog()

        ' Passes year 0 to take the clear branch of ErrorLog. Only this item's list is emptied.
        ErrorLog(0)

    End Sub
    ''' <summary>
    ''' Returns True when the message, with the year removed, was already logged for this item since
    ''' the last clear. Returns False when the message is new, on a clear request, and after an
    ''' exception.
    ''' </summary>
    Public Function ErrorLog(ByVal CurrentYear As Integer, Optional ByVal Header As String = "",
                             Optional ByVal ErrMsg As String = "", Optional ByVal DoNotskip As Boolean = False) As Boolean

        Dim ErrStr As String
        Dim i As Integer

        Try

            ' Because ErrorLog is an instance method, this Static list belongs to each PlanItem
            ' separately. A message seen through one item does not suppress the same message
            ' logged through another item, and ClearErrorLog only empties the list of the item it
            ' is called on.
            Static h As New ArrayList

            'Clear out the error log
            If CurrentYear = 0 Then
                h.Clear()
                Return False
            End If

            'I'm not sure if the errmsg with #### is necessary to compose off of but I leave it for now
            If ErrMsg.IndexOf("####") >= 0 Then
                ErrMsg = ErrMsg.Replace("####", "")
            Else
                ErrMsg = ErrMsg.Replace(vbCrLf, " ")
            End If

            ' Built before the year is stripped from ErrMsg, so the written line still carries the
            ' year, with the header in double quotes.
            ErrStr = CStr(CurrentYear) & ", " & Chr(34) & Header & Chr(34) & " -> " & ErrMsg

            'Remove any false message references since they will mess up the skip from repeat test
            ErrMsg = ErrMsg.Replace(CStr(CurrentYear), " ")

            ' Linear search; each call costs one string comparison per distinct message already
            ' logged for this item.
            For i = 0 To h.Count - 1
                If h.Item(i).ToString = ErrMsg Then
                    ' A repeat is written again only when DoNotskip is set. It is not added to the
                    ' list a second time, and True is returned either way.
                    If DoNotskip Then
                        WriteErrorLog(ErrStr)
                        'Write a space between records in the error log to improve readability
                        WriteErrorLog("")
                    End If
                    Return True
                End If
            Next

            ' The key is stored before the write, so if WriteErrorLog throws, the message still
            ' counts as already logged on later calls.
            h.Add(ErrMsg)
            WriteErrorLog(ErrStr)
            'Write a space between records in the error log to improve readability
            WriteErrorLog("")
            Return False


        Catch ex As Exception
            ' After a failure the function falls through and returns False, the Boolean default,
            ' which callers cannot tell apart from a first-time message. An ErrMsg passed as
            ' Nothing also ends up here through the IndexOf call.
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. ErrorLog.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Function
    'MDIMain invokes menu subs that make new void object instances for every
    'plan item button in both plan menu and profile menu. Each sub is passed the
    'button number "i" and their respective class "pi" and then the executecommand
    'routine invokes this method to get the right object that has been created
    Public Function GetDataEntryTargetObject(ByVal ButtonNumber As Integer) As PlanItem
        ' Stays Nothing for any object type or button number not handled below, including the
        ' reserved button 2 and the result types. Callers must check for Nothing.
        Dim SelectedInstruction As PlanItem = Nothing
        Select Case ObjectType
            Case "summary"
                'Fills in and saves the The Summary Account parameters previously
                'requested from the user through toolstrip buttons
                SelectedInstruction = GetDataEntryTargetObjectFromSummary(ButtonNumber)
            Case "annuity", "account", "insurance", "ira", "pension" 'if this is an account or one of the special accounts
                'then the object will be exactly what we are talking about - namely this particular account
                Select Case ButtonNumber
                    Case 1 'account in a collection that holds only accounts
                        SelectedInstruction = Me
                    Case 2 'no. 1 reserved for this account
                        'do nothing
                    Case 3 'if two, deposit
                        SelectedInstruction = Deposits.AddNewItem(Nothing)
                        If ObjectType = "ira" Then
                            ' Roth IRAs and Roth 401k plans get no DepositToIRA flag. The flag is
                            ' set on the Deposits collection as well as on the new item, so
                            ' deposits later created from that collection's own button 1 inherit
                            ' it.
                            If Not RothIRA And Not Roth401kPlan Then
                                Deposits.DepositToIRA = True
                                SelectedInstruction.DepositToIRA = True
                            End If
                        End If
                    Case 4 'if three, payout
                        SelectedInstruction = Payouts.AddNewItem(Nothing)
                        If ObjectType = "ira" Then
                            ' Set regardless of Roth status, unlike deposits. Setting it on the
                            ' Payouts collection makes items later created from that collection
                            ' inherit it.
                            Payouts.DistributionFromIRA = True
                            SelectedInstruction.DistributionFromIRA = True
                        End If
                    Case 5
                        SelectedInstruction = Transfers.AddNewItem(Nothing)
                        If ObjectType = "ira" Then
                            ' Same rule as payouts: every ira transfer is marked as an IRA
                            ' distribution, on the collection and on the new item.
                            Transfers.DistributionFromIRA = True
                            SelectedInstruction.DistributionFromIRA = True
                        End If
                    Case 6 'if six, payin
                        SelectedInstruction = Payins.AddNewItem(Nothing)
                    Case 7
                        SelectedInstruction = Beneficiaries.AddNewItem(Nothing)
                    Case 8
                        SelectedInstruction = ParmChanges.AddNewItem(Nothing)
                End Select
            Case "person"
                Select Case ButtonNumber
                    Case 1 'account in a collection that holds only accounts
                        SelectedInstruction = Me
                    Case 2 'no. 1 reserved for this account
                        'do nothing
                End Select
            Case "params"
                Select Case ButtonNumber
                    Case 1 'account in a collection that holds only accounts
                        SelectedInstruction = Me
                    Case 2
                        SelectedInstruction = ParmChanges.AddNewItem(Nothing)
                End Select
            ' Result views never yield an edit target.
            Case "planresults", "montecarloresults"
            ' An instruction can only edit itself, through button 1.
            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                Select Case ButtonNumber
                    Case 1 'one in case object is used for an instruction
                        SelectedInstruction = Me
                End Select
            Case "collection" 'if this is a specialized instruction collection then
                'define the instances of a new instruction with the same object options
                Select Case ButtonNumber
                    Case 1 'one in case object is used for an instruction
                        ' The new item comes from this collection's AddNewItem. The flags below
                        ' are copied only when True and are never cleared on the new item.
                        SelectedInstruction = Me.AddNewItem(Nothing)
                        'copy the settings from the collection if it is a special beneficiary distribution 'instruction' type container
                        If DistributionFromIRA Then SelectedInstruction.DistributionFromIRA = True
                        If DepositToIRA Then SelectedInstruction.DepositToIRA = True
                End Select
        End Select

        Return SelectedInstruction

    End Function
End Class
