''' <summary>
''' Dialog that asks for a year, checks it and stores it both in a variable declared outside this
''' class and in the saved settings, closing with OK only when the value passes. Load fills the box
''' with the last saved year. After the dialog closes, callers read the result through Year.
''' </summary>
Public Class FormRequestTrace

    Public ReadOnly Property Year() As Integer
        Get
            Year = TraceYear_RequestTraceFormProperty
        End Get
    End Property

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            ' Integer.Parse throws on empty or non-numeric text and the range test throws too, so
            ' both go to the Catch and the dialog stays open. Only 301 through 3999 pass: 300 and
            ' 4000 are rejected. The variable is assigned before the range test, so a rejected
            ' number stays in it.
            TraceYear_RequestTraceFormProperty = Integer.Parse(TextBoxYear.Text)
            If TraceYear_RequestTraceFormProperty <= 300 OrElse TraceYear_RequestTraceFormProperty >= 4000 Then _
                            Throw New Exception("Number out of range ")

            SaveSetting("forecaster", "FormRequestTrace", "TraceYear", CStr(TraceYear_RequestTraceFormProperty))
            DialogResult = Windows.Forms.DialogResult.OK
        Catch
            MyMsgBox("Bad entry for year value", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub FormNotices_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Text = "Forecaster " & Globals.VersionCaption & " - Request Trace"
            ' Show makes the form visible before Focus is called, because Focus does nothing on a
            ' control that cannot yet take focus.
            Show()

            TextBoxYear.Text = GetSetting("forecaster", "FormRequestTrace", "TraceYear", "")
            TextBoxYear.SelectionStart = 0
            TextBoxYear.SelectionLength = 0
            TextBoxYear.Focus()

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

End Class
