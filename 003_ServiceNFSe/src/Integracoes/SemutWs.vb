Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Semut web service: ABRASF 1.00, asynchronous batch with situation query. The batch is the
    ''' one the file-only Semut writes.
    ''' </summary>
    Public Class SemutWs
        Inherits ProvedorAbrasf(Of AbrasfV100)

        Public Shared Shadows Function GerarXml(notas As List(Of NotaDados)) As String
            Return Semut.GerarXml(notas)
        End Function

        Public Shared Overloads Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String, codigoIbge As String) As String
            Return Ws().Cancelar(numeroNfse, codigoCancelamento, codigoIbge)
        End Function
    End Class
End Namespace
