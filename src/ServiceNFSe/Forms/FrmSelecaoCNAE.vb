Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' A service (Servico) with more than one tax code: the user picks the code for the RPS (RPS,
''' Cliente shown). Confirming fills the chosen code's fields, and ManterCodTributarioDemaisRpsMesmoServico
''' keeps the choice for the other RPSs of the same service. Closing otherwise leaves them empty.
''' </summary>
Public Class FrmSelecaoCNAE
    Inherits Form

    ''' <summary>
    ''' Set by the caller before showing: Servico filters the codes listed, while RPS and Cliente
    ''' only appear in the header text.
    ''' </summary>
    Public Property Servico As String
    Public Property RPS As String
    Public Property Cliente As String

    ''' <summary>
    ''' These outputs keep their initial empty strings and zeros unless the user confirms a code.
    ''' </summary>
    Public Property CodigoTributacaoMunicipio As String = String.Empty
    Public Property CNAE As String = String.Empty
    Public Property NBS As String = String.Empty
    Public Property LocalTributacaoServico As Integer
    Public Property LocalPrestacaoServico As Integer
    Public Property ItemListaServicoPersonalizado As String = String.Empty
    Public Property ManterCodTributarioDemaisRpsMesmoServico As Boolean

    Friend WithEvents lbInformacoes As New Label With {.Location = New Point(12, 12), .Size = New Size(560, 36)}
    ''' <summary>
    ''' Read-only, single full-row selection means CurrentRow identifies exactly one code.
    ''' </summary>
    Friend WithEvents gridCodigos As New DataGridView With {.Location = New Point(12, 52), .Size = New Size(560, 200), .ReadOnly = True,
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .MultiSelect = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Friend WithEvents chkManter As New CheckBox With {.Text = "Utilizar este código para os demais RPS's deste serviço", .Location = New Point(12, 262), .AutoSize = True}
    Friend WithEvents btnConfirmar As New Button With {.Text = "Confirmar", .Location = New Point(416, 290)}
    Friend WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(497, 290), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Seleção do código de tributação"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(584, 325)
        Controls.AddRange({lbInformacoes, gridCodigos, chkManter, btnConfirmar, btnCancelar})
        ' Enter confirms the current row and Esc closes with Cancel.
        AcceptButton = btnConfirmar
        CancelButton = btnCancelar
    End Sub

    Private Sub FrmSelecaoCNAE_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lbInformacoes.Text = $"O serviço {Servico} possui mais de um código de tributação.{vbNewLine}Selecione o código do RPS {RPS} - {Cliente}:"
        ' The grid builds its columns from the properties of the returned codes.
        gridCodigos.DataSource = CodigosTributacaoNFSe.ListarCodigosTributacao(Funcoes.vCODEMPRESA, Servico)
        ' The Contains check skips any of these names that the bound list has no column for,
        ' instead of failing on the indexer.
        For Each coluna In {"CodInterno", "CodEmpresa", "CodigoTributacaoMunicipioPadraoNacional", "EnviaCodigoObra"}
            If gridCodigos.Columns.Contains(coluna) Then gridCodigos.Columns(coluna).Visible = False
        Next
    End Sub

    ''' <summary>
    ''' Double-clicking a cell confirms in the same way as the button.
    ''' </summary>
    Private Sub btnConfirmar_Click(sender As Object, e As EventArgs) Handles btnConfirmar.Click, gridCodigos.CellDoubleClick
        ' CurrentRow is Nothing when the service has no codes listed, so the form stays open with
        ' a message.
        If gridCodigos.CurrentRow Is Nothing Then
            MsgBox("Selecione o código de tributação!", vbInformation, "Informação")
            Exit Sub
        End If
        ' DirectCast holds because the DataSource set in Load is a list of CodigosTributacaoNFSe,
        ' so each row's bound item is one of them.
        Dim codigo = DirectCast(gridCodigos.CurrentRow.DataBoundItem, CodigosTributacaoNFSe)
        CodigoTributacaoMunicipio = codigo.CodigoTributacaoMunicipio
        CNAE = codigo.Cnae
        NBS = codigo.Nbs
        LocalTributacaoServico = codigo.LocalTributacaoServico
        LocalPrestacaoServico = codigo.LocalPrestacaoServico
        ItemListaServicoPersonalizado = codigo.ItemListaServicoPersonalizado
        ' The checkbox is read only here, so ticking it and then cancelling keeps the choice off.
        ManterCodTributarioDemaisRpsMesmoServico = chkManter.Checked
        ' Setting DialogResult closes the modal dialog and gives OK to the caller, which then
        ' reads the filled properties.
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
