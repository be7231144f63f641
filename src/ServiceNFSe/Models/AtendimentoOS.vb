' Loads the service visits recorded for one work-order sheet, joining each visit to the Clientes
' row of its technician, and turns every result row into an AtendimentoOS with start and end
' moments and the elapsed time. ObtemAtendimentoOS queries, reads the rows in order and returns
' the filled list, or what was read before an error, after showing that error in a message box.
Namespace Models
Public Class AtendimentoOS

    Public Property CodTecnico As Integer
    Public Property NomeTecnico As String
    Public Property Observacoes As String
    Public Property DataInicial As DateTime
    Public Property DataFinal As DateTime
    Public Property TempoAtendimento As TimeSpan
    Public Property Responsavel As String
    ''' <summary>
    ''' Visits whose TipoAtendimento is 'D' are left out, but a null TipoAtendimento is compared as
    ''' an empty string, so those visits stay in. With no matching rows the list comes back empty.
    ''' </summary>
    Public Shared Function ObtemAtendimentoOS(planilhaOS As Integer) As List(Of AtendimentoOS)
        Dim retorno As New List(Of AtendimentoOS)

        Try
            Using cmd As New SqlClient.SqlCommand("", Util.Funcoes.strConn1)
                cmd.CommandText = "SELECT T.CodCliente As CodTecnico,
                                   	          T.Nome As NomeTecnico,
                                   	          A.Data,
                                              A.HoraInicial,
                                   	          A.HoraFinal,
                                   	          A.MobileResponsável As Responsável,
                                              A.Observações
                                       FROM
                                       	      OSAtendimentos As A
                                       	      JOIN Clientes As T On (A.Técnico = T.CodCliente)
                                       WHERE
                                       	      A.Planílha = @PlanilhaOS
                                       	      AND IsNull(A.TipoAtendimento,'') <> 'D'"

                cmd.Parameters.AddWithValue("@PlanilhaOS", planilhaOS)

                Dim rs As SqlClient.SqlDataReader = cmd.ExecuteReader
                Try
                    If rs.HasRows Then
                        While rs.Read
                            Dim item As New AtendimentoOS
                            With item
                                .CodTecnico = Util.Funcoes.NZ(rs("CodTecnico"), 0)
                                .NomeTecnico = rs("NomeTecnico").ToString()
                                .Observacoes = rs("Observações").ToString()
                                Dim dataInicial As DateTime = Util.Funcoes.NZ(rs("Data"), DateTime.MinValue)
                                Dim horaInicial As DateTime = Util.Funcoes.NZ(rs("HoraInicial"), DateTime.MinValue)
                                Dim horaFinal As DateTime = Util.Funcoes.NZ(rs("HoraFinal"), DateTime.MinValue)

                                ' Both moments take their day from Data and only the time of day
                                ' from HoraInicial and HoraFinal, without milliseconds. For 08:30
                                ' to 10:15, TempoAtendimento is 1:45. A visit from 23:00 to 01:00
                                ' yields -22:00, because both moments fall on the same day.
                                .DataInicial = New DateTime(dataInicial.Year, dataInicial.Month, dataInicial.Day, horaInicial.Hour, horaInicial.Minute, horaInicial.Second)
                                .DataFinal = New DateTime(dataInicial.Year, dataInicial.Month, dataInicial.Day, horaFinal.Hour, horaFinal.Minute, horaFinal.Second)
                                .TempoAtendimento = .DataFinal.Subtract(.DataInicial)
                                .Responsavel = rs("Responsável").ToString()
                            End With
                            retorno.Add(item)
                        End While
                    End If
                Catch ex As Exception
                    Throw ex
                Finally
                    ' The reader is closed whether reading succeeded or failed, before the command
                    ' is disposed.
                    If Not rs.IsClosed Then
                        rs.Close()
                    End If
                End Try

            End Using
        Catch ex As Exception
            ' Errors from opening, querying or reading are not passed to the caller. They are
            ' shown to the user, and the rows added so far are still returned.
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ObtemAtendimentoOS"), vbInformation, "Atenção")
        End Try

        Return retorno
    End Function

End Class
End Namespace
