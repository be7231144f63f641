Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Lists the inactive templates of the chosen company for one channel (EnviaWhatsapp) and makes
''' the ticked ones active again; DialogResult OK when any was reactivated.
''' </summary>
Public Class FrmReativarModelos
    Inherits Form

    ''' <summary>
    ''' Must be set before the form is shown: Load reads it for the title and the template query,
    ''' and each reactivation passes it on to Encontrar.
    ''' </summary>
    Public Property EnviaWhatsapp As Boolean

    Friend WithEvents lstModelos As New CheckedListBox With {.Location = New Point(12, 32), .Size = New Size(460, 220), .CheckOnClick = True}
    Friend WithEvents btnReativar As New Button With {.Text = "&Reativar", .Location = New Point(316, 262)}
    Friend WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(397, 262), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(484, 297)
        Controls.AddRange({New Label With {.Text = "Selecione os modelos a reativar:", .Location = New Point(12, 12), .AutoSize = True},
                           lstModelos, btnReativar, btnCancelar})
        CancelButton = btnCancelar
    End Sub

    Private Sub FrmReativarModelos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = $"Reativar modelos de {If(EnviaWhatsapp, "WhatsApp", "e-mail")}"
        lstModelos.DisplayMember = "Nome"
        ' Fetches every template of the current company for the channel, keeps only the inactive
        ' ones in memory and orders them by code.
        For Each m In ModeloEmail.EncontrarTodos(Funcoes.vCODEMPRESA, EnviaWhatsapp).Where(Function(x) Not x.Ativo).OrderBy(Function(x) x.CodModelo)
            ' Only the listed object gets the prefix, so code 7 named "Boleto" shows as "7 -
            ' Boleto" through DisplayMember.
            m.Nome = $"{m.CodModelo} - {m.Nome}"
            lstModelos.Items.Add(m)
        Next
        ' With no inactive templates the button stays disabled and Cancel is the only way out.
        btnReativar.Enabled = lstModelos.Items.Count > 0
    End Sub

    Private Sub btnReativar_Click(sender As Object, e As EventArgs) Handles btnReativar.Click
        If lstModelos.CheckedItems.Count = 0 Then
            MsgBox("Nenhum modelo selecionado.", MsgBoxStyle.Information, "Atenção")
            Exit Sub
        End If
        ' The checked items are the ModeloEmail objects added in Load, so the cast holds.
        For Each m As ModeloEmail In lstModelos.CheckedItems
            ' Only the flag and the change stamp are written: the name shown carries the code.
            Dim modelo = ModeloEmail.Encontrar(m.CodInterno, CStr(m.CodEmpresa), EnviaWhatsapp)
            modelo.Ativo = True
            modelo.UsuarioAlteracao = Funcoes.vNOMEUsuario
            modelo.DataHoraAlteracao = Date.Now
            ' On a 0 result the loop stops there: templates earlier in the list stay active,
            ' DialogResult is not set and the dialog stays open.
            If modelo.AplicarMudancas() = 0 Then
                MsgBox(modelo.UltimoErro(), MsgBoxStyle.Information, "Atenção")
                Exit Sub
            End If
        Next
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
