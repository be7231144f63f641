Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Modernização Pública: ABRASF 2.02, synchronous batch.</summary>
    Public Class ModernizacaoPublica
        Inherits AbrasfWs(Of ModernizacaoPublica)

        Public Sub New()
            Versao = "2.02"
            EnvioSincrono = True
        End Sub
    End Class
End Namespace
