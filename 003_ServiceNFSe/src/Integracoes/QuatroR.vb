Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>4R Sistemas: ABRASF 2.00, synchronous batch.</summary>
    Public Class QuatroR
        Inherits ProvedorAbrasf(Of AbrasfV200Sincrono)

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer, codigoCancelamento As String) As String
            Return Ws().Cancelar(numeroNfse, codigoCancelamento)
        End Function
    End Class
End Namespace
