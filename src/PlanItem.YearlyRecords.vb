Partial Friend Class PlanItem
	Implements IComparable
	'Plan object (e.g. account, insurance, annuity)
	'Summary Variables
	Public YearsIncome As Decimal
	Public YearsReceipts As Decimal
	Public YearsTaxPayments As Decimal
	Public YearsTransfers As Decimal

	'Count of Records - Personal (also used to subscript arrays)
	'Yearly Data
	Private GraphLabelText() As String 'set and re-set at run-time

#Region "Reset/Redimension"
	''' <summary>
	''' The array must have been dimensioned before this is called.
	''' </summary>
	Public Function UboundGraphLabelText() As Integer
		'Returns the upper bound of GraphLabelText
		Return UBound(GraphLabelText)
	End Function

	Public Function UboundYearlyData() As Integer
		'Returns the upper bound of YearlyData
		Return UBound(YearlyData)
	End Function

	Public Function UboundYearEndRecords() As Integer
		'Returns the upper bound of YearEndRecords
		Return UBound(YearEndRecords)
	End Function

	Public Sub ReDimGraphLabelText(ByRef Count As Short)
		'Dimension data by 5, 10s for example depending on Count.
		If Count = 0 Then
			ReDim GraphLabelText(20)
		Else
			ReDim Preserve GraphLabelText(Count)
		End If
	End Sub

	Public Sub ReDimYearlyData(ByRef Count As Short)
		'Dimension data by 5, 10s for example depending on Count.
		If Count = 0 Then
			ReDim YearlyData(20)
		Else
			ReDim Preserve YearlyData(Count)
		End If
	End Sub

	Public Sub ReDimYearEndRecords(ByRef Count As Short)
		'The purpose of YearEndRecords is to identify the account status
		'at the end of each year.   It is used to delimit a series of transactions for a given year.
		'A typical record looks like the below line.  Each is suffixed with a vBTab and
		'when Microsoft uses the Split function, the last vbTab is identified and ignored!  This leaves a blank
		'record at the end of the split.
		'2	352,861	MinEndingBalance	Dividends	...	Expenses	EndingBalance' vbTab
		If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
			' The array is left unresized during simulation runs, so postings into it are skipped
			' too.
			Exit Sub
		End If

		' A count of 0 discards all contents and gives indices 0..20. Any other count keeps
		' existing entries up to that index and drops anything beyond it.
		If Count = 0 Then
			ReDim YearEndRecords(20)
		Else
			ReDim Preserve YearEndRecords(Count)
		End If
	End Sub

	Public Sub ReDimTransactionRecords(ByRef Count As Short)
		'The purpose of TransactionRecords is to keep track of all transactions
		'within an account so the user knows exactly why a certain year-end balance exists.
		'The lines will be very long and WrapText has been specified.
		'An example output line follows:
		'Year	Amount	Event
		'2008	2,000	ExpenseLevelingWithdrawal
		'The first line contains the headers.
		'The last record is a YearEndRecord.
		'Records are deleted and re-written for each Account.GetTransactionData call (per year in the PlanPeriod.
		If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
			Exit Sub
		End If
		If Count = 0 Then
			ReDim TransactionRecords(20)
		Else
			ReDim Preserve TransactionRecords(Count)
		End If
	End Sub
#End Region

#Region "Posting Data"
	'Do Not combine these routines - too much is going on between each in loops.
	Public Sub PostYearEndRecords(ByRef Index As Short, ByRef Data As String)
		Select Case ObjectType
			Case "summary" 'No code

			Case "annuity", "account", "insurance", "ira", "pension"
				If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
					Exit Sub
				End If
				' The index must already be within the dimensioned bounds, because nothing here
				' grows the array.
				YearEndRecords(Index) = Data

			Case "person", "params", "planresults", "montecarloresults", "decisionrulesresults" 'No code.
		End Select
	End Sub

	Public Sub PostGraphLabelText(ByRef Index As Short, ByRef Data As String)
		Select Case ObjectType
			Case "summary"

			Case "annuity", "account", "insurance", "ira", "pension"
				' Unlike year-end records, labels and yearly data are posted even during
				' simulation runs, so their arrays must be sized beforehand.
				GraphLabelText(Index) = Data

			Case "person", "params", "planresults", "montecarloresults", "decisionrulesresults" 'no code
		End Select
	End Sub

	Public Sub PostYearlyData(ByRef Index As Short, ByRef CurrentYear As Short, ByRef YearsStartingBalance As Decimal, ByRef YearsAdditions As Decimal, ByRef YearsExpenses As Decimal, ByRef YearsNetPayout As Decimal, ByRef YearsEndingBalance As Decimal)
		Select Case ObjectType
			Case "summary"

			Case "annuity", "account", "insurance", "ira", "pension"
				YearlyData(Index).CurrentYear = CurrentYear
				YearlyData(Index).YearsStartingBalance = YearsStartingBalance
				YearlyData(Index).YearsAdditions = YearsAdditions
				YearlyData(Index).YearsExpenses = YearsExpenses
				YearlyData(Index).YearsNetPayout = YearsNetPayout
				YearlyData(Index).YearsEndingBalance = YearsEndingBalance

			Case "person", "params", "planresults", "montecarloresults", "decisionrulesresults" 'no code
		End Select
	End Sub

	Public Sub LogJournalEntry(ByRef CurrentYear As Short, ByRef Amount As Decimal, ByRef TheEvent As String)
		'This record keeping process is not needed when running Monte Carlo
		'The event is a string such as: Expense Leveling or ToPayYear 3 Expenses
		If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
			Exit Sub
		End If

		Select Case ObjectType
			Case "summary" 'no code

			Case "annuity", "account", "insurance", "ira", "pension"
				' A count of 0 starts a fresh journal: the array is replaced with 21 empty slots
				' and the header goes in slot 0, so entries always begin at index 1. Callers
				' restart a journal by setting the count back to 0.
				If TransactionRecordCount = 0 Then
					'Reset the data and put headers in.
					ReDim TransactionRecords(20)
					TransactionRecords(0) = "Year" & vbTab & "Amount" & vbTab & "Event"
				End If
				TransactionRecordCount += 1
				' Growth adds 20 slots beyond the new count. For example, count 21 against an
				' upper bound of 20 redimensions to 0..41, keeping earlier entries.
				If TransactionRecordCount > UBound(TransactionRecords) Then ReDim Preserve TransactionRecords(TransactionRecordCount + 20)
				' An amount of -1 marks a section header row, so a real amount of exactly -1 is
				' shown as stars.
				If Amount = -1 Then
					'Simple header rec
					TransactionRecords(TransactionRecordCount) = Format(CurrentYear) & vbTab & "******" & vbTab & TheEvent
				Else
					' Amounts are rounded to whole units with group separators, so 2000.4 appears
					' as "2,000".
					TransactionRecords(TransactionRecordCount) = Format(CurrentYear) & vbTab & Format(Amount, "###,###,###,##0") & vbTab & TheEvent
				End If

			Case "person", "params", "planresults", "montecarloresults", "decisionrulesresults" 'no code
		End Select
	End Sub
#End Region

	Public ReadOnly Property YearsTotalAdditions() As Decimal 'No setter
		'Used just for summary account posting
		Get
			' For summary and non-plan types the value is never assigned, so the property returns
			' 0.
			Select Case ObjectType
				Case "summary" 'no code

				Case "annuity", "account", "insurance", "ira", "pension"
					' For example, income 1,000 plus receipts 500 gives 1,500.
					YearsTotalAdditions = YearsIncome + YearsReceipts

				Case "person", "params", "planresults", "montecarloresults", "decisionrulesresults" 'no code
			End Select
		End Get
	End Property

	Public ReadOnly Property YearsTotalWithdrawals() As Decimal 'No setter
		'Used just for summary account posting
		Get
			Select Case ObjectType
				Case "summary" 'no code

				' For example, taxes 200 plus transfers 300 plus a net payout of -100 gives 400.
				Case "annuity", "account", "insurance", "ira", "pension"
					'Remember that YearsNetPayout can be negative in some one-time scenarios.
					YearsTotalWithdrawals = YearsTaxPayments + YearsTransfers + YearsNetPayout

				Case "person", "params", "planresults", "montecarloresults", "decisionrulesresults" 'no code
			End Select
		End Get
	End Property

End Class
