Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Sinsoft: ABRASF 2.03 queries and cancellation, no client certificate.</summary>
    Public Class Sinsoft
        Inherits ProvedorAbrasf(Of Sinsoft)
        Implements IPerfilAbrasf

        Public Function Perfil() As AbrasfWs Implements IPerfilAbrasf.Perfil
            Return New AbrasfWs("2.03", True)
        End Function
    End Class
End Namespace
