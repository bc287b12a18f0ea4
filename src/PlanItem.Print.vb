' Turns a plan item into printed output according to a menu selection. PrintSelection branches
' first on the item's ObjectType string and then on SelectionIndex, and hands all the printing to
' PrintManager. Result tables come from the four public string arrays declared here, each sent to
' PrintManager.PrintThisArray with a two-part heading and a Single layout array. Item details are
' gathered by PopulatePrintArrayList into a fresh ArrayList and passed to
' PrintManager.BuildArrayFromArrayList with a title and an indent level. Collection items branch
' again on CollectionType, and a params collection forwards the call to its item at index 1.
#Region "Imports"
Imports System
Imports Microsoft.VisualBasic
Imports System.Math
#End Region

Partial Friend Class PlanItem
    Implements IComparable

    ''' <summary>
    ''' Row text for the year-end table (index 3 on component types) and for the journal-style
    ''' tables at index 4; PrintSelection passes these arrays on as they stand, with no check for
    ''' Nothing or for an empty array.
    ''' </summary>
    Public YearEndRecords, TransactionRecords As String()
    ''' <summary>
    ''' Rows for the combined yearly table, printed only from the planresults branch at index 3 with
    ''' a seven-entry layout array; like the other arrays it is read here, never filled.
    ''' </summary>
    Public CalculationResults As String()
    ''' <summary>
    ''' Rows printed as probability results at index 3 for both montecarloresults and
    ''' decisionrulesresults, each time with the same six-entry layout array.
    ''' </summary>
    Public JournalArray() As String

#Region "Print"
    ''' <summary>
    ''' Selection indexes work as a code shared across item types: on component types 1 and 2 show a
    ''' debug message, 3 and 4 print stored result arrays, 5 and 6 print the item's own details, and
    ''' 7 adds instruction printing. Not every type answers every index; instruction types react
    ''' only to 5 and 6, and collections only to 5, except a params collection, which forwards any
    ''' index. A type or index with no matching case returns without output or error.
    ''' </summary>
    Public Sub PrintSelection(ByVal SelectionIndex As Integer)
        ' Assigned only in branches that build a detail printout and used at once in the same
        ' branch; every other path leaves it unassigned.
        Dim PrintTitle As String
        ' The match is on the exact literals listed below; an ObjectType not among them matches no
        ' case, so nothing is printed.
        Select Case ObjectType
            ' The summary item answers only index 5; every other index does nothing.
            Case "summary"
                Select Case SelectionIndex
                    Case 5
                        PrintTitle = "Plan Summary"
                        Dim VBalist1 As New ArrayList
                        ' A new, empty list is created for each call and filled by
                        ' PopulatePrintArrayList, so no detail lines carry over from an earlier
                        ' printout.
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                End Select
            ' Annuity, account, insurance, ira and pension share the same index handling; only the
            ' detail title and the debug message style differ among them.
            Case "annuity"
                Select Case SelectionIndex
                    ' Indexes 1 and 2 print nothing; they only show a message naming the index and
                    ' the item title. For example, index 2 on an item titled Savings shows
                    ' "PrintSelection: index=2 from Savings".
                    Case 1    ' 1 List - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 2    ' 2 Edit form - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 3
                        ' Declaring (1) gives two elements, 0 and 1. Element 0 holds the current
                        ' file name without extension, and element 1 holds the item title with a
                        ' suffix, so a title of Savings yields the heading "Savings - Year End
                        ' Results".
                        Dim PrintFileNames(1) As String
                        PrintFileNames(0) = CurrentFileNameSansExtension
                        PrintFileNames(1) = Title & " - Year End Results"
                        ' Nine-entry layout passed with YearEndRecords. The same values recur in
                        ' every component branch, so a change to the year-end table layout must be
                        ' repeated in each of them.
                        Dim myFloatArray() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PrintFileNames, YearEndRecords, myFloatArray)
                    Case 4
                        Dim PrintFileNames(1) As String
                        PrintFileNames(0) = CurrentFileNameSansExtension
                        PrintFileNames(1) = Title & " - Transaction Journal"
                        ' Four-entry layout for the journal table. The planresults estate table
                        ' reuses it, while decisionrulesresults uses its own three-entry layout.
                        Dim myFloatArray() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PrintFileNames, TransactionRecords, myFloatArray)
                    ' Indexes 5, 6 and 7 all print the component's details; only 7 goes on to
                    ' print its instructions as well.
                    Case 5 To 7
                        PrintTitle = "Annuity Component"
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        ' Receives the item itself rather than a prepared list. It is called only
                        ' for index 7 and only after the detail block has been built, so indexes 5
                        ' and 6 never reach it.
                        If SelectionIndex = 7 Then
                            PrintManager.BuildArraysFromInstructions(Me)
                        End If
                End Select
            ' Unlike the annuity branch, the heading array is allocated before the index switch
            ' and shared by cases 3 and 4, which each fill only element 1.
            Case "account"
                Dim PrintFileNames(1) As String
                ' Element 0 is the current file name without extension, whichever case then fills
                ' element 1.
                PrintFileNames(0) = CurrentFileNameSansExtension
                Select Case SelectionIndex
                    Case 1    ' 1 List - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 2    ' 2 Edit form - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 3
                        PrintFileNames(1) = Title & " - Year End Results"
                        Dim myFloatArray() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PrintFileNames, YearEndRecords, myFloatArray)
                    Case 4
                        PrintFileNames(1) = Title & " - Transaction Journal"
                        Dim myFloatArray() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PrintFileNames, TransactionRecords, myFloatArray)
                    Case 5 To 7
                        PrintTitle = "Account Component"
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        If SelectionIndex = 7 Then
                            PrintManager.BuildArraysFromInstructions(Me)
                        End If
                End Select
            Case "insurance"
                Select Case SelectionIndex
                    Case 1    ' 1 List - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 2    ' 2 Edit form - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 3
                        Dim PrintFileNames(1) As String
                        PrintFileNames(0) = CurrentFileNameSansExtension
                        PrintFileNames(1) = Title & " - Year End Results"
                        Dim myFloatArray() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PrintFileNames, YearEndRecords, myFloatArray)
                    Case 4
                        Dim PrintFileNames(1) As String
                        PrintFileNames(0) = CurrentFileNameSansExtension
                        PrintFileNames(1) = Title & " - Transaction Journal"
                        Dim myFloatArray() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PrintFileNames, TransactionRecords, myFloatArray)
                    Case 5 To 7
                        PrintTitle = "Insurance Component"
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        If SelectionIndex = 7 Then
                            PrintManager.BuildArraysFromInstructions(Me)
                        End If
                End Select
            Case "ira"
                Select Case SelectionIndex
                    Case 1    ' 1 List - debug
                        ' MsgBoxStyle.OkOnly is zero, so adding it leaves the style equal to
                        ' Exclamation. The ira, pension and planresults branches therefore show an
                        ' exclamation icon where the annuity, account and insurance branches show
                        ' Information.
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                    Case 2    ' 2 Edit form - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                    Case 3
                        Dim PrintFileNames(1) As String
                        PrintFileNames(0) = CurrentFileNameSansExtension
                        PrintFileNames(1) = Title & " - Year End Results"
                        Dim myFloatArray() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PrintFileNames, YearEndRecords, myFloatArray)
                    Case 4
                        Dim PrintFileNames(1) As String
                        PrintFileNames(0) = CurrentFileNameSansExtension
                        PrintFileNames(1) = Title & " - Transaction Journal"
                        Dim myFloatArray() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PrintFileNames, TransactionRecords, myFloatArray)
                    Case 5 To 7
                        PrintTitle = "IRA or Other Plan Component"
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        If SelectionIndex = 7 Then
                            PrintManager.BuildArraysFromInstructions(Me)
                        End If
                End Select
            ' Pension follows the ira branch exactly, apart from the detail title.
            Case "pension"
                Select Case SelectionIndex
                    Case 1    ' 1 List - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                    Case 2    ' 2 Edit form - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, _
                            MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                    Case 3
                        Dim PrintFileNames(1) As String
                        PrintFileNames(0) = CurrentFileNameSansExtension
                        PrintFileNames(1) = Title & " - Year End Results"
                        Dim myFloatArray() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PrintFileNames, YearEndRecords, myFloatArray)
                    Case 4
                        Dim PrintFileNames(1) As String
                        PrintFileNames(0) = CurrentFileNameSansExtension
                        PrintFileNames(1) = Title & " - Transaction Journal"
                        Dim myFloatArray() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PrintFileNames, TransactionRecords, myFloatArray)
                    Case 5 To 7
                        PrintTitle = "Pension Component"
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        If SelectionIndex = 7 Then
                            PrintManager.BuildArraysFromInstructions(Me)
                        End If
                End Select
            ' Person and params items have no result tables. Indexes 1 to 4 are caught by an empty
            ' case and do nothing.
            Case "person"
                Select Case SelectionIndex
                    Case 1 To 4
                    ' Indexes 5 and 6 give identical output here, and there is no index 7
                    ' instruction printing for persons.
                    Case 5, 6
                        PrintTitle = "Person"
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                End Select
            Case "params"
                Select Case SelectionIndex
                    Case 1 To 4
                    ' Same shape as the person branch. A params collection reaches this branch
                    ' only if its item at index 1 has this type.
                    Case 5, 6
                        PrintTitle = "Parameters"
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                End Select
            ' Plan results give indexes 3 and 4 different data than the components do: 3 prints
            ' CalculationResults and 4 prints TransactionRecords under an estate-planning heading.
            Case "planresults"
                Dim PrintFileNames(1) As String
                PrintFileNames(0) = CurrentFileNameSansExtension
                Select Case SelectionIndex
                    Case 1    ' 1 List - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                    Case 2    ' 2 Edit form - debug
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                    Case 3
                        PrintFileNames(1) = Title & " - Combined Yearly Results"
                        ' Seven-entry layout for the combined yearly table, in place of the
                        ' nine-entry year-end layout.
                        Dim myFloatArray() As Single = {0, 50, 100, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PrintFileNames, CalculationResults, myFloatArray)
                    ' The heading suffix differs from the component journal, but the data is the
                    ' same TransactionRecords field with the same four-entry layout.
                    Case 4
                        PrintFileNames(1) = Title & " - Estate Planning Results"
                        Dim myFloatArray() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PrintFileNames, TransactionRecords, myFloatArray)
                End Select
            ' Only index 3 does anything for this type, and the data printed is JournalArray.
            Case "montecarloresults"
                Dim PrintFileNames(1) As String
                PrintFileNames(0) = CurrentFileNameSansExtension
                Select Case SelectionIndex
                    Case 3
                        PrintFileNames(1) = Title & " - Probability Results"
                        Dim myFloatArray() As Single = {0, 100, 200, 80, 200, 200}
                        PrintManager.PrintThisArray(PrintFileNames, JournalArray, myFloatArray)
                End Select
            ' Shares its index 3 output with montecarloresults and adds index 4, which prints
            ' TransactionRecords as withdrawal accounting.
            Case "decisionrulesresults"
                Dim PrintFileNames(1) As String
                PrintFileNames(0) = CurrentFileNameSansExtension
                Select Case SelectionIndex
                    Case 3
                        PrintFileNames(1) = Title & " - Probability Results"
                        Dim myFloatArray() As Single = {0, 100, 200, 80, 200, 200}
                        PrintManager.PrintThisArray(PrintFileNames, JournalArray, myFloatArray)
                    Case 4
                        PrintFileNames(1) = Title & " - Withdrawal Accounting"
                        ' Three-entry layout used only for the withdrawal accounting table.
                        Dim myFloatArray() As Single = {0, 620, 80}
                        PrintManager.PrintThisArray(PrintFileNames, TransactionRecords, myFloatArray)
                End Select
            ' Instruction items respond only to 5 and 6, with no debug messages and no result
            ' tables.
            Case "beneficiary"
                Select Case SelectionIndex
                    Case 5, 6
                        ' The title takes the grandparent's Title, so a withdrawal whose
                        ' grandparent is titled Savings prints "Withdrawal Instruction - Savings".
                        ' If either Parent is Nothing, this lookup throws a NullReferenceException
                        ' before anything is printed.
                        PrintTitle = "Beneficiary Instruction - " & Parent.Parent.Title
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        ' LEVEL3INDENT is used in place of LEVEL2INDENT for instruction items and
                        ' for collections of instructions.
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                End Select
            Case "transfer"
                Select Case SelectionIndex
                    Case 5, 6
                        PrintTitle = "Transfer Instruction - " & Parent.Parent.Title
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                End Select
            Case "deposit"
                Select Case SelectionIndex
                    Case 5, 6
                        PrintTitle = "Deposit Instruction - " & Parent.Parent.Title
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                End Select
            Case "cost"
                Select Case SelectionIndex
                    Case 5, 6
                        PrintTitle = "Cost Instruction - " & Parent.Parent.Title
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                End Select
            Case "withdrawal"
                Select Case SelectionIndex
                    Case 5, 6
                        PrintTitle = "Withdrawal Instruction - " & Parent.Parent.Title
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                End Select
            Case "parameterchange"
                Select Case SelectionIndex
                    Case 5, 6
                        PrintTitle = "Parameter Change Instruction - " & Parent.Parent.Title
                        Dim VBalist1 As New ArrayList
                        PopulatePrintArrayList(VBalist1)
                        PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                End Select
            ' Collection items branch a second time, on CollectionType rather than ObjectType.
            Case "collection"
                ' Each collection kind prints only at index 5, under a plural title. Indexes 1 to
                ' 4 are explicit empty cases, and 6 or 7 match nothing, so neither produces
                ' output.
                Select Case CollectionType
                    Case "account"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Plan Accounts"
                                Dim VBalist1 As New ArrayList
                                ' PopulatePrintArrayList is called on the collection item itself,
                                ' so the list holds whatever that method gathers for a collection.
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        End Select
                    Case "annuity"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Plan Annuities"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        End Select
                    Case "insurance"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Plan Insurances"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        End Select
                    Case "ira"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Plan IRAs or Other Plans"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        End Select
                    Case "pension"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Plan Pensions or Other Income"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        End Select
                    Case "person"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Plan Persons"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL2INDENT)
                        End Select
                    Case "params"
                        ' A params collection does not print itself. It takes its item at index 1,
                        ' casts it to PlanItem and calls PrintSelection on it with the same index,
                        ' so the output is whatever that item's own branch produces. The cast
                        ' throws an InvalidCastException if the item is not a PlanItem, and the
                        ' call throws a NullReferenceException if the item is Nothing.
                        CType(myCollection.Item(1), PlanItem).PrintSelection(SelectionIndex)
                    Case "beneficiary"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Component Beneficiaries"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                ' Collections of instructions use LEVEL3INDENT, matching the
                                ' single-instruction branches above.
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                        End Select
                    Case "transfer"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Component Transfers"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                        End Select
                    Case "deposit"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Component Deposits"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                        End Select
                    Case "cost"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Component Costs"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                        End Select
                    Case "withdrawal"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Component Withdrawals"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                        End Select
                    Case "parameterchange"
                        Select Case SelectionIndex
                            Case 1 To 4
                            Case 5
                                PrintTitle = "Component Parameter Changes"
                                Dim VBalist1 As New ArrayList
                                PopulatePrintArrayList(VBalist1)
                                PrintManager.BuildArrayFromArrayList(VBalist1, PrintTitle, LEVEL3INDENT)
                        End Select
                End Select
        End Select
    End Sub
#End Region
End Class
