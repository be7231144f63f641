' Builds and sends grouped-receivable e-mails, where one grouped receivable (a
' ContasReceberAgrupadas record) can cover several service notes, rental receipts and product
' notes. FiltrarDocumentos builds the where clause through ObterFiltroSQL and its helpers, loads
' the groups, keeps them in a field and turns each group that has service notes into one
' InfoEnvioEmail row. ProcessarDocumentosSelecionados finds each selected row's group again by
' sequence. It generates the boleto, XML, PDF, report and DANFE files, then prints and/or e-mails
' them and updates the sent status. It also adds a row to HistoricoEmailNFSe through
' InserirHistoricoEnvioEmail. AtribuirEmailEnviadoManualmente updates the same statuses and
' history without sending anything, so both later steps depend on FiltrarDocumentos having run
' first.
Imports System.IO
Imports BetterEditBox
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Namespace Controladores.Emails
Public Class EnvioEmailBoletoAgrupado
    Inherits EnvioEmail

    ''' <summary>
    ''' Groups from the last FiltrarDocumentos call. ProcessarDocumentosSelecionados and
    ''' AtribuirEmailEnviadoManualmente look rows up here by Sequencia, so a row whose group is
    ''' missing yields Nothing from Find.
    ''' </summary>
    Private _listaContasReceberAgrupadas As New List(Of ContasReceberAgrupadas)

    ''' <summary>
    ''' Reused across calls: FiltrarDocumentos clears it and returns this same list instance rather
    ''' than a new one.
    ''' </summary>
    Private _listaEnvioEmail As New List(Of InfoEnvioEmail)


    ''' <summary>
    ''' Produces one row per group with at least one service note; groups with none are skipped
    ''' entirely, even if they have receipts or product notes.
    ''' </summary>
    Protected Overrides Function FiltrarDocumentos() As List(Of InfoEnvioEmail)
        _listaEnvioEmail.Clear()

        WorkerConsulta.ReportProgress(0, "Consultando documentos.")
        _listaContasReceberAgrupadas = ContasReceberAgrupadas.ListarPlanilhasContasReceberAgrupadas(ObterFiltroSQL, CodEmpresa, ListarDocumentosCancelados)

        WorkerConsulta.ReportProgress(0, "Preparandando documentos.")

        ' Read once per call; the current user's copy addresses and copy preference are applied to
        ' every row built below.
        Dim dadosSenhas = Senhas.RetornaSenhas(vNOMEUsuario)

        For Each contaReceber In _listaContasReceberAgrupadas
            If contaReceber.NotasServico.Count > 0 Then
                Dim infoEnvioEmailBoleto As New InfoEnvioEmail

                With infoEnvioEmailBoleto
                    .Selecionado = True
                    ' SequeciaDocumento carries the group's Sequencia, which is the only link
                    ' later methods use to find the group again.
                    .SequeciaDocumento = contaReceber.Sequencia
                    .EnderecosCCO = dadosSenhas.EmailCopias
                    .EnviarDanfe = contaReceber.NotasProduto.Count > 0
                    .EnviarDanfce = contaReceber.NotasProdutoConsumidor.Count > 0
                    .DataEmissaoDuplicata = contaReceber.DataEmissaoDuplicata.ToString("dd/MM/yyyy HH:mm:ss")
                    .NumeroDuplicata = contaReceber.NumeroDuplicata

                    ' Client code, name and recipient addresses come only from the first service
                    ' note, so all notes in a group are treated as belonging to that client.
                    With contaReceber.NotasServico(0)
                        infoEnvioEmailBoleto.CodigoCliente = .ClienteCodigo
                        infoEnvioEmailBoleto.RazaoSocial = .ClienteRazao
                        infoEnvioEmailBoleto.EnderecosEmail = RetornarEmailsCliente(contaReceber.NotasServico(0))
                    End With

                    ' CC is the user's own address, added only when the configurator allows copies
                    ' and the user has copy enabled.
                    If dadosConfigurador.NaoEnviarCopiaEmail = False AndAlso dadosSenhas.CopiaEmail = True Then .EnderecosCC = dadosSenhas.Email

                    If ModeloEmail IsNot Nothing Then
                        .AssuntoEmail = ModeloEmail.Assunto
                        .MensagemEmail = ModeloEmail.MensagemEmail
                    End If

                    ' Each number is appended with a trailing ", " and the ends are trimmed
                    ' afterwards. For example, lots 12 and 13 give "12, 13, ", which becomes "12,
                    ' 13".
                    For Each notaFiscalServico In contaReceber.NotasServico
                        .NumeroLote &= String.Format("{0}, ", notaFiscalServico.NumeroLote)
                        .NumeroNFSe &= String.Format("{0}, ", notaFiscalServico.NumeroNFSe)
                        .NumeroRPS &= String.Format("{0}, ", notaFiscalServico.NumeroRPS)
                        .SerieRPS &= String.Format("{0}, ", notaFiscalServico.Serie)
                        .ChaveSigma &= String.Format("{0}, ", notaFiscalServico.ChaveSigma)
                    Next

                    For Each reciboLocacao In contaReceber.RecibosLocacao
                        .NumeroReciboLocacao &= String.Format("{0}, ", reciboLocacao.NumeroReciboLocacao)
                    Next

                    ' Trim only strips commas and spaces at the ends, so separators between values
                    ' stay.
                    .NumeroLote = .NumeroLote.Trim({","c, " "c})
                    .NumeroNFSe = .NumeroNFSe.Trim({","c, " "c})
                    .NumeroRPS = .NumeroRPS.Trim({","c, " "c})
                    .SerieRPS = .SerieRPS.Trim(",", " ")
                    .NumeroReciboLocacao = .NumeroReciboLocacao.Trim({","c, " "c})
                    .ChaveSigma = .ChaveSigma.Trim({","c, " "c})

                    ' List.Exists stops at the first note that returns True, so these Processar*
                    ' functions may not be called for every note in the group.
                    .EnviarXML = contaReceber.NotasServico.Exists(Function(x) ProcessarXMlNFSe(x))
                    .EnviarEspelhoNFSe = contaReceber.NotasServico.Exists(Function(x) ProcessarEspelhoNFSe(x))
                    .EnviarReciboLocacao = contaReceber.RecibosLocacao.Exists(Function(x) ProcessarPDFReciboLocacao(x))
                    .EnviarBoleto = contaReceber.NotasServico.Exists(Function(x) ProcessarBoleto(x, contaReceber.PlanilhaContasReceber))

                    ' Marks the row as a resend when any service note or rental receipt in the
                    ' group already has EmailEnviado set; AtribuirEmailEnviadoManualmente drops
                    ' such rows.
                    .Reenvio = contaReceber.NotasServico.Exists(Function(x) x.EmailEnviado = True) OrElse contaReceber.RecibosLocacao.Exists(Function(x) x.EmailEnviado = True)
                    .Planilha = contaReceber.PlanilhaContasReceber
                End With

                _listaEnvioEmail.Add(infoEnvioEmailBoleto)
            End If
        Next

        Return _listaEnvioEmail
    End Function


    ''' <summary>
    ''' Handles only rows with Selecionado set, one at a time. Each row ends with a history record
    ''' and is unselected, whether it succeeded or was skipped after generation. Rows skipped by the
    ''' early checks are unselected without history.
    ''' </summary>
    Protected Overrides Async Sub ProcessarDocumentosSelecionados(ListaEnvioEmails As List(Of InfoEnvioEmail))
        Dim listaEnvioEmailBoletosSelecionados = ListaEnvioEmails.Where(Function(x) x.Selecionado).ToList

        Dim qtdDocumentosSelecionados As Integer = listaEnvioEmailBoletosSelecionados.Count

        Dim itemAtualSelecionado As Integer = 0
        Dim dadosEmailPadrao = Senhas.RetornaSenhas(vNOMEUsuario)

        For Each infoEnvioEmailBoleto In listaEnvioEmailBoletosSelecionados

            infoEnvioEmailBoleto.LimparMensagem()

            itemAtualSelecionado += 1
            ' Progress text "current/total", for example "3/7" for the third of seven selected
            ' rows.
            _msgProgresso = String.Format("{0}/{1}", itemAtualSelecionado, qtdDocumentosSelecionados)

            AtualizarWorkerProcessamentoNotas($"Processando documentos.{Constantes.QUEBRA_LINHA}{Constantes.QUEBRA_LINHA}Item {infoEnvioEmailBoleto.SequeciaDocumento}")

            ' Precondition: FiltrarDocumentos must have filled _listaContasReceberAgrupadas with a
            ' group whose Sequencia matches this row.
            Dim contasReceberAgrupadas = _listaContasReceberAgrupadas.Find(Function(x) x.Sequencia = infoEnvioEmailBoleto.SequeciaDocumento)
            Dim notaFiscalServico = contasReceberAgrupadas.NotasServico(0)

            ' True for both EnviarEmail and EnviarEmailImprimirArquivoPDF. The client and server
            ' checks below apply only then, so print-only and save actions skip them.
            Dim acaoEnviarEmail As Boolean = Acao.Equals(Enumeradores.AcaoTelaEmail.EnviarEmail) OrElse Acao.Equals(Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF)

            ' A client flagged not to receive boletos stops the row before any file is generated.
            If acaoEnviarEmail AndAlso notaFiscalServico.ClienteEnviaBoleto = False Then

                infoEnvioEmailBoleto.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "O cliente esta configurado para não enviar e-mail.")
                infoEnvioEmailBoleto.Selecionado = False
                Continue For

            ElseIf (acaoEnviarEmail AndAlso dadosConfigurador.UsaServidorEmail AndAlso String.IsNullOrWhiteSpace(dadosEmailPadrao.Email)) Then

                infoEnvioEmailBoleto.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "O Service NFS-e esta configurado para usar o ServiceMailServer, porém o usuário atual não possui um e-mail informado.")
                infoEnvioEmailBoleto.Selecionado = False
                Continue For
            End If

            ' EmailRps chooses the RPS folder, otherwise the NFS-e folder. If the chosen path is
            ' blank, ArquivosNFSe under the application folder is used.
            Dim diretorioArquivosNFSe = If(dadosConfigurador.EmailRps, vPastaRPS, vPastaNFSe)
            Dim diretorio = If(Not String.IsNullOrWhiteSpace(diretorioArquivosNFSe), diretorioArquivosNFSe, Path.Combine(Application.StartupPath, "ArquivosNFSe"))

            If Not Directory.Exists(diretorio) Then
                Directory.CreateDirectory(diretorio)
            End If

            Dim listaBoletos As New List(Of Boleto)
            ' Fills listaBoletos with the boleto records and returns the generated boleto paths.
            ' The paths are attached later, and the records drive the receivable updates at the
            ' end.
            Dim diretorioBoletos = GerarLayoutBoleto(infoEnvioEmailBoleto, notaFiscalServico, listaBoletos, contasReceberAgrupadas.PlanilhaContasReceber, "")


            Dim validacaoEmail As New ValidacaoEmail(notaFiscalServico.NumeroRPS, notaFiscalServico.ClienteCodigo, notaFiscalServico.ClienteRazao, contasReceberAgrupadas.PlanilhaContasReceber) With {
                .CodigoEmpresa = CodEmpresa,
                .SerieNota = notaFiscalServico.SerieRPS,
                .EmailTomador = infoEnvioEmailBoleto.EnderecosEmail,
                .EnviarEmail = acaoEnviarEmail,
                .DiretorioBoletos = diretorioBoletos
                }

            ' ValidarEmail receives the row itself, so a False result leaves any message it added
            ' there; the row is then skipped.
            If validacaoEmail.ValidarEmail(TipoLayoutBoleto, infoEnvioEmailBoleto) = False Then
                infoEnvioEmailBoleto.Selecionado = False
                Continue For
            End If

            Dim listaDanfeGerar = NotaProduto.GerarDanfe(contasReceberAgrupadas.NotasProduto, diretorio)
            Dim listaDanfeConsumidorGerar = NotaProduto.GerarDanfce(contasReceberAgrupadas.NotasProdutoConsumidor, diretorio)

            Dim listaArquivosEmail As New List(Of String)

            ' No As clause and the same name as the earlier local, so this loop reuses that
            ' variable, which holds the last service note when the loop ends.
            For Each notaFiscalServico In contasReceberAgrupadas.NotasServico

                ' In RPS mode a note without an NFS-e number is named by its note number instead.
                Dim nomeArquivo = If(dadosConfigurador.EmailRps AndAlso String.IsNullOrWhiteSpace(notaFiscalServico.NumeroNFSe), notaFiscalServico.NumeroNota, notaFiscalServico.NumeroNFSe)
                ' Optional suffix with the client's corrected name, cut to 100 characters by Left.
                ' For example, NFS-e 1234 for client "Cliente Exemplo" gives "1234_Cliente
                ' Exemplo"; other options leave just the number.
                Select Case dadosConfigurador.NomenclaturaDosArquivos
                Case Enumeradores.NomenclaturaDosArquivos.NumeroNotaNomeCliente
                    nomeArquivo &= $"_{Left(CorrigeNomeArquivo(notaFiscalServico.ClienteRazaoSocial), 100)}"

                Case Enumeradores.NomenclaturaDosArquivos.NumeroNotaNomeFantasiaCliente
                    nomeArquivo &= $"_{Left(CorrigeNomeArquivo(notaFiscalServico.ClienteNomeFantasia), 100)}"
                End Select


                listaArquivosEmail.Add(GerarArquivoXML(diretorio, nomeArquivo, notaFiscalServico))
                listaArquivosEmail.Add(GerarEspelhoPDF(infoEnvioEmailBoleto, diretorio, nomeArquivo, notaFiscalServico, False))

                listaArquivosEmail.Add(GerarRelatorioGestaoRisco(vPastaRelatorioGestaoRisco, notaFiscalServico, infoEnvioEmailBoleto))

                listaArquivosEmail.Add(GerarRelatorioCriticaOS(vPastaRelatorioCriticaOS, notaFiscalServico, infoEnvioEmailBoleto))
            Next

            For Each reciboLocacao In contasReceberAgrupadas.RecibosLocacao
                ' Rental receipts are added after the per-note files and before boletos and
                ' DANFEs, so attachments and prints follow this order.
                listaArquivosEmail.Add(GerarLayoutReciboPDF(infoEnvioEmailBoleto, reciboLocacao, ""))
            Next

            listaArquivosEmail.AddRange(diretorioBoletos)

            listaArquivosEmail.AddRange(listaDanfeGerar)
            listaArquivosEmail.AddRange(listaDanfeConsumidorGerar)

            ' Drops every path that does not point to an existing file, so only files actually on
            ' disk are printed or attached.
            listaArquivosEmail.RemoveAll(Function(x) Not File.Exists(x))

            Dim emailEnviado As Boolean = False
            Dim arquivosImpressos As Boolean = False

            ' Printing runs for ImprimirArquivoPDF and EnviarEmailImprimirArquivoPDF, before any
            ' e-mail is sent.
            If Acao = Enumeradores.AcaoTelaEmail.ImprimirArquivoPDF OrElse Acao = Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF Then

                Try
                    AtualizarWorkerProcessamentoNotas($"Imprimindo Arquivos PDF.{Constantes.QUEBRA_LINHA}{Constantes.QUEBRA_LINHA}Item {infoEnvioEmailBoleto.SequeciaDocumento}")
                    arquivosImpressos = ImprimirArquivos(listaArquivosEmail)

                    ' A False result replaces Mensagem outright and sets the type to Erro, while
                    ' an exception instead appends a message through AdicionarMensagem.
                    If arquivosImpressos = False Then
                        infoEnvioEmailBoleto.Mensagem = "Não Foi Possível realizar a impressão dos boletos, Possíveis Causas:" & $"{Constantes.QUEBRA_LINHA} - Impressora não está configurada corretamente." & $"{Constantes.QUEBRA_LINHA} - Adobe Reader não está instalado."
                        infoEnvioEmailBoleto.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
                    End If
                Catch ex As Exception
                    infoEnvioEmailBoleto.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Erro, "Não foi possível imprimir o(s) documento(s)." & $"{Constantes.QUEBRA_LINHA}" & $"Mensagem: {ex.Message}")
                End Try

                ' Caso a ação 'ImprimirArquivoPDF', o e-mail com o(s) Boleto(s) é "Enviado".
                emailEnviado = arquivosImpressos AndAlso diretorioBoletos.Count > 0
            End If

            Dim emailEnviadoSucesso As Boolean = False
            Dim boletoEnviado As Boolean = False

            ' emailEnviadoSucesso and boletoEnviado stay False unless an e-mail action is chosen,
            ' and only a successful send changes them.
            If acaoEnviarEmail Then
                AtualizarWorkerProcessamentoNotas($"Substituindo váriveis de e-mail.{Constantes.QUEBRA_LINHA}{Constantes.QUEBRA_LINHA}Item {infoEnvioEmailBoleto.SequeciaDocumento}")
                ' Template variables are resolved against every service note of the group before
                ' the signature is appended.
                SubstituirVariaveisModeloEmail(infoEnvioEmailBoleto, contasReceberAgrupadas.NotasServico)

                ' The user's signature text is converted to HTML and appended to the body, which
                ' is already substituted at this point.
                If ModeloEmail.IncluirAssinatura Then
                    With infoEnvioEmailBoleto
                        .MensagemEmail &= Funcoes.FormataTextoNormalEmHtml($"{Constantes.QUEBRA_LINHA}{dadosEmailPadrao.AssinaturaEmail}")
                    End With
                End If

                AtualizarWorkerProcessamentoNotas($"Enviando e-mail.{Constantes.QUEBRA_LINHA}{Constantes.QUEBRA_LINHA}Item {infoEnvioEmailBoleto.SequeciaDocumento}")
                Try
                    emailEnviadoSucesso = Await Funcoes.EnviarEmail(infoEnvioEmailBoleto.EnderecosEmail, infoEnvioEmailBoleto.AssuntoEmail, infoEnvioEmailBoleto.MensagemEmail, listaArquivosEmail, infoEnvioEmailBoleto.CodigoCliente, dadosConfigurador.UtilizarRotinaEmailService)
                Catch ex As Exception
                    emailEnviadoSucesso = False
                    infoEnvioEmailBoleto.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Erro, $"Não foi possível enviar o email.{Constantes.QUEBRA_LINHA}Mensagem: {ex.Message}{Constantes.QUEBRA_LINHA}Item {infoEnvioEmailBoleto.SequeciaDocumento}")
                End Try

                ' Status updates run only after a successful send. Service notes are keyed by
                ' company, RPS number, series and lot, with Val turning the text fields into
                ' numbers. Rental receipts and product notes go through the outgoing-invoice
                ' update.
                If emailEnviadoSucesso Then

                    For Each notaServico In contasReceberAgrupadas.NotasServico
                        Funcoes.AtualizarStatusEmailEnviado(notaServico.EmpresaCodigo, Val(notaServico.NumeroRPS), notaServico.SerieRPS, Val(notaServico.NumeroLote), True, True)
                    Next

                    For Each reciboLocacao In contasReceberAgrupadas.RecibosLocacao
                        Funcoes.AtualizarStatusEmailEnviadoNotaFiscalSaida(reciboLocacao.EmpresaCodigo, Val(reciboLocacao.NumeroNota), reciboLocacao.Serie, True)
                    Next

                    For Each notaProduto In contasReceberAgrupadas.NotasProduto
                        Funcoes.AtualizarStatusEmailEnviadoNotaFiscalSaida(CodEmpresa, notaProduto.Numero, notaProduto.Serie, True)
                    Next

                    Funcoes.AdicionarEmailEnviado(contasReceberAgrupadas.NotasServico(0).ClienteCodigo, infoEnvioEmailBoleto.EnderecosEmail, vNOMEUsuario, infoEnvioEmailBoleto.AssuntoEmail)
                End If

                ' True only when boleto files were produced and the e-mail went out.
                boletoEnviado = diretorioBoletos.Count > 0 AndAlso emailEnviadoSucesso
            End If

            ' With _utilizaBucket set, every file now in the output folder and both report folders
            ' goes through ValidaRegistroArquivo and is then deleted. This applies to the whole
            ' folder, not only this row's files, and repeats for each row.
            If _utilizaBucket Then
                For Each arquivoSalvo As String In Directory.GetFiles(diretorio)
                    ValidaRegistroArquivo(arquivoSalvo, arquivoSalvo, True)
                    If File.Exists(arquivoSalvo) Then
                        File.Delete(arquivoSalvo)
                    End If
                Next

                For Each arquivoGestaoRisco As String In Directory.GetFiles(vPastaRelatorioGestaoRisco)
                    ValidaRegistroArquivo(arquivoGestaoRisco, arquivoGestaoRisco, True)
                    If File.Exists(arquivoGestaoRisco) Then
                        File.Delete(arquivoGestaoRisco)
                    End If
                Next

                For Each arquivoRelatorioCriticaOs In Directory.GetFiles(vPastaRelatorioCriticaOS)
                    ValidaRegistroArquivo(arquivoRelatorioCriticaOs, arquivoRelatorioCriticaOs, True)
                    If File.Exists(arquivoRelatorioCriticaOs) Then
                        File.Delete(arquivoRelatorioCriticaOs)
                    End If
                Next
            End If
            AtualizarWorkerProcessamentoNotas($"Atualizando informações.{Constantes.QUEBRA_LINHA}{Constantes.QUEBRA_LINHA}Item {infoEnvioEmailBoleto.SequeciaDocumento}")

            ' Receivables are updated when boletos were printed (emailEnviado) or e-mailed. The
            ' "Duplicata enviada para" note is written only for an e-mailed boleto with a
            ' non-blank recipient; otherwise an empty text is passed.
            If emailEnviado OrElse boletoEnviado Then
                For Each boleto In listaBoletos
                    Dim InfoLayoutInformacao As String = String.Empty
                    If boletoEnviado AndAlso String.IsNullOrWhiteSpace(infoEnvioEmailBoleto.EnderecosEmail) = False Then InfoLayoutInformacao = String.Format("<{0} {1}> Duplicata enviada para {2} pelo Service NFS-e", vNOMEUsuario, Now.ToString("dd/MM/yyyy HH:mm:ss"), infoEnvioEmailBoleto.EnderecosEmail)
                    Funcoes.AtualizarInformacoesContasReceber(boleto.CodInterno, InfoLayoutInformacao, True)
                Next
            End If

            infoEnvioEmailBoleto.Processo = Processo
            infoEnvioEmailBoleto.Acao = Acao
            ' Counts as finished when the e-mail went out or the files printed, and always for the
            ' SalvarArquivos action.
            infoEnvioEmailBoleto.ProcessoFinalizado = emailEnviadoSucesso OrElse arquivosImpressos OrElse Acao = Enumeradores.AcaoTelaEmail.SalvarArquivos

            Dim informacao = RetornaMensagemFinalizacaoProcesso(Acao, infoEnvioEmailBoleto.ProcessoFinalizado, arquivosImpressos, False)
            ' An unfinished row gets a Selecao-type message instead of Informacao.
            infoEnvioEmailBoleto.AdicionarMensagem(If(infoEnvioEmailBoleto.ProcessoFinalizado, Enumeradores.TipoInfoEnvioEmail.Informacao, Enumeradores.TipoInfoEnvioEmail.Selecao), informacao)
            ' The template code is -1 when no template is set, and InserirHistoricoEnvioEmail then
            ' leaves that column out.
            InserirHistoricoEnvioEmail(CodEmpresa, If(ModeloEmail Is Nothing, -1, ModeloEmail.CodInterno), infoEnvioEmailBoleto)

            infoEnvioEmailBoleto.Selecionado = False
        Next
    End Sub

    ''' <summary>
    ''' Builds a dictionary keyed by SQL parameter name and inserts it as one row into
    ''' HistoricoEmailNFSe. Optional keys are added only when they have a value, so absent ones are
    ''' left out of the insert.
    ''' </summary>
    Private Sub InserirHistoricoEnvioEmail(CodEmpresa As Integer, CodInternoModelo As Integer, infoEmail As InfoEnvioEmail)
        ' Address and subject columns are recorded only for the two e-mail actions, judged from
        ' the row's stored Acao.
        Dim EmailEnviado As Boolean = infoEmail.Acao = Enumeradores.AcaoTelaEmail.EnviarEmail OrElse infoEmail.Acao = Enumeradores.AcaoTelaEmail.EnviarEmailImprimirArquivoPDF

        Dim HistoricoEmailNFSe As New Dictionary(Of String, Object) From {{"@CodEmpresa", CodEmpresa},
                                                                           {"@CodCliente", infoEmail.CodigoCliente},
                                                                           {"@Processo", infoEmail.Processo},
                                                                           {"@Acao", infoEmail.Acao},
                                                                           {"@TipoMensagem", infoEmail.TipoInformacao},
                                                                           {"@DataHoraProcesso", infoEmail.DataHoraProcesso},
                                                                           {"@XMLEnviado", infoEmail.EnviarXML},
                                                                           {"@NFSeEnviada", infoEmail.EnviarEspelhoNFSe},
                                                                           {"@BoletoEnviado", infoEmail.EnviarBoleto},
                                                                           {"@ReciboLocacaoEnviado", infoEmail.EnviarReciboLocacao},
                                                                           {"@DanfeEnviada", infoEmail.EnviarDanfe},
                                                                           {"@ProcessoFinalizado", infoEmail.ProcessoFinalizado},
                                                                           {"@UsuarioProcesso", vNOMEUsuario},
                                                                           {"@Mensagem", infoEmail.Mensagem}}

        ' -1 is the value callers pass for "no template".
        If CodInternoModelo <> -1 Then HistoricoEmailNFSe.Add("@CodInternoModelo", CodInternoModelo)

        If EmailEnviado Then
            HistoricoEmailNFSe.Add("@AssuntoEmail", infoEmail.AssuntoEmail)
            HistoricoEmailNFSe.Add("@Email", infoEmail.EnderecosEmail)
            HistoricoEmailNFSe.Add("@CC", infoEmail.EnderecosCC)
            HistoricoEmailNFSe.Add("@CCO", infoEmail.EnderecosCCO)
        End If

        ' These hold the joined, comma-separated lists built in FiltrarDocumentos, so one history
        ' row covers the whole group.
        If String.IsNullOrWhiteSpace(infoEmail.NumeroLote) = False Then HistoricoEmailNFSe.Add("@NumeroLoteAgrupado", infoEmail.NumeroLote)
        If String.IsNullOrWhiteSpace(infoEmail.NumeroRPS) = False Then HistoricoEmailNFSe.Add("@NumeroRPSAgrupado", infoEmail.NumeroRPS)
        If String.IsNullOrWhiteSpace(infoEmail.NumeroNFSe) = False Then HistoricoEmailNFSe.Add("@NumeroNFSeAgrupado", infoEmail.NumeroNFSe)
        If String.IsNullOrWhiteSpace(infoEmail.NumeroReciboLocacao) = False Then HistoricoEmailNFSe.Add("@NumeroReciboLocacaoAgrupado", infoEmail.NumeroReciboLocacao)
        If String.IsNullOrWhiteSpace(infoEmail.NumeroDuplicata) = False Then HistoricoEmailNFSe.Add("@NumeroDuplicataAgrupada", infoEmail.NumeroDuplicata)
        If String.IsNullOrWhiteSpace(infoEmail.SerieRPS) = False Then HistoricoEmailNFSe.Add("@SerieRPS", infoEmail.SerieRPS)

        Try
            Funcoes.InsereValoresTabela(HistoricoEmailNFSe, "HistoricoEmailNFSe", Funcoes.strConn1)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Marks selected rows as sent without sending anything. It removes unselected and resend rows
    ''' from the caller's list itself, so the caller sees the list shrink.
    ''' </summary>
    Protected Overrides Sub AtribuirEmailEnviadoManualmente(listaEmails As List(Of InfoEnvioEmail), codEmpresa As Integer, modeloEmail As ModeloEmail, processo As Enumeradores.ProcessoEmailWhatsapp, acao As Enumeradores.AcaoTelaEmail)
        listaEmails.RemoveAll(Function(x) Not x.Selecionado)

        listaEmails.RemoveAll(Function(x) x.Reenvio)

        For Each infoEnvioEmailBoleto In listaEmails

            ' Same lookup and precondition as in ProcessarDocumentosSelecionados. The status
            ' updates match the ones after a successful send, but no sent-e-mail record is added
            ' here.
            Dim contasReceberAgrupadas = _listaContasReceberAgrupadas.Find(Function(x) x.Sequencia = infoEnvioEmailBoleto.SequeciaDocumento)

            For Each notaServico In contasReceberAgrupadas.NotasServico
                AtualizarStatusEmailEnviado(notaServico.EmpresaCodigo, Val(notaServico.NumeroRPS), notaServico.SerieRPS, Val(notaServico.NumeroLote), True, True)
            Next

            For Each reciboLocacao In contasReceberAgrupadas.RecibosLocacao
                AtualizarStatusEmailEnviadoNotaFiscalSaida(reciboLocacao.EmpresaCodigo, Val(reciboLocacao.NumeroNota), reciboLocacao.Serie, True)
            Next

            For Each notaProduto In contasReceberAgrupadas.NotasProduto
                AtualizarStatusEmailEnviadoNotaFiscalSaida(codEmpresa, notaProduto.Numero, notaProduto.Serie, True)
            Next

            Dim codInternoModelo As Integer = If(modeloEmail Is Nothing, -1, modeloEmail.CodInterno)
            ' Mensagem, type, time and the finished flag are set directly, so the history row
            ' records a manual, finished update by the current user.
            infoEnvioEmailBoleto.Mensagem = $"O status deste email foi atualizado manualmente pelo usuário {vNOMEUsuario}"
            infoEnvioEmailBoleto.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Informacao
            infoEnvioEmailBoleto.DataHoraProcesso = Now
            infoEnvioEmailBoleto.ProcessoFinalizado = True
            infoEnvioEmailBoleto.Processo = processo
            infoEnvioEmailBoleto.Acao = acao
            InserirHistoricoEnvioEmail(codEmpresa, codInternoModelo, infoEnvioEmailBoleto)
        Next
    End Sub


    ''' <summary>
    ''' Collects the planilha of each service note into an SQL IN list. For example, planilhas 101
    ''' and 102 give "CRA.Planílha IN (101, 102)". The query is passed with the [COLUNAS] token
    ''' still in it to ConverteValorVariaveis, together with the template's variables.
    ''' </summary>
    Protected Overrides Sub SubstituirVariaveisModeloEmail(ByRef itemEnvioEmail As InfoEnvioEmail, notasServico As List(Of NotaDadosRelatorio))

        Dim filtroPlanilhas As String = String.Empty

        For Each notaServico In notasServico
            filtroPlanilhas &= $"{notaServico.Planilha}, "
        Next

        filtroPlanilhas = filtroPlanilhas.Trim(" ", ",")

        Dim filtroSQL = $"CRA.Planílha IN ({filtroPlanilhas})"

        ' Counts outgoing invoices sharing these planilhas. With one service note but more than
        ' one invoice on its planilha, the filter is narrowed to that note's number so that the
        ' variables come from the right note.
        Dim contagemPlanilhas = Funcoes.dCount("NúmeroNota", "NotasFiscaisSaída AS NFS", $"NFS.Planílha IN ({filtroPlanilhas})")
        If notasServico.Count = 1 AndAlso contagemPlanilhas > 1 Then
            filtroSQL &= $" AND NFS.NúmeroNota = {notasServico(0).NumeroNota}"
        End If

        Dim _sqlVariavel = $"SELECT [COLUNAS]

    FROM NotasFiscaisSaída   AS Nfs WITH (NOLOCK)     

    INNER JOIN Empresas AS E WITH (NOLOCK) ON E.CodEmpresa = Nfs.Empresa  

    INNER JOIN Clientes AS Cli WITH (NOLOCK) ON Cli.CodCliente = Nfs.Cliente   

    LEFT JOIN RPS WITH (NOLOCK) ON RPS.CodEmpresa = Nfs.Empresa AND RPS.NumeroRPS = Nfs.NúmeroNota AND RPS.SerieRPS = Nfs.Série  

    LEFT JOIN ContasReceberAgrupadas AS CRA ON Nfs.Planílha = CRA.Planílha    

    LEFT JOIN ContasReceber AS CR  WITH (NOLOCK) ON CR.Empresa = CRA.Empresa AND CR.Planílha = CRA.DuplAgrupada

    LEFT JOIN OSs AS OS  WITH (NOLOCK) ON OS.Empresa = CRA.Empresa AND OS.Cliente = CRA.Cliente AND OS.PlaService = CRA.Planílha  

    LEFT JOIN FormasPagto AS FP WITH (NOLOCK) ON FP.CodFormaPagto = Nfs.FormaPgto
    WHERE {filtroSQL}"

        Try
            Dim listaVariavelPesquisar As List(Of String) = ObtemListaVariaveisModeloEmail(itemEnvioEmail)
            ConverteValorVariaveis(_sqlVariavel, notasServico, listaVariavelPesquisar, itemEnvioEmail)
        Catch ex As Exception
            ' Wraps any failure with this method's name through GetExceptionInfo and rethrows, so
            ' the caller's catch around the send is not reached for it.
            Throw New Exception(Funcoes.GetExceptionInfo(ex, "EnvioEmailBoletoAgrupado.SubstituirVariaveisModeloEmail()"))
        End Try
    End Sub

    ''' <summary>
    ''' Joins the collected conditions with AND on separate lines after WHERE. The entry-confirmed
    ''' condition is put before them with its own trailing AND, and only when a boleto layout is
    ''' chosen and ListarSomenteComEntradaConfirmada is set.
    ''' </summary>
    Protected Overrides Function ObterFiltroSQL() As String
        Dim filtroSql As New List(Of String)
        Dim filtroTipoEnvioBoleto As String = String.Empty

        ' ObterFiltroSQLEmpresa always adds a condition or throws, so the company filter is the
        ' first one in the list.
        ObterFiltroSQLEmpresa(filtroSql)
        ObterFiltroSQLData(filtroSql)
        ObterFiltroSQLTipoEnvioBoleto(filtroSql)

        ' The number filter is used only when NumeroFinal is above zero; a zero upper bound means
        ' no number filter.
        If NumeroFinal > 0 Then ObterFiltroSQLNumero(filtroSql)
        If CodCliente > 0 Then ObterFiltroSQLCliente(filtroSql)
        If ListarDocumentosEnviados = False Then ObterFiltroSQLListarDocumentosEnviados(filtroSql)
        If ListarDocumentosCancelados = False Then ObterFiltroSQLListarDocumentosCancelados(filtroSql)
        ' Outside RPS mode, only notes that already have an NFS-e number are listed.
        If dadosConfigurador.EmailRps = False Then ObterFiltroSQLApenasNotaComNfse(filtroSql)

        If TipoLayoutBoleto.Equals(Enumeradores.TipoBoleto.Nenhum) = False And ListarSomenteComEntradaConfirmada = True Then filtroTipoEnvioBoleto = "CRA.EntradaConfirmada IS NOT NULL AND"

        If filtroSql.Count = 0 Then Return String.Empty

        Return $"WHERE {filtroTipoEnvioBoleto} {String.Join($"{Constantes.QUEBRA_LINHA} AND ", filtroSql)}{Constantes.QUEBRA_LINHA}"
    End Function


    ''' <summary>
    ''' In RPS mode only the invoice status is checked; otherwise both the RPS and the invoice must
    ''' not be cancelled ('C').
    ''' </summary>
    Protected Overrides Sub ObterFiltroSQLListarDocumentosCancelados(ByRef filtroSql As List(Of String))
        If dadosConfigurador.EmailRps Then
            filtroSql.Add("NFS.Status <> 'C'")
        Else
            filtroSql.Add("RPS.StatusRPS <> 'C' AND Nfs.Status <> 'C'")
        End If
    End Sub
    Protected Overrides Sub ObterFiltroSQLEmpresa(ByRef filtroSql As List(Of String))
        ' A company code below 1 throws, which aborts the whole filter build and so the query.
        If CodEmpresa >= 1 Then
            filtroSql.Add($"CRA.Empresa = '{CodEmpresa}'")
        Else
            Throw New Exception("Empresa inválida.")
        End If
    End Sub

    Protected Overrides Sub ObterFiltroSQLCliente(ByRef filtroSql As List(Of String))
        filtroSql.Add($"CRA.Cliente = {CodCliente}")
    End Sub

    Private Sub ObterFiltroSQLApenasNotaComNfse(ByRef filtroSQL As List(Of String))
        filtroSQL.Add("RPS.NumeroNFSe IS NOT NULL")
    End Sub

    ''' <summary>
    ''' Only the duplicate-number option adds a condition; any other numbering option adds nothing
    ''' even when a range is set. BETWEEN is inclusive, so 10 to 20 includes both 10 and 20.
    ''' </summary>
    Private Sub ObterFiltroSQLNumero(ByRef filtroSql As List(Of String))
        If OpcaoFiltroNumeracao = Enumeradores.TipoFiltroNumeracao.NumeroDuplicata Then
            filtroSql.Add($"CRA.Número BETWEEN {NumeroInicial} AND {NumeroFinal}")
        End If
    End Sub

    ''' <summary>
    ''' The start is set to 00:00:00 and the end to 23:59:59, so the whole last day is included.
    ''' Filter options other than the two cases below add no date condition.
    ''' </summary>
    Protected Overrides Sub ObterFiltroSQLData(ByRef filtroSql As List(Of String))
        Dim DataInicialFormatada As String = DataInicial.ToString("yyyy-MM-dd 00:00:00")
        Dim DataFinalFormatada As String = DataFinal.ToString("yyyy-MM-dd 23:59:59")

        Select Case OpcaoFiltroData
            Case Enumeradores.TipoFiltroData.DataEmissaoDuplicata
                filtroSql.Add($"CRA.DataEmissão BETWEEN '{DataInicialFormatada}' AND '{DataFinalFormatada}'")
            Case Enumeradores.TipoFiltroData.DataVencimentoDuplicata
                filtroSql.Add($"CRA.Vencimento BETWEEN '{DataInicialFormatada}' AND '{DataFinalFormatada}'")
        End Select
    End Sub

    ''' <summary>
    ''' ISNULL treats a missing flag as not sent. The flag is read from the invoice in RPS mode and
    ''' from the RPS otherwise.
    ''' </summary>
    Protected Overrides Sub ObterFiltroSQLListarDocumentosEnviados(ByRef filtroSql As List(Of String))
        If dadosConfigurador.EmailRps Then
            filtroSql.Add("ISNULL(Nfs.EmailEnviado, 0) = 0")
        Else
            filtroSql.Add("ISNULL(RPS.EmailEnviado, 0) = 0")
        End If
    End Sub
End Class
End Namespace
