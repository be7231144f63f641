Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>EL NFS-e: ABRASF 2.04, synchronous lot.</summary>
    Public Class ElNfse
        Inherits AbrasfWs(Of ElNfse)

        Public Sub New()
            Versao = "2.04"
            EnvioSincrono = True
        End Sub
    End Class
End Namespace
