' A dialog for choosing what to export from one plan item. It then passes itself to
' ExportManager.ExportThisRequest. The caller sets TreeNodeObject or ActiveWindowObject before
' showing it, and Load targets the tree node when one is set, otherwise the active window object.
' Export stays disabled until one of CheckBox1 to CheckBox5 is checked, and CheckBox6 can only be
' ticked while CheckBox2 is checked.
Imports Forecaster3.Globals

Friend Class FormExport
    Inherits System.Windows.Forms.Form
    Private m_TreeNodeObject As PlanItem
    Public Property TreeNodeObject() As PlanItem
        Get
            Return m_TreeNodeObject
        End Get
        Set(ByVal Value As PlanItem)
            m_TreeNodeObject = Value
        End Set
    End Property
    Private m_ActiveWindowObject As PlanItem
    Public Property ActiveWindowObject() As PlanItem
        Get
            Return m_ActiveWindowObject
        End Get
        Set(ByVal Value As PlanItem)
            m_ActiveWindowObject = Value
        End Set
    End Property
    Private TargetWindowObject As PlanItem

    Private Sub FormExport_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Any result other than OK, such as None from the title-bar close button, becomes Cancel,
        ' so callers only ever see OK or Cancel.
        If DialogResult <> System.Windows.Forms.DialogResult.OK Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    Private Sub FormExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form must be shown with an owner, since its icon is copied from it.
        Me.Icon = Owner.Icon
        ButtonExport.Enabled = False
        If (m_TreeNodeObject IsNot Nothing) Then
            TargetWindowObject = m_TreeNodeObject
        Else
            TargetWindowObject = m_ActiveWindowObject
        End If
        With TargetWindowObject
            ' CheckBox6 offers instructions when the item has them and has at least one transfer,
            ' deposit, beneficiary, payin or payout. Otherwise it offers a non-empty collection's
            ' contents unless the collection type is "params". It starts disabled either way.
            If .HasInstructions AndAlso (.Transfers.Count > 0 OrElse .Deposits.Count > 0 OrElse _
                .Beneficiaries.Count > 0 OrElse .Payins.Count > 0 OrElse .Payouts.Count > 0) Then
                CheckBox6.Visible = True
                CheckBox6.Enabled = False
                CheckBox6.Text = "With Instructions Also"
            Else
                If (.ObjectType = "collection") AndAlso (.Count > 0) AndAlso Not (.CollectionType = "params") Then
                    CheckBox6.Visible = True
                    CheckBox6.Enabled = False
                    CheckBox6.Text = "With " & .Title & " Also"
                Else
                    CheckBox6.Visible = False
                End If
            End If
        End With
    End Sub
    Private Sub CheckBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        CheckBox1.Click, CheckBox2.Click, CheckBox3.Click, CheckBox4.Click, CheckBox5.Click

        If CheckBox1.Checked OrElse CheckBox2.Checked OrElse CheckBox3.Checked OrElse CheckBox4.Checked OrElse CheckBox5.Checked Then
            ButtonExport.Enabled = True
        Else
            ButtonExport.Enabled = False
        End If
        ' Unchecking CheckBox2 also clears CheckBox6, so it can never stay checked while disabled.
        If CheckBox2.Checked Then
            CheckBox6.Enabled = True
        Else
            CheckBox6.Checked = False
            CheckBox6.Enabled = False
        End If
    End Sub
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub ButtonExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonExport.Click
        ExportManager.ExportThisRequest(Me)
        ' OK is set only after the export call returns, which closes the modal dialog.
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
