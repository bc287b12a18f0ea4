' Keeps the registry of open result windows and draws their grids and charts.
' OpenAllCalculationDisplays rebuilds everything: it closes existing windows, opens one
' FormDisplay per plan item in a cascade, and lists each on the Windows menu. The Setup/Remove
' pairs add or drop the single Monte Carlo or decision-rules window later. All of these share
' DisplayCollection, the menu separator and the cascade positions as class-level state, so
' OpenAllCalculationDisplays has to run before the single-window calls. The grid and ChartFX Lite
' drawing methods are called per window with data that each FormDisplay supplies.
Imports SoftwareFX.ChartFX.Lite

Friend Class DisplayManager
    ''' <summary>
    ''' One-based VB Collection of every open FormDisplay, in the order they were opened. It is
    ''' Nothing rather than empty whenever no window is registered, so each reader checks for
    ''' Nothing first.
    ''' </summary>
    Private Shared DisplayCollection As Collection = Nothing
    ''' <summary>
    ''' Text rows written by DrawPayoutGraph when ChartNumber is 2. Each row is a year, and with
    ''' percentile data it is followed by tab-separated 90th-percentile, main and 10th-percentile
    ''' values.
    ''' </summary>
    Public Shared WithdrawalRulesArray2 As String()
    ''' <summary>
    ''' Same row layout as WithdrawalRulesArray2, filled when DrawPayoutGraph runs with ChartNumber
    ''' 3.
    ''' </summary>
    Public Shared WithdrawalRulesArray3 As String()

    ''' <summary>
    ''' Parent form and Windows menu captured by OpenAllCalculationDisplays. Every window opened
    ''' later uses them for its MdiParent and its menu entry.
    ''' </summary>
    Private Shared MIDIparent As FormMDI
    Private Shared WindowsMenu As ToolStripMenuItem
    ''' <summary>
    ''' Separator placed on the Windows menu above the window entries. It is Nothing whenever it has
    ''' been taken off the menu.
    ''' </summary>
    Private Shared Tss As ToolStripSeparator

    ''' <summary>
    ''' Position for the next cascaded display window; each ordinary window opened moves it one
    ''' WindowOffset right and down.
    ''' </summary>
    Private Shared xLoc As Integer
    Private Shared yLoc As Integer
    ''' <summary>
    ''' Position for the next window brought forward from the Windows menu. It starts in
    ''' OpenAllCalculationDisplays and grows by WindowOffset on each click.
    ''' </summary>
    Private Shared xSelectedLoc As Integer
    Private Shared ySelectedLoc As Integer

    ''' <summary>
    ''' Returns the first registered window whose DisplayObject.Equals the given item. Returns
    ''' Nothing when nothing matches or no window is registered.
    ''' </summary>
    Public Shared Function FindObjectsForm(ByVal ForecasterObject As PlanItem) As FormDisplay
        Dim Display1 As FormDisplay = Nothing

        If DisplayCollection IsNot Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.Equals(ForecasterObject) Then
                    Return Display1
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' If a decision-rules window already exists, it is replotted with its current data object and
    ''' the argument is ignored. Otherwise a new window is opened and given a menu entry. This
    ''' relies on OpenAllCalculationDisplays having created DisplayCollection, because
    ''' OpenOneCalculationDisplay adds to it directly.
    ''' </summary>
    Public Shared Sub SetupDecisionRulesWindow(ByRef DecisionRulesResultsObject As PlanItem)
        Dim Display1 As FormDisplay

        If DisplayCollection IsNot Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.ObjectType = "decisionrulesresults" Then
                    Display1.PlotObjectData()
                    Exit Sub
                End If
            Next
        End If

        Display1 = OpenOneCalculationDisplay(DecisionRulesResultsObject)
        BuildOneWindowMenu(Display1)
    End Sub

    ''' <summary>
    ''' Closes and disposes only the first decision-rules window found. CloseOneCalculationDisplay
    ''' also takes its menu, print and export entries away.
    ''' </summary>
    Public Shared Sub RemoveDecisionRulesWindow()
        Dim Display1 As FormDisplay

        If DisplayCollection IsNot Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.ObjectType = "decisionrulesresults" Then
                    CloseOneCalculationDisplay(Display1, True)
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same reuse-or-create rule as SetupDecisionRulesWindow, applied to the Monte Carlo results
    ''' window.
    ''' </summary>
    Public Shared Sub SetupMonteCarloResultsWindow(ByRef MonteCarloResultsObject As PlanItem)
        Dim Display1 As FormDisplay

        If DisplayCollection IsNot Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.ObjectType = "montecarloresults" Then
                    Display1.PlotObjectData()
                    Exit Sub
                End If
            Next
        End If

        Display1 = OpenOneCalculationDisplay(MonteCarloResultsObject)
        BuildOneWindowMenu(Display1)
    End Sub

    ''' <summary>
    ''' Closes the first Monte Carlo results window and lets CloseOneCalculationDisplay update menus
    ''' and toolbar state.
    ''' </summary>
    Public Shared Sub RemoveMonteCarloResultsWindow()
        Dim Display1 As FormDisplay

        If DisplayCollection IsNot Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.ObjectType = "montecarloresults" Then
                    CloseOneCalculationDisplay(Display1, True)
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if every step finishes without an exception. Any failure is reported in a
    ''' message box and False is returned.
    ''' </summary>
    Public Shared Function OpenAllCalculationDisplays(ByVal myMIDIparent As FormMDI, ByVal TheWindowsMenu As ToolStripMenuItem) As Boolean
        Dim bOpenAllCalculationDisplays As Boolean = False

        Try
            ' Earlier windows are closed first, without restoring the outline, so the new set
            ' starts from an empty registry and a menu with no separator.
            CloseAllCalculationDisplays(False)
            ' Set for the whole rebuild. It is cleared after the Try block, so it is reset even
            ' when a step throws.
            BlockOutlineSaves = True

            ' The outline window is brought back to normal size at the top-left corner so the
            ' cascade starts from a known position.
            If MDIChildOutline.WindowState <> FormWindowState.Normal Then
                MDIChildOutline.WindowState = FormWindowState.Normal
                MDIChildOutline.SetLocation(0, 0)
            End If

            ' The cascade starts one WindowOffset right of and below the outline. With the outline
            ' at (0,0), the first ordinary window lands at (WindowOffset, WindowOffset) and the
            ' next at twice that.
            xLoc = MDIChildOutline.Left
            yLoc = MDIChildOutline.Top

            xLoc += WindowOffset
            yLoc += WindowOffset

            xSelectedLoc = CInt(WindowOffset * 1.5)
            ySelectedLoc = CInt(WindowOffset * 2.5)

            MIDIparent = myMIDIparent
            WindowsMenu = TheWindowsMenu

            ' A fresh collection is needed here because CloseAllCalculationDisplays leaves
            ' DisplayCollection as Nothing.
            DisplayCollection = New Collection

            ' Order here sets the stacking and cascade order. Plan results open last and sit
            ' furthest down the cascade. Menu entries are built once, after all windows exist.
            OpenDisplays(Insurances)
            OpenDisplays(Annuities)
            OpenDisplays(Pensions)
            OpenDisplays(IRAs)
            OpenDisplays(Accounts)
            OpenOneCalculationDisplay(PlanResults)
            BuildWindowsMenus()

            bOpenAllCalculationDisplays = True

        Catch myException As ForecasterException
            Dim TheMessage As String
            TheMessage = myException.Message

            If myException.InnerException IsNot Nothing Then
                TheMessage = myException.InnerException.Message + vbCrLf + TheMessage
            End If

            MyMsgBox(TheMessage, vbExclamation, "Forecaster", MessageBoxButtons.OK)
        Catch myError As ApplicationException
            ExceptionManager.Publish(myError)
            MyMsgBox(myError.Message + vbCrLf + vbCrLf + "1. OpenAllCalculationDisplays", vbCritical, "Forecaster", MessageBoxButtons.OK)
        Catch myException As Exception
            ExceptionManager.Publish(myException)
            MyMsgBox(myException.Message + vbCrLf + vbCrLf + "1. OpenAllCalculationDisplays", vbCritical, "Forecaster", MessageBoxButtons.OK)
        End Try
        BlockOutlineSaves = False

        Return bOpenAllCalculationDisplays
    End Function

    ''' <summary>
    ''' Opens one window per element of a one-based PlanItem collection, walking from the last
    ''' element down to the first. Element 1 is therefore opened last and takes the furthest cascade
    ''' slot. A Nothing or empty collection opens nothing.
    ''' </summary>
    Private Shared Sub OpenDisplays(ByVal Collection1 As PlanItem)
        Dim i As Integer
        Dim Object1 As PlanItem

        If Collection1 Is Nothing Then Exit Sub
        If Collection1.Count = 0 Then Collection1 = Nothing : Exit Sub

        For i = Collection1.Count To 1 Step -1
            Object1 = Collection1.Item(i)
            OpenOneCalculationDisplay(Object1)
        Next i
    End Sub

    ''' <summary>
    ''' Creates the form, positions it, registers it in DisplayCollection, shows it and plots its
    ''' data. Monte Carlo and decision-rules windows get fixed positions, with decision rules one
    ''' WindowOffset further right and down. Neither of them moves the shared cascade; only the
    ''' other types advance xLoc and yLoc.
    ''' </summary>
    Private Shared Function OpenOneCalculationDisplay(ByVal Object1 As PlanItem) As FormDisplay
        Dim Display1 As New FormDisplay

        If Object1.ObjectType = "montecarloresults" Then
            Display1.LeftLocation = CInt(WindowOffset / 2)
            Display1.TopLocation = CInt(WindowOffset * 1.5)

            ' During a market simulation the Monte Carlo item's title is overwritten, so both the
            ' window caption and the menu text read Market Simulation.
            If RunningMarketSim = True Then Object1.Title = "Market Simulation"
        Else
            If Object1.ObjectType = "decisionrulesresults" Then
                Display1.LeftLocation = CInt(WindowOffset / 2 + WindowOffset)
                Display1.TopLocation = CInt(WindowOffset * 1.5 + WindowOffset)
                Object1.Title = "Withdrawal Rules"
            Else
                Display1.LeftLocation = xLoc
                Display1.TopLocation = yLoc
                xLoc += WindowOffset
                yLoc += WindowOffset
            End If
        End If

        ' The window is registered before it is shown. Anything triggered by Show or
        ' PlotObjectData can then already find it through FindObjectsForm.
        Display1.MdiParent = MIDIparent
        Display1.DisplayObject = Object1
        Display1.Text = Object1.Title
        DisplayCollection.Add(Display1)

        ' Lets pending window messages run before and after Show, so the form exists on screen
        ' before PlotObjectData fills it.
        Application.DoEvents()
        Display1.Show()
        Application.DoEvents()
        Display1.PlotObjectData()

        Return Display1
    End Function

    ''' <summary>
    ''' Closes every registered window and empties the registry. The separator is taken off the menu
    ''' first, even when no window is open. With DoRestoreWindow set, the outline window is restored
    ''' afterwards.
    ''' </summary>
    Public Shared Sub CloseAllCalculationDisplays(ByVal DoRestoreWindow As Boolean)
        Dim i As Integer
        Dim UsageCount As Integer
        Dim Collection2 As ArrayList
        Dim Display1 As FormDisplay = Nothing

        Collection2 = New ArrayList

        ' Remove the separator menu (the first menu item on the windows menu)

        If Tss Is Nothing = False Then WindowsMenu.DropDownItems.Remove(Tss) : Tss = Nothing

        If DisplayCollection Is Nothing Then Exit Sub
        ' An empty collection is reset to Nothing so the later code only ever sees Nothing or a
        ' populated registry.
        If DisplayCollection.Count = 0 Then DisplayCollection = Nothing : Exit Sub

        UsageCount = If(DisplayCollection IsNot Nothing AndAlso DisplayCollection.Count > 0, 1, 0)

        If UsageCount Then
            ' The forms are copied into a separate list before any is closed. The closes then walk
            ' a fixed list, whatever happens to DisplayCollection while forms close.
            For Each Display1 In DisplayCollection
                Collection2.Add(Display1)
            Next
            For i = 0 To Collection2.Count - 1
                ' Collection2 holds Object entries, so Close is resolved at run time on each
                ' FormDisplay.
                Collection2.Item(i).Close()
            Next
        End If

        ' The registry is cleared and dropped even if closing the forms already took entries out
        ' of it.
        If DisplayCollection Is Nothing = False Then
            If DisplayCollection.Count > 0 Then DisplayCollection.Clear()
            DisplayCollection = Nothing
        End If

        If DoRestoreWindow Then
            RestoreWindow(MDIChildOutline, MDIChildOutline.WorkingAreaValue)
        End If
    End Sub

    ''' <summary>
    ''' Unregisters one window: it removes the window's print, export and Windows menu entries and
    ''' deletes it from DisplayCollection. With DoClose False the form itself is left open; with
    ''' True it is also flagged, closed and disposed.
    ''' </summary>
    Public Shared Sub CloseOneCalculationDisplay(ByVal Display1 As FormDisplay, Optional ByVal DoClose As Boolean = False)
        Dim i As Integer
        Dim UsageCount As Integer
        Dim Display2 As FormDisplay

        Try
            If DisplayCollection IsNot Nothing Then
                For i = 1 To DisplayCollection.Count
                    ' Compares by reference, so only this exact form instance is removed. Exit For
                    ' is needed because Remove shifts the one-based indexes of the later items.
                    If DisplayCollection.Item(i) Is Display1 Then
                        PrintManager.RemovePrintMenu(Display1.DisplayObject)
                        ExportManager.RemoveExportMenu(Display1.DisplayObject)
                        WindowsMenu.DropDownItems.Remove(DisplayCollection.Item(i).Tsmi)

                        If DoClose Then
                            Display1.ProgramIsClosingForm = True
                            Display1.Close()
                            Display1.Dispose()
                        End If

                        DisplayCollection.Remove(i)
                        Exit For
                    End If
                Next

                ' Close down Monte Carlo window if only one window is showing.

                UsageCount = If(DisplayCollection IsNot Nothing AndAlso DisplayCollection.Count() = 1, 1, 0)

                ' When the last remaining window is a Monte Carlo or decision-rules window, it is
                ' closed recursively. That inner call finds zero windows left, so it drops the
                ' separator and the registry and disables the toolbar items.
                If UsageCount Then
                    Display2 = DirectCast(DisplayCollection.Item(1), FormDisplay)

                    If Display2.DisplayObject.ObjectType = "montecarloresults" Then
                        CloseOneCalculationDisplay(Display2, True)
                        ' Running Monte Carlo is turned off once its results window goes away as
                        ' the last window.
                        MDIChildOutline.RunMonteCarloToolStripMenuItem.Enabled = False
                        MDIChildOutline.RunMonteCarloToolStripButton.Enabled = False
                    End If

                    If Display2.DisplayObject.ObjectType = "decisionrulesresults" Then
                        CloseOneCalculationDisplay(Display2, True)
                        MDIChildOutline.DecisionRulesToolStripButton.Enabled = False
                    End If
                End If

                ' No windows or only the outline window is open.

                UsageCount = If(DisplayCollection IsNot Nothing AndAlso DisplayCollection.Count = 0, 1, 0)

                ' Once no window is left, the separator goes, the registry becomes Nothing and the
                ' Monte Carlo and decision-rules commands are disabled.
                If UsageCount Then
                    If Tss Is Nothing = False Then
                        WindowsMenu.DropDownItems.Remove(Tss)
                        Tss = Nothing
                    End If

                    DisplayCollection = Nothing
                    MDIChildOutline.RunMonteCarloToolStripMenuItem.Enabled = False
                    MDIChildOutline.RunMonteCarloToolStripButton.Enabled = False
                    MDIChildOutline.DecisionRulesToolStripButton.Enabled = False

                End If
            End If
        Catch myException As ForecasterException
            Dim TheMessage As String
            TheMessage = myException.Message

            If myException.InnerException IsNot Nothing Then
                TheMessage = myException.InnerException.Message + vbCrLf + TheMessage
            End If

            MyMsgBox(TheMessage, vbExclamation, "Forecaster", MessageBoxButtons.OK)
        Catch myError As ApplicationException
            ExceptionManager.Publish(myError)
            MyMsgBox(myError.Message + vbCrLf + vbCrLf + "1. CloseOneCalculationDisplay", vbCritical, "Forecaster", MessageBoxButtons.OK)
        Catch myException As Exception
            ExceptionManager.Publish(myException)
            MyMsgBox(myException.Message + vbCrLf + vbCrLf + "2. CloseOneCalculationDisplay", vbCritical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a DataGridView from tab-separated strings. Element 0 holds the headers and each later
    ''' element is one row. Columns are named "1", "2", … in header order, and their width and
    ''' alignment come from DetermineColWidth for the given GridType.
    ''' </summary>
    Public Shared Sub PopulateGrid(ByRef DataGrid As DataGridView, ByVal GridType As Integer, ByVal myArray As String())
        Dim j As Integer
        Dim TempArray As String()
        Dim Column1 As DataGridViewColumn

        ' myArray(0) contains the column headers.

        Try
            If GridType = 7 Then GridType = 7

            With DataGrid
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
                .Visible = False  ' Turn display of data grid off while it is being formatted.
                ' Drops any earlier columns and rows so the grid can be rebuilt from scratch on
                ' every call.
                .ColumnCount = 0
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                ' Before a calculation has run, grid types 2 and 3 show a placeholder instead of
                ' the caller's data. ReDim gives three elements; the third is left unset, so the
                ' grid gets one extra empty row.
                If CalculationDone = False AndAlso (GridType = 2 OrElse GridType = 3) Then
                    ReDim myArray(2)

                    myArray(0) = "Year" + vbTab + "Amount" + vbTab + "Event"
                    myArray(1) = "N/A" + vbTab + "N/A" + vbTab + "Calculation data not available. Calculate the plan results to see data."
                End If

                Dim Temp1 As String
                ' A tab is appended so the last header also ends at a tab. For
                ' "Year\tAmount\tEvent", tabs fall at 5, 12 and 18, giving Year, Amount and Event;
                ' then InStr returns 0 and the loop stops.
                Temp1 = myArray(0) + vbTab
                Dim ColCount As Integer
                ColCount = 1
                Dim LastJ As Integer = 0
                Dim NewJ As Integer
                Dim ColAlign As Integer
                Dim ColWidth As Integer

                NewJ = InStr(LastJ + 1, Temp1, vbTab)

                ' The loop stops as soon as no tab is found. It also stops when the header starts
                ' with a tab, since NewJ is then 1 and no columns are created.
                Do While NewJ > 1
                    j = ColCount
                    Dim x As String
                    x = Mid(Temp1, LastJ + 1, NewJ - LastJ - 1)

                    DetermineColWidth(GridType, ColCount, ColAlign, ColWidth)

                    .Columns.Add(CStr(ColCount), x)
                    .Columns(CStr(ColCount)).HeaderText = x
                    .Columns(CStr(ColCount)).Resizable = DataGridViewTriState.True
                    .Columns(CStr(ColCount)).Width = ColWidth
                    .Columns(CStr(ColCount)).MinimumWidth = ColWidth

                    ' Alignment 0 means left and 1 means right. Anything else keeps the grid-wide
                    ' MiddleCenter set above.
                    If ColAlign = 0 Then
                        .Columns(CStr(ColCount)).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    Else
                        If ColAlign = 1 Then
                            .Columns(CStr(ColCount)).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        End If
                    End If

                    ColCount += 1
                    LastJ = NewJ
                    NewJ = InStr(LastJ + 1, Temp1, vbTab)
                Loop

                ' Widths are spread once the columns exist and again after the rows are added,
                ' when row count can change whether a scrollbar is needed.
                ResizeColWidths(DataGrid)

                ' Header height is fixed at 23 pixels whenever the automatic height comes out
                ' lower.
                If .ColumnHeadersHeight < 23 Then
                    .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                    .ColumnHeadersHeight = 23
                End If

                Dim TheRows As DataGridViewRowCollection
                TheRows = .Rows
                Dim FirstRow0 As Integer = 1
                Dim LastRow0 As Integer = CInt(UBound(myArray))
                Dim i As Integer

                For i = FirstRow0 To LastRow0
                    ' The appended tab guarantees at least two elements after Split, so reading
                    ' TempArray(1) never runs past the end.
                    Temp1 = myArray(i) + vbTab
                    TempArray = Microsoft.VisualBasic.Split(Temp1, vbTab)

                    ' Rows whose first two cells are both "0" are shown with those cells blank.
                    If TempArray(0) = "0" And TempArray(1) = "0" Then
                        TempArray(0) = ""  ' These are extra, blank rows needed to beautify the screen and not have any text.
                        TempArray(1) = ""
                    End If

                    ' The trailing empty element from Split is trimmed, and short rows are padded,
                    ' so the cell count always matches the column count. For example,
                    ' "N/A\tN/A\tText" becomes four elements and is cut back to three.
                    ReDim Preserve TempArray(.ColumnCount - 1)
                    TheRows.Add(CType(TempArray, Object()))

                Next i

                TheRows = Nothing
                .ScrollBars = ScrollBars.Vertical
                .Visible = True   ' Turn display of data grid on.
                ResizeColWidths(DataGrid)
            End With

        Catch myException As ForecasterException
            Dim TheMessage As String

            TheMessage = myException.Message

            If myException.InnerException IsNot Nothing Then
                TheMessage = myException.InnerException.Message + vbCrLf + TheMessage
            End If

            ShowMsgBox(TheMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)

        Catch myError As ApplicationException
            ExceptionManager.Publish(myError)
            ShowMsgBox(myError.Message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)

        Catch myException As Exception
            ExceptionManager.Publish(myException)
            ShowMsgBox(myException.Message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Stretches the columns to fill the grid's width, in proportion to their minimum widths. For
    ''' example, minimums 35, 70 and 450 (total 555) in an available width of 800 become 50, 101 and
    ''' 649. Nothing is stretched when the minimums already fill the width.
    ''' </summary>
    Public Shared Sub ResizeColWidths(ByRef DataGrid As DataGridView)
        ' Static flag shared across all grids. It blocks a nested call while one resize is still
        ' running, since setting widths and visibility can lead back here.
        Static Resizing As Boolean = False
        Dim TotalMinWidth As Integer
        Dim Passes As Integer = 0
        Dim AvailableWidth As Integer
        Dim i As Integer
        Dim k As Integer

        If Resizing Then Exit Sub

        With DataGrid
            ' Grids with no columns or under 10 pixels wide are left untouched.
            If .Columns.Count = 0 OrElse .Width < 10 Then Exit Sub

            Resizing = True
            .Columns(0).Width += 5
            ' Scrollbar width is reserved only when vertical scrolling is on and not every row is
            ' on screen.
            Dim ScrollBarWidth As Integer = If(.ScrollBars = ScrollBars.Vertical AndAlso .DisplayedRowCount(False) < .RowCount, SystemInformation.VerticalScrollBarWidth, 0)
            AvailableWidth = .Width - 4 - ScrollBarWidth

            For i = 0 To .Columns.Count - 1
                TotalMinWidth += .Columns(i).MinimumWidth
            Next

            ' At most two passes are made. A second pass happens only when the first left some
            ' columns off screen, and it reads the grid width again.
            Do While TotalMinWidth < AvailableWidth AndAlso Passes <= 1
                .Visible = False

                For k = 0 To .Columns.Count - 1
                    .Columns(k).Width = CInt(AvailableWidth * (.Columns(k).MinimumWidth / TotalMinWidth))
                Next

                Passes += 1

                If .DisplayedColumnCount(False) = .Columns.Count Then Exit Do

                AvailableWidth = .Width - 4 - ScrollBarWidth
            Loop

            .Visible = True
            .AutoResizeRows(DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders)
            Resizing = False
        End With
    End Sub

    ''' <summary>
    ''' Sets the width for column number ColCount (counted from 1) and its alignment code for the
    ''' given grid type. The alignment is 2 (centre) unless a case sets 0 for left or 1 for right.
    ''' For example, type 1, column 7 gives width 65, centred; type 7 right-aligns every column.
    ''' </summary>
    Private Shared Sub DetermineColWidth(ByVal GridType As Integer, ByVal ColCount As Integer, ByRef ColAlign As Integer, ByRef ColWidth As Integer)

        ColAlign = 2 ' default align in center of col
        Select Case GridType
            Case 7
                ColAlign = 1 ' right justify
                If ColCount = 1 Then
                    ColWidth = 250
                Else
                    ColWidth = 50
                End If
            Case 6
                If ColCount = 1 Then
                    ColWidth = 90
                ElseIf ColCount = 2 Then
                    ColWidth = 100
                ElseIf ColCount = 3 Then
                    ColWidth = 20
                ElseIf ColCount = 4 Then
                    ColWidth = 150
                ElseIf ColCount = 5 Then
                    ColWidth = 90
                Else
                    ColWidth = 150
                End If
            Case 4 ' pensions
                If ColCount = 1 Then
                    ColWidth = 35
                Else
                    ColWidth = 55
                End If
            Case 1 'accounts
                If ColCount = 1 Then
                    ColWidth = 35
                ElseIf ColCount = 2 Then
                    ColWidth = 70
                ElseIf ColCount = 3 Then
                    ColWidth = 55
                ElseIf ColCount = 4 Then
                    ColWidth = 55
                ElseIf ColCount = 5 Then
                    ColWidth = 55
                ElseIf ColCount = 6 Then
                    ColWidth = 55
                ElseIf ColCount = 7 Then
                    ColWidth = 65
                Else
                    ColWidth = 70
                End If
            ' In types 2 and 3 the third column is the wide, left-aligned description. All columns
            ' other than the first are 70 wide.
            Case 2, 3
                If ColCount = 1 Then
                    ColWidth = 35
                ElseIf ColCount = 3 Then
                    ColWidth = 450
                    ColAlign = 0 ' left justify the event description
                Else
                    ColWidth = 70
                End If
            Case 5 ' plan results ' decision rules results
                If ColCount = 1 Then
                    ColWidth = 35
                ElseIf ColCount = 4 Then
                    ColWidth = 80
                Else
                    ColWidth = 70
                End If
            Case Else
                If ColCount = 1 Then
                    ColWidth = 35
                Else
                    ColWidth = 70
                End If
        End Select


    End Sub

    ''' <summary>
    ''' Puts the separator on the Windows menu, then adds one entry per registered window in
    ''' registry order. Nothing is added when the registry is empty.
    ''' </summary>
    Private Shared Sub BuildWindowsMenus()
        Dim Display1 As FormDisplay

        If DisplayCollection.Count > 0 Then
            If Tss Is Nothing Then Tss = New ToolStripSeparator

            WindowsMenu.DropDownItems.Add(Tss)

            For Each Display1 In DisplayCollection
                BuildOneWindowMenu(Display1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The new menu item and the window point at each other: Tag leads from item to window, and
    ''' Tsmi leads from window to item. That lets MenuItem_Click find the form and
    ''' CloseOneCalculationDisplay remove the item.
    ''' </summary>
    Private Shared Sub BuildOneWindowMenu(ByVal Display1 As FormDisplay)
        Dim mnu As New ToolStripMenuItem

        mnu.Text = Display1.Text
        mnu.Tag = Display1
        WindowsMenu.DropDownItems.Add(mnu)
        Display1.Tsmi = mnu ' save this object
        Display1.WindowsMenu = WindowsMenu
        AddHandler mnu.Click, AddressOf MenuItem_Click

        ' Every window listed here also gets a print menu entry, which CloseOneCalculationDisplay
        ' removes again.
        PrintManager.AddPrintMenu(Display1.DisplayObject)
    End Sub

    Private Shared Sub MenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim mnu As ToolStripMenuItem
            Dim Display1 As FormDisplay

            mnu = CType(sender, ToolStripMenuItem)
            Display1 = DirectCast(mnu.Tag, FormDisplay)

            ' Monte Carlo windows keep their own position. Any other window is moved to the next
            ' staggered spot, which then advances one WindowOffset. With the starting values, the
            ' first click places a window at (1.5, 2.5) × WindowOffset.
            If Display1.DisplayObject.ObjectType <> "montecarloresults" Then
                Display1.Location = New Point(xSelectedLoc, ySelectedLoc)
                xSelectedLoc += WindowOffset
                ySelectedLoc += WindowOffset
                Application.DoEvents()
            End If

            Display1.Show()
            Display1.WindowState = FormWindowState.Normal
            Display1.Activate()

        Catch myException As ForecasterException
            Dim TheMessage As String
            TheMessage = myException.Message

            If myException.InnerException IsNot Nothing Then
                TheMessage = myException.InnerException.Message + vbCrLf + TheMessage
            End If

            MyMsgBox(TheMessage, vbExclamation, "Forecaster", MessageBoxButtons.OK)
        Catch myError As ApplicationException
            ExceptionManager.Publish(myError)
            MyMsgBox(myError.Message + vbCrLf + vbCrLf + "1. Display MenuItem_Click", vbCritical, "Forecaster", MessageBoxButtons.OK)
        Catch myException As Exception
            ExceptionManager.Publish(myException)
            MyMsgBox(myException.Message + vbCrLf + vbCrLf + "2. Display MenuItem_Click", vbCritical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Draws one bar series with one point per histogram entry. Each bar is labelled with its
    ''' legend value rounded up to the next thousand.
    ''' </summary>
    Public Shared Sub DrawHistogramChart(ByRef Chart1 As Chart, ByVal myArray() As Globals.HistogramData, ByVal ChartType As Integer, ByVal FormDisplay As FormDisplay, ByVal ResultsCount As Integer)
        Dim i As Integer
        Dim TempCount As Integer = 0
        Dim MyFirst As Integer = 1
        Dim MyEnd As Integer = myArray.GetUpperBound(0) + 1
        Dim InputValue As Decimal
        Dim MyTitle As String

        ' The trial count gets a singular label only for exactly one result; zero uses the plural
        ' form.
        If ResultsCount > 1 Then
            MyTitle = ResultsCount & " Trials"
        Else
            MyTitle = ResultsCount & " Trial"
        End If

        With Chart1
            .ClearData(ClearDataFlag.Values)

            If RunningMarketSim Then
                .Titles(0).Text = "Market Simulation Results - Histogram Chart"
            ElseIf Globals.RunningDecisionRules Then
                .Titles(0).Text = "Withdrawal Decision Rules Monte Carlo Results - Histogram Chart"
            Else
                .Titles(0).Text = "Monte Carlo Results - Histogram Chart"
            End If

            .Gallery = Gallery.Bar
            .SerLegBox = False

            .AxisX.ResetScale()
            .AxisY.ResetScale()

            ' One series is opened with as many points as the array has elements, because MyEnd is
            ' the upper bound plus one.
            .OpenData(COD.Values, MyFirst, MyEnd)

            For i = 0 To myArray.GetUpperBound(0)
                ' Ceiling on thousands rounds every label upward. For example, 12,345.67 becomes
                ' 13,000 and -12,345 becomes -12,000.
                InputValue = Math.Ceiling(myArray(i).DataPointLegend / 1000) * 1000
                .Legend(i) = Format(InputValue, "###,###,###,##0")
                .Value(0, i) = CDbl(myArray(i).DataPointValue)
            Next i

            .CloseData(COD.Values)
            .LegendBox = False

            .AxisX.AdjustScale()
            .AxisX.Title.Text = "Approximate Final Estate Value (Future Dollars)"
            .AxisX.LabelsFormat.Format = AxisFormat.Currency
            .AxisY.LabelsFormat.Decimals = 0  ' Display values as round numbers. 
            .AxisY.Min = 0
            .AxisY.Title.Text = "Probability" + vbLf + vbCr + "Percentage"  ' In general, (eg. surival balance chart) we don't show the probability as a percentage but we do for this chart

            ' This runs after CloseData and the AdjustScale call, so it scales the automatic
            ' maximum.
            .AxisY.Max = .AxisY.Max * 1.1  ' Add a little more to the Y axis scale so that the line will clear the legend.

            .RecalcScale()
        End With
    End Sub


    ''' <summary>
    ''' Draws a pie from only the strictly positive entries. The first pass counts them, because
    ''' OpenData needs the point count before any value is set.
    ''' </summary>
    Public Shared Sub DrawPieChart(ByRef Chart1 As Chart, ByVal myArray() As Globals.PieChartDataStructure, ByVal ChartType As Integer, ByVal FormDisplay As FormDisplay)
        Dim i As Integer
        Dim TempCount As Integer = 0
        Dim MyFirst As Integer = 1
        Dim MyValuesCount As Integer = 0

        For i = 0 To myArray.GetUpperBound(0)
            If CDec(myArray(i).DataPointValue) > 0 Then
                MyValuesCount += 1
            End If
        Next i

        With Chart1
            .Gallery = Gallery.Pie
            .SerLegBox = False

            .AxisY.ResetScale()

            .OpenData(COD.Values, MyFirst, MyValuesCount)

            For i = 0 To myArray.GetUpperBound(0)
                ' TempCount packs the kept entries together. For example, values 500, 0 and 300
                ' give two slices, at points 0 and 1.
                If CDec(myArray(i).DataPointValue) > 0 Then
                    .Legend(TempCount) = "$" + Format(myArray(i).DataPointValue, "###,###,###,##0") + "  " + myArray(i).DataPointLegend
                    .Value(0, TempCount) = CDbl(myArray(i).DataPointValue)
                    TempCount += 1
                End If
            Next i

            ' The number of slices actually drawn is stored on the form.
            FormDisplay.PieChartDataPoints = TempCount

            .CloseData(COD.Values)
            .LegendBox = True
            .Titles(0).Text = "Estate Planning Results (Future Dollars)"
        End With
    End Sub


    ''' <summary>
    ''' Only LINECHART fills any data. It draws four series (ending balance, additions, expenses
    ''' minus net payout, and net payout) over the years in myArray. A series whose checkbox is
    ''' cleared gets no values.
    ''' </summary>
    Public Shared Sub DrawChart(ByRef Chart1 As Chart, ByVal myArray() As Globals.GraphData, ByVal ChartType As Integer, ByVal FormDisplay As FormDisplay)
        Dim i As Integer
        Dim ValueCount As Integer
        Dim MyLast As Integer = myArray.GetLength(0)
        Dim SelectedLinesCount As Integer
        Dim MinValue As Decimal
        Dim MaxValue As Decimal

        With Chart1
            .ClearData(ClearDataFlag.Values)
            .SerLegBox = False
            .AxisX.ResetScale()
            .AxisY.ResetScale()
            .Grid = ChartGrid.Horz Or ChartGrid.Vert

            If ChartType = LINECHART Then
                ValueCount = 4
                SelectedLinesCount = FormDisplay.CountLineCheckboxes

                ' Element 0 of myArray is skipped, so an array of 31 entries gives 30 points, with
                ' myArray(1) at point 0.
                .OpenData(COD.Values, ValueCount, MyLast - 1)
                .Gallery = Gallery.Lines

                For i = 1 To MyLast - 1
                    .Legend(i - 1) = CStr(myArray(i).CurrentYear)
                    If FormDisplay.CheckBoxLineBalance.Checked Then
                        .Value(0, i - 1) = CDbl(myArray(i).YearsEndingBalance)
                    End If

                    If FormDisplay.CheckBoxLineAdditions.Checked Then
                        .Value(1, i - 1) = CDbl(myArray(i).YearsAdditions)
                    End If

                    If FormDisplay.CheckBoxLineOtherPayouts.Checked Then
                        .Value(2, i - 1) = CDbl(myArray(i).YearsExpenses - myArray(i).YearsNetPayout)
                    End If

                    If FormDisplay.CheckBoxLineRetireePayout.Checked Then
                        .Value(3, i - 1) = CDbl(myArray(i).YearsNetPayout)
                    End If
                Next

                .Series(0).Color = Color.DodgerBlue
                .Series(1).Color = Color.LimeGreen
                .Series(2).Color = Color.Red
                .Series(3).Color = Color.Gold
                .Titles(0).Text = FormDisplay.DisplayObject.Title & " - Year End Results (Future Dollars)"
            End If

            .CloseData(COD.Values)
            .LegendBox = False
            .MarkerShape = MarkerShape.None

            ' The Y maximum is raised only when at least one line checkbox is ticked.
            If SelectedLinesCount > 0 Then
                MaxValue = CDec(.AxisY.Max)
                .AxisY.Max = CDbl(MaxValue) * 1.1  ' Add a little more to the Y axis scale so that the line will clear the legend.

                If MinValue > 0 Then
                    MinValue = CDec(.AxisY.Min)
                    .AxisY.Min = CDbl(MinValue) * 1.5
                End If
            End If

            .AxisY.LabelsFormat.Decimals = 0  ' Display values as round numbers. 
            .AxisY.LabelsFormat.Format = AxisFormat.Currency
            .AxisY.ForceZero = True
            .LineWidth = 3
            .RecalcScale()
        End With
    End Sub

    ''' <summary>
    ''' Draws one line per dictionary key from 0 up to Count−1, all in the same colour. Every line
    ''' has as many points as the list under key 0, labelled with consecutive years from
    ''' PlanPayoutStartYear. Key 0 must exist, and every other list must be at least that long.
    ''' </summary>
    Public Shared Sub DrawFanGraph(ByRef Chart1 As Chart, ByVal TheDictionary As Dictionary(Of Integer, ArrayList), ByVal TheTitle As String, ByVal FormDisplay As FormDisplay)
        Dim i As Integer
        Dim j As Integer
        Dim ValueCount As Integer
        Dim MyLast As Integer
        Dim SelectedLinesCount As Integer
        Dim MinValue As Decimal
        Dim MaxValue As Decimal
        Dim TheArrayList As New ArrayList
        Dim StartYear As Integer = Parameters.PlanPayoutStartYear
        Dim Count0 As Integer
        Dim Count1 As Integer = 0

        TheDictionary.TryGetValue(0, TheArrayList)

        Count0 = CInt(TheArrayList.Count)

        With Chart1
            .ClearData(ClearDataFlag.Values)
            .SerLegBox = False
            .AxisX.ResetScale()
            .AxisY.ResetScale()
            .Grid = ChartGrid.Horz Or ChartGrid.Vert

            ValueCount = TheDictionary.Count
            MyLast = ValueCount

            SelectedLinesCount = FormDisplay.CountLineCheckboxes
            .OpenData(COD.Values, MyLast, Count0)
            .Gallery = Gallery.Lines

            For i = 0 To Count0 - 1
                .Legend(i) = CStr(StartYear)
                StartYear += 1

                For j = 0 To ValueCount - 1
                    ' Missing keys are skipped, so their series stays empty. Int rounds down, so
                    ' 12.7 plots as 12 and -0.5 as -1.
                    If TheDictionary.TryGetValue(j, TheArrayList) Then
                        .Value(j, i) = Int(TheArrayList(i))
                        ' Counts the lines whose final-year value rounds down below 1.
                        If i = Count0 - 1 AndAlso Int(TheArrayList(i)) < 1 Then
                            Count1 += 1
                        End If
                    End If
                Next
            Next

            For j = 0 To ValueCount - 1
                .Series(j).Color = Color.DodgerBlue
            Next

            .Titles(0).Text = TheTitle

            .CloseData(COD.Values)
            .LegendBox = False
            .MarkerShape = MarkerShape.None

            MaxValue = CDec(.AxisY.Max)
            .AxisY.Max = CDbl(MaxValue) * 1.1  ' Add a little more to the Y axis scale so that the line will clear the legend.

            If MinValue > 0 Then
                MinValue = CDec(.AxisY.Min)
                .AxisY.Min = CDbl(MinValue) * 1.5
            End If

            .AxisY.LabelsFormat.Decimals = 0  ' Display values as round numbers. 
            .AxisY.LabelsFormat.Format = AxisFormat.Currency
            .AxisY.ForceZero = True
            .LineWidth = 1
            .RecalcScale()
        End With
    End Sub

    ''' <summary>
    ''' Draws a payout line over years starting at PlanPayoutStartYear. When a dictionary is passed,
    ''' 90th- and 10th-percentile lines taken from it are added. For ChartNumber 2 or 3 it also
    ''' writes one text row per year into the matching WithdrawalRulesArray.
    ''' </summary>
    Public Shared Sub DrawPayoutGraph(ByRef Chart1 As Chart, ByVal TheArrayList As ArrayList, ByVal TheTitle As String, ByVal FormDisplay As FormDisplay, Optional ByVal TheDictionary As Dictionary(Of Integer, ArrayList) = Nothing, Optional ByVal ChartNumber As Integer = 0)
        Dim i As Integer
        Dim j As Integer
        Dim ValueCount As Integer
        Dim MyLast As Integer
        Dim SelectedLinesCount As Integer
        Dim MinValue As Decimal
        Dim MaxValue As Decimal
        Dim StartYear As Integer
        Dim Temp As String
        Dim tab As String = vbTab
        Dim TheNinetyArrayList As ArrayList = Nothing
        Dim TheTenthArrayList As ArrayList = Nothing
        Dim TheArrayLists As New ArrayList
        Dim ArraySize As Integer

        ' Without a dictionary, only the main line is drawn. With one, series 0 is the 90th
        ' percentile, series 1 the 10th and series 2 the main list. Both percentile lists must
        ' have at least as many entries as TheArrayList.
        If TheDictionary Is Nothing Then
            ArraySize = 1
        Else
            TheNinetyArrayList = DecisionRules.GetArrayForPercentilePayouts(TheDictionary, 0.9D)
            TheTenthArrayList = DecisionRules.GetArrayForPercentilePayouts(TheDictionary, 0.1D)
            ArraySize = 3
        End If

        StartYear = Parameters.PlanPayoutStartYear
        MyLast = TheArrayList.Count

        ' The chosen shared array is re-created at the chart's length on every call, so earlier
        ' rows are dropped.
        If ChartNumber = 2 Then
            ReDim WithdrawalRulesArray2(MyLast - 1)
        ElseIf ChartNumber = 3 Then
            ReDim WithdrawalRulesArray3(MyLast - 1)
        End If

        With Chart1
            .ClearData(ClearDataFlag.Values)
            .SerLegBox = False
            .AxisX.ResetScale()
            .AxisY.ResetScale()
            .Grid = ChartGrid.Horz Or ChartGrid.Vert

            SelectedLinesCount = FormDisplay.CountLineCheckboxes
            .OpenData(COD.Values, ArraySize, MyLast)
            .Gallery = Gallery.Lines

            For i = 0 To MyLast - 1
                Temp = CStr(StartYear)
                ' This Temp variable was built in order to fill up the RulesArrays
                .Legend(i) = CStr(StartYear)

                StartYear += 1

                If ArraySize = 3 Then
                    .Value(0, i) = Int(TheNinetyArrayList(i))
                    .Value(1, i) = Int(TheTenthArrayList(i))
                    .Value(2, i) = Int(TheArrayList(i))
                Else
                    .Value(0, i) = Int(TheArrayList(i))
                End If

                ' Build a set of arrays with the text values to show in the rules screen

                If ArraySize = 3 Then
                    ' The text order (90th, main, 10th) differs from the series order. For
                    ' example, 51234.9, 40000.2 and 25000.7 give the year followed by 51234, 40000
                    ' and 25000, tab-separated. Without percentile data the row holds only the
                    ' year.
                    Temp = Temp + tab + CStr(Math.Truncate(TheNinetyArrayList(i))) + tab + CStr(Math.Truncate(TheArrayList(i))) + tab + CStr(Math.Truncate(TheTenthArrayList(i)))
                End If

                If ChartNumber = 2 Then
                    WithdrawalRulesArray2(i) = Temp
                ElseIf ChartNumber = 3 Then
                    WithdrawalRulesArray3(i) = Temp
                End If

            Next

            If ArraySize = 3 Then
                .Series(0).Color = Color.LimeGreen
                .Series(1).Color = Color.Red
                .Series(2).Color = Color.DodgerBlue
            Else
                .Series(0).Color = Color.DodgerBlue
            End If

            .Titles(0).Text = TheTitle

            .CloseData(COD.Values)
            .LegendBox = False
            .MarkerShape = MarkerShape.None

            MaxValue = CDec(.AxisY.Max)
            .AxisY.Max = CDbl(MaxValue) * 1.1  ' Add a little more to the Y axis scale so that the line will clear the legend.

            If MinValue > 0 Then
                MinValue = CDec(.AxisY.Min)
                .AxisY.Min = CDbl(MinValue) * 1.5
            End If

            .AxisY.LabelsFormat.Decimals = 0  ' Display values as round numbers. 
            .AxisY.LabelsFormat.Format = AxisFormat.Currency
            .AxisY.ForceZero = True
            .LineWidth = 3
            .RecalcScale()
        End With
    End Sub

    ''' <summary>
    ''' Runs DecisionRules.TestDictionary on both dictionaries. It then compares them key by key
    ''' from 0 to the graph dictionary's Count−1, first by list length and then element by element.
    ''' Both must hold every one of those keys.
    ''' </summary>
    Private Shared Sub TestDictionaries(ByVal TheGraphDictionary As Dictionary(Of Integer, ArrayList), ByVal ThePortfolioDictionary As Dictionary(Of Integer, ArrayList))
        Dim i As Integer
        Dim j As Integer
        Dim Boolean1 As Integer
        Dim ArrayList1 As New ArrayList
        Dim ArrayList2 As New ArrayList


        ' Check that the dictionary is correct


        DecisionRules.TestDictionary(TheGraphDictionary, 0, "No ID")
        DecisionRules.TestDictionary(ThePortfolioDictionary, 0, "No ID")

        ' Test the graph and portfolio dictionaries to see that they are the same.

        If TheGraphDictionary.Count <> ThePortfolioDictionary.Count Then Boolean1 = 0

        For i = 0 To TheGraphDictionary.Count - 1
            TheGraphDictionary.TryGetValue(CInt(i), ArrayList1)
            ThePortfolioDictionary.TryGetValue(CInt(i), ArrayList2)

            If ArrayList1.Count <> ArrayList2.Count Then Boolean1 = 0

            For j = 0 To ArrayList1.Count - 1
                If ArrayList1(CInt(j)) <> ArrayList2(CInt(j)) Then Boolean1 = 0
            Next
        Next

    End Sub

End Class
