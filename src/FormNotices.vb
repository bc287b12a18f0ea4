''' <summary>
''' Accept/Decline notice dialog: the licence, the disclaimer, the tax-act notes and the error log.
''' Decline, or closing the window, answers DialogResult.Cancel.
''' </summary>
Public Class FormNotices
    Public IsNotModal As Boolean = False

    Public Sub LoadLicenseMsg()
        ShowNotice("Software License Agreement", My.Resources.MyResources.softwarelicenseagreement, True)
    End Sub

    Public Sub LoadDisclaimerMsg()
        ShowNotice("Disclaimer", My.Resources.MyResources.disclaimer, True)
    End Sub

    Public Sub LoadTaxAct2001()
        ShowNotice("Tax Relief Act Of 2001", My.Resources.MyResources.taxreliefactof2001, False)
    End Sub

    Public Sub LoadTaxAct2003()
        ShowNotice("The 2003 Tax Act", My.Resources.MyResources.the2003taxact, False)
    End Sub

    ''' <summary>
    ''' Shows the error log of the last calculation. When IsNotModal is set the form shows itself
    ''' modeless, so the main window can bring it forward later.
    ''' </summary>
    Public Sub LoadErrorLogFile()
        ShowNotice("Error Log", File.ReadAllText(Globals.ErrorLogFile), False)
        If IsNotModal Then
            Me.Owner = FormMDI
            Me.Show()
        End If
    End Sub

    Private Sub ShowNotice(ByVal Title As String, ByVal NoticeText As String, ByVal AskToAccept As Boolean)
        Me.Text = "Forecaster " & VersionCaption & " - " & Title
        LabelTitle.Text = Title
        TextBoxNotice.Text = NoticeText
        TextBoxNotice.Select(0, 0)
        ButtonDecline.Visible = AskToAccept
        If Not AskToAccept Then ButtonAccept.Text = "Close"
    End Sub

    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAccept.Click
        If IsNotModal Then
            Me.Close()
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
End Class
