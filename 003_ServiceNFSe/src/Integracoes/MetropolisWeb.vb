Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Metropolis Web: ABRASF 1.00 (situation query).</summary>
    Public Class MetropolisWeb
        Inherits AbrasfWs(Of MetropolisWeb)

        Public Sub New()
            Versao = "1.00"
        End Sub
    End Class
End Namespace
