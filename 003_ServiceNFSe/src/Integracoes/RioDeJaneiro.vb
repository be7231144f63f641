Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Rio de Janeiro (Nota Carioca): ABRASF 1.00 under the city's SOAP namespace, asynchronous batch.</summary>
    Public Class RioDeJaneiro
        Inherits ProvedorAbrasf(Of RioDeJaneiro)
        Implements IPerfilAbrasf

        Public Function Perfil() As AbrasfWs Implements IPerfilAbrasf.Perfil
            Return New AbrasfWs("1.00", False, "http://notacarioca.rio.gov.br/", "http://notacarioca.rio.gov.br/{0}")
        End Function

        ''' <summary>No reason is asked for: code 1 (error in the issue) is sent.</summary>
        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer) As String
            Return Ws().Cancelar(numeroNfse, "1")
        End Function
    End Class
End Namespace
