Namespace My

    ''' <summary>
    ''' Makes the settings available as My.Settings.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property

    End Module
End Namespace
