' Gathers documents of one company and sends them to customers over WhatsApp. The documents are
' service invoices (NFSe), standalone rental receipts, or grouped receivables with their boletos.
' FiltrarDocumentos builds a SQL filter from the inherited screen settings and loads the documents
' into the class's private lists. It then turns each document or group into an InfoEnvioEmail row.
' ProcessarDocumentosSelecionados and AtribuirEmailEnviadoManualmente later find their source data
' in those same lists by Sequencia, so FiltrarDocumentos must run first. For each selected row and
' distinct phone number, a SMSControle row is inserted, the attachments are written to a folder
' named after that row's code, the documents are marked as sent, and a history row is stored.
Imports System.IO
Imports System.Web
Imports ServiceNFSe.Controladores
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Controladores.Emails
    ''' <summary>
    ''' Has one override per step of the EnvioEmail flow: filtering, processing the selected rows,
    ''' manual status marking and template substitution. It also has one override per filter clause.
    ''' Every filter choice is made by Me.Processo, because each process queries different tables
    ''' and aliases: RPS, NFS, CR or CRA.
    ''' </summary>
    Public Class EnviarPeloWhatsapp
        Inherits EnvioEmail
        Implements IEnvioEmail

        Private ReadOnly _tipoXML As String = String.Empty
        ''' <summary>
        ''' Holds the notes loaded for the NFSe and rental receipt processes. The non-grouped
        ''' processing branch looks up each selected row in this list by Sequencia, so the list must
        ''' be loaded by FiltrarDocumentos beforehand.
        ''' </summary>
        Private _listaNotas As List(Of NotaDadosRelatorio) = Nothing
        ''' <summary>
        ''' One list instance is cleared and refilled on every FiltrarDocumentos call and is
        ''' returned by reference. The caller's grid list and this field are therefore the same
        ''' object.
        ''' </summary>
        Private _listaEnvioEmail As List(Of InfoEnvioEmail) = New List(Of InfoEnvioEmail)
        ''' <summary>
        ''' Holds the groups loaded for the grouped-boleto process. Processing and manual marking
        ''' both use Find on Sequencia against this list. A row whose group is no longer here cannot
        ''' be matched.
        ''' </summary>
        Private _listaContasReceberAgrupadas As List(Of ContasReceberAgrupadas) = New List(Of ContasReceberAgrupadas)

        ''' <summary>
        ''' Loads the documents for the current process and builds one selectable row per document
        ''' or group. The Enviar* flags on each row record which attachments exist for it, and later
        ''' processing reads those flags.
        ''' </summary>
        Protected Overrides Function FiltrarDocumentos() As List(Of InfoEnvioEmail)

            ' Clearing first keeps rows from an earlier query from being mixed with the new ones,
            ' because the same list object is reused.
            Me._listaEnvioEmail.Clear()
            Me.WorkerConsulta.ReportProgress(0, "Consultando documentos.")

            ' The NFSe and rental receipt processes both fill _listaNotas, just from different
            ' queries. The grouped process fills _listaContasReceberAgrupadas and passes along the
            ' flag for including cancelled documents.
            Select Case Me.Processo
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe
                    Me._listaNotas = NotaDadosRelatorio.ListarNotaDadosRelatorio(Me.CodEmpresa, Me.ObterFiltroSQL())

                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso
                    Me._listaNotas = NotaDadosRelatorio.ListarReciboLocacaoAvulso(Me.ObterFiltroSQL(), False)

                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados
                    Me._listaContasReceberAgrupadas = ContasReceberAgrupadas.ListarPlanilhasContasReceberAgrupadas(Me.ObterFiltroSQL(), Me.CodEmpresa, Me.ListarDocumentosCancelados)

            End Select

            Me.WorkerConsulta.ReportProgress(0, "Preparandando documentos.")

            ' Called with the current user name before any Processar* check runs on the loaded
            ' documents.
            Senhas.RetornaSenhas(Funcoes.vNOMEUsuario)

            ' Grouped process: each group of receivables becomes a single row that joins the
            ' numbers of all its service notes and rental receipts.
            If Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) Then

                For Each item In Me._listaContasReceberAgrupadas

                    ' Groups with no service note are skipped entirely. This matters because the
                    ' client, the first note and the duplicate code are all taken from
                    ' NotasServico(0).
                    If item.NotasServico.Count > 0 Then

                        Dim _infoEnvioEmail = New InfoEnvioEmail With
                        {
                            .Selecionado = True,
                            .SequeciaDocumento = item.Sequencia,
                            .EnviarDanfe = item.NotasProduto.Count > 0,
                            .EnviarDanfce = item.NotasProdutoConsumidor.Count > 0,
                            .DataEmissaoDuplicata = item.DataEmissaoDuplicata.ToString("dd/MM/yyyy HH:mm:ss"),
                            .NumeroDuplicata = item.NumeroDuplicata
                        }

                        ' The client code and name come only from the first service note. The code
                        ' assumes every note in a group belongs to the same client.
                        Dim primeiraNota = item.NotasServico(0)

                        _infoEnvioEmail.CodigoCliente = CInt(primeiraNota.ClienteCodigo)
                        _infoEnvioEmail.RazaoSocial = primeiraNota.ClienteRazao

                        If Me.ModeloEmail IsNot Nothing Then
                            _infoEnvioEmail.AssuntoEmail = Me.ModeloEmail.Assunto
                            _infoEnvioEmail.MensagemEmail = Me.ModeloEmail.MensagemEmail
                        End If

                        ' contatosCliente is overwritten on every pass of the loop below. The row
                        ' therefore keeps only the contacts of the last service note in the group.
                        Dim contatosCliente = String.Empty

                        For Each notaServico As NotaDadosRelatorio In item.NotasServico
                            contatosCliente = Me.RetornarContatosCliente(notaServico)
                            ' Each number is appended with a ", " separator. For example, notes 10
                            ' and 11 produce "10, 11, " here, which is trimmed to "10, 11" further
                            ' down.
                            _infoEnvioEmail.NumeroLote += String.Format("{0}, ", notaServico.NumeroLote)
                            _infoEnvioEmail.NumeroNFSe += String.Format("{0}, ", notaServico.NumeroNFSe)
                            _infoEnvioEmail.NumeroRPS += String.Format("{0}, ", notaServico.NumeroRPS)
                            _infoEnvioEmail.SerieRPS += String.Format("{0}, ", notaServico.Serie)
                            _infoEnvioEmail.ChaveSigma += String.Format("{0}, ", notaServico.ChaveSigma)
                        Next

                        For Each reciboLocacao In item.RecibosLocacao
                            _infoEnvioEmail.NumeroReciboLocacao += String.Format("{0}, ", reciboLocacao.NumeroReciboLocacao)
                        Next

                        ' Trimming commas and spaces from both ends removes the separator left
                        ' after the last item. The commas that remain between numbers later send
                        ' these values to the Agrupado history columns.
                        _infoEnvioEmail.NumeroLote = _infoEnvioEmail.NumeroLote.Trim(","c, " "c)
                        _infoEnvioEmail.NumeroNFSe = _infoEnvioEmail.NumeroNFSe.Trim(","c, " "c)
                        _infoEnvioEmail.NumeroRPS = _infoEnvioEmail.NumeroRPS.Trim(","c, " "c)
                        _infoEnvioEmail.SerieRPS = _infoEnvioEmail.SerieRPS.Trim(","c, " "c)
                        _infoEnvioEmail.NumeroReciboLocacao = _infoEnvioEmail.NumeroReciboLocacao.Trim(","c, " "c)
                        _infoEnvioEmail.ChaveSigma = _infoEnvioEmail.ChaveSigma.Trim(","c, " "c)

                        _infoEnvioEmail.EnderecosEmail = contatosCliente

                        ' List.Exists stops at the first note that returns True. A flag is set as
                        ' soon as one note in the group has that attachment, and the remaining
                        ' notes are not checked.
                        _infoEnvioEmail.EnviarXML = item.NotasServico.Exists(Function(x) Me.ProcessarXMlNFSe(x))
                        _infoEnvioEmail.EnviarEspelhoNFSe = item.NotasServico.Exists(Function(x) Me.ProcessarEspelhoNFSe(x))
                        _infoEnvioEmail.EnviarReciboLocacao = item.RecibosLocacao.Exists(Function(x) Me.ProcessarPDFReciboLocacao(x))
                        _infoEnvioEmail.EnviarBoleto = item.NotasServico.Exists(Function(x) Me.ProcessarBoleto(x, item.PlanilhaContasReceber))
                        ' The row counts as a resend if any service note or any rental receipt of
                        ' the group is already marked as sent.
                        _infoEnvioEmail.Reenvio = If(item.NotasServico.Exists(Function(x) x.EmailEnviado = True), True, item.RecibosLocacao.Exists(Function(x) x.EmailEnviado = True))
                        _infoEnvioEmail.Planilha = item.PlanilhaContasReceber

                        Me._listaEnvioEmail.Add(_infoEnvioEmail)

                    End If

                Next

            Else
                ' NFSe and rental receipt processes: one row per note. Each Processar* check is
                ' evaluated for that note alone, and the template subject and message are copied
                ' when a template is set.
                Me._listaNotas.ForEach(
                Sub(nota As NotaDadosRelatorio)
                    Dim contatosCliente = Me.RetornarContatosCliente(nota)
                    Dim _infoEnvioEmail = New InfoEnvioEmail With
                    {
                        .Selecionado = True,
                        .SequeciaDocumento = nota.Sequencia,
                        .NumeroLote = nota.NumeroLote,
                        .NumeroNFSe = nota.NumeroNFSe,
                        .NumeroRPS = nota.NumeroNota,
                        .SerieRPS = nota.Serie,
                        .NumeroReciboLocacao = nota.NumeroReciboLocacao,
                        .EnderecosEmail = contatosCliente,
                        .CodigoCliente = CInt(nota.ClienteCodigo),
                        .RazaoSocial = nota.ClienteRazao,
                        .Reenvio = nota.EmailEnviado,
                        .EnviarXML = Me.ProcessarXMlNFSe(nota),
                        .EnviarEspelhoNFSe = Me.ProcessarEspelhoNFSe(nota),
                        .EnviarBoleto = Me.ProcessarBoleto(nota, String.Empty),
                        .EnviarReciboLocacao = Me.ProcessarPDFReciboLocacao(nota),
                        .AssuntoEmail = If(Me.ModeloEmail IsNot Nothing, Me.ModeloEmail.Assunto, String.Empty),
                        .MensagemEmail = If(Me.ModeloEmail IsNot Nothing, Me.ModeloEmail.MensagemEmail, String.Empty),
                        .ChaveSigma = nota.ChaveSigma,
                        .DataEmissaoDuplicata = nota.DataEmissaoDuplicata,
                        .Planilha = nota.Planilha
                    }

                    Me._listaEnvioEmail.Add(_infoEnvioEmail)
                End Sub)

            End If

            Return Me._listaEnvioEmail

        End Function

        ''' <summary>
        ''' Works through the selected rows. For each one it collects phone numbers, fills in the
        ''' template, finds the receivable code, and then, per distinct phone number, queues a
        ''' message, writes the files, marks the documents as sent and logs history. Every row it
        ''' handles is unselected at the end.
        ''' </summary>
        Protected Overrides Sub ProcessarDocumentosSelecionados(ByVal listaEnvioEmails As List(Of InfoEnvioEmail))

            ' The count of selected rows feeds the progress text. For example, on the third of ten
            ' rows _msgProgresso becomes "3/10".
            Dim listaItensSelecionados = listaEnvioEmails.Where(Function(x) x.Selecionado = True).ToList
            Dim quantRegistros As Integer = listaItensSelecionados.Count
            Dim cont As Integer = 0

            ServiceNFSe.Models.Senhas.RetornaSenhas(ServiceNFSe.Util.Funcoes.vNOMEUsuario)

            If Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) Then

                For Each itemEnvioEmail In listaItensSelecionados

                    ' Clears the messages left from an earlier run, so the row shows only the
                    ' outcome of this run.
                    itemEnvioEmail.LimparMensagem()

                    cont = cont + 1
                    Me._msgProgresso = String.Format("{0}/{1}", cont, quantRegistros)

                    Me.AtualizarWorkerProcessamentoNotas(String.Format("Processando documentos.{0}{1}Item {2}", vbCrLf, vbCrLf, itemEnvioEmail.SequeciaDocumento))

                    ' Finds the group by the Sequencia stored on the row. This relies on
                    ' _listaContasReceberAgrupadas still holding the data from the
                    ' FiltrarDocumentos call that produced the row.
                    Dim itemListaNotasSelecionadas = Me._listaContasReceberAgrupadas.Find(Function(x) x.Sequencia = itemEnvioEmail.SequeciaDocumento)
                    ' Taking the first note is safe here because FiltrarDocumentos only created
                    ' rows for groups that have at least one service note.
                    Dim primeiraNota As NotaDadosRelatorio = itemListaNotasSelecionadas.NotasServico.Item(0)
                    Dim listaBoletos As List(Of Boleto) = New List(Of Boleto)
                    Dim listaCelulares As List(Of String) = New List(Of String)

                    ' There are up to three phone sources, each switched on by a setting. Each
                    ' value has parentheses, hyphens and spaces removed. For example, "(11)
                    ' 98765-4321" becomes "11987654321" before removerCaracteresEspeciais runs.
                    If UsaContatoDadosGerais Then
                        Dim _celular = Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("celular", "clientes", String.Format("CodCliente = '{0}'", itemEnvioEmail.CodigoCliente)).ToString.Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).Trim)

                        If Not String.IsNullOrWhiteSpace(_celular) Then listaCelulares.Add(_celular)
                    End If

                    ' The phone number printed on the note is read only from the first service
                    ' note of the group.
                    If UsaContatoNota AndAlso Not String.IsNullOrWhiteSpace(primeiraNota.NotaTelefone) Then
                        Dim _celular = Funcoes.removerCaracteresEspeciais(primeiraNota.NotaTelefone.Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).Trim)

                        If Not String.IsNullOrWhiteSpace(_celular) Then listaCelulares.Add(_celular)
                    End If

                    If UsaContatoCobrancaCliente Then
                        Dim _celular = Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("CelularCobrança", "clientes", String.Format("CodCliente = '{0}'", itemEnvioEmail.CodigoCliente)).ToString.Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).Trim)

                        If Not String.IsNullOrWhiteSpace(_celular) Then listaCelulares.Add(_celular)
                    End If

                    ' When no phone number is found, only an alert is added. Nothing is queued,
                    ' the documents are not marked as sent and no history is written, but the row
                    ' is still unselected.
                    If Not listaCelulares.Any Then
                        itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "Nenhum contato foi localizado.")
                    Else
                        ' Template variables are resolved against every service note of the group.
                        ' Only after that is the HTML converted into WhatsApp markup.
                        Me.SubstituirVariaveisModeloEmail(itemEnvioEmail, itemListaNotasSelecionadas.NotasServico)
                        itemEnvioEmail.MensagemEmail = Me.FormataTextoHtmlEmWhats(itemEnvioEmail.MensagemEmail)

                        ' First tries the receivable whose Número matches the first note's RPS
                        ' number. If nothing is found, the next line falls back to receivables
                        ' whose Planílha is the grouped duplicate of that RPS number.
                        Dim _codDuplicata = Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("codinterno", "ContasReceber", String.Format("Número = Convert(varchar, (select NumeroRPS from RPS where NumeroRPS = {0} and CodEmpresa = {1}))", primeiraNota.NumeroRPS, Me.CodEmpresa)).ToString.Trim)

                        _codDuplicata = If(Not String.IsNullOrEmpty(_codDuplicata), _codDuplicata, Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("CodInterno", "ContasReceber", String.Format("Planílha in (Select DuplAgrupada From ContasReceberAgrupadas Where Número = (Select NumeroRPS From RPS Where NumeroRPS = {0} and CodEmpresa = {1}))", primeiraNota.NumeroRPS, Me.CodEmpresa)).ToString.Trim))

                        ' Distinct prevents the same number, when it comes from two sources, from
                        ' receiving two messages. Each remaining number gets its own SMSControle
                        ' row, folder, files, status update and history row.
                        For Each Celular In listaCelulares.Distinct()
                            Dim _colunasValores As New Dictionary(Of String, Object) From
                        {
                            {"@CodCliente", itemEnvioEmail.CodigoCliente.ToString},
                            {"@Celular", Celular},
                            {"@Mensagem", itemEnvioEmail.MensagemEmail},
                            {"@DataGeração", Now},
                            {"@Status", "A"},
                            {"@CodDuplicata", _codDuplicata},
                            {"@Whats", "1"},
                            {"@Empresa", Funcoes.vCODEMPRESA},
                            {"@PrioridadeEnvio", "3"}
                        }

                            ServiceNFSe.Util.Funcoes.InsereValoresTabela(_colunasValores, "SMSControle", ServiceNFSe.Util.Funcoes.strConn1)

                            ' Reads back the newest SMSControle row for this client, phone number
                            ' and duplicate code. That is taken to be the row just inserted, and
                            ' its code names the folder.
                            Dim CodSms As String = Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("CodInterno", "SMSControle", String.Format("CodCliente = {0} And Celular = '{1}' And CodDuplicata = '{2}' Order by DataGeração Desc", itemEnvioEmail.CodigoCliente, Celular, _codDuplicata)).ToString.Trim)

                            ' The base folder is read from the DadosEntidades row with CodEntidade
                            ' 252. It is read again for every phone number.
                            Dim caminhoSalvarXML = ServiceNFSe.Util.Funcoes.removerCaracteresEspeciais(ServiceNFSe.Util.Funcoes.pesquisa("descreve", "DadosEntidades", "CodEntidade = 252").ToString.Trim)

                            ' Without a base folder, the GoTo jumps to SemPasta. File generation,
                            ' status updates and history are skipped for this number, and the loop
                            ' moves on to the next one.
                            If String.IsNullOrWhiteSpace(caminhoSalvarXML) Then
                                itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "O caminho da pasta não foi localizado.")

                                GoTo SemPasta
                            End If

                            ' The folder is named after the SMSControle code padded to ten digits.
                            ' For example, code "57" gives "\Whats0000000057\" under the base
                            ' folder.
                            caminhoSalvarXML = caminhoSalvarXML + String.Format("\Whats{0}\", CodSms.PadLeft(10, "0"c)).Replace("\\", "\")

                            ' Creates the message folder on first use. Every generator below
                            ' writes into it.
                            If Not Directory.Exists(caminhoSalvarXML) Then
                                Directory.CreateDirectory(caminhoSalvarXML)
                            End If

                            ' Unlike the single-note branch, this branch generates the XML, the
                            ' PDF mirror and both reports for every service note without checking
                            ' the row's Enviar* flags.
                            For Each NotaServico In itemListaNotasSelecionadas.NotasServico
                                ' The file name is the NFSe number. When the configuration allows
                                ' sending by RPS and no NFSe number exists yet, the RPS number is
                                ' used instead. The naming setting may then add "_" and a client
                                ' name cut to 100 characters, for example "1234_CLIENTE LTDA".
                                Dim nomeArquivo = If(Funcoes.dadosConfigurador.EmailRps AndAlso String.IsNullOrWhiteSpace(NotaServico.NumeroNFSe), NotaServico.NumeroNota, NotaServico.NumeroNFSe)

                                Select Case Funcoes.dadosConfigurador.NomenclaturaDosArquivos
                                    Case Enumeradores.NomenclaturaDosArquivos.NumeroNota : nomeArquivo += String.Format("_{0}", Strings.Left(Funcoes.CorrigeNomeArquivo(NotaServico.ClienteRazaoSocial), 100))
                                    Case Enumeradores.NomenclaturaDosArquivos.NumeroNotaNomeFantasiaCliente : nomeArquivo += String.Format("_{0}", Strings.Left(Funcoes.CorrigeNomeArquivo(NotaServico.ClienteNomeFantasia), 100))
                                End Select

                                Me.GerarArquivoXML(caminhoSalvarXML, nomeArquivo, NotaServico)

                                Me.GerarEspelhoPDF(itemEnvioEmail, caminhoSalvarXML, nomeArquivo, NotaServico, False)

                                Me.GerarRelatorioGestaoRisco(caminhoSalvarXML, NotaServico, itemEnvioEmail)

                                Me.GerarRelatorioCriticaOS(caminhoSalvarXML, NotaServico, itemEnvioEmail)
                            Next

                            ' Rental receipts, the group boleto, the DANFE of product notes and
                            ' the DANFCE of consumer notes all go into the same message folder.
                            For Each reciboLocacao In itemListaNotasSelecionadas.RecibosLocacao : Me.GerarLayoutReciboPDF(itemEnvioEmail, reciboLocacao, caminhoSalvarXML) : Next

                            Me.GerarLayoutBoleto(itemEnvioEmail, primeiraNota, listaBoletos, itemListaNotasSelecionadas.PlanilhaContasReceber, caminhoSalvarXML)

                            'Danfe 
                            Models.NotaProduto.GerarDanfe(itemListaNotasSelecionadas.NotasProduto, caminhoSalvarXML)

                            'Danfce 
                            Models.NotaProduto.GerarDanfce(itemListaNotasSelecionadas.NotasProdutoConsumidor, caminhoSalvarXML)

                            Me.AtualizarWorkerProcessamentoNotas(String.Format("Atualizando informações.{0}{1}Item {2}", vbCrLf, vbCrLf, itemEnvioEmail.SequeciaDocumento))

                            ' Each document in the group is marked as sent. Val turns text numbers
                            ' such as "000123" into 123, and text that is not numeric becomes 0.
                            For Each NotaServico In itemListaNotasSelecionadas.NotasServico
                                Funcoes.AtualizarStatusEmailEnviado(CInt(NotaServico.EmpresaCodigo),
                                                                    CInt(Val(NotaServico.NumeroRPS)),
                                                                    NotaServico.SerieRPS,
                                                                    CInt(Val(NotaServico.NumeroLote)),
                                                                    True, True)
                            Next

                            For Each notaProduto In itemListaNotasSelecionadas.NotasProduto
                                Funcoes.AtualizarStatusEmailEnviadoNotaFiscalSaida(Me.CodEmpresa, notaProduto.Numero, notaProduto.Serie, True)
                            Next

                            For Each notaFiscalSaidaRecibo In itemListaNotasSelecionadas.RecibosLocacao
                                Funcoes.AtualizarStatusEmailEnviadoNotaFiscalSaida(CInt(notaFiscalSaidaRecibo.EmpresaCodigo), CStr(Val(notaFiscalSaidaRecibo.NumeroNota)), notaFiscalSaidaRecibo.Serie, True)
                            Next

                            ' The row is stamped with the current process and action.
                            ' ProcessoFinalizado is set to True just above, so the finalization
                            ' message is always added as Informacao.
                            itemEnvioEmail.Processo = Me.Processo
                            itemEnvioEmail.Acao = Me.Acao
                            itemEnvioEmail.ProcessoFinalizado = True

                            Dim msgFinalizacao = Me.RetornaMensagemFinalizacaoProcesso(Me.Acao, itemEnvioEmail.ProcessoFinalizado, True, True)

                            itemEnvioEmail.AdicionarMensagem(If(itemEnvioEmail.ProcessoFinalizado, Enumeradores.TipoInfoEnvioEmail.Informacao, Enumeradores.TipoInfoEnvioEmail.Erro), msgFinalizacao)
                            ' A history row is written for each phone number that got a folder.
                            ' The template code -1 stands for "no template" and keeps the column
                            ' out of the insert.
                            Me.InserirHistoricoEnvioEmail(Me.CodEmpresa, If(Me.ModeloEmail Is Nothing, -1, Me.ModeloEmail.CodInterno), itemEnvioEmail)
' SemPasta is reached both by the GoTo on a missing folder and by normal fall-through. Either way,
' control goes on to the next phone number.
SemPasta:

                        Next
                    End If

                    ' Unselecting the row keeps a repeated processing call from handling it again.
                    itemEnvioEmail.Selecionado = False
                Next
            Else
                ' NFSe and rental receipt processes: each selected row maps to one note in
                ' _listaNotas.
                listaItensSelecionados.ForEach(
                        Sub(itemEnvioEmail As InfoEnvioEmail)
                            itemEnvioEmail.LimparMensagem()
                            Dim processoGerado As Boolean = False

                            Dim listaBoletos As New List(Of ServiceNFSe.Models.Boleto)

                            'Separado aqui o objetivo é localizar nos dados já baixados e entao processar as informações
                            Dim itemListaNotasSelecionadas = Me._listaNotas.Where(Function(dadosNota) dadosNota.Sequencia = itemEnvioEmail.SequeciaDocumento).FirstOrDefault()

                            cont = cont + 1
                            Me._msgProgresso = String.Format("{0}/{1}", cont, quantRegistros)
                            ' The note object itself is placed in the progress text, so what shows
                            ' there is its ToString result.
                            Me.AtualizarWorkerProcessamentoNotas(String.Format("Processando documentos.{0}{1}{2}", vbCrLf, vbCrLf, itemListaNotasSelecionadas))

                            ' If no loaded note has the row's Sequencia, only an alert is added
                            ' and nothing is generated.
                            If itemListaNotasSelecionadas Is Nothing Then
                                itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "O registro não foi encontrado na lista.")
                            Else
                                ' Same naming rule as the grouped branch: the NFSe number, or the
                                ' RPS number when sending by RPS and no NFSe number exists, plus
                                ' an optional client-name suffix of up to 100 characters.
                                Dim nomeArquivo = If(Funcoes.dadosConfigurador.EmailRps AndAlso String.IsNullOrWhiteSpace(itemListaNotasSelecionadas.NumeroNFSe), itemListaNotasSelecionadas.NumeroNota, itemListaNotasSelecionadas.NumeroNFSe)

                                Select Case Funcoes.dadosConfigurador.NomenclaturaDosArquivos
                                    Case Enumeradores.NomenclaturaDosArquivos.NumeroNota : nomeArquivo += String.Format("_{0}", Strings.Left(Funcoes.CorrigeNomeArquivo(itemListaNotasSelecionadas.ClienteRazaoSocial), 100))
                                    Case Enumeradores.NomenclaturaDosArquivos.NumeroNotaNomeFantasiaCliente : nomeArquivo += String.Format("_{0}", Strings.Left(Funcoes.CorrigeNomeArquivo(itemListaNotasSelecionadas.ClienteNomeFantasia), 100))
                                End Select

                                Dim listaCelulares As New List(Of String)

                                If Me.UsaContatoDadosGerais Then
                                    Dim celularCliente = Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("celular", "clientes", String.Format("CodCliente = '{0}'", itemEnvioEmail.CodigoCliente)).ToString.Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).Trim)

                                    If Not String.IsNullOrWhiteSpace(celularCliente) Then listaCelulares.Add(celularCliente)

                                End If

                                ' Here the phone number printed on the note comes from the single
                                ' matched note.
                                If Me.UsaContatoNota AndAlso Not String.IsNullOrWhiteSpace(itemListaNotasSelecionadas.NotaTelefone) Then
                                    Dim celularNota = Funcoes.removerCaracteresEspeciais(itemListaNotasSelecionadas.NotaTelefone.Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).Trim)

                                    If Not String.IsNullOrWhiteSpace(celularNota) Then listaCelulares.Add(celularNota)

                                End If

                                If Me.UsaContatoCobrancaCliente Then
                                    Dim celularCobrancaCliente = Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("CelularCobrança", "clientes", String.Format("CodCliente = '{0}'", itemEnvioEmail.CodigoCliente)).ToString.Replace("(", String.Empty).Replace(")", String.Empty).Replace("-", String.Empty).Replace(" ", String.Empty).Trim)

                                    If Not String.IsNullOrWhiteSpace(celularCobrancaCliente) Then listaCelulares.Add(celularCobrancaCliente)

                                End If

                                If Not listaCelulares.Any Then
                                    itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "Nenhum contato foi localizado.")
                                Else
                                    ' The note is wrapped in a one-item list so the shared
                                    ' template substitution can receive it.
                                    Dim listaNotasSelecionadas As New List(Of NotaDadosRelatorio) From {itemListaNotasSelecionadas}

                                    Me.SubstituirVariaveisModeloEmail(itemEnvioEmail, listaNotasSelecionadas)
                                    itemEnvioEmail.MensagemEmail = Me.FormataTextoHtmlEmWhats(itemEnvioEmail.MensagemEmail)

                                    ' The receivable is found through the Planílha of the invoice
                                    ' with this RPS number, series and company. Single quotes in
                                    ' the series are doubled. The next line falls back to the
                                    ' grouped duplicate, as in the grouped branch.
                                    Dim _codDuplicata = Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("codinterno", "ContasReceber", String.Format("Planílha = (select Planílha from NotasFiscaisSaída where NúmeroNota = {0} and Série = '{1}' and Empresa = {2})", itemEnvioEmail.NumeroRPS, Replace(itemEnvioEmail.SerieRPS, "'", "''"), Me.CodEmpresa)).ToString.Trim)

                                    _codDuplicata = If(Not String.IsNullOrEmpty(_codDuplicata), _codDuplicata, Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("CodInterno", "ContasReceber", String.Format("Planílha in (Select DuplAgrupada From ContasReceberAgrupadas Where Número = (Select NumeroRPS From RPS Where NumeroRPS = {0} and CodEmpresa = {1}))", itemEnvioEmail.NumeroRPS, Me.CodEmpresa)).ToString.Trim))

                                    For Each Celular In listaCelulares.Distinct()
                                        Dim _colunasValores As New Dictionary(Of String, Object) From
                                    {
                                        {"@CodCliente", itemEnvioEmail.CodigoCliente.ToString},
                                        {"@Celular", Celular},
                                        {"@Mensagem", itemEnvioEmail.MensagemEmail},
                                        {"@DataGeração", Now},
                                        {"@Status", "A"},
                                        {"@CodDuplicata", _codDuplicata},
                                        {"@Whats", "1"},
                                        {"@Empresa", Funcoes.vCODEMPRESA},
                                        {"@PrioridadeEnvio", "3"}
                                    }

                                        ServiceNFSe.Util.Funcoes.InsereValoresTabela(_colunasValores, "SMSControle", ServiceNFSe.Util.Funcoes.strConn1)

                                        Dim CodSms As String = Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("CodInterno", "SMSControle", String.Format("CodCliente = {0} And Celular = '{1}' And CodDuplicata = '{2}' Order by DataGeração Desc", itemEnvioEmail.CodigoCliente, Celular, _codDuplicata)).ToString.Trim)

                                        Dim caminhoSalvarXML = Funcoes.removerCaracteresEspeciais(Funcoes.pesquisa("descreve", "DadosEntidades", "CodEntidade = 252").ToString.Trim)

                                        If String.IsNullOrWhiteSpace(caminhoSalvarXML) Then
                                            itemEnvioEmail.AdicionarMensagem(Enumeradores.TipoInfoEnvioEmail.Alerta, "O caminho da pasta não foi localizado.")

                                            GoTo SemPasta
                                        End If

                                        caminhoSalvarXML += String.Format("\Whats{0}\", CodSms.PadLeft(10, "0"c)).Replace("\\", "\")

                                        If Not Directory.Exists(caminhoSalvarXML) Then
                                            Directory.CreateDirectory(caminhoSalvarXML)
                                        End If

                                        ' In this branch, the XML, the mirror and the receipt are
                                        ' written only when the matching flag computed in
                                        ' FiltrarDocumentos is set. The receipt is always written
                                        ' for the rental receipt process.
                                        If itemEnvioEmail.EnviarXML Then
                                            'Enviar XML
                                            Me.GerarArquivoXML(caminhoSalvarXML, nomeArquivo, itemListaNotasSelecionadas)
                                        End If

                                        If itemEnvioEmail.EnviarEspelhoNFSe Then
                                            'Enviar Espelho NFSe
                                            Me.GerarEspelhoPDF(itemEnvioEmail, caminhoSalvarXML, nomeArquivo, itemListaNotasSelecionadas, processoGerado)
                                        End If

                                        If itemEnvioEmail.EnviarReciboLocacao OrElse Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso) Then
                                            'Enviar Recibo Locação
                                            Me.GerarLayoutReciboPDF(itemEnvioEmail, itemListaNotasSelecionadas, caminhoSalvarXML)
                                        End If

                                        ' The risk-management report, the OS critique report and
                                        ' the boleto layout are always requested, whatever the
                                        ' row's flags say.
                                        Me.GerarRelatorioGestaoRisco(caminhoSalvarXML, itemListaNotasSelecionadas, itemEnvioEmail)

                                        Me.GerarRelatorioCriticaOS(caminhoSalvarXML, itemListaNotasSelecionadas, itemEnvioEmail)

                                        Me.GerarLayoutBoleto(itemEnvioEmail, itemListaNotasSelecionadas, listaBoletos, String.Empty, caminhoSalvarXML)

                                        Me.AtualizarWorkerProcessamentoNotas(String.Format("Atualizando informações.{0}{1}{2}", vbCrLf, vbCrLf, itemListaNotasSelecionadas))

                                        ' Rental receipts are marked as sent on the invoice
                                        ' (NotasFiscaisSaída). NFSe rows are marked on the RPS by
                                        ' number, series and lot.
                                        If Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso) Then
                                            Funcoes.AtualizarStatusEmailEnviadoNotaFiscalSaida(CInt(itemListaNotasSelecionadas.EmpresaCodigo), CStr(Val(itemListaNotasSelecionadas.NumeroNota)), itemListaNotasSelecionadas.Serie, True)
                                        Else
                                            Funcoes.AtualizarStatusEmailEnviado(CInt(itemListaNotasSelecionadas.EmpresaCodigo), CInt(Val(itemListaNotasSelecionadas.NumeroRPS)), itemListaNotasSelecionadas.SerieRPS, CInt(Val(itemListaNotasSelecionadas.NumeroLote)), True, True)
                                        End If

                                        itemEnvioEmail.Processo = Me.Processo
                                        itemEnvioEmail.Acao = Me.Acao
                                        itemEnvioEmail.ProcessoFinalizado = True

                                        Dim msgFinalizacao = Me.RetornaMensagemFinalizacaoProcesso(Me.Acao, itemEnvioEmail.ProcessoFinalizado, True, True)

                                        itemEnvioEmail.AdicionarMensagem(If(itemEnvioEmail.ProcessoFinalizado, Enumeradores.TipoInfoEnvioEmail.Informacao, Enumeradores.TipoInfoEnvioEmail.Erro), msgFinalizacao)
                                        Me.InserirHistoricoEnvioEmail(Me.CodEmpresa, If(Me.ModeloEmail Is Nothing, -1, Me.ModeloEmail.CodInterno), itemEnvioEmail)
