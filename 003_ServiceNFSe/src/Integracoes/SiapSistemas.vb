Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Siap Sistemas: ABRASF 2.03, synchronous batch.</summary>
    Public Class SiapSistemas
        Inherits ProvedorAbrasf(Of AbrasfV203Sincrono)

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return Ws().ConsultarLote(protocolo)
        End Function
    End Class
End Namespace
