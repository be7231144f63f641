Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' MGA: ABRASF 2.03, synchronous batch; the lot query uses the protocol of the current lot.
    ''' </summary>
    Public Class Mga
        Inherits AbrasfV203Sincrono

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, codEmpresa As Integer) As String
            ' Any protocol the caller knows is ignored: the query always uses vPROTOCOLO. It
            ' therefore needs the protocol of the lot just sent still in that global.
            Return AbrasfV203Sincrono.ConsultarLoteRps(codEmpresa, vPROTOCOLO, numeroLote)
        End Function

        Public Shared Shadows Function ConsultarNfsePorRps(codEmpresa As Integer, numeroLote As String, numeroRps As String, serie As String) As String
            ' Callers pass the lot before the RPS and series; the base takes RPS, series, lot.
            Return AbrasfV203Sincrono.ConsultarNfsePorRps(codEmpresa, numeroRps, serie, numeroLote)
        End Function

        Public Shared Shadows Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, codigoVerificacao As String, codigoCancelamento As String) As String
            ' The verification code is accepted but not sent. Only the number and the cancellation
            ' code reach the base call.
            Return AbrasfV203Sincrono.CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento)
        End Function

        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, numeroRps As String, numeroNfse As String) As DataTable
            ' An empty string fills the base's fourth argument, between the RPS and NFS-e numbers.
            Return AbrasfV203Sincrono.ProcessarRespostas(servico, arquivoResposta, numeroRps, "", numeroNfse)
        End Function
    End Class
End Namespace
