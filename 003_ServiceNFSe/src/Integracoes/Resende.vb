Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>Resende: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Resende
        Inherits ProvedorAbrasf(Of Resende)
        Implements IPerfilAbrasf

        Public Function Perfil() As AbrasfWs Implements IPerfilAbrasf.Perfil
            Return New AbrasfWs("1.00")
        End Function

        ''' <summary>No reason is asked for: code 1 (error in the issue) is sent.</summary>
        Public Shared Shadows Function CancelarNfse(numeroNfse As String, codEmpresa As Integer) As String
            Return Ws().Cancelar(numeroNfse, "1")
        End Function
    End Class
End Namespace
