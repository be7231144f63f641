Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>4R Sistemas: ABRASF 2.00, synchronous batch.</summary>
    Public Class QuatroR
        Inherits AbrasfWs(Of QuatroR)

        Public Sub New()
            Versao = "2.00"
            EnvioSincrono = True
        End Sub

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer, codigoCancelamento As String) As String
            Return AbrasfWs(Of QuatroR).CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento)
        End Function
    End Class
End Namespace
