Namespace Forms
''' <summary>
''' Shows the RPSs that the main window leaves out of the list (the caller fills listaNotas, the
''' title lbTitulo and the message MensagemNotasNaoListadas) until the user closes it.
''' </summary>
Public Class FrmExibeNotasQueNaoSeraoListadas
    Inherits Form

    Friend WithEvents lbTitulo As New Label With {.Location = New Point(12, 12), .AutoSize = True, .Font = New Font("Microsoft Sans Serif", 9.75!, FontStyle.Bold)}
    Friend WithEvents MensagemNotasNaoListadas As New Label With {.Location = New Point(12, 36), .Size = New Size(760, 32)}
    Friend WithEvents listaNotas As New ListView With {.Location = New Point(12, 72), .Size = New Size(760, 300), .View = View.Details,
        .FullRowSelect = True, .GridLines = True, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(697, 380), .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    Public Sub New()
        Text = "RPS's não listados"
        StartPosition = FormStartPosition.CenterScreen
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(784, 415)
        Controls.AddRange({lbTitulo, MensagemNotasNaoListadas, listaNotas, btnOK})
        AcceptButton = btnOK
        CancelButton = btnOK
    End Sub

End Class
End Namespace
