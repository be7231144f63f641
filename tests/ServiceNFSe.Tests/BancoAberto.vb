Imports ServiceNFSe.Util

''' <summary>
''' Test helper: BancoTeste.Preparar, then the program's connection opened again on the test catalog
''' when a test of the start (Program.Main against a refused server) has left it closed.
''' </summary>
Public Module BancoAberto

    Public Sub Preparar()
        BancoTeste.Preparar()
        If strConn1.State <> ConnectionState.Open Then Assert.Empty(Janelas.Executar(Sub() BancoDeDados.NovaConexao(BancoTeste.ConfigTeste(), 1)))
    End Sub

End Module
