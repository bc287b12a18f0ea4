Partial Class FormMDI
    Inherits System.Windows.Forms.Form

    Friend WithEvents RestoreSamplesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FreewareHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KnowledgeBaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents ScreenShotsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents RequestTraceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewTraceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewErrorLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileHorizontalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileVerticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArrangeIconsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VersionHistoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DecisionRulesToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DecisionRulesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnableFileListSlotToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DoubleClickInstructsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpPagesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PersonsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IRAsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewPlanMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LongTermMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnnuityMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PensionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ParameterMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BeneficiaryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DepositMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransferMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CostMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WithdrawalMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CostsOrWithdrawalsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WithdrawalSequenceMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ParameterChangeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WhatIfMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndexingMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DragDropMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AccountCalcMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OverallCalcMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonteCarlo1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonteCarlo2MenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
