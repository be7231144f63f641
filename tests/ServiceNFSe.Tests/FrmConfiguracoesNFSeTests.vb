Imports System.Drawing
Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util

''' <summary>FrmConfiguracoesNFSe: a company's NFS-e settings, through the window's own handlers.</summary>
Public Class FrmConfiguracoesNFSeTests

    Private Shared ReadOnly PastaSmtp As String = If(Environment.GetEnvironmentVariable("SMTP_DIR"), "/tmp/smtp-stand-in/mail")
    Private Shared ReadOnly PortaSmtp As Integer = CInt(If(Environment.GetEnvironmentVariable("SMTP_PORT"), "2525"))

    ''' <summary>Chooses the company in the window's own list, as the user does.</summary>
    Private Shared Sub Selecionar(janela As FrmConfiguracoesNFSe, codEmpresa As Integer)
        Dim combo = janela.cbxSelecionarEmpresa
        ' Items are matched on the text prefix "code |", so code 90 never matches an item for 903.
        ' When nothing matches, FindIndex gives -1 and the list is left with no selection rather
        ' than failing here.
        combo.SelectedIndex = combo.Items.Cast(Of Object)().ToList().FindIndex(Function(i) i.ToString().StartsWith(codEmpresa & " |"))
    End Sub

    ''' <summary>
    ''' Opens the settings window directly, not through the main menu, then selects the company so
    ''' its stored settings are loaded before the caller edits them.
    ''' </summary>
    Private Shared Function Abrir(codEmpresa As Integer) As FrmConfiguracoesNFSe
        Dim janela As New FrmConfiguracoesNFSe()
        ' Show runs before the selection so the window's Load event has already happened when a
        ' company is chosen.
        janela.Show()
        Selecionar(janela, codEmpresa)
        Return janela
    End Function

    ''' <summary>Clicks a button of the window, showing its tab first as the user must.</summary>
    Private Shared Sub Clicar(botao As Button)
        ' Walks up every ancestor, not only the direct parent, so a button inside nested tab pages
        ' gets each enclosing page selected in its own TabControl. A button outside any tab simply
        ' reaches the top with nothing selected.
        Dim pai = botao.Parent
        Do Until pai Is Nothing
            If TypeOf pai Is TabPage Then CType(pai.Parent, TabControl).SelectedTab = CType(pai, TabPage)
            pai = pai.Parent
        Loop
        ' The click comes only after the pages are selected, since a control on an unselected tab
        ' page is not visible and cannot be clicked as the user would.
        botao.PerformClick()
    End Sub

    ''' <summary>
    ''' Janelas.Executar answering Yes, with the city list the window reads (Dependencias\Prefeituras.csv
    ''' beside the running program, Application.StartupPath) holding this test's own Joinville lines.
    ''' </summary>
    Private Shared Function ExecutarComPrefeituras(acao As Action, ParamArray prestadoras() As String) As List(Of String)
        ' Joinville is added to MunicípiosIBGE only when absent, so repeated calls across tests
        ' never add a duplicate row.
        If CInt(BancoTeste.Executar("SELECT COUNT(*) FROM MunicípiosIBGE WHERE NomeMunic = 'JOINVILLE'")) = 0 Then BancoTeste.Executar("INSERT INTO MunicípiosIBGE (Uf, Munic, NomeMunic) VALUES ('42', '09102', 'JOINVILLE')")
        ' CreateDirectory also returns an existing Dependencias folder, so this works on the first
        ' call and on later ones.
        Dim arquivo = Path.Combine(Directory.CreateDirectory(Path.Combine(Application.StartupPath, "Dependencias")).FullName, "Prefeituras.csv")
        ' Writes one semicolon-separated line per provider: city, IBGE code, provider name, then
        ' four URLs built from the provider name with the suffixes -p, -h, -ap and -ah. The tests
        ' below expect -p when production is checked, -h when it is not, and -ap as the production
        ' authenticity URL.
        File.WriteAllLines(arquivo, prestadoras.Select(Function(p) $"JOINVILLE;4209102;{p};http://127.0.0.1:8085/{p}-p;http://127.0.0.1:8085/{p}-h;http://127.0.0.1:8085/{p}-ap;http://127.0.0.1:8085/{p}-ah"))
        Try
            ' Every question raised in acao is answered Yes, and the returned list holds the
            ' message texts the caller asserts on.
            Return Janelas.Executar(acao, DialogResult.Yes)
        Finally
            ' The file is removed even when the actions or their asserts fail, so a later test
            ' never reads this test's provider list.
            File.Delete(arquivo)
        End Try
    End Function

    ''' <summary>
    ''' Opens the window through the main menu, changes the series and lot size of a company that
    ''' already has settings, saves, and reselects the company to read the stored values. The
    ''' database is then checked directly, including that the seeded key was written back unchanged.
    ''' </summary>
    <Fact>
    Public Sub AbrePeloMenuGravaEReabreDoBanco()
        TelasTeste.SemearEmpresa(903)
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim mdi As New MDIPrincipal()
                mdi.Show()
                ' The menu item is found by its visible text, so renaming it breaks the test
                ' before any assert runs.
                CType(mdi.MenuPrincipal.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Editar Dados da Prestadora"), ToolStripMenuItem).PerformClick()
                ' Single fails if the menu opened no settings window, or more than one MDI child
                ' of that type.
                Dim janela = mdi.MdiChildren.OfType(Of FrmConfiguracoesNFSe)().Single()
                Selecionar(janela, 903)
                Assert.Equal("Alterando", janela.lbOperacao.Text)
                Assert.Equal("CHAVE-GUARDADA", janela.txtChave.Text)
                janela.txtSerieRPS.Text = "B"
                janela.txtQuantRps.Text = "40"
                Clicar(janela.BtnGravar)
                ' Selecting the same company again reloads it, so the next asserts read what was
                ' stored, not what was typed.
                Selecionar(janela, 903)
                Assert.Equal("B", janela.txtSerieRPS.Text)
                Assert.Equal("40", janela.txtQuantRps.Text)
                ' The flag is raised only around Close and lowered right after, so later tests
                ' start with it False.
                MDIPrincipal.FinalizarSistema = True
                mdi.Close()
                MDIPrincipal.FinalizarSistema = False
            End Sub, DialogResult.No)
        ' Exactly one message is expected: the confirmation of the change.
        Assert.Equal({"Cadastro alterado com Sucesso!"}, mensagens)
        Assert.Equal("B", CStr(BancoTeste.Executar("SELECT SerieRPS FROM ParametrosNFSe WHERE CodEmpresa = 903")))
        Assert.Equal(40, CInt(BancoTeste.Executar("SELECT MaxQtdRPSLote FROM ParametrosNFSe WHERE CodEmpresa = 903")))
        Assert.Equal("CHAVE-GUARDADA", CStr(BancoTeste.Executar("SELECT Chave FROM ParametrosNFSe WHERE CodEmpresa = 903")))
    End Sub

    ''' <summary>
    ''' Each case blanks one required field by control name and expects the window's single warning,
    ''' with nothing saved.
    ''' </summary>
    <Theory>
    <InlineData("txtChave", "Informe a Chave do sistema!")>
    <InlineData("txtQuantRps", "Informe a Quantidade de RPS's por Lote.")>
    <InlineData("txtUrlWebService", "Informe a URL do WebService!")>
    Public Sub CampoObrigatorioVazioDaAMensagemDaJanela(campo As String, mensagem As String)
        ' Each case gets its own company: 930 plus the message length modulo 50. "Informe a Chave
        ' do sistema!" has 27 characters and gives 957, the lot-size message (39) gives 969, and
        ' the URL message (28) gives 958, so no two cases share a row.
        Dim codEmpresa = 930 + mensagem.Length Mod 50
        TelasTeste.SemearEmpresa(codEmpresa)
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(codEmpresa)
                ' Controls.Find searches all nested containers, and Single fails if the name
                ' matches no control or several.
                janela.Controls.Find(campo, True).Single().Text = ""
                Clicar(janela.BtnGravar)
                janela.Close()
            End Sub, DialogResult.No)
        Assert.Equal({mensagem}, mensagens)
        ' The web service URL still holds the seeded value in every case, including the URL case
        ' itself, showing the failed validation wrote nothing.
        Assert.Equal("http://127.0.0.1:1/ws", CStr(BancoTeste.Executar("SELECT URLWebService FROM ParametrosNFSe WHERE CodEmpresa = @p0", codEmpresa)))
    End Sub

    ''' <summary>Cadastrar, right after another company was opened and its edit cancelled, saves the new one without the other's boleto advertising image.</summary>
    <Fact>
    Public Sub CadastraConfiguracaoParaEmpresaSemConfiguracao()
        ' Company 906 is seeded with Nothing as its second argument, and the asserts below show it
        ' then opens in inclusion mode. Company 919 gets full settings.
        TelasTeste.SemearEmpresa(906, Nothing)
        TelasTeste.SemearEmpresa(919)
        ' A 40×20 PNG is stored as 919's boleto advertising image, so there is an image that could
        ' be carried over to the next company's form.
        Using bmp As New Bitmap(40, 20), imagem As New MemoryStream
            bmp.Save(imagem, Imaging.ImageFormat.Png)
            BancoTeste.Executar("UPDATE ParametrosNFSe SET ImagemPublicidadeBoleto = @p0 WHERE CodEmpresa = 919", imagem.ToArray())
        End Using
        Dim mensagens = ExecutarComPrefeituras(
            Sub()
                Dim janela = Abrir(919)
                ' Confirms that 919's image was actually loaded before the cancel; otherwise the
                ' final DBNull check would prove nothing.
                Assert.NotNull(janela.pictureBoxPublicidadeBoleto.Image)
                Clicar(janela.BtnCancelar)
                ' Clicked directly rather than through Clicar, so no tab page is selected first.
                janela.btnCadastrarEmpresa.PerformClick()
                Selecionar(janela, 906)
                Assert.Equal("Incluindo", janela.lbOperacao.Text)
                ' The provider and its non-production URL come from the BETHA line of the provider
                ' list written for this test.
                Assert.Equal("BETHA", janela.cbxPrestadora.Text)
                Assert.Equal("http://127.0.0.1:8085/BETHA-h", janela.txtUrlWebService.Text)
                janela.txtChave.Text = "CHAVE-906"
                ' The first entries of both lists are chosen so that every required field is
                ' filled before saving.
                janela.cbxTipoRPS.SelectedIndex = 0
                janela.cbxCodItemListaServico.SelectedIndex = 0
                janela.txtSerieRPS.Text = "A"
                janela.txtQuantRps.Text = "50"
                Clicar(janela.BtnGravar)
                janela.Close()
            End Sub, "BETHA")
        ' Only the presence of the confirmation is checked; other entries in the list are not
        ' asserted.
        Assert.Contains("Cadastro efetuado com Sucesso!", mensagens)
        Assert.Equal("BETHA", CStr(BancoTeste.Executar("SELECT Prestadora FROM ParametrosNFSe WHERE CodEmpresa = 906")))
        Assert.Equal("CHAVE-906", CStr(BancoTeste.Executar("SELECT Chave FROM ParametrosNFSe WHERE CodEmpresa = 906")))
        ' DBNull shows that the image loaded for 919 was not saved with 906.
        Assert.IsType(Of DBNull)(BancoTeste.Executar("SELECT ImagemPublicidadeBoleto FROM ParametrosNFSe WHERE CodEmpresa = 906"))
    End Sub

    <Fact>
    Public Sub EliminarApagaAConfiguracaoDaEmpresa()
        TelasTeste.SemearEmpresa(905)
        ' A tax code row is seeded so the final count shows the deletion reaches
        ' CodigosTributacaoNFSe as well as ParametrosNFSe.
        BancoTeste.Executar("INSERT INTO CodigosTributacaoNFSe (CodEmpresa, ItemListaServico, CodigoTributacaoMunicipio) VALUES (905, '107', '0107')")
        ' The deletion question is answered Yes through Janelas.Executar.
        Dim mensagens = Janelas.Executar(Sub() Clicar(Abrir(905).BtnEliminar), DialogResult.Yes)
        Assert.Contains("Cadastro eliminado com Sucesso!", mensagens)
        Assert.Equal(0, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM ParametrosNFSe WHERE CodEmpresa = 905")))
        Assert.Equal(0, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM CodigosTributacaoNFSe WHERE CodEmpresa = 905")))
    End Sub

    <Fact>
    Public Sub CancelarDescartaAEdicao()
        TelasTeste.SemearEmpresa(912)
        Janelas.Executar(
            Sub()
                Dim janela = Abrir(912)
                janela.txtSerieRPS.Text = "Z"
                Clicar(janela.BtnCancelar)
                ' Cancel empties both the operation label and the edited fields.
                Assert.Equal("", janela.lbOperacao.Text)
                Assert.Equal("", janela.txtSerieRPS.Text)
                ' Reselecting shows the seeded series A, since the typed Z was never saved.
                Selecionar(janela, 912)
                Assert.Equal("A", janela.txtSerieRPS.Text)
                janela.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub TrocaPrestadoraEAmbienteAtualizamAsUrls()
        TelasTeste.SemearEmpresa(913)
        Dim mensagens = ExecutarComPrefeituras(
            Sub()
                Dim janela = Abrir(913)
                ' Changing the provider alone rewrites the URL to that provider's non-production
                ' entry from the list.
                janela.cbxPrestadora.SelectedItem = Enumeradores.Prestadora.GINFES
                Assert.Equal("http://127.0.0.1:8085/GINFES-h", janela.txtUrlWebService.Text)
                ' Checking production switches both the web service and authenticity URLs to the
                ' -p and -ap entries and colours the URL text blue; unchecking turns it red.
                janela.chkProducao.Checked = True
                Assert.Equal("http://127.0.0.1:8085/GINFES-p", janela.txtUrlWebService.Text)
                Assert.Equal("http://127.0.0.1:8085/GINFES-ap", janela.txtUrlAutenticidade.Text)
                Assert.Equal(Color.Blue, janela.txtUrlWebService.ForeColor)
                janela.chkProducao.Checked = False
                Assert.Equal(Color.Red, janela.txtUrlWebService.ForeColor)
                ' With the URL box emptied, the refresh button fills it again from the list for
                ' the current provider and environment.
                janela.txtUrlWebService.Text = ""
                Clicar(janela.btnAtualizarURLWebService)
                Assert.Equal("http://127.0.0.1:8085/GINFES-h", janela.txtUrlWebService.Text)
                Clicar(janela.BtnGravar)
                janela.Close()
            End Sub, "BETHA", "GINFES")
        Assert.Contains("Cadastro alterado com Sucesso!", mensagens)
        Assert.Equal("GINFES", CStr(BancoTeste.Executar("SELECT Prestadora FROM ParametrosNFSe WHERE CodEmpresa = 913")))
        ' The saved URL is the non-production one, because production was unchecked before saving.
        Assert.Equal("http://127.0.0.1:8085/GINFES-h", CStr(BancoTeste.Executar("SELECT URLWebService FROM ParametrosNFSe WHERE CodEmpresa = 913")))
    End Sub

    <Fact>
    Public Sub CodigosDeTributacaoSaoGravadosComAEmpresa()
        TelasTeste.SemearEmpresa(914)
        Janelas.Executar(
            Sub()
                Dim janela = Abrir(914)
                ' The handler is registered before the button is clicked so it acts on the tax
                ' code dialog that the click opens. It picks item 107, types the municipal code
                ' and saves.
                TelasTeste.AoAbrir(Of FrmCodigosTributacao)(
                    Sub(f)
                        f.cbxItemListaServico.SelectedValue = "107"
                        f.txtCodigoTributacaoMunicipio.Text = "0107"
                        f.btnGravar.PerformClick()
                    End Sub)
                Clicar(janela.btnNovoCodigoTributacao)
                ' One grid row after the first dialog shows the new code reached the window's
                ' list.
                Assert.Equal(1, janela.GridCodigosTributacao.Rows.Count)
                ' The second dialog, opened by the edit button on the selected row, only adds the
                ' CNAE to that same code.
                TelasTeste.AoAbrir(Of FrmCodigosTributacao)(
                    Sub(f)
                        f.txtCnae.Text = "6209100"
                        f.btnGravar.PerformClick()
                    End Sub)
                janela.GridCodigosTributacao.Rows(0).Selected = True
                Clicar(janela.btnEditarCodigoTributacao)
                Clicar(janela.BtnGravar)
                janela.Close()
            End Sub, DialogResult.No)
        ' Count and combined fields are checked in one value. A single row holding code 0107, CNAE
        ' 6209100 and item 107 gives "1|0107|6209100|107"; a duplicate row left by the edit would
        ' make the count 2.
        Assert.Equal("1|0107|6209100|107", CStr(BancoTeste.Executar("SELECT CAST(COUNT(*) AS nvarchar(10)) + '|' + MAX(CodigoTributacaoMunicipio + '|' + Cnae + '|' + ItemListaServico) FROM CodigosTributacaoNFSe WHERE CodEmpresa = 914")))
    End Sub

    <Fact>
    Public Sub CodigoDeServicoLC116EntraNaListaDaJanela()
        TelasTeste.SemearEmpresa(915)
        Janelas.Executar(
            Sub()
                Dim janela = Abrir(915)
                ' The code dialog saves code 1709 with its description; the window's button opens
                ' it, and the window's service item list must then show the new entry.
                TelasTeste.AoAbrir(Of FrmCadastroCodServico)(
                    Sub(f)
                        f.MtxtCodigo.Text = "1709"
                        f.TxtDescricao.Text = "Assessoria ou consultoria"
                        f.BtnGravar.PerformClick()
                    End Sub)
                Clicar(janela.BtnCadastroCodServico)
                Assert.Contains(janela.cbxCodItemListaServico.Items.Cast(Of Object)(), Function(i) i.ToString().Contains("1709 - Assessoria ou consultoria"))
                janela.Close()
            End Sub)
        ' The code is also checked in TipoServiços, the table the dialog writes to.
        Assert.Equal("Assessoria ou consultoria", CStr(BancoTeste.Executar("SELECT Descrição FROM TipoServiços WHERE Código = '1709'")))
    End Sub

    <Theory>
    <InlineData("SEGREDO", "Sincronizado com sucesso")>
    <InlineData("ERRADA", "Usuário ou senha sem permissão para esta liberação!")>
    Public Sub SincronizaTipoIssComLiberacaoPorSenha(senha As String, mensagem As String)
        ' Each case gets its own company: 916 plus the password length modulo 2. "SEGREDO" (7
        ' characters) uses 917 and "ERRADA" (6) uses 916.
        Dim codEmpresa = 916 + senha.Length Mod 2
        TelasTeste.SemearEmpresa(codEmpresa)
        ' An existing row with code X for the company lets the asserts tell whether the sync
        ' replaced the company's rows.
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Codigo, Descreve, Empresa) VALUES (221, 'X', 'anterior', @p0)", codEmpresa)
        ' The LIBERA user is inserted only once, with its password stored through
        ' Funcoes.CriptografaSenha.
        If CInt(BancoTeste.Executar("SELECT COUNT(*) FROM Senhas WHERE Usuário = 'LIBERA'")) = 0 Then
            BancoTeste.Executar("INSERT INTO Senhas (IDUsuário, Usuário, SenhaSis, NívelLiberação, UsuárioInativo) VALUES (77, 'LIBERA', @p0, @p1, 0)", Funcoes.CriptografaSenha("SEGREDO"), CInt(Enumeradores.NivelLiberacao.Administrativo))
        End If
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(codEmpresa)
                TelasTeste.AoAbrir(Of FrmSenhaLiberacao)(
                    Sub(f)
                        f.txtUsuario.Text = "LIBERA"
                        f.txtSenha.Text = senha
                        f.btnLiberar.PerformClick()
                        ' When the release fails, Cancel is clicked so the dialog closes.
                        If Not f.Liberado Then f.btnCancelar.PerformClick()
                    End Sub)
                Clicar(janela.btnSincronizaTipoIssService)
                janela.Close()
            End Sub, DialogResult.Yes)
        Assert.Equal(mensagem, mensagens.Last())
        Dim liberado = mensagem.StartsWith("Sincronizado")
        ' When released, the old X row is gone (count 0) and at least one row with code 1 exists
        ' for the company or for no company. When refused, X is still there.
        Assert.Equal(If(liberado, 0, 1), CInt(BancoTeste.Executar("SELECT COUNT(*) FROM DadosEntidades WHERE CodEntidade = 221 AND Codigo = 'X' AND Empresa = @p0", codEmpresa)))
        If liberado Then Assert.NotEqual(0, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM DadosEntidades WHERE CodEntidade = 221 AND Codigo = '1' AND (Empresa = @p0 OR Empresa IS NULL)", codEmpresa)))
    End Sub

    <Fact>
    Public Sub PastaDosXmlsELogoSaoGravados()
        TelasTeste.SemearEmpresa(918)
        ' The folder name carries BancoTeste.Catalogo, keeping it separate for each test catalog.
        Dim pasta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "xmls" & BancoTeste.Catalogo)).FullName
        Dim imagem = Path.Combine(pasta, "logo.png")
        Using bmp As New Bitmap(40, 20)
            bmp.Save(imagem, Imaging.ImageFormat.Png)
        End Using
        Janelas.Executar(
            Sub()
                Dim janela = Abrir(918)
                ' Escolher sets the path the next folder or file chooser returns, so it is called
                ' before each button that opens one.
                TelasTeste.Escolher(pasta)
                Clicar(janela.btnProcuraPastaXml)
                Assert.Equal(pasta, janela.txtPastaXmls.Text)
                TelasTeste.Escolher(imagem)
                Clicar(janela.btnAdicionarLogo)
                Assert.NotNull(janela.pictureBoxLogo.Image)
                Clicar(janela.BtnGravar)
                janela.Close()
            End Sub, DialogResult.No)
        Assert.Equal(pasta, CStr(BancoTeste.Executar("SELECT PastaXMLs FROM ParametrosNFSe WHERE CodEmpresa = 918")))
        ' Only the type is checked: a byte array means the logo image was stored.
        Assert.IsType(Of Byte())(BancoTeste.Executar("SELECT LogoEmpresa FROM ParametrosNFSe WHERE CodEmpresa = 918"))
    End Sub

    <Fact>
    Public Sub LayoutDoRelatorioEditaExportaExcluiImportaEVisualiza()
        TelasTeste.SemearEmpresa(908)
        ' One RPS row for company 908, dated today, gives the report preview a document to show.
        BancoTeste.Executar("INSERT INTO RPS (CodEmpresa, NumeroRPS, SerieRPS, NumeroLote, NumeroNFSe, DataEmissaoNFSe, StatusRPS, RPSProducao) VALUES (908, 10, 'A', 3, 55, @p0, 'N', 0)", Date.Today)
        Dim arquivo = Path.Combine(Path.GetTempPath(), $"layout{BancoTeste.Catalogo}.xml")
        ' Re-reads the stored layout on each call, so each assert sees the state left by the
        ' preceding button.
        Dim layout = Function() BancoTeste.Executar("SELECT RelatorioDevExpressArray FROM ParametrosNFSe WHERE CodEmpresa = 908")
        Dim pdf As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(908)
                janela.chkUtilizarDevExpress.Checked = True
                ' The layout editor opened by the new-layout button is saved at once, which stores
                ' a layout as bytes.
                TelasTeste.AoAbrir(Of FrmEdicaoRelatorio)(Sub(f) f.btnSalvar.PerformClick())
                Clicar(janela.btnNovoLayoutDevExpress)
                Assert.IsType(Of Byte())(layout())
                TelasTeste.Escolher(arquivo)
                ' Export writes the stored layout to the chosen file; that same file is imported
                ' back after the delete.
                Clicar(janela.btnExportarLayoutDevExpress)
                ' The deletion is confirmed by the Yes answer given to Janelas.Executar, which
                ' leaves the column null.
                Clicar(janela.btnExcluirRelatorioDevExpress)
                Assert.IsType(Of DBNull)(layout())
                TelasTeste.Escolher(arquivo)
                Clicar(janela.btnImportarLayoutDevExpress)
                Clicar(janela.btnVisualizarLayoutDevExpress)
                ' The preview window's ArquivoPdf is kept so the file's existence can be checked
                ' after the window is closed.
                pdf = Application.OpenForms.OfType(Of FrmVisualizarRelatorio)().Single().ArquivoPdf
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.StartsWith("<?xml", File.ReadAllText(arquivo))
        ' The reimported bytes, read as UTF-8, equal the exported XML text, so export and import
        ' round-trip unchanged.
        Assert.Equal(File.ReadAllText(arquivo), System.Text.Encoding.UTF8.GetString(CType(layout(), Byte())))
        Assert.Contains(mensagens, Function(m) m.Contains("foi excluído com sucesso"))
        Assert.Contains("Layout exportado com sucesso.", mensagens)
        Assert.Contains("Layout importado com sucesso.", mensagens)
        Assert.True(File.Exists(pdf))
    End Sub

    <Fact>
    Public Sub ConfiguracoesDeEmailETesteChegamAoServidor()
        TelasTeste.SemearEmpresa(910)
        ' The address is made unique with the catalog name, so the .eml search finds this run's
        ' message among others in the shared folder.
        Dim endereco = $"cfg{BancoTeste.Catalogo}@empresa.test"
        ' The current user name must match the Senhas row inserted next, which holds the SMTP host
        ' and port with authentication off.
        Funcoes.vNOMEUsuario = "CFG910"
        BancoTeste.Executar("INSERT INTO Senhas (IDUsuário, Usuário, Email, EmailSmtp, PortaEmail, SSL, EmailAutenticado, EmailUsuário, EmailSenha) VALUES (91, 'CFG910', @p0, '127.0.0.1', @p1, 2, 0, '', '')", endereco, PortaSmtp)
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(910)
                ' The server option is unchecked before opening the e-mail settings, which are
                ' then expected to show the current user's address.
                janela.chkUsaServidorEmail.Checked = False
                Clicar(janela.btnVisualizarConfiguracoesEmail)
                Dim email = Application.OpenForms.OfType(Of frmConfiguracoesEmail)().Single()
                Assert.Equal(endereco, email.txtEmail.Text)
                email.Close()
                ' The test button is disabled while sending. The loop pumps window messages every
                ' 50 ms until the button is enabled again or 30 seconds pass.
                Clicar(janela.btnTestarEnvioEmail)
                Dim limite = Date.Now.AddSeconds(30)
                Do While Not janela.btnTestarEnvioEmail.Enabled AndAlso Date.Now < limite
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                Loop
                janela.Close()
            End Sub)
        ' Exactly one message is expected: the success of the test send.
        Assert.Equal({"E-mail de teste enviado com sucesso!"}, mensagens)
        Assert.Contains(Directory.GetFiles(PastaSmtp, "*.eml"), Function(f) File.ReadAllText(f).Contains(endereco))
    End Sub

    <Theory>
    <InlineData(False, "Filtros Padrões de E-mail", "EmailProcesso", "EmailListarEnviados")>
    <InlineData(True, "Filtros Padrões de WhatsApp", "WhatsAppProcesso", "WhatsAppListarEnviados")>
    Public Sub FiltrosPadroesSaoGravados(whatsapp As Boolean, titulo As String, colunaProcesso As String, colunaEnviados As String)
        ' Separate companies for the e-mail and WhatsApp cases keep their stored filters apart.
        Dim codEmpresa = If(whatsapp, 911, 907)
        TelasTeste.SemearEmpresa(codEmpresa)
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(codEmpresa)
                ' The dialog is matched by its title rather than by a type, and its controls are
                ' reached by name.
                TelasTeste.AoAbrir(Function(f) f.Text = titulo,
                    Sub(dialogo)
                        ' Index 2 is the third process in the list, stored as 3 in the process
                        ' column checked at the end.
                        CType(dialogo.Controls("CboProcesso"), ComboBox).SelectedIndex = 2
                        CType(dialogo.Controls("ChkListFiltros"), CheckedListBox).SetItemChecked(0, True)
                        CType(dialogo.Controls("BtnGravar"), Button).PerformClick()
                    End Sub)
                Clicar(If(whatsapp, janela.BtnFiltrosWhats, janela.BtnFiltrosEmail))
                janela.Close()
            End Sub)
        Assert.Equal({"Filtros padrões gravados com Sucesso!"}, mensagens)
        ' The column names come from the inline data, so one body checks either the e-mail columns
        ' or the WhatsApp columns.
        Assert.Equal(3, CInt(BancoTeste.Executar($"SELECT {colunaProcesso} FROM ParametrosNFSe WHERE CodEmpresa = @p0", codEmpresa)))
        Assert.True(CBool(BancoTeste.Executar($"SELECT {colunaEnviados} FROM ParametrosNFSe WHERE CodEmpresa = @p0", codEmpresa)))
    End Sub

    ''' <summary>Choosing production for an ATENDE_NET company in Cascavel, where that provider has a web service, brings the production URLs (the company has no IBGE code, so the list's ATENDE_NET line serves it).</summary>
    <Fact>
    Public Sub AtendeNetEmCascavelTrocaAsUrlsComOAmbiente()
        TelasTeste.SemearEmpresa(920, "ATENDE_NET")
        ' The city is changed after seeding, so the company's city differs from the only city in
        ' the provider list.
        BancoTeste.Executar("UPDATE Empresas SET Município = 'CASCAVEL' WHERE CodEmpresa = 920")
        ExecutarComPrefeituras(
            Sub()
                Dim janela = Abrir(920)
                janela.chkProducao.Checked = True
                Assert.Equal("http://127.0.0.1:8085/ATENDE_NET-p", janela.txtUrlWebService.Text)
                janela.Close()
            End Sub, "ATENDE_NET")
    End Sub

    ''' <summary>Opening a SAO_PAULO_SP company's settings offers that provider's own options, such as duplicates in the service description.</summary>
    <Fact>
    Public Sub SaoPauloSpMostraSuasOpcoes()
        TelasTeste.SemearEmpresa(922, "SAO_PAULO_SP")
        Janelas.Executar(
            Sub()
                Dim janela = Abrir(922)
                ' The option is expected to be enabled right after opening, with no provider
                ' change made in the window.
                Assert.True(janela.ChkExibirDuplicatasDiscriminacaoServicos.Enabled)
                janela.Close()
            End Sub, DialogResult.No)
    End Sub

End Class
