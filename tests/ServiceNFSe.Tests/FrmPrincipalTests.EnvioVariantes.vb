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
        If certificado Then
            Using pfx = GetType(FrmPrincipalTests).Assembly.GetManifestResourceStream("certificado-teste.pfx"), memoria As New MemoryStream
                pfx.CopyTo(memoria)
                BancoTeste.Executar("UPDATE ParametrosNFSe SET UsaCertificado = 1, CertificadoBase64 = @p1, SenhaCertificado = '1234' WHERE CodEmpresa = @p0", cod, Convert.ToBase64String(memoria.ToArray()))
            End Using
        End If
        EnviarDuasRpsPelaJanela(cod, 311, If(rpsPorLote = 1, "Serão gerados 2 Lotes RPS. Confirma ?", "Será gerado 1 Lote RPS. Confirma ?"))
    End Sub

    ''' <summary>
    ''' WEBFISCO (its PHP SOAP services, one RPS per lot): Enviar Lote Rps sends both RPS, each lot left
    ''' "NFS-e Gerada" (the send's reply carries no number), and Consultar NFS-e por Rps stores the note's link.
    ''' </summary>
    <Fact>
    Public Sub WebFiscoEnviaEConsultaPelaJanela()
        Dim cod = NovaEmpresa(Prestadora.WEBFISCO, "/webfisco/", cidade:="MONTE AZUL PAULISTA", uf:="SP", ibge:="3531704")
        BancoTeste.Executar("UPDATE ParametrosNFSe SET MaxQtdRPSLote = 1, Usuario = 'prestador', Senha = @p1 WHERE CodEmpresa = @p0", cod, Funcoes.encrypt("segredo"))
        InserirNota(cod, 321)
        InserirNota(cod, 322)
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 321, 322)
                janela.btnGerarLote.PerformClick()
                Pesquisar(janela, "Consultar NFS-e por Rps", 322, 322)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.Equal("Serão gerados 2 Lotes RPS. Confirma ?", Assert.Single(mensagens))
        Assert.Equal(2, CInt(BancoTeste.Executar("SELECT COUNT(*) FROM EnviosLoteRPS WHERE CodEmpresa = @p0 AND Status = 'NFS-e Gerada'", cod)))
        Assert.Contains("webfiscotecnologia.com.br", Rps(cod, 322, "UrlNFSe"))
    End Sub

End Class
