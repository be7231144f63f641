Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Semut web service: ABRASF 1.00, asynchronous batch with situation query; the batch is the
    ''' one the file-only Semut writes.
    ''' </summary>
    Public Class SemutWs
        Inherits AbrasfV100

        Public Shared Shadows Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Return Semut.GerarXml(listaNotas)
        End Function

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String) As String
            Return AbrasfV100.ConsultarSituacaoLoteRps(codEmpresa, numeroLote, protocolo)
        End Function

        Public Shared Shadows Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String, codigoIbge As String) As String
            Return CancelamentoAbrasf.Ajustar(AbrasfV100.CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento), codigoIbge, "")
        End Function
    End Class
End Namespace
