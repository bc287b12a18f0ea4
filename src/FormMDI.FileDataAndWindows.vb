' Handles the MDI parent form's help browser, its single outline child window, whole-file reading
' and writing of forecast files, the MDI layout menu commands, and single-file drag and drop.
' LoadWebBrowser sets the shared WaitingForBrowser flag and ShowWebBrowser clears it; while it is
' set, the layout commands and drag and drop do nothing. GetFileData returns a file's full text,
' which GetFileType then classifies, decoding it in place for one marker. PutFileData writes text
' back the same way. NewOutline gives the outline references to the parent's menu items and
' toolbar buttons so the child can change their state.
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports Forecaster3.ExceptionManagement
Imports System.Deployment.Application
Imports System.IO

Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form

#Region "Display Help"

    ''' <summary>
    ''' The flag is set before Navigate so that CompleteWebBrowserLoad and ShowWebBrowser know to
    ''' wait. If Navigate throws, the flag is cleared so those methods return at once and the menu
    ''' commands are no longer blocked.
    ''' </summary>
    Public Sub LoadWebBrowser(ByVal InitialURL As String)
        Try
            WaitingForBrowser = True
            WebBrowser1.Navigate(InitialURL)
        Catch ex As Exception
            WaitingForBrowser = False
        End Try
    End Sub

    ''' <summary>
    ''' Waits for the page to finish loading but leaves WaitingForBrowser set, so a later
    ''' ShowWebBrowser call still waits and shows the browser. Only an exception clears the flag
    ''' here.
    ''' </summary>
    Private Sub CompleteWebBrowserLoad()
        Dim ex As Exception
        Try
            If Not WaitingForBrowser Then Exit Sub
            ' DoEvents lets the browser keep loading on the UI thread. The loop has no time limit,
            ' so it ends only when ReadyState reaches Complete or an exception is raised.
            While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
                Application.DoEvents()
            End While
        Catch ex
            WaitingForBrowser = False
        End Try
    End Sub

    ''' <summary>
    ''' Makes the same wait as CompleteWebBrowserLoad, then clears the flag and shows the browser.
    ''' On any exception the browser is hidden and the flag is cleared, so the other commands work
    ''' again.
    ''' </summary>
    Private Sub ShowWebBrowser()
        Dim ex As Exception
        Try
            If Not WaitingForBrowser Then Exit Sub
            While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
                Application.DoEvents()
            End While
            WaitingForBrowser = False
            WebBrowser1.Show()
        Catch ex
            WebBrowser1.Hide()
            WaitingForBrowser = False
        End Try
    End Sub

#End Region


#Region "New Outline"

    ''' <summary>
    ''' Keeps one outline child in MDIChildOutline. The first call creates it and passes it the
    ''' parent's menu items, toolbar buttons and the Window menu. Later calls restore the existing
    ''' window to its saved working area instead. In both cases the tree is rebuilt and the outline
    ''' re-initialized, so the caller always gets an empty outline back.
    ''' </summary>
    Private Function NewOutline(Optional ByVal InitialWindowState As FormWindowState = FormWindowState.Normal, Optional ByVal SaveEnabled As Boolean = False) As FormOutline
        WebBrowser1.Hide()
        CloseAllCalculationDisplays(False)
        If MDIChildOutline Is Nothing Then
            ' Cleared only when a new outline instance is built; a reused outline does not reset
            ' it.
            WindowRestoreComplete = False
            MDIChildOutline = New FormOutline
            MDIChildOutline.AddWindowsMenu(WindowToolStripMenuItem)
            MDIChildOutline.MdiParent = Me
            MDIChildOutline.CloseToolStripMenuItem = CloseToolStripMenuItem
            MDIChildOutline.SaveForecastToolStripButton = SaveForecastToolStripButton
            MDIChildOutline.CalculateForecastToolStripButton = CalculateForecastToolStripButton
            MDIChildOutline.RunMonteCarloToolStripButton = RunMonteCarloToolStripButton
            MDIChildOutline.DecisionRulesToolStripButton = DecisionRulesToolStripButton
            MDIChildOutline.SaveToolStripMenuItem = SaveToolStripMenuItem
            MDIChildOutline.SaveAsToolStripMenuItem = SaveAsToolStripMenuItem
            MDIChildOutline.PrintToolStripMenuItem = PrintToolStripMenuItem
            MDIChildOutline.ExportToolStripMenuItem = ExportToolStripMenuItem
            MDIChildOutline.CalculateForecastToolStripMenuItem = CalculateForecastToolStripMenuItem
            MDIChildOutline.RunMonteCarloToolStripMenuItem = RunMonteCarloToolStripMenuItem
            MDIChildOutline.CascadeToolStripMenuItem = CascadeToolStripMenuItem
            MDIChildOutline.TileHorizontalToolStripMenuItem = TileHorizontalToolStripMenuItem
            MDIChildOutline.TileVerticalToolStripMenuItem = TileVerticalToolStripMenuItem
            MDIChildOutline.ArrangeIconsToolStripMenuItem = ArrangeIconsToolStripMenuItem
            MDIChildOutline.TheFormMDI = Me
        Else
            RestoreWindow(MDIChildOutline, MDIChildOutline.WorkingAreaValue)
        End If
        MDIChildOutline.BuildNewTreeView()
        MDIChildOutline.Initialize()
        MDIChildOutline.Show()

        ' An outline is now open, so Close is always enabled here.
        CloseToolStripMenuItem.Enabled = True
        NewOutline = MDIChildOutline

        ' With the default False, the Save controls keep whatever state they already had; this
        ' branch never disables them.
        If SaveEnabled Then
            SaveToolStripMenuItem.Enabled = True
            SaveForecastToolStripButton.Enabled = True
        End If
    End Function

#End Region

#Region "Open File"

#Region "Open File and Get Data"
    ''' <summary>
    ''' Both arguments are ByRef: theFileName returns the chosen or unquoted path, and theFileData
    ''' returns the whole file text. With an empty name the Open dialog is shown and its result is
    ''' returned; Cancel exits without touching theFileData. When a name is passed in, no dialog is
    ''' shown and the result stays DialogResult.None.
    ''' </summary>
    Public Function GetFileData(ByRef theFileName As String, ByRef theFileData As String) As System.Windows.Forms.DialogResult
        Try
            ' If no folder has been remembered yet, the dialog starts in an examples subfolder
            ' under My Documents.
            If OpenFileDialogInitialDirectory.Length = 0 Then OpenFileDialogInitialDirectory = GetSpecialFolder("MyDocuments") & "\Forecaster Examples"
            If theFileName.Length = 0 Then
                'FileName can be passed externally only from e.g. double-clicking an outline file only if this program is the default, 
                ' otherwise the 'Double-click' action should probably be to bring up the main program - which the program would do without setting FileName
                'USER selected a file to open from inside this program.
                'Show the Open dialog box
                OpenFileDialog1.InitialDirectory = OpenFileDialogInitialDirectory
                OpenFileDialog1.Title = "Forecaster - Open..."
                ' The older .for format is offered as a second filter only when
                ' Globals.Version2ProgramExists is true.
                If Globals.Version2ProgramExists Then
                    OpenFileDialog1.Filter = "Version 3 format Forecaster files (*.frc)|*.frc|Version 2 format Forecaster files (*.for)|*.for"
                Else
                    OpenFileDialog1.Filter = "Forecaster3 files (*.frc)|*.frc"
                End If
                OpenFileDialog1.FilterIndex = 1
                OpenFileDialog1.RestoreDirectory = True
                GetFileData = OpenFileDialog1.ShowDialog()

                ' Lets the form repaint where the dialog was before the file is read.
                System.Windows.Forms.Application.DoEvents()
                If GetFileData = DialogResult.Cancel Then Exit Function
                theFileName = OpenFileDialog1.FileName
            Else
                theFileName = FileNameUnquoted(theFileName)
            End If

            ' This is a case-insensitive substring test, not an extension test. For example,
            ' "plan.frc.bak" passes because ".frc" appears in it. .xml files are accepted even
            ' though the dialog never offers them. The throw is caught below and rewrapped as
            ' "Could not read file", with this message as the inner exception.
            If InStr(theFileName.ToLower(), ".frc", CompareMethod.Text) = 0 AndAlso InStr(theFileName.ToLower(), ".for", CompareMethod.Text) = 0 AndAlso InStr(theFileName.ToLower, ".xml", CompareMethod.Text) = 0 Then Throw New ForecasterException("The file: " + theFileName + " is not an allowed file type.")

            ' The file's folder becomes the next starting folder and is also saved in the VB
            ' registry settings, so it survives a restart.
            OpenFileDialogInitialDirectory = FileStuff.FilePath(theFileName)
            SaveSetting("forecaster", "OpenFile", "InitialDirectory", OpenFileDialogInitialDirectory)

            ' The outline display is cleared before the read, so it stays cleared even if the read
            ' then fails.
            If Not MDIChildOutline Is Nothing Then MDIChildOutline.ClearDisplay()
            ' FileShare.None means the open fails while another process has the file open. That
            ' failure reaches the caller as "Could not read file".
            Using theFileStream As New FileStream(theFileName, FileMode.Open, FileAccess.Read, FileShare.None)
                If theFileStream IsNot Nothing AndAlso theFileStream.CanRead Then
                    Using sr As New StreamReader(theFileStream)
                        theFileData = sr.ReadToEnd
                        If Not sr Is Nothing Then sr.Close()
                    End Using
                End If
                If Not theFileStream Is Nothing Then theFileStream.Close()
            End Using


        Catch ex As Exception
            ' Errors are rethrown only when a file name is known. With an empty name the exception
            ' is dropped, and the function returns whatever result was already set. The cursor is
            ' reset to the default before rethrowing.
            If theFileName.Length > 0 Then
                Me.Cursor = Windows.Forms.Cursors.Default
                Throw New ForecasterException("Could not read file: " & theFileName, ex)
            End If
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Looks only at the leading characters. Text starting with the four-character marker is
    ''' decoded in place through the ByRef argument and treated as XML. Text starting with
    ''' "&lt;?xml" is XML as it stands. Anything else, including an empty string, is classed as
    ''' BINARYSTREAM.
    ''' </summary>
    Friend Function GetFileType(ByRef theFileData As String) As ForecasterFileType
        If Strings.Left(theFileData, 4) = "PD94" Then
            theFileData = DecodeString(theFileData)
            Return ForecasterFileType.XMLPLAINTEXT
        ElseIf Strings.Left(theFileData, 5) = "<?xml" Then
            Return ForecasterFileType.XMLPLAINTEXT
        Else
            Return ForecasterFileType.BINARYSTREAM
        End If
    End Function
#End Region

#Region "Write File"

    ''' <summary>
    ''' FileMode.Create makes a new file or truncates an existing one, so the old contents are
    ''' replaced completely. The text goes out through StreamWriter's default UTF-8 encoding, and
    ''' any failure is wrapped with the file name.
    ''' </summary>
    Friend Sub PutFileData(ByRef theFileName As String, ByRef theFileData As String)
        Try
            Using theFileStream As New FileStream(theFileName, FileMode.Create, FileAccess.Write, FileShare.None)
                Using sw As New StreamWriter(theFileStream)
                    sw.AutoFlush = True
                    sw.Write(theFileData)
                    sw.Close()
                    theFileStream.Close()
                End Using
            End Using
        Catch ex As Exception
            Throw New ForecasterException("Could not write file: " & theFileName, ex)
        End Try
    End Sub

