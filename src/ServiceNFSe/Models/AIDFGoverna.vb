Imports System.Data.SqlClient

''' <summary>
''' A city-hall RPS number (AIDF) of the GOVERNA provider, from the AIDFGoverna table. An RPS of the
''' program is linked to one by RPS.NumeroRpsPref.
''' </summary>
Public Class AIDFGoverna
    Public Property CodAIDFGoverna As Long
    Public Property CodEmpresa As Integer
    Public Property NumeroRpsPref As Long
    Public Property CodigoVerificacaoPref As String
    Public Property NumeroSequencialPref As Integer
    Public Property Utilizado As Boolean

    ''' <summary>
    ''' The AIDF linked to the company's RPS (number, series, environment), or Nothing when the RPS
    ''' has no city-hall number.
    ''' </summary>
    Public Shared Function RetornaAIDFGoverna(numeroRps As String, codEmpresa As Integer, serie As String, producao As Boolean) As AIDFGoverna
        Using cmd As New SqlCommand("SELECT TOP 1 A.CodAIDFGoverna, A.CodEmpresa, A.NumeroRpsPref, A.CodigoVerificacaoPref, A.NumeroSequencialPref, A.Utilizado
                                     FROM RPS AS R WITH (NOLOCK)
                                     INNER JOIN AIDFGoverna AS A WITH (NOLOCK) ON A.NumeroRpsPref = R.NumeroRpsPref AND A.CodEmpresa = R.CodEmpresa
                                     WHERE R.NumeroRPS = @NumeroRps AND R.SerieRPS = @Serie AND R.CodEmpresa = @CodEmpresa AND R.RPSProducao = @Producao
                                     ORDER BY R.CodInterno DESC", Util.Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@NumeroRps", Val(numeroRps))
            cmd.Parameters.AddWithValue("@Serie", serie)
            cmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
            cmd.Parameters.AddWithValue("@Producao", producao)

            Using dr As SqlDataReader = cmd.ExecuteReader()
                If Not dr.Read() Then Return Nothing

                Return New AIDFGoverna With {
                    .CodAIDFGoverna = CLng(dr("CodAIDFGoverna")),
                    .CodEmpresa = CInt(Util.Funcoes.NZ(dr("CodEmpresa"), 0)),
                    .NumeroRpsPref = CLng(Util.Funcoes.NZ(dr("NumeroRpsPref"), 0)),
                    .CodigoVerificacaoPref = Util.Funcoes.NZ(dr("CodigoVerificacaoPref"), String.Empty).ToString(),
                    .NumeroSequencialPref = CInt(Util.Funcoes.NZ(dr("NumeroSequencialPref"), 0)),
                    .Utilizado = CBool(dr("Utilizado"))}
            End Using
        End Using
    End Function
End Class
