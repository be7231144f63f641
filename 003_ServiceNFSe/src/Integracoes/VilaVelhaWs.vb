Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Vila Velha: ABRASF 2.03, asynchronous batch.</summary>
    Public Class VilaVelhaWs
        Inherits ProvedorAbrasf(Of VilaVelhaWs)
        Implements IPerfilAbrasf

        Public Function Perfil() As AbrasfWs Implements IPerfilAbrasf.Perfil
            Return New AbrasfWs("2.03")
        End Function

        Public Shared Shadows Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return Ws().ConsultarLote(protocolo)
        End Function
    End Class
End Namespace
