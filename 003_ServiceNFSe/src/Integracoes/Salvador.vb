Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Salvador: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Salvador
        Inherits ProvedorAbrasf(Of AbrasfV100)

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return Ws().ConsultarSituacao(protocolo)
        End Function
    End Class
End Namespace
