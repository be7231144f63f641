' Loads the products used on one service order sheet from OSProdutos as ProdutoOS objects, with
' the charge flag and reason already turned into display text by the query. The shared function
' runs a parameterised query, copies each reader row into a new object and returns the list. On
' any error it shows a message box and returns the rows read so far.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Models
Public Class ProdutoOS
    Property CodProduto As Integer
    Property Descricao As String
    Property Quantidade As Integer
    Property Unitario As Decimal
    Property Total As Decimal
    Property CobraCliente As String
    Property Motivo As String
    Property Entregue As Integer

    Public Shared Function RetornaListaProdutosOS(planilhaOs As Integer) As List(Of ProdutoOS)
        Dim produtosOS As New List(Of ProdutoOS)
        Try
            Using command As New SqlCommand("", strConn1)
                ' A NULL CobraCliente counts as 0 and gives 'Não'; any other value gives 'Sim'.
                ' Motivo is filled only for products not charged to the client: 'Direta',
                ' 'Interno' and 'Gratifica' are renamed, and other reasons are kept as they are.
                ' For charged products Motivo is empty. Example: CobraCliente 1 with Motivo
                ' 'Direta' yields 'Sim' and ''.
                command.CommandText = "SELECT CodProduto,
                                        	   Descrição,
                                        	   Quantidade,
                                        	   Unitário,
                                        	   Total,
                                        	   Case Isnull(CobraCliente,0) When 0 Then 'Não' Else 'Sim' End As CobraCliente,
                                        	   Case Isnull(CobraCliente,0) When 0 Then Case Motivo When 'Direta' Then 'Orçamento' When 'Interno' Then 'Baixa Material' When 'Gratifica' Then 'Gratificação' Else Motivo End Else '' End As Motivo,
                                        	   Entregue
                                        FROM
                                        	   OSProdutos
                                        WHERE
                                        	   Planílha = @PlanilhaOS"
                command.Parameters.AddWithValue("@PlanilhaOS", planilhaOs)

                Dim reader As SqlDataReader = command.ExecuteReader
                Try
                    If reader.HasRows Then
                        Do While reader.Read
                            Dim novoProduto As New ProdutoOS
                            ' Numeric columns go through NZ with 0 as the fallback. Text columns
                            ' rely on ToString, which gives an empty string for DBNull.
                            novoProduto.CodProduto = NZ(reader("CodProduto"), 0)
                            novoProduto.Descricao = reader("Descrição").ToString
                            novoProduto.Quantidade = NZ(reader("Quantidade"), 0)
                            novoProduto.Unitario = NZ(reader("Unitário"), 0)
                            novoProduto.Total = NZ(reader("Total"), 0)
                            novoProduto.CobraCliente = reader("CobraCliente").ToString
                            novoProduto.Motivo = reader("Motivo").ToString
                            novoProduto.Entregue = NZ(reader("Entregue"), 0)

                            produtosOS.Add(novoProduto)
                        Loop
                    End If
                Catch ex As Exception
                    Throw ex
                Finally
                    ' The Finally closes the reader whether reading finished or threw, before the
                    ' Using disposes the command.
                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Try
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "RetornaListaProdutosOS"), vbInformation, "Atenção")
        End Try
        Return produtosOS
    End Function
End Class
End Namespace
