' The outline's data entry: each wizard of FormDataEntry opened on the object the outline's button
' picks, driven through its own toolbar buttons, message boxes answered by a timer; then the rules
' the wizards rest on.
Public Class DataEntryTests
    Implements IDisposable

    ''' <summary>
    ''' Tests that drive each FormDataEntry wizard through its toolbar buttons, on plan items built
    ''' in code; a 30 ms WinForms timer answers every message box and records its text in Messages.
    ''' Open does what a dialog request does: it sets up the ranks, snapshots all objects as XML,
    ''' picks the target object by button number and shows the wizard modeless. Press clicks a
    ''' button and pumps events, so the returned text is whatever boxes the click raised, and ""
    ''' means the step was accepted. Closed must follow a Finish or Cancel: it keeps the edits on OK
    ''' and rebuilds from the snapshot otherwise. The last tests call the validation routines
    ''' TestDataEntered, ParameterChangeDataError and TestSumOfPercentages directly.
    ''' </summary>
    Private ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' A Windows.Forms timer ticks on the UI thread's message loop, so it also fires inside the
    ''' modal loop of a message box raised by a click, and during DoEvents; that is how boxes get
    ''' answered without blocking the test.
    ''' </summary>
    Private ReadOnly Closer As New Windows.Forms.Timer With {.Interval = 30}
    ''' <summary>
    ''' A one-shot edit for the next visible rank editor; AnswerModalForms clears it before running
    ''' it, so later ticks during the editor's own modal loop do not run it again.
    ''' </summary>
    Private RankEdit As Action(Of FormSourceRankEdit)
    ''' <summary>
    ''' Set only around a step whose confirmation box must return OK rather than Yes, as the Delete
    ''' in SourceRankYearIsAddedAfterALaterYearIsDeleted.
    ''' </summary>
    Private AnswerOk As Boolean
    ''' <summary>
    ''' The open wizard; it is disposed by the next Open or by Dispose.
    ''' </summary>
    Private Wizard As FormDataEntry
    ''' <summary>
    ''' XML of every object, taken by Open before the target object is made, and rebuilt by Closed
    ''' on any result but OK.
    ''' </summary>
    Private Snapshot As Xml.XmlDocument

    ' File/New: an empty plan. Message boxes centre on FormMDI, made anew (before its window restore) after a start test.
    Public Sub New()
        WindowRestoreComplete = False
        ' xUnit builds a new instance for each test, so each test gets its own timer and an
        ' emptied plan.
        AddHandler Closer.Tick, AddressOf AnswerModalForms
        Closer.Start()
        ' Every collection is emptied first; Parameters is then re-added and the tax tables are
        ' built for its start year, so each test starts from the same empty plan.
        objectRoutines.RemoveAllObjects()
        Parameters = ParametersCollection.AddNewItem(Nothing)
        InitializeTaxTables(Parameters.PlanCalculationStartYear)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the timer stops it, so it cannot tick into the next test's forms.
        Closer.Dispose()
        If Wizard IsNot Nothing Then Wizard.Dispose()
    End Sub

    ' Message boxes are read and answered Yes (OK), or OK while AnswerOk is set; the rank editor gets the test's edit.
    Private Sub AnswerModalForms(ByVal sender As Object, ByVal e As EventArgs)
        ' OpenForms is copied with ToArray because closing a box while the loop runs would change
        ' the collection being enumerated.
        For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                ' The box's text is read from the private msgbox_text field by reflection, so this
                ' works only with a WinForms implementation whose message box has that class and
                ' field.
                Dim raw As Object = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)
                ' Runs of whitespace become one space, so an assertion can match text that the
                ' message breaks across lines, e.g. "over\r\n  100%" is stored as "over 100%".
                Messages.Add(Text.RegularExpressions.Regex.Replace(CStr(raw), "\s+", " "))
                ' Setting DialogResult on a modal form closes it and hands that value back to the
                ' MessageBox.Show caller.
                f.DialogResult = If(AnswerOk, Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Yes)
            ElseIf TypeOf f Is FormSourceRankEdit AndAlso RankEdit IsNot Nothing AndAlso f.Visible Then
                Dim edit As Action(Of FormSourceRankEdit) = RankEdit
                RankEdit = Nothing
                edit(CType(f, FormSourceRankEdit))
            End If
        Next
    End Sub

    ' As DataEntryDialog_Request: snapshot, target object of the button (a copy of a dropped item), dialog.
    Private Function Open(ByVal node As PlanItem, ByVal button As Integer, Optional ByVal dropped As PlanItem = Nothing) As PlanItem
        ' The ranks are set and the pending payout-sequence flag is reset from the saved one
        ' before the snapshot, so the snapshot holds them and Cancel can return to them.
        EstablishShortFallRanking()
        ParametersCollection.Item(1).PendingSpecifiedPayoutSequence = ParametersCollection.Item(1).IsSpecifiedPayoutSequence
        Snapshot = BuildXMLDocFromForecasterObjects()
        ' The button number picks the object; in these tests 1 is the node itself or a new member
        ' of a collection, 3 a deposit, 4 a withdrawal, 5 a transfer, 6 a cost, 7 a beneficiary
        ' and 8 a parameter change of an asset, while on Parameters 1 is the plan parameters and 2
        ' a global parameter change.
        Dim item As PlanItem = node.GetDataEntryTargetObject(button)
        ' The dropped item's values are written into the target through BuildXMLItemNode, so the
        ' wizard opens filled with them, as the 2027 start year in the withdrawal test shows.
        If dropped IsNot Nothing Then dropped.BuildXMLItemNode(Nothing, Nothing, 0, item)
        If Wizard IsNot Nothing Then Wizard.Dispose()
        ' A throwaway owner form is given, and Show is used rather than ShowDialog, so the test
        ' keeps control; DialogResult stays None until Finish or Cancel sets it.
        Wizard = New FormDataEntry With {.Owner = New Windows.Forms.Form}
        Wizard.InitializeDataEntryDialog(item)
        Wizard.Show()
        Return item
    End Function

    ' As DataEntryDialog_Request after the dialog: OK applies the ranks, Cancel restores the snapshot.
    Private Function Closed() As Windows.Forms.DialogResult
        ' Anything but OK, including None, restores the snapshot and then backs out the rank
        ' edits.
        If Wizard.DialogResult = Windows.Forms.DialogResult.OK Then
            UpdateAccountObjectsAfterSourceRankEdit()
        Else
            RemoveAllObjects()
            BuildObjectsFromXMLDoc(Snapshot)
            BackOutSourceRankEditChanges()
        End If
        ' Parameters is taken again from the collection and the ranks rebuilt after either branch,
        ' so the next Open and the test's assertions see the state this dialog left.
        Parameters = ParametersCollection.AddNewItem(Nothing)
        EstablishShortFallRanking()
        Return Wizard.DialogResult
    End Function

    ' Caption/value pairs: text, combo, check box or radio button by its caption.
    Private Sub Fill(ByVal ParamArray pairs() As String)
        ' Pairs are read two at a time, caption then value, e.g. Fill("Owner:", "John", "Joint
        ' Trust", "True") sets a text and ticks a box; an odd count fails on the missing last
        ' value.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            Dim c As Object = Field(Wizard.Panel1, pairs(i))
            Assert.True(c IsNot Nothing, "no field " & pairs(i))
            ' The control is late-bound through Object, so Checked works for check boxes and radio
            ' buttons alike; every other control, combos included, gets the value as its Text.
            If TypeOf c Is Windows.Forms.ButtonBase Then c.Checked = CBool(pairs(i + 1)) Else c.Text = pairs(i + 1)
        Next
    End Sub

    ' The control captioned so, or the input beside the label so captioned; "" finds the first text box.
    Private Function Field(ByVal parent As Windows.Forms.Control, ByVal caption As String) As Windows.Forms.Control
        ' Depth-first over the control tree in Controls order, so the first match wins; StartsWith
        ' lets a prefix such as "Cost Basis For This" or "Estimated Living Expenses" match a
        ' longer caption.
        For Each c As Windows.Forms.Control In parent.Controls
            ' With an empty caption the first text box in that depth-first order is returned, even
            ' inside a nested panel.
            If caption = "" AndAlso TypeOf c Is Windows.Forms.TextBox Then Return c
            If caption <> "" AndAlso c.Text.StartsWith(caption) Then
                If TypeOf c Is Windows.Forms.ButtonBase Then Return c
                ' A label's input is the non-label sibling with exactly the same Top, so a label
                ' and its input must sit in the same parent at the same height.
                If TypeOf c Is Windows.Forms.Label Then
                    For Each o As Windows.Forms.Control In parent.Controls
                        If Not TypeOf o Is Windows.Forms.Label AndAlso o.Top = c.Top Then Return o
                    Next
                End If
            End If
            Dim found As Windows.Forms.Control = Field(c, caption)
            If found IsNot Nothing Then Return found
        Next
        ' Nothing means the caption is not on the page; tests use that to check a field is hidden.
        Return Nothing
    End Function

    ' Presses a toolbar button; returns the messages shown.
    Private Function Press(ByVal button As Windows.Forms.ToolStripButton) As String
        ' Cleared first so only the boxes raised by this click are returned.
        Messages.Clear()
        ' Any modal box the click shows is answered by the timer inside this call; DoEvents then
        ' runs what the click posted.
        button.PerformClick()
        Windows.Forms.Application.DoEvents()
        Return String.Join("|", Messages)
    End Function

    ''' <summary>
    ''' Unlike Press, this neither clears Messages nor pumps events, and the late-bound PerformClick
    ''' blocks while a modal form such as the rank editor is open.
    ''' </summary>
    Private Sub Click(ByVal caption As String)
        Dim c As Object = Field(Wizard.Panel1, caption)
        c.PerformClick()
    End Sub

    Private Function Finish() As String
        Return Press(Wizard.FinishToolStripButton)
    End Function

    Private Function More() As String
        Return Press(Wizard.MoreToolStripButton)
    End Function

    ''' <summary>
    ''' Used for persons and assets alike, so every item made here is titled as given, owned by the
    ''' first person, worth 100,000 and a spouse and payout source.
    ''' </summary>
    Private Function NewItem(ByVal collection As PlanItem, ByVal title As String) As PlanItem
        Dim item As PlanItem = collection.AddNewItem(Nothing)
        item.Title = title
        item.Owner = "John"
        item.InitialOwner = "John"
        item.StartingValue = 100000
        item.IsASpouse = True
        item.IsASourceOfPayoutFunds = True
        item.BirthDate = #1/1/1960#
        item.LifeExpectancy = 90
        Return item
    End Function

    ''' <summary>
    ''' The two persons fill the owner, insured and beneficiary choices that the wizards check
    ''' against.
    ''' </summary>
    Private Sub Couple()
        NewItem(Persons, "John")
        NewItem(Persons, "Mary")
    End Sub

    <Fact> Public Sub PersonWizardAddsAPersonAndRefusesAnEmptyName()
        ' Button 1 on Persons makes a new person, which becomes Persons.Item(1).
        Dim p As PlanItem = Open(Persons, 1)
        Fill("Birth Date:", "Jan 5 1960", "Age At End Of Life Expectancy:", "90")
        ' A refused Finish leaves DialogResult at None, so the wizard stays open for the
        ' correction.
        Assert.Contains("omitted the title in the ""Person's Name:""", Finish())
        Assert.Equal(Windows.Forms.DialogResult.None, Wizard.DialogResult)
        Fill("Person's Name:", "John")
        Assert.Equal("", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal("John", Persons.Item(1).Title)
        Assert.Equal(#1/5/1960#, p.BirthDate)
        Assert.True(p.IsASpouse AndAlso p.IsASourceOfPayoutFunds)
    End Sub

    <Fact> Public Sub AccountWizardRunsItsFivePagesWithTheLongTermGainSplit()
        Couple()
        Dim a As PlanItem = Open(Accounts, 1)
        Fill("Asset Account's Title:", "Brokerage", "Starting Value:", "100,000")
        Assert.Contains("did not specify an owner", More())
        ' "Joint Trust" needs no colon since Field matches the check box caption by prefix.
        Fill("Owner:", "John", "Joint Owner:", "Mary", "Joint Trust", "True")
        Assert.Equal("", More())
        Fill("Tax Normal - Long-Term Capital Gain:", "True")
        ' Ticking the long-term gain option turns Finish off, so the split page must be reached
        ' with More.
        Assert.False(Wizard.FinishToolStripButton.Enabled)
        More()
        ' 33.33 + 33.33 + 30 gives 96.66, so the split is refused; with 33.34 it gives 100 and
        ' passes, and 33.34 is kept as 0.3334.
        Fill("Percentage Of Gain That Is Realized Gain:", "50", "Percentage That Is A Qualified Dividend:", "33.33",
             "Percentage That Is A Long-Term Gain:", "33.33", "Percentage That Is A Tax-Free Gain:", "30")
        Assert.Contains("do not add up to 100%", More())
        Fill("Percentage That Is A Tax-Free Gain:", "33.34")
        Assert.Equal("", More())
        ' For this account the used-up-yearly option is not shown on this page, so Field returns
        ' Nothing.
        Assert.Null(Field(Wizard.Panel1, "Total Balance Is Used Up Yearly:"))
        Fill("Withdrawals Only As Specified:", "True")
        More()
        Fill("Cost Basis For This Asset:", "80,000", "Specific Earnings Standard Deviation:", "10")
        ' A deviation needs its own rate; 6 is then kept as 0.06.
        Assert.Contains("standard deviation without", Finish())
        Fill("Specific Earnings Percentage Rate:", "6")
        Assert.Equal("", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.True(a.JointTrustTerminating AndAlso a.TaxNormalLongTermRealizedGains AndAlso a.WithdrawalsForPlanPayoutAsSpecified)
        Assert.Equal("Mary", a.JointOwner)
        Assert.Equal(0.3334D, a.RealizedGainTaxFreePercentage)
        Assert.Equal(80000D, a.CostBasis)
        Assert.Equal(0.06D, a.SpecificROIForThisAccount)
    End Sub

    ' A new account's page-4 withdrawal choice survives Back to page 2 and Finish there.
    <Fact> Public Sub AccountWizardKeepsThePageFourWithdrawalChoiceAfterBackToPageTwo()
        Couple()
        ' Run once for each of the two withdrawal choices, each on a new account with its own
        ' title.
        For Each notAllowed As Boolean In {True, False}
            Dim a As PlanItem = Open(Accounts, 1)
            Fill("Asset Account's Title:", "Brokerage " & notAllowed, "Starting Value:", "100,000", "Owner:", "John")
            More() : More()
            Fill(If(notAllowed, "Withdrawals Are Not Allowed:", "Total Balance Is Used Up Yearly:"), "True")
            More()
            ' Two Backs and a Finish there must still keep the later page's choice and clear the
            ' unrestricted flag.
            Press(Wizard.BackToolStripButton) : Press(Wizard.BackToolStripButton)
            Assert.Equal("", Finish())
            Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
            Assert.False(a.WithdrawalsForPlanPayoutAreUnrestricted)
            Assert.True(If(notAllowed, a.WithdrawalsForPlanPayoutNotAllowed, a.TotalBalanceIsSpentYearly))
        Next
    End Sub

    <Fact> Public Sub AnnuityWizardFinishesNormalAndVariableAnnuitiesAndCancelsOrGoesBack()
        Couple()
        Dim n As PlanItem = Open(Annuities, 1)
        Fill("Annuity's Title:", "Life Annuity")
        Assert.Contains("did not specify an owner", More())
        Fill("Owner:", "John")
        More()
        Fill("Term Certain Annuity Policy:", "True", "Purchase Cost Of Annuity:", "100,000", "Annuity Commencement Year:", "2030")
        More()
        ' Back from the term-certain page returns to the page with the purchase cost.
        Press(Wizard.BackToolStripButton)
        Assert.NotNull(Field(Wizard.Panel1, "Purchase Cost Of Annuity:"))
        More()
        Fill("Term Certain Period:", "20", "Term Certain Annuity Amount:", "8,000")
        Assert.Equal("", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal(20, CInt(n.TermCertainPeriod))
        Assert.Equal(8000D, n.TermCertainAmount)

        Dim v As PlanItem = Open(Annuities, 1)
        Fill("Annuity's Title:", "Variable Annuity", "Owner:", "Mary", "This Is A Variable Annuity:", "True")
        More()
        Fill("Starting Total Value Of Account:", "50,000", "Starting Value Of Your Contributions:", "40,000", "Annuity Commencement Year (If Any):", "2035")
        ' A commencement year on a variable annuity is refused until an annuitization rate is
        ' given; 5 is kept as 0.05.
        Assert.Contains("annuitized in 2035", More())
        Fill("Assumed Annuitization Interest Rate:", "5")
        More()
        Fill("Specific Earnings Percentage Rate:", "7")
        Assert.Equal("", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal(0.05D, v.AnnuitizationInterestRate)
        Assert.Equal(0.07D, v.SpecificROIForThisAccount)

        ' Button 1 on an existing annuity edits it; the Cancel below must bring back its old title
        ' through the snapshot.
        Open(Annuities.Item(2), 1)
        Fill("Annuity's Title:", "Changed")
        More()
        Press(Wizard.CancelToolStripButton)
        Assert.Equal(Windows.Forms.DialogResult.Cancel, Closed())
        Assert.Equal("Variable Annuity", Annuities.Item(2).Title)
    End Sub

    <Fact> Public Sub InsuranceWizardAddsSingleJointAndVariablePolicies()
        Couple()
        Dim s As PlanItem = Open(Insurances, 1)
        ' An owner of "Third Party" leaves the insured person unset, which More refuses.
        Fill("Insurance Policy's Title:", "Term Life", "Owner:", "Third Party")
        Assert.Contains("did not specify the insured person", More())
        Fill("Insured Person:", "John")
        More()
        Fill("Benefit Amount:", "250,000", "Premium Amount:", "1,200")
        Assert.Equal("", Finish())
        Closed()
        Assert.Equal(250000D, s.BenefitAmount)

        Dim j As PlanItem = Open(Insurances, 1)
        ' A second-to-die policy is refused at Finish until the joint insured person is named.
        Fill("Insurance Policy's Title:", "Joint Life", "Owner:", "John", "Insured Person:", "John", "Second-To-Die Policy:", "True")
        More()
        Fill("Benefit Amount:", "500,000")
        Assert.Contains("did not specify the joint insured person", Finish())
        Fill("Joint Insured Person:", "Mary")
        Assert.Equal("", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal("Mary", j.JointInsuredPerson)

        Dim v As PlanItem = Open(Insurances, 1)
        Fill("Insurance Policy's Title:", "Var Life", "Owner:", "Mary", "Insured Person:", "Mary", "Variable Policy:", "True")
        More()
        Fill("Benefit Amount:", "100,000")
        More()
        ' A variable policy's cash value is kept as the policy's StartingValue.
        Fill("Present Cash Value Of Variable Policy:", "20,000", "Specific Earnings Percentage Rate:", "8")
        Assert.Equal("", Finish())
        Closed()
        Assert.True(v.VariablePolicy)
        Assert.Equal(20000D, v.StartingValue)
        Assert.Equal(3, Insurances.Count)
    End Sub

    <Fact> Public Sub IraWizardAddsEachPlanTypeAndRefusesARothCostBasis()
        Couple()
        Dim types() As String = {"This Is A Traditional IRA:", "This Is A Roth IRA:", "This Is A 401(k) Account:", "This Is A Roth 401(k) Account:", "This Is A 457 Account:"}
        For Each t As String In types
            Open(IRAs, 1)
            ' Substring(10) drops "This Is A ", so "This Is A Roth IRA:" gives the title "Roth
            ' IRA:".
            Fill("IRA Or Other Plan Title:", t.Substring(10), "Starting Value:", "50,000", t, "True")
            ' Only the first type walks the owner check, the pages and Back; its rate of 25 is
            ' kept as 0.25.
            If t = types(0) Then
                Assert.Contains("did not specify an owner", More())
                Fill("Owner:", "John")
                More()
                Press(Wizard.BackToolStripButton)
                More()
                Fill("Specific Federal Income Tax Rate:", "25")
            Else
                Fill("Owner:", "Mary", "Cost Basis For This", "10,000")
                ' A cost basis is refused for the Roth IRA, Roth 401(k) and 457 but not for the
                ' 401(k); it is then cleared for all four so Finish passes.
                If t <> types(2) Then Assert.Contains("cost basis for a Roth account or a 457", Finish())
                Fill("Cost Basis For This", "")
            End If
            Assert.Equal("", Finish())
            Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Next
        Assert.Equal(0.25D, IRAs.Item(1).SpecificFedTaxRateForThisAccount)
        Assert.True(IRAs.Item(2).RothIRA AndAlso IRAs.Item(3).Normal401kPlan AndAlso IRAs.Item(4).Roth401kPlan AndAlso IRAs.Item(5).Normal457Plan)
        ' The Roth IRA got no specific rate, so it keeps 0.
        Assert.Equal(0D, IRAs.Item(2).SpecificFedTaxRateForThisAccount)
    End Sub

    <Fact> Public Sub PensionWizardAddsPensionSocialSecurityAndOtherIncome()
        Couple()
        Dim p As PlanItem = Open(Pensions, 1)
        Fill("Title:", "John Pension", "Owner:", "John", "Payment Start Year:", "2027", "Payment Amount:", "24,000")
        More()
        Fill("Contingent Annuitant Pension Option:", "True", "If This Pension Is Indexed, Enter Rate:", "2")
        More()
        ' With the contingent option ticked, the beneficiary percentage is required; 50 is kept as
        ' 0.5 and the index rate sets IndexContinues.
        Assert.Contains("omitted the percentage in the ""Contingent Beneficiary Percentage:""", More())
        Fill("Contingent Beneficiary Percentage:", "50")
        More()
        Assert.Equal("", Finish())
        Closed()
        Assert.Equal(24000D, p.ContingentAnnuitantLifeAnnuityAmount)
        Assert.Equal(0.5D, p.ContingentBeneficiaryPercentage)
        Assert.True(p.IndexContinues)

        Dim s As PlanItem = Open(Pensions, 1)
        Fill("Title:", "Mary SS", "Owner:", "Mary", "Payment Amount:", "18,000", "Payments Are Social Security Receipts:", "True")
        More()
        Fill("Survivor benefit percentage:", "100")
        Assert.Equal("", Finish())
        Closed()
        Assert.True(s.SocialSecurityBenefit)
        ' A pension or social security amount is kept as ContingentAnnuitantLifeAnnuityAmount,
        ' while other income goes to TermCertainAmount and its period.
        Assert.Equal(18000D, s.ContingentAnnuitantLifeAnnuityAmount)

        Dim o As PlanItem = Open(Pensions, 1)
        Fill("Title:", "Rental", "Owner:", "John", "Payment Amount:", "12,000", "Payments Are Other Income Receipts:", "True")
        More()
        Fill("Other Income Period:", "10")
        More()
        Assert.Equal("", Finish())
        Closed()
        Assert.Equal(12000D, o.TermCertainAmount)
        Assert.Equal(10, CInt(o.TermCertainPeriod))
    End Sub

    <Fact> Public Sub DepositWizardAddsADepositAndRefusesAnEmptyAmount()
        Couple()
        ' Button 3 on an account adds a deposit; an empty amount is refused, and the start year,
        ' left unfilled, is the current year.
        Dim d As PlanItem = Open(NewItem(Accounts, "Brokerage"), 3)
        Fill("Deposit Duration Years:", "10")
        Assert.Contains("""Deposit Amount:""", Finish())
        Fill("Deposit Amount:", "5,000")
        Assert.Equal("", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal(5000D, d.DepositAmount)
        Assert.Equal(Now.Year, CInt(d.DepositStartYear))
    End Sub

    <Fact> Public Sub WithdrawalWizardAddsAndCopiesAWithdrawalWithinOneHundredPercent()
        Couple()
        Dim a As PlanItem = NewItem(Accounts, "Brokerage")
        Dim w As PlanItem = Open(a, 4)
        Fill("Withdraw This Percentage:", "40", "Withdrawal Start Year:", "")
        ' A cleared start year is refused at Finish.
        Assert.Contains("without a start year", Finish())
        Fill("Withdrawal Start Year:", "2027")
        Assert.Equal("", Finish())
        Closed()
        ' A right-drag copy of the withdrawal onto its account opens the wizard filled with it.
        Open(Accounts.Item(1), 4, Accounts.Item(1).Payouts.Item(1))
        Fill("Withdraw This Percentage:", "70")
        ' The copy's 70% plus the first withdrawal's 40% in 2027 gives 110%, refused; 60% gives
        ' exactly 100% and passes as the second withdrawal.
        Assert.Contains("add up to over 100%", Finish())
        Assert.Equal("2027", Field(Wizard.Panel1, "Withdrawal Start Year:").Text)
        Fill("Withdraw This Percentage:", "60")
        Assert.Equal("", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal(0.6D, Accounts.Item(1).Payouts.Item(2).PayoutPercent)
    End Sub

    <Fact> Public Sub TransferWizardUsesBothPagesForATraditionalIra()
        Couple()
        NewItem(Accounts, "Brokerage")
        ' Button 5 on an IRA adds a transfer; the panel's height is taken to check Back restores
        ' it.
        Dim t As PlanItem = Open(NewItem(IRAs, "John IRA"), 5)
        Dim height As Integer = Wizard.Panel1.Height
        Fill("Withdraw This Amount Only:", "10,000")
        Assert.Contains("omitted the destination", More())
        Fill("Destination Title:", "Brokerage")
        More()
        Press(Wizard.BackToolStripButton)
        Assert.Equal(height, Wizard.Panel1.Height)
        More()
        Fill("Pay from the account selected below:", "True")
        ' Choosing to pay the tax from an account requires the Pay From choice.
        Assert.Contains("not specified which of your plan's accounts", Finish())
        Fill("Pay From:", "Brokerage", "Use This Specific Tax Rate:", "30")
        Assert.Equal("", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal("Brokerage", t.DestinationTitle)
        Assert.Equal("Brokerage", t.IRATaxSourceTitle)
        Assert.Equal(10000D, t.TransferWithdrawalAmount)
    End Sub

    <Fact> Public Sub CostWizardAddsACostWhoseCycleEndsInItsLastYear()
        Couple()
        Dim c As PlanItem = Open(NewItem(Accounts, "Brokerage"), 6)
        ' An empty cost amount is refused first.
        Assert.Contains("""Amount Of Cost:""", Finish())
        Fill("Amount Of Cost:", "2,000", "Cost Duration Years:", "10", "Cost Cycle Years:", "4")
        ' Over 10 years a 4-year cycle is refused and a 3-year cycle accepted.
        Assert.Contains("cycle that does not trigger", Finish())
        Fill("Cost Cycle Years:", "3")
        Assert.Equal("", Finish())
        Closed()
        Assert.Equal(3, CInt(c.InstructionCycleYears))
        Assert.Equal(2000D, c.PayinAmount)
    End Sub

    <Fact> Public Sub BeneficiaryWizardNamesABeneficiaryOtherThanTheAsset()
        Couple()
        Dim b As PlanItem = Open(NewItem(Accounts, "Brokerage"), 7)
        Fill("Beneficiary's Percentage:", "40")
        Assert.Contains("omitted the beneficiary", Finish())
        Fill("Beneficiary:", "Brokerage")
        ' The beneficiary may not be the asset that holds it; 40 is kept as 0.4.
        Assert.Contains("to be the asset itself", Finish())
        Fill("Beneficiary:", "Mary")
        Assert.Equal("", Finish())
        Closed()
        Assert.Equal("Mary", b.BeneficiaryName)
        Assert.Equal(0.4D, b.BeneficiaryPercent)
    End Sub

    <Fact> Public Sub ParameterChangeWizardWorksOnAnAssetAndOnThePlanParameters()
        Couple()
        Dim a As PlanItem = Open(NewItem(Accounts, "Brokerage"), 8)
        ' Button 8 on an asset adds a parameter change, which needs its effective year; a tax rate
        ' of 20 is kept as 0.2.
        Assert.Contains("forgot to enter the effective year", Finish())
        Fill("Start Year For Parameter Change:", "2030", "Effective Federal Tax Rate:", "20")
        Assert.Equal("", Finish())
        Closed()
        Assert.Equal(0.2D, a.ParmChangeFederalIncomeTax)

        Parameters.PlanYearlyBuyingPower = 60000
        ' Button 2 on Parameters adds a global change; -10,000 is within the 60,000 of living
        ' expenses.
        Dim g As PlanItem = Open(Parameters, 2)
        Fill("Start Year For Parameter Change:", "2032")
        More()
        Fill("Change Living Expenses By This Amount:", "-10,000")
        Assert.Equal("", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal(-10000D, Parameters.ParmChanges.Item(1).ParmChangeLivingExpenseSpecified)
        Assert.Equal(2032, CInt(g.ParmChangeEffectiveYear))
        ' Moving the plan's start year past that change is refused.
        Open(Parameters, 1)
        Fill("Estimated Living Expenses", "60,000", "Calculation Start Year:", "2033", "Retirement Payout Start Year:", "2035",
             "Cost Of Living Adjustment Percentage:", "3", "Earnings Rate For All Accounts:", "6", "Effective Federal Tax Rate:", "20")
        ' A calculation start of 2033 falls after the 2032 change, so Finish is refused and the
        ' wizard stays open.
        Assert.Contains("The effective year of 2032 is before the plan's calculation start year.", Finish())
        Assert.Equal(Windows.Forms.DialogResult.None, Wizard.DialogResult)
    End Sub

    <Fact> Public Sub ParametersWizardRunsItsFivePagesAndKeepsTheDecisionRulesAfterARefusal()
        Couple()
        Open(Parameters, 1)
        Fill("Retirement Payout Start Year:", "2030", "Cost Of Living Adjustment Percentage:", "3",
             "Earnings Rate For All Accounts:", "6", "Effective Federal Tax Rate:", "20")
        ' Every other page-one field is filled so only the missing expenses are reported.
        Assert.Contains("omitted the amount in the ""Estimated Living Expenses", More())
        Fill("Estimated Living Expenses", "60,000")
        More()
        More()
        Fill("Surplus Payout Destination Account:", "Brokerage")
        More()
        ' Panel3 is the page before the trials field; a refused Finish must leave it shown.
        Assert.True(Wizard.Panel3.Visible)
        More()
        Wizard.McsTrials.Text = "x"
        Assert.Contains("""x"" in the field for ""number of trials"" is not a valid number", Finish())
        Assert.True(Wizard.Panel3.Visible)
        Wizard.McsTrials.Text = "500"
        ' The all-0% message is shown, yet the wizard still closes with OK, and the profile
        ' becomes " Custom Profile" with its leading space.
        Assert.Contains("variations are all 0%", Finish())
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal(60000D, Parameters.PlanYearlyBuyingPower)
        Assert.Equal(2030, CInt(Parameters.PlanPayoutStartYear))
        Assert.Equal("Brokerage", Parameters.SurplusPayoutDestinationTitle)
        Assert.Equal(" Custom Profile", Parameters.DecisionRulesProfile)
    End Sub

    <Fact> Public Sub PlanDescriptionWizardNeedsAText()
        Couple()
        ' Button 1 on Summary edits the plan description, which is kept as
        ' ParametersCollection.Item(1).Title; Fill("", ...) reaches its only text box.
        Open(Summary, 1)
        Fill("", "")
        Assert.Contains("omitted the text", Finish())
        Fill("", "Smith retirement plan")
        Finish()
        Assert.Equal(Windows.Forms.DialogResult.OK, Closed())
        Assert.Equal("Smith retirement plan", ParametersCollection.Item(1).Title)
    End Sub

    ' The parameters' Advanced page: a year's ranks made with New in FormSourceRankEdit, applied to
    ' the accounts on OK and backed out on Cancel.
    <Fact> Public Sub SourceRanksAreAssignedOnOkAndBackedOutOnCancel()
        Couple()
        NewItem(IRAs, "John IRA")
        NewItem(IRAs, "John 401k").Normal401kPlan = True
        Parameters.PlanYearlyBuyingPower = 60000
        Parameters.PlanCalculationStartYear = CShort(Now.Year)
        Parameters.PlanPayoutStartYear = 2030
        ' Run once with Finish after pressing Assign Sequence, then once with Cancel for another
        ' year.
        For Each ok As Boolean In {True, False}
            Open(Parameters, 1)
            Assert.Equal("", More())
            If ok Then Press(Wizard.AssignSequenceToolStripButton)
            Click("Assigned")
            Field(Wizard.Panel1, "").Text = If(ok, "2035", "2040")
            ' The edit is set before Click("New") because that click blocks in the modal rank
            ' editor, where the timer runs it.
            RankEdit = Sub(f)
                           For Each r As SourceRank In f.SourceRankArrayList
                               ' Ranked 0.5 the 401(k) sorts ahead of the others; it is then first
                               ' in the 2035 list and its own rank is stored as 1.
                               If r.AssetTitle = "John 401k" Then r.Rank = 0.5D
                           Next
                           f.ButtonOk.PerformClick()
                       End Sub
            Click("New")
            Press(If(ok, Wizard.FinishToolStripButton, Wizard.CancelToolStripButton))
            Closed()
        Next
        Assert.True(Parameters.IsSpecifiedPayoutSequence)
        Assert.True(SourceRankAssignedDictionary.ContainsKey(2035))
        ' The 2040 year was made in the cancelled run, so backing out removes it.
        Assert.False(SourceRankAssignedDictionary.ContainsKey(2040))
        Dim firstIn2035 As SourceRank = CType(SourceRankAssignedDictionary(2035)(0), SourceRank)
        Assert.Equal("John 401k", firstIn2035.AssetTitle)
        Assert.Contains(IRAs.Item(2).SourceRanks.theCollection.Cast(Of PlanItem)(), Function(r) r.AssignedSourceRankYear = 2035 AndAlso r.AssignedSourceRank = 1)
    End Sub

    ' After a later assigned year is deleted, a new later year is copied from the year before it.
    <Fact> Public Sub SourceRankYearIsAddedAfterALaterYearIsDeleted()
        Couple()
        NewItem(IRAs, "John IRA")
        Parameters.PlanYearlyBuyingPower = 60000
        Parameters.PlanCalculationStartYear = CShort(Now.Year)
        Parameters.PlanPayoutStartYear = 2030
        Open(Parameters, 1)
        More()
        Press(Wizard.AssignSequenceToolStripButton)
        Click("Assigned")
        Field(Wizard.Panel1, "").Text = "2035"
        RankEdit = Sub(f) f.ButtonOk.PerformClick()
        Click("New")
        Dim grid As Windows.Forms.DataGridView = Wizard.Panel1.Controls.OfType(Of Windows.Forms.Panel)().SelectMany(Function(p) p.Controls.OfType(Of Windows.Forms.DataGridView)()).First()
        ' The second row is the 2035 year just made; its delete confirmation is answered OK.
        grid.Rows(1).Selected = True
        AnswerOk = True
        Click("Delete")
        AnswerOk = False
        Field(Wizard.Panel1, "").Text = "2040"
        RankEdit = Sub(f) f.ButtonOk.PerformClick()
        Messages.Clear()
        Click("New")
        ' Making 2040 after the delete must not be refused as an invalid year, and 2035 must be
        ' gone.
        Assert.DoesNotContain("Not a valid year", String.Join("|", Messages))
        Assert.True(SourceRankAssignedDictionary.ContainsKey(2040))
        Assert.False(SourceRankAssignedDictionary.ContainsKey(2035))
    End Sub

    <Fact> Public Sub FormSourceRankEditRefusesZeroAndDuplicateRanks()
        Dim f As New FormSourceRankEdit With {.Owner = New Windows.Forms.Form}
        ' The editor is first shown on an empty list and pumped so its form is loaded before the
        ' lists under test are set.
        f.SourceRankArrayList = New ArrayList
        f.Show()
        Windows.Forms.Application.DoEvents()
        For Each second As Decimal In {0D, 1D}
            ' A second rank of 0 gives the zero-rank message, and a second rank of 1 repeats the
            ' first rank's 1; both leave DialogResult at None.
            f.SourceRankArrayList = New ArrayList From {New SourceRank With {.AssetTitle = "A", .Rank = 1}, New SourceRank With {.AssetTitle = "B", .Rank = second}}
            Messages.Clear()
            f.ButtonOk.PerformClick()
            Windows.Forms.Application.DoEvents()
            Assert.Contains(If(second = 0, "Zero rank for ""B""", "Duplicate rank"), String.Join("|", Messages))
            Assert.Equal(Windows.Forms.DialogResult.None, f.DialogResult)
        Next
    End Sub
    ' One field through TestDataEntered: its converted values, and no message when it passes.
    Private Function Entered(ByVal item As PlanItem, ByVal code As Integer, ByVal text As String) As DataEntryFieldDefType
        Dim f(0) As DataEntryFieldDefType
        f(0).FieldLabel = "Field:"
        f(0).FieldType = FIELDTYPETEXT
        f(0).FieldEditTest = code
        f(0).FieldControl = New Windows.Forms.TextBox With {.Text = text}
        Messages.Clear()
        Dim ok As Boolean = TestDataEntered(item, f)
        Windows.Forms.Application.DoEvents()
        Assert.Equal(ok, Messages.Count = 0)
        Return f(0)
    End Function

    <Fact> Public Sub TestDataEnteredChecksAndConvertsEachCode()
        Couple()
        Dim w As PlanItem = NewItem(Accounts, "Brokerage").Payouts.AddNewItem(Nothing)
        ' A withdrawal is used as the item for codes that do not need a given type.
        Entered(w, FIELDREQUIRED + FIELDTITLE, "")
        Assert.Contains("omitted the title in the ""Field:"" field", Messages(0))
        ' A new person titled like an existing one is refused as a duplicate.
        Entered(Persons.AddNewItem(Nothing), FIELDREQUIRED + FIELDTITLE, "Mary")
        Assert.Contains("""Mary"" for field ""Field:"", but that name is a duplicate", Messages(0))
        Entered(w, FIELDREQUIRED + FIELD2NDINSURED, "")
        Assert.Contains("did not specify the joint insured person", Messages(0))
        Assert.Equal("Mary", Entered(w, FIELDREQUIRED + FIELD2NDINSURED, "Mary").FieldAsString)
        Assert.Equal(2399, Entered(w, FIELDREQUIRED + FIELDYEAR, "2399").FieldAsInteger)
        ' 2399 passes as a year while 1950 is refused as unreasonable.
        Entered(w, FIELDYEAR, "1950")
        Assert.Contains("unreasonable data value in the ""Field:""", Messages(0))
        ' A start year typed with a minus sign gives 2030 and sets IgnoreNow on the item.
        Assert.Equal(2030, Entered(w, FIELDSTARTYEAR, "-2030").FieldAsInteger)
        Assert.True(w.IgnoreNow)
        ' An empty parameter-change year or percent gives -1.
        Assert.Equal(-1, Entered(w, FIELDPARMCHANGESTARTYEAR, "").FieldAsInteger)
        Entered(w, FIELDAGE, "200")
        Assert.Contains("unreasonable", Messages(0))
        Assert.Equal(-1.0F, Entered(w, FIELDPERCENT, "").FieldAsSingle)
        Assert.Equal(0.05D, Entered(w, FIELDPERCENT, "5%").FieldAsDecimal)
        ' A plus-minus percent of -5% becomes the factor 0.95, while -150% is refused for
        ' exceeding -100%.
        Assert.Equal(0.95D, Entered(w, FIELDPERCENTPLUSMINUS, "-5%").FieldAsDecimal)
        Entered(w, FIELDPERCENTPLUSMINUS, "-150%")
        Assert.Contains("For the field labeled ""Field"", the percentage factor of ""-150%"" exceeds -100%", Messages(0))
        Entered(w, FIELDMONEY, "abc")
        Assert.Contains("""abc"" is not correctly formatted for a money value", Messages(0))
        ' Money text is parsed with its comma and rounded, so "1,234.6" gives 1235.
        Assert.Equal(1235D, Entered(w, FIELDMONEY, "1,234.6").FieldAsCurrency)
        Entered(w, FIELDMONEYPLUSMINUS, "-50")
        Assert.Contains("too small negative", Messages(0))
        ' In a plus-minus money field -50 is refused, "0" gives -1 and "+1,000" gives 1000.
        Assert.Equal(-1D, Entered(w, FIELDMONEYPLUSMINUS, "0").FieldAsCurrency)
        Assert.Equal(1000D, Entered(w, FIELDMONEYPLUSMINUS, "+1,000").FieldAsCurrency)
        Assert.Equal(-1D, Entered(w, FIELDPARMCHANGEMONEY, "").FieldAsCurrency)
    End Sub

    ''' <summary>
    ''' Runs ParameterChangeDataError, checks its result agrees with whether a box was shown, and
    ''' returns the boxes' text.
    ''' </summary>
    Private Function Refused(ByVal item As PlanItem, Optional ByVal globalChange As Boolean = False) As String
        Messages.Clear()
        Dim isError As Boolean = ParameterChangeDataError(item, globalChange)
        Windows.Forms.Application.DoEvents()
        Assert.Equal(isError, Messages.Count > 0)
        Return String.Join("|", Messages)
    End Function

    <Fact> Public Sub ParameterChangeDataErrorRefusesEmptyEarlyAndConflictingChanges()
        Parameters.PlanCalculationStartYear = 2026
        Parameters.PlanYearlyBuyingPower = 60000
        Dim c As PlanItem = Parameters.ParmChanges.AddNewItem(Nothing)
        Assert.Contains("forgot to enter the effective year", Refused(c))
        c.ParmChangeEffectiveYear = 2025
        Assert.Contains("earlier than the plan's calculation start year of 2026", Refused(c))
        c.ParmChangeEffectiveYear = 2030
        ' A change with a year but no item set is refused.
        Assert.Contains("at least one item", Refused(c))
        c.ParmChangeLivingExpenseSpecified = -70000
        ' -70,000 exceeds the 60,000 of expenses; -10,000 with a factor of 0.9 is refused for
        ' giving both, and passes once the factor is -1.
        Assert.Contains("larger than the beginning living expenses", Refused(c))
        c.ParmChangeLivingExpenseSpecified = -10000
        c.ParmChangeLivingExpenseChangeFactor = 0.9D
        Assert.Contains("a value for both", Refused(c))
        c.ParmChangeLivingExpenseChangeFactor = -1
        Assert.Equal("", Refused(c))
        c.ParmChangeLivingExpenseSpecified = 10000
        Dim d As PlanItem = Parameters.ParmChanges.AddNewItem(Nothing)
        d.ParmChangeEffectiveYear = 2030
        d.ParmChangeLivingExpenseChangeFactor = 1.1D
        ' Two changes of living expenses in 2030 are refused.
        Assert.Contains("more than one Parameter Change instruction to change living expenses in 2030", Refused(d))
        d.ParmChangeLivingExpenseChangeFactor = -1
        c.ParmChangeLivingExpenseSpecified = -10000
        d.ParmChangeLivingExpenseSpecified = -55000
        ' -10,000 and -55,000 give -65,000, more than the 60,000 of expenses.
        Assert.Contains("two or more parameter change instructions", Refused(d))
        ' The global parameters' new expenses must still cover the changes.
        d.IgnoreNow = True
        Parameters.PlanYearlyBuyingPower = 5000
        Assert.Contains("larger than this new living expenses amount", Refused(Parameters, True))
        Parameters.PlanYearlyBuyingPower = 10000
        Assert.Equal("", Refused(Parameters, True))
    End Sub

    <Fact> Public Sub TestSumOfPercentagesAddsTheSameYearsOrAllBeneficiaries()
        Couple()
        Dim a As PlanItem = NewItem(Accounts, "Brokerage")
        Dim w1 As PlanItem = a.Payouts.AddNewItem(Nothing)
        Dim w2 As PlanItem = a.Payouts.AddNewItem(Nothing)
        w1.PayoutStartYear = 2030 : w1.PayoutPercent = 0.6D
        w2.PayoutStartYear = 2031 : w2.PayoutPercent = 0.5D
        ' 60% in 2030 and 50% in 2031 are checked per year, so they pass; moved to 2030 they give
        ' 110%, and 40% brings it to 100%.
        Assert.Equal("", TestSumOfPercentages(w2))
        w2.PayoutStartYear = 2030
        Assert.Equal("You have mistakenly specified withdrawal percentage amounts from Brokerage in the year 2030 that add up to over 100%. Check each instruction's percentage.", TestSumOfPercentages(w2))
        w2.PayoutPercent = 0.4D
        Assert.Equal("", TestSumOfPercentages(w2))
        Dim b1 As PlanItem = a.Beneficiaries.AddNewItem(Nothing)
        Dim b2 As PlanItem = a.Beneficiaries.AddNewItem(Nothing)
        b1.BeneficiaryPercent = 0.6D
        b2.BeneficiaryPercent = 0.5D
        ' Beneficiary percentages are added without regard to year: 60% and 50% give 110%.
        Assert.Contains("beneficiary percentage amounts from Brokerage that add up to over 100%", TestSumOfPercentages(b2))
        Dim t1 As PlanItem = a.Transfers.AddNewItem(Nothing)
        Dim t2 As PlanItem = a.Transfers.AddNewItem(Nothing)
        t1.TransferStartYear = 2030 : t1.TransferPercent = 0.7D
        t2.TransferStartYear = 2030 : t2.TransferPercent = 0.7D
        ' Two 70% transfers in 2030 give 140%, and checking from the first transfer also finds the
        ' second.
        Assert.Contains("transfer percentage amounts from Brokerage in the year 2030", TestSumOfPercentages(t1))
    End Sub
End Class
