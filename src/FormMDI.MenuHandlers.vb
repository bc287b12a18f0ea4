' Handles the main window's menu commands and a few window events for this partial form class.
' Most handlers return at once while Globals.WaitingForBrowser is set. Otherwise they open a modal
' dialog that is created, shown, closed and released in place, or they pass the request on to
' WebSite, PlanList, DisplayManager or ModuleTraceFile. Save and Save As share SaveFileData and
' the same three-level error reporting. Move and Resize store the window geometry, and a timer
' tick replaces the splash screen with the main window.
Option Strict On
Option Explicit On
Imports System.Deployment.Application
Imports Forecaster3.PlanList.FileParameters
Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves to the full path built from Globals.DataFilePath plus Globals.CurrentFileName, after
    ''' DoEvents processes pending window messages.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        Try
            Application.DoEvents()
            SaveFileData(Globals.DataFilePath & Globals.CurrentFileName)
        Catch fex As ForecasterException
            ' ForecasterException is caught before the broader types, so it gets an exclamation
            ' box and is not published; when it wraps another exception, the inner message is
            ' placed above the outer one.
            Dim msg As String = fex.Message
            If Not fex.InnerException Is Nothing Then
                msg = fex.InnerException.Message & vbNewLine & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ' Any other failure is published to ExceptionManager and shown as critical with a
            ' suffix naming the handler; the ApplicationException and Exception branches do the
            ' same work.
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        Try
            Application.DoEvents()
            ' Passes an empty path to SaveFileData instead of the current file's path; the error
            ' handling mirrors the Save handler.
            SaveFileData("")
        Catch fex As ForecasterException
            Dim msg As String = fex.Message
            If Not fex.InnerException Is Nothing Then
                msg = fex.InnerException.Message & vbNewLine & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Private Sub aboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aboutToolStripMenuItem.Click
        ' Like most handlers here, it does nothing while WaitingForBrowser is set, so no dialog
        ' opens during that state.
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        Dim Disc As New frmAbout
        ' Owner is set before ShowDialog so the dialog is owned by this window.
        Disc.Owner = Me
        Disc.ShowDialog()
        Disc.Close()
        Disc = Nothing
    End Sub
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Clears CalculationResultsInvalid before closing; this handler does not check
        ' WaitingForBrowser.
        Globals.CalculationResultsInvalid = False
        Me.Close()
    End Sub
    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        ' The flag is cleared before the WaitingForBrowser check, so it is reset even when the
        ' handler then exits early.
        Globals.CalculationResultsInvalid = False
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If
        ' Closes all calculation displays, passing False, and then the outline child; the Nothing
        ' check covers the case where no outline window is open.
        DisplayManager.CloseAllCalculationDisplays(False)
        If Not objectRoutines.MDIChildOutline Is Nothing Then
            objectRoutines.MDIChildOutline.Close()
        End If
    End Sub
    Private Sub TaxAct2001ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TaxAct2001ToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        ' Each notice dialog is shown modally, then closed and its reference released once
        ' ShowDialog returns.
        Dim msgf As New FormNotices
        msgf.LoadTaxAct2001()
        msgf.ShowDialog()
        msgf.Close()
        msgf = Nothing
    End Sub
    Private Sub TaxAct2003ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TaxAct2003ToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        Dim msgf As New FormNotices
        msgf.LoadTaxAct2003()
        msgf.ShowDialog()
        msgf.Close()
        msgf = Nothing
    End Sub
    Private Sub DisclaimerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisclaimerToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        Dim msgf As FormNotices = New FormNotices
        msgf.LoadDisclaimerMsg()
        ' A Cancel result counts as declining: the stored disclaimer status setting is overwritten
        ' with an empty value and the main window closes.
        If DialogResult.Cancel = msgf.ShowDialog Then ' clicking the Decline button
            SaveSetting("forecaster", "PlanDisclaimer", "DisclaimerStatus", "")
            Me.Close()
        End If
        msgf.Close()
        msgf = Nothing
    End Sub
    Private Sub LicenseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LicenseToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        Dim msgf As FormNotices = New FormNotices
        msgf.LoadLicenseMsg()
        ' Works the same way as the disclaimer handler, but clears the license status setting
        ' before closing the main window.
        If DialogResult.Cancel = msgf.ShowDialog Then   ' clicking the Decline button
            SaveSetting("forecaster", "PlanLicense", "LicenseStatus", "")
            Me.Close()
        End If
        msgf.Close()
        msgf = Nothing
    End Sub
    Private Sub TestVersionStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestVersionStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        WebSite.CheckForUpdates()
    End Sub
    Private Sub ScreenShotsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScreenShotsToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        WebSite.OpenScreenShotsPage()
    End Sub
    Private Sub DecisionRulesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecisionRulesToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        WebSite.OpenDecisionRulesPage()
    End Sub
    Private Sub KnowledgeBaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KnowledgeBaseToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        WebSite.OpenKnowledgeBasePage()
    End Sub
    ''' <summary>
    ''' One handler serves every help-topic item listed here. The clicked item's Tag is passed to
    ''' OpenHelpPage, so a new topic needs both a Tag and an entry in this Handles list. The sender
    ''' must be a ToolStripMenuItem, or the CType cast throws.
    ''' </summary>
    Private Sub HelpPagesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PersonsMenuItem.Click, ParameterMenuItem.Click, CostsOrWithdrawalsMenuItem.Click, ContentMenuItem.Click, NewPlanMenuItem.Click, LongTermMenuItem.Click, AnnuityMenuItem.Click, PensionMenuItem.Click, IRAsMenuItem.Click, TraceErrorMenuItem.Click, BeneficiaryMenuItem.Click, WithdrawalSequenceMenuItem.Click, WithdrawalMenuItem.Click, AccountCalcMenuItem.Click, IndexingMenuItem.Click, ParameterChangeMenuItem.Click, OverallCalcMenuItem.Click, TaxLawMenuItem.Click, TransferMenuItem.Click, DepositMenuItem.Click, UserQAMenuItem.Click, WDRMenuItem.Click, WhatIfMenuItem.Click, MonteCarlo2MenuItem.Click, MonteCarlo1MenuItem.Click, DragDropMenuItem.Click, VideoTutorialsMenuItem.Click, CostMenuItem.Click, DoubleClickMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If
        WebSite.OpenHelpPage(CStr(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag))
    End Sub
    Private Sub VersionHistoryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VersionHistoryToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        WebSite.OpenVersionHistoryPage()
    End Sub
    Private Sub FreewareHelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FreewareHelpToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        WebSite.OpenFreeWarePage()
    End Sub
    Private Sub RegistrationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegistrationToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        Dim serfile As New FormSerialNumber
        serfile.ShowDialog()
        serfile.Close()
        serfile = Nothing
    End Sub

    Private Sub AllowedFilesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllowedFilesToolStripMenuItem.Click
        If Globals.WaitingForBrowser Then
            Exit Sub
        End If

        Dim txt As String
        ' A limit of exactly 2 selects the unregistered wording; any other limit selects the
        ' freeware wording, which also reports the current count from FileNumber.
        If PlanList.FileNumberLimit = 2 Then
            txt = "Your unregistered, free version of Forecaster"
            txt = txt & " has a limit of " & PlanList.FileNumberLimit & " saved plans (see Help/Registration...)."
        Else
            txt = "You are using the freeware version of Forecaster," & _
                  " and it has a limit of " & PlanList.FileNumberLimit & " saved plans. You have " & _
                  PlanList.FileNumber() & "."
        End If
        txt = txt & vbNewLine & vbNewLine & _
                    "If you have reached that limit and you intend to save a new plan, you will have to" & _
              vbNewLine & "delete an old plan file, one that you previously saved. You may use the list below."
        ' The assembled message goes to PlanFileOptions together with this form; its text refers
        ' to a list shown below it.
        PlanList.PlanFileOptions(txt, Me)
    End Sub
    Private Sub EnableFileListSlotToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableFileListSlotToolStripMenuItem.Click
        ' Calls EnablePlanList directly, with no WaitingForBrowser check.
        PlanList.EnablePlanList()
    End Sub

    Private Sub RequestTraceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RequestTraceToolStripMenuItem.Click
        Dim traceYearDialog As New FormRequestTrace
        ' TraceYear is copied only when the dialog returns OK; any other result leaves
        ' ModuleTraceFile.TraceYear unchanged.
        If DialogResult.OK = traceYearDialog.ShowDialog Then
            ModuleTraceFile.TraceYear = traceYearDialog.Year
        End If
        traceYearDialog.Close()
        traceYearDialog = Nothing
    End Sub

    Private Sub DoubleClickInstructsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DoubleClickInstructsToolStripMenuItem.Click
        ' DoubleClickInstructsCheckStateIndeterminate mirrors the Indeterminate display. When it
        ' is set, the click forces Checked and turns the instructions on.
        If DoubleClickInstructsCheckStateIndeterminate Then
            DoubleClickInstructsCheckStateIndeterminate = False
            DoubleClickInstructsToolStripMenuItem.CheckState = Windows.Forms.CheckState.Checked
            Globals.DoubleClickInstructs = True
        Else
            ' Otherwise the Checked value seen after the click decides: Checked keeps the
            ' instructions on, and unchecked shows Indeterminate and turns them off.
            If DoubleClickInstructsToolStripMenuItem.Checked = True Then
                Globals.DoubleClickInstructs = True
            Else
                DoubleClickInstructsCheckStateIndeterminate = True
                DoubleClickInstructsToolStripMenuItem.CheckState = Windows.Forms.CheckState.Indeterminate
                Globals.DoubleClickInstructs = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Scans the direct subfolders of the ProgramFiles special folder for a folder that holds the
    ''' executable compared below. Both names are lowercased before comparison, so they match in any
    ''' letter case. Finishing the loops without a match returns the Boolean default, False.
    ''' </summary>
    Private Function IsForecasterVersion2Here() As Boolean
        Dim progpath As String = GetSpecialFolder("ProgramFiles")
        If Not IO.Directory.Exists(progpath) Then Return False ' no Program Files folder outside Windows
        Dim dirinfo As New IO.DirectoryInfo(progpath)
        Dim subdirs() As IO.DirectoryInfo = dirinfo.GetDirectories()
        For Each sdir As IO.DirectoryInfo In subdirs
            If sdir.Name.ToLower = "forecaster" Then
                Dim files() As IO.FileInfo = sdir.GetFiles()
                For Each f As IO.FileInfo In files
                    If f.Name.ToLower = "forecaster.exe" Then
                        Return True
                    End If
                Next
            End If
        Next
    End Function
    Private Sub ViewErrorLogToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewErrorLogToolStripMenuItem.Click
        DisplayErrorLog()
    End Sub
    ''' <summary>
    ''' Replaces FormErrorNotice with a new FormNotices marked non-modal before LoadErrorLogFile
    ''' runs; any failure is published and shown with the "1. OpenErrorLog." tag.
    ''' </summary>
    Public Sub DisplayErrorLog()
        Try
            FormErrorNotice = New FormNotices
            FormErrorNotice.IsNotModal = True
            FormErrorNotice.LoadErrorLogFile()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "1. OpenErrorLog.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Private Sub ViewTraceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewTraceToolStripMenuItem.Click
        Try
            ' Process.Start opens the trace file with its associated program; if that throws,
            ' ViewTrace2ndTry opens the file in Notepad instead.
            System.Diagnostics.Process.Start(ModuleTraceFile.TraceFile)
        Catch ex As Exception
            ViewTrace2ndTry()
        End Try
    End Sub
    Private Sub ViewTrace2ndTry()
        Try
            Dim sysdir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
            ' The trace path is wrapped in double quotes so that a path containing spaces reaches
            ' Notepad as a single argument; the executable is taken from the system folder.
            Shell(sysdir & "\notepad.exe """ & ModuleTraceFile.TraceFile & """", AppWinStyle.NormalFocus)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "1. ViewTraceToolStripMenuItem_Click.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Public Sub EnableViewTraceToolStripMenuItem()
        ' Finds the item by name in the Tools drop-down; the key must match the item's Name,
        ' otherwise Item returns Nothing and setting Enabled throws.
        Me.ToolsToolStripMenuItem.DropDownItems.Item("ViewTraceToolStripMenuItem").Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is disabled first so the splash hand-off runs once. The splash is closed
        ' before this window is shown and activated, then it is disposed and its global reference
        ' cleared, and only after that is SplashActive reset.
        Timer1.Enabled = False
        Globals.frmSplash.Close()
        Me.Show()
        Me.Activate()
        Globals.frmSplash.Dispose()
        Globals.frmSplash = Nothing
        Application.DoEvents()
        SplashActive = False
    End Sub

    Private Sub FormMDI_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        ' Only a Normal window stores its position; when minimized or maximized, only the window
        ' state is saved.
        If Me.WindowState = FormWindowState.Normal Then
            SaveWindowPosition(Me)
        Else
            SaveWindowState(Me)
        End If
    End Sub
    Private Sub FormMDI_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize follows the same rule as Move, so either event keeps the stored position or state
        ' current.
        If Me.WindowState = FormWindowState.Normal Then
            SaveWindowPosition(Me)
        Else
            SaveWindowState(Me)
        End If
    End Sub
    Private Sub TestToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestToolStripMenuItem.Click
        Dim reg As String
        reg = GetSetting("forecaster", "PlanRegistration", "RegistrationCode", "")
    End Sub
End Class
