Namespace Models
''' <summary>
''' One product line comparing a quote (planilhaOrcamento) with what was used on a work order
''' (planilhaOS).
''' </summary>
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
    ''' On any error a message is shown and the rows read so far are returned, so the list may be
    ''' empty or partial.
    ''' </summary>
    Public Shared Function ObtemComparativoOrcadoXOS(planilhaOS As Integer, planilhaOrcamento As Integer) As List(Of ComparativoOrcadoXOS)
        Dim retorno As New List(Of ComparativoOrcadoXOS)

        Try
            Using cmd As New SqlClient.SqlCommand("", Util.Funcoes.strConn1)
                ' The inner join on CodProduto lists only products found in both the quote and the
                ' work order. Before summing, each quote row pairs with every work-order row of
                ' the same product. With 2 quote rows and 3 work-order rows, each quote quantity
                ' is added 3 times. Quote values count only when CobraLocado = 1 or Modalidade is
                ' 'V', and work-order values only when CobraCliente = 1; otherwise they add 0, and
                ' on the quote side Motivo becomes 'Locado'. Grouping by CobraLocado, Modalidade
                ' and Motivo can give one product several rows.
                cmd.CommandText = "SELECT P.CodProduto,
                                   	          P.Descriçao As NomeProduto,
                                   	          SUM(IsNull(OP.Quantidade,0)) As QuantidadeOrçamento,
                                   	          SUM(Case When OP.CobraLocado = 1 Or O.Modalidade = 'V' Then IsNull(OP.Líquido,0) Else 0 End) As ValorUnitárioOrçamento,
                                   	          SUM(Case When OP.CobraLocado = 1 Or O.Modalidade = 'V' Then (IsNull(OP.Quantidade,0) * IsNull(OP.Líquido,0)) Else 0 End) As ValorTotalOrçamento,
                                   	          SUM(IsNull(OSP.Quantidade,0)) As QuantidadeOS,
                                   	          SUM(Case When OSP.CobraCliente = 1 Then IsNull(OSP.Liquido,0) Else 0 End) As ValorUnitárioOS,
                                   	          SUM(Case When OSP.CobraCliente = 1 Then (IsNull(OSP.Quantidade,0) * IsNull(OSP.Liquido,0)) Else 0 End) As ValorTotalOS,
                                   	          ISNULL((Case When OP.CobraLocado = 1 Or O.Modalidade = 'V' Then Null Else 'Locado' End), OSP.Motivo) As Motivo
                                       FROM
                                       	      OSProdutos As OSP
                                       	      JOIN OrçamentosProdutos As OP On (OP.CodProduto = OSP.CodProduto And OP.Planílha = @PlanilhaOrcamento And OSP.Planílha = @PlanilhaOS)
                                       	      JOIN Orçamentos As O On (O.Planílha = OP.Planílha)
                                       	      LEFT JOIN Produtos As P On (P.CodProduto = IsNull(OSP.CodProduto,OP.CodProduto))
                                       WHERE
                                       	      OP.Planílha = @PlanilhaOrcamento
                                       	      Or OSP.Planílha = @PlanilhaOS
                                       GROUP BY
                                       	      P.CodProduto,
                                       	      P.Descriçao,
                                       	      OP.CobraLocado,
                                       	      O.Modalidade,
                                       	      OSP.Motivo"

                cmd.Parameters.AddWithValue("@PlanilhaOrcamento", planilhaOrcamento)
                cmd.Parameters.AddWithValue("@PlanilhaOS", planilhaOS)

                Dim rs As SqlClient.SqlDataReader = cmd.ExecuteReader
                Try
                    If rs.HasRows Then
                        While rs.Read
                            Dim item As New ComparativoOrcadoXOS
                            With item
                                ' CodProduto reads as 0 when the left join finds no Produtos row.
                                .CodProduto = Util.Funcoes.NZ(rs("CodProduto"), 0)
                                .NomeProduto = rs("NomeProduto").ToString()
                                .QuantidadeOrcamento = Util.Funcoes.NZ(rs("QuantidadeOrçamento"), 0)
                                .ValorUnitarioOrcamento = Util.Funcoes.NZ(rs("ValorUnitárioOrçamento"), 0)
                                .ValorTotalOrcamento = Util.Funcoes.NZ(rs("ValorTotalOrçamento"), 0)
                                .QuantidadeOS = Util.Funcoes.NZ(rs("QuantidadeOS"), 0)
                                .ValorUnitarioOS = Util.Funcoes.NZ(rs("ValorUnitárioOS"), 0)
                                .ValorTotalOS = Util.Funcoes.NZ(rs("ValorTotalOS"), 0)
                                ' A null Motivo reads as an empty string.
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
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ObtemComparativoOrcadoXOS"), vbInformation, "Atenção")
        End Try

        Return retorno
    End Function
End Class
End Namespace
