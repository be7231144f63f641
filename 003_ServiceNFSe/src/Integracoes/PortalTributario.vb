Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Portal Tributário: ABRASF 2.04, synchronous batch.</summary>
    Public Class PortalTributario
        Inherits AbrasfWs(Of PortalTributario)

        Public Sub New()
            Versao = "2.04"
            EnvioSincrono = True
        End Sub
    End Class
End Namespace
