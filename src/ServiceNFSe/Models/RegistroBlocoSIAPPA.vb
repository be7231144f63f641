Namespace Models
''' <summary>
''' Holds one row of RegistrosBlocoSIAPPA. The instance loaders fill the properties from the first
''' row that matches a filter chosen per service. The shared methods write a record's key onto an
''' RPS row or write its fields back to its own row.
''' </summary>
Public Class RegistroBlocoSIAPPA
    Public Property Bloco As Integer
    Public Property SequenciaRegistro As Integer
    ''' <summary>
    ''' It is typed as Object, and the value is used unchanged as the CodigoValidacao key in
    ''' AtualizarRegistroBlocoSIAPPA's WHERE clause.
    ''' </summary>
    Public Property CodigoValidacao As Object = ""
    Public Property NumeroNfse As Integer
    Public Property CodigoEspecie As Integer
    Public Property AtividadeNfse As Integer
    Public Property MesApuracao As Integer
    Public Property AnoApuracao As Integer
    Public Property StatusSeq As Boolean

    ''' <summary>
    ''' Loads at once without an RPS identification. For ConsultarNfsePorRps or CancelarNfse this
    ''' always throws the missing-number exception. For a service other than the three handled
    ''' services, the first row for the company is read with no further filter.
    ''' </summary>
    Public Sub New(servico As Enumeradores.Servicos, codEmpresa As Integer)
        CarregarConfiguracoesSIAPPA(servico, codEmpresa)
    End Sub

    ''' <summary>
    ''' StatusSeq is not reset here; it keeps the Boolean default of False.
    ''' </summary>
    Public Sub New()
        InicializarConfiguracoesSIAPPA()
    End Sub

    ''' <summary>
    ''' Stores the block, sequence and validation code on the RPS row identified by company, number
    ''' and series. The later consult and cancel lookups find the block record through exactly these
    ''' columns. The command uses strConn2 with the shared vTRANSACAO, so it commits or rolls back
    ''' together with whatever else that transaction contains.
    ''' </summary>
    Public Shared Sub VincularRegistroBlocoSIAPPANoRPS(codEmpresa As Integer, numeroRPS As String, serieRPS As String, blocoSIAPPA As String, sequenciaRegistroSIAPPA As String, codigoValidacaoSIAPPA As String)
        Try
            Using Comm As New SqlClient.SqlCommand
                Comm.CommandText = "UPDATE RPS
                                          SET BlocoSIAPPA             = @BlocoSIAPPA
                                             ,SequenciaRegistroSIAPPA = @SequenciaRegistroSIAPPA
                                             ,CodigoValidacaoSIAPPA   = @CodigoValidacaoSIAPPA                                             
                                       WHERE CodEmpresa = @CodEmpresa
                                         AND NumeroRPS  = @NumeroRPS
                                         AND SerieRPS   = @SerieRPS"
                Comm.Connection = Util.Funcoes.strConn2
                Comm.Transaction = Util.Funcoes.vTRANSACAO
                Comm.Parameters.AddWithValue("@BlocoSIAPPA", blocoSIAPPA)
                Comm.Parameters.AddWithValue("@SequenciaRegistroSIAPPA", sequenciaRegistroSIAPPA)
                Comm.Parameters.AddWithValue("@CodigoValidacaoSIAPPA", codigoValidacaoSIAPPA)
                Comm.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                Comm.Parameters.AddWithValue("@NumeroRPS", numeroRPS)
                Comm.Parameters.AddWithValue("@SerieRPS", serieRPS)
                Comm.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Matches the row by company plus the Bloco, SequenciaRegistro and CodigoValidacao already
    ''' held by registroSIAPPA, so those must come from a prior load. If nothing matches, zero rows
    ''' change and no error is raised. The command runs on strConn1 inside vTRANSACAO.
    ''' </summary>
    Public Shared Sub AtualizarRegistroBlocoSIAPPA(codEmpresa As Integer, registroSIAPPA As RegistroBlocoSIAPPA)
        Try
            Using Comm As New SqlClient.SqlCommand
                Comm.CommandText = "UPDATE RegistrosBlocoSIAPPA
                                          SET NumeroNfse    = @NumeroNfse
                                             ,CodigoEspecie = @CodigoEspecie
                                             ,AtividadeNfse = @AtividadeNfse
                                             ,MesApuracao   = @MesApuracao
                                             ,AnoApuracao   = @AnoApuracao
                                             ,StatusSeq     = @StatusSeq

                                       WHERE CodEmpresa     = @CodEmpresa
                                         AND Bloco             = @Bloco
                                         AND SequenciaRegistro = @SequenciaRegistro
                                         AND CodigoValidacao   = @CodigoValidacao"
                Comm.Connection = Util.Funcoes.strConn1
                Comm.Transaction = Util.Funcoes.vTRANSACAO
                Comm.Parameters.AddWithValue("@NumeroNfse", registroSIAPPA.NumeroNfse)
                Comm.Parameters.AddWithValue("@CodigoEspecie", registroSIAPPA.CodigoEspecie)
                Comm.Parameters.AddWithValue("@AtividadeNfse", registroSIAPPA.AtividadeNfse)
                Comm.Parameters.AddWithValue("@MesApuracao", registroSIAPPA.MesApuracao)
                Comm.Parameters.AddWithValue("@AnoApuracao", registroSIAPPA.AnoApuracao)
                Comm.Parameters.AddWithValue("@StatusSeq", registroSIAPPA.StatusSeq)
                Comm.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                Comm.Parameters.AddWithValue("@Bloco", registroSIAPPA.Bloco)
                Comm.Parameters.AddWithValue("@SequenciaRegistro", registroSIAPPA.SequenciaRegistro)
                Comm.Parameters.AddWithValue("@CodigoValidacao", registroSIAPPA.CodigoValidacao)

                Comm.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The NFS-e verification code travels in the identificacaoRPS parameter and is compared with
    ''' rps.CodigoVerificacao.
    ''' </summary>
    Public Sub CarregarConfiguracoesSIAPPA_Cancelamento(codEmpresa As Integer, codigoVerificacaoRPS As String)
        Try
            CarregarConfiguracoesSIAPPA(Enumeradores.Servicos.CancelarNfse, codEmpresa, codigoVerificacaoRPS)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub CarregarConfiguracoesSIAPPA_Consulta(codEmpresa As Integer, numeroRPS As Integer, numeroLote As String)
        Try
            CarregarConfiguracoesSIAPPA(Enumeradores.Servicos.ConsultarNfsePorRps, codEmpresa, numeroRPS, numeroLote)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub CarregarConfiguracoesSIAPPA_Emissao(codEmpresa As Integer)
        Try
            CarregarConfiguracoesSIAPPA(Enumeradores.Servicos.GerarNfse, codEmpresa)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds one SELECT per service and fills this instance from the first returned row. It raises
    ''' an exception when no row matches or when a required identification is blank.
    ''' </summary>
    Private Sub CarregarConfiguracoesSIAPPA(servico As Enumeradores.Servicos, codEmpresa As Integer, Optional identificacaoRPS As String = "", Optional numeroLote As String = "")
        Try
            ' codEmpresa is an Integer, so it is formatted straight into the SQL text, while the
            ' RPS identifiers are bound as parameters further down.
            Dim sql = String.Format("Select Bloco,
                                                                 SequenciaRegistro,
                                                                 CodigoValidacao,
                                                                 NumeroNfse,
                                                                 CodigoEspecie,
                                                                 AtividadeNfse,
                                                                 MesApuracao,
                                                                 AnoApuracao,
                                                                 StatusSeq
                                                          From RegistrosBlocoSIAPPA
                                                          Where CodEmpresa = {0}", codEmpresa)

            If servico = Enumeradores.Servicos.GerarNfse Then
                ' For emission it picks the unused record (StatusSeq = 0) with the lowest
                ' SequenciaRegistro for the company. For example, unused sequences 5 and 7 yield
                ' the row with 5. The MIN is taken across all blocks, so several blocks sharing
                ' that sequence can match, and only the first is read.
                sql &= String.Format("{0}  And StatusSeq = 0 {1}  And SequenciaRegistro = (select MIN(SequenciaRegistro) from RegistrosBlocoSIAPPA where StatusSeq = 0 and CodEmpresa = {2})", vbNewLine, vbNewLine, codEmpresa)
            ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                If String.IsNullOrWhiteSpace(identificacaoRPS) Then
                    Throw New Exception("Não foi informado o Número do RPS.")
                End If

                ' Keeps only the block record linked to the RPS with the given number and lot.
                ' Spaces are removed from the block-table values before they are compared with the
                ' values stored on the RPS.
                sql &= String.Format("{0}  And exists (select 'S'
                                                             from rps 
                                                             where rps.BlocoSIAPPA = REPLACE(RegistrosBlocoSIAPPA.Bloco, ' ', '')
				                                               and rps.SequenciaRegistroSIAPPA = REPLACE(RegistrosBlocoSIAPPA.SequenciaRegistro, ' ', '')
				                                               and rps.CodigoValidacaoSIAPPA = REPLACE(RegistrosBlocoSIAPPA.CodigoValidacao, ' ', '')
				                                               and rps.CodEmpresa = {1} 
			                                                   and rps.NumeroRPS = @IdentificacaoRPS 
			                                                   and rps.NumeroLote = @NumeroLote)", vbNewLine, codEmpresa)
            ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                If String.IsNullOrWhiteSpace(identificacaoRPS) Then
                    Throw New Exception("Não foi informado o código de verificação da NFS-e.")
                End If

                ' Cancellation accepts only records already used (StatusSeq = 1) and linked to the
                ' RPS whose CodigoVerificacao matches.
                sql &= String.Format("{0}  And StatusSeq = 1 {1}  
                                                           And exists (select 'S'
                                                                       from rps 
                                                                       where rps.BlocoSIAPPA = REPLACE(RegistrosBlocoSIAPPA.Bloco, ' ', '')
				                                                         and rps.SequenciaRegistroSIAPPA = REPLACE(RegistrosBlocoSIAPPA.SequenciaRegistro, ' ', '')
				                                                         and rps.CodigoValidacaoSIAPPA = REPLACE(RegistrosBlocoSIAPPA.CodigoValidacao, ' ', '')
				                                                         and rps.CodEmpresa = {2} 
			                                                             and rps.CodigoVerificacao = @IdentificacaoRPS)", vbNewLine, vbNewLine, codEmpresa)
            End If

            Using Comm As New SqlClient.SqlCommand
                Comm.CommandText = sql
                Comm.Connection = Util.Funcoes.strConn1
                If servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                    Comm.Parameters.AddWithValue("@IdentificacaoRPS", identificacaoRPS)
                    Comm.Parameters.AddWithValue("@NumeroLote", numeroLote)
                ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                    Comm.Parameters.AddWithValue("@IdentificacaoRPS", identificacaoRPS)
                End If
                Using dr = Comm.ExecuteReader
                    ' Only the first row is consumed; ordering is not specified, so with several
                    ' matches which one is read depends on the database.
                    If dr.HasRows Then
                        dr.Read()
                        Bloco = Util.Funcoes.NZ(dr("Bloco"), 0)
                        SequenciaRegistro = Util.Funcoes.NZ(dr("SequenciaRegistro"), 0)
                        CodigoValidacao = Util.Funcoes.NZ(dr("CodigoValidacao"), "")
                        NumeroNfse = Util.Funcoes.NZ(dr("NumeroNfse"), 0)
                        CodigoEspecie = Util.Funcoes.NZ(dr("CodigoEspecie"), 0)
                        AtividadeNfse = Util.Funcoes.NZ(dr("AtividadeNfse"), 0)
                        MesApuracao = Util.Funcoes.NZ(dr("MesApuracao"), 0)
                        AnoApuracao = Util.Funcoes.NZ(dr("AnoApuracao"), 0)
                        StatusSeq = Util.Funcoes.NZ(dr("StatusSeq"), False)
                    Else
                        Throw New System.Exception("Não foi possível recuperar as informações do bloco SIAPPA, verifique se os arquivos foram importados corretamente ou se o RPS foi vinculado corretamente")
                    End If
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' StatusSeq is left untouched, so an instance reused after a load keeps its previous status.
    ''' </summary>
    Public Sub InicializarConfiguracoesSIAPPA()
        Bloco = 0
        SequenciaRegistro = 0
        CodigoValidacao = ""
        NumeroNfse = 0
        CodigoEspecie = 0
        AtividadeNfse = 0
        MesApuracao = 0
        AnoApuracao = 0
    End Sub
End Class
End Namespace
