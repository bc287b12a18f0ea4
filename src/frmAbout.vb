Public Class frmAbout

    Private Sub formAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ss As String
        Try
            Me.Text = "Forecaster " + Globals.VersionCaption
            ' The form must be shown with an owner. If Owner is Nothing this line throws, and the
            ' Catch below reports the error.
            Me.Icon = Me.Owner.Icon

            lblTitle.Text = "Retirement " & My.Application.Info.Title & " Program - Version " & Globals.FullVersionCaption
            lblWebAddress.Text = "http://www.planner-help.example"
            lblCopyright.Text = My.Application.Info.Copyright & " All Rights Reserved."

            lblDescription.Text = ""
            lblDescription.Text += "The Forecaster program assists you to organize and " & _
                "manage your retirement and estate planning."
            lblDescription.Text += " Each Forecaster plan represents a set of assets whose " & _
                "future performance is simulated by the Forecaster program. " & _
                "By varying assumptions of parameters such as tax rates, " & _
                "inflation rates, rates of return, and legal arrangements such as " & _
                "trusts, you use the Forecaster program to zero in on the strategies " & _
                "to follow for achieving the best outcomes."

            lblCodebase.Text = ""
            ' A build counts as a trial only while its expiry is later than now. For example, an
            ' expiry tomorrow appends " - Trial" and shows the date, while a past expiry falls
            ' through to the update texts.
            If Globals.Expires > Now() Then
                lblTitle.Text += " - Trial"
                ss = ""
                ss = ss & "The license period for this trial version expires on " & Globals.Expires & "."
                ss += ControlChars.NewLine + "The program then must be replaced by a current version."
                ss += ControlChars.NewLine + "See Help/Trial Version Help... for more information."
                Me.lblCodebase.Text = ss
            Else
                If Globals.PhoneHomeEverySartup Then
                    lblCodebase.Text = "NOTE: This program sends a message to the" + _
                                ControlChars.NewLine + _
                                "TorriNex Web site to check" + _
                                ControlChars.NewLine + _
                                "for a new version at every startup." + _
                                ControlChars.NewLine + _
                                "This may cause a slight delay in the program's initialization."
                Else
                    lblCodebase.Text = ControlChars.NewLine + _
                        "Use ""Help/Test For New Version...""" + _
                        ControlChars.NewLine + _
                        "to test for an available update."
                End If
            End If
        Catch ex As Exception
            ' Publish logs the report, shows its own notice and starts the mail message before the
            ' exception text itself is displayed.
            Forecaster3.ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, CType(MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, MsgBoxStyle), "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

    End Sub

End Class
