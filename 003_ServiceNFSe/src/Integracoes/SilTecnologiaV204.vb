Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>SIL Tecnologia, ABRASF 2.04 layout: synchronous batch and substitution.</summary>
    Public Class SilTecnologiaV204
        Inherits ProvedorAbrasf(Of AbrasfV204Sincrono)

        Public Shared Function SubstituirNfse(notas As List(Of NotaDados), nfseSubstituida As String, codigoCancelamento As String, rpsSubstituido As String, numeroRps As String, serie As String, codEmpresa As Integer) As String
            Return Ws().Substituir(notas, rpsSubstituido, nfseSubstituida, codigoCancelamento)
        End Function
    End Class
End Namespace
