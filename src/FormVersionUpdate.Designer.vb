<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class FormVersionUpdate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormVersionUpdate))
        Me.LabelMsg = New System.Windows.Forms.Label
        Me.CheckBoxDoNotNag = New System.Windows.Forms.CheckBox
        Me.ButtonDownload = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.CheckBoxPhoneHomeEverySartup = New System.Windows.Forms.CheckBox
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LabelMsg
        '
        Me.LabelMsg.Location = New System.Drawing.Point(13, 18)
        Me.LabelMsg.Name = "LabelMsg"
        Me.LabelMsg.Size = New System.Drawing.Size(416, 126)
        Me.LabelMsg.TabIndex = 0
        Me.LabelMsg.Text = "LabelMsg"
        Me.LabelMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CheckBoxDoNotNag
        '
        Me.CheckBoxDoNotNag.AutoSize = True
        Me.CheckBoxDoNotNag.Location = New System.Drawing.Point(203, 221)
        Me.CheckBoxDoNotNag.Name = "CheckBoxDoNotNag"
        Me.CheckBoxDoNotNag.Size = New System.Drawing.Size(193, 17)
        Me.CheckBoxDoNotNag.TabIndex = 1
        Me.CheckBoxDoNotNag.Text = " Don't Show Again For This Version"
        '
        'ButtonDownload
        '
        Me.ButtonDownload.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.ButtonDownload.Location = New System.Drawing.Point(48, 166)
        Me.ButtonDownload.Name = "ButtonDownload"
        Me.ButtonDownload.Size = New System.Drawing.Size(139, 31)
        Me.ButtonDownload.TabIndex = 3
        Me.ButtonDownload.Text = "Download New Version"
        Me.ButtonDownload.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.No
        Me.ButtonCancel.Location = New System.Drawing.Point(48, 213)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(139, 31)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "Skip Download Now"
        Me.ButtonCancel.Visible = False
        '
        'CheckBoxPhoneHomeEverySartup
        '
        Me.CheckBoxPhoneHomeEverySartup.AutoSize = True
        Me.CheckBoxPhoneHomeEverySartup.Location = New System.Drawing.Point(66, 268)
        Me.CheckBoxPhoneHomeEverySartup.Name = "CheckBoxPhoneHomeEverySartup"
        Me.CheckBoxPhoneHomeEverySartup.Size = New System.Drawing.Size(297, 17)
        Me.CheckBoxPhoneHomeEverySartup.TabIndex = 5
        Me.CheckBoxPhoneHomeEverySartup.Text = "Check The Web Site For New A Version At Every Statup."
        Me.CheckBoxPhoneHomeEverySartup.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(175, 187)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(96, 28)
        Me.ButtonOK.TabIndex = 6
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'FormVersionUpdate
        '
        Me.AcceptButton = Me.ButtonDownload
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(441, 312)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.CheckBoxPhoneHomeEverySartup)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonDownload)
        Me.Controls.Add(Me.CheckBoxDoNotNag)
        Me.Controls.Add(Me.LabelMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormVersionUpdate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Version Update"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelMsg As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDoNotNag As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonDownload As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents CheckBoxPhoneHomeEverySartup As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
End Class
