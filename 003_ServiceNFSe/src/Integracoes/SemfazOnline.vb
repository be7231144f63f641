Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Semfaz Online: ABRASF 2.00, synchronous batch.</summary>
    Public Class SemfazOnline
        Inherits ProvedorAbrasf(Of AbrasfV200Sincrono)

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return Ws().ConsultarLote(protocolo)
        End Function
    End Class
End Namespace
