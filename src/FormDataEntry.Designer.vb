Partial Class FormDataEntry
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDataEntry))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label56 = New System.Windows.Forms.Label
        Me.ButtonReset = New System.Windows.Forms.Button
        Me.Label43 = New System.Windows.Forms.Label
        Me.CheckBoxFreezingEnabled = New System.Windows.Forms.CheckBox
        Me.CheckBoxProsperityEnabled = New System.Windows.Forms.CheckBox
        Me.CheckBoxPreservationEnabled = New System.Windows.Forms.CheckBox
        Me.DrRaise = New System.Windows.Forms.TextBox
        Me.LabelDrRaise = New System.Windows.Forms.Label
        Me.DrFall = New System.Windows.Forms.TextBox
        Me.LabelDrFall = New System.Windows.Forms.Label
        Me.DrCut = New System.Windows.Forms.TextBox
        Me.LabelDrCut = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBox12 = New System.Windows.Forms.TextBox
        Me.TextBox13 = New System.Windows.Forms.TextBox
        Me.TextBox14 = New System.Windows.Forms.TextBox
        Me.TextBox15 = New System.Windows.Forms.TextBox
        Me.TextBox16 = New System.Windows.Forms.TextBox
        Me.TextBox17 = New System.Windows.Forms.TextBox
        Me.DrExceeds = New System.Windows.Forms.TextBox
        Me.DrSuccessRate = New System.Windows.Forms.TextBox
        Me.Label44 = New System.Windows.Forms.Label
        Me.Label45 = New System.Windows.Forms.Label
        Me.Label46 = New System.Windows.Forms.Label
        Me.Label47 = New System.Windows.Forms.Label
        Me.Label48 = New System.Windows.Forms.Label
        Me.Label49 = New System.Windows.Forms.Label
        Me.Label50 = New System.Windows.Forms.Label
        Me.Label51 = New System.Windows.Forms.Label
        Me.Label52 = New System.Windows.Forms.Label
        Me.Label53 = New System.Windows.Forms.Label
        Me.LabelDrExceeds = New System.Windows.Forms.Label
        Me.Label58 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label55 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.McsTargetValue = New System.Windows.Forms.Label
        Me.McsStartingvalue = New System.Windows.Forms.Label
        Me.McsTrials = New System.Windows.Forms.TextBox
        Me.McsSeed = New System.Windows.Forms.TextBox
        Me.McsCOLA95variance = New System.Windows.Forms.TextBox
        Me.McsCOLA68variance = New System.Windows.Forms.TextBox
        Me.McsROI95variance = New System.Windows.Forms.TextBox
        Me.McsROI68variance = New System.Windows.Forms.TextBox
        Me.McsExpensebudget = New System.Windows.Forms.TextBox
        Me.McsCOLAmean = New System.Windows.Forms.TextBox
        Me.McsROImean = New System.Windows.Forms.TextBox
        Me.McsRunTime = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.LabelUsePositiveNumber = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.McsTargetValueLabel = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label40 = New System.Windows.Forms.Label
        Me.Label41 = New System.Windows.Forms.Label
        Me.Label42 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.CancelToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.BackToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.MoreToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.FinishToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.AssignSequenceToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.DefaultSequenceToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.MonteCarloToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.DecisionRulesToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.DataEntryRichTextBox = New System.Windows.Forms.RichTextBox
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.CancelToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.EditToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.Label39 = New System.Windows.Forms.Label
        Me.Label38 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.TextBox6 = New System.Windows.Forms.TextBox
        Me.TextBox7 = New System.Windows.Forms.TextBox
        Me.TextBox8 = New System.Windows.Forms.TextBox
        Me.TextBox9 = New System.Windows.Forms.TextBox
        Me.TextBox10 = New System.Windows.Forms.TextBox
        Me.TextBox11 = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label32 = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label35 = New System.Windows.Forms.Label
        Me.Label36 = New System.Windows.Forms.Label
        Me.Label37 = New System.Windows.Forms.Label
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(492, 581)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel5)
        Me.TabPage1.Controls.Add(Me.Panel3)
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Controls.Add(Me.ToolStrip1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(484, 555)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Data"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label56)
        Me.Panel5.Controls.Add(Me.ButtonReset)
        Me.Panel5.Controls.Add(Me.Label43)
        Me.Panel5.Controls.Add(Me.CheckBoxFreezingEnabled)
        Me.Panel5.Controls.Add(Me.CheckBoxProsperityEnabled)
        Me.Panel5.Controls.Add(Me.CheckBoxPreservationEnabled)
        Me.Panel5.Controls.Add(Me.DrRaise)
        Me.Panel5.Controls.Add(Me.LabelDrRaise)
        Me.Panel5.Controls.Add(Me.DrFall)
        Me.Panel5.Controls.Add(Me.LabelDrFall)
        Me.Panel5.Controls.Add(Me.DrCut)
        Me.Panel5.Controls.Add(Me.LabelDrCut)
        Me.Panel5.Controls.Add(Me.Label2)
        Me.Panel5.Controls.Add(Me.TextBox12)
        Me.Panel5.Controls.Add(Me.TextBox13)
        Me.Panel5.Controls.Add(Me.TextBox14)
        Me.Panel5.Controls.Add(Me.TextBox15)
        Me.Panel5.Controls.Add(Me.TextBox16)
        Me.Panel5.Controls.Add(Me.TextBox17)
        Me.Panel5.Controls.Add(Me.DrExceeds)
        Me.Panel5.Controls.Add(Me.DrSuccessRate)
        Me.Panel5.Controls.Add(Me.Label44)
        Me.Panel5.Controls.Add(Me.Label45)
        Me.Panel5.Controls.Add(Me.Label46)
        Me.Panel5.Controls.Add(Me.Label47)
        Me.Panel5.Controls.Add(Me.Label48)
        Me.Panel5.Controls.Add(Me.Label49)
        Me.Panel5.Controls.Add(Me.Label50)
        Me.Panel5.Controls.Add(Me.Label51)
        Me.Panel5.Controls.Add(Me.Label52)
        Me.Panel5.Controls.Add(Me.Label53)
        Me.Panel5.Controls.Add(Me.LabelDrExceeds)
        Me.Panel5.Controls.Add(Me.Label58)
        Me.Panel5.Location = New System.Drawing.Point(5, 29)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(476, 115)
        Me.Panel5.TabIndex = 5
        Me.Panel5.Visible = False
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label56.Location = New System.Drawing.Point(16, 96)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(272, 13)
        Me.Label56.TabIndex = 43
        Me.Label56.Text = "Change this to adjust the payout starting value"
        '
        'ButtonReset
        '
        Me.ButtonReset.Location = New System.Drawing.Point(3, 41)
        Me.ButtonReset.Name = "ButtonReset"
        Me.ButtonReset.Size = New System.Drawing.Size(38, 28)
        Me.ButtonReset.TabIndex = 42
        Me.ButtonReset.Text = "Reset"
        Me.ButtonReset.UseVisualStyleBackColor = True
        Me.ButtonReset.Visible = False
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(14, 7)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(265, 13)
        Me.Label43.TabIndex = 41
        Me.Label43.Text = "Change these to adjust the payout final value"
        '
        'CheckBoxFreezingEnabled
        '
        Me.CheckBoxFreezingEnabled.AutoSize = True
        Me.CheckBoxFreezingEnabled.Location = New System.Drawing.Point(47, 71)
        Me.CheckBoxFreezingEnabled.Name = "CheckBoxFreezingEnabled"
        Me.CheckBoxFreezingEnabled.Size = New System.Drawing.Size(189, 17)
        Me.CheckBoxFreezingEnabled.TabIndex = 40
        Me.CheckBoxFreezingEnabled.Text = "Modified Withdrawal Rule Enabled"
        Me.CheckBoxFreezingEnabled.UseVisualStyleBackColor = True
        '
        'CheckBoxProsperityEnabled
        '
        Me.CheckBoxProsperityEnabled.AutoSize = True
        Me.CheckBoxProsperityEnabled.Location = New System.Drawing.Point(47, 27)
        Me.CheckBoxProsperityEnabled.Name = "CheckBoxProsperityEnabled"
        Me.CheckBoxProsperityEnabled.Size = New System.Drawing.Size(139, 17)
        Me.CheckBoxProsperityEnabled.TabIndex = 39
        Me.CheckBoxProsperityEnabled.Text = "Prosperity Rule Enabled"
        Me.CheckBoxProsperityEnabled.UseVisualStyleBackColor = True
        '
        'CheckBoxPreservationEnabled
        '
        Me.CheckBoxPreservationEnabled.AutoSize = True
        Me.CheckBoxPreservationEnabled.Location = New System.Drawing.Point(47, 48)
        Me.CheckBoxPreservationEnabled.Name = "CheckBoxPreservationEnabled"
        Me.CheckBoxPreservationEnabled.Size = New System.Drawing.Size(187, 17)
        Me.CheckBoxPreservationEnabled.TabIndex = 38
        Me.CheckBoxPreservationEnabled.Text = "Capital Preservation Rule Enabled"
        Me.CheckBoxPreservationEnabled.UseVisualStyleBackColor = True
        '
        'DrRaise
        '
        Me.DrRaise.Location = New System.Drawing.Point(377, 34)
        Me.DrRaise.Name = "DrRaise"
        Me.DrRaise.Size = New System.Drawing.Size(37, 20)
        Me.DrRaise.TabIndex = 37
        Me.DrRaise.Tag = "Raise value"
        Me.DrRaise.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LabelDrRaise
        '
        Me.LabelDrRaise.AutoSize = True
        Me.LabelDrRaise.Location = New System.Drawing.Point(294, 37)
        Me.LabelDrRaise.Name = "LabelDrRaise"
        Me.LabelDrRaise.Size = New System.Drawing.Size(66, 13)
        Me.LabelDrRaise.TabIndex = 36
        Me.LabelDrRaise.Text = "Raise value:"
        Me.LabelDrRaise.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DrFall
        '
        Me.DrFall.Location = New System.Drawing.Point(377, 9)
        Me.DrFall.Name = "DrFall"
        Me.DrFall.Size = New System.Drawing.Size(37, 20)
        Me.DrFall.TabIndex = 35
        Me.DrFall.Tag = "Fall value"
        Me.DrFall.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LabelDrFall
        '
        Me.LabelDrFall.AutoSize = True
        Me.LabelDrFall.Location = New System.Drawing.Point(306, 11)
        Me.LabelDrFall.Name = "LabelDrFall"
        Me.LabelDrFall.Size = New System.Drawing.Size(55, 13)
        Me.LabelDrFall.TabIndex = 34
        Me.LabelDrFall.Text = "Fall value:"
        Me.LabelDrFall.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DrCut
        '
        Me.DrCut.Location = New System.Drawing.Point(377, 83)
        Me.DrCut.Name = "DrCut"
        Me.DrCut.Size = New System.Drawing.Size(37, 20)
        Me.DrCut.TabIndex = 33
        Me.DrCut.Tag = "Cut value"
        Me.DrCut.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LabelDrCut
        '
        Me.LabelDrCut.AutoSize = True
        Me.LabelDrCut.Location = New System.Drawing.Point(305, 85)
        Me.LabelDrCut.Name = "LabelDrCut"
        Me.LabelDrCut.Size = New System.Drawing.Size(55, 13)
        Me.LabelDrCut.TabIndex = 32
        Me.LabelDrCut.Text = "Cut value:"
        Me.LabelDrCut.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(98, 168)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(243, 16)
        Me.Label2.TabIndex = 29
        Me.Label2.Text = "The Withdrawal Rules Parameters"
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(218, 439)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(44, 20)
        Me.TextBox12.TabIndex = 28
        Me.TextBox12.Tag = "number of trials"
        Me.TextBox12.Text = "500"
        Me.TextBox12.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox13
        '
        Me.TextBox13.Location = New System.Drawing.Point(219, 406)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Size = New System.Drawing.Size(43, 20)
        Me.TextBox13.TabIndex = 25
        Me.TextBox13.Tag = "random number seed"
        Me.TextBox13.Text = "235"
        Me.TextBox13.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox14
        '
        Me.TextBox14.Location = New System.Drawing.Point(379, 338)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Size = New System.Drawing.Size(35, 20)
        Me.TextBox14.TabIndex = 22
        Me.TextBox14.Tag = "95% certain COLA variance"
        Me.TextBox14.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox15
        '
        Me.TextBox15.Location = New System.Drawing.Point(378, 305)
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Size = New System.Drawing.Size(37, 20)
        Me.TextBox15.TabIndex = 19
        Me.TextBox15.Tag = "68% certain COLA variance"
        Me.TextBox15.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox16
        '
        Me.TextBox16.Location = New System.Drawing.Point(378, 273)
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Size = New System.Drawing.Size(37, 20)
        Me.TextBox16.TabIndex = 17
        Me.TextBox16.Tag = "95% certain ROI variance"
        Me.TextBox16.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox17
        '
        Me.TextBox17.Location = New System.Drawing.Point(378, 243)
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Size = New System.Drawing.Size(37, 20)
        Me.TextBox17.TabIndex = 14
        Me.TextBox17.Tag = "68% certain ROI variance"
        Me.TextBox17.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'DrExceeds
        '
        Me.DrExceeds.Location = New System.Drawing.Point(377, 58)
        Me.DrExceeds.Name = "DrExceeds"
        Me.DrExceeds.Size = New System.Drawing.Size(37, 20)
        Me.DrExceeds.TabIndex = 4
        Me.DrExceeds.Tag = "Exceeds value"
        Me.DrExceeds.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'DrSuccessRate
        '
        Me.DrSuccessRate.Location = New System.Drawing.Point(150, 132)
        Me.DrSuccessRate.Name = "DrSuccessRate"
        Me.DrSuccessRate.Size = New System.Drawing.Size(37, 20)
        Me.DrSuccessRate.TabIndex = 2
        Me.DrSuccessRate.Tag = "Required success rate"
        Me.DrSuccessRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(17, 442)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(192, 13)
        Me.Label44.TabIndex = 0
        Me.Label44.Text = "Number of trials for each simulation run:"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label45
        '
        Me.Label45.Location = New System.Drawing.Point(272, 405)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(167, 32)
        Me.Label45.TabIndex = 0
        Me.Label45.Text = "Use a positive integer seed for reproducible results"
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(93, 412)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(114, 13)
        Me.Label46.TabIndex = 0
        Me.Label46.Text = "Random number seed:"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(24, 387)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(208, 13)
        Me.Label47.TabIndex = 0
        Me.Label47.Text = "Running the Monte Carlo simulation"
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(41, 344)
        Me.Label48.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(308, 13)
        Me.Label48.TabIndex = 0
        Me.Label48.Text = "You are 95% certain COLA will not vary more than plus or minus:"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(200, 329)
        Me.Label49.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(35, 13)
        Me.Label49.TabIndex = 0
        Me.Label49.Text = "--OR--"
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(42, 311)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(308, 13)
        Me.Label50.TabIndex = 0
        Me.Label50.Text = "You are 68% certain COLA will not vary more than plus or minus:"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(52, 279)
        Me.Label51.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(299, 13)
        Me.Label51.TabIndex = 0
        Me.Label51.Text = "You are 95% certain ROI will not vary more than plus or minus:"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(199, 265)
        Me.Label52.Margin = New System.Windows.Forms.Padding(3, 1, 3, 2)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(35, 13)
        Me.Label52.TabIndex = 0
        Me.Label52.Text = "--OR--"
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(53, 249)
        Me.Label53.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(299, 13)
        Me.Label53.TabIndex = 0
        Me.Label53.Text = "You are 68% certain ROI will not vary more than plus or minus:"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelDrExceeds
        '
        Me.LabelDrExceeds.AutoSize = True
        Me.LabelDrExceeds.Location = New System.Drawing.Point(280, 61)
        Me.LabelDrExceeds.Name = "LabelDrExceeds"
        Me.LabelDrExceeds.Size = New System.Drawing.Size(80, 13)
        Me.LabelDrExceeds.TabIndex = 0
        Me.LabelDrExceeds.Text = "Exceeds value:"
        Me.LabelDrExceeds.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(23, 137)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(116, 13)
        Me.Label58.TabIndex = 0
        Me.Label58.Text = "Required success rate:"
        Me.Label58.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label55)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.McsTargetValue)
        Me.Panel3.Controls.Add(Me.McsStartingvalue)
        Me.Panel3.Controls.Add(Me.McsTrials)
        Me.Panel3.Controls.Add(Me.McsSeed)
        Me.Panel3.Controls.Add(Me.McsCOLA95variance)
        Me.Panel3.Controls.Add(Me.McsCOLA68variance)
        Me.Panel3.Controls.Add(Me.McsROI95variance)
        Me.Panel3.Controls.Add(Me.McsROI68variance)
        Me.Panel3.Controls.Add(Me.McsExpensebudget)
        Me.Panel3.Controls.Add(Me.McsCOLAmean)
        Me.Panel3.Controls.Add(Me.McsROImean)
        Me.Panel3.Controls.Add(Me.McsRunTime)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.LabelUsePositiveNumber)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Controls.Add(Me.Label9)
        Me.Panel3.Controls.Add(Me.Label10)
        Me.Panel3.Controls.Add(Me.Label11)
        Me.Panel3.Controls.Add(Me.Label12)
        Me.Panel3.Controls.Add(Me.Label13)
        Me.Panel3.Controls.Add(Me.McsTargetValueLabel)
        Me.Panel3.Controls.Add(Me.Label15)
        Me.Panel3.Controls.Add(Me.Label16)
        Me.Panel3.Controls.Add(Me.Label17)
        Me.Panel3.Controls.Add(Me.Label18)
        Me.Panel3.Controls.Add(Me.Label40)
        Me.Panel3.Controls.Add(Me.Label41)
        Me.Panel3.Controls.Add(Me.Label42)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(3, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(478, 495)
        Me.Panel3.TabIndex = 4
        Me.Panel3.Visible = False
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label55.Location = New System.Drawing.Point(16, 124)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(203, 13)
        Me.Label55.TabIndex = 30
        Me.Label55.Text = "Living expenses at plan's first year"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(92, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(282, 16)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "The Monte Carlo Simulation Parameters"
        '
        'McsTargetValue
        '
        Me.McsTargetValue.BackColor = System.Drawing.SystemColors.Window
        Me.McsTargetValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.McsTargetValue.Location = New System.Drawing.Point(345, 95)
        Me.McsTargetValue.Name = "McsTargetValue"
        Me.McsTargetValue.Size = New System.Drawing.Size(104, 17)
        Me.McsTargetValue.TabIndex = 11
        Me.McsTargetValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.McsTargetValue.Visible = False
        '
        'McsStartingvalue
        '
        Me.McsStartingvalue.BackColor = System.Drawing.SystemColors.Window
        Me.McsStartingvalue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.McsStartingvalue.Location = New System.Drawing.Point(345, 69)
        Me.McsStartingvalue.Name = "McsStartingvalue"
        Me.McsStartingvalue.Size = New System.Drawing.Size(104, 17)
        Me.McsStartingvalue.TabIndex = 9
        Me.McsStartingvalue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'McsTrials
        '
        Me.McsTrials.Location = New System.Drawing.Point(218, 457)
        Me.McsTrials.Name = "McsTrials"
        Me.McsTrials.Size = New System.Drawing.Size(44, 20)
        Me.McsTrials.TabIndex = 28
        Me.McsTrials.Tag = "number of trials"
        Me.McsTrials.Text = "500"
        Me.McsTrials.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'McsSeed
        '
        Me.McsSeed.Location = New System.Drawing.Point(219, 424)
        Me.McsSeed.Name = "McsSeed"
        Me.McsSeed.Size = New System.Drawing.Size(43, 20)
        Me.McsSeed.TabIndex = 25
        Me.McsSeed.Tag = "random number seed"
        Me.McsSeed.Text = "235"
        Me.McsSeed.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'McsCOLA95variance
        '
        Me.McsCOLA95variance.Location = New System.Drawing.Point(379, 366)
        Me.McsCOLA95variance.Name = "McsCOLA95variance"
        Me.McsCOLA95variance.Size = New System.Drawing.Size(41, 20)
        Me.McsCOLA95variance.TabIndex = 22
        Me.McsCOLA95variance.Tag = "95% certain COLA variance"
        Me.McsCOLA95variance.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'McsCOLA68variance
        '
        Me.McsCOLA68variance.Location = New System.Drawing.Point(378, 333)
        Me.McsCOLA68variance.Name = "McsCOLA68variance"
        Me.McsCOLA68variance.Size = New System.Drawing.Size(41, 20)
        Me.McsCOLA68variance.TabIndex = 19
        Me.McsCOLA68variance.Tag = "68% certain COLA variance"
        Me.McsCOLA68variance.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'McsROI95variance
        '
        Me.McsROI95variance.Location = New System.Drawing.Point(378, 301)
        Me.McsROI95variance.Name = "McsROI95variance"
        Me.McsROI95variance.Size = New System.Drawing.Size(41, 20)
        Me.McsROI95variance.TabIndex = 17
        Me.McsROI95variance.Tag = "95% certain ROI variance"
        Me.McsROI95variance.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'McsROI68variance
        '
        Me.McsROI68variance.Location = New System.Drawing.Point(378, 271)
        Me.McsROI68variance.Name = "McsROI68variance"
        Me.McsROI68variance.Size = New System.Drawing.Size(41, 20)
        Me.McsROI68variance.TabIndex = 14
        Me.McsROI68variance.Tag = "68% certain ROI variance"
        Me.McsROI68variance.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'McsExpensebudget
        '
        Me.McsExpensebudget.Location = New System.Drawing.Point(356, 142)
        Me.McsExpensebudget.Name = "McsExpensebudget"
        Me.McsExpensebudget.Size = New System.Drawing.Size(90, 20)
        Me.McsExpensebudget.TabIndex = 6
        Me.McsExpensebudget.Tag = "yearly retirement budget"
        Me.McsExpensebudget.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'McsCOLAmean
        '
        Me.McsCOLAmean.Location = New System.Drawing.Point(356, 219)
        Me.McsCOLAmean.Name = "McsCOLAmean"
        Me.McsCOLAmean.Size = New System.Drawing.Size(43, 20)
        Me.McsCOLAmean.TabIndex = 4
        Me.McsCOLAmean.Tag = "COLA mean rate"
        Me.McsCOLAmean.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'McsROImean
        '
        Me.McsROImean.Location = New System.Drawing.Point(356, 192)
        Me.McsROImean.Name = "McsROImean"
        Me.McsROImean.Size = New System.Drawing.Size(43, 20)
        Me.McsROImean.TabIndex = 2
        Me.McsROImean.Tag = "ROI mean rate"
        Me.McsROImean.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'McsRunTime
        '
        Me.McsRunTime.Location = New System.Drawing.Point(269, 461)
        Me.McsRunTime.Name = "McsRunTime"
        Me.McsRunTime.Size = New System.Drawing.Size(195, 14)
        Me.McsRunTime.TabIndex = 0
        Me.McsRunTime.Text = "McsRunTime"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(124, 457)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Number of trials:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelUsePositiveNumber
        '
        Me.LabelUsePositiveNumber.Location = New System.Drawing.Point(272, 419)
        Me.LabelUsePositiveNumber.Name = "LabelUsePositiveNumber"
        Me.LabelUsePositiveNumber.Size = New System.Drawing.Size(167, 32)
        Me.LabelUsePositiveNumber.TabIndex = 0
        Me.LabelUsePositiveNumber.Text = "Use a positive integer seed for reproducible results"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(93, 424)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(114, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Random number seed:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(18, 399)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(136, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Running the simulation"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(41, 372)
        Me.Label8.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(308, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "You are 95% certain COLA will not vary more than plus or minus:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(200, 357)
        Me.Label9.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(35, 13)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "--OR--"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(42, 339)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(308, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "You are 68% certain COLA will not vary more than plus or minus:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(52, 307)
        Me.Label11.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(299, 13)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "You are 95% certain ROI will not vary more than plus or minus:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(199, 293)
        Me.Label12.Margin = New System.Windows.Forms.Padding(3, 1, 3, 2)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(35, 13)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "--OR--"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(53, 277)
        Me.Label13.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(299, 13)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "You are 68% certain ROI will not vary more than plus or minus:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'McsTargetValueLabel
        '
        Me.McsTargetValueLabel.AutoSize = True
        Me.McsTargetValueLabel.Location = New System.Drawing.Point(67, 95)
        Me.McsTargetValueLabel.Name = "McsTargetValueLabel"
        Me.McsTargetValueLabel.Size = New System.Drawing.Size(266, 13)
        Me.McsTargetValueLabel.TabIndex = 0
        Me.McsTargetValueLabel.Text = "Ending value (future dollars) without uncertainties (Par):"
        Me.McsTargetValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.McsTargetValueLabel.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(78, 69)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(264, 13)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "Starting value of all accounts contributing to net worth:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(28, 145)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(311, 13)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "Your starting yearly living expense (annually increased by COLA):"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(65, 225)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(274, 13)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "The mean of the rate of cost of living adjustment (COLA):"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(86, 198)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(253, 13)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "The mean of the rate of return on investments (ROI):"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(16, 253)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(330, 13)
        Me.Label40.TabIndex = 0
        Me.Label40.Text = "Uncertainties - Unknown in advance and you must guess"
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(16, 44)
        Me.Label41.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(304, 13)
        Me.Label41.TabIndex = 0
        Me.Label41.Text = "Certainties - Known in advance but you can't decide"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(16, 175)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(189, 13)
        Me.Label42.TabIndex = 0
        Me.Label42.Text = "Decisions - Numbers you decide"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(478, 495)
        Me.Panel1.TabIndex = 1
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CancelToolStripButton, Me.BackToolStripButton, Me.MoreToolStripButton, Me.FinishToolStripButton, Me.ToolStripSeparator1, Me.AssignSequenceToolStripButton, Me.DefaultSequenceToolStripButton, Me.MonteCarloToolStripButton, Me.DecisionRulesToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 498)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(478, 54)
        Me.ToolStrip1.Stretch = True
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'CancelToolStripButton
        '
        Me.CancelToolStripButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelToolStripButton.Image = My.Resources.MyResources.Cancel28
        Me.CancelToolStripButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CancelToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CancelToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CancelToolStripButton.Name = "CancelToolStripButton"
        Me.CancelToolStripButton.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.CancelToolStripButton.Size = New System.Drawing.Size(63, 51)
        Me.CancelToolStripButton.Text = "Cancel"
        Me.CancelToolStripButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CancelToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'BackToolStripButton
        '
        Me.BackToolStripButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BackToolStripButton.Image = My.Resources.MyResources.Back28
        Me.BackToolStripButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BackToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BackToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BackToolStripButton.Name = "BackToolStripButton"
        Me.BackToolStripButton.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.BackToolStripButton.Size = New System.Drawing.Size(53, 51)
        Me.BackToolStripButton.Text = "Back"
        Me.BackToolStripButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.BackToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'MoreToolStripButton
        '
        Me.MoreToolStripButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MoreToolStripButton.Image = My.Resources.MyResources.More28
        Me.MoreToolStripButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.MoreToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MoreToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MoreToolStripButton.Name = "MoreToolStripButton"
        Me.MoreToolStripButton.Padding = New System.Windows.Forms.Padding(10, 0, 8, 0)
        Me.MoreToolStripButton.Size = New System.Drawing.Size(65, 51)
        Me.MoreToolStripButton.Text = "More..."
        Me.MoreToolStripButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.MoreToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'FinishToolStripButton
        '
        Me.FinishToolStripButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FinishToolStripButton.Image = My.Resources.MyResources.Finish28
        Me.FinishToolStripButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.FinishToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FinishToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FinishToolStripButton.Name = "FinishToolStripButton"
        Me.FinishToolStripButton.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.FinishToolStripButton.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FinishToolStripButton.Size = New System.Drawing.Size(58, 51)
        Me.FinishToolStripButton.Text = "Finish"
        Me.FinishToolStripButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.FinishToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 54)
        Me.ToolStripSeparator1.Visible = False
        '
        'AssignSequenceToolStripButton
        '
        Me.AssignSequenceToolStripButton.Image = My.Resources.MyResources.ArrangeByRank
        Me.AssignSequenceToolStripButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AssignSequenceToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AssignSequenceToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AssignSequenceToolStripButton.Name = "AssignSequenceToolStripButton"
        Me.AssignSequenceToolStripButton.Padding = New System.Windows.Forms.Padding(20, 0, 10, 0)
        Me.AssignSequenceToolStripButton.Size = New System.Drawing.Size(89, 51)
        Me.AssignSequenceToolStripButton.Text = "Advanced"
        Me.AssignSequenceToolStripButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.AssignSequenceToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.AssignSequenceToolStripButton.ToolTipText = "Arrange By Numeric Sequence"
        Me.AssignSequenceToolStripButton.Visible = False
        '
        'DefaultSequenceToolStripButton
        '
        Me.DefaultSequenceToolStripButton.Image = My.Resources.MyResources.GetDefault
        Me.DefaultSequenceToolStripButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DefaultSequenceToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DefaultSequenceToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DefaultSequenceToolStripButton.Name = "DefaultSequenceToolStripButton"
        Me.DefaultSequenceToolStripButton.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.DefaultSequenceToolStripButton.Size = New System.Drawing.Size(66, 51)
        Me.DefaultSequenceToolStripButton.Text = "Default"
        Me.DefaultSequenceToolStripButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.DefaultSequenceToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.DefaultSequenceToolStripButton.ToolTipText = "Get The Plan Default Sequence"
        Me.DefaultSequenceToolStripButton.Visible = False
        '
        'MonteCarloToolStripButton
        '
        Me.MonteCarloToolStripButton.Image = My.Resources.MyResources.RunMonteCarlo28
        Me.MonteCarloToolStripButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.MonteCarloToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MonteCarloToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MonteCarloToolStripButton.Name = "MonteCarloToolStripButton"
        Me.MonteCarloToolStripButton.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.MonteCarloToolStripButton.Size = New System.Drawing.Size(101, 51)
        Me.MonteCarloToolStripButton.Text = "Run Simulation"
        Me.MonteCarloToolStripButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.MonteCarloToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.MonteCarloToolStripButton.ToolTipText = "Run the Monte Carlo simulation with numbers from the form above"
        Me.MonteCarloToolStripButton.Visible = False
        '
        'DecisionRulesToolStripButton
        '
        Me.DecisionRulesToolStripButton.Image = My.Resources.MyResources.marketsimulation28
        Me.DecisionRulesToolStripButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DecisionRulesToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DecisionRulesToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DecisionRulesToolStripButton.Name = "DecisionRulesToolStripButton"
        Me.DecisionRulesToolStripButton.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.DecisionRulesToolStripButton.Size = New System.Drawing.Size(101, 51)
        Me.DecisionRulesToolStripButton.Text = "Run Simulation"
        Me.DecisionRulesToolStripButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.DecisionRulesToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.DecisionRulesToolStripButton.ToolTipText = "Run the Decision Rules simulation with numbers from the form above"
        Me.DecisionRulesToolStripButton.Visible = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel4)
        Me.TabPage2.Controls.Add(Me.ToolStrip2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(484, 555)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Help"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.SystemColors.Window
        Me.Panel4.Controls.Add(Me.DataEntryRichTextBox)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(3, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.Panel4.Size = New System.Drawing.Size(478, 495)
        Me.Panel4.TabIndex = 2
        '
        'DataEntryRichTextBox
        '
        Me.DataEntryRichTextBox.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.DataEntryRichTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataEntryRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataEntryRichTextBox.Location = New System.Drawing.Point(7, 0)
        Me.DataEntryRichTextBox.Name = "DataEntryRichTextBox"
        Me.DataEntryRichTextBox.ReadOnly = True
        Me.DataEntryRichTextBox.Size = New System.Drawing.Size(471, 495)
        Me.DataEntryRichTextBox.TabIndex = 0
        Me.DataEntryRichTextBox.Text = ""
        '
        'ToolStrip2
        '
        Me.ToolStrip2.AutoSize = False
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CancelToolStripButton2, Me.EditToolStripButton2})
        Me.ToolStrip2.Location = New System.Drawing.Point(3, 498)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(478, 54)
        Me.ToolStrip2.Stretch = True
        Me.ToolStrip2.TabIndex = 1
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'CancelToolStripButton2
        '
        Me.CancelToolStripButton2.Image = My.Resources.MyResources.Cancel28
        Me.CancelToolStripButton2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CancelToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CancelToolStripButton2.Name = "CancelToolStripButton2"
        Me.CancelToolStripButton2.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.CancelToolStripButton2.Size = New System.Drawing.Size(53, 51)
        Me.CancelToolStripButton2.Text = "Cancel"
        Me.CancelToolStripButton2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CancelToolStripButton2.ToolTipText = "Cancel Data Entry"
        Me.CancelToolStripButton2.Visible = False
        '
        'EditToolStripButton2
        '
        Me.EditToolStripButton2.Image = My.Resources.MyResources.Pencil28
        Me.EditToolStripButton2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.EditToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.EditToolStripButton2.Name = "EditToolStripButton2"
        Me.EditToolStripButton2.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.EditToolStripButton2.Size = New System.Drawing.Size(74, 51)
        Me.EditToolStripButton2.Text = "Back To Edit"
        Me.EditToolStripButton2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.EditToolStripButton2.ToolTipText = "Back to the data tab of the data edit window"
        '
        'Label39
        '
        Me.Label39.BackColor = System.Drawing.SystemColors.Window
        Me.Label39.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label39.Location = New System.Drawing.Point(345, 179)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(116, 21)
        Me.Label39.TabIndex = 11
        Me.Label39.Text = "Label39"
        '
        'Label38
        '
        Me.Label38.BackColor = System.Drawing.SystemColors.Window
        Me.Label38.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label38.Location = New System.Drawing.Point(345, 146)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(116, 21)
        Me.Label38.TabIndex = 9
        Me.Label38.Text = "Label38"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(218, 427)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(44, 20)
        Me.TextBox1.TabIndex = 28
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(219, 394)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(43, 20)
        Me.TextBox2.TabIndex = 25
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(379, 326)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(35, 20)
        Me.TextBox3.TabIndex = 22
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(378, 293)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(37, 20)
        Me.TextBox4.TabIndex = 19
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(378, 261)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(37, 20)
        Me.TextBox5.TabIndex = 17
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(378, 231)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(37, 20)
        Me.TextBox6.TabIndex = 14
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(479, 261)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(119, 20)
        Me.TextBox7.TabIndex = 11
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(479, 231)
        Me.TextBox8.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(119, 20)
        Me.TextBox8.TabIndex = 9
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(345, 90)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(97, 20)
        Me.TextBox9.TabIndex = 6
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(345, 63)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(43, 20)
        Me.TextBox10.TabIndex = 4
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(345, 36)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(43, 20)
        Me.TextBox11.TabIndex = 2
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(269, 433)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(213, 14)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "McsRunTime"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(124, 433)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(87, 14)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "Number of trials:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(272, 397)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(143, 24)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Use a positive integer seed    for reproducible results"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(93, 400)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(119, 14)
        Me.Label22.TabIndex = 0
        Me.Label22.Text = "Random number seed:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(24, 375)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(192, 14)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Running the Monte Carlo simulation"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(41, 332)
        Me.Label24.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(330, 14)
        Me.Label24.TabIndex = 0
        Me.Label24.Text = "You are 95% certain COLA will not vary more than plus or minus:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(200, 317)
        Me.Label25.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(36, 14)
        Me.Label25.TabIndex = 0
        Me.Label25.Text = "--OR--"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(42, 299)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(330, 14)
        Me.Label26.TabIndex = 0
        Me.Label26.Text = "You are 68% certain COLA will not vary more than plus or minus:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(52, 267)
        Me.Label27.Margin = New System.Windows.Forms.Padding(3, 1, 3, 3)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(319, 14)
        Me.Label27.TabIndex = 0
        Me.Label27.Text = "You are 95% certain ROI will not vary more than plus or minus:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(199, 253)
        Me.Label28.Margin = New System.Windows.Forms.Padding(3, 1, 3, 2)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(36, 14)
        Me.Label28.TabIndex = 0
        Me.Label28.Text = "--OR--"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(53, 237)
        Me.Label29.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(319, 14)
        Me.Label29.TabIndex = 0
        Me.Label29.Text = "You are 68% certain ROI will not vary more than plus or minus:"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(116, 181)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(222, 14)
        Me.Label30.TabIndex = 0
        Me.Label30.Text = "Ending value without uncertainties (Target):"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(128, 153)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(210, 14)
        Me.Label31.TabIndex = 0
        Me.Label31.Text = "Starting value of all investment accounts:"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(53, 96)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(285, 14)
        Me.Label32.TabIndex = 0
        Me.Label32.Text = "Yearly retirement budget (annually increased by COLA):"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(48, 69)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(290, 14)
        Me.Label33.TabIndex = 0
        Me.Label33.Text = "The mean of the rate of cost of living adjustment (COLA):"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(71, 42)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(267, 14)
        Me.Label34.TabIndex = 0
        Me.Label34.Text = "The mean of the rate of return on investments (ROI):"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(24, 216)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(301, 14)
        Me.Label35.TabIndex = 0
        Me.Label35.Text = "Uncertainties - Unknown in advance and you must guess"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(24, 132)
        Me.Label36.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(275, 14)
        Me.Label36.TabIndex = 0
        Me.Label36.Text = "Certainties - Known in advance but you can't decide"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(24, 21)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(174, 14)
        Me.Label37.TabIndex = 0
        Me.Label37.Text = "Decisions - Numbers you decide"
        '
        'FormDataEntry
        '
        Me.ClientSize = New System.Drawing.Size(492, 581)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDataEntry"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Forecaster Data Entry"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
