Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Vila Velha: ABRASF 2.03, asynchronous batch.</summary>
    Public Class VilaVelhaWs
        Inherits AbrasfWs(Of VilaVelhaWs)

        Public Sub New()
            Versao = "2.03"
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return AbrasfWs(Of VilaVelhaWs).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
