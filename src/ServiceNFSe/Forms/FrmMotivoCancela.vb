Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Asks the reason of a cancellation. With a code list (the default) the user picks a code and may
''' edit its description: codigoDescreveCancelamento gets the code, descricaoMotivoCancelamento the
''' description. With motivoCancelamentoTextoLivre the user types the reason, and both get the text.
''' Closing without confirming leaves both empty.
''' </summary>
Public Class FrmMotivoCancela
    Inherits Form

    ''' <summary>
    ''' Only the Load handler reads this flag, so the caller must set it between construction and
    ''' ShowDialog. True hides the code label and list and makes the typed text the only input.
    ''' False, the default, binds the code list.
    ''' </summary>
    Public motivoCancelamentoTextoLivre As Boolean
    ''' <summary>
    ''' Both result fields are reset to empty in Load and written only by the confirm handler. After
    ''' ShowDialog, an empty value therefore means the dialog closed without confirming, even when
    ''' the same instance is shown twice.
    ''' </summary>
    Public codigoDescreveCancelamento As String = String.Empty
    Public descricaoMotivoCancelamento As String = String.Empty

    ''' <summary>
    ''' Filled once in the constructor. Its keys are the codes returned in
    ''' codigoDescreveCancelamento and its values the texts copied into txtDescricao, so the list
    ''' and the description lookup always share the same keys.
    ''' </summary>
    Private ReadOnly _motivos As Dictionary(Of String, String)

    Friend WithEvents lbCodigo As New Label With {.Text = "Código:", .Location = New Point(12, 15), .AutoSize = True}
    Friend WithEvents cbxMotivo As New ComboBox With {.Location = New Point(80, 12), .Width = 370, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents lbDescricao As New Label With {.Text = "Motivo:", .Location = New Point(12, 45), .AutoSize = True}
    Friend WithEvents txtDescricao As New TextBox With {.Location = New Point(80, 42), .Size = New Size(370, 60), .Multiline = True, .MaxLength = 255}
    Friend WithEvents btnConfirmar As New Button With {.Text = "Confirmar", .Location = New Point(294, 112)}
    ''' <summary>
    ''' With DialogResult.Cancel this button closes the dialog without running the confirm handler,
    ''' so both result fields keep the empty values set in Load.
    ''' </summary>
    Friend WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(375, 112), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Motivo do cancelamento"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(462, 147)
        Controls.AddRange({lbCodigo, cbxMotivo, lbDescricao, txtDescricao, btnConfirmar, btnCancelar})
        ' Enter activates Confirmar, also from inside the multiline description box. Esc activates
        ' Cancelar.
        AcceptButton = btnConfirmar
        CancelButton = btnCancelar
        ' The list depends on Funcoes.vPrestadora, so that value must already be set when the form
        ' is created. Changing it later does not refresh an instance that already exists.
        _motivos = RetornaMotivos()
    End Sub

    ''' <summary>
    ''' The codes the provider takes: Publica's own C-codes, the national standard's 1, 2 and 9,
    ''' and the ABRASF codes 1 to 5 for the rest.
    ''' </summary>
    Private Shared Function RetornaMotivos() As Dictionary(Of String, String)
        Select Case Funcoes.vPrestadora
            Case Enumeradores.Prestadora.PUBLICA
                ' The PUBLICA list is fetched through Integracoes.Publica on every construction,
                ' so it shows whatever that call returns. The other two lists are fixed literals.
                Return Integracoes.Publica.RetornaMotivosCancelamento()
            Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                Return New Dictionary(Of String, String) From {
                    {"1", "Erro na Emissão"},
                    {"2", "Serviço não Prestado"},
                    {"9", "Outros"}}
            Case Else
                Return New Dictionary(Of String, String) From {
                    {"1", "Erro na emissão"},
                    {"2", "Serviço não prestado"},
                    {"3", "Erro de assinatura"},
                    {"4", "Duplicidade da nota"},
                    {"5", "Erro de processamento"}}
        End Select
    End Function

    Private Sub FrmMotivoCancela_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        codigoDescreveCancelamento = String.Empty
        descricaoMotivoCancelamento = String.Empty
        If motivoCancelamentoTextoLivre Then
            lbCodigo.Visible = False
            cbxMotivo.Visible = False
            txtDescricao.Text = String.Empty
        Else
            ' Each entry becomes a pair whose Value reads "code - description", e.g. key "2" shows
            ' as "2 - Serviço não prestado". ValueMember "Key" keeps the bare code as
            ' SelectedValue for the confirm handler.
            cbxMotivo.DataSource = _motivos.Select(Function(m) New KeyValuePair(Of String, String)(m.Key, $"{m.Key} - {m.Value}")).ToList()
            cbxMotivo.ValueMember = "Key"
            cbxMotivo.DisplayMember = "Value"
            ' With nothing selected the user has to choose. Confirming in that state hits the
            ' SelectedIndex check and shows a message instead of sending a default code.
            cbxMotivo.SelectedIndex = -1
        End If
    End Sub

    Private Sub cbxMotivo_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cbxMotivo.SelectionChangeCommitted
        ' SelectionChangeCommitted fires only on a user choice, not on the binding or the -1 reset
        ' in Load. The description is therefore filled only when the user picks, and it replaces
        ' anything already typed.
        If cbxMotivo.SelectedValue IsNot Nothing Then txtDescricao.Text = _motivos(CStr(cbxMotivo.SelectedValue))
    End Sub

    Private Sub btnConfirmar_Click(sender As Object, e As EventArgs) Handles btnConfirmar.Click
        If motivoCancelamentoTextoLivre Then
            If String.IsNullOrWhiteSpace(txtDescricao.Text) Then
                MsgBox("Informe o motivo do cancelamento!", vbInformation, "Informação")
                txtDescricao.Focus()
                Exit Sub
            End If
            ' In free-text mode the code field also receives the typed text, so callers that read
            ' only codigoDescreveCancelamento still get the reason.
            codigoDescreveCancelamento = txtDescricao.Text.Trim
        Else
            If cbxMotivo.SelectedIndex < 0 Then
                MsgBox("Selecione o código do cancelamento!", vbInformation, "Informação")
                cbxMotivo.Focus()
                Exit Sub
            End If
            ' SelectedValue is the pair's Key, so the code comes back without the " - description"
            ' text shown in the list.
            codigoDescreveCancelamento = CStr(cbxMotivo.SelectedValue)
        End If
        ' The description is whatever the box holds at confirmation, edited or not. In list mode
        ' it can be blank if the user cleared it, because only the code selection is checked.
        descricaoMotivoCancelamento = txtDescricao.Text.Trim
        ' Assigning DialogResult ends ShowDialog with OK. The validation exits above leave it
        ' unset, so the dialog stays open.
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
