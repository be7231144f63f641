Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehml.imbe.rs.gov.br/nfse/services/NFSEremessa.NFSEremessaHttpSoap11Endpoin"& _ 
            "t/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Imbe_Remessa_H_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Imbe_Remessa_H_NFSEremessa"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehml.imbe.rs.gov.br/nfse/services/NFSEconsulta.NFSEconsultaHttpSoap11Endpo"& _ 
            "int/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Imbe_Consulta_H_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Imbe_Consulta_H_NFSEconsulta"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehml.imbe.rs.gov.br/nfse/services/NFSEcancelamento.NFSEcancelamentoHttpS"& _ 
            "oap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Imbe_Cancelamento_H_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Imbe_Cancelamento_H_NFSEcancelamento"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.imbe.rs.gov.br/nfse/services/NFSEremessa.NFSEremessaHttpSoap11Endpoin"& _ 
            "t/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Imbe_Remessa_P_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Imbe_Remessa_P_NFSEremessa"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.imbe.rs.gov.br/nfse/services/NFSEconsulta.NFSEconsultaHttpSoap11Endpoin"& _ 
            "t/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Imbe_Consulta_P_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Imbe_Consulta_P_NFSEconsulta"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.imbe.rs.gov.br/nfse/services/NFSEcancelamento.NFSEcancelamentoHttpSoap"& _ 
            "11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Imbe_Cancelamento_P_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Imbe_Cancelamento_P_NFSEcancelamento"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/ton")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_TeofiloOtoniP_NfseServiceImplTonService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_TeofiloOtoniP_NfseServiceImplTonService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://homolog.govdigital.com.br:443/ws/ton")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_TeofiloOtoniH_NfseServiceImplTonService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_TeofiloOtoniH_NfseServiceImplTonService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.buzios.rj.gov.br/ver20190504/webservices/NFEServices.jws")>  _
        Public ReadOnly Property ServiceNFSe_MODERNIZACAOPUBLICA_Buzios_P_NFEServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_MODERNIZACAOPUBLICA_Buzios_P_NFEServicesService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://notabuzios.modernizacaopublica.com.br:8037/homologacao/webservices/NFEServi"& _ 
            "ces.jws")>  _
        Public ReadOnly Property ServiceNFSe_MODERNIZACAOPUBLICA_Buzios_H_NFEServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_MODERNIZACAOPUBLICA_Buzios_H_NFEServicesService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://araguainato.webiss.com.br/ws/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Araguaina_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Araguaina_P_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://altaflorestadoestero.webiss.com.br/ws/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_AltaFlorestadOeste_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_AltaFlorestadOeste_P_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/pocos")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_PocosDeCaldas_P_NfseServiceImplPocosService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_PocosDeCaldas_P_NfseServiceImplPocosService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://homolog.govdigital.com.br:443/ws/pocos")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_PocosDeCaldas_H_NfseServiceImplPocosService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_PocosDeCaldas_H_NfseServiceImplPocosService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://saomarcos.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_SaoMarcos_EnviarLoteRpsSincronoP_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_SaoMarcos_EnviarLoteRpsSincronoP_EnvioLoteRPSSincrono"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://saomarcos.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_SaoMarcos_ConsultarLoteRpsP_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_SaoMarcos_ConsultarLoteRpsP_ConsultaLoteRPS"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://saomarcos.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_SaoMarcos_ConsultarNfsePorRpsP_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_SaoMarcos_ConsultarNfsePorRpsP_ConsultaNFSePorRPS"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://saomarcos.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_SaoMarcos_CancelamentoNfseP_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_SaoMarcos_CancelamentoNfseP_CancelamentoNFSe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologasmarcos.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_SaoMarcos_EnviarLoteRpsSincronoH_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_SaoMarcos_EnviarLoteRpsSincronoH_EnvioLoteRPSSincrono"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologasmarcos.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_SaoMarcos_ConsultarLoteRpsH_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_SaoMarcos_ConsultarLoteRpsH_ConsultaLoteRPS"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologasmarcos.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_SaoMarcos_ConsultarNfsePorRpsH_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_SaoMarcos_ConsultarNfsePorRpsH_ConsultaNFSePorRPS"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologasmarcos.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_SaoMarcos_CancelamentoNfseH_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_SaoMarcos_CancelamentoNfseH_CancelamentoNFSe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfe.etransparencia.com.br/sp.taboaodaserra/webservice/aws_nfe.aspx")>  _
        Public ReadOnly Property ServiceNFSe_CONAM_TaboaoSerra_P_ws_nfe() As String
            Get
                Return CType(Me("ServiceNFSe_CONAM_TaboaoSerra_P_ws_nfe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfehomologacao.etransparencia.com.br/sp.taboaodaserra/webservice/aws_nfe.a"& _ 
            "spx")>  _
        Public ReadOnly Property ServiceNFSe_CONAM_TaboaoSerra_H_ws_nfe() As String
            Get
                Return CType(Me("ServiceNFSe_CONAM_TaboaoSerra_H_ws_nfe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.issnetonline.com.br/webserviceabrasf/sidrolandia/servicos.asmx")>  _
        Public ReadOnly Property ServiceNFSe_ISSNET_Sidrolandia_P_Servicos() As String
            Get
                Return CType(Me("ServiceNFSe_ISSNET_Sidrolandia_P_Servicos"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://189.56.68.34:8080/ws_araras/nfseservice.svc")>  _
        Public ReadOnly Property ServiceNFSe_SIMPLISS_Araras_P_NfseService() As String
            Get
                Return CType(Me("ServiceNFSe_SIMPLISS_Araras_P_NfseService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://paragominas.desenvolvecidade.com.br/nfsd/IntegracaoNfsd")>  _
        Public ReadOnly Property ServiceNFSe_NFSD_Paragominas_P_IntegracaoNfsdService() As String
            Get
                Return CType(Me("ServiceNFSe_NFSD_Paragominas_P_IntegracaoNfsdService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://187.18.59.22:10042/nfsd/IntegracaoNfsd")>  _
        Public ReadOnly Property ServiceNFSe_NFSD_Paragominas_H_IntegracaoNfsdService() As String
            Get
                Return CType(Me("ServiceNFSe_NFSD_Paragominas_H_IntegracaoNfsdService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfehomologacao.etransparencia.com.br/sp.mairipora/webservice/aws_nfe.aspx")>  _
        Public ReadOnly Property ServiceNFSe_CONAM_Mairipora_H_ws_nfe() As String
            Get
                Return CType(Me("ServiceNFSe_CONAM_Mairipora_H_ws_nfe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfe.etransparencia.com.br/sp.mairipora/webservice/aws_nfe.aspx")>  _
        Public ReadOnly Property ServiceNFSe_CONAM_Mairipora_P_ws_nfe() As String
            Get
                Return CType(Me("ServiceNFSe_CONAM_Mairipora_P_ws_nfe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.esnfs.com.br:9444/homologacaows/services/Enfs.EnfsHttpsSoap11Endpoint/"& _ 
            "")>  _
        Public ReadOnly Property ServiceNFSe_NfseServicesEquiplano_H_Enfs() As String
            Get
                Return CType(Me("ServiceNFSe_NfseServicesEquiplano_H_Enfs"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.esnfs.com.br:8444/enfsws/services/Enfs.EnfsHttpsSoap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_NfseServicesEquiplano_P_Enfs() As String
            Get
                Return CType(Me("ServiceNFSe_NfseServicesEquiplano_P_Enfs"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://siapsistemas.com.br/rpssantarem/servlet/acancelarnfse")>  _
        Public ReadOnly Property ServiceNFSe_SIAPSISTEMAS_Santarem_P_CancelarNFSe_CancelarNfse() As String
            Get
                Return CType(Me("ServiceNFSe_SIAPSISTEMAS_Santarem_P_CancelarNFSe_CancelarNfse"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://siapsistemas.com.br/rpssantarem/servlet/aconsultarloterps")>  _
        Public ReadOnly Property ServiceNFSe_SIAPSISTEMAS_Santarem_P_ConsultarLoteRPS_ConsultarLoteRps() As String
            Get
                Return CType(Me("ServiceNFSe_SIAPSISTEMAS_Santarem_P_ConsultarLoteRPS_ConsultarLoteRps"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://siapsistemas.com.br/rpssantarem/servlet/arecepcionarloterpssincrono")>  _
        Public ReadOnly Property ServiceNFSe_SIAPSISTEMAS_Santarem_P_RecepLoteSincrono_RecepcionarLoteRpsSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_SIAPSISTEMAS_Santarem_P_RecepLoteSincrono_RecepcionarLoteRpsSincrono"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.issnetonline.com.br/webserviceabrasf/barramansa/servicos.asmx")>  _
        Public ReadOnly Property ServiceNFSe_ISSNET_BarraMansa_P_Servicos() As String
            Get
                Return CType(Me("ServiceNFSe_ISSNET_BarraMansa_P_Servicos"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologatapejara.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Tapejara_CancelamentoNfseH_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Tapejara_CancelamentoNfseH_CancelamentoNFSe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologatapejara.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Tapejara_ConsultaLoteRpsH_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Tapejara_ConsultaLoteRpsH_ConsultaLoteRPS"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologatapejara.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Tapejara_ConsultaNFSePorRpsH_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Tapejara_ConsultaNFSePorRpsH_ConsultaNFSePorRPS"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologatapejara.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Tapejara_EnvioLoteRPSSincronoH_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Tapejara_EnvioLoteRPSSincronoH_EnvioLoteRPSSincrono"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://tapejara.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Tapejara_CancelamentoNfseP_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Tapejara_CancelamentoNfseP_CancelamentoNFSe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://tapejara.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Tapejara_ConsultaLoteRpsP_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Tapejara_ConsultaLoteRpsP_ConsultaLoteRPS"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://tapejara.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Tapejara_ConsultaNFSePorRpsP_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Tapejara_ConsultaNFSePorRpsP_ConsultaNFSePorRPS"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://tapejara.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Tapejara_EnvioLoteRPSSincronoP_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Tapejara_EnvioLoteRPSSincronoP_EnvioLoteRPSSincrono"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaestan.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_CancelamentoNfseH_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_CancelamentoNfseH_CancelamentoNFSe"),String)
            End Get
        End Property
    End Class
End Namespace
