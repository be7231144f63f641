Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>Gerar Lote on "Enviar Lote Rps" for two new RPS, answered Yes: the prompts and the reply grid.</summary>
    Private Shared Function EnviarDuasRps(cod As Integer, inicial As Integer) As (Avisos As List(Of String), Resposta As String)
        InserirNota(cod, inicial)
        InserirNota(cod, inicial + 1)
        Dim resposta As String = Nothing
        Dim avisos = Janelas.Executar(Sub()
                                          Dim janela = Abrir(cod)
                                          Pesquisar(janela, "Enviar Lote Rps", inicial, inicial + 1)
                                          janela.btnGerarLote.PerformClick()
                                          resposta = Grade(janela)
                                          janela.Close()
                                      End Sub, DialogResult.Yes)
        Return (avisos, resposta)
    End Function

    ''' <summary>
    ''' Enviar Lote Rps for two new RPS, answered Yes at the given prompt: each RPS gets its NFS-e
    ''' (number, verification code, date) in a lot left "NFS-e Gerada", and the grid shows the last.
    ''' </summary>
    Private Shared Sub EnviarDuasRpsPelaJanela(cod As Integer, inicial As Integer, confirmacao As String)
        Dim envio = EnviarDuasRps(cod, inicial)
        Assert.Equal(confirmacao, Assert.Single(envio.Avisos))
        For Each numero In {inicial, inicial + 1}
            Assert.NotEqual("", Rps(cod, numero, "NumeroNfse"))
            Assert.NotEqual("", Rps(cod, numero, "CodigoVerificacao"))
            Assert.NotEqual("", Rps(cod, numero, "DataEmissaoNFSe"))
            Assert.Equal("NFS-e Gerada", BancoTeste.Executar("SELECT Status FROM EnviosLoteRPS WHERE CodEmpresa = @p0 AND NumeroLote = @p1", cod, Val(Rps(cod, numero, "NumeroLote"))))
        Next
        Assert.Contains(Rps(cod, inicial + 1, "NumeroNfse"), envio.Resposta)
    End Sub

    ''' <summary>
    ''' The IPM family (Ipm, AtendeNet, IpmSistemas: each its own XML, post and reply) through Gerar
    ''' Lote: one RPS per lot, as the settings window fixes for these providers, so two listed RPS
    ''' go as two lots and each RPS gets its NFS-e from the city's multipart service.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.IPM)>
    <InlineData(Prestadora.ATENDE_NET)>
    <InlineData(Prestadora.IPM_SISTEMAS)>
    Public Sub IpmEnviaCadaRpsPelaJanela(prestadora As Prestadora)
        Dim cod = NovaEmpresa(prestadora, "/ipm")
        BancoTeste.Executar("UPDATE MunicípiosIBGE SET CodigoTOM = '0139' WHERE Uf = '12' AND Munic = '00401'")
        BancoTeste.Executar("UPDATE ParametrosNFSe SET MaxQtdRPSLote = 1, Usuario = 'prestadora', Senha = @p1 WHERE CodEmpresa = @p0", cod, Funcoes.encrypt("segredo"))
        EnviarDuasRpsPelaJanela(cod, 701, "Serão gerados 2 Lotes RPS. Confirma ?")
        Assert.NotEqual(Rps(cod, 701, "NumeroLote"), Rps(cod, 702, "NumeroLote"))
        ' With no place of service or ISS town of its own, the service is local to the customer's town.
        Assert.Equal("0139", Rps(cod, 702, "CodTomLocalPrestacao"))
    End Sub

    ''' <summary>
    ''' The ABRASF providers through Gerar Lote: a lot of two RPS sent synchronously (MEGASOFT; IIBRASIL
    ''' and SINSOFT differ only in version; ELOTECH_WS without 2.03 in its URL) or asynchronously
    ''' (EISSNFE, CENTI and NEA, whose NFS-e come from the lot query that follows the send; ISSNET and
    ''' SALVADOR, whose readers take the series from the reply, not from the window's placeholders).
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.MEGASOFT)>
    <InlineData(Prestadora.EISSNFE)>
    <InlineData(Prestadora.ISSNET)>
    <InlineData(Prestadora.SALVADOR)>
    <InlineData(Prestadora.CENTI)>
    <InlineData(Prestadora.NEA)>
    <InlineData(Prestadora.ELOTECH_WS)>
    Public Sub AbrasfWsEnviaLotePelaJanela(prestadora As Prestadora)
        Dim cod = NovaEmpresa(prestadora)
        EnviarDuasRpsPelaJanela(cod, 801, "Será gerado 1 Lote RPS. Confirma ?")
        Assert.Equal(Rps(cod, 801, "NumeroLote"), Rps(cod, 802, "NumeroLote"))
    End Sub

    ''' <summary>
    ''' "Enviar Lote Rps" for each web-service family of its own protocol: ASPEC (JSON), BARUERI_WS (the RPS
    ''' file, then its return file by the protocol), GEMMAP (XML encrypted with the user's key) and
    ''' LENCOIS_PAULISTA (SOAP). They send one RPS per lot (the settings lock the lot size at 1), so the two
    ''' RPS go as two lots and each gets its NFS-e from the city stand-in.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.ASPEC, "/aspec", "SANTANA DO ARAGUAIA", "PA", "1506708")>
    <InlineData(Prestadora.BARUERI_WS, "/barueri", "BARUERI", "SP", "3505708")>
    <InlineData(Prestadora.GEMMAP, "/gemmap/", "SANTA CRUZ DO RIO PARDO", "SP", "3546405")>
    <InlineData(Prestadora.LENCOIS_PAULISTA, "/lencois", "LENCOIS PAULISTA", "SP", "3526803")>
    Public Sub EnviarLoteRpsAoServicoProprioDaPrefeitura(prestadora As Prestadora, url As String, cidade As String, uf As String, ibge As String)
        Dim cod = NovaEmpresa(prestadora, url, cidade:=cidade, uf:=uf, ibge:=ibge)
        ' The stand-in's city issues user U the key Base64(SHA-256(U)).
        Dim chave = Convert.ToBase64String(Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("usuario")))
        BancoTeste.Executar("UPDATE ParametrosNFSe SET MaxQtdRPSLote = 1, Usuario = 'usuario', EIssNfeChaveAutenticacao = @p1 WHERE CodEmpresa = @p0", cod, chave)
        Dim envio = EnviarDuasRps(cod, 901)
        Assert.Equal("Serão gerados 2 Lotes RPS. Confirma ?", Assert.Single(envio.Avisos))
        Assert.NotEqual("", Rps(cod, 901, "NumeroNfse"))
        Assert.NotEqual("", Rps(cod, 902, "NumeroNfse"))
        Assert.Contains(Rps(cod, 902, "NumeroNfse"), envio.Resposta)
    End Sub

    ''' <summary>
    ''' Gerar Lote on "Enviar Lote Rps" for the providers with their own protocols (SIGCORP's SOAP
    ''' GerarNota, also LONDRINA's, Bauhaus' REST/JSON list, Belsavik's SetInvoice JSON over SOAP, D2TI's
    ''' XML post, DSF's lot, whose RPS of series "1" go as series "NF"): both RPS get their NFS-e from the
    ''' city stand-in. SIGCORP, LONDRINA, Belsavik and D2TI send one RPS per lot, as their settings fix the
    ''' lot size at 1.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.DSF, "/abrasf", "CAMPINAS", "SP", "3509502", 50)>
    <InlineData(Prestadora.SIGCORP, "/sigcorp", "MARILIA", "SP", "3529005", 1)>
    <InlineData(Prestadora.LONDRINA, "/sigcorp", "LONDRINA", "PR", "4113700", 1)>
    <InlineData(Prestadora.D2TI, "/d2ti", "RIO BRANCO", "AC", "1200401", 1)>
    <InlineData(Prestadora.BAUHAUS, "/bauhaus", "ITAPEMA", "SC", "4208302", 50)>
    <InlineData(Prestadora.BELSAVIK_INFORMATICA, "/belsavik", "CAMPOS DO JORDAO", "SP", "3509700", 1)>
    Public Sub EnvioDeFamiliaPropriaPelaJanela(prestadora As Prestadora, url As String, cidade As String, uf As String, ibge As String, rpsPorLote As Integer)
        Dim cod = NovaEmpresa(prestadora, url, cidade:=cidade, uf:=uf, ibge:=ibge)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Usuario = @p1, Senha = @p2, MaxQtdRPSLote = @p3 WHERE CodEmpresa = @p0", cod, "prestador" & cod, Funcoes.encrypt("segredo"), rpsPorLote)
        Dim envio = EnviarDuasRps(cod, 401)
        Assert.Contains("Confirma", Assert.Single(envio.Avisos))
        Dim nfse1 = Rps(cod, 401, "NumeroNfse"), nfse2 = Rps(cod, 402, "NumeroNfse")
        Assert.NotEqual("", nfse1)
        Assert.NotEqual("", nfse2)
        Assert.NotEqual(nfse1, nfse2)
        Assert.Contains(nfse2, envio.Resposta)
    End Sub

End Class
