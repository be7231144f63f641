Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Thema: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Thema
        Inherits AbrasfWs(Of Thema)

        Public Sub New()
            Versao = "1.00"
        End Sub

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String) As String
            Return AbrasfWs(Of Thema).ConsultarSituacaoLoteRps(codEmpresa, numeroLote, protocolo)
        End Function

        ''' <summary>No reason is asked for: code 1 (error in the issue) is sent.</summary>
        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer) As String
            Return AbrasfWs(Of Thema).CancelarNfse(codEmpresa, numeroNfse, "1")
        End Function
    End Class
End Namespace
