Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Integracoes
Partial Public Class ElIssOnline

    ''' <summary>
    ''' NFS-e by period (or by number): the service answers per RPS only, so each RPS of the company
    ''' whose NFS-e is the given number, or was issued in the period, is queried
    ''' (TransmitirServicos ConsultarNfsePorRps) and the replies are joined. Nothing when no RPS fits.
    ''' </summary>
    Public Shared Function ConsultarNfse(pathArquivo As String, numeroNfse As String, dataInicial As String, dataFinal As String, cpfCnpjPrestador As String) As DataTable
        Dim rpsConsulta As New List(Of String())
        Using cmd As New SqlCommand("SELECT NumeroRPS, NumeroLote FROM RPS WHERE CodEmpresa=@Empresa AND RPSProducao=@Producao AND NumeroNFSe IS NOT NULL AND " &
                                    If(Val(numeroNfse) > 0, "NumeroNFSe=@Nfse", "DataEmissaoNFSe>=@DataInicial AND DataEmissaoNFSe<@DataFinal") & " ORDER BY NumeroRPS", Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@Empresa", Funcoes.vCODEMPRESA)
            cmd.Parameters.AddWithValue("@Producao", Funcoes.dadosConfigurador.AmbienteProducao)
            If Val(numeroNfse) > 0 Then
                cmd.Parameters.AddWithValue("@Nfse", Val(numeroNfse))
            Else
                cmd.Parameters.AddWithValue("@DataInicial", CDate(dataInicial).Date)
                cmd.Parameters.AddWithValue("@DataFinal", CDate(dataFinal).Date.AddDays(1))
            End If
            Using leitor As SqlDataReader = cmd.ExecuteReader()
                While leitor.Read()
                    rpsConsulta.Add({leitor("NumeroRPS").ToString, leitor("NumeroLote").ToString})
                End While
            End Using
        End Using

        Dim tabela As DataTable = Nothing
        For Each rps In rpsConsulta
            Funcoes.vNOTAi = rps(0)
            Funcoes.vNUMEROLOTE = rps(1)
            Dim resposta As DataTable = TransmitirServicos(Enumeradores.Servicos.ConsultarNfsePorRps, pathArquivo)
            If resposta Is Nothing Then Continue For
            If tabela Is Nothing Then tabela = resposta Else tabela.Merge(resposta, False, MissingSchemaAction.Add)
        Next
        Return tabela
    End Function

End Class
End Namespace
