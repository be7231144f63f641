Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>SpeedGov: ABRASF 1.00, asynchronous batch with situation query.</summary>
    Public Class SpeedGov
        Inherits AbrasfV100

        Public Shared Shadows Function ConsultarNfse(codEmpresa As Integer, dataInicial As String, dataFinal As String, cpfCnpjPrestador As String, numeroLote As String, serie As String, numeroNfse As String) As String
            ' Only company, dates, provider document and NFS-e number reach the 1.00 query. The
            ' lot number and series are taken and not passed on.
            Return AbrasfV100.ConsultarNfse(codEmpresa, dataInicial, dataFinal, cpfCnpjPrestador, numeroNfse)
        End Function
    End Class
End Namespace
