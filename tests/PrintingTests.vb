Public Class PrintingTests
    ' Prints the open preview's document again into pictures (BeginPrint runs the setup again)
    ' and closes the preview.
    Private Shared Function PreviewPages(ByVal Preview As PrintPreviewDialog) As Drawing.Printing.PreviewPageInfo()
        Dim Controller As New Drawing.Printing.PreviewPrintController
        Preview.Document.PrintController = Controller
        Preview.Document.Print()
        Preview.Close()
        Return Controller.GetPreviewPageInfo()
    End Function

    ' Runs PrintThisRequest with Preview checked and returns the preview's pages.
    Private Shared Function PrintPreviewPages(ByVal Item As PlanItem, ByVal Form As FormPrint) As Drawing.Printing.PreviewPageInfo()
        Dim Pages() As Drawing.Printing.PreviewPageInfo = Nothing
        Using Ticker As New Timer With {.Interval = 200}
            AddHandler Ticker.Tick, Sub()
                                        For Each Open As Form In Application.OpenForms
                                            If TypeOf Open Is PrintPreviewDialog Then Ticker.Stop() : Pages = PreviewPages(CType(Open, PrintPreviewDialog)) : Exit For
                                        Next
                                    End Sub
            Form.CheckBox5.Checked = True
            Ticker.Start()
            PrintManager.PrintThisRequest(Item, Form)
        End Using
        Assert.NotNull(Pages)
        Return Pages
    End Function

    ' Rows of the picture between Top and Bottom that hold dark pixels between Left and Right,
    ' as (first row, last row) bands.
    Private Shared Function InkBands(ByVal Page As Drawing.Bitmap, ByVal Left As Integer, ByVal Right As Integer, ByVal Top As Integer, ByVal Bottom As Integer) As List(Of Drawing.Point)
        Dim Bands As New List(Of Drawing.Point)
        Dim Start As Integer = -1
        For Y As Integer = Top To Bottom
            Dim Ink As Boolean = False
            For X As Integer = Left To Right
                If Page.GetPixel(X, Y).GetBrightness < 0.5 Then Ink = True : Exit For
            Next
            If Ink AndAlso Start < 0 Then Start = Y
            If Not Ink AndAlso Start >= 0 Then Bands.Add(New Drawing.Point(Start, Y - 1)) : Start = -1
        Next
        If Start >= 0 Then Bands.Add(New Drawing.Point(Start, Bottom))
        Return Bands
    End Function

    ' Year-end results longer than a page: the header lines, then every line in its tab columns
    ' (ColumnWidths), over as many pages as it takes, each page numbered at the bottom centre.
    <Fact> Public Sub YearEndResultsRunOverPagesInColumnsWithPageNumbers()
        Dim Account As New PlanItem("account") With {.Title = "Savings"}
        CurrentFileNameSansExtension = "plan"
        Dim Lines As New List(Of String)
        For Year As Integer = 0 To 89
            Lines.Add(String.Join(vbTab, {CStr(2000 + Year), "1", "2", "3", "4", "5", "6", "7"}))
        Next
        Account.YearEndRecords = Lines.ToArray
        Dim Form As New FormPrint With {.ForecasterObject = Account}
        Form.CheckBox3.Checked = True

        Dim Pages() As Drawing.Printing.PreviewPageInfo = PrintPreviewPages(Account, Form)

        Assert.True(Pages.Length >= 2)
        Dim PrintedLines As Integer = 0
        For Each Info As Drawing.Printing.PreviewPageInfo In Pages
            Dim Page As Drawing.Bitmap = CType(Info.Image, Drawing.Bitmap)
            Dim Bottom As Integer = Page.Height - 100
            ' The page number, bottom centre, and nothing else below the bottom margin
            Assert.Single(InkBands(Page, 0, Page.Width - 1, Bottom + 1, Page.Height - 1))
            Assert.NotEmpty(InkBands(Page, Page.Width \ 2 - 20, Page.Width \ 2 + 20, Bottom + 1, Page.Height - 1))
            ' Each line starts a column at Left + the sum of the widths before it: 100, 150, 250, ...
            Dim Bands As List(Of Drawing.Point) = InkBands(Page, 100, Page.Width - 1, 100, Bottom)
            Assert.InRange(Bands(0).X, 100, 110)
            For Each Band As Drawing.Point In Bands.Skip(If(Info Is Pages(0), 2, 0))
                For Each ColumnX As Integer In {100, 150, 250, 325, 400, 500, 600, 700}
                    Assert.NotEmpty(InkBands(Page, ColumnX, ColumnX + 8, Band.X, Band.Y))
                    Assert.Empty(InkBands(Page, ColumnX - 12, ColumnX - 2, Band.X, Band.Y))
                Next
            Next
            PrintedLines += Bands.Count
        Next
        ' Two header lines on the first page, then each line once
        Assert.Equal(2 + Lines.Count, PrintedLines)
    End Sub

    ' Plays the user through the program: accepts the notices, opens the plan from the File menu's
    ' recent list, calculates, prints the plan results' line and pie charts with preview, closes all.
    Private Class User
        Public WithEvents Clock As New Timer With {.Interval = 100}
        Public Pages() As Drawing.Printing.PreviewPageInfo
        Public PlanFile, OptionsShown As String
        Public CaptureWindowsLeft As Integer
        Private Stage As Integer
        Private Busy, Printing As Boolean

        ' Runs from the message loop, not inside the tick, so that the tick answers its dialogs.
        Private Sub Act(ByVal Action As Action)
            Busy = True
            Global.Forecaster3.My.MyProject.Forms.FormMDI.BeginInvoke(Sub()
                                                                         Action()
                                                                         Busy = False
                                                                     End Sub)
        End Sub

        Private Sub Clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clock.Tick
            For Each Open As Form In Application.OpenForms
                If Not Open.Visible Then Continue For
                If TypeOf Open Is FormNotices Then
                    CType(Open.Controls("ButtonAccept"), Button).PerformClick() : Return
                ElseIf TypeOf Open Is FormNotice OrElse Open.GetType.Name = "MessageBoxForm" Then
                    Open.Close() : Return
                ElseIf TypeOf Open Is PrintPreviewDialog Then
                    Pages = PreviewPages(CType(Open, PrintPreviewDialog)) : Return
                ElseIf TypeOf Open Is FormPrint AndAlso (Pages IsNot Nothing OrElse Not Printing) Then
                    Dim Options As FormPrint = CType(Open, FormPrint)
                    If Pages IsNot Nothing Then
                        CaptureWindowsLeft = Application.OpenForms.OfType(Of FormPrintImage).Count(Function(f) f.Visible)
                        Options.Close()
                    Else
                        Printing = True
                        OptionsShown = Options.CheckBox5.Checked & " " & Options.ButtonPrint.Text
                        Options.CheckBox1.Checked = True : Options.CheckBox8.Checked = True
                        Options.CheckBox5.Checked = True
                        Options.BeginInvoke(Sub() PrintManager.PrintThisRequest(Options.ForecasterObject, Options))
                    End If
                    Return
                End If
            Next
            Dim Main As FormMDI = Global.Forecaster3.My.MyProject.Forms.FormMDI
            If Busy OrElse Main.SplashActive OrElse Not Main.Visible Then Return
            Stage += 1
            If Stage = 1 Then
                Act(Sub()
                        For Each Item As ToolStripItem In Main.FileToolStripMenuItem.DropDownItems
                            If PlanFile.Equals(Item.Tag) Then Item.PerformClick() : Exit For
                        Next
                        Main.CalculateForecastToolStripButton.PerformClick()
                    End Sub)
            ElseIf Stage = 2 Then
                For Each Item As ToolStripItem In Main.PrintToolStripMenuItem.DropDownItems
                    If Item.Text = "Plan Overall Results..." Then Act(AddressOf Item.PerformClick)
                Next
            Else
                Clock.Stop()
                Main.Close()
            End If
        End Sub
    End Class

    ' The plan results' line chart: its picture, named, on one page within the margins (A4's too).
    ' The options come up with the Preview choice made last time, and no capture window is left
    ' on screen after the preview of two charts.
    <Fact> Public Sub LineChartPrintsWholeOnOnePage()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "Forecaster3PrintingTests")
        Directory.CreateDirectory(Folder)
        Dim User As New User With {.PlanFile = Path.Combine(Folder, "plan.frc")}
        File.WriteAllText(User.PlanFile, "<?xml version=""1.0""?><forecaster><parameters><params><title>Plan</title>" &
            "<planyearlybuyingpower>10000</planyearlybuyingpower><plancalculationstartyear>2025</plancalculationstartyear>" &
            "<planpayoutstartyear>2025</planpayoutstartyear><yourestimatedroi>0.05</yourestimatedroi><seeduseiscorrect>True</seeduseiscorrect>" &
            "<assignedsourcerankconversiondone>True</assignedsourcerankconversiondone><surpluspayoutdestinationtitle>Savings</surpluspayoutdestinationtitle>" &
            "</params></parameters><persons><person><title>Pat</title><birthdate>1/1/1950</birthdate><lifeexpectancy>85</lifeexpectancy>" &
            "<isaspouse>True</isaspouse><isasourceofpayoutfunds>True</isasourceofpayoutfunds></person></persons>" &
            "<accounts><account><title>Savings</title><initialowner>Pat</initialowner><startingvalue>100000</startingvalue><taxnormal>True</taxnormal>" &
            "<costbasis>100000</costbasis><withdrawalsforplanpayoutareunrestricted>True</withdrawalsforplanpayoutareunrestricted></account></accounts></forecaster>")
        SaveSetting("forecaster", "MRUList", "File1", User.PlanFile)
        SaveSetting("forecaster", "PrintOptions", "Preview", "False")
        ' A main window closed in this process leaves these set; a new one starts without them
        WindowRestoreComplete = False
        GetType(PrintManager).GetField("PrintMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        User.Clock.Start()
        Global.Forecaster3.My.MyProject.Application.Run(New String() {})
        WindowRestoreComplete = False

        Assert.Equal("False Print", User.OptionsShown)
        Assert.Equal(0, User.CaptureWindowsLeft)
        Assert.NotNull(User.Pages)
        Assert.Single(User.Pages)
        Dim Page As Drawing.Bitmap = CType(User.Pages(0).Image, Drawing.Bitmap)
        ' The name, then the picture: the balance line in the chart's blue
        Dim Bands As List(Of Drawing.Point) = InkBands(Page, 100, Page.Width - 101, 100, Page.Height - 101)
        Assert.InRange(Bands(0).X, 100, 110)
        Dim Blue As Integer = 0
        For X As Integer = 130 To 500
            For Y As Integer = 100 To 400
                Dim Pixel As Drawing.Color = Page.GetPixel(X, Y)
                If Pixel.B > 200 AndAlso Pixel.R < 100 Then Blue += 1
            Next
        Next
        Assert.True(Blue > 500)
        ' Nothing right of the margin
        Assert.Empty(InkBands(Page, Page.Width - 100, Page.Width - 1, 0, Page.Height - 1))
    End Sub

End Class
