''' <summary>
''' Shows a splash window whose captions come from VersionCaption and the assembly info, scaled for
''' DPI using logPixel. One of three messages fills LabelExpires: the license expiry date while it
''' is still in the future, a wait notice while WaitingForBrowser is set, or otherwise a note on
''' update checks chosen by PhoneHomeEverySartup. A failure during setup is published through
''' ExceptionManager and shown in a message box instead of stopping the load.
''' </summary>
Public Class FormSplash

    Private Sub FormSplash_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = "Forecaster " & VersionCaption
            Me.LabelVersion.Text = "Retirement " & My.Application.Info.Title & " Version " & VersionCaption
            Me.LabelCopyright.Text = My.Application.Info.Copyright
            Me.AutoScaleDimensions = New SizeF(logPixel, logPixel)
            Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
            ' if program hasn't expired, show current license info
            If Expires > Now Then
                Dim Message As String = ""
                Message += "This license expires on " & CStr(Expires) & "."
                Message += vbCrLf & "See ""Help/About..."" menu for details."
                Me.LabelExpires.Text = Message
                Me.LabelExpires.Visible = True
                ' Only the unexpired-license case sets the main form's Timer1 interval, here to
                ' 7000 milliseconds.
                FormMDI.Timer1.Interval = 7000
            ElseIf WaitingForBrowser Then
                Dim ExpiresMessage As String = ""
                ExpiresMessage += "Please Wait For Startup" & vbCrLf & "Web Page To Complete..."
                Me.LabelExpires.Font = New Font("Arial", 9, FontStyle.Bold)
                Me.LabelExpires.Text = ExpiresMessage
                Me.LabelExpires.Visible = True
            Else
                Me.LabelExpires.Font = New Font("Arial", 9, FontStyle.Bold)
                Me.LabelExpires.Visible = True
                If PhoneHomeEverySartup Then
                    Me.LabelExpires.Text = "NOTE: This program" & vbCrLf & "sends a message to the RetirementForecaster" & vbCrLf & "Web site to check for a new version at every startup." & vbCrLf & "See ""Help/About..."""
                Else
                    Me.LabelExpires.Text = vbCrLf & "Use ""Help/Test For New Version...""" & vbCrLf & "to test for an available update."
                End If

            End If
            Me.Show()

        Catch Except As Exception
            ExceptionManager.Publish(Except)
            MyMsgBox(Except.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub FormSplash_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click, Label2.Click, LabelExpires.Click, pbIcon.Click
        ' Clicks on the form, its icon or its labels clear FormMDI.SplashActive, but they are
        ' ignored while WaitingForBrowser is set.
        If WaitingForBrowser Then Exit Sub
        FormMDI.SplashActive = False
    End Sub

End Class
