Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Supernova: ABRASF 2.02, asynchronous batch and substitution; the NFS-e is named with the
    ''' municipality of the service.
    ''' </summary>
    Public Class Supernova
        Inherits AbrasfWs(Of Supernova)

        Public Sub New()
            ' The base reads Versao as the layout version of every request this provider writes.
            Versao = "2.02"
        End Sub

        Public Shared Shadows Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String, codigoIbge As String) As String
            ' The base's cancellation request goes through CancelamentoAbrasf.Ajustar with the
            ' IBGE code and an empty reason.
            Return CancelamentoAbrasf.Ajustar(AbrasfWs(Of Supernova).CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento), codigoIbge, "")
        End Function

        Public Shared Shadows Function SubstituirNfse(listaNotas As List(Of NotaDados), rpsSubstituido As String, numeroNfse As String, rpsSubstituto As String, codigoCancelamento As String, codigoIbge As String) As String
            ' The base takes the NFS-e number and cancellation code before the replaced and
            ' replacing RPS. Series and company come from vSERIE and vCODEMPRESA, not from
            ' arguments.
            Return CancelamentoAbrasf.Ajustar(AbrasfWs(Of Supernova).SubstituirNfse(listaNotas, numeroNfse, codigoCancelamento, rpsSubstituido, rpsSubstituto, vSERIE, vCODEMPRESA), codigoIbge, "")
        End Function
    End Class
End Namespace
