Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("9600")>
        Public ReadOnly Property BaudRate() As Integer
            Get
                Return CType(Me("BaudRate"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("None")>
        Public ReadOnly Property Parity() As Global.System.IO.Ports.Parity
            Get
                Return CType(Me("Parity"), Global.System.IO.Ports.Parity)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("8")>
        Public ReadOnly Property DataBits() As Integer
            Get
                Return CType(Me("DataBits"), Integer)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("One")>
        Public ReadOnly Property StopBits() As Global.System.IO.Ports.StopBits
            Get
                Return CType(Me("StopBits"), Global.System.IO.Ports.StopBits)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("None")>
        Public ReadOnly Property Handshake() As Global.System.IO.Ports.Handshake
            Get
                Return CType(Me("Handshake"), Global.System.IO.Ports.Handshake)
            End Get
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.BelveTia.My.MySettings
            Get
                Return Global.BelveTia.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
