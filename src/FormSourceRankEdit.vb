''' <summary>
''' Lets the user edit the ranks in SourceRankArrayList through a grid built on load, renumber them
''' in sorted order, and accept them only after they pass checks. Each sort sets the shared
''' RankSortTarget to ASSIGNEDSHORTFALLRANK first and resets it to NOTARGET afterwards, so Sort runs
''' with that target set and the shared setting is left cleared. The caller fills
''' SourceRankArrayList before showing the form and reads DialogResult, which becomes OK only when
''' validation succeeds.
''' </summary>
Public Class FormSourceRankEdit

    Public SourceRankArrayList As ArrayList

    Private WithEvents DataGridView2 As DataGridView   ' this grid

    Private Const ErrMsg As String = "Not a number." & vbCrLf & "To recover, clear entry."

    Private Sub FormSourceRankEdit_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.DataGridView2 = ShowOneSourceRankArrayListGrid(PanelSourceRank, SourceRankArrayList, False)
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ButtonSort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSort.Click
        RankSortTarget = SortTarget.ASSIGNEDSHORTFALLRANK
        Me.SourceRankArrayList.Sort()
        RankSortTarget = SortTarget.NOTARGET
        ' Every rank is overwritten with its position in sorted order, so three entries become 1,
        ' 2 and 3 whatever they held before, and Refresh then repaints the grid with the new
        ' values.
        For i As Integer = 0 To (Me.SourceRankArrayList.Count - 1)
            Me.SourceRankArrayList.Item(i).Rank = i + 1
        Next
        Me.DataGridView2.Refresh()

    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        Dim SR As SourceRank
        Dim prev As Decimal = 0
        Dim prevTitle As String = ""
        RankSortTarget = SortTarget.ASSIGNEDSHORTFALLRANK
        Me.SourceRankArrayList.Sort()
        RankSortTarget = SortTarget.NOTARGET
        For Each SR In Me.SourceRankArrayList
            ' Rank zero is checked before the duplicate test, so a first entry of rank 0 is
            ' reported as a zero rank rather than as a duplicate of the starting prev value of 0.
            If 0 = SR.Rank Then
                MyMsgBox("Zero rank for """ & SR.AssetTitle & """ not allowed", MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Ranking Error", MessageBoxButtons.OK)
                Exit Sub
            End If
            ' Each entry is compared only with the one just before it in sorted order, so ranks 1,
            ' 2, 2 report the second and third titles together.
            If prev = SR.Rank Then
                MyMsgBox("Duplicate rank for """ & prevTitle & """ and """ & SR.AssetTitle & """", MsgBoxStyle.Critical, "Duplicate Ranking Error", MessageBoxButtons.OK)
                Exit Sub
            End If
            prev = SR.Rank
            prevTitle = SR.AssetTitle

        Next
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub DataGridView2_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView2.DataError
        ' Context is a flags value compared for exact equality, so only this full combination
        ' suppresses the exception, while Parsing plus Commit alone shows the message but leaves
        ' ThrowException as it was.
        If e.Context = (DataGridViewDataErrorContexts.Parsing Or DataGridViewDataErrorContexts.Commit Or DataGridViewDataErrorContexts.LeaveControl) Then
            e.ThrowException = False
            MyMsgBox(ErrMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        ElseIf e.Context = (DataGridViewDataErrorContexts.Parsing Or DataGridViewDataErrorContexts.Commit) Then   ' Commit  seems to indicate enter key
            MyMsgBox(ErrMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End If
    End Sub

End Class
