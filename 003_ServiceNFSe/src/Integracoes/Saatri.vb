Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Saatri: ABRASF 2.01, one GerarNfse per RPS, no client certificate.</summary>
    Public Class Saatri
        Inherits ProvedorAbrasf(Of AbrasfV201)

        Public Shared Shadows Function GerarXml(notas As List(Of NotaDados)) As String
            Return Ws().GerarNfse(notas)
        End Function
    End Class
End Namespace
