Namespace My
    
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://ws.pbh.gov.br")>  _
        Public ReadOnly Property ServiceNFSe_VVISS_VilaVelha_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_VVISS_VilaVelha_NfseWSService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://187.45.102.245:8090/NFSEWSTESTE/Services.svc")>  _
        Public ReadOnly Property ServiceNFSe_PRONIM_Maravilha_H_NFSEServices() As String
            Get
                Return CType(Me("ServiceNFSe_PRONIM_Maravilha_H_NFSEServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://187.45.102.245:8090/NFSEWS/Services.svc")>  _
        Public ReadOnly Property ServiceNFSe_PRONIM_Maravilha_P_NFSEServices() As String
            Get
                Return CType(Me("ServiceNFSe_PRONIM_Maravilha_P_NFSEServices"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologa.nfse.araucaria.pr.gov.br/nfsews/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_LEXSOM_AraucariaH_NFSEWS() As String
            Get
                Return CType(Me("ServiceNFSe_LEXSOM_AraucariaH_NFSEWS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.araucaria.pr.gov.br/nfsews/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_LEXSOM_AraucariaP_NFSEWS() As String
            Get
                Return CType(Me("ServiceNFSe_LEXSOM_AraucariaP_NFSEWS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://homologa.nfse.pmfi.pr.gov.br/nfsews/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_LEXSOM_FozIguacu_H_NFSEWS() As String
            Get
                Return CType(Me("ServiceNFSe_LEXSOM_FozIguacu_H_NFSEWS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.pmfi.pr.gov.br/nfsews/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_LEXSOM_FozIguacuP_NFSEWS() As String
            Get
                Return CType(Me("ServiceNFSe_LEXSOM_FozIguacuP_NFSEWS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.webgoverno.com.br/nota/chapadao-do-sul/services/RecepcaoLoteRps")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Chapadao_RecepcionarLoteRps_P_RecepcaoLoteRpsService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Chapadao_RecepcionarLoteRps_P_RecepcaoLoteRpsService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.webgoverno.com.br/nota/chapadao-do-sul/services/ConsultarLoteRps")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Chapadao_ConsultarLoteRps_P_ConsultarLoteRpsService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Chapadao_ConsultarLoteRps_P_ConsultarLoteRpsService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.webgoverno.com.br/nota/chapadao-do-sul/services/ConsultarNfsePorRps")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Chapadao_ConsultarNfsePorRps_P_ConsultarNfsePorRpsService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Chapadao_ConsultarNfsePorRps_P_ConsultarNfsePorRpsService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.webgoverno.com.br/nota/chapadao-do-sul/services/CancelarNfse")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Chapadao_CancelarNfse_P_CancelarNfseService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Chapadao_CancelarNfse_P_CancelarNfseService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://54.94.156.207:8080/homologacao/services/RecepcaoLoteRps")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Chapadao_RecepcionarLoteRps_H_RecepcaoLoteRpsService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Chapadao_RecepcionarLoteRps_H_RecepcaoLoteRpsService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://54.94.156.207:8080/homologacao/services/ConsultarLoteRps")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Chapadao_ConsultarLoteRps_H_ConsultarLoteRpsService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Chapadao_ConsultarLoteRps_H_ConsultarLoteRpsService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://54.94.156.207:8080/homologacao/services/ConsultarNfsePorRps")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Chapadao_ConsultarNfsePorRps_H_ConsultarNfsePorRpsService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Chapadao_ConsultarNfsePorRps_H_ConsultarNfsePorRpsService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://54.94.156.207:8080/homologacao/services/CancelarNfse")>  _
        Public ReadOnly Property ServiceNFSe_WEBGOVERNO_Chapadao_CancelarNfse_H_CancelarNfseService() As String
            Get
                Return CType(Me("ServiceNFSe_WEBGOVERNO_Chapadao_CancelarNfse_H_CancelarNfseService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehml.gaspar.sc.gov.br/nfse/services/NFSEremessa.NFSEremessaHttpSoap11Endpoin"& _ 
            "t/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Gaspar_Remessa_H_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Gaspar_Remessa_H_NFSEremessa"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehml.gaspar.sc.gov.br/nfse/services/NFSEconsulta.NFSEconsultaHttpSoap11Endp"& _ 
            "oint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Gaspar_Consulta_H_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Gaspar_Consulta_H_NFSEconsulta"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehml.gaspar.sc.gov.br/nfse/services/NFSEcancelamento.NFSEcancelamentoHttpSo"& _ 
            "ap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Gaspar_Cancelamento_H_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Gaspar_Cancelamento_H_NFSEcancelamento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.gaspar.sc.gov.br/nfse/services/NFSEremessa.NFSEremessaHttpSoap11Endpoint/"& _ 
            "")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Gaspar_Remessa_P_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Gaspar_Remessa_P_NFSEremessa"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.gaspar.sc.gov.br/nfse/services/NFSEconsulta.NFSEconsultaHttpSoap11Endpoin"& _ 
            "t/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Gaspar_Consulta_P_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Gaspar_Consulta_P_NFSEconsulta"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfse.gaspar.sc.gov.br/nfse/services/NFSEcancelamento.NFSEcancelamentoHttpsSoa"& _ 
            "p11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Gaspar_Cancelamento_P_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Gaspar_Cancelamento_P_NFSEcancelamento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://spe.riodasostras.rj.gov.br/nfse/WSNacional/nfse.asmx")>  _
        Public ReadOnly Property ServiceNFSe_TIPLAN_RioDasOstras_P_Nfse() As String
            Get
                Return CType(Me("ServiceNFSe_TIPLAN_RioDasOstras_P_Nfse"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfe.prefeitura.sp.gov.br/ws/lotenfe.asmx")>  _
        Public ReadOnly Property ServiceNFSe_SAO_PAULO_LoteNFe() As String
            Get
                Return CType(Me("ServiceNFSe_SAO_PAULO_LoteNFe"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://187.45.244.27:9090/webservicenfse/nfse/services")>  _
        Public ReadOnly Property ServiceNFSe_METROPOLIS_WEB_LauroFreitas_H_Nfse() As String
            Get
                Return CType(Me("ServiceNFSe_METROPOLIS_WEB_LauroFreitas_H_Nfse"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://lftributos.metropolisweb.com.br:9090/webservicenfse/nfse/services")>  _
        Public ReadOnly Property ServiceNFSe_METROPOLIS_WEB_LauroFreitas_P_Nfse() As String
            Get
                Return CType(Me("ServiceNFSe_METROPOLIS_WEB_LauroFreitas_P_Nfse"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://intranet.santaisabel.sp.gov.br:8090/issweb/webservices/wsisseletronico.asmx")>  _
        Public ReadOnly Property ServiceNFSe_ISS_ELETRONICO_SantaIsabelP_wsISSEletronico() As String
            Get
                Return CType(Me("ServiceNFSe_ISS_ELETRONICO_SantaIsabelP_wsISSEletronico"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://testeiss.londrina.pr.gov.br/ws/v1_03/sigiss_ws.php")>  _
        Public ReadOnly Property ServiceNFSe_LONDRINA_H03_ModuloEmissorNFSe() As String
            Get
                Return CType(Me("ServiceNFSe_LONDRINA_H03_ModuloEmissorNFSe"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://sistemas.semfaz.saoluis.ma.gov.br:80/WsNFe2/LoteRps")>  _
        Public ReadOnly Property ServiceNFSe_DSF_SaoLuizMA_P_LoteRpsService() As String
            Get
                Return CType(Me("ServiceNFSe_DSF_SaoLuizMA_P_LoteRpsService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grp.esteio.rs.gov.br/nfsehml/services/NFSEremessa.NFSEremessaHttpSoap11Endpoin"& _ 
            "t/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Esteio_Remessa_H_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Esteio_Remessa_H_NFSEremessa"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grp.esteio.rs.gov.br/nfsehml/services/NFSEconsulta.NFSEconsultaHttpSoap11Endp"& _ 
            "oint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Esteio_Consulta_H_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Esteio_Consulta_H_NFSEconsulta"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grp.esteio.rs.gov.br/nfsehml/services/NFSEcancelamento.NFSEcancelamentoHttpSo"& _ 
            "ap11Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Esteio_Cancelamento_H_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Esteio_Cancelamento_H_NFSEcancelamento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grp.esteio.rs.gov.br/nfse/services/NFSEremessa.NFSEremessaHttpSoap11Endpoint/"& _ 
            "")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Esteio_Remessa_P_NFSEremessa() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Esteio_Remessa_P_NFSEremessa"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grp.esteio.rs.gov.br/nfse/services/NFSEconsulta.NFSEconsultaHttpSoap11Endpoint"& _ 
            "/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Esteio_Consulta_P_NFSEconsulta() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Esteio_Consulta_P_NFSEconsulta"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://grp.esteio.rs.gov.br/nfse/services/NFSEcancelamento.NFSEcancelamentoHttpSoap1"& _ 
            "1Endpoint/")>  _
        Public ReadOnly Property ServiceNFSe_THEMA_Esteio_Cancelamento_P_NFSEcancelamento() As String
            Get
                Return CType(Me("ServiceNFSe_THEMA_Esteio_Cancelamento_P_NFSEcancelamento"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.itajai.sc.gov.br:80/nfse_integracao/Services")>  _
        Public ReadOnly Property ServiceNFSe_PUBLICA_Itajai_ServicesService() As String
            Get
                Return CType(Me("ServiceNFSe_PUBLICA_Itajai_ServicesService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfsehomol.caxias.rs.gov.br/portal/Servicos")>  _
        Public ReadOnly Property ServiceNFSe_CaxiasDoSul_H_ServicosService() As String
            Get
                Return CType(Me("ServiceNFSe_CaxiasDoSul_H_ServicosService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://nfse.caxias.rs.gov.br/portal/Servicos")>  _
        Public ReadOnly Property ServiceNFSe_CaxiasDoSul_P_ServicosService() As String
            Get
                Return CType(Me("ServiceNFSe_CaxiasDoSul_P_ServicosService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://app.siappa.com.br/issqn_itupeva/servlet/com.issqnwebev3v2.aws_gera_nfse_x_pn"& _ 
            "fse")>  _
        Public ReadOnly Property ServiceNFSe_SIAPPA_Itupeva_Envio_ws_gera_nfse_x_pnfse() As String
            Get
                Return CType(Me("ServiceNFSe_SIAPPA_Itupeva_Envio_ws_gera_nfse_x_pnfse"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://app.siappa.com.br/issqn_itupeva/servlet/com.issqnwebev3v2.aws_consulta_nfse"& _ 
            "_x_pnfse")>  _
        Public ReadOnly Property ServiceNFSe_SIAPPA_Itupeva_Consulta_ws_consulta_nfse_x_pnfse() As String
            Get
                Return CType(Me("ServiceNFSe_SIAPPA_Itupeva_Consulta_ws_consulta_nfse_x_pnfse"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://app.siappa.com.br/issqn_itupeva/servlet/com.issqnwebev3v2.aws_cancela_nfse_x"& _ 
            "_pnfse")>  _
        Public ReadOnly Property ServiceNFSe_SIAPPA_Itupeva_Cancelamento_ws_cancela_nfse_x_pnfse() As String
            Get
                Return CType(Me("ServiceNFSe_SIAPPA_Itupeva_Cancelamento_ws_cancela_nfse_x_pnfse"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://201.54.7.2:9090/tbw/services/WSEntrada")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_ItapeviP_WSEntradaService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_ItapeviP_WSEntradaService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://201.54.7.2:9090/tbw/services/WSSaida")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_Itapevi_SaidaP_WSSaidaService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_Itapevi_SaidaP_WSSaidaService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://201.54.7.2:9090/tbw/services/WSUtil")>  _
        Public ReadOnly Property ServiceNFSe_SILTECNOLOGIA_Itapevi_UtilP_WSUtilService() As String
            Get
                Return CType(Me("ServiceNFSe_SILTECNOLOGIA_Itapevi_UtilP_WSUtilService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nf-valenca-ba.el.com.br:443/RpsService")>  _
        Public ReadOnly Property ServiceNFSe_EL_ISSONLINE_Valenca_RpsServiceService() As String
            Get
                Return CType(Me("ServiceNFSe_EL_ISSONLINE_Valenca_RpsServiceService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://nfsehomolog.joaopessoa.pb.gov.br:8443/sispmjp/NfseWSService")>  _
        Public ReadOnly Property ServiceNFSe_JOAO_PESSOA_H_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_JOAO_PESSOA_H_NfseWSService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://sispmjp.joaopessoa.pb.gov.br:8443/sispmjp/NfseWSService")>  _
        Public ReadOnly Property ServiceNFSe_JOAOPESSOA_P_NfseWSService() As String
            Get
                Return CType(Me("ServiceNFSe_JOAOPESSOA_P_NfseWSService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://www3.webiss.com.br/aracajuse_wsnfse/NfseServices.svc")>  _
        Public ReadOnly Property ServiceNFSe_WEBISS_Aracaju_P_NfseServices() As String
            Get
                Return CType(Me("ServiceNFSe_WEBISS_Aracaju_P_NfseServices"),String)
            End Get
        End Property
    End Class
End Namespace
