' Loads a client's tracked vehicles for one billing month from SQL Server and returns one
' DadosVeiculo per vehicle, ordered by plate. Each row carries that vehicle's billed values and a
' pro-rata flag. The client-wide totals and counts are written only onto the first element of the
' list. Callers must read the aggregates from item 0 and the per-vehicle data from every item.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Public Class DadosVeiculo
    Public Property Placa As String
    Public Property Chassis As String
    Public Property Observacoes As String
    Public Property DataInclusao As DateTime
    Public Property DataExclusao As DateTime
    Public Property ValorVeiculo As Decimal
    Public Property ValorFaturado As Decimal
    Public Property ValorFaturadoTotal As Decimal
    Public Property ValorTotalProRata As Decimal
    Public Property DiasUtilizados As Integer
    Public Property PossuiProRata As Boolean
    Public Property SistemaRastreamento As String
    Public Property QuantidadeVeiculosFaturados As Integer
    Public Property QuantidadeVeiculosProRataFaturados As Integer

    ''' <summary>
    ''' The query keeps active vehicles, plus inactive ones whose exclusion date falls inside the
    ''' period, and in both cases only vehicles included before periodoFinal. Billing is matched on
    ''' the month equal to periodoInicial. The left joins give vehicles without a billing detail
    ''' null values, which become zeros below.
    ''' </summary>
    Public Shared Function ListarDadosVeiculo(codCliente As Integer, periodoTotalDias As Integer, periodoFinal As Date, periodoInicial As Date) As List(Of DadosVeiculo)
        Dim Result As New List(Of DadosVeiculo)
        Using cmd As New SqlCommand("SELECT GRV.Inclusão,
                                           GRV.Exclusão,
                                           GRV.Placa,
                                           GRV.Chassis,
                                           GRV.Observações,
                                           GRFP.DiasFaturados,
                                           GRFP.ValorVeículo,
                                           GRFP.ValorFaturado,
                                           DE.Descreve AS SistemaRastreamento
                                    FROM GRVeículos AS GRV
                                         INNER JOIN GRFaturamento GRF ON GRF.Cliente = GRV.Cliente AND GRF.Mês = @PeriodoInicial
                                         LEFT JOIN GRFaturamentoParticulares GRFP ON GRFP.Planílha = GRF.Planílha AND GRFP.CodVeículo = GRV.CodInterno
                                         LEFT JOIN DadosEntidades AS DE ON DE.CodInterno = GRV.SistemaRastreamento AND DE.CodEntidade = 138
                                    WHERE GRV.Cliente=@CodCliente
	                                     AND (GRV.Ativo = 1 OR (GRV.Ativo = 0 AND GRV.Exclusão BETWEEN @PeriodoInicial AND @PeriodoFinal))
	                                     AND GRV.Inclusão < @PeriodoFinal
                                    ORDER BY GRV.Placa ASC", Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@CodCliente", codCliente)
            cmd.Parameters.AddWithValue("@PeriodoFinal", periodoFinal)
            cmd.Parameters.AddWithValue("@PeriodoInicial", periodoInicial)
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            Try
                If dr.HasRows Then
                    ' These accumulators start as Nothing, so the first addition yields the first
                    ' row's value.
                    Dim sumFaturadoTotal = Nothing
                    Dim sumFaturadoProRata = Nothing
                    Dim countVeiculosPossuiProRata = 0
                    Dim countVeiculosFaturados = 0
                    While dr.Read()
                        Dim dados As New DadosVeiculo
                        dados.Placa = dr("Placa").ToString()
                        dados.Chassis = dr("Chassis").ToString()
                        dados.Observacoes = dr("Observações").ToString()
                        dados.DataInclusao = dr("Inclusão")
                        ' A vehicle with no exclusion date gets DateTime.MinValue, so callers can
                        ' test for that value instead of null.
                        dados.DataExclusao = Funcoes.NZ(dr("Exclusão"), DateTime.MinValue)
                        dados.ValorVeiculo = Funcoes.NZ(dr("ValorVeículo"), 0)
                        dados.ValorFaturado = Funcoes.NZ(dr("ValorFaturado"), 0)
                        dados.DiasUtilizados = Funcoes.NZ(dr("DiasFaturados"), 0)
                        ' The flag compares billed days with the length of the month of
                        ' periodoInicial. In a 30-day month, 30 days counts as a full month, while
                        ' 12 days counts as pro-rata. A vehicle with no billing detail also counts
                        ' as pro-rata, because its days are 0.
                        dados.PossuiProRata = Not dados.DiasUtilizados.Equals(DateTime.DaysInMonth(periodoInicial.Year, periodoInicial.Month))
                        If dados.PossuiProRata Then
                            countVeiculosPossuiProRata += 1
                        Else
                            countVeiculosFaturados += 1
                        End If
                        dados.SistemaRastreamento = dr("SistemaRastreamento").ToString()
                        ' The grand total sums every row, and the pro-rata total sums only flagged
                        ' rows. For example, a full vehicle at 100 and a pro-rata vehicle at 40
                        ' give totals of 140 and 40.
                        sumFaturadoTotal += CDec(Funcoes.NZ(dr("ValorFaturado"), 0))
                        sumFaturadoProRata += If(dados.PossuiProRata, CDec(Funcoes.NZ(dr("ValorFaturado"), 0)), 0D)

                        Result.Add(dados)
                    End While

                    ' The aggregates live only on the first element, which always exists here
                    ' because HasRows was true.
                    Result.Item(0).ValorFaturadoTotal = sumFaturadoTotal
                    Result.Item(0).ValorTotalProRata = sumFaturadoProRata
                    Result.Item(0).QuantidadeVeiculosFaturados = countVeiculosFaturados
                    Result.Item(0).QuantidadeVeiculosProRataFaturados = countVeiculosPossuiProRata
                End If
                ' The reader is closed on both the success and the error path, and the exception
                ' is then passed on to the caller.
                dr.Close()
            Catch ex As Exception
                dr.Close()
                Throw ex
            End Try
        End Using
        ' The list is empty when the query returns no rows.
        Return Result
    End Function

End Class
