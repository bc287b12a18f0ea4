Option Explicit On

Imports System.Drawing.Printing
Imports System.Drawing
Partial Friend Class PrintManager

#Region "Declarations"

    ''' <summary>
    ''' Reset before each document and used to tell the first and second of a repeated event apart.
    ''' </summary>
    Private Shared RedundantPrintEventsCount As Integer = 0 'used for windows bug where printing events get fired twice in Vista. Use this to keep track of odd/even calls
    Private Shared ImagesAreNothing As Boolean 'Used to detect an other program trapping Printscreen
    Private Shared ForecasterObject As PlanItem 'Object pointer used to pass object to print event handlers
    Private Shared FormPrint As FormPrint 'Form pointer used to hold original form
    Private Shared DisplayForm As FormDisplay 'Form pointer to be used in conjuction with the printform to get chart images

    'Fields used to handle printing more than one page
    Public Shared PageNumber As Integer
    ''' <summary>
    ''' The six lists below are filled for each request. Tree and chart images are disposed in
    ''' DisposeObjects.
    ''' </summary>
    Private Shared ArrayListTreeImages As New ArrayList
    Private Shared ArrayListChartImages As New ArrayList
    Private Shared ArrayListChartNames As New ArrayList
    Private Shared ArrayListHeaderLines As New ArrayList
    Private Shared ArrayListPrintLines As New ArrayList
    Private Shared ArrayListColumnWidths As New ArrayList

    ''' <summary>
    ''' ArrayListIndex picks the current block from the parallel header, line and width lists.
    ''' PrintLinesIndex is the last line returned within that block.
    ''' </summary>
    Private Shared ArrayListIndex As Integer
    Private Shared PrintLinesIndex As Integer
    Private Shared HeaderLinesIndex As Integer
    Private Shared ChartImageIndex As Integer
    
    Private Shared ColPadding As Integer = 20

    'Fonts used for printing
    Public Shared HeaderPrintFont As System.Drawing.Font
    Public Shared TablePrintFont As System.Drawing.Font
    Public Shared TableBoldPrintFont As System.Drawing.Font

    'Fields used for the menu in the MDI that does the actual preparation and printing
    Private Shared PrintMenu As ToolStripMenuItem
    Private Shared Tss1 As ToolStripSeparator
    Private Shared ColumnWidths() As Single
    Private Shared PrintLines() As String
    Private Shared HeaderLines() As String
    Public Shared LastImagePositionY As Integer
    Public Shared MorePrintingAfterTreeView As Boolean
    Public Shared PrintingTreeViewNow As Boolean
    Public Shared MorePrintingAfterChartImage As Boolean
    Public Shared PrintingChartImageNow As Boolean
    Public Shared ImageLastPrintPosition As Point
    Public Shared ImageCurrentDir As PrintDirection
    ''' <summary>
    ''' -1 means no displayed windows are to be printed. Setting it to 1 turns on printing of the
    ''' displayed results.
    ''' </summary>
    Private Shared DisplayWindowMenuIndex As Integer = -1

    'Shared Reference to Printing Object to work with Chartfx
    Private Shared FormForPrintingImage As FormPrintImage = Nothing

    Public Enum PrintDirection
        Horizontal = 1
        Vertical = 2
    End Enum
#End Region

#Region "Print Menu Routines"

    Public Shared Sub RemovePrintMenu(ByVal ForecasterObject As PlanItem)
        'Remove the single print menu item that points to this object
        'this is the one added when the plan object was first brought to full
        'display

        Dim MenuItemKey As Object
        ' Compares by reference, so only the entry for this exact object is removed.
        For Each MenuItemKey In PrintMenu.DropDownItems
            If MenuItemKey.Tag Is ForecasterObject Then
                PrintMenu.DropDownItems.Remove(CType(MenuItemKey, ToolStripItem))
                ' Stops right after Remove, so the loop never goes on over the changed collection.
                Exit For
            End If
        Next MenuItemKey

        'If there are no more items in the print menu
        'dispose of the menu structure.
        If PrintMenu.DropDownItems.Count = 0 Then
            ' The last entry is gone, so the menu is disabled and let go. The next AddPrintMenu
            ' picks it up again and enables it.
            ClearPrintMenu()
        End If
    End Sub
    Public Shared Sub ClearPrintMenu()
        PrintMenu.Enabled = False
        PrintMenu.DropDownItems.Clear()
        ' Must be Nothing so AddPrintMenu sees it as unset and sets it up again.
        PrintMenu = Nothing
    End Sub
    Public Shared Sub AddPrintMenu(ByVal ForecasterObject As PlanItem)
        'Add a menu item to the main menu "Print" menu
        'pointed to the passed Forecaster Object
        Dim MenuItem As ToolStripMenuItem

        If PrintMenu Is Nothing Then
            PrintMenu = FormMDI.PrintToolStripMenuItem
            PrintMenu.Enabled = True
        End If

        MenuItem = New ToolStripMenuItem

        ' The outline window's entry is shown as "Plan Details..." instead of its title.
        If ForecasterObject.Title = "Plan Outline" Then
            MenuItem.Text = "Plan Details..."
        Else
            MenuItem.Text = ForecasterObject.Title & "..."
        End If

        ' The Tag holds the object itself. The click handler and RemovePrintMenu both find the
        ' object through it.
        MenuItem.Tag = ForecasterObject
        PrintMenu.DropDownItems.Add(MenuItem)

        AddHandler MenuItem.Click, AddressOf PrintMenuItem_Click

    End Sub
    '----------------------------------------------------------
    Public Shared Sub PrintMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sender_MenuItem As ToolStripMenuItem
        Dim ForecasterObject As PlanItem
        Dim FormPrint As FormPrint
        sender_MenuItem = CType(sender, ToolStripMenuItem)
        'Get the Forecaster Object from the tag of the menu item
        ForecasterObject = CType(sender_MenuItem.Tag, PlanItem)

        'Show the Print Form
        FormPrint = New FormPrint()
        FormPrint.Owner = FormMDI
        FormPrint.Text = ForecasterObject.Title & " - Print Options"
        FormPrint.ForecasterObject = ForecasterObject

        'place the Instructions Checkbox onto the FormPrint if the selected tree node has instructions
        FormPrint.CheckBox6.Visible = False
        'place the Include Summary control on the form for the OutlineWindow
        FormPrint.CheckBox8.Visible = False
        FormPrint.CheckBox9.Visible = False

        ImagesAreNothing = False

        Select Case ForecasterObject.ObjectType
            Case "summary"

                'Bring the window to the front
                objectRoutines.MDIChildOutline.BringToFront()
                FormPrint.CheckBox1.Text = "The Outline Window Tree Graph"
                FormPrint.CheckBox2.Text = "Table Data Of Selected Tree Node"
                FormPrint.CheckBox3.Text = " All Table Data From Whole Plan"

                Dim selectedtag As Object = objectRoutines.MDIChildOutline.TreeView1.SelectedNode.Tag
                ' The Tag is late bound, so HasInstructions is looked up at run time on the
                ' selected node's object.
                If selectedtag.HasInstructions Then
                    FormPrint.CheckBox6.Visible = True
                    FormPrint.CheckBox6.Enabled = False
                End If
                selectedtag = Nothing

                FormPrint.CheckBox3.Visible = True
                FormPrint.CheckBox4.Visible = False
                ' Printing every displayed result is offered only when another result window has a
                ' menu entry besides this one.
                If FormMDI.PrintToolStripMenuItem.DropDownItems.Count > 1 Then
                    'Put on the option to print the displayed results if appropriate
                    FormPrint.CheckBox4.Text = "All The Displayed Result Data"
                    FormPrint.CheckBox4.Visible = True
                End If

            Case "planresults"
                'Bring the window to the front
                DisplayManager.FindObjectsForm(ForecasterObject).BringToFront()
                FormPrint.CheckBox1.Text = "The Line Chart"
                FormPrint.CheckBox8.Text = "The Pie Chart"
                FormPrint.CheckBox3.Text = "The Combined Yearly Results"
                FormPrint.CheckBox4.Text = "The Estate Planning Results"
                FormPrint.CheckBox3.Visible = True
                FormPrint.CheckBox4.Visible = True
                FormPrint.CheckBox8.Visible = True
                FormPrint.CheckBox2.Visible = False
                FormPrint.LabelBarLine.Visible = True
                ' Puts the label where the hidden CheckBox2 sits. For a box at (30,100) that is 20
                ' high: (30 - 10, 100 + 8) = (20,108).
                FormPrint.LabelBarLine.Location = New Point(CType((FormPrint.CheckBox2.Location.X - 0.5 * FormPrint.CheckBox2.Size.Height), Int32), CType((FormPrint.CheckBox2.Location.Y + 0.4 * FormPrint.CheckBox2.Size.Height), Int32))

            Case "montecarloresults"
                'Bring the window to the front
                DisplayManager.FindObjectsForm(ForecasterObject).BringToFront()
                FormPrint.CheckBox1.Text = "The Histogram Chart"
                FormPrint.CheckBox2.Text = "The Final Estate Probabilities"
                FormPrint.CheckBox3.Visible = False
                FormPrint.CheckBox4.Visible = False

            Case "decisionrulesresults"
                'Bring the window to the front
                DisplayManager.FindObjectsForm(ForecasterObject).BringToFront()
                FormPrint.CheckBox1.Text = "Withdrawal Rules Histogram Chart"
                FormPrint.CheckBox2.Text = "Yearly Expense Funding Chart"
                FormPrint.CheckBox3.Text = "Yearly Portfolio Values Chart"
                FormPrint.CheckBox4.Text = "Year End Result Probabilities"
                FormPrint.CheckBox9.Text = "Withdrawal Accounting"
                FormPrint.CheckBox9.Visible = True

            Case Else
                'Bring the window to the front
                DisplayManager.FindObjectsForm(ForecasterObject).BringToFront()
                FormPrint.CheckBox1.Text = "The Line Chart"
                FormPrint.CheckBox3.Text = "The Year End Results"
                FormPrint.CheckBox4.Text = "The Transaction Journal"
                FormPrint.CheckBox3.Visible = True
                FormPrint.CheckBox4.Visible = True
                FormPrint.CheckBox2.Visible = False
                FormPrint.LabelBarLine.Visible = True
                FormPrint.LabelBarLine.Location = New Point(CType((FormPrint.CheckBox2.Location.X - 0.5 * FormPrint.CheckBox2.Size.Height), Int32), CType((FormPrint.CheckBox2.Location.Y + 0.4 * FormPrint.CheckBox2.Size.Height), Int32))
        End Select
        FormPrint.ShowDialog()
        FormPrint.Dispose()
    End Sub
#End Region

#Region "Print Initialization"

    Public Shared Function PrintThisRequest(ByVal theForecasterObject As PlanItem, ByVal theFormPrint As FormPrint) As DialogResult
        Dim Result As DialogResult
        Try
            ImagesAreNothing = False
            ' Kept in shared fields because the print event handlers get no parameters of their
            ' own.
            FormPrint = theFormPrint

            'instantiate a new Printdocument
            Using document1 As New System.Drawing.Printing.PrintDocument
                ' Without the dialog, the document's default printer is used and the request goes
                ' on as if OK were pressed.
                If FormPrint.CheckBox7.Checked = True Then
                    'Print Dialog is Checked
                    'run the print dialog to select printer and options, quit if they cancel print
                    'Run the printer dialog to allow for selecting the printer
                    Using PrintDialog1 As New PrintDialog
                        PrintDialog1.Document = document1
                        Result = PrintDialog1.ShowDialog
                    End Using

                Else
                    'Go to the default printer
                    Result = DialogResult.OK
                End If

                If Result = DialogResult.OK Then

                    'Assign printing event handlers
                    AddHandler document1.BeginPrint, AddressOf BeginPrintEvent
                    AddHandler document1.PrintPage, AddressOf PrintPageEvent
                    ' Reset for each new document so the odd/even count of print events starts
                    ' fresh.
                    RedundantPrintEventsCount = 0 'used for windows bug where printing events get fired twice in Vista. Use this to keep track of odd/even calls

                    'Set the member variables to point to the current Forecaster object
                    ForecasterObject = theForecasterObject

                    'Set member variables
                    document1.DocumentName = "Forecaster"

                    'Show the print preview dialog
                    If FormPrint.CheckBox5.Checked = True Then
                        Using PrintPreviewDialog1 As New PrintPreviewDialog
                            PrintPreviewDialog1.Document = document1
                            PrintPreviewDialog1.ClientSize = New System.Drawing.Size(600, 450)
                            PrintPreviewDialog1.BringToFront()
                            Result = PrintPreviewDialog1.ShowDialog
                        End Using
                    Else
                        ' Redraws the options form before Print, which does not return until the
                        ' document is printed.
                        FormPrint.Refresh()
                        document1.Print()
                        Result = DialogResult.OK
                    End If
                End If
            End Using

            ' Perform os specific cleanup
            ' Doesn't like to be in same using actually used for
            If Not FormForPrintingImage Is Nothing Then
                FormForPrintingImage.Close()
                FormForPrintingImage = Nothing
                ' Lets the close be processed before the arrays are disposed.
                Application.DoEvents()
            End If

            DisposeObjects()

            ' This check comes after Print or preview returns, because the flag is set
            ' inside BeginPrintEvent during printing, and after the cleanup above, which it
            ' would otherwise skip.
            If ImagesAreNothing Then
                Dim sMsg As String = "Some other program is interfering with this operation by trapping a ""Print Screen"" key press generated internally by Forecaster3." & vbCrLf & vbCrLf & "This could be ""Snagit"" or ""PrintKey"" for example. Exit these programs to allow the Forecaster3 print operation to work correctly." 'diagnostic
                ' The ForecasterException is caught below, shown as a message, and the
                ' function still returns OK.
                Throw New ForecasterException(sMsg) 'diagnostic
            End If
        Catch FEx As ForecasterException
            MyMsgBox(FEx.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Result = DialogResult.OK
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            ' Unexpected errors return None so callers can tell them apart from a completed or
            ' reported request.
            Result = DialogResult.None
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Disposes the prepared images before clearing the lists. Any failure here is ignored so
    ''' cleanup never interrupts printing.
    ''' </summary>
    Private Shared Sub DisposeObjects()
        'Dispose of the print items in the arraylists
        Try
            For Each TreeImage As Image In ArrayListTreeImages
                If TreeImage IsNot Nothing Then TreeImage.Dispose()
            Next
            ArrayListTreeImages.Clear()

            For Each ChartImage As Image In ArrayListChartImages
                If ChartImage IsNot Nothing Then ChartImage.Dispose()
            Next
            ArrayListChartImages.Clear()
        Catch eD As Exception
            'no action required. Just taking care of excess
        End Try
    End Sub

    ''' <summary>
    ''' Fonts and all page lists are rebuilt on each call, so data from an earlier request is never
    ''' printed again.
    ''' </summary>
    Public Shared Sub SetupInitialPrintRequestData(ByVal ForecasterObject As PlanItem, ByVal FormPrint As FormPrint, ByVal DisplayForm As FormDisplay)
        If HeaderPrintFont IsNot Nothing Then HeaderPrintFont.Dispose()
        If TableBoldPrintFont IsNot Nothing Then TableBoldPrintFont.Dispose()
        If TablePrintFont IsNot Nothing Then TablePrintFont.Dispose()
        HeaderPrintFont = New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        TableBoldPrintFont = New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        TablePrintFont = New System.Drawing.Font("Arial", 9.0!)
        DisposeObjects()
        ArrayListTreeImages = New ArrayList
        ArrayListChartImages = New ArrayList
        ArrayListChartNames = New ArrayList
        ArrayListHeaderLines = New ArrayList
        ArrayListPrintLines = New ArrayList
        ArrayListColumnWidths = New ArrayList
        DisplayForm = DisplayManager.FindObjectsForm(ForecasterObject)

        If ForecasterObject.ObjectType = "summary" Then
            If FormPrint.CheckBox1.Checked Then
                ArrayListTreeImages.Add(PrintTreeview.PrepareTreeView(objectRoutines.MDIChildOutline.TreeView1))
            End If

            ' Print selected summary data
            If FormPrint.CheckBox2.Checked Then
                ' Checking the instructions box changes the print selection passed for the
                ' selected node.
                If FormPrint.CheckBox6.Checked Then
                    objectRoutines.MDIChildOutline.TreeView1.SelectedNode.Tag.PrintSelection(7)
                Else
                    objectRoutines.MDIChildOutline.TreeView1.SelectedNode.Tag.PrintSelection(5)
                End If
            End If

            If FormPrint.CheckBox3.Checked Then
                'if printsummary is checked then build the results into arrays for printing
                'this builds arrays for the other types of output
                BuildArraysFromObjects()
            End If

            If FormPrint.CheckBox4.Checked Then
                'Print all the displayed results for each displayed object
                DisplayWindowMenuIndex = 1
            End If

        ElseIf ForecasterObject.ObjectType = "montecarloresults" Then
            If FormPrint.CheckBox1.Checked Then
                ' Only one chart form is kept at a time. Any earlier one is closed before a new
                ' chart is drawn.
                If Not FormForPrintingImage Is Nothing Then
                    'Close the FormPrint
                    FormForPrintingImage.Close()
                    'dereference it
                    FormForPrintingImage = Nothing
                End If
                FormForPrintingImage = New FormPrintImage
                FormForPrintingImage.DrawMonteCarloHistogram(DisplayForm)
                ' A chart name is added with each chart image, so names and images share one
                ' index.
                ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartThree)
                ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
            End If
            'Print the cumulative probabilities
            If FormPrint.CheckBox2.Checked Then
                ForecasterObject.PrintSelection(3)
            End If

        ElseIf ForecasterObject.ObjectType = "decisionrulesresults" Then
            If FormPrint.CheckBox1.Checked Then
                If Not FormForPrintingImage Is Nothing Then
                    'Close the FormPrint
                    FormForPrintingImage.Close()
                    'dereference it
                    FormForPrintingImage = Nothing
                End If
                FormForPrintingImage = New FormPrintImage
                FormForPrintingImage.DrawWithdrawalRulesHistogram(DisplayForm)
                ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartOne)
                ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
            End If

            If FormPrint.CheckBox2.Checked Then
                'Print the yearly expense funding chart 
                If Not FormForPrintingImage Is Nothing Then
                    'Close the FormPrint
                    FormForPrintingImage.Close()
                    'dereference it
                    FormForPrintingImage = Nothing
                End If
                FormForPrintingImage = New FormPrintImage()
                FormForPrintingImage.DrawWithdrawalRulesYearlyExpenseFundingChart(DisplayForm)
                ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartTwo)
                ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
            End If

            If FormPrint.CheckBox3.Checked Then
                'Print the yearly portfolio values chart 
                If Not FormForPrintingImage Is Nothing Then
                    'Close the FormPrint
                    FormForPrintingImage.Close()
                    'dereference it
                    FormForPrintingImage = Nothing
                End If
                FormForPrintingImage = New FormPrintImage()
                FormForPrintingImage.DrawWithdrawalRulesYearlyPortfolioValuesChart(DisplayForm)
                ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartThree)
                ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
            End If

            If FormPrint.CheckBox4.Checked Then
                'if check box 4 is checked the the year end results 
                ForecasterObject.PrintSelection(3)
            End If

            'Print the trial accounting
            If FormPrint.CheckBox9.Checked Then
                ForecasterObject.PrintSelection(4)
            End If
        Else
            If FormPrint.CheckBox1.Checked Then
                If Not FormForPrintingImage Is Nothing Then
                    'Close the FormPrint
                    FormForPrintingImage.Close()
                    'dereference it
                    FormForPrintingImage = Nothing
                End If
                FormForPrintingImage = New FormPrintImage
                FormForPrintingImage.DrawChartLines(DisplayForm)
                ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartOne)
                ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
            End If
            If FormPrint.CheckBox8.Checked Then
                If Not FormForPrintingImage Is Nothing Then
                    'Close the FormPrint
                    FormForPrintingImage.Close()
                    'dereference it
                    FormForPrintingImage = Nothing
                End If
                FormForPrintingImage = New FormPrintImage
                FormForPrintingImage.DrawChartPie(DisplayForm)
                ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartThree)
                ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
            End If
            If FormPrint.CheckBox3.Checked Then
                ForecasterObject.PrintSelection(3)
            End If
            If FormPrint.CheckBox4.Checked Then
                ForecasterObject.PrintSelection(4)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prepares the pages for one displayed result window, chosen by its print menu index.
    ''' </summary>
    Public Shared Sub SetupSubsequentPrintRequestData(ByRef DisplayWindowMenuIndex As Integer)
        Dim DisplayObject As PlanItem
        Dim MenuItem As ToolStripMenuItem

        'Dispose the old print array objects
        DisposeObjects()

        ArrayListTreeImages = New ArrayList
        ArrayListChartImages = New ArrayList
        ArrayListChartNames = New ArrayList
        ArrayListHeaderLines = New ArrayList
        ArrayListPrintLines = New ArrayList
        ArrayListColumnWidths = New ArrayList

        ' The index must point to a menu entry whose Tag is a PlanItem with an open result form.
        MenuItem = CType(FormMDI.PrintToolStripMenuItem.DropDownItems(DisplayWindowMenuIndex), ToolStripMenuItem)

        'Get the Forecaster Object from the tag of the menu item
        DisplayObject = CType(MenuItem.Tag, PlanItem)
        DisplayForm = DisplayManager.FindObjectsForm(DisplayObject)

        If DisplayObject.ObjectType = "montecarloresults" Then
            If Not FormForPrintingImage Is Nothing Then
                'Close the FormPrint
                FormForPrintingImage.Close()
                'dereference it
                FormForPrintingImage = Nothing
            End If
            FormForPrintingImage = New FormPrintImage
            FormForPrintingImage.DrawMonteCarloHistogram(DisplayForm)
            ArrayListChartNames.Add(DisplayObject.NameChartThree)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
        ElseIf DisplayObject.ObjectType = "decisionrulesresults" Then
            ' Print the graphs
            If Not FormForPrintingImage Is Nothing Then
                'Close the FormPrint
                FormForPrintingImage.Close()
                'dereference it
                FormForPrintingImage = Nothing
            End If
            'Print the Histogram
            FormForPrintingImage = New FormPrintImage
            ' Each withdrawal-rule chart is drawn on a new chart form, as on the single window's
            ' path. Each image is taken before the next chart is drawn.
            FormForPrintingImage.DrawWithdrawalRulesHistogram(DisplayForm)
            ArrayListChartNames.Add(DisplayObject.NameChartOne)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))

            'Print the funding of important expenses
            FormForPrintingImage.Close()
            FormForPrintingImage = New FormPrintImage
            FormForPrintingImage.DrawWithdrawalRulesYearlyExpenseFundingChart(DisplayForm)
            ArrayListChartNames.Add(DisplayObject.NameChartTwo)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))

            'Print the yearly portfolio values
            FormForPrintingImage.Close()
            FormForPrintingImage = New FormPrintImage
            FormForPrintingImage.DrawWithdrawalRulesYearlyPortfolioValuesChart(DisplayForm)
            ArrayListChartNames.Add(DisplayObject.NameChartThree)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
        Else
            If Not FormForPrintingImage Is Nothing Then
                'Close the FormPrint
                FormForPrintingImage.Close()
                'dereference it
                FormForPrintingImage = Nothing
            End If
            FormForPrintingImage = New FormPrintImage
            FormForPrintingImage.DrawChartLines(DisplayForm)
            ArrayListChartNames.Add(DisplayObject.NameChartOne)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
        End If
        ' Plan results also get the pie chart, besides the line chart added above.
        If DisplayObject.ObjectType = "planresults" Then
            'Print the Pie Chart
            If Not FormForPrintingImage Is Nothing Then
                'Close the FormPrint
                FormForPrintingImage.Close()
                'dereference it
                FormForPrintingImage = Nothing
            End If
            FormForPrintingImage = New FormPrintImage
            FormForPrintingImage.DrawChartPie(DisplayForm)
            ArrayListChartNames.Add(DisplayObject.NameChartThree)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, logPixel))
        End If
        'Print the results in columns below the chart

        DisplayObject.PrintSelection(3)
        DisplayObject.PrintSelection(4)
        MenuItem = Nothing
    End Sub
