Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Resende: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class Resende
        Inherits AbrasfV100

        Public Shared Shadows Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String) As String
            ' Callers give the protocol first. The base takes the lot number first, so the order
            ' is swapped before the call.
            Return AbrasfV100.ConsultarSituacaoLoteRps(codEmpresa, numeroLote, protocolo)
        End Function
    End Class
End Namespace
