' Shared helpers connect the desktop program to its web site. They open help and information pages
' in the default browser, probe whether the site answers, and ask a version-check page for the
' newest release and an optional special-message link. ReadCurrentVersionWebPage parses that reply
' into the shared fields. HandleCheckForUpdatesResults reads those fields back through the
' read-only properties to decide which dialogs GetUserResponseToVersionUpdate shows. Every page
' opener funnels through GetWebPage, which rejects non-web addresses and re-probes the connection
' before starting the browser. Because all state is Shared, the values persist for the life of the
' process until a later check changes them.
Option Strict On
Public Class WebSite

    ''' <summary>
    ''' Last known reachability of the site. It is set True by a successful probe or version read,
    ''' and False by a failed probe, a failed version read, or an exception while opening a page.
    ''' </summary>
    Private Shared m_InternetAvailable As Boolean = False
    ''' <summary>
    ''' Set True when the version reply both offers an update and contains a
    ''' FirstRegFreeCOMDeploymentVersion entry; nothing in this class sets it back to False.
    ''' </summary>
    Private Shared m_RegFreeDeploymentMode As Boolean = False
    ''' <summary>
    ''' Reset to False at the start of every version read and in its Catch, so it is True only after
    ''' a reply whose NewVersion compares as newer, or while Globals.SpecialTest1 is set.
    ''' </summary>
    Private Shared m_UpdateAvailable As Boolean = False
    ''' <summary>
    ''' True when the deployment version from the reply gives 1 from CompareVersions against the
    ''' running caption; only the Catch in ReadCurrentVersionWebPage clears it. It selects the
    ''' first-deployment page plus the uninstall applet over the normal installer page.
    ''' </summary>
    Private Shared m_ShowRegFreeCOMDeploymentAlert As Boolean = False
    Private Shared m_FirstRegFreeCOMDeploymentVersion As String = ""
    ''' <summary>
    ''' Version text cut from the reply between "NewVersion=" and the next "#"; keeps its previous
    ''' value when a reply lacks that entry.
    ''' </summary>
    Private Shared m_NewVersion As String = ""
    Private Shared m_DeploymentVersion As String = ""
    ''' <summary>
    ''' Server-supplied link that passed IsWebUrl, or empty; a non-empty value makes
    ''' HandleCheckForUpdatesResults offer the special-message dialog.
    ''' </summary>
    Private Shared m_SpecialMessageURL As String = ""

    Public Shared ReadOnly Property SpecialMessageURL() As String
        Get
            SpecialMessageURL = m_SpecialMessageURL
        End Get
    End Property


    Public Shared ReadOnly Property InternetAvailable() As Boolean
        Get
            InternetAvailable = m_InternetAvailable
        End Get
    End Property

    Public Shared ReadOnly Property RegFreeDeploymentMode() As Boolean
        Get
            RegFreeDeploymentMode = m_RegFreeDeploymentMode
        End Get
    End Property

    Public Shared ReadOnly Property UpdateAvailable() As Boolean
        Get
            UpdateAvailable = m_UpdateAvailable
        End Get
    End Property

    Public Shared ReadOnly Property NewVersion() As String
        Get
            NewVersion = m_NewVersion
        End Get
    End Property

    Public Shared ReadOnly Property ShowRegFreeCOMDeploymentAlert() As Boolean
        Get
            ShowRegFreeCOMDeploymentAlert = m_ShowRegFreeCOMDeploymentAlert
        End Get
    End Property


    ''' <summary>
    ''' Probes reachability by fetching the site's root address synchronously, which blocks the UI
    ''' thread until it answers or times out. Any exception, including the WebException that
    ''' GetResponse raises for an error status, counts as no connection. The result is also cached
    ''' in m_InternetAvailable for callers such as OpenUninstallOldVersionPage.
    ''' </summary>
    Public Shared Function IsConnectionAvailable() As Boolean

        ' ===================================================================
        ' Returns True if connection is available
        ' ===================================================================

        Dim objResp As System.Net.WebResponse
        Dim Url As New System.Uri("http://www.product-site.example/")
        Dim req As System.Net.WebRequest

        Try
            req = System.Net.WebRequest.Create(Url)
            objResp = req.GetResponse
            ' Only the arrival of a response matters; closing it releases the connection without
            ' reading the body.
            objResp.Close()
            req = Nothing
            m_InternetAvailable = True
            IsConnectionAvailable = True

        Catch ex As Exception
            req = Nothing
            m_InternetAvailable = False
            IsConnectionAvailable = False
        End Try
        Return IsConnectionAvailable
    End Function


    ''' <summary>
    ''' Maps a help tag to a knowledge-base page. An unrecognised or empty tag falls to Case Else
    ''' and opens the main knowledge-base page, so every call targets some page. "WDR" and
    ''' OpenDecisionRulesPage lead to the same page.
    ''' </summary>
    Public Shared Sub OpenHelpPage(ByVal Tag As String)

        Try
            Dim PageUrl As String
            Select Case Tag
                Case "Content"
                    PageUrl = "http://www.product-site.example/knowledgebase.html"
                Case "Videos"
                    PageUrl = "http://www.product-site.example/kbvideos.html"
                Case "NewPlan"
                    PageUrl = "http://www.product-site.example/kbnewplans.html"
                Case "Persons"
                    PageUrl = "http://www.product-site.example/kbpersons.html"
                Case "IRAs"
                    PageUrl = "http://www.product-site.example/kbiras.html"
                Case "LongTerm"
                    PageUrl = "http://www.product-site.example/kbrealizedgain.html"
                Case "Annuity"
                    PageUrl = "http://www.product-site.example/kbannuities.html"
                Case "Pension"
                    PageUrl = "http://www.product-site.example/kbpensions.html"
                Case "Parameter"
                    PageUrl = "http://www.product-site.example/kbparameters.html"
                Case "Beneficiary"
                    PageUrl = "http://www.product-site.example/kbbeneficiaries.html"
                Case "Deposit"
                    PageUrl = "http://www.product-site.example/kbdeposits.html"
                Case "Transfer"
                    PageUrl = "http://www.product-site.example/kbtransfers.html"

                Case "Cost"
                    PageUrl = "http://www.product-site.example/kbcosts.html"
                Case "Withdrawal"
                    PageUrl = "http://www.product-site.example/kbwithdrawals.html"
                Case "CostsOrWithdrawals"
                    PageUrl = "http://www.product-site.example/kbcorrectcostsandwithdrawals.html"
                Case "WithdrawalSequence"
                    PageUrl = "http://www.product-site.example/kbsourceranking.html"
                Case "ParameterChange"
                    PageUrl = "http://www.product-site.example/kbparameterchange.html"
                Case "WhatIf"
                    PageUrl = "http://www.product-site.example/kbwhatif.html"
                Case "Indexing"
                    PageUrl = "http://www.product-site.example/kbinflationindexing.html"
                Case "DragDrop"
                    PageUrl = "http://www.product-site.example/kbdraganddrop.html"
                Case "DoubleClick"
                    PageUrl = "http://www.product-site.example/kbdoubleclickinstruction.html"

                Case "AccountCalc"
                    PageUrl = "http://www.product-site.example/kbaccountresults.html"
                Case "OverallCalc"
                    PageUrl = "http://www.product-site.example/kboverallresults.html"
                Case "MonteCarlo1"
                    PageUrl = "http://www.product-site.example/montecarlo.html"
                Case "MonteCarlo2"
                    PageUrl = "http://www.product-site.example/kbmontecarlo.html"

                Case "WDR"
                    PageUrl = "http://www.product-site.example/kbdecisionrules.html"
                Case "UserQA"
                    PageUrl = "http://www.product-site.example/kbqanda.html"
                Case "TaxLaw"
                    PageUrl = "http://www.product-site.example/kbtaxes.html"
                Case "TraceError"
                    PageUrl = "http://www.product-site.example/kbtraceanderrorlogs.html"

                Case Else
                    PageUrl = "http://www.product-site.example/knowledgebase.html"
            End Select
            WebSite.GetWebPage(PageUrl)

        Catch ex As Exception

            MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)



        End Try

    End Sub

    Public Shared Sub OpenScreenShotsPage()
        Dim PageUrl As String

        PageUrl = "http://www.product-site.example/screenshots.html"
        WebSite.GetWebPage(PageUrl)

    End Sub


    ''' <summary>
    ''' Chooses the freeware page by PlanList.FileNumberLimit: 30 and 20 have their own pages, and
    ''' any other value, such as 10, gets the third page.
    ''' </summary>
    Public Shared Sub OpenFreeWarePage()
        Dim PageUrl As String

        If PlanList.FileNumberLimit = 30 Then
            PageUrl = "http://www.product-site.example/freeware.html"        ' 3.0.50.0
        ElseIf PlanList.FileNumberLimit = 20 Then
            PageUrl = "http://www.product-site.example/freeware20.html"      ' 3.0.55.0
        Else
            PageUrl = "http://www.product-site.example/freeware10.html"      ' 3.0.60.0
        End If
        WebSite.GetWebPage(PageUrl)

    End Sub


    Public Shared Sub OpenDecisionRulesPage()
        Dim PageUrl As String

        PageUrl = "http://www.product-site.example/kbdecisionrules.html"
        WebSite.GetWebPage(PageUrl)

    End Sub

    Public Shared Sub OpenKnowledgeBasePage()
        Dim PageUrl As String

        PageUrl = "http://www.product-site.example/knowledgebase.html"
        WebSite.GetWebPage(PageUrl)

    End Sub

    ''' <summary>
    ''' Opens the same page as OpenVersionsPage; the two are interchangeable.
    ''' </summary>
    Public Shared Sub OpenVersionHistoryPage()
        Dim PageUrl As String

        PageUrl = "http://www.product-site.example/versions.html"
        WebSite.GetWebPage(PageUrl)
    End Sub

    Public Shared Sub OpenVersionsPage()
        Dim PageUrl As String

        PageUrl = "http://www.product-site.example/versions.html"
        WebSite.GetWebPage(PageUrl)
    End Sub

    Public Shared Sub OpenFirstRegFreeDeploymentPage()
        Dim PageUrl As String

        PageUrl = "http://www.product-site.example/firstregfreedeployment.html"
        WebSite.GetWebPage(PageUrl)
    End Sub

    ''' <summary>
    ''' Opens a caller-supplied address, but GetWebPage still refuses anything that is not an
    ''' absolute http or https URL.
    ''' </summary>
    Public Shared Sub OpenSpecialMessagePage(ByVal PageUrl As String)
        WebSite.GetWebPage(PageUrl)
    End Sub

    Public Shared Sub OpenNormalRegFreeDeploymentPage()
        Dim PageUrl As String

        PageUrl = "http://www.product-site.example/install/regfreeinstaller.html"
        WebSite.GetWebPage(PageUrl)
    End Sub


    ''' <summary>
    ''' m_InternetAvailable is read after GetWebPage has just re-probed the site. The fallback
    ''' message with the address to type on another computer therefore appears only when that probe
    ''' failed or starting the browser threw.
    ''' </summary>
    Public Shared Sub OpenUninstallOldVersionPage()
        Dim PageUrl As String
        PageUrl = "http://www.product-site.example/uninstalloldversion.html"
        WebSite.GetWebPage(PageUrl)
        If m_InternetAvailable = False Then
            MyMsgBox("To see the uninstall instructions with another computer, browse to """ & PageUrl & """", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End If
    End Sub
    ''' <summary>
    ''' Open a URL based on the URL string
    ''' </summary>
    ''' <param name="PageUrl"></param>
    ''' <remarks></remarks>

    Public Shared Sub GetWebPage(ByVal PageUrl As String)

        ' Central launcher for every Open method. DoEvents first lets pending paints finish before
        ' the blocking checks. The URL filter keeps Process.Start, which would start any file or
        ' program path it is given, limited to web addresses; a rejected string exits with no
        ' message. Each launch costs one network probe, and an unreachable site yields a message
        ' instead of the browser.
        Try

            Application.DoEvents()

            If Not IsWebUrl(PageUrl) Then
                Exit Sub
            End If

            If IsConnectionAvailable() = True Then
                System.Diagnostics.Process.Start(PageUrl) 'open up default internet browser
            Else
                MyMsgBox("An Internet connection is not available." & vbCrLf & "Establish your Internet connection and try again.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)

            End If
        Catch ex As Exception
            MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            ' A failure to start the browser is also recorded as no connection, which
            ' OpenUninstallOldVersionPage then reports.
            m_InternetAvailable = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only for absolute http or https URIs. Relative paths, file or mailto schemes,
    ''' and empty or malformed strings all give False. AndAlso keeps PageUri from being read when
    ''' TryCreate fails.
    ''' </summary>
    Private Shared Function IsWebUrl(ByVal PageUrl As String) As Boolean
        Dim PageUri As System.Uri = Nothing
        Return System.Uri.TryCreate(PageUrl, System.UriKind.Absolute, PageUri) AndAlso _
            (PageUri.Scheme = System.Uri.UriSchemeHttp OrElse PageUri.Scheme = System.Uri.UriSchemeHttps)
    End Function

    ''' <summary>
    ''' User-initiated check. A successful read hands off to HandleCheckForUpdatesResults in
    ''' user-request mode, so a "no update" dialog is shown as well. A failed read or any exception
    ''' shows the fixed web-access message instead.
    ''' </summary>
    Public Shared Sub CheckForUpdates()

        Dim bSuccess As Boolean

        Application.DoEvents()

        Try

            bSuccess = ReadCurrentVersionWebPage()

            ' ------------------------------------------------------------------
            ' note: ReadCurrentVersionWebPage set these two public variables
            ' ------------------------------------------------------------------
            If bSuccess = True Then
                '-----------------------------------------------------------
                ' This either sets a plan dirty (triggering save later)
                ' or displays a error message if there is no Internet sccess.
                '-----------------------------------------------------------
                HandleCheckForUpdatesResults(True)
            Else
                '-----------------------------------------------------------
                WebAccessError()
            End If

        Catch ex As Exception

            WebAccessError()
        End Try
    End Sub

    ''' <summary>
    ''' Downloads a fixed XML document as one string into the ByRef buffer and reports success. On
    ''' failure it returns False and leaves WebBuffer as the caller passed it, since the assignment
    ''' happens inside the stream blocks. The MDI form's cursor is saved first and restored on both
    ''' paths.
    ''' </summary>
    Public Shared Function ReadListOfAllPortfolios(ByRef WebBuffer As String) As Boolean

        Dim Url As String = "http://www.product-site.example/test.xml"
        Dim objResp As System.Net.WebResponse
        Dim req As System.Net.WebRequest
        Dim TempCursor As System.Windows.Forms.Cursor

        TempCursor = FormMDI.Cursor

        Try
            FormMDI.Cursor = Cursors.WaitCursor '' Start the hourglass.

            Dim uri As System.Uri = New System.Uri(Url)
            req = System.Net.WebRequest.Create(uri)
            objResp = Nothing
            Using stream As System.IO.Stream = req.GetResponse.GetResponseStream
                Using reader As New System.IO.StreamReader(stream)
                    WebBuffer = reader.ReadToEnd()
                    reader.Close()
                    req = Nothing
                End Using
            End Using

            FormMDI.Cursor = TempCursor

            ReadListOfAllPortfolios = True

        Catch ex As Exception

            FormMDI.Cursor = TempCursor
            ReadListOfAllPortfolios = False

        End Try


    End Function


    ''' <summary>
    ''' Sends the running version caption as a query string to the version-checker page and scans
    ''' the plain-text reply for "Key=value#" entries. NewVersion decides m_UpdateAvailable,
    ''' FirstRegFreeCOMDeploymentVersion is read only when an update is offered, and SpecialMessage
    ''' is read regardless. Returns True when the reply was fetched and scanned, and False on any
    ''' exception.
    ''' </summary>
    Public Shared Function ReadCurrentVersionWebPage() As Boolean

        Dim VersionRequestUrl As String

        Dim Pos1 As Integer
        Dim Pos2 As Integer
        Dim Ans As Integer
        Dim TempCursor As System.Windows.Forms.Cursor
        Dim SerialId As String = ""

        VersionRequestUrl = "http://www.product-site.example/version_checker.asp"
        Dim CurrentVersionCaption As String = Globals.VersionCaption
        TempCursor = FormMDI.Cursor


        Try

            'Ensure value is False (in case an error occurs midway through processing);

            FormMDI.Cursor = Cursors.WaitCursor '' Start the hourglass.


            m_UpdateAvailable = False

            ' -------------------------------------------------------------------------------------------------------
            ' Create request and send it to the server
            ' -------------------------------------------------------------------------------------------------------
            ' ----------------------------------------------------------------------------------------------------------------------
            ' Version info
            ' ----------------------------------------------------------------------------------------------------------------------
            PlanList.ReadUserPriviledgeFromRegistry()             ' could have been changed
            SerialId = PlanList.SerialId
            ' With a caption of 3.1.0, the request becomes the checker address followed by
            ' "?version=3.1.0".
            VersionRequestUrl = VersionRequestUrl & "?version=" & CurrentVersionCaption

            Dim uri As System.Uri = New System.Uri(VersionRequestUrl)

            Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(uri)
            Dim objResp As System.Net.WebResponse = Nothing
            ' GetResponse is called inside the Using header; the outer Using disposes the stream
            ' and the inner one the reader, even if parsing throws.
            Using stream As System.IO.Stream = req.GetResponse.GetResponseStream
                Using reader As New System.IO.StreamReader(stream)
                    ' read the response data
                    Dim WebBuffer As String = ""
                    Pos1 = 0
                    Pos2 = 0
                    Ans = 0

                    WebBuffer = reader.ReadToEnd()

                    ' InStr is 1-based and returns 0 when the text is absent. For a reply starting
                    ' "NewVersion=3.1.2#", Pos1 is 1 and the first "=" after it is at 11, so the
                    ' value starts at 12. The "#" is at 17, and Mid takes 17 - 12 = 5 characters,
                    ' giving "3.1.2". Without a "#" after the value, nothing is taken.
                    Pos1 = InStr(WebBuffer, "NewVersion=")
                    If Pos1 > 0 Then
                        Pos1 = InStr(Pos1, WebBuffer, "=") + 1
                        Pos2 = InStr(Pos1, WebBuffer, "#")
                        If Pos2 > 0 Then
                            m_NewVersion = Mid(WebBuffer, Pos1, Pos2 - Pos1)
                            ' Only a result of exactly 1 from CompareVersions, with the running
                            ' caption first, counts as an update; Globals.SpecialTest1 forces the
                            ' same path regardless of the versions.
                            Ans = CompareVersions(CurrentVersionCaption, m_NewVersion)
                            If (Ans = 1) OrElse Globals.SpecialTest1 Then
                                m_UpdateAvailable = True
                                Pos1 = InStr(WebBuffer, "FirstRegFreeCOMDeploymentVersion=")
                                If Pos1 > 0 Then
                                    m_RegFreeDeploymentMode = True
                                    Pos1 = InStr(WebBuffer, "FirstRegFreeCOMDeploymentVersion=")
                                    Pos1 = InStr(Pos1, WebBuffer, "=") + 1
                                    Pos2 = InStr(Pos1, WebBuffer, "#")
                                    If Pos2 > 0 Then
                                        m_DeploymentVersion = Mid(WebBuffer, Pos1, Pos2 - Pos1)
                                        ' The deployment version is persisted to settings before
                                        ' it is compared, each time a check offers an update and
                                        ' the reply carries this entry.
                                        SaveSetting("forecaster", "FirstRegFreeCOMDeployment", "Version", m_DeploymentVersion)
                                        Ans = CompareVersions(CurrentVersionCaption, m_DeploymentVersion)
                                        If Ans = 1 Then
                                            m_ShowRegFreeCOMDeploymentAlert = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Get URL for special message request
                    Pos1 = InStr(WebBuffer, "SpecialMessage=")
                    ' The special-message link is scanned independently of the version result, so
                    ' it can be set even when no update exists. A candidate that fails IsWebUrl or
                    ' lacks a closing "#" clears the field, while a reply with no SpecialMessage
                    ' entry leaves the previous value.
                    If Pos1 > 0 Then
                        Pos1 = InStr(Pos1, WebBuffer, "=") + 1
                        Pos2 = InStr(Pos1, WebBuffer, "#")
                        If Pos2 > 0 AndAlso IsWebUrl(Mid(WebBuffer, Pos1, Pos2 - Pos1)) Then
                            m_SpecialMessageURL = Mid(WebBuffer, Pos1, Pos2 - Pos1)
                        Else
                            m_SpecialMessageURL = ""
                        End If
                    End If
                    reader.Close()
                    req = Nothing

                End Using
            End Using
            ' Reached only after the whole reply was read, so a completed version read also counts
            ' as proof of connectivity.
            m_InternetAvailable = True
            FormMDI.Cursor = TempCursor
            ReadCurrentVersionWebPage = True
        Catch ex As Exception

            ' Failure resets the flags the dialogs depend on, so a later
            ' HandleCheckForUpdatesResults offers neither an update nor a special message.
            m_SpecialMessageURL = "" '8/17/2013
            m_InternetAvailable = False
            m_UpdateAvailable = False
            m_ShowRegFreeCOMDeploymentAlert = False

            FormMDI.Cursor = TempCursor
            ReadCurrentVersionWebPage = False

        End Try
    End Function

    ''' <summary>
    ''' Fixed message shown by CheckForUpdates when the version page could not be read; it names the
    ''' version-history page for the user to visit rather than opening it.
    ''' </summary>
    Private Shared Sub WebAccessError()
        Dim MsgData As String = ""

        MsgData = "Because of a problem with your computer's Internet access, "
        MsgData = MsgData & "this program is unable to test for a newer version of Forecaster3." & vbCrLf & vbCrLf
        MsgData = MsgData & "But if a newer version is available on the Web site, you can install it by downloading the program from there." & vbCrLf & vbCrLf
        MsgData = MsgData & "Go to the ""http://www.product-site.example/versions.html"" Web site page to see if a newer version is available"

        MyMsgBox(MsgData, MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)

    End Sub

    ' Originally added to call from mdiparent OnLoad to not annoy the user
    ' but to still run the check for updates transparently
    Public Shared Sub HandleCheckForUpdatesResults(Optional ByVal ByUserRequest As Boolean = True)

        ' The special-message offer and the update offer are independent and can both appear in
        ' one call, special message first. When GetUserResponseToVersionUpdate suppresses its
        ' dialog it returns the default DialogResult.None, so a suppressed prompt never counts as
        ' Yes.
        If SpecialMessageURL.Length > 0 Then
            ' ===================================================================
            If WebSite.GetUserResponseToVersionUpdate(True, ByUserRequest, True) = System.Windows.Forms.DialogResult.Yes Then

                Application.DoEvents()

                WebSite.OpenSpecialMessagePage(SpecialMessageURL)
            End If
            ' ===================================================================
        End If

        ' With no update available, the only further action is the no-update dialog, and only when
        ' ByUserRequest is True; a startup check with nothing new stays silent.
        If UpdateAvailable = True Then
            If GetUserResponseToVersionUpdate(True, ByUserRequest) = System.Windows.Forms.DialogResult.Yes Then
                ' --------------------------------------------------------------
                ' User indicated a desire to update the program
                ' --------------------------------------------------------------
                Application.DoEvents()
                ' save both Plan1 & Plan2 & ... if changed or exit
                If FormMDI.DoSaveOfCurrentDataIfChanged(MessageBoxButtons.YesNoCancel) = MsgBoxResult.Cancel Then
                    ' Cancel in the save prompt abandons the update and leaves the program
                    ' running.
                    Exit Sub
                Else


                    Application.DoEvents()


                    FormMDI.Cursor = Cursors.WaitCursor

                    Globals.SkipSaveDataTest = True

                    If WebSite.ShowRegFreeCOMDeploymentAlert() = True Then

                        WebSite.OpenFirstRegFreeDeploymentPage()

                        ' Besides the first-deployment page, this starts the Windows Programs and
                        ' Features applet so the installed copy can be removed.
                        System.Diagnostics.Process.Start("appwiz.cpl")

                    Else

                        WebSite.OpenNormalRegFreeDeploymentPage()
                    End If
                    ' Close followed by End terminates the process whether or not the page opened;
                    ' GetWebPage has either launched the browser or shown its no-connection
                    ' message by now.
                    FormMDI.Close()
                    End
                End If
            End If
        Else

            ' if nothing to report - display a message if the user requested it
            If ByUserRequest = True Then

                GetUserResponseToVersionUpdate(False, ByUserRequest)
            End If
        End If
    End Sub


    Public Shared Function GetUserResponseToVersionUpdate(ByVal UpdateAvailable As Boolean, ByVal ByUserRequest As Boolean, Optional ByVal SpecialCase As Boolean = False) As System.Windows.Forms.DialogResult

        ' Both settings come from the VB per-user program settings store. DonotNag is shared by
        ' the special-message and update dialogs, so ticking it in either affects startup prompts
        ' for both. CBool throws if the stored text is not a Boolean string.
        Dim DonotNagSetting As Boolean = CBool(GetSetting("forecaster", "VersionUpdate", "DonotNag", "False"))
        ' The default "3.0.0" matters only until the first update dialog writes the newest offered
        ' version here.
        Dim LastVersionChecked As String = GetSetting("forecaster", "VersionUpdate", "LastVersionHandled", "3.0.0")

        ' SpecialCase selects the special-message dialog, which reuses FormVersionUpdate with
        ' relabelled buttons and ignores the UpdateAvailable argument.
        If SpecialCase = True Then
            ' ===================================================================
            If DonotNagSetting = True AndAlso ByUserRequest = False Then

                ' A startup call with DonotNag set shows nothing; a user-requested call always
                ' shows the dialog.
                Exit Function
            End If
            ' nag the user to find out about the new rev
            ' -------------------------------------------------------------------------------------------------------------------------------------
            Dim frmTemp As Forecaster3.FormVersionUpdate
            frmTemp = New FormVersionUpdate

            frmTemp.LabelMsg.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
            frmTemp.LabelMsg.Text = SpecialMessage()

            frmTemp.ButtonDownload.Text = "View Web Page"
            frmTemp.ButtonCancel.Text = "Skip Viewing Page"
            frmTemp.ButtonDownload.Visible = True
            frmTemp.ButtonCancel.Visible = True

            frmTemp.ButtonOK.Visible = False

            frmTemp.CheckBoxPhoneHomeEverySartup.Checked = Globals.PhoneHomeEverySartup

            ' Only startup checks expose the do-not-nag box, and it starts unticked. Each such
            ' dialog therefore stores False unless the user ticks it again.
            If ByUserRequest = True Then
                '  show no check box - only give 3 version options
                frmTemp.CheckBoxDoNotNag.Visible = False

            Else
                ' this normally runs at startup which would annoy most users
                ' show checkbox and give user a chance to cancel it
                frmTemp.CheckBoxDoNotNag.Visible = True
                frmTemp.CheckBoxDoNotNag.Checked = False
            End If
            ' need heavy artillary to catch the Dialog under Vista
            GetUserResponseToVersionUpdate = frmTemp.ShowDialog()


            Application.DoEvents()

            ' The checkbox states are read after ShowDialog returns but before Dispose, while the
            ' controls are still available; PhoneHomeEverySartup is written to both Globals and
            ' settings.
            SaveSetting("forecaster", "VersionUpdate", "DonotNag", CStr(frmTemp.CheckBoxDoNotNag.Checked))
            Globals.PhoneHomeEverySartup = frmTemp.CheckBoxPhoneHomeEverySartup.Checked
            SaveSetting("forecaster", "VersionUpdate", "PhoneHomeEverySartup", CStr(Globals.PhoneHomeEverySartup))
            frmTemp.Close()

            frmTemp.Dispose()


            ' ===================================================================
        Else

            If UpdateAvailable = True Then

                ' There is a newer version out so see if the user will answer some questions
                If DonotNagSetting = True AndAlso (LastVersionChecked = NewVersion) AndAlso ByUserRequest = False Then

                    ' Startup prompts are suppressed only for the version already handled. With
                    ' DonotNag True and LastVersionHandled "3.1.2", an offer of "3.1.2" stays
                    ' silent, but "3.1.3" shows the dialog again.
                    Exit Function
                End If

                ' nag the user to find out about the new rev
                ' -------------------------------------------------------------------------------------------------------------------------------------
                Dim frmTemp As Forecaster3.FormVersionUpdate
                frmTemp = New FormVersionUpdate

                frmTemp.LabelMsg.Text = UpdateMessage()

                frmTemp.ButtonDownload.Visible = True
                frmTemp.ButtonCancel.Visible = True

                frmTemp.ButtonOK.Visible = False

                frmTemp.CheckBoxPhoneHomeEverySartup.Checked = Globals.PhoneHomeEverySartup

                If ByUserRequest = True Then
                    '  show no check box - only give 3 version options
                    frmTemp.CheckBoxDoNotNag.Visible = False

                Else
                    ' this normally runs at startup which would annoy most users
                    ' show checkbox and give user a chance to cancel it
                    frmTemp.CheckBoxDoNotNag.Visible = True
                    frmTemp.CheckBoxDoNotNag.Checked = False
                End If
                ' need heavy artillary to catch the Dialog under Vista
                GetUserResponseToVersionUpdate = frmTemp.ShowDialog()


                Application.DoEvents()

                ' NewVersion is recorded whatever button was pressed, which is what lets the
                ' suppression test above recognise this version next time.
                SaveSetting("forecaster", "VersionUpdate", "LastVersionHandled", NewVersion)    ' updated 7/10/13
                SaveSetting("forecaster", "VersionUpdate", "DonotNag", CStr(frmTemp.CheckBoxDoNotNag.Checked))
                Globals.PhoneHomeEverySartup = frmTemp.CheckBoxPhoneHomeEverySartup.Checked
                SaveSetting("forecaster", "VersionUpdate", "PhoneHomeEverySartup", CStr(Globals.PhoneHomeEverySartup))

                frmTemp.Close()

                frmTemp.Dispose()
            Else
                If ByUserRequest = True Then
                    ' ----------------------------------------------------------
                    ' Note: if nothing to update and not asked by the user do not nag with Msg Box
                    ' such as telling the user that there is no update
                    ' On the other hand a msg box is reasonable for the user that asked for an update
                    ' stating "no update available"
                    ' ----------------------------------------------------------
                    Dim frmTemp As Forecaster3.FormVersionUpdate
                    frmTemp = New FormVersionUpdate


                    frmTemp.ButtonDownload.Visible = False
                    frmTemp.ButtonCancel.Visible = False
                    frmTemp.ButtonOK.Visible = True
                    frmTemp.CheckBoxDoNotNag.Visible = False


                    frmTemp.LabelMsg.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
                    frmTemp.LabelMsg.Text = ""
                    ' The prefix line appears whenever the last version read captured a
                    ' special-message link, even though no update exists.
                    If SpecialMessageURL.Length > 0 Then
                        ' =========================================================================================================================
                        frmTemp.LabelMsg.Text = frmTemp.LabelMsg.Text & "There is an online version 4 available." & vbCrLf & vbCrLf
                        ' =========================================================================================================================
                    End If
                    frmTemp.LabelMsg.Text = frmTemp.LabelMsg.Text & "No update of version " & Globals.VersionCaption & " exists." & vbCrLf & _
                                                    "You have the most current downloadable version."

                    frmTemp.CheckBoxPhoneHomeEverySartup.Checked = Globals.PhoneHomeEverySartup
                    ' Only the OK button is visible here, and HandleCheckForUpdatesResults
                    ' discards the returned result.
                    GetUserResponseToVersionUpdate = frmTemp.ShowDialog()


                    Application.DoEvents()
                    ' 11/2/12 pick up and save the check mark while processing the version update answers
                    Globals.PhoneHomeEverySartup = frmTemp.CheckBoxPhoneHomeEverySartup.Checked
                    SaveSetting("forecaster", "VersionUpdate", "PhoneHomeEverySartup", CStr(Globals.PhoneHomeEverySartup))
                    frmTemp.Close()

                    frmTemp.Dispose()
                Else
                    ' do not bug the user if there is no need to notify them about a potential update
                End If
            End If
            ' end of test for regular update routine NOT a SpecialCase
        End If

    End Function

    ''' <summary>
    ''' Builds the update prompt from the current NewVersion, so it reflects whatever the last
    ''' successful version read parsed.
    ''' </summary>
    Public Shared Function UpdateMessage() As String

        Dim MsgData As String = ""
        Dim MsgData1 As String
        Dim MsgData2 As String
        Dim MsgData3 As String
        Dim MsgData4 As String


        MsgData1 = "A new updated version " & NewVersion & " of Forecaster3 is available." & vbCrLf & vbCrLf

        MsgData2 = "Do you wish to update the program now?" & vbCrLf & vbCrLf

        MsgData4 = "Click ""Download New Version"" to end this program now and install the update."

        MsgData = MsgData1 & MsgData2 & MsgData4

        UpdateMessage = MsgData

    End Function

    ''' <summary>
    ''' The announcement address in this text is constant and independent of SpecialMessageURL,
    ''' which is what HandleCheckForUpdatesResults opens on Yes.
    ''' </summary>
    Public Shared Function SpecialMessage() As String

        Dim MsgData As String = ""
        Dim MsgData1 As String
        Dim MsgData2 As String
        Dim MsgData3 As String
        Dim MsgData4 As String

        MsgData1 = "An online version 4" & " Of Forecaster Is Available." & vbCrLf & vbCrLf

        MsgData2 = "Do you wish to learn about this new program now?" & vbCrLf & vbCrLf

        MsgData3 = "Click ""View Web Page"" to browse to:" & vbCrLf

        MsgData4 = "http://www.product-site.example/announcement.html" & vbCrLf

        MsgData = MsgData1 & MsgData2 & MsgData3 & MsgData4

        SpecialMessage = MsgData


    End Function
End Class
