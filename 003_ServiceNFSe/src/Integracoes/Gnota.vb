Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>GNota: ABRASF 1.00 (situation and period queries).</summary>
    Public Class Gnota
        Inherits AbrasfWs(Of Gnota)

        Public Sub New()
            Versao = "1.00"
        End Sub
    End Class
End Namespace
