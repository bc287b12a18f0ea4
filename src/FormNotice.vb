''' <summary>
''' Shows a fixed notice about checking for new versions and using the help menu, in a dialog titled
''' with the current version caption. The text is built and applied on Load, the close button only
''' closes the form, and FormClosed stores a do-not-show choice when CheckBox1 is checked.
''' </summary>
Public Class FormNotice
    Private Sub FormNotice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim noticetxt As String = ""

            noticetxt = noticetxt & "To keep your Forecaster3 program up to date," & vbNewLine
            noticetxt = noticetxt & "use the 'Help/Test For New Version...'  menu selection" & vbNewLine
            noticetxt = noticetxt & "to see if a newer version is available on the Web site." & vbNewLine
            noticetxt = noticetxt & vbNewLine
            noticetxt = noticetxt & "New versions are created to respond to tax law changes," & vbNewLine
            noticetxt = noticetxt & "and to provide new features and functions." & vbNewLine
            noticetxt = noticetxt & vbNewLine
            noticetxt = noticetxt & "Use the 'Help/Version History...' menu selection to see" & vbNewLine
            noticetxt = noticetxt & "information about the newest Forecaster3 versions." & vbNewLine
            noticetxt = noticetxt & vbNewLine
            noticetxt = noticetxt & "Use the 'Help/Knowledge Base...' menu selection to see" & vbNewLine
            noticetxt = noticetxt & "documentation pages about the Forecaster3 operation." & vbNewLine

            ' The form scales by DPI, with logPixel used for both axes; any failure during loading
            ' is published and shown in a critical message box.
            Me.Text = "Forecaster " & VersionCaption
            Me.AutoScaleMode = AutoScaleMode.Dpi
            Me.AutoScaleDimensions = New System.Drawing.SizeF(logPixel, logPixel)
            TextBoxNotice.Height = 217
            TextBoxNotice.Text = noticetxt
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub FormNotice_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Me.CheckBox1.Checked Then
            ' The value 2 is written under DoNotShow only when the box is checked; leaving the box
            ' unchecked writes nothing, so any earlier stored value stays.
            SaveSetting("forecaster", "FormNotice", "DoNotShow", (2).ToString)
        End If
    End Sub

End Class
