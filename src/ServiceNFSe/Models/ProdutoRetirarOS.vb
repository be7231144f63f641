' Loads the products to be withdrawn for one service order sheet from OSProdutosRetirar as
' ProdutoRetirarOS objects. Unlike ProdutoOS, the product code and delivered flag are kept as
' text, and Motivo is passed through without translation. The shared function reads each row into
' a new object and returns the list. Errors end in a message box, and the partial list is
' returned.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Models
Public Class ProdutoRetirarOS
    Property CodProduto As String
    Property Descricao As String
    Property Quantidade As Integer
    Property Unitario As Decimal
    Property Total As Decimal
    Property Motivo As String
    Property Entregue As String

    ''' <summary>
    ''' RelatorioCriticaOSView calls this only when products to withdraw are enabled in the OS
    ''' settings. A sheet with no rows yields an empty list.
    ''' </summary>
    Public Shared Function ObtemProdutosRetirarOS(planilhaOS As Integer) As List(Of ProdutoRetirarOS)
        Dim produtosRetirar As New List(Of ProdutoRetirarOS)
        Try
            Using command As New SqlCommand("", strConn1)
                command.CommandText = "SELECT CodProduto,
                                   	          Descrição,
                                   	          Quantidade,
                                   	          Unitário,
                                   	          Total,
                                   	          Motivo,
                                   	          Entregue
                                       FROM
                                              OSProdutosRetirar
                                       WHERE
                                       	      Planílha = @PlanilhaOS"
                command.Parameters.AddWithValue("@PlanilhaOS", planilhaOS)
                Dim reader As SqlDataReader = command.ExecuteReader
                Try
                    If reader.HasRows Then
                        Do While reader.Read
                            Dim novoProduto As New ProdutoRetirarOS
                            novoProduto.CodProduto = reader("CodProduto").ToString
                            novoProduto.Descricao = reader("Descrição").ToString
                            ' Only numeric columns use NZ with a 0 fallback. CodProduto and
                            ' Entregue are read as text, so a NULL becomes an empty string.
                            novoProduto.Quantidade = NZ(reader("Quantidade"), 0)
                            novoProduto.Unitario = NZ(reader("Unitário"), 0)
                            novoProduto.Total = NZ(reader("Total"), 0)
                            novoProduto.Motivo = reader("Motivo").ToString
                            novoProduto.Entregue = reader("Entregue").ToString
                            produtosRetirar.Add(novoProduto)
                        Loop
                    End If
                Catch ex As Exception
                    Throw ex
                Finally
                    ' Closing in Finally frees the reader even when a row conversion throws.
                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Try
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ObtemProdutosRetirarOS"), vbInformation, "Atenção")
        End Try
        Return produtosRetirar
    End Function
End Class
End Namespace
