Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>SpeedGov: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class SpeedGov
        Inherits ProvedorAbrasf(Of AbrasfV100)

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return Ws().ConsultarLote(protocolo)
        End Function

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return Ws().ConsultarSituacao(protocolo)
        End Function

        Public Shared Shadows Function ConsultarNfse(codEmpresa As Integer, dataInicial As String, dataFinal As String, cnpjPrestador As String, numeroLote As String, serie As String, numeroNfse As String) As String
            Return Ws().ConsultarNfse(numeroNfse, dataInicial, dataFinal)
        End Function
    End Class
End Namespace
