Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' "Enviar Lote Rps" for the providers whose lot is a document of their own: ISSONLINE and
    ''' ACESSOR_PUBLICO (NFSE), INFISC (envioLote, then the lot's status), ISS_ELETRONICO (NFEEletronica
    ''' through its generated client, whose URL is a setting) and GOVERNA (tcLoteNota under the RPS
    ''' numbers the city handed out, the imported AIDF): both RPS of the lot get their NFS-e.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.ISSONLINE, "/issonline", "BOTUCATU", "SP", "3507506")>
    <InlineData(Prestadora.ACESSOR_PUBLICO, "/issonline", "BOTUCATU", "SP", "3507506")>
    <InlineData(Prestadora.INFISC, "/infisc", "CAXIAS DO SUL", "RS", "4305108")>
    <InlineData(Prestadora.ISS_ELETRONICO, "/isseletronico", "SANTA ISABEL", "SP", "3546801")>
    <InlineData(Prestadora.GOVERNA, "/governa", "ARAXA", "MG", "3104007")>
    Public Sub EnviarLoteDeDocumentoProprioPelaJanela(prestadora As Prestadora, url As String, cidade As String, uf As String, ibge As String)
        Dim cod = NovaEmpresa(prestadora, url, cidade:=cidade, uf:=uf, ibge:=ibge)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Usuario = (SELECT CGC FROM Empresas WHERE CodEmpresa = @p0), Senha = @p1, EIssNfeChaveAutenticacao = 'CHAVE' WHERE CodEmpresa = @p0", cod, encrypt("segredo"))
        Global.ServiceNFSe.My.MySettings.Default("ServiceNFSe_ISS_ELETRONICO_SantaIsabelP_wsISSEletronico") = Prefeitura & url
        For i = 1 To 2
            BancoTeste.Executar("INSERT INTO AIDFGoverna (CodEmpresa, NumeroRpsPref, CodigoVerificacaoPref, NumeroSequencialPref, Utilizado) VALUES (@p0, @p1, @p2, @p3, 0)", cod, cod * 10 + i, "CV" & cod & i, i)
        Next
        EnviarDuasRpsPelaJanela(cod, 751, "Será gerado 1 Lote RPS. Confirma ?")
    End Sub

    ''' <summary>Cancelar NFS-e (ISSONLINE cancels the note's lot, INFISC the note): the cancelled note's RPS is marked cancelled.</summary>
    <Theory>
    <InlineData(Prestadora.ISSONLINE, "/issonline", "BOTUCATU", "SP", "3507506")>
    <InlineData(Prestadora.INFISC, "/infisc", "CAXIAS DO SUL", "RS", "4305108")>
    Public Sub CancelarNfseDeDocumentoProprioMarcaORps(prestadora As Prestadora, url As String, cidade As String, uf As String, ibge As String)
        Dim cod = NovaEmpresa(prestadora, url, cidade:=cidade, uf:=uf, ibge:=ibge)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Usuario = (SELECT CGC FROM Empresas WHERE CodEmpresa = @p0), Senha = @p1 WHERE CodEmpresa = @p0", cod, encrypt("segredo"))
        InserirNota(cod, 761)
        Dim mensagens = Janelas.Executar(
            Sub()
                Responder(Of Forms.FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                Dim janela = Abrir(cod)
                Pesquisar(janela, "Enviar Lote Rps", 761, 761)
                janela.btnGerarLote.PerformClick()
                Pesquisar(janela, "Cancelar NFS-e", 761, 761)
                Selecionar(janela)
                janela.btnCancelarNF.PerformClick()
                janela.Close()
            End Sub, DialogResult.Yes)
        Assert.True(mensagens.All(Function(m) m.Contains("Confirma")), String.Join(vbLf, mensagens))
        Assert.Equal("C", Rps(cod, 761, "StatusRps"))
    End Sub

End Class
