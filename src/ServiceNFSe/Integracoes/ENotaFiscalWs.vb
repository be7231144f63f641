Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>E-Nota Fiscal (web service): ABRASF 2.03, synchronous send of one RPS.</summary>
    Public Class ENotaFiscalWs
        Inherits AbrasfV203Sincrono

        ''' <summary>
        ''' The RPS's NFS-e: with a period, the NFS-e issued in it (the reply is read for the RPS);
        ''' without one, the query by RPS.
        ''' </summary>
        Public Shared Shadows Function ConsultarNfsePorRps(codEmpresa As Integer, numeroRps As String, dataInicial As String, dataFinal As String) As String
            If IsDate(dataInicial) AndAlso IsDate(dataFinal) Then
                Return ConsultarNfse(codEmpresa, dataInicial, dataFinal, dadosEmpresa.CNPJ, String.Empty)
            End If
            Return AbrasfV203Sincrono.ConsultarNfsePorRps(codEmpresa, numeroRps, vSERIE)
        End Function
    End Class
End Namespace
