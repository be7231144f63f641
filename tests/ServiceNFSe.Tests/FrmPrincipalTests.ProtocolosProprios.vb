Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' SAO_PAULO_WS (each RPS signed with the company's certificate), EQUIPLANO (the lot read back by
    ''' its protocol) and SOFTPLAN (one RPS per lot, as its settings fix) through the window: Gerar
    ''' Lote on "Enviar Lote Rps" gets both RPS their NFS-e from the city stand-in, and Cancelar
    ''' NFS-e cancels the first one's.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.SAO_PAULO_WS, 50)>
    <InlineData(Prestadora.EQUIPLANO, 50)>
    <InlineData(Prestadora.SOFTPLAN, 1)>
    Public Sub ProtocoloProprioEnviaECancelaPelaJanela(prestadora As Prestadora, rpsPorLote As Integer)
        Dim cod = NovaEmpresa(prestadora, "/" & prestadora.ToString.ToLower)
        BancoTeste.Executar("UPDATE ParametrosNFSe SET Usuario = @p1, Senha = @p2, MaxQtdRPSLote = @p3, CertificadoBase64 = @p4, SenhaCertificado = 'x' WHERE CodEmpresa = @p0",
                            cod, cod.ToString, Funcoes.encrypt("segredo"), rpsPorLote, CertificadoBase64())
        EnviarDuasRpsPelaJanela(cod, 501, If(rpsPorLote = 1, "Serão gerados 2 Lotes RPS. Confirma ?", "Será gerado 1 Lote RPS. Confirma ?"))
        Janelas.Executar(Sub()
                             Responder(Of FrmMotivoCancela)(AddressOf MotivoErroNaEmissao)
                             Dim janela = Abrir(cod)
                             Pesquisar(janela, "Cancelar NFS-e", 501, 501)
                             Selecionar(janela)
                             janela.btnCancelarNF.PerformClick()
                             janela.Close()
                         End Sub, DialogResult.Yes)
        Assert.Equal("C", Rps(cod, 501, "StatusRps"))
        Assert.Equal("A", Rps(cod, 502, "StatusRps"))
    End Sub
End Class
