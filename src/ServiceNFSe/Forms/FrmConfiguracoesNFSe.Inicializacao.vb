' Sets up the NFSe configuration form when it loads and reloads it whenever a company is chosen.
' Both paths clear the fields first, then fill the enum-backed combos and copy the report model
' selection into dadosConfigurador. ControlarObjetosDoFormulario enables or disables the controls
' based on the text of lbOperacao. Provider-specific combos are filled from key/value dictionaries
' picked by comparing the combo reference against known controls, using the shared vPrestadora and
' dadosEmpresa. A text handler removes apostrophes from typed input.
Option Explicit On
Imports Inside.Service.Commons
Imports Inside.Service.Commons.Classes
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    Private Sub FrmConfiguracoesNFSe_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TsLblInformacoes.Text = Funcoes.RetornaInformacaoBarraStatus
        StsBarraStatus.Refresh()
        InicializarFormulario()
    End Sub

    ''' <summary>
    ''' Clearing runs before loading so no stale values stay on screen, and dadosConfigurador is
    ''' created if needed before its ModeloRelatorio is assigned.
    ''' </summary>
    Private Sub InicializarFormulario()
        Try
            LimparCampos()

            CarregarEmpresas()

            ControlarObjetosDoFormulario()

            ' The provider list is bound only when nothing is bound yet, so a binding that already
            ' exists and its selection are kept.
            If cbxPrestadora.DataSource Is Nothing Then cbxPrestadora.DataSource = [Enum].GetValues(GetType(Enumeradores.Prestadora))

            CbxModeloRelatorio.DataSource = [Enum].GetValues(GetType(Enumeradores.TipoRelatorio))
            If dadosConfigurador Is Nothing Then dadosConfigurador = New Models.ConfiguracaoEmpresa
            ' Right after binding, SelectedValue is the first TipoRelatorio value, so that value
            ' becomes the stored default.
            dadosConfigurador.ModeloRelatorio = CbxModeloRelatorio.SelectedValue

            BtnOlhoMagicoUsuario.Image = ImgsOlhoMagico.Images.Item(0)
            BtnOlhoMagicoProxy.Image = ImgsOlhoMagico.Images.Item(0)

            ActivateMdiChild(Me)

            txtQuantRps.Text = "0"

            BloquearDesbloquearGroupDevExpress()

        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "FrmConfiguracoesNFSe_Load"),
                   MsgBoxStyle.Critical, "Erro")
        End Try
    End Sub

    Private Sub cbxSelecionarEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles cbxSelecionarEmpresa.SelectedIndexChanged
        ' Limpar os dados na tela, antes de tentar carregar os dados
        LimparCampos()

        ' The item text is expected to start with the numeric code before a pipe; for example "15
        ' | Filial" parses to 15. A non-numeric prefix only shows the error message.
        Dim empresaSelecionada As String = cbxSelecionarEmpresa.SelectedItem.ToString()
        ' The flag is set before SelectarEmpresa runs, so that routine sees it during loading.
        _ocultaEspecificoPrestadora = True
        Dim codigoEmpresa As Integer
        If Integer.TryParse(empresaSelecionada.Split("|"c)(0).Trim(), codigoEmpresa) Then
            SelecionarEmpresa(CStr(codigoEmpresa), "")

            If cbxPrestadora.DataSource Is Nothing Then cbxPrestadora.DataSource = [Enum].GetValues(
                GetType(Enumeradores.Prestadora))

            CbxModeloRelatorio.DataSource = [Enum].GetValues(GetType(Enumeradores.TipoRelatorio))
            ' dadosConfigurador is used without a null check, so this depends on
            ' InicializarFormulario having run at load.
            dadosConfigurador.ModeloRelatorio = CbxModeloRelatorio.SelectedValue

        Else
            MessageBox.Show("Erro ao obter o código da empresa selecionada.")
        End If
    End Sub

    ''' <summary>
    ''' The operation label drives three states: "Incluindo" and "Alterando" differ only in whether
    ''' BtnEliminar is enabled, and an empty label locks editing and enables company registration.
    ''' Any other label text leaves every control unchanged.
    ''' </summary>
    Private Sub ControlarObjetosDoFormulario()
        If lbOperacao.Text = "Incluindo" Then
            lbOperacao.Visible = True
            BtnEliminar.Enabled = False
            BtnGravar.Enabled = True
            BtnCancelar.Enabled = True
            cbxPrestadora.Enabled = True
            GridCodigosTributacao.Enabled = True
            btnCadastrarEmpresa.Enabled = False
            btnCancelarCadastro.Enabled = False
            lbChave.Enabled = True
            txtChave.Enabled = True

        ElseIf lbOperacao.Text = "Alterando" Then
            lbOperacao.Visible = True
            BtnEliminar.Enabled = True
            BtnGravar.Enabled = True
            BtnCancelar.Enabled = True
            cbxPrestadora.Enabled = True
            GridCodigosTributacao.Enabled = True
            btnCadastrarEmpresa.Enabled = False
            btnCancelarCadastro.Enabled = False
            lbChave.Enabled = True
            txtChave.Enabled = True
        ElseIf lbOperacao.Text = "" Then
            GridCodigosTributacao.Enabled = False
            lbOperacao.Visible = False
            BtnEliminar.Enabled = False
            BtnGravar.Enabled = False
            BtnCancelar.Enabled = False
            cbxPrestadora.Enabled = False
            btnCadastrarEmpresa.Enabled = True
            lbChave.Enabled = False
            txtChave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only the first apostrophe is removed per call, but setting Text raises TextChanged again, so
    ''' the handler repeats until none remain. For "O'Neil" the text becomes "ONeil" and the caret
    ''' sits at index 1.
    ''' </summary>
    Private Sub TodosOsComponentesText_TextChanged(sender As Object, e As EventArgs)
        Dim indice As Integer
        Dim Texto As String = sender.Text
        indice = Texto.IndexOf("'")
        If indice >= 0 Then
            Texto = Texto.Remove(indice, 1)
            sender.Text = Texto
            sender.Select(indice, 0)
        End If
    End Sub

    ''' <summary>
    ''' Returns the larger of the current DropDownWidth and the widest trimmed item text measured in
    ''' the combo font. The scrollbar width is added when there are more items than
    ''' MaxDropDownItems. The loop counts through DataSource, so the combo must already be bound.
    ''' </summary>
    Private Function AutoAjustarLarguraListaComboBox(ByRef CBX As ComboBox) As Integer

        Dim nLarguraListaDrop As Integer
        Dim nLarguraItem As Integer
        Dim nVerticalScrollBarWidth As Integer
        Dim grInfoDraw As System.Drawing.Graphics
        Dim fonte As System.Drawing.Font

        nLarguraListaDrop = CBX.DropDownWidth
        grInfoDraw = CBX.CreateGraphics
        fonte = CBX.Font
        nVerticalScrollBarWidth =
            If(
                CBX.Items.Count > CBX.MaxDropDownItems,
                SystemInformation.VerticalScrollBarWidth, 0)

        With CBX
            For i As Integer = 0 To CBX.DataSource.Count - 1
                nLarguraItem =
                    CInt(grInfoDraw.MeasureString(
                              Trim(CBX.GetItemText(CBX.Items(i))), fonte).Width) +
                    nVerticalScrollBarWidth
                If nLarguraListaDrop < nLarguraItem Then
                    nLarguraListaDrop = nLarguraItem
                End If
            Next
        End With
        ' The Graphics object from CreateGraphics is disposed here because it holds a native
        ' drawing handle.
        grInfoDraw.Dispose()
        AutoAjustarLarguraListaComboBox = nLarguraListaDrop
    End Function

    ''' <summary>
    ''' Chooses the data source by checking which control was passed, not by its contents. A control
    ''' that is not listed, or a city missing from the export list, leaves dic as Nothing and clears
    ''' the combo.
    ''' </summary>
    Public Sub CarregarComboBoxPorPRESTADORA(Combo As ComboBox)
        Try
            Dim dic As Dictionary(Of String, String) = Nothing


            If (Combo Is cbxCodItemListaServico) Then

                dic = RetornaCodItemListaServico()

            ElseIf (Combo Is cbxNaturezaOperacao) Then

                dic = ParametrosNFSE.RetornaNaturezaOperacao(vPrestadora,
                                                             dadosEmpresa.IBGE)

            ElseIf (Combo Is cbxRegimeTributacao) Then

                dic = ParametrosNFSE.RetornarRegimeTributacao(vPrestadora,
                                                              dadosEmpresa.IBGE)

            ElseIf (Combo Is cbxTipoRPS) Then

                dic = ParametrosNFSE.RetornaTipoRPS(vPrestadora, dadosEmpresa.IBGE)
            ElseIf (Combo Is CbxModeloDocumentoExportaIssNet) Then

                If LayoutServicoPrestadoIssNet.ListaCidadesUtilizamExportacaoServicoIssNet.Contains(dadosEmpresa.Cidade) Then
                    dic = LayoutServicoPrestadoIssNet.ListaModelosDocumentosIssNet()
                End If
            ElseIf (Combo Is CbxTipoEnquadramento) Then
                dic = BelsavikInformatica.ObtemTipoEnquadramento

            ElseIf (Combo Is CbxTipoRecolhimentoISS) Then
                dic = BelsavikInformatica.ObtemTipoRecolhimentoISS
            End If

            If dic IsNot Nothing Then
                ' Binds the pairs so the text shows Value and SelectedValue returns Key. The list
                ' is bound before the width is measured because AutoAjustarLarguraListaComboBox
                ' reads DataSource.
                Combo.DataSource = dic.ToList()
                Combo.DisplayMember = "Value"
                Combo.ValueMember = "Key"
                Combo.DropDownWidth = AutoAjustarLarguraListaComboBox(Combo)
                ' The six providers listed here default to key "1" and all others default to key
                ' "0".
                If vPrestadora = Enumeradores.Prestadora.ISSONLINE OrElse vPrestadora =
                    Enumeradores.Prestadora.SAATRI OrElse
                    vPrestadora = Enumeradores.Prestadora.AGILI OrElse
                    vPrestadora = Enumeradores.Prestadora.FISSLEX OrElse
                    vPrestadora = Enumeradores.Prestadora.BETHA OrElse
                    vPrestadora = Enumeradores.Prestadora.ISSNET Then

                    Combo.SelectedValue = "1"
                Else
                    Combo.SelectedValue = "0"
                End If
            Else
                Combo.DataSource = Nothing
            End If

        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "CarregarComboBoxPorPRESTADORA"),
                   MsgBoxStyle.Critical, "Erro")
        End Try

    End Sub

    ''' <summary>
    ''' Only ChkListOperacoes gets items. Any other CheckedListBox is bound to an empty list.
    ''' </summary>
    Public Sub CarregarCheckedListBoxParametros(Combo As CheckedListBox)
        Dim arrayParamTDX As ArrayList = New ArrayList
        Try
            If (Combo Is ChkListOperacoes) Then
                ' The quoted digits become Integer through implicit conversion. Each code is
                ' paired by index with the description in the same position, so the two arrays
                ' must stay the same length and in the same order.
                Dim codigos As Integer() = {"1", "2", "3", "4", "5", "6", "7", "8"}
                Dim descricoes As String() = {
                    "FatLote", "FatAvulso", "Manutenção Corretiva", "Vendas Instalação",
                    "Manutenção Preventiva", "Vendas Ampliação", "Retirada Equipamento", "Interna"}

                For i As Integer = 0 To codigos.Length - 1
                    arrayParamTDX.Add(New ClassItemDoCbx(descricoes(i), codigos(i)))
                Next
            End If

            Combo.DataSource = arrayParamTDX
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "CarregarComboBoxParametros"),
                   MsgBoxStyle.Critical, "Erro")
        End Try
    End Sub
End Class
End Namespace
