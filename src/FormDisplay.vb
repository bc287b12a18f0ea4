''' <summary>
''' Shows the results of one PlanItem in a form with two grids, help text and three charts, all
''' filled by calls into the PlanItem held in DisplayObject. Load reads LeftLocation and
''' TopLocation, so they must be set before the form is shown. PlotObjectData fills the grids and
''' charts and then sets ChartsReady, after which toggling a line checkbox redraws the first chart.
''' On activation the form refreshes the export menu and may warn that results are stale. On close
''' it passes itself to CloseOneCalculationDisplay unless ProgramIsClosingForm is set.
''' </summary>
Friend Class FormDisplay
    Inherits System.Windows.Forms.Form
    Private mLeftLocation As Integer
    Private mTopLocation As Integer
    Private mPieChartDataPoints As Integer
    Private mDisplayObject As PlanItem
    Private mTsmi As System.Windows.Forms.ToolStripMenuItem
    Private mWindowsMenu As System.Windows.Forms.ToolStripMenuItem
    Private mProgramIsClosingForm As Boolean = False
    ''' <summary>
    ''' Stays False until PlotObjectData has drawn all three charts. The checkbox handlers test it,
    ''' so checkbox changes made before that point draw nothing.
    ''' </summary>
    Private ChartsReady As Boolean = False
    ''' <summary>
    ''' Highest pie point count that still gets the base splitter distance of 200.
    ''' </summary>
    Private ScalingThreshold As Integer = 3

    Public Property LeftLocation() As Integer
        Get
            Return mLeftLocation
        End Get
        Set(ByVal Value As Integer)
            mLeftLocation = Value
        End Set
    End Property
    Public Property TopLocation() As Integer
        Get
            Return mTopLocation
        End Get
        Set(ByVal Value As Integer)
            mTopLocation = Value
        End Set
    End Property
    Public Property PieChartDataPoints() As Integer
        Get
            Return mPieChartDataPoints
        End Get
        Set(ByVal Value As Integer)
            mPieChartDataPoints = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, FormClosed returns before calling CloseOneCalculationDisplay.
    ''' </summary>
    Public Property ProgramIsClosingForm() As Boolean
        Get
            Return mProgramIsClosingForm
        End Get
        Set(ByVal Value As Boolean)
            mProgramIsClosingForm = Value
        End Set
    End Property

    Public Property DisplayObject() As PlanItem
        Get
            Return mDisplayObject
        End Get
        Set(ByVal Value As PlanItem)
            mDisplayObject = Value
        End Set
    End Property

    Public Property WindowsMenu() As System.Windows.Forms.ToolStripMenuItem
        Get
            Return mWindowsMenu
        End Get
        Set(ByVal Value As System.Windows.Forms.ToolStripMenuItem)
            mWindowsMenu = Value
        End Set
    End Property

    Public Property Tsmi() As System.Windows.Forms.ToolStripMenuItem
        Get
            Return mTsmi
        End Get
        Set(ByVal Value As System.Windows.Forms.ToolStripMenuItem)
            mTsmi = Value
        End Set
    End Property

    Private Sub FormDisplay_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Call UpdateExportMenu(mDisplayObject)
        ' The stale-results warning appears only when results are marked invalid and no simulation
        ' is running. The two empty Case branches exempt the Monte Carlo and decision-rule result
        ' types. mDisplayObject must already be assigned, because ObjectType is read from it.
        If CalculationResultsInvalid = True AndAlso SimulationActive = False Then
            Select Case mDisplayObject.ObjectType
                Case "decisionrulesresults"
                Case "montecarloresults"
                Case Else
                    MyMsgBox("Your current calculated charts and tables are no longer valid" & vbCrLf & _
                    "because of your changes to parameter values for the simulation run." & vbCrLf & vbCrLf & _
                    "Please click the ""Calculate"" button again.", MsgBoxStyle.Critical, _
                                "Forecaster", MessageBoxButtons.OK)

            End Select
        End If
    End Sub

    Public Sub PlotObjectData()
        ' When xxFlag is set nothing is filled in and ChartsReady stays False, so the checkbox
        ' handlers never redraw.
        If xxFlag = True Then
            Return
        End If
        Me.Text = mDisplayObject.Title
        mDisplayObject.PopulateResultGrid(Me.DataGridViewResults)
        mDisplayObject.PopulateJournalGrid(Me.DataGridViewJournal)
        mDisplayObject.PopulateHelpTextBox(Me.RichTextBoxHelp, Me.RichTextBoxChartHelp)
        mDisplayObject.SetGridTabLabels(Me.TabControlGrids)
        mDisplayObject.SetChartTabLabels(Me.TabControlCharts)

        Call mDisplayObject.DrawChartOne(Chart1, Me)

        Call mDisplayObject.DrawChartTwo(Chart2, Me)

        Call mDisplayObject.DrawChartThree(Chart3, Me)
        ' Set only after all three charts exist, so the checkbox handlers redraw a chart that has
        ' already been built once.
        ChartsReady = True

        ' These two result types collapse the second panel of both the line-chart and area-chart
        ' split containers.
        If mDisplayObject.ObjectType = "montecarloresults" Then
            SplitContainerLinesChart.Panel2Collapsed = True
            SplitContainerAreaChart.Panel2Collapsed = True
        End If

        If mDisplayObject.ObjectType = "decisionrulesresults" Then
            SplitContainerLinesChart.Panel2Collapsed = True
            SplitContainerAreaChart.Panel2Collapsed = True
        End If

        ' Because ChartsReady is already True here, unchecking a box that is checked raises
        ' CheckBoxLine_CheckedChanged and redraws chart one.
        If mDisplayObject.ObjectType = "pension" Then
            CheckBoxLineBalance.Checked = False
            CheckBoxLineBalance.Visible = False
            Label8.Visible = False
        End If
    End Sub

    Private Sub DataGridViewResults_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridViewResults.Resize
        Call ResizeColWidths(DataGridViewResults)
    End Sub
    Private Sub DataGridViewJournal_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridViewJournal.Resize
        Call ResizeColWidths(DataGridViewJournal)
    End Sub
    Private Sub FormDisplay_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If mProgramIsClosingForm = True Then Return

        Call CloseOneCalculationDisplay(Me, False)
    End Sub

    ''' <summary>
    ''' Clearing every selection as soon as it changes keeps both grids display-only, so no row or
    ''' cell stays highlighted.
    ''' </summary>
    Private Sub DataGridViewJournal_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridViewJournal.SelectionChanged
        DataGridViewJournal.ClearSelection()
    End Sub

    Private Sub DataGridViewResults_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridViewResults.SelectionChanged
        DataGridViewResults.ClearSelection()
    End Sub

    ''' <summary>
    ''' Returns how many of the four line checkboxes are ticked, from 0 to 4. The function name acts
    ''' as the accumulator.
    ''' </summary>
    Public Function CountLineCheckboxes() As Integer
        CountLineCheckboxes = 0
        If CheckBoxLineBalance.Checked = True Then CountLineCheckboxes += 1
        If CheckBoxLineAdditions.Checked = True Then CountLineCheckboxes += 1
        If CheckBoxLineOtherPayouts.Checked = True Then CountLineCheckboxes += 1
        If CheckBoxLineRetireePayout.Checked = True Then CountLineCheckboxes += 1
    End Function

    Private Sub CheckBoxLine_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxLineBalance.CheckedChanged, CheckBoxLineAdditions.CheckedChanged, CheckBoxLineOtherPayouts.CheckedChanged, CheckBoxLineRetireePayout.CheckedChanged
        If ChartsReady = True Then
            Call mDisplayObject.DrawChartOne(Chart1, Me)
        End If
    End Sub

    Private Sub CheckBoxArea_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If ChartsReady = True Then
            Call mDisplayObject.DrawChartTwo(Chart2, Me)
        End If
    End Sub

    ''' <summary>
    ''' Places the form at the stored location and copies its size from MDIChildOutline. WindowState
    ''' is then forced to Normal so those values take effect.
    ''' </summary>
    Private Sub FormDisplay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Top = mTopLocation
        Me.Left = mLeftLocation
        Me.Height = MDIChildOutline.Height
        Me.Width = MDIChildOutline.Width

        Me.WindowState = System.Windows.Forms.FormWindowState.Normal


        ' The first three line checkboxes share CheckboxSize1, while the retiree payout box uses
        ' CheckboxSize2.
        Me.CheckBoxLineBalance.Size = CheckboxSize1
        Me.CheckBoxLineAdditions.Size = CheckboxSize1
        Me.CheckBoxLineOtherPayouts.Size = CheckboxSize1
        Me.CheckBoxLineRetireePayout.Size = CheckboxSize2
    End Sub


    Private Sub TabControlCharts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlCharts.SelectedIndexChanged
        If Me.TabControlCharts.SelectedTab.Name = "TabPagePie" AndAlso _
            mPieChartDataPoints > ScalingThreshold Then
            ' The splitter grows by 10 for each pie point above the threshold. For example, 7
            ' points with a threshold of 3 gives 200 + 4 * 10 = 240. A pie tab with 3 or fewer
            ' points falls through to the type checks below. For a Monte Carlo result those checks
            ' leave the splitter where it was.
            Me.SplitContainerDisplay.SplitterDistance = 200 + (mPieChartDataPoints - ScalingThreshold) * 10
        ElseIf mDisplayObject.ObjectType = "montecarloresults" Then

        ElseIf mDisplayObject.ObjectType = "decisionrulesresults" AndAlso _
            TabControlCharts.SelectedIndex <> 0 Then
            ' For decision-rule results only tabs other than the first reset the splitter.
            ' Selecting tab 0 leaves the distance unchanged.
            SplitContainerDisplay.SplitterDistance = 200

        Else
            ' Every other case resets the splitter to the base distance of 200.
            SplitContainerDisplay.SplitterDistance = 200
        End If

    End Sub
End Class
