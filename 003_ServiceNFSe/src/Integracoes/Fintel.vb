Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Fintel: ABRASF 2.02, synchronous lot, substitution.</summary>
    Public Class Fintel
        Inherits AbrasfWs(Of Fintel)

        Public Sub New()
            EnvioSincrono = True
        End Sub

        Public Shared Shadows Function ConsultarLoteRps(protocolo As String) As String
            Return AbrasfWs(Of Fintel).ConsultarLoteRps(vCODEMPRESA, protocolo, vNUMEROLOTE)
        End Function
    End Class
End Namespace
