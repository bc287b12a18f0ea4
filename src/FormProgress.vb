' This form runs a forecast simulation and shows its progress. When shown, it picks one of three
' modes from the RunningMarketSim and RunningDecisionRules flags, runs trials through
' FormMDI.CalculateForecast, and sets DialogResult to OK or Cancel from the outcome. Each progress
' helper returns the shared CalculationCancelled flag, which the Cancel button sets, so calling
' code can check for an abort on every update. InitializeProgressBar resets the step counter and
' stopwatch that BumpCalculationProgressBar reads to decide whether the hidden window should
' appear. Decision-rules mode wraps RunTheSimulation in repeated runs until the rules report
' completion or a run limit is passed.
Imports ObjectRoutines

Public Class FormProgress

#Region " Variables "

    ''' <summary>
    ''' Counts steps taken while the form is hidden, up to 4, and is reset to 0 by
    ''' InitializeProgressBar.
    ''' </summary>
    Private StepCount As Integer
    ''' <summary>
    ''' Started by InitializeProgressBar, so that call must come before BumpCalculationProgressBar
    ''' reaches its fourth hidden step, or Elapsed is read on Nothing.
    ''' </summary>
    Private Stopwatch As System.Diagnostics.Stopwatch = Nothing

#End Region

#Region " Properties "

    Public Property WindowToolStripMenuItem As ToolStripMenuItem

#End Region

