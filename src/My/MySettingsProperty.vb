Namespace My

    ''' <summary>
    ''' HideModuleName lets callers write My.Settings without naming the MySettingsProperty module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        ''' <summary>
        ''' This is the property that My.Settings resolves to.
        ''' </summary>
        Friend ReadOnly Property Settings() As Global.Forecaster3.My.MySettings
            Get
                Return Global.Forecaster3.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
