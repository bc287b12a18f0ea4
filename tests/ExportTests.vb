Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel

Public Class ExportTests
    Implements IDisposable
    ''' <summary>
    ''' Folder carries the process id, so runs in separate processes keep their files apart; Dispose
    ''' deletes it with everything inside.
    ''' </summary>
    Private Shared ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ExportTests" & Process.GetCurrentProcess().Id)

    ''' <summary>
    ''' Mdi is read anew on each use, so after OpenPlan or Dispose sets the default instance to
    ''' Nothing, the next read gets a freshly created main window.
    ''' </summary>
    Private Shared ReadOnly Property Mdi As FormMDI
        Get
            Return Global.Forecaster3.My.MyProject.Forms.FormMDI
        End Get
    End Property

    Private Const Plan As String = "<?xml version=""1.0""?><forecaster><parameters><params><title>Test Plan</title>" &
        "<description>Export test plan</description><planyearlybuyingpower>40000</planyearlybuyingpower>" &
        "<plancalculationstartyear>2025</plancalculationstartyear><planpayoutstartyear>2030</planpayoutstartyear>" &
        "<costoflivingadjustment>0.03</costoflivingadjustment><yourestimatedroi>0.05</yourestimatedroi>" &
        "<yourfederaltaxrate>0.15</yourfederaltaxrate><yourstatetaxrate>0.05</yourstatetaxrate><seed>0</seed><trials>50</trials>" &
        "<seeduseiscorrect>True</seeduseiscorrect><assignedsourcerankconversiondone>True</assignedsourcerankconversiondone>" &
        "<surpluspayoutdestinationtitle>Savings</surpluspayoutdestinationtitle></params></parameters>" &
        "<persons><person><title>Pat</title><birthdate>6/15/1962</birthdate><lifeexpectancy>90</lifeexpectancy>" &
        "<isaspouse>True</isaspouse><isasourceofpayoutfunds>True</isasourceofpayoutfunds></person></persons>" &
        "<accounts><account><title>Savings</title><initialowner>Pat</initialowner><startingvalue>900000</startingvalue>" &
        "<taxnormal>True</taxnormal><costbasis>900000</costbasis><withdrawalsforplanpayoutareunrestricted>True</withdrawalsforplanpayoutareunrestricted>" &
        "<deposits><deposit><depositamount>5000</depositamount><depositstartyear>2025</depositstartyear>" &
        "<depositperiodyears>5</depositperiodyears></deposit></deposits></account></accounts><pensions><pension><title>Social Security</title>" &
        "<owner>Pat</owner><pensionstartyear>2030</pensionstartyear><socialsecuritybenefit>True</socialsecuritybenefit>" &
        "<singlelifeannuitypayoutoption>True</singlelifeannuitypayoutoption><singlelifeannuityamount>18000</singlelifeannuityamount>" &
        "</pension></pensions></forecaster>"

    ' Builds the plan as FormMDI.OpenAndReadFile does after reading the file (whose plan-file
    ' limit needs the registry), then the outline window (FormMDI.NewOutline).
    Private Shared Sub OpenPlan()
        ' A fresh main window as the start makes it (other tests close theirs), with its own menus.
        Global.Forecaster3.My.MyProject.Forms.FormMDI = Nothing
        ' These shared values are cleared together so that outline state from an earlier test's
        ' window does not carry over into the new main window.
        MDIChildOutline = Nothing
        WindowRestoreComplete = False
        ' Takes three parts of the assembly version, such as major.minor.build.
        VersionCaption = GetType(FormMDI).Assembly.GetName.Version.ToString(3)
        ' Drops the objects an earlier test built, so Accounts(1) and Pensions(1) below are the
        ' ones from Plan.
        objectRoutines.RemoveAllObjects()
        ' These lookup tables are built before the XML becomes objects, matching the order in
        ' which the plan is built after a file is read.
        BuildLifeExpectancyArrays()
        BuildMiscTaxData()
        ' Plan yields one person, one account with one deposit, one pension and the parameters, so
        ' the export headings in the first test list exactly five items.
        BuildObjectsFromXMLDoc(BuildXMLDocFromFileData(Plan))
        ' Parameters must be set before the next steps, which take it or its start year.
        Parameters = ParametersCollection.AddNewItem(CType(Nothing, PlanItem))
        ' Tax tables start from PlanCalculationStartYear, which is 2025 in Plan.
        InitializeTaxTables(Parameters.PlanCalculationStartYear)
        ' The dictionaries for all objects must exist before they are merged into Parameters on
        ' the next line.
        objectRoutines.BuildAllParamChangeDictionaries()
        objectRoutines.MergeParamChangeDictionaries(Parameters)
        EstablishShortFallRanking()
        InitializeDecisionRulesParameters(Parameters)
        ' Exported sheets show this name; the first test expects "Plan" in row 2, column 1 of the
        ' account's sheet.
        CurrentFileNameSansExtension = "Plan"
        IO.Directory.CreateDirectory(Folder)
        ' Both logs go inside Folder, so Dispose removes them with the rest.
        ErrorLogFile = IO.Path.Combine(Folder, "ErrorLog.txt")
        ExceptionEventFileName = IO.Path.Combine(Folder, "ExceptionEventLog.txt")
        ' Workbook output lands in Folder\Excel, where the second test reads its .tsv files.
        Environment.SetEnvironmentVariable("EXCEL_STANDIN_DIR", IO.Path.Combine(Folder, "Excel"))
        ' UpdateExportMenu wires the menu of the first main window only.
        GetType(ExportManager).GetField("ExportMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        ' Reading Mdi here creates the new main window, and NewOutline, which is private, is
        ' invoked on it through reflection with a Normal window state.
        GetType(FormMDI).GetMethod("NewOutline", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Mdi, {FormWindowState.Normal, False})
    End Sub

    ' Closes the main window with the outline and the result windows, as the next tests expect,
    ' and removes the files.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Assigning Nothing to the default instance disposes the main window together with its
        ' child windows.
        Global.Forecaster3.My.MyProject.Forms.FormMDI = Nothing
        MDIChildOutline = Nothing
        WindowRestoreComplete = False
        ' The check is needed because a test that never calls OpenPlan, like the sheet-name test,
        ' leaves Folder uncreated.
        If IO.Directory.Exists(Folder) Then IO.Directory.Delete(Folder, True)
    End Sub

    ' Runs Action while a timer answers FormExport with the boxes Choose checks, as its Export
    ' button does, and closes every message box; returns the boxes' captions.
    Private Shared Function Answering(ByVal Action As Action, Optional ByVal Choose As Action(Of FormExport) = Nothing) As List(Of String)
        ' Shown gathers the captions of the modal forms the ticker closes, in the order it closes
        ' them.
        Dim Shown As New List(Of String)
        ' A Windows Forms timer ticks only while a message loop runs, which here means while
        ' Action is showing a modal form; Using stops and disposes it once Action returns.
        Using Ticker As New Timer With {.Interval = 100}
            AddHandler Ticker.Tick, Sub()
                                        ' The forms are copied into a list first because closing a
                                        ' form changes Application.OpenForms while the loop is
                                        ' still running.
                                        For Each Open As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            Dim Dialog As FormExport = TryCast(Open, FormExport)
                                            ' A visible ButtonExport marks a dialog that has not
                                            ' been answered yet, and hiding it below stops later
                                            ' ticks from answering the same dialog again.
                                            If Dialog IsNot Nothing AndAlso Dialog.ButtonExport.Visible Then
                                                ' Choose is only called when an export dialog is
                                                ' open, so a caller that expects none, such as
                                                ' Calculate, can leave it out.
                                                Choose(Dialog)
                                                Dialog.ButtonExport.Visible = False
                                                ' From the message loop, not this tick, so that the tick closes its boxes.
                                                Dialog.BeginInvoke(Sub()
                                                                       ExportManager.ExportThisRequest(Dialog)
                                                                       ' Setting DialogResult once the export has run
                                                                       ' closes the modal dialog, which ends the menu click
                                                                       ' and so ends Action.
                                                                       Dialog.DialogResult = DialogResult.OK
                                                                   End Sub)
                                            ElseIf Dialog Is Nothing AndAlso Open.Modal Then
                                                Shown.Add(Open.Text)
                                                Open.Close()
                                            End If
                                        Next
                                    End Sub
            Ticker.Start()
            Action()
        End Using
        Return Shown
    End Function

    ' Clicks File/"Export To Excel..." and answers the dialog.
    Private Shared Function Export(ByVal Choose As Action(Of FormExport)) As List(Of String)
        ' PerformClick runs the menu handler synchronously; its modal FormExport is answered by
        ' the ticker, and the call returns only after the dialog closes.
        Return Answering(Sub() Mdi.ExportToolStripMenuItem.PerformClick(), Choose)
    End Function

    Private Shared Function Cell(ByVal Sheet As Object, ByVal Row As Integer, ByVal Column As Integer) As String
        ' Sheet is late-bound, and an empty cell's Nothing value becomes "" so that comparisons
        ' never meet Nothing.
        Return CStr(If(Sheet.Cells(Row, Column).Value, ""))
    End Function

    ' Choices 1, 2 with instructions, and 3 on the outline with the Savings account selected: the
    ' tree picture, the account's grid as the outline shows it with its deposit, and every item.
    <Fact> Public Sub ExportWritesTreeGraphSelectedNodeAndWholePlanSheets()
        OpenPlan()
        ' Accounts(1) is Savings, the only account in Plan, and selecting its node is what puts
        ' its sheet into the export.
        MDIChildOutline.SelectTreeNode(Accounts(1).ObjectIDStamp)
        ' The account's grid as the outline fills it
        Dim Outline As New DataGridView With {.ColumnCount = 2, .AllowUserToAddRows = False}
        Accounts(1).PopulateOutlineGrid(Outline)
        Dim Grid As New List(Of String)
        For Each Line As DataGridViewRow In Outline.Rows
            ' Both sides are trimmed so that padding in the cells or on the sheet does not affect
            ' the comparison.
            Grid.Add(Trim(CStr(Line.Cells(0).Value)) & "=" & Trim(CStr(Line.Cells(1).Value)))
        Next
        Dim Shown As List(Of String) = Export(Sub(Dialog)
                                                  ' Without a calculation CheckBox4 is disabled here,
                                                  ' while the second test finds it enabled after
                                                  ' Calculate.
                                                  Assert.True(Dialog.CheckBox6.Visible)
                                                  Assert.False(Dialog.CheckBox4.Enabled)
                                                  Dialog.CheckBox1.Checked = True
                                                  Dialog.CheckBox2.Checked = True
                                                  Dialog.CheckBox6.Checked = True
                                                  Dialog.CheckBox3.Checked = True
                                              End Sub)

        Assert.Empty(Shown)
        ' The last instance is the one the export started.
        Dim App As Excel.Application = Excel.Application.Instances.Last()
        Assert.True(App.Visible)
        Dim Sheets As Excel.Sheets = App.Workbooks(1).Sheets
        ' The account's sheet name keeps a trailing space, "Savings ".
        Assert.Equal({"Tree Graph", "Savings ", "All Components"}, Sheets.Cast(Of Excel.Worksheet).Select(Function(S) S.Name))
        ' The picture on the clipboard is the whole expanded tree
        Dim Picture As Drawing.Bitmap = PrintTreeview._controlBitmap, NodeHeight As Integer = MDIChildOutline.TreeView1.Nodes(0).Bounds.Height
        ' The picture is 14 node heights tall, and each row's middle line must contain a dark
        ' pixel (brightness below 0.3), which shows that all 14 nodes were drawn with their text.
        Assert.Equal(14, Picture.Height \ NodeHeight)
        For Each Y As Integer In Enumerable.Range(0, 14).Select(Function(N) N * NodeHeight + NodeHeight \ 2)
            Assert.Contains(Enumerable.Range(0, Picture.Width), Function(X) Picture.GetPixel(X, Y).GetBrightness < 0.3)
        Next
        ' The first sheet records the paste position in cell C6, that is, row 6 and column 3.
        Assert.Equal("pasted at C6", Cell(Sheets(1), 6, 3))
        Dim Sheet As Object = Sheets(2)
        Assert.Equal("Plan", Cell(Sheet, 2, 1))
        Assert.Equal("Savings - Account Component", Cell(Sheet, 5, 2))
        Dim Written As New List(Of String)
        ' The grid is written from row 7 in columns B and C; for example, a 10-line grid fills
        ' rows 7 through 16.
        For Row As Integer = 7 To 6 + Grid.Count
            Written.Add(Trim(Cell(Sheet, Row, 2)) & "=" & Trim(Cell(Sheet, Row, 3)))
        Next
        Assert.Equal(Grid, Written)
        ' The deposit section starts directly below the grid, and its amount sits two rows under
        ' the heading in column C, formatted as "5,000".
        Dim Row2 As Integer = 7 + Grid.Count
        Assert.Equal("Deposit Instruction - Savings", Cell(Sheet, Row2, 2))
        Assert.Equal("5,000", Cell(Sheet, Row2 + 2, 3))
        Dim Headings As New List(Of String)
        For Row As Integer = 5 To 60
            ' A heading is the row just above one whose column B reads "  Item  ", and scanning
            ' rows 5 to 60 yields the headings in plan order.
            If Cell(Sheets(3), Row + 1, 2) = "  Item  " Then Headings.Add(Cell(Sheets(3), Row, 2))
        Next
        Assert.Equal({"Pat - Person Component", "Savings - Account Component", "Deposit Instruction - Savings", "Social Security - Pension Component", "Plan Parameters"}, Headings)
    End Sub

    ' Choice 4 after Calculate, with the Savings window closed and a line box of the Social
    ' Security window unchecked: the plan results and Social Security are written as their windows
    ' show them, Savings is left out without an error box.
    <Fact> Public Sub AllDisplayedResultsAreTheOpenWindowsAsShown()
        OpenPlan()
        ' Calculate passes no Choose because no export dialog appears, and no message box is
        ' expected.
        Assert.Empty(Answering(Sub() Mdi.CalculateForecastToolStripMenuItem.PerformClick()))
        DisplayManager.CloseOneCalculationDisplay(DisplayManager.FindObjectsForm(Accounts(1)), True)
        Dim Window As FormDisplay = DisplayManager.FindObjectsForm(Pensions(1))
        ' With this line box cleared, the chart's series list only Additions and Retiree Payout.
        Window.CheckBoxLineOtherPayouts.Checked = False
        Dim Dump As String = IO.Path.Combine(Folder, "Excel")

        Dim Shown As List(Of String) = Export(Sub(Dialog)
                                                  Assert.True(Dialog.CheckBox4.Enabled)
                                                  Dialog.CheckBox4.Checked = True
                                              End Sub)

        Assert.Empty(Shown)
        ' Sorting by name makes the order fixed; the closed Savings window produces no file and no
        ' box.
        Assert.Equal({"01_Combined Results .tsv", "02_Estate Results .tsv", "03_Social Security Results.tsv", "04_Social Security Journal.tsv"},
                     IO.Directory.GetFiles(Dump).Select(Function(F) IO.Path.GetFileName(F)).OrderBy(Function(F) F))
        Dim Lines() As String = IO.File.ReadAllLines(IO.Path.Combine(Dump, "03_Social Security Results.tsv"))
        For Row As Integer = 0 To Window.DataGridViewResults.RowCount - 1
            Dim Cells = Window.DataGridViewResults.Rows(Row).Cells.Cast(Of DataGridViewCell).Select(Function(C) CStr(C.Value))
            ' Grid rows start at line index 23 of the file; only the first Cells.Count
            ' tab-separated fields are compared, so any extra columns are ignored.
            Assert.Equal(String.Join(vbTab, Cells), String.Join(vbTab, Lines(23 + Row).Split(CChar(vbTab)).Take(Cells.Count)))
        Next
        ' The last line of each file describes its chart by type, title, source range and series.
        Assert.Equal("#chart type=xlLine title=Social Security source=$I$23:$M$51 series=[Additions|Retiree Payout]", Lines.Last())
        Assert.StartsWith("#chart type=xlPie title=Estate Planning Results", IO.File.ReadAllLines(IO.Path.Combine(Dump, "02_Estate Results .tsv")).Last())
    End Sub

    ' A name another sheet has is retried with its last character turned into a counter (a dot
    ' becomes an underscore instead), on the same sheet, so no "SheetN" is left behind.
    <Fact> Public Sub DuplicateSheetNamesAreRetriedWithACounter()
        Dim Manager As New ExcelLateBind
        ' The application must be opened first, then the workbook, and only then the sheets.
        Manager.OpenExcelApplication()
        Manager.OpenExcelWorkbook()
        ' The expected results are: the second "Bank Results " becomes "Bank Results1" and the
        ' third "Bank Results2", the second "Plan9" becomes "Plan10", and the second name with a
        ' dot gets an underscore in place of the dot.
        For Each Name As String In {"Bank Results ", "Bank Results ", "Bank Results ", "Plan9", "Plan9", "Mr. Pat", "Mr. Pat"}
            Manager.OpenExcelWorkSheet(Name)
            ' Each sheet is closed before the next one opens, and seven names give exactly seven
            ' sheets.
            Manager.CloseExcelWorksheet()
        Next
        Dim Sheets As Excel.Sheets = Excel.Application.Instances.Last().Workbooks(1).Sheets
        Assert.Equal({"Bank Results ", "Bank Results1", "Bank Results2", "Plan9", "Plan10", "Mr. Pat", "Mr_ Pat"}, Sheets.Cast(Of Excel.Worksheet).Select(Function(S) S.Name))
    End Sub
End Class
