Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.carazinho.rs.gov.br/webservice/index/producao")>
        Public ReadOnly Property ServiceNFSe_DBSELLER_CarazinhoP_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_CarazinhoP_DBSellerService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfse.carazinho.rs.gov.br/webservice/index/homologacao")>
        Public ReadOnly Property ServiceNFSe_DBSELLER_CarazinhoH_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_CarazinhoH_DBSellerService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://grp.saofranciscodepaula.rs.gov.br/nfse/services/NFSEremessa.NFSEremessaHttpSoap11Endpoint/")>
        Public ReadOnly Property ServiceNFSe_THEMA_SaoFranciscoPaula_Remessa_P_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_SaoFranciscoPaula_Remessa_P_NFSEremessa"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://grp.saofranciscodepaula.rs.gov.br/nfse/services/NFSEconsulta.NFSEconsultaHttpSoap11Endpoint/")>
        Public ReadOnly Property ServiceNFSe_THEMA_SaoFranciscoPaula_Consulta_P_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_SaoFranciscoPaula_Consulta_P_NFSEconsulta"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://grp.saofranciscodepaula.rs.gov.br/nfse/services/NFSEcancelamento.NFSEcancelamentoHttpsSoap11Endpoint/")>
        Public ReadOnly Property ServiceNFSe_THEMA_SaoFranciscoPaula_Cancelamento_P_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_SaoFranciscoPaula_Cancelamento_P_NFSEcancelamento"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/andradas")>
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Andradas_P_NfseServiceImpleAndradasService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Andradas_P_NfseServiceImpleAndradasService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/andradas")>
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Andradas_H_NfseServiceImpleAndradasService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Andradas_H_NfseServiceImpleAndradasService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfehomo.etransparencia.com.br/sp.bragancapaulista/webservice/aws_nfe.aspx")>
        Public ReadOnly Property ServiceNFSe_CONAM_BragancaPaulista_H_ws_nfe() As String
            Get
                Return CType(Me("ServiceNFSe_CONAM_BragancaPaulista_H_ws_nfe"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfe.etransparencia.com.br/sp.bragancapaulista/webservice/aws_nfe.aspx")>
        Public ReadOnly Property ServiceNFSe_CONAM_BragancaPaulista_P_ws_nfe() As String
            Get
                Return CType(Me("ServiceNFSe_CONAM_BragancaPaulista_P_ws_nfe"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://speedgov.com.br:80/wsjun/Nfes")>
        Public ReadOnly Property ServiceNFSe_SPEEDGOV_JuazeiroDoNorte_P_Nfes() As String
            Get
                Return CType(Me("ServiceNFSe_SPEEDGOV_JuazeiroDoNorte_P_Nfes"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://es-castelo-pm-nfs.cloud.el.com.br:80/RpsService")>
        Public ReadOnly Property ServiceNFSe_EL_ISSONLINE_Castelo_RpsServiceService() As String
            Get
                Return CType(Me("ServiceNFSe_EL_ISSONLINE_Castelo_RpsServiceService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse1.publica.inf.br:80/mafra_nfse_integracao/Services")>
        Public ReadOnly Property ServiceNFSe_PUBLICA_Mafra_P_ServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_PUBLICA_Mafra_P_ServicesService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.nfearturnogueira.com.br/ws.arturnogueira/Servidor.php")>
        Public ReadOnly Property ServiceNFSe_BELSAVIK_INFORMATICA_ArturNogueira_P_NFSe___Belsavik_Informatica() As String
            Get
                Return CType(Me("ServiceNFSe_BELSAVIK_INFORMATICA_ArturNogueira_P_NFSe___Belsavik_Informatica"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://trbws.eunapolis.ba.gov.br/webrun/webservices/NFEServices.jws")>
        Public ReadOnly Property ServiceNFSe_MODERNIZACAOPUBLICA_Eunapolis_P_NFEServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_MODERNIZACAOPUBLICA_Eunapolis_P_NFEServicesService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://iss.londrina.pr.gov.br:443/ws/v1_03/sigiss_ws.php")>
        Public ReadOnly Property ServiceNFSe_LONDRINA_P03_ModuloEmissorNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_LONDRINA_P03_ModuloEmissorNFSe"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.issnetonline.com.br/webserviceabrasf/aparecidadegoiania/servicos.asmx")>
        Public ReadOnly Property ServiceNFSe_ISSNET_AparecidaGoiania_P_Servicos() As String
            Get
                Return CType(Me("ServiceNFSe_ISSNET_AparecidaGoiania_P_Servicos"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://flores.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_EnviarLoteRpsSincrono_P_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_EnviarLoteRpsSincrono_P_EnvioLoteRPSSincrono"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaflo.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_EnviarLoteRpsSincrono_H_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_EnviarLoteRpsSincrono_H_EnvioLoteRPSSincrono"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://flores.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_ConsultarNfsePorRps_P_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_ConsultarNfsePorRps_P_ConsultaNFSePorRPS"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaflo.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_ConsultarNfsePorRps_H_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_ConsultarNfsePorRps_H_ConsultaNFSePorRPS"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://flores.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_ConsultarLoteRps_P_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_ConsultarLoteRps_P_ConsultaLoteRPS"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaflo.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_ConsultarLoteRps_H_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_ConsultarLoteRps_H_ConsultaLoteRPS"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://flores.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_CancelamentoNfse_P_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_CancelamentoNfse_P_CancelamentoNFSe"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaflo.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_CancelamentoNfse_H_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_CancelamentoNfse_H_CancelamentoNFSe"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaflo.nfse-tecnos.com.br:9086/SubstituicaoNFSe.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_SubstituicaoNFSe_H_SubstituicaoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_SubstituicaoNFSe_H_SubstituicaoNFSe"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://flores.nfse-tecnos.com.br:9086/SubstituicaoNFSe.asmx")>
        Public ReadOnly Property ServiceNFSe_TECNOS_Flores_da_Cunha_SubstituicaoNFSe_P_SubstituicaoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Flores_da_Cunha_SubstituicaoNFSe_P_SubstituicaoNFSe"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/lavr")>
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_Lavras_H_NfseServiceImplLavrService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_Lavras_H_NfseServiceImplLavrService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/lavr")>
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_Lavras_P_NfseServiceImplLavrService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_Lavras_P_NfseServiceImplLavrService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/pctu")>
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_Paracatu_P_NfseServiceImplPctuService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_Paracatu_P_NfseServiceImplPctuService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/pctu")>
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_Paracatu_H_NfseServiceImplPctuService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_Paracatu_H_NfseServiceImplPctuService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/amparo")>
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Amparo_P_NfseServiceImplAmparoService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Amparo_P_NfseServiceImplAmparoService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/amparo")>
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Amparo_H_NfseServiceImplAmparoService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Amparo_H_NfseServiceImplAmparoService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfse.abase.com.br/webservice_v2/nfsews.asmx")>
        Public ReadOnly Property ServiceNFSe_ABASE_WebserviceV2_P_NFSeWS() As String
            Get
                Return CType(Me("ServiceNFSe_ABASE_WebserviceV2_P_NFSeWS"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://speedgov.com.br:80/wssbr/Nfes")>
        Public ReadOnly Property ServiceNFSe_SPEEDGOV_Sobral_P_Nfes() As String
            Get
                Return CType(Me("ServiceNFSe_SPEEDGOV_Sobral_P_Nfes"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/frutal")>
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Frutal_P_NfseServiceImplFrutalService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Frutal_P_NfseServiceImplFrutalService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/frutal")>
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Frutal_H_NfseServiceImplFrutalService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Frutal_H_NfseServiceImplFrutalService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),
         Global.System.Configuration.DefaultSettingValueAttribute("Data Source=.\SQLExpress;Initial Catalog=NFSe;User ID=sa")>
        Public ReadOnly Property NFSeConnectionString() As String
            Get
                Return CType(Me("NFSeConnectionString"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfem.joinville.sc.gov.br:80/nfse_integracao/Services")>
        Public ReadOnly Property ServiceNFSe_PUBLICA_Joinville_P_ServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_PUBLICA_Joinville_P_ServicesService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse1.publica.inf.br:80/lebonregis_nfse_integracao/Services")>
        Public ReadOnly Property ServiceNFSe_PUBLICA_lebonregis_p_ServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_PUBLICA_lebonregis_p_ServicesService"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://webservice.pmspa.rj.gov.br:3080/nfe/webservices/NFEServices.jws")>
        Public ReadOnly Property ServiceNFSe_MODERNIZACAOPUBLICA_SaoPedroDaAldeia_P_NFEServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_MODERNIZACAOPUBLICA_SaoPedroDaAldeia_P_NFEServicesService"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.ServiceNFSe.My.MySettings
            Get
                Return Global.ServiceNFSe.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
