Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Resende: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Resende
        Inherits AbrasfV100

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String) As String
            Return AbrasfV100.ConsultarSituacaoLoteRps(codEmpresa, numeroLote, protocolo)
        End Function

        ''' <summary>No reason is asked for: code 1 (error in the issue) is sent.</summary>
        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer) As String
            Return AbrasfV100.CancelarNfse(codEmpresa, numeroNfse, "1")
        End Function
    End Class
End Namespace
