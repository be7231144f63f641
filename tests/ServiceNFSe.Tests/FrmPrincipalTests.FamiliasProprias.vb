Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>A company of a family with its own protocol (production, one RPS per lot, layout 2.03, user, password and ISSMap key): its RPS 951 sent through the window, then passos.</summary>
    Private Shared Function EmpresaComRpsEnviado(prestadora As Prestadora, url As String, cidade As String, ibge As String, passos As Action(Of FrmPrincipal)) As (Codigo As Integer, Mensagens As List(Of String))
        Dim cod = NovaEmpresa(prestadora, url, cidade:=cidade, uf:="SP", ibge:=ibge)
        Dim chave = Convert.ToBase64String(Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("usuario")))
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Producao = 1, MaxQtdRPSLote = 1, VersaoLayout = '2.03', Usuario = 'usuario', Senha = @p1, EIssNfeChaveAutenticacao = @p2 WHERE CodEmpresa = @p0", cod, Funcoes.encrypt("segredo"), chave)
        InserirNota(cod, 951)
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 951, 951)
                janela.btnGerarLote.PerformClick()
                passos(janela)
                janela.Close()
            End Sub, DialogResult.Yes)
        Return (cod, mensagens)
    End Function

    ''' <summary>
    ''' The note queries of GEMMAP and SIL ("Consultar NFS-e por Rps", which they send as the service
    ''' number 5) and of SIGCORP ("Consultar NFS-e", ConsultarNotaPrestador) on the RPS just sent: the
    ''' grid shows the city's NFS-e, and the reply stores its verification code on the RPS again.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.GEMMAP, "/gemmap/", "SANTA CRUZ DO RIO PARDO", "3546405", "Consultar NFS-e por Rps")>
    <InlineData(Prestadora.SIGCORP, "/sigcorp", "MARILIA", "3529005", "Consultar NFS-e")>
    <InlineData(Prestadora.SIL_TECNOLOGIA, "/abrasf", "SOROCABA", "3552205", "Consultar NFS-e por Rps")>
    Public Sub ConsultaDaNotaDeFamiliaPropriaMostraEGravaANfse(prestadora As Prestadora, url As String, cidade As String, ibge As String, operacao As String)
        Dim resposta As String = Nothing
        Dim envio = EmpresaComRpsEnviado(prestadora, url, cidade, ibge,
            Sub(janela)
                BancoTeste.Executar("UPDATE RPS SET CodigoVerificacao = NULL WHERE NumeroRps = 951 AND CodEmpresa = @p0", vCODEMPRESA)
                Pesquisar(janela, operacao, 951, 951)
                Selecionar(janela)
                janela.btnTransmitir.PerformClick()
                resposta = Grade(janela)
            End Sub)
        Assert.True(envio.Mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, envio.Mensagens))
        Assert.Contains(Rps(envio.Codigo, 951, "NumeroNfse"), resposta)
        Assert.NotEqual("", Rps(envio.Codigo, 951, "CodigoVerificacao"))
    End Sub

    ''' <summary>Cancelar NFS-e for LENCOIS_PAULISTA sends the note's verification code, which the city checks, and the RPS is marked cancelled.</summary>
    <Fact>
    Public Sub LencoisPaulistaCancelaComOCodigoDeVerificacao()
        Dim envio = EmpresaComRpsEnviado(Prestadora.LENCOIS_PAULISTA, "/lencois", "LENCOIS PAULISTA", "3526803",
            Sub(janela)
                Pesquisar(janela, "Cancelar NFS-e", 951, 951)
                Selecionar(janela)
                janela.btnCancelarNF.PerformClick()
            End Sub)
        Assert.True(envio.Mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, envio.Mensagens))
        Assert.Equal("C", Rps(envio.Codigo, 951, "StatusRps"))
    End Sub

End Class
