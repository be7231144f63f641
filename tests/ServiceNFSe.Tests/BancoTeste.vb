Imports System.Data.SqlClient
Imports ServiceNFSe.Util

''' <summary>
''' Test helper: points the program's two connections at the SQL Server stand-in (port SQL_PORT,
''' default 14330) on a catalog of this test run, and creates the NFS-e tables there as the start
''' does, once per run.
''' </summary>
Public Module BancoTeste

    Public ReadOnly Porta As String = If(Environment.GetEnvironmentVariable("SQL_PORT"), "14330")
    Public ReadOnly Catalogo As String = "Teste" & Date.Now.ToString("HHmmssfff")
    Private _preparado As Boolean

    Public Function ConfigTeste(Optional servidor As String = Nothing) As BancoDeDados.DadosConfigIni
        Return New BancoDeDados.DadosConfigIni With {.Servidor = If(servidor, "127.0.0.1," & Porta), .Banco = Catalogo, .Usuario = "sa", .Senha = "sa"}
    End Function

    ''' <summary>
    ''' Also points My.Settings and the program's connections back at the test catalog when a test
    ''' of the start (a refused server) left them elsewhere.
    ''' </summary>
    Public Sub Preparar()
        If _preparado Then
            If Global.ServiceNFSe.My.MySettings.Default.Servidor <> ConfigTeste().Servidor OrElse strConn1.State <> ConnectionState.Open OrElse strConn2.State <> ConnectionState.Open Then
                Assert.Empty(Janelas.Executar(Sub()
                                                  BancoDeDados.AtualizarMySettings(ConfigTeste())
                                                  BancoDeDados.NovaConexao(ConfigTeste(), 1)
                                                  BancoDeDados.NovaConexao(ConfigTeste(), 2)
                                              End Sub))
            End If
            Return
        End If
        Dim mensagens = Janelas.Executar(
            Sub()
                Dim config = ConfigTeste()
                BancoDeDados.AtualizarMySettings(config)
                BancoDeDados.NovaConexao(config, 1)
                BancoDeDados.NovaConexao(BancoDeDados.DadosConfigIni.ObtemConexaoBancoMySettings(), 2)
                BancoDeDados.CriarTabelasParaNFSe(config.Banco)
                BancoDeDados.CriarColunasDB()
            End Sub)
        Assert.Empty(mensagens)
        _preparado = True
    End Sub

    ''' <summary>Runs SQL on the program's connection with the values as @p0, @p1, ...</summary>
    Public Function Executar(sql As String, ParamArray valores() As Object) As Object
        Using cmd As New SqlCommand(sql, strConn1)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(valores(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

End Module
