Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Vila Velha: ABRASF 2.03, synchronous batch (GerarLoteRPS reads its reply as one).</summary>
    Public Class VilaVelhaWs
        Inherits AbrasfV203Sincrono

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return AbrasfV203Sincrono.ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
