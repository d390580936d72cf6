Namespace My
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Server=127.0.0.1,14330;Database=torrevio;User Id=sa;Password=torrevio;Encrypt=false")> _
        Public ReadOnly Property CadenaConexion() As String
            Get
                Return CType(Me("CadenaConexion"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public ReadOnly Property Usuario() As String
            Get
                Return CType(Me("Usuario"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public ReadOnly Property Empresa() As String
            Get
                Return CType(Me("Empresa"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Reportes")> _
        Public ReadOnly Property RutaReportes() As String
            Get
                Return CType(Me("RutaReportes"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Clientes")> _
        Public ReadOnly Property Modulo() As String
            Get
                Return CType(Me("Modulo"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("01")> _
        Public ReadOnly Property PrefijoReporte() As String
            Get
                Return CType(Me("PrefijoReporte"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("CLIENTES")> _
        Public ReadOnly Property TipoSucursalesClientes() As String
            Get
                Return CType(Me("TipoSucursalesClientes"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("127.0.0.1")> _
        Public ReadOnly Property DominioMail() As String
            Get
                Return CType(Me("DominioMail"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("dwh@127.0.0.1")> _
        Public ReadOnly Property MailDWH() As String
            Get
                Return CType(Me("MailDWH"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public ReadOnly Property PassDWHMail() As String
            Get
                Return CType(Me("PassDWHMail"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public ReadOnly Property MailVendedor() As String
            Get
                Return CType(Me("MailVendedor"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8089/")> _
        Public ReadOnly Property UrlPac() As String
            Get
                Return CType(Me("UrlPac"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("UseDevelopmentStorage=true")> _
        Public ReadOnly Property CadenaBlobs() As String
            Get
                Return CType(Me("CadenaBlobs"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.torreVio.My.MySettings
            Get
                Return Global.torreVio.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
