''' <summary>
''' Reads the output invoice rows that match a client, company and invoice number, and turns each
''' row into an object holding the issue date, due date and amount. It also adds a one-month billing
''' period derived from the issue date. The period fields are built from the shifted date in order:
''' the day count first, then the start and end from that count, then the text label from start and
''' end.
''' </summary>
Public Class DadosNotaFiscal
    Public Property DataEmissao As DateTime
    Public Property DataVencimento As DateTime
    Public Property Valor As Decimal

    Public Property PeriodoTotalDias As Integer
    Public Property PeriodoMesAnterior As String
    Public Property PeriodoInicial As DateTime
    Public Property PeriodoFinal As DateTime

    ''' <summary>
    ''' Returns an empty list when no row matches, and one entry for each matching row.
    ''' </summary>
    Public Shared Function ListarDadosNotaFiscal(codCliente As Integer, numeroNota As Integer, codEmpresa As Integer) As List(Of DadosNotaFiscal)

        Dim dados As New List(Of DadosNotaFiscal)
        Using cmd As New SqlClient.SqlCommand("SELECT dataemissão, VencimentoNota, ValorNF FROM NotasFiscaisSaída WHERE Cliente=@Codcliente AND Empresa=@CodEmpresa AND NúmeroNota=@NumeroNota", Util.strConn1)
            cmd.Parameters.AddWithValue("@Codcliente", codCliente)
            cmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
            cmd.Parameters.AddWithValue("@NumeroNota", numeroNota)


            Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader
            Try
                If dr.HasRows Then
                    While dr.Read
                        Dim dado As New DadosNotaFiscal
                        Dim dataEmissao As Date = dr("dataemissão")

                        ' This is set before the shift below, so DataEmissao keeps the real issue
                        ' date while the period fields use the shifted one.
                        dado.DataEmissao = dataEmissao

                        ' Issues before the 20th bill the previous month. Issued 15/03/2024 gives
                        ' 01/02/2024 to 29/02/2024, while issued 20/03/2024 gives March.
                        If dataEmissao.Day < 20 Then dataEmissao = dataEmissao.AddMonths(-1)

                        ' Runs after the shift, so the date handed to NZ is the start of the
                        ' billing month, not the issue date.
                        dado.DataVencimento = Util.NZ(dr("VencimentoNota"), dataEmissao)
                        dado.Valor = dr("ValorNF")


                        ' Counts the days in the billing month, so an issue date of 10/03/2024
                        ' gives February 2024 and 29.
                        dado.PeriodoTotalDias = DateTime.DaysInMonth(dataEmissao.Year, dataEmissao.Month)
                        dado.PeriodoInicial = New DateTime(dataEmissao.Year, dataEmissao.Month, 1, 0, 0, 0)

                        ' Ends at 23:59:59 so the whole last day is inside the period.
                        dado.PeriodoFinal = New DateTime(dataEmissao.Year, dataEmissao.Month, dado.PeriodoTotalDias, 23, 59, 59)
                        ' The "/" in the format is the current culture's date separator, so on
                        ' some cultures the text differs from the pattern.
                        dado.PeriodoMesAnterior = $"{dado.PeriodoInicial.ToString("dd/MM/yyyy")} à {dado.PeriodoFinal.ToString("dd/MM/yyyy")}"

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
