Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Prefeitura Rápida: ABRASF 2.03, synchronous batch, no client certificate. The transmit call
    ''' gets the file alone, so the service is read from the request's root element.
    ''' </summary>
    Public Class PrefeituraRapida
        Inherits AbrasfV203Sincrono

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codigoCancelamento As String) As String
            Return AbrasfV203Sincrono.CancelarNfse(vCODEMPRESA, numeroNfse, codigoCancelamento)
        End Function

        Public Shared Function TransmitirServico(path As String) As Boolean
            Dim xml As New Xml.XmlDocument
            xml.Load(path)
            Return TransmitirServicos(If(xml.DocumentElement.LocalName = "CancelarNfseEnvio", Enumeradores.Servicos.CancelarNfse, Enumeradores.Servicos.EnviarLoteRpsSincrono), path)
        End Function

        Public Shared Shadows Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, numeroRps As String, numeroNfse As String) As DataTable
            Return AbrasfV203Sincrono.ProcessarRespostas(servico, arquivoResposta, numeroRps, "", numeroNfse)
        End Function
    End Class
End Namespace
