Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Semfaz Online: ABRASF 2.00, synchronous batch.</summary>
    Public Class SemfazOnline
        Inherits AbrasfWs(Of SemfazOnline)

        Public Sub New()
            Versao = "2.00"
            EnvioSincrono = True
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return AbrasfWs(Of SemfazOnline).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
