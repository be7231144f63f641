Namespace Util
    ''' <summary>
    ''' Enumerations shared by the whole program. Where a value is saved in the database or bound
    ''' to a combo by position, its number is fixed below and must not change.
    ''' </summary>
    Public Module Enumeradores

        ''' <summary>
        ''' Provider of the municipal web service. The name is what ParametrosNFSe.Prestadora holds
        ''' (read back with [Enum].Parse), so names must not change. The combo lists them in this order.
        ''' </summary>
        Public Enum Prestadora
            Nenhuma = 0
            ABACO
            ABASE
            ACESSOR_PUBLICO
            ACTCON
            AGILI
            ALEGRETE
            ASPEC
            ATENDE_NET
            AWATAR
            BARUERI
            BARUERI_WS
            BAUHAUS
            BELSAVIK_INFORMATICA
            BETHA
            BHISSDIGITAL
            BH_WS
            BRASILIA
            CAMPOS_DO_JORDAO
            CENTI
            COLUMBIA
            CONAM
            CONAM_WS
            COPLAN
            COPLAN_V203
            CURITIBA
            D2TI
            DATAPUBLIC
            DB_SELLER
            DEISS
            DEMMS
            DIGIFRED
            DIGITAL_ISS
            DIRETRIZ_XML
            DMSE
            DSF
            DSF_ABRASF
            DSF_NEW
            DSF_XML
            EISSNFE
            EL
            ELOTECH
            ELOTECH_WS
            EL_ISSONLINE
            EL_NFSE
            EQUIPLANO
            ERECEITA
            ERECHIM
            ETHERIUMTECH
            E_NOTAFISCAL_WS
            FINTEL
            FISCO
            FISSLEX
            GEFISCO
            GEFISCO_WS
            GEMMAP
            GESTAO_ISS
            GIAP
            GINFES
            GISS
            GISSONLINE
            GNOTA
            GOIANIA
            GOVERNA
            GOV_DIGITAL
            IIBRASIL
            INFISC
            INFISC_NEW
            INFISC_XML
            INFOGOV
            IPM
            IPM_SISTEMAS
            IPM_SISTEMAS_ABRASF
            ISANETO
            ISS
            ISSINTEL
            ISSINTEL_WS
            ISSINTEL_XML
            ISSNET
            ISSONLINE
            ISSWEB
            ISSWEB_WS
            ISS_ELETRONICO
            JANELA_UNICA
            JOAO_PESSOA
            LENCOIS_PAULISTA
            LEXSOM
            LIBRE
            LINHARES
            LONDRINA
            MEGASOFT
            MEMORY
            METROPOLIS_WEB
            MGA
            MODERNA
            MODERNIZACAO_PUBLICA
            NEA
            NFSD
            NFSE_NACIONAL
            OBARATEC
            OSASCO
            PADRAO_NFSE_NACIONAL
            PORTAL_FACIL
            PORTAL_TRIBUTARIO
            PORTO_ALEGRE
            PREFEITURA_RAPIDA
            PRIMAX
            PRONIM
            PRONIM_WS
            PUBLICA
            PUBLICA_XML
            QUATRO_R
            RECIFE
            RESENDE
            RIO_BRANCO
            RIO_DE_JANEIRO
            RLZ
            RLZ_INFORMATICA
            SAATRI
            SALVADOR
            SAO_JOSE_DOS_PINHAIS
            SAO_PAULO_SP
            SAO_PAULO_WS
            SATURNO
            SEMFAZ_ONLINE
            SEMUT
            SEMUT_WS
            SEPRORGS
            SIAPNET
            SIAPNET_WS
            SIAPPA
            SIAPSISTEMAS
            SIAT
            SIGCORP
            SIGCORP_ABRASF
            SIGEP
            SIGISS
            SIGISSWEB
            SIG_ISS_WEB_WS
            SIL_TECNOLOGIA
            SIL_TECNOLOGIA_V204
            SIMPLISS
            SIMPLISS_ABRASF
            SINSOFT
            SINTESE
            SMARAPD
            SOFTPLAN
            SOLUCAO_PUBLICA
            SPEEDGOV
            SUPERNOVA
            SYSTEM
            TCHE_INFORMATICA
            TECNOS
            THEMA
            TINUS
            TINUS_XML
            TIPLAN
            TRIBUTUS
            UDIGITAL
            VILAVELHA_WS
            VITORIA_WS
            VITORIA_XML
            VVISS_WS
            WEBFISCO
            WEBISS
            WEBISS_WS
            WEB_GOVERNO
        End Enum

        Public Enum Servicos
            EnviarLoteRps
            EnviarLoteRpsSincrono
            EnviarLoteRpsEnvio
            ' 0 and 3 to 8 are fixed: Fisslex.ProcessarRespostas1 takes the service as that number.
            ConsultarSituacao = 3
            ConsultarLoteRps
            ConsultarNfsePorRps
            ConsultarNfse
            ConsultarNfseFaixa
            CancelarNfse = 8
            TesteEnviarLoteRps
            GerarNfse
            ConsultarProtocolo
            ConsultarContribuinte
            ConsultarUrlNfse
            SubstituirNfse
            TestarAssinatura
            ConsultarSequencialRps
            ConsultarAtividades
        End Enum

        ''' <summary>
        ''' Boleto layout. The numbers are shown in the e-mail screen ("1 - Individual") and saved in
        ''' ParametrosNFSe.EmailLayoutBoleto / WhatsAppLayoutBoleto. Nenhum and SemBoleto are the
        ''' same value as NaoProcessar (the code also tests the layout against 0).
        ''' </summary>
        Public Enum TipoBoleto
            NaoProcessar = 0
            Nenhum = 0
            SemBoleto = 0
            Individual = 1
            Carne = 2
            Envelope = 3
            Fatura = 4
            Fatura2 = 5
            Publicidade = 6
            Aceite = 7
        End Enum

        Public Enum TipoInfoEnvioEmail
            Nenhum = 0
            Informacao
            Alerta
            Erro
            Sucesso
            Selecao
        End Enum

        ''' <summary>
        ''' Number range filter of the e-mail screen. NumeroNota filters NúmeroNota as NumeroRPS does.
        ''' The screen's defaults: 1 for NFS-e, 2 for the lease receipt, 5 for grouped boletos.
        ''' </summary>
        Public Enum TipoFiltroNumeracao
            NumeroNFSe = 1
            NumeroRPS = 2
            NumeroNota = 2
            NumeroLote = 3
            NumeroReciboLocacao = 4
            NumeroDuplicata = 5
        End Enum

        ''' <summary>
        ''' Date filter of the e-mail screen. DataEmissaoNotaFiscal filters NFS.DataEmissão as
        ''' DataEmissaoRPS does, and DataEmissaoBoleto the receivable's issue date as
        ''' DataEmissaoDuplicata does. The screen's defaults: 1 for NFS-e, 2 for the lease receipt,
        ''' 3 for grouped boletos.
        ''' </summary>
        Public Enum TipoFiltroData
            DataEmissaoNFSe = 1
            DataEmissaoRPS = 2
            DataEmissaoNotaFiscal = 2
            DataVencimentoDuplicata = 3
            DataEmissaoDuplicata = 4
            DataEmissaoBoleto = 4
        End Enum

        Public Enum TipoFiltroEnvioEmail
            Nenhum = 0
        End Enum

        ''' <summary>
        ''' Clientes.EnvioBoleto: 0 gives no filter, 2 is "Correio" (the client gets no boleto by e-mail).
        ''' </summary>
        Public Enum TipoEnvioBoleto
            Ambos = 0
            Email = 1
            Correio = 2
            DDA = 3
            WhatsApp = 4
        End Enum

        ''' <summary>
        ''' Saved in ModeloEmailNFSe.Processo and HistoricoEmailNFSe.Processo; 0 marks a template for
        ''' every process. 4 was the old WhatsApp process, converted by the database update.
        ''' </summary>
        Public Enum ProcessoEmailWhatsapp
            Todos = 0
            DocumentoNFSe = 1
            DocumentoReciboLocacaoAvulso = 2
            DocumentoBoletosAgrupados = 3
            DocumentoCTe = 5
        End Enum

        Public Enum AcaoTelaEmail
            EnviarEmail = 1
            EnviarEmailImprimirArquivoPDF = 2
            ImprimirArquivoPDF = 3
            SalvarArquivos = 4
        End Enum

        ''' <summary>
        ''' The next four are bound to combos with [Enum].GetValues and saved by position in
        ''' ParametrosNFSe, so each value is its position; the database default is the screen's default.
        ''' </summary>
        Public Enum FormaEnvioNumeroEndereco
            EnviarZero = 0
            EnviarVazia = 1
            EnviarSN = 2
            EnviarOriginal = 3
            NaoEnviar = 4
        End Enum

        Public Enum NomenclaturaDosArquivos
            NumeroNotaRazaoSocialCliente = 0
            NumeroNotaNomeFantasiaCliente = 1
            NumeroNota = 2
            NumeroNotaNomeCliente = 3
        End Enum

        Public Enum FormaEnvioTagEmail
            NaoEnviar = 0
            EnviarTodosConfigurados = 1
            EnviarPrimeiroConfigurado = 2
        End Enum

        Public Enum FormaEnvioRelatorioGR
            EnviarEmTodosOsTiposDeFaturamento = 0
            EnviarSomenteEmFaturamentoEmLote = 1
            EnviarEmTodosFaturamento = 2
        End Enum

        Public Enum TipoRelatorio
            NotaFiscalServico = 0
            GestaoRisco = 1
            CriticaOS = 2
        End Enum

        Public Enum ItemPrefeitura
            WebServiceProducao
            WebServiceHomologacao
            UrlAutenticidadeProducao
            UrlAutenticidadeHomologacao
        End Enum

        ''' <summary>
        ''' Codes of the settings combo: 0 "Nenhuma", 1 "Alertar", 2 "Não Enviar" (2, the default,
        ''' has no member: the send is refused).
        ''' </summary>
        Public Enum AcaoEnvioEmailEnderecoInvalido
            EnviarEmail = 0
            Perguntar = 1
        End Enum

        Public Enum AcaoEnvioEmailBoletoNaoGerado
            Ignorar = 0
            Perguntar = 1
            ImpedirProcesso = 2
        End Enum

        ''' <summary>
        ''' CodigosTributacaoNFSe.LocalTributacaoServico / LocalPrestacaoServico; 0 is the default.
        ''' </summary>
        Public Enum TipoLocalTributacaoServico
            NaoSeAplica = 0
            MunicipioPrestador = 1
            MunicipioTomador = 2
        End Enum

        Public Enum TipoLocalPrestacaoServico
            NaoSeAplica = 0
        End Enum

        Public Enum TipoNotaDeducao
            DespesasMateriais = 1
            DespesasSubEmpreitada = 2
        End Enum

        ''' <summary>
        ''' 0 sends an empty deduction type.
        ''' </summary>
        Public Enum DeduzirPor
            Valor = 1
        End Enum

        Public Enum NivelLiberacao
            Administrativo = 1
            Financeiro = 2
        End Enum

        ''' <summary>
        ''' ParametrosNFSe.RegApTribSN: 0 "Nenhum"; 1 to 3 are written as regApTribSN.
        ''' </summary>
        Public Enum RegimeApuracaoSN
            NaoPreenchido = 0
        End Enum

        Public Enum RegApTribSN
            NaoPreenchido = 0
        End Enum

        ''' <summary>
        ''' ParametrosNFSe.CampoIdentificadorSimplesNacional: 0 "Simples Estadual", 1 "Simples Nacional".
        ''' </summary>
        Public Enum CampoIdentificadorSimples
            SimplesEstadual = 0
        End Enum

        Public Enum TipoBusca
            Clientes
        End Enum

    End Module
End Namespace
