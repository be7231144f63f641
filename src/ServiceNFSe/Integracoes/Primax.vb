Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Primax: ABRASF 2.04, synchronous batch, no client certificate. The cancellation is asked for
    ''' by RPS, with a free-text reason; the NFS-e number comes from the RPS row.
    ''' </summary>
    Public Class Primax
        Inherits AbrasfV204Sincrono

        Public Shared Shadows Function CancelarNfse(numeroRps As String, codEmpresa As Integer, motivoCancelamento As String) As String
            Dim numeroNfse As String
            Using comm As New SqlClient.SqlCommand("SELECT TOP 1 NumeroNFSe FROM RPS WHERE NumeroRPS=@NumeroRps AND CodEmpresa=@CodEmpresa ORDER BY DataEmissaoNFSe DESC", strConn1)
                comm.Parameters.AddWithValue("@NumeroRps", numeroRps)
                comm.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                numeroNfse = Convert.ToString(comm.ExecuteScalar())
            End Using
            Return CancelamentoAbrasf.Ajustar(AbrasfV204Sincrono.CancelarNfse(codEmpresa, numeroNfse, "1"), "", motivoCancelamento)
        End Function
    End Class
End Namespace
