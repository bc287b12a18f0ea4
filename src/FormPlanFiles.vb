''' <summary>
''' The saved-plans dialog of the free version's file limit. Deleting a plan from the list frees its
''' slot through PlanList.Remove; OK is offered only after a removal.
''' </summary>
Friend Class FormPlanFiles

    Public Sub PutCollection(ByVal FileNames As Collection)
        ListBoxFiles.Items.Clear()
        For Each FileName As Object In FileNames
            ListBoxFiles.Items.Add(CStr(FileName))
        Next
    End Sub

    Public Sub WriteLabel(ByVal Msg As String)
        LabelInstructions.Text = Msg
    End Sub

    Private Sub ListBoxFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxFiles.SelectedIndexChanged
        ButtonDelete.Enabled = ListBoxFiles.SelectedIndex >= 0
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
        PlanList.Remove(CStr(ListBoxFiles.SelectedItem))
        ListBoxFiles.Items.RemoveAt(ListBoxFiles.SelectedIndex)
        ButtonOK.Enabled = True
    End Sub
End Class
