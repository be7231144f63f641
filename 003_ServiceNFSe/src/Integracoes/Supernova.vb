Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Supernova: ABRASF 2.02, asynchronous batch and substitution; the NFS-e is named with the
    ''' municipality of the service.
    ''' </summary>
    Public Class Supernova
        Inherits ProvedorAbrasf(Of AbrasfV202)

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return Ws().ConsultarLote(protocolo)
        End Function

        Public Shared Overloads Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String, codigoIbge As String) As String
            Return Ws().Cancelar(numeroNfse, codigoCancelamento, codigoIbge)
        End Function

        Public Shared Function SubstituirNfse(notas As List(Of NotaDados), rpsSubstituido As String, nfseSubstituida As String, numeroRps As String, codigoCancelamento As String, codigoIbge As String) As String
            Return Ws().Substituir(notas, rpsSubstituido, nfseSubstituida, codigoCancelamento, codigoIbge)
        End Function
    End Class
End Namespace
