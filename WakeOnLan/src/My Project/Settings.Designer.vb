Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("1")>
        Public Property SortDirection() As Integer
            Get
                Return CType(Me("SortDirection"), Integer)
            End Get
            Set(value As Integer)
                Me("SortDirection") = value
            End Set
        End Property
    End Class

    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.WakeOnLan.My.MySettings
            Get
                Return Global.WakeOnLan.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
