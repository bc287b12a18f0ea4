<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPlanFiles
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelInstructions = New System.Windows.Forms.Label
        Me.ListBoxFiles = New System.Windows.Forms.ListBox
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LabelInstructions
        '
        Me.LabelInstructions.Location = New System.Drawing.Point(12, 9)
        Me.LabelInstructions.Name = "LabelInstructions"
        Me.LabelInstructions.Size = New System.Drawing.Size(520, 100)
        '
        'ListBoxFiles
        '
        Me.ListBoxFiles.HorizontalScrollbar = True
        Me.ListBoxFiles.Location = New System.Drawing.Point(12, 112)
        Me.ListBoxFiles.Name = "ListBoxFiles"
        Me.ListBoxFiles.Size = New System.Drawing.Size(520, 186)
        Me.ListBoxFiles.TabIndex = 0
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Enabled = False
        Me.ButtonDelete.Location = New System.Drawing.Point(12, 310)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.Size = New System.Drawing.Size(100, 27)
        Me.ButtonDelete.TabIndex = 1
        Me.ButtonDelete.Text = "Delete"
        '
        'ButtonOK
        '
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Enabled = False
        Me.ButtonOK.Location = New System.Drawing.Point(326, 310)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(100, 27)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(432, 310)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(100, 27)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "Cancel"
        '
        'FormPlanFiles
        '
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(544, 349)
        Me.Controls.Add(Me.LabelInstructions)
        Me.Controls.Add(Me.ListBoxFiles)
        Me.Controls.Add(Me.ButtonDelete)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPlanFiles"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Forecaster - Saved Plans"
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents LabelInstructions As System.Windows.Forms.Label
    Friend WithEvents ListBoxFiles As System.Windows.Forms.ListBox
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
