Namespace My
    ' The program's settings; the connection string points at the local MariaDB.
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),
         Global.System.Configuration.DefaultSettingValueAttribute("Server=localhost;Database=zalvonor_mensajes_whatsapp;User ID=envio;Password=envio")>
        Public ReadOnly Property zalvonor_mensajes_whatsappConnectionString() As String
            Get
                Return CType(Me("zalvonor_mensajes_whatsappConnectionString"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.EnvioMasivoWhatsApp.My.MySettings
            Get
                Return Global.EnvioMasivoWhatsApp.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
