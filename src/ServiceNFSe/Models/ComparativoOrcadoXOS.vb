' Builds a per-product comparison between the products of a quote sheet and those of a work-order
' sheet, giving quantities, charged unit values, totals on each side and a reason text.
' ObtemComparativoOrcadoXOS runs one aggregate query with both sheet numbers, maps every result
' row onto a ComparativoOrcadoXOS and returns the list. On error it shows a message box and
' returns the rows read so far.
Namespace Models
Public Class ComparativoOrcadoXOS
    Public Property CodProduto As Integer
    Public Property NomeProduto As String
    Public Property QuantidadeOrcamento As Integer
    Public Property ValorUnitarioOrcamento As Decimal
    Public Property ValorTotalOrcamento As Decimal
    Public Property QuantidadeOS As Integer
    Public Property ValorUnitarioOS As Decimal
    Public Property ValorTotalOS As Decimal
    Public Property Motivo As String
    ''' <summary>
    ''' The query has no ORDER BY, so the order of the returned items is whatever the server
    ''' produces. A sheet number with no products contributes nothing, and if neither sheet has any,
    ''' the list is empty.
    ''' </summary>
    Public Shared Function ObtemComparativoOrcadoXOS(planilhaOS As Integer, planilhaOrcamento As Integer) As List(Of ComparativoOrcadoXOS)
        Dim retorno As New List(Of ComparativoOrcadoXOS)

        Try
            ' Take one product on the quote with 4 charged units at Líquido 10 and 2 uncharged
            ' units. This gives QuantidadeOrçamento 6, ValorTotalOrçamento 40,
            ' ValorUnitárioOrçamento 40 / 4 = 10 and Motivo 'Locado', since MAX picks 'Locado' as
            ' soon as any row is uncharged. NullIf turns a charged quantity of 0 into null, so a
            ' product with nothing charged gets unit value 0 rather than a division-by-zero error.
            Using cmd As New SqlClient.SqlCommand("", Util.Funcoes.strConn1)
                ' The quote and the work order are each summed per product first and then joined
                ' with a full join on CodProduto, so products found in only one of them are listed
                ' too, one row per product. Quote values count only when CobraLocado = 1 or
                ' Modalidade is 'V', and work-order values only when CobraCliente = 1; otherwise
                ' they add 0, and on the quote side Motivo becomes 'Locado'. Unit values are the
                ' charged total divided by the charged quantity.
                cmd.CommandText = "SELECT P.CodProduto,
                                              P.Descriçao As NomeProduto,
                                              IsNull(OPA.Quantidade,0) As QuantidadeOrçamento,
                                              IsNull(OPA.ValorTotal / NullIf(OPA.QuantidadeCobrada,0),0) As ValorUnitárioOrçamento,
                                              IsNull(OPA.ValorTotal,0) As ValorTotalOrçamento,
                                              IsNull(OSA.Quantidade,0) As QuantidadeOS,
                                              IsNull(OSA.ValorTotal / NullIf(OSA.QuantidadeCobrada,0),0) As ValorUnitárioOS,
                                              IsNull(OSA.ValorTotal,0) As ValorTotalOS,
                                              ISNULL(OPA.Motivo, OSA.Motivo) As Motivo
                                       FROM
                                              (SELECT OP.CodProduto,
                                                      SUM(IsNull(OP.Quantidade,0)) As Quantidade,
                                                      SUM(Case When OP.CobraLocado = 1 Or O.Modalidade = 'V' Then IsNull(OP.Quantidade,0) Else 0 End) As QuantidadeCobrada,
                                                      SUM(Case When OP.CobraLocado = 1 Or O.Modalidade = 'V' Then (IsNull(OP.Quantidade,0) * IsNull(OP.Líquido,0)) Else 0 End) As ValorTotal,
                                                      MAX(Case When OP.CobraLocado = 1 Or O.Modalidade = 'V' Then Null Else 'Locado' End) As Motivo
                                                 FROM OrçamentosProdutos As OP
                                                      JOIN Orçamentos As O On (O.Planílha = OP.Planílha)
                                                WHERE OP.Planílha = @PlanilhaOrcamento
                                                GROUP BY OP.CodProduto) As OPA
                                              FULL JOIN
                                              (SELECT OSP.CodProduto,
                                                      SUM(IsNull(OSP.Quantidade,0)) As Quantidade,
                                                      SUM(Case When OSP.CobraCliente = 1 Then IsNull(OSP.Quantidade,0) Else 0 End) As QuantidadeCobrada,
                                                      SUM(Case When OSP.CobraCliente = 1 Then (IsNull(OSP.Quantidade,0) * IsNull(OSP.Liquido,0)) Else 0 End) As ValorTotal,
                                                      MAX(OSP.Motivo) As Motivo
                                                 FROM OSProdutos As OSP
                                                WHERE OSP.Planílha = @PlanilhaOS
                                                GROUP BY OSP.CodProduto) As OSA
                                              On (OSA.CodProduto = OPA.CodProduto)
                                              LEFT JOIN Produtos As P On (P.CodProduto = IsNull(OSA.CodProduto,OPA.CodProduto))"

                ' Parameters are bound by name, so adding @PlanilhaOrcamento before @PlanilhaOS,
                ' the reverse of the method's argument order, has no effect on the result.
                cmd.Parameters.AddWithValue("@PlanilhaOrcamento", planilhaOrcamento)
                cmd.Parameters.AddWithValue("@PlanilhaOS", planilhaOS)

                Dim rs As SqlClient.SqlDataReader = cmd.ExecuteReader
                Try
                    If rs.HasRows Then
                        While rs.Read
                            Dim item As New ComparativoOrcadoXOS
                            With item
                                ' CodProduto and NomeProduto come from Produtos through the LEFT
                                ' JOIN. A product code missing from Produtos therefore arrives
                                ' here as null in both columns, and NomeProduto then becomes an
                                ' empty string through ToString.
                                .CodProduto = Util.Funcoes.NZ(rs("CodProduto"), 0)
                                .NomeProduto = rs("NomeProduto").ToString()
                                .QuantidadeOrcamento = Util.Funcoes.NZ(rs("QuantidadeOrçamento"), 0)
                                .ValorUnitarioOrcamento = Util.Funcoes.NZ(rs("ValorUnitárioOrçamento"), 0)
                                .ValorTotalOrcamento = Util.Funcoes.NZ(rs("ValorTotalOrçamento"), 0)
                                .QuantidadeOS = Util.Funcoes.NZ(rs("QuantidadeOS"), 0)
                                .ValorUnitarioOS = Util.Funcoes.NZ(rs("ValorUnitárioOS"), 0)
                                .ValorTotalOS = Util.Funcoes.NZ(rs("ValorTotalOS"), 0)
                                ' Motivo prefers the quote's value and falls back to the work
                                ' order's MAX(Motivo). A product marked 'Locado' in the quote and
                                ' also given a reason in the work order therefore shows only
                                ' 'Locado'.
                                .Motivo = rs("Motivo").ToString()
                            End With
                            retorno.Add(item)
                        End While
                    End If
                Catch ex As Exception
                    Throw ex
                Finally
                    If Not rs.IsClosed Then
                        rs.Close()
                    End If
                End Try

            End Using
        Catch ex As Exception
            ' Errors are not rethrown to the caller. They are shown in a message box, and the
            ' method still returns the items added before the failure.
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ObtemComparativoOrcadoXOS"), vbInformation, "Atenção")
        End Try

        Return retorno
    End Function
End Class
End Namespace
