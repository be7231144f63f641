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
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Servidor() As String
            Get
                Return CType(Me("Servidor"), String)
            End Get
            Set
                Me("Servidor") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Banco() As String
            Get
                Return CType(Me("Banco"), String)
            End Get
            Set
                Me("Banco") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Usuario() As String
            Get
                Return CType(Me("Usuario"), String)
            End Get
            Set
                Me("Usuario") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Senha() As String
            Get
                Return CType(Me("Senha"), String)
            End Get
            Set
                Me("Senha") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property PastaBackup() As String
            Get
                Return CType(Me("PastaBackup"), String)
            End Get
            Set
                Me("PastaBackup") = Value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologavera.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Veranopolis_ConsultarLoteRpsH_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Veranopolis_ConsultarLoteRpsH_ConsultaLoteRPS"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://veranopolis.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Veranopolis_ConsultarLoteRpsP_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Veranopolis_ConsultarLoteRpsP_ConsultaLoteRPS"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologavera.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Veranopolis_ConsultarNfsePorRpsH_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Veranopolis_ConsultarNfsePorRpsH_ConsultaNFSePorRPS"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://veranopolis.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Veranopolis_ConsultarNfsePorRpsP_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Veranopolis_ConsultarNfsePorRpsP_ConsultaNFSePorRPS"), String)
            End Get
        End Property
    End Class
End Namespace
