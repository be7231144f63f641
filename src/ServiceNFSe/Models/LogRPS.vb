Namespace Models
''' <summary>
''' Each instance maps to one row of the LogRPS table. CodEmpresa, Evento, Usuario and DataHora are
''' private, so only the full constructor can set them. GravaLog calls Evento.ToString(), so an
''' instance made with the empty constructor reaches its Catch and shows a message box instead of
''' inserting.
''' </summary>
Public Class LogRPS

    Private Property CodEmpresa() As Integer
    Public Property NumeroRPSInicial() As Integer
    Public Property NumeroRPSFinal() As Integer
    Public Property NumeroLote() As Integer
    Public Property CodEnvioLoteRPS() As Integer
    Private Property Evento() As String
    Private Property Usuario() As String
    Private Property DataHora() As DateTime

    Public Sub New()

    End Sub

    Public Sub New(codEmpresa As Integer, numeroRPSInicial As Integer, numeroRPSFinal As Integer, numeroLote As Integer, codEnvioLoteRPS As Integer, evento As String, usuario As String, dataHora As DateTime)
        Me.CodEmpresa = codEmpresa
        Me.NumeroRPSInicial = numeroRPSInicial
        Me.NumeroRPSFinal = numeroRPSFinal
        Me.NumeroLote = numeroLote
        Me.CodEnvioLoteRPS = codEnvioLoteRPS
        Me.Evento = evento
        Me.Usuario = usuario
        Me.DataHora = dataHora

    End Sub

    ''' <summary>
    ''' Returns every LogRPS row whose NumeroRPSInicial equals numeroRps; a range that merely
    ''' contains the number is not matched. Each row becomes a new LogRPS carrying only the four
    ''' numeric fields, so the private fields stay at their defaults. On any failure it shows a
    ''' message box and returns whatever rows were added so far, possibly none.
    ''' </summary>
    Public Function BuscaLog(numeroRps As Integer) As List(Of LogRPS)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim lstLogRps As New List(Of LogRPS)
        Try
            Using Comm As New SqlClient.SqlCommand
                Comm.CommandText = "Select NumeroRPSInicial, NumeroRPSFinal, NumeroLote, CodEnvioLoteRPS from LogRPS where NumeroRPSInicial = @NumeroRPS"
                Comm.Connection = Util.Funcoes.strConn1
                Comm.Parameters.AddWithValue("@NumeroRPS", numeroRps)
                dr = Comm.ExecuteReader
                If dr.HasRows Then
                    While dr.Read
                        Dim registroLog As New LogRPS
                        registroLog.NumeroLote = dr("NumeroLote")
                        registroLog.CodEnvioLoteRPS = dr("CodEnvioLoteRPS")
                        registroLog.NumeroRPSInicial = dr("NumeroRPSInicial")
                        registroLog.NumeroRPSFinal = dr("NumeroRPSFinal")
                        ' This writes to the current instance, not to registroLog, so after the
                        ' loop CodEnvioLoteRPS holds the value from the last row read.
                        CodEnvioLoteRPS = dr("CodEnvioLoteRPS")
                        lstLogRps.Add(registroLog)
                    End While
                End If
                dr.Close()
            End Using
        Catch ex As Exception
            MsgBox(String.Format("{0}", ex.Message), MsgBoxStyle.Critical, "Falha!")
        Finally
            ' This only matters when an exception left the reader open before the dr.Close()
            ' inside the Using block ran.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
        Return lstLogRps
    End Function

    ''' <summary>
    ''' A non-zero rpsInicial makes the insert use both arguments as the range, so GravaLog(10)
    ''' stores 10 and 0. A zero or omitted rpsInicial uses the instance's own NumeroRPSInicial and
    ''' NumeroRPSFinal instead. All other columns come from the instance in both branches. Errors
    ''' are shown in a message box and not rethrown, so callers cannot tell whether the row was
    ''' written.
    ''' </summary>
    Public Sub GravaLog(Optional rpsInicial As Integer = 0, Optional rpsFinal As Integer = 0)
        Try
            If Not rpsInicial.Equals(0) Then
                Using Comm As New SqlClient.SqlCommand
                    Comm.CommandText = "INSERT INTO LogRPS (CodEmpresa, NumeroRPSInicial, NumeroRPSFinal, NumeroLote, CodEnvioLoteRPS, Evento, Usuario, DataHora) VALUES (@CodEmpresa, @NumeroRPSInicial, @NumeroRPSFinal, @NumeroLote, @CodEnvioLoteRPS, @Evento, @Usuario, @DataHora)"
                    Comm.Connection = Util.Funcoes.strConn1
                    Comm.Parameters.AddWithValue("@CodEmpresa", CodEmpresa)
                    Comm.Parameters.AddWithValue("@NumeroRPSInicial", rpsInicial)
                    Comm.Parameters.AddWithValue("@NumeroRPSFinal", rpsFinal)
                    Comm.Parameters.AddWithValue("@NumeroLote", NumeroLote)
                    Comm.Parameters.AddWithValue("@CodEnvioLoteRPS", CodEnvioLoteRPS)
                    Comm.Parameters.AddWithValue("@Evento", Evento.ToString())
                    Comm.Parameters.AddWithValue("@Usuario", Usuario)
                    Comm.Parameters.AddWithValue("@DataHora", DataHora)
                    Comm.ExecuteNonQuery()
                End Using
            Else
                Using Comm As New SqlClient.SqlCommand
                    Comm.CommandText = "INSERT INTO LogRPS (CodEmpresa, NumeroRPSInicial, NumeroRPSFinal, NumeroLote, CodEnvioLoteRPS, Evento, Usuario, DataHora) VALUES (@CodEmpresa, @NumeroRPSInicial, @NumeroRPSFinal, @NumeroLote, @CodEnvioLoteRPS, @Evento, @Usuario, @DataHora)"
                    Comm.Connection = Util.Funcoes.strConn1
                    Comm.Parameters.AddWithValue("@CodEmpresa", CodEmpresa)
                    Comm.Parameters.AddWithValue("@NumeroRPSInicial", NumeroRPSInicial)
                    Comm.Parameters.AddWithValue("@NumeroRPSFinal", NumeroRPSFinal)
                    Comm.Parameters.AddWithValue("@NumeroLote", NumeroLote)
                    Comm.Parameters.AddWithValue("@CodEnvioLoteRPS", CodEnvioLoteRPS)
                    Comm.Parameters.AddWithValue("@Evento", Evento.ToString())
                    Comm.Parameters.AddWithValue("@Usuario", Usuario)
                    Comm.Parameters.AddWithValue("@DataHora", DataHora)
                    Comm.ExecuteNonQuery()
                End Using
            End If

        Catch ex As Exception
            MsgBox(String.Format("{0}", ex.Message), MsgBoxStyle.Critical, "Falha!")
        End Try
    End Sub

End Class
End Namespace
