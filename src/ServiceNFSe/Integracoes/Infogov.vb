Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Infogov: ABRASF 2.02.</summary>
    Public Class Infogov
        Inherits AbrasfWs(Of Infogov)

        Public Shared Shadows Function CancelarNfse(codigoCancelamento As String, numeroNfse As String) As String
            ' Takes the cancellation code first and the number second, and always uses the global
            ' vCODEMPRESA as the company for the base call.
            Return AbrasfWs(Of Infogov).CancelarNfse(vCODEMPRESA, numeroNfse, codigoCancelamento)
        End Function
    End Class
End Namespace
