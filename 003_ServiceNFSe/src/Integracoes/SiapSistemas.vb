Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Siap Sistemas: ABRASF 2.03, synchronous batch.</summary>
    Public Class SiapSistemas
        Inherits AbrasfWs(Of SiapSistemas)

        Public Sub New()
            Versao = "2.03"
            EnvioSincrono = True
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return AbrasfWs(Of SiapSistemas).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
