' PlanItem is one node in a tree of plan entries, and its string ObjectType decides which of its
' many public fields matter. Nodes whose ObjectType is "collection" are grouping nodes, and their
' CollectionType names the kind of child they hold. The routines here translate ObjectType and
' CollectionType into four things: the help text loaded into a FormOutline, whether a delete
' button shows, the label drawn in the tree view and the XML element name. Transfer and withdrawal
' labels read Parent.Parent, so those nodes need two linked ancestors before they are labelled.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Partial Friend Class PlanItem
    Implements System.IComparable

    Public Parameters As PlanItem
    ''' <summary>
    ''' Only tested for being above zero, which appends " periodically" to transfer, deposit, cost
    ''' and withdrawal labels.
    ''' </summary>
    Public InstructionCycleYears As Integer
    ''' <summary>
    ''' Transfer and withdrawal labels follow this two levels up to read
    ''' TaxNormalLongTermRealizedGains, so both links must be set or the label call throws.
    ''' </summary>
    Public Parent As PlanItem
    ''' <summary>
    ''' Compared against the exact lowercase keys used in the Select Case blocks below; a value
    ''' matching no key gets no help text and no delete button, and its label falls back to Title.
    ''' </summary>
    Public ObjectType As String
    ''' <summary>
    ''' Read only when ObjectType is "collection".
    ''' </summary>
    Public CollectionType As String

    Public Title As String
    Public Description As String
    ''' <summary>
    ''' Read on the grandparent of a transfer or withdrawal; when set, an income-only instruction is
    ''' labelled "Realized Gain" instead of "Income Only".
    ''' </summary>
    Public TaxNormalLongTermRealizedGains As Boolean

    ''' <summary>
    ''' A value of zero or less leaves the " starting" clause out of the withdrawal label.
    ''' </summary>
    Public PayoutStartYear As Short

    Public Beneficiaries As PlanItem
    Public Payins As PlanItem
    Public Payouts As PlanItem
    Public Transfers As PlanItem
    Public Deposits As PlanItem

    ''' <summary>
    ''' Shared by beneficiaries, transfers and withdrawals. In the label it ranks below
    ''' BeneficiaryPercent, and below the income-only flags for transfers and withdrawals.
    ''' </summary>
    Public SweepBalance As Boolean

    Public BeneficiaryName As String
    Public BeneficiaryPercent As Decimal
    Public BeneficiaryAmount As Decimal

    Public DepositAmount As Decimal
    Public DepositStartYear As Short
    Public DepositPeriodYears As Short

    Public DestinationTitle As String
    Public TransferIncomeOnly As Boolean
    ''' <summary>
    ''' In a transfer label, percent wins over the withdrawal amount, which wins over the delivery
    ''' amount. When all three are zero, the label gets no amount and no destination title.
    ''' </summary>
    Public TransferPercent As Decimal
    Public TransferWithdrawalAmount As Decimal
    Public TransferDeliveryAmount As Decimal
    Public TransferStartYear As Short
    Public TransferPeriodYears As Short

    Public PayinAmount As Decimal
    Public PayinStartYear As Short
    Public PayinPeriodYears As Short

    Public PayoutAmount As Decimal
    Public PayoutIncomeOnly As Boolean
    Public PayoutPeriodYears As Short
    Public PayoutPercent As Decimal

    ''' <summary>
    ''' Parameter-change values are shown as changed when zero or above. A negative value leaves its
    ''' flag out of the label. ParmChangeLivingExpenseSpecified instead uses -1 as its unset marker.
    ''' </summary>
    Public ParmChangeEffectiveYear As Integer
    Public ParmChangeEarningsRate As Decimal
    Public ParmChangeFederalIncomeTax As Decimal
    Public ParmChangeStateIncomeTax As Decimal
    Public ParmChangeCapitalGainsTax As Decimal
    Public ParmChangeInflationRate As Decimal
    Public ParmChangeLivingExpenseSpecified As Decimal
    Public ParmChangeLivingExpenseChangeFactor As Decimal
    Public ParmChangeIndividualYearlyGiftTaxExclusion As Decimal

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''' ADDITIONAL FUNCTIONS FOR PLAN ITEM
    '''''''''''''''''''''''''''''''''''''''''''''''''''''



    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' UPDATE HELP TEXT
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub LoadHelpTabText(ByRef theForm As FormOutline)

        ' Item types load the "02" help variant, while collections load the "01" variant, and
        ' "params" loads HelpParameters01 either way. Result types and unmatched keys load
        ' nothing.
        Select Case ObjectType

        Case "summary"
            ' A summary uses one of two texts, depending on whether objectRoutines reports the
            ' plan as still untouched.
            If objectRoutines.IsVirginPlan() Then
                theForm.RichTextBoxLoadText(My.Resources.HelpSummary01)
            Else
                theForm.RichTextBoxLoadText(My.Resources.HelpSummary02)
            End If

        Case "annuity"
            theForm.RichTextBoxLoadText(My.Resources.HelpAnnuities02)

        Case "account"
            theForm.RichTextBoxLoadText(My.Resources.HelpAccounts02)

        Case "insurance"
            theForm.RichTextBoxLoadText(My.Resources.HelpInsurances02)

        Case "ira"
            theForm.RichTextBoxLoadText(My.Resources.HelpIras02)

        Case "pension"
            theForm.RichTextBoxLoadText(My.Resources.HelpPensions02)

        Case "person"
            theForm.RichTextBoxLoadText(My.Resources.HelpPersons02)

        Case "params"
            theForm.RichTextBoxLoadText(My.Resources.HelpParameters01)

        Case "planresults"
            Exit Sub

        Case "montecarloresults"
            Exit Sub

        Case "beneficiary"
            theForm.RichTextBoxLoadText(My.Resources.HelpBeneficiaries02)

        Case "transfer"
            theForm.RichTextBoxLoadText(My.Resources.HelpTransfers02)

        Case "deposit"
            theForm.RichTextBoxLoadText(My.Resources.HelpDeposits02)

        Case "cost"
            theForm.RichTextBoxLoadText(My.Resources.HelpCosts02)

        Case "withdrawal"
            theForm.RichTextBoxLoadText(My.Resources.HelpWithdrawals02)

        Case "parameterchange"
            theForm.RichTextBoxLoadText(My.Resources.HelpParameterChanges02)

        Case "collection"
            ' The collection's CollectionType, not its ObjectType, picks the help text here.
            Select Case CollectionType
            Case "account"
                theForm.RichTextBoxLoadText(My.Resources.HelpAccounts01)
                Exit Sub

            Case "annuity"
                theForm.RichTextBoxLoadText(My.Resources.HelpAnnuities01)
                Exit Sub

            Case "insurance"
                theForm.RichTextBoxLoadText(My.Resources.HelpInsurances01)
                Exit Sub

            Case "ira"
                theForm.RichTextBoxLoadText(My.Resources.HelpIras01)
                Exit Sub

            Case "pension"
                theForm.RichTextBoxLoadText(My.Resources.HelpPensions01)
                Exit Sub

            Case "person"
                theForm.RichTextBoxLoadText(My.Resources.HelpPersons01)
                Exit Sub

            Case "params"
                theForm.RichTextBoxLoadText(My.Resources.HelpParameters01)
                Exit Sub

            Case "beneficiary"
                theForm.RichTextBoxLoadText(My.Resources.HelpBeneficiaries01)
                Exit Sub

            Case "transfer"
                theForm.RichTextBoxLoadText(My.Resources.HelpTransfers01)
                Exit Sub

            Case "deposit"
                theForm.RichTextBoxLoadText(My.Resources.HelpDeposits01)
                Exit Sub

            Case "cost"
                theForm.RichTextBoxLoadText(My.Resources.HelpCosts01)
                Exit Sub

            Case "withdrawal"
                theForm.RichTextBoxLoadText(My.Resources.HelpWithdrawals01)
                Exit Sub

            Case "parameterchange"
                theForm.RichTextBoxLoadText(My.Resources.HelpParameterChanges01)
                Exit Sub

            End Select

        End Select


    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' DETERMINE IF DELETE BUTTON IS DISPLAYED ON THIS ITEM
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function IsDeleteButton(ByVal ButtonNumber As Integer) As Boolean

        ' Item types allow button numbers -1 and 2. Any other number leaves the inner Select
        ' without a Return, so the function yields Boolean's default, False, as it also does for
        ' unmatched ObjectType values. Collections always get False.
        Select Case ObjectType

        Case "summary"
            Return False

        Case "annuity", "account", "insurance", "ira", "pension", "person"
            Select Case ButtonNumber
            Case -1
                Return True
            Case 2
                Return True
            End Select

        Case "params", "planresults", "montecarloresults"
            Return False

        Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
            Select Case ButtonNumber
            Case -1
                Return True
            Case 2
                Return True
            End Select


        Case "collection"
            Select Case CollectionType

            Case Else
                Return False

            End Select


        End Select


    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' GET TREE VIEW NODE TEXT
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetTreeViewNodeText() As String
        Dim s As String
        Dim receiver As String


        s = ""

        ' Builds a short display label from whichever fields the ObjectType uses. Amounts use
        ' "###,###,###,##0", which groups digits and rounds away decimals, so 1234567.6 shows as
        ' 1,234,568 under a comma-grouping culture. Because the last placeholder is 0, a zero
        ' amount shows "0" rather than an empty string.
        Select Case ObjectType

        Case "collection"

            ' Collection labels are display names and can differ from the XML names in
            ' GetXmlNodeText, such as "IRAs & Other Plans" against "IRAs".
            Select Case CollectionType

            Case "account"
                Return "Accounts"

            Case "annuity"
                Return "Annuities"

            Case "insurance"
                Return "Insurances"

            Case "ira"
                Return "IRAs & Other Plans"

            Case "pension"
                Return "Pensions & Other Incomes"

            Case "person"
                Return "Persons"

            Case "params"
                Return "Global Plan Parameters"

            Case "beneficiary"
                Return "Beneficiaries"

            Case "transfer"
                Return "Transfers"

            Case "deposit"
                Return "Deposits"

            Case "cost"
                Return "Costs"

            Case "withdrawal"
                Return "Withdrawals"

            Case "parameterchange"
                Return "Parameter Changes"

            Case Else
                Return ""

            End Select

        Case "params"
            Return MakeTreeViewNodeTextFromStrings("Initial Details - ", Description)

        Case "beneficiary"
            ' Percent takes priority, then sweep, then a positive fixed amount. A beneficiary with
            ' none of these shows its name alone.
            s = BeneficiaryName
            If BeneficiaryPercent > 0 Then
                s = s & " - " & ModuleSubRoutines.FormatPercent(BeneficiaryPercent)
            ElseIf SweepBalance Then
                s = s & " - Sweep"
            Else
                If BeneficiaryAmount > 0 Then
                    s = s & " - " & Format(BeneficiaryAmount, "###,###,###,##0")
                End If
            End If

        Case "transfer"
            ' Example: destination "Savings", TransferPercent 0, TransferWithdrawalAmount 5000,
            ' start 3, period 2 and a cycle of 1 give "Savings 5,000 starting 3 for 2 years
            ' periodically".
            receiver = DestinationTitle
            If TransferIncomeOnly Then
                If Parent.Parent.TaxNormalLongTermRealizedGains Then
                    s = receiver & ": Realized Gain"
                Else
                    s = receiver & ": Income Only"
                End If
            ElseIf SweepBalance Then
                s = receiver & " Sweep"
            Else
                If TransferPercent > 0 Then
                    s = receiver & " " & ModuleSubRoutines.FormatPercent(TransferPercent)
                Else
                    If TransferWithdrawalAmount > 0 Then
                        s = receiver & " " & Format(TransferWithdrawalAmount, "###,###,###,##0")
                    Else
                        If TransferDeliveryAmount > 0 Then
                            s = receiver & " " & Format(TransferDeliveryAmount, "###,###,###,##0")
                        End If
                    End If
                End If
            End If

            If TransferStartYear > 0 Then
                s = s & " starting " & TransferStartYear
            End If

            ' One year gets the singular wording. Zero or negative periods add nothing.
            If TransferPeriodYears = 1 Then
                s = s & " for 1 year"
            ElseIf TransferPeriodYears > 1 Then
                s = s & " for " & TransferPeriodYears & " years"
            End If

            If InstructionCycleYears > 0 Then
                s = s & " periodically"
            End If

        Case "deposit"
            ' Unlike a withdrawal, the amount always leads, even when it is zero.
            s = Format(DepositAmount, "###,###,###,##0")
            If DepositStartYear > 0 Then
                s = s & " starting " & DepositStartYear
            End If

            If DepositPeriodYears = 1 Then
                s = s & " for 1 year"
            ElseIf DepositPeriodYears > 1 Then
                s = s & " for " & DepositPeriodYears & " years"
            End If

            If InstructionCycleYears > 0 Then
                s = s & " periodically"
            End If

        Case "cost"
            ' Costs are stored in the Payin fields, matching the "Payins" XML name for cost
            ' collections.
            s = Format(PayinAmount, "###,###,###,##0")
            If PayinStartYear > 0 Then
                s = s & " starting " & PayinStartYear
            End If

            If PayinPeriodYears = 1 Then
                s = s & " for 1 year"
            ElseIf PayinPeriodYears > 1 Then
                s = s & " for " & PayinPeriodYears & " years"
            End If

            If InstructionCycleYears > 0 Then
                s = s & " periodically"
            End If

        Case "withdrawal"
            If PayoutIncomeOnly Then
                If Parent.Parent.TaxNormalLongTermRealizedGains Then
                    s = "Realized Gain"
                Else
                    s = "Income Only"
                End If
            ElseIf SweepBalance Then
                s = "Sweep"
            Else
                ' With no positive percent, the fixed amount is shown even when it is zero.
                If PayoutPercent > 0 Then
                    s = ModuleSubRoutines.FormatPercent(PayoutPercent)
                Else
                    s = Format(PayoutAmount, "###,###,###,##0")
                End If
            End If

            If PayoutStartYear > 0 Then
                s = s & " starting " & PayoutStartYear
            End If

            If PayoutPeriodYears = 1 Then
                s = s & " for 1 year"
            ElseIf PayoutPeriodYears > 1 Then
                s = s & " for " & PayoutPeriodYears & " years"
            End If

            If InstructionCycleYears > 0 Then
                s = s & " periodically"
            End If

        Case "parameterchange"
            ' The effective year plus ">" prefixes the label. A non-empty Description replaces the
            ' list of changed-parameter flags. With no description, an earnings-rate change alone
            ' at year 12 gives "12> Roi".
            s = ParmChangeEffectiveYear & ">"
            If Len(Description) > 0 Then
                s = MakeTreeViewNodeTextFromStrings(s & " ", Description)
            Else
                If ParmChangeEarningsRate >= 0 Then s = s & " Roi"
                If ParmChangeFederalIncomeTax >= 0 Then s = s & " FedTax"
                If ParmChangeStateIncomeTax >= 0 Then s = s & " StateTax"
                If ParmChangeCapitalGainsTax >= 0 Then s = s & " CapGains"
                If ParmChangeInflationRate >= 0 Then s = s & " Cola"
                ' The expense flag shows when either the change factor is set or the specified
                ' amount is anything other than -1.
                If ParmChangeLivingExpenseChangeFactor >= 0 OrElse ParmChangeLivingExpenseSpecified <> -1 Then s = s & " ExpChg"
                If ParmChangeIndividualYearlyGiftTaxExclusion >= 0 Then s = s & " IndivGift"
            End If

        Case Else
            ' Plain items such as accounts, persons and the summary are labelled by Title.
            s = Title

        End Select

        Return s

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' MAKE NODE TEXT FROM PREFIX AND TEXT TITLE
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function MakeTreeViewNodeTextFromStrings(ByVal Prefix As String, ByVal NodeText As String) As String

        ' Just in case text for node is blank
        If String.IsNullOrEmpty(NodeText) Then
            Return Prefix
        End If

        If NodeText.Length < 30 Then
            Return Prefix & NodeText
        End If

        If NodeText.Substring(0, 4).ToLower = "the " Then
            ' Both callers pass Description as NodeText, so slicing Description here strips the
            ' same text. Example: a 45-character description beginning "My " drops to 42
            ' characters, which is still too long, so its first 27 are kept and "..." is added.
            NodeText = Description.Substring(4, Description.Length - 4)
        ElseIf NodeText.Substring(0, 3).ToLower = "my " Then
            NodeText = Description.Substring(3, Description.Length - 3)
        End If

        If NodeText.Length < 30 Then
            Return Prefix & NodeText
        End If

        Return Prefix & NodeText.Substring(0, 27) & "..."

    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''
    ' GET XML NODE NAME
    ''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetXmlNodeText() As String

        ' For collections, this maps CollectionType to a plural element name. Costs become
        ' "Payins", withdrawals become "Payouts", and "assignedsourcerank" has an XML name but no
        ' tree label. An unmatched collection type yields "".
        Select Case ObjectType

        Case "collection"
            Select Case CollectionType

            Case "account"
                Return "Accounts"

            Case "annuity"
                Return "Annuities"

            Case "insurance"
                Return "Insurances"

            Case "ira"
                Return "IRAs"

            Case "pension"
                Return "Pensions"

            Case "person"
                Return "Persons"

            Case "params"
                Return "Parameters"

            Case "beneficiary"
                Return "Beneficiaries"

            Case "transfer"
                Return "Transfers"

            Case "deposit"
                Return "Deposits"

            Case "cost"
                Return "Payins"

            Case "withdrawal"
                Return "Payouts"

            Case "parameterchange"
                Return "ParameterChanges"

            Case "assignedsourcerank"
                Return "AssignedSourceRanks"

            Case Else
                Return ""

            End Select

        Case Else
            ' Every non-collection node uses its ObjectType key as its element name.
            Return ObjectType

        End Select

    End Function

End Class
