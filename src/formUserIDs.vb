Imports System.Data.OleDb
Imports System.IO

Imports System.Security.Permissions

Public Class FormUserIDs
    ''' <summary>
    ''' Holds the user table parsed from the decoded user file, and Button1 writes it back, so it
    ''' stays empty when the role check fails.
    ''' </summary>
    Dim dsUsers As New DataSet
    Private Sub FormUserIDs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Me.Owner IsNot Nothing Then
            Me.Icon = Me.Owner.Icon
        End If
        Me.Text = "Forecaster - User Names and Passwords"
        Label1.Text = "Blanks in table are valid user name and password"
        dgUsers.ColumnHeadersDefaultCellStyle.BackColor = Color.BurlyWood

        ' Only Manager or built-in Administrators principals load the file; others get a warning
        ' and an empty grid, with Button1 disabled so nothing can be saved.
        If Threading.Thread.CurrentPrincipal.IsInRole("Manager") _
                Or Threading.Thread.CurrentPrincipal.IsInRole("BuiltIn\Administrators") _
            Then
            Dim sr As StreamReader
            sr = New StreamReader(Globals.UserFileNamePath)
            Dim s As String = sr.ReadToEnd()
            sr.Close()
            ' The file is stored encoded, so DecodeString must run before ReadXml, matching the
            ' EncodeString that Button1 applies before writing.
            s = DecodeString(s)

            dsUsers.ReadXml(New StringReader(s))
            With dgUsers
                .Text = "User Accounts"
                ' Binds the first table, so grid edits and row deletions change dsUsers directly.
                .DataSource = dsUsers.Tables(0)
            End With
            ' Save stays disabled until a cell edit or a row removal enables it.
            Button1.Enabled = False
        Else
            Button1.Enabled = False
            MyMsgBox("You must be a member of the Manager or Administrator's roles to view username and password information", MsgBoxStyle.Exclamation, "Insufficient Permissions", MessageBoxButtons.OK)
        End If
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim s As String = ""
        ' GetXml serializes the edited dataset, the whole file is overwritten, and then the form
        ' closes.
        s = dsUsers.GetXml()
        Dim sw As StreamWriter
        sw = New StreamWriter(Globals.UserFileNamePath)
        s = EncodeString(s)
        sw.Write(s)
        sw.Close()
        Me.Close()


    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub dgUsers_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgUsers.CellEndEdit
        Button1.Enabled = True
    End Sub


    Private Sub dgUsers_RowsDeleted(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles dgUsers.RowsRemoved
        Button1.Enabled = True
    End Sub

End Class
