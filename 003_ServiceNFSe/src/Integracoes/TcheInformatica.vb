Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Tchê Informática: ABRASF 2.04, synchronous batch.</summary>
    Public Class TcheInformatica
        Inherits AbrasfWs(Of TcheInformatica)

        Public Sub New()
            Versao = "2.04"
            EnvioSincrono = True
        End Sub
    End Class
End Namespace
