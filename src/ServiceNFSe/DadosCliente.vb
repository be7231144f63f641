''' <summary>
''' Loads one client's name, code and three contact fields from the Clientes table by client code.
''' Each matching row becomes a DadosCliente with every column turned into a string, and an unknown
''' code gives an empty list rather than Nothing.
''' </summary>
Public Class DadosCliente
    Public Property Nome As String
    Public Property Codigo As String
    Public Property Representante1 As String
    Public Property Representante2 As String
    Public Property Representante3 As String

    Public Shared Function ListarDadosCliente(codCliente As Integer) As List(Of DadosCliente)

        Dim dados As New List(Of DadosCliente)

        ' The client code is bound as a parameter rather than concatenated into the SQL text.
        Using cmd As New SqlClient.SqlCommand("SELECT CodCliente, Nome, ContatoJurídica1, ContatoJurídica2, Representante FROM Clientes WHERE CodCliente=@CodCliente", Util.strConn1)
            cmd.Parameters.AddWithValue("@CodCliente", codCliente)
            Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader
            Try
                If dr.HasRows Then
                    While dr.Read
                        Dim dado As New DadosCliente
                        ' Calling ToString on a NULL column (DBNull) yields an empty string, so
                        ' missing contacts come back as "" instead of raising an error.
                        dado.Nome = dr("Nome").ToString
                        dado.Codigo = dr("CodCliente").ToString
                        dado.Representante1 = dr("ContatoJurídica1").ToString
                        dado.Representante2 = dr("ContatoJurídica2").ToString
                        dado.Representante3 = dr("Representante").ToString
                        dados.Add(dado)
                    End While
                End If
                dr.Close()
            Catch ex As Exception
                ' The reader is closed on the error path as well before the exception is rethrown.
                dr.Close()
                Throw ex
            End Try
        End Using

        Return dados
    End Function
End Class
