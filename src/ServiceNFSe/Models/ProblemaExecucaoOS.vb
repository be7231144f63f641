' Reads the problems recorded for one service order sheet from OSProblemas into ProblemaExecucaoOS
' objects. The shared function builds the query, can limit it to client-origin problems, reads
' each row and returns the list. Errors end in a message box, and whatever rows were read are
' still returned.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Models
Public Class ProblemaExecucaoOS
    Property DataProblema As Date
    Property DataResolucao As Date
    Property Origem As String
    Property ProblemaRelacionado As String
    Property Pendencia As String
    ''' <summary>
    ''' Retorna lista de problemas na OS
    ''' </summary>
    ''' <param name="exibeProblemaEmpresa">Definido nas Configurações OS</param>
    Public Shared Function ObtemProblemasExecucaoOS(planilhaOS As Integer, exibeProblemaEmpresa As Boolean) As List(Of ProblemaExecucaoOS)
        Dim problemasExecucao As New List(Of ProblemaExecucaoOS)
        Try
            Using command As New SqlCommand("", strConn1)
                ' The CASE maps origin 'C' to 'Cliente' and 'E' to 'Empresa'. Any other code gives
                ' NULL, so Origem becomes an empty string. The left join keeps problems with no
                ' match in DadosEntidades, leaving ProblemaRelacionado empty.
                command.CommandText = "SELECT O.DataInicial As DataProblema,
                                   	          O.DataFinal As DataResolucao,
                                   	          Case Origem When 'C' Then 'Cliente' When 'E' Then 'Empresa' End As Origem,
                                   	          P.Descreve As ProblemaRelacionado,
                                   	          O.Pendência
                                       FROM
                                              OSProblemas As O
                                       	      Left Join DadosEntidades As P On (P.CodInterno = O.Problema)
                                       WHERE
                                   	          O.PlanílhaOS = @PlanilhaOS"
                ' Appending works because the query text ends with the sheet condition. With the
                ' setting off, company-origin problems ('E') are left out.
                If Not exibeProblemaEmpresa Then
                    command.CommandText &= " AND O.Origem='C'"
                End If
                command.Parameters.AddWithValue("@PlanilhaOS", planilhaOS)
                Dim reader As SqlDataReader = command.ExecuteReader
                Try
                    If reader.HasRows Then
                        Do While reader.Read
                            Dim novoProblema As New ProblemaExecucaoOS
                            ' Date.MinValue is the fallback given to NZ for both dates.
                            novoProblema.DataProblema = NZ(reader("DataProblema"), Date.MinValue)
                            novoProblema.DataResolucao = NZ(reader("DataResolucao"), Date.MinValue)
                            novoProblema.Origem = reader("Origem").ToString
                            novoProblema.ProblemaRelacionado = reader("ProblemaRelacionado").ToString
                            novoProblema.Pendencia = reader("Pendência").ToString

                            problemasExecucao.Add(novoProblema)
                        Loop
                    End If
                Catch ex As Exception
                    ' Rethrown so the outer handler shows it, after the Finally has closed the
                    ' reader.
                    Throw ex
                Finally
                    If Not reader.IsClosed Then
                        reader.Close()
                    End If
                End Try
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ObtemProblemasExecucaoOS"), vbInformation, "Atenção")
        End Try
        Return problemasExecucao
    End Function
End Class
End Namespace
