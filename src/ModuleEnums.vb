''' <summary>
''' Transaction codes of the yearly calculation. Each value is the Case label that the account
''' handlers (ModuleCalculation2's Annuity, Account, Insurance, Ira and Pension files) and the
''' payin and payout collectors select on.
''' </summary>
Module ModuleEnums

    ' Steps of the yearly cycle, as DoTheCalculations hands them to DoAllAccountsTransaction.
    Public Enum TransType
        Initialize = 1
        SetupNextYear = 2
        ShowYearEndValues = 3
        DoTransfersAndWithdrawals = 5
        CalculateExpenses = 12
        PayDeposits = 15
        GetEarnings = 16
        PayLoanInterest = 17
        ProcessDeathBenefitsPaidNextYear = 20
        PayNondeficients = 21
        TransferOut = 22
        TransferOutBeforeDeposits = 24
        TransferIn = 26
        GetUnrestrictedPayment = 41
        GetPayment = 42
        WithdrawFunds = 43
        GetRequiredMinimumDistributions = 45
        PayTransfers = 62
    End Enum

    ' IRA handler codes (IraAcctCalc).
    Public Enum TransCodes
        InitializeTransferAccount = 1
        GetParmInfo = 2
        YearEndProcessing = 3
        XCurrentPayout = 5
        MakeContributions = 6
        OwnerWithdrawaAllMoney = 12
        AccountMultiplier = 15
        CalculateEarnings = 16
        Rollover = 17
        DeathWithdrawal = 21
        Transfer = 22
        AccountMaxCheck = 24
        ReceiveTransfer = 26
        AddTransferIn = 41
        CollectPayouts = 43
        CollectIRASustainedPayout = 44
        CollectIRAElectivePayout = 45
        CollectIRAMustWithdrawAmount = 46
        CollectIRARequiredMinPayout = 47
        XPayLtcPremiumFromIraA = 51
        XPayLtcPremiumFromIraMinDist = 52
        XPayLtcPremiumFromIraSustained = 53
        XPayLtcPremiumFromIraRule = 55
        TestForTaxCalc = 60
        CollectTransferIn = 62
    End Enum

    ' Pension handler codes (PensionAcctCalc). Codes above 1000 are never sent by the cycle.
    Public Enum TransactionCodes
        StartingBalance = 1
        BeginAYear = 2
        EndOfTheYear = 3
        FinalizeResults = 5
        SpecialAccountDeposit = 42
        ProcessContributions = 1001
        TransferIn
        ReceivedAnteRemDeposit
        SaveTimeWithdrawal
        RetirementPayout
        MakeAnteRemittumDeposit
        MakeDistribution
        ReceivedFromSaveTime
        ReceivedSpawThreshold
        ReceivedHomeInsAmount
        LowerCashReserves
        RaiseCashReserves
        MakeSaveTimeDeposit
        MakeSpawDeposit
        PayNoncashExpense
        ReceiveNoncashIncome
        FlatDollarPayout
        PensionAddedSource
        CreateInsurancePolicy
    End Enum

    ' Codes that CollectPayins and GetTaxAmountOnPayoutAndAdjustCostBasis test.
    Public Enum TI
        CostAmountListed = 12
        AllocateCollectedPayoutGap = 26
        RecalculateInvestmentsForInflation = 41
        MoneyReceivedFromSaleOfAsset = 62
    End Enum

    ' TestPayoutSources returns the number of living sources of payout funds.
    Public Enum TestPayoutSourcesResult
        ThereAreNoSources = 0
    End Enum

    Public Enum YesNoType
        ynNo = 0
        ynYes = 1
    End Enum

End Module
