Option Strict On
Option Explicit On


Namespace My
    
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehomologacao.taquara.rs.gov.br/thema-nfse/services/NFSEremessa.NFSEremessaH"& _ 
            "ttpSoap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Taquara_Remessa_H_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Taquara_Remessa_H_NFSEremessa"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehomologacao.taquara.rs.gov.br/thema-nfse/services/NFSEconsulta.NFSEconsulta"& _ 
            "HttpSoap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Taquara_Consulta_H_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Taquara_Consulta_H_NFSEconsulta"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehomologacao.taquara.rs.gov.br/thema-nfse/services/NFSEcancelamento.NFSEcanc"& _ 
            "elamentoHttpSoap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Taquara_Cancelamento_H_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Taquara_Cancelamento_H_NFSEcancelamento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.taquara.rs.gov.br/thema-nfse/services/NFSEremessa.NFSEremessaHttpSoap11End"& _ 
            "point/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Taquara_Remessa_P_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Taquara_Remessa_P_NFSEremessa"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.taquara.rs.gov.br/thema-nfse/services/NFSEconsulta.NFSEconsultaHttpSoap11End"& _ 
            "point/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Taquara_Consulta_P_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Taquara_Consulta_P_NFSEconsulta"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.taquara.rs.gov.br/thema-nfse/services/NFSEcancelamento.NFSEcancelamentoHt"& _ 
            "tpSoap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Taquara_Cancelamento_P_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Taquara_Cancelamento_P_NFSEcancelamento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://demo.fisslex.com.br/fiss-lex/servlet/aws_recepcionarloterps")>  _
        Public ReadOnly Property ServiceNFSe_FISSLEX_RecepcionarLoteRps_WS_RecepcionarLoteRps() As String
            Get
                Return CType(Me("ServiceNFSe_FISSLEX_RecepcionarLoteRps_WS_RecepcionarLoteRps"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.issnetonline.com.br/webserviceabrasf/anapolis/servicos.asmx")>  _
        Public ReadOnly Property ServiceNFSe_ISSNET_Anapolis_P_Servicos() As String
            Get
                Return CType(Me("ServiceNFSe_ISSNET_Anapolis_P_Servicos"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://wscolorado.simplissweb.com.br/nfseservice.svc")>  _
        Public ReadOnly Property ServiceNFSe_SIMPLISS_Colorado_P_NfseService() As String
            Get
                Return CType(Me("ServiceNFSe_SIMPLISS_Colorado_P_NfseService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.santacruz.rs.gov.br/thema-nfse/services/NFSEremessa.NFSEremessaHttpSoap11Endp"& _ 
            "oint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_SantaCruz_Remessa_P_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_SantaCruz_Remessa_P_NFSEremessa"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.santacruz.rs.gov.br/thema-nfse/services/NFSEconsulta.NFSEconsultaHttpSoap1"& _ 
            "1Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_SantaCruz_Consulta_P_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_SantaCruz_Consulta_P_NFSEconsulta"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfse.santacruz.rs.gov.br/thema-nfse/services/NFSEcancelamento.NFSEcancelament"& _ 
            "oHttpsSoap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_SantaCruz_P_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_SantaCruz_P_NFSEcancelamento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grphml.santacruz.rs.gov.br/thema-nfse-hml/services/NFSEremessa.NFSEremessaHttpSo"& _ 
            "ap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_SantaCruz_Remessa_H_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_SantaCruz_Remessa_H_NFSEremessa"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grphml.santacruz.rs.gov.br/thema-nfse-hml/services/NFSEconsulta.NFSEconsultaHttp"& _ 
            "Soap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_SantaCruz_Consulta_H_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_SantaCruz_Consulta_H_NFSEconsulta"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://grphml.santacruz.rs.gov.br/thema-nfse-hml/services/NFSEcancelamento.NFSEcance"& _ 
            "lamentoHttpsSoap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_SantaCruz_Cancelamento_H_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_SantaCruz_Cancelamento_H_NFSEcancelamento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfe.venancioaires.rs.gov.br/thema-nfse/services/NFSEremessa.NFSEremessaHttpSoap"& _ 
            "11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_VenancioAires_Remessa_P_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_VenancioAires_Remessa_P_NFSEremessa"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfe.venancioaires.rs.gov.br/thema-nfse/services/NFSEconsulta.NFSEconsultaHttpSo"& _ 
            "ap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_VenancioAires_Consulta_P_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_VenancioAires_Consulta_P_NFSEconsulta"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfe.venancioaires.rs.gov.br/thema-nfse/services/NFSEcancelamento.NFSEcancelame"& _ 
            "ntoHttpSoap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_VenancioAires_Cancelamento_P_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_VenancioAires_Cancelamento_P_NFSEcancelamento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://201.49.29.18:80/el-nfse0/RpsService")>  _
        Public ReadOnly Property ServiceNFSe_EL_ISSONLINE_SimoesFilho_RpsServiceService() As String
            Get
                Return CType(Me("ServiceNFSe_EL_ISSONLINE_SimoesFilho_RpsServiceService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfe.pma.es.gov.br:8080/nfse/RpsService")>  _
        Public ReadOnly Property ServiceNFSe_EL_ISSONLINE_Aracruz_RpsServiceService() As String
            Get
                Return CType(Me("ServiceNFSe_EL_ISSONLINE_Aracruz_RpsServiceService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www4.webiss.com.br/alemparaibamg_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_AlemParaiba_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_AlemParaiba_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www4.webiss.com.br/alemparaibamg_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_AlemParaiba_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_AlemParaiba_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www1.webiss.com.br/bagers_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Bage_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Bage_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www1.webiss.com.br/bagers_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Bage_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Bage_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.webiss.com.br/icarasc_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Icara_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Icara_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.webiss.com.br/icarasc_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Icara_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Icara_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www3.webiss.com.br/lagartose_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Lagarto_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Lagarto_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www3.webiss.com.br/lagartose_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Lagarto_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Lagarto_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www5.webiss.com.br/mafrasc_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Mafra_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Mafra_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www5.webiss.com.br/mafrasc_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Mafra_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Mafra_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www1.webiss.com.br/rjnovafriburgo_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_NovaFriburgo_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_NovaFriburgo_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www1.webiss.com.br/rjnovafriburgo_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_NovaFriburgo_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_NovaFriburgo_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www1.webiss.com.br/queimadosrj_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Queimados_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Queimados_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www1.webiss.com.br/queimadosrj_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Queimados_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Queimados_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www1.webiss.com.br/uberaba_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Uberaba_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Uberaba_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www1.webiss.com.br/uberaba_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Uberaba_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Uberaba_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www4.webiss.com.br/vitoriadaconquistaba_wsnfse_homolog/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_VitoriaConquista_H_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_VitoriaConquista_H_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www4.webiss.com.br/vitoriadaconquistaba_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_VitoriaConquista_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_VitoriaConquista_P_NfseServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://bhissdigital.pbh.gov.br:443/bhiss-ws/nfse")>  _
        Public ReadOnly Property ServiceNFSe_BHISSDIGITAL_BeloHorizonte_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_BHISSDIGITAL_BeloHorizonte_P_NfseWSService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://bhisshomologa.pbh.gov.br:443/bhiss-ws/nfse")>  _
        Public ReadOnly Property ServiceNFSe_BHISSDIGITAL_BeloHorizonte_H_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_BHISSDIGITAL_BeloHorizonte_H_NfseWSService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.itaqui.rs.gov.br/webservice/index/producao")>  _
        Public ReadOnly Property ServiceNFSe_DBSELLER_Itaqui_P_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_Itaqui_P_DBSellerService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.itaqui.rs.gov.br/webservice/index/homologacao")>  _
        Public ReadOnly Property ServiceNFSe_DBSELLER_Itaqui_H_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_Itaqui_H_DBSellerService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.jaguarao.rs.gov.br/webservice/index/producao")>  _
        Public ReadOnly Property ServiceNFSe_DBSELLER_Jaguarao_P_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_Jaguarao_P_DBSellerService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.jaguarao.rs.gov.br/webservice/index/homologacao")>  _
        Public ReadOnly Property ServiceNFSe_DBSELLER_Jaguarao_H_DBSellerService() As String
            Get
                Return CType(Me("ServiceNFSe_DBSELLER_Jaguarao_H_DBSellerService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.nfse.erechim.rs.gov.br:8182/NfseService/NfseService")>  _
        Public ReadOnly Property ServiceNFSe_SYSTEM_Erechim_P_NfseService() As String
            Get
                Return CType(Me("ServiceNFSe_SYSTEM_Erechim_P_NfseService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www.nfse.erechim.rs.gov.br:8182/NfseService_Homolog/NfseService_Homolog")>  _
        Public ReadOnly Property ServiceNFSe_SYSTEM_Erechim_H_NfseService_Homolog() As String
            Get
                Return CType(Me("ServiceNFSe_SYSTEM_Erechim_H_NfseService_Homolog"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse1.publica.inf.br:80/cacador_nfse_integracao/Services")>  _
        Public ReadOnly Property ServiceNFSe_PUBLICA_Cacador_ServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_PUBLICA_Cacador_ServicesService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://testenfse.abase.com.br/webservice/nfsews.asmx")>  _
        Public ReadOnly Property ServiceNFSe_ABASE_Homologacao_NFSeWS() As String
            Get
                Return CType(Me("ServiceNFSe_ABASE_Homologacao_NFSeWS"),String)
            End Get
        End Property
    End Class
End Namespace
