' Loads one user's row from the Senhas table by user name into a Senhas object and exposes
' decrypted views of two stored passwords. RetornaSenhas builds a fresh object, runs a
' parameterized query and copies each column into the matching property. If no row matches, the
' object comes back with type defaults. The two read-only properties decrypt on every read from
' EmailSenha and SenhaSis, so they reflect whatever those fields hold at that moment.
Imports System.Data.SqlClient

Namespace Models
Public Class Senhas

    Public Property IDUsuario As Integer
    Public Property Usuario As String
    Public Property Email As String
    Public Property EmailSenha As String
    Public ReadOnly Property EmailSenhaDescriptografado As String
        Get
            ' Only values prefixed with "$p$" are decrypted. Any other non-empty value yields an
            ' empty string, not the raw text.
            If Not String.IsNullOrWhiteSpace(EmailSenha) AndAlso EmailSenha.StartsWith("$p$") Then
                ' Mid is 1-based, so starting at 4 drops exactly the three prefix characters, for
                ' example "$p$XYZ" passes "XYZ".
                Return Util.Funcoes.DescriptografaSenha(Mid(EmailSenha, 4)) '-- Remove o $p$ para descriptografar
            End If

            Return String.Empty
        End Get
    End Property
    Public Property EmailSmtp As String
    Public Property SSL As Integer
    Public Property EmailAutenticado As Boolean
    Public Property ConfirmaEmail As Boolean
    Public Property CopiaEmail As Boolean
    Public Property PortaEmail As Integer
    Public Property EmailNomeExibicao As String
    Public Property EmailUsuario As String
    Public Property DataDesativacao As Date
    Public Property UsuarioInativo As Boolean
    Public Property SenhaSis As String
    Public ReadOnly Property SenhaUsuarioDescriptografada As String
        Get
            If String.IsNullOrWhiteSpace(SenhaSis) Then
                Return String.Empty
            End If

            ' The decrypted text is trimmed and uppercased, so any comparison against it must use
            ' an uppercased, trimmed input.
            Return Util.Funcoes.DescriptografaSenha(SenhaSis).Trim.ToUpper
        End Get
    End Property
    Public Property NivelLiberacao As Integer
    Public Property AssinaturaEmail As String
    Public Property Smtp As Boolean
    Public Property EmailCopias As String
    Public Property EmailDireto As Boolean
    Public Property EmailCadastro As String

    Public Property GerarEmailToken As String

    Public Shared Function RetornaSenhas(NomeUsuario As String) As Senhas
        ' This object is returned even when no row matches, leaving Integer properties at 0,
        ' strings at Nothing, Booleans at False and DataDesativacao at its default.
        Dim rtn As New Senhas

        ' The command takes its connection from Util.Funcoes.strConn1, and its text is assigned
        ' afterwards.
        Using cmd As New SqlCommand(String.Empty, Util.Funcoes.strConn1)
            ' Column names carry accents (for example Usuário, NívelLiberação) that the property
            ' names drop. They must match the table exactly or the reader lookups below fail.
            cmd.CommandText = "SELECT IDUsuário,
                                      Usuário,
                                      Email,
                                      EmailSenha,
                                      EmailSmtp,
                                      EmailNomeExibição,
                                      SSL,
                                      EmailAutenticado,
                                      ConfirmaEmail,
                                      CopiaEmail,
                                      PortaEmail,
                                      EmailUsuário,
                                      DataDesativação,
                                      UsuárioInativo,
                                      SenhaSis,
                                      NívelLiberação,
                                      AssinaturaEmail,
                                      Smtp,
                                      EmailCópias,
                                      EmailDireto,
                                      EmailCadastro,
                                      GeraEmailToken
                                   FROM Senhas 
                               WHERE Usuário = @nomeUsuario
"

            ' The name is bound as a parameter rather than concatenated into the SQL text.
            cmd.Parameters.AddWithValue("@nomeUsuario", NomeUsuario)

            Using drSenhas As SqlDataReader = cmd.ExecuteReader
                If drSenhas.HasRows Then
                    ' Only the first row is read, so if several rows share the same Usuário, the
                    ' rest are ignored.
                    drSenhas.Read()

                    rtn.IDUsuario = Util.Funcoes.NZ(drSenhas("IDUsuário"), 0)
                    ' Columns read with ToString directly turn DBNull into an empty string rather
                    ' than Nothing.
                    rtn.Usuario = drSenhas("Usuário").ToString
                    rtn.Email = drSenhas("Email").ToString
                    rtn.EmailSenha = drSenhas("EmailSenha").ToString
                    rtn.EmailSmtp = Util.Funcoes.NZ(drSenhas("EmailSmtp"), String.Empty).ToString
                    rtn.EmailNomeExibicao = Util.Funcoes.NZ(drSenhas("EmailNomeExibição"), String.Empty).ToString
                    rtn.SSL = Util.Funcoes.NZ(drSenhas("SSL"), 0)
                    rtn.EmailAutenticado = Util.Funcoes.NZ(drSenhas("EmailAutenticado"), False)
                    rtn.ConfirmaEmail = Util.Funcoes.NZ(drSenhas("ConfirmaEmail"), False)
                    rtn.CopiaEmail = Util.Funcoes.NZ(drSenhas("CopiaEmail"), False)
                    rtn.PortaEmail = Util.Funcoes.NZ(drSenhas("PortaEmail"), 25)
                    rtn.EmailUsuario = drSenhas("EmailUsuário").ToString
                    rtn.DataDesativacao = Util.Funcoes.NZ(drSenhas("DataDesativação"), Date.MinValue)
                    rtn.UsuarioInativo = Util.Funcoes.NZ(drSenhas("UsuárioInativo"), False)
                    rtn.SenhaSis = drSenhas("SenhaSis").ToString
                    rtn.NivelLiberacao = Util.Funcoes.NZ(drSenhas("NívelLiberação"), 0)
                    rtn.AssinaturaEmail = drSenhas("AssinaturaEmail").ToString
                    rtn.Smtp = Util.Funcoes.NZ(drSenhas("Smtp"), False)
                    rtn.EmailCopias = drSenhas("EmailCópias").ToString
                    rtn.EmailDireto = Util.Funcoes.NZ(drSenhas("EmailDireto"), False)
                    rtn.EmailCadastro = drSenhas("EmailCadastro").ToString
                    ' The column is GeraEmailToken while the property is GerarEmailToken. ToString
                    ' runs before NZ here, so a DBNull value is already an empty string at that
                    ' point.
                    rtn.GerarEmailToken = Util.Funcoes.NZ(drSenhas("GeraEmailToken").ToString, "")
                End If
            End Using
        End Using

        Return rtn
    End Function

End Class
End Namespace
