Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>SIL Tecnologia, ABRASF 2.04 layout: synchronous batch and substitution.</summary>
    Public Class SilTecnologiaV204
        Inherits AbrasfWs(Of SilTecnologiaV204)

        Public Sub New()
            Versao = "2.04"
            EnvioSincrono = True
        End Sub
    End Class
End Namespace