#Region " Methods "

    ''' <summary>
    ''' LabelSimulationCount is hidden in all three modes; only the prompt text differs.
    ''' </summary>
    Public Sub ShowSimulationProgressControls()
        Me.LabelCalcYear.Visible = False
        Me.LabelSimTrial.Visible = False
        Me.ProgressBarCalculation.Visible = False

        If RunningMarketSim Then
            Me.LabelSimulationCount.Visible = False
            Me.LabelPrompt.Text = "Running Market Simulation With Your Plan"
        ElseIf RunningDecisionRules Then
            Me.LabelSimulationCount.Visible = False
            Me.LabelPrompt.Text = "Running Withdrawal Rules Simulation With Your Plan"
        Else
            Me.LabelSimulationCount.Visible = False
            Me.LabelPrompt.Text = "Running Monte Carlo Simulation With Your Plan"
        End If

        Me.LabelSimulation.Visible = True
        Me.LabelSimulation.Text = "Please Wait . . ."
        Me.LabelCalculating.Text = "Please Wait . . ."
        Me.Height = 255
        ' ClientSize is read after the height change, so the button sits 45 pixels above the
        ' bottom of the new client area.
        Me.CmdCancel.Top = Me.ClientSize.Height - 45
    End Sub

    ''' <summary>
    ''' Only properties of the passed bar change, so ByRef has no effect on the caller's variable
    ''' here.
    ''' </summary>
    Public Function InitializeProgressBar(ByRef theProgressBar As ProgressBar, ByVal MaxValue As Integer) As Boolean
        theProgressBar.Value = 0
        theProgressBar.Maximum = MaxValue
        theProgressBar.Minimum = 0
        theProgressBar.Step = 1
        StepCount = 0
        Stopwatch = System.Diagnostics.Stopwatch.StartNew()
        Return CalculationCancelled
    End Function

    Public Function SetProgressBarColor(ByRef theProgressBar As ProgressBar, ByVal BarColor As Color) As Boolean
        theProgressBar.ForeColor = BarColor
        Return CalculationCancelled
    End Function

    Public Function BumpLabelCalcYear(ByVal CurrentYear As Integer) As Boolean
        Me.LabelCalcYear.Text = "Year: " & CurrentYear
        ' Refresh repaints at once, because the simulation runs on the UI thread inside the Shown
        ' handler and messages are not otherwise pumped.
        Me.LabelCalcYear.Refresh()
        Return CalculationCancelled
    End Function

    ''' <summary>
    ''' The window stays hidden for quick runs. While hidden, the first 4 steps are counted; on the
    ''' 4th, Elapsed.TotalMilliseconds is scaled by Maximum / 4 to estimate the run, and the form is
    ''' shown only if that estimate exceeds 3000 ms. For example, Maximum 100 and 150 ms gives 150 *
    ''' 25 = 3750, so the form appears.
    ''' </summary>
    Public Function BumpCalculationProgressBar() As Boolean
        Const StepMultiplier As Integer = 4

        ' The runtime estimate is made at most once after each InitializeProgressBar: once
        ' StepCount reaches 4, or while the form is already visible, the check is skipped.
        If StepCount < StepMultiplier Then
            If Not Me.Visible Then
                StepCount += 1
                If StepCount = StepMultiplier Then
                    Dim CurrentTimeSpan As TimeSpan = Stopwatch.Elapsed
                    Dim CurrentMilliseconds As Single = CSng(CurrentTimeSpan.TotalMilliseconds)
                    ' The / operator gives a Double, so Maximum 10 scales by 2.5 rather than 2.
                    Dim TotalMilliseconds As Double = CurrentMilliseconds * (ProgressBarCalculation.Maximum / StepMultiplier)
                    If TotalMilliseconds > 3000 Then
                        Me.Visible = True
                        Application.DoEvents()
                    End If
                End If
            End If
        End If

        ' The bar steps whether or not the form is visible, so its position is correct when it
        ' appears.
        Me.ProgressBarCalculation.PerformStep()

        Return CalculationCancelled
    End Function

    Public Function BumpMonteCarloLabel(ByVal CurrentRun As Integer) As Boolean
        ' ---------------------------------
        ' Update Monte Carlo Trial Counter
        ' ---------------------------------
        MonteCarloTrialCounter = CurrentRun
        ' Refresh here for the same reason as the year label: no message loop runs during the
        ' trials.
        Me.LabelSimTrial.Text = "Trial: " & CurrentRun
        Me.LabelSimTrial.Refresh()
        Return CalculationCancelled
    End Function

    Public Function BumpMonteCarloProgressBar() As Boolean
        Me.ProgressBarMonteCarlo.PerformStep()
        Return CalculationCancelled
    End Function

    Public Function SetSimulationComment(ByVal Comment As String) As Boolean
        Me.LabelSimulation.Text = Comment
        Me.LabelSimulation.Refresh()
        Return CalculationCancelled
    End Function

#End Region

#Region " Events "

    Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        ' Cancel only sets the flag; the running loops see it through the helpers' return values.
        CalculationCancelled = True   'Abort the calculation.
        CloseTrace()
    End Sub

    Private Sub FormProgress_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    ''' <summary>
    ''' The whole simulation runs once the dialog is shown. Show and DoEvents come first so the
    ''' dialog paints before the work starts.
    ''' </summary>
    Private Sub FormProgress_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Success starts False, so any exception path leaves it False and the Finally block
        ' reports Cancel.
        Dim Success As Boolean = False

        Try
            ' Owner must be set; without one this line throws, and the generic handler reports the
            ' error.
            Me.Icon = Owner.Icon
            Me.Text = "Forecaster Progress Report"
            ShowSimulationProgressControls()
            Me.Show()
            Application.DoEvents()

            ' Market simulation always seeds from Parameters.Seed, while plain Monte Carlo seeds
            ' only when Seed is nonzero.
            If RunningMarketSim Then
                SeedRandomNumbers(Parameters.Seed)
                Success = Me.RunTheSimulation()
            ElseIf (RunningDecisionRules) Then
                Success = Me.RunMultipleDecisionRulesSimulations()
            Else
                If Parameters.Seed <> 0 Then SeedRandomNumbers(Parameters.Seed)
                Success = Me.RunTheSimulation()
            End If

        Catch fex As ForecasterException
            Dim message = fex.Message

            If fex.InnerException IsNot Nothing Then
                ' The inner message is placed first, giving "inner" + CRLF + "outer".
                message = fex.InnerException.Message + vbCrLf + message
            End If ' fex.InnerException IsNot Nothing Then

            MyMsgBox(message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Exit Sub

        Catch expApp As ApplicationException
            ExceptionManager.Publish(expApp)
            MyMsgBox(expApp.Message & vbCrLf & vbCrLf & "1. FormProgress_Load", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Exit Sub
        Catch exp As Exception
            ExceptionManager.Publish(exp)
            MyMsgBox(exp.Message & vbCrLf & vbCrLf & "2. FormProgress_Load", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Exit Sub
        Finally
            ' Finally runs even after the Exit Sub in each Catch, so DialogResult is set on every
            ' path.
            If Success Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End Try
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Each run reseeds with the same Parameters.Seed, so every run sees the same random sequence.
    ''' A failed run returns False at once, and EndDecisionRulesSimulationRun returning True ends
    ''' with success. The loop exits when RunCount passes the limit: with a limit of 5, six runs
    ''' happen. CloneCalculate stops it after one run. Either exit leads to the message and False.
    ''' </summary>
    Public Function RunMultipleDecisionRulesSimulations() As Boolean
        Dim RunCount As Integer = 0
        Dim RunCountLimit As Integer = DecisionRulesSimulationRunLimit
        Dim ReturnValue As Boolean

        InitilizeDecisionRulesSimulations(MonteCarloTrials)

        While True
            RunCount += 1
            Me.LabelSimulationCount.Text = "Simulation Run Number " & RunCount.ToString

            StartDecisionRulesSimulationRun()

            ' -----------------------------
            ' Seed The Random Number Array
            '------------------------------
            SeedRandomNumbers(Parameters.Seed)
            ReturnValue = Me.RunTheSimulation(RunCount)

            If Not ReturnValue Then Return False

            ReturnValue = EndDecisionRulesSimulationRun()

            If ReturnValue Then Return True

            If RunCount > RunCountLimit OrElse CloneCalculate Then Exit While

        End While

        Dim message As String = "Simulation RunCount > RunCountLimit, RunCountLimit=" & RunCountLimit.ToString
        MyMsgBox(message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Debug.Print(message)
        Return False
    End Function

    ''' <summary>
    ''' TrialCounter starts at 0 and is incremented before use, so trials are labelled 1 to
    ''' NumberOfTrials. A count of 0 or less still runs one trial, because the exit test comes after
    ''' the first one.
    ''' </summary>
    Public Function RunTheSimulation(Optional ByVal RunCount As Integer = 0) As Boolean
        Dim TrialCounter As Integer
        Dim NumberOfTrials As Integer = MonteCarloTrials
        Dim MyMDI As FormMDI

        InitializeProgressBar(ProgressBarMonteCarlo, NumberOfTrials)
        SetProgressBarColor(ProgressBarMonteCarlo, Color.DodgerBlue)

        If RunningMarketSim Then
            Me.LabelSimulation.Text = "The Simulation Is Running This Many Trials: " & NumberOfTrials
            InitializeMarketSimulationParameters()
        ElseIf RunningDecisionRules Then
            Me.LabelSimulation.Text = "The Simulation Is Running"
        Else
            Me.LabelSimulation.Text = "The Simulation Is Running This Many Trials: " & NumberOfTrials
        End If

        MyMDI = FormMDI

        While True
            TrialCounter += 1

            BumpMonteCarloLabel(TrialCounter)
            BumpMonteCarloProgressBar()

            ' In decision-rules mode, a failed simulation run leaves the loop and returns True, so
            ' the caller's EndDecisionRulesSimulationRun still evaluates it. Without simulation
            ' data, it returns False. Every other failure sets up the results window and returns
            ' False.
            If Not MyMDI.CalculateForecast(False) Then
                If RunningDecisionRules AndAlso IsFailedSimulationRun() Then Exit While
                If RunningDecisionRules AndAlso SimulationDataExists = False Then Return False

                SetupMonteCarloResultsWindow(MonteCarloResults)
                Return False
            End If ' Not MyMDI.CalculateForecast()

            If RunningMarketSim Then
                ' New market parameters are prepared only after a successful trial, ready for the
                ' next one.
                SetNextMarketSimulationTrialParameters()
            End If ' RunningMarketSim

            ' CloneCalculate ends the loop after the first trial.
            If TrialCounter >= NumberOfTrials OrElse CloneCalculate Then Exit While
        End While

        MyMDI = Nothing
        Return True
    End Function

#End Region

End Class
