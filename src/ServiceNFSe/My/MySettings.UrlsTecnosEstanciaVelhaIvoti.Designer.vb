Option Strict On
Option Explicit On


Namespace My
    
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaestan.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_ConsultarLoteRpsH_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_ConsultarLoteRpsH_ConsultaLoteRPS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaestan.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_ConsultarNFSePorRpsH_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_ConsultarNFSePorRpsH_ConsultaNFSePorRPS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaestan.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_EnviarLoteRPSSincronoH_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_EnviarLoteRPSSincronoH_EnvioLoteRPSSincrono"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://estanciavelha.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_CancelamentoNfseP_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_CancelamentoNfseP_CancelamentoNFSe"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://estanciavelha.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_ConsultarLoteRpsP_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_ConsultarLoteRpsP_ConsultaLoteRPS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://estanciavelha.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_ConsultarNFSePorRpsP_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_ConsultarNFSePorRpsP_ConsultaNFSePorRPS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://estanciavelha.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_EnviarLoteRPSSincronoP_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_EnviarLoteRPSSincronoP_EnvioLoteRPSSincrono"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaivo.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_CancelamentoNfseH_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_CancelamentoNfseH_CancelamentoNFSe"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaivo.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_ConsultarLoteRpsH_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_ConsultarLoteRpsH_ConsultaLoteRPS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaivo.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_ConsultarNFSePorRpsH_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_ConsultarNFSePorRpsH_ConsultaNFSePorRPS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaivo.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_EnviarLoteRPSSincronoH_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_EnviarLoteRPSSincronoH_EnvioLoteRPSSincrono"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://ivoti.nfse-tecnos.com.br:9098/CancelamentoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_CancelamentoNfseP_CancelamentoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_CancelamentoNfseP_CancelamentoNFSe"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://ivoti.nfse-tecnos.com.br:9097/ConsultaLoteRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_ConsultarLoteRpsP_ConsultaLoteRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_ConsultarLoteRpsP_ConsultaLoteRPS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://ivoti.nfse-tecnos.com.br:9095/ConsultaNFSePorRPS.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_ConsultarNFSePorRpsP_ConsultaNFSePorRPS() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_ConsultarNFSePorRpsP_ConsultaNFSePorRPS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://ivoti.nfse-tecnos.com.br:9091/EnvioLoteRPSSincrono.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_EnviarLoteRPSSincronoP_EnvioLoteRPSSincrono() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_EnviarLoteRPSSincronoP_EnvioLoteRPSSincrono"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://siap.lorena.sp.gov.br/pmlorena/websis/siapnet/arrecadacao/issonline/ws/inde"& _ 
            "x.php")>  _
        Public ReadOnly Property ServiceNFSe_SiapNetWS_Lorena_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_SiapNetWS_Lorena_P_NfseWSService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://pirenopolis.prodataweb.inf.br/prodataws/services/NfseWSService/")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Pirenopolis_NFSeWS_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Pirenopolis_NFSeWS_P_NfseWSService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://200.144.17.198:8443/teste/websis/siapnet/arrecadacao/issonline/ws/index.p"& _ 
            "hp")>  _
        Public ReadOnly Property ServiceNFSe_SIAPNETWS_Lorena_H_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_SIAPNETWS_Lorena_H_NfseWSService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfse.abase.com.br/webservice_v2/nfsews.asmx")>  _
        Public ReadOnly Property ServiceNFSe_ABASE_SaoLuizGonzaga_P_NFSeWS1() As String
            Get
                Return CType(Me("ServiceNFSe_ABASE_SaoLuizGonzaga_P_NFSeWS1"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www4.webiss.com.br/cacoalro_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Cacoal_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Cacoal_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www4.webiss.com.br/cacoalro_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Cacoal_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Cacoal_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://barradobugres.fisslex.com.br/fiss-lex/servlet/aws_recepcionarloterps")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_BARRADOBUGRES_RecepcionarLoteRps_WS_RecepcionarLoteRps() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_BARRADOBUGRES_RecepcionarLoteRps_WS_RecepcionarLoteRps"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://barradobugres.fisslex.com.br/fiss-lex/servlet/aws_cancelarnfse")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_BARRADOBUGRES_CancelarNfse_WS_CancelarNfse() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_BARRADOBUGRES_CancelarNfse_WS_CancelarNfse"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://barradobugres.fisslex.com.br/fiss-lex/servlet/aws_consultaloterps")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_BARRADOBUGRES_ConsultarLoteRps_WS_ConsultaLoteRps() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_BARRADOBUGRES_ConsultarLoteRps_WS_ConsultaLoteRps"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://barradobugres.fisslex.com.br/fiss-lex/servlet/aws_consultanfse")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_BARRADOBUGRES_ConsultarNfse_WS_ConsultaNfse() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_BARRADOBUGRES_ConsultarNfse_WS_ConsultaNfse"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://barradobugres.fisslex.com.br/fiss-lex/servlet/aws_consultanfseporrps")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_BARRADOBUGRES_ConsultarNfseRps_WS_ConsultaNfsePorRps() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_BARRADOBUGRES_ConsultarNfseRps_WS_ConsultaNfsePorRps"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://barradobugres.fisslex.com.br/fiss-lex/servlet/aws_consultarsituacaoloterp"& _ 
            "s")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_BARRADOBUGRES_ConsultarSituacaoLoteRps_WS_ConsultarSituacaoLoteRps() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_BARRADOBUGRES_ConsultarSituacaoLoteRps_WS_ConsultarSituacaoLoteRps"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://servicos-pmg.guarapari.es.gov.br:9999/tbw/services/WSEntrada")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_GUARAPARI_EntradaP_WSEntradaService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_GUARAPARI_EntradaP_WSEntradaService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://servicos-pmg.guarapari.es.gov.br:9999/tbw/services/WSSaida")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_GUARAPARI_SaidaP_WSSaidaService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_GUARAPARI_SaidaP_WSSaidaService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://servicos-pmg.guarapari.es.gov.br:9999/tbw/services/WSUtil")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_GUARAPARI_UtilP_WSUtilService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_GUARAPARI_UtilP_WSUtilService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://servicos-pmg.guarapari.es.gov.br:9999/tbwhomolog/services/WSEntrada")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_GUARAPARI_EntradaH_WSEntradaService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_GUARAPARI_EntradaH_WSEntradaService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://servicos-pmg.guarapari.es.gov.br:9999/tbwhomolog/services/WSSaida")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_GUARAPARI_SaidaH_WSSaidaService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_GUARAPARI_SaidaH_WSSaidaService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://servicos-pmg.guarapari.es.gov.br:9999/tbwhomolog/services/WSUtil")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_GUARAPARI_UtilH_WSUtilService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_GUARAPARI_UtilH_WSUtilService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse2.publica.inf.br:80/canoinhas_nfse_integracao/Services")>  _
        Public ReadOnly Property ServiceNFSe_PUBLICA_Canoinhas_P_ServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_PUBLICA_Canoinhas_P_ServicesService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse-teste.publica.inf.br:80/homologa_nfse_integracao/Services")>  _
        Public ReadOnly Property ServiceNFSe_PUBLICA_H_ServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_PUBLICA_H_ServicesService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://hom.nfse.tramandai.rs.gov.br/webservice/index/producao")>  _
        Public ReadOnly Property ServiceNFSe_DBSELLER_Tramandai_H_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_Tramandai_H_DBSellerService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.tramandai.rs.gov.br/webservice/index/producao")>  _
        Public ReadOnly Property ServiceNFSe_DBSELLER_Tramandai_P_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_Tramandai_P_DBSellerService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://estanciavelha.nfse-tecnos.com.br:9086/SubstituicaoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_SubstituicaoNFSe_P_SubstituicaoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_SubstituicaoNFSe_P_SubstituicaoNFSe"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaestan.nfse-tecnos.com.br:9086/SubstituicaoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_EstanciaVelha_SubstituicaoNFSe_H_SubstituicaoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_EstanciaVelha_SubstituicaoNFSe_H_SubstituicaoNFSe"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://ivoti.nfse-tecnos.com.br:9086/SubstituicaoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_SubstituicaoNFSe_P_SubstituicaoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_SubstituicaoNFSe_P_SubstituicaoNFSe"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologaivo.nfse-tecnos.com.br:9086/SubstituicaoNFSe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TECNOS_Ivoti_SubstituicaoNFSe_H_SubstituicaoNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_TECNOS_Ivoti_SubstituicaoNFSe_H_SubstituicaoNFSe"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://jatai.bsit-br.com.br/integracao/services/nfseWS")>  _
        Public ReadOnly Property ServiceNFSe_SIGEP_JATAI_P_nfseWS() As String
            Get
                Return CType(Me("ServiceNFSe_SIGEP_JATAI_P_nfseWS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://187.111.62.130/prodataws/services/NfseWSService/")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Catalao_GO_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Catalao_GO_P_NfseWSService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.nfe-cidades.com.br/ws/guax")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_GuaxupeP_NfseServiceImplGuaxService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_GuaxupeP_NfseServiceImplGuaxService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://ws.homolog.govdigital.com.br/ws/guax")>  _
        Public ReadOnly Property ServiceNFSe_GOVDIGITAL_GuaxupeH_NfseServiceImplGuaxService() As String
            Get
                Return CType(Me("ServiceNFSe_GOVDIGITAL_GuaxupeH_NfseServiceImplGuaxService"),String)
            End Get
        End Property
    End Class
End Namespace
