Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Prefeitura Rápida: ABRASF 2.03, synchronous batch, no client certificate. The transmit call
    ''' gets the file alone, so the service is read from the request's root element.
    ''' </summary>
    Public Class PrefeituraRapida
        Inherits ProvedorAbrasf(Of AbrasfV203Sincrono)

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codigoCancelamento As String) As String
            Return Ws().Cancelar(numeroNfse, codigoCancelamento)
        End Function

        Public Shared Function TransmitirServico(path As String) As Boolean
            Dim doc As New Xml.XmlDocument
            doc.Load(path)
            Return Ws().Transmitir(If(doc.DocumentElement.LocalName = "CancelarNfseEnvio", Enumeradores.Servicos.CancelarNfse, Ws().ServicoEnvio), path, Nothing)
        End Function

        Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, numeroRps As String, numeroNfse As String) As DataTable
            Return Ws().Processar(servico, arquivoResposta, numeroRps, "", numeroNfse)
        End Function
    End Class
End Namespace
