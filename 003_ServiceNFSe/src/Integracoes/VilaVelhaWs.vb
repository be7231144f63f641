Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Vila Velha: ABRASF 2.03, asynchronous batch.</summary>
    Public Class VilaVelhaWs
        Inherits ProvedorAbrasf(Of AbrasfV203)

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return Ws().ConsultarLote(protocolo)
        End Function
    End Class
End Namespace
