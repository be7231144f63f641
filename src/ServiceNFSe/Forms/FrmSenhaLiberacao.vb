Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Asks a user with release rights to approve an operation: the user's system password (Senhas)
''' must match and the user's release level must reach the level asked for. Liberado tells the
''' caller the outcome.
''' </summary>
Public Class FrmSenhaLiberacao
    Inherits Form

    ''' <summary>
    ''' The minimum level this approval needs, compared against the user's NivelLiberacao.
    ''' </summary>
    Private ReadOnly _nivel As Enumeradores.NivelLiberacao
    ''' <summary>
    ''' False unless btnLiberar_Click passes every check, so Cancelar or closing leaves it False.
    ''' </summary>
    Public ReadOnly Property Liberado As Boolean

    Friend WithEvents txtUsuario As New TextBox With {.Location = New Point(80, 92), .Width = 268}
    Friend WithEvents txtSenha As New TextBox With {.Location = New Point(80, 120), .Width = 268, .UseSystemPasswordChar = True}
    Friend WithEvents btnLiberar As New Button With {.Text = "Liberar", .Location = New Point(192, 152)}
    Friend WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(273, 152), .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' aviso becomes the text of the top label that explains what is being approved.
    ''' </summary>
    Public Sub New(nivel As Enumeradores.NivelLiberacao, aviso As String)
        _nivel = nivel
        Text = "Solicitação de liberação"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(360, 187)
        Controls.AddRange({New Label With {.Text = aviso, .Location = New Point(12, 12), .Size = New Size(336, 72)},
                           New Label With {.Text = "Usuário:", .Location = New Point(12, 95), .AutoSize = True}, txtUsuario,
                           New Label With {.Text = "Senha:", .Location = New Point(12, 123), .AutoSize = True}, txtSenha,
                           btnLiberar, btnCancelar})
        ' Enter triggers Liberar and Esc triggers Cancelar.
        AcceptButton = btnLiberar
        CancelButton = btnCancelar
    End Sub

    Private Sub btnLiberar_Click(sender As Object, e As EventArgs) Handles btnLiberar.Click
        Dim usuario As Senhas = Senhas.RetornaSenhas(txtUsuario.Text.Trim())
        ' IDUsuario 0 means no user was found. The typed password is trimmed and uppercased before
        ' it is compared, and any level below _nivel in the enum order fails.
        If usuario.IDUsuario = 0 OrElse usuario.UsuarioInativo OrElse
           usuario.SenhaUsuarioDescriptografada <> txtSenha.Text.Trim().ToUpper() OrElse
           usuario.NivelLiberacao < _nivel Then
            MsgBox("Usuário ou senha sem permissão para esta liberação!", vbInformation, "Informação")
            ' The form stays open so the user can try again.
            Exit Sub
        End If
        ' Sets the backing field of the read-only Liberado property.
        _Liberado = True
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
