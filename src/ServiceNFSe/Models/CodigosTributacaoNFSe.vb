Namespace Models

''' <summary>
''' One municipal service tax code of a company, keyed by CodInterno.
''' </summary>
Public Class CodigosTributacaoNFSe
    ''' <summary>
    ''' Key that GravarCodigosTributacao looks up to choose between update and insert: a value with
    ''' a matching row, such as 15 read back by ListarCodigosTributacao, updates that row, while 0
    ''' on a new item finds no row and inserts. The lookup checks only this key, not the company.
    ''' </summary>
    Public Property CodInterno As Integer
    ''' <summary>
    ''' Filled from the row when listing, but the save never writes it back. The update keeps the
    ''' stored value and the insert takes the company from elsewhere, so changing this property on
    ''' an item has no effect in the table.
    ''' </summary>
    Public Property CodEmpresa As Integer
    ''' <summary>
    ''' When listing, this and the other text properties go through ToString, so a NULL column reads
    ''' as an empty string. A listed item saved again therefore writes "" rather than NULL into that
    ''' column.
    ''' </summary>
    Public Property ItemListaServico As String
    Public Property CodigoTributacaoMunicipio As String
    Public Property Cnae As String
    Public Property Nbs As String
    ''' <summary>
    ''' Integer column, like LocalPrestacaoServico below; both are read through Util.Funcoes.NZ with
    ''' 0 as its second argument.
    ''' </summary>
    Public Property LocalTributacaoServico As Integer
    Public Property LocalPrestacaoServico As Integer
    Public Property ItemListaServicoPersonalizado As String
    Public Property CodigoTributacaoMunicipioPadraoNacional As String
    Public Property EnviaCodigoObra As Boolean

    ''' <summary>
    ''' Lista todos os código/município que é usado nas NFSE
    ''' </summary>
    ''' <param name="CodEmpresa"></param>
    ''' <returns></returns>
    Public Shared Function ListarCodigosTributacao(ByVal CodEmpresa As Integer, Optional ByVal ItemListaServico As String = "") As List(Of CodigosTributacaoNFSe)
        ' Returns the company's codes ordered by CodInterno, and a blank or whitespace
        ' ItemListaServico returns them all. On errors a message is shown and the rows read so far
        ' are returned.
        Dim listaRetorno As New List(Of CodigosTributacaoNFSe)

        ' Passed to GetExceptionInfo so that the message shown on failure names this function.
        Const sfnNomeFuncao As String = "ListarCodigosTributacao"
        ' The command is created with empty text and receives its SQL once the optional filter is
        ' decided. It runs on the shared connection Util.Funcoes.strConn1 and never opens it
        ' itself, so that connection must already be open when this is called.
        Using cn As New SqlClient.SqlCommand(String.Empty, ServiceNFSe.Util.Funcoes.strConn1)

            Dim consultaSQL As String
            ' The WHERE clause ends in a space, so whichever tail is appended below joins without
            ' running the words together.
            consultaSQL = "SELECT CodInterno, 
                                  CodEmpresa, 
                                  ItemListaServico, 
                                  CodigoTributacaoMunicipio, 
                                  Cnae, 
                                  Nbs, 
                                  LocalTributacaoServico,
                                  LocalPrestacaoServico,
                                  ItemListaServicoPersonalizado,
                                  CodigoTributacaoMunicipioPadraoNacional,
                                  EnviaCodigoObra
                           FROM CodigosTributacaoNFSe 
                           WHERE CodEmpresa = @CodEmpresa "

            ' Example: "01.07" keeps only rows with that exact ItemListaServico, while Nothing, ""
            ' or "   " fall through to the unfiltered query.
            If Not String.IsNullOrWhiteSpace(ItemListaServico) Then
                ' ORDER BY is appended in both branches because it must come after the optional
                ' AND condition.
                consultaSQL += "AND ItemListaServico = @ItemListaServico ORDER BY CodInterno ASC"
            Else
                consultaSQL += "ORDER BY CodInterno ASC"
            End If

            ' The company is sent as a parameter rather than concatenated into the SQL text.
            cn.Parameters.AddWithValue("@CodEmpresa", CodEmpresa)
            ' The parameter is added in both branches, but the query references it only when the
            ' filter was appended.
            cn.Parameters.AddWithValue("@ItemListaServico", ItemListaServico)
            cn.CommandText = consultaSQL
            cn.ExecuteNonQuery()

            ' Declared as Nothing outside the Try so that Finally can still test it when
            ' ExecuteReader itself throws.
            Dim rs As SqlClient.SqlDataReader = Nothing
            Try
                rs = cn.ExecuteReader
                ' With no matching rows the loop is skipped and the empty list is returned.
                If rs.HasRows Then
                    While rs.Read
                        Dim item As New CodigosTributacaoNFSe
                        With item
                            ' Columns are read by name, so the loop does not depend on the column
                            ' order in the SELECT.
                            .CodInterno = Util.Funcoes.NZ(rs("CodInterno"), 0)
                            .CodEmpresa = Util.Funcoes.NZ(rs("CodEmpresa"), 0)
                            .ItemListaServico = rs("ItemListaServico").ToString()
                            .CodigoTributacaoMunicipio = rs("CodigoTributacaoMunicipio").ToString()
                            .Cnae = rs("Cnae").ToString()
                            .Nbs = rs("Nbs").ToString()
                            .LocalTributacaoServico = Util.Funcoes.NZ(rs("LocalTributacaoServico"), 0)
                            .LocalPrestacaoServico = Util.Funcoes.NZ(rs("LocalPrestacaoServico"), 0)
                            .ItemListaServicoPersonalizado = rs("ItemListaServicoPersonalizado").ToString()
                            .CodigoTributacaoMunicipioPadraoNacional = rs("CodigoTributacaoMunicipioPadraoNacional").ToString()
                            ' A null EnviaCodigoObra reads as False.
                            .EnviaCodigoObra = Util.Funcoes.NZ(rs("EnviaCodigoObra"), 0)
                        End With
                        ' A new object is built for each row, so items in the list never share
                        ' state.
                        listaRetorno.Add(item)
                    End While
                End If
            Catch ex As Exception
                ' The exception is not rethrown. MsgBoxStyle.Information shows it as a notice and
                ' waits for the user to close it before the list is returned.
                MsgBox(ServiceNFSe.Util.Funcoes.GetExceptionInfo(ex, sfnNomeFuncao), MsgBoxStyle.Information, "Atenção")
            Finally
                ' Closing the reader releases the shared connection for the next command. A
                ' connection cannot run another command while a reader is open on it unless
                ' multiple active result sets are enabled, and disposing the command does not
                ' close the reader.
                If rs IsNot Nothing Then rs.Close()
            End Try
        End Using

        ' The result is never Nothing, so callers can iterate it without a null check.
        Return listaRetorno
    End Function

    ''' <summary>
    ''' Grava os códigos/municípios que é usado nas NFSE.
    ''' </summary>
    ''' <param name="listaCodigosTributacao"></param>
    ''' <remarks></remarks>
    Public Shared Sub GravarCodigosTributacao(ByVal listaCodigosTributacao As List(Of CodigosTributacaoNFSe))
        ' Each item is saved on its own, with no shared transaction. An item whose CodInterno
        ' exists is updated, and any other item, such as a new one with CodInterno 0, is inserted.
        ' A failure stops the loop and reaches the caller, while the items before it stay saved.
        ' An empty list does nothing.
        For Each codigoTributacao As CodigosTributacaoNFSe In listaCodigosTributacao
            ' Counts the rows with this CodInterno in any company. Example: an item with
            ' CodInterno 15 gives 1 when row 15 exists, and a new item with 0 gives 0.
            Using selector As New SqlClient.SqlCommand("SELECT COUNT(1) FROM CodigosTributacaoNFSe WHERE CodInterno = @CodInterno", Util.Funcoes.strConn1)
                selector.Parameters.AddWithValue("@CodInterno", codigoTributacao.CodInterno)

                ' ExecuteScalar returns Object, so this comparison is resolved at run time. A
                ' count of 1 or more selects the update and 0 selects the insert.
                If selector.ExecuteScalar() > 0 Then
                    ' The update keeps the stored CodEmpresa and changes only the listed columns.
                    Using cn As New SqlClient.SqlCommand("UPDATE CodigosTributacaoNFSe 
                                                           SET ItemListaServico = @ItemListaServico, 
                                                               Cnae = @Cnae, 
                                                               CodigoTributacaoMunicipio = @CodigoTributacaoMunicipio, 
                                                               Nbs = @Nbs,
                                                               LocalTributacaoServico = @LocalTributacaoServico,
                                                               LocalPrestacaoServico = @LocalPrestacaoServico,
                                                               ItemListaServicoPersonalizado = @ItemListaServicoPersonalizado,
                                                               CodigoTributacaoMunicipioPadraoNacional = @CodigoTributacaoMunicipioPadraoNacional,
                                                               EnviaCodigoObra = @EnviaCodigoObra
                                                        WHERE CodInterno = @CodInterno", Util.Funcoes.strConn1)

                        ' SqlClient matches parameters by name, so the order in which they are
                        ' added does not need to follow the SQL text.
                        cn.Parameters.AddWithValue("@CodInterno", codigoTributacao.CodInterno)
                        cn.Parameters.AddWithValue("@ItemListaServico", codigoTributacao.ItemListaServico)
                        cn.Parameters.AddWithValue("@ItemListaServicoPersonalizado", codigoTributacao.ItemListaServicoPersonalizado)
                        cn.Parameters.AddWithValue("@Cnae", codigoTributacao.Cnae)
                        cn.Parameters.AddWithValue("@CodigoTributacaoMunicipio", codigoTributacao.CodigoTributacaoMunicipio)
                        cn.Parameters.AddWithValue("@Nbs", codigoTributacao.Nbs)
                        cn.Parameters.AddWithValue("@LocalTributacaoServico", codigoTributacao.LocalTributacaoServico)
                        cn.Parameters.AddWithValue("@LocalPrestacaoServico", codigoTributacao.LocalPrestacaoServico)
                        cn.Parameters.AddWithValue("@CodigoTributacaoMunicipioPadraoNacional", codigoTributacao.CodigoTributacaoMunicipioPadraoNacional)
                        ' The Boolean is sent as-is for the EnviaCodigoObra column.
                        cn.Parameters.AddWithValue("@EnviaCodigoObra", codigoTributacao.EnviaCodigoObra)
                        ' The affected row count is not checked. A row deleted between the count
                        ' and this statement makes the update change nothing, and no error is
                        ' raised.
                        cn.ExecuteNonQuery()
                    End Using
                Else
                    ' CodInterno is not supplied here, so the table assigns it; the item's own
                    ' CodInterno is left unchanged.
                    Using cn As New SqlClient.SqlCommand("INSERT INTO CodigosTributacaoNFSe(ItemListaServico, 
                                                        Cnae, 
                                                        CodigoTributacaoMunicipio, 
                                                        Nbs, 
                                                        CodEmpresa,
                                                        LocalTributacaoServico,
                                                        LocalPrestacaoServico,
                                                        ItemListaServicoPersonalizado,
                                                        CodigoTributacaoMunicipioPadraoNacional,
                                                        EnviaCodigoObra) 
                                                          VALUES (@ItemListaServico, 
                                                                  @Cnae, 
                                                                  @CodigoTributacaoMunicipio, 
                                                                  @Nbs, 
                                                                  @CodEmpresa,
                                                                  @LocalTributacaoServico,
                                                                  @LocalPrestacaoServico,
                                                                  @ItemListaServicoPersonalizado,
                                                                  @CodigoTributacaoMunicipioPadraoNacional,
                                                                  @EnviaCodigoObra)", Util.Funcoes.strConn1)

                        ' The same properties as the update are bound, plus the company;
                        ' CodInterno is left out.
                        cn.Parameters.AddWithValue("@ItemListaServico", codigoTributacao.ItemListaServico)
                        cn.Parameters.AddWithValue("@Cnae", codigoTributacao.Cnae)
                        cn.Parameters.AddWithValue("@CodigoTributacaoMunicipio", codigoTributacao.CodigoTributacaoMunicipio)
                        cn.Parameters.AddWithValue("@Nbs", codigoTributacao.Nbs)
                        ' The row is stored under Util.Funcoes.vCODEMPRESA, not under the item's
                        ' CodEmpresa.
                        cn.Parameters.AddWithValue("@CodEmpresa", Util.Funcoes.vCODEMPRESA)
                        cn.Parameters.AddWithValue("@LocalTributacaoServico", codigoTributacao.LocalTributacaoServico)
                        cn.Parameters.AddWithValue("@LocalPrestacaoServico", codigoTributacao.LocalPrestacaoServico)
                        cn.Parameters.AddWithValue("@ItemListaServicoPersonalizado", codigoTributacao.ItemListaServicoPersonalizado)
                        cn.Parameters.AddWithValue("@CodigoTributacaoMunicipioPadraoNacional", codigoTributacao.CodigoTributacaoMunicipioPadraoNacional)
                        cn.Parameters.AddWithValue("@EnviaCodigoObra", codigoTributacao.EnviaCodigoObra)
                        ' The key the table assigns is not read back. To update a newly saved item
                        ' later, list the codes again so that its CodInterno holds the stored key.
                        cn.ExecuteNonQuery()
                    End Using
                End If
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Deleta os códigos/municípios que é usado nas NFSE
    ''' </summary>
    ''' <param name="codEmpresa"></param>
    ''' <remarks></remarks>
    Public Shared Sub DeletarCodigosTributacao(ByVal codEmpresa As Integer)
        ' Removes every code of the company at once, not a single CodInterno. Errors reach the
        ' caller.
        Using cn As New SqlClient.SqlCommand("DELETE FROM CodigosTributacaoNFSe WHERE CodEmpresa = @CodEmpresa", Util.Funcoes.strConn1)
            ' The whole company is cleared. If items listed earlier are saved after this call,
            ' their old CodInterno values no longer match any row, so each one is inserted as a
            ' new row under a new key.
            cn.Parameters.AddWithValue("@CodEmpresa", codEmpresa)

            ' Deleting a company that has no codes affects no rows and raises no error.
            cn.ExecuteNonQuery()
        End Using
    End Sub

End Class
End Namespace
