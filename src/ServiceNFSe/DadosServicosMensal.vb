''' <summary>
''' Builds the lines of a client's monthly service billing in two passes. The first pass uses the
''' vehicle list passed in, grouped by tracking system; each group is split into a full-month line
''' and a proportional line by comparing DiasUtilizados to the day of periodoFinal. The second pass
''' appends the additional services that the database links to the client's active vehicles included
''' before periodoFinal, for the given company. Each line carries a description, quantity, unit
''' price and total.
''' </summary>
Public Class DadosServicosMensal
    Public Property Descricao As String
    Public Property Quantidade As Integer
    Public Property PrecoUnitario As Decimal
    Public Property PrecoTotal As Decimal

    Public Shared Function ListarDadosServicosMensal(codCliente As Integer, periodoFinal As DateTime, ByRef veiculos As List(Of DadosVeiculo), codEmpresa As Integer) As List(Of DadosServicosMensal)

        Dim dados As New List(Of DadosServicosMensal)
        ' A group whose tracking system is null or blank is described by the placeholder text set
        ' on the next lines.
        Dim grupoServico = veiculos.GroupBy(Function(x) x.SistemaRastreamento)

        For Each grupo In grupoServico
            ' With periodoFinal on 31 January, a vehicle with 31 days is full-month and one with
            ' 12 days is proportional; a vehicle with more days than periodoFinal's day falls into
            ' neither list and adds no line.
            Dim veiculosGrupoIntegral = grupo.Where(Function(x) x.DiasUtilizados = periodoFinal.Day).ToList()
            Dim veiculosGrupoProporcional = grupo.Where(Function(x) x.DiasUtilizados < periodoFinal.Day).ToList()
            Dim descricaoServico = If(String.IsNullOrWhiteSpace(grupo.Key), "{ServicoPadrao}", grupo.Key)

            If veiculosGrupoIntegral.Count > 0 Then
                Dim dadoIntegral As New DadosServicosMensal
                dadoIntegral.Descricao = descricaoServico
                dadoIntegral.Quantidade = veiculosGrupoIntegral.Count
                dadoIntegral.PrecoTotal = veiculosGrupoIntegral.Sum(Function(x) x.ValorFaturado)
                ' The unit price is the group average: three vehicles billed 100, 100 and 130 give
                ' a total of 330 and a unit price of 110. The Count > 0 check above keeps the
                ' divisor from being zero.
                dadoIntegral.PrecoUnitario = dadoIntegral.PrecoTotal / dadoIntegral.Quantidade

                dados.Add(dadoIntegral)
            End If

            If veiculosGrupoProporcional.Count > 0 Then
                Dim dadoProporcional As New DadosServicosMensal
                ' The doubled braces in the interpolated string produce literal braces, so group
                ' "X" becomes "X {Proporcional}".
                dadoProporcional.Descricao = $"{descricaoServico} {{Proporcional}}"
                dadoProporcional.Quantidade = veiculosGrupoProporcional.Count
                dadoProporcional.PrecoTotal = veiculosGrupoProporcional.Sum(Function(x) x.ValorFaturado)
                dadoProporcional.PrecoUnitario = dadoProporcional.PrecoTotal / dadoProporcional.Quantidade

                dados.Add(dadoProporcional)
            End If
        Next

        ' Rows are grouped by service text and price, so one service sold at two prices yields two
        ' lines, each counting its vehicle links.
        Using cmd As New SqlClient.SqlCommand("SELECT ST.Texto AS Descricao,
                                           COUNT(ST.Texto) AS Quantidade,
                                           GRVSA.ValorServiço AS PrecoUnitario
                                      FROM GRVeículos AS GRV 
                                      JOIN GRVeículosServiçosAdicionais AS GRVSA on GRVSA.CodVeículo = GRV.CodInterno
                                      JOIN ServiçosTextos AS ST ON ST.CodServiço = GRVSA.CodServiço
                                     WHERE GRV.Cliente=@CodCliente AND GRV.Ativo = 1 AND GRV.Inclusão < @PeriodoFinal  AND ST.Empresa = @CodEmpresa
                                     GROUP BY ST.Texto, ValorServiço", Util.strConn1)
            cmd.Parameters.AddWithValue("@CodCliente", codCliente)
            cmd.Parameters.AddWithValue("@PeriodoFinal", periodoFinal)
            cmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)


            Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader
            Try
                If dr.HasRows Then
                    While dr.Read
                        Dim dado As New DadosServicosMensal
                        dado.Descricao = dr("Descricao").ToString
                        ' The reader values are converted implicitly, and the total is recomputed
                        ' as unit price times count; for example, 4 at 25.50 gives 102.00.
                        dado.Quantidade = dr("Quantidade")
                        dado.PrecoUnitario = dr("PrecoUnitario")
                        dado.PrecoTotal = dado.PrecoUnitario * dado.Quantidade

                        dados.Add(dado)
                    End While
                End If
                dr.Close()
            Catch ex As Exception
                dr.Close()
                Throw ex
            End Try
        End Using

        Return dados
    End Function
End Class
