Namespace My

    ''' <summary>My.Settings: the settings of the program.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty

        ''' <summary>
        ''' My.Settings always returns the shared Default instance, so every caller reads and
        ''' changes one settings object.
        ''' </summary>
        Friend ReadOnly Property Settings() As Global.MultiBaseCS.My.MySettings
            Get
                Return Global.MultiBaseCS.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
