Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' ELOTECH through the company's WSProxy client: the client's stand-in (stubs/Elotech) copied into
    ''' the company's folder, its client.properties naming the city stand-in. Gerar Lote on "Enviar Lote
    ''' Rps" sends the lot of two RPS through its enviar.bat, and each RPS gets its NFS-e.
    ''' </summary>
    <Fact>
    Public Sub ElotechEnviaLotePeloClienteDaEmpresa()
        Dim cod = NovaEmpresa(Prestadora.ELOTECH, "/abrasf/2.03")
        Dim pasta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "frm" & BancoTeste.Catalogo, "ELOTECH", cod.ToString)).FullName
        For Each arquivo In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "Elotech"))
            File.Copy(arquivo, Path.Combine(pasta, Path.GetFileName(arquivo)), True)
        Next
        File.WriteAllText(Path.Combine(pasta, "client.properties"), "url=" & Prefeitura & "/abrasf/2.03")
        EnviarDuasRpsPelaJanela(cod, 501, "Será gerado 1 Lote RPS. Confirma ?")
    End Sub

    ''' <summary>
    ''' DSF's queries and cancellation through the window, after a lot of one RPS sent with the company's
    ''' certificate (DSF signs every request): the lot query (by the city's lot number the send kept), the
    ''' query by RPS, the query of the period's notes and the cancellation (the reason typed in DSF's
    ''' dialog) each show in the grid the note the city stand-in issued.
    ''' </summary>
    <Theory>
    <InlineData("Consultar Lote Rps")>
    <InlineData("Consultar NFS-e por Rps")>
    <InlineData("Consultar NFS-e")>
    <InlineData("Cancelar NFS-e")>
    Public Sub DsfConsultaECancelaPelaJanela(operacao As String)
        Dim cod = NovaEmpresa(Prestadora.DSF)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET UsaCertificado = 1, CertificadoBase64 = @p1, SenhaCertificado = 'x' WHERE CodEmpresa = @p0", cod, CertificadoBase64())
        InserirNota(cod, 611)
        Dim envio As String = Nothing, resposta As String = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of FrmMotivoCancelaDSF)(Sub(dialogo)
                                                     dialogo.txtMotivoCancelamento.Text = "Erro na emissao"
                                                     dialogo.btnConfirmar.PerformClick()
                                                 End Sub)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 611, 611)
                janela.btnGerarLote.PerformClick()
                envio = Grade(janela)
                Dim numero = If(operacao.Contains("Lote"), CInt(Rps(cod, 611, "NumeroLote")), 611)
                Pesquisar(janela, operacao, numero, numero, porLote:=operacao.Contains("Lote"), porData:=operacao = "Consultar NFS-e")
                Selecionar(janela)
                If operacao.StartsWith("Cancelar") Then janela.btnCancelarNF.PerformClick() Else janela.btnTransmitir.PerformClick()
                resposta = Grade(janela)
                janela.Close()
            End Sub, DialogResult.Yes)

        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        Assert.Contains($" | {envio.Split("|"c)(2).Trim()} | ", resposta)
        Assert.DoesNotContain("Erro", resposta)
        Assert.Equal(If(operacao.StartsWith("Cancelar"), "C", "A"), Rps(cod, 611, "StatusRps"))
    End Sub

End Class
