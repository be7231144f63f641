Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Centi: ABRASF 2.02; only the cancellation is used.</summary>
    Public Class Centi
        Inherits AbrasfWs(Of Centi)

        ''' <summary>
        ''' Passes the shared vCODEMPRESA, the note number and the cancellation code to the base
        ''' cancellation. A blank code becomes "1", so omitting it asks for code 1.
        ''' </summary>
        Public Shared Shadows Function CancelarNfse(numeroNfse As String, descricaoCancelamento As String, Optional codigoCancelamento As String = "", Optional cnpjPrestador As String = "", Optional serie As String = "") As String
            Return AbrasfWs(Of Centi).CancelarNfse(vCODEMPRESA, numeroNfse, If(String.IsNullOrWhiteSpace(codigoCancelamento), "1", codigoCancelamento))
        End Function

        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As Security.Cryptography.X509Certificates.X509Certificate2, Optional mes As String = "", Optional serie As String = "") As Boolean
            ' Hands only the service, the signed file's path and the certificate on to the base
            ' transmission.
            Return AbrasfWs(Of Centi).TransmitirServicos(servico, pathArquivoAssinado, certificado)
        End Function
    End Class
End Namespace
