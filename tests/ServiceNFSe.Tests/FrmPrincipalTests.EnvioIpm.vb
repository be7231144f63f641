Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' Enviar Lote Rps for two new RPS, answered Yes at the given prompt: each RPS gets its NFS-e
    ''' (number, verification code, date) in a lot left "NFS-e Gerada", and the grid shows the last.
    ''' </summary>
    Private Shared Sub EnviarDuasRpsPelaJanela(cod As Integer, inicial As Integer, confirmacao As String)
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
        Assert.Equal(confirmacao, Assert.Single(avisos))
        For Each numero In {inicial, inicial + 1}
            Assert.NotEqual("", Rps(cod, numero, "NumeroNfse"))
            Assert.NotEqual("", Rps(cod, numero, "CodigoVerificacao"))
            Assert.NotEqual("", Rps(cod, numero, "DataEmissaoNFSe"))
            Assert.Equal("NFS-e Gerada", BancoTeste.Executar("SELECT Status FROM EnviosLoteRPS WHERE CodEmpresa = @p0 AND NumeroLote = @p1", cod, Val(Rps(cod, numero, "NumeroLote"))))
        Next
        Assert.Contains(Rps(cod, inicial + 1, "NumeroNfse"), resposta)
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
    ''' The ABRASF providers on AbrasfWs through Gerar Lote: a lot of two RPS sent synchronously
    ''' (MEGASOFT; IIBRASIL and SINSOFT differ only in version) or asynchronously (EISSNFE, whose
    ''' NFS-e come from the lot query that follows the send).
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.MEGASOFT)>
    <InlineData(Prestadora.EISSNFE)>
    Public Sub AbrasfWsEnviaLotePelaJanela(prestadora As Prestadora)
        Dim cod = NovaEmpresa(prestadora)
        EnviarDuasRpsPelaJanela(cod, 801, "Será gerado 1 Lote RPS. Confirma ?")
        Assert.Equal(Rps(cod, 801, "NumeroLote"), Rps(cod, 802, "NumeroLote"))
    End Sub

End Class
