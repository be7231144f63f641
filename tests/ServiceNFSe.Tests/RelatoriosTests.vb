Imports iTextSharp.text.pdf
Imports ServiceNFSe.Util

''' <summary>
''' The PDFs of the reports: the NFS-e mirror (LayoutPadraoNFSeDevExpress) and the boletos
''' (LayoutBoletoEnvelope, LayoutBoletoPublicidade, LayoutBoletoFatura, LayoutBoletoFatura2) from the rows the e-mail job reads, and the
''' RPS-lot print (LayoutEspelhoNotaPadrao.GerarRelatorioRps) of FrmPrincipal's menu, the note's own
''' layouts (LayoutEspelhoNotaPadrao, LayoutNotaSynoza) and the data of the service-order review
''' report (DadosOS, ComparativoOrcadoXOS).
''' </summary>
Public Class RelatoriosTests

    Private Const Empresa As Integer = 51

    ''' <summary>The text the PDF shows (the string operands of its page contents).</summary>
    Private Shared Function TextoPdf(caminho As String) As String
        Dim leitor As New PdfReader(caminho)
        Dim texto As New Text.StringBuilder
        For pagina = 1 To leitor.NumberOfPages
            Dim tk As New PrTokeniser(leitor.GetPageContent(pagina))
            While tk.NextToken()
                If tk.TokenType = PrTokeniser.TK_STRING Then texto.Append(tk.StringValue).Append(" "c)
            End While
        Next
        leitor.Close()
        Return texto.ToString()
    End Function

    ''' <summary>
    ''' One company, one client and, per RPS number, an invoice (planilha = 5100 + RPS) with its RPS
    ''' in the lot (NFS-e 900 + RPS) in the production environment.
    ''' </summary>
    Private Shared Sub GravarNotas(lote As Integer, ParamArray rps() As Integer)
        BancoTeste.Preparar()
        vCODEMPRESA = Empresa
        If CInt(BancoTeste.Executar("SELECT COUNT(*) FROM Empresas WHERE CodEmpresa = @p0", Empresa)) = 0 Then
            BancoTeste.Executar("INSERT INTO Empresas (CodEmpresa, Unidade, RazãoSocial, CGC, Endereço, Bairro, Município, Uf, CEP, Telefone, InscriçãoMunicipal, Simples, SimplesFederal, LucroRealCumulativo) " &
                                "VALUES (@p0, 1, 'VIGIA SEGURANCA LTDA', '11.222.333/0001-81', 'RUA A, 10', 'CENTRO', 'UBA', 'MG', '36500-000', '3233334444', '12345', 0, 0, 0)", Empresa)
            BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Nome, Fantasia, CGCCPF, Endereço, Bairro, Cidade, Estado, CEP, Email) " &
                                "VALUES (5101, 'PADARIA BOM PAO', 'BOM PAO', '98.765.432/0001-98', 'RUA B', 'CENTRO', 'UBA', 'MG', '36500-000', 'pao@teste.local')")
            BancoTeste.Executar("INSERT INTO ParametrosNFSe (CodEmpresa, Prestadora, URLWebService, Producao, MaxQtdRPSLote, NaturezaOperacao, ConciliaLote, SempreEnviarValorIss, " &
                                "NaoUtilizaMensagemLivrePadrao, FormaEnvioNumeroEndereco, FormaEnvioRelatorioGR, NomenclaturaDosArquivos) VALUES (@p0, 'PORTAL_FACIL', '', 1, 50, '1', 0, 0, 0, 0, 0, 0)", Empresa)
            BancoTeste.Executar("INSERT INTO BancosEmpresa (Empresa, FormaPagamento, CodBanco, Agência, Conta, DígitoConta, TipoCobrança, Pagavel, Espécie, Aceite, Multa, Mora) " &
                                "VALUES (@p0, 7, 341, '1234', '56789', '0', '109', 'PAGAVEL EM QUALQUER BANCO', 'DM', 'N', 2, 0.033)", Empresa)
            BancoTeste.Executar("INSERT INTO FormasPagto (Bloqueto, CodFormaPagto, DébitoAutomático, FormaPagto) VALUES (341, 7, 0, 'BOLETO ITAU')")
            BancoTeste.Executar("INSERT INTO Bancos (CodBanco, Banco) VALUES (341, 'BANCO ITAU')")
        End If
        BancoTeste.Executar("INSERT INTO EnviosLoteRPS (NumeroLote, CodEnvioLoteRPS, CodEmpresa, Status, LoteProducao) VALUES (@p0, @p0, @p1, 'A', 1)", lote, Empresa)
        Assert.Empty(Janelas.Executar(Sub()
                                          dadosEmpresa = Models.Empresa.ListarDadosEmpresa(Empresa)
                                          dadosConfigurador = Models.ConfiguracaoEmpresa.ListarDadosConfiguracao(Empresa)
                                      End Sub))
        For Each numero In rps
            BancoTeste.Executar("INSERT INTO NotasFiscaisSaída (Empresa, Cliente, CodInterno, Planílha, NúmeroNota, Série, DataEmissão, NomeCliente, CGCCPF, Endereço, " &
                                "Bairro, Cidade, Estado, CEP, ValorNF, ValorNota, BaseISS, ISS, VISS, Operação, Status, TextoNF1, FormaPgto) " &
                                "VALUES (@p0, 5101, @p1, @p1, @p2, 'RPS', '2026-12-01', 'PADARIA BOM PAO', '98.765.432/0001-98', 'RUA B', 'CENTRO', 'UBA', 'MG', " &
                                "'36500-000', 150.75, 150.75, 150.75, 2, 3.02, 'FatLote', 'A', @p3, 7)", Empresa, 5100 + numero, numero.ToString(), "MONITORAMENTO ALARME RPS " & numero)
            BancoTeste.Executar("INSERT INTO RPS (NumeroRPS, SerieRPS, NumeroLote, CodEnvioLoteRPS, NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, StatusRps, RPSProducao, CodEmpresa) " &
                                "VALUES (@p0, 'RPS', @p4, @p4, @p1, @p2, '2026-12-02', 'A', 1, @p3)", numero, 900 + numero, "CV" & numero & "XYZ", Empresa, lote)
        Next
    End Sub

    <Fact>
    Public Sub EspelhoNFSePadraoDevExpressMostraOsDadosDaNotaLidosDoBanco()
        GravarNotas(5111, 11)
        dadosConfigurador.UtilizaLayoutEspelhoPadraoDevExpress = True
        Dim nota = Models.NotaDadosRelatorio.ListarNotaDadosRelatorio(Empresa, "WHERE Nfs.Planílha = 5111").Single()
        Dim caminho = Path.Combine(Path.GetTempPath(), "espelho-" & Guid.NewGuid().ToString() & ".pdf")

        Relatorios.EnvioLayoutNota.GerarLayoutNota(caminho, nota, Nothing, False, False)

        Dim texto = TextoPdf(caminho)
        For Each valor In {"911", "CV11XYZ", "PADARIA BOM PAO", "98.765.432/0001-98", "VIGIA SEGURANCA LTDA", "MONITORAMENTO ALARME RPS 11", (150.75D).ToString("N2")}
            Assert.Contains(valor, texto)
        Next
        Assert.DoesNotContain("[Nota.", texto)
    End Sub

    <Theory>
    <InlineData(Enumeradores.TipoBoleto.Envelope, 12)>
    <InlineData(Enumeradores.TipoBoleto.Publicidade, 13)>
    <InlineData(Enumeradores.TipoBoleto.Fatura, 14)>
    <InlineData(Enumeradores.TipoBoleto.Fatura2, 15)>
    Public Sub BoletoDaNotaSaiNoLayoutComPagadorNossoNumeroELinhaDigitavel(layout As Enumeradores.TipoBoleto, rps As Integer)
        GravarNotas(5100 + rps, rps)
        BancoTeste.Executar("INSERT INTO ContasReceber (Empresa, Cliente, CodInterno, Planílha, Número, Letra, NotaFiscal, Série, FormaPagamento, NossoNumero, DataEmissão, " &
                            "Vencimento, ValorDuplicata, Saldo, Pago) VALUES (@p0, 5101, @p1, @p1, @p2, 'A', @p2, 'RPS', 7, @p3, '2026-12-01', '2027-01-10', 150.75, 150.75, 0)",
                            Empresa, 5100 + rps, rps, "123456" & rps)
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "Log"))
        Dim pasta = Path.Combine(Path.GetTempPath(), "boletos-" & Guid.NewGuid().ToString()) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(pasta)
        Dim boletos As New List(Of Models.Boleto), arquivos As List(Of String) = Nothing, info As New Controladores.Emails.InfoEnvioEmail

        ' The user's machine runs in Brazilian Portuguese: the code formats and parses values with it.
        Assert.Empty(Janelas.Executar(Sub()
                                          Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
                                          arquivos = New Models.Boleto().GeraImpressaoBoleto(rps.ToString(), (5100 + rps).ToString(), "PADARIA BOM PAO", Empresa.ToString(),
                                                                                             Nothing, layout, boletos, Nothing, info, novoLocalArquivo:=pasta)
                                      End Sub))

        Dim boleto = boletos.Single()
        Assert.EndsWith("0000015075", boleto.LinhaDigitavel.Replace(".", "").Replace(" ", ""))
        Dim texto = TextoPdf(arquivos.Single())
        For Each valor In {"00005101  PADARIA BOM PAO", "109/123456" & rps, boleto.LinhaDigitavel, "PAGAVEL EM QUALQUER BANCO"}
            Assert.Contains(valor, texto)
        Next
    End Sub

    ''' <summary>
    ''' The receivable 5100 + rps of the note of GravarNotas (issued 2026-12-01, due 2027-01-10, 150.75) paid by
    ''' formaPagamento, and its boleto made in the Envelope layout as the e-mail job does, under pt-BR.
    ''' </summary>
    Private Shared Function GerarBoleto(rps As Integer, formaPagamento As Integer, nossoNumero As String) As Models.Boleto
        BancoTeste.Executar("INSERT INTO ContasReceber (Empresa, Cliente, CodInterno, Planílha, Número, Letra, NotaFiscal, Série, FormaPagamento, NossoNumero, DataEmissão, " &
                            "Vencimento, ValorDuplicata, Saldo, Pago) VALUES (@p0, 5101, @p1, @p1, @p2, 'A', @p2, 'RPS', @p3, @p4, '2026-12-01', '2027-01-10', 150.75, 150.75, 0)",
                            Empresa, 5100 + rps, rps, formaPagamento, nossoNumero)
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "Log"))
        Dim pasta = Path.Combine(Path.GetTempPath(), "boletos-" & Guid.NewGuid().ToString()) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(pasta)
        Dim boletos As New List(Of Models.Boleto), info As New Controladores.Emails.InfoEnvioEmail
        Assert.Empty(Janelas.Executar(Sub()
                                          Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
                                          Call New Models.Boleto().GeraImpressaoBoleto(rps.ToString(), (5100 + rps).ToString(), "PADARIA BOM PAO", Empresa.ToString(),
                                                                                      Nothing, Enumeradores.TipoBoleto.Envelope, boletos, Nothing, info, novoLocalArquivo:=pasta)
                                      End Sub))
        Return boletos.Single()
    End Function

    ''' <summary>
    ''' Unicred (136) with a ten-digit nosso número, Sicoob (756) with no beneficiary digit: the boleto is made and its
    ''' barcode has 44 digits, ending with the 25 of the campo livre.
    ''' </summary>
    <Theory>
    <InlineData(136, 32, "1234567890", "1234000056789001234567890")>
    <InlineData(756, 33, "1234567", "1123401005678901234567001")>
    Public Sub BoletoDoBancoTemCodigoDeBarrasCom44Digitos(banco As Integer, rps As Integer, nossoNumero As String, campoLivre As String)
        GravarNotas(5100 + rps, rps)
        BancoTeste.Executar("INSERT INTO BancosEmpresa (Empresa, FormaPagamento, CodBanco, Agência, Conta, DígitoConta, TipoCobrança, Pagavel, Espécie, Aceite, Multa, Mora) " &
                            "VALUES (@p0, @p1, @p1, '1234', '56789', '0', '1', 'PAGAVEL EM QUALQUER BANCO', 'DM', 'N', 2, 0.033)", Empresa, banco)
        BancoTeste.Executar("INSERT INTO FormasPagto (Bloqueto, CodFormaPagto, DébitoAutomático, FormaPagto) VALUES (@p0, @p1, 0, 'BOLETO')", banco.ToString("000"), banco)

        Dim boleto = GerarBoleto(rps, banco, nossoNumero)

        Assert.Equal(44, boleto.CodigoBarras.Length)
        Assert.EndsWith(campoLivre, boleto.CodigoBarras)
    End Sub

    ''' <summary>
    ''' A company that prints the yearly settlement declaration (lei 12.007/09): a client with a balance due in June of
    ''' the year before the emission gets no declaration on the boleto.
    ''' </summary>
    <Fact>
    Public Sub BoletoNaoDeclaraQuitacaoComSaldoEmAbertoNoAnoAnterior()
        GravarNotas(5134, 34)
        BancoTeste.Executar("INSERT INTO ContasReceber (Empresa, Cliente, CodInterno, Planílha, Número, Letra, FormaPagamento, NossoNumero, DataEmissão, Vencimento, ValorDuplicata, Saldo, Pago) " &
                            "VALUES (@p0, 5101, 5199, 5199, 99, 'A', 7, '12345699', '2025-05-10', '2025-06-10', 80, 80, 0)", Empresa)
        BancoTeste.Executar("UPDATE Empresas SET ExibirMensagemQuitação = 1 WHERE CodEmpresa = @p0", Empresa)
        Try
            Assert.Equal(String.Empty, GerarBoleto(34, 7, "12345634").MensagemQuitacao)
        Finally
            BancoTeste.Executar("UPDATE Empresas SET ExibirMensagemQuitação = 0 WHERE CodEmpresa = @p0", Empresa)
        End Try
    End Sub

    <Fact>
    Public Sub ImprimirRpsDoLoteEscrevePdfComOsRpsNaoCancelados()
        GravarNotas(5121, 21, 22, 23)
        BancoTeste.Executar("UPDATE RPS SET StatusRps = 'C' WHERE NumeroRPS = 23 AND CodEmpresa = @p0", Empresa)
        Dim pasta = Path.Combine(Application.StartupPath, "Reports")
        Directory.CreateDirectory(pasta)
        Dim arquivo = Path.Combine(pasta, "RelRPS_000021_000023.pdf")
        File.Delete(arquivo)

        ' The PDF is opened after it is written; Mono 6.8 cannot open a document in its viewer (its
        ' shell execute gives up before xdg-open), so the program may then show that error.
        Janelas.Executar(Sub() Relatorios.LayoutEspelhoNotaPadrao.GerarRelatorioRps(5121, "RPS", Empresa, True, True))

        Dim texto = TextoPdf(arquivo)
        Assert.Contains("Número RPS:   21", texto)
        Assert.Contains("Número RPS:   22", texto)
        Assert.DoesNotContain("Número RPS:   23", texto)
        Assert.Contains("MONITORAMENTO ALARME RPS 22", texto)
    End Sub

    ''' <summary>
    ''' The service-order review report's quote x work-order comparison: one row per product of
    ''' either side, each side summed on its own rows.
    ''' </summary>
    <Fact>
    Public Sub ComparativoOrcadoXOSSomaCadaLadoPorProdutoEListaOsDeUmSoLado()
        BancoTeste.Preparar()
        BancoTeste.Executar("INSERT INTO Produtos (CodProduto, Descriçao) VALUES (6111, 'SENSOR'), (6112, 'SIRENE'), (6113, 'CABO')")
        BancoTeste.Executar("INSERT INTO Orçamentos (Planílha, Modalidade, NumOrçamento) VALUES (6201, 'V', '6201')")
        BancoTeste.Executar("INSERT INTO OrçamentosProdutos (CodProduto, Planílha, Líquido, Quantidade, CobraLocado) VALUES (6111, 6201, 10, 2, 0), (6111, 6201, 10, 1, 0), (6112, 6201, 5, 4, 0)")
        BancoTeste.Executar("INSERT INTO OSProdutos (CodProduto, Planílha, Liquido, Quantidade, CobraCliente) VALUES (6111, 6101, 10, 1, 1), (6111, 6101, 10, 1, 1), (6111, 6101, 10, 1, 1), (6113, 6101, 7, 2, 1)")

        Dim linhas As List(Of Models.ComparativoOrcadoXOS) = Nothing
        Assert.Empty(Janelas.Executar(Sub() linhas = Models.ComparativoOrcadoXOS.ObtemComparativoOrcadoXOS(6101, 6201)))

        Dim texto = linhas.OrderBy(Function(l) l.CodProduto).Select(Function(l) String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2:0.00} {3:0.00} {4} {5:0.00} {6:0.00}",
                                                                                         l.CodProduto, l.QuantidadeOrcamento, l.ValorUnitarioOrcamento, l.ValorTotalOrcamento, l.QuantidadeOS, l.ValorUnitarioOS, l.ValorTotalOS))
        Assert.Equal({"6111 3 10.00 30.00 3 10.00 30.00", "6112 4 5.00 20.00 0 0.00 0.00", "6113 0 0.00 0.00 2 7.00 14.00"}, texto)
    End Sub

    <Fact>
    Public Sub DadosDaOSTrazemODiaEAHoraDoFechamento()
        BancoTeste.Preparar()
        BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Nome, Fantasia, CGCCPF) VALUES (6102, 'MERCADO CENTRAL', 'CENTRAL', '12.345.678/0001-90')")
        BancoTeste.Executar("INSERT INTO OSs (Planílha, Ordem, Empresa, Cliente, Status, Tipo, DataAbertura, DataFechamento, HoraFechamento) " &
                            "VALUES (6102, 88, 51, 6102, 'B', 'M', '2026-12-09', '2026-12-10', '1899-12-30 14:35:00')")

        Dim dados As Models.DadosOS = Nothing
        Assert.Empty(Janelas.Executar(Sub() dados = Models.DadosOS.RetornaDadosOS(6102, New Models.ConfiguracoesOS)))

        Assert.Equal({"88", "Fechada", "MERCADO CENTRAL"}, {dados.NumeroOS, dados.Status, dados.NomeCliente})
        Assert.Equal(New Date(2026, 12, 10, 14, 35, 0), CDate(dados.DataFechamento))
    End Sub

    <Fact>
    Public Sub AliquotasSaemEmPercentualNoEspelhoDaNotaENoRps()
        GravarNotas(5131, 31)
        ' ISS 2 % withheld, PIS 0.65 % not withheld and other retentions of 1.5 %, as stored.
        BancoTeste.Executar("UPDATE NotasFiscaisSaída SET DISS = 1, PIS = 0.65, DPIS = 0, OUTROS = 1.5, VOUTROS = 2.26 WHERE Planílha = 5131")
        Dim nota = Models.NotaDadosRelatorio.ListarNotaDadosRelatorio(Empresa, "WHERE Nfs.Planílha = 5131").Single()
        dadosEmpresa.Unidade = "674"  ' the unit that charges each tax by its Deduz flag
        Dim caminho = Path.Combine(Path.GetTempPath(), "espelho-" & Guid.NewGuid().ToString() & ".pdf")
        Dim arquivoRps = Path.Combine(Application.StartupPath, "Reports", "RelRPS_000031.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(arquivoRps))

        Janelas.Executar(Sub() Relatorios.EnvioLayoutNota.GerarLayoutNota(caminho, nota, Nothing, False, False))
        Janelas.Executar(Sub() Relatorios.LayoutEspelhoNotaPadrao.GerarRelatorioRps(31, "RPS", Empresa, True))

        Dim texto = TextoPdf(caminho)
        For Each valor In {"PIS (0,65%)", "OUTRAS (1,50%)", " 2,00% "}
            Assert.Contains(valor, texto)
        Next
        Assert.Contains("OUTRAS (1,50%)", TextoPdf(arquivoRps))

        ' The SYNOZA units' layout (it draws the company's logo).
        Dim caminhoSynoza = Path.Combine(Path.GetTempPath(), "synoza-" & Guid.NewGuid().ToString() & ".pdf")
        dadosConfigurador.LogoEmpresa = New Drawing.Bitmap(20, 20)
        Janelas.Executar(Sub() Relatorios.LayoutNotaSynoza.GerarNotaSynoza(nota, caminhoSynoza))
        Assert.Contains("PIS (0,65%)", TextoPdf(caminhoSynoza))
    End Sub

    ''' <summary>The pending-RPS mirror with additional services: Valor Total is the service's total (quantity × unit) less those services, not the unit value less them.</summary>
    <Fact>
    Public Sub ValorTotalDoRpsPendenteComServicosAdicionaisEOTotalDoServico()
        GravarNotas(5141, 41)
        BancoTeste.Executar("DELETE FROM RPS WHERE NumeroRPS = 41 AND CodEmpresa = @p0", Empresa)
        BancoTeste.Executar("INSERT INTO OSs (Empresa, NFServiços, SérieServiços, Planílha) VALUES (@p0, 41, 'RPS', 9141)", Empresa)
        BancoTeste.Executar("INSERT INTO OSServiços (Planílha, Descrição, Quantidade, Unitário, Total) VALUES (9141, 'RONDA NOTURNA', 3, 50.25, 150.75)")
        BancoTeste.Executar("INSERT INTO NotasServiçosAdicionais (CodServiço, Planílha, ValorServiço) VALUES (1, 5141, 30.75)")
        Dim arquivo = Path.Combine(Application.StartupPath, "Reports", $"RelRPS_0000000041_0000000041_E{Empresa}.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(arquivo))
        File.Delete(arquivo)

        Janelas.Executar(Sub() Relatorios.LayoutNotaPdf.GerarRelatorioRpsPendente(5141, "RPS", Empresa, True, False, "41", "41"))

        Dim texto = TextoPdf(arquivo)
        Assert.Contains(" 19,50 ", texto)
        Assert.Contains(" 120,00 ", texto)
    End Sub

End Class
