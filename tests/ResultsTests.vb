Public Class ResultsTests
    ' Pat, 75 in 2025, lives to 77, so the plan runs 2025-2027: Savings (taxed 20% on earnings,
    ' basis equal to value) and Pat IRA (minimum distributions by IRS Table I, taxed 20%) pay
    ' 10,000 a year at 5%, the expense rising by a factor of 1.1 in 2027.
    Private Const Plan As String = "<?xml version=""1.0""?><forecaster><parameters><params><title>Small Plan</title>" &
        "<planyearlybuyingpower>10000</planyearlybuyingpower><plancalculationstartyear>2025</plancalculationstartyear>" &
        "<planpayoutstartyear>2025</planpayoutstartyear><costoflivingadjustment>0</costoflivingadjustment>" &
        "<yourestimatedroi>0.05</yourestimatedroi><yourfederaltaxrate>0.15</yourfederaltaxrate><yourstatetaxrate>0.05</yourstatetaxrate>" &
        "<roisd>0.1</roisd><colasd>0.01</colasd><seed>11</seed><trials>20</trials><seeduseiscorrect>True</seeduseiscorrect>" &
        "<assignedsourcerankconversiondone>True</assignedsourcerankconversiondone><surpluspayoutdestinationtitle>Savings</surpluspayoutdestinationtitle>" &
        "<parameterchanges><parameterchange><parmchangeeffectiveyear>2027</parmchangeeffectiveyear>" &
        "<parmchangelivingexpensechangefactor>1.1</parmchangelivingexpensechangefactor></parameterchange></parameterchanges></params></parameters>" &
        "<persons><person><title>Pat</title><birthdate>1/1/1950</birthdate><lifeexpectancy>77</lifeexpectancy>" &
        "<isaspouse>True</isaspouse><isasourceofpayoutfunds>True</isasourceofpayoutfunds></person></persons>" &
        "<accounts><account><title>Savings</title><initialowner>Pat</initialowner><startingvalue>100000</startingvalue><taxnormal>True</taxnormal>" &
        "<costbasis>100000</costbasis><withdrawalsforplanpayoutareunrestricted>True</withdrawalsforplanpayoutareunrestricted></account></accounts>" &
        "<iras><ira><title>Pat IRA</title><owner>Pat</owner><startingvalue>100000</startingvalue><costbasis>0</costbasis>" &
        "<singlelifeexpectancypayoutoption>True</singlelifeexpectancypayoutoption></ira></iras></forecaster>"

    ''' <summary>
    ''' Plays the user: accepts the notices, answers message boxes with their first button (keeping
    ''' their text), runs the simulation from its parameters page, and when no window waits plays
    ''' the steps in turn; after the last it closes the program. Answers and steps are posted to
    ''' the message loop, so that no tick waits inside another.
    ''' </summary>
    Private Class User
        Public WithEvents Clock As New Timer With {.Interval = 100}
        Public ReadOnly Steps As New Queue(Of Action(Of FormMDI))
        Public ReadOnly Messages As New List(Of String)
        Public Failure As Exception
        Private Busy As Boolean
        Private ReadOnly Seen As New HashSet(Of Form)
        Private EntryClicked As Date

        Private Function Answer(ByVal f As Form) As Action
            If TypeOf f Is FormNotices Then Return AddressOf CType(f.Controls("ButtonAccept"), Button).PerformClick
            If TypeOf f Is FormNotice Then Return AddressOf f.Close
            If f.GetType().Name = "MessageBoxForm" Then
                Dim Field = Function(Name As String) f.GetType().GetField(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                Messages.Add(CStr(Field("msgbox_text")))
                Return AddressOf CType(Field("buttons"), Button())(0).PerformClick
            End If
            Dim Entry As FormDataEntry = TryCast(f, FormDataEntry)
            If Entry Is Nothing Then Return Nothing
            ' A click that comes before the page waits for a button is lost, so a page still shown
            ' three seconds later is clicked again.
            Seen.Remove(f)
            If Now < EntryClicked.AddSeconds(3) Then Return Nothing
            EntryClicked = Now
            Return AddressOf If(Entry.MonteCarloToolStripButton.Visible, Entry.MonteCarloToolStripButton, Entry.DecisionRulesToolStripButton).PerformClick
        End Function

        Private Sub Clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clock.Tick
            For Each f As Form In Application.OpenForms
                If f.Visible AndAlso Seen.Add(f) Then
                    Dim Reply As Action = Answer(f)
                    If Reply IsNot Nothing Then f.BeginInvoke(Reply) : Return
                End If
            Next
            Dim Main As FormMDI = Global.Forecaster3.My.MyProject.Forms.FormMDI
            If Busy OrElse Main.SplashActive OrElse Not Main.Visible Then Return
            If Steps.Count = 0 Then Clock.Stop() : Main.Close() : Return
            Dim [Step] As Action(Of FormMDI) = Steps.Dequeue()
            Busy = True
            Main.BeginInvoke(Sub()
                                 Try
                                     [Step](Main)
                                 Catch ex As Exception
                                     Failure = ex
                                     Steps.Clear()
                                 End Try
                                 Busy = False
                             End Sub)
        End Sub
    End Class

    ''' <summary>
    ''' Starts the program, opens the plan from the File menu's recent list, calculates it, then
    ''' plays the given steps.
    ''' </summary>
    Private Shared Function Run(ByVal PlanText As String, ByVal ParamArray Steps() As Action(Of FormMDI)) As User
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "Forecaster3ResultsTests")
        Directory.CreateDirectory(Folder)
        Dim PlanFile As String = Path.Combine(Folder, "plan.frc")
        File.WriteAllText(PlanFile, PlanText)
        SaveSetting("forecaster", "MRUList", "File1", PlanFile)
        Dim User As New User
        User.Steps.Enqueue(Sub(Main)
                               For Each Item As ToolStripItem In Main.FileToolStripMenuItem.DropDownItems
                                   If PlanFile.Equals(Item.Tag) Then Item.PerformClick() : Exit For
                               Next
                               Main.CalculateForecastToolStripButton.PerformClick()
                           End Sub)
        For Each [Step] In Steps
            User.Steps.Enqueue([Step])
        Next
        ' A program's process starts once; these are left over from an earlier run in this one.
        WindowRestoreComplete = False
        MDIChildOutline = Nothing
        User.Clock.Start()
        Global.Forecaster3.My.MyProject.Application.Run(New String() {})
        If User.Failure IsNot Nothing Then Throw New Exception(User.Failure.Message, User.Failure)
        Return User
    End Function

    Private Shared Function Windows() As List(Of FormDisplay)
        Return Application.OpenForms.OfType(Of FormDisplay).ToList()
    End Function

    Private Shared Function Window(ByVal Title As String) As FormDisplay
        Return Windows.Single(Function(w) w.Text = Title)
    End Function

    ' The grid's rows as the user reads them, cells joined by "|".
    Private Shared Function Rows(ByVal Grid As DataGridView) As List(Of String)
        Return Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) Trim(CStr(c.Value))))).ToList()
    End Function

    Private Shared Function MenuTexts(ByVal Menu As ToolStripMenuItem) As List(Of String)
        Return Menu.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToList()
    End Function

    ' Worked by hand, every amount rounded to the dollar as the program does:
    ' IRA 2025: 100,000 / 13.4 = 7,463 withdrawn, tax 1,493, net 5,970; earnings 5% of 92,537 = 4,627;
    '   end 97,164. 2026: / 12.7 = 7,651, tax 1,530, net 6,121; 5% of 89,513 = 4,476; end 93,989.
    '   2027: / 12.1 = 7,768, tax 1,554, net 6,214; 5% of 86,221 = 4,311; end 90,532.
    ' Savings pays the rest: 2025 earnings 5,000, tax 1,000, 10,000 - 5,970 = 4,030, end 99,970;
    '   2026 4,998 (half to even), tax 1,000, 3,879, end 100,089; 2027 5,004, tax 1,001,
    '   11,000 - 6,214 = 4,786, end 99,306.
    ' Estate: IRA 90,532 less 20% income tax 18,106 = 72,426 to heirs, plus 99,306 in Savings.
    <Fact> Public Sub CalculateOpensOneWindowPerItemWithHandWorkedFigures()
        Run(Plan, Sub(m)
                      Assert.Equal({"Pat IRA", "Savings", "Plan Overall Results"}, Windows.Select(Function(w) w.Text))
                      Assert.Equal({"Plan Outline", "", "Pat IRA", "Savings", "Plan Overall Results"}, MenuTexts(m.WindowToolStripMenuItem).Skip(5))
                      Assert.Equal({"Plan Details...", "Pat IRA...", "Savings...", "Plan Overall Results..."}, MenuTexts(m.PrintToolStripMenuItem))
                      Assert.Equal({"2025|100,000|4,627|0|1,493|0|5,970|97,164", "2026|97,164|4,476|0|1,530|0|6,121|93,989",
                                    "2027|93,989|4,311|0|1,554|0|6,214|90,532"}, Rows(Window("Pat IRA").DataGridViewResults))
                      Assert.Equal({"2025|100,000|5,000|0|1,000|0|4,030|99,970", "2026|99,970|4,998|0|1,000|0|3,879|100,089",
                                    "2027|100,089|5,004|0|1,001|0|4,786|99,306"}, Rows(Window("Savings").DataGridViewResults))
                      Dim Results As FormDisplay = Window("Plan Overall Results")
                      Assert.Equal({"2025|200,000|9,627|2,493|10,000|197,134", "2026|197,134|9,474|2,530|10,000|194,078",
                                    "2027|194,078|9,315|2,555|11,000|189,838"}, Rows(Results.DataGridViewResults))
                      Dim Estate As List(Of String) = Rows(Results.DataGridViewJournal)
                      Assert.Contains("2028|90,532|Total amount remaining in IRA assets", Estate)
                      Assert.Contains("2028|18,106|Total income taxes due on pending withdrawals from remaining IRA assets", Estate)
                      Assert.Contains("2028|72,426|Net pending benefit to heirs from remaining IRA assets", Estate)
                      Assert.Contains("2028|99,306|Total of estate assets remaining in accounts", Estate)
                      Assert.Equal(171732D, Calculation.PieChartNetEstateAmount)
                      Assert.Equal(18106D, Calculation.PieChartEstateTaxAmount)
                      Assert.Equal(189838.0, Results.Chart1.Value(0, 2))
                      Assert.Equal(1.1D, DecisionRules.AggregateExpenseChangePercentageAtPlanEnd)
                      Assert.True(m.RunMonteCarloToolStripButton.Enabled)
                  End Sub)
    End Sub
    ' The plan's own end value (189,838 above) is the par the trials are ranked against.
    <Fact> Public Sub SeededMonteCarloRunsItsTrialsAndRepeats()
        Dim First As List(Of String) = Nothing
        Run(Plan, Sub(m) m.RunMonteCarloToolStripButton.PerformClick(),
            Sub(m)
                Dim Histogram As FormDisplay = Window("Monte Carlo Simulation")
                Assert.Equal(20, MonteCarloResults.ResultsCount)
                First = Rows(Histogram.DataGridViewResults)
                Assert.Equal(20, First.Count)
                Assert.Contains(First, Function(r) r.StartsWith("Par=") AndAlso r.Contains("|189,838|"))
                Assert.NotEqual(First(0).Split("|"c)(1), First(11).Split("|"c)(1))
                Assert.Equal(100.0, Enumerable.Range(0, 20).Sum(Function(i) Histogram.Chart1.Value(0, i)), 6)
                Assert.Equal(0.0, Histogram.Chart1.AxisY.Min)
                m.RunMonteCarloToolStripButton.PerformClick()
            End Sub,
            Sub(m)
                Assert.Single(Windows, Function(w) w.DisplayObject.ObjectType = "montecarloresults")
                Assert.Equal(First, Rows(Window("Monte Carlo Simulation").DataGridViewResults))
            End Sub)
    End Sub

    ' First payout year: the IRA's 7,463 (5,970 net) and 4,030 from Savings make 11,493 withdrawn.
    <Fact> Public Sub DecisionRulesRunToItsWindowAndAccounting()
        Run(Plan, Sub(m) m.DecisionRulesToolStripButton.PerformClick(),
            Sub(m)
                Dim Rules As FormDisplay = Window("Withdrawal Rules Simulation - Profile:  Custom Profile")
                Assert.Equal(20, MonteCarloResults.ResultsCount)
                Assert.Equal({"Withdrawal Rules Histogram", "Yearly Expense Funding", "Yearly Portfolio Values", "Help"},
                             Rules.TabControlCharts.TabPages.Cast(Of TabPage).Select(Function(t) t.Text))
                Dim Accounting As List(Of String) = Rows(Rules.DataGridViewJournal)
                Assert.Contains("Minimum Required Distribution From Pat IRA (based on plan's current balance)|7,463", Accounting)
                Assert.Contains("Withdrawal For Expenses From Savings, No Tax Due|4,030", Accounting)
                Assert.Contains("First Year's Total Portfolio Withdrawal|11,493", Accounting)
                Assert.Contains("First Year's Beginning Portfolio Value|200,000", Accounting)
                Assert.Contains("Success Rate|100%", Accounting)
                ' The amounts' column ends left of the vertical scroll bar, so every amount shows whole
                Rules.TabControlGrids.SelectedIndex = 1
                Dim Journal As DataGridView = Rules.DataGridViewJournal
                Assert.InRange(Journal.Columns.GetColumnsWidth(DataGridViewElementStates.Visible), 0, Journal.Width - SystemInformation.VerticalScrollBarWidth)
                ' The expense funding chart and its export lines run over the payout years 2025-2027.
                Assert.Equal("2027", Rules.Chart2.Legend(2))
                Assert.Equal({"2025", "2026", "2027"}, DisplayManager.WithdrawalRulesArray2.Select(Function(l) l.Split(CChar(vbTab))(0)))
            End Sub)
        ' With no living expense and no IRA nothing is withdrawn, so the initial rate is 0: the rules still run.
        Dim NoExpense As String = Plan.Replace("<planyearlybuyingpower>10000", "<planyearlybuyingpower>0")
        Run(NoExpense.Remove(NoExpense.IndexOf("<iras>")) & "</forecaster>", Sub(m) m.DecisionRulesToolStripButton.PerformClick(),
            Sub(m) Window("Withdrawal Rules Simulation - Profile:  Custom Profile").Close())
    End Sub

    ' A results grid that scrolls only up and down, as the withdrawal accounting: its columns fill
    ' it but end left of the vertical scroll bar, so no amount is hidden under the bar.
    <Fact> Public Sub GridColumnsLeaveRoomForTheScrollBar()
        Using Window As New Form With {.Size = New Drawing.Size(600, 200)}
            Dim Grid As New DataGridView With {.Dock = DockStyle.Fill}
            Window.Controls.Add(Grid)
            Window.Show()
            Dim Lines As New List(Of String) From {"Item" & vbTab & "Amount"}
            Lines.AddRange(Enumerable.Range(1, 30).Select(Function(i) "Withdrawal " & i & vbTab & "11,588"))
            DisplayManager.PopulateGrid(Grid, 7, Lines.ToArray)
            Assert.InRange(Grid.Columns.Cast(Of DataGridViewColumn).Sum(Function(c) c.Width), 400, Grid.Width - SystemInformation.VerticalScrollBarWidth)
        End Using
    End Sub

    <Fact> Public Sub WindowMenuLaysOutTheWindowsAndClosingOneDropsItsEntries()
        Dim User As User = Run(Plan, Sub(m)
                      m.TileVerticalToolStripMenuItem.PerformClick()
                      Assert.Equal(4, Windows.Cast(Of Form).Concat({CType(MDIChildOutline, Form)}).Select(Function(w) w.Left).Distinct().Count())
                      m.TileHorizontalToolStripMenuItem.PerformClick()
                      Assert.Equal(4, Windows.Cast(Of Form).Concat({CType(MDIChildOutline, Form)}).Select(Function(w) w.Top).Distinct().Count())
                      m.CascadeToolStripMenuItem.PerformClick()
                      Dim Cascaded As IEnumerable(Of Form) = Windows.Cast(Of Form).Append(MDIChildOutline)
                      Assert.Single(Cascaded.Select(Function(w) w.Left - w.Top).Distinct())
                      Assert.Equal(4, Cascaded.Select(Function(w) w.Left).Distinct().Count())
                      Window("Plan Overall Results").WindowState = FormWindowState.Minimized
                      m.ArrangeIconsToolStripMenuItem.PerformClick()
                      Window("Savings").Close()
                      Assert.DoesNotContain("Savings", MenuTexts(m.WindowToolStripMenuItem))
                      Assert.DoesNotContain("Savings...", MenuTexts(m.PrintToolStripMenuItem))
                      Assert.Equal(2, Windows.Count)
                  End Sub)
        Assert.DoesNotContain(User.Messages, Function(t) t.Contains("MenuItem_Click"))
    End Sub

    ' A plan that fails TestUserData is not calculated: its message is shown and no window opens.
    <Fact> Public Sub CalculateRefusesAPlanWithADuplicateTitle()
        Dim User As User = Run(Plan.Replace("<title>Pat IRA</title>", "<title>savings</title>"), Sub(m)
                                                                                                    Assert.Empty(Windows)
                                                                                                    Assert.False(m.RunMonteCarloToolStripButton.Enabled)
                                                                                                End Sub)
        Assert.Contains(User.Messages, Function(t) t.StartsWith("savings is a duplicate of the name of another person or title of another asset."))
    End Sub

    ' More than two principals is refused by TestUserData's check, which runs after the counting
    ' loop's On Error Resume Next is turned off.
    <Fact> Public Sub CalculateRefusesAPlanWithThreePrincipals()
        Dim Extra As String = "<person><title>Lee</title><birthdate>1/1/1952</birthdate><lifeexpectancy>90</lifeexpectancy><isaspouse>True</isaspouse><isasourceofpayoutfunds>True</isasourceofpayoutfunds></person>" &
                              "<person><title>Kim</title><birthdate>1/1/1954</birthdate><lifeexpectancy>90</lifeexpectancy><isaspouse>True</isaspouse></person></persons>"
        Dim User As User = Run(Plan.Replace("</persons>", Extra), Sub(m) Assert.Empty(Windows))
        Assert.Contains(User.Messages, Function(t) t.StartsWith("There are 3 persons defined as ""Principal"" in your plan."))
    End Sub

    ' Savings exempt from state tax with a federal rate of 0, and exempt from federal tax with a
    ' state rate of 0, pays no tax on its earnings (5% on 5,000 and 15% on 5,000 before the mend).
    <Fact> Public Sub AnAccountExemptFromTheOnlyTaxedLevelPaysNoTax()
        Dim NoTax As Action(Of FormMDI) = Sub(m) Assert.All(Rows(Window("Savings").DataGridViewResults), Sub(r) Assert.Equal("0", r.Split("|"c)(4)))
        Run(Plan.Replace("<yourfederaltaxrate>0.15<", "<yourfederaltaxrate>0<").Replace("True</taxnormal>", "False</taxnormal><taxexemptstate>True</taxexemptstate>"), NoTax)
        Run(Plan.Replace("<yourstatetaxrate>0.05<", "<yourstatetaxrate>0<").Replace("True</taxnormal>", "False</taxnormal><taxexemptfed>True</taxexemptfed>"), NoTax)
    End Sub

    ' Savings pays the 1,010 premium of Kim's single-life policy on Pat each year while Pat lives.
    ' The premium is Pat's gift to Kim, Lee and Max at 35/35/30%: 354 + 353 + 303 = 1,010.
    <Fact> Public Sub PremiumTransfersReachALivingInsuredsPolicy()
        Dim Heir = Function(Name As String) "<person><title>" & Name & "</title><birthdate>1/1/1990</birthdate><lifeexpectancy>90</lifeexpectancy><isaspouse>False</isaspouse></person>"
        Dim Share = Function(Name As String, Part As String) "<beneficiary><beneficiaryname>" & Name & "</beneficiaryname><beneficiarypercent>" & Part & "</beneficiarypercent></beneficiary>"
        Dim User As User = Run(Plan.Replace("</persons>", Heir("Kim") & Heir("Lee") & Heir("Max") & "</persons>") _
            .Replace("</account>", "<transfers><transfer><destinationtitle>Pat Life</destinationtitle><transferwithdrawalamount>1010</transferwithdrawalamount></transfer></transfers></account>") _
            .Replace("</forecaster>", "<insurances><insurance><title>Pat Life</title><owner>Kim</owner><insuredperson>Pat</insuredperson><straightlifepolicy>True</straightlifepolicy>" &
                     "<premiumamount>1010</premiumamount><benefitamount>100000</benefitamount><beneficiaries>" & Share("Kim", "0.35") & Share("Lee", "0.35") & Share("Max", "0.30") &
                     "</beneficiaries></insurance></insurances></forecaster>"),
            Sub(m)
                Assert.All(Rows(Window("Savings").DataGridViewResults), Sub(r) Assert.Equal("1,010", r.Split("|"c)(5)))
                Assert.Contains("2025|353|Net transfer to Pat Life (Lee), no gift tax", Rows(Window("Savings").DataGridViewJournal))
            End Sub)
        Assert.DoesNotContain(User.Messages, Function(t) t.StartsWith("The calculation had problems."))
    End Sub

    ' An IRA with a joint life option whose beneficiary, "Third Party", names no plan item: the
    ' plan is calculated and reported in error, with no crash box.
    <Fact> Public Sub AJointLifeIraWithAThirdPartyBeneficiaryIsReportedInError()
        Dim Titles As IEnumerable(Of String) = Nothing
        Dim User As User = Run(Plan.Replace("True</singlelifeexpectancypayoutoption>", "False</singlelifeexpectancypayoutoption><jointlifeexpectancywithbrotheroption>True</jointlifeexpectancywithbrotheroption>" &
                                            "<beneficiaries><beneficiary><beneficiaryname>Third Party</beneficiaryname><beneficiarypercent>1</beneficiarypercent></beneficiary></beneficiaries>"),
                               Sub(m) Titles = Windows.Select(Function(w) w.Text).ToList())
        Assert.DoesNotContain(User.Messages, Function(t) t.Contains("DoOneAccountTransaction"))
        Assert.Contains(User.Messages, Function(t) t.StartsWith("The calculation had problems."))
        Assert.Contains("Pat IRA", Titles)
    End Sub
End Class
