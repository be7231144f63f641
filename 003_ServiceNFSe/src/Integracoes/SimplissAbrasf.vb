Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>SimplISS in its ABRASF layout: 2.03, asynchronous batch.</summary>
    Public Class SimplissAbrasf
        Inherits AbrasfWs(Of SimplissAbrasf)

        Public Sub New()
            Versao = "2.03"
        End Sub
    End Class
End Namespace
