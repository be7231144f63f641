Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>ISS Web's web service: ABRASF 2.02, synchronous lot.</summary>
    Public Class IssWebWs
        Inherits AbrasfWs(Of IssWebWs)

        Public Sub New()
            EnvioSincrono = True
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return AbrasfWs(Of IssWebWs).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
