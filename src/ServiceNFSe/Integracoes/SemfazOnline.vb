Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>Semfaz Online: ABRASF 2.00, synchronous batch.</summary>
    Public Class SemfazOnline
        Inherits AbrasfV200Sincrono

        ''' <summary>
        ''' Callers pass lot then protocol; the base takes protocol then lot, so the arguments are
        ''' swapped here.
        ''' </summary>
        Public Shared Shadows Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return AbrasfV200Sincrono.ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function
    End Class
End Namespace
