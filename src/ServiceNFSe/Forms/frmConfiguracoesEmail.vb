Imports System.Data.SqlClient
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' The e-mail settings of the logged-in user (vNOMEUsuario) in Senhas, as Models.Senhas reads
''' them for sending: sender, SMTP server, port, encryption, authentication, copies and signature.
''' The password is stored encrypted with the "$p$" mark, and only when it was changed here.
''' </summary>
Public Class frmConfiguracoesEmail
    Inherits Form

    Friend WithEvents txtEmail As New TextBox With {.Location = New Point(150, 12), .Width = 322, .MaxLength = 255}
    Friend WithEvents txtNomeExibicao As New TextBox With {.Location = New Point(150, 40), .Width = 322, .MaxLength = 255}
    Friend WithEvents txtSmtp As New TextBox With {.Location = New Point(150, 68), .Width = 322, .MaxLength = 255}
    ''' <summary>
    ''' 65535 is the highest TCP port, and 25 is the initial value before Load.
    ''' </summary>
    Friend WithEvents nudPorta As New NumericUpDown With {.Location = New Point(150, 96), .Width = 80, .Maximum = 65535, .Value = 25}
    ''' <summary>
    ''' DropDownList allows only the three listed options. The chosen index is the value that is
    ''' stored.
    ''' </summary>
    Friend WithEvents cbxSeguranca As New ComboBox With {.Location = New Point(150, 124), .Width = 160, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents chkEmailAutenticado As New CheckBox With {.Text = "Servidor exige autenticação", .Location = New Point(150, 152), .AutoSize = True}
    Friend WithEvents txtUsuario As New TextBox With {.Location = New Point(150, 178), .Width = 322, .MaxLength = 255}
    ''' <summary>
    ''' The Modified flag of this box decides whether the password column is written at all.
    ''' </summary>
    Friend WithEvents txtSenha As New TextBox With {.Location = New Point(150, 206), .Width = 200, .UseSystemPasswordChar = True}
    Friend WithEvents chkConfirmaEmail As New CheckBox With {.Text = "Solicitar confirmação de leitura", .Location = New Point(150, 234), .AutoSize = True}
    Friend WithEvents chkCopiaEmail As New CheckBox With {.Text = "Enviar cópia para o remetente", .Location = New Point(150, 258), .AutoSize = True}
    Friend WithEvents txtEmailCopias As New TextBox With {.Location = New Point(150, 284), .Width = 322, .MaxLength = 255}
    Friend WithEvents txtAssinatura As New TextBox With {.Location = New Point(150, 312), .Size = New Size(322, 90), .Multiline = True, .ScrollBars = ScrollBars.Vertical, .AcceptsReturn = True}
    Friend WithEvents btnGravar As New Button With {.Text = "Gravar", .Location = New Point(316, 412)}
    Friend WithEvents btnFechar As New Button With {.Text = "Fechar", .Location = New Point(397, 412)}

    Public Sub New()
        Text = "Configurações de E-mail"
        FormBorderStyle = FormBorderStyle.FixedSingle
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        ClientSize = New Size(484, 447)
        ' Maps each label text to its control; the check boxes carry their own text and are left
        ' out.
        Dim rotulos As New Dictionary(Of String, Control) From {
            {"E-mail:", txtEmail}, {"Nome de exibição:", txtNomeExibicao}, {"Servidor SMTP:", txtSmtp}, {"Porta:", nudPorta},
            {"Segurança:", cbxSeguranca}, {"Usuário:", txtUsuario}, {"Senha:", txtSenha}, {"Cópias (separar com ;):", txtEmailCopias},
            {"Assinatura:", txtAssinatura}}
        For Each rotulo In rotulos
            ' Each label goes at the left edge, 3 pixels below its control's Top, so the text
            ' lines up with the box beside it.
            Controls.Add(New Label With {.Text = rotulo.Key, .Location = New Point(12, rotulo.Value.Top + 3), .AutoSize = True})
        Next
        Controls.AddRange({txtEmail, txtNomeExibicao, txtSmtp, nudPorta, cbxSeguranca, chkEmailAutenticado, txtUsuario, txtSenha,
                           chkConfirmaEmail, chkCopiaEmail, txtEmailCopias, txtAssinatura, btnGravar, btnFechar})
        ' The index is the SSL value the senders read: 1 implicit SSL, 2 STARTTLS, other none.
        cbxSeguranca.Items.AddRange({"Nenhuma", "SSL", "STARTTLS"})
    End Sub

    Private Sub frmConfiguracoesEmail_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim senhas As Senhas = Senhas.RetornaSenhas(Funcoes.vNOMEUsuario)
        Text = $"Configurações de E-mail - {Funcoes.vNOMEUsuario}"
        ' A user counts as not found only when both IDUsuario is 0 and Usuario is empty. Gravar is
        ' then disabled, so no UPDATE can run for a missing user.
        If senhas.IDUsuario = 0 AndAlso String.IsNullOrEmpty(senhas.Usuario) Then
            MsgBox($"Usuário {Funcoes.vNOMEUsuario} não encontrado.", vbInformation, "Atenção")
            btnGravar.Enabled = False
            Exit Sub
        End If
        txtEmail.Text = senhas.Email
        txtNomeExibicao.Text = senhas.EmailNomeExibicao
        txtSmtp.Text = senhas.EmailSmtp
        ' Clamped because assigning Value outside Minimum and Maximum throws. For example, -1
        ' becomes 0 and 70000 becomes 65535.
        nudPorta.Value = Math.Min(Math.Max(senhas.PortaEmail, 0), 65535)
        ' SSL values outside 0..2 show as "Nenhuma", so the next save writes 0 for them.
        cbxSeguranca.SelectedIndex = If(senhas.SSL >= 0 AndAlso senhas.SSL <= 2, senhas.SSL, 0)
        chkEmailAutenticado.Checked = senhas.EmailAutenticado
        txtUsuario.Text = senhas.EmailUsuario
        txtSenha.Text = senhas.EmailSenhaDescriptografado
        ' Reset after filling so that only an edit by the user marks the password as changed.
        txtSenha.Modified = False
        chkConfirmaEmail.Checked = senhas.ConfirmaEmail
        chkCopiaEmail.Checked = senhas.CopiaEmail
        txtEmailCopias.Text = senhas.EmailCopias
        txtAssinatura.Text = senhas.AssinaturaEmail
    End Sub

    Private Sub btnGravar_Click(sender As Object, e As EventArgs) Handles btnGravar.Click
        ' Only the e-mail and the SMTP server are required. The other fields may be saved empty.
        If String.IsNullOrWhiteSpace(txtEmail.Text) Then
            MsgBox("Informe o e-mail!", vbInformation, "Atenção")
            txtEmail.Focus()
            Exit Sub
        End If
        If String.IsNullOrWhiteSpace(txtSmtp.Text) Then
            MsgBox("Informe o servidor SMTP!", vbInformation, "Atenção")
            txtSmtp.Focus()
            Exit Sub
        End If

        ' The column names carry accents (EmailNomeExibição, EmailUsuário, EmailCópias, Usuário)
        ' while the parameter names do not. The EmailSenha assignment is added only when the box
        ' was edited, so an untouched password keeps its stored value.
        Using cmd As New SqlCommand("UPDATE Senhas SET Email = @Email, EmailNomeExibição = @EmailNomeExibicao, EmailSmtp = @EmailSmtp,
                                            PortaEmail = @PortaEmail, SSL = @SSL, EmailAutenticado = @EmailAutenticado, EmailUsuário = @EmailUsuario,
                                            ConfirmaEmail = @ConfirmaEmail, CopiaEmail = @CopiaEmail, EmailCópias = @EmailCopias, AssinaturaEmail = @AssinaturaEmail" &
                                    If(txtSenha.Modified, ", EmailSenha = @EmailSenha", "") &
                                    " WHERE Usuário = @Usuario", Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@Email", txtEmail.Text.Trim())
            cmd.Parameters.AddWithValue("@EmailNomeExibicao", txtNomeExibicao.Text.Trim())
            cmd.Parameters.AddWithValue("@EmailSmtp", txtSmtp.Text.Trim())
            ' NumericUpDown.Value is a Decimal, so it is converted to an integer for the column.
            cmd.Parameters.AddWithValue("@PortaEmail", CInt(nudPorta.Value))
            ' SelectedIndex is -1 when nothing is selected; Math.Max turns that into 0
            ' ("Nenhuma").
            cmd.Parameters.AddWithValue("@SSL", Math.Max(cbxSeguranca.SelectedIndex, 0))
            cmd.Parameters.AddWithValue("@EmailAutenticado", chkEmailAutenticado.Checked)
            cmd.Parameters.AddWithValue("@EmailUsuario", txtUsuario.Text.Trim())
            cmd.Parameters.AddWithValue("@ConfirmaEmail", chkConfirmaEmail.Checked)
            cmd.Parameters.AddWithValue("@CopiaEmail", chkCopiaEmail.Checked)
            cmd.Parameters.AddWithValue("@EmailCopias", txtEmailCopias.Text.Trim())
            ' Not trimmed, so the signature keeps its leading spaces and line breaks.
            cmd.Parameters.AddWithValue("@AssinaturaEmail", txtAssinatura.Text)
            If txtSenha.Modified Then
                ' A cleared box stores an empty string with no mark. Otherwise the stored value is
                ' "$p$" followed by the encrypted text, and it is written only when @EmailSenha is
                ' part of the statement.
                cmd.Parameters.AddWithValue("@EmailSenha", If(txtSenha.Text = "", "", "$p$" & Funcoes.CriptografaSenha(txtSenha.Text)))
            End If
            ' Filters by the logged-in user name, the same key Load used.
            cmd.Parameters.AddWithValue("@Usuario", Funcoes.vNOMEUsuario)
            ' No Open call here, so the shared connection must already be open or ExecuteNonQuery
            ' throws.
            cmd.ExecuteNonQuery()
        End Using
        ' Cleared after saving so that a second Gravar without a new edit does not encrypt and
        ' write the password again.
        txtSenha.Modified = False
        MsgBox("Configurações de e-mail gravadas com sucesso.", vbInformation, "Informação")
    End Sub

    Private Sub btnFechar_Click(sender As Object, e As EventArgs) Handles btnFechar.Click
        Close()
    End Sub

End Class
End Namespace
