' Writes a year-filtered diagnostic trace file and an error log, and saves and restores form
' bounds and window state through the Visual Basic application settings store. InitializeTrace
' opens the trace writer and clears TraceOff. Trace and TraceDR then filter each line by run mode,
' year and decision-rule simulation and trial before passing it to TraceWrite. CloseTrace closes
' the writer and resets TraceYear. The error log opens lazily on the first WriteErrorLog and is
' deleted on close if no message was written. RestoreWindow clamps saved bounds to the working
' area and clears WindowRestoreComplete while it runs, so the save methods do nothing until the
' restore finishes.
Imports System.IO

#Region "Module"
Module ModuleTraceFile

    ''' <summary>
    ''' TraceDR treats -1 in TraceDRSimulation or TraceDRTrial as a wildcard that matches any
    ''' simulation or trial count.
    ''' </summary>
    Public TraceDRSimulation As Integer = 0
    Public TraceDRTrial As Integer = 0
    Public TraceDRYear As Integer = 0
    ''' <summary>
    ''' Year whose lines Trace writes. CloseTrace sets it to -1 unless TracePersists is set, and a
    ''' negative value stops InitializeTrace unless decision-rule tracing is on.
    ''' </summary>
    Public TraceYear As Integer = 0
    Public TraceYear_RequestTraceFormProperty As Integer = 0

    Public TracePersists As Boolean
    Public TracePersistsYear As Integer
    Public TracePath As String = ""
    ''' <summary>
    ''' When set, InitializeTrace keeps the current TracePath instead of resetting it to the
    ''' MyDocuments folder.
    ''' </summary>
    Public TracePathPersists As Boolean
    Public TraceFile As String
    ''' <summary>
    ''' Starts True, so every trace call returns early until InitializeTrace has opened oWrite.
    ''' </summary>
    Public TraceOff As Boolean = True
    ''' <summary>
    ''' eWrite writes the error log and oWrite writes the trace file.
    ''' </summary>
    Dim eWrite, oWrite As System.IO.StreamWriter
    Dim ThisTitle As String
    ''' <summary>
    ''' Holds the title of the previous trace line, so TraceWrite can put a blank line between
    ''' groups of lines with different titles.
    ''' </summary>
    Dim LastTitle As String = ""

