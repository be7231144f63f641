Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Infisc's ABRASF service (2.04, synchronous lot); the older Infisc layout is Infisc.</summary>
    Public Class InfiscNew
        Inherits AbrasfWs(Of InfiscNew)

        Public Sub New()
            Versao = "2.04"
            EnvioSincrono = True
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return AbrasfWs(Of InfiscNew).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
