Imports System.Data.SqlClient
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Adds a tax code of a service to the list it is given, or edits the item the caller marked with
''' CodInterno -1. Only the list changes: the settings window saves it with the company.
''' </summary>
Public Class FrmCodigosTributacao
    Inherits Form

    ''' <summary>
    ''' Parsed with Val, so non-numeric text gives 0. The value is used only for newly created
    ''' items.
    ''' </summary>
    Private ReadOnly _codEmpresa As Integer
    ''' <summary>
    ''' The caller's own list. New items are added to it and edited ones change in place, so the
    ''' caller sees the result without copying anything back.
    ''' </summary>
    Private ReadOnly _lista As List(Of CodigosTributacaoNFSe)
    ''' <summary>
    ''' The first item marked with CodInterno -1, or Nothing for a new entry. The ?. keeps a Nothing
    ''' list from throwing at this point.
    ''' </summary>
    Private ReadOnly _item As CodigosTributacaoNFSe

    Friend WithEvents cbxItemListaServico As New ComboBox With {.Location = New Point(200, 12), .Width = 372, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents txtCodigoTributacaoMunicipio As New TextBox With {.Location = New Point(200, 40), .Width = 160, .MaxLength = 20}
    Friend WithEvents txtCnae As New TextBox With {.Location = New Point(200, 68), .Width = 160, .MaxLength = 20}
    Friend WithEvents txtNbs As New TextBox With {.Location = New Point(200, 96), .Width = 160, .MaxLength = 20}
    ''' <summary>
    ''' Limited to 0 to 9. The settings grid shows labels only for 0 to 3.
    ''' </summary>
    Friend WithEvents nudLocalTributacaoServico As New NumericUpDown With {.Location = New Point(200, 124), .Width = 60, .Maximum = 9}
    Friend WithEvents nudLocalPrestacaoServico As New NumericUpDown With {.Location = New Point(200, 152), .Width = 60, .Maximum = 9}
    Friend WithEvents txtItemListaServicoPersonalizado As New TextBox With {.Location = New Point(200, 180), .Width = 160, .MaxLength = 20}
    Friend WithEvents txtCodigoTributacaoMunicipioPadraoNacional As New TextBox With {.Location = New Point(200, 208), .Width = 160, .MaxLength = 20}
    Friend WithEvents chkEnviaCodigoObra As New CheckBox With {.Text = "Envia código da obra", .Location = New Point(200, 236), .AutoSize = True}
    Friend WithEvents btnGravar As New Button With {.Text = "Gravar", .Location = New Point(416, 266)}
    Friend WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(497, 266), .DialogResult = DialogResult.Cancel}

    Public Sub New(codEmpresa As String, listaCodigosTributacao As List(Of CodigosTributacaoNFSe))
        _codEmpresa = CInt(Val(codEmpresa))
        _lista = listaCodigosTributacao
        _item = _lista?.FirstOrDefault(Function(x) x.CodInterno = -1)

        Text = If(_item Is Nothing, "Novo código de tributação", "Editar código de tributação")
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(584, 301)
        ' Label i sits at y = 15 + 28·i. For example, the fifth label (i = 4) is at 127, level
        ' with the NumericUpDown at 124.
        Dim rotulos = {"Serviço:", "Cód. Tributação Município:", "CNAE:", "NBS:", "Local Tributação:", "Local Prestação:", "Serviço Personalizado:", "Cód. Tributação Nacional:"}
        For i = 0 To rotulos.Length - 1
            Controls.Add(New Label With {.Text = rotulos(i), .Location = New Point(12, 15 + i * 28), .AutoSize = True})
        Next
        Controls.AddRange({cbxItemListaServico, txtCodigoTributacaoMunicipio, txtCnae, txtNbs, nudLocalTributacaoServico, nudLocalPrestacaoServico,
                           txtItemListaServicoPersonalizado, txtCodigoTributacaoMunicipioPadraoNacional, chkEnviaCodigoObra, btnGravar, btnCancelar})
        AcceptButton = btnGravar
        CancelButton = btnCancelar
    End Sub

    Private Sub FrmCodigosTributacao_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim servicos As New DataTable
        Using da As New SqlDataAdapter("SELECT Código, Descrição FROM TipoServiços ORDER BY Código", Funcoes.strConn1)
            da.Fill(servicos)
        End Using
        ' A computed column, so the combo shows "code - description" while ValueMember keeps the
        ' plain Código.
        servicos.Columns.Add("Exibicao", GetType(String), "Convert([Código], 'System.String') + ' - ' + [Descrição]")
        cbxItemListaServico.DataSource = servicos
        cbxItemListaServico.ValueMember = "Código"
        cbxItemListaServico.DisplayMember = "Exibicao"
        ' Starts with nothing selected, so a new item must pick a service before btnGravar accepts
        ' it.
        cbxItemListaServico.SelectedIndex = -1

        If _item IsNot Nothing Then
            ' When no entry matches the stored code, nothing is selected and Gravar asks for a
            ' service.
            cbxItemListaServico.SelectedValue = If(_item.ItemListaServico, String.Empty)
            txtCodigoTributacaoMunicipio.Text = _item.CodigoTributacaoMunicipio
            txtCnae.Text = _item.Cnae
            txtNbs.Text = _item.Nbs
            ' Clamped to 0..9 because NumericUpDown rejects out-of-range values. A stored 12 shows
            ' as 9 and -1 shows as 0.
            nudLocalTributacaoServico.Value = Math.Min(Math.Max(_item.LocalTributacaoServico, 0), 9)
            nudLocalPrestacaoServico.Value = Math.Min(Math.Max(_item.LocalPrestacaoServico, 0), 9)
            txtItemListaServicoPersonalizado.Text = _item.ItemListaServicoPersonalizado
            txtCodigoTributacaoMunicipioPadraoNacional.Text = _item.CodigoTributacaoMunicipioPadraoNacional
            chkEnviaCodigoObra.Checked = _item.EnviaCodigoObra
        End If
    End Sub

    Private Sub btnGravar_Click(sender As Object, e As EventArgs) Handles btnGravar.Click
        If cbxItemListaServico.SelectedIndex < 0 Then
            MsgBox("Selecione o serviço!", vbInformation, "Informação")
            cbxItemListaServico.Focus()
            Exit Sub
        End If
        ' At least one of the two codes is required. NBS and the remaining fields are optional.
        If String.IsNullOrWhiteSpace(txtCodigoTributacaoMunicipio.Text) AndAlso String.IsNullOrWhiteSpace(txtCnae.Text) Then
            MsgBox("Informe o código de tributação do município ou o CNAE!", vbInformation, "Informação")
            txtCodigoTributacaoMunicipio.Focus()
            Exit Sub
        End If

        ' An edit reuses the caller's object, so the changes land in the list directly. A new
        ' object gets the company code.
        Dim codigo As CodigosTributacaoNFSe = If(_item, New CodigosTributacaoNFSe With {.CodEmpresa = _codEmpresa})
        With codigo
            ' Resetting CodInterno to 0 removes the -1 edit mark on a save, and new items start at
            ' 0 as well.
            .CodInterno = 0
            .ItemListaServico = CStr(cbxItemListaServico.SelectedValue)
            .CodigoTributacaoMunicipio = txtCodigoTributacaoMunicipio.Text.Trim()
            .Cnae = txtCnae.Text.Trim()
            .Nbs = txtNbs.Text.Trim()
            .LocalTributacaoServico = CInt(nudLocalTributacaoServico.Value)
            .LocalPrestacaoServico = CInt(nudLocalPrestacaoServico.Value)
            .ItemListaServicoPersonalizado = txtItemListaServicoPersonalizado.Text.Trim()
            .CodigoTributacaoMunicipioPadraoNacional = txtCodigoTributacaoMunicipioPadraoNacional.Text.Trim()
            .EnviaCodigoObra = chkEnviaCodigoObra.Checked
        End With
        ' Only new items are appended. An edited item is already in the list.
        If _item Is Nothing Then _lista.Add(codigo)
        DialogResult = DialogResult.OK
    End Sub

    Private Sub FrmCodigosTributacao_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The edit mark is taken off also when the edit is given up.
        If _item IsNot Nothing Then _item.CodInterno = 0
    End Sub

End Class
End Namespace