#End Region

#Region " Menu Items"

    ''' <summary>
    ''' All four layout handlers share one pattern. They pump messages, do nothing while the help
    ''' browser is loading, then rearrange the child windows. A ForecasterException is shown as a
    ''' warning with its inner message first; any other exception is published and shown as
    ''' critical.
    ''' </summary>
    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CascadeToolStripMenuItem.Click
        Dim message As String
        Try
            System.Windows.Forms.Application.DoEvents()
            If WaitingForBrowser Then Exit Sub
            LayoutMdi(MdiLayout.Cascade)
        Catch ex As ForecasterException
            message = ex.Message
            If Not ex.InnerException Is Nothing Then
                message = ex.InnerException.Message & vbCrLf & message
            End If
            MyMsgBox(message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub TileHorizontalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TileHorizontalToolStripMenuItem.Click
        Dim message As String
        Try
            System.Windows.Forms.Application.DoEvents()
            If WaitingForBrowser Then Exit Sub
            LayoutMdi(MdiLayout.TileHorizontal)
            ' Only the two tile commands set IgnoreDimensions on the outline; cascade and arrange
            ' icons leave it alone.
            MDIChildOutline.IgnoreDimensions = True
        Catch ex As ForecasterException
            message = ex.Message
            If Not ex.InnerException Is Nothing Then
                message = ex.InnerException.Message & vbCrLf & message
            End If
            MyMsgBox(message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub


    Private Sub TileVerticalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TileVerticalToolStripMenuItem.Click
        Dim message As String
        Try
            System.Windows.Forms.Application.DoEvents()
            If WaitingForBrowser Then Exit Sub
            LayoutMdi(MdiLayout.TileVertical)
            MDIChildOutline.IgnoreDimensions = True
        Catch ex As ForecasterException
            message = ex.Message
            If Not ex.InnerException Is Nothing Then
                message = ex.InnerException.Message & vbCrLf & message
            End If
            MyMsgBox(message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub ArrangeIconsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ArrangeIconsToolStripMenuItem.Click
        Dim message As String
        Try
            System.Windows.Forms.Application.DoEvents()
            If WaitingForBrowser Then Exit Sub
            LayoutMdi(MdiLayout.ArrangeIcons)
        Catch ex As ForecasterException
            message = ex.Message
            If Not ex.InnerException Is Nothing Then
                message = ex.InnerException.Message & vbCrLf & message
            End If
            MyMsgBox(message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

#End Region

#Region "Drag and Drop"
    ''' <summary>
    ''' Accepts only file drops. Exactly one file is passed on to OpenAndReadFile; a drop of several
    ''' files raises a ForecasterException, shown as a warning.
    ''' </summary>
    Private Sub FormMDI_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim message As String
        Try
            If WaitingForBrowser Then Exit Sub
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then

                ' Extract the data from the DataObject-Container into a string list.
                Dim FileList() As String = CType(e.Data.GetData("FileDrop"), String())
                If FileList.Length > 1 Then
                    Throw New ForecasterException("You can only drag and drop one file")
                Else
                    OpenAndReadFile(FileList(0))
                End If
            End If
        Catch ex As ForecasterException
            message = ex.Message
            If Not ex.InnerException Is Nothing Then
                message = ex.InnerException.Message & vbCrLf & message
            End If
            MyMsgBox(message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. FormMDI_DragDrop", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. FormMDI_DragDrop", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Offers the Copy effect only for file drops. While the browser is loading, the handler
    ''' returns without setting Effect at all.
    ''' </summary>
    Private Sub FormMDI_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        Dim message As String
        Try
            If WaitingForBrowser Then Exit Sub
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As ForecasterException
            message = ex.Message
            If Not ex.InnerException Is Nothing Then
                message = ex.InnerException.Message & vbCrLf & message
            End If
            MyMsgBox(message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. FormMDI_DragEnter", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. FormMDI_DragEnter", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
#End Region

#Region "Closing"
    ''' <summary>
    ''' Only resets CalculationResultsInvalid. Cancel is never set, so the form always goes ahead
    ''' and closes.
    ''' </summary>
    Private Sub FormMDI_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        CalculationResultsInvalid = False

    End Sub

#End Region

End Class
