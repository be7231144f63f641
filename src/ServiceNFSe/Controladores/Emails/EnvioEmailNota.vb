' Lists e-mailable documents and then handles the ones the user selected, for NFS-e documents and
' for standalone rental receipts. FiltrarDocumentos builds a WHERE clause through ObterFiltroSQL
' and its helper filters, loads the matching rows into _listaNotas and turns each row into a
' preselected InfoEnvioEmail. ProcessarDocumentosSelecionados finds each selected item again in
' _listaNotas by sequence, so FiltrarDocumentos must run before it. For each item it generates the
' attachments, optionally prints them, sends the e-mail, updates the sent status and receivables
' notes, and logs a HistoricoEmailNFSe row. AtribuirEmailEnviadoManualmente marks documents as
' sent and logs them without sending anything.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Versioning
Imports ServiceNFSe.Controladores.Emails
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes

Namespace Controladores.Emails
    ''' <summary>
    ''' Concrete sender for the NFS-e and standalone rental receipt processes, filling in the
    ''' abstract workflow of EnvioEmail; the Processo value chooses tables, columns and status
    ''' updates throughout.
    ''' </summary>
    Public Class EnvioEmailNota : Inherits EnvioEmail
        Implements IEnvioEmail

        Private ReadOnly _tipoXML As String = String.Empty
        ''' <summary>
        ''' Rows from the last FiltrarDocumentos call; Nothing until that first call, and the lookup
        ''' source for ProcessarDocumentosSelecionados.
        ''' </summary>
        Private _listaNotas As List(Of NotaDadosRelatorio) = Nothing
        ''' <summary>
        ''' A single instance reused across calls: it is cleared at each filter and returned as is,
        ''' so a caller holding the previous result sees it emptied by the next filter.
        ''' </summary>
        Private _listaEnvioEmail As New List(Of InfoEnvioEmail)
#Region "Métodos da classe abstrata - Estão aqui pois estavam por herança da classe EnvioEmail"
        ''' <summary>
        ''' Loads rows for the current Processo with the filter from ObterFiltroSQL and maps each
        ''' row to a preselected InfoEnvioEmail carrying its numbers, addresses, attachment flags
        ''' and template text.
        ''' </summary>
        Protected Overrides Function FiltrarDocumentos() As List(Of InfoEnvioEmail)
            _listaEnvioEmail.Clear()
            WorkerConsulta.ReportProgress(0, "Consultando documentos.")
            Select Case Processo
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe
                    _listaNotas = NotaDadosRelatorio.ListarNotaDadosRelatorio(CodEmpresa, ObterFiltroSQL())
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso
                    _listaNotas = NotaDadosRelatorio.ListarReciboLocacaoAvulso(ObterFiltroSQL(), False)
            End Select

            WorkerConsulta.ReportProgress(0, "Preparandando documentos.")
            ' User data is read once and shared by every item, supplying the copy and blind-copy
            ' addresses.
            Dim dadosUsuario = Senhas.RetornaSenhas(vNOMEUsuario)

            _listaNotas.ForEach(
                Sub(nota)
                    Dim emailsCliente = RetornarEmailsCliente(nota)

                    Dim itemEnvioEmail As New InfoEnvioEmail
                    With itemEnvioEmail
                        .Selecionado = True
                        .SequeciaDocumento = nota.Sequencia
                        .NumeroLote = nota.NumeroLote
                        .NumeroNFSe = nota.NumeroNFSe
                        .NumeroRPS = nota.NumeroNota
                        .SerieRPS = nota.Serie
                        .NumeroReciboLocacao = nota.NumeroReciboLocacao
                        .EnderecosEmail = emailsCliente
                        ' CC holds the user's own address only when the configurator allows
                        ' copies, the user opted in and has an address; otherwise it stays empty.
                        .EnderecosCC = If(Not dadosConfigurador.NaoEnviarCopiaEmail AndAlso dadosUsuario.CopiaEmail AndAlso Not String.IsNullOrWhiteSpace(dadosUsuario.Email), dadosUsuario.Email, String.Empty)
                        .EnderecosCCO = dadosUsuario.EmailCopias
                        .CodigoCliente = nota.ClienteCodigo
                        .RazaoSocial = nota.ClienteRazao
                        ' Rows already e-mailed are flagged as resends;
                        ' AtribuirEmailEnviadoManualmente drops these.
                        .Reenvio = nota.EmailEnviado
                        ' Attachment flags are decided per row by base-class helpers and are
                        ' stored later in the history row.
                        .EnviarXML = ProcessarXMlNFSe(nota)
                        .EnviarEspelhoNFSe = ProcessarEspelhoNFSe(nota)
                        .EnviarBoleto = ProcessarBoleto(nota, "")
                        .EnviarReciboLocacao = ProcessarPDFReciboLocacao(nota)
                        ' Subject and body are raw template text here; placeholders are replaced
                        ' only just before sending, in SubstituirVariaveisModeloEmail.
                        .AssuntoEmail = If(ModeloEmail IsNot Nothing, ModeloEmail.Assunto, String.Empty)
                        .MensagemEmail = If(ModeloEmail IsNot Nothing, ModeloEmail.MensagemEmail, String.Empty)
                        .ChaveSigma = nota.ChaveSigma
                        .DataEmissaoDuplicata = nota.DataEmissaoDuplicata
                        .Planilha = nota.Planilha
                    End With
                    _listaEnvioEmail.Add(itemEnvioEmail)
                End Sub)

            Return _listaEnvioEmail
        End Function

        ''' <summary>
        ''' Walks only the selected items in order. A chain of guards decides each item, and the
        ''' first failing guard adds an alert and skips the rest. Every item is deselected at the
        ''' end, whatever the outcome.
        ''' </summary>
        Protected Overrides Sub ProcessarDocumentosSelecionados(ByVal listaEnvioEmails As List(Of InfoEnvioEmail))
            Dim listaEmailSelecionados = listaEnvioEmails.Where(Function(x) x.Selecionado).ToList()
            Dim qtdeProgresso = 0
            Dim totalNotas = listaEmailSelecionados.Count
            Dim dadosUsuario = Senhas.RetornaSenhas(vNOMEUsuario)

            listaEmailSelecionados.ForEach(
                Sub(itemEnvioEmail)
                    itemEnvioEmail.LimparMensagem()
                    ' Output folder is the RPS folder when e-mailing by RPS, else the NFS-e
                    ' folder; an empty setting falls back to ArquivosNFSe under the startup path,
                    ' created on demand.
                    Dim _pastaArquivos As String = If(dadosConfigurador.EmailRps, vPastaRPS, vPastaNFSe)
                    _pastaArquivos = If(Not String.IsNullOrWhiteSpace(_pastaArquivos), _pastaArquivos, Path.Combine(Application.StartupPath, "ArquivosNFSe"))
                    If Not Directory.Exists(_pastaArquivos) Then
                        Directory.CreateDirectory(_pastaArquivos)
                    End If
                    ' Matches by sequence against the cached rows; Nothing when the item is not
                    ' among the current rows, which the first guard reports.
                    Dim RPS = _listaNotas.FirstOrDefault(Function(dadosNota) dadosNota.Sequencia = itemEnvioEmail.SequeciaDocumento)
                    qtdeProgresso += 1
                    ' Progress text is position over total, e.g. the third of ten selected items
                    ' shows "3/10".
                    _msgProgresso = String.Format("{0}/{1}", qtdeProgresso, totalNotas)
                    AtualizarWorkerProcessamentoNotas($"Processando documentos.{vbNewLine}{vbNewLine}{RPS?.ToString()}")
                    ' Only the send and send-plus-print actions need the recipient and mail-server
                    ' checks below; print-only and save actions skip them.
                    Dim envioEmail = Acao.Equals(Enumeradores.AcaoTelaEmail.EnviarEmail) OrElse Acao.Equals(Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF)
                    If RPS Is Nothing Then
                        itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "O registro não foi encontrado na lista.")
                    ElseIf envioEmail AndAlso (Not RPS.ClienteEnviaBoleto) And TipoLayoutBoleto <> 0 Then
                        itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "O cliente esta configurado para receber o boleto através do correio")
                    ElseIf envioEmail AndAlso dadosConfigurador.UsaServidorEmail AndAlso String.IsNullOrWhiteSpace(dadosUsuario.Email) Then
                        itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "O Service NFS-e esta configurado para usar o ServiceMailServer, porém o usuário atual não possui um e-mail informado.")
                    Else
                        Dim dadosBoleto = New List(Of Boleto)
                        ' dadosBoleto is handed to GerarLayoutBoleto and is iterated later to
                        ' annotate receivables; the return value is the list of boleto file paths
                        ' to attach.
                        Dim diretorioBoleto = GerarLayoutBoleto(itemEnvioEmail, RPS, dadosBoleto, String.Empty, "")
                        Dim isValidoEmail = New ValidacaoEmail(RPS.NumeroRPS, RPS.ClienteCodigo, RPS.ClienteRazao, CInt(RPS.Planilha)) With {
                        .CodigoEmpresa = CodEmpresa,
                        .SerieNota = RPS.SerieRPS,
                        .EmailTomador = itemEnvioEmail.EnderecosEmail,
                        .EnviarEmail = envioEmail,
                        .DiretorioBoletos = diretorioBoleto
                        }

                        ' Receipts carry their number and series in the invoice fields, so those
                        ' replace the RPS values used for NFS-e.
                        If Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso Then
                            isValidoEmail.SerieNota = RPS.Serie
                            isValidoEmail.NumeroRps = RPS.NumeroNota
                        End If

                        ' A failed validation ends this item without a history row; it is only
                        ' deselected.
                        If isValidoEmail.ValidarEmail(TipoLayoutBoleto, itemEnvioEmail) Then
                            ' Base file name is the NFS-e number, or the RPS note number when
                            ' e-mailing by RPS before an NFS-e number exists. With the razão
                            ' social naming option, note "123" for client "CLIENTE" becomes
                            ' "123_CLIENTE", with the suffix cleaned and capped at 100 characters.
                            Dim arquivoNomeAtualizadoNumeroNotaNomeFantasiaCliente = If(dadosConfigurador.EmailRps AndAlso String.IsNullOrWhiteSpace(RPS.NumeroNFSe), RPS.NumeroNota, RPS.NumeroNFSe)
                            Select Case dadosConfigurador.NomenclaturaDosArquivos
                                Case Enumeradores.NomenclaturaDosArquivos.NumeroNotaRazaoSocialCliente
                                    arquivoNomeAtualizadoNumeroNotaNomeFantasiaCliente += $"_{Left(CorrigeNomeArquivo(RPS.ClienteRazaoSocial), 100)}"
                                Case Enumeradores.NomenclaturaDosArquivos.NumeroNotaNomeFantasiaCliente
                                    'Numero da nota + Nome Fantasia do cliente
                                    arquivoNomeAtualizadoNumeroNotaNomeFantasiaCliente += $"_{Left(CorrigeNomeArquivo(RPS.ClienteNomeFantasia), 100)}"
                            End Select

                            ' Set through GerarEspelhoPDF; when True, the code below treats the
                            ' NFS-e PDF as not generated.
                            Dim AcbrEspelhoNotaEnviado As Boolean = False
                            Dim caminhoArquivos = New List(Of String)
                            caminhoArquivos.Add(GerarArquivoXML(_pastaArquivos, arquivoNomeAtualizadoNumeroNotaNomeFantasiaCliente, RPS))
                            caminhoArquivos.Add(GerarEspelhoPDF(itemEnvioEmail, _pastaArquivos, arquivoNomeAtualizadoNumeroNotaNomeFantasiaCliente, RPS, AcbrEspelhoNotaEnviado))

                            ' Setting 0 stops this item with an error and no history row. Setting
                            ' 1 continues with an informational note, and any other value
                            ' continues silently.
                            If AcbrEspelhoNotaEnviado And dadosConfigurador.AcaoEnvioEmailPdfNfseNaoGerado = 0 Then
                                itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Erro, "O PDF da NFSe não foi gerado, o envio do e-mail foi interrompido conforme parametrização.")
                            Else
                                If AcbrEspelhoNotaEnviado And dadosConfigurador.AcaoEnvioEmailPdfNfseNaoGerado = 1 Then
                                    itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Informacao, "O PDF da NFSe não foi gerado, e-mail enviado com o espelho padrão conforme parametrização.")
                                End If

                                ' Each generator returns a path to collect; the list is filtered
                                ' for existence afterwards.
                                caminhoArquivos.Add(GerarLayoutReciboPDF(itemEnvioEmail, RPS, ""))
                                caminhoArquivos.Add(GerarRelatorioGestaoRisco(vPastaRelatorioGestaoRisco, RPS, itemEnvioEmail))
                                caminhoArquivos.Add(GerarRelatorioCriticaOS(vPastaRelatorioCriticaOS, RPS, itemEnvioEmail))
                                caminhoArquivos.AddRange(diretorioBoleto)
                                ' Paths whose file is not on disk are dropped, so printing and
                                ' sending see only files that exist.
                                caminhoArquivos.RemoveAll(Function(x) Not File.Exists(x))
                                Dim exportacaoDocumentos As Boolean = False
                                Dim resultadoImpressao As Boolean = False

                                ' Printing runs for print-only and send-plus-print.
                                If Acao = Enumeradores.AcaoTelaEmail.ImprimirArquivoPDF OrElse Acao = Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF Then
                                    Try
                                        AtualizarWorkerProcessamentoNotas($"Imprimindo Arquivos PDF.{vbNewLine}{vbNewLine}{RPS}")
                                        resultadoImpressao = ImprimirArquivos(caminhoArquivos)
                                        If Not resultadoImpressao Then
                                            ' A failed print replaces any earlier message on the
                                            ' item instead of appending to it.
                                            itemEnvioEmail.Mensagem = "Não Foi Possível realizar a impressão dos PDF's, Possíveis Causas:" & $"{vbNewLine} - Impressora não está configurada corretamente." & $"{vbNewLine} - Adobe Acrobat Reader não está instalado."
                                            itemEnvioEmail.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
                                        End If
                                    Catch ex As Exception
                                        itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Erro, $"Não foi possível imprimir o(s) documento(s).{vbNewLine}" &
                                                                         $"Mensagem: {ex.Message}")
                                    End Try
                                    ' Receivables are annotated after printing only when printing
                                    ' succeeded and at least one boleto file exists.
                                    exportacaoDocumentos = resultadoImpressao AndAlso diretorioBoleto.Count > 0
                                End If

                                Dim resultadoEnvio As Boolean = False
                                Dim resultadoEnvioEmailBoleto As Boolean = False

                                If envioEmail Then
                                    ' A one-element list, because template substitution works over
                                    ' a set of notes.
                                    Dim notasServico = New List(Of NotaDadosRelatorio)({RPS})

                                    SubstituirVariaveisModeloEmail(itemEnvioEmail, notasServico)

                                    ' The signature is appended after substitution, prefixed by a
                                    ' newline and converted to HTML.
                                    If CBool(ModeloEmail.IncluirAssinatura) And Not String.IsNullOrEmpty(dadosUsuario.AssinaturaEmail) Then
                                        itemEnvioEmail.MensagemEmail += FormataTextoNormalEmHtml(vbNewLine & dadosUsuario.AssinaturaEmail)
                                    End If
                                    AtualizarWorkerProcessamentoNotas($"Enviando e-mail.{vbNewLine}{vbNewLine}{RPS}")
                                    Try
                                        ' Blocks on the task's Result, so any failure inside the
                                        ' send surfaces here and is reported with the NFS-e URL.
                                        resultadoEnvio = EnviarEmail(
                                                itemEnvioEmail.EnderecosEmail,
                                                itemEnvioEmail.AssuntoEmail,
                                                itemEnvioEmail.MensagemEmail,
                                                caminhoArquivos,
                                                itemEnvioEmail.CodigoCliente,
                                                dadosConfigurador.UtilizarRotinaEmailService
                                            ).Result
                                    Catch ex As Exception
                                        resultadoEnvio = False
                                        itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Erro,
                                                                     $"Não foi possível enviar o email.{vbNewLine}" &
                                                                     $"Mensagem: {ex.Message}{vbNewLine}" &
                                                                     $"URL: {RPS.UrlNFSe}")
                                    End Try
                                    If resultadoEnvio Then
                                        ' NFS-e updates the RPS row by number, series and lot;
                                        ' receipts update the outgoing invoice by note number and
                                        ' series. Val reads the leading numeric part of the text.
                                        If Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe Then
                                            AtualizarStatusEmailEnviado(RPS.EmpresaCodigo, Val(RPS.NumeroRPS), RPS.SerieRPS, Val(RPS.NumeroLote), True, True)
                                        Else
                                            AtualizarStatusEmailEnviadoNotaFiscalSaida(RPS.EmpresaCodigo, Val(RPS.NumeroNota), RPS.Serie, True)
                                        End If
                                        AdicionarEmailEnviado(RPS.ClienteCodigo, itemEnvioEmail.EnderecosEmail, vNOMEUsuario, itemEnvioEmail.AssuntoEmail)
                                    End If

                                    ' Mirrors the send result only when boleto files exist;
                                    ' otherwise Nothing, which as a Boolean is False.
                                    resultadoEnvioEmailBoleto = If(diretorioBoleto.Count > 0, resultadoEnvio, Nothing)
                                End If


                                ' With the bucket enabled, every file in the item folder and in
                                ' both report folders goes through ValidaRegistroArquivo and is
                                ' then deleted locally. This covers all files present there, not
                                ' only this item's.
                                If _utilizaBucket Then
                                    Dim diretorio As String() = Directory.GetFiles(_pastaArquivos)
                                    For Each arquivo As String In diretorio
                                        ValidaRegistroArquivo(arquivo, arquivo, True)
                                        If File.Exists(arquivo) Then
                                            File.Delete(arquivo)
                                        End If
                                    Next

                                    Dim diretorioRiscoBucket As String() = Directory.GetFiles(vPastaRelatorioGestaoRisco)
                                    For Each fileRiscoBucket As String In diretorioRiscoBucket
                                        ValidaRegistroArquivo(fileRiscoBucket, fileRiscoBucket, True)
                                        If File.Exists(fileRiscoBucket) Then
                                            File.Delete(fileRiscoBucket)
                                        End If
                                    Next

                                    Dim diretorioCriticaOsBucket As String() = Directory.GetFiles(vPastaRelatorioCriticaOS)
                                    For Each fileCriticaOsBucket As String In diretorioCriticaOsBucket
                                        ValidaRegistroArquivo(fileCriticaOsBucket, fileCriticaOsBucket, True)
                                        If File.Exists(fileCriticaOsBucket) Then
                                            File.Delete(fileCriticaOsBucket)
                                        End If
                                    Next
                                End If


                                AtualizarWorkerProcessamentoNotas($"Atualizando informações.{vbNewLine}{vbNewLine}{RPS}")

                                ' Each duplicate is marked in receivables when printed or
                                ' e-mailed. The note text, user name plus a dd/MM/yyyy HH:mm:ss
                                ' timestamp and the address, is written only when e-mailed to a
                                ' non-blank address.
                                If exportacaoDocumentos OrElse resultadoEnvioEmailBoleto Then
                                    For Each Duplicata In dadosBoleto
                                        Dim informacoesAdicionais = String.Empty

                                        If resultadoEnvioEmailBoleto AndAlso Not String.IsNullOrWhiteSpace(itemEnvioEmail.EnderecosEmail) Then
                                            informacoesAdicionais = $"<{vNOMEUsuario} {Now.ToString("dd/MM/yyyy HH:mm:ss")}> Duplicata enviada para {itemEnvioEmail.EnderecosEmail} pelo Service NFS-e"
                                        End If
                                        AtualizarInformacoesContasReceber(Duplicata.CodInterno, informacoesAdicionais, True)
                                    Next
                                End If

                                itemEnvioEmail.Processo = Me.Processo
                                itemEnvioEmail.Acao = Me.Acao
                                ' Counts as finished when the e-mail went out, printing succeeded,
                                ' or the action only saves files.
                                itemEnvioEmail.ProcessoFinalizado = (resultadoEnvio OrElse resultadoImpressao OrElse Acao = Enumeradores.AcaoTelaEmail.SalvarArquivos)
                                Dim mensagemProcesso As String = RetornaMensagemFinalizacaoProcesso(Acao, itemEnvioEmail.ProcessoFinalizado, resultadoImpressao, False)
                                itemEnvioEmail.AdicionarMensagem(If(itemEnvioEmail.ProcessoFinalizado, Enumeradores.TipoInfoEnvioEmail.Sucesso, Enumeradores.TipoInfoEnvioEmail.Alerta), mensagemProcesso)
                                ' -1 stands for no template, so the template column is left out of
                                ' the history row.
                                InserirHistoricoEnvioEmail(CodEmpresa, If(ModeloEmail Is Nothing, -1, ModeloEmail.CodInterno), itemEnvioEmail)
                            End If
                        End If
                    End If
                    itemEnvioEmail.Selecionado = False
                End Sub)
        End Sub

        ''' <summary>
        ''' Writes one HistoricoEmailNFSe row. Optional columns are added only when meaningful: the
        ''' template code when not -1, the e-mail fields only for send actions, and document numbers
        ''' only when non-blank.
        ''' </summary>
        Private Sub InserirHistoricoEnvioEmail(ByVal CodEmpresa As Integer, CodInternoModelo As Integer, infoEmail As InfoEnvioEmail)
            Dim statusEmailEnviado = infoEmail.Acao = Enumeradores.AcaoTelaEmail.EnviarEmail OrElse infoEmail.Acao = Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF

            Dim dadosInsercao As New Dictionary(Of String, Object) From {
                    {"@CodEmpresa", CodEmpresa},
                    {"@CodCliente", infoEmail.CodigoCliente},
                    {"@Processo", infoEmail.Processo},
                    {"@Acao", infoEmail.Acao},
                    {"@TipoMensagem", infoEmail.TipoInformacao},
                    {"@DataHoraProcesso", infoEmail.DataHoraProcesso},
                    {"@XMLEnviado", infoEmail.EnviarXML},
                    {"@NFSeEnviada", infoEmail.EnviarEspelhoNFSe},
                    {"@BoletoEnviado", infoEmail.EnviarBoleto},
                    {"@ReciboLocacaoEnviado", infoEmail.EnviarReciboLocacao},
                    {"@ProcessoFinalizado", infoEmail.ProcessoFinalizado},
                    {"@UsuarioProcesso", vNOMEUsuario},
                    {"@Mensagem", infoEmail.Mensagem}
                    }

            If CodInternoModelo <> -1 Then
                dadosInsercao.Add("@CodInternoModelo", CodInternoModelo)
            End If

            If statusEmailEnviado Then
                dadosInsercao.Add("@AssuntoEmail", infoEmail.AssuntoEmail)
                dadosInsercao.Add("@Email", infoEmail.EnderecosEmail)
                dadosInsercao.Add("@CC", infoEmail.EnderecosCC)
                dadosInsercao.Add("@CCO", infoEmail.EnderecosCCO)
            End If

            If Not String.IsNullOrWhiteSpace(infoEmail.NumeroLote) Then
                dadosInsercao.Add("@NumeroLote", infoEmail.NumeroLote)
            End If

            If Not String.IsNullOrWhiteSpace(infoEmail.NumeroRPS) Then
                dadosInsercao.Add("@NumeroRPS", infoEmail.NumeroRPS)
            End If

            If Not String.IsNullOrWhiteSpace(infoEmail.SerieRPS) Then
                dadosInsercao.Add("@SerieRPS", infoEmail.SerieRPS)
            End If

            If Not String.IsNullOrWhiteSpace(infoEmail.NumeroNFSe) Then
                dadosInsercao.Add("@NumeroNFSe", infoEmail.NumeroNFSe)
            End If

            If Not String.IsNullOrWhiteSpace(infoEmail.NumeroReciboLocacao) Then
                dadosInsercao.Add("@NumeroReciboLocacao", infoEmail.NumeroReciboLocacao)
            End If

            Try
                ' Insert failures are rethrown, so a failed history write stops the calling loop.
                InsereValoresTabela(dadosInsercao, "HistoricoEmailNFSe", strConn1)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Modifies the caller's list, removing unselected items and resends. Each remaining item
        ''' is marked as sent and logged with an informational history row; the NFS-e path needs
        ''' numeric RPS and lot values for CInt.
        ''' </summary>
        Protected Overrides Sub AtribuirEmailEnviadoManualmente(listaEmails As List(Of InfoEnvioEmail), codEmpresa As Integer, modeloEmail As ModeloEmail, processo As Enumeradores.ProcessoEmailWhatsapp, acao As Enumeradores.AcaoTelaEmail)
            listaEmails.RemoveAll(Function(x) Not x.Selecionado)
            listaEmails.RemoveAll(Function(x) x.Reenvio)

            For Each email In listaEmails
                If processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe) Then
                    AtualizarStatusEmailEnviado(codEmpresa, CInt(email.NumeroRPS), email.SerieRPS, CInt(email.NumeroLote), True, dadosConfigurador.AmbienteProducao)
                Else
                    AtualizarStatusEmailEnviadoNotaFiscalSaida(codEmpresa, email.NumeroRPS, email.SerieRPS, True)
                End If

                ' -1 means no template, matching the check in InserirHistoricoEnvioEmail.
                Dim codInternoModeloEmail = If(modeloEmail Is Nothing, -1, modeloEmail.CodInterno)

                email.Mensagem = $"O status deste email foi atualizado manualmente pelo usuário {vNOMEUsuario}"
                email.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Informacao
                email.DataHoraProcesso = Now()
                email.ProcessoFinalizado = True
                email.Processo = processo
                email.Acao = acao
                InserirHistoricoEnvioEmail(codEmpresa, codInternoModeloEmail, email)
            Next
        End Sub

        ''' <summary>
        ''' Builds the filter from the notes' spreadsheet numbers and hands the joined SELECT, with
        ''' its [COLUNAS] token still in the text, to ConverteValorVariaveis to fill the template
        ''' variables.
        ''' </summary>
        Protected Overrides Sub SubstituirVariaveisModeloEmail(ByRef itemEnvioEmail As InfoEnvioEmail, notasServico As List(Of NotaDadosRelatorio))
            Dim listaPlanilhas = New List(Of String)
            For Each itemNota In notasServico
                listaPlanilhas.Add(itemNota.Planilha)
            Next

            Dim filtroVariaveis As String = $"NFS.Planílha IN ({String.Join(", ", listaPlanilhas)})"
            ' Counts invoice rows sharing the spreadsheets, to tell whether one spreadsheet covers
            ' several notes.
            Dim resultadoSelect As Integer = dCount("NúmeroNota", "NotasFiscaisSaída AS NFS", filtroVariaveis)

            ' Deixar o Select realizar a conversão para inteiro antes
            If listaPlanilhas.Count = 1 AndAlso resultadoSelect > 1 Then
                ' For example, spreadsheet 50 shared by notes 10 and 11 with note 10 requested
                ' gives "NFS.Planílha IN (50) AND NFS.NúmeroNota = 10".
                filtroVariaveis &= $" AND NFS.NúmeroNota = {notasServico(0).NumeroNota}"
            End If


            ' RPS is matched by company, number and series, and receivables and service orders by
            ' spreadsheet. Left joins keep notes that lack them.
            Dim sSelect = $"SELECT [COLUNAS]

                            FROM NotasFiscaisSaída   AS Nfs WITH (NOLOCK)         

                            INNER JOIN Empresas      AS E   WITH (NOLOCK) ON E.CodEmpresa                        = Nfs.Empresa       

                            INNER JOIN Clientes      AS Cli WITH (NOLOCK) ON Cli.CodCliente                      = Nfs.Cliente   

							LEFT  JOIN RPS                  WITH (NOLOCK) ON RPS.CodEmpresa                      = Nfs.Empresa                                               
                                                                         AND RPS.NumeroRPS                       = Nfs.NúmeroNota                                            
                                                                         AND RPS.SerieRPS                        = Nfs.Série     

                            LEFT  JOIN ContasReceber AS CR  WITH (NOLOCK) ON CR.Empresa                          = NFS.Empresa    
                                                                         AND CR.Planílha                         = NFS.Planílha
                                                                         

                            LEFT  JOIN OSs AS OS  WITH (NOLOCK)           ON OS.Empresa                          = NFS.Empresa 
                                                                         AND OS.Cliente                          = NFS.Cliente
                                                                         AND OS.PlaService                       = NFS.Planílha  

                            LEFT JOIN FormasPagto AS FP WITH (NOLOCK)     ON FP.CodFormaPagto                    = NFS.FormaPgto
                            WHERE {filtroVariaveis}"

            Try
                ConverteValorVariaveis(sSelect, notasServico, ObtemListaVariaveisModeloEmail(itemEnvioEmail), itemEnvioEmail)
            Catch ex As Exception
                ' Rewraps the error with this method's name for the caller.
                Throw New Exception(GetExceptionInfo(ex, "EnvioEmailNota.SubstituirVariaveisModeloEmail()"))
            End Try
        End Sub

        Private Sub ObterFiltroSQLSerie(ByRef filtroSql As List(Of String))
            ' Single quotes are doubled before the series goes inside the SQL literal; a Nothing
            ' series becomes empty.
            Dim serieSegura As String = If(SerieRps, String.Empty).Replace("'", "''")
            If Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe Then
                filtroSql.Add($"RPS.SerieRps = '{serieSegura}'")
            ElseIf Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso Then
                filtroSql.Add($"Nfs.Série = '{serieSegura}'")
            Else
                Throw New Exception("Opção de processo inválida.")
            End If

        End Sub

        ''' <summary>
        ''' Company, standard and boleto-type filters always apply, followed by either a date range
        ''' or a number range and then the optional series, client, sent and cancelled filters. The
        ''' confirmed-entry text ends in AND and is placed before the joined conditions.
        ''' </summary>
        Protected Overrides Function ObterFiltroSQL() As String
            Dim filtroSql As New List(Of String)
            Dim filtroSqlPadrao As String = String.Empty

            ObterFiltroSQLEmpresa(filtroSql)
            ObterFiltroSQLPadrao(filtroSql)
            ObterFiltroSQLTipoEnvioBoleto(filtroSql)

            ' A positive final number switches from the date range to the number range; only one
            ' of the two is ever added.
            If NumeroFinal <= 0 Then
                ObterFiltroSQLData(filtroSql)
            End If

            If NumeroFinal > 0 Then
                ObterFiltroSQLNumero(filtroSql)
            End If

            If Not String.IsNullOrWhiteSpace(SerieRps) Then
                ObterFiltroSQLSerie(filtroSql)
            End If

            If CodCliente > 0 Then
                ObterFiltroSQLCliente(filtroSql)
            End If

            If Not ListarDocumentosEnviados Then
                ObterFiltroSQLListarDocumentosEnviados(filtroSql)
            End If

            If Not ListarDocumentosCancelados Then
                ObterFiltroSQLListarDocumentosCancelados(filtroSql)
            End If

            If Not TipoLayoutBoleto.Equals(Enumeradores.TipoBoleto.Nenhum) And ListarSomenteComEntradaConfirmada Then
                filtroSqlPadrao = $"CR.EntradaConfirmada IS NOT NULL AND"
            End If

            If filtroSql.Count = 0 Then
                Return String.Empty
            Else
                Return $"WHERE {filtroSqlPadrao} {String.Join(vbNewLine & "   AND ", filtroSql)}{vbNewLine}"
            End If
        End Function

        ''' <summary>
        ''' The company column depends on the process; a non-positive company throws before any
        ''' query.
        ''' </summary>
        Protected Overrides Sub ObterFiltroSQLEmpresa(ByRef filtroSql As List(Of String))
            If CodEmpresa > 0 Then
                If Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe Then
                    filtroSql.Add($"RPS.CodEmpresa = {CodEmpresa}")
                ElseIf Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso Then
                    filtroSql.Add($"NFS.Empresa = {CodEmpresa}")
                End If
            Else
                Throw New Exception("Empresa inválida.")
            End If
        End Sub

        Protected Overrides Sub ObterFiltroSQLCliente(ByRef filtroSql As List(Of String))
            filtroSql.Add($"NFS.Cliente = {CodCliente}")
        End Sub

        Protected Overrides Sub ObterFiltroSQLListarDocumentosEnviados(ByRef filtroSql As List(Of String))
            If Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe Then
                ' ISNULL treats rows with no sent flag as not sent.
                filtroSql.Add($" ISNULL(RPS.EmailEnviado, 0) = 0")
            ElseIf Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso Then
                filtroSql.Add(" ISNULL(Nfs.EmailEnviado, 0) = 0")
            Else
                Throw New Exception("Opção de processo inválida.")
            End If
        End Sub

        Protected Overrides Sub ObterFiltroSQLListarDocumentosCancelados(ByRef filtroSql As List(Of String))
            If Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe) Then
                ' NFS-e excludes cancellations on both the RPS and the invoice; receipts check
                ' only the invoice status.
                filtroSql.Add("RPS.StatusRPS <> 'C' AND Nfs.Status <> 'C'")
            ElseIf Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso) Then
                filtroSql.Add("Nfs.Status <> 'C'")
            Else
                Throw New Exception("Opção de processo inválida.")
            End If
        End Sub

        Protected Overrides Sub ObterFiltroSQLData(ByRef filtroSql As List(Of String))
            ' Ranges cover whole days, from 00:00:00 on the start date to 23:59:59 on the end
            ' date, so a single-day range includes all of that day.
            Select Case OpcaoFiltroData
                Case Enumeradores.TipoFiltroData.DataEmissaoNFSe
                    filtroSql.Add($"RPS.DataEmissaoNFSe BETWEEN '{DataInicial.ToString("yyyy-MM-dd 00:00:00")}' AND '{DataFinal.ToString("yyyy-MM-dd 23:59:59")}'")
                Case Enumeradores.TipoFiltroData.DataEmissaoRPS
                    filtroSql.Add($"NFS.DataEmissão BETWEEN '{DataInicial.ToString("yyyy-MM-dd 00:00:00")}' AND '{DataFinal.ToString("yyyy-MM-dd 23:59:59")}'")
                Case Enumeradores.TipoFiltroData.DataVencimentoDuplicata
                    filtroSql.Add($"CR.Vencimento BETWEEN '{DataInicial.ToString("yyyy-MM-dd 00:00:00")}' AND '{DataFinal.ToString("yyyy-MM-dd 23:59:59")}'")
                Case Else
                    Throw New Exception("Opção de filtro de data inválida.")
            End Select
        End Sub
        ''' <summary>
        ''' NFS-e requires an NFS-e number unless e-mailing by RPS. Receipts require a positive
        ''' rental value, and a zero note value unless the special rental series is used.
        ''' </summary>
        Private Sub ObterFiltroSQLPadrao(ByRef filtroSql As List(Of String))
            If Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe Then
                If Not dadosConfigurador.EmailRps Then
                    filtroSql.Add("RPS.NumeroNfse IS NOT NULL")
                End If
            ElseIf Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso Then
                filtroSql.Add("CAST(NFS.Locação AS DECIMAL(14, 2)) > 0 ")
                If Not dadosConfigurador.UsaSerieEspecialNfLocacao Then
                    filtroSql.Add("CAST(NFS.ValorNota AS DECIMAL(14, 2)) = 0")
                End If
            Else
                Throw New Exception("Opção de processo inválida.")
            End If
        End Sub

        Private Sub ObterFiltroSQLNumero(ByRef filtroSql As List(Of String))
            ' Bounds are inserted unquoted. The note number is cast to Int so the range compares
            ' numerically, not as text.
            Select Case OpcaoFiltroNumeracao
                Case Enumeradores.TipoFiltroNumeracao.NumeroNFSe
                    filtroSql.Add($"RPS.NumeroNFSe BETWEEN {NumeroInicial} AND {NumeroFinal}")
                Case Enumeradores.TipoFiltroNumeracao.NumeroRPS
                    filtroSql.Add($"CAST(NFS.NúmeroNota AS Int) BETWEEN {NumeroInicial} AND {NumeroFinal}")
                Case Enumeradores.TipoFiltroNumeracao.NumeroLote
                    filtroSql.Add($"RPS.NumeroLote BETWEEN {NumeroInicial} AND {NumeroFinal}")
                Case Enumeradores.TipoFiltroNumeracao.NumeroReciboLocacao
                    filtroSql.Add($"Nfs.NúmeroReciboLocação BETWEEN {NumeroInicial} AND {NumeroFinal}")
                Case Else
                    Throw New Exception("Opção de filtro de número inválida.")
            End Select
        End Sub

#End Region

    End Class
End Namespace
