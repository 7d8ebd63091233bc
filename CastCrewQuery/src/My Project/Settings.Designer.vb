'------------------------------------------------------------------------------
' The settings of Settings.settings, kept between runs in the user's configuration file.
'------------------------------------------------------------------------------
Namespace My
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property UseHttpJolie As Boolean
            Get
                Return CType(Me("UseHttpJolie"), Boolean)
            End Get
            Set
                Me("UseHttpJolie") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property UseLocalIP As Boolean
            Get
                Return CType(Me("UseLocalIP"), Boolean)
            End Get
            Set
                Me("UseLocalIP") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")>
        Public Property IpAddress As String
            Get
                Return CType(Me("IpAddress"), String)
            End Get
            Set
                Me("IpAddress") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("8080")>
        Public Property PortNum As String
            Get
                Return CType(Me("PortNum"), String)
            End Get
            Set
                Me("PortNum") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As Global.CastCrewQuery.My.MySettings
            Get
                Return Global.CastCrewQuery.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
