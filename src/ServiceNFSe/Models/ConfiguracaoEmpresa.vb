' Loads, holds and partly saves one company's NFSe parameters, which are kept in the
' ParametrosNFSe table. The shared ListarDadosConfiguracao runs one SELECT joining ParametrosNFSe
' and Empresas and copies the first row into a new ConfiguracaoEmpresa. It then fills a few more
' values through separate Funcoes.pesquisa lookups. The instance methods AtualizarDadosEmail,
' AtualizarDadosEmailReciboLocacao and AtualizarRelatorioDevExpress write selected properties
' back, keyed by the instance's CodEmpresa, so they expect an object that a successful load has
' filled. The shared AlterarPrestadora, RetornaPrestadoraEmpresa and ListarCodigosEmpresas work on
' the table directly without an instance, and every command in the class runs on strConn1.
Imports System.Data.SqlClient
Imports System.Drawing
Imports ServiceNFSe.Util

Namespace Models
    ''' <summary>
    ''' Carries one company's parameters as plain read-write properties with no validation.
    ''' CodEmpresa is the key that every instance update method puts in its WHERE clause, so an
    ''' object must be loaded before it is saved.
    ''' </summary>
    Public Class ConfiguracaoEmpresa


#Region "  -  Properties  -  "

        ''' <summary>
        ''' Fixed at 100000 for every instance, because it is ReadOnly and initialised here. The
        ''' loader never assigns it.
        ''' </summary>
        Public ReadOnly Property Timeout As Integer = 100000
        ''' <summary>
        ''' Stays 0 after a load that found no row, because ListarDadosConfiguracao assigns it only
        ''' inside the HasRows branch. The update methods then target CodEmpresa = 0.
        ''' </summary>
        Property CodEmpresa As Integer
        ''' <summary>
        ''' Also chooses the key for the NumeroLote lookup after the reader closes: the cleaned CNPJ
        ''' when True, the company code when False.
        ''' </summary>
        Property ConciliaLote As Boolean
        Property EmailRps As Boolean
        Property UrlWebService As String
        ''' <summary>
        ''' Starts as an empty string. A load that finds a row overwrites it with the
        ''' URLAutenticidade column.
        ''' </summary>
        Property UrlAutenticidade As String = ""
        Property NaturezaOperacao As String
        Property RegimeTributacao As String
        Property TipoRps As String
        Property Usuario As String
        Property Senha As String
        Property ItemListaServico As String
        ''' <summary>
        ''' Not part of the main SELECT. It is looked up afterwards in CodigosTributacaoNFSe by
        ''' CodEmpresa and ItemListaServico, so it depends on ItemListaServico having been read
        ''' first.
        ''' </summary>
        Property CodigoTributacaoMunicipio As String
        Property SerieRps As String
        Property IncentivoCulturalFiscal As Boolean
        Property AliquotaISSZerada As Boolean
        Property ExibeVencimentoNota As Boolean
        Property SeparaServicos As Boolean
        Property UsaCertificado As Boolean
        Property AssinarXmlConsulta As Boolean
        Property ExibirValoresDiscriminacaoServicos As Boolean
        Property AssinarXmlCancelamento As Boolean
        Property UsaServidorEmail As Boolean
        Property UtilizarRotinaEmailService As Boolean
        Property ExibirNfseNavegador As Boolean
        Property EnviarRelatorioGR As Boolean
        Property AmbienteProducao As Boolean
        Property EnviarSomenteLinkNfse As Boolean
        Property PermiteBaseISSZerada As Boolean
        Property UtilizaCertificadoDataValidade As Boolean
        Property UsaCodCompletoLc116 As Boolean
        Property ExportaServicoPrestadoIssNet As Boolean
        Property NaoExibirMensagemEspelhoNfse As Boolean
        Property UtilizarDevExpress As Boolean
        Property NaoEnviarServicosZeradosXml As Boolean
        Property UtilizaLayoutEspelhoPadraoDevExpress As Boolean
        Property FiltrarPorRpsEmail As Boolean
        Property NaoEnviarCopiaEmail As Boolean
        Property UtilizaQuantidadeServicosAdicionaisCliente As Boolean
        Property CertificadoBase64 As String
        Property SenhaCertificado As String
        Property VersaoLayout As String
        Property MensagemEmail As String
        Property AssuntoEmail As String
        Property PastaXMLs As String
        Property DiretorioNotasPdf As String
        Property UtilizaRegimePadraoAtendenet As Boolean
        Property NaoEnviarEmailEmissaoNota As Boolean
        Property QuebrarLinhasDiscriminacaoServicos As Boolean
        Property ZerarBaseIss As Boolean
        ''' <summary>
        ''' The image properties are built from stored bytes by Funcoes.ConverteArrayParaImage. They
        ''' stay Nothing unless the guard in the loader lets the conversion run.
        ''' </summary>
        Property LogoEmpresa As Image
        Property LogoPrefeitura As Image
        Property ImagemPublicidadeBoleto As Image
        ''' <summary>
        ''' Raw layout bytes, assigned as read from the reader. Whether this is Nothing at the end
        ''' of a load also decides UtilizaLayoutDevExpressNfse.
        ''' </summary>
        Property RelatorioDevExpressArray As Byte()
        Property ReceitaBrutaPrefeitura As Double
        Property AnexoPrefeitura As String
        Property DataInicioAtividadesPrefeitura As Date
        Property ConsideraEnvioBoletoCadClientes As Boolean
        Property UsaNumeroReciboService As Boolean
        Property AlterarNomenclaturaParaNotaCobranca As Boolean
        Property ImprimirNumeroRpsRecibo As Boolean
        Property AssuntoEmailRecibo As String
        Property MensagemEmailRecibo As String
        ''' <summary>
        ''' Integer option code, defaulted to 2 both by the SELECT's ISNULL and by the fallback
        ''' passed in code. The codes are not interpreted anywhere in this class.
        ''' </summary>
        Property AcaoEnvioEmailEnderecoInvalido As Integer
        Property LayoutReciboLocacao As Integer
        Property SomenteEnviarLoteQuandoNaoHouverPendencias As Boolean
        Property VoltarNumeracaoLoteNaExclusao As Boolean
        Property InformaAliquotaISSEmValorPercentual As Boolean
        Property UtilizaLayoutBetha202 As Boolean
        Property NaoInformarIMNoCancelamento As Boolean
        Property NaoEnviarBoletoQuandoAgrupamentoFaturas As Boolean
        Property PrefeituraAcataEnderecoXml As Boolean
        Property DetalhaServicosAdicionais As Boolean
        Property UtilizaAliquotaQuatroCasas As Boolean
        Property EnviarAliquotaIssComoPadrao As Boolean
        Property EnviarAliquotaIssNoXml As Boolean
        Property UtilizaDataMovimentoParaEmissao As Boolean
        Property EnviarIdentificacaoRPSnoXML As Boolean
        Property UtilizaCampoTextoNotaFiscalServicosAdicionais As Boolean
        Property ChaveAutenticacao As String
        Property UtilizaCodigoUnidadeServicoPreCadastrada As Boolean
        Property AcaoEnvioEmailBoletoNaoGerado As Integer
        Property AcaoEnvioEmailPdfNfseNaoGerado As Integer
        Property AliquotaEtheriumtech As Integer
        Property InfiscEnviaTagCobranca As Boolean
        Property EnviarTagFatura As Boolean
        Property EnviaInscricaoEstadual As Boolean
        Property EnviarInscricaoMunicipal As Boolean
        ''' <summary>
        ''' Both enum properties are cast straight from the column value. When the column is null,
        ''' the SELECT supplies 1 for CampoIdentificadorSimplesNacional and 2 for RegApTribSN.
        ''' </summary>
        Property CampoIdentificadorSimplesNacional As Enumeradores.CampoIdentificadorSimples
        Property RegApTribSN As Enumeradores.RegApTribSN
        Property DescricaoReciboLocacao As String
        Property EnviaCSTConfigurada As Boolean
        Property ModeloDocumentoExportaIssNet As String
        Property TokenEmissaoNFSe As String
        ''' <summary>
        ''' Holds the text "True" or "False". The loader runs CBool on the column text and VB turns
        ''' that Boolean back into a string, so a null column, which ISNULL makes 0, ends up as
        ''' "False".
        ''' </summary>
        Property TributarNotaLocacaoMunicipioPrestador As String
        Property DetalharRetencaoISSTextoNota As Boolean
        Property EnviarAliquotaISSGeracaoLote As Boolean
        ''' <summary>
        ''' Filled with no ISNULL in the SELECT. The value and a default DateTime fallback go
        ''' through Funcoes.NZ before assignment.
        ''' </summary>
        Property DataAdesaoSimplesNacional As Date
        Property AliquotaSimplesNacional As Decimal
        Property EnviarValorLiquidoObservacaoNota As Boolean
        Property MonitoramentoPrestadoNoEnderecoPrestador As Boolean
        Property ExibirDuplicatasDiscriminacaoServicos As Boolean
        Property EnviarFormaPagamento As Boolean
        Property NaoUtilizarApiDeOlhoNoImposto As Boolean
        Property PrestadoraEnviaLoteContinuamente As Boolean
        Property SolicitarLiberacaoExclusaoLoteNaoProcessado As Boolean
        Property EnviarApenasServicosAdicionais As Boolean
        Property RelatorioGestaoRisco As Byte()
        Property ModeloRelatorio As Enumeradores.TipoRelatorio
        Property UtilizarDataEmissaoRpsAtual As Boolean
        Property ValidaCertificadoVencido As Boolean
        Property RegimeISSHomologado As Boolean
        Property SempreEnviarMensagemRetencaoISS As Boolean
        Property EnviarServicoDescricaoItemNota As Boolean
        Property SeparaServicosAgrupados As Boolean
        Property EnviarValorNotaTagFatura As Boolean
        Property ExibeInstrucaoNormativaRFBInss As Boolean
        Property SerieAutorizada As String
        Property FormaEnvioTagEmail As Enumeradores.FormaEnvioTagEmail
        Property ValidarArquivoXmlAntesTransmissao As Boolean
        Property EnviaValorAliquotaISSConformeTelaPrincipal As Boolean
        Property RelatorioCriticaOS As Byte()
        Property MarcarImpressoEmailsEnviados As Boolean
        Property EnviarDocumentoFormatoDigital As Boolean
        Property CnpjRemetenteDsf As String
        Property IntervaloDataInicialFinal As Integer
        Property ListaRpsGeradosMaisDeXDias As Integer
        Property VisualizarNfseUrlAutenticidade As Boolean
        Property TipoEnquadramento As String
        Property TipoRecolhimentoISS As String
        Property EnviarTextoDadosRPS As Boolean
        Property LogoDanfe As Image
        Property IdEntidade As String
        Property SempreEnviarValorIss As Boolean
        Property NaoUtilizaMensagemLivrePadrao As Boolean
        Property FormaEnvioNumeroEndereco As Enumeradores.FormaEnvioNumeroEndereco
        Property FormaEnvioRelatorioGR As Enumeradores.FormaEnvioRelatorioGR
        Property NomenclaturaDosArquivos As Enumeradores.NomenclaturaDosArquivos
        ''' <summary>
        ''' Filled by a separate lookup on the empresas table, not by the main SELECT, and only when
        ''' the load found a row with a positive company code.
        ''' </summary>
        Property UsaSerieEspecialNfLocacao As Boolean
        Property ExibirNfseComDuplicataLiquidada As Boolean
        Property SerieEspecialNfLocacao As String
        ''' <summary>
        ''' Like TributarNotaLocacaoMunicipioPrestador, these String properties receive CBool of the
        ''' column text. A bit column read as True is therefore stored as the string "True", and a
        ''' null becomes 0 through ISNULL and then "False".
        ''' </summary>
        Property DadosGeraisTomador As String
        Property DadosGeraisLocalPrestacao As String
        Property ListaOperacoes As String
        Property EnviarIE As Boolean
        ''' <summary>
        ''' Never read from the database. The loader sets it True exactly when
        ''' RelatorioDevExpressArray holds an array after the report block, so replacing that array
        ''' later leaves this flag unchanged.
        ''' </summary>
        Property UtilizaLayoutDevExpressNfse As Boolean
        Property UtilizaRpsPrefeituraParaCancelamento As Boolean

        ''' <summary>
        ''' Prestadora and Chave come from ParametrosNFSe. The identity fields that follow come from
        ''' the joined Empresas row.
        ''' </summary>
        Property Prestadora As String
        Property Chave As String
        Property Unidade As Integer
        ''' <summary>
        ''' Read from Empresas.CGC under the alias CNPJ. When ConciliaLote is True, its form after
        ''' Funcoes.LimpaCaracteres becomes the Unidade value of the NumeroLote lookup.
        ''' </summary>
        Property CNPJ As String
        Property Fantasia As String
        Property RazãoSocial As String
        Property Município As String
        Property UF As String
        ''' <summary>
        ''' Converted from the column text, and the SELECT has no ISNULL for this column. A null
        ''' therefore gives an empty string that cannot become an Integer, and the load jumps to its
        ''' Catch.
        ''' </summary>
        Property MaxQtdRpsLote As Integer
        Property Proxy As String
        Property Porta As String
        Property Dominio As String
        Property UsuarioProxy As String
        Property SenhaProxy As String
        ''' <summary>
        ''' Filled after the reader is closed, even when no row was found, from the Codigo column of
        ''' DadosEntidades through Funcoes.pesquisa.
        ''' </summary>
        Property NumeroLote As Integer
        ''' <summary>
        ''' The SELECT maps a null to 0 before the text-to-Integer conversion, so this conversion
        ''' does not meet an empty string.
        ''' </summary>
        Property QtdeConsultas As Integer
        Property TransparenciaDetalhada As Boolean

        ''' <summary>
        ''' Email options. The SELECT turns a null in any of these columns into 1, so an unset flag
        ''' loads as True and an unset code as 1, whatever fallback the code passes.
        ''' </summary>
        Property EmailProcesso As Integer
        Property EmailAcao As Integer
        Property EmailLayoutBoleto As Integer
        Property EmailListarEnviados As Boolean
        Property EmailListarCanceladas As Boolean
        Property EmailListarSomenteEntradaConfirmada As Boolean
        Property EmailPostoDadosGerais As Boolean
        Property EmailEnderecoNota As Boolean
        Property EmailCobrancaCliente As Boolean
        Property EmailEnviarXml As Boolean
        Property EmailEnviarReciboLocacao As Boolean
        Property EmailManterPdf As Boolean

        ''' <summary>
        ''' Same option set as the Email group under the WhatsApp prefix, without an Acao entry. The
        ''' SELECT gives the same ISNULL(...,1) defaults.
        ''' </summary>
        Property WhatsAppProcesso As Integer
        Property WhatsAppLayoutBoleto As Integer
        Property WhatsAppListarEnviados As Boolean
        Property WhatsAppListarCanceladas As Boolean
        Property WhatsAppListarSomenteEntradaConfirmada As Boolean
        Property WhatsAppPostoDadosGerais As Boolean
        Property WhatsAppEnderecoNota As Boolean
        Property WhatsAppCobrancaCliente As Boolean
        Property WhatsAppEnviarXml As Boolean
        Property WhatsAppEnviarReciboLocacao As Boolean
        Property WhatsAppManterPdf As Boolean

