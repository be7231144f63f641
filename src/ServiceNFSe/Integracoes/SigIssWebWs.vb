Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' SigISS web service: cancellation (with a free-text reason) and query by RPS in ABRASF 2.03,
    ''' no client certificate.
    ''' </summary>
    Public Class SigIssWebWs
        Inherits AbrasfV203Sincrono

        ''' <summary>tipoDocumento is the kind of document cancelled; only NFE (an NFS-e) is cancelled here.</summary>
        Public Shared Shadows Function CancelarNfse(numeroNfse As String, tipoDocumento As String, motivo As String) As String
            Return CancelamentoAbrasf.Ajustar(AbrasfV203Sincrono.CancelarNfse(vCODEMPRESA, numeroNfse, "1"), "", motivo)
        End Function

        Public Shared Shadows Function ConsultarNfsePorRps(numeroRps As String, serie As String, numeroLote As String) As String
            Return AbrasfV203Sincrono.ConsultarNfsePorRps(vCODEMPRESA, numeroRps, serie, numeroLote)
        End Function

        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, numeroRps As String, numeroNfse As String) As DataTable
            Return AbrasfV203Sincrono.ProcessarRespostas(servico, arquivoResposta, numeroRps, "", numeroNfse)
        End Function
    End Class
End Namespace
