' Drives how a PlanItem's results are shown, choosing behaviour from the ObjectType string. It
' names the three charts, relabels or removes tab pages, loads RTF help text, draws charts through
' DisplayManager and fills the journal grid. Chart data comes from the YearlyData,
' CalculationResultsData and HistogramDataArray fields, the shared DecisionRules lists and the
' shared Globals.PieChartData array. The Globals.RunningMarketSim and Globals.RunningDecisionRules
' flags change the Monte Carlo labels. DrawChartTwo and DrawChartThree overwrite Title for
' withdrawal rules results, so the chart names built from Title change once either has run.
Partial Class PlanItem
    Implements IComparable

    ''' <summary>
    ''' Zero makes PopulateJournalGrid swap TransactionRecords for a placeholder header row; for
    ''' planresults a nonzero value resizes the array to TransactionRecordCount + 2 elements.
    ''' </summary>
    Public TransactionRecordCount As Integer

    ''' <summary>
    ''' Series drawn as a line chart by DrawChartOne for annuity, account, insurance, ira and
    ''' pension items.
    ''' </summary>
    Private YearlyData() As Globals.GraphData
    ''' <summary>
    ''' Series drawn as a line chart by DrawChartOne for planresults.
    ''' </summary>
    Private CalculationResultsData() As Globals.GraphData

    ''' <summary>
    ''' Histogram bins drawn by DrawChartOne, with ResultsCount, for both Monte Carlo and withdrawal
    ''' rules results.
    ''' </summary>
    Private HistogramDataArray() As Globals.HistogramData

    ''' <summary>
    ''' The Case Else branch covers the plan item types and also summary, person and params, so
    ''' every type gets a non-empty name built from Title.
    ''' </summary>
    Public Function NameChartOne() As String

        Select Case ObjectType

            Case "planresults"
                Return Title & " - Combined Yearly Results"

            Case "montecarloresults"
                Return "Monte Carlo Histogram"

            Case "decisionrulesresults"
                Return "Withdrawal Decision Rules Histogram"

            Case Else
                Return Title & " - Year End Results"

        End Select

    End Function

    ''' <summary>
    ''' Differs from NameChartOne only for decisionrulesresults, where the second chart shows
    ''' expense funding.
    ''' </summary>
    Public Function NameChartTwo() As String

        Select Case ObjectType

            Case "planresults"
                Return Title & " - Combined Yearly Results"

            Case "montecarloresults"
                Return "Monte Carlo Histogram"

            Case "decisionrulesresults"
                Return "Yearly Expense Funding Chart"

            Case Else
                Return Title & " - Year End Results"

        End Select

    End Function

    ''' <summary>
    ''' RunningMarketSim is tested before RunningDecisionRules, so the market simulation name wins
    ''' when both flags are set. Types with no third chart get an empty string.
    ''' </summary>
    Public Function NameChartThree() As String

        Select Case ObjectType

            Case "planresults"
                Return Title & " - Estate Planning Results"

            Case "montecarloresults"
                If Globals.RunningMarketSim Then
                    Return "Market Simulation Histogram"
                ElseIf Globals.RunningDecisionRules Then
                    Return "Withdrawal Rules Histogram"
                Else
                    Return "Monte Carlo Histogram"
                End If

            Case "decisionrulesresults"
                Return "Yearly Portfolio Values Chart"

            Case Else
                Return ""

        End Select

    End Function

    ''' <summary>
    ''' Removes surplus tab pages when there are more than the type needs. Each removal sits behind
    ''' a page count test, so a repeat call after the pages are gone changes nothing. Types that
    ''' have no chart leave the control as it is.
    ''' </summary>
    Public Sub SetChartTabLabels(ByRef TabControlCharts As TabControl)

        Select Case ObjectType

            Case "summary"
                'no chart tab

            Case "annuity", "account", "insurance", "ira", "pension"
                'reset both tabs for plan items
                If TabControlCharts.TabPages.Count > 3 Then
                    ' Page 2 is removed before page 1 so that the indices don't shift. With pages
                    ' A, B, C, D this leaves A and D; removing page 1 first would leave A and C.
                    TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(2))
                    TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(1))
                End If

            Case "person"
                'no chart tab for people

            Case "params"
                'no chart tab for parameters

            Case "planresults"
                ' Only the second page goes, so pages A, B, C, D become A, C, D.
                If TabControlCharts.TabPages.Count > 3 Then
                    TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(1))
                End If

            Case "montecarloresults"
                ' Only RunningMarketSim is tested here. Any other run, including a withdrawal
                ' rules run, labels the first tab Monte Carlo Histogram. Both branches then remove
                ' pages 2 and 1 the same way.
                If TabControlCharts.TabPages.Count > 2 Then
                    If Globals.RunningMarketSim AndAlso TabControlCharts.TabPages.Count > 2 Then
                        TabControlCharts.TabPages(0).Text = "Market Simulation Histogram"
                        TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(2))
                        TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(1))
                    ElseIf TabControlCharts.TabPages.Count > 2 Then
                        TabControlCharts.TabPages(0).Text = "Monte Carlo Histogram"
                        TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(2))
                        TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(1))
                    End If
                End If

            Case "decisionrulesresults"
                ' No count test is made, so the control must still hold at least three pages, or
                ' the indexing throws ArgumentOutOfRangeException.
                TabControlCharts.TabPages(0).Text = "Withdrawal Rules Histogram"
                TabControlCharts.TabPages(1).Text = "Yearly Expense Funding"
                TabControlCharts.TabPages(2).Text = "Yearly Portfolio Values"

            Case Else

        End Select

    End Sub


    ''' <summary>
    ''' Relabels grid tabs. It assumes the pages its type indexes are present, which means two pages
    ''' for planresults and decisionrulesresults.
    ''' </summary>
    Public Sub SetGridTabLabels(ByRef TabControlGrids As TabControl)

        Select Case ObjectType

            Case "planresults"
                TabControlGrids.TabPages(0).Text = "Combined Yearly Results"
                TabControlGrids.TabPages(1).Text = "Estate Planning Results"

            Case "montecarloresults"
                ' The flags are tested in the same order as in NameChartThree, so a market
                ' simulation takes precedence.
                If Globals.RunningMarketSim Then
                    TabControlGrids.TabPages(0).Text = "Market Simulation Probabilities"
                ElseIf Globals.RunningDecisionRules Then
                    TabControlGrids.TabPages(0).Text = "Withdrawal Rules Probabilities"
                Else
                    TabControlGrids.TabPages(0).Text = "Monte Carlo Probabilities"
                End If

                ' The middle page is removed only when there are exactly three. Pages A, B, C
                ' become A, C, and a later call with two pages leaves them alone.
                If TabControlGrids.TabPages.Count = 3 Then TabControlGrids.TabPages.Remove(TabControlGrids.TabPages(1))

            Case "decisionrulesresults"
                TabControlGrids.TabPages(1).Text = "Withdrawal Accounting"

            Case Else


        End Select

    End Sub

    ''' <summary>
    ''' Loads RTF resources into the grid help box and the chart help box. The five plan item types
    ''' share one chart help resource. Types with no help leave both boxes unchanged rather than
    ''' clearing them.
    ''' </summary>
    Public Sub PopulateHelpTextBox( _
    ByRef HelpGridTextBox As RichTextBox, _
    ByRef HelpChartTextBox As RichTextBox)

        Select Case ObjectType

            Case "summary"
                'no help on this object

            Case "annuity"
                HelpGridTextBox.Rtf = My.Resources.MyResources.helpannuityresults1
                HelpChartTextBox.Rtf = My.Resources.MyResources.helpchartresults1

            Case "account"
                HelpGridTextBox.Rtf = My.Resources.MyResources.HelpAccountResults1
                HelpChartTextBox.Rtf = My.Resources.MyResources.helpchartresults1

            Case "insurance"
                HelpGridTextBox.Rtf = My.Resources.MyResources.helpinsuranceresults1
                HelpChartTextBox.Rtf = My.Resources.MyResources.helpchartresults1

            Case "ira"
                HelpGridTextBox.Rtf = My.Resources.MyResources.helpiraresults1
                HelpChartTextBox.Rtf = My.Resources.MyResources.helpchartresults1

            Case "pension"
                HelpGridTextBox.Rtf = My.Resources.MyResources.helppensionresults1
                HelpChartTextBox.Rtf = My.Resources.MyResources.helpchartresults1

            Case "person"
                'no help on this object

            Case "params"
                'no help on this object

            Case "planresults"
                HelpGridTextBox.Rtf = My.Resources.MyResources.helpcalculationresults1
                HelpChartTextBox.Rtf = My.Resources.MyResources.helpchartresults2

            Case "montecarloresults"
                HelpGridTextBox.Rtf = My.Resources.MyResources.helpmontecarloprobabilities
                HelpChartTextBox.Rtf = My.Resources.MyResources.helpmontecarlohistogram

            Case "decisionrulesresults"
                HelpGridTextBox.Rtf = My.Resources.MyResources.helpdecisionrulesnumbers
                HelpChartTextBox.Rtf = My.Resources.MyResources.helpdecisionrulescharts

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Dispatches on ObjectType to a line chart or a histogram. The histogram call also passes
    ''' ResultsCount, the total that the bins are drawn against.
    ''' </summary>
    Public Sub DrawChartOne(ByRef Chart1 As SoftwareFX.ChartFX.Lite.Chart, FormDisplay As FormDisplay)

        Select Case ObjectType

            Case "summary"
                'no chart tab

            Case "annuity", "account", "insurance", "ira", "pension"
                DisplayManager.DrawChart(Chart1, YearlyData, LINECHART, FormDisplay)

            Case "person"
                'no chart tab for people

            Case "params"
                'no chart tab for parameters

            Case "planresults"
                DisplayManager.DrawChart(Chart1, CalculationResultsData, LINECHART, FormDisplay)

            Case "montecarloresults"
                DisplayManager.DrawHistogramChart(Chart1, HistogramDataArray, HISTOGRAM, FormDisplay, ResultsCount)

            Case "decisionrulesresults"
                DisplayManager.DrawHistogramChart(Chart1, HistogramDataArray, HISTOGRAM, FormDisplay, ResultsCount)

            Case Else

        End Select

    End Sub


    ''' <summary>
    ''' Only decisionrulesresults draws anything here; every other type leaves Chart2 untouched.
    ''' </summary>
    Public Sub DrawChartTwo(ByRef Chart2 As SoftwareFX.ChartFX.Lite.Chart, FormDisplay As FormDisplay)

        With FormDisplay
            Dim TheTitle As String
            Select Case ObjectType

                Case "summary"
                    'no chart tab

                Case "annuity", "account", "insurance", "ira", "pension"

                Case "person"
                    'no chart tab for people

                Case "params"
                    'no chart tab for parameters

                Case "planresults"


                Case "montecarloresults"

                Case "decisionrulesresults"
                    ' Changes this item's Title, which NameChartOne, NameChartTwo and
                    ' NameChartThree build their names from, and sets the form's caption.
                    Title = "Withdrawal Rules Simulation"
                    .Text = "Withdrawal Rules Simulation - Profile: " & DecisionRules.TheDecisionRulesProfile

                    TheTitle = "Yearly After-Tax Living Expense Funding In Current Dollars"
                    ' The median payout lists are checked in a fixed order: aggressive, uniform,
                    ' progressive, custom. The first non-empty list is drawn together with the
                    ' payout dictionary as chart 2. If all four are empty, a fan graph of the
                    ' dictionary is drawn alone.
                    If DecisionRules.AggressiveMedianPayOutPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart2, DecisionRules.AggressiveMedianPayOutPV, TheTitle, FormDisplay, DecisionRules.PayOutDictionary, 2)
                    ElseIf DecisionRules.UniformMedianPayOutPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart2, DecisionRules.UniformMedianPayOutPV, TheTitle, FormDisplay, DecisionRules.PayOutDictionary, 2)
                    ElseIf DecisionRules.ProgressiveMedianPayOutPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart2, DecisionRules.ProgressiveMedianPayOutPV, TheTitle, FormDisplay, DecisionRules.PayOutDictionary, 2)
                    ElseIf DecisionRules.CustomMedianPayOutPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart2, DecisionRules.CustomMedianPayOutPV, TheTitle, FormDisplay, DecisionRules.PayOutDictionary, 2)
                    Else
                        DisplayManager.DrawFanGraph(Chart2, DecisionRules.PayOutDictionary, TheTitle, FormDisplay)
                    End If

                Case Else

            End Select
        End With

    End Sub

    ''' <summary>
    ''' Draws the third chart: portfolio values for withdrawal rules results and an estate pie chart
    ''' for planresults. Other types draw nothing.
    ''' </summary>
    Public Sub DrawChartThree(ByRef Chart3 As SoftwareFX.ChartFX.Lite.Chart, FormDisplay As FormDisplay)

        With FormDisplay
            Dim TheTitle As String

            Select Case ObjectType

                Case "decisionrulesresults"
                    Title = "Withdrawal Rules Simulation"
                    .Text = "Withdrawal Rules Simulation - Profile: " & DecisionRules.TheDecisionRulesProfile

                    TheTitle = "Yearly Portfolio Values In Current Dollars"
                    ' Uses the same priority order as DrawChartTwo, but with the portfolio lists
                    ' and dictionary and chart number 3.
                    If DecisionRules.AggressiveMedianPortfolioPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart3, DecisionRules.AggressiveMedianPortfolioPV, TheTitle, FormDisplay, DecisionRules.PortfolioDictionary, 3)
                    ElseIf DecisionRules.UniformMedianPortfolioPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart3, DecisionRules.UniformMedianPortfolioPV, TheTitle, FormDisplay, DecisionRules.PortfolioDictionary, 3)
                    ElseIf DecisionRules.ProgressiveMedianPortfolioPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart3, DecisionRules.ProgressiveMedianPortfolioPV, TheTitle, FormDisplay, DecisionRules.PortfolioDictionary, 3)
                    ElseIf DecisionRules.CustomMedianPortfolioPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart3, DecisionRules.CustomMedianPortfolioPV, TheTitle, FormDisplay, DecisionRules.PortfolioDictionary, 3)
                    Else
                        DisplayManager.DrawFanGraph(Chart3, DecisionRules.PortfolioDictionary, TheTitle, FormDisplay)
                    End If

                Case "planresults"
                    ' Fills slots 0 to 7 of the shared Globals.PieChartData array, so the array
                    ' must hold at least eight entries. Each draw overwrites whatever an earlier
                    ' draw left there. Each slot gets an amount from Calculation, a legend, a
                    ' screen colour and a separate Excel colour index.
                    Globals.PieChartData(0).DataPointValue = Calculation.PieChartNetEstateAmount
                    Globals.PieChartData(0).DataPointLegend = "Net Estate"
                    Globals.PieChartData(0).DataPointColor = Color.LightSkyBlue
                    Globals.PieChartData(0).DataPointExcelColor = 23


                    'Gift Tax group
                    Globals.PieChartData(1).DataPointValue = Calculation.PieChartEstateTaxAmount
                    Globals.PieChartData(1).DataPointLegend = "Estate Tax"
                    Globals.PieChartData(1).DataPointColor = Color.Tomato
                    Globals.PieChartData(1).DataPointExcelColor = 46

                    Globals.PieChartData(2).DataPointValue = Calculation.PieChartNetGiftAmount
                    Globals.PieChartData(2).DataPointLegend = "Net Gifts"
                    Globals.PieChartData(2).DataPointColor = Color.Gold
                    Globals.PieChartData(2).DataPointExcelColor = 44

                    Globals.PieChartData(3).DataPointValue = Calculation.PieChartGiftTaxAmount
                    Globals.PieChartData(3).DataPointLegend = "Gift Taxes"
                    Globals.PieChartData(3).DataPointColor = Color.IndianRed
                    Globals.PieChartData(3).DataPointExcelColor = 3

                    Globals.PieChartData(4).DataPointValue = Calculation.PieChartInsurancePremiumGifts
                    Globals.PieChartData(4).DataPointLegend = "Insurance Premiums"
                    Globals.PieChartData(4).DataPointColor = Color.Lime
                    Globals.PieChartData(4).DataPointExcelColor = 43

                    Globals.PieChartData(5).DataPointValue = Calculation.PieChartInsurancePremiumsGiftTax
                    Globals.PieChartData(5).DataPointLegend = "Insurance Premium Gift Taxes"
                    Globals.PieChartData(5).DataPointColor = Color.Chocolate
                    Globals.PieChartData(5).DataPointExcelColor = 9

                    Globals.PieChartData(6).DataPointValue = Calculation.PieChartInsurancePayout
                    Globals.PieChartData(6).DataPointLegend = "Insurance Benefit Payout"
                    Globals.PieChartData(6).DataPointColor = Color.RosyBrown
                    Globals.PieChartData(6).DataPointExcelColor = 29

                    Globals.PieChartData(7).DataPointValue = Calculation.PieChartIrrevocableTrustGain
                    Globals.PieChartData(7).DataPointLegend = "Trust Appreciation"
                    Globals.PieChartData(7).DataPointColor = Color.Silver
                    Globals.PieChartData(7).DataPointExcelColor = 15
                    ' The whole shared array is passed, so all eight slots become pie segments,
                    ' including any whose amount is zero.
                    DisplayManager.DrawPieChart(Chart3, Globals.PieChartData, PIECHART, FormDisplay)

                Case Else

            End Select
        End With

    End Sub


    ''' <summary>
    ''' Builds the tab-delimited rows in TransactionRecords and hands them to
    ''' DisplayManager.PopulateGrid, along with a different integer per type.
    ''' </summary>
    Public Sub PopulateJournalGrid(ByRef DataGrid As DataGridView)

        Select Case ObjectType

            Case "summary"
                'no journal display for summary

            Case "annuity", "account", "insurance", "ira", "pension"
                ' ReDim TransactionRecords(2) makes indices 0 to 2. Row 0 is a header, row 1 is an
                ' N/A row and row 2 stays Nothing. With a nonzero count, the existing array is
                ' passed on unchanged.
                If TransactionRecordCount = 0 Then
                    ReDim TransactionRecords(2)
                    TransactionRecords(0) = "Year" & vbTab & "Amount" & vbTab & "Event"
                    TransactionRecords(1) = "N/A" & vbTab & "N/A" & vbTab & "N/A"
                End If
                DisplayManager.PopulateGrid(DataGrid, 2, TransactionRecords)

            Case "person"
                'no journal for people

            Case "params"
                'no journal for parameters

            Case "planresults"
                If TransactionRecordCount = 0 Then
                    ReDim TransactionRecords(2)
                    TransactionRecords(0) = "Year" & vbTab & "Amount" & vbTab & "Event"
                    TransactionRecords(1) = "N/A" & vbTab & "N/A" & vbTab & "N/A"
                Else
                    ' Resizes while keeping the contents. For example, a count of 10 gives indices
                    ' 0 to 11, so any records past index 11 are dropped and missing slots stay
                    ' Nothing.
                    ReDim Preserve TransactionRecords(TransactionRecordCount + 1)
                End If
                DisplayManager.PopulateGrid(DataGrid, 3, TransactionRecords)

            Case "montecarloresults"
                'no journal in montecarlo

            Case "decisionrulesresults"
                ' Records are collected into a fixed buffer of 201 slots (indices 0 to 200), so
                ' more than 201 withdrawal accounting rows would throw IndexOutOfRangeException.
                Dim i As Integer = 0
                Dim TheColumn1 As String = ""
                Dim TheColumn2 As String = ""
                ReDim TransactionRecords(200)
                Dim ARecord As WithdrawalAccountingRowData
                For Each ARecord In DecisionRules.WithdrawalAccounting
                    ' Each row joins item and value with a tab, and the padding strings are
                    ' appended to each part.
                    TransactionRecords(i) = ARecord.Item & TheColumn1 & vbTab & ARecord.Value & TheColumn2
                    i = i + 1
                    ' The padding is set only after the first row has been written, so row 0 is
                    ' unpadded and every later row gets the spaces.
                    TheColumn1 = "   "
                    TheColumn2 = "                 "
                Next
                ' The buffer is trimmed to upper bound i. Five rows give indices 0 to 5, with
                ' index 5 left Nothing; no rows give a single Nothing element.
                ReDim Preserve TransactionRecords(i)
                DisplayManager.PopulateGrid(DataGrid, 7, TransactionRecords)

            Case Else

        End Select
    End Sub

End Class
