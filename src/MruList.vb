''' <summary>
''' The File menu's list of recently used plan files, kept in the registry under the application's
''' name. Entry 1 is the most recent; clicking an entry raises OpenFile with its full path.
''' </summary>
Public Class MruList
    Public Event OpenFile(ByVal FileName As String)

    Private ReadOnly AppName As String
    Private ReadOnly FileMenu As ToolStripMenuItem
    Private ReadOnly MaxEntries As Integer
    Private ReadOnly FileNames As New List(Of String)
    Private ReadOnly MenuItems As New List(Of ToolStripItem)

    Public Sub New(ByVal appName As String, ByVal fileMenu As ToolStripMenuItem, ByVal maxEntries As Integer)
        Me.AppName = appName
        Me.FileMenu = fileMenu
        Me.MaxEntries = maxEntries
        For i As Integer = 1 To maxEntries
            Dim fileName As String = GetSetting(appName, "MRUList", "File" & i, "")
            If fileName.Length > 0 Then FileNames.Add(fileName)
        Next
        ShowInMenu()
    End Sub

    ''' <summary>
    ''' 1-based; an index past the list gives "".
    ''' </summary>
    Public Function GetMruFileName(ByVal index As Integer) As String
        If index < 1 OrElse index > FileNames.Count Then Return ""
        Return FileNames(index - 1)
    End Function

    ''' <summary>
    ''' Adds the file, or moves it, to the first position.
    ''' </summary>
    Public Sub Add(ByVal fileName As String)
        FileNames.RemoveAll(Function(f) String.Compare(f, fileName, True) = 0)
        FileNames.Insert(0, fileName)
        If FileNames.Count > MaxEntries Then FileNames.RemoveRange(MaxEntries, FileNames.Count - MaxEntries)
        SaveList()
    End Sub

    Public Sub Remove(ByVal fileName As String)
        FileNames.RemoveAll(Function(f) String.Compare(f, fileName, True) = 0)
        SaveList()
    End Sub

    ''' <summary>
    ''' Drops the entries whose files no longer exist, then adds the file.
    ''' </summary>
    Public Sub TestForDeletionsThenAdd(ByVal fileName As String)
        FileNames.RemoveAll(Function(f) Not File.Exists(f))
        Add(fileName)
    End Sub

    Private Sub SaveList()
        For i As Integer = 1 To MaxEntries
            SaveSetting(AppName, "MRUList", "File" & i, GetMruFileName(i))
        Next
        ShowInMenu()
    End Sub

    ''' <summary>
    ''' The entries stand, after a separator, just before the File menu's last item (Exit).
    ''' </summary>
    Private Sub ShowInMenu()
        For Each menuItem As ToolStripItem In MenuItems
            FileMenu.DropDownItems.Remove(menuItem)
        Next
        MenuItems.Clear()
        If FileNames.Count = 0 Then Exit Sub
        MenuItems.Add(New ToolStripSeparator)
        For i As Integer = 0 To FileNames.Count - 1
            Dim menuItem As New ToolStripMenuItem("&" & (i + 1) & " " & FileNames(i))
            menuItem.Tag = FileNames(i)
            AddHandler menuItem.Click, AddressOf MenuItem_Click
            MenuItems.Add(menuItem)
        Next
        Dim position As Integer = FileMenu.DropDownItems.Count - 1
        For Each menuItem As ToolStripItem In MenuItems
            FileMenu.DropDownItems.Insert(position, menuItem)
            position += 1
        Next
    End Sub

    Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent OpenFile(CStr(CType(sender, ToolStripItem).Tag))
    End Sub
End Class
