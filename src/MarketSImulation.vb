''' <summary>
''' Supplies per-year market returns to a simulation by walking a shared index through fixed return
''' tables, and draws a randomized COLA around a given yearly value.
''' InitializeMarketSimulationParameters must run first; SetNextMarketSimulationTrialParameters then
''' picks each trial's starting index, and SetNextYearMarketSimulationParameters advances it one
''' step per simulated year. GetMarketSimulationROI reads the table for an account's asset class at
''' the current index, so every account sees the same position in the tables for a given year.
''' </summary>
Module MarketSimulation
    Public Const SP500Name As String = "S&P 500 (US Stocks)"
    Public Const EAFEName As String = "EAFE (Foreign Stocks)"
    Public Const Bond10YrName As String = "Bonds (10-Yr Treasury Notes)"
    Public Const GSCIName As String = "GSCI (Commodities)"
    Public Const NAREITName As String = "NAREIT (Real Estate)"
    Public Const CashName As String = "Cash (Money Market)"
    Public Const CustomRateName As String = "Custom (Enter Rates Above)"
    ''' <summary>
    ''' Each of these six names has its own case in GetMarketSimulationROI; any name not listed
    ''' there, CustomRateName included, takes the Case Else branch.
    ''' </summary>
    Public MarketSimulationAssetClassNames() As String = {SP500Name, EAFEName, Bond10YrName, GSCIName, NAREITName, CashName}
    Public DecisionRulesAssetClassNames() As String = {SP500Name, Bond10YrName, CashName, CustomRateName}
    ''' <summary>
    ''' Declared without an initializer, so it stays Nothing until some caller assigns it.
    ''' </summary>
    Public AssetClassNames() As String

    Dim SPYearlyPerformance() As Decimal = { _
       0.1682, 0.1037, 0.1102, -0.0807, 0.4233, 0.2624, -0.0219, -0.1362, 0.3183, _
       0.0676, -0.0402, 0.1988, -0.1181, 0.1868, 0.1298, 0.0906, -0.1298, 0.2009, _
       0.0655, -0.1145, 0.001, 0.1028, 0.1563, -0.171, -0.2956, _
       0.3113, 0.1914, -0.1136, -0.0032, 0.1249, 0.2576, -0.1003, _
       0.1512, 0.1723, 0.0141, 0.2638, 0.1532, 0.0259, 0.1241, 0.2725, -0.0658, _
       0.2635, 0.0447, 0.0703, -0.0147, 0.3411, 0.2027, 0.3102, 0.2667, 0.1951, _
       -0.1014, -0.1304, -0.2337, 0.2639, 0.09, 0.0301, 0.128, 0.0381}

    Dim SP500() As Decimal = { _
        0.1899, -0.1469, -0.2647, 0.3723, 0.2393, -0.0716, 0.0657, 0.1861, _
        0.325, -0.0492, 0.2155, 0.2256, 0.0627, 0.3173, 0.1867, 0.0525, 0.1661, _
       0.3169, -0.031, 0.3046, 0.0762, 0.1008, 0.0132, 0.3758, 0.2296, _
       0.3336, 0.2858, 0.2104, -0.091, -0.1189, -0.221, 0.2868, 0.1088, 0.0491, _
       0.158, 0.055}

    Dim EAFE() As Decimal = { _
       0.376, -0.1417, -0.2215, 0.371, 0.0374, 0.1942, 0.343, 0.0618, _
       0.2443, -0.0103, -0.0086, 0.2461, 0.0786, 0.5672, 0.6994, 0.2493, 0.2859, _
       0.108, -0.232, 0.125, -0.1185, 0.3294, 0.0806, 0.1155, 0.0636, 0.0206, _
       0.2033, 0.273, -0.1396, -0.2121, -0.1566, 0.3917, 0.207, 0.1402, 0.2686, _
       0.1157}

    Dim Bond10Yr() As Decimal = { _
       0.0239, 0.033, 0.04, 0.0552, 0.1556, 0.0038, -0.0126, 0.0126, -0.0248, _
       0.0404, 0.4428, 0.0129, 0.1529, 0.3227, 0.2239, -0.0303, 0.0684, 0.1854, _
       0.0774, 0.1936, 0.0734, 0.1306, -0.0732, 0.2594, 0.0013, 0.1202, 0.1445, _
       -0.0751, 0.1722, 0.0551, 0.1515, 0.0054, 0.0459, 0.0316, 0.0236, 0.1017}

    Dim GSCI() As Decimal = { _
       0.4243, 0.7496, 0.3951, -0.1722, -0.1192, 0.1037, 0.3161, 0.3381, 0.1108, _
       -0.2301, 0.1156, 0.1626, 0.0105, 0.1001, 0.0204, 0.2377, 0.2793, 0.3828, _
       0.2908, -0.0613, 0.0442, -0.1233, 0.0534, 0.2024, 0.3396, -0.1407, -0.3575, _
       0.4092, 0.4974, -0.3193, 0.3207, 0.2072, 0.1728, 0.2555, -0.1504, 0.3384}

    Dim NAREIT() As Decimal = { _
        0.1119, -0.2722, -0.4223, 0.3634, 0.4897, 0.1908, -0.0164, 0.3053, 0.2802, _
       0.0858, 0.3164, 0.2547, 0.1482, 0.0592, 0.1918, -0.1067, 0.1136, -0.0181, _
       -0.1735, 0.3568, 0.1218, 0.1855, 0.0081, 0.1831, 0.3575, 0.1886, -0.1882, _
       -0.0648, 0.2589, 0.155, 0.0522, 0.3847, 0.3041, 0.0829, 0.3435, -0.1783}

    Dim SP500Variance As Decimal = 0.0282
    Dim EAFEVariance As Decimal = 0.0456
    Dim Bond10YrVariance As Decimal = 0.0117
    Dim GSCIVariance As Decimal = 0.0588
    Dim NAREITVariance As Decimal = 0.0413

    Dim SP500Average As Decimal = 0.1254
    Dim EAFEAverage As Decimal = 0.1377
    Dim Bond10YrAverage As Decimal = 0.0874
    Dim GSCIAverage As Decimal = 0.1446
    Dim NAREITAverage As Decimal = 0.1237

    ''' <summary>
    ''' Indexes run from 0 to 11, twelve positions in all; every table has more than twelve entries,
    ''' so lookups never go past an array's end.
    ''' </summary>
    Dim MaxIndex As Integer = 11
    Dim CurrentIndex As Integer
    Dim testCurrentIndex As Integer
    Dim AvailableIndexes As New List(Of Integer)
    Dim StartTrialIndex As Integer

    Public Sub InitializeMarketSimulationParameters()
        ' Emptying the list makes the next call refill it and reset StartTrialIndex, which
        ' restarts the trial sequence.
        AvailableIndexes.Clear()
        SetNextMarketSimulationTrialParameters()
    End Sub

    Public Sub SetNextMarketSimulationTrialParameters()
        ' The list acts only as a reset flag here: once filled, later calls skip this block and
        ' just advance the starting index.
        If AvailableIndexes.Count = 0 Then
            For I As Integer = 0 To MaxIndex
                AvailableIndexes.Add(I)
            Next I
            StartTrialIndex = Rand(0, AvailableIndexes.Count - 1)
            StartTrialIndex = 1
        End If

        ' Wraps the start around, so after a trial starting at 11 the next one starts at 0.
        If StartTrialIndex > MaxIndex Then
            StartTrialIndex = 0
        End If
        CurrentIndex = StartTrialIndex
        ' Each trial starts one position after the previous one. For example, a start of 1 gives
        ' the first trial index 1 and the next trial index 2.
        StartTrialIndex = StartTrialIndex + 1
    End Sub
    Public Sub SetNextYearMarketSimulationParameters()
        ' Years walk the tables in order and wrap after MaxIndex: a trial starting at 10 uses 10,
        ' 11, 0, 1, and so on.
        CurrentIndex = CurrentIndex + 1
        If CurrentIndex > MaxIndex Then CurrentIndex = 0
    End Sub
    'COLA Normal Distribution Function
    Public Function GetMarketSimulationCOLA(ByVal ThisYearCola As Decimal) As Decimal
        ' The value is rounded to three decimal places, so 0.02567 becomes 0.026.
        Return Math.Round(Normal_Distribution(CDbl(ThisYearCola), CDbl(Parameters.COLAsd), Int32.MaxValue, Int32.MaxValue), 3)
    End Function

    Public Function GetMarketSimulationROI(ByVal CurrentYear As Integer, ByVal AcctObject As PlanItem) As Decimal
        Dim MarketROI As Decimal
        Dim AccountROI As Decimal
        Dim AccountSD As Decimal
        With AcctObject
            AccountROI = .ROIForThisAccount
            AccountSD = .SpecificSDForThisAccountROI
            ' The result depends only on the asset class and CurrentIndex. The account's own rate
            ' and deviation are read above but do not affect it.
            Select Case .MarketSimulationAssetClassName

                Case SP500Name
                    ' Math.Round on a Decimal keeps three places, so 0.1899 yields 0.190.
                    MarketROI = Math.Round(SP500(CurrentIndex), 3)

                Case EAFEName
                    MarketROI = Math.Round(EAFE(CurrentIndex), 3)

                Case Bond10YrName
                    MarketROI = Math.Round(Bond10Yr(CurrentIndex), 3)

                Case GSCIName
                    MarketROI = Math.Round(GSCI(CurrentIndex), 3)

                Case NAREITName
                    MarketROI = Math.Round(NAREIT(CurrentIndex), 3)

                Case CashName
                    ' Cash never varies with the index and always earns a flat 3%.
                    MarketROI = 0.03

                Case Else
                    ' Unrecognized class names fall back to the S&P 500 table.
                    MarketROI = Math.Round(SP500(CurrentIndex), 3)

            End Select
        End With
        Return MarketROI
    End Function

End Module
