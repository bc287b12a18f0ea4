''' <summary>
''' Collects print choices and hands the held PlanItem to PrintManager.PrintThisRequest, passing
''' itself so the manager can read them. The print button is enabled only while at least one of six
''' content checkboxes is ticked. CheckBox5 switches the button between printing and previewing, and
''' is restored on Load and saved on FormClosed. The dialog closes with OK only when the request
''' returns OK.
''' </summary>
Friend Class FormPrint
    Inherits System.Windows.Forms.Form
    Private m_ForecasterObject As PlanItem
    Public Property ForecasterObject() As PlanItem
        Get
            Return m_ForecasterObject
        End Get
        Set(ByVal Value As PlanItem)
            m_ForecasterObject = Value
        End Set
    End Property
    Private Sub FormPrint_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        SaveSetting("forecaster", "PrintOptions", "Preview", CStr(CheckBox5.Checked))
        ' Any other result, including closing from the title bar, is reported to the caller as
        ' Cancel.
        If DialogResult <> System.Windows.Forms.DialogResult.OK Then DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub FormPrint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Needs an owner form; showing the dialog without one fails here.
        Me.Icon = Me.Owner.Icon
        ButtonPrint.Enabled = False
        ' The current checkbox state is the default when nothing has been stored yet.
        CheckBox5.Checked = CBool(GetSetting("forecaster", "PrintOptions", "Preview", CStr(CheckBox5.Checked)))
        If CheckBox5.Checked Then ButtonPrint.Text = "Preview" Else ButtonPrint.Text = "Print"
    End Sub
    Private Sub CheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.Click, CheckBox2.Click, CheckBox3.Click, CheckBox4.Click, CheckBox5.Click, CheckBox8.Click, CheckBox9.Click
        ' CheckBox5 is left out, so choosing preview alone does not enable the button.
        If CheckBox1.Checked OrElse CheckBox2.Checked OrElse CheckBox3.Checked OrElse CheckBox4.Checked OrElse CheckBox8.Checked OrElse CheckBox9.Checked Then
            ButtonPrint.Enabled = True
        Else
            ButtonPrint.Enabled = False
        End If
        If CheckBox2.Checked Then CheckBox6.Enabled = True Else CheckBox6.Enabled = False
        If CheckBox5.Checked Then ButtonPrint.Text = "Preview" Else ButtonPrint.Text = "Print"
    End Sub
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub ButtonPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPrint.Click
        Dim braccepted As System.Windows.Forms.DialogResult
        braccepted = PrintManager.PrintThisRequest(m_ForecasterObject, Me)
        If braccepted = System.Windows.Forms.DialogResult.OK Then
            DialogResult = braccepted
        Else
            ' On any result other than OK the dialog stays open for another attempt.
            ButtonCancel.Text = "Close"
        End If
    End Sub
End Class
