Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Obaratec: ABRASF 2.04, synchronous batch.</summary>
    Public Class Obaratec
        Inherits ProvedorAbrasf(Of AbrasfV204Sincrono)

        Public Shared Overloads Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String, serie As String) As String
            Return Ws().Cancelar(numeroNfse, codigoCancelamento)
        End Function

        ''' <summary>The cancellation passes the NFS-e number first and the RPS second.</summary>
        Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, numeroNfse As String, numeroRps As String) As DataTable
            Return Ws().Processar(servico, arquivoResposta, numeroRps, "", numeroNfse)
        End Function
    End Class
End Namespace
