Imports System.Reflection
Imports ServiceNFSe.Forms
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

''' <summary>
''' The jobs of the NFS-e window, each through the window's own controls: the window is
''' opened, the state that choosing the company leaves is set up behind the licence check (the
''' company picked in the list with the selection handler held off, then the globals and the steps
''' that handler runs after the check), the operation picked, the filter filled and the job's
''' control clicked, against the SQL Server stand-in and the city-hall stand-in on PREF_PORT.
''' </summary>
Public Class FrmPrincipalTests

    Private Shared ReadOnly Prefeitura As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PREF_PORT"), "8085")
    Private Shared _codigo As Integer = 600

    ''' <summary>A CNPJ with valid check digits, new on each run (the stand-in keeps lots per CNPJ).</summary>
    Private Shared Function NovoCnpj() As String
        Dim cnpj = ((Date.Now.Ticks \ 10 + _codigo) Mod 100000000).ToString("00000000") & "0001"
        For Each pesos In {"543298765432", "6543298765432"}
            Dim soma = Enumerable.Range(0, pesos.Length).Sum(Function(i) Val(cnpj(i)) * Val(pesos(i)))
            cnpj &= If(soma Mod 11 < 2, 0, 11 - soma Mod 11).ToString
        Next
        Return cnpj
    End Function

    ''' <summary>A new company of the provider with a customer and its NFS-e parameters; returns its code.</summary>
    Private Shared Function NovaEmpresa(prestadora As Prestadora, Optional url As String = "/abrasf", Optional cnpj As String = Nothing,
                                        Optional cidade As String = "RIO BRANCO", Optional uf As String = "AC", Optional ibge As String = "1200401") As Integer
        BancoTeste.Preparar()
        _codigo += 1
        Dim cod = _codigo
        BancoTeste.Executar("INSERT INTO Empresas (CodEmpresa, Unidade, CGC, RazãoSocial, Fantasia, InscriçãoMunicipal, Município, Uf, CEP, Endereço, Bairro, CNAE, Telefone, Email, SimplesFederal, Simples, LucroRealCumulativo, TipoLucro) " &
                            "VALUES (@p0, @p0, @p1, 'PRESTADORA TESTE LTDA', 'PRESTADORA', '12345', @p2, @p3, '69900000', 'RUA UM', 'CENTRO', '6201501', '6832230000', 'p@teste.com', 0, 0, 0, '0')", cod, If(cnpj, NovoCnpj()), cidade, uf)
        If CInt(BancoTeste.Executar("SELECT COUNT(*) FROM MunicípiosIBGE WHERE Uf = @p0 AND Munic = @p1", ibge.Substring(0, 2), ibge.Substring(2))) = 0 Then
            BancoTeste.Executar("INSERT INTO MunicípiosIBGE (Uf, Munic, NomeMunic) VALUES (@p0, @p1, @p2)", ibge.Substring(0, 2), ibge.Substring(2), cidade)
        End If
        BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Nome, Fantasia, CGCCPF, Endereço, NumCasa, Bairro, Cidade, Estado, CEP, Email, TpISS, CodOcupação) " &
                            "VALUES (@p0, 'TOMADOR TESTE SA', 'TOMADOR', '11444777000161', 'AV BRASIL', '100', 'BOSQUE', @p1, @p2, '69900100', 't@teste.com', '1', '1')", cod, cidade, uf)
        BancoTeste.Executar("INSERT INTO ParametrosNFSe (CodEmpresa, Prestadora, URLWebService, Producao, MaxQtdRPSLote, SerieRPS, TipoRPS, NaturezaOperacao, RegimeTributacao, CodItemListaServico, PastaXMLs, UsaCertificado, ConciliaLote, NaoUtilizaMensagemLivrePadrao, FormaEnvioNumeroEndereco, FormaEnvioRelatorioGR, NomenclaturaDosArquivos, URLAutenticidade) " &
                            "VALUES (@p0, @p1, @p2, 0, 50, '1', '1', '1', '0', '0107', @p3, 0, 0, 0, 3, 0, 2, 'http://autenticidade/{NFSE}/{CV}')",
                            cod, prestadora.ToString, If(url.StartsWith("/"), Prefeitura & url, url), Path.Combine(Path.GetTempPath(), "frm" & BancoTeste.Catalogo))
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Unidade, Codigo) VALUES (160, @p0, 'False')", cod)
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Codigo, Descreve) VALUES (227, @p0, '')", cod)
        BancoTeste.Executar("INSERT INTO CodigosTributacaoNFSe (ItemListaServico, Cnae, CodigoTributacaoMunicipio, CodEmpresa) VALUES ('0107', '6201501', '010701', @p0)", cod)
        Return cod
    End Function

    Private Shared Sub InserirNota(cod As Integer, numero As Integer, Optional plaSubstituida As Object = Nothing)
        BancoTeste.Executar("INSERT INTO NotasFiscaisSaída (Empresa, Cliente, NomeCliente, NúmeroNota, Série, Planílha, PlaSubstituída, DataEmissão, DataMovimento, ValorNF, ValorNota, BaseISS, ISS, VISS, Status, CodTipoServiço, Operação, TextoNF1, DISS, DPIS, DCOFINS, DCSLL, DINSS, DIRPF) " &
                            "VALUES (@p0, @p0, 'TOMADOR TESTE SA', @p1, '1', @p1, @p2, @p3, @p3, 150, 150, 150, 5, 7.5, 'A', '0107', 'NF', 'SERVICO DE PROGRAMACAO', 0, 0, 0, 0, 0, 0)", cod, numero.ToString, plaSubstituida, Date.Today)
    End Sub

    ''' <summary>
    ''' Opens the window on the company as choosing it leaves the window once the licence check has
    ''' passed: the company picked with cbxEmpresas' handler held off (the check is not run, nor
    ''' passed), then what cbxEmpresas_SelectedValueChanged sets after it.
    ''' </summary>
    Private Shared Function Abrir(cod As Integer) As FrmPrincipal
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
        BancoDeDados.AtualizarMySettings(BancoTeste.ConfigTeste())
        Dim janela As New FrmPrincipal
        janela.Show()
        Dim selecao = DirectCast([Delegate].CreateDelegate(GetType(EventHandler), janela, Metodo("cbxEmpresas_SelectedValueChanged")), EventHandler)
        RemoveHandler janela.cbxEmpresas.SelectedValueChanged, selecao
        janela.cbxEmpresas.SelectedIndex = janela.cbxEmpresas.FindString(cod.ToString("0000"))
        AddHandler janela.cbxEmpresas.SelectedValueChanged, selecao
        vCODEMPRESA = cod
        vPrestadora = RetornarPrestadora(cod)
        dadosEmpresa = Empresa.ListarDadosEmpresa(cod)
        dadosConfigurador = ConfiguracaoEmpresa.ListarDadosConfiguracao(cod)
        Assert.True(VerificaPaths(dadosEmpresa))
        janela.ValidadeCertificado()
        vSERIE = NZ(pesquisa("Codigo", "DadosEntidades", "CodEntidade=15 AND Descreve= " & cod), String.Empty).ToString.Trim.ToUpper
        If String.IsNullOrWhiteSpace(vSERIE) Then vSERIE = dadosConfigurador.SerieRps
        vMAXQtdRPSLote = NZ(pesquisa("MaxQtdRPSLote", "ParametrosNFSe", "CodEmpresa = " & cod), "50")
        janela.CarregarComboBox(janela.cbxServicos)
        vUsaCertificado = dadosConfigurador.UsaCertificado
        vAssinarXmlConsulta = dadosConfigurador.AssinarXmlConsulta
        vAssinarXmlCancelamento = dadosConfigurador.AssinarXmlCancelamento
        Metodo("PrepararFormularioPorPrestadora").Invoke(janela, Nothing)
        Integracoes.PadraoNFSeNacional._utilizouConsultaMei = False
        janela.gbxGerarLote.Enabled = True
        janela.BtnAbrirDiretorioXML.Enabled = True
        Return janela
    End Function

    Private Shared Function Metodo(nome As String) As MethodInfo
        Return GetType(FrmPrincipal).GetMethod(nome, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
    End Function

    ''' <summary>Picks the operation and searches by RPS (or lot) number, or by today's date, as the user does with btnPesquisar.</summary>
    Private Shared Sub Pesquisar(janela As FrmPrincipal, operacao As String, inicial As Integer, final As Integer, Optional porLote As Boolean = False, Optional porData As Boolean = False)
        With janela
            .cbxServicos.SelectedIndex = .cbxServicos.FindStringExact(operacao)
            Assert.Equal(operacao, .cbxServicos.Text)
            If porLote Then .rdbPorLoteRPS.Checked = True Else .rdbPorRPS.Checked = True
            If porData Then .rdbPorData.Checked = True
            .txtNotaInicial.Text = inicial.ToString
            .txtNotaFinal.Text = final.ToString
            .txtSerie.Text = "1"
            .btnPesquisar.PerformClick()
        End With
    End Sub

    Private Shared Function Rps(cod As Integer, numero As Integer, campo As String) As String
        Return Convert.ToString(BancoTeste.Executar($"SELECT {campo} FROM RPS WHERE CodEmpresa = @p0 AND NumeroRps = @p1", cod, numero))
    End Function

    Private Shared Function Grade(janela As FrmPrincipal) As String
        Dim tabela = If(TryCast(janela.gridResposta.DataSource, DataView)?.ToTable(), New DataTable)
        Return janela.lbMensagem.Text & ": " & String.Join(" | ", tabela.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Select(Function(v) Convert.ToString(v))))
    End Function

    ''' <summary>Answers each dialog of type T the window opens (on the window's thread) with the given steps.</summary>
    Private Shared Sub Responder(Of T As Form)(resposta As Action(Of T))
        Dim relogio As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler relogio.Tick, Sub()
                                     For Each dialogo In Application.OpenForms.OfType(Of T)().Where(Function(f) f.Visible).ToList()
                                         resposta(dialogo)
                                     Next
                                 End Sub
        relogio.Start()
    End Sub

    ''' <summary>The reason dialog answered as a user does: code 1 picked (where codes are offered), its description typed.</summary>
    Private Shared Sub MotivoErroNaEmissao(dialogo As FrmMotivoCancela)
        If dialogo.cbxMotivo.Visible Then dialogo.cbxMotivo.SelectedIndex = 0
        dialogo.txtDescricao.Text = "Erro na emissão da nota"
        dialogo.btnConfirmar.PerformClick()
    End Sub

    ''' <summary>Answers the folder or file dialog (Mono's common dialog form) as a user choosing the path does.</summary>
    Private Shared Sub EscolherNoDialogo(caminho As String)
        Dim relogio As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler relogio.Tick,
            Sub()
                For Each dialogo In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.GetType().Name = "DialogForm").ToList()
                    Dim dono = dialogo.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialogo)
                    If TypeOf dono Is FolderBrowserDialog Then
                        GetType(FolderBrowserDialog).GetField("selectedPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(dono, caminho)
                        dialogo.DialogResult = DialogResult.OK
                    Else
                        DirectCast(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dono), ComboBox).Text = caminho
                        DirectCast(GetType(FileDialog).GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dono), Button).PerformClick()
                    End If
                Next
            End Sub
        relogio.Start()
    End Sub

    Private Shared Sub Selecionar(janela As FrmPrincipal, Optional linha As Integer = 0)
        janela.listaDados.SelectedItems.Clear()
        janela.listaDados.Items(linha).Selected = True
    End Sub

    ''' <summary>Pesquisar lists the RPS not yet sent in the range and enables Gerar Lote; each empty field stops it with the window's message.</summary>
    <Theory>
    <InlineData("", "")>
    <InlineData("txtNotaInicial", "Informe o Número Inicial!")>
    <InlineData("txtSerie", "Informe a Série!      ")>
    Public Sub PesquisarListaOsRpsOuCobraOCampoVazio(campo As String, mensagem As String)
        Dim cod = NovaEmpresa(Prestadora.RIO_BRANCO)
        InserirNota(cod, 101)
        InserirNota(cod, 102)
        InserirNota(cod, 103)
        Dim janela As FrmPrincipal = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                janela = Abrir(cod)
                janela.cbxServicos.SelectedIndex = janela.cbxServicos.FindStringExact("Enviar Lote Rps")
                janela.rdbPorRPS.Checked = True
                janela.txtNotaInicial.Text = "101"
                janela.txtNotaFinal.Text = "102"
                janela.txtSerie.Text = "1"
                If campo.StartsWith("txt") Then janela.Controls.Find(campo, True).Single().Text = ""
                janela.btnPesquisar.PerformClick()
                janela.Close()
            End Sub)
        If campo = "" Then
            Assert.Empty(mensagens)
            Assert.Equal({"101", "102"}, janela.listaDados.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text))
            Assert.True(janela.btnGerarLote.Enabled)
            Assert.Equal("2 RPS's listados.", janela.lbRegistros.Text)
        Else
            Assert.Equal(mensagem, Assert.Single(mensagens))
            Assert.Empty(janela.listaDados.Items)
            Assert.False(janela.btnGerarLote.Enabled)
        End If
    End Sub

    ''' <summary>
    ''' ABRASF (RIO_BRANCO) end to end through the window: Gerar Lote sends the listed RPS, then Consultar
    ''' (lot, NFS-e by RPS, NFS-e by period), Cancelar NFS-e with the reason dialog answered, and
    ''' Gerar Lote on "Substituir NFS-e" for the note that replaces a cancelled one.
    ''' </summary>
    <Fact>
    Public Sub AbrasfEnviaConsultaCancelaESubstituiPelaJanela()
        Dim cod = NovaEmpresa(Prestadora.RIO_BRANCO)
        InserirNota(cod, 201)
        InserirNota(cod, 202)
        Dim grades As New Dictionary(Of String, String)
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 201, 202)
                janela.btnGerarLote.PerformClick()
                grades("envio") = Grade(janela)
                Dim lote = CInt(Rps(cod, 201, "NumeroLote"))

                Pesquisar(janela, "Consultar Lote Rps", lote, lote, porLote:=True)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                grades("lote") = Grade(janela)

                Pesquisar(janela, "Consultar NFS-e por Rps", 202, 202)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                grades("rps") = Grade(janela)

                Pesquisar(janela, "Consultar NFS-e", 0, 0, porData:=True)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                grades("periodo") = Grade(janela)

                Pesquisar(janela, "Cancelar NFS-e", 201, 201)
                Selecionar(janela)
                janela.btnCancelarNF.PerformClick()
                grades("cancelamento") = Grade(janela)

                ' The ERP cancelled note 202 and made 203 to replace it.
                BancoTeste.Executar("UPDATE NotasFiscaisSaída SET Status = 'C' WHERE Empresa = @p0 AND NúmeroNota = '202'", cod)
                InserirNota(cod, 203, 202)
                Pesquisar(janela, "Substituir NFS-e", 203, 203)
                Selecionar(janela)
                janela.btnGerarLote.PerformClick()
                grades("substituicao") = Grade(janela)
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        Dim nfse1 = Rps(cod, 201, "NumeroNfse"), nfse2 = Rps(cod, 202, "NumeroNfse"), nfse3 = Rps(cod, 203, "NumeroNfse")
        Assert.NotEqual("", nfse1)
        Assert.NotEqual("", nfse2)
        Assert.Contains(nfse1, grades("envio"))
        Assert.Contains(nfse2, grades("lote"))
        Assert.Contains(nfse2, grades("rps"))
        Assert.Contains(nfse1, grades("periodo"))
        Assert.Equal("C", Rps(cod, 201, "StatusRps"))
        Assert.NotEqual("", nfse3)
        Assert.Equal(nfse3, Rps(cod, 202, "NFSeSubstituta"))
    End Sub

    ''' <summary>A throwaway self-signed PFX (openssl, in a form Mono reads), as the company stores it (Base64).</summary>
    Private Shared Function CertificadoBase64() As String
        Dim pasta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cert" & Guid.NewGuid().ToString("N"))).FullName
        For Each argumentos In {"req -x509 -newkey rsa:2048 -nodes -keyout k.pem -out c.pem -days 30 -subj /CN=PrestadoraTeste",
                                "pkcs12 -export -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 -in c.pem -inkey k.pem -out c.pfx -passout pass:x"}
            Using processo = Process.Start(New ProcessStartInfo("openssl", argumentos) With {.WorkingDirectory = pasta, .UseShellExecute = False, .RedirectStandardError = True})
                processo.StandardError.ReadToEnd()
                processo.WaitForExit()
            End Using
        Next
        Return Convert.ToBase64String(File.ReadAllBytes(Path.Combine(pasta, "c.pfx")))
    End Function

    ''' <summary>
    ''' National standard through the window, with the company's stored certificate: Gerar Lote emits
    ''' each DPS, Consultar NFS-e reads one back by its access key, Cancelar NFS-e cancels it, and
    ''' Gerar Lote on "Substituir NFS-e" replaces the other one's NFS-e.
    ''' </summary>
    <Fact>
    Public Sub NacionalEmiteConsultaCancelaESubstituiPelaJanela()
        Dim cod = NovaEmpresa(Prestadora.PADRAO_NFSE_NACIONAL, "/SefinNacional", cidade:="PORTO VELHO", uf:="RO", ibge:="1100205")
        BancoTeste.Executar("UPDATE ParametrosNFSe SET UsaCertificado = 1, AssinarXmlConsulta = 1, AssinarXmlCancelamento = 1, CertificadoBase64 = @p1, SenhaCertificado = 'x' WHERE CodEmpresa = @p0", cod, CertificadoBase64())
        InserirNota(cod, 301)
        InserirNota(cod, 302)
        Dim grades As New Dictionary(Of String, String)
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Dim janela = Abrir(cod)
                For Each numero In {302, 301}
                    Pesquisar(janela, "Enviar Lote Rps", numero, numero)
                    janela.btnGerarLote.PerformClick()
                    grades("envio") = Grade(janela)
                Next

                Pesquisar(janela, "Consultar NFS-e", 301, 301)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                grades("consulta") = Grade(janela)

                Pesquisar(janela, "Cancelar NFS-e", 301, 301)
                Selecionar(janela)
                janela.btnCancelarNF.PerformClick()
                grades("cancelamento") = Grade(janela)

                ' The ERP cancelled note 302 and made 303 to replace it.
                BancoTeste.Executar("UPDATE NotasFiscaisSaída SET Status = 'C' WHERE Empresa = @p0 AND NúmeroNota = '302'", cod)
                InserirNota(cod, 303, 302)
                Pesquisar(janela, "Substituir NFS-e", 303, 303)
                Selecionar(janela)
                janela.btnGerarLote.PerformClick()
                grades("substituicao") = Grade(janela)
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        Dim nfse = Rps(cod, 301, "NumeroNfse")
        Assert.NotEqual("", nfse)
        Assert.Contains(nfse, grades("envio"))
        Assert.Contains(nfse, grades("consulta"))
        Assert.Equal("C", Rps(cod, 301, "StatusRps"))
        Dim nfse3 = Rps(cod, 303, "NumeroNfse")
        Assert.NotEqual("", nfse3)
        Assert.NotEqual(Rps(cod, 302, "NumeroNfse"), nfse3)
        Assert.Contains(nfse3, grades("substituicao"))
        ' The company signs: each DPS sent carries its signature.
        Dim dps = Directory.GetFiles(PATH_EnviosLoteRps).Select(AddressOf File.ReadAllText).Where(Function(x) x.Contains("<infDPS")).ToList()
        Assert.NotEmpty(dps)
        Assert.All(dps, Sub(x) Assert.Contains("SignatureValue", x))
    End Sub

    ''' <summary>A lot as sending leaves it: EnviosLoteRPS and its RPS (with the NFS-e when it was issued).</summary>
    Private Shared Sub InserirLote(cod As Integer, lote As Integer, status As String, numeroRps As Integer, Optional nfse As Object = Nothing)
        InserirNota(cod, numeroRps)
        BancoTeste.Executar("INSERT INTO EnviosLoteRPS (NumeroLote, CodEnvioLoteRPS, DataRecebimento, Protocolo, CodEmpresa, Status, MensagemErro, LoteProducao) VALUES (@p0, @p0, @p1, @p2, @p3, @p4, '', 0)",
                            lote, Date.Now, "PROT" & lote, cod, status)
        BancoTeste.Executar("INSERT INTO RPS (NumeroRPS, SerieRPS, NumeroLote, CodEnvioLoteRPS, NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, DataCompetencia, StatusRps, RPSProducao, CodEmpresa, EmailEnviado, IssRetido, XmlNfse) " &
                            "VALUES (@p0, '1', @p1, @p1, @p2, 'CV' + CAST(@p1 AS varchar(20)), @p3, '12/2026', 'A', 0, @p4, 0, 0, @p5)",
                            numeroRps, lote, nfse, Date.Now, cod, If(nfse Is Nothing, Nothing, "<Nfse><Numero>" & nfse.ToString & "</Numero></Nfse>"))
    End Sub

    ''' <summary>
    ''' The lot list and its menu: Pesquisar lists the lots, then on the selected lot Visualizar RPS's,
    ''' Imprimir RPS's (PDF written), Exportar XML's (folder chosen), Localizar Lote, and
    ''' Excluir Lote (confirmed) and Excluir Todos os Lotes Permitidos, which keep the lot with NFS-e.
    ''' </summary>
    <Fact>
    Public Sub ListaDeLotesEMenuDoLote()
        Dim cod = NovaEmpresa(Prestadora.RIO_BRANCO)
        Dim lote = cod * 100
        InserirLote(cod, lote + 1, "Processado com Erro", 401)
        InserirLote(cod, lote + 2, "NFS-e Gerada", 402, 9402)
        InserirLote(cod, lote + 3, "Processado com Erro", 403)
        Dim relatorios = Directory.CreateDirectory(Application.StartupPath & "\Reports").FullName
        Dim inicio = Date.Now.AddSeconds(-1)
        Dim exportados = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "xmls" & Guid.NewGuid().ToString("N"))).FullName
        Dim resultado As New Dictionary(Of String, String)
        Dim mensagens = Janelas.Executar(
            Sub()
                EscolherNoDialogo(exportados)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Consultar Lote Rps", lote + 1, lote + 3, porLote:=True)
                resultado("lista") = janela.lbRegistros.Text
                Selecionar(janela, 1)
                janela.mnuVisualizarRPS.PerformClick()
                resultado("rps") = Grade(janela)
                Selecionar(janela, 1)
                janela.mnuImprimirRPS.PerformClick()
                Selecionar(janela, 1)
                janela.btnExportarXML.PerformClick()

                janela.mnuLocalizarLote.PerformClick()
                Dim localizar = Application.OpenForms.OfType(Of FrmLocalizarLote)().Single()
                localizar.rdbPorRPS.Checked = True
                localizar.txtNumero.Text = "402"
                localizar.btnLocalizar.PerformClick()
                resultado("localizado") = localizar.lbRegistros.Text
                localizar.Close()

                Selecionar(janela, 0)
                janela.mnuExcluirLote.PerformClick()
                resultado("exclusao") = String.Join(",", janela.listaDados.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
                janela.ExcluirLotesComErroToolStripMenuItem.PerformClick()
                resultado("restantes") = String.Join(",", janela.listaDados.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.Equal("3 Lote(s) listados.", resultado("lista"))
        Assert.Contains("9402", resultado("rps"))
        ' The PDF is written; opening it needs a desktop opener, which Mono lacks here.
        Assert.Single(Directory.GetFiles(relatorios, "RelRPS_*.pdf").Where(Function(f) File.GetLastWriteTime(f) >= inicio))
        Assert.Equal("<Nfse><Numero>9402</Numero></Nfse>", File.ReadAllText(Directory.GetFiles(exportados).Single()))
        Assert.Equal("1 registro(s) encontrado(s).", resultado("localizado"))
        Assert.Equal($"{lote + 2},{lote + 3}", resultado("exclusao"))
        Assert.Equal($"{lote + 2}", resultado("restantes"))
        Assert.Equal(1, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM EnviosLoteRPS WHERE CodEmpresa = @p0", cod)))
        Assert.Equal(2, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM LogRPS WHERE CodEnvioLoteRPS IN (@p0, @p1)", lote + 1, lote + 3)))
    End Sub

    ''' <summary>The error path: a lot the city refuses (provider CNPJ with wrong check digits) shows its error in the grid and stays "Processado com Erro".</summary>
    <Fact>
    Public Sub LoteRecusadoMostraErroDaPrefeituraNaGrade()
        Dim cod = NovaEmpresa(Prestadora.RIO_BRANCO, cnpj:="11222333000199")
        InserirNota(cod, 501)
        Dim resposta As String = Nothing
        Janelas.Executar(Sub()
                             Dim janela = Abrir(cod)
                             Pesquisar(janela, "Enviar Lote Rps", 501, 501)
                             janela.btnGerarLote.PerformClick()
                             resposta = Grade(janela)
                             janela.Close()
                         End Sub, DialogResult.Yes)
        Assert.Contains("E47", resposta)
        Assert.Equal("", Rps(cod, 501, "NumeroNfse"))
        Assert.Equal("Processado com Erro", BancoTeste.Executar("SELECT Status FROM EnviosLoteRPS WHERE CodEmpresa = @p0", cod))
    End Sub

    ''' <summary>
    ''' Gerar Arquivo para Exportação (the file-only providers, each with its own layout: SAO_PAULO_SP; BARUERI's
    ''' fixed-width text, a record per RPS and the trailer's record count and total in cents; OSASCO's CSV, a line
    ''' per RPS): the lot's file is written with the RPS and named in the status line; nothing is sent.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.SAO_PAULO_SP, "SAO PAULO", "3550308", "601")>
    <InlineData(Prestadora.BARUERI, "BARUERI", "3505708", "2RPS  1        0000000601", "2RPS  1        0000000602", "90000004000000000030000000000000000000")>
    <InlineData(Prestadora.OSASCO, "OSASCO", "3534401", "D;1;601;", "D;2;602;")>
    Public Sub GerarArquivoParaExportacao(prestadora As Prestadora, cidade As String, ibge As String, ParamArray conteudo As String())
        Dim cod = NovaEmpresa(prestadora, "http://127.0.0.1:1/", cidade:=cidade, uf:="SP", ibge:=ibge)
        InserirNota(cod, 601)
        InserirNota(cod, 602)
        Dim mensagem As String = Nothing
        Dim mensagens = Janelas.Executar(Sub()
                                             Dim janela = Abrir(cod)
                                             Pesquisar(janela, "Gerar Arquivo para Exportação", 601, 602)
                                             janela.btnGerarLote.PerformClick()
                                             mensagem = janela.lbMensagem.Text
                                             janela.Close()
                                         End Sub, DialogResult.Yes)
        Assert.Equal("Será gerado 1 Lote RPS. Confirma ?", Assert.Single(mensagens))
        Assert.StartsWith("Arquivo gerado com sucesso:", mensagem)
        Dim arquivo = Directory.GetFiles(Path.Combine(Path.GetTempPath(), "frm" & BancoTeste.Catalogo), mensagem.Split(":"c).Last().Trim(), SearchOption.AllDirectories).Single()
        Assert.All(conteudo, Sub(linha) Assert.Contains(linha, File.ReadAllText(arquivo)))
        Assert.Equal(2, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM RPS WHERE CodEmpresa = @p0", cod)))
    End Sub

    ''' <summary>
    ''' A file provider (ERECHIM): the search shows the last lot used, whose new number is saved with
    ''' the save button; then "Importar Arquivo de Retorno" reads the city's return file chosen with
    ''' Buscar and Processar links each NFS-e to its RPS, and its lot becomes "NFS-e Gerada": Excluir Todos os
    ''' Lotes Permitidos in the lot list leaves it.
    ''' </summary>
    <Fact>
    Public Sub UltimoLoteGravadoEArquivoDeRetornoVinculaNfseAoRps()
        Dim cod = NovaEmpresa(Prestadora.ERECHIM, "http://127.0.0.1:1/", cidade:="ERECHIM", uf:="RS", ibge:="4307005")
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Codigo, Descreve, Unidade) VALUES (185, '40', 'Último Número de LoteRPS', @p0)", cod.ToString)
        InserirNota(cod, 702)
        InserirLote(cod, cod * 100 + 1, "Enviado", 701)
        Dim retorno = Path.Combine(Path.GetTempPath(), "retorno" & cod & ".xml")
        File.WriteAllText(retorno, "<ConsultarNfseResposta><ListaNfse><CompNfse><Nfse><InfNfse><Numero>8701</Numero><CodigoVerificacao>ABC123</CodigoVerificacao><DataEmissao>2026-12-01T10:00:00</DataEmissao>" &
                                   "<DeclaracaoPrestacaoServico><InfDeclaracaoPrestacaoServico><Rps><IdentificacaoRps><Numero>701</Numero><Serie>1</Serie><Tipo>1</Tipo></IdentificacaoRps></Rps><Competencia>2026-12-01</Competencia>" &
                                   "</InfDeclaracaoPrestacaoServico></DeclaracaoPrestacaoServico></InfNfse></Nfse></CompNfse></ListaNfse></ConsultarNfseResposta>")
        Dim resultado As New Dictionary(Of String, String)
        Dim mensagens = Janelas.Executar(
            Sub()
                EscolherNoDialogo(retorno)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Gerar Arquivo para Exportação", 702, 702)
                resultado("ultimo") = janela.txtUltimoLote.Text
                janela.txtUltimoLote.Text = "77"
                janela.btnGravarUltimoLote.PerformClick()

                janela.cbxServicos.SelectedIndex = janela.cbxServicos.FindStringExact("Importar Arquivo de Retorno (.xml/.txt)")
                janela.btnBuscar.PerformClick()
                resultado("lidos") = janela.lbRegistros.Text
                janela.btnProcessar.PerformClick()
                resultado("processo") = janela.lbMensagem.Text
                Pesquisar(janela, "Consultar Lotes Gerados", cod * 100 + 1, cod * 100 + 1, porLote:=True)
                janela.ExcluirLotesComErroToolStripMenuItem.PerformClick()
                resultado("lotes") = janela.lbRegistros.Text
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.Equal("40", resultado("ultimo"))
        Assert.Equal("Confirma o último lote: 77 ?", Assert.Single(mensagens))
        Assert.Equal("77", BancoTeste.Executar("SELECT Codigo FROM DadosEntidades WHERE CodEntidade = 185 AND Unidade = @p0", cod.ToString))
        Assert.Equal("1 RPS's listados.", resultado("lidos"))
        Assert.Equal("1 NFS-e vinculada(s) aos RPS's.", resultado("processo"))
        Assert.Equal("8701", Rps(cod, 701, "NumeroNfse"))
        Assert.Equal("ABC123", Rps(cod, 701, "CodigoVerificacao"))
        Assert.Equal("1 Lote(s) listados.", resultado("lotes"))
        Assert.Equal("NFS-e Gerada", BancoTeste.Executar("SELECT Status FROM EnviosLoteRPS WHERE CodEmpresa = @p0", cod))
    End Sub

    ''' <summary>
    ''' "Importar XML de Substituição" (ERECHIM): the city's XML of an NFS-e that replaced one is
    ''' previewed against the cancelled note, and Processar records the new NFS-e in a lot of its own
    ''' and marks the replaced one.
    ''' </summary>
    <Fact>
    Public Sub ImportarXmlDeSubstituicaoGravaANovaNfse()
        Dim cod = NovaEmpresa(Prestadora.ERECHIM, "http://127.0.0.1:1/", cidade:="ERECHIM", uf:="RS", ibge:="4307005")
        InserirLote(cod, cod * 100 + 1, "NFS-e Gerada", 703, 9703)
        BancoTeste.Executar("UPDATE NotasFiscaisSaída SET Status = 'C', PlaSubstituta = '704' WHERE Empresa = @p0 AND NúmeroNota = '703'", cod)
        InserirNota(cod, 704, 703)
        Dim xml = Path.Combine(Path.GetTempPath(), "substituicao" & cod & ".xml")
        File.WriteAllText(xml, "<CompNfse><Nfse><InfNfse><Numero>8704</Numero><CodigoVerificacao>SUB704</CodigoVerificacao><DataEmissao>2026-12-02T09:00:00</DataEmissao><NfseSubstituida>9703</NfseSubstituida>" &
                               "<ValoresNfse><BaseCalculo>150.00</BaseCalculo></ValoresNfse><DeclaracaoPrestacaoServico><InfDeclaracaoPrestacaoServico><Servico><Valores><ValorServicos>150.00</ValorServicos></Valores></Servico>" &
                               "<Tomador><RazaoSocial>TOMADOR TESTE SA</RazaoSocial></Tomador></InfDeclaracaoPrestacaoServico></DeclaracaoPrestacaoServico></InfNfse></Nfse></CompNfse>")
        Dim previa As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                EscolherNoDialogo(xml)
                Dim janela = Abrir(cod)
                janela.cbxServicos.SelectedIndex = janela.cbxServicos.FindStringExact("Importar XML de Substituição")
                janela.btnBuscar.PerformClick()
                previa = String.Join(" | ", janela.listaDados.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(i) i.Text))
                janela.btnProcessar.PerformClick()
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.Empty(mensagens)
        Assert.Equal("8704 / TOMADOR TESTE SA / R$ 150,00 | 9703 / TOMADOR TESTE SA / R$ 150,00", previa)
        Assert.Equal("8704", Rps(cod, 704, "NumeroNfse"))
        Assert.Equal("9703", Rps(cod, 704, "NFSeSubstituida"))
        Assert.Equal("8704", Rps(cod, 703, "NFSeSubstituta"))
    End Sub

    ''' <summary>
    ''' An asynchronous ABRASF provider (GINFES): Gerar Lote sends, gets the protocol and follows with
    ''' the lot's status and the lot query; then "Consultar Situação do Lote Rps" on the listed lot.
    ''' </summary>
    <Fact>
    Public Sub AssincronoEnviaEConsultaSituacaoDoLote()
        Dim cod = NovaEmpresa(Prestadora.GINFES, cidade:="DIADEMA", uf:="SP", ibge:="3513801")
        InserirNota(cod, 801)
        Dim resultado As New Dictionary(Of String, String)
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 801, 801)
                janela.btnGerarLote.PerformClick()
                resultado("envio") = Grade(janela)
                Dim lote = CInt(Val(Rps(cod, 801, "NumeroLote")))
                Pesquisar(janela, "Consultar Situação do Lote Rps", lote, lote, porLote:=True)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                resultado("situacao") = Grade(janela)
                janela.Close()
            End Sub, DialogResult.Yes)
        Dim nfse = Rps(cod, 801, "NumeroNfse")
        Assert.NotEqual("", nfse)
        Assert.Contains(nfse, resultado("envio"))
        Assert.Contains("NFS-e Gerada", resultado("situacao"))
    End Sub

    ''' <summary>"Importar Arquivo AIDF" (GOVERNA): the city's AIDF lines are previewed and Processar stores the numbering it hands out.</summary>
    <Fact>
    Public Sub ImportarArquivoAidfGravaNumeracaoDaPrefeitura()
        Dim cod = NovaEmpresa(Prestadora.GOVERNA, cidade:="ARAXA", uf:="MG", ibge:="3104007")
        Dim aidf = Path.Combine(Path.GetTempPath(), "aidf" & cod & ".AIDF")
        File.WriteAllText(aidf, "AIDF10000010000000901CODVER0901" & vbCrLf & "AIDF10000020000000902CODVER0902" & vbCrLf)
        Dim lidos As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                EscolherNoDialogo(aidf)
                Dim janela = Abrir(cod)
                janela.cbxServicos.SelectedIndex = janela.cbxServicos.FindStringExact("Importar Arquivo AIDF (.AIDF)")
                janela.btnBuscar.PerformClick()
                lidos = janela.lbRegistros.Text
                janela.btnProcessar.PerformClick()
                janela.Close()
            End Sub)
        Assert.Empty(mensagens)
        Assert.Equal("2 RPS's listados.", lidos)
        Assert.Equal("CODVER0902", BancoTeste.Executar("SELECT CodigoVerificacaoPref FROM AIDFGoverna WHERE CodEmpresa = @p0 AND NumeroRpsPref = 902 AND NumeroSequencialPref = 2", cod))
    End Sub

    ''' <summary>Comandos SQL, shown to ADMIN only: confirmed, it creates again the NFS-e tables the database lacks.</summary>
    ''' <summary>
    ''' The XML folder button hands the company's lot folder to Explorer, and a double click on the
    ''' issued NFS-e in the reply hands its authenticity address to the browser (the stand-ins of
    ''' stubs/Desktop on PATH record both in DESKTOP_ABERTOS).
    ''' </summary>
    <Fact>
    Public Sub PastaDosXmlEAutenticidadeAbremNoExplorerENoNavegador()
        Dim abertos = If(Environment.GetEnvironmentVariable("DESKTOP_ABERTOS"), "/tmp/desktop-abertos.txt")
        File.Delete(abertos)
        Dim cod = NovaEmpresa(Prestadora.RIO_BRANCO)
        InserirNota(cod, 211)
        Dim pasta As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(cod)
                janela.BtnAbrirDiretorioXML.PerformClick()
                pasta = PATH_EnviosLoteRps.TrimEnd("\"c).Replace("\", "/")
                Pesquisar(janela, "Enviar Lote Rps", 211, 211)
                janela.btnGerarLote.PerformClick()
                Metodo("gridResposta_CellDoubleClick").Invoke(janela, {janela.gridResposta, New DataGridViewCellEventArgs(0, 0)})
                janela.Close()
            End Sub, DialogResult.Yes)
        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        For espera = 1 To 100
            If File.Exists(abertos) AndAlso File.ReadAllLines(abertos).Length >= 2 Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Assert.Equal({pasta, $"http://autenticidade/{Rps(cod, 211, "NumeroNfse")}/{Rps(cod, 211, "CodigoVerificacao")}"}, File.ReadAllLines(abertos))
    End Sub

    <Fact>
    Public Sub ComandosSqlDoAdminRecriamTabelasDaNfse()
        Dim cod = NovaEmpresa(Prestadora.RIO_BRANCO)
        BancoTeste.Executar("DROP TABLE LogRPS")
        Dim mensagens = Janelas.Executar(
            Sub()
                vNOMEUsuario = "ADMIN"
                Try
                    Dim janela = Abrir(cod)
                    janela.btnSQL.PerformClick()
                    Assert.Equal("Comandos SQL executados.", janela.lbMensagem.Text)
                    janela.Close()
                Finally
                    vNOMEUsuario = ""
                End Try
            End Sub, DialogResult.Yes)
        Assert.Equal("Executar os comandos SQL de criação/atualização das tabelas da NFS-e?", Assert.Single(mensagens))
        Assert.Equal(1, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'LogRPS'")))
    End Sub

    ''' <summary>
    ''' Choosing the company in the list (its own handler) stops at the municipal registration when
    ''' the company has none, and otherwise at the release key: a key that is not valid opens the key
    ''' dialog and, cancelled, closes the window and ends the program.
    ''' </summary>
    <Theory>
    <InlineData("", "Não foi encontrada a inscrição municipal da empresa")>
    <InlineData("12345", "Chave de liberação inválida")>
    Public Sub EscolherEmpresaParaNaInscricaoOuNaChaveDeLiberacao(inscricao As String, aviso As String)
        Dim cod = NovaEmpresa(Prestadora.RIO_BRANCO)
        BancoTeste.Executar("UPDATE Empresas SET InscriçãoMunicipal = @p1 WHERE CodEmpresa = @p0", cod, inscricao)
        Dim fechada, finalizar, dialogoDaChave As Boolean
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmChaveLiberacao)(Sub(f)
                                                    dialogoDaChave = True
                                                    f.btnCancelar.PerformClick()
                                                End Sub)
                BancoDeDados.AtualizarMySettings(BancoTeste.ConfigTeste())
                Dim janela As New FrmPrincipal
                janela.Show()
                janela.cbxEmpresas.SelectedIndex = janela.cbxEmpresas.FindString(cod.ToString("0000"))
                fechada = janela.IsDisposed
                finalizar = MDIPrincipal.FinalizarSistema
                MDIPrincipal.FinalizarSistema = False
                If Not fechada Then janela.Close()
            End Sub)
        Assert.StartsWith(aviso, mensagens.First())
        Dim recusada = inscricao <> ""
        Assert.Equal({recusada, recusada, recusada}, {dialogoDaChave, fechada, finalizar})
    End Sub

    ''' <summary>
    ''' "Importar XML de Substituição" (GINFES, whose XML is rewritten before it is read): an amount
    ''' written without decimals ("150") matches the cancelled note's 150,00, so the new NFS-e is
    ''' recorded, and the chosen file is left as the city gave it.
    ''' </summary>
    <Fact>
    Public Sub GinfesImportaXmlDeSubstituicaoSemAlterarOArquivo()
        Dim cod = NovaEmpresa(Prestadora.GINFES, "http://127.0.0.1:1/", cidade:="DIADEMA", uf:="SP", ibge:="3513801")
        InserirLote(cod, cod * 100 + 1, "NFS-e Gerada", 803, 9803)
        BancoTeste.Executar("UPDATE NotasFiscaisSaída SET Status = 'C', PlaSubstituta = '804' WHERE Empresa = @p0 AND NúmeroNota = '803'", cod)
        InserirNota(cod, 804, 803)
        Dim xml = Path.Combine(Path.GetTempPath(), "substituicao" & cod & ".xml")
        Dim conteudo = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & "<ns3:Nfse xmlns:ns3=""http://www.ginfes.com.br/tipos_v03.xsd""><ns3:DataEmissao>2026-12-02T09:00:00</ns3:DataEmissao>" &
                       "<ns3:IdentificacaoNfse><ns3:Numero>8804</ns3:Numero><ns3:CodigoVerificacao>SUB804</ns3:CodigoVerificacao></ns3:IdentificacaoNfse><ns3:NfseSubstituida><ns3:Numero>9803</ns3:Numero></ns3:NfseSubstituida>" &
                       "<ns3:Servico><ns3:Valores><ns3:ValorServicos>150</ns3:ValorServicos></ns3:Valores></ns3:Servico><ns3:TomadorServico><ns3:RazaoSocial>TOMADOR TESTE SA</ns3:RazaoSocial>" &
                       "<ns3:Endereco><ns3:Endereco>AV BRASIL</ns3:Endereco><ns3:Numero>100</ns3:Numero></ns3:Endereco></ns3:TomadorServico></ns3:Nfse>"
        File.WriteAllText(xml, conteudo)
        Dim mensagens = Janelas.Executar(
            Sub()
                EscolherNoDialogo(xml)
                Dim janela = Abrir(cod)
                janela.cbxServicos.SelectedIndex = janela.cbxServicos.FindStringExact("Importar XML de Substituição")
                janela.btnBuscar.PerformClick()
                janela.btnProcessar.PerformClick()
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.Empty(mensagens)
        Assert.Equal("8804", Rps(cod, 804, "NumeroNfse"))
        Assert.Equal(conteudo, File.ReadAllText(xml))
    End Sub

    ''' <summary>
    ''' Consultar NFS-e by period (TIPLAN): the query runs from the chosen start date, so an NFS-e
    ''' issued today is found when the period picked ends tomorrow.
    ''' </summary>
    <Fact>
    Public Sub TiplanConsultaNfseDoPeriodoDesdeADataInicial()
        Dim cod = NovaEmpresa(Prestadora.TIPLAN)
        EnviarDuasRps(cod, 911)
        Dim resposta As String = Nothing
        Janelas.Executar(Sub()
                             Dim janela = Abrir(cod)
                             Pesquisar(janela, "Consultar NFS-e", 0, 0, porData:=True)
                             Selecionar(janela)
                             janela.DataFinalDateTimePicker.Value = Date.Today.AddDays(1)
                             janela.btnTransmitir.PerformClick()
                             resposta = Grade(janela)
                             janela.Close()
                         End Sub, DialogResult.Yes)
        Dim codigo = Rps(cod, 911, "CodigoVerificacao")
        Assert.NotEqual("", codigo)
        Assert.Contains(codigo, resposta)
    End Sub

End Class
