Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Sinsoft: ABRASF 2.03 queries and cancellation, no client certificate.</summary>
    Public Class Sinsoft
        Inherits AbrasfWs(Of Sinsoft)

        Public Sub New()
            Versao = "2.03"
            EnvioSincrono = True
        End Sub
    End Class
End Namespace
