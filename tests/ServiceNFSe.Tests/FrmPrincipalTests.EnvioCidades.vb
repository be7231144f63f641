Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' A company of the provider, city and URL, with its password, lot size and certificate, the SIAPPA
    ''' registrations the city handed it (block 7, sequences 1 to 3) and the SIAPPA proxies on the stand-in.
    ''' </summary>
    Private Shared Function NovaEmpresaDaCidade(prestadora As Prestadora, url As String, cidade As String, uf As String, ibge As String, rpsPorLote As Integer) As Integer
        Dim cod = NovaEmpresa(prestadora, url, cidade:=cidade, uf:=uf, ibge:=ibge)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Usuario = '123', Senha = @p1, MaxQtdRPSLote = @p2, UrlAutenticidade = 'http://validar/{HASH}', CertificadoBase64 = @p3, SenhaCertificado = 'x' WHERE CodEmpresa = @p0",
                            cod, Funcoes.encrypt("segredo"), rpsPorLote, If(prestadora = Prestadora.ABACO, CertificadoBase64(), Nothing))
        For sequencia = 1 To 3
            BancoTeste.Executar("INSERT INTO RegistrosBlocoSIAPPA (CodEmpresa, Bloco, SequenciaRegistro, CodigoValidacao, StatusSeq) VALUES (@p0, '7', @p1, @p2, 0)", cod, sequencia.ToString, "CV" & sequencia)
        Next
        For Each servico In {"Envio_ws_gera", "Consulta_ws_consulta", "Cancelamento_ws_cancela"}
            Global.ServiceNFSe.My.MySettings.Default($"ServiceNFSe_SIAPPA_Itupeva_{servico}_nfse_x_pnfse") = Prefeitura & "/siappa"
        Next
        Return cod
    End Function

    ''' <summary>
    ''' "Enviar Lote Rps" for the city services of their own replies: SIAPPA's pre-numbered NFS-e (GeneXus
    ''' proxies, one registration per RPS), Tinus and RLZ Informática's Cáceres (the lot answered at once),
    ''' RLZ's Votuporanga layout, Saturno's Nota, SIAPNET_WS (each NFS-e's link from the city's validation
    ''' host) and Abaco (one URL per operation, each named by its token). Both RPS get their NFS-e, with no
    ''' message but the confirmation.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.SIAPPA, "/siappa", "ITUPEVA", "SP", "3524006", 1)>
    <InlineData(Prestadora.TINUS, "/tinus", "RIO BRANCO", "AC", "1200401", 50)>
    <InlineData(Prestadora.RLZ_INFORMATICA, "/rlz", "CACERES", "MT", "5102504", 50)>
    <InlineData(Prestadora.RLZ_INFORMATICA, "/rlz", "VOTUPORANGA", "SP", "3557105", 1)>
    <InlineData(Prestadora.SATURNO, "/saturno", "PONTES E LACERDA", "MT", "5106752", 1)>
    <InlineData(Prestadora.SIAPNET_WS, "/siapnet", "PINDAMONHANGABA", "SP", "3538006", 50)>
    <InlineData(Prestadora.ABACO, "/abaco/servlet/arecepcionarloterps", "MANAUS", "AM", "1302603", 50)>
    Public Sub EnvioAoServicoDaCidadePelaJanela(prestadora As Prestadora, url As String, cidade As String, uf As String, ibge As String, rpsPorLote As Integer)
        Dim cod = NovaEmpresaDaCidade(prestadora, url, cidade, uf, ibge, rpsPorLote)
        Dim envio = EnviarDuasRps(cod, 511)
        Assert.Contains("Confirma", Assert.Single(envio.Avisos))
        Dim nfse1 = Rps(cod, 511, "NumeroNfse"), nfse2 = Rps(cod, 512, "NumeroNfse")
        Assert.NotEqual("", nfse1)
        Assert.NotEqual("", nfse2)
        Assert.NotEqual(nfse1, nfse2)
        If prestadora = Prestadora.SIAPNET_WS Then Assert.Matches("^http://validar/[0-9a-f]{32}$", Rps(cod, 512, "UrlNFSe"))
    End Sub

    ''' <summary>
    ''' After the send, one of the window's jobs on the city's own service: SIAPPA cancels an NFS-e by its
    ''' registration and validation code, and finds the selected RPS's NFS-e by its registration; Tinus
    ''' reads the lot back after its situation query and substitutes an NFS-e with a lot whose RPS names
    ''' the one it replaces; RLZ's Votuporanga finds an RPS's NFS-e among the month's notes.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.SIAPPA, "/siappa", "ITUPEVA", "SP", "3524006", 1, "Cancelar NFS-e")>
    <InlineData(Prestadora.TINUS, "/tinus", "RIO BRANCO", "AC", "1200401", 50, "Consultar Lote Rps")>
    <InlineData(Prestadora.TINUS, "/tinus", "RIO BRANCO", "AC", "1200401", 50, "Substituir NFS-e")>
    <InlineData(Prestadora.SIAPPA, "/siappa", "ITUPEVA", "SP", "3524006", 1, "Consultar NFS-e por Rps")>
    <InlineData(Prestadora.RLZ_INFORMATICA, "/rlz", "VOTUPORANGA", "SP", "3557105", 1, "Consultar NFS-e por Rps")>
    Public Sub CidadeAtendeAOperacaoPelaJanela(prestadora As Prestadora, url As String, cidade As String, uf As String, ibge As String, rpsPorLote As Integer, operacao As String)
        Dim cod = NovaEmpresaDaCidade(prestadora, url, cidade, uf, ibge, rpsPorLote)
        EnviarDuasRps(cod, 521)
        ' The ERP cancelled note 522 and made 523 to replace it.
        BancoTeste.Executar("UPDATE NotasFiscaisSaída SET Status = 'C' WHERE Empresa = @p0 AND NúmeroNota = '522'", cod)
        InserirNota(cod, 523, 522)
        Dim numero = If(operacao = "Cancelar NFS-e", 521, If(operacao = "Substituir NFS-e", 523, 522))
        ' As on a fresh start: no send names the RPS being worked on.
        Funcoes.vNOTAi = ""
        Dim tela As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Dim janela = Abrir(cod)
                If operacao = "Consultar Lote Rps" Then numero = CInt(Rps(cod, 522, "NumeroLote"))
                Pesquisar(janela, operacao, numero, numero, porLote:=operacao = "Consultar Lote Rps")
                Selecionar(janela)
                If operacao = "Cancelar NFS-e" Then janela.btnCancelarNF.PerformClick() Else If operacao = "Substituir NFS-e" Then janela.btnGerarLote.PerformClick() Else janela.btnTransmitir.PerformClick()
                tela = Grade(janela)
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        If operacao = "Cancelar NFS-e" Then Assert.Equal("C", Rps(cod, 521, "StatusRps")) Else Assert.Contains(Rps(cod, If(operacao = "Substituir NFS-e", 523, 522), "NumeroNfse"), tela)
        If operacao = "Consultar NFS-e por Rps" Then Assert.Contains("| 522 |", tela)
    End Sub

End Class
