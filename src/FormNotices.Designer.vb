<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormNotices
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.TextBoxNotice = New System.Windows.Forms.TextBox
        Me.ButtonAccept = New System.Windows.Forms.Button
        Me.ButtonDecline = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LabelTitle.Location = New System.Drawing.Point(12, 13)
        Me.LabelTitle.Name = "LabelTitle"
        '
        'TextBoxNotice
        '
        Me.TextBoxNotice.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TextBoxNotice.Location = New System.Drawing.Point(12, 42)
        Me.TextBoxNotice.Multiline = True
        Me.TextBoxNotice.Name = "TextBoxNotice"
        Me.TextBoxNotice.ReadOnly = True
        Me.TextBoxNotice.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxNotice.Size = New System.Drawing.Size(520, 330)
        Me.TextBoxNotice.TabIndex = 2
        '
        'ButtonAccept
        '
        Me.ButtonAccept.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ButtonAccept.Location = New System.Drawing.Point(326, 384)
        Me.ButtonAccept.Name = "ButtonAccept"
        Me.ButtonAccept.Size = New System.Drawing.Size(100, 27)
        Me.ButtonAccept.TabIndex = 0
        Me.ButtonAccept.Text = "Accept"
        '
        'ButtonDecline
        '
        Me.ButtonDecline.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ButtonDecline.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonDecline.Location = New System.Drawing.Point(432, 384)
        Me.ButtonDecline.Name = "ButtonDecline"
        Me.ButtonDecline.Size = New System.Drawing.Size(100, 27)
        Me.ButtonDecline.TabIndex = 1
        Me.ButtonDecline.Text = "Decline"
        '
        'FormNotices
        '
        Me.AcceptButton = Me.ButtonAccept
        Me.ClientSize = New System.Drawing.Size(544, 423)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.TextBoxNotice)
        Me.Controls.Add(Me.ButtonAccept)
        Me.Controls.Add(Me.ButtonDecline)
        Me.MinimizeBox = False
        Me.Name = "FormNotices"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents TextBoxNotice As System.Windows.Forms.TextBox
    Friend WithEvents ButtonAccept As System.Windows.Forms.Button
    Friend WithEvents ButtonDecline As System.Windows.Forms.Button
End Class
