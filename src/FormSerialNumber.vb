''' <summary>
''' Dialog for entering a registration serial. On load it reports any serial PlanList already holds,
''' with the saved-file allowance that PlanList.FileNumberLimit gives; limits of 900 or more are
''' shown as unlimited. On confirm it checks the entered text, then either stores it in
''' PlanList.UserRegistrationCode or clears that code. TextChanged sets DataEntered, so confirming
''' without typing anything just cancels.
''' </summary>
Public Class FormSerialNumber

    ''' <summary>
    ''' Set only by TextBox1_TextChanged and never reset, so it stays False until the user edits the
    ''' box.
    ''' </summary>
    Private DataEntered As Boolean

    Private Sub FormSerialNumber_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim wstr As String = ""

            Text = "Forecaster " & Globals.VersionCaption & " - Serial Information"

            LinkLabel1.Text = "http://www.registration.example/register.html"
            ' An empty code hides the label; otherwise the label shows the stored code and the
            ' file allowance.
            If Len(PlanList.UserRegistrationCode) = 0 Then
                LabelRegistrationFound.Visible = False
            Else
                If PlanList.FileNumberLimit >= 900 Then
                    wstr = "You are allowed an unlimited" & vbCrLf & "number of saved files."
                Else
                    wstr = "You are allowed a maximum" & vbCrLf & "of " & PlanList.FileNumberLimit & " saved files."
                End If
                LabelRegistrationFound.Visible = True
                LabelRegistrationFound.Text = "You are already registered." & vbCrLf & _
                                             "Serial Number: """ & PlanList.UserRegistrationCode & """." & vbCrLf & _
                                             wstr
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Try
            Dim s As String
            Dim val As Integer
            Dim max As Integer


            If DataEntered AndAlso TextBox1.Text.Length > 0 Then

                ' The first three characters of the decoded text must convert to an integer
                ' strictly between 500 and 1000, so 501 through 999 pass. If the decoded text has
                ' fewer than three characters, or those characters are not numeric, Substring or
                ' CInt throws. The Catch treats that the same as an invalid serial.
                s = Security.DecodeString(TextBox1.Text)
                val = CInt(s.Substring(0, 3))

                If val > 500 AndAlso val < 1000 Then
                    PlanList.UserRegistrationCode = TextBox1.Text

                    ' The limit is read after the new code is stored, so the message shows
                    ' PlanList's allowance as it stands with that code in place.
                    max = PlanList.FileNumberLimit
                    If max >= 900 Then
                        MyMsgBox("You are now allowed an unlimited number of saved files.", MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Else
                        MyMsgBox("You are now allowed a maximum of " & max & " saved files.", MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    End If

                    DialogResult = Windows.Forms.DialogResult.OK

                Else
                    MyMsgBox("Invalid Serial Number" & vbCrLf & "You are now allowed a maximum of " & 2 & " saved files.", MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    ' A failed check clears any code stored earlier rather than keeping it.
                    PlanList.UserRegistrationCode = ""
                    DialogResult = Windows.Forms.DialogResult.Cancel
                End If

            Else
                ' The box was never edited or is empty, so the dialog cancels and PlanList is left
                ' unchanged.
                DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        Catch ex As Exception
            MyMsgBox("Invalid Serial Number" & vbCrLf & "You are are now allowed a maximum of " & 2 & " saved files.", MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
            PlanList.UserRegistrationCode = ""
            DialogResult = Windows.Forms.DialogResult.Cancel
        End Try

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        DataEntered = True
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Process.Start opens whatever LinkLabel1.Text holds, which Load sets, so the link target
        ' follows the label text.
        System.Diagnostics.Process.Start(LinkLabel1.Text)
    End Sub

End Class