#End Region

#Region "array building"
    Public Shared Sub BuildArrayFromArrayList(ByVal PrintLineArrayList As ArrayList, ByVal HeaderLine As String, ByVal Indentation As Integer)
        Dim Counter As Integer
        Dim TotalCount As Integer = PrintLineArrayList.Count
        Dim PrintItem(0 To 1000) As String
        Dim ColumnWidths() As Single
        Dim theHeaderLines() As String
        Dim Keyword As String = ""
        Dim WorkingPrintLine() As String
        Dim PrintLineIndex As Integer = 0
        Dim MaxColumnWidth As Integer = 0
        Dim ColumnWidth As Integer = 0
        Dim Title As String = ""
        For Counter = 0 To TotalCount - 1
            'Build the array to print
            WorkingPrintLine = Split(CType(PrintLineArrayList(Counter), String), vbTab)
            Title = WorkingPrintLine(0)
            ColumnWidth = MeasureDisplayStringWidth(Title, TablePrintFont)

            'Increment the column width if needed
            If MaxColumnWidth < ColumnWidth + ColPadding Then
                MaxColumnWidth = ColumnWidth + ColPadding
            End If
            'Add the field to the printitem string array
            PrintItem(PrintLineIndex) = Title & vbTab
            WorkingPrintLine = Split(WorkingPrintLine(1), " ")
            Keyword = ""
            For Keywords As Integer = 0 To WorkingPrintLine.GetUpperBound(0)
                'break the string into 40 chars. per line
                If Keyword.Length + WorkingPrintLine(Keywords).Length + 1 > 40 Then
                    PrintItem(PrintLineIndex) &= Keyword
                    Keyword = ""
                    PrintLineIndex += 1
                    ' Continuation lines start with a tab so the wrapped text falls in the second
                    ' column, below the text rather than below the title.
                    PrintItem(PrintLineIndex) = vbTab 'create space for the second line
                End If
                Keyword &= " " & WorkingPrintLine(Keywords)
            Next
            'put the last keyword into the array
            PrintItem(PrintLineIndex) &= Keyword
            PrintLineIndex += 1
        Next
        ' Trims the 1001-slot buffer down to the lines actually filled. Entries that wrapped take
        ' more than one slot.
        ReDim Preserve PrintItem(0 To PrintLineIndex - 1)
        ReDim theHeaderLines(0 To 1)
        theHeaderLines(0) = CurrentFileNameSansExtension
        theHeaderLines(1) = HeaderLine

        'Build the Columnwidths array
        ReDim ColumnWidths(0 To 2)
        ColumnWidths(0) = CSng(Indentation)
        ColumnWidths(1) = CSng(MaxColumnWidth)
        ColumnWidths(2) = 350
        PrintThisArray(theHeaderLines, PrintItem, ColumnWidths)

    End Sub
    ''' <summary>
    ''' Headers, lines and widths are added together, so one index picks matching entries from all
    ''' three lists.
    ''' </summary>
    Public Shared Sub PrintThisArray(ByRef theHeaderLines() As String, ByRef thePrintLines() As String, ByRef theColumnWidths() As Single)
        'add information to the arraylist that will go to the event handler
        ArrayListHeaderLines.Add(theHeaderLines)
        ArrayListPrintLines.Add(thePrintLines)
        ArrayListColumnWidths.Add(theColumnWidths)
    End Sub
    ''' <summary>
    ''' Runs when the document starts printing, so preview and actual printing each rebuild all page
    ''' data from the current checkbox states.
    ''' </summary>
    Private Shared Sub BeginPrintEvent(ByVal sender As Object, ByVal ev As System.Drawing.Printing.PrintEventArgs)
        'build the print strings for all except the ChartLines, MonteCarloHistogram,
        'Make sure chartimage for chartlines is not empty
        'dispose any old objects to conserve memory
        'prepare the print arrays with the selected data
        Try
            'This routine sets up the array list objects that hold the items to be printed
            'a vbtab character is used as a column separator, and the first element is used as the length in number of characters
            'of the first column of each row should the printing be done in columns. the string array HeaderLines is filled with 
            'the values in a text string delimited by vbtabs
            SetupInitialPrintRequestData(ForecasterObject, FormPrint, DisplayForm)

            'Set up the intial print parameters
            SetupInitialPrintingIndicators(ForecasterObject, FormPrint)

            ' A Nothing image makes ImagesAreNothing true and stops setup early. PrintThisRequest
            ' then reports it after printing. The message there links it to another program
            ' trapping Print Screen.
            For Each TreeImage As Image In ArrayListTreeImages
                If TreeImage Is Nothing Then
                    ImagesAreNothing = True
                    Exit Sub
                End If
            Next
            For Each ChartImage As Image In ArrayListChartImages
                If ChartImage Is Nothing Then
                    ImagesAreNothing = True
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
#End Region
#Region "GetPrintLine"
    Private Shared Function GetPrintLine(Optional ByVal LookAhead As Boolean = False) As String
        ' A negative index means a new block starts. Lines and widths are loaded from the same
        ' ArrayListIndex, so the three lists filled in PrintThisArray must stay the same length
        ' and order.
        If PrintLinesIndex < 0 Then
            PrintLines = CType(ArrayListPrintLines(ArrayListIndex), String())
            ColumnWidths = CType(ArrayListColumnWidths(ArrayListIndex), Single())
        End If

        If PrintLinesIndex >= PrintLines.GetUpperBound(0) Then
            Return Nothing
        Else
            If LookAhead Then
                Return PrintLines(PrintLinesIndex + 1)
            Else
                PrintLinesIndex += 1
                Return PrintLines(PrintLinesIndex)
            End If
        End If
    End Function
