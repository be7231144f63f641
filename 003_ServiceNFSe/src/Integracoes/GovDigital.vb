Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Gov Digital: ABRASF 2.00, synchronous lot, NFS-e range query.</summary>
    Public Class GovDigital
        Inherits AbrasfWs(Of GovDigital)

        Public Sub New()
            Versao = "2.00"
            EnvioSincrono = True
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return AbrasfWs(Of GovDigital).ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
