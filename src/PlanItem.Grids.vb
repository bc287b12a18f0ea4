' Turns a PlanItem's data into tab-separated text rows and sends them to a grid, an Excel sheet or
' a print list. PopulateResultGrid picks its rows by ObjectType: account-like and pension items
' show YearEndRecords, or a heading plus an N/A row if no calculation has run. Plan results are
' built row by row from CalculationResultsData. Monte Carlo and decision-rule results are sorted
' into a cumulative probability table and a 20-bin histogram, merged side by side in JournalArray.
' The other three routines point a new LineManager at their target and let FormatDisplayLines fill
' it.
#Region " Imports "
Imports System
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Convert
Imports System.Data.SqlClient
Imports Forecaster3.Globals
Imports Forecaster3.Utility
Imports Forecaster3.DisplayManager
Imports VB = Microsoft.VisualBasic
#End Region

Partial Friend Class PlanItem : Implements IComparable

#Region " Declarations "

    ''' <summary>
    ''' Per-year totals; the planresults branch below reads same-named fields from each
    ''' CalculationResultsData entry to build its rows.
    ''' </summary>
    Public YearsStartingBalance As Decimal
    Public YearsNetPayout As Decimal
    Public YearsEndingBalance As Decimal
    'Used for displaying Period by Period Results
    Private ResultRecordCount As Integer

    ''' <summary>
    ''' Text for the first row of the probability table in the Monte Carlo branch; HeadingCol1 is
    ''' also used when every result is equal.
    ''' </summary>
    Private HeadingCol1 As String
    Private HeadingCol2 As String

#End Region

#Region " Routines "

