Imports ServiceNFSe.Forms
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Enumeradores

Partial Public Class FrmPrincipalTests

    ''' <summary>
    ''' Choosing an IPM or a DSF company reads its town's code of the provider (MunicípiosIBGE.CodigoTOM for IPM,
    ''' CodigoSIAFI for DSF) into the company's data, and the window offers the provider's operations.
    ''' </summary>
    <Theory>
    <InlineData(Prestadora.IPM, "CodigoTOM")>
    <InlineData(Prestadora.DSF, "CodigoSIAFI")>
    Public Sub EmpresaIpmOuDsfEscolhidaLeOCodigoDoMunicipio(prestadora As Prestadora, coluna As String)
        Dim cod = NovaEmpresa(prestadora, cidade:="CAMPINAS", uf:="SP", ibge:="3509502")
        BancoTeste.Executar($"UPDATE MunicípiosIBGE SET {coluna} = @p0 WHERE Uf = '35' AND Munic = '09502'", "6291")
        Dim janela As FrmPrincipal = Nothing
        Dim mensagens = Janelas.Executar(
            Sub()
                janela = Abrir(cod)
                janela.Close()
            End Sub)
        Assert.Empty(mensagens)
        Assert.Equal("6291", If(prestadora = Prestadora.IPM, dadosEmpresa.CodigoTOM, dadosEmpresa.CodigoSiafi))
        Assert.Contains("Enviar Lote Rps", janela.cbxServicos.Items.Cast(Of Object).Select(Function(x) x.ToString))
    End Sub

End Class
