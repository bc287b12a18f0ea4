Partial Friend Class PrintManager

    ''' <summary>
    ''' Prints one page: the rest of the tree graph, the charts each under its name, then the text
    ''' blocks. The page number goes at the bottom centre, as the image printers put it. When all is
    ''' printed and the displayed results are wanted, the next result window is prepared and printed
    ''' after it.
    ''' </summary>
    Private Shared Sub PrintPageEvent(ByVal sender As Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)
        Dim Y As Single = ev.MarginBounds.Top
        Dim HeaderHeight As Single = HeaderPrintFont.GetHeight(ev.Graphics)
        Dim LineHeight As Single = TablePrintFont.GetHeight(ev.Graphics)
        Dim ChartImage As Image
        Dim PrintLine As String
        Dim Columns() As String
        Dim ColumnX As Single
        Dim PreviousLinesIndex, PrintedPages As Integer
        Try
            ' Mono's printer graphics take text and image positions in points (1/72 inch), not in the page unit (1/100 inch)
            If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso Not CType(sender, Printing.PrintDocument).PrintController.IsPreview Then ev.Graphics.Transform = New Drawing2D.Matrix(0.72F, 0, 0, 0.72F, 0, 0)
            ' The image printers number the pages they fill and return with HasMorePages set
            If PrintingTreeViewNow Then
                PrintTreeview.PrintPage(CType(ArrayListTreeImages(0), Image), ev)
                If ev.HasMorePages Then Return
                Y += LastImagePositionY + LineHeight
            End If

            If MorePrintingAfterTreeView Then
                Do While ChartImageIndex < ArrayListChartImages.Count AndAlso Not ev.HasMorePages
                    ChartImage = CType(ArrayListChartImages(ChartImageIndex), Image)
                    If Not PrintingChartImageNow Then
                        ' A chart starts on a page with room for its name and itself
                        If Y > ev.MarginBounds.Top AndAlso Y + HeaderHeight + ChartImage.Height > ev.MarginBounds.Bottom Then
                            ev.HasMorePages = True
                            Exit Do
                        End If
                        ev.Graphics.DrawString(CStr(ArrayListChartNames(ChartImageIndex)), HeaderPrintFont, Brushes.Black, ev.MarginBounds.Left, Y)
                        Y += HeaderHeight
                        ImageLastPrintPosition = Point.Empty
                        ImageCurrentDir = PrintDirection.Horizontal
                        PrintingChartImageNow = True
                    End If
                    PrintChartImage.PrintPage(ChartImage, ev, CInt(Y - ev.MarginBounds.Top))
                    If ev.HasMorePages Then Return
                    Y += LastImagePositionY + LineHeight
                    ChartImageIndex += 1
                Loop

                If MorePrintingAfterChartImage Then
                    Do While ArrayListIndex < ArrayListPrintLines.Count AndAlso Not ev.HasMorePages
                        HeaderLines = CType(ArrayListHeaderLines(ArrayListIndex), String())
                        If ArrayListPrintLines(ArrayListIndex) Is Nothing Then
                            ' Results not calculated yet
                            ArrayListIndex += 1
                        ElseIf HeaderLinesIndex <= HeaderLines.GetUpperBound(0) Then
                            ' The header lines go on a page with room for a line below them
                            If Y > ev.MarginBounds.Top AndAlso Y + (HeaderLines.GetUpperBound(0) - HeaderLinesIndex + 1) * HeaderHeight + LineHeight > ev.MarginBounds.Bottom Then
                                ev.HasMorePages = True
                            Else
                                ev.Graphics.DrawString(HeaderLines(HeaderLinesIndex), HeaderPrintFont, Brushes.Black, ev.MarginBounds.Left, Y)
                                Y += HeaderHeight
                                HeaderLinesIndex += 1
                            End If
                        Else
                            ' A line is printed together with the tab-led continuation lines after it
                            PreviousLinesIndex = PrintLinesIndex
                            PrintLine = GetPrintLine()
                            Do While Left(GetPrintLine(True), 1) = vbTab
                                GetPrintLine()
                            Loop
                            If PrintLine Is Nothing Then
                                ArrayListIndex += 1
                                HeaderLinesIndex = 0
                                PrintLinesIndex = -1
                                Y += LineHeight
                            ElseIf Y > ev.MarginBounds.Top AndAlso Y + (PrintLinesIndex - PreviousLinesIndex) * LineHeight > ev.MarginBounds.Bottom Then
                                PrintLinesIndex = PreviousLinesIndex
                                ev.HasMorePages = True
                            Else
                                For LineIndex As Integer = PreviousLinesIndex + 1 To PrintLinesIndex
                                    Columns = Split(PrintLines(LineIndex), vbTab)
                                    ColumnX = ev.MarginBounds.Left
                                    For Column As Integer = 0 To Columns.GetUpperBound(0)
                                        ColumnX += ColumnWidths(Column)
                                        ev.Graphics.DrawString(Columns(Column), If(LineIndex = 0, TableBoldPrintFont, TablePrintFont), Brushes.Black, ColumnX, Y)
                                    Next
                                    Y += LineHeight
                                Next
                            End If
                        End If
                    Loop
                End If
            End If

            ' The next displayed result window starts on a new page, or on this one while it is empty
            If Not ev.HasMorePages AndAlso DisplayWindowMenuIndex > 0 AndAlso DisplayWindowMenuIndex < FormMDI.PrintToolStripMenuItem.DropDownItems.Count Then
                PrintedPages = PageNumber
                SetupSubsequentPrintRequestData(DisplayWindowMenuIndex)
                SetupInitialPrintingIndicators(ForecasterObject, FormPrint)
                PageNumber = PrintedPages
                DisplayWindowMenuIndex += 1
                If Y = ev.MarginBounds.Top Then
                    PrintPageEvent(sender, ev)
                    Return
                End If
                ev.HasMorePages = True
            End If

            PageNumber += 1
            Using PageFont As New Font(FontFamily.GenericSansSerif, 10)
                Dim PageText As String = CStr(PageNumber)
                Dim PageTextSize As SizeF = ev.Graphics.MeasureString(PageText, PageFont)
                ev.Graphics.DrawString(PageText, PageFont, Brushes.Black, ev.PageBounds.Width / 2 - PageTextSize.Width / 2, ev.MarginBounds.Bottom + (ev.PageBounds.Bottom - ev.MarginBounds.Bottom) / 2 - PageTextSize.Height / 2)
            End Using
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the pages at the first item of the lists. Displayed result windows follow only when
    ''' the outline's "All The Displayed Result Data" box is checked.
    ''' </summary>
    Private Shared Sub SetupInitialPrintingIndicators(ByVal ForecasterObject As PlanItem, ByVal FormPrint As FormPrint)
        PageNumber = 0
        ArrayListIndex = 0
        PrintLinesIndex = -1
        HeaderLinesIndex = 0
        ChartImageIndex = 0
        ImageLastPrintPosition = Point.Empty
        ImageCurrentDir = PrintDirection.Horizontal
        PrintingTreeViewNow = ArrayListTreeImages.Count > 0
        PrintingChartImageNow = False
        MorePrintingAfterTreeView = ArrayListChartImages.Count > 0 OrElse ArrayListPrintLines.Count > 0
        MorePrintingAfterChartImage = ArrayListPrintLines.Count > 0
        If Not (ForecasterObject.ObjectType = "summary" AndAlso FormPrint.CheckBox4.Checked) Then DisplayWindowMenuIndex = -1
    End Sub

End Class
