''' <summary>
''' Keeps a ToolStripButton disabled while a RadioButton is checked and enabled otherwise. Activate
''' stores the pair in module fields that the shared handler reads, and Deactivate detaches from the
''' last stored RadioButton.
''' </summary>
Module ModuleDynamicControls
    Dim TheToolStripButton As ToolStripButton
    Dim TheRadioButton As RadioButton
    'Adds a CheckedChanged event handler to a RadioButton.
    Public Sub ActivateRadioButtonEventHandler(ByVal RadioButton As RadioButton, ByVal ToolStripButton As ToolStripButton)
        TheToolStripButton = ToolStripButton
        TheRadioButton = RadioButton
        ' Sets the button now, because CheckedChanged fires only on later changes.
        If RadioButton.Checked Then
            ToolStripButton.Enabled = False
        Else
            ToolStripButton.Enabled = True
        End If
        AddHandler TheRadioButton.CheckedChanged, AddressOf RadioButton_CheckedChanged
    End Sub

    Public Sub DeactivateRadioButtonEventHandler()
        RemoveHandler TheRadioButton.CheckedChanged, AddressOf RadioButton_CheckedChanged
    End Sub

    Private Sub RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The checked state comes from sender, but the button toggled is always the last stored
        ' one.
        If DirectCast(sender, RadioButton).Checked Then
            TheToolStripButton.Enabled = False
        Else
            TheToolStripButton.Enabled = True
        End If
    End Sub
End Module
