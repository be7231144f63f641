Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>SimplISS in its ABRASF layout: 2.03, asynchronous batch.</summary>
    Public Class SimplissAbrasf
        Inherits ProvedorAbrasf(Of SimplissAbrasf)
        Implements IPerfilAbrasf

        Public Function Perfil() As AbrasfWs Implements IPerfilAbrasf.Perfil
            Return New AbrasfWs("2.03")
        End Function
    End Class
End Namespace
