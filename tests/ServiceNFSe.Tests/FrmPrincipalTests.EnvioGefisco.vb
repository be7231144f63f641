Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' GEFISCO_WS through Gerar Lote: its lot (a serialized list of notes) is built and sent through the
    ''' generated proxy, and each RPS gets the NFS-e of the note the city answers; the grid shows the lot.
    ''' </summary>
    <Fact>
    Public Sub GefiscoEnviaLotePelaJanela()
        Dim cod = NovaEmpresa(Prestadora.GEFISCO_WS, "/gefisco")
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Usuario = 'prestador', Senha = @p1 WHERE CodEmpresa = @p0", cod, Funcoes.encrypt("segredo"))
        Dim envio = EnviarDuasRps(cod, 1001)
        Assert.Equal("Será gerado 1 Lote RPS. Confirma ?", Assert.Single(envio.Avisos))
        Assert.NotEqual("", Rps(cod, 1001, "NumeroNfse"))
        Assert.NotEqual("", Rps(cod, 1002, "CodigoVerificacao"))
        Assert.Contains("NFS-e Gerada", envio.Resposta)
    End Sub

End Class
