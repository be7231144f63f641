Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Siap Sistemas: ABRASF 2.03, synchronous batch.</summary>
    Public Class SiapSistemas
        Inherits AbrasfV203Sincrono

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return AbrasfV203Sincrono.ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
