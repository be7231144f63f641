Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Rio de Janeiro (Nota Carioca): ABRASF 1.00 under the city's SOAP namespace, asynchronous
    ''' batch.
    ''' </summary>
    Public Class RioDeJaneiro
        Inherits ProvedorAbrasf(Of PerfilRioDeJaneiro)
    End Class

    ''' <summary>The profile of RioDeJaneiro.</summary>
    Public Class PerfilRioDeJaneiro
        Inherits AbrasfWs

        Public Sub New()
            MyBase.New("1.00", False, "http://notacarioca.rio.gov.br/", "http://notacarioca.rio.gov.br/{0}")
        End Sub
    End Class
End Namespace
