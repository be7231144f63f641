Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Recife: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Recife
        Inherits ProvedorAbrasf(Of Recife)
        Implements IPerfilAbrasf

        Public Function Perfil() As AbrasfWs Implements IPerfilAbrasf.Perfil
            Return New AbrasfWs("1.00")
        End Function
    End Class
End Namespace
