Imports System.Reflection
Imports Inside.Service.Arquivos.Domain.Dtos.Requests
Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util

''' <summary>
''' FrmEnvioMensagens ("Envio de E-mail/Whatsapp"): the sending window's jobs through its own controls,
''' against the SQL Server stand-in, the SMTP sink (stubs/Smtp, port SMTP_PORT, messages in SMTP_DIR) and the bucket stand-in (stubs/S3, port S3_PORT).
''' </summary>
Public Class FrmEnvioMensagensTests

    ''' <summary>
    ''' The company used by most tests; also used as an inline data value in the filter theory.
    ''' </summary>
    Private Const Empresa As Integer = 71
    Private Shared ReadOnly PortaSmtp As Integer = CInt(If(Environment.GetEnvironmentVariable("SMTP_PORT"), "2525"))
    Private Shared ReadOnly PastaSmtp As String = If(Environment.GetEnvironmentVariable("SMTP_DIR"), "/tmp/smtp-stand-in/mail")
    ''' <summary>
    ''' The WhatsApp attachment folder, unique per catalog; Preparar stores it in DadosEntidades.
    ''' </summary>
    Private Shared ReadOnly PastaWhats As String = Path.Combine(Path.GetTempPath(), "whats" & BancoTeste.Catalogo)
    ''' <summary>
    ''' The bucket endpoint with the servicenfse path; the port comes from S3_PORT, or 4569 when
    ''' unset.
    ''' </summary>
    Private Shared ReadOnly EnderecoBucket As String = $"http://127.0.0.1:{If(Environment.GetEnvironmentVariable("S3_PORT"), "4569")}/servicenfse"
    ''' <summary>
    ''' Shared by all tests in the class. Once it is True, Preparar skips seeding, so the rows it
    ''' inserted persist and any test that changes them must set them back.
    ''' </summary>
    Private Shared _preparado As Boolean

    ''' <summary>
    ''' The ERP rows the window reads: companies 71 and 0 with their NFS-e parameters (certificate filled), the
    ''' sending user pointed at the SMTP sink, a client, an e-mail and a WhatsApp template, the WhatsApp folder.
    ''' </summary>
    Private Shared Sub Preparar()
        ' BancoTeste.Preparar and the user name run on every call, before the once-only check.
        BancoTeste.Preparar()
        Funcoes.vNOMEUsuario = "ENVIO"
        If _preparado Then Return
        Dim certificado As String
        ' The test certificate is an embedded resource; it is copied to memory and stored as
        ' Base64 in the settings.
        Using pfx = GetType(FrmEnvioMensagensTests).Assembly.GetManifestResourceStream("certificado-teste.pfx"), memoria As New MemoryStream
            pfx.CopyTo(memoria)
            certificado = Convert.ToBase64String(memoria.ToArray())
        End Using
        ' Companies 71 and 0 get identical settings and templates.
        For Each codigo In {Empresa, 0}
            TelasTeste.SemearEmpresa(codigo, String.Empty)
            ' The PDF and XML folders both point to one temp folder named with the catalog, which
            ' is the path the PDF-folder test expects Explorer to receive.
            BancoTeste.Executar("UPDATE ParametrosNFSe SET Producao = 1, CertificadoBase64 = @p1, SenhaCertificado = '1234', DiretorioNotasPdf = @p2, PastaXMLs = @p2, EmailProcesso = 1, EmailAcao = 1, EmailPostoDadosGerais = 1, EmailEnviarXml = 1, WhatsAppProcesso = 1, WhatsAppPostoDadosGerais = 1, WhatsAppEnviarXml = 1 WHERE CodEmpresa = @p0", codigo, certificado, Path.Combine(Path.GetTempPath(), "envio" & BancoTeste.Catalogo))
            ' Two templates per company: code 1 for e-mail and code 2 for WhatsApp, told apart by
            ' EnviaWhatsapp. Both share the same HTML body.
            For Each whats In {0, 1}
                BancoTeste.Executar("INSERT INTO ModeloEmailNFSe (CodEmpresa, CodModelo, Nome, Processo, Padrao, Assunto, MensagemEmail, IncluirAssinatura, Ativo, UsuarioCriacao, UsuarioAlteracao, DataHoraCriacao, DataHoraAlteracao, EnviaWhatsapp) VALUES (@p0, @p1, 'PADRAO', 0, 1, 'NFS-e emitida', '<p>Segue a <strong>nota</strong></p>', 0, 1, 'ENVIO', 'ENVIO', @p2, @p2, @p3)", codigo, whats + 1, Date.Now, whats)
            Next
        Next
        ' The sending user's SMTP settings point at the local server and port, with authentication
        ' off.
        BancoTeste.Executar("INSERT INTO Senhas (Usuário, Email, EmailSmtp, PortaEmail, SSL, EmailAutenticado, EmailUsuário, EmailSenha) VALUES ('ENVIO', 'envio@empresa.test', '127.0.0.1', @p0, 2, 0, '', '')", PortaSmtp)
        ' Client 7101 has both an e-mail address and a mobile number, so it serves both the e-mail
        ' and the WhatsApp tests.
        BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Nome, Fantasia, Email, Celular) VALUES (7101, 'CLIENTE ENVIO MENSAGENS', 'ENVIO', 'cliente@um.test', '(11) 98888-7777')")
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Descreve) VALUES (252, @p0)", PastaWhats)
        _preparado = True
    End Sub

    ''' <summary>An issued NFS-e of client 7101 (sheet 7100 + numero): its RPS numero (series A, lot 3) and NFS-e numero + 100.</summary>
    Private Shared Sub NovaNota(numero As Integer)
        ' The invoice and its sheet share code 7100 + numero. For numero 10 this gives sheet 7110,
        ' RPS 10 and NFS-e 110, which is why tests filter by numero + 100.
        BancoTeste.Executar("INSERT INTO NotasFiscaisSaída (CodInterno, Empresa, Cliente, NúmeroNota, Série, Planílha, DataEmissão, ValorNF, ValorNota, Status) VALUES (@p0, @p1, 7101, @p2, 'A', @p0, @p3, 100, 100, 'N')", 7100 + numero, Empresa, CStr(numero), Date.Today)
        ' The stored NFS-e XML carries the same number, numero + 100.
        BancoTeste.Executar("INSERT INTO RPS (CodEmpresa, NumeroRPS, SerieRPS, NumeroLote, NumeroNFSe, DataEmissaoNFSe, StatusRPS, RPSProducao, XmlNfse) VALUES (@p0, @p1, 'A', 3, @p2, @p3, 'N', 1, @p4)", Empresa, numero, numero + 100, Date.Today, $"<Nfse><Numero>{numero + 100}</Numero></Nfse>")
    End Sub

    ''' <summary>
    ''' Opens the window from the main window's menu as at the program's start (no company loaded yet), picks
    ''' the company and runs the steps; returns the message boxes.
    ''' </summary>
    Private Shared Function NaJanela(passos As Action(Of FrmEnvioMensagens), Optional empresaEscolhida As Integer = Empresa) As List(Of String)
        ' Every question raised while the steps run is answered Yes.
        Return Janelas.Executar(
            Sub()
                ' The globals are cleared so the window starts as it does at program start, with
                ' no company left from an earlier test.
                Funcoes.vCODEMPRESA = 0
                Funcoes.dadosEmpresa = Nothing
                Funcoes.dadosConfigurador = Nothing
                ReportesNestaThread()
                Using mdi As New MDIPrincipal
                    mdi.Show()
                    CType(mdi.MenuPrincipal.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Envio de Mensagens"), ToolStripMenuItem).PerformClick()
                    Dim frm = mdi.MdiChildren.OfType(Of FrmEnvioMensagens)().Single()
                    ' Companies are found by their four-digit code text, so 71 is searched as
                    ' "0071". With no match, FindString gives -1 and nothing is selected.
                    frm.CboEmpresas.SelectedIndex = frm.CboEmpresas.FindString(empresaEscolhida.ToString("0000"))
                    ' The steps run while the main window is still open; after them, the flag is
                    ' raised only for the close.
                    passos(frm)
                    MDIPrincipal.FinalizarSistema = True
                    mdi.Close()
                    MDIPrincipal.FinalizarSistema = False
                End Using
            End Sub, DialogResult.Yes)
    End Function

    ''' <summary>
    ''' Under Mono the Windows Forms context runs the workers' reports on the thread of one control made once
    ''' per process (an earlier test's thread): here it is made again on this window's thread.
    ''' </summary>
    Private Shared Sub ReportesNestaThread()
        ' A fresh control, created here, gets its handle on the current thread.
        Dim controle As New Control
        controle.CreateControl()
        ' The private field is replaced by reflection. The null-conditional call skips the step on
        ' a runtime where the field does not exist.
        GetType(WindowsFormsSynchronizationContext).GetField("invoke_control", BindingFlags.NonPublic Or BindingFlags.Static)?.SetValue(Nothing, controle)
    End Sub

    Private Shared Sub Aguardar(trabalho As ComponentModel.BackgroundWorker)
        ' DoEvents keeps the message loop running so the worker's handlers posted to this thread
        ' can run while the test waits; the 20 ms sleep keeps the loop from spinning hard.
        Do While trabalho.IsBusy
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Raises a control's event as the user would (its protected On{evento}).</summary>
    Private Shared Sub Disparar(controle As Control, evento As String, argumentos As EventArgs)
        ' The method is looked up by its exact parameter type: "Leave" with EventArgs finds
        ' OnLeave, and "KeyPress" needs a KeyPressEventArgs. A name with no such method makes
        ' GetMethod return Nothing, and the call then throws.
        controle.GetType().GetMethod("On" & evento, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {argumentos.GetType()}, Nothing).Invoke(controle, {argumentos})
    End Sub

    ''' <summary>Filters the open tab by NFS-e number (the default numbering option), up to numeroFinal when given, and waits for the list.</summary>
    Private Shared Sub Filtrar(frm As FrmEnvioMensagens, numeroNfse As Integer, Optional numeroFinal As Integer = 0)
        ' Tab index 0 is e-mail and 1 is WhatsApp; the matching set of controls is chosen from it.
        Dim email = frm.TabControl.SelectedIndex = 0
        Dim numero As RadioButton = If(email, frm.rdbNumero, frm.rdbNumeroWhats)
        numero.Checked = True
        ' Both range boxes get the same number, so only that single NFS-e matches.
        For Each caixa As TextBox In If(email, {frm.TxtNumeroInicial, frm.TxtNumeroFinal}, {frm.TxtNumeroInicialWhats, frm.TxtNumeroFinalWhats})
            caixa.Text = CStr(numeroNfse)
        Next
        ' The range is widened only when a final number is given, e.g. 180 to 181 for two notes.
        If numeroFinal > 0 Then CType(If(email, frm.TxtNumeroFinal, frm.TxtNumeroFinalWhats), TextBox).Text = CStr(numeroFinal)
        Dim filtrar As Button = If(email, frm.BtnFiltrar, frm.BtnFiltrarWhats)
        filtrar.PerformClick()
        ' Filtering runs on BwkFiltrarDocumentos, so this wait ensures the list is filled before
        ' the caller asserts.
        Aguardar(frm.BwkFiltrarDocumentos)
    End Sub

    ''' <summary>
    ''' Runs acao with the Config.ini named by the pointer file naming the bucket stand-in (stubs/S3, port S3_PORT)
    ''' in its [Bucket] section; then the former pointer file and the local mode come back.
    ''' </summary>
    Private Shared Sub ComBucket(acao As Action)
        ' The pointer file holds only the path of the Config.ini, which in turn holds the bucket
        ' section.
        Dim anterior = Funcoes.ArquivoConfigServiceNFSe
        Dim configIni = Path.GetTempFileName()
        File.WriteAllLines(configIni, {"[Bucket]", "EndPoint=" & EnderecoBucket, "AccessKey=S3RVER", "SecretKey=S3RVER", "Region=us-east-1"})
        ' Both files are fresh temp files on each call, so the program's own configuration files
        ' are left as they were.
        Funcoes.ArquivoConfigServiceNFSe = Path.GetTempFileName()
        File.WriteAllText(Funcoes.ArquivoConfigServiceNFSe, configIni)
        Try
            acao()
        Finally
            ' The pointer and _utilizaBucket are reset even when acao fails, so later tests go
            ' back to local files.
            Funcoes.ArquivoConfigServiceNFSe = anterior
            Funcoes._utilizaBucket = False
        End Try
    End Sub

    Private Shared Function ArquivosNoBucket() As List(Of String)
        ' Uses the same endpoint and keys as the Config.ini written by ComBucket.
        Dim pedido As New BuscarArquivoRequest With {.EndPoint = EnderecoBucket, .AccessKey = "S3RVER", .SecretKey = "S3RVER", .Region = "us-east-1"}
        ' The asynchronous listing is waited on synchronously, and its result is reduced to the
        ' file names.
        Return New RepositorioApi().BuscarArquivosAsync(pedido).GetAwaiter().GetResult().Arquivos.Select(Function(x) x.NomeArquivo).ToList()
    End Function

    <Fact>
    Public Sub EnviarEmailChegaAoServidorComXmlEPdfEGravaHistorico()
        Preparar()
        NovaNota(10)
        ' Existing .eml files are recorded so that Except later isolates the message this test
        ' sent.
        Dim antes = If(Directory.Exists(PastaSmtp), Directory.GetFiles(PastaSmtp, "*.eml"), {})
        Dim mensagens = NaJanela(
            Sub(frm)
                Filtrar(frm, 110)
                ' The label count confirms that exactly one NFS-e matched before sending.
                Assert.Equal("1 - E-mails listados", frm.lbListados.Text)
                frm.BtnExecutar.PerformClick()
                Aguardar(frm.BwkEnviarEmails)
            End Sub)
        ' No message box is expected on a successful send.
        Assert.Empty(mensagens)
        Dim email = File.ReadAllText(Assert.Single(Directory.GetFiles(PastaSmtp, "*.eml").Except(antes)))
        Assert.Contains("X-Envelope-To: <cliente@um.test>", email)
        Assert.Contains("Subject: NFS-e emitida", email)
        ' Each attachment name joins a prefix, the NFS-e number 110 and the client name.
        Assert.Contains("filename=""XML110_CLIENTE ENVIO MENSAGENS.xml""", email)
        Assert.Contains("filename=""Nota110_CLIENTE ENVIO MENSAGENS.pdf""", email)
        ' Sending marks the RPS as sent and writes a finished history row.
        Assert.True(CBool(BancoTeste.Executar("SELECT EmailEnviado FROM RPS WHERE CodEmpresa = @p0 AND NumeroRPS = 10", Empresa)))
        Assert.True(CBool(BancoTeste.Executar("SELECT ProcessoFinalizado FROM HistoricoEmailNFSe WHERE CodEmpresa = 71 AND NumeroNFSe = 110")))
    End Sub

    ''' <summary>E-mailing an NFS-e whose client has no address: its row shows the window's own message and nothing is sent.</summary>
    <Fact>
    Public Sub EnviarEmailDeClienteSemEnderecoAvisaNaLinhaENaoEnvia()
        Preparar()
        NovaNota(90)
        ' A second client with an empty address is added, and the note with numero 90 (code 7190)
        ' is moved to it.
        BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Nome, Fantasia, Email) VALUES (7102, 'CLIENTE SEM EMAIL', 'SEM EMAIL', '')")
        BancoTeste.Executar("UPDATE NotasFiscaisSaída SET Cliente = 7102 WHERE CodInterno = 7190")
        Dim antes = If(Directory.Exists(PastaSmtp), Directory.GetFiles(PastaSmtp, "*.eml").Length, 0)
        Dim linha As String = Nothing
        Dim mensagens = NaJanela(
            Sub(frm)
                Filtrar(frm, 190)
                frm.BtnExecutar.PerformClick()
                Aguardar(frm.BwkEnviarEmails)
                ' The row's message is read from the grid's data source list, which must hold a
                ' single entry.
                linha = DirectCast(frm.DgvDados.DataSource, List(Of Controladores.Emails.InfoEnvioEmail)).Single().Mensagem
            End Sub)
        ' A failure of this kind is shown in the row, not in a message box.
        Assert.Empty(mensagens)
        Assert.Equal("Cliente não possui email cadastrado.", linha)
        ' The .eml count is unchanged, so nothing was sent.
        Assert.Equal(antes, If(Directory.Exists(PastaSmtp), Directory.GetFiles(PastaSmtp, "*.eml").Length, 0))
    End Sub

    ''' <summary>
    ''' Two NFS-e sent by e-mail with the boleto layout chosen, the first with a Banco do Brasil boleto (bank "001"):
    ''' both are sent, the boleto is marked printed with its note in Observações, and each gets its history row.
    ''' </summary>
    <Fact>
    Public Sub EnviarEmailComBoletoDoBancoDoBrasilMarcaOBoletoEEnviaOsDois()
        Preparar()
        NovaNota(80)
        NovaNota(81)
        ' Payment form 12 links the receivable to the company's bank account row.
        BancoTeste.Executar("INSERT INTO FormasPagto (CodFormaPagto, FormaPagto, Bloqueto, DébitoAutomático) VALUES (12, 'BOLETO BB', '001', 0)")
        BancoTeste.Executar("INSERT INTO BancosEmpresa (Empresa, CodBanco, FormaPagamento, Agência, DígitoAgência, Conta, DígitoConta, CódigoEmpresa, TipoConvênio, TipoCobrança, Cobradora) VALUES (@p0, 1, 12, '1234', '5', '12345678', '9', '1234567', 7, '17', '019')", Empresa)
        ' Only note 80 has a receivable, so only its e-mail should carry a boleto.
        BancoTeste.Executar("INSERT INTO ContasReceber (CodInterno, Empresa, Cliente, Planílha, FormaPagamento, NotaFiscal, Série, Número, Letra, DataEmissão, Vencimento, VencimentoOriginal, ValorDuplicata, Saldo, NossoNumero, Pago) VALUES (7180, @p0, 7101, 7180, 12, 80, 'A', 80, 'A', @p1, @p2, @p2, 100, 100, '12345670000000080', 0)", Empresa, Date.Today, Date.Today.AddDays(10))
        Dim antes = If(Directory.Exists(PastaSmtp), Directory.GetFiles(PastaSmtp, "*.eml"), {})
        Dim mensagens = NaJanela(
            Sub(frm)
                ' The boleto layout is chosen before filtering.
                frm.CboBoleto.SelectedValue = CInt(Enumeradores.TipoBoleto.Envelope)
                Filtrar(frm, 180, 181)
                Assert.Equal("2 - E-mails listados", frm.lbListados.Text)
                frm.BtnExecutar.PerformClick()
                Aguardar(frm.BwkEnviarEmails)
            End Sub)
        Assert.Empty(mensagens)
        Dim emails = Directory.GetFiles(PastaSmtp, "*.eml").Except(antes).Select(Function(x) File.ReadAllText(x)).ToList()
        Assert.Equal(2, emails.Count)
        ' The boleto file name carries invoice number 80, series A, the RPS, the client name and
        ' company 71.
        Assert.Contains(emails, Function(x) x.Contains("filename=""Nota180_") AndAlso x.Contains("filename=""Boleto80 - A (RPS 80)_CLIENTE ENVIO MENSAGENS_E71.pdf"""))
        Assert.Contains(emails, Function(x) x.Contains("filename=""Nota181_"))
        Assert.True(CBool(BancoTeste.Executar("SELECT BoletoImpresso FROM ContasReceber WHERE CodInterno = 7180")))
        ' The note written to Observações names the destination address.
        Assert.Contains("Duplicata enviada para cliente@um.test pelo Service NFS-e", CStr(BancoTeste.Executar("SELECT Observações FROM ContasReceber WHERE CodInterno = 7180")))
        ' Both NFS-e get finished history rows.
        Assert.Equal(2, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM HistoricoEmailNFSe WHERE CodEmpresa = 71 AND NumeroNFSe IN (180, 181) AND ProcessoFinalizado = 1")))
    End Sub

    <Fact>
    Public Sub SalvarArquivosGuardaXmlEPdfSemEnviarEmail()
        Preparar()
        NovaNota(50)
        Dim antes = If(Directory.Exists(PastaSmtp), Directory.GetFiles(PastaSmtp, "*.eml").Length, 0)
        Dim mensagens = NaJanela(
            Sub(frm)
                ' With the save action, files go to Funcoes.vPastaNFSe and no mail is sent.
                frm.CboAcao.SelectedValue = CInt(Enumeradores.AcaoTelaEmail.SalvarArquivos)
                Filtrar(frm, 150)
                frm.BtnExecutar.PerformClick()
                Aguardar(frm.BwkEnviarEmails)
            End Sub)
        Assert.Empty(mensagens)
        Dim arquivos = Directory.GetFiles(Funcoes.vPastaNFSe).Select(Function(x) Path.GetFileName(x))
        Assert.Contains("XML150_CLIENTE ENVIO MENSAGENS.xml", arquivos)
        Assert.Contains("Nota150_CLIENTE ENVIO MENSAGENS.pdf", arquivos)
        ' The .eml count is unchanged, so nothing was mailed.
        Assert.Equal(antes, If(Directory.Exists(PastaSmtp), Directory.GetFiles(PastaSmtp, "*.eml").Length, 0))
        Assert.True(CBool(BancoTeste.Executar("SELECT ProcessoFinalizado FROM HistoricoEmailNFSe WHERE CodEmpresa = 71 AND NumeroNFSe = 150 AND Acao = 4")))
    End Sub

    <Fact>
    Public Sub CodigoDoClienteBuscaOClienteEMostraSeuNome()
        Preparar()
        Dim mensagens = NaJanela(
            Sub(frm)
                ' The search dialog handler picks the first result; it is registered before the
                ' Leave event that opens the dialog.
                TelasTeste.AoAbrir(Of FrmBusca)(Sub(dlg) dlg.btnSelecionar.PerformClick())
                frm.TxtCodCliente.Text = "ENVIO MENSAGENS"
                ' Leaving the box runs the lookup by the typed name.
                Disparar(frm.TxtCodCliente, "Leave", EventArgs.Empty)
                ' The box text becomes "code | name" of the matching client.
                Assert.Equal("7101 | CLIENTE ENVIO MENSAGENS", frm.TxtCodCliente.Text)
            End Sub)
        Assert.Empty(mensagens)
    End Sub

    <Fact>
    Public Sub EnviarPorWhatsappEnfileiraMensagemEArquivos()
        Preparar()
        NovaNota(20)
        Dim mensagens = NaJanela(
            Sub(frm)
                ' Tab 1 makes Filtrar use the WhatsApp controls.
                frm.TabControl.SelectedIndex = 1
                Filtrar(frm, 120)
                Assert.Equal("1 - Documentos listados", frm.lbListadosWhats.Text)
                frm.BtnExecutarWhats.PerformClick()
                ' The WhatsApp send also runs on BwkEnviarEmails.
                Aguardar(frm.BwkEnviarEmails)
            End Sub)
        Assert.Empty(mensagens)
        ' The queued row holds only the phone's digits, and the template as plain text: the HTML
        ' body with nota in bold becomes "Segue a *nota*".
        Dim codigo = CInt(BancoTeste.Executar("SELECT CodInterno FROM SMSControle WHERE CodCliente = 7101 AND Celular = '11988887777' AND Whats = 1 AND Status = 'A' AND Mensagem = 'Segue a *nota*'"))
        ' Attachments go to a folder under the WhatsApp folder named Whats plus the queue code
        ' padded to ten digits; for example, code 5 gives Whats0000000005.
        Dim arquivos = Directory.GetFiles(Path.Combine(PastaWhats, $"Whats{codigo:D10}")).Select(Function(x) Path.GetFileName(x))
        Assert.Contains(arquivos, Function(x) x.StartsWith("XML120") AndAlso x.EndsWith(".xml"))
        Assert.Contains(arquivos, Function(x) x.StartsWith("Nota120") AndAlso x.EndsWith(".pdf"))
        ' The history row is flagged as a WhatsApp send.
        Assert.True(CBool(BancoTeste.Executar("SELECT EnviaWhatsapp FROM HistoricoEmailNFSe WHERE CodEmpresa = 71 AND NumeroNFSe = 120")))
    End Sub

    ''' <summary>With only the invoice contact field chosen, WhatsApp goes to the note's phone (the window shows no box for it: the sender's flag is set).</summary>
    <Fact>
    Public Sub EnviarPorWhatsappSoComContatoDaNotaUsaOTelefoneDaNota()
        Preparar()
        NovaNota(45)
        ' Sheet 7145 belongs to note 45, which is given its own phone number here.
        BancoTeste.Executar("UPDATE NotasFiscaisSaída SET Fone = '(11) 97777-6666' WHERE Planílha = 7145")
        Dim mensagens = NaJanela(
            Sub(frm)
                frm.TabControl.SelectedIndex = 1
                ' The private field and property are reached by reflection, because the window
                ' shows no control for this flag.
                Dim envio = GetType(FrmEnvioMensagens).GetField("_envioEmail", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
                GetType(Controladores.Emails.EnvioEmail).GetProperty("UsaContatoNota", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(envio, True)
                ' Unchecking the general contact data leaves the note's phone as the only phone
                ' source.
                frm.ChkUsaContatoDadosGerais.Checked = False
                Filtrar(frm, 145)
                frm.BtnExecutarWhats.PerformClick()
                Aguardar(frm.BwkEnviarEmails)
            End Sub)
        Assert.Empty(mensagens)
        ' The queued number is the digits of the note's phone, not the client's.
        Assert.Equal(1, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM SMSControle WHERE CodCliente = 7101 AND Celular = '11977776666' AND Whats = 1")))
    End Sub

    <Fact>
    Public Sub EspacoNaListaDoWhatsappDesmarcaEMarcaODocumento()
        Preparar()
        NovaNota(40)
        Dim mensagens = NaJanela(
            Sub(frm)
                frm.TabControl.SelectedIndex = 1
                Filtrar(frm, 140)
                ' A space sent through OnKeyPress toggles the current row: the first press
                ' unselects the only document, and the second selects it again.
                Dim espaco = Sub() Disparar(frm.DgvDadosWhats, "KeyPress", New KeyPressEventArgs(" "c))
                espaco()
                Assert.Equal("0 - Documentos selecionados", frm.lbSelecionadosWhats.Text)
                espaco()
                Assert.Equal("1 - Documentos selecionados", frm.lbSelecionadosWhats.Text)
            End Sub)
        Assert.Empty(mensagens)
    End Sub

    <Fact>
    Public Sub DoisCliquesNoBoletoDoWhatsappMostramAMensagemLivre()
        Preparar()
        NovaNota(60)
        BancoTeste.Executar("INSERT INTO BancosEmpresa (Empresa, CodBanco, FormaPagamento, MensagemLivre) VALUES (@p0, 1, 9, 'Nao receber apos o vencimento')", Empresa)
        BancoTeste.Executar("INSERT INTO ContasReceber (CodInterno, Empresa, Planílha, FormaPagamento) VALUES (7160, @p0, 7160, 9)", Empresa)
        Dim mensagens = NaJanela(
            Sub(frm)
                frm.TabControl.SelectedIndex = 1
                Filtrar(frm, 160)
                ' Double-click on the boleto image column of the first row.
                Disparar(frm.DgvDadosWhats, "CellContentDoubleClick", New DataGridViewCellEventArgs(frm.ImgBoletoEnviadoWhats.Index, 0))
            End Sub)
        ' The bank's free message appears as the only message box.
        Assert.Equal({"Nao receber apos o vencimento"}, mensagens)
    End Sub

    <Theory>
    <InlineData(0, 0, True, "Uma empresa deve ser selecionada.")>
    <InlineData(Empresa, 1, True, "A data inicial informada não pode ser maior que data final.")>
    <InlineData(Empresa, 0, False, "Pelo menos um campo de endereço de e-mail deverá estar selecionado.")>
    Public Sub FiltroInvalidoMostraAMensagemDaJanela(empresaEscolhida As Integer, diasDepois As Integer, usaCamposEmail As Boolean, esperada As String)
        Preparar()
        Dim mensagens = NaJanela(
            Sub(frm)
                ' The initial date becomes the final date plus diasDepois; 1 makes the start a day
                ' later, and 0 keeps the two dates equal.
                frm.TxtDataInicial.Value = frm.TxtDataFinal.Value.AddDays(diasDepois)
                ' All three address sources are set together, so False leaves none of them
                ' checked.
                For Each campo In {frm.ChkUsaEmailDadosGerais, frm.ChkUsaEmailEnderecoNota, frm.ChkUsaEmailCobrancaCliente}
                    campo.Checked = usaCamposEmail
                Next
                frm.BtnFiltrar.PerformClick()
                ' The grid stays unbound because validation stopped the filter.
                Assert.Null(frm.DgvDados.DataSource)
            End Sub, empresaEscolhida)
        ' Exactly one message is expected, the warning for that case.
        Assert.Equal(esperada, Assert.Single(mensagens))
    End Sub

    ''' <summary>Choosing a second company loads its own sending defaults, not the first one's.</summary>
    <Fact>
    Public Sub SegundaEmpresaEscolhidaTrazSeusPadroesDeEnvio()
        Preparar()
        ' Company 72 is seeded after Preparar, with listing of sent documents and the note address
        ' turned on, unlike 71.
        TelasTeste.SemearEmpresa(72, String.Empty)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET EmailListarEnviados = 1, EmailEnderecoNota = 1 WHERE CodEmpresa = 72")
        Dim marcados As New List(Of Boolean)
        NaJanela(Sub(frm)
                     ' Chosen after 71 has already been loaded by NaJanela.
                     frm.CboEmpresas.SelectedIndex = frm.CboEmpresas.FindString("0072")
                     ' The checkbox states are read inside the steps, before the window closes.
                     marcados.AddRange({frm.ChkListarDocumentosEnviados.Checked, frm.ChkUsaEmailEnderecoNota.Checked})
                 End Sub)
        Assert.Equal({True, True}, marcados)
    End Sub

    <Fact>
    Public Sub AtribuirEnviadoMarcaODocumentoEOTiraDaLista()
        Preparar()
        NovaNota(30)
        Dim mensagens = NaJanela(
            Sub(frm)
                Filtrar(frm, 130)
                ' Marks the listed document as sent and filters again; the wait covers that second
                ' filter.
                frm.BtnAtribuirEmailEnviado.PerformClick()
                Aguardar(frm.BwkFiltrarDocumentos)
            End Sub)
        Assert.Equal(2, mensagens.Count)
        ' The second message reports that the refiltered list is empty.
        Assert.StartsWith("Nenhum resultado encontrado.", mensagens(1))
        Assert.True(CBool(BancoTeste.Executar("SELECT EmailEnviado FROM RPS WHERE CodEmpresa = @p0 AND NumeroRPS = 30", Empresa)))
        ' The history message names the user ENVIO, set by Preparar.
        Assert.Equal("O status deste email foi atualizado manualmente pelo usuário ENVIO", BancoTeste.Executar("SELECT Mensagem FROM HistoricoEmailNFSe WHERE CodEmpresa = 71 AND NumeroNFSe = 130"))
    End Sub

    <Fact>
    Public Sub ModelosCadastrarEditarEReativar()
        Preparar()
        Dim mensagens = NaJanela(
            Sub(frm)
                ' Registered before the register button is clicked; the handler fills in and saves
                ' a new template.
                TelasTeste.AoAbrir(Of FrmCadModeloEmail)(Sub(dlg)
                    dlg.TxtNome.Text = "COBRANCA"
                    dlg.TxtAssunto.Text = "Boleto"
                    dlg.TxtMensagem.Text = "Segue o boleto"
                    dlg.BtnGravar.PerformClick()
                End Sub)
                frm.btnCadastrarModelo.PerformClick()
                ' The new template becomes the selected one.
                Assert.EndsWith("COBRANCA", frm.CboModelo.Text)

                TelasTeste.AoAbrir(Of FrmCadModeloEmail)(Sub(dlg)
                    dlg.TxtNome.Text = "COBRANCA MENSAL"
                    ' Renamed and made inactive on edit, so it should leave the list.
                    dlg.ChkAtivo.Checked = False
                    dlg.BtnGravar.PerformClick()
                End Sub)
                frm.btnEditarModelo.PerformClick()
                Assert.DoesNotContain(frm.CboModelo.Items.Cast(Of KeyValuePair(Of Integer, String)), Function(x) x.Value.EndsWith("COBRANCA MENSAL"))

                TelasTeste.AoAbrir(Of FrmReativarModelos)(Sub(dlg)
                    ' Checks the first entry in the reactivation dialog.
                    dlg.lstModelos.SetItemChecked(0, True)
                    dlg.btnReativar.PerformClick()
                End Sub)
                frm.btnAtivarModelo.PerformClick()
                Assert.Contains(frm.CboModelo.Items.Cast(Of KeyValuePair(Of Integer, String)), Function(x) x.Value.EndsWith("COBRANCA MENSAL"))
            End Sub)
        Assert.Empty(mensagens)
        ' The message from registration survives both the edit and the reactivation, and the
        ' template stays an e-mail one (EnviaWhatsapp 0).
        Assert.Equal("Segue o boleto", BancoTeste.Executar("SELECT MensagemEmail FROM ModeloEmailNFSe WHERE CodEmpresa = 71 AND Nome = 'COBRANCA MENSAL' AND Ativo = 1 AND EnviaWhatsapp = 0"))
    End Sub

    ''' <summary>The PDF folder button hands the company's PDF folder to Explorer (the stand-in stubs/Desktop/Explorer on PATH, as .ci/run puts it).</summary>
    <Fact>
    Public Sub PastaDosPdfAbreNoExplorer()
        Preparar()
        ' Path of the file that receives what is handed to Explorer; DESKTOP_ABERTOS overrides the
        ' default.
        Dim abertos = If(Environment.GetEnvironmentVariable("DESKTOP_ABERTOS"), "/tmp/desktop-abertos.txt")
        ' Deleted first, so its appearance can only come from this click.
        File.Delete(abertos)
        Dim mensagens = NaJanela(Sub(frm) frm.BtnAbrirDiretorioPDF.PerformClick())
        ' Waits up to 100 × 50 ms, five seconds, for the file to appear.
        For espera = 1 To 100
            If File.Exists(abertos) Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Assert.Empty(mensagens)
        ' The path received must be the PDF folder set by Preparar.
        Assert.Equal(Path.Combine(Path.GetTempPath(), "envio" & BancoTeste.Catalogo), File.ReadAllText(abertos).TrimEnd())
    End Sub

    <Fact>
    Public Sub SalvarArquivosComBucketGuardaXmlEPdfNoBucket()
        Preparar()
        NovaNota(70)
        Dim mensagens As List(Of String) = Nothing
        ' mensagens is assigned inside the lambda, because ComBucket takes an Action that returns
        ' nothing.
        ComBucket(Sub() mensagens = NaJanela(
            Sub(frm)
                frm.CboAcao.SelectedValue = CInt(Enumeradores.AcaoTelaEmail.SalvarArquivos)
                Filtrar(frm, 170)
                frm.BtnExecutar.PerformClick()
                Aguardar(frm.BwkEnviarEmails)
            End Sub))
        Assert.Empty(mensagens)
        Dim arquivos = ArquivosNoBucket()
        ' Keys are stored under Relatórios/Empresa71/NFSe.
        Assert.Contains("Relatórios/Empresa71/NFSe/XML170_CLIENTE ENVIO MENSAGENS.xml", arquivos)
        Assert.Contains("Relatórios/Empresa71/NFSe/Nota170_CLIENTE ENVIO MENSAGENS.pdf", arquivos)
        ' No local copy is left in the NFS-e folder.
        Assert.Empty(Directory.GetFiles(Funcoes.vPastaNFSe, "*170_*"))
    End Sub

    <Theory>
    <InlineData("PDF")>
    <InlineData("XML")>
    Public Sub PastaComBucketAbreOExploradorComOsArquivosDoBucket(pasta As String)
        Preparar()
        Dim listados As List(Of String) = Nothing
        Dim mensagens As List(Of String) = Nothing
        ComBucket(Sub()
                      ' A temp file is uploaded as Relatórios/PDF.txt or Relatórios/XML.txt, so
                      ' the explorer has an entry to list.
                      Funcoes.GravarArquivoBucket(Path.GetTempFileName(), Path.Combine(Application.StartupPath, "Relatórios", pasta & ".txt"))
                      mensagens = NaJanela(
                          Sub(frm)
                              ' The explorer dialog handler reads the listed file names and then
                              ' closes the dialog.
                              TelasTeste.AoAbrir(Of FrmExplorador)(Sub(dlg)
                                  listados = dlg.gridArquivos.Rows.Cast(Of DataGridViewRow)().Select(Function(x) CStr(x.Cells("NomeArquivo").Value)).ToList()
                                  dlg.Close()
                              End Sub)
                              ' Call is needed because a statement cannot begin with an If
                              ' expression.
                              Call If(pasta = "PDF", frm.BtnAbrirDiretorioPDF, frm.BtnAbrirDiretorioXML).PerformClick()
                          End Sub)
                  End Sub)
        Assert.Empty(mensagens)
        Assert.Contains($"Relatórios/{pasta}.txt", listados)
    End Sub

    ''' <summary>Saving an NFS-e's files with link-only NFS-e sending on still saves its PDF: the setting leaves the PDF out of plain e-mail only.</summary>
    <Fact>
    Public Sub SalvarArquivosComEnvioSomenteLinkGuardaOPdf()
        Preparar()
        NovaNota(55)
        ' The flag is turned on for 71, and Finally turns it off, because Preparar seeds company
        ' 71 only once and later tests reuse it.
        BancoTeste.Executar("UPDATE ParametrosNFSe SET EnviarSomenteLinkNfse = 1 WHERE CodEmpresa = @p0", Empresa)
        Try
            Dim mensagens = NaJanela(
                Sub(frm)
                    frm.CboAcao.SelectedValue = CInt(Enumeradores.AcaoTelaEmail.SalvarArquivos)
                    Filtrar(frm, 155)
                    frm.BtnExecutar.PerformClick()
                    Aguardar(frm.BwkEnviarEmails)
                End Sub)
            Assert.Empty(mensagens)
            ' The PDF is saved even with the link-only flag on.
            Assert.Contains("Nota155_CLIENTE ENVIO MENSAGENS.pdf", Directory.GetFiles(Funcoes.vPastaNFSe).Select(Function(x) Path.GetFileName(x)))
        Finally
            BancoTeste.Executar("UPDATE ParametrosNFSe SET EnviarSomenteLinkNfse = 0 WHERE CodEmpresa = @p0", Empresa)
        End Try
    End Sub

    ''' <summary>WhatsApp of a grouped bill (duplicate 7560) holding two NFS-e: it is queued once, with its history row, and both RPS are marked sent.</summary>
    <Fact>
    Public Sub EnviarPorWhatsappBoletoAgrupadoDeDuasNotasEnfileiraEMarcaAsDuas()
        Preparar()
        ' Both notes are linked to grouped duplicate 7560 through their sheets, 7156 and 7157.
        For Each numero In {56, 57}
            NovaNota(numero)
            BancoTeste.Executar("INSERT INTO ContasReceberAgrupadas (Cliente, DuplAgrupada, Empresa, Número, Planílha) VALUES (7101, 7560, @p0, 7560, @p1)", Empresa, 7100 + numero)
        Next
        Dim mensagens = NaJanela(
            Sub(frm)
                frm.TabControl.SelectedIndex = 1
                ' With the grouped-boleto process selected, filtering by number searches the
                ' grouped duplicate.
                frm.CboProcessoWhats.SelectedValue = CInt(Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados)
                ' Here 7560 is the grouped duplicate's number, not an NFS-e number.
                Filtrar(frm, 7560)
                Assert.Equal("1 - Documentos listados", frm.lbListadosWhats.Text)
                frm.BtnExecutarWhats.PerformClick()
                Aguardar(frm.BwkEnviarEmails)
            End Sub)
        Assert.Empty(mensagens)
        ' A single history row lists both NFS-e numbers, 156 and 157.
        Assert.True(CBool(BancoTeste.Executar("SELECT ProcessoFinalizado FROM HistoricoEmailNFSe WHERE CodEmpresa = 71 AND EnviaWhatsapp = 1 AND NumeroNFSeAgrupado = '156, 157'")))
        ' Both RPS rows are marked as sent.
        Assert.Equal(2, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM RPS WHERE CodEmpresa = @p0 AND NumeroRPS IN (56, 57) AND EmailEnviado = 1", Empresa)))
    End Sub

End Class