' Jump target for a missing folder. As in the grouped branch, the loop simply continues with the
' next phone number.
SemPasta:
                                    Next
                                End If
                            End If

                            ' The row is unselected whether it ended in an alert or was processed.
                            itemEnvioEmail.Selecionado = False
                        End Sub)
            End If

        End Sub

        ''' <summary>
        ''' Writes one HistoricoEmailNFSe row for a processed or manually marked row. Numbers that
        ''' are empty are left out, and numbers joined from a group go to their Agrupado columns.
        ''' </summary>
        Private Sub InserirHistoricoEnvioEmail(ByVal CodEmpresa As Integer, ByVal CodInternoModelo As Integer, ByVal infoEmail As InfoEnvioEmail)

            ' @Acao is always stored as "0", whatever the row's Acao value is. @EnviaWhatsapp "1"
            ' marks the row as a WhatsApp send. @Contatos holds the contacts gathered in
            ' FiltrarDocumentos, not the phone numbers that were messaged.
            Dim colunasValores As New Dictionary(Of String, Object) From
            {
                {"@CodEmpresa", CodEmpresa},
                {"@CodCliente", infoEmail.CodigoCliente},
                {"@Processo", infoEmail.Processo},
                {"@Acao", "0"},
                {"@TipoMensagem", infoEmail.TipoInformacao},
                {"@DataHoraProcesso", infoEmail.DataHoraProcesso},
                {"@XMLEnviado", infoEmail.EnviarXML},
                {"@NFSeEnviada", infoEmail.EnviarEspelhoNFSe},
                {"@BoletoEnviado", infoEmail.EnviarBoleto},
                {"@ReciboLocacaoEnviado", infoEmail.EnviarReciboLocacao},
                {"@ProcessoFinalizado", infoEmail.ProcessoFinalizado},
                {"@UsuarioProcesso", ServiceNFSe.Util.Funcoes.vNOMEUsuario},
                {"@Mensagem", infoEmail.Mensagem},
                {"@EnviaWhatsapp", "1"},
                {"@Contatos", infoEmail.EnderecosEmail}
            }

            ' -1 is the caller's sign for "no template". In that case the column is omitted
            ' instead of stored.
            If Not CodInternoModelo = -1 Then colunasValores.Add("@CodInternoModelo", CodInternoModelo)

            ' Blank numbers are left out of the insert. Joined numbers of a grouped item, such as
            ' "10, 11", go to the text columns ending in Agrupado.
            Dim coluna = Function(nome As String, valor As String) If(valor.Contains(","), $"@{nome}Agrupado", $"@{nome}")
            If Not String.IsNullOrWhiteSpace(infoEmail.NumeroLote) Then colunasValores.Add(coluna("NumeroLote", infoEmail.NumeroLote), infoEmail.NumeroLote)

            If Not String.IsNullOrWhiteSpace(infoEmail.NumeroRPS) Then colunasValores.Add(coluna("NumeroRPS", infoEmail.NumeroRPS), infoEmail.NumeroRPS)

            ' The series always goes to @SerieRPS, even when it is joined, such as "1, 1" for a
            ' grouped row.
            If Not String.IsNullOrWhiteSpace(infoEmail.SerieRPS) Then colunasValores.Add("@SerieRPS", infoEmail.SerieRPS)

            If Not String.IsNullOrWhiteSpace(infoEmail.NumeroNFSe) Then colunasValores.Add(coluna("NumeroNFSe", infoEmail.NumeroNFSe), infoEmail.NumeroNFSe)

            If Not String.IsNullOrWhiteSpace(infoEmail.NumeroReciboLocacao) Then colunasValores.Add(coluna("NumeroReciboLocacao", infoEmail.NumeroReciboLocacao), infoEmail.NumeroReciboLocacao)

            ' Any failure of the insert is passed on to the caller, so a history error stops the
            ' processing loop that called this method.
            Try
                Funcoes.InsereValoresTabela(colunasValores, "HistoricoEmailNFSe", Funcoes.strConn1)
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Marks the chosen rows as sent without sending anything, then writes a history row for
        ''' each one. The caller's list is changed in place: rows that are unselected or already
        ''' resends are removed from it.
        ''' </summary>
        Protected Overrides Sub AtribuirEmailEnviadoManualmente(ByVal listaEmails As List(Of InfoEnvioEmail), ByVal codEmpresa As Integer, ByVal modeloEmail As ModeloEmail, ByVal processo As Enumeradores.ProcessoEmailWhatsapp, ByVal acao As Enumeradores.AcaoTelaEmail)

            listaEmails.RemoveAll(Function(x) x.Selecionado = False)
            listaEmails.RemoveAll(Function(x) x.Reenvio = True)

            For Each emailValido In listaEmails
                If processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe) Then
                    ' NFSe rows are marked through their RPS. CInt requires NumeroRPS and
                    ' NumeroLote to be single numeric values, and the production-environment flag
                    ' comes from the configuration.
                    ServiceNFSe.Util.Funcoes.AtualizarStatusEmailEnviado(codEmpresa, CInt(emailValido.NumeroRPS), emailValido.SerieRPS, CInt(emailValido.NumeroLote), True, ServiceNFSe.Util.Funcoes.dadosConfigurador.AmbienteProducao)
                ElseIf processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) Then
                    ' Grouped rows are looked up in _listaContasReceberAgrupadas again, and every
                    ' service note of the group is marked on the invoice by its RPS number and
                    ' series.
                    For Each notaServico In Me._listaContasReceberAgrupadas.Find(Function(x) x.Sequencia = emailValido.SequeciaDocumento).NotasServico
                        ServiceNFSe.Util.Funcoes.AtualizarStatusEmailEnviadoNotaFiscalSaida(codEmpresa, CStr(notaServico.NumeroRPS), notaServico.Serie, True)
                    Next
                Else
                    ' Any other process marks the invoice using the row's RPS number and series as
                    ' they stand.
                    ServiceNFSe.Util.Funcoes.AtualizarStatusEmailEnviadoNotaFiscalSaida(codEmpresa, emailValido.NumeroRPS, emailValido.SerieRPS, True)
                End If

                Dim codModelo As Integer = If(modeloEmail Is Nothing, -1, modeloEmail.CodInterno)

                ' The history message records which user marked the row, and the time is stamped
                ' as now.
                emailValido.Mensagem = String.Format("O status deste email foi atualizado manualmente pelo usuário {0}", ServiceNFSe.Util.Funcoes.vNOMEUsuario)
                emailValido.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Informacao
                emailValido.DataHoraProcesso = Now
                emailValido.ProcessoFinalizado = True
                emailValido.Processo = processo
                emailValido.Acao = acao
                Me.InserirHistoricoEnvioEmail(codEmpresa, codModelo, emailValido)
            Next

        End Sub

        ''' <summary>
        ''' Turns the template's HTML into WhatsApp text. Bold, italic and strike tags become *, _
        ''' and ~. List items become "- ", and &lt;br&gt; becomes a line break. Other listed tags
        ''' are dropped. For example, "&lt;strong&gt;Total&lt;/strong&gt;&lt;br /&gt;" becomes
        ''' "*Total*" followed by a line break.
        ''' </summary>
        Public Function FormataTextoHtmlEmWhats(ByVal texto As String) As String
            ' HtmlDecode runs after the tag replacements, so encoded entities such as "&amp;"
            ' become "&" only at the end. A link like <a href="URL">texto</a> turns into "URL", a
            ' line break, and then "texto".
            Return HttpUtility.HtmlDecode(String.Empty + texto.Replace("<br />", vbCrLf).Replace("<br/>", vbCrLf) _
                .Replace("<strong>", "*").Replace("</strong>", "*") _
                .Replace("<i>", "_").Replace("</i>", "_") _
                .Replace("<s>", "~").Replace("</s>", "~") _
                .Replace("<li>", "- ").Replace("</li>", String.Empty) _
                .Replace("<ul>", String.Empty).Replace("</ul>", String.Empty) _
                .Replace("<hr />", String.Empty) _
                .Replace("<p>", String.Empty).Replace("</p>", String.Empty) _
                .Replace("<em>", String.Empty).Replace("</em>", String.Empty) _
                .Replace("<a href=""", String.Empty).Replace(""">", vbCrLf).Replace("</a>", String.Empty))

        End Function

        ''' <summary>
        ''' Builds a query for the invoices behind the given notes and passes it, together with the
        ''' template's variables, to ConverteValorVariaveis. The row is passed ByRef, so its text
        ''' can be changed by the substitution.
        ''' </summary>
        Protected Overrides Sub SubstituirVariaveisModeloEmail(ByRef itemEnvioEmail As InfoEnvioEmail, ByVal notasServico As List(Of NotaDadosRelatorio))

            'Alterando todas as variaveis para buscar somente uma linha, está por numero de planilha e numero da nota
            Dim listaPlanilhas As List(Of String) = New List(Of String)

            ' Collects the Planílha of each note. The values are joined below without quotes, so
            ' they are expected to be numeric.
            For Each nota As NotaDadosRelatorio In notasServico
                listaPlanilhas.Add(nota.Planilha)
            Next

            ' For example, planilhas 501 and 502 give "NFS.Planílha IN (501, 502)".
            Dim filtroSql As String = String.Format("NFS.Planílha IN ({0})", String.Join(", ", listaPlanilhas))
            ' Counts how many invoices share those planilhas, to tell whether the filter alone
            ' picks a single row.
            Dim qtdPlanilhas As Integer = Funcoes.dCount("NúmeroNota", "NotasFiscaisSaída AS NFS", filtroSql)

            ' When one planilha holds several invoices, the filter is narrowed to the first note's
            ' number. For example, planilha 501 with notes 10 and 11 gives a count of 2, so " AND
            ' NFS.NúmeroNota = 10" is added.
            If listaPlanilhas.Count = 1 AndAlso qtdPlanilhas > 1 Then filtroSql += String.Format(" AND NFS.NúmeroNota = {0}", notasServico(0).NumeroNota)

            ' The column list stays as the literal [COLUNAS], and the whole query text is handed
            ' on. The LEFT JOINs keep the invoice row even when RPS, receivable, OS or
            ' payment-method data is missing.
            Dim consultaSql = String.Format("SELECT [COLUNAS]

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
                            WHERE {0}", filtroSql)

            ' Any error is rethrown with GetExceptionInfo details and a location label attached.
            Try
                Me.ConverteValorVariaveis(consultaSql, notasServico, Me.ObtemListaVariaveisModeloEmail(itemEnvioEmail), itemEnvioEmail)
            Catch ex As Exception
                Throw New Exception(Funcoes.GetExceptionInfo(ex, "EnvioEmailNota.SubstituirVariaveisModeloEmail()"))
            End Try

        End Sub

        'Retorna o filtro para Sql
        Protected Overrides Function ObterFiltroSQL() As String

            ' Collects the clauses as separate strings and joins them with AND only at the end.
            Dim filtroSQL As New List(Of String)
            Dim Condicao As String = String.Empty

            ' The company clause always comes first. It throws when CodEmpresa is not positive, so
            ' for the three known processes the list is never empty.
            Me.ObterFiltroSQLEmpresa(filtroSQL)

            Me.ObterFiltroSQLTipoEnvioBoleto(filtroSQL)

            ' The grouped process skips the standard NFSe or rental filter, since
            ' ObterFiltroSQLPadrao throws for any other process.
            If Not Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) Then
                Me.ObterFiltroSQLPadrao(filtroSQL)
            End If

            ' The date filter and the number filter exclude each other: a positive NumeroFinal
            ' switches from the date range to the number range.
            If Me.NumeroFinal <= 0 Then Me.ObterFiltroSQLData(filtroSQL)

            If Me.NumeroFinal > 0 Then Me.ObterFiltroSQLNumero(filtroSQL)

            ' A series filter applies only outside the grouped process, and only when a series was
            ' entered.
            If (Not Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) And Not String.IsNullOrWhiteSpace(Me.SerieRps)) Then Me.ObterFiltroSQLSerie(filtroSQL)

            If Me.CodCliente > 0 Then Me.ObterFiltroSQLCliente(filtroSQL)

            If Not Me.ListarDocumentosEnviados Then Me.ObterFiltroSQLListarDocumentosEnviados(filtroSQL)

            If Not Me.ListarDocumentosCancelados Then Me.ObterFiltroSQLListarDocumentosCancelados(filtroSQL)

            ' In the grouped process, unless sending by RPS is enabled, only lines with an issued
            ' NFSe are kept.
            If Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) And Not Funcoes.dadosConfigurador.EmailRps Then Me.ObterFiltroSQLApenasNotaComNfse(filtroSQL)

            ' The entry-confirmed condition is used only when a boleto layout is chosen. It checks
            ' CRA for grouped receivables and CR for the others.
            If Not Me.TipoLayoutBoleto.Equals(Enumeradores.TipoBoleto.Nenhum) And Me.ListarSomenteComEntradaConfirmada Then
                Condicao = If(Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados), "CRA.EntradaConfirmada IS NOT NULL AND", "CR.EntradaConfirmada IS NOT NULL AND")
            End If
            ' Condicao ends in "AND" and is placed in front of the joined clauses. For example,
            ' "WHERE CR.EntradaConfirmada IS NOT NULL AND RPS.CodEmpresa = 1", followed by a line
            ' break and " AND " before each further clause.
            Return If(filtroSQL.Count <> 0, $"WHERE {Condicao} {String.Join(vbCrLf + " AND ", filtroSQL)}{vbCrLf}", String.Empty)

        End Function

        ''' <summary>
        ''' The company column depends on the process. Only the grouped form quotes the value.
        ''' </summary>
        Protected Overrides Sub ObterFiltroSQLEmpresa(ByRef filtroSql As List(Of String))

            If Me.CodEmpresa > 0 Then
                Select Case Me.Processo
                    Case Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe
                        filtroSql.Add(String.Format("RPS.CodEmpresa = {0}", Me.CodEmpresa))

                    Case Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso
                        filtroSql.Add(String.Format("NFS.Empresa = {0}", Me.CodEmpresa))

                    Case Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados
                        filtroSql.Add(String.Format("CRA.Empresa = '{0}'", Me.CodEmpresa))
                End Select
            Else
                Throw New Exception("Empresa inválida.")
            End If

        End Sub

        ''' <summary>
        ''' Adds the base filter for the two single-document processes and throws for any other
        ''' process.
        ''' </summary>
        Private Sub ObterFiltroSQLPadrao(ByRef filtroSql As List(Of String))

            If Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe) Then

                'VAI FICAR PREPARADO MAS NÃO VAI PERMITIR POR ENQUANTO,
                'POIS O E-MAIL NÃO DEVE SER ENVIADO SE NÃO TIVER O NÚMERO DA NFSe ('TEM QUE ENVIAR A NFSe E BOLETO JUNTOS')

                If Not Funcoes.dadosConfigurador.EmailRps Then filtroSql.Add("RPS.NumeroNfse IS NOT NULL")

            ElseIf Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso) Then
                ' Rental receipts need a positive rental value. Unless the special rental series
                ' is in use, the invoice value must also be zero, so only rental-only invoices are
                ' listed.
                filtroSql.Add("CAST(NFS.Locação AS DECIMAL(14, 2)) > 0 ")
                If Not Funcoes.dadosConfigurador.UsaSerieEspecialNfLocacao Then filtroSql.Add("CAST(NFS.ValorNota AS DECIMAL(14, 2)) = 0")
            Else
                Throw New Exception("Opção de processo inválida.")

            End If

        End Sub

        ''' <summary>
        ''' The format strings fix the times, so the range always runs from the start of
        ''' DataInicial's day to 23:59:59 on DataFinal's day, whatever times those values hold.
        ''' </summary>
        Protected Overrides Sub ObterFiltroSQLData(ByRef filtroSql As List(Of String))

            Dim dInicial As String = Me.DataInicial.ToString("yyyy-MM-dd 00:00:00")
            Dim dFinal As String = Me.DataFinal.ToString("yyyy-MM-dd 23:59:59")

            ' Single documents can filter by NFSe issue date, RPS issue date or due date. Any
            ' other choice throws.
            If Not Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) Then

                Select Case Me.OpcaoFiltroData
                    Case Enumeradores.TipoFiltroData.DataEmissaoNFSe : filtroSql.Add(String.Format("RPS.DataEmissaoNFSe BETWEEN '{0}' AND '{1}'", dInicial, dFinal))
                    Case Enumeradores.TipoFiltroData.DataEmissaoRPS : filtroSql.Add(String.Format("NFS.DataEmissão BETWEEN '{0}' AND '{1}'", dInicial, dFinal))
                    Case Enumeradores.TipoFiltroData.DataVencimentoDuplicata : filtroSql.Add(String.Format("CR.Vencimento BETWEEN '{0}' AND '{1}'", dInicial, dFinal))
                    Case Else
                        Throw New Exception("Opção de filtro de data inválida.")
                End Select

            Else
                ' Grouped receivables filter only by duplicate issue date or due date on CRA. Any
                ' other choice throws.
                Select Case Me.OpcaoFiltroData
                    Case Enumeradores.TipoFiltroData.DataEmissaoDuplicata : filtroSql.Add(String.Format("CRA.DataEmissão BETWEEN '{0}' AND '{1}'", dInicial, dFinal))
                    Case Enumeradores.TipoFiltroData.DataVencimentoDuplicata : filtroSql.Add(String.Format("CRA.Vencimento BETWEEN '{0}' AND '{1}'", dInicial, dFinal))
                    Case Else
                        Throw New Exception("Opção de filtro de data inválida.")
                End Select

            End If

        End Sub

        ''' <summary>
        ''' Both ends of the range are included through BETWEEN. The RPS number is cast to Int so
        ''' that text numbers compare as numbers.
        ''' </summary>
        Private Sub ObterFiltroSQLNumero(ByRef filtroSql As List(Of String))

            Select Case Me.OpcaoFiltroNumeracao
                Case Enumeradores.TipoFiltroNumeracao.NumeroNFSe : filtroSql.Add(String.Format("RPS.NumeroNFSe BETWEEN {0} AND {1}", Me.NumeroInicial, Me.NumeroFinal))
                Case Enumeradores.TipoFiltroNumeracao.NumeroRPS : filtroSql.Add(String.Format("CAST(NFS.NúmeroNota AS Int) BETWEEN {0} AND {1}", Me.NumeroInicial, Me.NumeroFinal))
                Case Enumeradores.TipoFiltroNumeracao.NumeroLote : filtroSql.Add(String.Format("RPS.NumeroLote BETWEEN {0} AND {1}", Me.NumeroInicial, Me.NumeroFinal))
                Case Enumeradores.TipoFiltroNumeracao.NumeroReciboLocacao : filtroSql.Add(String.Format("Nfs.NúmeroReciboLocação BETWEEN {0} AND {1}", Me.NumeroInicial, Me.NumeroFinal))
                    'Filtro por número de duplicata, quando selecionada opção de envio de boleto.
                Case Enumeradores.TipoFiltroNumeracao.NumeroDuplicata : filtroSql.Add(String.Format("CRA.Número BETWEEN {0} AND {1}", Me.NumeroInicial, Me.NumeroFinal))
                Case Else
                    Throw New Exception("Opção de filtro de número inválida.")
            End Select

        End Sub

        ''' <summary>
        ''' Not reached for the grouped process, because ObterFiltroSQL skips the series filter in
        ''' that case. Single quotes in the series are doubled.
        ''' </summary>
        Private Sub ObterFiltroSQLSerie(ByRef filtroSql As List(Of String))

            If Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe) Then
                filtroSql.Add(String.Format("RPS.SerieRps = '{0}'", Replace(Me.SerieRps, "'", "''")))

            ElseIf Me.Processo.Equals(Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso) Then
                filtroSql.Add(String.Format("Nfs.Série = '{0}'", Replace(Me.SerieRps, "'", "''")))

            Else
                Throw New Exception("Opção de processo inválida.")
            End If

        End Sub

        ''' <summary>
        ''' Grouped receivables are filtered by the client on CRA. Every other process filters by
        ''' the client on the invoice.
        ''' </summary>
        Protected Overrides Sub ObterFiltroSQLCliente(ByRef filtroSql As List(Of String))

            Select Case Me.Processo
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados : filtroSql.Add(String.Format("CRA.Cliente = {0}", Me.CodCliente))
                Case Else : filtroSql.Add(String.Format("NFS.Cliente = {0}", Me.CodCliente))
            End Select

        End Sub

        ''' <summary>
        ''' Hides documents already marked as sent. A missing flag counts as not sent because of
        ''' ISNULL.
        ''' </summary>
        Protected Overrides Sub ObterFiltroSQLListarDocumentosEnviados(ByRef filtroSql As List(Of String))

            Select Case Me.Processo
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe : filtroSql.Add(" ISNULL(RPS.EmailEnviado, 0) = 0")
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso : filtroSql.Add(" ISNULL(Nfs.EmailEnviado, 0) = 0")
                ' When sending by RPS is enabled, the sent flag is read from the invoice.
                ' Otherwise it is read from the RPS.
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados
                    'Selecionado por email por linha de nota emitida, se rps vou ver o status de rps, se foi enviada nota consulto apenas ela
                    If Funcoes.dadosConfigurador.EmailRps Then
                        filtroSql.Add("ISNULL(Nfs.EmailEnviado, 0) = 0")
                    Else
                        filtroSql.Add("ISNULL(RPS.EmailEnviado, 0) = 0")
                    End If
                Case Else : Throw New Exception("Opção de processo inválida.")
            End Select

        End Sub

        ''' <summary>
        ''' Leaves out cancelled documents. The NFSe process requires that neither the RPS nor the
        ''' invoice has status 'C'.
        ''' </summary>
        Protected Overrides Sub ObterFiltroSQLListarDocumentosCancelados(ByRef filtroSql As List(Of String))

            Select Case Me.Processo
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe : filtroSql.Add("RPS.StatusRPS <> 'C' AND Nfs.Status <> 'C'")
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso : filtroSql.Add("Nfs.Status <> 'C'")
                ' With sending by RPS enabled, only the invoice status is checked. Otherwise both
                ' the RPS and the invoice status must not be 'C'.
                Case Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados
                    'selecionado por email por linha de nota emitida, se rps vou ver o status de rps, se foi enviada nota consulto apenas ela
                    If Funcoes.dadosConfigurador.EmailRps Then
                        filtroSql.Add("NFS.Status <> 'C'")
                    Else
                        filtroSql.Add("RPS.StatusRPS <> 'C' AND Nfs.Status <> 'C'")
                    End If
                Case Else : Throw New Exception("Opção de processo inválida.")
            End Select

        End Sub

        Private Sub ObterFiltroSQLApenasNotaComNfse(ByRef filtroSQL As List(Of String))
            '' Adicionado para trazer somente linhas com Nota emitida na consulta de contas para envio
            '' de boleto agrupado. Isso pois o email deve ser enviado junto com a NF
            filtroSQL.Add("RPS.NumeroNFSe IS NOT NULL")

        End Sub

    End Class

End Namespace
