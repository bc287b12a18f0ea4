Public Class HelpMenuTests
    Private Shared ReadOnly Own As Version = GetType(WebSite).Assembly.GetName().Version

    ' A main window made again after a start (StartTests) must not save its placement while its
    ' designer sizes it, before it has its name.
    Public Sub New()
        WindowRestoreComplete = False
    End Sub

    ' The web-site stand-in on a free port with the given answer (newest version, then the optional
    ' first reg-free deployment version and special-message URL); the program's requests go to it
    ' through the proxy setting, as http_proxy sends them for the program.
    Private Class Site
        Implements IDisposable
        Private ReadOnly StandIn As Process

        Public Sub New(ByVal ParamArray Answer() As String)
            Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            Probe.Start()
            Dim Port As Integer = CType(Probe.LocalEndpoint, Net.IPEndPoint).Port
            Probe.Stop()
            Dim Args As New List(Of String)(Answer)
            Args.Insert(1, CStr(Port))
            Dim Exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WebSiteStandIn.exe")
            StandIn = Process.Start(New ProcessStartInfo("mono", """" & Exe & """ " & String.Join(" ", Args)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            StandIn.StandardOutput.ReadLine() ' "Serving ..." once it listens
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", Port)
            Globals.VersionCaption = Own.ToString(3)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            StandIn.Kill()
            StandIn.WaitForExit()
        End Sub
    End Class

    ' Help/Test For New Version...: runs WebSite.CheckForUpdates and answers each FormVersionUpdate
    ' with its Skip (or OK) button; returns the messages the dialogs showed.
    Private Shared Function TestForNewVersion() As List(Of String)
        Dim Messages As New List(Of String)
        Using Ticker As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler Ticker.Tick, Sub()
                                        For Each Open As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                            Dim Dialog As FormVersionUpdate = TryCast(Open, FormVersionUpdate)
                                            If Dialog IsNot Nothing AndAlso Dialog.Visible AndAlso Dialog.DialogResult = Windows.Forms.DialogResult.None Then
                                                Messages.Add(Dialog.LabelMsg.Text)
                                                If Dialog.ButtonCancel.Visible Then Dialog.ButtonCancel.PerformClick() Else Dialog.ButtonOK.PerformClick()
                                                Exit For
                                            End If
                                        Next
                                    End Sub
            Ticker.Start()
            WebSite.CheckForUpdates()
        End Using
        Return Messages
    End Function

    Private Shared Function MainWindow() As FormMDI
        Return Forecaster3.My.MyProject.Forms.FormMDI
    End Function

    Private Shared Function Newer(Optional ByVal Later As Integer = 1) As String
        Return New Version(Own.Major, Own.Minor, Own.Build + Later).ToString(3)
    End Function

    ' A newer version on the site: the update dialog names it; the same version: "no update".
    <Fact> Public Sub TestForNewVersionShowsTheSitesAnswer()
        Using New Site(Newer())
            Dim Messages As List(Of String) = TestForNewVersion()
            Assert.Single(Messages)
            Assert.StartsWith("A new updated version " & Newer() & " of Forecaster3 is available.", Messages(0))
        End Using
        Using New Site(Own.ToString(3))
            Assert.Equal({"No update of version " & Own.ToString(3) & " exists." & vbCrLf & "You have the most current downloadable version."}, TestForNewVersion())
        End Using
    End Sub

    ' The answer's parts: the newest version decides the update (newer only, its parts compared as
    ' numbers), the deployment version the reg-free alert, and a special message is kept only when
    ' it is a web address; it is shown before the update, and noted in the "no update" box.
    <Fact> Public Sub VersionAnswerIsParsedAndDecided()
        Dim Url As String = "http://www.product-site.example/announcement.html"
        Using New Site(Newer(100), Newer(), Url)
            Assert.True(WebSite.ReadCurrentVersionWebPage())
            Assert.True(WebSite.UpdateAvailable)
            Assert.Equal(Newer(100), WebSite.NewVersion)
            Assert.True(WebSite.ShowRegFreeCOMDeploymentAlert)
            Assert.Equal(Url, WebSite.SpecialMessageURL)
            Assert.Equal({WebSite.SpecialMessage(), WebSite.UpdateMessage()}, TestForNewVersion())
        End Using
        Using New Site(Newer(-1), Newer(), "file:///etc/passwd")
            Assert.True(WebSite.ReadCurrentVersionWebPage())
            Assert.False(WebSite.UpdateAvailable)
            Assert.Equal("", WebSite.SpecialMessageURL)
        End Using
        Using New Site(Own.ToString(3), Own.ToString(3), Url)
            Dim Messages As List(Of String) = TestForNewVersion()
            Assert.Equal(2, Messages.Count)
            Assert.StartsWith("There is an online version 4 available." & vbCrLf & vbCrLf & "No update of version", Messages(1))
        End Using
    End Sub

    ' With no site the check fails and leaves nothing to prompt about.
    <Fact> Public Sub VersionCheckWithoutSiteClearsTheAnswer()
        Using New Site(Newer(), Newer(), "http://www.product-site.example/announcement.html")
            Assert.True(WebSite.ReadCurrentVersionWebPage())
        End Using
        Assert.False(WebSite.ReadCurrentVersionWebPage())
        Assert.False(WebSite.InternetAvailable)
        Assert.False(WebSite.UpdateAvailable)
        Assert.False(WebSite.ShowRegFreeCOMDeploymentAlert)
        Assert.Equal("", WebSite.SpecialMessageURL)
    End Sub

    ' Tools/Request Trace...: the year entered becomes the trace year, and the next calculation's
    ' trace, opened, written and closed as CalculateForecast does, holds that year's lines only, a
    ' blank line before each new title; Tools/View Last Trace is enabled.
    <Fact> Public Sub RequestTraceSetsTheYearTheCalculationTraces()
        TracePath = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(TracePath)
        TracePathPersists = True
        TracePersists = False
        RunningMonteCarlo = False
        RunningDecisionRules = False
        CurrentFileName = "plan.frc"
        Using Ticker As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler Ticker.Tick, Sub()
                                        For Each Open As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                            Dim Dialog As FormRequestTrace = TryCast(Open, FormRequestTrace)
                                            If Dialog IsNot Nothing AndAlso Dialog.Visible Then
                                                Ticker.Stop()
                                                Dialog.TextBoxYear.Text = "2030"
                                                Dialog.ButtonOk.PerformClick()
                                                Exit For
                                            End If
                                        Next
                                    End Sub
            Ticker.Start()
            MainWindow.RequestTraceToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal(2030, TraceYear)
        MainWindow.ViewTraceToolStripMenuItem.Enabled = False

        InitializeTrace()
        Trace(2030, "Income, 500")
        Trace(2031, "Income, 700")
        Trace(2030, "Income, 600")
        Trace(2030, "Tax, 5")
        Trace(2030)
        CloseTrace()
        Trace(2030, "Income, 800")

        Assert.Equal(-1, TraceYear)
        Assert.True(MainWindow.ViewTraceToolStripMenuItem.Enabled)
        Assert.Equal(IO.Path.Combine(TracePath, "ForecasterTrace-2030.txt"), TraceFile.Replace("\", IO.Path.DirectorySeparatorChar))
        Dim Lines() As String = IO.File.ReadAllLines(IO.Path.Combine(TracePath, "ForecasterTrace-2030.txt"))
        Assert.StartsWith("plan.frc  ", Lines(0))
        Assert.EndsWith(", Forecaster " & VersionCaption, Lines(0))
        Assert.Equal({"", "", "2030 Income, 500", "2030 Income, 600", "", "2030 Tax, 5", ""}, Lines.Skip(1))
    End Sub

    ' A calculation that logged errors: closing the log enables Tools/View Error Log File, which
    ' shows the log modeless, owned by the main window; a log without messages is deleted.
    <Fact> Public Sub ViewErrorLogShowsTheCalculationsLogModeless()
        objectRoutines.RemoveAllObjects()
        ErrorLogFile = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        ErrorLogFileOpen = False
        InitializeErrorLog()
        WriteErrorLog()
        CloseErrorLog()
        Assert.False(IO.File.Exists(ErrorLogFile))
        Assert.False(MainWindow.ViewErrorLogToolStripMenuItem.Enabled)

        InitializeErrorLog()
        objectRoutines.Summary.ErrorLog(2030, "Calculation Result", "Payout short")
        CloseErrorLog()
        Assert.True(MainWindow.ViewErrorLogToolStripMenuItem.Enabled)
        MainWindow.ViewErrorLogToolStripMenuItem.PerformClick()
        Dim Notice As FormNotices = MainWindow.FormErrorNotice
        Assert.True(Notice.Visible)
        Assert.Same(MainWindow, Notice.Owner)
        Assert.Contains("2030, ""Calculation Result"" -> Payout short", Notice.TextBoxNotice.Text)
        Notice.Close()
    End Sub
End Class
