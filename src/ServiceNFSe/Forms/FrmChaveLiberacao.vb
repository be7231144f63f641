Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Asks for the company's release key. A key is registered (stored in ParametrosNFSe.Chave) only
''' when it decrypts to the company's CNPJ, the same rule VerificarChaveLiberacao applies; any
''' other text is refused and nothing is stored.
''' </summary>
Public Class FrmChaveLiberacao
    Inherits Form

    ''' <summary>
    ''' Selects the ParametrosNFSe row that receives the key. The caller must set it before showing
    ''' the form.
    ''' </summary>
    Public Property CodEmpresa As Integer
    ''' <summary>
    ''' Compared as text with what decrypt returns, so its formatting must match exactly for a key
    ''' to be accepted.
    ''' </summary>
    Public Property CNPJEmpresa As String
    ''' <summary>
    ''' Stays False unless a key was stored, so the caller can read it after the dialog closes.
    ''' </summary>
    Public ReadOnly Property Registrou As Boolean

    Friend WithEvents txtChave As New TextBox With {.Location = New Point(12, 36), .Width = 336}
    Friend WithEvents btnRegistrar As New Button With {.Text = "Registrar", .Location = New Point(192, 70)}
    Friend WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(273, 70), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Chave de liberação"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(360, 105)
        Controls.AddRange({New Label With {.Text = "Informe a chave de liberação da empresa:", .Location = New Point(12, 12), .AutoSize = True},
                           txtChave, btnRegistrar, btnCancelar})
        AcceptButton = btnRegistrar
        CancelButton = btnCancelar
    End Sub

    Private Sub btnRegistrar_Click(sender As Object, e As EventArgs) Handles btnRegistrar.Click
        Dim chave As String = txtChave.Text.Trim()
        ' Empty text is refused before decrypt is called.
        If chave = String.Empty OrElse decrypt(chave) <> CNPJEmpresa Then
            MsgBox("Chave de liberação inválida, informe a chave de liberação correta!", vbInformation, "Informação")
            Exit Sub
        End If
        ' Runs on strConn1, which must already be open. The key is stored trimmed, exactly as it
        ' was checked.
        Using cmd As New SqlCommand("UPDATE ParametrosNFSe SET Chave = @Chave WHERE CodEmpresa = @CodEmpresa", strConn1)
            cmd.Parameters.AddWithValue("@Chave", chave)
            cmd.Parameters.AddWithValue("@CodEmpresa", CodEmpresa)
            cmd.ExecuteNonQuery()
        End Using
        ' Writes the backing field, because the property is ReadOnly.
        _Registrou = True
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
