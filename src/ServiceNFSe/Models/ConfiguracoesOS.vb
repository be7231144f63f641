' Loads the service-order display settings of the current company unit. Each setting is a
' DadosEntidades row identified by a fixed CodEntidade number and the unit. One query over
' Unidades pulls every setting through a correlated TOP 1 subquery, and the loop copies them into
' a single ConfiguracoesOS. Seven of the nine flags are stored inverted, so a true value hides the
' item and a missing row shows it. Errors end in a message box, and the partly filled object is
' still returned.
Namespace Models
Public Class ConfiguracoesOS


    Public Property ExibeAssinaturaOS As Boolean
    Public Property PastaAssinaturas As String
    Public Property ExibeProblemasExecucaoOS As Boolean
    Public Property ExibeComparativoOrcado As Boolean
    Public Property ExibeProblemasEmpresa As Boolean
    Public Property ExibeAtendimentoOs As Boolean
    Public Property ExibeValoresProdutos As Boolean
    Public Property ExibeEventosAlmoxarifado As Boolean
    Public Property ExibeProdutosRetirar As Boolean
    Public Property ExibeObservacoesFechamento As Boolean

    ''' <summary>
    ''' The settings of the current company's unit (dadosEmpresa.Unidade), read from its Unidades row.
    ''' </summary>
    Public Shared Function RetornaConfiguracoesOS() As ConfiguracoesOS
        Dim result As New ConfiguracoesOS
        Try
            Using comand = New SqlClient.SqlCommand("", Util.Funcoes.strConn1)
                ' Most subqueries read Descreve, but ExibeAtendimentoOs and ExibeValoresProdutos
                ' read Codigo. TOP 1 has no ORDER BY, so duplicate rows for one code and unit give
                ' no fixed pick.
                comand.CommandText = "SELECT U.CodUnidade,	
                                              (Select Top 1 Descreve From DadosEntidades Where CodEntidade = 268 And Unidade = U.CodUnidade) As ExibeAssinaturaOS,
                                              (Select Top 1 Descreve From DadosEntidades Where CodEntidade = 87 And Unidade = U.CodUnidade) As PastaAssinaturas,
                                              (Select Top 1 Descreve From DadosEntidades Where CodEntidade = 267 And Unidade = U.CodUnidade) As ExibeProblemasExecucaoOS,
                                              (Select Top 1 Descreve From DadosEntidades Where CodEntidade = 271 And Unidade = U.CodUnidade) As ExibeComparativoOrcado,
                                              (Select Top 1 Descreve From DadosEntidades Where CodEntidade = 287 And Unidade = U.CodUnidade) As ExibeProblemasEmpresa,
                                              (Select Top 1 Codigo From DadosEntidades Where CodEntidade = 272 And Unidade = U.CodUnidade) As ExibeAtendimentoOs,
                                              (Select Top 1 Codigo From DadosEntidades Where CodEntidade = 298 And Unidade = U.CodUnidade) As ExibeValoresProdutos,
                                              (Select Top 1 Descreve From DadosEntidades Where CodEntidade = 280 And Unidade = U.CodUnidade) As ExibeEventosAlmoxarifado,
                                              (Select Top 1 Descreve From DadosEntidades Where CodEntidade = 324 And Unidade = U.CodUnidade) As ExibeProdutosRetirar,
                                              (Select Top 1 Descreve From DadosEntidades Where CodEntidade = 335 And Unidade = U.CodUnidade) As ExibeObservacoesFechamento
                                       FROM
                                              Unidades As U
                                       WHERE U.CodUnidade = @Unidade"
                ' Val reads the leading number of the unit, e.g. "12A" gives 12. If no Unidades
                ' row matches, the loop never runs and every property keeps its default.
                comand.Parameters.AddWithValue("@Unidade", Val(Util.Funcoes.dadosEmpresa?.Unidade))
                Dim dr = comand.ExecuteReader
                Try
                    If dr.HasRows Then
                        While dr.Read

                            ' CBool accepts "True"/"False" or numeric text, e.g. "1" gives True.
                            ' Other text throws, and the outer handler then shows the error while
                            ' keeping the properties set so far.
                            result.ExibeAssinaturaOS = CBool(Util.Funcoes.NZ(dr.Item("ExibeAssinaturaOS"), False))
                            ' A NULL column becomes an empty string through DBNull.ToString, not
                            ' Nothing.
                            result.PastaAssinaturas = dr.Item("PastaAssinaturas").ToString
                            result.ExibeComparativoOrcado = CBool(Util.Funcoes.NZ(dr.Item("ExibeComparativoOrcado"), False))
                            ' Inverted reading: a stored True or "1" gives False. NZ is given
                            ' False as its fallback, so a NULL ends up True after Not, and the
                            ' item is shown by default.
                            result.ExibeEventosAlmoxarifado = Not CBool(Util.Funcoes.NZ(dr.Item("ExibeEventosAlmoxarifado"), False))
                            result.ExibeProblemasExecucaoOS = Not CBool(Util.Funcoes.NZ(dr.Item("ExibeProblemasExecucaoOS"), False))
                            result.ExibeProblemasEmpresa = Not CBool(Util.Funcoes.NZ(dr.Item("ExibeProblemasEmpresa"), False))
                            result.ExibeAtendimentoOs = Not CBool(Util.Funcoes.NZ(dr.Item("ExibeAtendimentoOs"), False))
                            result.ExibeValoresProdutos = Not CBool(Util.Funcoes.NZ(dr.Item("ExibeValoresProdutos"), False))
                            result.ExibeProdutosRetirar = Not CBool(Util.Funcoes.NZ(dr.Item("ExibeProdutosRetirar"), False))
                            result.ExibeObservacoesFechamento = Not CBool(Util.Funcoes.NZ(dr.Item("ExibeObservacoesFechamento"), False))

                        End While
                    End If
                Catch ex As Exception
                    ' Passes the error to the outer handler once the Finally below has closed the
                    ' reader.
                    Throw ex
                Finally
                    ' The command's Using does not close the shared connection, so the open reader
                    ' must be closed to keep that connection usable for later commands.
                    If Not dr.IsClosed Then dr.Close()
                End Try
            End Using
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "RetornaConfiguracoesOS"), vbInformation, "Atenção")
        End Try
        Return result
    End Function


End Class

End Namespace
