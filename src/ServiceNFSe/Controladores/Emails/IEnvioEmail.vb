Namespace Controladores.Emails
    ''' <summary>
    ''' What FrmEnvioMensagens sees of a sending process (EnvioEmailNota, EnvioEmailBoletoAgrupado,
    ''' EnviarPeloWhatsapp): the parameters it sets from its controls and the steps it runs
    ''' (validate, filter, process, mark as sent). EnvioEmail implements it for every process.
    ''' </summary>
    Public Interface IEnvioEmail

#Region "Parâmetros"
        Property CodEmpresa As Integer
        ''' <summary>
        ''' The same enum reaches GerarLinkIntegraDocs.GeraLinkBoleto, where
        ''' DocumentoBoletosAgrupados widens the sheet filter to the grouped receivables
        ''' (ContasReceberAgrupadas.DuplAgrupada) of each invoice, directly or through its service
        ''' orders.
        ''' </summary>
        Property Processo As Enumeradores.ProcessoEmailWhatsapp
        Property Acao As Enumeradores.AcaoTelaEmail
        ''' <summary>
        ''' GeraLinkBoleto returns an empty list when this is TipoBoleto.NaoProcessar, so no slip
        ''' links reach the message for that layout.
        ''' </summary>
        Property TipoLayoutBoleto As Enumeradores.TipoBoleto
        Property ModeloEmail As Models.ModeloEmail
        Property ManterArquivos As Boolean
        Property EnviarArquivoXml As Boolean
        Property EnviarReciboLocacao As Boolean
        Property UsaEmailDadosGerais As Boolean
        Property UsaEmailEnderecoNota As Boolean
        Property UsaEmailCobrancaCliente As Boolean
        Property UsaContatoDadosGerais As Boolean
        Property UsaContatoCobrancaCliente As Boolean
        ''' <summary>
        ''' The filter option chooses how a range is read: DataInicial/DataFinal go with
        ''' OpcaoFiltroData, and NumeroInicial/NumeroFinal (Int64) with OpcaoFiltroNumeracao.
        ''' </summary>
        Property OpcaoFiltroData As Enumeradores.TipoFiltroData
        Property DataInicial As Date
        Property DataFinal As Date
        Property OpcaoFiltroNumeracao As Enumeradores.TipoFiltroNumeracao
        Property NumeroInicial As Int64
        Property NumeroFinal As Int64
        Property SerieRps As String
        Property CodCliente As Integer
        ''' <summary>
        ''' Both workers are handed in by the caller, so the implementation runs the query and the
        ''' processing on whichever worker the form owns.
        ''' </summary>
        Property WorkerConsulta As System.ComponentModel.BackgroundWorker
        Property WorkerProcessamentoNotas As System.ComponentModel.BackgroundWorker
        Property ListarDocumentosEnviados As Boolean
        Property ListarDocumentosCancelados As Boolean
        Property ListarSomenteComEntradaConfirmada As Boolean
        Property TipoEnvioDoBoleto As Enumeradores.TipoEnvioBoleto
#End Region

#Region "Filtros"
        ''' <summary>
        ''' Each builder gets the same list ByRef, so conditions added by one call are seen by the
        ''' next; ByRef also lets a callee replace the list instance itself.
        ''' </summary>
        Sub ObterFiltroSQLEmpresa(ByRef filtroSql As List(Of String))
        Sub ObterFiltroSQLData(ByRef filtroSql As List(Of String))
        Sub ObterFiltroSQLCliente(ByRef filtroSql As List(Of String))
        Sub ObterFiltroSQLListarDocumentosEnviados(ByRef filtroSql As List(Of String))
        Sub ObterFiltroSQLListarDocumentosCancelados(ByRef filtroSql As List(Of String))
        Function ObterFiltroSQL() As String
        ''' <summary>
        ''' The enviaWhatsapp flag lets the same checks serve e-mail and WhatsApp sending;
        ''' ValidarProcesso takes it again together with the selected documents.
        ''' </summary>
        Function ValidarFiltros(enviaWhatsapp As Boolean) As Boolean
        Function FiltrarDocumentos() As List(Of InfoEnvioEmail)
#End Region

#Region "Processamento"
        Function ValidarProcesso(listaEnvioEmails As List(Of InfoEnvioEmail), enviaWhatsapp As Boolean) As Boolean
        Function UltimoErro() As String
        Sub ProcessarDocumentosSelecionados(listaEnvioEmails As List(Of InfoEnvioEmail))
        ''' <summary>
        ''' Company, template, process and action come in as arguments rather than from the
        ''' properties above, so the caller chooses the values recorded with the sent documents.
        ''' </summary>
        Sub AtribuirEmailEnviadoManualmente(listaEmails As List(Of InfoEnvioEmail), codEmpresa As Integer, modeloEmail As Models.ModeloEmail, processo As Enumeradores.ProcessoEmailWhatsapp, acao As Enumeradores.AcaoTelaEmail)
        Function RetornarEmailsCliente(nota As Models.NotaDadosRelatorio) As String
        Function RetornarContatosCliente(nota As Models.NotaDadosRelatorio) As String
        Function ProcessarXMlNFSe(nota As Models.NotaDadosRelatorio) As Boolean
        Function ProcessarEspelhoNFSe(nota As Models.NotaDadosRelatorio) As Boolean
        ''' <summary>
        ''' planilhaCRAgrupada is optional here and in GerarLayoutBoleto, so calls for plain
        ''' receivables can omit it.
        ''' </summary>
        Function ProcessarBoleto(nota As Models.NotaDadosRelatorio, Optional ByVal planilhaCRAgrupada As String = "") As Boolean
        Function ProcessarPDFReciboLocacao(nota As Models.NotaDadosRelatorio) As Boolean
        Function GerarLayoutBoleto(notaSelecionada As InfoEnvioEmail, nota As Models.NotaDadosRelatorio, listaBoletos As List(Of Models.Boleto), Optional ByVal planilhaCRAgrupada As String = "", Optional ByVal caminhoPasta As String = "") As List(Of String)
        Function GerarLayoutReciboPDF(notaSelecionada As InfoEnvioEmail, nota As Models.NotaDadosRelatorio, Optional ByVal caminhoPasta As String = "") As String
        ''' <summary>
        ''' pdfNfseEspelho is an optional ByRef flag: the callee can set it for the caller, and it
        ''' starts as False when the argument is left out.
        ''' </summary>
        Function GerarEspelhoPDF(notaSelecionada As InfoEnvioEmail, diretorioArquivos As String, nomeArquivo As String, nota As Models.NotaDadosRelatorio, Optional ByRef pdfNfseEspelho As Boolean = False) As String
        Function GerarRelatorioGestaoRisco(diretorioGravacao As String, nota As Models.NotaDadosRelatorio, notaSelecionada As InfoEnvioEmail) As String
        Function GerarRelatorioCriticaOS(diretorioGravacao As String, nota As Models.NotaDadosRelatorio, notaSelecionada As InfoEnvioEmail) As String
        Function GerarArquivoXML(diretorioArquivos As String, nomeArquivo As String, nota As Models.NotaDadosRelatorio) As String
        Function SepararNomeEFormatacao(nomeVariavel As String) As String()
        ''' <summary>
        ''' notasServico has the same shape that the GerarLinkIntegraDocs methods take;
        ''' itemEnvioEmail is ByRef, so the caller sees a replaced item as well as a changed one.
        ''' </summary>
        Sub SubstituirVariaveisModeloEmail(ByRef itemEnvioEmail As InfoEnvioEmail, notasServico As List(Of Models.NotaDadosRelatorio))
        Function ImprimirArquivos(arquivos As List(Of String)) As Boolean
        ''' <summary>
        ''' enviaWhats defaults to False, so existing e-mail callers need not pass it.
        ''' </summary>
        Function RetornaMensagemFinalizacaoProcesso(acao As Enumeradores.AcaoTelaEmail, processoFinalizado As Boolean, documentosImpressos As Boolean, Optional enviaWhats As Boolean = False) As String
        Function FormataCodigoVerificacao(codigoVerificacao As String) As String
#End Region

    End Interface
End Namespace
