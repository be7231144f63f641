Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Modernização Pública: ABRASF 2.02, synchronous batch.</summary>
    Public Class ModernizacaoPublica
        Inherits ProvedorAbrasf(Of AbrasfV202Sincrono)

        Public Shared Function CancelarNfseEnvio(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String) As String
            Return Ws().Cancelar(numeroNfse, codigoCancelamento)
        End Function
    End Class
End Namespace