#End Region

#Region "Build Arrays from Objects"

    ''' <summary>
    ''' This call order sets the print order: parameters, persons, accounts, IRAs, pensions,
    ''' annuities, then insurances.
    ''' </summary>
    Private Shared Sub BuildArraysFromObjects()
        BuildArraysFromParentObjects(ParametersCollection)
        BuildArraysFromParentObjects(Persons)
        BuildArraysFromParentObjects(Accounts)
        BuildArraysFromParentObjects(IRAs)
        BuildArraysFromParentObjects(Pensions)
        BuildArraysFromParentObjects(Annuities)
        BuildArraysFromParentObjects(Insurances)
    End Sub

    Private Shared Sub BuildArraysFromParentObjects(ByVal Collection1 As PlanItem)
        ' A missing or empty collection prints nothing.
        If Collection1 Is Nothing OrElse Collection1.Count = 0 Then
        Else
            Dim ForecasterObject As PlanItem
            For Each ForecasterObject In Collection1.theCollection
                BuildArraysFromSingleObject(ForecasterObject, 6)
                ' Each object's instructions follow right after the object itself.
                BuildArraysFromInstructions(ForecasterObject)
            Next ForecasterObject
        End If
    End Sub

    ''' <summary>
    ''' Instruction groups print in this order: deposits, payouts, transfers, payins, beneficiaries,
    ''' then parameter changes.
    ''' </summary>
    Public Shared Sub BuildArraysFromInstructions(ByVal ForecasterObject As PlanItem)
        Dim Item As PlanItem = ForecasterObject
        BuildArraysFromChildObjects(Item.Deposits)
        BuildArraysFromChildObjects(Item.Payouts)
        BuildArraysFromChildObjects(Item.Transfers)
        BuildArraysFromChildObjects(Item.Payins)
        BuildArraysFromChildObjects(Item.Beneficiaries)
        BuildArraysFromChildObjects(Item.ParmChanges)
        Item = Nothing
    End Sub

    Private Shared Sub BuildArraysFromChildObjects(ByVal Collection2 As PlanItem)
        ' A missing or empty group is skipped.
        If Collection2 Is Nothing OrElse Collection2.Count = 0 Then
        Else
            Dim ForecasterObject As PlanItem
            For Each ForecasterObject In Collection2.theCollection
                BuildArraysFromSingleObject(ForecasterObject, 6)
            Next ForecasterObject
        End If
    End Sub

    Private Shared Sub BuildArraysFromSingleObject(ByVal ForecasterObject As PlanItem, ByVal PrintSelection As Integer)
        ForecasterObject.PrintSelection(PrintSelection)
    End Sub
#End Region

End Class
