Partial Class FormOutline
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormOutline))
        Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Parameters", 2, 3)
        Dim TreeNode32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Jordan", 4, 5)
        Dim TreeNode29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Persons", 2, 3, New System.Windows.Forms.TreeNode() {TreeNode32})
        Dim TreeNode33 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("5,000 starting 2005 for 2 years", 8, 9)
        Dim TreeNode30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Deposits", 6, 7, New System.Windows.Forms.TreeNode() {TreeNode33})
        Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Rydex", 4, 5, New System.Windows.Forms.TreeNode() {TreeNode30})
        Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Assets", 2, 3, New System.Windows.Forms.TreeNode() {TreeNode28})
        Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Forecaster", 0, 1, New System.Windows.Forms.TreeNode() {TreeNode26, TreeNode29, TreeNode27})
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageData = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.Button1ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Button2ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Button3ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Button4ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Button5ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Button6ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Button7ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Button8ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.TabPageHelp = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageData.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.TabPageHelp.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "project.ico")
        Me.ImageList1.Images.SetKeyName(1, "projectedit.ico")
        Me.ImageList1.Images.SetKeyName(2, "cards.ico")
        Me.ImageList1.Images.SetKeyName(3, "cardsedit.ico")
        Me.ImageList1.Images.SetKeyName(4, "card.ico")
        Me.ImageList1.Images.SetKeyName(5, "cardedit.ico")
        Me.ImageList1.Images.SetKeyName(6, "cardchild.ico")
        Me.ImageList1.Images.SetKeyName(7, "cardchildedit.ico")
        Me.ImageList1.Images.SetKeyName(8, "cardinstruction.ico")
        Me.ImageList1.Images.SetKeyName(9, "cardinstructionedit.ico")
        Me.ImageList1.Images.SetKeyName(10, "cardedit2.ico")
        Me.ImageList1.Images.SetKeyName(11, "cardedit2.ico")
        Me.ImageList1.Images.SetKeyName(12, "cardedit2.ico")
        Me.ImageList1.Images.SetKeyName(13, "cardedit2.ico")
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.SplitContainer1.Panel1.Controls.Add(Me.TreeView1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TabControl1)
        Me.SplitContainer1.Size = New System.Drawing.Size(696, 471)
        Me.SplitContainer1.SplitterDistance = 317
        Me.SplitContainer1.TabIndex = 1
        Me.SplitContainer1.Text = "SplitContainer1"
        '
        'TreeView1
        '
        Me.TreeView1.AllowDrop = True
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeView1.HideSelection = False
        Me.TreeView1.ImageIndex = 0
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.Location = New System.Drawing.Point(0, 0)
        Me.TreeView1.Name = "TreeView1"
        TreeNode26.ImageIndex = 2
        TreeNode26.Name = "Parameters"
        TreeNode26.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode26.SelectedImageIndex = 3
        TreeNode26.Text = "Parameters"
        TreeNode32.ImageIndex = 4
        TreeNode32.Name = "Jordan"
        TreeNode32.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode32.SelectedImageIndex = 5
        TreeNode32.Text = "Jordan"
        TreeNode29.ImageIndex = 2
        TreeNode29.Name = "Persons"
        TreeNode29.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode29.SelectedImageIndex = 3
        TreeNode29.Text = "Persons"
        TreeNode33.ImageIndex = 8
        TreeNode33.Name = "Deposit1"
        TreeNode33.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode33.SelectedImageIndex = 9
        TreeNode33.Text = "5,000 starting 2005 for 2 years"
        TreeNode30.ImageIndex = 6
        TreeNode30.Name = "Deposits"
        TreeNode30.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode30.SelectedImageIndex = 7
        TreeNode30.Text = "Deposits"
        TreeNode28.ImageIndex = 4
        TreeNode28.Name = "Rydex"
        TreeNode28.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode28.SelectedImageIndex = 5
        TreeNode28.Text = "Rydex"
        TreeNode27.ImageIndex = 2
        TreeNode27.Name = "Assets"
        TreeNode27.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode27.SelectedImageIndex = 3
        TreeNode27.Text = "Assets"
        TreeNode25.ImageIndex = 0
        TreeNode25.Name = "Forecaster"
        TreeNode25.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TreeNode25.SelectedImageIndex = 1
        TreeNode25.Text = "Forecaster"
        Me.TreeView1.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode25})
        Me.TreeView1.SelectedImageIndex = 0
        Me.TreeView1.Size = New System.Drawing.Size(317, 471)
        Me.TreeView1.TabIndex = 1
        Me.TreeView1.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageData)
        Me.TabControl1.Controls.Add(Me.TabPageHelp)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(13, 3, 13, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Padding = New System.Drawing.Point(0, 0)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(375, 471)
        Me.TabControl1.TabIndex = 0
        '
        'TabPageData
        '
        Me.TabPageData.Controls.Add(Me.Panel1)
        Me.TabPageData.Controls.Add(Me.ToolStrip1)
        Me.TabPageData.Location = New System.Drawing.Point(4, 22)
        Me.TabPageData.Name = "TabPageData"
        Me.TabPageData.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageData.Size = New System.Drawing.Size(367, 445)
        Me.TabPageData.TabIndex = 1
        Me.TabPageData.Text = "Data"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.Controls.Add(Me.DataGridView1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 64)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(361, 378)
        Me.Panel1.TabIndex = 2
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.FormatProvider = New System.Globalization.CultureInfo("en-US")
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(0)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowHeadersWidth = 4
        DataGridViewCellStyle4.FormatProvider = New System.Globalization.CultureInfo("en-US")
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.RowTemplate.DefaultCellStyle.FormatProvider = New System.Globalization.CultureInfo("en-US")
        Me.DataGridView1.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowTemplate.Height = 20
        Me.DataGridView1.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridView1.Size = New System.Drawing.Size(361, 378)
        Me.DataGridView1.TabIndex = 0
        '
        'Column1
        '
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AllowMerge = False
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(36, 36)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Button1ToolStripButton, Me.Button2ToolStripButton, Me.Button3ToolStripButton, Me.Button4ToolStripButton, Me.Button5ToolStripButton, Me.Button6ToolStripButton, Me.Button7ToolStripButton, Me.Button8ToolStripButton})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(361, 61)
        Me.ToolStrip1.Stretch = True
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip2"
        '
        'Button1ToolStripButton
        '
        Me.Button1ToolStripButton.Image = CType(resources.GetObject("Button1ToolStripButton.Image"), System.Drawing.Image)
        Me.Button1ToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button1ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Button1ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button1ToolStripButton.Margin = New System.Windows.Forms.Padding(5, 1, 0, 2)
        Me.Button1ToolStripButton.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.Button1ToolStripButton.Name = "Button1ToolStripButton"
        Me.Button1ToolStripButton.Size = New System.Drawing.Size(40, 58)
        Me.Button1ToolStripButton.Tag = ""
        Me.Button1ToolStripButton.ToolTipText = "Button1"
        '
        'Button2ToolStripButton
        '
        Me.Button2ToolStripButton.Image = CType(resources.GetObject("Button2ToolStripButton.Image"), System.Drawing.Image)
        Me.Button2ToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button2ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Button2ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button2ToolStripButton.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.Button2ToolStripButton.Name = "Button2ToolStripButton"
        Me.Button2ToolStripButton.Size = New System.Drawing.Size(40, 58)
        Me.Button2ToolStripButton.ToolTipText = "Button2"
        '
        'Button3ToolStripButton
        '
        Me.Button3ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Button3ToolStripButton.Image = CType(resources.GetObject("Button3ToolStripButton.Image"), System.Drawing.Image)
        Me.Button3ToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button3ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Button3ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button3ToolStripButton.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.Button3ToolStripButton.Name = "Button3ToolStripButton"
        Me.Button3ToolStripButton.Size = New System.Drawing.Size(40, 58)
        Me.Button3ToolStripButton.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button3ToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.Button3ToolStripButton.ToolTipText = "Button3"
        '
        'Button4ToolStripButton
        '
        Me.Button4ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Button4ToolStripButton.Image = CType(resources.GetObject("Button4ToolStripButton.Image"), System.Drawing.Image)
        Me.Button4ToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button4ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Button4ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button4ToolStripButton.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.Button4ToolStripButton.Name = "Button4ToolStripButton"
        Me.Button4ToolStripButton.Size = New System.Drawing.Size(40, 58)
        Me.Button4ToolStripButton.ToolTipText = "Button4"
        '
        'Button5ToolStripButton
        '
        Me.Button5ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Button5ToolStripButton.Image = CType(resources.GetObject("Button5ToolStripButton.Image"), System.Drawing.Image)
        Me.Button5ToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button5ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Button5ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button5ToolStripButton.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.Button5ToolStripButton.Name = "Button5ToolStripButton"
        Me.Button5ToolStripButton.Size = New System.Drawing.Size(40, 58)
        '
        'Button6ToolStripButton
        '
        Me.Button6ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Button6ToolStripButton.Image = CType(resources.GetObject("Button6ToolStripButton.Image"), System.Drawing.Image)
        Me.Button6ToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button6ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Button6ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button6ToolStripButton.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.Button6ToolStripButton.Name = "Button6ToolStripButton"
        Me.Button6ToolStripButton.Size = New System.Drawing.Size(40, 58)
        Me.Button6ToolStripButton.ToolTipText = "Button6"
        '
        'Button7ToolStripButton
        '
        Me.Button7ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Button7ToolStripButton.Image = CType(resources.GetObject("Button7ToolStripButton.Image"), System.Drawing.Image)
        Me.Button7ToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button7ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Button7ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button7ToolStripButton.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.Button7ToolStripButton.Name = "Button7ToolStripButton"
        Me.Button7ToolStripButton.Size = New System.Drawing.Size(40, 58)
        Me.Button7ToolStripButton.ToolTipText = "Button7"
        '
        'Button8ToolStripButton
        '
        Me.Button8ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Button8ToolStripButton.Image = CType(resources.GetObject("Button8ToolStripButton.Image"), System.Drawing.Image)
        Me.Button8ToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.Button8ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Button8ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button8ToolStripButton.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.Button8ToolStripButton.Name = "Button8ToolStripButton"
        Me.Button8ToolStripButton.Size = New System.Drawing.Size(40, 58)
        Me.Button8ToolStripButton.ToolTipText = "Button8"
        '
        'TabPageHelp
        '
        Me.TabPageHelp.Controls.Add(Me.Panel2)
        Me.TabPageHelp.Location = New System.Drawing.Point(4, 22)
        Me.TabPageHelp.Name = "TabPageHelp"
        Me.TabPageHelp.Size = New System.Drawing.Size(355, 433)
        Me.TabPageHelp.TabIndex = 2
        Me.TabPageHelp.Text = "Help"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.Controls.Add(Me.RichTextBox1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(7, 0, 0, 0)
        Me.Panel2.Size = New System.Drawing.Size(355, 433)
        Me.Panel2.TabIndex = 0
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox1.Location = New System.Drawing.Point(7, 0)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(348, 433)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = ""
        '
        'FormOutline
        '
        Me.ClientSize = New System.Drawing.Size(696, 471)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormOutline"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Plan Outline"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageData.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabPageHelp.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageData As System.Windows.Forms.TabPage
    Friend WithEvents TabPageHelp As System.Windows.Forms.TabPage
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents Button1ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button2ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button3ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Button4ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button5ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button6ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button7ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Button8ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
