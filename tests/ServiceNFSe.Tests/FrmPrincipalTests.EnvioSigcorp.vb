Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' Gerar Lote on "Enviar Lote Rps" for the providers with their own protocols (SIGCORP's SOAP
    ''' GerarNota, Bauhaus' REST/JSON list, Belsavik's SetInvoice JSON over SOAP): both RPS get their
    ''' NFS-e from the city stand-in. SIGCORP and Belsavik send one RPS per lot, as their settings
    ''' fix the lot size at 1.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.SIGCORP, "/sigcorp", "MARILIA", "SP", "3529005", 1)>
    <InlineData(Prestadora.BAUHAUS, "/bauhaus", "ITAPEMA", "SC", "4208302", 50)>
    <InlineData(Prestadora.BELSAVIK_INFORMATICA, "/belsavik", "CAMPOS DO JORDAO", "SP", "3509700", 1)>
    Public Sub EnvioDeFamiliaPropriaPelaJanela(prestadora As Prestadora, url As String, cidade As String, uf As String, ibge As String, rpsPorLote As Integer)
        Dim cod = NovaEmpresa(prestadora, url, cidade:=cidade, uf:=uf, ibge:=ibge)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Usuario = @p1, Senha = @p2, MaxQtdRPSLote = @p3 WHERE CodEmpresa = @p0", cod, "prestador" & cod, Funcoes.encrypt("segredo"), rpsPorLote)
        InserirNota(cod, 401)
        InserirNota(cod, 402)
        Dim resposta As String = ""
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 401, 402)
                janela.btnGerarLote.PerformClick()
                resposta = Grade(janela)
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        Dim nfse1 = Rps(cod, 401, "NumeroNfse"), nfse2 = Rps(cod, 402, "NumeroNfse")
        Assert.NotEqual("", nfse1)
        Assert.NotEqual("", nfse2)
        Assert.NotEqual(nfse1, nfse2)
        Assert.Contains(nfse2, resposta)
    End Sub
End Class
