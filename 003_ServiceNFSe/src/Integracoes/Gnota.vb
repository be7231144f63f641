Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>GNota: ABRASF 1.00 (situation and period queries).</summary>
    Public Class Gnota
        Inherits AbrasfWs(Of Gnota)

        Public Sub New()
            Versao = "1.00"
        End Sub

        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer, codigoCancelamento As String) As String
            Return AbrasfWs(Of Gnota).CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento)
        End Function
    End Class
End Namespace