#End Region

#Region "  -  Métodos  -  "

        ''' <summary>
        ''' Builds a ConfiguracaoEmpresa for codEmpresa from one joined query plus later lookups,
        ''' and reads only the first returned row. If ParametrosNFSe has a row but Empresas has none
        ''' for that code, the INNER JOIN returns nothing. In that case, as with no match at all,
        ''' the column-backed properties keep their defaults and CodEmpresa stays 0. Exceptions
        ''' never reach the caller: they are shown in a message box and the object is returned as
        ''' filled so far.
        ''' </summary>
        Public Shared Function ListarDadosConfiguracao(codEmpresa As Integer) As ConfiguracaoEmpresa

            'Declaro o registro que será retornado
            Dim result As New ConfiguracaoEmpresa

            ' All steps share this one Try. A conversion failure in any assignment therefore also
            ' skips the remaining columns, NumeroLote and the lookups after it.
            Try
                'Abro conexão com o bando de dados
                Using conn As New SqlCommand("", strConn1)

                    'Monto o Sql utilizado para a consulta
                    conn.CommandText =
                            $"SELECT
	                                    E.Unidade,
	                                    E.CGC as CNPJ,
	                                    E.Fantasia, 
	                                    E.RazãoSocial, 
	                                    E.Município,
	                                    E.Uf,
	                                    P.CodEmpresa,
	                                    P.Prestadora,
	                                    P.Chave,
	                                    P.NaturezaOperacao,
	                                    P.RegimeTributacao,
	                                    P.TipoRps,
	                                    P.CodItemListaServico,
	                                    P.SerieRps,
	                                    P.Usuario,
	                                    P.Senha,
	                                    P.DataInicioAtividadesPrefeitura,
	                                    P.AnexoPrefeitura,
	                                    P.URLAutenticidade,
	                                    P.RelatorioDevExpressArray,
	                                    P.VersaoLayout,
	                                    P.CertificadoBase64,
	                                    P.SenhaCertificado,
	                                    P.ConciliaLote,
	                                    P.URLWebService,
	                                    P.MensagemEmail,
	                                    P.AssuntoEmail,
	                                    P.PastaXMLs,
	                                    P.DiretorioNotasPdf,
	                                    P.LogoPrefeitura,
	                                    P.LogoEmpresa, 
	                                    P.LogoDanfe,
	                                    P.ImagemPublicidadeBoleto,
	                                    P.AssuntoEmailRecibo, 
	                                    P.MensagemEmailRecibo,
	                                    P.EIssNfeChaveAutenticacao,
	                                    P.DataAdesaoSimplesNacional, 
	                                    P.RelatorioGestaoRisco,
	                                    P.RelatorioCriticaOS,
	                                    P.IdEntidade,
	                                    P.ListaOperacoes,
	                                    P.SempreEnviarValorIss,
	                                    P.NaoUtilizaMensagemLivrePadrao,
	                                    P.FormaEnvioNumeroEndereco,
	                                    P.FormaEnvioRelatorioGR,
	                                    P.NomenclaturaDosArquivos,
	                                    P.MaxQtdRpsLote, 
	                                    P.ArquivoCertificado,
	                                    P.Proxy, 
	                                    P.Porta, 
	                                    P.Dominio, 
	                                    P.UsuarioProxy, 
	                                    P.SenhaProxy,
	                                    ISNULL(P.QtdeConsultas,0) AS QtdeConsultas, 
	                                    ISNULL(P.TransparenciaDetalhada, 0) As TransparenciaDetalhada,
	                                    ISNULL(P.EnviarTextoDadosRPS, 1) AS EnviarTextoDadosRPS,
	                                    ISNULL(P.IncentivoCultural, 0) AS IncentivoCultural, 
	                                    ISNULL(P.UsaServidorEmail, 0) AS UsaServidorEmail,
	                                    ISNULL(P.EmailRPS, 0) AS EmailRPS,
	                                    ISNULL(P.AliquotaISSZerada, 0) AS AliquotaISSZerada, 
	                                    ISNULL(P.DadosGeraisTomador, 0) AS DadosGeraisTomador, 
	                                    ISNULL(P.DadosGeraisLocalPrestacao, 0) AS DadosGeraisLocalPrestacao, 
	                                    ISNULL(P.ExibeVencimentoNota, 0) AS ExibeVencimentoNota, 
	                                    ISNULL(P.SeparaServicosRps, 0) AS SeparaServicosRps, 
	                                    ISNULL(P.UsaCertificado, 0) AS UsaCertificado, 
	                                    ISNULL(P.AssinarXmlConsulta, 0) AS AssinarXmlConsulta, 
	                                    ISNULL(P.AssinarXmlCancelamento, 0) AS AssinarXmlCancelamento, 
	                                    ISNULL(P.UtilizarRotinaEmailService, 0) AS UtilizarRotinaEmailService,
	                                    ISNULL(P.ExibirValoresDiscriminacaoServicos, 0) AS ExibirValoresDiscriminacaoServicos,
	                                    ISNULL(P.ExibirNfseNavegador, 0) AS ExibirNfseNavegador,
	                                    ISNULL(P.EnviarSomenteLinkNfse, 0) AS EnviarSomenteLinkNfse,
	                                    ISNULL(P.PermiteBaseISSZerada, 0) AS PermiteBaseISSZerada,
	                                    ISNULL(P.NaoEnviarServicosZeradosXml, 0) AS NaoEnviarServicosZeradosXml,
	                                    ISNULL(P.NaoEnviarCopiaEmail, 0) AS NaoEnviarCopiaEmail,
	                                    ISNULL(P.UtilizaCertificadoDataValidade, 0) AS UtilizaCertificadoDataValidade,
	                                    ISNULL(P.UtilizaQuantidadeServicosAdicionaisCliente, 0) AS UtilizaQuantidadeServicosAdicionaisCliente,
	                                    ISNULL(P.QuebrarLinhasDiscriminacaoServicos, 0) AS QuebrarLinhasDiscriminacaoServicos,
	                                    ISNULL(P.UtilizarDevExpress, 0) AS UtilizarDevExpress,
	                                    ISNULL(P.UtilizaLayoutEspelhoPadraoDevExpress, 0 ) AS UtilizaLayoutEspelhoPadraoDevExpress,
	                                    ISNULL(P.Producao, 0) AS Producao,
	                                    ISNULL(P.NaoExibirMensagemEspelhoNfse, 0) AS NaoExibirMensagemEspelhoNfse,
	                                    ISNULL(P.UtilizaRegimePadraoAtendenet, 0) AS UtilizaRegimePadraoAtendenet,
	                                    ISNULL(P.NaoEnviarEmailEmissaoNota, 0) AS NaoEnviarEmailEmissaoNota,
	                                    ISNULL(P.ZerarBaseIss, 0) AS ZerarBaseIss,
	                                    ISNULL(P.FiltrarPorRpsEmail, 0) AS FiltrarPorRpsEmail,
	                                    ISNULL(P.ReceitaBrutaPrefeitura, 0) AS ReceitaBrutaPrefeitura,
	                                    ISNULL(P.UsaCodCompletoLc116, 0) AS UsaCodCompletoLc116, 
	                                    ISNULL(P.ExportaServicoPrestadoIssNet, 0) AS ExportaServicoPrestadoIssNet, 
	                                    ISNULL(P.ConsideraEnvioBoletoCadClientes, 0) AS ConsideraEnvioBoletoCadClientes,
	                                    ISNULL(P.UsaNumeroReciboService, 0) AS UsaNumeroReciboService, 
	                                    ISNULL(P.AlterarNomenclaturaParaNotaCobranca, 0) AS AlterarNomenclaturaParaNotaCobranca, 
	                                    ISNULL(P.ImprimirNumeroRpsRecibo, 0) AS ImprimirNumeroRpsRecibo, 
	                                    ISNULL(P.SomenteEnviarLoteQuandoNaoHouverPendencias, 0) AS SomenteEnviarLoteQuandoNaoHouverPendencias, /*AR242649*/
	                                    ISNULL(P.VoltarNumeracaoLoteNaExclusao, 0) AS VoltarNumeracaoLoteNaExclusao, /*AR242649*/
	                                    ISNULL(P.InformaAliquotaISSEmValorPercentual, 0) AS InformaAliquotaISSEmValorPercentual, /*AR243768*/
	                                    ISNULL(P.UtilizaLayoutBetha202, 0) AS UtilizaLayoutBetha202,
                                        ISNULL(P.NaoInformarIMNoCancelamento, 0) AS NaoInformarIMNoCancelamento,
	                                    ISNULL(P.NaoEnviarBoletoQuandoAgrupamentoFaturas, 0) AS NaoEnviarBoletoQuandoAgrupamentoFaturas, /*AR243150*/ 
	                                    ISNULL(P.PrefeituraAcataEnderecoXml, 0) AS PrefeituraAcataEnderecoXml, 
	                                    ISNULL(P.AcaoEnvioEmailEnderecoInvalido, 2) AS AcaoEnvioEmailEnderecoInvalido, /*AR 231589*/
	                                    ISNULL(P.LayoutReciboLocacao, 1) AS LayoutReciboLocacao,
	                                    ISNULL(P.DetalhaServicosAdicionais, 0) AS DetalhaServicosAdicionais, 
	                                    ISNULL(P.IssWebWsUtilizaAliquotaQuatroCasas, 0) As IssWebWsUtilizaAliquotaQuatroCasas,
	                                    ISNULL(P.EnviarAliquotaIssComoPadrao, 0) As EnviarAliquotaIssComoPadrao,
	                                    ISNULL(P.EnviarIE, 0) As EnviarIE,
	                                    ISNULL(P.UtilizaRpsPrefeituraParaCancelamento, 0) As UtilizaRpsPrefeituraParaCancelamento,
	                                    ISNULL(P.EnviarAliquotaIssNoXml, 0) As EnviarAliquotaIssNoXml,
	                                    ISNULL(P.UtilizaDataMovimentoParaEmissao, 0) AS UtilizaDataMovimentoParaEmissao,
	                                    ISNULL(P.EnviarIdentificacaoRPSnoXML, 0) AS EnviarIdentificacaoRPSnoXML,
	                                    ISNULL(P.UtilizaCampoTextoNotaFiscalServicosAdicionais, 0) AS UtilizaCampoTextoNotaFiscalServicosAdicionais,
	                                    ISNULL(P.AcaoEnvioEmailBoletoNaoGerado, 2) AS AcaoEnvioEmailBoletoNaoGerado,
	                                    ISNULL(P.AcaoEnvioEmailPdfNfseNaoGerado, 1) AS AcaoEnvioEmailPdfNfseNaoGerado,
	                                    ISNULL(P.EmailProcesso, 1) AS EmailProcesso,
	                                    ISNULL(P.EmailAcao, 1) AS EmailAcao,
	                                    ISNULL(P.EmailLayoutBoleto, 1) AS EmailLayoutBoleto,
	                                    ISNULL(P.EmailListarEnviados, 1) AS EmailListarEnviados,
	                                    ISNULL(P.EmailListarCanceladas, 1) AS EmailListarCanceladas,
	                                    ISNULL(P.EmailListarSomenteEntradaConfirmada, 1) AS EmailListarSomenteEntradaConfirmada,
	                                    ISNULL(P.EmailPostoDadosGerais, 1) AS EmailPostoDadosGerais,
	                                    ISNULL(P.EmailEnderecoNota, 1) AS EmailEnderecoNota,
	                                    ISNULL(P.EmailCobrancaCliente, 1) AS EmailCobrancaCliente,
	                                    ISNULL(P.EmailEnviarXml, 1) AS EmailEnviarXml,
	                                    ISNULL(P.EmailEnviarReciboLocacao, 1) AS EmailEnviarReciboLocacao,
	                                    ISNULL(P.EmailManterPdf, 1) AS EmailManterPdf,
	                                    ISNULL(P.WhatsAppProcesso, 1) AS WhatsAppProcesso,
                                        ISNULL(P.WhatsAppLayoutBoleto, 1) AS WhatsAppLayoutBoleto,
                                        ISNULL(P.WhatsAppListarEnviados, 1) AS WhatsAppListarEnviados,
                                        ISNULL(P.WhatsAppListarCanceladas, 1) AS WhatsAppListarCanceladas,
                                        ISNULL(P.WhatsAppListarSomenteEntradaConfirmada, 1) AS WhatsAppListarSomenteEntradaConfirmada,
                                        ISNULL(P.WhatsAppPostoDadosGerais, 1) AS WhatsAppPostoDadosGerais,
                                        ISNULL(P.WhatsAppEnderecoNota, 1) AS WhatsAppEnderecoNota,
                                        ISNULL(P.WhatsAppCobrancaCliente, 1) AS WhatsAppCobrancaCliente,
                                        ISNULL(P.WhatsAppEnviarXml, 1) AS WhatsAppEnviarXml,
                                        ISNULL(P.WhatsAppEnviarReciboLocacao, 1) AS WhatsAppEnviarReciboLocacao,
                                        ISNULL(P.WhatsAppManterPdf, 1) AS WhatsAppManterPdf,
	                                    ISNULL(P.AliquotaEtheriumtech, 4) AS AliquotaEtheriumtech,
	                                    ISNULL(P.InfiscEnviaTagCobranca, 0) AS InfiscEnviaTagCobranca,
	                                    ISNULL(P.EnviaInscricaoEstadual, 0) AS EnviarInscricaoEstadual,
	                                    ISNULL(P.EnviarInscricaoMunicipal, 1) AS EnviarInscricaoMunicipal,
	                                    ISNULL(P.UtilizaCodigoUnidadeServicoPreCadastrada, 0) AS UtilizaCodigoUnidadeServicoPreCadastrada,
	                                    ISNULL(P.EnviarTagFatura, 1) AS EnviarTagFatura, 
	                                    ISNULL(P.CampoIdentificadorSimplesNacional, 1) AS CampoIdentificadorSimplesNacional, 
	                                    ISNULL(P.RegApTribSN, 2) AS RegApTribSN, 
	                                    ISNULL(P.EnviaInscricaoEstadual, 1) AS EnviaInscricaoEstadual,
	                                    ISNULL(P.DescricaoReciboLocacao, '') AS DescricaoReciboLocacao,
	                                    ISNULL(P.ModeloDocumentoExportaIssNet, '') AS ModeloDocumentoExportaIssNet,
	                                    ISNULL(P.EnviaCSTConfigurada, 0) AS EnviaCSTConfigurada, 
	                                    ISNULL(P.D2tiTokenEmissaoNFSe, '') AS D2tiTokenEmissaoNFSe, 
	                                    ISNULL(P.TributarNotaLocacaoMunicipioPrestador, 0) AS TributarNotaLocacaoMunicipioPrestador,
	                                    ISNULL(P.DetalharRetencaoISSTextoNota, 0) AS DetalharRetencaoISSTextoNota,
	                                    ISNULL(P.EnviarAliquotaISSGeracaoLote, 0) AS EnviarAliquotaISSGeracaoLote, 
	                                    ISNULL(P.AliquotaSimplesNacional, 0) AS AliquotaSimplesNacional, 
	                                    ISNULL(P.EnviarValorLiquidoObservacaoNota, 0)  AS EnviarValorLiquidoObservacaoNota,
	                                    ISNULL(P.MonitoramentoPrestadoNoEnderecoPrestador, 0) AS MonitoramentoPrestadoNoEnderecoPrestador,
	                                    ISNULL(P.EnviarFormaPagamento, 0) AS EnviarFormaPagamento, 
	                                    ISNULL(P.ApiDeOlhoNoImposto, 0) AS ApiDeOlhoNoImposto, 
	                                    ISNULL(P.PrestadoraEnviaLoteContinuamente, 0) AS PrestadoraEnviaLoteContinuamente,
	                                    ISNULL(P.ExibirDuplicatasDiscriminacaoServicos, 0) AS ExibirDuplicatasDiscriminacaoServicos,
	                                    ISNULL(P.SolicitarLiberacaoExclusaoLoteNaoProcessado, 0) AS SolicitarLiberacaoExclusaoLoteNaoProcessado,
	                                    ISNULL(P.EnviarApenasServicosAdicionais, 0) AS EnviarApenasServicosAdicionais,
	                                    ISNULL(P.UtilizarDataEmissaoRpsAtual, 0) AS UtilizarDataEmissaoRpsAtual,
	                                    ISNULL(P.ValidaCertificadoVencido, 0) AS ValidaCertificadoVencido,
	                                    ISNULL(P.RegimeISSHomologado, 0) AS RegimeISSHomologado,
	                                    ISNULL(P.EnviaValorAliquotaISSConformeTelaPrincipal, 0) AS EnviaValorAliquotaISSConformeTelaPrincipal,
	                                    ISNULL(P.SempreEnviarMensagemRetencaoISS, 0) AS SempreEnviarMensagemRetencaoISS,
	                                    ISNULL(P.EnviarServicoDescricaoItemNota, 0) AS EnviarServicoDescricaoItemNota,
	                                    ISNULL(P.SeparaServicosAgrupados, 0) AS SeparaServicosAgrupados,
	                                    ISNULL(P.ExibeInstrucaoNormativaRFBInss, 0) AS ExibeInstrucaoNormativaRFBInss,        
	                                    ISNULL(P.EnviarValorNotaTagFatura, 0) AS EnviarValorNotaTagFatura,
	                                    ISNULL(P.SerieAutorizada, '') AS SerieAutorizada,
	                                    ISNULL(P.FormaEnvioTagEmail, 1) AS FormaEnvioTagEmail,
	                                    ISNULL(P.ValidarArquivoXmlAntesTransmissao, 0) AS ValidarArquivoXmlAntesTransmissao,
	                                    ISNULL(P.ExibirNfseComDuplicataLiquidada, 0) AS ExibirNfseComDuplicataLiquidada,
	                                    ISNULL(P.MarcarImpressoEmailsEnviados, 0) AS MarcarImpressoEmailsEnviados,
	                                    ISNULL(P.EnviarDocumentoFormatoDigital, 0) AS EnviarDocumentoFormatoDigital,
	                                    ISNULL(P.CnpjRemetenteDsf, '') AS CnpjRemetenteDsf,
	                                    ISNULL(P.ListaRpsGeradosMaisDeXDias, 0) AS ListaRpsGeradosMaisDeXDias,
	                                    ISNULL(P.IntervaloDataInicialFinal, 0) AS IntervaloDataInicialFinal,
	                                    ISNULL(P.VisualizarNfseUrlAutenticidade, 0) AS VisualizarNfseUrlAutenticidade,
	                                    ISNULL(P.TipoEnquadramento, '') AS TipoEnquadramento,
	                                    ISNULL(P.TipoRecolhimentoISS, '') AS TipoRecolhimentoISS
                                    FROM ParametrosNFSe As P WITH (NOLOCK)
                                    INNER JOIN Empresas As E On P.CodEmpresa = E.CodEmpresa								 
                                    WHERE P.CodEmpresa = @codEmpresa"

                    ' The company code is sent as an Int parameter instead of being spliced into
                    ' the SQL text. The SELECT reads ParametrosNFSe WITH (NOLOCK), so it takes no
                    ' shared locks and can see uncommitted changes. Its ISNULL wrappers give
                    ' per-column defaults, for example 1 for EnviarTextoDadosRPS, 2 for
                    ' AcaoEnvioEmailEnderecoInvalido and '' for SerieAutorizada, so those columns
                    ' never reach the code as DBNull.
                    conn.Parameters.Add("@codEmpresa", SqlDbType.Int).Value = codEmpresa

                    'Executo a consulta
                    Using dr As SqlDataReader = conn.ExecuteReader
                        'Verifica se a consulta possui registros
                        If dr.HasRows Then

                            'Leio o registro retornado
                            dr.Read()

                            'Icremento o result com os dados retornados
                            result.CodEmpresa = codEmpresa

                            ' Each image column is converted only when the Funcoes.NZ call with
                            ' Nothing as fallback yields something. Otherwise LogoEmpresa,
                            ' LogoPrefeitura, ImagemPublicidadeBoleto and LogoDanfe stay Nothing.
                            If Funcoes.NZ(dr("LogoEmpresa"), Nothing) IsNot Nothing Then
                                result.LogoEmpresa = Funcoes.ConverteArrayParaImage(dr("LogoEmpresa"))
                            End If

                            If Funcoes.NZ(dr("LogoPrefeitura"), Nothing) IsNot Nothing Then
                                result.LogoPrefeitura = Funcoes.ConverteArrayParaImage(dr("LogoPrefeitura"))
                            End If

                            If Funcoes.NZ(dr("ImagemPublicidadeBoleto"), Nothing) IsNot Nothing Then
                                result.ImagemPublicidadeBoleto = Funcoes.ConverteArrayParaImage(dr("ImagemPublicidadeBoleto"))
                            End If

                            If Funcoes.NZ(dr("LogoDanfe"), Nothing) IsNot Nothing Then
                                result.LogoDanfe = Funcoes.ConverteArrayParaImage(dr("LogoDanfe"))
                            End If


                            ' Many of the following assignments call ToString and rely on VB's
                            ' implicit conversion to the property's type. A bit read as True
                            ' becomes "True" and then True again. An empty string from a null
                            ' column cannot become a Boolean or an Integer and raises an exception
                            ' that lands in the Catch.
                            result.Prestadora = dr("Prestadora").ToString
                            result.Chave = dr("Chave").ToString
                            ' Unidade arrives as text and is converted to Integer, so a stored 12
                            ' becomes "12" and then 12.
                            result.Unidade = dr("Unidade").ToString
                            result.CNPJ = dr("CNPJ").ToString
                            result.Fantasia = dr("Fantasia").ToString
                            result.RazãoSocial = dr("RazãoSocial").ToString
                            result.Município = dr("Município").ToString
                            result.UF = dr("UF").ToString
                            result.MaxQtdRpsLote = dr("MaxQtdRpsLote").ToString
                            result.QtdeConsultas = dr("QtdeConsultas").ToString
                            result.Proxy = dr("Proxy").ToString
                            result.Porta = dr("Porta").ToString
                            result.Dominio = dr("Dominio").ToString
                            result.UsuarioProxy = dr("UsuarioProxy").ToString
                            result.SenhaProxy = dr("SenhaProxy").ToString
                            result.NaturezaOperacao = dr("NaturezaOperacao").ToString
                            result.RegimeTributacao = dr("RegimeTributacao").ToString
                            result.Prestadora = dr("Prestadora").ToString
                            result.TipoRps = dr("TipoRps").ToString
                            ' The property name differs from the column: CodItemListaServico feeds
                            ' ItemListaServico, which is later embedded in the
                            ' CodigoTributacaoMunicipio lookup. That lookup must therefore stay
                            ' after this block.
                            result.ItemListaServico = dr("CodItemListaServico").ToString
                            result.SerieRps = dr("SerieRps").ToString
                            result.Usuario = Funcoes.NZ(dr("Usuario"), String.Empty).ToString
                            result.Senha = Funcoes.NZ(dr("Senha"), String.Empty).ToString
                            ' The column IncentivoCultural feeds IncentivoCulturalFiscal, and the
                            ' SELECT makes a null 0, which gives False.
                            result.IncentivoCulturalFiscal = dr("IncentivoCultural").ToString
                            result.TransparenciaDetalhada = dr("TransparenciaDetalhada").ToString ' AR239193
                            ' The SELECT already turns a null into 0. The "False" fallback given
                            ' to Funcoes.NZ converts to False if it is ever returned.
                            result.UsaServidorEmail = Funcoes.NZ(dr("UsaServidorEmail"), "False").ToString
                            result.EmailRps = dr("EmailRPS").ToString
                            result.AliquotaISSZerada = dr("AliquotaISSZerada").ToString
                            ' CBool on the text gives a Boolean, which VB stores in the String
                            ' property as "True" or "False".
                            result.DadosGeraisTomador = CBool(dr("DadosGeraisTomador").ToString)
                            result.DadosGeraisLocalPrestacao = CBool(dr("DadosGeraisLocalPrestacao").ToString)
                            result.ExibeVencimentoNota = dr("ExibeVencimentoNota").ToString
                            ' The column SeparaServicosRps feeds SeparaServicos.
                            result.SeparaServicos = dr("SeparaServicosRps").ToString
                            result.UsaCertificado = dr("UsaCertificado").ToString
                            result.AssinarXmlConsulta = dr("AssinarXmlConsulta").ToString
                            result.AssinarXmlCancelamento = dr("AssinarXmlCancelamento").ToString
                            result.UtilizaRegimePadraoAtendenet = dr("UtilizaRegimePadraoAtendenet").ToString
                            result.UtilizarDevExpress = dr("UtilizarDevExpress").ToString ' AR255114
                            result.UtilizaLayoutEspelhoPadraoDevExpress = dr("UtilizaLayoutEspelhoPadraoDevExpress").ToString
                            result.UtilizarRotinaEmailService = dr("UtilizarRotinaEmailService").ToString
                            result.ExibirNfseNavegador = dr("ExibirNfseNavegador").ToString
                            result.EnviarSomenteLinkNfse = dr("EnviarSomenteLinkNfse").ToString 'ar236383 - 16-09-2024
                            result.UtilizaCertificadoDataValidade = dr("UtilizaCertificadoDataValidade").ToString
                            result.ExibirValoresDiscriminacaoServicos = dr("ExibirValoresDiscriminacaoServicos").ToString
                            result.PermiteBaseISSZerada = dr("PermiteBaseISSZerada").ToString 'AR242373
                            ' The column Producao feeds AmbienteProducao, with a null mapped to 0
                            ' and so to False.
                            result.AmbienteProducao = dr("Producao").ToString
                            result.ConciliaLote = dr("ConciliaLote").ToString 'ar206251
                            result.QuebrarLinhasDiscriminacaoServicos = dr("QuebrarLinhasDiscriminacaoServicos").ToString
                            result.FiltrarPorRpsEmail = dr("FiltrarPorRpsEmail").ToString
                            result.NaoExibirMensagemEspelhoNfse = dr("NaoExibirMensagemEspelhoNfse").ToString
                            result.NaoEnviarServicosZeradosXml = dr("NaoEnviarServicosZeradosXml").ToString
                            result.NaoEnviarEmailEmissaoNota = dr("NaoEnviarEmailEmissaoNota").ToString 'AR239142
                            result.NaoEnviarCopiaEmail = dr("NaoEnviarCopiaEmail").ToString 'AR239142
                            result.ZerarBaseIss = dr("ZerarBaseIss").ToString 'AR240203
                            result.UtilizaQuantidadeServicosAdicionaisCliente = dr("UtilizaQuantidadeServicosAdicionaisCliente").ToString 'AR239142
                            ' A new DateTime is passed as the fallback. If Funcoes.NZ returns it,
                            ' Convert.ToDateTime yields the default DateTime value, because this
                            ' column has no ISNULL.
                            result.DataInicioAtividadesPrefeitura = Convert.ToDateTime(Funcoes.NZ(dr("DataInicioAtividadesPrefeitura"), New DateTime))
                            result.AnexoPrefeitura = Funcoes.NZ(dr("AnexoPrefeitura"), String.Empty).ToString
                            ' InvariantCulture makes a text value such as "1234.5" read as 1234.5
                            ' whatever the machine's decimal separator is. A numeric column
                            ' converts directly.
                            result.ReceitaBrutaPrefeitura = Convert.ToDouble(Funcoes.NZ(dr("ReceitaBrutaPrefeitura"), 0), Globalization.CultureInfo.InvariantCulture)
                            result.UrlAutenticidade = Funcoes.NZ(dr("URLAutenticidade"), String.Empty).ToString
                            result.UrlWebService = Funcoes.NZ(dr("URLWebService"), String.Empty).ToString
                            result.CertificadoBase64 = Funcoes.NZ(dr("CertificadoBase64"), String.Empty).ToString
                            result.SenhaCertificado = Funcoes.NZ(dr("SenhaCertificado"), String.Empty).ToString
                            result.MensagemEmail = Funcoes.NZ(dr("MensagemEmail"), String.Empty).ToString
                            result.AssuntoEmail = Funcoes.NZ(dr("AssuntoEmail"), String.Empty).ToString
                            result.PastaXMLs = Funcoes.NZ(dr("PastaXMLs"), String.Empty).ToString
                            result.DiretorioNotasPdf = Funcoes.NZ(dr("DiretorioNotasPdf"), String.Empty).ToString
                            result.VersaoLayout = Funcoes.NZ(dr("VersaoLayout"), String.Empty).ToString
                            result.UsaCodCompletoLc116 = dr("UsaCodCompletoLc116").ToString
                            result.ExportaServicoPrestadoIssNet = dr("ExportaServicoPrestadoIssNet").ToString
                            result.ConsideraEnvioBoletoCadClientes = dr("ConsideraEnvioBoletoCadClientes").ToString 'AR240011
                            result.UsaNumeroReciboService = dr("UsaNumeroReciboService").ToString
                            result.AlterarNomenclaturaParaNotaCobranca = dr("AlterarNomenclaturaParaNotaCobranca").ToString
                            result.ImprimirNumeroRpsRecibo = dr("ImprimirNumeroRpsRecibo").ToString
                            result.AssuntoEmailRecibo = Funcoes.NZ(dr("AssuntoEmailRecibo"), String.Empty).ToString
                            result.MensagemEmailRecibo = Funcoes.NZ(dr("MensagemEmailRecibo"), String.Empty).ToString
                            ' Here and below, the value from Funcoes.NZ is assigned without
                            ' ToString, so the boxed column value converts straight to Boolean.
                            ' The SELECT has already replaced a null with 0.
                            result.PrefeituraAcataEnderecoXml = Funcoes.NZ(dr("PrefeituraAcataEnderecoXml"), False)
                            result.SomenteEnviarLoteQuandoNaoHouverPendencias = Funcoes.NZ(dr("SomenteEnviarLoteQuandoNaoHouverPendencias"), 0) 'AR242649
                            result.VoltarNumeracaoLoteNaExclusao = Funcoes.NZ(dr("VoltarNumeracaoLoteNaExclusao"), 0) 'AR242649
                            result.InformaAliquotaISSEmValorPercentual = Funcoes.NZ(dr("InformaAliquotaISSEmValorPercentual"), 0) 'AR243768
                            result.UtilizaLayoutBetha202 = Funcoes.NZ(dr("UtilizaLayoutBetha202"), 0)
                            result.NaoInformarIMNoCancelamento = Funcoes.NZ(dr("NaoInformarIMNoCancelamento"), 0)
                            result.NaoEnviarBoletoQuandoAgrupamentoFaturas = dr("NaoEnviarBoletoQuandoAgrupamentoFaturas").ToString 'AR243150
                            result.DetalhaServicosAdicionais = dr("DetalhaServicosAdicionais").ToString
                            ' The column IssWebWsUtilizaAliquotaQuatroCasas feeds
                            ' UtilizaAliquotaQuatroCasas, and the SELECT makes a null 0.
                            result.UtilizaAliquotaQuatroCasas = dr("IssWebWsUtilizaAliquotaQuatroCasas").ToString
                            result.EnviarAliquotaIssComoPadrao = dr("EnviarAliquotaIssComoPadrao").ToString
                            result.EnviarIE = dr("EnviarIE").ToString
                            result.UtilizaRpsPrefeituraParaCancelamento = dr("UtilizaRpsPrefeituraParaCancelamento").ToString
                            result.EnviarAliquotaIssNoXml = dr("EnviarAliquotaIssNoXml").ToString
                            result.UtilizaDataMovimentoParaEmissao = dr("UtilizaDataMovimentoParaEmissao").ToString
                            result.EnviarIdentificacaoRPSnoXML = dr("EnviarIdentificacaoRPSnoXML").ToString
                            result.UtilizaCampoTextoNotaFiscalServicosAdicionais = dr("UtilizaCampoTextoNotaFiscalServicosAdicionais").ToString
                            ' ChaveAutenticacao reads the column EIssNfeChaveAutenticacao, which
                            ' has no ISNULL in the SELECT. String.Empty is handed to Funcoes.NZ as
                            ' the fallback.
                            result.ChaveAutenticacao = Funcoes.NZ(dr("EIssNfeChaveAutenticacao"), String.Empty)
                            result.UtilizaCodigoUnidadeServicoPreCadastrada = dr("UtilizaCodigoUnidadeServicoPreCadastrada").ToString
                            result.InfiscEnviaTagCobranca = dr("InfiscEnviaTagCobranca").ToString
                            ' The SELECT returns the EnviaInscricaoEstadual column under two
                            ' aliases. This line reads the alias with the same name, whose null
                            ' default is 1.
                            result.EnviaInscricaoEstadual = dr("EnviaInscricaoEstadual").ToString
                            result.EnviarInscricaoMunicipal = dr("EnviarInscricaoMunicipal").ToString
                            result.UtilizaCodigoUnidadeServicoPreCadastrada = dr("UtilizaCodigoUnidadeServicoPreCadastrada").ToString
                            result.EnviarTagFatura = dr("EnviarTagFatura").ToString
                            ' CType converts the boxed column value to the enum's underlying type.
                            ' ISNULL supplies 1 for this column and 2 for RegApTribSN when they
                            ' are null.
                            result.CampoIdentificadorSimplesNacional = CType(dr("CampoIdentificadorSimplesNacional"), Enumeradores.CampoIdentificadorSimples)
                            result.RegApTribSN = CType(dr("RegApTribSN"), Enumeradores.RegApTribSN)
                            result.DescricaoReciboLocacao = Funcoes.NZ(dr("DescricaoReciboLocacao"), String.Empty).ToString
                            result.ModeloDocumentoExportaIssNet = dr("ModeloDocumentoExportaIssNet").ToString
                            result.EnviaCSTConfigurada = dr("EnviaCSTConfigurada").ToString
                            ' Reads the column D2tiTokenEmissaoNFSe, which the SELECT already
                            ' turns into '' when null.
                            result.TokenEmissaoNFSe = Funcoes.NZ(dr("D2tiTokenEmissaoNFSe"), String.Empty).ToString
                            ' ToString runs before Funcoes.NZ, so the value is text. CBool accepts
                            ' "True", "False" or a numeric string such as "1", and the String
                            ' property then stores the result as "True" or "False".
                            result.TributarNotaLocacaoMunicipioPrestador = CBool(Funcoes.NZ(dr("TributarNotaLocacaoMunicipioPrestador").ToString, ""))
                            ' Uses the same text-first pattern, but the properties here are
                            ' Boolean, so "1" and "True" both load as True.
                            result.DetalharRetencaoISSTextoNota = Funcoes.NZ(dr("DetalharRetencaoISSTextoNota").ToString, "")
                            result.EnviarAliquotaISSGeracaoLote = Funcoes.NZ(dr("EnviarAliquotaISSGeracaoLote").ToString, "")
                            result.DataAdesaoSimplesNacional = Funcoes.NZ(dr("DataAdesaoSimplesNacional"), New DateTime)
                            ' Decimal rate that the SELECT sets to 0 when null, so an unset rate
                            ' loads as 0.
                            result.AliquotaSimplesNacional = Funcoes.NZ(dr("AliquotaSimplesNacional"), 0)
                            result.EnviarValorLiquidoObservacaoNota = Funcoes.NZ(dr("EnviarValorLiquidoObservacaoNota"), 0)
                            result.MonitoramentoPrestadoNoEnderecoPrestador = Funcoes.NZ(dr("MonitoramentoPrestadoNoEnderecoPrestador"), 0)
                            result.ExibirDuplicatasDiscriminacaoServicos = Funcoes.NZ(dr("ExibirDuplicatasDiscriminacaoServicos"), 0)
                            result.EnviarFormaPagamento = Funcoes.NZ(dr("EnviarFormaPagamento"), 0)
                            ' The column ApiDeOlhoNoImposto is copied as read into
                            ' NaoUtilizarApiDeOlhoNoImposto with no negation, so a stored True
                            ' gives True.
                            result.NaoUtilizarApiDeOlhoNoImposto = Funcoes.NZ(dr("ApiDeOlhoNoImposto"), 0)
                            result.PrestadoraEnviaLoteContinuamente = Funcoes.NZ(dr("PrestadoraEnviaLoteContinuamente"), 0)
                            result.SolicitarLiberacaoExclusaoLoteNaoProcessado = Funcoes.NZ(dr("SolicitarLiberacaoExclusaoLoteNaoProcessado"), 0)
                            result.EnviarApenasServicosAdicionais = Funcoes.NZ(dr("EnviarApenasServicosAdicionais"), 0)
                            result.UtilizarDataEmissaoRpsAtual = Funcoes.NZ(dr("UtilizarDataEmissaoRpsAtual"), 0)
                            result.ValidaCertificadoVencido = Funcoes.NZ(dr("ValidaCertificadoVencido"), 0)
                            result.RegimeISSHomologado = Funcoes.NZ(dr("RegimeISSHomologado"), 0)
                            result.EnviaValorAliquotaISSConformeTelaPrincipal = Funcoes.NZ(dr("EnviaValorAliquotaISSConformeTelaPrincipal"), 0)
                            result.SempreEnviarMensagemRetencaoISS = Funcoes.NZ(dr("SempreEnviarMensagemRetencaoISS"), 0)
                            result.EnviarServicoDescricaoItemNota = Funcoes.NZ(dr("EnviarServicoDescricaoItemNota"), 0)
                            result.SeparaServicosAgrupados = Funcoes.NZ(dr("SeparaServicosAgrupados"), 0)
                            result.ExibeInstrucaoNormativaRFBInss = Funcoes.NZ(dr("ExibeInstrucaoNormativaRFBInss"), 0)
                            result.EnviarValorNotaTagFatura = Funcoes.NZ(dr("EnviarValorNotaTagFatura"), 0)
                            result.ExibeInstrucaoNormativaRFBInss = Funcoes.NZ(dr("ExibeInstrucaoNormativaRFBInss"), 0)
                            result.SerieAutorizada = dr("SerieAutorizada").ToString
                            ' FormaEnvioTagEmail and ExibirNfseComDuplicataLiquidada take the raw
                            ' column value through implicit conversion to the enum and to Boolean.
                            ' Their ISNULL defaults are 1 and 0.
                            result.FormaEnvioTagEmail = dr("FormaEnvioTagEmail")
                            result.ExibirNfseComDuplicataLiquidada = dr("ExibirNfseComDuplicataLiquidada")
                            result.CnpjRemetenteDsf = dr("CnpjRemetenteDsf").ToString
                            ' Integers parsed from text. Both columns have ISNULL(...,0), so an
                            ' unset interval or day count loads as 0.
                            result.IntervaloDataInicialFinal = dr("IntervaloDataInicialFinal").ToString
                            result.ListaRpsGeradosMaisDeXDias = dr("ListaRpsGeradosMaisDeXDias").ToString
                            ' The fallbacks here and for LayoutReciboLocacao and the two Acao
                            ' options match the SELECT's ISNULL defaults of 2, 1, 2 and 1. The
                            ' query and the code therefore agree on what an unset option becomes.
                            result.AcaoEnvioEmailEnderecoInvalido = Funcoes.NZ(dr("AcaoEnvioEmailEnderecoInvalido"), 2)
                            ' Read as text first. The SELECT maps a null to 1, so an unset value
                            ' loads as True.
                            result.EnviarTextoDadosRPS = Funcoes.NZ(dr("EnviarTextoDadosRPS").ToString, "")
                            result.LayoutReciboLocacao = Funcoes.NZ(dr("LayoutReciboLocacao"), 1)
                            result.AcaoEnvioEmailBoletoNaoGerado = Funcoes.NZ(dr("AcaoEnvioEmailBoletoNaoGerado"), 2)
                            result.AcaoEnvioEmailPdfNfseNaoGerado = Funcoes.NZ(dr("AcaoEnvioEmailPdfNfseNaoGerado"), 1)

                            ' In this group the fallbacks passed in code are sometimes 0, while
                            ' the SELECT's default is 1. Because ISNULL acts first, an unset
                            ' EmailListarEnviados, for example, loads as True.
                            result.EmailProcesso = Funcoes.NZ(dr("EmailProcesso"), 1)
                            result.EmailAcao = Funcoes.NZ(dr("EmailAcao"), 1)
                            result.EmailLayoutBoleto = Funcoes.NZ(dr("EmailLayoutBoleto"), 1)
                            result.EmailListarEnviados = Funcoes.NZ(dr("EmailListarEnviados"), 0)
                            result.EmailListarCanceladas = Funcoes.NZ(dr("EmailListarCanceladas"), 0)
                            result.EmailListarSomenteEntradaConfirmada = Funcoes.NZ(dr("EmailListarSomenteEntradaConfirmada"), 0)
                            result.EmailPostoDadosGerais = Funcoes.NZ(dr("EmailPostoDadosGerais"), 1)
                            result.EmailEnderecoNota = Funcoes.NZ(dr("EmailEnderecoNota"), 0)
                            result.EmailCobrancaCliente = Funcoes.NZ(dr("EmailCobrancaCliente"), 0)
                            result.EmailEnviarXml = Funcoes.NZ(dr("EmailEnviarXml"), 0)
                            result.EmailEnviarReciboLocacao = Funcoes.NZ(dr("EmailEnviarReciboLocacao"), 0)
                            result.EmailManterPdf = Funcoes.NZ(dr("EmailManterPdf"), 0)

                            ' Same pattern as the Email group: the SELECT's default of 1 decides
                            ' the unset values.
                            result.WhatsAppProcesso = Funcoes.NZ(dr("WhatsAppProcesso"), 1)
                            result.WhatsAppLayoutBoleto = Funcoes.NZ(dr("WhatsAppLayoutBoleto"), 1)
                            result.WhatsAppListarEnviados = Funcoes.NZ(dr("WhatsAppListarEnviados"), 0)
                            result.WhatsAppListarCanceladas = Funcoes.NZ(dr("WhatsAppListarCanceladas"), 0)
                            result.WhatsAppListarSomenteEntradaConfirmada = Funcoes.NZ(dr("WhatsAppListarSomenteEntradaConfirmada"), 0)
                            result.WhatsAppPostoDadosGerais = Funcoes.NZ(dr("WhatsAppPostoDadosGerais"), 1)
                            result.WhatsAppEnderecoNota = Funcoes.NZ(dr("WhatsAppEnderecoNota"), 0)
                            result.WhatsAppCobrancaCliente = Funcoes.NZ(dr("WhatsAppCobrancaCliente"), 0)
                            result.WhatsAppEnviarXml = Funcoes.NZ(dr("WhatsAppEnviarXml"), 0)
                            result.WhatsAppEnviarReciboLocacao = Funcoes.NZ(dr("WhatsAppEnviarReciboLocacao"), 0)
                            result.WhatsAppManterPdf = Funcoes.NZ(dr("WhatsAppManterPdf"), 0)
                            ' Integer option whose unset value is 4 in both the SELECT and the
                            ' fallback.
                            result.AliquotaEtheriumtech = Funcoes.NZ(dr("AliquotaEtheriumtech"), 4)

                            ' Each report layout stays Nothing unless its column passes the
                            ' Funcoes.NZ guard. When it passes, the reader's value is assigned to
                            ' the Byte() property as is.
                            If Funcoes.NZ(dr("RelatorioDevExpressArray"), Nothing) IsNot Nothing Then
                                result.RelatorioDevExpressArray = dr("RelatorioDevExpressArray")
                            End If

                            If Funcoes.NZ(dr("RelatorioGestaoRisco"), Nothing) IsNot Nothing Then
                                result.RelatorioGestaoRisco = dr("RelatorioGestaoRisco")
                            End If

                            If Funcoes.NZ(dr("RelatorioCriticaOS"), Nothing) IsNot Nothing Then
                                result.RelatorioCriticaOS = dr("RelatorioCriticaOS")
                            End If

                            ' Derived only after the report bytes are settled, so it must stay
                            ' below that block. A company with no stored layout bytes gets False.
                            result.UtilizaLayoutDevExpressNfse = If(result.RelatorioDevExpressArray Is Nothing, False, True)

                            result.ValidarArquivoXmlAntesTransmissao = Funcoes.NZ(dr("ValidarArquivoXmlAntesTransmissao"), 0)

                            result.MarcarImpressoEmailsEnviados = Funcoes.NZ(dr("MarcarImpressoEmailsEnviados"), 0)
                            result.EnviarDocumentoFormatoDigital = Funcoes.NZ(dr("EnviarDocumentoFormatoDigital"), 0) 'ar228048
                            result.VisualizarNfseUrlAutenticidade = Funcoes.NZ(dr("VisualizarNfseUrlAutenticidade"), 0) 'ar230635

                            ' The SELECT already turns nulls in these two string columns into '',
                            ' and "" is passed as the fallback as well.
                            result.TipoEnquadramento = Funcoes.NZ(dr("TipoEnquadramento"), "") 'ar232412
                            result.TipoRecolhimentoISS = Funcoes.NZ(dr("TipoRecolhimentoISS"), "") 'ar232412
                            ' IdEntidade and ListaOperacoes have no ISNULL. A null reads as
                            ' DBNull, and DBNull.ToString gives an empty string.
                            result.IdEntidade = dr("IdEntidade").ToString
                            result.ListaOperacoes = dr("ListaOperacoes").ToString
                            result.SempreEnviarValorIss = Funcoes.NZ(dr("SempreEnviarValorIss"), 0)
                            ' These four take the raw column value through implicit conversion to
                            ' Boolean or to the enums, and none has an ISNULL. A DBNull here
                            ' cannot convert and sends the load to the Catch.
                            result.NaoUtilizaMensagemLivrePadrao = dr("NaoUtilizaMensagemLivrePadrao")
                            result.FormaEnvioNumeroEndereco = dr("FormaEnvioNumeroEndereco")
                            result.FormaEnvioRelatorioGR = dr("FormaEnvioRelatorioGR")
                            result.NomenclaturaDosArquivos = dr("NomenclaturaDosArquivos")

                        End If
                    End Using

                    ' Runs after the reader closes and also when no row was found. When
                    ' ConciliaLote is True, the key is the CNPJ after Funcoes.LimpaCaracteres;
                    ' otherwise it is Val of CodEmpresa, so CodEmpresa 7 builds "CodEntidade=185
                    ' AND Unidade=7". With no row, ConciliaLote is False and CodEmpresa is 0, so
                    ' the condition uses Unidade=0.
                    result.NumeroLote = If(result.ConciliaLote, Funcoes.NZ(Funcoes.pesquisa("Codigo", "DadosEntidades", "CodEntidade=185 AND Unidade=" + Funcoes.LimpaCaracteres(result.CNPJ)), 0), Funcoes.NZ(Funcoes.pesquisa("Codigo", "DadosEntidades", "CodEntidade=185 AND Unidade=" & Val(result.CodEmpresa)), "0"))

                    ' Only a found row sets CodEmpresa, so these lookups run only when the load
                    ' matched a positive company code.
                    If result.CodEmpresa > 0 Then
                        ' Searches CodigosTributacaoNFSe for the pair of CodEmpresa and
                        ' ItemListaServico, with ItemListaServico placed inside quotes in the
                        ' condition text. "" is passed as the fallback.
                        result.CodigoTributacaoMunicipio = Funcoes.NZ(Funcoes.pesquisa("CodigoTributacaoMunicipio", "CodigosTributacaoNFSe", $"CodEmpresa = {result.CodEmpresa} And ItemListaServico = '{result.ItemListaServico}'"), "")
                        ' Calls Funcoes.pesquisa for LocaçãoSérieEspecial once, and a second time
                        ' when the trimmed text is not empty. Empty text gives 0, which converts
                        ' to False; other text is converted to Boolean, so "True" gives True.
                        result.UsaSerieEspecialNfLocacao = If(String.IsNullOrEmpty(Funcoes.pesquisa("LocaçãoSérieEspecial", "empresas", $"CodEmpresa = {result.CodEmpresa}").ToString.Trim), 0, Funcoes.pesquisa("LocaçãoSérieEspecial", "empresas", $"CodEmpresa = {result.CodEmpresa}").ToString.Trim)
                        ' Reads the series text from the same empresas row and trims it.
                        result.SerieEspecialNfLocacao = Funcoes.pesquisa("LocaçãoSérie", "empresas", $"CodEmpresa = {result.CodEmpresa}").ToString.Trim
                        ' Refreshes _utilizaBucket on every load that matched a row. Because this
                        ' is a Shared method, that is shared state, not a property of the returned
                        ' object.
                        _utilizaBucket = Funcoes.UtilizaBucket
                    End If

                End Using

            Catch ex As Exception
                ' Errors are shown in a critical message box and not rethrown, so callers receive
                ' an object whether or not the load completed.
                MsgBox(ex.Message, vbCritical, "Informação")
            End Try

            'Retorno do result
            Return result

        End Function

        ''' <summary>
        ''' Saves only AssuntoEmail and MensagemEmail for this instance's CodEmpresa; other
        ''' in-memory changes are not written. If no row matches, ExecuteNonQuery affects zero rows
        ''' and nothing reports it.
        ''' </summary>
        Public Sub AtualizarDadosEmail()
            Try
                'Abro conexão com o bando de dados
                Using conn As New SqlCommand("", strConn1)

                    'Monto o Sql utilizado para update
                    conn.CommandText = " UPDATE ParametrosNFSe SET AssuntoEmail = @AssuntoEmail, MensagemEmail = @MensagemEmail WHERE CodEmpresa = @CodEmpresa; "

                    ' The NVarChar parameters have no explicit size, so the provider sizes them
                    ' from each value.
                    conn.Parameters.Add("@AssuntoEmail", SqlDbType.NVarChar).Value = AssuntoEmail
                    conn.Parameters.Add("@MensagemEmail", SqlDbType.NVarChar).Value = MensagemEmail
                    conn.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = CodEmpresa

                    conn.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                ' Failures go to Funcoes.TratarExcecaoAtualizacaoCamposEmail together with the
                ' values being saved. A new exception carrying its text is thrown only when that
                ' text is not blank; otherwise the failure ends here.
                Dim mensagem As String = Funcoes.TratarExcecaoAtualizacaoCamposEmail(ex, AssuntoEmail, MensagemEmail)
                If Not String.IsNullOrWhiteSpace(mensagem) Then Throw New Exception(mensagem)
            End Try
        End Sub

        ''' <summary>
        ''' Performs the same write as AtualizarDadosEmail, but on the receipt columns
        ''' AssuntoEmailRecibo and MensagemEmailRecibo, with the same error handling.
        ''' </summary>
        Public Sub AtualizarDadosEmailReciboLocacao()
            Try
                'Abro conexão com o bando de dados
                Using conn As New SqlCommand("", strConn1)

                    'Monto o Sql utilizado para update
                    conn.CommandText = " UPDATE ParametrosNFSe SET AssuntoEmailRecibo = @AssuntoEmailRecibo, MensagemEmailRecibo = @MensagemEmailRecibo WHERE CodEmpresa = @CodEmpresa; "

                    conn.Parameters.Add("@AssuntoEmailRecibo", SqlDbType.NVarChar).Value = AssuntoEmailRecibo
                    conn.Parameters.Add("@MensagemEmailRecibo", SqlDbType.NVarChar).Value = MensagemEmailRecibo
                    conn.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = CodEmpresa

                    conn.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                ' The receipt subject and message, not the invoice email fields, are what the
                ' handler receives here.
                Dim mensagem As String = Funcoes.TratarExcecaoAtualizacaoCamposEmail(ex, AssuntoEmailRecibo, MensagemEmailRecibo)
                If Not String.IsNullOrWhiteSpace(mensagem) Then Throw New Exception(mensagem)
            End Try
        End Sub

        ''' <summary>
        ''' Saves one of three stored report layouts for CodEmpresa. modeloRelatorio chooses both
        ''' the target column and which Byte() property supplies the bytes.
        ''' </summary>
        Public Sub AtualizarRelatorioDevExpress(ByVal modeloRelatorio As Enumeradores.TipoRelatorio)
            Try
                Dim campoBD As String = String.Empty
                Dim arrayRelatorio As Byte() = Nothing

                ' Only these three cases set campoBD. Any other value leaves it empty, the UPDATE
                ' text becomes invalid, and the resulting exception is shown by the Catch.
                Select Case modeloRelatorio
                    Case Enumeradores.TipoRelatorio.NotaFiscalServico
                        campoBD = "RelatorioDevExpressArray"
                        arrayRelatorio = RelatorioDevExpressArray
                    Case Enumeradores.TipoRelatorio.GestaoRisco
                        campoBD = "RelatorioGestaoRisco"
                        arrayRelatorio = RelatorioGestaoRisco
                    Case Enumeradores.TipoRelatorio.CriticaOS
                        campoBD = "RelatorioCriticaOS"
                        arrayRelatorio = RelatorioCriticaOS
                End Select

                ' campoBD can only hold one of the three literals above or stay empty, so the text
                ' spliced in by String.Format is never taken from input. The bytes and the key
                ' remain parameters.
                Using conn As New SqlCommand(String.Format("UPDATE ParametrosNFSe SET {0} = @RelatorioDevExpress WHERE CodEmpresa = @CodEmpresa", campoBD), strConn1)
                    conn.Parameters.Add("@RelatorioDevExpress", SqlDbType.Binary).Value = arrayRelatorio
                    conn.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = CodEmpresa

                    conn.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                ' Failures here are shown in an information message box and never rethrown.
                MsgBox(ex.Message, vbInformation, "Informação")
            End Try
        End Sub

        ''' <summary>
        ''' Writes the provider value for codEmpresa and only then sets vPrestadora. Without a Try,
        ''' a database error reaches the caller and vPrestadora keeps its previous value. After a
        ''' successful call it changes even when no row matched.
        ''' </summary>
        Public Shared Sub AlterarPrestadora(ByVal prestadora As Enumeradores.Prestadora, codEmpresa As Integer)
            Using conn As New SqlCommand("", strConn1)

                'Monto o Sql utilizado para update
                conn.CommandText = " UPDATE ParametrosNFSe SET Prestadora = @Prestadora WHERE CodEmpresa = @CodEmpresa; "

                conn.Parameters.Add("@Prestadora", SqlDbType.NVarChar).Value = prestadora
                conn.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = codEmpresa

                conn.ExecuteNonQuery()
            End Using
            vPrestadora = prestadora
        End Sub

        ''' <summary>
        ''' Reads the Prestadora text for codEmpresa. ExecuteScalar returns the first column of the
        ''' first row, or Nothing when no row matches. That result goes through Funcoes.NZ with
        ''' String.Empty as the fallback before ToString, and errors reach the caller.
        ''' </summary>
        Public Shared Function RetornaPrestadoraEmpresa(codEmpresa As Integer) As String
            Dim result As String

            Using conn As New SqlCommand("SELECT Prestadora FROM ParametrosNFSe WHERE CodEmpresa = @CodEmpresa; ", strConn1)

                conn.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = codEmpresa

                result = Funcoes.NZ(conn.ExecuteScalar, String.Empty).ToString
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Returns the CodEmpresa of each ParametrosNFSe row, one entry per row. The order is
        ''' whatever the server returns, since the query has no ORDER BY. An empty table gives an
        ''' empty list, not Nothing, and errors reach the caller.
        ''' </summary>
        Public Shared Function ListarCodigosEmpresas() As List(Of Integer)
            Dim result As New List(Of Integer)

            Using conn As New SqlCommand("", strConn1)

                conn.CommandText = "SELECT CodEmpresa FROM ParametrosNFSe;"


                Using dr As SqlDataReader = conn.ExecuteReader

                    While dr.Read

                        ' Each value is converted implicitly to Integer as it is added.
                        result.Add(dr("CodEmpresa"))

                    End While
                End Using
            End Using

            Return result
        End Function

#End Region

    End Class
End Namespace
