''' <summary>
''' On load, shows the default-rank grid for the first listed year, and does nothing when the
''' default dictionary is missing or empty.
''' </summary>
Public Class FormDefaultRanks

	Private Sub FormDefaultRanks_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If SourceRankDefaultDictionary Is Nothing OrElse SourceRankDefaultDictionary.Count = 0 Then
			Exit Sub
		End If
		ShowOneSourceRankArrayListGrid(Me.Panel1, SourceRankDefaultDictionary.Item(CInt(SourceRankDefaultYearsArrayList(0))), True)
	End Sub
End Class
