Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

''' <summary>
''' The company data the jobs start from, read from rows put in the ERP's tables: the company list
''' of the main window, Empresa/ConfiguracaoEmpresa as the company selection loads them, LogRPS,
''' and the release-key check that stands before every job.
''' </summary>
Public Class DadosEmpresaTests

    ''' <summary>
    ''' Rows persist for the whole run because every test shares the run's catalog. A company is
    ''' therefore inserted once per code, and later calls keep the first call's values. Without
    ''' comParametros the company gets no ParametrosNFSe row, which keeps it out of the company
    ''' lists.
    ''' </summary>
    Private Shared Sub NovaEmpresa(codEmpresa As Integer, unidade As Integer, cnpj As String, razaoSocial As String, Optional comParametros As Boolean = True)
        BancoTeste.Preparar()
        ' This early return lets the theory's second case reuse the companies its first case made
        ' instead of failing on a duplicate code.
        If CInt(BancoTeste.Executar("SELECT COUNT(*) FROM Empresas WHERE CodEmpresa = @p0", codEmpresa)) > 0 Then Return
        BancoTeste.Executar("INSERT INTO Empresas (CodEmpresa, Unidade, CGC, RazãoSocial, Fantasia, InscriçãoMunicipal, Uf, Município, Endereço, Simples, SimplesFederal, TipoLucro) " &
                            "VALUES (@p0, @p1, @p2, @p3, 'Ação', '1.234.567-8', 'SP', 'São Paulo', 'Rua das Flores, 120', 1, 0, '0')", codEmpresa, unidade, cnpj, razaoSocial)
        If comParametros Then
            ' The columns without a default in ListarDadosConfiguracao's query, as the configuration screen saves them.
            BancoTeste.Executar("INSERT INTO ParametrosNFSe (CodEmpresa, Prestadora, URLWebService, Producao, MaxQtdRPSLote, CodItemListaServico, CampoIdentificadorSimplesNacional, " &
                                "ConciliaLote, NaoUtilizaMensagemLivrePadrao, FormaEnvioNumeroEndereco, FormaEnvioRelatorioGR, NomenclaturaDosArquivos) " &
                                "VALUES (@p0, 'GINFES', 'http://127.0.0.1/', 1, 50, '1102', 0, 0, 0, 0, 0, 0)", codEmpresa)
        End If
    End Sub

    <Fact>
    Public Sub SelecaoDaEmpresaCarregaEmpresaEConfiguracaoDasLinhas()
        NovaEmpresa(301, 7, "12.345.678/0001-90", "Serviços Ação Ltda")
        ' The expected IBGE code 3550308 is this row's Uf 35 followed by its Munic 50308.
        BancoTeste.Executar("INSERT INTO MunicípiosIBGE (Uf, Munic, NomeMunic) VALUES ('35', '50308', 'São Paulo')")
        ' Entity 185 is keyed by Unidade 301, the company code here, and its Codigo '41' is what
        ' the test expects back as NumeroLote.
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Unidade, Codigo) VALUES (185, @p0, '41')", 301)
        ' This row matches the company and the item 1102 stored in ParametrosNFSe, giving the
        ' expected CodigoTributacaoMunicipio 802.
        BancoTeste.Executar("INSERT INTO CodigosTributacaoNFSe (CodEmpresa, ItemListaServico, CodigoTributacaoMunicipio) VALUES (@p0, '1102', '802')", 301)

        ' As cbxEmpresas_SelectedValueChanged does.
        Dim mensagens = Janelas.Executar(
            Sub()
                vCODEMPRESA = 301
                vPrestadora = RetornarPrestadora(vCODEMPRESA)
                dadosEmpresa = Empresa.ListarDadosEmpresa(vCODEMPRESA)
                dadosConfigurador = ConfiguracaoEmpresa.ListarDadosConfiguracao(vCODEMPRESA)
            End Sub)

        Assert.Empty(mensagens)
        Assert.Equal(Enumeradores.Prestadora.GINFES, vPrestadora)
        With dadosEmpresa
            ' Each expected value traces to NovaEmpresa's row: CGC 12.345.678/0001-90 comes back
            ' as digits only, the accented RazãoSocial and Município come back unaccented,
            ' InscriçãoMunicipal 1.234.567-8 becomes 12345678, the number 120 comes from the end
            ' of Endereço, and TipoLucro '0' becomes LUCRO PRESUMIDO.
            Assert.Equal({"12345678000190", "Servicos Acao Ltda", "SAO PAULO", "3550308", "12345678", "120", "LUCRO PRESUMIDO"},
                         { .CNPJ, .RazaoSocial, .Cidade, .IBGE, .IM, .EnderecoNumero, .TipoLucro})
            Assert.True(.OptanteSimples)  ' CampoIdentificadorSimplesNacional 0: the state flag (Simples) counts
        End With
        With dadosConfigurador
            Assert.Equal(301, .CodEmpresa)
            ' Unlike dadosEmpresa, the configuration keeps the CNPJ as stored, with its
            ' punctuation.
            Assert.Equal({"GINFES", "12.345.678/0001-90", "1102", "802"}, { .Prestadora, .CNPJ, .ItemListaServico, .CodigoTributacaoMunicipio})
            Assert.Equal(50, .MaxQtdRpsLote)
            Assert.Equal(41, .NumeroLote)
            Assert.True(.AmbienteProducao)
            Assert.True(.EnviarTagFatura)  ' a NULL column reads as its default 1
        End With
    End Sub

    ''' <summary>
    ''' With no user name, every company with parameters is listed. For MARIA, whose SenhasUnidades
    ''' row covers only unit 31 and whose EmpresasRestritas row names 313, only 311 remains; 314,
    ''' lacking parameters, is missing in both cases.
    ''' </summary>
    <Theory>
    <InlineData("", False)>
    <InlineData("MARIA", True)>
    Public Sub ListaDeEmpresasVemDasLinhasComParametrosEDasRestricoesDoUsuario(usuario As String, listaRestrita As Boolean)
        NovaEmpresa(311, 31, "11.111.111/0001-11", "Alfa Serviços")
        NovaEmpresa(312, 32, "22.222.222/0001-22", "Beta Serviços")
        NovaEmpresa(313, 31, "33.333.333/0001-33", "Restrita Serviços")
        NovaEmpresa(314, 31, "44.444.444/0001-44", "Sem Parâmetros", comParametros:=False)
        BancoTeste.Executar("INSERT INTO SenhasUnidades (Unidade, Usuário) VALUES (31, 'MARIA')")
        BancoTeste.Executar("INSERT INTO EmpresasRestritas (Empresa, Usuário) VALUES (313, 'MARIA')")

        Dim combo As New ComboBox
        Dim mensagens = Janelas.Executar(Sub() carregarEmpresas(combo, usuario))

        Assert.Empty(mensagens)
        Dim itens = combo.Items.Cast(Of String)().ToList()
        ' Each item is the company code padded to four digits, the unit, the CGC as stored and the
        ' RazãoSocial, joined by " | ".
        Assert.Contains("0311 | 31 | 11.111.111/0001-11 | Alfa Serviços", itens)
        Assert.Equal(Not listaRestrita, itens.Contains("0312 | 32 | 22.222.222/0001-22 | Beta Serviços"))  ' other unit
        Assert.Equal(Not listaRestrita, itens.Contains("0313 | 31 | 33.333.333/0001-33 | Restrita Serviços"))  ' restricted
        Assert.DoesNotContain(itens, Function(i) i.StartsWith("0314"))
    End Sub

    <Fact>
    Public Sub EmpresaSemUnidadeCarregaComOsDadosDaLinha()
        NovaEmpresa(331, 0, "55.555.555/0001-55", "Delta Serviços", comParametros:=False)  ' kept out of the company lists of other tests
        ' The unit 0 is only the insert's value; this update leaves a NULL unit, which is expected
        ' to read back as an empty string.
        BancoTeste.Executar("UPDATE Empresas SET Unidade = NULL WHERE CodEmpresa = 331")

        Dim empresaLida As Empresa = Nothing
        Assert.Empty(Janelas.Executar(Sub() empresaLida = Empresa.ListarDadosEmpresa(331)))

        Assert.Equal({"55555555000155", "", "Delta Servicos"}, {empresaLida.CNPJ, empresaLida.Unidade, empresaLida.RazaoSocial})
        Assert.False(empresaLida.AdicionaAcrescimoFinanceiroBaseISS)
    End Sub

    <Fact>
    Public Sub EmpresaRestritaSaiDaListaDoUsuarioSemUnidades()
        ' JOSE has no SenhasUnidades row, so only his EmpresasRestritas row for 316 narrows the
        ' list; 315, in the same unit, stays.
        NovaEmpresa(315, 35, "55.555.555/0001-55", "Livre Serviços")
        NovaEmpresa(316, 35, "66.666.666/0001-66", "Vedada Serviços")
        BancoTeste.Executar("INSERT INTO EmpresasRestritas (Empresa, Usuário) VALUES (316, 'JOSE')")

        Dim combo As New ComboBox
        Assert.Empty(Janelas.Executar(Sub() carregarEmpresas(combo, "JOSE")))
        Dim itens = combo.Items.Cast(Of String)().ToList()
        Assert.Contains(itens, Function(i) i.StartsWith("0315"))
        Assert.DoesNotContain(itens, Function(i) i.StartsWith("0316"))
    End Sub

    <Fact>
    Public Sub LogRPSGravaELeDeVoltaOsNumerosDoLote()
        BancoTeste.Preparar()
        Dim mensagens = Janelas.Executar(
            Sub()
                ' The first five arguments are the values read back below: company, initial RPS,
                ' final RPS, lot and CodEnvioLoteRPS.
                Dim log As New LogRPS(301, 1001, 1003, 5, 77, "GERACAO", "ADMIN", Date.Now)
                log.GravaLog()
                ' The second write passes its own initial and final numbers and is expected to
                ' store a separate row, found by BuscaLog(2001).
                log.GravaLog(2001, 2002)
            End Sub)
        Assert.Empty(mensagens)

        ' BuscaLog looks rows up by initial RPS number; Assert.Single holds because the catalog is
        ' new this run and no other test logs 1001.
        Dim lido = Assert.Single(New LogRPS().BuscaLog(1001))
        Assert.Equal({1001, 1003, 5, 77}, {lido.NumeroRPSInicial, lido.NumeroRPSFinal, lido.NumeroLote, lido.CodEnvioLoteRPS})
        Assert.Equal(2002, Assert.Single(New LogRPS().BuscaLog(2001)).NumeroRPSFinal)
    End Sub

    ''' <summary>The service-order report's settings are the current company's unit's, with other units in the table.</summary>
    <Fact>
    Public Sub ConfiguracoesOSSaoDaUnidadeDaEmpresaAtual()
        BancoTeste.Preparar()
        ' Entity 268's Descreve is expected as ExibeAssinaturaOS and entity 87's as
        ' PastaAssinaturas; unit 942 holds different values, so reading the wrong unit fails.
        BancoTeste.Executar("INSERT INTO Unidades (CodUnidade) VALUES (941), (942)")
        BancoTeste.Executar("INSERT INTO DadosEntidades (CodEntidade, Unidade, Descreve) VALUES (268, 941, 'True'), (87, 941, 'assinaturas941'), (268, 942, 'False'), (87, 942, 'assinaturas942')")
        ' Only the current company's unit is set; no Empresas row exists for it.
        dadosEmpresa = New Empresa With {.Unidade = "941"}

        Dim configuracoes As ConfiguracoesOS = Nothing
        Assert.Empty(Janelas.Executar(Sub() configuracoes = ConfiguracoesOS.RetornaConfiguracoesOS()))

        Assert.Equal("assinaturas941", configuracoes.PastaAssinaturas)
        Assert.True(configuracoes.ExibeAssinaturaOS)
    End Sub

    ''' <summary>
    ''' A stored key that does not decrypt to the CNPJ is refused: the message, then the key dialog,
    ''' which refuses a typed key that does not decrypt to the CNPJ either and is then cancelled.
    ''' </summary>
    <Theory>
    <InlineData(Nothing, "98765432000110")>
    <InlineData("CHAVE-ERRADA", "CHAVE-ERRADA")>
    Public Sub ChaveDeLiberacaoQueNaoConfereERecusadaENadaSeGrava(chaveGravada As String, chaveDigitada As String)
        NovaEmpresa(321, 21, "98.765.432/0001-10", "Gama Serviços")
        ' BancoTeste.Executar turns Nothing into DBNull, so the first case stores a NULL key.
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Chave = @p0 WHERE CodEmpresa = 321", chaveGravada)

        Dim aberta As Forms.FrmChaveLiberacao = Nothing
        Dim liberada As Boolean = True
        Dim mensagens = Janelas.Executar(
            Sub()
                ' The timer ticks on this thread's message loop, so it can reach the key dialog
                ' while VerificarChaveLiberacao still waits on it; every 100 ms it looks for a
                ' visible dialog.
                Dim relogio As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler relogio.Tick,
                    Sub()
                        aberta = Application.OpenForms.OfType(Of Forms.FrmChaveLiberacao)().FirstOrDefault(Function(f) f.Visible)
                        If aberta Is Nothing Then Return
                        ' The timer is stopped first, so a later tick cannot type and click a
                        ' second time.
                        relogio.Stop()
                        aberta.txtChave.Text = chaveDigitada
                        ' The typed key does not match the CNPJ, which gives the second refusal;
                        ' Cancel then closes the dialog.
                        aberta.btnRegistrar.PerformClick()
                        aberta.btnCancelar.PerformClick()
                    End Sub
                relogio.Start()
                liberada = VerificarChaveLiberacao(321)
                ' aberta stays Nothing if the dialog never appeared; the disposed form is still
                ' read below for Registrou.
                aberta?.Dispose()
            End Sub)

        Assert.False(liberada)
        Assert.NotNull(aberta)
        Assert.False(aberta.Registrou)
        ' There are two refusals: one for the stored key before the dialog, and one for the typed
        ' key.
        Assert.Equal(2, mensagens.Where(Function(m) m.StartsWith("Chave de liberação inválida")).Count())
        ' NZ turns DBNull into "(null)", so the column must hold exactly what was stored before:
        ' the refused typed key was not saved.
        Assert.Equal(If(chaveGravada, "(null)"), NZ(BancoTeste.Executar("SELECT Chave FROM ParametrosNFSe WHERE CodEmpresa = 321"), "(null)"))
    End Sub

End Class