#Region "RoutineTracingStuff"

    Public Sub InitializeTrace()
        Try
            If TraceYear < 0 AndAlso Not DecisionRules.DRTrace Then Exit Sub
            If Not TracePathPersists Then TracePath = GetSpecialFolder("MyDocuments")
            ' For example, TraceYear 2015 gives "<TracePath>\ForecasterTrace-2015.txt".
            TraceFile = TracePath & "\ForecasterTrace-" & CStr(TraceYear) & ".txt"
            TraceOff = False
            LastTitle = ""

            File.Delete(TraceFile) '           'don't let this raise an error
            oWrite = File.CreateText(TraceFile)
            oWrite.WriteLine(CurrentFileName & "  " & DateString & "  " & TimeString & ", Forecaster " & VersionCaption)
            oWrite.WriteLine()
            FormMDI.EnableViewTraceToolStripMenuItem()
        Catch ex As Exception
            ' Any failure leaves TraceOff set, so later Trace and TraceDR calls skip writing
            ' instead of failing again.
            TraceOff = True
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf &
                     "1. Stopping trace.",
                     MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same checks as Trace and TraceDR. A matching decision-rule simulation and trial
    ''' returns True whatever the year, and Monte Carlo runs always return False.
    ''' </summary>
    Public Function IsTraceActive(CurrentYear As Integer) As Boolean
        If TraceOff Then Return False
        If RunningMonteCarlo Then Return False
        If RunningDecisionRules AndAlso
           DecisionRules.DRTrace AndAlso
           TraceDRSimulation = DecisionRules.SimulationRunCount AndAlso
           TraceDRTrial = DecisionRules.DecisionRulesTrialCount Then Return True
        If Not CurrentYear = TraceYear Then Return False
        Return True
    End Function

    Private Sub TraceWrite(CurrentYear As Integer, Optional TraceLine As String = "", Optional DRYear As Integer = 0)
        Try
            ' An empty line is written as a blank line and does not change LastTitle.
            If TraceLine.Length = 0 Then
                oWrite.WriteLine()
                Exit Sub
            End If
            ' The title is the text up to and including the first comma. "S2T5, x" gives "S2T5,",
            ' and with DRYear 2020 it becomes "S2T5,2020". With no comma InStr returns 0 and the
            ' title is empty.
            Dim CommaLoc As Integer = InStr(1, TraceLine, ",", CompareMethod.Text)
            ThisTitle = Mid(TraceLine, 1, CommaLoc)
            If DRYear > 0 Then ThisTitle &= CStr(DRYear)
            If LastTitle <> ThisTitle OrElse
               LastTitle = "-------------" Then
                LastTitle = ThisTitle
                oWrite.WriteLine()
            End If

            ' Each line gets the year as a prefix, for example "2015 Cash, 100".
            oWrite.WriteLine(CStr(CurrentYear) & " " & TraceLine)

        Catch ex As Exception
            TraceOff = True
            ExceptionManager.Publish(ex)
            ModuleMsgBox.MyMsgBox(ex.Message & vbCrLf & vbCrLf &
                                  "2. Stopping trace.",
                                  MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Sub


    ''' <summary>
    ''' Writes only during a decision-rule run with DRTrace set. With TraceDRSimulation 3 and
    ''' TraceDRTrial -1, every trial of simulation 3 is written. With both set to -1, every
    ''' simulation and trial is written.
    ''' </summary>
    Public Sub TraceDR(CurrentYear As Integer,
                       Optional TraceLine As String = "", Optional TraceSimulationEnd As Boolean = False)
        If TraceOff Then Exit Sub
        If RunningMonteCarlo Then Exit Sub
        If Not RunningDecisionRules OrElse Not DecisionRules.DRTrace Then Exit Sub '9/11/2013
        If TraceSimulationEnd Then
            ' A simulation-end line skips the simulation and trial filter. Its prefix is
            ' SimulationRunCount rather than a year, and no DRYear is passed.
            TraceWrite(DecisionRules.SimulationRunCount, "<-SimulationEnd, " & TraceLine)
        ElseIf TraceDRSimulation = DecisionRules.SimulationRunCount AndAlso
        TraceDRTrial = DecisionRules.DecisionRulesTrialCount Then
            ' The "S<sim>T<trial>, " prefix, plus the year passed as DRYear, makes the title
            ' change each year, so each year's block is separated by a blank line.
            TraceWrite(CurrentYear, "S" & DecisionRules.SimulationRunCount.ToString() & "T" & DecisionRules.DecisionRulesTrialCount.ToString() & ", " & TraceLine, CurrentYear)
        ElseIf TraceDRSimulation = DecisionRules.SimulationRunCount AndAlso
        TraceDRTrial = -1 Then
            TraceWrite(CurrentYear, "S" & DecisionRules.SimulationRunCount.ToString() & "T" & DecisionRules.DecisionRulesTrialCount.ToString() & ", " & TraceLine, CurrentYear)
        ElseIf TraceDRSimulation = -1 AndAlso
               TraceDRTrial = DecisionRules.DecisionRulesTrialCount Then
            TraceWrite(CurrentYear, "S" & DecisionRules.SimulationRunCount.ToString() & "T" & DecisionRules.DecisionRulesTrialCount.ToString() & ", " & TraceLine, CurrentYear)
        ElseIf TraceDRSimulation = -1 AndAlso
               TraceDRTrial = -1 Then
            TraceWrite(CurrentYear, "S" & DecisionRules.SimulationRunCount.ToString() & "T" & DecisionRules.DecisionRulesTrialCount.ToString() & ", " & TraceLine, CurrentYear)
        End If
    End Sub

    ''' <summary>
    ''' Both branches can fire: during a decision-rule run, a year that equals both TraceDRYear and
    ''' TraceYear is written once by TraceDR and again as a plain line.
    ''' </summary>
    Public Sub Trace(CurrentYear As Integer, Optional TraceLine As String = "")
        If TraceOff Then
        Else
            If RunningDecisionRules AndAlso CurrentYear = TraceDRYear Then TraceDR(CurrentYear, TraceLine)
            If RunningMonteCarlo Then
            ElseIf Not CurrentYear = TraceYear Then
            Else : TraceWrite(CurrentYear, TraceLine)
            End If
        End If
    End Sub

    Public Sub CloseTrace()
        Try
            ' TraceYear is reset before the TraceOff check, so it is updated even when no trace
            ' file was open.
            If TracePersists Then
                TraceYear = TracePersistsYear
            Else : TraceYear = -1
            End If
            If TraceOff Then Exit Sub
            oWrite.Close()
            ' Setting TraceOff after closing stops later calls from writing to the closed writer.
            TraceOff = True
        Catch ex As Exception
            TraceOff = True
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf &
                     "3. Stopping trace.",
                     MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Exit Sub
        End Try
    End Sub

#End Region

#Region "ErrorLogStuff"

    ''' <summary>
    ''' Counts only non-blank messages written after the header. CloseErrorLog uses it to decide
    ''' whether the file is worth keeping.
    ''' </summary>
    Dim ErrorLogLines As Integer

    Public Sub InitializeErrorLog()
        Try
            objectRoutines.Summary.ClearErrorLog()
            File.Delete(ErrorLogFile)
            eWrite = File.CreateText(ErrorLogFile)
            ErrorLogFileOpen = True
            eWrite.WriteLine("  Plan file " & Chr(34) & CurrentFileName & Chr(34) & "  " & DateString & "  " & TimeString & ", Forecaster " & FullVersionCaption)
            eWrite.WriteLine()
            ' The header lines are not counted, so a log that holds only the header counts as
            ' empty.
            ErrorLogLines = 0
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf &
           "1. Stopping error logging.",
           MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Exit Sub
        End Try
    End Sub

    Public Sub WriteErrorLog(Optional Msg As String = "")
        Try
            ' Opens the log on first use, so callers need not call InitializeErrorLog first.
            If Not ErrorLogFileOpen Then
                InitializeErrorLog()
            End If
            If Msg.Length = 0 Then
                eWrite.WriteLine()
            Else
                eWrite.WriteLine(Msg)
                ErrorLogLines += 1
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf &
      "2. Stopping error logging.",
      MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Exit Sub
        End Try
    End Sub

    Public Sub CloseErrorLog()
        Try
            ' The flag is cleared first, so the next WriteErrorLog reopens a fresh log even if
            ' closing fails.
            ErrorLogFileOpen = False
            eWrite.Close()
            ' A log holding only its header is deleted, and its menu item is disabled.
            If ErrorLogLines = 0 Then
                File.Delete(ErrorLogFile)
                FormMDI.ViewErrorLogToolStripMenuItem.Enabled = False
            Else : FormMDI.ViewErrorLogToolStripMenuItem.Enabled = True
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf &
       "3. Stopping error logging.",
       MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Exit Sub
        End Try
    End Sub

#End Region

End Module

    Module ModuleUIPersistence
        ''' <summary>
        ''' Both save methods do nothing while this is False. RestoreWindow clears it until the
        ''' restored bounds and state are applied.
        ''' </summary>
        Public WindowRestoreComplete As Boolean
        Public BlockOutlineSaves As Boolean 'used to prevent outline restore from causing save 3/31/06
        Private State As Integer
        Private myX As Integer
        Private myY As Integer
        Private myH As Integer
        Private myW As Integer
        Private Xpos As String = "Left"
        Private Ypos As String = "Top"
        Private myHeight As String = "Height"
        Private myWidth As String = "Width"
        Private myState As String = "State"
        ''' <summary>
        ''' The executing assembly's file title is used as the application name for every setting
        ''' read or written here.
        ''' </summary>
        Private AppName As String = FileStuff.FileTitle(Reflection.Assembly.GetExecutingAssembly().Location, False)


        Public Sub SaveWindowPosition(ByVal myWindow As Form)
            With myWindow
                Dim WindowName As String = .Name
                If WindowName = "FormOutline" AndAlso BlockOutlineSaves Then Exit Sub
                If WindowRestoreComplete Then
                    SaveSetting(AppName, WindowName, Xpos, CStr(.Location.X))
                    SaveSetting(AppName, WindowName, Ypos, CStr(.Location.Y))
                    SaveSetting(AppName, WindowName, myHeight, CStr(.Height))
                    SaveSetting(AppName, WindowName, myWidth, CStr(.Width))
                    SaveWindowState(myWindow)
                End If
            End With
        End Sub

        Public Sub SaveWindowState(ByVal myWindow As Form)
            With myWindow
                Dim WindowName As String = .Name
                If WindowName = "FormOutline" Then
                    If BlockOutlineSaves Then Exit Sub      '3/31/06
                    ' The outline form's state is saved only when it is Normal, so a stored state
                    ' for it is never minimized or maximized.
                    If Not .WindowState = FormWindowState.Normal Then Exit Sub
                End If

                If WindowRestoreComplete Then SaveSetting(AppName, WindowName, myState, CStr(.WindowState))
            End With
        End Sub

        Public Sub RestoreWindow(ByVal myWindow As Form, ByVal WorkingAreaValue As System.Drawing.Rectangle)
            WindowRestoreComplete = False
            With myWindow
                Dim WindowName As String = .Name
                If WindowName = "FormMDI" Then
                    ' Defaults for the main form with a 1000x800 working area: X 200, Y 80, height
                    ' 640, width 600. Fractional results such as 204.8 are rounded by CInt.
                    myX = CInt(GetSetting(AppName, WindowName, Xpos, CStr(WorkingAreaValue.Width * 0.2)))
                    myY = CInt(GetSetting(AppName, WindowName, Ypos, CStr(WorkingAreaValue.Height * 0.1)))
                    myH = CInt(GetSetting(AppName, WindowName, myHeight, CStr(WorkingAreaValue.Height * 0.8)))
                    myW = CInt(GetSetting(AppName, WindowName, myWidth, CStr(WorkingAreaValue.Width * 0.6)))
                Else
                    ' Other forms default to the top-left corner at 80% of the working area's
                    ' height and width.
                    myX = CInt(GetSetting(AppName, WindowName, Xpos, "0"))
                    myY = CInt(GetSetting(AppName, WindowName, Ypos, "0"))
                    myH = CInt(GetSetting(AppName, WindowName, myHeight, CStr(WorkingAreaValue.Height * 0.8)))
                    myW = CInt(GetSetting(AppName, WindowName, myWidth, CStr(WorkingAreaValue.Width * 0.8)))
                End If
                'Don't let form be off screen.
                If myX < 0 Then myX = 0
                If myY < 0 Then myY = 0
                ' Overflow on the right is fixed by shifting the form left, or by shrinking it if
                ' it is too wide. With width 1000, X 900 and W 300 gives X 700, while W 1200 gives
                ' X 0 and W 1000.
                If (myX + myW) > WorkingAreaValue.Width Then
                    If myW > WorkingAreaValue.Width Then
                        myX = 0
                        myW = WorkingAreaValue.Width
                    Else : myX = WorkingAreaValue.Width - myW
                    End If
                End If
                ' The same clamp applies vertically, using the working area's height.
                If (myY + myH) > WorkingAreaValue.Height Then
                    If myH > WorkingAreaValue.Height Then
                        myY = 0
                        myH = WorkingAreaValue.Height
                    Else : myY = WorkingAreaValue.Height - myH
                    End If
                End If
                '3/31/06
                .DesktopBounds = New Drawing.Rectangle(myX, myY, myW, myH)
                ' The window state is applied after the bounds, so a maximized form still has its
                ' clamped normal bounds to return to.
                RestoreWindowState(myWindow)
            End With
            ' The flag is set before saving, so the clamped position is written back and replaces
            ' any off-screen values.
            WindowRestoreComplete = True
            SaveWindowPosition(myWindow)
        End Sub

        Public Sub RestoreWindowState(ByVal myWindow As Form)
            With myWindow
                Dim WindowName As String = .Name
                ' With no saved value the state defaults to 0, which is FormWindowState.Normal.
                .WindowState = CType(CInt(GetSetting(AppName, WindowName, myState, CStr(0))), FormWindowState)
            End With
        End Sub
    End Module 'ModuleUIPersistence

#End Region '"Module"
