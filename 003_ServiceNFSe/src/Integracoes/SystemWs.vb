Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>System: ABRASF 2.02, synchronous batch and substitution.</summary>
    Public Class SystemWs
        Inherits ProvedorAbrasf(Of AbrasfV202Sincrono)

        Public Shared Shadows Function ConsultarNfse(codEmpresa As Integer, numeroNfse As String) As String
            Return Ws().ConsultarNfse(numeroNfse)
        End Function

        Public Shared Function SubstituirNfse(notas As List(Of NotaDados), rpsSubstituido As String, nfseSubstituida As String, numeroRps As String) As String
            Return Ws().Substituir(notas, rpsSubstituido, nfseSubstituida, "1")
        End Function
    End Class
End Namespace
