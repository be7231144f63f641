Imports ServiceNFSe.Util.Enumeradores

''' <summary>
''' Enviar Lote Rps for the web-service providers that GerarLoteRPS did not reach (issue 19), each of its own
''' protocol, through the window as the other tests drive it.
''' </summary>
Partial Public Class FrmPrincipalTests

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
        InserirNota(cod, 901)
        InserirNota(cod, 902)
        Dim resposta As String = Nothing
        Dim mensagens = Janelas.Executar(Sub()
                                             Dim janela = Abrir(cod)
                                             Pesquisar(janela, "Enviar Lote Rps", 901, 902)
                                             janela.btnGerarLote.PerformClick()
                                             resposta = Grade(janela)
                                             janela.Close()
                                         End Sub, DialogResult.Yes)
        Assert.Equal("Serão gerados 2 Lotes RPS. Confirma ?", Assert.Single(mensagens))
        Assert.NotEqual("", Rps(cod, 901, "NumeroNfse"))
        Assert.NotEqual("", Rps(cod, 902, "NumeroNfse"))
        Assert.Contains(Rps(cod, 902, "NumeroNfse"), resposta)
    End Sub

End Class
