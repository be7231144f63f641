Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' São José dos Pinhais: ABRASF 1.00, asynchronous batch; a substitution is a batch whose RPS
    ''' names the one it replaces.
    ''' </summary>
    Public Class SaoJoseDosPinhais
        Inherits ProvedorAbrasf(Of AbrasfV100)

        Public Shared Shadows Function GerarXml(notas As List(Of NotaDados), Optional rpsSubstituido As String = "", Optional numeroRps As String = "") As String
            Return Ws().GerarLote(notas, rpsSubstituido, numeroRps)
        End Function

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String, Optional exibirMensagem As Boolean = True) As String
            Return Ws().ConsultarSituacao(protocolo)
        End Function
    End Class
End Namespace
