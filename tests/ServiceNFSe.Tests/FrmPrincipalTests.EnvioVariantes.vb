Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' Enviar Lote Rps for the clients whose requests the city stand-in reads in their own shape: the
    ''' ABRASF documents of ISANETO (renamed to RecepcionarLoteRpsRequest), NFSD and SINTESE (inside SOAP
    ''' wrappers named like documents), JOAO_PESSOA (a 2.02 lot without the provider's registration),
    ''' GOIANIA (its asmx and layout, one RPS per lot, with the company's certificate) and GIAP's REST XML:
    ''' both RPS get their NFS-e.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.ISANETO, "/abrasf", "RIO BRANCO", "AC", "1200401", 50, False)>
    <InlineData(Prestadora.NFSD, "/abrasf", "RIO BRANCO", "AC", "1200401", 50, False)>
    <InlineData(Prestadora.SINTESE, "/abrasf", "RIO BRANCO", "AC", "1200401", 50, False)>
    <InlineData(Prestadora.JOAO_PESSOA, "/abrasf", "JOAO PESSOA", "PB", "2507507", 50, False)>
    <InlineData(Prestadora.GOIANIA, "/abrasf", "GOIANIA", "GO", "5208707", 1, True)>
    <InlineData(Prestadora.GIAP, "/giap/", "RIO BRANCO", "AC", "1200401", 50, False)>
    Public Sub VariantesEnviamLotePelaJanela(prestadora As Prestadora, url As String, cidade As String, uf As String, ibge As String, rpsPorLote As Integer, certificado As Boolean)
        Dim cod = NovaEmpresa(prestadora, url, cidade:=cidade, uf:=uf, ibge:=ibge)
        ' GIAP knows the provider by its municipal registration alone: one of its own for each company.
        BancoTeste.Executar("UPDATE Empresas SET InscriçãoMunicipal = CGC WHERE CodEmpresa = @p0", cod)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET MaxQtdRPSLote = @p1, Senha = @p2, NaoEnviarEmailEmissaoNota = 1 WHERE CodEmpresa = @p0", cod, rpsPorLote, Funcoes.encrypt("segredo"))
        If certificado Then UsarCertificado(cod)
        EnviarDuasRpsPelaJanela(cod, 311, If(rpsPorLote = 1, "Serão gerados 2 Lotes RPS. Confirma ?", "Será gerado 1 Lote RPS. Confirma ?"))
    End Sub

    ''' <summary>The company signs with the test certificate, its queries and cancellations too.</summary>
    Private Shared Sub UsarCertificado(cod As Integer)
        Using pfx = GetType(FrmPrincipalTests).Assembly.GetManifestResourceStream("certificado-teste.pfx"), memoria As New MemoryStream
            pfx.CopyTo(memoria)
            BancoTeste.Executar("UPDATE ParametrosNFSe SET UsaCertificado = 1, AssinarXmlConsulta = 1, AssinarXmlCancelamento = 1, CertificadoBase64 = @p1, SenhaCertificado = '1234' WHERE CodEmpresa = @p0", cod, Convert.ToBase64String(memoria.ToArray()))
        End Using
    End Sub

    ''' <summary>
    ''' After Enviar Lote Rps, GOIANIA's Consultar NFS-e por Rps (its lot's MensagemErro is NULL) and
    ''' ISANETO's Cancelar NFS-e run through with no error, and the cancelled RPS is marked so.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.GOIANIA, "GOIANIA", "GO", "5208707", "Consultar NFS-e por Rps", "A")>
    <InlineData(Prestadora.ISANETO, "RIO BRANCO", "AC", "1200401", "Cancelar NFS-e", "C")>
    Public Sub VarianteConsultaOuCancelaPelaJanela(prestadora As Prestadora, cidade As String, uf As String, ibge As String, operacao As String, status As String)
        Dim cod = NovaEmpresa(prestadora, cidade:=cidade, uf:=uf, ibge:=ibge)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET MaxQtdRPSLote = 1, NaoEnviarEmailEmissaoNota = 1 WHERE CodEmpresa = @p0", cod)
        UsarCertificado(cod)
        InserirNota(cod, 331)
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 331, 331)
                janela.btnGerarLote.PerformClick()
                Pesquisar(janela, operacao, 331, 331)
                Selecionar(janela)
                If operacao = "Cancelar NFS-e" Then janela.btnCancelarNF.PerformClick() Else janela.btnTransmitir.PerformClick()
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        Assert.NotEqual("", Rps(cod, 331, "NumeroNfse"))
        Assert.Equal(status, Rps(cod, 331, "StatusRps"))
    End Sub

    ''' <summary>
    ''' WEBFISCO (its PHP SOAP services, one RPS per lot): Enviar Lote Rps sends both RPS, each lot left
    ''' "NFS-e Gerada" (the send's reply carries no number), Consultar NFS-e por Rps stores the note's link,
    ''' and Cancelar NFS-e (a reason in free text) marks the RPS cancelled.
    ''' </summary>
    <Fact>
    Public Sub WebFiscoEnviaEConsultaPelaJanela()
        Dim cod = NovaEmpresa(Prestadora.WEBFISCO, "/webfisco/", cidade:="MONTE AZUL PAULISTA", uf:="SP", ibge:="3531704")
        BancoTeste.Executar("UPDATE ParametrosNFSe SET MaxQtdRPSLote = 1, Usuario = 'prestador', Senha = @p1 WHERE CodEmpresa = @p0", cod, Funcoes.encrypt("segredo"))
        InserirNota(cod, 321)
        InserirNota(cod, 322)
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 321, 322)
                janela.btnGerarLote.PerformClick()
                Pesquisar(janela, "Consultar NFS-e por Rps", 322, 322)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                Pesquisar(janela, "Cancelar NFS-e", 322, 322)
                Selecionar(janela)
                janela.btnCancelarNF.PerformClick()
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.Equal({"Serão gerados 2 Lotes RPS. Confirma ?", "Confirma cancelamento da Nfs-e N°:   0 ?"}, mensagens)
        Assert.Equal(2, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM EnviosLoteRPS WHERE CodEmpresa = @p0 AND Status = 'NFS-e Gerada'", cod)))
        Assert.Contains("webfiscotecnologia.com.br", Rps(cod, 322, "UrlNFSe"))
        Assert.Equal("C", Rps(cod, 322, "StatusRps"))
    End Sub

End Class
