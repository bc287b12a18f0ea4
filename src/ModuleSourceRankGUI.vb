' Builds and runs a Windows Forms panel for viewing and editing yearly source rankings, which
' order shortfall payouts. ShowYearlySourceRankArrayListsGrid places a grid, a Default/Assigned
' radio pair and New/Edit/Delete controls on the caller's panel. StatusDefault or StatusAssigned
' then fills the grid from one of two module dictionaries; each is keyed by year and holds an
' ArrayList of SourceRank objects. The button handlers change the assigned dictionary, call
' BuildSourceRankAssignedArrayList and rebuild the grid, acting on the year that the selection
' handler stores in SelectedRowYear. ShowOneSourceRankArrayListGrid shows a single year's list in
' its own bound grid, and BackupAndRestoreAssignedRankings copies the assigned dictionary to and
' from TempSourceRankAssignedDictionary.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Deployment.Application
Imports System.Text.StringBuilder
Module ModuleSourceRankGUI
    ''' <summary>
    ''' The edit dialog that ShowEditForm opens; it is set back to Nothing once the dialog has been
    ''' closed and disposed.
    ''' </summary>
    Private EditForm As FormSourceRankEdit = Nothing
    ''' <summary>
    ''' The panel passed to ShowYearlySourceRankArrayListsGrid, kept so that CloseButton_Click can
    ''' empty it later.
    ''' </summary>
    Private MyPanel As Panel
    Private WithEvents DataGridView1 As DataGridView
    Private WithEvents EditButton As Button
    Private WithEvents DeleteButton As Button
    Private WithEvents NewButton As Button
    Private WithEvents CloseButton As Button
    Private WithEvents OptionDefault As RadioButton
    Private WithEvents OptionAssigned As RadioButton
    Private SelectedRankingGroupBox As GroupBox
    Private YearLabel As Label
    Private YearText As TextBox
    Private GridLabel As Label
    ''' <summary>
    ''' Stays False while BuildSourceRankGridDisplay rebuilds the grid, so SelectionChanged events
    ''' raised by adding rows are ignored until the rebuild is done.
    ''' </summary>
    Private SourceRankGridDisplayReady As Boolean = False
    ''' <summary>
    ''' Year of the selected grid row, read from its first cell, or -1 when no row is selected; Edit
    ''' and Delete use it as the dictionary key.
    ''' </summary>
    Private SelectedRowYear As Integer
    Const SwitchText1 As String = "Default Ranks"
    Const SwitchText2 As String = "Assigned Ranks"
    ''' <summary>
    ''' Holds the snapshot of SourceRankAssignedDictionary that BackupAndRestoreAssignedRankings
    ''' takes and later puts back.
    ''' </summary>
    Public TempSourceRankAssignedDictionary As New Dictionary(Of Integer, ArrayList)
    ''' <summary>
    ''' Each year maps to that year's SourceRank list; the grid draws one row per year, with assets
    ''' ordered by rank across the columns.
    ''' </summary>
    Public SourceRankDefaultDictionary As New Dictionary(Of Integer, ArrayList)
    Public SourceRankAssignedDictionary As New Dictionary(Of Integer, ArrayList)
    Public SourceRankDefaultKeyColl As Dictionary(Of Integer, ArrayList).KeyCollection
    Public SourceRankAssignedKeyColl As Dictionary(Of Integer, ArrayList).KeyCollection
    Public SourceRankDefaultYearsArrayList As ArrayList
    Public SourceRankAssignedYearsArrayList As ArrayList
    Const DefaultText As String = "You Are Using The Default Source Rankings For Shortfall Payout Sequencing." + vbCrLf + _
              "These ranks are determined by the effective ROI of each asset." + vbCrLf + _
              "Ranks are effective starting with the year shown until the next higher year with new rankings."
    Const AssignedText As String = "You Are Using The Assigned Source Rankings For Shortfall Payout Sequencing." & vbCrLf & _
        "These ranks are assigned by you for the years when you want them effective." & vbCrLf & _
        "Ranks are effective starting with the year shown until the next higher year with new rankings."
    ''' <summary>
    ''' Set just before each ArrayList.Sort call in this module and returned to NOTARGET straight
    ''' after, so a target is in effect only during that sort.
    ''' </summary>
    Public RankSortTarget As Constants.SortTarget
    ''' <summary>
    ''' Binds one year's SourceRank list to a new grid on the panel and returns that grid. The
    ''' DefaultRank, Rank and AssetTitle columns come from the bound items, so each item needs those
    ''' members or the Columns lookups fail.
    ''' </summary>
    Public Function ShowOneSourceRankArrayListGrid(ByVal PanelSourceRank As Panel, ByVal ShortFallArrayList As ArrayList, ByVal UseSimpleDefaultRankingDisplay As Boolean) As DataGridView
        Dim ShortfallDataGridView As New DataGridView
        Dim ShortfallBindingSource As New BindingSource
        With PanelSourceRank
            .AutoScroll = False
            .Controls.Add(ShortfallDataGridView)
        End With
        ShortfallBindingSource.DataSource = ShortFallArrayList
        ' The shared styling is applied before binding; the branch below then overrides its
        ' ReadOnly setting and its layout.
        ModuleSourceRankGUI.InitializeDataGridView(ShortfallDataGridView)
        With ShortfallDataGridView
            .DataSource = ShortfallBindingSource
            ' Sequence Columns in display
            .Columns("DefaultRank").DisplayIndex = 0
            .Columns("Rank").DisplayIndex = 1
            .Columns("AssetTitle").DisplayIndex = 2
            .Columns("DefaultRank").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("DefaultRank").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Rank").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Rank").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Rank").DefaultCellStyle.Format = "f1"
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.CellSelect
            ' The simple display is a read-only default-rank view centred on the panel. For a
            ' panel 600 wide, the grid is 300 wide with its left edge at 150, and it leaves 50
            ' pixels free at the bottom.
            If UseSimpleDefaultRankingDisplay Then
                .Dock = DockStyle.None
                .Top = 0
                .Width = CInt(PanelSourceRank.Width / 2.0#)
                .Left = CInt(PanelSourceRank.Width / 4.0#)
                .Height = PanelSourceRank.Height - 50
                .Columns("Rank").Visible = False
                Dim MySizeF As SizeF = ModuleDataSubRoutines.GetTextMetricsSizeF(ShortfallDataGridView, " DefaultRank ")
                .Columns("DefaultRank").Width = CInt(1.3 * MySizeF.Width)
                ' AssetTitle takes the width left after the rank column, less 5 pixels, so both
                ' columns fit inside the grid.
                .Columns("AssetTitle").Width = CInt(.Width - 1.3 * MySizeF.Width - 5)
                .ReadOnly = True
            Else
                ' In the editable branch only the Rank column can change; EditOnEnter starts
                ' editing as soon as a cell gets focus.
                .Dock = DockStyle.Fill
                .ReadOnly = False
                .Columns("DefaultRank").Visible = False
                Dim MySizeF As SizeF = ModuleDataSubRoutines.GetTextMetricsSizeF(ShortfallDataGridView, "   Rank   ")
                .Columns("Rank").Width = CInt(1.3 * MySizeF.Width)
                .Columns("AssetTitle").Width = CInt(.Width - 1.3 * MySizeF.Width - 5)
                .Columns("AssetTitle").ReadOnly = True
                .EditMode = DataGridViewEditMode.EditOnEnter
            End If
            .Refresh()
        End With
        Return ShortfallDataGridView
    End Function
    ''' <summary>
    ''' Lays out every control of the yearly ranking view with positions scaled to the panel. For a
    ''' 900 by 600 panel, the left margin is 30, the buttons are 100 wide with 15-pixel gaps, and
    ''' the button top is 546. The routine must run before the button, selection and status
    ''' handlers, because they use the controls it creates.
    ''' </summary>
    Public Sub ShowYearlySourceRankArrayListsGrid(ByVal PanelSourceRankGrid As Panel)
        Dim ButtonGridWidth As Integer = CInt(PanelSourceRankGrid.Width / 30.0#)
        Dim ButtonTop As Integer = PanelSourceRankGrid.Height - 54
        Dim ButtonWidth As Integer = CInt(PanelSourceRankGrid.Width / 9.0#)
        Dim ButtonSpace As Integer = CInt(PanelSourceRankGrid.Width / 60.0#)
        Dim ButtonLeft As Integer
        Dim GridLabelX, GridLabelY As Integer
        ' Despite its name, GridLabelX is a vertical position: 60 pixels above the panel's bottom
        ' edge, which is 540 for a 600-high panel.
        GridLabelX = PanelSourceRankGrid.Height - 60
        DataGridView1 = New DataGridView
        EditButton = New Button
        DeleteButton = New Button
        NewButton = New Button
        CloseButton = New Button
        OptionDefault = New RadioButton
        OptionAssigned = New RadioButton
        SelectedRankingGroupBox = New GroupBox
        YearLabel = New Label
        YearText = New TextBox
        GridLabel = New Label
        MyPanel = PanelSourceRankGrid
        PanelSourceRankGrid.BorderStyle = BorderStyle.FixedSingle
        With PanelSourceRankGrid
            .Controls.Add(SelectedRankingGroupBox)
        End With
        Dim MySizeF As SizeF
        With SelectedRankingGroupBox
            .Text = "Select Ranking"
            MySizeF = ModuleDataSubRoutines.GetTextMetricsSizeF(SelectedRankingGroupBox, .Text)
            .Width = CInt(1.4 * MySizeF.Width)
            .Top = CInt(GridLabelX - 0.5 * MySizeF.Height)
            .Height = CInt(49 + 0.7 * MySizeF.Height)
            .Left = ButtonGridWidth
            ' The first button starts three gaps to the right of the group box.
            ButtonLeft = ButtonGridWidth + .Width + 3 * ButtonSpace
            ' GridLabelY is the bottom edge of the explanatory label, a little above the group
            ' box.
            GridLabelY = CInt(GridLabelX - 0.8 * MySizeF.Height)
        End With
        With PanelSourceRankGrid
            .Controls.Add(GridLabel)
        End With
        With GridLabel
            ' The height is measured on a sample string, and the label is made about 3.4 lines
            ' tall to hold the three-line explanatory text.
            MySizeF = ModuleDataSubRoutines.GetTextMetricsSizeF(GridLabel, "Sample text for height measurement")
            .Text = ModuleSourceRankGUI.DefaultText
            .Width = PanelSourceRankGrid.ClientSize.Width
            .Height = CInt(3.4 * MySizeF.Height)
            .Top = GridLabelY - .Height
            .BorderStyle = BorderStyle.FixedSingle
        End With
        With PanelSourceRankGrid
            .Controls.Add(DataGridView1)
        End With
        With DataGridView1
            .Dock = DockStyle.Top
            ' The grid, docked to the top, fills the height above the explanatory label.
            .Height = GridLabelY - GridLabel.Height
        End With
        With SelectedRankingGroupBox
            .Controls.Add(OptionDefault)
        End With
        With OptionDefault
            .Top = 15
            .Left = 15
            .Text = "Default"
            MySizeF = ModuleDataSubRoutines.GetTextMetricsSizeF(SelectedRankingGroupBox, .Text)
            .Width = 2.0 * MySizeF.Width
            .Checked = False
        End With
        With SelectedRankingGroupBox
            .Controls.Add(OptionAssigned)
        End With
        With OptionAssigned
            .Top = 34
            .Left = 15
            .Text = "Assigned"
            MySizeF = ModuleDataSubRoutines.GetTextMetricsSizeF(SelectedRankingGroupBox, .Text)
            .Width = 1.8 * MySizeF.Width
            .Checked = False
        End With
        With PanelSourceRankGrid
            .Controls.Add(EditButton)
        End With
        With EditButton
            .Top = ButtonTop
            .Height = 35
            .Width = ButtonWidth
            .Left = ButtonLeft
            .Text = "Edit"
        End With
        With PanelSourceRankGrid
            .Controls.Add(DeleteButton)
        End With
        With DeleteButton
            .Top = ButtonTop
            .Height = 35
            .Width = ButtonWidth
            .Left = ButtonLeft + ButtonWidth + ButtonSpace
            .Text = "Delete"
        End With
        With PanelSourceRankGrid
            .Controls.Add(NewButton)
        End With
        With NewButton
            .Top = ButtonTop
            .Height = 35
            .Width = ButtonWidth
            ' Each button sits one button width plus one gap to the right of the previous one.
            .Left = ButtonLeft + ButtonWidth + ButtonSpace + ButtonWidth + ButtonSpace
            .Text = "New"
        End With
        PanelSourceRankGrid.Controls.Add(YearLabel)
        With YearLabel
            .Top = ButtonTop - 3
            .Height = 14
            .Width = CInt(PanelSourceRankGrid.Width / 8.0#)
            ' The year label and text box sit in the slot after the third button.
            .Left = ButtonLeft + ButtonWidth + ButtonSpace + ButtonWidth + ButtonSpace + ButtonWidth + ButtonSpace
            .Text = "New Year:"
        End With
        PanelSourceRankGrid.Controls.Add(YearText)
        With YearText
            .Top = ButtonTop + 13
            .Height = 10
            .Width = ButtonWidth - 5
            .Left = YearLabel.Left + 3
        End With
        ' The stored parameter decides which mode opens first. Setting Checked in code does not
        ' raise the Click handlers, so the matching status routine is called directly; this builds
        ' the grid and records the mode.
        If objectRoutines.ParametersCollection.Item(1).PendingSpecifiedPayoutSequence Then
            OptionAssigned.Checked = True
            ModuleSourceRankGUI.StatusAssigned()
        Else
            OptionDefault.Checked = True
            ModuleSourceRankGUI.StatusDefault()
        End If
    End Sub
    ''' <summary>
    ''' When Backup is True, the assigned dictionary is copied into the temp dictionary; when False,
    ''' the copy runs the other way. Only the key-to-list mapping is copied, so both dictionaries
    ''' then refer to the same ArrayList objects.
    ''' </summary>
    Public Sub BackupAndRestoreAssignedRankings(ByVal Backup As Boolean)
        Dim FromDictionary As Dictionary(Of Integer, ArrayList)
        Dim ToDictionary As Dictionary(Of Integer, ArrayList)
        If Backup Then
            ToDictionary = TempSourceRankAssignedDictionary
            FromDictionary = SourceRankAssignedDictionary
        Else
            ToDictionary = SourceRankAssignedDictionary
            FromDictionary = TempSourceRankAssignedDictionary
        End If
        ' The target is cleared first, so years missing from the source do not survive the copy.
        ToDictionary.Clear()
        For Each KeyValuePair As KeyValuePair(Of Integer, ArrayList) In FromDictionary
            ToDictionary.Add(KeyValuePair.Key, KeyValuePair.Value)
        Next
        ' Rebuilds the derived assigned-year data so that it matches the dictionary just copied.
        ModuleSourceRankRoutines.BuildSourceRankAssignedArrayList()
    End Sub
    ''' <summary>
    ''' Makes the starting list for a new year by copying the SourceRank entries of an earlier
    ''' assigned year into fresh objects. Editing the new list therefore leaves the year it was
    ''' copied from unchanged.
    ''' </summary>
    Private Function CreateNewRowArrayList(ByVal RankYear As Integer) As ArrayList
        Dim PreviousYear As Integer = 0 ' Default if no previous year to be copied from
        Dim YearIndexLast As Integer = SourceRankAssignedYearsArrayList.Count - 1
        ' Goes through the years in list order, and the last one below RankYear wins. With years
        ' 2020, 2025 and 2030 and RankYear 2027, PreviousYear ends as 2025.
        For YearIndex As Integer = 0 To YearIndexLast
            If RankYear > SourceRankAssignedYearsArrayList(YearIndex) Then
                PreviousYear = CInt(SourceRankAssignedYearsArrayList(YearIndex))
            End If
        Next
        ' If no year is below RankYear, PreviousYear stays 0; the lookup then needs key 0 to
        ' exist, or it throws, and the caller reports the exception.
        Dim SourceArrayList As ArrayList = SourceRankAssignedDictionary(PreviousYear)
        Dim NewRowArrayList As New ArrayList
        For Each SourceRank1 As SourceRank In SourceArrayList
            Dim NewSourceRank As New SourceRank
            With NewSourceRank
                .Year = RankYear
                .Asset = SourceRank1.Asset
                .AssetTitle = SourceRank1.AssetTitle
                .DefaultRank = SourceRank1.DefaultRank
                .AssignedRank = SourceRank1.AssignedRank
                .PendingRank = SourceRank1.PendingRank
                .Rank = SourceRank1.Rank
            End With
            NewRowArrayList.Add(NewSourceRank)
        Next
        Return NewRowArrayList
    End Function
    ''' <summary>
    ''' Clears and refills the grid with one row per year from the default or the assigned
    ''' dictionary, in ascending year order.
    ''' </summary>
    Private Sub BuildSourceRankGridDisplay(ByVal DataGridView1 As DataGridView, ByVal ShowDefaultRanks As Boolean)
        Dim MyList As New ArrayList
        SourceRankGridDisplayReady = False
        InitializeDataGridView(DataGridView1)
        Dim SourceRankDictionary As Dictionary(Of Integer, ArrayList)
        If ShowDefaultRanks Then
            SourceRankDictionary = SourceRankDefaultDictionary
        Else
            SourceRankDictionary = SourceRankAssignedDictionary
        End If
        Dim RankYears As Dictionary(Of Integer, ArrayList).KeyCollection = SourceRankDictionary.Keys
        ' The keys are copied and sorted so the first and last years bound the loop below. An
        ' empty dictionary makes MyList(0) throw.
        For Each year As Integer In RankYears
            MyList.Add(year)
        Next
        MyList.Sort()
        Dim YearStart As Integer = CInt(MyList(0))
        Dim YearEnd As Integer = CInt(MyList(MyList.Count - 1))
        With DataGridView1
            .ColumnCount = 0   ' Needed to reset grid before rebuilding with less columns
            ' otherwise old columns not matching the current number of Dictionary rows being erased
            ' are shown, thus causing Dictionary and Grid to be out of sync which causes an exception
            ' to be thrown. Then people get upset.
            For year As Integer = YearStart To YearEnd
                If SourceRankDictionary.ContainsKey(year) Then
                    Dim MyRankArrayList As ArrayList = SourceRankDictionary.Item(year)
                    AddGridRow(DataGridView1, year, MyRankArrayList, ShowDefaultRanks)
                End If
            Next
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Column 0 holds the year; the selection handler reads it back from cell 0.
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersWidth = 30
            .RowHeadersDefaultCellStyle.SelectionForeColor = Color.Firebrick
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.BurlyWood
            .RowHeadersDefaultCellStyle.ForeColor = Color.White
            .RowHeadersDefaultCellStyle.BackColor = Color.White
        End With
        SourceRankGridDisplayReady = True
    End Sub
    ''' <summary>
    ''' Adds one row: the year, followed by the asset titles in rank order. The columns are created
    ''' only when the grid has none, so their number comes from the first year's list.
    ''' </summary>
    Private Sub AddGridRow(ByVal DataGridView1 As DataGridView, ByVal ArrayYear As Integer, ByVal RowArrayList As ArrayList, ByVal ShowDefaultRanks As Boolean)
        Dim ColumnWidth As Integer
        With DataGridView1
            Dim ColumnText As String
            Dim RowWork() As String
            Dim MySizeF As SizeF
            Dim i As Integer
            ' Every rank column gets the same width, 1.3 times the measured width of a two-digit
            ' sample header.
            MySizeF = GetTextMetricsSizeF(SelectedRankingGroupBox, "Assigned Rank = 99")
            If .ColumnCount = 0 Then
                ' Count + 1 columns: "Year" at index 0, then one per rank. Three assets give
                ' columns 0 to 3, named by their index.
                For i = 0 To RowArrayList.Count
                    If i > 0 Then
                        If ShowDefaultRanks Then
                            ColumnText = "Default Rank = " + i.ToString.Trim
                            ColumnWidth = CInt(1.3 * MySizeF.Width)
                        Else
                            ColumnText = "Assigned Rank = " + i.ToString.Trim
                            ColumnWidth = CInt(1.3 * MySizeF.Width)
                        End If
                    Else
                        ColumnText = "Year"
                        ColumnWidth = 50
                    End If
                    .Columns.Add(i.ToString, ColumnText)
                    .Columns(i.ToString).Width = ColumnWidth
                Next
            End If
            ' The sort target depends on which radio button is checked, not on ShowDefaultRanks;
            ' the list itself is sorted in place. Row headers show only in assigned mode.
            If OptionDefault.Checked Then
                RankSortTarget = Constants.SortTarget.DEFAULTSHORTFALLRANK
                RowArrayList.Sort()
                RankSortTarget = Constants.SortTarget.NOTARGET
                .RowHeadersVisible = False
            Else
                RankSortTarget = Constants.SortTarget.ASSIGNEDSHORTFALLRANK
                RowArrayList.Sort()
                RankSortTarget = Constants.SortTarget.NOTARGET
                .RowHeadersVisible = True
            End If
            ' The upper bound is Count + 1, so three assets give slots 0 to 4; slot 0 holds the
            ' year, slots 1 to 3 hold the titles, and the last slot stays empty.
            ReDim RowWork(RowArrayList.Count + 1) ' One for year and one for zero index
            RowWork(0) = ArrayYear.ToString
            For i2 As Integer = 0 To RowArrayList.Count - 1
                RowWork(i2 + 1) = DirectCast(RowArrayList.Item(i2), SourceRank).AssetTitle.ToString
            Next
            .Rows.Add(RowWork)
            DataGridView1.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders)
        End With
    End Sub
    ''' <summary>
    ''' Opens the edit dialog on the given list, which the dialog edits in place, and then either
    ''' commits or undoes the Rank changes. Any exception is reported and returned as Abort.
    ''' </summary>
    Private Function ShowEditForm(ByVal YearText As String, ByRef MyArrayList As ArrayList) As DialogResult
        Try
            EditForm = New FormSourceRankEdit
            EditForm.Text = "Edit Assigned Ranking For Year " + YearText
            EditForm.SourceRankArrayList = MyArrayList
            Dim Result As DialogResult = EditForm.ShowDialog
            ' On OK, PendingRank is saved before the sort. After the sort under the assigned
            ' target, each entry is renumbered by its position, so ranks always end up as 1 to n
            ' with no gaps or fractions; a list of four gets 1, 2, 3 and 4.
            If Result = DialogResult.OK Then
                For Each SourceRank1 As SourceRank In MyArrayList
                    SourceRank1.PendingRank = SourceRank1.Rank
                Next
                RankSortTarget = Constants.SortTarget.ASSIGNEDSHORTFALLRANK
                MyArrayList.Sort()
                RankSortTarget = Constants.SortTarget.NOTARGET
                For RankIndex As Integer = 0 To MyArrayList.Count - 1
                    ' Item returns Object, so these members are reached by late binding.
                    MyArrayList.Item(RankIndex).PendingRank = RankIndex + 1
                    MyArrayList.Item(RankIndex).Rank = RankIndex + 1
                Next
            Else
                ' On any result other than OK, each Rank is restored from PendingRank, which
                ' undoes the dialog's edits.
                For Each SourceRank1 As SourceRank In MyArrayList
                    SourceRank1.Rank = SourceRank1.PendingRank
                Next
            End If
            EditForm.Close()
            EditForm.Dispose()
            EditForm = Nothing
            Return Result
        Catch ex As Exception
            ModuleMsgBox.MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Return DialogResult.Abort
        End Try
    End Function
    ''' <summary>
    ''' Shared grid styling: read-only, a single full-row selection, no rows added or deleted by the
    ''' user, wrapped text and auto-sized rows. Callers may override these settings afterwards.
    ''' </summary>
    Public Sub InitializeDataGridView(ByRef DGV As DataGridView)
        With DGV
            .BackgroundColor = Color.LightGray
            .BorderStyle = BorderStyle.Fixed3D
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = True
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            .AllowUserToResizeRows = False
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .DefaultCellStyle.SelectionBackColor = Color.White
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.Empty
            .RowsDefaultCellStyle.BackColor = Color.White
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.DarkGray
            .ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
            .RowHeadersDefaultCellStyle.BackColor = Color.Black
        End With
    End Sub
    ''' <summary>
    ''' Adds an assigned ranking for the year typed in YearText, starting from a copy of the nearest
    ''' earlier assigned year. Any exception, including a non-numeric year, ends in the same
    ''' invalid-year message.
    ''' </summary>
    Private Sub NewButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewButton.Click
        Dim MyArrayList As ArrayList
        Dim Year As Integer
        Try
            Year = CInt(YearText.Text)
            ' A year that is already assigned is refused, because Dictionary.Add would throw on a
            ' duplicate key.
            If SourceRankAssignedDictionary.ContainsKey(Year) Then
                ModuleMsgBox.MyMsgBox("This year already has assigned rankings", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                Exit Sub
            End If
            MyArrayList = CreateNewRowArrayList(Year)
            Dim Result As DialogResult = ShowEditForm(YearText.Text, MyArrayList)
            ' The new year enters the dictionary only when the dialog returns OK; a cancelled list
            ' is discarded.
            If Result = Windows.Forms.DialogResult.OK Then
                SourceRankAssignedDictionary.Add(Year, MyArrayList)
                ModuleSourceRankRoutines.BuildSourceRankAssignedArrayList()
                BuildSourceRankGridDisplay(DataGridView1, False)
            End If
            DataGridView1.ClearSelection()
        Catch ex As Exception
            ModuleMsgBox.MyMsgBox("Not a valid year", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the assigned ranking for SelectedRowYear after the user confirms. Because the rows
    ''' are in ascending year order, row 0 is the earliest year, and that year is refilled from the
    ''' default rankings.
    ''' </summary>
    Private Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        Try
            Dim Message As String = ""
            ' SelectedRows(0) throws when no row is selected; the handler below catches it.
            Dim FirstYearInGrid As Boolean = DataGridView1.SelectedRows(0).Index = 0
            If FirstYearInGrid Then
                Message = "Year " + SelectedRowYear.ToString + " is the first calculation year."
                Message += vbCrLf + "If you delete the year " + SelectedRowYear.ToString + " assigned source rankings, they will be replaced by the default rankings for the same year."
                Message += vbCrLf + "This is necessary in order to provide assigned source rankings for the first calculation year."
                Message += vbCrLf
            End If
            Message += "Delete year " + SelectedRowYear.ToString + " assigned source ranking?"
            If ModuleMsgBox.MyMsgBox(Message, _
                                     MsgBoxStyle.Question, _
                                     "Delete Source Ranking", MessageBoxButtons.OKCancel) = MsgBoxResult.Ok Then
                SourceRankAssignedDictionary.Remove(SelectedRowYear)
                If FirstYearInGrid Then
                    ' The default dictionary's own list object is reset to default ranks and
                    ' placed under the same key in the assigned dictionary, so both dictionaries
                    ' then share it.
                    Dim MyArrayList As ArrayList = SourceRankDefaultDictionary.Item(SelectedRowYear)
                    For Each SourceRank1 As SourceRank In MyArrayList
                        SourceRank1.AssignedRank = SourceRank1.DefaultRank
                        SourceRank1.PendingRank = SourceRank1.DefaultRank
                        SourceRank1.Rank = SourceRank1.DefaultRank
                    Next
                    SourceRankAssignedDictionary.Add(SelectedRowYear, MyArrayList)
                End If
                ModuleSourceRankRoutines.BuildSourceRankAssignedArrayList()
                BuildSourceRankGridDisplay(DataGridView1, False)
            End If
            DataGridView1.ClearSelection()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ModuleMsgBox.MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. SourceRank DeleteButton", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Edits the selected year's list in place through ShowEditForm. The grid is rebuilt whatever
    ''' the result, since a cancel restores the ranks anyway.
    ''' </summary>
    Private Sub EditButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditButton.Click
        Try
            ShowEditForm(SelectedRowYear.ToString, SourceRankAssignedDictionary.Item(SelectedRowYear))
            BuildSourceRankGridDisplay(DataGridView1, False)
            DataGridView1.ClearSelection()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ModuleMsgBox.MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. SourceRank EditButton", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' Removes every control from the panel, including the grid and all buttons.
        MyPanel.Controls.Clear()
    End Sub
    Private Sub OptionDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionDefault.Click
        SetStatus()
    End Sub
    Private Sub OptionAssigned_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionAssigned.Click
        SetStatus()
    End Sub
    ''' <summary>
    ''' Runs after a user click has updated Checked, so the radio state already shows the chosen
    ''' mode.
    ''' </summary>
    Private Sub SetStatus()
        If OptionDefault.Checked Then
            StatusDefault()
        Else
            StatusAssigned()
        End If
    End Sub
    ''' <summary>
    ''' Shows the editing controls, but Delete and Edit stay disabled until a row is selected.
    ''' Clearing the selection after the rebuild leaves no row preselected. The chosen mode is saved
    ''' to the pending parameter.
    ''' </summary>
    Private Sub StatusAssigned()
        NewButton.Visible = True
        DeleteButton.Visible = True
        EditButton.Visible = True
        YearLabel.Visible = True
        YearText.Visible = True
        NewButton.Enabled = True
        DeleteButton.Enabled = False
        EditButton.Enabled = False
        YearLabel.Enabled = True
        YearText.Enabled = True
        GridLabel.Text = AssignedText
        BuildSourceRankGridDisplay(DataGridView1, False)
        DataGridView1.ClearSelection()
        objectRoutines.ParametersCollection.Item(1).PendingSpecifiedPayoutSequence = True
    End Sub
    ''' <summary>
    ''' Hides the editing controls; because DeleteButton is hidden, SelectionChanged then exits
    ''' early, and selecting a default row does nothing.
    ''' </summary>
    Private Sub StatusDefault()
        NewButton.Visible = False
        DeleteButton.Visible = False
        EditButton.Visible = False
        YearLabel.Visible = False
        YearText.Visible = False
        GridLabel.Text = ModuleSourceRankGUI.DefaultText
        BuildSourceRankGridDisplay(DataGridView1, True)
        objectRoutines.ParametersCollection.Item(1).PendingSpecifiedPayoutSequence = False
    End Sub
    ''' <summary>
    ''' Keeps Edit and Delete enabled only while a row is selected, and stores that row's year in
    ''' SelectedRowYear. It does nothing during a grid rebuild or in default mode.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        If Not SourceRankGridDisplayReady Then Exit Sub
        If Not DeleteButton.Visible Then Exit Sub
        With DirectCast(sender, DataGridView)
            If .SelectedRows.Count = 0 Then
                DeleteButton.Enabled = False
                EditButton.Enabled = False
                SelectedRowYear = -1
            Else
                DeleteButton.Enabled = True
                EditButton.Enabled = True
                Dim RowYear As String = .SelectedRows(0).Cells(0).Value.ToString
                SelectedRowYear = CInt(RowYear)
            End If
        End With
    End Sub
End Module
