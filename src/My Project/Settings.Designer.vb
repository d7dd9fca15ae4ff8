Namespace My

    ''' <summary>
    ''' User-scoped settings of the program: the saved ports and the beacon's default data.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SettingPuertoB360() As String
            Get
                Return CType(Me("SettingPuertoB360"), String)
            End Get
            Set
                Me("SettingPuertoB360") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SettingPuertoBateria() As String
            Get
                Return CType(Me("SettingPuertoBateria"), String)
            End Get
            Set
                Me("SettingPuertoBateria") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SettingPuertoPanelSolar() As String
            Get
                Return CType(Me("SettingPuertoPanelSolar"), String)
            End Get
            Set
                Me("SettingPuertoPanelSolar") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property NumSerie() As Integer
            Get
                Return CType(Me("NumSerie"), Integer)
            End Get
            Set
                Me("NumSerie") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property VersionHw() As Integer
            Get
                Return CType(Me("VersionHw"), Integer)
            End Get
            Set
                Me("VersionHw") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property SubversionHw() As Integer
            Get
                Return CType(Me("SubversionHw"), Integer)
            End Get
            Set
                Me("SubversionHw") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Test_MF20.My.MySettings
            Get
                Return Global.Test_MF20.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
