' ExportSelection sends a plan item to Excel through ExportManager.ExcelManager, choosing the call
' by ObjectType and SelectionIndex. A first Select builds a section title from the item's own,
' parent's or grandparent's Title. Collection items export right away and return. For everything
' else, a second Select picks worksheet names. Indexes 1–3 go to ExportSelectedResultsDisplay and
' 5–7 go to ExportObjectData. Any other index, or an unlisted type, exports nothing.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Math

Partial Class PlanItem
  Implements IComparable

  Private Results() As Decimal
  '------------------------------------------------------------------------------------// Methods // '
  Public Sub ExportSelection(ByVal SelectionIndex As Integer)
    ' First, look at the selected object
    Dim SectionTitle, SubSectionTitle As String
    Dim wsheet As String = ""
    ' Both titles start empty so every path passes a defined string. The results types keep
    ' SectionTitle empty, because their export call never takes it.
    SectionTitle = ""
    SubSectionTitle = ""

    ' Applies to:  summary, annuity, account, insurance, ira, pension, person
    Select Case ObjectType
      Case "summary"
        SectionTitle = "Plan Summary"
      Case "annuity"
        SectionTitle = Me.Title & " - Annuity Component"
      Case "account"
        SectionTitle = Me.Title & " - Account Component"
      Case "insurance"
        SectionTitle = Me.Title & " - Insurance Component"
      Case "ira"
        SectionTitle = Me.Title & " - IRA/401(k) Component"
      Case "pension"
        SectionTitle = Me.Title & " - Pension Component"
      Case "person"
        SectionTitle = Me.Title & " - Person Component"

        ' Applies to: params, planresults, montecarloresults, decisionrulesresults
      Case "params"
        SectionTitle = "Plan Parameters"
      Case "planresults", "montecarloresults", "decisionrulesresults"
      Case "beneficiary"
        ' Instruction titles come from the grandparent, so Parent and Parent.Parent must both be
        ' set for these types.
        SectionTitle = "Beneficary Instruction - " & Me.Parent.Parent.Title
      Case "transfer"
        SectionTitle = "Transfer Instruction - " & Me.Parent.Parent.Title
      Case "deposit"
        SectionTitle = "Deposit Instruction - " & Me.Parent.Parent.Title
      Case "cost"
        SectionTitle = "Cost Instruction - " & Me.Parent.Parent.Title
      Case "withdrawal"
        SectionTitle = "Withdrawal Instruction - " & Me.Parent.Parent.Title
      Case "parameterchange"
        SectionTitle = "Parameter Change Instruction - " & Me.Parent.Parent.Title

      ' Collections are the only type that exports in this first Select. The Exit Sub skips the
      ' second Select, so SelectionIndex is passed on without the 1–3 or 5–7 filtering.
      Case "collection"
        Select Case CollectionType
          Case "params", "person", "annuity", "account", "insurance", "ira", "pension"
            SectionTitle = Title
          Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
            ' For example, parent "Savings" and collection "Deposits" give
            ' FormatSheetTitle("Savings - Deposits", ""). The result becomes the section title and
            ' is formatted once more as the sheet name below.
            SectionTitle = ExportManager.FormatSheetTitle(Me.Parent.Title & " - " & Title, "")
          Case Else
            SectionTitle = Me.Title
        End Select
        wsheet = SectionTitle
        ExportManager.ExcelManager.ExportObjectData(SelectionIndex, Me, ExportManager.FormatSheetTitle(wsheet, ""), SectionTitle)
        Exit Sub

      Case Else
    End Select

    Select Case ObjectType
      Case "summary"
        wsheet = Me.Title
        Select Case SelectionIndex
          ' Summary only exports its object data; indexes outside 5–7 do nothing.
          Case 5, 6, 7
            ExportManager.ExcelManager.ExportObjectData(SelectionIndex, Me, ExportManager.FormatSheetTitle(wsheet, ""), SectionTitle)
        End Select
      Case "annuity", "account", "insurance", "ira", "pension"
        wsheet = Me.Title
        Select Case SelectionIndex
          Case 1, 2, 3
            ' Title "Roth" gives display titles "Roth Results" and "Roth Journal" and sheets
            ' FormatSheetTitle("Roth", "Results") and FormatSheetTitle("Roth", "Journal"). Indexes
            ' 5–7 instead use the "Data" suffix.
            ExportManager.ExcelManager.ExportSelectedResultsDisplay(SelectionIndex, Me, wsheet & " Results", wsheet & " Journal", ExportManager.FormatSheetTitle(wsheet, "Results"), ExportManager.FormatSheetTitle(wsheet, "Journal"))
          Case 5, 6, 7
            ExportManager.ExcelManager.ExportObjectData(SelectionIndex, Me, ExportManager.FormatSheetTitle(wsheet, "Data"), SectionTitle)
        End Select
      Case "person", "params"
        wsheet = Me.Title
        Select Case SelectionIndex
          Case 5, 6, 7
            ExportManager.ExcelManager.ExportObjectData(SelectionIndex, Me, ExportManager.FormatSheetTitle(wsheet, ""), SectionTitle)
        End Select

      Case "planresults"
        Dim combined As String = "Combined Results"
        Dim estate As String = "Estate Results"
        Select Case SelectionIndex
          Case 1, 2, 3
            ExportManager.ExcelManager.ExportSelectedResultsDisplay(SelectionIndex, Me, combined, estate, ExportManager.FormatSheetTitle(combined, ""), ExportManager.FormatSheetTitle(estate, ""))
        End Select

      Case "montecarloresults"
        ' RunningMarketSim is checked first, so it decides the name when both run flags are set.
        If RunningMarketSim Then
          wsheet = "Market Simulation Results"
        ElseIf RunningDecisionRules Then
          wsheet = "Withdrawal Rules Results"
        Else
          wsheet = "Monte Carlo Results"
        End If
        Select Case SelectionIndex
          Case 1, 2, 3
            ' The same name is passed for both sheets, so results and journal share one title.
            ExportManager.ExcelManager.ExportSelectedResultsDisplay(SelectionIndex, Me, wsheet, wsheet, ExportManager.FormatSheetTitle(wsheet, ""), ExportManager.FormatSheetTitle(wsheet, ""))
        End Select
      Case "decisionrulesresults"
        wsheet = "Withdrawal Rules Results"
        Select Case SelectionIndex
          Case 1, 2, 3
            ExportManager.ExcelManager.ExportSelectedResultsDisplay(SelectionIndex, Me, wsheet, wsheet, ExportManager.FormatSheetTitle(wsheet, ""), ExportManager.FormatSheetTitle(wsheet, ""))
        End Select


      Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
        Select Case SelectionIndex
          Case 5, 6, 7
            ' The sheet takes the grandparent's name rather than the instruction's own Title,
            ' matching the section title built above.
            wsheet = Me.Parent.Parent.Title
            ExportManager.ExcelManager.ExportObjectData(SelectionIndex, Me, ExportManager.FormatSheetTitle(wsheet, ""), SectionTitle)
        End Select

    End Select

  End Sub

End Class
