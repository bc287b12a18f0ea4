<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPrintImage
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CheckBoxPrintImage4 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxPrintImage3 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxPrintImage2 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxPrintImage1 = New System.Windows.Forms.CheckBox()
        Me.ChartPrintImage = New SoftwareFX.ChartFX.Lite.Chart()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(496, 95)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Retiree Payout"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(496, 73)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Other Payouts"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(496, 50)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Additions"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(496, 28)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Balance"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBoxPrintImage4
        '
        Me.CheckBoxPrintImage4.BackColor = System.Drawing.Color.Gold
        Me.CheckBoxPrintImage4.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxPrintImage4.Checked = True
        Me.CheckBoxPrintImage4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxPrintImage4.Location = New System.Drawing.Point(477, 92)
        Me.CheckBoxPrintImage4.Margin = New System.Windows.Forms.Padding(2)
        Me.CheckBoxPrintImage4.Name = "CheckBoxPrintImage4"
        Me.CheckBoxPrintImage4.Size = New System.Drawing.Size(19, 20)
        Me.CheckBoxPrintImage4.TabIndex = 15
        Me.CheckBoxPrintImage4.UseVisualStyleBackColor = False
        '
        'CheckBoxPrintImage3
        '
        Me.CheckBoxPrintImage3.BackColor = System.Drawing.Color.Tomato
        Me.CheckBoxPrintImage3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxPrintImage3.Checked = True
        Me.CheckBoxPrintImage3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxPrintImage3.Location = New System.Drawing.Point(477, 70)
        Me.CheckBoxPrintImage3.Margin = New System.Windows.Forms.Padding(2)
        Me.CheckBoxPrintImage3.Name = "CheckBoxPrintImage3"
        Me.CheckBoxPrintImage3.Size = New System.Drawing.Size(19, 20)
        Me.CheckBoxPrintImage3.TabIndex = 14
        Me.CheckBoxPrintImage3.UseVisualStyleBackColor = False
        '
        'CheckBoxPrintImage2
        '
        Me.CheckBoxPrintImage2.BackColor = System.Drawing.Color.Lime
        Me.CheckBoxPrintImage2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxPrintImage2.Checked = True
        Me.CheckBoxPrintImage2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxPrintImage2.Location = New System.Drawing.Point(477, 48)
        Me.CheckBoxPrintImage2.Margin = New System.Windows.Forms.Padding(2)
        Me.CheckBoxPrintImage2.Name = "CheckBoxPrintImage2"
        Me.CheckBoxPrintImage2.Size = New System.Drawing.Size(19, 20)
        Me.CheckBoxPrintImage2.TabIndex = 13
        Me.CheckBoxPrintImage2.UseVisualStyleBackColor = False
        '
        'CheckBoxPrintImage1
        '
        Me.CheckBoxPrintImage1.BackColor = System.Drawing.Color.DodgerBlue
        Me.CheckBoxPrintImage1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxPrintImage1.Checked = True
        Me.CheckBoxPrintImage1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxPrintImage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxPrintImage1.Location = New System.Drawing.Point(477, 26)
        Me.CheckBoxPrintImage1.Margin = New System.Windows.Forms.Padding(2)
        Me.CheckBoxPrintImage1.Name = "CheckBoxPrintImage1"
        Me.CheckBoxPrintImage1.Size = New System.Drawing.Size(19, 20)
        Me.CheckBoxPrintImage1.TabIndex = 12
        Me.CheckBoxPrintImage1.UseVisualStyleBackColor = False
        '
        'ChartPrintImage
        '
        Me.ChartPrintImage.BackColor = System.Drawing.SystemColors.Window
        Me.ChartPrintImage.Border = False
        Me.ChartPrintImage.BorderObject = New SoftwareFX.ChartFX.Lite.DefaultBorder(SoftwareFX.ChartFX.Lite.BorderType.Line, System.Drawing.SystemColors.Control)
        Me.ChartPrintImage.Gallery = SoftwareFX.ChartFX.Lite.Gallery.Scatter
        Me.ChartPrintImage.LineWidth = 3
        Me.ChartPrintImage.Location = New System.Drawing.Point(0, 0)
        Me.ChartPrintImage.Margin = New System.Windows.Forms.Padding(2)
        Me.ChartPrintImage.Name = "ChartPrintImage"
        Me.ChartPrintImage.NSeries = 1
        Me.ChartPrintImage.Size = New System.Drawing.Size(473, 144)
        Me.ChartPrintImage.TabIndex = 21
        '
        'FormPrintImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(583, 144)
        Me.Controls.Add(Me.ChartPrintImage)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CheckBoxPrintImage4)
        Me.Controls.Add(Me.CheckBoxPrintImage3)
        Me.Controls.Add(Me.CheckBoxPrintImage2)
        Me.Controls.Add(Me.CheckBoxPrintImage1)
        Me.Enabled = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "FormPrintImage"
        Me.Text = "FormPrintImage"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxPrintImage4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxPrintImage3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxPrintImage2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxPrintImage1 As System.Windows.Forms.CheckBox
    Friend WithEvents ChartPrintImage As SoftwareFX.ChartFX.Lite.Chart
End Class