#Region " Display Routines "

    ''' <summary>
    ''' Builds tab-separated rows for this item and passes them, with a numeric argument that
    ''' differs per branch, to PopulateGrid. Summary, person and params items return without
    ''' touching the grid, as does a Monte Carlo item with no results.
    ''' </summary>
    Public Sub PopulateResultGrid(ByRef DataGrid As DataGridView)

        'Uses the provided year end record array or monte carlo results to populate a datagrid
        Dim CashFlowType As String
        Dim MinResultAbove0 As Decimal
        Dim outstring As String, Column As Integer
        Dim DataInterval As Decimal, ResultsBreakdown() As Single, RangeCounts() As Single
        Dim Index As Integer, DataCounter As Integer, ArrayLocation As Integer
        Dim Percentage As Single, ProbabilityString As String, PercentageSum As Single
        Dim maxx As Integer, WhileCounter As Integer
        Dim HistogramJournal() As String

        Select Case Me.ObjectType
            Case "summary"
                Exit Sub
            Case "annuity", "account", "insurance", "ira"
                CashFlowType = ""
                ' Until a calculation has run, YearEndRecords is replaced by a heading row and one
                ' N/A row. ReDim (2) makes three slots, and only slots 0 and 1 are filled here.
                If Not CalculationDone Then
                    ReDim YearEndRecords(2)
                    ' The third column heading depends on how gains are taxed: "Asset Gain" when
                    ' TaxNormalLongTermRealizedGains is set, otherwise "Earnings".
                    If TaxNormalLongTermRealizedGains Then
                        CashFlowType = "Asset Gain"
                    Else
                        CashFlowType = "Earnings"
                    End If
                    YearEndRecords(0) = "Year" & ControlChars.Tab _
                    & "Start Balance" & ControlChars.Tab _
                    & CashFlowType & ControlChars.Tab _
                    & "Receipts" & ControlChars.Tab _
                    & "Tax Payments" & ControlChars.Tab _
                    & "Transfers Out" & ControlChars.Tab _
                    & "Retiree Payout" & ControlChars.Tab _
                    & "End Balance"

                    YearEndRecords(1) = "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A"
                End If
                ' When CalculationDone is true, YearEndRecords goes to the grid exactly as the
                ' calculation left it.
                PopulateGrid(DataGrid, 1, YearEndRecords)
            Case "pension"
                If Not CalculationDone Then
                    ReDim YearEndRecords(2)
                    YearEndRecords(0) = "Year" & ControlChars.Tab _
                    & "Income" & ControlChars.Tab _
                    & "Tax Payment" & ControlChars.Tab _
                    & "Retiree Payout"

                    YearEndRecords(1) = "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A"
                End If
                PopulateGrid(DataGrid, 5, YearEndRecords)
            Case "person", "params"
                Exit Sub
            Case "planresults" 'PeriodByPeriod
                ' With no recorded years, only the heading and N/A rows are shown. Otherwise the
                ' array holds rows 0..ResultRecordCount, and ReDim Preserve resizes
                ' CalculationResultsData to the same bound while keeping its entries.
                If ResultRecordCount = 0 Then
                    ReDim CalculationResults(2)
                Else
                    ReDim CalculationResults(ResultRecordCount)
                    ReDim Preserve CalculationResultsData(ResultRecordCount)
                End If
                CalculationResults(0) = "Year" & ControlChars.Tab _
                & "Start Balance" & ControlChars.Tab _
                & "Additions" & ControlChars.Tab _
                & "Other Payouts" & ControlChars.Tab _
                & "Retiree Payout" & ControlChars.Tab _
                & "End Balance"

                CalculationResults(1) = "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A" & ControlChars.Tab _
                                            & "N/A"

                ' Row 1's N/A text is overwritten on the first pass whenever there is at least one
                ' record. Other Payouts is YearsExpenses minus YearsNetPayout, so expenses of
                ' 50,000 with a net payout of 30,000 show 20,000. The format rounds to whole
                ' numbers with thousands separators: 1234567.8 becomes "1,234,568".
                For Counter As Integer = 1 To ResultRecordCount
                    CalculationResults(Counter) = _
                                    Format(CalculationResultsData(Counter).CurrentYear, "") & ControlChars.Tab _
                                    & Format(CalculationResultsData(Counter).YearsStartingBalance, "###,###,###,##0") & ControlChars.Tab _
                                    & Format(CalculationResultsData(Counter).YearsAdditions, "###,###,###,##0") & ControlChars.Tab _
                                    & Format(CalculationResultsData(Counter).YearsExpenses - CalculationResultsData(Counter).YearsNetPayout, "###,###,###,##0") & ControlChars.Tab _
                                    & Format(CalculationResultsData(Counter).YearsNetPayout, "###,###,###,##0") & ControlChars.Tab _
                                & Format(CalculationResultsData(Counter).YearsEndingBalance, "###,###,###,##0")
                Next

                PopulateGrid(DataGrid, 4, CalculationResults)
            Case "montecarloresults", "decisionrulesresults"
                If ResultsCount = 0 Then
                    Exit Sub
                End If
                ArrayLocation = 0
                MinResultAbove0 = 0
                ' Results is trimmed to ResultsCount entries and sorted ascending. Everything
                ' below relies on Results(0) being the minimum and Results(maxx) the maximum.
                maxx = ResultsCount - 1
                ReDim Preserve Results(maxx)
                Array.Sort(Results)

                'Initialize
                WhileCounter = 10
                ' The first pass uses 10 equal buckets. ResultsBreakdown(k) is the upper edge of
                ' bucket k, so the last edge equals the maximum. For example, min 0 and max
                ' 1,000,000 give edges 100,000, 200,000 … 1,000,000.
                ReDim ResultsBreakdown(WhileCounter - 1)
                ReDim RangeCounts(WhileCounter - 1)

                For DataCounter = 0 To WhileCounter - 1 : RangeCounts(DataCounter) = 0 : Next

                DataInterval = CDec(Results(maxx) - Results(0)) / (WhileCounter)
                For DataCounter = 0 To WhileCounter - 1 : ResultsBreakdown(DataCounter) = CSng(Results(0) + DataInterval * (DataCounter + 1)) : Next

                ' Because the array is sorted, the first positive value seen is the smallest one.
                ' ArrayLocation ends up as the number of results that are exactly zero.
                For DataCounter = 0 To maxx
                    'Find first value above 0
                    If Results(DataCounter) = 0 Then
                        ArrayLocation += 1
                    ElseIf Results(DataCounter) > 0 AndAlso MinResultAbove0 = 0 Then
                        MinResultAbove0 = Results(DataCounter)
                    End If

                    ' At or below the first edge goes to bucket 0, and at or above edge 8 (900,000
                    ' in the example) goes to bucket 9. Anything else is found by scanning buckets
                    ' 1–8 with a half-open range (lower, upper], so 250,000 lands in bucket 2.
                    If CSng(Results(DataCounter)) <= ResultsBreakdown(0) Then
                        RangeCounts(0) += 1
                    ElseIf CSng(Results(DataCounter)) >= ResultsBreakdown(WhileCounter - 2) Then
                        RangeCounts(WhileCounter - 1) += 1
                    Else
                        For Index = 1 To WhileCounter - 2
                            If ResultsBreakdown(Index - 1) < Results(DataCounter) AndAlso Results(DataCounter) <= ResultsBreakdown(Index) Then
                                RangeCounts(Index) += 1
                                Exit For
                            End If
                        Next
                    End If
                    GiveUpControl()
                Next

                ' When every result is equal there are no meaningful buckets. The table is then
                ' just the heading and a single near-certain row.
                If Results(0) = Results(maxx) Then
                    ReDim JournalArray(1)
                    JournalArray(0) = HeadingCol1 & ControlChars.Tab & "That Estate Is"
                    JournalArray(1) = "close to 100%" & ControlChars.Tab & Format(Results(0), "###,###,###,##0")
                    Index = 1
                Else
                    ' Sized for the heading, the "close to 0%" row, nine bucket rows, an optional
                    ' Par row and one or two closing rows. One extra slot is added when some
                    ' results are zero; unused slots are trimmed afterwards.
                    If ArrayLocation = 0 Then
                        ReDim JournalArray(WhileCounter + 3)
                    Else
                        ReDim JournalArray(WhileCounter + 4)
                    End If
                    PercentageSum = 0
                    JournalArray(0) = HeadingCol1 & ControlChars.Tab & HeadingCol2
                    JournalArray(1) = "close to 0%" & ControlChars.Tab & Format(Results(maxx), "###,###,###,##0")
                    Index = 1

                    ' Walks the buckets from highest to lowest, adding each bucket's count to
                    ' PercentageSum. Each row is therefore the share of results above that
                    ' bucket's lower edge. With 100 results and 5 in the top bucket, the first row
                    ' pairs 0.05 with edge 8.
                    For DataCounter = WhileCounter To 2 Step -1
                        Index += 1
                        PercentageSum += RangeCounts(DataCounter - 1)
                        Percentage = PercentageSum / ResultsCount
                        ProbabilityString = GetPercentString(Percentage)

                        ' The Par row is inserted only when MonteCarloTarget lies strictly inside
                        ' the current bucket. It carries the same cumulative share as that
                        ' bucket's row, and Index moves so the bucket row follows it.
                        If MonteCarloTarget > 0 AndAlso ResultsBreakdown(DataCounter - 2) < CSng(MonteCarloTarget) AndAlso CSng(MonteCarloTarget) < ResultsBreakdown(DataCounter - 1) Then
                            JournalArray(Index) = "Par=" & ProbabilityString & ControlChars.Tab & Format(MonteCarloTarget, "###,###,###,##0")
                            Index += 1
                        End If
                        JournalArray(Index) = ProbabilityString & ControlChars.Tab & Format(ResultsBreakdown(DataCounter - 2), "###,###,###,##0")
                    Next

                    ' Closing rows: with no zero results, the minimum is reached 100% of the time.
                    ' Otherwise one row gives the nonzero share next to the smallest positive
                    ' result, and another gives the zero share.
                    Index += 1
                    If ArrayLocation = 0 Then
                        JournalArray(Index) = "100%" & ControlChars.Tab & Format(Results(0), "###,###,###,##0")
                    Else
                        JournalArray(Index) = GetPercentString((ResultsCount - ArrayLocation) / ResultsCount) & ControlChars.Tab & Format(MinResultAbove0, "###,###,###,##0")
                        Index += 1
                        JournalArray(Index) = GetPercentString(ArrayLocation / ResultsCount) & ControlChars.Tab & "Your estate is 0"
                    End If
                End If

                ' Drops slots reserved but not filled, for example when no Par row was added.
                If (UBound(JournalArray) > Index) Then ReDim Preserve JournalArray(Index)

                '**************************************************************
                'Set up histogram plotting
                '**************************************************************
                WhileCounter = 19
                ' The second pass rebuilds the buckets as 20 bins (indices 0..19), each one
                ' twentieth of the range wide. In the example range each bin is 50,000 wide, with
                ' edges from 50,000 to 1,000,000.
                ArrayLocation = 0
                ReDim ResultsBreakdown(WhileCounter)
                ReDim RangeCounts(WhileCounter)
                For DataCounter = 0 To WhileCounter
                    RangeCounts(DataCounter) = 0
                Next

                DataInterval = CDec(Results(maxx) - Results(0)) / (WhileCounter + 1)
                For DataCounter = 0 To WhileCounter
                    ResultsBreakdown(DataCounter) = CSng(Results(0) + DataInterval * (DataCounter + 1))
                Next

                For DataCounter = 0 To maxx
                    If Results(DataCounter) = 0 Then
                        ArrayLocation += 1
                    End If
                    ' A single result has no spread, so it is placed in a middle bin. CInt(19 / 2)
                    ' rounds 9.5 to even, giving 10, so the result goes in bin 9.
                    If maxx = 0 Then
                        RangeCounts(CInt(WhileCounter / 2) - 1) += 1
                    ElseIf CSng(Results(DataCounter)) <= ResultsBreakdown(0) Then
                        RangeCounts(0) += 1
                    ElseIf CSng(Results(DataCounter)) >= ResultsBreakdown(WhileCounter - 1) Then
                        RangeCounts(WhileCounter) += 1
                    Else
                        For Index = 1 To WhileCounter - 1
                            If ResultsBreakdown(Index - 1) < Results(DataCounter) AndAlso Results(DataCounter) <= ResultsBreakdown(Index) Then
                                RangeCounts(Index) += 1
                                Exit For
                            End If
                        Next
                    End If
                    GiveUpControl()
                Next

                'Populate the critical elements of the histogram data
                ReDim HistogramJournal(WhileCounter + 1)
                ' Holds one chart point per bin: the bin's share as a percentage and a legend
                ' value at the bin's centre.
                ReDim HistogramDataArray(WhileCounter)
                HistogramJournal(0) = "Final Estate Value" & ControlChars.Tab & "Probability"
                ' The histogram heading is added to the table's heading row after a blank column,
                ' so the grid shows both tables side by side.
                JournalArray(0) = JournalArray(0) & ControlChars.Tab & " " & ControlChars.Tab & HistogramJournal(0)

                Index = 1 : Column = 1
                For DataCounter = 0 To WhileCounter
                    ' The histogram usually has more rows than the probability table. Missing
                    ' table rows are added as two blank cells so the histogram columns stay
                    ' aligned.
                    If Index > UBound(JournalArray) Then
                        ReDim Preserve JournalArray(Index)
                        JournalArray(Index) = " " & ControlChars.Tab & " "
                    End If

                    ' When results are constant and AllVariancesZero is set, one 100% row and one
                    ' chart point are written and the loop stops.
                    If (Results(0) = Results(maxx) AndAlso AllVariancesZero) Then
                        HistogramJournal(Column) = Format(Results(0), "###,###,###,##0") & ControlChars.Tab & "100%"
                        outstring = Format(Results(0), "###,###,###,##0") & ControlChars.Tab & "100%"
                        JournalArray(Index) = JournalArray(Index) & ControlChars.Tab & " " & ControlChars.Tab & outstring

                        HistogramDataArray(DataCounter).DataPointValue = 100
                        HistogramDataArray(DataCounter).DataPointLegend = Results(0)
                        Exit For
                    End If

                    Percentage = RangeCounts(DataCounter) / ResultsCount
                    ProbabilityString = GetPercentString(Percentage)

                    ' The first bin is labelled from the minimum to its upper edge. Its legend is
                    ' the first edge minus half a bin width, which is the bin's midpoint. A share
                    ' of 0.12 becomes a DataPointValue of 12.
                    If DataCounter = 0 Then
                        HistogramJournal(Column) = Format(Results(0), "###,###,###,##0") & ControlChars.Tab & ProbabilityString
                        outstring = Format(Results(0), "###,###,###,##0") & " - " & Format(ResultsBreakdown(DataCounter), "###,###,###,##0") & ControlChars.Tab & ProbabilityString

                        HistogramDataArray(DataCounter).DataPointValue = CDec(Percentage) * 100
                        HistogramDataArray(DataCounter).DataPointLegend = ResultsBreakdown(DataCounter) - ((ResultsBreakdown(DataCounter + 1) - ResultsBreakdown(DataCounter)) / 2)
                    Else
                        ' Later bins are labelled by their lower and upper edges, with the legend
                        ' at the midpoint. For edges 150,000 and 200,000 the legend is 175,000.
                        HistogramJournal(Column) = Format(ResultsBreakdown(DataCounter - 1), "###,###,###,##0") & ControlChars.Tab & ProbabilityString
                        outstring = Format(ResultsBreakdown(DataCounter - 1), "###,###,###,##0") & " - " & Format(ResultsBreakdown(DataCounter), "###,###,###,##0") & ControlChars.Tab & ProbabilityString

                        HistogramDataArray(DataCounter).DataPointValue = CDec(Percentage) * 100
                        HistogramDataArray(DataCounter).DataPointLegend = (ResultsBreakdown(DataCounter) + ResultsBreakdown(DataCounter - 1)) / 2
                    End If

                    JournalArray(Index) = JournalArray(Index) & ControlChars.Tab & " " & ControlChars.Tab & outstring
                    Index += 1
                    Column += 1
                Next

                ' The merged table and histogram rows are shown together in one grid.
                PopulateGrid(DataGrid, 6, JournalArray)
        End Select

    End Sub

    ''' <summary>
    ''' Sends this item's lines to Excel through a LineManager with UseExcelManager set. Collections
    ''' format themselves here directly. Plan results, Monte Carlo results and unlisted types
    ''' produce nothing.
    ''' </summary>
    Public Sub PopulateExcelWorkSheet()
        Select Case Me.ObjectType
            Case "collection", "annuity", "summary", "account", "insurance", "ira", "pension", "person", "params", "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                Dim ExcelPrintingManager As LineManager
                ExcelPrintingManager = New LineManager()
                ExcelPrintingManager.UseExcelManager = True
                Me.FormatDisplayLines(ExcelPrintingManager, False)
            Case "planresults" 'Excel not needed
                Exit Sub
            Case "montecarloresults"
        End Select
    End Sub

    ''' <summary>
    ''' Fills DataGrid by pointing a new LineManager at it and calling FormatDisplayLines.
    ''' QuickbuildFormat is passed on only for plain item types; every collection path uses False.
    ''' </summary>
    Public Sub PopulateOutlineGrid(ByRef DataGrid As DataGridView, _
                                   Optional ByVal QuickbuildFormat As Boolean = False)

        Select Case Me.ObjectType
            Case "annuity", "summary", "account", "insurance", "ira", "pension", "person", "params", "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                Dim datamgr As LineManager
                datamgr = New LineManager()
                datamgr.DataGrid = DataGrid
                Me.FormatDisplayLines(datamgr, QuickbuildFormat)
            Case "planresults"
                Exit Sub
            Case "montecarloresults"
                Exit Sub
            Case "collection"
                ' A params collection hands the grid to the item at index 1 when it has one. Only
                ' an empty params collection formats itself.
                Select Case Me.CollectionType
                    Case "params"
                        'if collection has params object, pass it the datagrid
                        If Me.myCollection.Count > 0 Then
                            DirectCast(Me.myCollection.Item(1), PlanItem).PopulateOutlineGrid(DataGrid, False)
                        Else
                            'otherwise create one
                            Dim datamgr As LineManager
                            datamgr = New LineManager()
                            datamgr.DataGrid = DataGrid
                            Me.FormatDisplayLines(datamgr, False)
                        End If
                    Case Else 'Get lines using collectionitem classes
                        Dim datamgr As LineManager
                        datamgr = New LineManager()
                        datamgr.DataGrid = DataGrid
                        Me.FormatDisplayLines(datamgr, False)
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Mirrors PopulateOutlineGrid, but points the LineManager at the caller's PrintArrayList
    ''' instead of a grid. Plan results and Monte Carlo results add nothing to the list.
    ''' </summary>
    Public Sub PopulatePrintArrayList(ByRef PrintArrayList As ArrayList)

        Select Case Me.ObjectType
            Case "annuity", "summary", "account", "insurance", "ira", "pension", "person", "params", "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                Dim datamgr As LineManager
                datamgr = New LineManager()
                datamgr.PrintArrayList = PrintArrayList
                Me.FormatDisplayLines(datamgr, False)
            Case "planresults"
                Exit Sub
            Case "montecarloresults"
                Exit Sub
            Case "collection"
                Select Case Me.CollectionType
                    ' As with the grid, a non-empty params collection lets its item at index 1
                    ' fill the list.
                    Case "params"
                        'if collection has params object, pass it the print list
                        If Me.myCollection.Count > 0 Then
                            DirectCast(Me.myCollection.Item(1), PlanItem).PopulatePrintArrayList(PrintArrayList)
                        Else
                            'otherwise create one
                            Dim datamgr As LineManager
                            datamgr = New LineManager()
                            datamgr.PrintArrayList = PrintArrayList
                            Me.FormatDisplayLines(datamgr, False)
                        End If
                    Case Else 'Get lines using collectionitem classes
                        Dim datamgr As LineManager
                        datamgr = New LineManager()
                        datamgr.PrintArrayList = PrintArrayList
                        Me.FormatDisplayLines(datamgr, False)
                End Select

        End Select

    End Sub

#End Region

#End Region

End Class
