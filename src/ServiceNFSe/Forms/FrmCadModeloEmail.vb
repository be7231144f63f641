Imports ServiceNFSe.Controladores.Emails
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Creates, edits or deletes a message template of ModeloEmailNFSe. The caller sets the shared
''' _tipoEmail (True e-mail, False WhatsApp) and _novoCadastro, then CodEmpresa and CodInterno (the
''' template to edit, or the next code for a new one). After OK, CodInterno is the saved template's
''' key and _eliminarRegistro tells a deletion.
''' </summary>
Public Class FrmCadModeloEmail
    Inherits Form

    ''' <summary>
    ''' The field is shared, so the value carries over between windows. Each caller must set it
    ''' before showing the form, or the previous window's choice applies. True, the default, means
    ''' e-mail.
    ''' </summary>
    Public Shared _tipoEmail As Boolean = True
    ''' <summary>
    ''' Also shared and never reset here. It decides the title, whether a template is looked up on
    ''' Load, and the state of the Eliminar button.
    ''' </summary>
    Public Shared _novoCadastro As Boolean
    ''' <summary>
    ''' Load resets it to False and only a confirmed deletion sets it True, so after an OK the
    ''' caller uses it to tell a deletion from a save.
    ''' </summary>
    Public Shared _eliminarRegistro As Boolean

    ''' <summary>
    ''' Passed to ModeloEmail.Encontrar as text and to ModeloEmail.Criar as an integer.
    ''' </summary>
    Public Property CodEmpresa As Integer
    ''' <summary>
    ''' In new mode this value is only shown in the label. On OK it is replaced by the key
    ''' AplicarMudancas returns.
    ''' </summary>
    Public Property CodInterno As Integer

    ''' <summary>
    ''' Nothing while creating. BtnGravar uses that to call Criar instead of updating the loaded
    ''' object, and BtnEliminar does nothing then.
    ''' </summary>
    Private _modelo As ModeloEmail

    Friend WithEvents lbCodigo As New Label With {.Location = New Point(12, 12), .AutoSize = True}
    Friend WithEvents TxtNome As New TextBox With {.Location = New Point(90, 36), .Width = 482, .MaxLength = 65}
    Friend WithEvents CboProcesso As New ComboBox With {.Location = New Point(90, 64), .Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lbAssunto As New Label With {.Text = "Assunto:", .Location = New Point(12, 95), .AutoSize = True}
    Friend WithEvents TxtAssunto As New TextBox With {.Location = New Point(90, 92), .Width = 482, .MaxLength = 125}
    Friend WithEvents TxtMensagem As New TextBox With {.Location = New Point(90, 120), .Size = New Size(482, 200), .Multiline = True, .ScrollBars = ScrollBars.Vertical, .AcceptsReturn = True}
    Friend WithEvents ChkPadrao As New CheckBox With {.Text = "Padrão", .Location = New Point(90, 328), .AutoSize = True}
    Friend WithEvents ChkIncluirAssinatura As New CheckBox With {.Text = "Incluir assinatura", .Location = New Point(170, 328), .AutoSize = True}
    Friend WithEvents ChkAtivo As New CheckBox With {.Text = "Ativo", .Location = New Point(310, 328), .AutoSize = True}
    ''' <summary>
    ''' Sits at the same spot as ChkAtivo. Load makes exactly one of the two visible, so they never
    ''' show together.
    ''' </summary>
    Friend WithEvents ChkAtivoWhats As New CheckBox With {.Text = "Ativo", .Location = New Point(310, 328), .AutoSize = True}
    Friend WithEvents BtnGravar As New Button With {.Text = "Gravar", .Location = New Point(335, 360)}
    Friend WithEvents BtnEliminar As New Button With {.Text = "Eliminar", .Location = New Point(416, 360)}
    Friend WithEvents BtnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(497, 360), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(584, 395)
        Controls.AddRange({lbCodigo,
                           New Label With {.Text = "Descrição:", .Location = New Point(12, 39), .AutoSize = True}, TxtNome,
                           New Label With {.Text = "Processo:", .Location = New Point(12, 67), .AutoSize = True}, CboProcesso,
                           lbAssunto, TxtAssunto,
                           New Label With {.Text = "Mensagem:", .Location = New Point(12, 123), .AutoSize = True}, TxtMensagem,
                           ChkPadrao, ChkIncluirAssinatura, ChkAtivo, ChkAtivoWhats, BtnGravar, BtnEliminar, BtnCancelar})
        CancelButton = BtnCancelar
    End Sub

    Private Sub FrmCadModeloEmail_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _eliminarRegistro = False
        ' For example, a new WhatsApp template gets the title "Cadastro de modelo de WhatsApp".
        Text = $"{If(_novoCadastro, "Cadastro", "Edição")} de modelo de {If(_tipoEmail, "e-mail", "WhatsApp")}"

        ' The e-mail and the WhatsApp templates each have their own "Ativo" box; WhatsApp has no
        ' subject or signature.
        ChkAtivo.Visible = _tipoEmail
        ChkAtivoWhats.Visible = Not _tipoEmail
        lbAssunto.Visible = _tipoEmail
        TxtAssunto.Visible = _tipoEmail
        ChkIncluirAssinatura.Visible = _tipoEmail

        Dim processos As New Dictionary(Of Integer, String) From {{Enumeradores.ProcessoEmailWhatsapp.Todos, "0 - Todos"}}
        For Each p In EnvioEmail.ObterProcessosEmail()
            processos.Add(p.Key, p.Value)
        Next
        ' Binding a list of KeyValuePair with ValueMember "Key" makes SelectedValue the integer
        ' process code.
        CboProcesso.DataSource = processos.ToList()
        CboProcesso.ValueMember = "Key"
        CboProcesso.DisplayMember = "Value"

        If _novoCadastro Then
            _modelo = Nothing
            lbCodigo.Text = $"Código: {CodInterno}"
            ChkAtivo.Checked = _tipoEmail
            ChkAtivoWhats.Checked = Not _tipoEmail
            BtnEliminar.Enabled = False
        Else
            ' The last argument is True for WhatsApp, which selects the kind of template to look
            ' up.
            _modelo = ModeloEmail.Encontrar(CodInterno, CStr(CodEmpresa), Not _tipoEmail)
            If _modelo Is Nothing Then
                MsgBox("Modelo não encontrado.", MsgBoxStyle.Information, "Atenção")
                ' Calling Close during Load ends the window before it is shown, so ShowDialog does
                ' not return OK and the caller saves nothing.
                Close()
                Exit Sub
            End If
            lbCodigo.Text = $"Código: {_modelo.CodModelo}"
            TxtNome.Text = _modelo.Nome
            CboProcesso.SelectedValue = CInt(_modelo.Processo)
            TxtAssunto.Text = _modelo.Assunto
            TxtMensagem.Text = _modelo.MensagemEmail
            ChkPadrao.Checked = _modelo.Padrao
            ' The flag is stored as text. A blank value counts as "False"; otherwise CBool parses
            ' it, so "True" checks the box.
            ChkIncluirAssinatura.Checked = CBool(If(String.IsNullOrWhiteSpace(_modelo.IncluirAssinatura), "False", _modelo.IncluirAssinatura))
            ' Only the box of the current kind reflects Ativo. The hidden box stays unchecked.
            ChkAtivo.Checked = _tipoEmail AndAlso _modelo.Ativo
            ChkAtivoWhats.Checked = Not _tipoEmail AndAlso _modelo.Ativo
        End If
    End Sub

    Private Sub BtnGravar_Click(sender As Object, e As EventArgs) Handles BtnGravar.Click
        ' Reads whichever Ativo box Load made visible for the current kind.
        Dim ativo As Boolean = If(_tipoEmail, ChkAtivo.Checked, ChkAtivoWhats.Checked)
        ' With no process selected, the value passed on is -1.
        Dim processo As Enumeradores.ProcessoEmailWhatsapp = If(CboProcesso.SelectedValue Is Nothing, -1, CInt(CboProcesso.SelectedValue))

        If _modelo Is Nothing Then
            ' IncluirAssinatura is saved as the text "True" or "False", which Load reads back with
            ' CBool.
            _modelo = ModeloEmail.Criar(CodEmpresa, TxtNome.Text.Trim(), processo, ChkPadrao.Checked, TxtAssunto.Text.Trim(), TxtMensagem.Text,
                                        CStr(ChkIncluirAssinatura.Checked), ativo, Funcoes.vNOMEUsuario, Not _tipoEmail)
        Else
            _modelo.Nome = TxtNome.Text.Trim()
            _modelo.Processo = processo
            _modelo.Padrao = ChkPadrao.Checked
            _modelo.Assunto = TxtAssunto.Text.Trim()
            _modelo.MensagemEmail = TxtMensagem.Text
            _modelo.IncluirAssinatura = CStr(ChkIncluirAssinatura.Checked)
            _modelo.Ativo = ativo
            _modelo.UsuarioAlteracao = Funcoes.vNOMEUsuario
            ' The change user and time are set only when editing. For a new template Criar
            ' receives the user name.
            _modelo.DataHoraAlteracao = Date.Now
        End If

        ' Validation runs after the fields are copied into _modelo. A rejected edit leaves the
        ' in-memory object changed, and the next Gravar copies the fields again.
        If Not _modelo.Validar() Then
            MsgBox(_modelo.UltimoErro(), MsgBoxStyle.Information, "Atenção")
            Exit Sub
        End If

        ' A return of 0 is treated as failure, and the message comes from UltimoErro. The form
        ' stays open so the user can correct the data.
        Dim codigo As Integer = _modelo.AplicarMudancas()
        If codigo = 0 Then
            MsgBox(_modelo.UltimoErro(), MsgBoxStyle.Information, "Atenção")
            Exit Sub
        End If

        CodInterno = codigo
        DialogResult = DialogResult.OK
    End Sub

    Private Sub BtnEliminar_Click(sender As Object, e As EventArgs) Handles BtnEliminar.Click
        If _modelo Is Nothing Then Exit Sub
        ' Answering No keeps the window open with the template untouched.
        If MsgBox($"Confirma a exclusão do modelo '{_modelo.Nome}'?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Confirmação") = MsgBoxResult.No Then Exit Sub
        _modelo.Remover()
        ' Set before DialogResult so the caller, reading it after ShowDialog returns OK, sees a
        ' deletion rather than a save.
        _eliminarRegistro = True
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
