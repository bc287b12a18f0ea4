''' <summary>
''' Shows a new-version alert whose buttons close the dialog by setting DialogResult: Cancel gives
''' No, Download gives Yes and OK gives OK. The caller reads that value from ShowDialog to decide
''' what to do.
''' </summary>
Public Class FormVersionUpdate

    Private Sub FormNotices_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = "Forecaster " & Globals.VersionCaption & " - New Version Alert"

        Catch ex As Exception
            ' A failure while setting the title is published and shown, so the dialog still opens.
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.No
    End Sub

    Private Sub ButtonDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDownload.Click
        Me.DialogResult = Windows.Forms.DialogResult.Yes
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
