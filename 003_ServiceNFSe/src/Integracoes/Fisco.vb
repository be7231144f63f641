Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Fisco: ABRASF 2.03.</summary>
    Public Class Fisco
        Inherits AbrasfWs(Of Fisco)

        Public Sub New()
            Versao = "2.03"
        End Sub
    End Class
End Namespace
