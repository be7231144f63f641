Namespace Forms
''' <summary>
''' Asks the typed reason of a cancellation. The callers use the default instance and read
''' txtMotivoCancelamento after ShowDialog: the box starts empty on every showing, and closing
''' without confirming leaves it empty (the callers then cancel the process).
''' </summary>
Public Class FrmMotivoCancelaDSF
    Inherits Form

    ''' <summary>
    ''' Friend, so callers read the typed text straight from the form after ShowDialog. The box is
    ''' the only result the form exposes, and it takes at most 255 characters.
    ''' </summary>
    Friend WithEvents txtMotivoCancelamento As New TextBox With {.Location = New Point(12, 32), .Size = New Size(420, 60), .Multiline = True, .MaxLength = 255}
    Friend WithEvents btnConfirmar As New Button With {.Text = "Confirmar", .Location = New Point(276, 102)}
    Friend WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(357, 102), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Motivo do cancelamento"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(444, 137)
        Controls.AddRange({New Label With {.Text = "Informe o motivo do cancelamento:", .Location = New Point(12, 12), .AutoSize = True},
                           txtMotivoCancelamento, btnConfirmar, btnCancelar})
        AcceptButton = btnConfirmar
        CancelButton = btnCancelar
    End Sub

    ''' <summary>
    ''' The default instance is reused between calls, so clearing the box on every showing keeps an
    ''' earlier reason from reappearing. Focus puts the caret in the box at once.
    ''' </summary>
    Private Sub FrmMotivoCancelaDSF_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Visible Then
            txtMotivoCancelamento.Text = String.Empty
            txtMotivoCancelamento.Focus()
        End If
    End Sub

    Private Sub btnConfirmar_Click(sender As Object, e As EventArgs) Handles btnConfirmar.Click
        ' Whitespace-only text counts as empty, so the dialog stays open until visible text is
        ' typed or the user cancels.
        If String.IsNullOrWhiteSpace(txtMotivoCancelamento.Text) Then
            MsgBox("Informe o motivo do cancelamento!", vbInformation, "Informação")
            txtMotivoCancelamento.Focus()
            Exit Sub
        End If
        DialogResult = DialogResult.OK
    End Sub

    Private Sub FrmMotivoCancelaDSF_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Clearing on every close other than OK (Cancel, Esc or the title-bar close) makes an
        ' empty box the single signal that no reason was given.
        If DialogResult <> DialogResult.OK Then txtMotivoCancelamento.Text = String.Empty
    End Sub

End Class
End Namespace
