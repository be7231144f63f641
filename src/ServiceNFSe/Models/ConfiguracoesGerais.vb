' Reads and writes the minimum system version kept in table ParametrosGeraisNfse, through the
' shared connection Util.Funcoes.strConn1. Reading keeps the value of the last row read, or 0 when
' the table is empty. Saving updates the rows when any exist and inserts one otherwise. On any
' error both methods show a message box instead of throwing, so callers get the default object or
' False.
Namespace Models
Public Class ConfiguracoesGerais

    Public Property VersaoMinimaSistema As Int32

    Public Shared Function ObtemConfiguracoesGerais() As ConfiguracoesGerais
        Dim result = New ConfiguracoesGerais()
        Dim reader As SqlClient.SqlDataReader = Nothing
        Try
            Using cmd = New SqlClient.SqlCommand("SELECT * FROM ParametrosGeraisNfse", Util.Funcoes.strConn1)
                Try
                    reader = cmd.ExecuteReader()
                    If reader.HasRows Then
                        ' Each row overwrites the property, so with several rows the last one read
                        ' wins.
                        While reader.Read
                            result.VersaoMinimaSistema = CInt(Util.Funcoes.NZ(reader("VersaoMinimaSistema"), 0))
                        End While
                    End If
                Finally
                    ' Disposing the command leaves the shared connection open, so the reader must
                    ' be closed here or later commands on it fail.
                    If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
                End Try
            End Using
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConfiguracoesGerais -> ObtemConfiguracoesGerais"), vbInformation, "Atenção")
        End Try
        Return result
    End Function

    Public Shared Function GravaConfiguracoesGerais(configuracoes As ConfiguracoesGerais) As Boolean
        Try
            Using cmd = New SqlClient.SqlCommand("SELECT COUNT(1) FROM ParametrosGeraisNfse", Util.Funcoes.strConn1)
                ' The UPDATE has no WHERE, so it sets every row; the one parameter below serves
                ' whichever statement was chosen.
                If cmd.ExecuteScalar() > 0 Then
                    cmd.CommandText = "UPDATE ParametrosGeraisNfse SET VersaoMinimaSistema = @VersaoMinimaSistema"
                Else
                    cmd.CommandText = "INSERT INTO ParametrosGeraisNfse (VersaoMinimaSistema) VALUES (@VersaoMinimaSistema)"
                End If
                cmd.Parameters.AddWithValue("@VersaoMinimaSistema", configuracoes.VersaoMinimaSistema)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConfiguracoesGerais -> GravaConfiguracoesGerais"), vbInformation, "Atenção")
            Return False
        End Try
        Return True
    End Function

End Class
End Namespace
