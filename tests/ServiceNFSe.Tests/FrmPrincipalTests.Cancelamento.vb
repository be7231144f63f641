Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' Cancelar NFS-e after a lot of two RPS, the reason dialog answered: the city confirms the cancel
    ''' of the first NFS-e, its RPS is marked "C" with its date and the window says so. Each row a fault:
    ''' the list's column 2 is the RPS series (WEB_GOVERNO matches the RPS by it); readers
    ''' in their callers' form (DB_SELLER); the NFS-e repeated in the RPS place (PRONIM_WS); replies
    ''' read as sent (PORTO_ALEGRE's DataHoraCancelamento, VITORIA_WS's ConfirmacaoCancelamento) and no
    ''' Mensagem column taken as a refusal (SIGEP); D2TI sends the verification code as its
    ''' security key, and LONDRINA's cancel goes through SIGCORP's CancelarNota; both send one RPS per lot.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.WEB_GOVERNO, "CATALAO", "GO", "5205109")>
    <InlineData(Prestadora.DB_SELLER, "RIO BRANCO", "AC", "1200401")>
    <InlineData(Prestadora.PRONIM_WS, "RIO BRANCO", "AC", "1200401")>
    <InlineData(Prestadora.PORTO_ALEGRE, "RIO BRANCO", "AC", "1200401")>
    <InlineData(Prestadora.VITORIA_WS, "RIO BRANCO", "AC", "1200401")>
    <InlineData(Prestadora.SIGEP, "RIO BRANCO", "AC", "1200401")>
    <InlineData(Prestadora.D2TI, "RIO BRANCO", "AC", "1200401", "/d2ti")>
    <InlineData(Prestadora.LONDRINA, "LONDRINA", "PR", "4113700", "/sigcorp")>
    Public Sub CancelarMarcaORpsCancelado(prestadora As Prestadora, cidade As String, uf As String, ibge As String, Optional url As String = "/abrasf")
        Dim cod = NovaEmpresa(prestadora, url, cidade:=cidade, uf:=uf, ibge:=ibge)
        ' WEB_GOVERNO serves production only; SIGISS asks for the password.
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Producao = @p1, MaxQtdRPSLote = @p2, Senha = @p3 WHERE CodEmpresa = @p0", cod, prestadora = Prestadora.WEB_GOVERNO, If(url = "/abrasf", 50, 1), Funcoes.encrypt("segredo"))
        Assert.Contains("Confirma", Assert.Single(EnviarDuasRps(cod, 401).Avisos))
        Dim resposta As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Cancelar NFS-e", 401, 401)
                Selecionar(janela)
                janela.btnCancelarNF.PerformClick()
                resposta = Grade(janela)
                janela.Close()
            End Sub, DialogResult.Yes)
        Assert.Equal("Confirma cancelamento da Nfs-e N°:   " & Rps(cod, 401, "NumeroNfse") & " ?", Assert.Single(mensagens))
        Assert.StartsWith("Processo Concluído!: ", resposta)
        Assert.Equal({"C", Date.Today.ToString("d")}, {Rps(cod, 401, "StatusRps"), CDate(Rps(cod, 401, "DataCancelamento")).ToString("d")})
        Assert.Equal("A", Rps(cod, 402, "StatusRps"))
    End Sub

    ''' <summary>Consultar Lote Rps for GESTAO_ISS: the query built for the lot is sent and the grid shows its two NFS-e.</summary>
    <Fact>
    Public Sub GestaoIssConsultaLoteMostraSuasNotas()
        Dim cod = NovaEmpresa(Prestadora.GESTAO_ISS)
        EnviarDuasRps(cod, 401)
        Dim lote = CInt(Rps(cod, 401, "NumeroLote"))
        Dim resposta As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Consultar Lote Rps", lote, lote, porLote:=True)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                resposta = Grade(janela)
                janela.Close()
            End Sub)
        Assert.Empty(mensagens)
        Assert.Contains($"| {Rps(cod, 401, "NumeroNfse")} | {Rps(cod, 401, "CodigoVerificacao")} | 1 | 401 |", resposta)
        Assert.Contains($"| {Rps(cod, 402, "NumeroNfse")} | {Rps(cod, 402, "CodigoVerificacao")} | 1 | 402 |", resposta)
    End Sub

    ''' <summary>
    ''' ETHERIUMTECH: a query by RPS, after another company's lot left its protocol in the window's
    ''' globals, leaves the RPS's lot with the protocol the city gave it.
    ''' </summary>
    <Fact>
    Public Sub EtheriumtechConsultaPorRpsMantemOProtocoloDoLote()
        Dim cod = NovaEmpresa(Prestadora.ETHERIUMTECH), outra = NovaEmpresa(Prestadora.ETHERIUMTECH)
        EnviarDuasRps(cod, 401)
        Dim protocolo = Convert.ToString(BancoTeste.Executar("SELECT Protocolo FROM EnviosLoteRPS WHERE CodEmpresa = @p0", cod))
        EnviarDuasRps(outra, 401)
        Assert.NotEqual(protocolo, Convert.ToString(BancoTeste.Executar("SELECT Protocolo FROM EnviosLoteRPS WHERE CodEmpresa = @p0", outra)))
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Consultar NFS-e por Rps", 402, 402)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                janela.Close()
            End Sub)
        Assert.Empty(mensagens)
        Assert.Equal(protocolo, BancoTeste.Executar("SELECT Protocolo FROM EnviosLoteRPS WHERE CodEmpresa = @p0", cod))
    End Sub

    ''' <summary>
    ''' Consultar Lote Rps for VITORIA_WS after the second NFS-e of a lot of two was cancelled: the lot's
    ''' reply carries that note's cancellation only, so only its RPS is marked "C" and the first stays "A".
    ''' </summary>
    <Fact>
    Public Sub VitoriaWsConsultaLoteMarcaCanceladaSoANotaDoCancelamento()
        Dim cod = NovaEmpresa(Prestadora.VITORIA_WS)
        Assert.Contains("Confirma", Assert.Single(EnviarDuasRps(cod, 401).Avisos))
        Dim lote = CInt(Rps(cod, 401, "NumeroLote"))
        Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Cancelar NFS-e", 402, 402)
                Selecionar(janela)
                janela.btnCancelarNF.PerformClick()
                janela.Close()
            End Sub, DialogResult.Yes)
        Assert.Equal("C", Rps(cod, 402, "StatusRps"))
        Janelas.Executar(
            Sub()
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Consultar Lote Rps", lote, lote, porLote:=True)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                janela.Close()
            End Sub)
        Assert.Equal({"A", "C"}, {Rps(cod, 401, "StatusRps"), Rps(cod, 402, "StatusRps")})
    End Sub

End Class
