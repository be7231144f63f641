Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Lexsom: ABRASF 1.00 (situation and period queries).</summary>
    Public Class Lexsom
        Inherits AbrasfWs(Of Lexsom)

        Public Sub New()
            Versao = "1.00"
        End Sub
    End Class
End Namespace
