Public Class PrintingTests
    ' Runs PrintThisRequest with Preview checked; once the preview dialog is up, its document is
    ' printed again into pictures (BeginPrint runs the setup again), then the dialog is closed.
    Private Shared Function PrintPreviewPages(ByVal Item As PlanItem, ByVal Form As FormPrint) As Drawing.Printing.PreviewPageInfo()
        Dim Pages() As Drawing.Printing.PreviewPageInfo = Nothing
        Using Ticker As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler Ticker.Tick, Sub()
                                        For Each Open As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                            Dim Preview As Windows.Forms.PrintPreviewDialog = TryCast(Open, Windows.Forms.PrintPreviewDialog)
                                            If Preview IsNot Nothing Then
                                                Ticker.Stop()
                                                Dim Controller As New Drawing.Printing.PreviewPrintController
                                                Preview.Document.PrintController = Controller
                                                Preview.Document.Print()
                                                Pages = Controller.GetPreviewPageInfo()
                                                Preview.Close()
                                                Exit For
                                            End If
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

End Class
