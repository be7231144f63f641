Imports iTextSharp.text.pdf
Imports ServiceNFSe.Util

''' <summary>
''' The PDFs of the reports: the NFS-e mirror (LayoutPadraoNFSeDevExpress) and the boletos
''' (LayoutBoletoEnvelope, LayoutBoletoPublicidade) from the rows the e-mail job reads, and the
''' RPS-lot print (LayoutEspelhoNotaPadrao.GerarRelatorioRps) of FrmPrincipal's menu.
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
    ''' in lot 5101 (NFS-e 900 + RPS) in the production environment.
    ''' </summary>
    Private Shared Sub GravarNotas(ParamArray rps() As Integer)
        BancoTeste.Preparar()
        vCODEMPRESA = Empresa
        If CInt(BancoTeste.Executar("SELECT COUNT(*) FROM Empresas WHERE CodEmpresa = @p0", Empresa)) = 0 Then
            BancoTeste.Executar("INSERT INTO Empresas (CodEmpresa, Unidade, RazãoSocial, CGC, Endereço, Bairro, Município, Uf, CEP, Telefone, InscriçãoMunicipal, Simples, SimplesFederal, LucroRealCumulativo) " &
                                "VALUES (@p0, 1, 'VIGIA SEGURANCA LTDA', '11.222.333/0001-81', 'RUA A, 10', 'CENTRO', 'UBA', 'MG', '36500-000', '3233334444', '12345', 0, 0, 0)", Empresa)
            BancoTeste.Executar("INSERT INTO Clientes (CodCliente, Nome, Fantasia, CGCCPF, Endereço, Bairro, Cidade, Estado, CEP, Email) " &
                                "VALUES (5101, 'PADARIA BOM PAO', 'BOM PAO', '98.765.432/0001-98', 'RUA B', 'CENTRO', 'UBA', 'MG', '36500-000', 'pao@teste.local')")
            BancoTeste.Executar("INSERT INTO ParametrosNFSe (CodEmpresa, Prestadora, URLWebService, Producao, MaxQtdRPSLote, NaturezaOperacao, ConciliaLote, SempreEnviarValorIss, " &
                                "NaoUtilizaMensagemLivrePadrao, FormaEnvioNumeroEndereco, FormaEnvioRelatorioGR, NomenclaturaDosArquivos) VALUES (@p0, 'PORTAL_FACIL', '', 1, 50, '1', 0, 0, 0, 0, 0, 0)", Empresa)
            BancoTeste.Executar("INSERT INTO EnviosLoteRPS (NumeroLote, CodEnvioLoteRPS, CodEmpresa, Status, LoteProducao) VALUES (5101, 5101, @p0, 'A', 1)", Empresa)
        End If
        Assert.Empty(Janelas.Executar(Sub()
                                          dadosEmpresa = Models.Empresa.ListarDadosEmpresa(Empresa)
                                          dadosConfigurador = Models.ConfiguracaoEmpresa.ListarDadosConfiguracao(Empresa)
                                      End Sub))
        For Each numero In rps
            BancoTeste.Executar("INSERT INTO NotasFiscaisSaída (Empresa, Cliente, CodInterno, Planílha, NúmeroNota, Série, DataEmissão, NomeCliente, CGCCPF, Endereço, " &
                                "Bairro, Cidade, Estado, CEP, ValorNF, ValorNota, BaseISS, ISS, VISS, Operação, Status, TextoNF1, FormaPgto) " &
                                "VALUES (@p0, 5101, @p1, @p1, @p2, 'RPS', '2026-12-01', 'PADARIA BOM PAO', '98.765.432/0001-98', 'RUA B', 'CENTRO', 'UBA', 'MG', " &
                                "'36500-000', 150.75, 150.75, 150.75, 2, 3.02, 'NFSe', 'A', @p3, 7)", Empresa, 5100 + numero, numero.ToString(), "MONITORAMENTO ALARME RPS " & numero)
            BancoTeste.Executar("INSERT INTO RPS (NumeroRPS, SerieRPS, NumeroLote, CodEnvioLoteRPS, NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, StatusRps, RPSProducao, CodEmpresa) " &
                                "VALUES (@p0, 'RPS', 5101, 5101, @p1, @p2, '2026-12-02', 'A', 1, @p3)", numero, 900 + numero, "CV" & numero & "XYZ", Empresa)
        Next
    End Sub

    <Fact>
    Public Sub EspelhoNFSePadraoDevExpressMostraOsDadosDaNotaLidosDoBanco()
        GravarNotas(11)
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

End Class
