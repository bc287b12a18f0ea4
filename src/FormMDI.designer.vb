Imports System.ComponentModel
Partial Class FormMDI
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMDI))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.undoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.redoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.cutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.copyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.pasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.selectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TileHorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TileVerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ArrangeIconsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.customizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.optionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CalculateForecastToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RunMonteCarloToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasswordsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AllowedFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RestoreSamplesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RequestTraceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewTraceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewErrorLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EnableFileListSlotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DoubleClickInstructsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TestVersionStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.contentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.indexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.searchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DecisionRulesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.KnowledgeBaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpPagesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContentMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VideoTutorialsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewPlanMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PersonsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IRAsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LongTermMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AnnuityMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PensionMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ParameterMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BeneficiaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DepositMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TransferMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CostMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WithdrawalMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ParameterChangeMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DragDropMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DoubleClickMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WhatIfMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CostsOrWithdrawalsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WithdrawalSequenceMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IndexingMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AccountCalcMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OverallCalcMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MonteCarlo1MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MonteCarlo2MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WDRMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UserQAMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TaxLawMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TraceErrorMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VersionHistoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ScreenShotsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FreewareHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TaxAct2001ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TaxAct2003ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.RegistrationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LicenseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DisclaimerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.aboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.NewToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.OpenForecastToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.SaveForecastToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.CalculateForecastToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.RunMonteCarloToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.DecisionRulesToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.WindowToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem, Me.TestToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(679, 24)
        Me.MenuStrip1.TabIndex = 5
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ToolStripSeparator1, Me.PrintToolStripMenuItem, Me.ExportToolStripMenuItem, Me.ToolStripSeparator2, Me.CloseToolStripMenuItem, Me.ToolStripSeparator6, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.NewToolStripMenuItem.Text = "&New"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.OpenToolStripMenuItem.Text = "&Open..."
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.SaveToolStripMenuItem.Text = "&Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save &As..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(157, 6)
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.PrintToolStripMenuItem.Text = "Print"
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.ExportToolStripMenuItem.Text = "Export To Excel"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(157, 6)
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.CloseToolStripMenuItem.Text = "&Close"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(157, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.undoToolStripMenuItem, Me.redoToolStripMenuItem, Me.toolStripSeparator3, Me.cutToolStripMenuItem, Me.copyToolStripMenuItem, Me.pasteToolStripMenuItem, Me.toolStripSeparator4, Me.selectAllToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.EditToolStripMenuItem.Text = "&Edit"
        Me.EditToolStripMenuItem.Visible = False
        '
        'undoToolStripMenuItem
        '
        Me.undoToolStripMenuItem.Name = "undoToolStripMenuItem"
        Me.undoToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z
        Me.undoToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.undoToolStripMenuItem.Text = "&Undo"
        Me.undoToolStripMenuItem.Visible = False
        '
        'redoToolStripMenuItem
        '
        Me.redoToolStripMenuItem.Name = "redoToolStripMenuItem"
        Me.redoToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y
        Me.redoToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.redoToolStripMenuItem.Text = "&Redo"
        Me.redoToolStripMenuItem.Visible = False
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(147, 6)
        Me.toolStripSeparator3.Visible = False
        '
        'cutToolStripMenuItem
        '
        Me.cutToolStripMenuItem.Image = CType(resources.GetObject("cutToolStripMenuItem.Image"), System.Drawing.Image)
        Me.cutToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Lime
        Me.cutToolStripMenuItem.Name = "cutToolStripMenuItem"
        Me.cutToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X
        Me.cutToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.cutToolStripMenuItem.Text = "Cu&t"
        '
        'copyToolStripMenuItem
        '
        Me.copyToolStripMenuItem.Image = CType(resources.GetObject("copyToolStripMenuItem.Image"), System.Drawing.Image)
        Me.copyToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Lime
        Me.copyToolStripMenuItem.Name = "copyToolStripMenuItem"
        Me.copyToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C
        Me.copyToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.copyToolStripMenuItem.Text = "&Copy"
        '
        'pasteToolStripMenuItem
        '
        Me.pasteToolStripMenuItem.Image = CType(resources.GetObject("pasteToolStripMenuItem.Image"), System.Drawing.Image)
        Me.pasteToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Lime
        Me.pasteToolStripMenuItem.Name = "pasteToolStripMenuItem"
        Me.pasteToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V
        Me.pasteToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.pasteToolStripMenuItem.Text = "&Paste"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(147, 6)
        '
        'selectAllToolStripMenuItem
        '
        Me.selectAllToolStripMenuItem.Name = "selectAllToolStripMenuItem"
        Me.selectAllToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.selectAllToolStripMenuItem.Text = "Select &All"
        '
        'WindowToolStripMenuItem
        '
        Me.WindowToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CascadeToolStripMenuItem, Me.TileHorizontalToolStripMenuItem, Me.TileVerticalToolStripMenuItem, Me.ArrangeIconsToolStripMenuItem})
        Me.WindowToolStripMenuItem.Name = "WindowToolStripMenuItem"
        Me.WindowToolStripMenuItem.ShowShortcutKeys = False
        Me.WindowToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.WindowToolStripMenuItem.Text = "&Window"
        '
        'CascadeToolStripMenuItem
        '
        Me.CascadeToolStripMenuItem.Name = "CascadeToolStripMenuItem"
        Me.CascadeToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.CascadeToolStripMenuItem.Text = "Cascade"
        '
        'TileHorizontalToolStripMenuItem
        '
        Me.TileHorizontalToolStripMenuItem.Name = "TileHorizontalToolStripMenuItem"
        Me.TileHorizontalToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.TileHorizontalToolStripMenuItem.Text = "Tile Horizontal"
        '
        'TileVerticalToolStripMenuItem
        '
        Me.TileVerticalToolStripMenuItem.Name = "TileVerticalToolStripMenuItem"
        Me.TileVerticalToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.TileVerticalToolStripMenuItem.Text = "Tile Vertical"
        '
        'ArrangeIconsToolStripMenuItem
        '
        Me.ArrangeIconsToolStripMenuItem.Name = "ArrangeIconsToolStripMenuItem"
        Me.ArrangeIconsToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.ArrangeIconsToolStripMenuItem.Text = "Arrange Icons"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.customizeToolStripMenuItem, Me.optionsToolStripMenuItem, Me.CalculateForecastToolStripMenuItem, Me.RunMonteCarloToolStripMenuItem, Me.PasswordsToolStripMenuItem, Me.AllowedFilesToolStripMenuItem, Me.RestoreSamplesToolStripMenuItem, Me.RequestTraceToolStripMenuItem, Me.ViewTraceToolStripMenuItem, Me.ViewErrorLogToolStripMenuItem, Me.EnableFileListSlotToolStripMenuItem, Me.DoubleClickInstructsToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'customizeToolStripMenuItem
        '
        Me.customizeToolStripMenuItem.Name = "customizeToolStripMenuItem"
        Me.customizeToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.customizeToolStripMenuItem.Text = "&Customize"
        Me.customizeToolStripMenuItem.Visible = False
        '
        'optionsToolStripMenuItem
        '
        Me.optionsToolStripMenuItem.Name = "optionsToolStripMenuItem"
        Me.optionsToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.optionsToolStripMenuItem.Text = "&Options"
        Me.optionsToolStripMenuItem.Visible = False
        '
        'CalculateForecastToolStripMenuItem
        '
        Me.CalculateForecastToolStripMenuItem.Image = My.Resources.MyResources.CalculateForecast
        Me.CalculateForecastToolStripMenuItem.Name = "CalculateForecastToolStripMenuItem"
        Me.CalculateForecastToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.CalculateForecastToolStripMenuItem.Text = "Calculate Forecast"
        '
        'RunMonteCarloToolStripMenuItem
        '
        Me.RunMonteCarloToolStripMenuItem.Image = My.Resources.MyResources.RunMonteCarlo
        Me.RunMonteCarloToolStripMenuItem.Name = "RunMonteCarloToolStripMenuItem"
        Me.RunMonteCarloToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.RunMonteCarloToolStripMenuItem.Text = "Run Monte Carlo"
        '
        'PasswordsToolStripMenuItem
        '
        Me.PasswordsToolStripMenuItem.Name = "PasswordsToolStripMenuItem"
        Me.PasswordsToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.PasswordsToolStripMenuItem.Text = "Passwords..."
        Me.PasswordsToolStripMenuItem.Visible = False
        '
        'AllowedFilesToolStripMenuItem
        '
        Me.AllowedFilesToolStripMenuItem.Name = "AllowedFilesToolStripMenuItem"
        Me.AllowedFilesToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.AllowedFilesToolStripMenuItem.Text = "Allowed Files..."
        '
        'RestoreSamplesToolStripMenuItem
        '
        Me.RestoreSamplesToolStripMenuItem.Name = "RestoreSamplesToolStripMenuItem"
        Me.RestoreSamplesToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.RestoreSamplesToolStripMenuItem.Text = "Restore Samples..."
        Me.RestoreSamplesToolStripMenuItem.Visible = False
        '
        'RequestTraceToolStripMenuItem
        '
        Me.RequestTraceToolStripMenuItem.Name = "RequestTraceToolStripMenuItem"
        Me.RequestTraceToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.RequestTraceToolStripMenuItem.Text = "Request Trace..."
        '
        'ViewTraceToolStripMenuItem
        '
        Me.ViewTraceToolStripMenuItem.Name = "ViewTraceToolStripMenuItem"
        Me.ViewTraceToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.ViewTraceToolStripMenuItem.Text = "View Last Trace"
        '
        'ViewErrorLogToolStripMenuItem
        '
        Me.ViewErrorLogToolStripMenuItem.Name = "ViewErrorLogToolStripMenuItem"
        Me.ViewErrorLogToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.ViewErrorLogToolStripMenuItem.Text = "View Error Log File"
        '
        'EnableFileListSlotToolStripMenuItem
        '
        Me.EnableFileListSlotToolStripMenuItem.Name = "EnableFileListSlotToolStripMenuItem"
        Me.EnableFileListSlotToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.EnableFileListSlotToolStripMenuItem.Text = "Enable File List Slot"
        '
        'DoubleClickInstructsToolStripMenuItem
        '
        Me.DoubleClickInstructsToolStripMenuItem.Checked = True
        Me.DoubleClickInstructsToolStripMenuItem.CheckOnClick = True
        Me.DoubleClickInstructsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.DoubleClickInstructsToolStripMenuItem.Name = "DoubleClickInstructsToolStripMenuItem"
        Me.DoubleClickInstructsToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.DoubleClickInstructsToolStripMenuItem.Text = "Enable Double Click Instructions"
        Me.DoubleClickInstructsToolStripMenuItem.ToolTipText = "Enables double click to switch instruction disable state"
        Me.DoubleClickInstructsToolStripMenuItem.Visible = False
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TestVersionStripMenuItem, Me.ToolStripSeparator7, Me.contentsToolStripMenuItem, Me.indexToolStripMenuItem, Me.searchToolStripMenuItem, Me.DecisionRulesToolStripMenuItem, Me.KnowledgeBaseToolStripMenuItem, Me.HelpPagesToolStripMenuItem, Me.VersionHistoryToolStripMenuItem, Me.ScreenShotsToolStripMenuItem, Me.FreewareHelpToolStripMenuItem, Me.TaxAct2001ToolStripMenuItem, Me.TaxAct2003ToolStripMenuItem, Me.toolStripSeparator5, Me.RegistrationToolStripMenuItem, Me.LicenseToolStripMenuItem, Me.DisclaimerToolStripMenuItem, Me.ToolStripSeparator8, Me.aboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'TestVersionStripMenuItem
        '
        Me.TestVersionStripMenuItem.Name = "TestVersionStripMenuItem"
        Me.TestVersionStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.TestVersionStripMenuItem.Text = "Test For New Version..."
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(203, 6)
        '
        'contentsToolStripMenuItem
        '
        Me.contentsToolStripMenuItem.Name = "contentsToolStripMenuItem"
        Me.contentsToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.contentsToolStripMenuItem.Text = "&Contents"
        Me.contentsToolStripMenuItem.Visible = False
        '
        'indexToolStripMenuItem
        '
        Me.indexToolStripMenuItem.Name = "indexToolStripMenuItem"
        Me.indexToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.indexToolStripMenuItem.Text = "&Index"
        Me.indexToolStripMenuItem.Visible = False
        '
        'searchToolStripMenuItem
        '
        Me.searchToolStripMenuItem.Name = "searchToolStripMenuItem"
        Me.searchToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.searchToolStripMenuItem.Text = "&Search"
        Me.searchToolStripMenuItem.Visible = False
        '
        'DecisionRulesToolStripMenuItem
        '
        Me.DecisionRulesToolStripMenuItem.Name = "DecisionRulesToolStripMenuItem"
        Me.DecisionRulesToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.DecisionRulesToolStripMenuItem.Text = "Decision Rules..."
        Me.DecisionRulesToolStripMenuItem.Visible = False
        '
        'KnowledgeBaseToolStripMenuItem
        '
        Me.KnowledgeBaseToolStripMenuItem.Name = "KnowledgeBaseToolStripMenuItem"
        Me.KnowledgeBaseToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.KnowledgeBaseToolStripMenuItem.Text = "Knowledge Base..."
        Me.KnowledgeBaseToolStripMenuItem.Visible = False
        '
        'HelpPagesToolStripMenuItem
        '
        Me.HelpPagesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentMenuItem, Me.VideoTutorialsMenuItem, Me.NewPlanMenuItem, Me.PersonsMenuItem, Me.IRAsMenuItem, Me.LongTermMenuItem, Me.AnnuityMenuItem, Me.PensionMenuItem, Me.ParameterMenuItem, Me.BeneficiaryMenuItem, Me.DepositMenuItem, Me.TransferMenuItem, Me.CostMenuItem, Me.WithdrawalMenuItem, Me.ParameterChangeMenuItem, Me.DragDropMenuItem, Me.DoubleClickMenuItem, Me.WhatIfMenuItem, Me.CostsOrWithdrawalsMenuItem, Me.WithdrawalSequenceMenuItem, Me.IndexingMenuItem, Me.AccountCalcMenuItem, Me.OverallCalcMenuItem, Me.MonteCarlo1MenuItem, Me.MonteCarlo2MenuItem, Me.WDRMenuItem, Me.UserQAMenuItem, Me.TaxLawMenuItem, Me.TraceErrorMenuItem})
        Me.HelpPagesToolStripMenuItem.Name = "HelpPagesToolStripMenuItem"
        Me.HelpPagesToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.HelpPagesToolStripMenuItem.Text = "Help Pages"
        '
        'ContentMenuItem
        '
        Me.ContentMenuItem.Name = "ContentMenuItem"
        Me.ContentMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.ContentMenuItem.Tag = "Content"
        Me.ContentMenuItem.Text = "Help Pages Content"
        '
        'VideoTutorialsMenuItem
        '
        Me.VideoTutorialsMenuItem.Name = "VideoTutorialsMenuItem"
        Me.VideoTutorialsMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.VideoTutorialsMenuItem.Tag = "Videos"
        Me.VideoTutorialsMenuItem.Text = "Video Tutorials"
        '
        'NewPlanMenuItem
        '
        Me.NewPlanMenuItem.Name = "NewPlanMenuItem"
        Me.NewPlanMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.NewPlanMenuItem.Tag = "NewPlan"
        Me.NewPlanMenuItem.Text = "Starting A New Plan"
        '
        'PersonsMenuItem
        '
        Me.PersonsMenuItem.Name = "PersonsMenuItem"
        Me.PersonsMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.PersonsMenuItem.Tag = "Persons"
        Me.PersonsMenuItem.Text = "Person Definitions"
        '
        'IRAsMenuItem
        '
        Me.IRAsMenuItem.Name = "IRAsMenuItem"
        Me.IRAsMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.IRAsMenuItem.Tag = "IRAs"
        Me.IRAsMenuItem.Text = "IRAs and Other Plans"
        '
        'LongTermMenuItem
        '
        Me.LongTermMenuItem.Name = "LongTermMenuItem"
        Me.LongTermMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.LongTermMenuItem.Tag = "LongTerm"
        Me.LongTermMenuItem.Text = "Long Term Capital Gain Accounts"
        '
        'AnnuityMenuItem
        '
        Me.AnnuityMenuItem.Name = "AnnuityMenuItem"
        Me.AnnuityMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.AnnuityMenuItem.Tag = "Annuity"
        Me.AnnuityMenuItem.Text = "Annuity Accounts"
        '
        'PensionMenuItem
        '
        Me.PensionMenuItem.Name = "PensionMenuItem"
        Me.PensionMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.PensionMenuItem.Tag = "Pension"
        Me.PensionMenuItem.Text = "Pension Accounts"
        '
        'ParameterMenuItem
        '
        Me.ParameterMenuItem.Name = "ParameterMenuItem"
        Me.ParameterMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.ParameterMenuItem.Tag = "Parameter"
        Me.ParameterMenuItem.Text = "Global Plan Parameters"
        '
        'BeneficiaryMenuItem
        '
        Me.BeneficiaryMenuItem.Name = "BeneficiaryMenuItem"
        Me.BeneficiaryMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.BeneficiaryMenuItem.Tag = "Beneficiary"
        Me.BeneficiaryMenuItem.Text = "Beneficiary Instructions"
        '
        'DepositMenuItem
        '
        Me.DepositMenuItem.Name = "DepositMenuItem"
        Me.DepositMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.DepositMenuItem.Tag = "Deposit"
        Me.DepositMenuItem.Text = "Deposit Instructions"
        '
        'TransferMenuItem
        '
        Me.TransferMenuItem.Name = "TransferMenuItem"
        Me.TransferMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.TransferMenuItem.Tag = "Transfer"
        Me.TransferMenuItem.Text = "Transfer Instructions"
        '
        'CostMenuItem
        '
        Me.CostMenuItem.Name = "CostMenuItem"
        Me.CostMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.CostMenuItem.Tag = "Cost"
        Me.CostMenuItem.Text = "Cost Instructions"
        '
        'WithdrawalMenuItem
        '
        Me.WithdrawalMenuItem.Name = "WithdrawalMenuItem"
        Me.WithdrawalMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.WithdrawalMenuItem.Tag = "Withdrawal"
        Me.WithdrawalMenuItem.Text = "Withdrawal Instructions"
        '
        'ParameterChangeMenuItem
        '
        Me.ParameterChangeMenuItem.Name = "ParameterChangeMenuItem"
        Me.ParameterChangeMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.ParameterChangeMenuItem.Tag = "ParameterChange"
        Me.ParameterChangeMenuItem.Text = "Parameter Change Instructions"
        '
        'DragDropMenuItem
        '
        Me.DragDropMenuItem.Name = "DragDropMenuItem"
        Me.DragDropMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.DragDropMenuItem.Tag = "DragDrop"
        Me.DragDropMenuItem.Text = "Drag-Drop Of Instructionss"
        '
        'DoubleClickMenuItem
        '
        Me.DoubleClickMenuItem.Name = "DoubleClickMenuItem"
        Me.DoubleClickMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.DoubleClickMenuItem.Tag = "DoubleClick"
        Me.DoubleClickMenuItem.Text = "Double Click Instruction To Disable"
        '
        'WhatIfMenuItem
        '
        Me.WhatIfMenuItem.Name = "WhatIfMenuItem"
        Me.WhatIfMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.WhatIfMenuItem.Tag = "WhatIf"
        Me.WhatIfMenuItem.Text = "What-If Experiments"
        '
        'CostsOrWithdrawalsMenuItem
        '
        Me.CostsOrWithdrawalsMenuItem.Name = "CostsOrWithdrawalsMenuItem"
        Me.CostsOrWithdrawalsMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.CostsOrWithdrawalsMenuItem.Tag = "CostsOrWithdrawals"
        Me.CostsOrWithdrawalsMenuItem.Text = "Costs Or Withdrawals, Which?"
        '
        'WithdrawalSequenceMenuItem
        '
        Me.WithdrawalSequenceMenuItem.Name = "WithdrawalSequenceMenuItem"
        Me.WithdrawalSequenceMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.WithdrawalSequenceMenuItem.Tag = "WithdrawalSequence"
        Me.WithdrawalSequenceMenuItem.Text = "Withdrawal Sequences"
        '
        'IndexingMenuItem
        '
        Me.IndexingMenuItem.Name = "IndexingMenuItem"
        Me.IndexingMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.IndexingMenuItem.Tag = "Indexing"
        Me.IndexingMenuItem.Text = "Inflation Indexing"
        '
        'AccountCalcMenuItem
        '
        Me.AccountCalcMenuItem.Name = "AccountCalcMenuItem"
        Me.AccountCalcMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.AccountCalcMenuItem.Tag = "AccountCalc"
        Me.AccountCalcMenuItem.Text = "Account Calculations"
        '
        'OverallCalcMenuItem
        '
        Me.OverallCalcMenuItem.Name = "OverallCalcMenuItem"
        Me.OverallCalcMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.OverallCalcMenuItem.Tag = "OverallCalc"
        Me.OverallCalcMenuItem.Text = "Overall Calculation Results"
        '
        'MonteCarlo1MenuItem
        '
        Me.MonteCarlo1MenuItem.Name = "MonteCarlo1MenuItem"
        Me.MonteCarlo1MenuItem.Size = New System.Drawing.Size(249, 22)
        Me.MonteCarlo1MenuItem.Tag = "MonteCarlo1"
        Me.MonteCarlo1MenuItem.Text = "Monte Carlo Simulation"
        '
        'MonteCarlo2MenuItem
        '
        Me.MonteCarlo2MenuItem.Name = "MonteCarlo2MenuItem"
        Me.MonteCarlo2MenuItem.Size = New System.Drawing.Size(249, 22)
        Me.MonteCarlo2MenuItem.Tag = "MonteCarlo2"
        Me.MonteCarlo2MenuItem.Text = "Monte Carlo Parameters"
        '
        'WDRMenuItem
        '
        Me.WDRMenuItem.Name = "WDRMenuItem"
        Me.WDRMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.WDRMenuItem.Tag = "WDR"
        Me.WDRMenuItem.Text = "Withdrawal Decision Rules"
        '
        'UserQAMenuItem
        '
        Me.UserQAMenuItem.Name = "UserQAMenuItem"
        Me.UserQAMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.UserQAMenuItem.Tag = "UserQA"
        Me.UserQAMenuItem.Text = "User Q and  A"
        '
        'TaxLawMenuItem
        '
        Me.TaxLawMenuItem.Name = "TaxLawMenuItem"
        Me.TaxLawMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.TaxLawMenuItem.Tag = "TaxLaw"
        Me.TaxLawMenuItem.Text = "Tax Laws"
        '
        'TraceErrorMenuItem
        '
        Me.TraceErrorMenuItem.Name = "TraceErrorMenuItem"
        Me.TraceErrorMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.TraceErrorMenuItem.Tag = "TraceError"
        Me.TraceErrorMenuItem.Text = "Trace And Error Logs"
        '
        'VersionHistoryToolStripMenuItem
        '
        Me.VersionHistoryToolStripMenuItem.Name = "VersionHistoryToolStripMenuItem"
        Me.VersionHistoryToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.VersionHistoryToolStripMenuItem.Text = "Version History..."
        '
        'ScreenShotsToolStripMenuItem
        '
        Me.ScreenShotsToolStripMenuItem.Name = "ScreenShotsToolStripMenuItem"
        Me.ScreenShotsToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.ScreenShotsToolStripMenuItem.Text = "Example Screen Shots..."
        Me.ScreenShotsToolStripMenuItem.Visible = False
        '
        'FreewareHelpToolStripMenuItem
        '
        Me.FreewareHelpToolStripMenuItem.Name = "FreewareHelpToolStripMenuItem"
        Me.FreewareHelpToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.FreewareHelpToolStripMenuItem.Text = "Freeware Explained..."
        '
        'TaxAct2001ToolStripMenuItem
        '
        Me.TaxAct2001ToolStripMenuItem.Name = "TaxAct2001ToolStripMenuItem"
        Me.TaxAct2001ToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.TaxAct2001ToolStripMenuItem.Text = "Tax Relief Act Of 2001..."
        '
        'TaxAct2003ToolStripMenuItem
        '
        Me.TaxAct2003ToolStripMenuItem.Name = "TaxAct2003ToolStripMenuItem"
        Me.TaxAct2003ToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.TaxAct2003ToolStripMenuItem.Text = "The 2003 Tax Act..."
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(203, 6)
        '
        'RegistrationToolStripMenuItem
        '
        Me.RegistrationToolStripMenuItem.Name = "RegistrationToolStripMenuItem"
        Me.RegistrationToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.RegistrationToolStripMenuItem.Text = "&Registration..."
        '
        'LicenseToolStripMenuItem
        '
        Me.LicenseToolStripMenuItem.Name = "LicenseToolStripMenuItem"
        Me.LicenseToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.LicenseToolStripMenuItem.Text = "&License..."
        '
        'DisclaimerToolStripMenuItem
        '
        Me.DisclaimerToolStripMenuItem.Name = "DisclaimerToolStripMenuItem"
        Me.DisclaimerToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.DisclaimerToolStripMenuItem.Text = "&Disclaimer..."
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(203, 6)
        '
        'aboutToolStripMenuItem
        '
        Me.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem"
        Me.aboutToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.aboutToolStripMenuItem.Text = "&About..."
        '
        'TestToolStripMenuItem
        '
        Me.TestToolStripMenuItem.Name = "TestToolStripMenuItem"
        Me.TestToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.TestToolStripMenuItem.Text = "Test"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripButton, Me.OpenForecastToolStripButton, Me.SaveForecastToolStripButton, Me.CalculateForecastToolStripButton, Me.RunMonteCarloToolStripButton, Me.DecisionRulesToolStripButton})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(679, 61)
        Me.ToolStrip1.Stretch = True
        Me.ToolStrip1.TabIndex = 6
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'NewToolStripButton
        '
        Me.NewToolStripButton.AutoToolTip = False
        Me.NewToolStripButton.Image = My.Resources.MyResources.NewForecast36
        Me.NewToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.NewToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.NewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripButton.Margin = New System.Windows.Forms.Padding(3, 1, 0, 2)
        Me.NewToolStripButton.Name = "NewToolStripButton"
        Me.NewToolStripButton.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.NewToolStripButton.Size = New System.Drawing.Size(50, 58)
        Me.NewToolStripButton.Text = "New"
        Me.NewToolStripButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.NewToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.NewToolStripButton.ToolTipText = "Start A New Forecaster Plan"
        '
        'OpenForecastToolStripButton
        '
        Me.OpenForecastToolStripButton.AutoToolTip = False
        Me.OpenForecastToolStripButton.Image = My.Resources.MyResources.Open36
        Me.OpenForecastToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.OpenForecastToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.OpenForecastToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenForecastToolStripButton.Margin = New System.Windows.Forms.Padding(18, 1, 0, 2)
        Me.OpenForecastToolStripButton.Name = "OpenForecastToolStripButton"
        Me.OpenForecastToolStripButton.Size = New System.Drawing.Size(40, 58)
        Me.OpenForecastToolStripButton.Text = "Open"
        Me.OpenForecastToolStripButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.OpenForecastToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.OpenForecastToolStripButton.ToolTipText = "Open A Forecaster Plan Data File"
        '
        'SaveForecastToolStripButton
        '
        Me.SaveForecastToolStripButton.AutoToolTip = False
        Me.SaveForecastToolStripButton.Image = My.Resources.MyResources.Save36
        Me.SaveForecastToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.SaveForecastToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.SaveForecastToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveForecastToolStripButton.Margin = New System.Windows.Forms.Padding(15, 1, 0, 2)
        Me.SaveForecastToolStripButton.Name = "SaveForecastToolStripButton"
        Me.SaveForecastToolStripButton.Size = New System.Drawing.Size(40, 58)
        Me.SaveForecastToolStripButton.Text = "Save"
        Me.SaveForecastToolStripButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SaveForecastToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.SaveForecastToolStripButton.ToolTipText = "Save The Forecaster Plan Data"
        '
        'CalculateForecastToolStripButton
        '
        Me.CalculateForecastToolStripButton.AutoToolTip = False
        Me.CalculateForecastToolStripButton.Image = My.Resources.MyResources.CalculateForecast36
        Me.CalculateForecastToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CalculateForecastToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CalculateForecastToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CalculateForecastToolStripButton.Margin = New System.Windows.Forms.Padding(15, 1, 0, 2)
        Me.CalculateForecastToolStripButton.Name = "CalculateForecastToolStripButton"
        Me.CalculateForecastToolStripButton.Size = New System.Drawing.Size(55, 58)
        Me.CalculateForecastToolStripButton.Text = "Calculate"
        Me.CalculateForecastToolStripButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CalculateForecastToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.CalculateForecastToolStripButton.ToolTipText = "Calculate The Forecaster Plan Charts And Tables"
        '
        'RunMonteCarloToolStripButton
        '
        Me.RunMonteCarloToolStripButton.AutoToolTip = False
        Me.RunMonteCarloToolStripButton.Image = My.Resources.MyResources.RunMonteCarlo36
        Me.RunMonteCarloToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.RunMonteCarloToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.RunMonteCarloToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RunMonteCarloToolStripButton.Margin = New System.Windows.Forms.Padding(5, 1, 0, 2)
        Me.RunMonteCarloToolStripButton.Name = "RunMonteCarloToolStripButton"
        Me.RunMonteCarloToolStripButton.Size = New System.Drawing.Size(69, 58)
        Me.RunMonteCarloToolStripButton.Text = "Monte Carlo"
        Me.RunMonteCarloToolStripButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RunMonteCarloToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.RunMonteCarloToolStripButton.ToolTipText = "Run A Monte Carlo Simulation Using" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The Forecaster Plan Data And Calculation Results"
        '
        'DecisionRulesToolStripButton
        '
        Me.DecisionRulesToolStripButton.AutoToolTip = False
        Me.DecisionRulesToolStripButton.Image = My.Resources.MyResources.marketsimulation
        Me.DecisionRulesToolStripButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.DecisionRulesToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DecisionRulesToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DecisionRulesToolStripButton.Margin = New System.Windows.Forms.Padding(5, 1, 0, 2)
        Me.DecisionRulesToolStripButton.Name = "DecisionRulesToolStripButton"
        Me.DecisionRulesToolStripButton.Size = New System.Drawing.Size(78, 58)
        Me.DecisionRulesToolStripButton.Text = "Wthdrw Rules"
        Me.DecisionRulesToolStripButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.DecisionRulesToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.DecisionRulesToolStripButton.ToolTipText = "Run A Market Performance Simulation Using" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The Forecaster Plan Data And Histo" & _
            "rical Market Performance Data"
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 85)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(679, 357)
        Me.WebBrowser1.TabIndex = 8
        Me.WebBrowser1.Visible = False
        '
        'FormMDI
        '
        Me.AllowDrop = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(679, 442)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "FormMDI"
        Me.Text = "Forecaster"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
