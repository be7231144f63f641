Imports System.Data.SqlClient

Namespace Models
    ''' <summary>
    ''' Municipality codes from the MunicípiosIBGE table (Uf = the state's two IBGE digits, Munic = the
    ''' other five, NomeMunic = the name). The IBGE code is Uf &amp; Munic; the TOM, SIAFI, GOIANIA and
    ''' MODERNA codes are columns of the same row. Every function returns "" when nothing is found.
    ''' </summary>
    Public Class Municipio

        ''' <summary>
        ''' IBGE digits of each state abbreviation.
        ''' </summary>
        Private Shared ReadOnly CodigosUf As New Dictionary(Of String, String) From {
            {"RO", "11"}, {"AC", "12"}, {"AM", "13"}, {"RR", "14"}, {"PA", "15"}, {"AP", "16"}, {"TO", "17"},
            {"MA", "21"}, {"PI", "22"}, {"CE", "23"}, {"RN", "24"}, {"PB", "25"}, {"PE", "26"}, {"AL", "27"},
            {"SE", "28"}, {"BA", "29"}, {"MG", "31"}, {"ES", "32"}, {"RJ", "33"}, {"SP", "35"}, {"PR", "41"},
            {"SC", "42"}, {"RS", "43"}, {"MS", "50"}, {"MT", "51"}, {"GO", "52"}, {"DF", "53"}}

        ''' <summary>
        ''' The 7-digit IBGE code of the town of the state (abbreviation, or its two IBGE digits). The
        ''' name is compared without accents, case or surrounding spaces, so "SAO PAULO" finds
        ''' "São Paulo".
        ''' </summary>
        Public Shared Function ObtemCodigoIbge(cidade As String, estado As String) As String
            If String.IsNullOrWhiteSpace(cidade) OrElse String.IsNullOrWhiteSpace(estado) Then Return String.Empty

            Dim uf As String = estado.Trim().ToUpper()
            If CodigosUf.ContainsKey(uf) Then uf = CodigosUf(uf)
            Dim nome As String = NormalizarNome(cidade)

            Using cmd As New SqlCommand("SELECT Munic, NomeMunic FROM MunicípiosIBGE WITH (NOLOCK) WHERE Uf = @Uf", Util.Funcoes.strConn1)
                cmd.Parameters.AddWithValue("@Uf", uf)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        If NormalizarNome(dr("NomeMunic").ToString()) = nome Then
                            Return uf & dr("Munic").ToString().Trim()
                        End If
                    End While
                End Using
            End Using

            Return String.Empty
        End Function

        ''' <summary>
        ''' The Receita Federal (TOM) code of the town with this IBGE code.
        ''' </summary>
        Public Shared Function ObtemCodigoTOM(codigoIbge As String) As String
            Return ObtemCodigo("CodigoTOM", codigoIbge)
        End Function

        Public Shared Function ObtemCodigoSIAFI(codigoIbge As String) As String
            Return ObtemCodigo("CodigoSIAFI", codigoIbge)
        End Function

        ''' <summary>
        ''' The town code used by the GOIANIA provider.
        ''' </summary>
        Public Shared Function ObtemCodigoGOIANIA(codigoIbge As String) As String
            Return ObtemCodigo("CodigoGOIANIA", codigoIbge)
        End Function

        ''' <summary>
        ''' The town code used by the MODERNA provider's files.
        ''' </summary>
        Public Shared Function ObtemCodigoMODERNA(codigoIbge As String) As String
            Return ObtemCodigo("CodigoMODERNA", codigoIbge)
        End Function

        ''' <summary>
        ''' Reads one code column (one of the fixed names above) of the row of a 7-digit IBGE code.
        ''' </summary>
        Private Shared Function ObtemCodigo(coluna As String, codigoIbge As String) As String
            If String.IsNullOrWhiteSpace(codigoIbge) OrElse codigoIbge.Trim().Length <> 7 Then Return String.Empty

            Using cmd As New SqlCommand($"SELECT TOP 1 {coluna} FROM MunicípiosIBGE WITH (NOLOCK) WHERE Uf = @Uf AND Munic = @Munic", Util.Funcoes.strConn1)
                cmd.Parameters.AddWithValue("@Uf", codigoIbge.Trim().Substring(0, 2))
                cmd.Parameters.AddWithValue("@Munic", codigoIbge.Trim().Substring(2, 5))
                Return Util.Funcoes.NZ(cmd.ExecuteScalar(), String.Empty).ToString().Trim()
            End Using
        End Function

        Private Shared Function NormalizarNome(nome As String) As String
            Return Util.Funcoes.RemoveAcentos(nome).Trim().ToUpper()
        End Function

    End Class
End Namespace
