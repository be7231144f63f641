Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://abrasf.issnetonline.com.br/webserviceabrasf/barcarena/servicos.asm"& _ 
            "x")>  _
        Public ReadOnly Property ServiceNFSe_ISSNET_Barcarena_P_Servicos() As String
            Get
                Return CType(Me("ServiceNFSe_ISSNET_Barcarena_P_Servicos"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfe.etransparencia.com.br/sp.itapeva/webservice/aws_nfe.aspx")>  _
        Public ReadOnly Property ServiceNFSe_CONAM_Itapeva_P_ws_nfe() As String
            Get
                Return CType(Me("ServiceNFSe_CONAM_Itapeva_P_ws_nfe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfehomologacao.etransparencia.com.br/sp.itapeva/webservice/aws_nfe.as"& _ 
            "px")>  _
        Public ReadOnly Property ServiceNFSe_CONAM_Itapeva_H_ws_nfe() As String
            Get
                Return CType(Me("ServiceNFSe_CONAM_Itapeva_H_ws_nfe"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfse.niteroi.rj.gov.br/nfse/WSNacional2/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TIPLAN_Niteroi_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_TIPLAN_Niteroi_P_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://niteroihomologacao.nfe.com.br/nfse/WSNacional2/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TIPLAN_Niteroi_H_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_TIPLAN_Niteroi_H_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/ouroPreto")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_OuroPreto_P_NfseServiceImplOuroPretoService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_OuroPreto_P_NfseServiceImplOuroPretoService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.govdigital.com.br/ws/ouroPreto")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_OuroPreto_H_NfseServiceImplOuroPretoService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_OuroPreto_H_NfseServiceImplOuroPretoService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://srv2-isscuritiba.curitiba.pr.gov.br/Iss.NfseWebService/nfsews.asmx")>  _
        Public ReadOnly Property ServiceNFSe_CURITIBA_P_WS_x0020___x0020_NFS_e_x0020_V1_0_0_1() As String
            Get
                Return CType(Me("ServiceNFSe_CURITIBA_P_WS_x0020___x0020_NFS_e_x0020_V1_0_0_1"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.santiago.rs.gov.br/portal/Servicos")>  _
        Public ReadOnly Property ServiceNFSe_INFISC_Santiago_P_ServicosService() As String
            Get
                Return CType(Me("ServiceNFSe_INFISC_Santiago_P_ServicosService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://santiago-homol.infisc.com.br/services/nfse/ws/Servicos")>  _
        Public ReadOnly Property ServiceNFSe_INFISC_Santiago_H_ServicosPortService() As String
            Get
                Return CType(Me("ServiceNFSe_INFISC_Santiago_H_ServicosPortService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.issnetonline.com.br/webserviceabrasf/ribeiraopreto/servicos.asmx")>  _
        Public ReadOnly Property ServiceNFSe_ISSNET_RibeiraoPreto_P_Servicos() As String
            Get
                Return CType(Me("ServiceNFSe_ISSNET_RibeiraoPreto_P_Servicos"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfe.uba.mg.gov.br/webservice/servicos")>  _
        Public ReadOnly Property ServiceNFSe_PORTALFACIL_Uba_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_PORTALFACIL_Uba_P_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfe.uba.mg.gov.br/webservice/servicos")>  _
        Public ReadOnly Property ServiceNFSe_PORTALFACIL_Uba_H_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_PORTALFACIL_Uba_H_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/pl")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_PedroLeopoldo_P_NfseServiceImplPlService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_PedroLeopoldo_P_NfseServiceImplPlService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/pl")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_PedroLeopoldo_H_NfseServiceImplPlService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_PedroLeopoldo_H_NfseServiceImplPlService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.nfecj.com.br/ws.cj/Servidor.php")>  _
        Public ReadOnly Property ServiceNFSe_BELSAVIK_INFORMATICA_CamposDoJordao_P_NFSe___Belsavik_Informatica() As String
            Get
                Return CType(Me("ServiceNFSe_BELSAVIK_INFORMATICA_CamposDoJordao_P_NFSe___Belsavik_Informatica"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse1.publica.inf.br:80/ampere_nfse_integracao/Services")>  _
        Public ReadOnly Property ServiceNFSe_PUBLICA_Ampere_P_ServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_PUBLICA_Ampere_P_ServicesService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologacao.eunapolis.sudoesteinformatica.com.br/webrun/webservices/NF"& _ 
            "EServices.jws")>  _
        Public ReadOnly Property ServiceNFSe_MODERNIZACAOPUBLICA_Eunapolis_H_NFEServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_MODERNIZACAOPUBLICA_Eunapolis_H_NFEServicesService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grajau.fisslex.com.br/fiss-lex/servlet/aws_recepcionarloterps")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_GRAJAU_RecepcionarLoteRps_WS_RecepcionarLoteRps() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_GRAJAU_RecepcionarLoteRps_WS_RecepcionarLoteRps"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grajau.fisslex.com.br/fiss-lex/servlet/aws_consultarsituacaoloterps")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_GRAJAU_ConsultarSituacaoLoteRps_WS_ConsultarSituacaoLoteRps() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_GRAJAU_ConsultarSituacaoLoteRps_WS_ConsultarSituacaoLoteRps"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grajau.fisslex.com.br/fiss-lex/servlet/aws_consultaloterps")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_GRAJAU_ConsultarLoteRps_WS_ConsultaLoteRps() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_GRAJAU_ConsultarLoteRps_WS_ConsultaLoteRps"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grajau.fisslex.com.br/fiss-lex/servlet/aws_consultanfse")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_GRAJAU_ConsultarNfse_WS_ConsultaNfse() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_GRAJAU_ConsultarNfse_WS_ConsultaNfse"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grajau.fisslex.com.br/fiss-lex/servlet/aws_consultanfseporrps")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_GRAJAU_ConsultarNfsePorRps_WS_ConsultaNfsePorRps() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_GRAJAU_ConsultarNfsePorRps_WS_ConsultaNfsePorRps"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grajau.fisslex.com.br/fiss-lex/servlet/aws_cancelarnfse")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_GRAJAU_CancelarNfse_WS_CancelarNfse() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_GRAJAU_CancelarNfse_WS_CancelarNfse"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/lagoaSanta")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_LagoaSanta_P_NfseServiceImplLagoaSantaService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_LagoaSanta_P_NfseServiceImplLagoaSantaService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/lagoaSanta")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_LagoaSanta_H_NfseServiceImplLagoaSantaService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_LagoaSanta_H_NfseServiceImplLagoaSantaService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfeubatuba.com.br/ws.ubatuba/Servidor.php")>  _
        Public ReadOnly Property ServiceNFSe_BELSAVIKINFORMATICA_Ubatuba_P_NFSe___Belsavik_Informatica() As String
            Get
                Return CType(Me("ServiceNFSe_BELSAVIKINFORMATICA_Ubatuba_P_NFSe___Belsavik_Informatica"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://wsparaguacupaulista.simplissweb.com.br/nfseservice.svc")>  _
        Public ReadOnly Property ServiceNFSe_SIMPLISS_ParaguacuPaulista_Sp_P_NfseService() As String
            Get
                Return CType(Me("ServiceNFSe_SIMPLISS_ParaguacuPaulista_Sp_P_NfseService"),String)
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property NumeroPAS() As Integer
            Get
                Return CType(Me("NumeroPAS"),Integer)
            End Get
            Set
                Me("NumeroPAS") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://passosmg.webiss.com.br/ws/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Passos_Mg_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Passos_Mg_P_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse1.publica.inf.br:80/balneariocamboriu_nfse_integracao/Services")>  _
        Public ReadOnly Property ServiceNFSe_PUBLICA_BalnearioCamboriu_P_ServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_PUBLICA_BalnearioCamboriu_P_ServicesService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/unai")>  _
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Unai_P_NfseServiceImplUnaiService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Unai_P_NfseServiceImplUnaiService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/unai")>  _
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Unai_H_NfseServiceImplUnaiService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Unai_H_NfseServiceImplUnaiService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/unai")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_Unai_P_NfseServiceImplUnaiService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_Unai_P_NfseServiceImplUnaiService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/unai")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_Unai_H_NfseServiceImplUnaiService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_Unai_H_NfseServiceImplUnaiService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://siapegov.pindamonhangaba.sp.gov.br/pmpinda/issonline/ws/index.php")>  _
        Public ReadOnly Property ServiceNFSe_SIAPNETWS_Pindamhonangaba_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_SIAPNETWS_Pindamhonangaba_P_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://abrasf.issnetonline.com.br/webserviceabrasf/praiagrande/servicos.asmx"& _ 
            "")>  _
        Public ReadOnly Property ServiceNFSe_ISSNET_PraiaGrande_P_Servicos() As String
            Get
                Return CType(Me("ServiceNFSe_ISSNET_PraiaGrande_P_Servicos"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://wssertanopolis.simplissweb.com.br/nfseservice.svc")>  _
        Public ReadOnly Property ServiceNFSe_SIMPLISS_Sertanopolis_Pr_P_NfseService() As String
            Get
                Return CType(Me("ServiceNFSe_SIMPLISS_Sertanopolis_Pr_P_NfseService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://jandira.siltecnologia.com.br:80/services/WSSaida")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_Jandira_SaidaP_WSSaidaService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_Jandira_SaidaP_WSSaidaService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://jandira.siltecnologia.com.br:80/services/WSEntrada")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_Jandira_EntradaP_WSEntradaService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_Jandira_EntradaP_WSEntradaService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.spe.angra.rj.gov.br/nfse/WSNacional2/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TIPLAN_AngraDosReis_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_TIPLAN_AngraDosReis_P_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://angrahomologacao.nfe.com.br/nfse/WSNacional2/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TIPLAN_AngraDosReis_H_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_TIPLAN_AngraDosReis_H_NfseWSService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://wspatrocinio.simplissweb.com.br/nfseservice.svc")>  _
        Public ReadOnly Property ServiceNFSe_SIMPLISS_Patrocinio_P_NfseService() As String
            Get
                Return CType(Me("ServiceNFSe_SIMPLISS_Patrocinio_P_NfseService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.issnetonline.com.br/webserviceabrasf/cruzalta/servicos.asmx")>  _
        Public ReadOnly Property ServiceNFSe_ISSNET_CruzAlta_P_Servicos() As String
            Get
                Return CType(Me("ServiceNFSe_ISSNET_CruzAlta_P_Servicos"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/jaguariuna")>  _
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Jaguariuna_P_NfseServiceImplJaguariunaService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Jaguariuna_P_NfseServiceImplJaguariunaService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.nfe-cidades.com.br/ws/jaguariuna")>  _
        Public ReadOnly Property ServiceNFSe_GOV_DIGITAL_Jaguariuna_H_NfseServiceImplJaguariunaService() As String
            Get
                Return CType(Me("ServiceNFSe_GOV_DIGITAL_Jaguariuna_H_NfseServiceImplJaguariunaService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfe.sdolivramento.com.br/webservice/index/producao")>  _
        Public ReadOnly Property ServiceNFSe_DBSELLER_SantanaDoLivramento_P_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_SantanaDoLivramento_P_DBSellerService"),String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://hom.nfe.sdolivramento.com.br/webservice/index/homologacao")>  _
        Public ReadOnly Property ServiceNFSe_DBSELLER_SantanaDoLivramento_H_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_SantanaDoLivramento_H_DBSellerService"),String)
            End Get
        End Property
    End Class
End Namespace
