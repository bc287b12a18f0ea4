' Startup and calculation handlers for the main MDI window. The Load handler shows a splash,
' positions the window, reads command-line switches, sets menu state and loads shared tables
' before showing the form. It then optionally opens a plan file or sets up tracing from the same
' switches. The forecast, Monte Carlo and decision-rule handlers share module-level state such as
' the Running* mode flags, MonteCarloResults, MonteCarloTime and DialogFormProgress. Running a
' forecast is what turns on the simulation commands, and its measured duration is handed to the
' Monte Carlo entry dialog.
Option Strict On

Imports System.Windows.Forms
Imports ChartFX.WinForms
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Math
Imports System.Security.Principal
Imports System.Deployment
Imports System.Deployment.Application
Imports System.Reflection
Imports Forecaster3.SSModel
Imports Forecaster3.FileStuff


Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every failure is routed to one of three Catch clauses, tried in order. Only the general
    ''' Exception clause sets ErrorFlag, and that flag adds the download prompt in Finally.
    ''' </summary>
    Private Sub FormMDI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim ErrorFlag As Boolean = False
        Dim msg As String = ""
        Dim startCursor As Cursor
        ErrorFlag = False
        startCursor = Cursor

        Try
            frmSplash = New FormSplash()
            ' At 144 dpi the horizontal factor is 144/96 = 1.5. The vertical factor is
            ' ((144-96)/2+96)/96 = 1.25, so vertical scaling grows half as fast. At 96 dpi or
            ' below both factors keep whatever values they held before.
            If logPixel > 96 Then
                ScalePercentageHorizontal = CType(logPixel / 96, Single)
                ScalePercentageVertical = CType(((logPixel - 96) / 2 + 96) / 96, Single)
            End If
            Application.DoEvents() 'keep processing other stuff, Windows, etc.
            frmSplash.Show()
            frmSplash.Refresh()

            ' The 5-second timer runs while the splash is up. The wait loop further down pumps
            ' messages, so its Tick events can still fire.
            Timer1.Interval = 5000
            Timer1.Enabled = True

            ' The form stays hidden while it is restored into the working area and set up, and is
            ' shown after the splash wait.
            Me.Hide()
            RestoreWindow(Me, SystemInformation.WorkingArea)

            Dim IsDevelopment As Boolean = False
            IsDevelopment = InDevEnv()
            Dim PrevInstanceCount As Integer = 0
            PrevInstanceCount = ModulePreviousInstance.PrevInstanceCount()
            ' Each earlier running instance moves this window by one WindowOffset. With 2
            ' instances it moves 2*WindowOffset down and right, so the windows cascade rather than
            ' stack.
            If PrevInstanceCount > 0 Then
                Me.Top += (PrevInstanceCount * WindowOffset)
                Me.Left += (PrevInstanceCount * WindowOffset)
                Me.BringToFront()
                Me.Focus()
            End If

            DoubleClickInstructs = True 'initialize

            'test to see if error log file is present
            If System.IO.File.Exists(ErrorLogFile) Then
                ' The error-log viewer is enabled only when the log file already exists on disk.
                ViewErrorLogToolStripMenuItem.Enabled = True
            Else
                ViewErrorLogToolStripMenuItem.Enabled = False
            End If

            'before shown, modify certain menu items
            'before MDI Forms or any active file is loaded
            CascadeToolStripMenuItem.Enabled = False
            ' These commands need an open plan or finished calculation, so they start disabled and
            ' are enabled later by the calculation and save paths.
            TileHorizontalToolStripMenuItem.Enabled = False
            TileVerticalToolStripMenuItem.Enabled = False
            ArrangeIconsToolStripMenuItem.Enabled = False
            CloseToolStripMenuItem.Enabled = False
            SaveToolStripMenuItem.Enabled = False
            SaveAsToolStripMenuItem.Enabled = False
            PrintToolStripMenuItem.Enabled = False
            ExportToolStripMenuItem.Enabled = False
            'ToolBar Items
            SaveForecastToolStripButton.Enabled = False
            CalculateForecastToolStripMenuItem.Enabled = False
            CalculateForecastToolStripButton.Enabled = False
            RunMonteCarloToolStripButton.Enabled = False
            RunMonteCarloToolStripMenuItem.Enabled = False
            DecisionRulesToolStripButton.Enabled = False

            ' These items are looked up by name, so renaming them in the designer makes the lookup
            ' return Nothing and this line throw.
            ToolsToolStripMenuItem.DropDownItems("ViewTraceToolStripMenuItem").Enabled = False

            HelpToolStripMenuItem.DropDownItems("RegistrationToolStripMenuItem").Visible = False

            ' CommandString is consumed piece by piece. Each recognised switch is cut out, and
            ' whatever remains at the end is treated as a file name.
            CommandString = Trim(Command())
            If Len(CommandString) > 0 Then
                ' The quoted form is checked first and is 5 characters long, quotes included.
                ' Removing it before the bare "/gd" search keeps stray quote marks out of the
                ' remaining text.
                Const cmdQ As String = """/gd"""
                Dim PositionQ As Integer = InStr(1, CommandString, cmdQ, CompareMethod.Text)
                If PositionQ > 0 Then
                    ExportGoogleDocsData = True
                    ' InStr is 1-based and String.Remove is 0-based, hence PositionQ - 1. For
                    ' example, `"/gd" plan.fcst` becomes `plan.fcst` after the trim.
                    CommandString = Trim(CommandString.Remove(PositionQ - 1, 5))
                End If
                Const cmd As String = "/gd"
                ' CompareMethod.Text makes the match case-insensitive, so "/GD" is accepted too.
                ' Only the first occurrence is removed.
                Dim Position As Integer = InStr(1, CommandString, cmd, CompareMethod.Text)
                If Position > 0 Then
                    ExportGoogleDocsData = True
                    CommandString = Trim(CommandString.Remove(Position - 1, 3))
                End If
            End If

            If Len(CommandString) > 0 Then
                ' This is the same two-step removal as above, for the no-file-limit switch.
                Const cmdQ As String = """/NF"""
                Dim PositionQ As Integer = InStr(1, CommandString, cmdQ, CompareMethod.Text)
                If PositionQ > 0 Then
                    NoFileLimitFlag = True
                    CommandString = Trim(CommandString.Remove(PositionQ - 1, 5))
                End If
                Const cmd As String = "/NF"
                Dim Position As Integer = InStr(1, CommandString, cmd, CompareMethod.Text)
                If Position > 0 Then
                    NoFileLimitFlag = True
                    CommandString = Trim(CommandString.Remove(Position - 1, 3))
                End If
            End If
            DRFlag = True
            EnableDecisionRules = True

            DecisionRulesToolStripButton.Text = "Wthdrw Rules"
            DecisionRulesToolStripButton.ToolTipText = "Run Retirement Withdrawal Simulations Using The" & _
            ControlChars.NewLine & _
            "Decision Rules To Determine Survival Success Rate"

            ' A non-empty message ends the process with End. The form is shown first so the
            ' message box has a visible owner.
            msg = TestCulture()
            If msg.Length > 0 Then
                Me.Show()
                MyMsgBox(msg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                End
            End If

            TestToolStripMenuItem.Visible = IsDevelopment
            PlanList.IsUnrestrictedUser = IsDevelopment
            EnableFileListSlotToolStripMenuItem.Visible = IsDevelopment
            PlanList.IsUnrestrictedUser = False

            SkipsLogin = True

            ' The command-line switch overrides the registry value. Without it, the privilege
            ' comes from the registry, and file limits and saved names are loaded only for
            ' restricted users.
            If NoFileLimitFlag Then
                PlanList.UnlimitedFilesUserPriviledge = NoFileLimitFlag
            Else
                PlanList.UnlimitedFilesUserPriviledge = PlanList.ReadUserPriviledgeFromRegistry()
            End If
            If PlanList.UnlimitedFilesUserPriviledge Then
                AllowedFilesToolStripMenuItem.Visible = False
                HelpToolStripMenuItem.DropDownItems("FreewareHelpToolStripMenuItem").Visible = False
            Else
                PlanList.SetPlanFileLimits()
                PlanList.ReadSavedFileNamesFromRegistry()
            End If

            Version2ProgramExists = IsForecasterVersion2Here()

            RemoveAllObjects()

            BuildLifeExpectancyArrays()

            BuildMiscTaxData()

            ' The MRU list registers under the "forecaster" settings key and attaches its entries
            ' to the File menu.
            myMruList = New MruList("forecaster", FileToolStripMenuItem, MruListCount)

            InitializeDataFilePath()

            CurrentFileName = "Untitled"
            CurrentFileNameSansExtension = "Untitled"
            Text = "Forecaster " & VersionCaption

            ' Both XML snapshots are built from the same freshly reset objects. Comparing them
            ' later shows no unsaved changes for the new Untitled plan.
            XMLDocCurrentVersion = BuildXMLDocFromForecasterObjects() 'for MDI Child form to initialize
            XMLDocSavedVersion = BuildXMLDocFromForecasterObjects() 'for MDI Child form to initialize

            ' This busy-waits until SplashActive is cleared elsewhere. DoEvents keeps the splash
            ' painting and Timer1 ticking; without it the loop would never end.
            While SplashActive
                Application.DoEvents()
            End While

            Me.Show()
            Me.BringToFront()
            Me.Focus()

            Application.DoEvents() 'keep processing other stuff, Windows, etc.

            ' The culture is tested a second time now that the main form is visible, again ending
            ' the process on failure.
            msg = TestCulture()
            If msg.Length > 0 Then
                MyMsgBox(msg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                End
            End If

            'test for login
            If Not SkipsLogin Then
                ' This block is reached only when SkipsLogin is False; it is set True above. In
                ' the development environment the login dialog is skipped but the role check still
                ' runs.
                If Not IsDevelopment Then
                    Dim frmLoginDialog As FormLogin
                    frmLoginDialog = New FormLogin
                    frmLoginDialog.Owner = Me
                    frmLoginDialog.ShowDialog()
                End If

                Dim IsAdministrator As Boolean = Threading.Thread.CurrentPrincipal.IsInRole("Manager") Or Threading.Thread.CurrentPrincipal.IsInRole("BuiltIn\Administrators")
                If IsAdministrator Then
                    PasswordsToolStripMenuItem.Visible = True
                Else
                    PasswordsToolStripMenuItem.Visible = False
                End If
            End If

            'display the web browser window and wait while it loads the web page
            If isShiftKeyDownAtStartUp AndAlso IsConnectionAvailable() Then 'shift key down at startup
                Cursor = Cursors.WaitCursor
                LoadWebBrowser("http://www.planner-vendor.example/youradhere_samples.html")
                CompleteWebBrowserLoad()
                Cursor = startCursor
                ShowWebBrowser()
            End If

            If PhoneHomeEverySartup Then
                ReadCurrentVersionWebPage()
                HandleCheckForUpdatesResults(False)
            End If

            ' The indeterminate state of the menu check is captured into a separate flag once the
            ' menu exists.
            If DoubleClickInstructsToolStripMenuItem.CheckState = CheckState.Indeterminate Then
                DoubleClickInstructsCheckStateIndeterminate = True
            End If

            If Len(CommandString) > 0 Then

                ' "/t<year>" and "/f<path>" may appear in either order. Each value runs from just
                ' after its switch up to the other switch or the end of the string.
                Const cmdt As String = "/t"
                Const cmdf As String = "/f"

                Dim PositionT As Integer = InStr(1, CommandString, cmdt, CompareMethod.Text)
                Dim PositionF As Integer = InStr(1, CommandString, cmdf, CompareMethod.Text)

                If PositionT > 0 Then
                    Try
                        If PositionF > PositionT Then
                            ' Example: "/t2020 /fC:\x\" gives PositionT=1 and PositionF=8, so
                            ' Length=8-1-2=5. Mid from position 3 yields "2020 ", and Int32.Parse
                            ' accepts the trailing space.
                            Dim Length As Integer = PositionF - PositionT - 2
                            TraceYear = Int32.Parse(Mid(CommandString, PositionT + 2, Length))
                        Else
                            TraceYear = Int32.Parse(Mid(CommandString, PositionT + 2))
                        End If
                        ' Valid years are 1901 through 2999. An out-of-range or unparsable value
                        ' resets TraceYear to 0, so CalculateForecast will not open a trace.
                        If TraceYear <= 1900 OrElse TraceYear >= 3000 Then _
                            Throw New Exception("Number out of range ")
                        TracePersists = True
                        TracePersistsYear = TraceYear
                    Catch ex As Exception
                        TraceYear = 0
                        MyMsgBox("Bad entry for year value in command line", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    End Try
                End If

                If PositionF > 0 Then
                    Try
                        If PositionT > PositionF Then
                            Dim Length As Integer = PositionT - PositionF - 2
                            ' Continuing the example, with /f last the Mid call at 254 takes
                            ' "C:\x\" from position 10. After unquoting, the trailing backslash is
                            ' dropped to give "C:\x".
                            TracePath = Mid(CommandString, PositionF + 2, Length)
                        Else
                            TracePath = Mid(CommandString, PositionF + 2)
                        End If

                        TracePath = Trim(TracePath) 'trim leading and trailing whitespace
                        TracePath = FileNameUnquoted(TracePath)
                        Dim LastIndex As Integer = TracePath.LastIndexOf("\")
                        If LastIndex = TracePath.Length - 1 Then
                            TracePath = TracePath.Substring(0, LastIndex)
                        End If
                        TracePathPersists = True
                    Catch ex As Exception
                        MyMsgBox("Bad entry for file path name in command line", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    End Try
                End If

                ' The remaining text is opened as a plan file only when neither trace switch is
                ' present; any trace switch suppresses opening a file.
                If PositionT = 0 AndAlso PositionF = 0 Then
                    OpenAndReadFile(CommandString)
                End If

            End If

            ' The notice appears while the stored "DoNotShow" setting is below 2, with a default
            ' of 0 when unset. A non-numeric stored value makes CInt throw into the general
            ' handler.
            If CInt(GetSetting("forecaster", "FormNotice", "DoNotShow", "0")) < 2 Then
                Dim notice As New FormNotice()
                notice.Icon = Me.Icon
                notice.ShowDialog()
            End If

        Catch ex As ForecasterException
            ' For ForecasterException the inner message is placed before the outer one, and
            ' nothing is published to the ExceptionManager.
            Dim exMessage As String = ex.Message
            If Not ex.InnerException Is Nothing Then
                exMessage = ex.InnerException.Message & vbNewLine & exMessage
            End If
            MyMsgBox(exMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & _
                    "1. FormMDI_Load", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ErrorFlag = True
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & _
                    "2. FormMDI_Load", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Finally
            If ErrorFlag Then
                MyMsgBox("Please go to ""http://www.planner-vendor.example/"" and download an updated version of the program.", _
                         MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The toolbar button reuses the menu handler so both share one code path.
    ''' </summary>
    Private Sub CalculateForecastToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            CalculateForecastToolStripButton.Click
        CalculateForecastToolStripMenuItem_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Runs the deterministic forecast and opens its result windows. On success it enables the
    ''' Monte Carlo and decision-rule commands, which depend on a completed calculation.
    ''' </summary>
    Private Sub CalculateForecastToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            CalculateForecastToolStripMenuItem.Click
        Try
            Dim CalculationsOK As Boolean = False

            ' The simulation commands are disabled before any check. If TestUserData fails or the
            ' calculation fails, they stay disabled.
            RunMonteCarloToolStripButton.Enabled = False
            RunMonteCarloToolStripMenuItem.Enabled = False
            DecisionRulesToolStripButton.Enabled = False
            CalculationResultsInvalid = False

            CloseAllCalculationDisplays(False)

            Application.DoEvents()

            If TestUserData() Then
                RunningCalculation = True
                RunningMonteCarlo = False
                RunningMarketSim = False
                RunningDecisionRules = False
                ' Both strips are disabled during the run. DoEvents calls elsewhere let the UI
                ' process clicks, and this stops a second run from starting.
                ToolStrip1.Enabled = False
                MenuStrip1.Enabled = False
                CalculationsOK = CalculateForecast(True)
                If CalculationsOK Then
                    ' The simulation commands are enabled even if OpenAllCalculationDisplays
                    ' returns False. Its result only overwrites the local flag.
                    CalculationsOK = OpenAllCalculationDisplays(Me, WindowToolStripMenuItem)
                    'set menus to reflect objects present
                    RunMonteCarloToolStripButton.Enabled = True
                    RunMonteCarloToolStripMenuItem.Enabled = True
                    DecisionRulesToolStripButton.Enabled = True
                End If
                ToolStrip1.Enabled = True
                MenuStrip1.Enabled = True
                If Not (FormErrorNotice Is Nothing) Then
                    FormErrorNotice.Activate()
                End If
            End If

            Application.DoEvents()

        Catch ex As ForecasterException
            Dim msg As String = ex.Message
            If Not ex.InnerException Is Nothing Then
                msg = ex.InnerException.Message & vbNewLine & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & _
                    "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & _
                    "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Finally
            ' The shared progress dialog reference is cleared on every exit, so the next
            ' simulation handler creates a fresh FormProgress.
            DialogFormProgress = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the calculation finished, was not cancelled and TryTheCalculations
    ''' succeeded. If an exception is caught here, the function keeps its default value of False and
    ''' CalculationDone is left unchanged.
    ''' </summary>
    Function CalculateForecast(Optional ByVal UseStopWatch As Boolean = False) As Boolean
        Dim CalculationsOK As Boolean
        Dim TimeOfTrial As Single = Nothing
        Dim CalculationStartYear As Integer
        Dim CalculationSpecificEndYear As Integer
        Dim sw As Stopwatch = Nothing
        Try
            CalculationCancelled = False
            ' A start year of zero or less in the first parameters item means the current calendar
            ' year.
            CalculationStartYear = ParametersCollection.Item(1).PlanCalculationStartYear
            If CalculationStartYear <= 0 Then
                CalculationStartYear = CInt(Year(Now()))
            End If
            CalculationSpecificEndYear = FindPlanEndYear()
            ' FindPlanEndYear can set CalculationCancelled. In that case the function returns
            ' before any log or trace file is opened.
            If CalculationCancelled Then
                CalculationDone = False
                CalculateForecast = False
                Exit Function
            End If

            If Not ErrorLogFileOpen Then
                InitializeErrorLog()
            End If
            ' Trace output is opened and closed around the calculation only when a valid /t year
            ' was given at startup.
            If TraceYear > 0 Then
                InitializeTrace()
            End If

            If UseStopWatch Then
                sw = Stopwatch.StartNew()
            End If

            CalculationsOK = TryTheCalculations() 'main calculations module

            ' The elapsed time in milliseconds is later passed to the Monte Carlo entry dialog as
            ' MonteCarloTrialTime.
            If UseStopWatch Then
                sw.Stop()
                Dim elapsedttime As TimeSpan = sw.Elapsed
                TimeOfTrial = CSng(elapsedttime.TotalMilliseconds)
            End If
            If TraceYear > 0 Then
                CloseTrace()
            End If

            If ErrorLogFileOpen Then
                CloseErrorLog()
            End If

            If CalculationCancelled OrElse
                Not CalculationsOK Then
                CalculationDone = False
                CalculationsOK = False
            Else
                CalculationDone = True
                ' MonteCarloTime is updated only on success. When UseStopWatch is False,
                ' TimeOfTrial stays at 0 and that 0 is stored.
                MonteCarloTime = TimeOfTrial
            End If

            CalculateForecast = CalculationsOK

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & _
                    "1. CalculateForecast.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Function

    ''' <summary>
    ''' The button's text, set at load, picks the mode. "Wthdrw Rules" runs decision-rule
    ''' simulations, and any other text runs a market simulation.
    ''' </summary>
    Private Sub DecisionRulesToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            DecisionRulesToolStripButton.Click
        Dim DataEntryTargetObject As PlanItem
        Dim OKLoop As Boolean
        Try
            ' SimulationActive stays True through both dialogs and is cleared again in Finally,
            ' even on error.
            SimulationActive = True 'need to eliminate unneeded dialogs from decision rules runs
            Application.DoEvents()

            DialogFormDataEntry = New FormDataEntry
            DialogFormDataEntry.Owner = Me 'use the window owner property to keep the forms together
            DataEntryTargetObject = ParametersCollection.Item(1).GetDataEntryTargetObject(1)
            ' The two Boolean arguments are set the opposite way from the Monte Carlo handler,
            ' which passes True, False.
            DialogFormDataEntry.InitializeDataEntryDialog(DataEntryTargetObject, False, True)
            If DialogResult.OK = DialogFormDataEntry.ShowDialog() Then
                'save data entered
                If DataIsChanged() OrElse FileFormatChange Then
                    ' Save is enabled when the entry dialog changed the data or the file format
                    ' changed.
                    SaveToolStripMenuItem.Enabled = True
                    SaveForecastToolStripButton.Enabled = True
                End If
                Application.DoEvents()

                RunningCalculation = False
                RunningMonteCarlo = False
                If DecisionRulesToolStripButton.Text = "Wthdrw Rules" Then
                    RunningMarketSim = False
                    RunningDecisionRules = True
                Else
                    RunningMarketSim = True
                    RunningDecisionRules = False
                End If

                'If something already open, close it
                RemoveDecisionRulesWindow()
                RemoveMonteCarloResultsWindow()

                MonteCarloTrials = ParametersCollection.Item(1).Trials

                MonteCarloResults = New PlanItem("decisionrulesresults", False) 'reset monte carlo results

                If (DialogFormProgress Is Nothing) Then
                    DialogFormProgress = New FormProgress
                    DialogFormProgress.Owner = Me
                End If
                ' The progress dialog performs the run while modal. An OK result is what allows
                ' result windows to be built.
                If DialogResult.OK = DialogFormProgress.ShowDialog() Then
                    OKLoop = True
                End If
            End If

            Application.DoEvents()

            ' In market-simulation mode OKLoop can be True, but no result window is set up here.
            If OKLoop Then
                If RunningDecisionRules Then
                    SetupDecisionRulesWindow(MonteCarloResults)
                    FinalizeDecisionRulesSimulations()
                End If
            End If

            SimulationActive = False 'reset flag

        Catch ex As ForecasterException
            Dim msg As String = ex.Message
            If Not ex.InnerException Is Nothing Then
                msg = ex.InnerException.Message & vbNewLine & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & _
                    "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & _
                    "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Finally
            SimulationActive = False 'reset flag
            DialogFormProgress = Nothing
        End Try
    End Sub

    Private Sub RunMonteCarloToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            RunMonteCarloToolStripButton.Click
        RunMonteCarloToolStripMenuItem_Click(sender, e)
    End Sub

    ''' <summary>
    ''' The Monte Carlo run follows the same flow as the decision-rules handler. It also gives the
    ''' entry dialog the target and the last measured forecast time.
    ''' </summary>
    Private Sub RunMonteCarloToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            RunMonteCarloToolStripMenuItem.Click
        Dim DataEntryTargetObject As PlanItem
        Dim OKLoop As Boolean
        Try
            SimulationActive = True 'need to eliminate unneeded dialogs from decision rules runs
            Application.DoEvents()

            DialogFormDataEntry = New FormDataEntry
            DialogFormDataEntry.Owner = Me 'use the window owner property to keep the forms together

            DataEntryTargetObject = ParametersCollection.Item(1).GetDataEntryTargetObject(1)
            DialogFormDataEntry.InitializeDataEntryDialog(DataEntryTargetObject, True, False)
            DialogFormDataEntry.MonteCarloTarget = MonteCarloTarget
            ' MonteCarloTime holds the duration of the last successful timed forecast, or 0 before
            ' any such run.
            DialogFormDataEntry.MonteCarloTrialTime = MonteCarloTime
            If DialogResult.OK = DialogFormDataEntry.ShowDialog() Then
                'save data entered
                If DataIsChanged() OrElse FileFormatChange Then
                    SaveToolStripMenuItem.Enabled = True
                    SaveForecastToolStripButton.Enabled = True
                End If

                Application.DoEvents()

                RunningCalculation = False
                RunningMonteCarlo = True
                RunningMarketSim = False
                RunningDecisionRules = False

                'If something already open, close it
                RemoveDecisionRulesWindow()
                RemoveMonteCarloResultsWindow()

                MonteCarloTrials = ParametersCollection.Item(1).Trials
                ' A new "montecarloresults" item replaces the previous results before the run.
                MonteCarloResults = New PlanItem("montecarloresults", False) 'reset monte carlo results

                If (DialogFormProgress Is Nothing) Then
                    DialogFormProgress = New FormProgress
                    DialogFormProgress.Owner = Me
                End If
                If DialogResult.OK = DialogFormProgress.ShowDialog() Then
                    OKLoop = True
                End If
            End If

            Application.DoEvents()

            If OKLoop Then
                SetupMonteCarloResultsWindow(MonteCarloResults)
            End If

            SimulationActive = False 'reset flag

        Catch ex As ForecasterException
            Dim msg As String = ex.Message
            If Not ex.InnerException Is Nothing Then
                msg = ex.InnerException.Message & vbNewLine & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & _
                    "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & _
                    "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Finally
            SimulationActive = False 'reset flag
            DialogFormProgress = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar button reuses the Save menu handler so both share one code path.
    ''' </summary>
    Private Sub SaveForecastToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            SaveForecastToolStripButton.Click
        SaveToolStripMenuItem_Click(sender, e)
    End Sub

End Class
