Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Salvador: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Salvador
        Inherits AbrasfWs(Of Salvador)

        Public Sub New()
            Versao = "1.00"
        End Sub
    End Class
End Namespace
