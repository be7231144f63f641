' Reads and writes company-scoped message templates in the ModeloEmailNFSe table, with the
' EnviaWhatsapp flag keeping WhatsApp templates apart from e-mail ones. Criar builds an unsaved
' instance, Validar checks it, and AplicarMudancas then inserts or updates it according to
' CodInterno; AplicarMudancas saves without calling Validar, so callers run the check first.
' Encontrar and EncontrarTodos rebuild instances from rows filtered by company and flag. Every
' command runs on the shared Util.Funcoes.strConn1 connection, and none of these methods opens or
' closes it, so it must already be open. Validar and AplicarMudancas report failures through
' _ultimoErro instead of throwing.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Models
    Public Class ModeloEmail

        ''' <summary>
        ''' Holds the message of the last failure caught by Validar or AplicarMudancas. Successful
        ''' calls do not clear it, so it can still hold an older message.
        ''' </summary>
        Private _ultimoErro As String

        Public Property CodInterno As Integer
        Public Property CodEmpresa As Integer
        Public Property CodModelo As Integer
        Public Property Nome As String
        ''' <summary>
        ''' Persisted as the enum's integer value and cast back to the enum when loaded.
        ''' </summary>
        Public Property Processo As Enumeradores.ProcessoEmailWhatsapp
        Public Property Padrao As Boolean
        Public Property Assunto As String
        Public Property MensagemEmail As String
        Public Property IncluirAssinatura As String
        Public Property Ativo As Boolean
        Public Property UsuarioCriacao As String
        Public Property UsuarioAlteracao As String
        Public Property DataHoraCriacao As DateTime
        Public Property DataHoraAlteracao As DateTime

        ''' <summary>
        ''' Every lookup filters on this flag. Validar also waives the Assunto requirement when it
        ''' is set.
        ''' </summary>
        Public Property EnviaWhatsapp As Boolean

        ''' <summary>
        ''' CodInterno -1 marks the instance as unsaved, so AplicarMudancas will insert it.
        ''' CodModelo is set one above the company's highest stored code at the moment Criar runs.
        ''' If the highest is 7 the new code is 8, and with no rows it is 1. Two instances created
        ''' before either is saved therefore get the same CodModelo.
        ''' </summary>
        Public Shared Function Criar(codEmpresa As Integer,
                                     nome As String,
                                     processo As Enumeradores.ProcessoEmailWhatsapp,
                                     padrao As Boolean,
                                     assunto As String,
                                     mensagemEmail As String,
                                     incluirAssinatura As String,
                                     ativo As Boolean,
                                     nomeUsuario As String,
                                     enviaWhatsapp As Boolean) As ModeloEmail

            ' A single timestamp is taken so the creation and alteration stamps start out
            ' identical.
            Dim dataCriacao As DateTime = Date.Now

            Return New ModeloEmail() With {.CodInterno = -1,
                                           .CodEmpresa = codEmpresa,
                                           .CodModelo = RecuperarUltimoCodigoModelo(codEmpresa) + 1,
                                           .Nome = nome,
                                           .Processo = processo,
                                           .Padrao = padrao,
                                           .Assunto = assunto,
                                           .MensagemEmail = mensagemEmail,
                                           .IncluirAssinatura = incluirAssinatura,
                                           .Ativo = ativo,
                                           .UsuarioCriacao = nomeUsuario,
                                           .UsuarioAlteracao = nomeUsuario,
                                           .DataHoraCriacao = dataCriacao,
                                           .DataHoraAlteracao = dataCriacao,
                                           .EnviaWhatsapp = enviaWhatsapp}

        End Function

        ''' <summary>
        ''' Returns the company's highest CodModelo, or 0 when the company has no templates or the
        ''' stored value is NULL.
        ''' </summary>
        Private Shared Function RecuperarUltimoCodigoModelo(codEmpresa As Integer) As Integer
            Try

                Dim ultimoCodModelo As Integer = 0

                Dim query As String =
                    "SELECT TOP 1 CodModelo
                           FROM ModeloEmailNFSe
                           WHERE CodEmpresa = @CodEmpresa
                           ORDER BY CodModelo DESC "

                ' Ordering descending and taking the top row gives the maximum code without an
                ' aggregate.
                Using sqlComando = New SqlClient.SqlCommand(query, Util.Funcoes.strConn1)
                    sqlComando.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = codEmpresa

                    Using dr = sqlComando.ExecuteReader()
                        If dr.HasRows Then
                            dr.Read()
                            ' The DBNull test is needed because converting DBNull.Value to Integer
                            ' would throw.
                            ultimoCodModelo = If(dr("CodModelo") Is DBNull.Value, 0, dr("CodModelo"))
                        End If
                    End Using
                End Using

                Return ultimoCodModelo

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns all templates of the company whose EnviaWhatsapp matches, active and inactive
        ''' alike. The list is empty when nothing matches. No ORDER BY is given, so row order is
        ''' whatever the server returns.
        ''' </summary>
        Public Shared Function EncontrarTodos(codEmpresa As Integer, enviaWhatsapp As Boolean) As List(Of ModeloEmail)
            Try

                Dim listaModelos As New List(Of ModeloEmail)

                Dim query As String =
                    "SELECT CodInterno,
                                  CodEmpresa,
                                  CodModelo,
                                  Nome,
                                  Processo,
                                  Padrao,
                                  Assunto,
                                  MensagemEmail,
                                  IncluirAssinatura,
                                  Ativo,
                                  UsuarioCriacao,
                                  UsuarioAlteracao,
                                  DataHoraCriacao,
                                  DataHoraAlteracao,
                                  EnviaWhatsapp
                           FROM ModeloEmailNFSe
                           WHERE CodEmpresa = @CodEmpresa
                           AND EnviaWhatsapp = @EnviaWhatsapp"

                Using sqlComando = New SqlClient.SqlCommand(query, Util.Funcoes.strConn1)
                    sqlComando.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = codEmpresa
                    sqlComando.Parameters.Add("@EnviaWhatsapp", SqlDbType.Int).Value = enviaWhatsapp

                    Using dr = sqlComando.ExecuteReader()
                        If dr.HasRows Then

                            While dr.Read()
                                ' Each column is converted late-bound into its property, so a NULL
                                ' in any of these columns fails the conversion and the exception
                                ' propagates.
                                listaModelos.Add(New ModeloEmail() With {.CodInterno = dr("CodInterno"),
                                                                         .CodEmpresa = dr("CodEmpresa"),
                                                                         .CodModelo = dr("CodModelo"),
                                                                         .Nome = dr("Nome"),
                                                                         .Processo = CType(dr("Processo"), Enumeradores.ProcessoEmailWhatsapp),
                                                                         .Padrao = dr("Padrao"),
                                                                         .Assunto = dr("Assunto"),
                                                                         .MensagemEmail = dr("MensagemEmail"),
                                                                         .IncluirAssinatura = dr("IncluirAssinatura"),
                                                                         .Ativo = dr("Ativo"),
                                                                         .UsuarioCriacao = dr("UsuarioCriacao"),
                                                                         .UsuarioAlteracao = dr("UsuarioAlteracao"),
                                                                         .DataHoraCriacao = dr("DataHoraCriacao"),
                                                                         .DataHoraAlteracao = dr("DataHoraAlteracao"),
                                                                         .EnviaWhatsapp = dr("EnviaWhatsapp")})
                            End While
                        End If
                    End Using
                End Using

                Return listaModelos

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Exposes _ultimoErro as Object, and only inside the assembly, so callers read the message
        ''' after a False or 0 result.
        ''' </summary>
        Friend Function UltimoErro() As Object
            Return _ultimoErro
        End Function

        ''' <summary>
        ''' Returns the saved CodInterno, or 0 on any failure with the message kept in _ultimoErro.
        ''' The new identity returned by Inserir is written back into CodInterno, so a second call
        ''' on the same instance updates the row instead of inserting it again.
        ''' </summary>
        Public Function AplicarMudancas() As Integer
            Try
                ' Any value of 0 or below, including the -1 set by Criar, counts as not yet
                ' stored.
                If Me.CodInterno <= 0 Then
                    Me.CodInterno = Me.Inserir()
                Else
                    Me.Atualizar()
                End If

                Return Me.CodInterno

            Catch ex As Exception
                ' Exceptions from Inserir or Atualizar are turned into this return value, so a
                ' caller that ignores the 0 never sees the error.
                _ultimoErro = ex.Message
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Returns the single matching template, or Nothing when no row matches. The company code
        ''' arrives as a String but is bound to an Int parameter, so it must hold an integer value.
        ''' </summary>
        Public Shared Function Encontrar(codInterno As Integer, codEmpresa As String, enviaWhatsapp As Boolean) As ModeloEmail
            Try

                Dim modeloEmail As ModeloEmail = Nothing

                ' EnviaWhatsapp is not selected because the WHERE clause already pins it to the
                ' argument.
                Dim query As String =
                    "SELECT CodInterno,
                                  CodEmpresa,
                                  CodModelo,
                                  Nome,
                                  Processo,
                                  Padrao,
                                  Assunto,
                                  MensagemEmail,
                                  IncluirAssinatura,
                                  Ativo,
                                  UsuarioCriacao,
                                  UsuarioAlteracao,
                                  DataHoraCriacao,
                                  DataHoraAlteracao
                           FROM ModeloEmailNFSe
                           WHERE CodInterno = @CodInterno
                             AND CodEmpresa = @CodEmpresa
                             AND EnviaWhatsapp = @EnviaWhatsapp"

                Using sqlComando = New SqlClient.SqlCommand(query, Util.Funcoes.strConn1)
                    sqlComando.Parameters.Add("@CodInterno", SqlDbType.Int).Value = codInterno
                    sqlComando.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = codEmpresa
                    sqlComando.Parameters.Add("@EnviaWhatsapp", SqlDbType.Int).Value = enviaWhatsapp

                    Using dr = sqlComando.ExecuteReader()
                        If dr.HasRows Then

                            dr.Read()
                            ' Only the first row is read; the CodInterno filter is expected to
                            ' match at most one row.
                            modeloEmail = New ModeloEmail() With {.CodInterno = dr("CodInterno"),
                                                                 .CodEmpresa = dr("CodEmpresa"),
                                                                 .CodModelo = dr("CodModelo"),
                                                                 .Nome = dr("Nome"),
                                                                 .Processo = CType(dr("Processo"), Enumeradores.ProcessoEmailWhatsapp),
                                                                 .Padrao = dr("Padrao"),
                                                                 .Assunto = dr("Assunto"),
                                                                 .MensagemEmail = dr("MensagemEmail"),
                                                                 .IncluirAssinatura = dr("IncluirAssinatura"),
                                                                 .Ativo = dr("Ativo"),
                                                                 .UsuarioCriacao = dr("UsuarioCriacao"),
                                                                 .UsuarioAlteracao = dr("UsuarioAlteracao"),
                                                                 .DataHoraCriacao = dr("DataHoraCriacao"),
                                                                 .DataHoraAlteracao = dr("DataHoraAlteracao"),
                                                                 .EnviaWhatsapp = enviaWhatsapp}
                        End If
                    End Using
                End Using

                Return modeloEmail

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Writes every column, including CodModelo and the creation fields, and returns the
        ''' identity the database assigned. It does not set CodInterno itself; AplicarMudancas does
        ''' that. Exceptions are not caught here, so direct callers receive them unchanged.
        ''' </summary>
        Public Function Inserir() As Integer
            Dim ultimoCodigoInserido As Integer = -1

            ' OUTPUT INSERTED.CodInterno makes the insert return the new key in the same round
            ' trip.
            Dim query As String =
                "INSERT INTO ModeloEmailNFSe(CodEmpresa
                                                  ,CodModelo
                                                  ,Nome
                                                  ,Processo
                                                  ,Padrao
                                                  ,Assunto
                                                  ,MensagemEmail
                                                  ,IncluirAssinatura
                                                  ,Ativo
                                                  ,UsuarioCriacao
                                                  ,UsuarioAlteracao
                                                  ,DataHoraCriacao
                                                  ,DataHoraAlteracao
                                                  ,EnviaWhatsapp)
                       OUTPUT INSERTED.CodInterno
                       VALUES(@CodEmpresa
                             ,@CodModelo
                             ,@Nome
                             ,@Processo
                             ,@Padrao
                             ,@Assunto
                             ,@MensagemEmail
                             ,@IncluirAssinatura
                             ,@Ativo
                             ,@UsuarioCriacao
                             ,@UsuarioAlteracao
                             ,@DataHoraCriacao
                             ,@DataHoraAlteracao
                             ,@EnviaWhatsapp)"

            Using sqlComando = New SqlClient.SqlCommand(query, Util.Funcoes.strConn1)
                sqlComando.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = CodEmpresa
                sqlComando.Parameters.Add("@CodModelo", SqlDbType.Int).Value = CodModelo
                sqlComando.Parameters.Add("@Nome", SqlDbType.NVarChar).Value = Nome
                ' The enum is bound by its integer value to match the Int column.
                sqlComando.Parameters.Add("@Processo", SqlDbType.Int).Value = CInt(Processo)
                sqlComando.Parameters.Add("@Padrao", SqlDbType.Bit).Value = Padrao
                sqlComando.Parameters.Add("@Assunto", SqlDbType.NVarChar).Value = Assunto
                sqlComando.Parameters.Add("@MensagemEmail", SqlDbType.NVarChar).Value = MensagemEmail
                sqlComando.Parameters.Add("@IncluirAssinatura", SqlDbType.NVarChar).Value = IncluirAssinatura
                sqlComando.Parameters.Add("@Ativo", SqlDbType.Bit).Value = Ativo
                sqlComando.Parameters.Add("@UsuarioCriacao", SqlDbType.NVarChar).Value = UsuarioCriacao
                sqlComando.Parameters.Add("@UsuarioAlteracao", SqlDbType.NVarChar).Value = UsuarioAlteracao
                sqlComando.Parameters.Add("@DataHoraCriacao", SqlDbType.DateTime).Value = DataHoraCriacao
                sqlComando.Parameters.Add("@DataHoraAlteracao", SqlDbType.DateTime).Value = DataHoraAlteracao
                sqlComando.Parameters.Add("@EnviaWhatsapp", SqlDbType.Bit).Value = EnviaWhatsapp

                ' ExecuteScalar yields the first column of the first row, which here is the OUTPUT
                ' value.
                ultimoCodigoInserido = sqlComando.ExecuteScalar()

            End Using

            Return ultimoCodigoInserido

        End Function

        ''' <summary>
        ''' Overwrites only the editable fields of the row with this CodInterno. CodEmpresa,
        ''' CodModelo, the creation user and time, and EnviaWhatsapp are never written, so changing
        ''' them on a loaded instance has no effect on the database. UsuarioAlteracao and
        ''' DataHoraAlteracao are saved as they stand, so the caller must refresh them beforehand.
        ''' When no row matches, nothing changes and no error is raised.
        ''' </summary>
        Public Sub Atualizar()
            Dim query As String =
                "UPDATE ModeloEmailNFSe
                       SET Nome = @Nome
                          ,Processo = @Processo
                          ,Padrao = @Padrao
                          ,Assunto = @Assunto
                          ,MensagemEmail = @MensagemEmail
                          ,IncluirAssinatura = @IncluirAssinatura
                          ,Ativo = @Ativo
                          ,UsuarioAlteracao = @UsuarioAlteracao
                          ,DataHoraAlteracao = @DataHoraAlteracao
                       WHERE CodInterno = @CodInterno"

            Using sqlComando = New SqlClient.SqlCommand(query, Util.Funcoes.strConn1)
                sqlComando.Parameters.Add("@CodInterno", SqlDbType.Int).Value = CodInterno
                sqlComando.Parameters.Add("@Nome", SqlDbType.NVarChar).Value = Nome
                sqlComando.Parameters.Add("@Processo", SqlDbType.Int).Value = CInt(Processo)
                sqlComando.Parameters.Add("@Padrao", SqlDbType.Bit).Value = Padrao
                sqlComando.Parameters.Add("@Assunto", SqlDbType.NVarChar).Value = Assunto
                sqlComando.Parameters.Add("@MensagemEmail", SqlDbType.NVarChar).Value = MensagemEmail
                sqlComando.Parameters.Add("@IncluirAssinatura", SqlDbType.NVarChar).Value = IncluirAssinatura
                sqlComando.Parameters.Add("@Ativo", SqlDbType.Bit).Value = Ativo
                sqlComando.Parameters.Add("@UsuarioAlteracao", SqlDbType.NVarChar).Value = UsuarioAlteracao
                sqlComando.Parameters.Add("@DataHoraAlteracao", SqlDbType.DateTime).Value = DataHoraAlteracao

                sqlComando.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Deletes by CodInterno alone, without checking the company or flag. The instance keeps
        ''' its CodInterno afterwards, so a later AplicarMudancas goes to Atualizar and affects no
        ''' row.
        ''' </summary>
        Public Sub Remover()
            Dim query As String =
                "DELETE FROM  ModeloEmailNFSe
                       WHERE CodInterno = @CodInterno"

            Using sqlComando = New SqlClient.SqlCommand(query, Util.Funcoes.strConn1)
                sqlComando.Parameters.Add("@CodInterno", SqlDbType.Int).Value = CodInterno

                sqlComando.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Returns True when no other template of the same company, process and channel is already
        ''' marked as default. Other templates are excluded by CodModelo rather than CodInterno. If
        ''' template 3 is the default for a process and template 5 asks to become default, the count
        ''' is 1 and the result is False.
        ''' </summary>
        Private Function ValidarModelosPadrao() As Boolean
            Dim query As String =
                "SELECT COUNT(*) as Qtd
                       FROM ModeloEmailNFSe
                       WHERE CodEmpresa = @CodEmpresa
                         AND CodModelo <> @CodModelo
                         AND Processo = @Processo
                         AND Padrao = @Padrao
                         AND EnviaWhatsapp = @EnviaWhatsapp"

            Using sqlComando = New SqlClient.SqlCommand(query, Util.Funcoes.strConn1)
                sqlComando.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = CodEmpresa
                sqlComando.Parameters.Add("@CodModelo", SqlDbType.Int).Value = CodModelo
                sqlComando.Parameters.Add("@Processo", SqlDbType.Int).Value = Processo
                ' Fixed to True so the query counts only templates marked as default, whatever
                ' this instance's Padrao holds.
                sqlComando.Parameters.Add("@Padrao", SqlDbType.Int).Value = True
                sqlComando.Parameters.Add("@EnviaWhatsapp", SqlDbType.Bit).Value = EnviaWhatsapp

                ' The scalar count is compared late-bound with 0; any existing default makes the
                ' result False.
                Return (sqlComando.ExecuteScalar = 0)

            End Using
        End Function

        ''' <summary>
        ''' Checks the rules in order and stops at the first failure, storing its message in
        ''' _ultimoErro and returning False. Besides checking, it can change the instance: an
        ''' inactive template loses its Padrao flag.
        ''' </summary>
        Public Function Validar() As Boolean
            Try
                If String.IsNullOrWhiteSpace(Me.Nome) Then
                    Throw New Exception("Descrição é uma informação obrigatória.")
                End If

                ' A negative Processo is read as no process chosen.
                If Me.Processo < 0 Then
                    Throw New Exception("É necessário selecionar o processo onde o modelo será utilizado.")
                End If

                ' Content rules and the single-default rule apply only to active templates.
                If Me.Ativo Then

                    ' The subject is required only for e-mail templates, since WhatsApp messages
                    ' are sent without one.
                    If String.IsNullOrWhiteSpace(Me.Assunto) And Not Me.EnviaWhatsapp _
                    Then
                        Throw New Exception("Assunto é uma informação obrigatória.")
                    End If

                    If String.IsNullOrWhiteSpace(Me.MensagemEmail) Then
                        Throw New Exception("Mensagem é uma informação obrigatória.")
                    End If

                    ' AndAlso means the database is queried only when this template asks to be the
                    ' default.
                    If Me.Padrao AndAlso Not ValidarModelosPadrao() Then
                        Throw New Exception("Já existe um modelo de e-mail padrão para este processo.")
                    End If
                Else
                    ' An inactive template cannot remain the default, so the flag is cleared here
                    ' before saving.
                    Me.Padrao = False
                End If

            Catch ex As Exception
                _ultimoErro = ex.Message
                Return False
            End Try

            Return True
        End Function

    End Class
End Namespace
