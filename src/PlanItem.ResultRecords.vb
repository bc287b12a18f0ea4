Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.ControlChars
Imports System.Math

Partial Friend Class PlanItem
  Implements IComparable
  '	Plan Item data class.
  Private SumResult As Decimal

  Public Sub LogEstateEntry(ByVal CurrentYear As Integer, ByVal Amount As Decimal, ByVal TheEvent As String)
    If Globals.RunningMonteCarlo OrElse Globals.RunningMarketSim Then Exit Sub 'Monte Carlo
    If Globals.RunningDecisionRules Then Exit Sub
    If TransactionRecordCount = 0 Then
      TransactionRecords(0) = "Year" + vbTab + "Amount" + vbTab + "Event"
    End If
    TransactionRecordCount = TransactionRecordCount + 1

    ' Grow while one spare slot remains, because an Amount of -1 can advance the count a second
    ' time below.
    If TransactionRecordCount + 1 > UBound(TransactionRecords) Then
      'add more LinesOfResults() capacity
      ReDim Preserve TransactionRecords(TransactionRecordCount + 20)
    End If
    ' Amount -1 starts a new event group: after the first record, a blank spacer row is written,
    ' and the event text goes on the next row.
    If Amount = -1 Then
      If (TransactionRecordCount > 1) Then
        TransactionRecords(TransactionRecordCount) = " " & vbTab & " " & vbTab & " "
        If Len(TheEvent) > 0 Then TransactionRecordCount = TransactionRecordCount + 1
      End If
    End If
    ' Amounts -1 and -3 mark an event with no figure, so the amount column shows asterisks.
    If Amount = -1 Or Amount = -3 Then
      If Len(TheEvent) > 0 AndAlso (CurrentYear > 0) Then
        TransactionRecords(TransactionRecordCount) = Strings.Format(CurrentYear, "") _
          & vbTab & "******" & vbTab & TheEvent
      ElseIf Len(TheEvent) > 0 AndAlso CurrentYear = 0 Then
        TransactionRecords(TransactionRecordCount) = " " & vbTab & "******" & vbTab & TheEvent
      End If
    Else
      ' Amount -2 writes the event text alone, with blank year and amount columns.
      If Amount = -2 Then
        TransactionRecords(TransactionRecordCount) = " " & vbTab & " " & vbTab & TheEvent
      Else
        TransactionRecords(TransactionRecordCount) = Strings.Format(CurrentYear, "") _
          & vbTab & Strings.Format(Amount, "###,###,###,##0") & vbTab & TheEvent
      End If
    End If
  End Sub

  Public Sub PostResultRecord(ByVal CurrentYear As Integer, ByVal YearsStartingBalance As Decimal, ByVal YearsAdditions As Decimal, _
   ByVal YearsExpenses As Decimal, ByVal YearsNetPayout As Decimal, ByVal YearsEndingBalance As Decimal)
    'Calculation History has exactly one element for each year.  It is used to construct the the one row per year data of the table and graph
    '   Which columns in the graph and table correspond to which variables is set in the Graph and Table definition
    Dim CurrentRow As Integer
    If Globals.RunningMonteCarlo OrElse Globals.RunningMarketSim Then Exit Sub 'Monte Carlo
    If Globals.RunningDecisionRules Then Exit Sub

    ' Row index is counted from 1 by plan year. For example, start year 2020 and year 2022 give
    ' row 3; row 0 is not written.
    CurrentRow = 1 + CurrentYear - Parameters.PlanCalculationStartYear
    If ResultRecordCount < CurrentRow Then ResultRecordCount = CurrentRow
    If CurrentRow > UBound(GraphLabelText) Then
      'add more CalculationHistory() capacity - 20 record per redim
      ReDim Preserve GraphLabelText(CurrentRow + 20)
    End If
    If CurrentRow > UBound(CalculationResultsData) Then
      'add more CalculationHistory() capacity - 20 record per redim
      ReDim Preserve CalculationResultsData(CurrentRow + 20)
    End If

    GraphLabelText(CurrentRow) = _
    Format(CurrentYear, "")
    With CalculationResultsData(CurrentRow)
      .CurrentYear = CurrentYear
      ' Adds to what is already in the row, so several postings in the same year sum into one row
      ' until InitializeAllResults clears them.
      .YearsStartingBalance += YearsStartingBalance
      .YearsAdditions += YearsAdditions
      .YearsExpenses += YearsExpenses
      .YearsNetPayout += YearsNetPayout
      .YearsEndingBalance += YearsEndingBalance
    End With
  End Sub

  Private Sub InitializeAllResults()
    'prepare to store the calculation result values for each year
    If Globals.RunningMonteCarlo OrElse Globals.RunningMarketSim Then Exit Sub 'Monte Carlo
    If Globals.RunningDecisionRules Then Exit Sub

    ' ReDim without Preserve discards earlier rows, so the per-year sums start again from zero.
    ReDim GraphLabelText(20)
    ReDim CalculationResultsData(20)
    ReDim TransactionRecords(20)
    TransactionRecordCount = 0
    ResultRecordCount = 0
  End Sub

  Public Sub LogMonteCarloIteration(ByVal Result As Decimal)
    ' A count of zero allocates a fresh array, so results stored earlier are dropped.
    If ResultsCount = 0 Then
      ReDim Results(2000) 'get memory for all the Results
    ElseIf ResultsCount > UBound(Results) Then
      ReDim Preserve Results(ResultsCount + 1000) 'get more memory for all the Results
    End If
    ' Int rounds down, so -2.5 is stored as -3.
    Result = Int(Result)
    Results(ResultsCount) = Result
    SumResult += Result
    ResultsCount = ResultsCount + 1
  End Sub
  Private Function GetPercentString(ByVal PercentValue As Single) As String
    'returns a string that shows the percentage in a 3 or more than 3 digit
    ' percent format if the number has less than 3 digits, otherwise it showst
    'the percent as a real number string.

    If PercentValue >= 0.1 Then
      Return Strings.Format(PercentValue, "#0%")
    ElseIf PercentValue >= 0.01 Then
      Return Strings.Format(PercentValue, "#.0%")
    ElseIf PercentValue = 0 Then
      Return "0%"
    Else
      Return Strings.Format(PercentValue, "0.#0%")
    End If
  End Function

  Public Sub Stub()
    ' ObjectType is compared in lower case. Every branch returns without doing anything.
    Select Case ObjectType
      Case "summary" : Return
      Case "annuity" : Return '12 account object
      Case "account" : Return '12 account object
      Case "insurance" : Return '12 account object
      Case "ira" : Return
      Case "pension" : Return
      Case "person" : Return
      Case "params" : Return
      Case "planresults" : Return '2 Each year from current to planning end
      Case "montecarloresults" : Return '2 Each year from current to planning end
      Case "collection" : Return '3
      Case "beneficiary" : Return '5
      Case "transfer" : Return
      Case "deposit" : Return
      Case "cost" : Return
      Case "withdrawal" : Return '7
      Case "parameterchange" : Return '7
      Case "assignedsourcerank" : Return
    End Select
  End Sub
End Class
