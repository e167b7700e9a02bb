Namespace My

    ''' <summary>
    ''' The user settings of My Project\Settings.settings, kept per user by the application
    ''' settings provider.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property InstantCrawlText() As String
            Get
                Return CType(Me("InstantCrawlText"), String)
            End Get
            Set(ByVal value As String)
                Me("InstantCrawlText") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.DalreNor.TalvaZa.Server.My.MySettings
            Get
                Return Global.DalreNor.TalvaZa.Server.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
