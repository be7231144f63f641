Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Portal Tributário: ABRASF 2.04, synchronous batch.</summary>
    Public Class PortalTributario
        Inherits ProvedorAbrasf(Of PortalTributario)
        Implements IPerfilAbrasf

        Public Function Perfil() As AbrasfWs Implements IPerfilAbrasf.Perfil
            Return New AbrasfWs("2.04", True)
        End Function
    End Class
End Namespace
