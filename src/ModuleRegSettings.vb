''' <summary>
''' Stores window placement and check-box or radio-button state with the Visual Basic GetSetting and
''' SaveSetting store, keyed by the program's file title and, as the section, the form or control
''' name. DimensionsFromRegistry only finds what DimensionsToRegistry wrote when both are given the
''' same Instance string, because that string becomes part of the application key. The checked-state
''' methods never add an instance suffix.
''' </summary>
Module ModuleRegSettings
    ''' <summary>
    ''' These are the value names under each form's section, shared by the save and load methods, so
    ''' renaming one leaves values already stored unread.
    ''' </summary>
    Dim Xpos As String = "Left", Ypos As String = "Top"
    Dim myHeight As String = "Height", myWidth As String = "Width"
    Dim myState As String = "State"
    ''' <summary>
    ''' Applies the stored position, size and state for this form, keyed by the program's file title
    ''' (with any instance suffix, as DimensionsToRegistry stores it) and the form name. The form's
    ''' current values are the defaults, so missing keys leave it unchanged. A non-numeric stored
    ''' value makes CInt throw.
    ''' </summary>
    Public Sub DimensionsFromRegistry(ByRef This As System.Windows.Forms.Form, Optional SizeOnly As Boolean = False, _
    Optional LocationOnly As Boolean = False, Optional IgnoreState As Boolean = False, Optional HideWindow As Boolean = False, Optional ByVal Instance As String = "")
        ' Get this app name
        Dim AppName As String = FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location, False)
        ' A non-empty Instance gives a separate key, such as the title followed by ".2" for
        ' Instance "2", so several copies of a form keep their own placement.
        If Instance <> "" Then AppName = AppName & "." & Instance
        ' Get the name of the form
        Dim FormName As String = This.Name
        Dim iState As Integer
        Dim iLeft As Integer
        Dim iTop As Integer
        With This
            ' Set the dimensions from registry
            If Not SizeOnly Then
                iLeft = CInt(GetSetting(AppName, FormName, Xpos, CStr(.Location.X)))
                iTop = CInt(GetSetting(AppName, FormName, Ypos, CStr(.Location.Y)))
                ' MDI child coordinates are clamped to zero or more, so a child saved partly past
                ' the parent's left or top edge reopens inside it.
                If .IsMdiChild Then
                    If iLeft < 0 Then iLeft = 0
                    If iTop < 0 Then iTop = 0
                End If
                .Location = New System.Drawing.Point(iLeft, iTop)
                ' Manual is needed here, or the form's start position would override the restored
                ' Location when it is shown.
                .StartPosition = FormStartPosition.Manual
            Else
                .StartPosition = FormStartPosition.CenterParent
            End If

            If Not LocationOnly Then
                ' Only resizable frames and MDI parents take a stored size; fixed-border forms
                ' keep their designed size.
                If .IsMdiContainer Or .FormBorderStyle = FormBorderStyle.Sizable Or .FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                    .Height = CInt(GetSetting(AppName, FormName, myHeight, CStr(.Height)))
                    .Width = CInt(GetSetting(AppName, FormName, myWidth, CStr(.Width)))
                End If
            End If
            If HideWindow Then .Hide()
            If Not IgnoreState Then
                ' The state is stored as the enum's number, such as "2" for Maximized.
                iState = CInt(GetSetting(AppName, FormName, myState, CStr(.WindowState)))
                If .IsMdiContainer Or .IsMdiChild Then
                    .WindowState = CType(iState, System.Windows.Forms.FormWindowState)
                Else
                    ' For an ordinary form, a stored state is applied only if it differs from the
                    ' current one and the form has the matching box; a stored Maximized on a form
                    ' with MaximizeBox off is ignored.
                    If iState <> .WindowState And (iState <> System.Windows.Forms.FormWindowState.Minimized Or .MinimizeBox) And (iState <> System.Windows.Forms.FormWindowState.Maximized Or .MaximizeBox) Then
                        .WindowState = CType(iState, System.Windows.Forms.FormWindowState)
                    End If
                End If
            End If
        End With
    End Sub
    Public Sub DimensionsToRegistry(ByRef This As System.Windows.Forms.Form, Optional ByVal Instance As String = "")
        ' Get this app name
        Dim AppName As String = FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location, False)
        Dim FormName As String = This.Name
        ' Save the dimensions to registry
        With This
            If Instance <> "" Then AppName = AppName & "." & Instance
            SaveSetting(AppName, FormName, myState, CStr(.WindowState))
            ' Bounds are saved only in the Normal state, so closing while maximized keeps the last
            ' normal bounds for the next restore.
            If .WindowState = FormWindowState.Normal Then
                SaveSetting(AppName, FormName, Xpos, CStr(.Location.X))
                SaveSetting(AppName, FormName, Ypos, CStr(.Location.Y))
                SaveSetting(AppName, FormName, myHeight, CStr(.Height))
                SaveSetting(AppName, FormName, myWidth, CStr(.Width))
            End If
        End With

    End Sub
    Public Sub SettingFromRegistry(ByRef this As System.Windows.Forms.CheckBox)
        Dim AppName As String = FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location, False)
        Dim ControlName As String = this.Name
        ' With no stored value the box comes up unchecked; the key has no form name, so same-named
        ' controls on different forms share one value.
        this.Checked = CBool(GetSetting(AppName, ControlName, "checked", CStr(False)))
    End Sub
    Public Sub SettingFromRegistry(ByRef this As System.Windows.Forms.RadioButton)
        Dim AppName As String = FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location, False)
        Dim ControlName As String = this.Name
        this.Checked = CBool(GetSetting(AppName, ControlName, "checked", CStr(False)))
    End Sub
    Public Sub SettingToRegistry(ByRef this As System.Windows.Forms.CheckBox)
        Dim AppName As String = FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location, False)
        Dim ControlName As String = this.Name
        SaveSetting(AppName, ControlName, "checked", CStr(this.Checked))
    End Sub
    Public Sub SettingToRegistry(ByRef this As System.Windows.Forms.RadioButton)
        Dim AppName As String = FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location, False)
        Dim ControlName As String = this.Name
        SaveSetting(AppName, ControlName, "checked", CStr(this.Checked))
    End Sub
End Module
