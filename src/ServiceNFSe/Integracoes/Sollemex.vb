Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>The lot and RPS updates WebGoverno reaches through this name: those of Funcoes.</summary>
    Public Class Sollemex
        Public Shared Sub UPDATE_EnviosLoteRps(numeroLote As String, dataEnvio As Date, protocolo As String, situacao As String, mensagem As String, consulta As Boolean)
            Funcoes.UPDATE_EnviosLoteRps(numeroLote, dataEnvio, protocolo, situacao, mensagem, consulta)
        End Sub

        Public Shared Sub UPDATE_RPS(dtRps As DataTable)
            Funcoes.UPDATE_RPS(dtRps)
        End Sub
    End Class
End Namespace
