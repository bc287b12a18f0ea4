<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDisplay
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDisplay))
        Me.SplitContainerDisplay = New System.Windows.Forms.SplitContainer
        Me.TabControlCharts = New System.Windows.Forms.TabControl
        Me.TabPageLines = New System.Windows.Forms.TabPage
        Me.SplitContainerLinesChart = New System.Windows.Forms.SplitContainer
        Me.Chart1 = New SoftwareFX.ChartFX.Lite.Chart
        Me.PanelLineSelect = New System.Windows.Forms.Panel
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.CheckBoxLineRetireePayout = New System.Windows.Forms.CheckBox
        Me.CheckBoxLineOtherPayouts = New System.Windows.Forms.CheckBox
        Me.CheckBoxLineAdditions = New System.Windows.Forms.CheckBox
        Me.CheckBoxLineBalance = New System.Windows.Forms.CheckBox
        Me.TabPageArea = New System.Windows.Forms.TabPage
        Me.SplitContainerAreaChart = New System.Windows.Forms.SplitContainer
        Me.Chart2 = New SoftwareFX.ChartFX.Lite.Chart
        Me.TabPagePie = New System.Windows.Forms.TabPage
        Me.Chart3 = New SoftwareFX.ChartFX.Lite.Chart
        Me.TabPageChartHelp = New System.Windows.Forms.TabPage
        Me.RichTextBoxChartHelp = New System.Windows.Forms.RichTextBox
        Me.TabControlGrids = New System.Windows.Forms.TabControl
        Me.TabPageResults = New System.Windows.Forms.TabPage
        Me.DataGridViewResults = New System.Windows.Forms.DataGridView
        Me.TabPageJournal = New System.Windows.Forms.TabPage
        Me.DataGridViewJournal = New System.Windows.Forms.DataGridView
        Me.TabPageHelp = New System.Windows.Forms.TabPage
        Me.RichTextBoxHelp = New System.Windows.Forms.RichTextBox
        Me.SplitContainerDisplay.Panel1.SuspendLayout()
        Me.SplitContainerDisplay.Panel2.SuspendLayout()
        Me.SplitContainerDisplay.SuspendLayout()
        Me.TabControlCharts.SuspendLayout()
        Me.TabPageLines.SuspendLayout()
        Me.SplitContainerLinesChart.Panel1.SuspendLayout()
        Me.SplitContainerLinesChart.Panel2.SuspendLayout()
        Me.SplitContainerLinesChart.SuspendLayout()
        Me.PanelLineSelect.SuspendLayout()
        Me.TabPageArea.SuspendLayout()
        Me.SplitContainerAreaChart.Panel1.SuspendLayout()
        Me.SplitContainerAreaChart.SuspendLayout()
        Me.TabPagePie.SuspendLayout()
        Me.TabPageChartHelp.SuspendLayout()
        Me.TabControlGrids.SuspendLayout()
        Me.TabPageResults.SuspendLayout()
        CType(Me.DataGridViewResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageJournal.SuspendLayout()
        CType(Me.DataGridViewJournal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageHelp.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainerDisplay
        '
        Me.SplitContainerDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerDisplay.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerDisplay.IsSplitterFixed = True
        Me.SplitContainerDisplay.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerDisplay.Name = "SplitContainerDisplay"
        Me.SplitContainerDisplay.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerDisplay.Panel1
        '
        Me.SplitContainerDisplay.Panel1.Controls.Add(Me.TabControlCharts)
        Me.SplitContainerDisplay.Panel1MinSize = 50
        '
        'SplitContainerDisplay.Panel2
        '
        Me.SplitContainerDisplay.Panel2.Controls.Add(Me.TabControlGrids)
        Me.SplitContainerDisplay.Size = New System.Drawing.Size(696, 484)
        Me.SplitContainerDisplay.SplitterDistance = 200
        Me.SplitContainerDisplay.TabIndex = 0
        Me.SplitContainerDisplay.Text = "SplitContainer1"
        '
        'TabControlCharts
        '
        Me.TabControlCharts.Controls.Add(Me.TabPageLines)
        Me.TabControlCharts.Controls.Add(Me.TabPageArea)
        Me.TabControlCharts.Controls.Add(Me.TabPagePie)
        Me.TabControlCharts.Controls.Add(Me.TabPageChartHelp)
        Me.TabControlCharts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlCharts.Location = New System.Drawing.Point(0, 0)
        Me.TabControlCharts.Multiline = True
        Me.TabControlCharts.Name = "TabControlCharts"
        Me.TabControlCharts.SelectedIndex = 0
        Me.TabControlCharts.Size = New System.Drawing.Size(696, 200)
        Me.TabControlCharts.TabIndex = 0
        '
        'TabPageLines
        '
        Me.TabPageLines.Controls.Add(Me.SplitContainerLinesChart)
        Me.TabPageLines.Location = New System.Drawing.Point(4, 22)
        Me.TabPageLines.Name = "TabPageLines"
        Me.TabPageLines.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageLines.Size = New System.Drawing.Size(688, 174)
        Me.TabPageLines.TabIndex = 0
        Me.TabPageLines.Text = "Line Chart"
        '
        'SplitContainerLinesChart
        '
        Me.SplitContainerLinesChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerLinesChart.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainerLinesChart.IsSplitterFixed = True
        Me.SplitContainerLinesChart.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainerLinesChart.Name = "SplitContainerLinesChart"
        '
        'SplitContainerLinesChart.Panel1
        '
        Me.SplitContainerLinesChart.Panel1.Controls.Add(Me.Chart1)
        '
        'SplitContainerLinesChart.Panel2
        '
        Me.SplitContainerLinesChart.Panel2.Controls.Add(Me.PanelLineSelect)
        Me.SplitContainerLinesChart.Panel2MinSize = 102
        Me.SplitContainerLinesChart.Size = New System.Drawing.Size(682, 168)
        Me.SplitContainerLinesChart.SplitterDistance = 579
        Me.SplitContainerLinesChart.SplitterWidth = 1
        Me.SplitContainerLinesChart.TabIndex = 0
        Me.SplitContainerLinesChart.Text = "SplitContainer1"
        '
        'Chart1
        '
        Me.Chart1.Border = False
        Me.Chart1.BorderObject = New SoftwareFX.ChartFX.Lite.DefaultBorder(SoftwareFX.ChartFX.Lite.BorderType.Raised, System.Drawing.SystemColors.Control)
        Me.Chart1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Chart1.Gallery = SoftwareFX.ChartFX.Lite.Gallery.Lines
        Me.Chart1.LineWidth = 3
        Me.Chart1.Location = New System.Drawing.Point(0, 0)
        Me.Chart1.MarkerShape = SoftwareFX.ChartFX.Lite.MarkerShape.None
        Me.Chart1.Name = "Chart1"
        Me.Chart1.NSeries = 1
        Me.Chart1.Size = New System.Drawing.Size(579, 168)
        Me.Chart1.TabIndex = 4
        '
        'PanelLineSelect
        '
        Me.PanelLineSelect.Controls.Add(Me.Label5)
        Me.PanelLineSelect.Controls.Add(Me.Label6)
        Me.PanelLineSelect.Controls.Add(Me.Label7)
        Me.PanelLineSelect.Controls.Add(Me.Label8)
        Me.PanelLineSelect.Controls.Add(Me.CheckBoxLineRetireePayout)
        Me.PanelLineSelect.Controls.Add(Me.CheckBoxLineOtherPayouts)
        Me.PanelLineSelect.Controls.Add(Me.CheckBoxLineAdditions)
        Me.PanelLineSelect.Controls.Add(Me.CheckBoxLineBalance)
        Me.PanelLineSelect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelLineSelect.Location = New System.Drawing.Point(0, 0)
        Me.PanelLineSelect.Name = "PanelLineSelect"
        Me.PanelLineSelect.Size = New System.Drawing.Size(102, 168)
        Me.PanelLineSelect.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(29, 115)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Retiree Payout"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(29, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(74, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Other Payouts"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(29, 60)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(50, 13)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Additions"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(29, 33)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(46, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Balance"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBoxLineRetireePayout
        '
        Me.CheckBoxLineRetireePayout.BackColor = System.Drawing.Color.Gold
        Me.CheckBoxLineRetireePayout.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxLineRetireePayout.Checked = True
        Me.CheckBoxLineRetireePayout.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxLineRetireePayout.Location = New System.Drawing.Point(3, 111)
        Me.CheckBoxLineRetireePayout.Name = "CheckBoxLineRetireePayout"
        Me.CheckBoxLineRetireePayout.Size = New System.Drawing.Size(25, 25)
        Me.CheckBoxLineRetireePayout.TabIndex = 3
        Me.CheckBoxLineRetireePayout.UseVisualStyleBackColor = False
        '
        'CheckBoxLineOtherPayouts
        '
        Me.CheckBoxLineOtherPayouts.BackColor = System.Drawing.Color.Tomato
        Me.CheckBoxLineOtherPayouts.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxLineOtherPayouts.Checked = True
        Me.CheckBoxLineOtherPayouts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxLineOtherPayouts.Location = New System.Drawing.Point(3, 84)
        Me.CheckBoxLineOtherPayouts.Name = "CheckBoxLineOtherPayouts"
        Me.CheckBoxLineOtherPayouts.Size = New System.Drawing.Size(25, 25)
        Me.CheckBoxLineOtherPayouts.TabIndex = 2
        Me.CheckBoxLineOtherPayouts.UseVisualStyleBackColor = False
        '
        'CheckBoxLineAdditions
        '
        Me.CheckBoxLineAdditions.BackColor = System.Drawing.Color.Lime
        Me.CheckBoxLineAdditions.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxLineAdditions.Checked = True
        Me.CheckBoxLineAdditions.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxLineAdditions.Location = New System.Drawing.Point(3, 57)
        Me.CheckBoxLineAdditions.Name = "CheckBoxLineAdditions"
        Me.CheckBoxLineAdditions.Size = New System.Drawing.Size(25, 25)
        Me.CheckBoxLineAdditions.TabIndex = 1
        Me.CheckBoxLineAdditions.UseVisualStyleBackColor = False
        '
        'CheckBoxLineBalance
        '
        Me.CheckBoxLineBalance.BackColor = System.Drawing.Color.DodgerBlue
        Me.CheckBoxLineBalance.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxLineBalance.Checked = True
        Me.CheckBoxLineBalance.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxLineBalance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxLineBalance.Location = New System.Drawing.Point(3, 30)
        Me.CheckBoxLineBalance.Name = "CheckBoxLineBalance"
        Me.CheckBoxLineBalance.Size = New System.Drawing.Size(25, 25)
        Me.CheckBoxLineBalance.TabIndex = 0
        Me.CheckBoxLineBalance.UseVisualStyleBackColor = False
        '
        'TabPageArea
        '
        Me.TabPageArea.Controls.Add(Me.SplitContainerAreaChart)
        Me.TabPageArea.Location = New System.Drawing.Point(4, 22)
        Me.TabPageArea.Name = "TabPageArea"
        Me.TabPageArea.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageArea.Size = New System.Drawing.Size(688, 174)
        Me.TabPageArea.TabIndex = 1
        Me.TabPageArea.Text = "Area Chart"
        '
        'SplitContainerAreaChart
        '
        Me.SplitContainerAreaChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerAreaChart.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainerAreaChart.IsSplitterFixed = True
        Me.SplitContainerAreaChart.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainerAreaChart.Name = "SplitContainerAreaChart"
        '
        'SplitContainerAreaChart.Panel1
        '
        Me.SplitContainerAreaChart.Panel1.Controls.Add(Me.Chart2)
        Me.SplitContainerAreaChart.Panel2Collapsed = True
        Me.SplitContainerAreaChart.Panel2MinSize = 102
        Me.SplitContainerAreaChart.Size = New System.Drawing.Size(682, 168)
        Me.SplitContainerAreaChart.SplitterDistance = 579
        Me.SplitContainerAreaChart.SplitterWidth = 1
        Me.SplitContainerAreaChart.TabIndex = 0
        Me.SplitContainerAreaChart.Text = "SplitContainer2"
        '
        'Chart2
        '
        Me.Chart2.Border = False
        Me.Chart2.BorderObject = New SoftwareFX.ChartFX.Lite.DefaultBorder(SoftwareFX.ChartFX.Lite.BorderType.Raised, System.Drawing.SystemColors.Control)
        Me.Chart2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Chart2.Gallery = SoftwareFX.ChartFX.Lite.Gallery.StackArea
        Me.Chart2.LineWidth = 3
        Me.Chart2.Location = New System.Drawing.Point(0, 0)
        Me.Chart2.Name = "Chart2"
        Me.Chart2.NSeries = 1
        Me.Chart2.Size = New System.Drawing.Size(682, 168)
        Me.Chart2.TabIndex = 5
        '
        'TabPagePie
        '
        Me.TabPagePie.Controls.Add(Me.Chart3)
        Me.TabPagePie.Location = New System.Drawing.Point(4, 22)
        Me.TabPagePie.Name = "TabPagePie"
        Me.TabPagePie.Size = New System.Drawing.Size(688, 174)
        Me.TabPagePie.TabIndex = 3
        Me.TabPagePie.Text = "Pie Chart"
        '
        'Chart3
        '
        Me.Chart3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Chart3.Gallery = SoftwareFX.ChartFX.Lite.Gallery.Pie
        Me.Chart3.LineWidth = 3
        Me.Chart3.Location = New System.Drawing.Point(0, 0)
        Me.Chart3.Name = "Chart3"
        Me.Chart3.NSeries = 1
        Me.Chart3.Size = New System.Drawing.Size(688, 174)
        Me.Chart3.TabIndex = 1
        '
        'TabPageChartHelp
        '
        Me.TabPageChartHelp.Controls.Add(Me.RichTextBoxChartHelp)
        Me.TabPageChartHelp.Location = New System.Drawing.Point(4, 22)
        Me.TabPageChartHelp.Name = "TabPageChartHelp"
        Me.TabPageChartHelp.Size = New System.Drawing.Size(688, 174)
        Me.TabPageChartHelp.TabIndex = 2
        Me.TabPageChartHelp.Text = "Help"
        '
        'RichTextBoxChartHelp
        '
        Me.RichTextBoxChartHelp.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.RichTextBoxChartHelp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBoxChartHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBoxChartHelp.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBoxChartHelp.Name = "RichTextBoxChartHelp"
        Me.RichTextBoxChartHelp.ReadOnly = True
        Me.RichTextBoxChartHelp.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.RichTextBoxChartHelp.Size = New System.Drawing.Size(688, 174)
        Me.RichTextBoxChartHelp.TabIndex = 0
        Me.RichTextBoxChartHelp.Text = ""
        '
        'TabControlGrids
        '
        Me.TabControlGrids.Controls.Add(Me.TabPageResults)
        Me.TabControlGrids.Controls.Add(Me.TabPageJournal)
        Me.TabControlGrids.Controls.Add(Me.TabPageHelp)
        Me.TabControlGrids.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlGrids.Location = New System.Drawing.Point(0, 0)
        Me.TabControlGrids.Name = "TabControlGrids"
        Me.TabControlGrids.SelectedIndex = 0
        Me.TabControlGrids.Size = New System.Drawing.Size(696, 280)
        Me.TabControlGrids.TabIndex = 0
        '
        'TabPageResults
        '
        Me.TabPageResults.Controls.Add(Me.DataGridViewResults)
        Me.TabPageResults.Location = New System.Drawing.Point(4, 22)
        Me.TabPageResults.Name = "TabPageResults"
        Me.TabPageResults.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageResults.Size = New System.Drawing.Size(688, 254)
        Me.TabPageResults.TabIndex = 0
        Me.TabPageResults.Text = "Year End Results"
        '
        'DataGridViewResults
        '
        Me.DataGridViewResults.AllowUserToAddRows = False
        Me.DataGridViewResults.AllowUserToDeleteRows = False
        Me.DataGridViewResults.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle1.FormatProvider = New System.Globalization.CultureInfo("en-US")
        Me.DataGridViewResults.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewResults.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewResults.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridViewResults.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.DataGridViewResults.GridColor = System.Drawing.Color.Silver
        Me.DataGridViewResults.Location = New System.Drawing.Point(3, 3)
        Me.DataGridViewResults.Margin = New System.Windows.Forms.Padding(0)
        Me.DataGridViewResults.Name = "DataGridViewResults"
        Me.DataGridViewResults.ReadOnly = True
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Black
        Me.DataGridViewResults.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewResults.RowHeadersVisible = False
        Me.DataGridViewResults.RowHeadersWidth = 4
        Me.DataGridViewResults.RowTemplate.Height = 24
        Me.DataGridViewResults.Size = New System.Drawing.Size(682, 248)
        Me.DataGridViewResults.TabIndex = 1
        '
        'TabPageJournal
        '
        Me.TabPageJournal.Controls.Add(Me.DataGridViewJournal)
        Me.TabPageJournal.Location = New System.Drawing.Point(4, 22)
        Me.TabPageJournal.Name = "TabPageJournal"
        Me.TabPageJournal.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageJournal.Size = New System.Drawing.Size(688, 254)
        Me.TabPageJournal.TabIndex = 1
        Me.TabPageJournal.Text = " Transaction Journal"
        '
        'DataGridViewJournal
        '
        Me.DataGridViewJournal.AllowUserToAddRows = False
        Me.DataGridViewJournal.AllowUserToDeleteRows = False
        Me.DataGridViewJournal.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle4.FormatProvider = New System.Globalization.CultureInfo("en-US")
        Me.DataGridViewJournal.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridViewJournal.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewJournal.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewJournal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewJournal.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridViewJournal.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.DataGridViewJournal.GridColor = System.Drawing.Color.Silver
        Me.DataGridViewJournal.Location = New System.Drawing.Point(3, 3)
        Me.DataGridViewJournal.Margin = New System.Windows.Forms.Padding(0)
        Me.DataGridViewJournal.Name = "DataGridViewJournal"
        Me.DataGridViewJournal.ReadOnly = True
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.Black
        Me.DataGridViewJournal.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridViewJournal.RowHeadersVisible = False
        Me.DataGridViewJournal.RowHeadersWidth = 4
        Me.DataGridViewJournal.RowTemplate.Height = 24
        Me.DataGridViewJournal.Size = New System.Drawing.Size(682, 248)
        Me.DataGridViewJournal.TabIndex = 1
        '
        'TabPageHelp
        '
        Me.TabPageHelp.Controls.Add(Me.RichTextBoxHelp)
        Me.TabPageHelp.Location = New System.Drawing.Point(4, 22)
        Me.TabPageHelp.Name = "TabPageHelp"
        Me.TabPageHelp.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageHelp.Size = New System.Drawing.Size(688, 254)
        Me.TabPageHelp.TabIndex = 2
        Me.TabPageHelp.Text = "Help"
        '
        'RichTextBoxHelp
        '
        Me.RichTextBoxHelp.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.RichTextBoxHelp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBoxHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBoxHelp.Location = New System.Drawing.Point(3, 3)
        Me.RichTextBoxHelp.Name = "RichTextBoxHelp"
        Me.RichTextBoxHelp.ReadOnly = True
        Me.RichTextBoxHelp.Size = New System.Drawing.Size(682, 248)
        Me.RichTextBoxHelp.TabIndex = 0
        Me.RichTextBoxHelp.Text = ""
        '
        'FormDisplay
        '
        Me.ClientSize = New System.Drawing.Size(696, 484)
        Me.Controls.Add(Me.SplitContainerDisplay)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormDisplay"
        Me.SplitContainerDisplay.Panel1.ResumeLayout(False)
        Me.SplitContainerDisplay.Panel2.ResumeLayout(False)
        Me.SplitContainerDisplay.ResumeLayout(False)
        Me.TabControlCharts.ResumeLayout(False)
        Me.TabPageLines.ResumeLayout(False)
        Me.SplitContainerLinesChart.Panel1.ResumeLayout(False)
        Me.SplitContainerLinesChart.Panel2.ResumeLayout(False)
        Me.SplitContainerLinesChart.ResumeLayout(False)
        Me.PanelLineSelect.ResumeLayout(False)
        Me.PanelLineSelect.PerformLayout()
        Me.TabPageArea.ResumeLayout(False)
        Me.SplitContainerAreaChart.Panel1.ResumeLayout(False)
        Me.SplitContainerAreaChart.ResumeLayout(False)
        Me.TabPagePie.ResumeLayout(False)
        Me.TabPageChartHelp.ResumeLayout(False)
        Me.TabControlGrids.ResumeLayout(False)
        Me.TabPageResults.ResumeLayout(False)
        CType(Me.DataGridViewResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageJournal.ResumeLayout(False)
        CType(Me.DataGridViewJournal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageHelp.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainerDisplay As System.Windows.Forms.SplitContainer
    Friend WithEvents TabControlGrids As System.Windows.Forms.TabControl
    Friend WithEvents TabPageResults As System.Windows.Forms.TabPage
    Friend WithEvents TabPageJournal As System.Windows.Forms.TabPage
    Friend WithEvents DataGridViewJournal As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewResults As System.Windows.Forms.DataGridView
    Friend WithEvents TabPageHelp As System.Windows.Forms.TabPage
    Friend WithEvents RichTextBoxHelp As System.Windows.Forms.RichTextBox
    Friend WithEvents TabControlCharts As System.Windows.Forms.TabControl
    Friend WithEvents TabPageLines As System.Windows.Forms.TabPage
    Friend WithEvents TabPageArea As System.Windows.Forms.TabPage
    Friend WithEvents TabPageChartHelp As System.Windows.Forms.TabPage
    Friend WithEvents RichTextBoxChartHelp As System.Windows.Forms.RichTextBox
    Friend WithEvents TabPagePie As System.Windows.Forms.TabPage
    Friend WithEvents Chart3 As SoftwareFX.ChartFX.Lite.Chart
    Friend WithEvents SplitContainerLinesChart As System.Windows.Forms.SplitContainer
    Friend WithEvents Chart1 As SoftwareFX.ChartFX.Lite.Chart
    Friend WithEvents PanelLineSelect As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxLineRetireePayout As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxLineOtherPayouts As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxLineAdditions As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxLineBalance As System.Windows.Forms.CheckBox
    Friend WithEvents SplitContainerAreaChart As System.Windows.Forms.SplitContainer
    Friend WithEvents Chart2 As SoftwareFX.ChartFX.Lite.Chart
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class
