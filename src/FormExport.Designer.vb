<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormExport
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
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonExport = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBoxDesignerForm = New System.Windows.Forms.CheckBox
        Me.LabelWait = New System.Windows.Forms.Label
        Me.CheckBox6 = New System.Windows.Forms.CheckBox
        Me.LabelTakeAwhile = New System.Windows.Forms.Label
        Me.CheckBox5 = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(221, 179)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(104, 29)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonExport
        '
        Me.ButtonExport.Location = New System.Drawing.Point(92, 179)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.Size = New System.Drawing.Size(104, 29)
        Me.ButtonExport.TabIndex = 6
        Me.ButtonExport.Text = "Export"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(37, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Export selected items"
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Enabled = False
        Me.CheckBox4.Location = New System.Drawing.Point(38, 122)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(250, 17)
        Me.CheckBox4.TabIndex = 13
        Me.CheckBox4.Text = "All The Displayed Charts And Tables Of Results"
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(38, 98)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(204, 17)
        Me.CheckBox3.TabIndex = 12
        Me.CheckBox3.Text = "All Component Data From Whole Plan"
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Enabled = False
        Me.CheckBox2.Location = New System.Drawing.Point(38, 74)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(219, 17)
        Me.CheckBox2.TabIndex = 11
        Me.CheckBox2.Text = "Component Data Of Selected Tree Node"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(38, 50)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(180, 17)
        Me.CheckBox1.TabIndex = 10
        Me.CheckBox1.Text = "The Outline Window Tree Graph"
        '
        'CheckBoxDesignerForm
        '
        Me.CheckBoxDesignerForm.AutoSize = True
        Me.CheckBoxDesignerForm.Location = New System.Drawing.Point(187, 18)
        Me.CheckBoxDesignerForm.Name = "CheckBoxDesignerForm"
        Me.CheckBoxDesignerForm.Size = New System.Drawing.Size(94, 17)
        Me.CheckBoxDesignerForm.TabIndex = 17
        Me.CheckBoxDesignerForm.Text = "Designer Form"
        '
        'LabelWait
        '
        Me.LabelWait.AutoSize = True
        Me.LabelWait.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, _
                    System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelWait.Location = New System.Drawing.Point(21, 177)
        Me.LabelWait.Name = "LabelWait"
        Me.LabelWait.Size = New System.Drawing.Size(364, 16)
        Me.LabelWait.TabIndex = 18
        Me.LabelWait.Text = "Please Wait While Excel WorkSheets Are Created..."
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Enabled = False
        Me.CheckBox6.Location = New System.Drawing.Point(264, 74)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(128, 17)
        Me.CheckBox6.TabIndex = 19
        Me.CheckBox6.Text = "With Instructions Also"
        '
        'LabelTakeAwhile
        '
        Me.LabelTakeAwhile.AutoSize = True
        Me.LabelTakeAwhile.Location = New System.Drawing.Point(76, 205)
        Me.LabelTakeAwhile.Name = "LabelTakeAwhile"
        Me.LabelTakeAwhile.Size = New System.Drawing.Size(241, 13)
        Me.LabelTakeAwhile.TabIndex = 20
        Me.LabelTakeAwhile.Text = "(This may take awhile for large amounts of data...)"
        Me.LabelTakeAwhile.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelTakeAwhile.Visible = False
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Enabled = False
        Me.CheckBox5.Location = New System.Drawing.Point(38, 147)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(134, 17)
        Me.CheckBox5.TabIndex = 21
        Me.CheckBox5.Text = "Only Selected Window"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'FormExport
        '
        Me.AcceptButton = Me.ButtonExport
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(426, 248)
        Me.Controls.Add(Me.CheckBox5)
        Me.Controls.Add(Me.LabelTakeAwhile)
        Me.Controls.Add(Me.CheckBox6)
        Me.Controls.Add(Me.LabelWait)
        Me.Controls.Add(Me.CheckBoxDesignerForm)
        Me.Controls.Add(Me.CheckBox4)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonExport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormExport"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonExport As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDesignerForm As System.Windows.Forms.CheckBox
    Friend WithEvents LabelWait As System.Windows.Forms.Label
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents LabelTakeAwhile As System.Windows.Forms.Label
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
End Class
