' Decides at launch whether the application may start. An expired trial shows a message and
' cancels startup before any setting or log path is written. Otherwise the handler sets the log
' file paths, reads the update settings and builds the version captions. It then records this
' deployment kind's version and, if a version of the other kind was recorded, offers to remove
' that install. Last, it shows the license and disclaimer notices once each, saves each
' acceptance, and cancels startup if either notice is dismissed with Cancel.
Option Explicit On

Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As System.Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim StartupCancelled As Boolean
            Dim SerialnumberOK, DisclaimerOK As String
            Dim ErrMsg As String = ""
            Dim response As Integer
            Dim deployCount As String = ""

            ' Do a trial version length check BEFORE doing License/Disclaimer checks:
            Dim TrialVersionIsExpired As Integer
            ' The expiry test applies only when Expires is later than this literal; any earlier
            ' Expires value means the build has no trial limit.
            If Expires > #3/11/1932# Then
                If Now > Expires Then
                    TrialVersionIsExpired = 1
                Else
                    TrialVersionIsExpired = 0
                End If
            Else
                TrialVersionIsExpired = 0
            End If

            ' The Integer is used as the condition, so any nonzero value counts as expired.
            If TrialVersionIsExpired Then
                ' New security feature for the trial version:
                ' A trial version that extends past the EXPIRATION DATE built into the program
                ErrMsg &= "The license period for this trial version has expired."
                ErrMsg &= vbCrLf & "The program is obsolete and must be replaced by a current version."
                ErrMsg &= vbCrLf & "Visit http://www.planning-tool.example/trialversion.html for more information."

                MyMsgBox(ErrMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                ' Setting e.Cancel stops the application before its main form opens, and Exit Sub
                ' skips all later setup.
                e.Cancel = True
                Exit Sub
            End If

            ' Both logs go in the user's Documents folder under fixed file names.
            ErrorLogFile = GetSpecialFolder("MyDocuments") & "\ForecasterErrorLog.txt"
            ExceptionEventFileName = GetSpecialFolder("MyDocuments") & "\ForecasterExceptionEventLog.txt"
            isClickOnceApp = False   ' no ClickOnce deployment here
            ' The Shift key state is captured once, at the moment of startup.
            isShiftKeyDownAtStartUp = My.Computer.Keyboard.ShiftKeyDown
            ' The stored string goes through CBool and defaults to "False" when the setting is
            ' missing.
            PhoneHomeEverySartup = CBool(GetSetting("forecaster", "VersionUpdate", "PhoneHomeEverySartup", "False"))
            FirstRegFreeCOMDeploymentVersion = GetSetting("forecaster", "FirstRegFreeCOMDeployment", "Version", "0.0.0")

            ' Now check the Disclaimer and Deployment Version
            VersionCaption = My.Application.Info.Version.Major & "." & _
                             My.Application.Info.Version.Minor & "." & _
                             My.Application.Info.Version.Build

            FullVersionCaption = VersionCaption & "." & My.Application.Info.Version.Revision

            ' Each deployment kind writes its own version key and reads the other kind's key.
            ' isClickOnceApp was just set to False, so the Else branch runs.
            If isClickOnceApp = True Then
                SaveSetting("forecaster", "Deployment", "ClickOnceVersion", VersionCaption)
                deployCount = GetSetting("forecaster", "Deployment", "RegFreeComVersion", "")
                If deployCount.Length > 0 Then
                    SaveSetting("forecaster", "Deployment", "RegFreeComVersion", "")
                    PromptUserToRemoveConflictingVersion(e, VersionCaption, deployCount)
                End If
            Else
                SaveSetting("forecaster", "Deployment", "RegFreeComVersion", VersionCaption)
                deployCount = GetSetting("forecaster", "Deployment", "ClickOnceVersion", "")
                If deployCount.Length > 0 Then
                    ' The other kind's key is cleared before the prompt, so the prompt appears
                    ' only once, even if the user answers No.
                    SaveSetting("forecaster", "Deployment", "ClickOnceVersion", "")
                    PromptUserToRemoveConflictingVersion(e, deployCount, VersionCaption)
                End If
            End If

            response = 0
            StartupCancelled = False
            ' Any non-empty stored value skips the license dialog, and acceptance stores "done".
            SerialnumberOK = GetSetting("forecaster", "PlanLicense", "LicenseStatus", "")
            If SerialnumberOK.Length = 0 Then
                Dim fLicense As New FormNotices
                fLicense.LoadLicenseMsg()
                ' On Cancel, e.Cancel is set but execution goes on, so the disclaimer can still be
                ' shown in the same launch.
                If (fLicense.ShowDialog() = Windows.Forms.DialogResult.Cancel) Then
                    e.Cancel = True
                    StartupCancelled = True
                Else
                    SaveSetting("forecaster", "PlanLicense", "LicenseStatus", "done")
                    response += 1
                End If
                fLicense.Close()
                fLicense = Nothing
            End If
            ' The disclaimer status is kept under its own key, apart from the license status, so
            ' each notice is accepted separately.
            DisclaimerOK = GetSetting("forecaster", "PlanDisclaimer", "DisclaimerStatus", "")
            If DisclaimerOK.Length = 0 Then
                Dim fDisclaimer As New FormNotices
                fDisclaimer.LoadDisclaimerMsg()
                If (fDisclaimer.ShowDialog() = Windows.Forms.DialogResult.Cancel) Then
                    e.Cancel = True
                    StartupCancelled = True
                Else
                    SaveSetting("forecaster", "PlanDisclaimer", "DisclaimerStatus", "done")
                    response += 1
                End If
                fDisclaimer.Close()
                fDisclaimer = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Callers pass the previously recorded version as OldVersion and the running version as
        ''' NewVersion, and the message names both.
        ''' </summary>
        Private Sub PromptUserToRemoveConflictingVersion(ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs, ByVal OldVersion As String, ByVal NewVersion As String)

            Dim str As String = ""
            str &= "It is possible that you still have the old " & OldVersion & " version "
            str &= "of Forecaster3 installed on your computer, in addition to the "
            str &= "new " & NewVersion & " version."
            str &= vbCrLf & "If so, the older, obsolete version should be uninstalled to avoid confusion and conflicts."
            str &= vbCrLf & vbCrLf & "Do you want to do this now?"
            str &= vbCrLf & vbCrLf & "Click ""Yes"" and the Control Panel's selection to ""Add or Remove Programs"" will "
            str &= "be opened for you to use."
            str &= vbCrLf & "Also, a Web page will be opened with more information and instructions about uninstalling the older version."
            ' Yes opens the information page and the Add or Remove Programs applet, then cancels
            ' startup. No leaves e unchanged, so startup continues.
            If vbYes = MyMsgBox(str, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Forecaster", MessageBoxButtons.OK) Then
                ' Switch to a Web page with more information
                WebSite.OpenUninstallOldVersionPage()
                ' Switch to the Control Panel's Add/Remove programs
                System.Diagnostics.Process.Start("appwiz.cpl")
                ' Exit the application:
                e.Cancel = True
            Else
                ' allow application to continue
            End If

        End Sub

    End Class

End Namespace
