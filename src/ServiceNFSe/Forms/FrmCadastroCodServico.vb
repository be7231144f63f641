Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Registers, changes or deletes a service code of the LC 116 list (TipoServiços: Código,
''' Descrição). Typing a stored code brings its description and allows deleting it.
''' </summary>
Public Class FrmCadastroCodServico
    Inherits Form

    Friend WithEvents MtxtCodigo As New MaskedTextBox With {.Location = New Point(90, 12), .Width = 100}
    Friend WithEvents TxtDescricao As New TextBox With {.Location = New Point(90, 40), .Width = 382, .MaxLength = 255}
    ''' <summary>
    ''' Starts disabled. TextChanged enables it as soon as the code box holds non-blank text.
    ''' </summary>
    Friend WithEvents BtnGravar As New Button With {.Text = "Gravar", .Location = New Point(235, 72), .Enabled = False}
    ''' <summary>
    ''' Enabled only after Leave finds the typed code in TipoServiços, or when a caller enables it
    ''' directly before showing the form.
    ''' </summary>
    Friend WithEvents BtnEliminar As New Button With {.Text = "Eliminar", .Location = New Point(316, 72), .Enabled = False}
    Friend WithEvents BtnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(397, 72), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Cadastro de código de serviço"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(484, 107)
        Controls.AddRange({New Label With {.Text = "Código:", .Location = New Point(12, 15), .AutoSize = True}, MtxtCodigo,
                           New Label With {.Text = "Descrição:", .Location = New Point(12, 43), .AutoSize = True}, TxtDescricao,
                           BtnGravar, BtnEliminar, BtnCancelar})
        CancelButton = BtnCancelar
    End Sub

    ''' <summary>
    ''' Returns True when a row with the trimmed code exists. The code is sent as a string parameter
    ''' on strConn1, which must already be open.
    ''' </summary>
    Private Function CodigoCadastrado() As Boolean
        Using cmd As New SqlCommand("SELECT COUNT(1) FROM TipoServiços WHERE Código = @Codigo", Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@Codigo", MtxtCodigo.Text.Trim())
            Return CInt(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    Private Sub MtxtCodigo_TextChanged(sender As Object, e As EventArgs) Handles MtxtCodigo.TextChanged
        ' Only the code is needed to enable saving. An empty description is caught later by
        ' BtnGravar_Click.
        BtnGravar.Enabled = Not String.IsNullOrWhiteSpace(MtxtCodigo.Text)
    End Sub

    Private Sub MtxtCodigo_Leave(sender As Object, e As EventArgs) Handles MtxtCodigo.Leave
        If String.IsNullOrWhiteSpace(MtxtCodigo.Text) Then
            BtnEliminar.Enabled = False
            Exit Sub
        End If
        ' ExecuteScalar returns Nothing when no row matches, which keeps Eliminar disabled and
        ' leaves the typed description as is. A matching row with a NULL Descrição returns DBNull,
        ' which enables Eliminar, and NZ turns it into an empty description.
        Using cmd As New SqlCommand("SELECT Descrição FROM TipoServiços WHERE Código = @Codigo", Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@Codigo", MtxtCodigo.Text.Trim())
            Dim descricao = cmd.ExecuteScalar()
            BtnEliminar.Enabled = descricao IsNot Nothing
            If descricao IsNot Nothing Then TxtDescricao.Text = Funcoes.NZ(descricao, String.Empty).ToString()
        End Using
    End Sub

    Private Sub BtnGravar_Click(sender As Object, e As EventArgs) Handles BtnGravar.Click
        If String.IsNullOrWhiteSpace(MtxtCodigo.Text) Then
            MsgBox("Informe o código do serviço!", vbInformation, "Informação")
            MtxtCodigo.Focus()
            Exit Sub
        End If
        If String.IsNullOrWhiteSpace(TxtDescricao.Text) Then
            MsgBox("Informe a descrição do serviço!", vbInformation, "Informação")
            TxtDescricao.Focus()
            Exit Sub
        End If

        ' The existence check picks UPDATE or INSERT, so one button both registers and changes a
        ' code. A code already stored only gets its description replaced.
        Dim sql As String = If(CodigoCadastrado(),
                               "UPDATE TipoServiços SET Descrição = @Descricao WHERE Código = @Codigo",
                               "INSERT INTO TipoServiços (Código, Descrição) VALUES (@Codigo, @Descricao)")
        Using cmd As New SqlCommand(sql, Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@Codigo", MtxtCodigo.Text.Trim())
            cmd.Parameters.AddWithValue("@Descricao", TxtDescricao.Text.Trim())
            ' Both the code and the description are trimmed before they are stored.
            cmd.ExecuteNonQuery()
        End Using
        DialogResult = DialogResult.OK
    End Sub

    Private Sub BtnEliminar_Click(sender As Object, e As EventArgs) Handles BtnEliminar.Click
        ' Deletes by the text currently in the code box. Answering No keeps the dialog open with
        ' nothing removed.
        If MsgBox($"Confirma a exclusão do código de serviço {MtxtCodigo.Text.Trim()}?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Confirmação") = MsgBoxResult.No Then Exit Sub
        Using cmd As New SqlCommand("DELETE FROM TipoServiços WHERE Código = @Codigo", Funcoes.strConn1)
            cmd.Parameters.AddWithValue("@Codigo", MtxtCodigo.Text.Trim())
            cmd.ExecuteNonQuery()
        End Using
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
