Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>4R Sistemas: ABRASF 2.00, synchronous batch.</summary>
    Public Class QuatroR
        Inherits AbrasfV200Sincrono

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer, codigoCancelamento As String) As String
            Return AbrasfV200Sincrono.CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento)
        End Function
    End Class
End Namespace
