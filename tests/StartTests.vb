' WinForms and the program's modules are process-wide: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    ''' <summary>
    ''' Answers the program's modal windows the way a user would and records what it saw.
    ''' </summary>
    Private Class User
        Public Seen As New List(Of String)
        Public MainWindowState As String
        Public DeclineLicence As Boolean
        Public WithEvents Clock As New Timer With {.Interval = 200}

        Private Sub Clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clock.Tick
            For Each f As Form In Application.OpenForms
                If TypeOf f Is FormNotices AndAlso f.Visible AndAlso Not Seen.Contains(f.Text) Then
                    Seen.Add(f.Text)
                    Dim answer As String = If(DeclineLicence, "ButtonDecline", "ButtonAccept")
                    CType(f.Controls(answer), Button).PerformClick()
                    Exit Sub
                ElseIf f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                    ' The test host's own arguments reach the program as a plan file name it
                    ' refuses, and the rest of the load (the tips notice) is skipped.
                    f.Close()
                    Exit Sub
                End If
            Next
            Dim main As FormMDI = Global.Forecaster3.My.MyProject.Forms.FormMDI
            If Seen.Count = 2 AndAlso Not main.SplashActive AndAlso main.Visible Then
                Clock.Stop()
                MainWindowState = main.Text & "|" & main.NewToolStripButton.Enabled & main.SaveForecastToolStripButton.Enabled & _
                    main.CalculateForecastToolStripButton.Enabled & main.PrintToolStripMenuItem.Enabled & main.ExportToolStripMenuItem.Enabled
                main.Close()
            End If
        End Sub
    End Class

    Private Function StartProgram(ByVal DeclineLicence As Boolean) As User
        ' Notices come back when their stored status is cleared, as Help/License... Decline does.
        SaveSetting("forecaster", "PlanLicense", "LicenseStatus", "")
        SaveSetting("forecaster", "PlanDisclaimer", "DisclaimerStatus", "")
        ' A main window of an earlier test left the window placement restored.
        WindowRestoreComplete = False
        Dim user As New User With {.DeclineLicence = DeclineLicence}
        user.Clock.Start()
        Global.Forecaster3.My.MyProject.Application.Run(New String() {})
        user.Clock.Stop()
        Return user
    End Function

    <Fact> Public Sub StartShowsNoticesSplashAndMainWindowInItsStartState()
        Dim user As User = StartProgram(False)
        Assert.Equal(2, user.Seen.Count)
        Assert.Contains("License", user.Seen(0))
        Assert.Contains("Disclaimer", user.Seen(1))
        Assert.Equal("done", GetSetting("forecaster", "PlanLicense", "LicenseStatus", ""))
        ' New enabled; Save, Calculate, Print and Export disabled until a plan is open.
        Assert.Equal("Forecaster " & VersionCaption & "|TrueFalseFalseFalseFalse", user.MainWindowState)
        Assert.NotEmpty(IRAsSingleLifeExpectancy)
    End Sub

    <Fact> Public Sub DecliningTheLicenceEndsTheProgramBeforeTheMainWindow()
        Dim user As User = StartProgram(True)
        Assert.Equal(2, user.Seen.Count)
        Assert.Null(user.MainWindowState)
        Assert.Equal("", GetSetting("forecaster", "PlanLicense", "LicenseStatus", ""))
    End Sub
End Class
