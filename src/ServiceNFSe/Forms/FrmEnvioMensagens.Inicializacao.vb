Imports ServiceNFSe.Controladores.Emails
Imports BetterEditBox
Imports CSharpJExcel
Imports ServiceNFSe.Controladores.Configurador
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes
Imports ServiceNFSe.Models
Imports Inside.Service
Imports Newtonsoft.Json.Linq

Namespace Forms
Partial Public Class FrmEnvioMensagens
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes "code | name" into the client box only when the value actually changes, looking the
    ''' name up in Clientes; for example 42 gives "42 | " followed by the name, or "42 | " if no
    ''' name is found, and zero or a negative value clears the box. The backing field is updated in
    ''' every case.
    ''' </summary>
    Private Property CodCliente As Integer
        Set(value As Integer)
            If Not value = _CodCliente Then
                ' The box that is written is picked by the tab selected at the moment of the
                ' assignment, not by where the code came from.
                If TabControl.SelectedIndex.Equals(0) Then
                    TxtCodCliente.Text = If(value <= 0, String.Empty, $"{value} | {NZ(pesquisa("Nome", "Clientes", $"CodCliente = {value}"), String.Empty)}")
                Else
                    TxtCodClienteWhats.Text = If(value <= 0, String.Empty, $"{value} | {NZ(pesquisa("Nome", "Clientes", $"CodCliente = {value}"), String.Empty)}")
                End If
            End If

            _CodCliente = value
        End Set
        Get
            Return _CodCliente
        End Get
    End Property

    ''' <summary>
    ''' Setting the value it already holds does no reset or reload. The old sender is discarded
    ''' before a new one is built, so a process with no matching case leaves _envioEmail as Nothing.
    ''' </summary>
    Private Property ProcessoAtual As ProcessoEmailWhatsapp
        Set(value As ProcessoEmailWhatsapp)
            If Not _ProcessoAtual = value Then
                LimparFiltros(value)
                _envioEmail = Nothing

                If TabControl.SelectedIndex.Equals(0) Then
                    Select Case value
                        Case ProcessoEmailWhatsapp.DocumentoNFSe, ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso
                            _envioEmail = New EnvioEmailNota()
                        Case ProcessoEmailWhatsapp.DocumentoBoletosAgrupados
                            _envioEmail = New EnvioEmailBoletoAgrupado()
                    End Select

                Else
                    ' The WhatsApp tab always gets EnviarPeloWhatsapp, whatever the process.
                    _envioEmail = New EnviarPeloWhatsapp()
                End If

                ' Processo and CodEmpresa are assigned before the combos load because the template
                ' and filter-option lists are built from _envioEmail.Processo, CodEmpresa and
                ' Acao.
                If _envioEmail IsNot Nothing Then
                    _envioEmail.WorkerConsulta = BwkFiltrarDocumentos
                    _envioEmail.WorkerProcessamentoNotas = BwkEnviarEmails
                    _envioEmail.CodEmpresa = vCODEMPRESA
                    _envioEmail.Processo = value

                    If TabControl.SelectedIndex.Equals(0) Then
                        ' Only the e-mail tab has an action combo, and it gets the configured
                        ' default action.
                        CarregarComboBox(CboAcao, dadosConfigurador.EmailAcao)
                    End If

                    CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboBoleto, CboBoletoWhats), dadosConfigurador.EmailLayoutBoleto)
                    ' No selected value is passed here, so each combo falls back to the default
                    ' chosen inside CarregarComboBox.
                    CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboModelo, CboModeloWhats))
                    CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboOpcaoFiltroData, CboOpcaoFiltroDataWhats))
                    CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboOpcaoFiltroNumeracao, CboOpcaoFiltroNumeracaoWhats))
                    CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboTipoEnvioBoleto, CboTipoEnvioBoletoWhats))
                End If
            End If


            _ProcessoAtual = value
        End Set
        Get
            Return _ProcessoAtual
        End Get
    End Property

    Private Property AcaoAtual As AcaoTelaEmail
        Set(value As AcaoTelaEmail)
            _AcaoAtual = value
        End Set
        Get
            Return _AcaoAtual
        End Get
    End Property

    ''' <summary>
    ''' Fills the company combo for the logged user before resetting the form.
    ''' </summary>
    Private Sub InicializarFormulario()
        carregarEmpresas(CboEmpresas, vNOMEUsuario)
        PrepararFormulario()
    End Sub

    ''' <summary>
    ''' Restores the current tab's filters to the configured defaults and returns early while no
    ''' configuration is loaded. The date mode is selected with a range of the last 30 days ending
    ''' today at midnight, the number range is 0 to 0, and the client box is cleared. Clearing the
    ''' box does not reset the _CodCliente field.
    ''' </summary>
    Private Sub LimparFiltros(processo As ProcessoEmailWhatsapp)
        If dadosConfigurador Is Nothing Then Exit Sub
        If TabControl.SelectedIndex.Equals(0) Then
            ChkUsaEmailDadosGerais.Checked = dadosConfigurador.EmailPostoDadosGerais
            rdbData.Checked = True
            rdbNumero.Checked = False
            ChkListarDocumentosEnviados.Checked = dadosConfigurador.EmailListarEnviados
            ChkListarDocumentosCancelados.Checked = dadosConfigurador.EmailListarCanceladas
            ChkUsaEmailEnderecoNota.Checked = dadosConfigurador.EmailEnderecoNota
            ChkUsaEmailCobrancaCliente.Checked = dadosConfigurador.EmailCobrancaCliente
            ChkEnviarArquivoXml.Checked = dadosConfigurador.EmailEnviarXml
            ChkEnviarReciboLocacao.Checked = dadosConfigurador.EmailEnviarReciboLocacao
            ChkManterArquivos.Checked = dadosConfigurador.EmailManterPdf
            ChkListarSomenteComEntradaConfirmada.Checked = dadosConfigurador.EmailListarSomenteEntradaConfirmada
            TxtDataInicial.Value = Date.Now.AddDays(-30).Date
            TxtDataFinal.Value = Date.Now.Date
            TxtNumeroInicial.Text = "0"
            TxtNumeroFinal.Text = "0"
            TxtCodCliente.Text = String.Empty
            ' The series does not apply to grouped boletos, so its label and box are disabled for
            ' that process.
            LblSerie.Enabled = Not processo.Equals(ProcessoEmailWhatsapp.DocumentoBoletosAgrupados)
            TxtSerie.Enabled = Not processo.Equals(ProcessoEmailWhatsapp.DocumentoBoletosAgrupados)
            ' With the SOFTPLAN provider, the series comes from the Codigo of the DadosEntidades
            ' row for the current company, trimmed and upper-cased, whatever the process.
            ' Otherwise it is the configured SerieRps, or empty for grouped boletos or when the
            ' company code is 0.
            TxtSerie.Text = If(vPrestadora.Equals(Prestadora.SOFTPLAN), NZ(pesquisa("Codigo", "DadosEntidades", $"CodEntidade=15 And Descreve={vCODEMPRESA}"), String.Empty).ToString().Trim().ToUpper(),
                            If(Not processo.Equals(ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) AndAlso Not vCODEMPRESA = 0, dadosConfigurador.SerieRps, String.Empty))
        Else
            ChkUsaContatoDadosGerais.Checked = dadosConfigurador.WhatsAppPostoDadosGerais
            rdbDataWhats.Checked = True
            rdbNumeroWhats.Checked = False
            ChkListarDocumentosEnviadosWhats.Checked = dadosConfigurador.WhatsAppListarEnviados
            ChkListarDocumentosCanceladosWhats.Checked = dadosConfigurador.WhatsAppListarCanceladas
            ChkUsaContatoDadosCobranca.Checked = dadosConfigurador.WhatsAppCobrancaCliente
            ChkEnviarArquivoXmlWhats.Checked = dadosConfigurador.WhatsAppEnviarXml
            ChkEnviarReciboLocacaoWhats.Checked = dadosConfigurador.WhatsAppEnviarReciboLocacao
            ChkManterArquivosWhats.Checked = dadosConfigurador.WhatsAppManterPdf
            ChkListarSomenteComEntradaConfirmadaWhats.Checked = dadosConfigurador.WhatsAppListarSomenteEntradaConfirmada
            TxtDataInicialWhats.Value = Date.Now.AddDays(-30).Date
            TxtDataFinalWhats.Value = Date.Now.Date
            TxtNumeroInicialWhats.Text = "0"
            TxtNumeroFinalWhats.Text = "0"
            TxtCodClienteWhats.Text = String.Empty
            LblSerieWhats.Enabled = Not processo.Equals(ProcessoEmailWhatsapp.DocumentoBoletosAgrupados)
            TxtSerieWhats.Enabled = Not processo.Equals(ProcessoEmailWhatsapp.DocumentoBoletosAgrupados)
            TxtSerieWhats.Text = If(vPrestadora.Equals(Prestadora.SOFTPLAN), NZ(pesquisa("Codigo", "DadosEntidades", $"CodEntidade=15 And Descreve={vCODEMPRESA}"), String.Empty).ToString().Trim().ToUpper(),
                            If(Not processo.Equals(ProcessoEmailWhatsapp.DocumentoBoletosAgrupados) AndAlso Not vCODEMPRESA = 0, dadosConfigurador.SerieRps, String.Empty))
        End If

        ' Clears the grid last, so results from the previous filter do not stay on screen.
        InicializarDataGridView(TabControl.SelectedIndex.Equals(0))
    End Sub

    Private Sub PrepararFormulario()
        _envioEmail = Nothing
        LimparFiltros(ProcessoEmailWhatsapp.Todos)
        HabilitarComponentes(False, TabControl.SelectedIndex.Equals(0))
    End Sub

    ''' <summary>
    ''' The second argument picks which tab's controls change, independent of the selected tab. It
    ''' toggles that tab's page, filter groups, filter button and folder buttons.
    ''' </summary>
    Private Sub HabilitarComponentes(value As Boolean, envioEmail As Boolean)
        If envioEmail Then
            TabPageEmail.Enabled = value
            GbxFiltros.Enabled = value
            GbxFiltros2.Enabled = value
            GbxFiltros3.Enabled = value
            BtnFiltrar.Enabled = value
            BtnAbrirDiretorioXML.Enabled = value
            BtnAbrirDiretorioPDF.Enabled = value
        Else
            TabPageWhats.Enabled = value
            GbxFiltrosWhats.Enabled = value
            GbxFiltros2Whats.Enabled = value
            GbxFiltros3Whats.Enabled = value
            BtnFiltrarWhats.Enabled = value
            BtnAbrirDiretorioXMLWhats.Enabled = value
            BtnAbrirDiretorioPDFWhats.Enabled = value
        End If
    End Sub

    ''' <summary>
    ''' Picks the list by which combo is passed and, when the caller gives no value, a default
    ''' selection. The data source is cleared first, so an unknown combo or an empty list leaves the
    ''' combo unbound.
    ''' </summary>
    Private Sub CarregarComboBox(comboBox As ComboBox, Optional selectedValue As Object = Nothing)
        Dim dic As Dictionary(Of Integer, String) = Nothing
        Dim selValue As Object = selectedValue
        comboBox.DataSource = Nothing

        If {CboProcesso, CboProcessoWhats}.Contains(comboBox) Then
            dic = EnvioEmail.ObterProcessosEmail()

            If selValue Is Nothing Then
                selValue = 1
            End If
        ElseIf comboBox Is CboAcao Then
            dic = EnvioEmail.ObterAcoesTelaEmail()

            If selValue Is Nothing Then
                selValue = 1
            End If
        ElseIf {CboBoleto, CboBoletoWhats}.Contains(comboBox) Then
            dic = EnvioEmail.ObterTiposBoleto()

            If selValue Is Nothing Then
                selValue = 1
            End If
        ElseIf {CboModelo, CboModeloWhats}.Contains(comboBox) Then
            ' Requires _envioEmail to be set; the second argument is true on the WhatsApp tab, so
            ' each tab loads its own templates.
            Dim listaModelos As List(Of ModeloEmail) = ModeloEmail.EncontrarTodos(_envioEmail.CodEmpresa, TabControl.SelectedIndex.Equals(1))

            If listaModelos.Count > 0 Then
                For Each m As ModeloEmail In (From x As ModeloEmail In listaModelos
                                              Where {_envioEmail.Processo, ProcessoEmailWhatsapp.Todos}.Contains(x.Processo) AndAlso x.Ativo).ToList()
                    If dic Is Nothing Then dic = New Dictionary(Of Integer, String)
                    dic.Add(m.CodInterno, $"{m.CodModelo} - {m.Nome}")
                    If m.Padrao AndAlso selValue Is Nothing Then selValue = m.CodInterno
                Next
            End If
        ElseIf {CboOpcaoFiltroData, CboOpcaoFiltroDataWhats}.Contains(comboBox) Then
            dic = EnvioEmail.ObterOpcoesFiltroData(_envioEmail.Processo, _envioEmail.Acao)

            ' Default date option per process: 1 for NFSe, 2 for rental receipts, 3 for grouped
            ' boletos. Other processes get no default.
            If _envioEmail.Processo = ProcessoEmailWhatsapp.DocumentoNFSe AndAlso selValue Is Nothing Then selValue = 1
            If _envioEmail.Processo = ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso AndAlso selValue Is Nothing Then selValue = 2
            If _envioEmail.Processo = ProcessoEmailWhatsapp.DocumentoBoletosAgrupados AndAlso selValue Is Nothing Then selValue = 3
        ElseIf {CboOpcaoFiltroNumeracao, CboOpcaoFiltroNumeracaoWhats}.Contains(comboBox) Then
            dic = EnvioEmail.ObterOpcoesFiltroNumeracao(_envioEmail.Processo, _envioEmail.Acao)

            ' Default numbering option per process: 1 for NFSe, 2 for rental receipts, 5 for
            ' grouped boletos.
            If _envioEmail.Processo = ProcessoEmailWhatsapp.DocumentoNFSe AndAlso selValue Is Nothing Then selValue = 1
            If _envioEmail.Processo = ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso AndAlso selValue Is Nothing Then selValue = 2
            If _envioEmail.Processo = ProcessoEmailWhatsapp.DocumentoBoletosAgrupados AndAlso selValue Is Nothing Then selValue = 5
        ElseIf {CboTipoEnvioBoleto, CboTipoEnvioBoletoWhats}.Contains(comboBox) Then
            ' No default is set here, so the selection is whatever the binding leaves.
            dic = EnvioEmail.ObterOpcoesTipoEnvioEmail()
        End If

        ' The dictionary is bound as a list of key/value pairs, with Key as the value and Value as
        ' the text shown.
        If dic IsNot Nothing AndAlso dic.Count > 0 Then
            comboBox.DisplayMember = "Value"
            comboBox.ValueMember = "Key"
            comboBox.DataSource = dic.ToList()
        End If

        ' Applied after binding so it selects an item from the new list.
        If selValue IsNot Nothing Then comboBox.SelectedValue = selValue
    End Sub

    ''' <summary>
    ''' Copies the active tab's inputs into the sender before a query or send, so _envioEmail must
    ''' already exist. The e-mail branch sets Acao and the three e-mail source flags; the WhatsApp
    ''' branch sets the two contact flags and leaves Acao untouched. SelectedValue objects and the
    ''' number text boxes are assigned with implicit conversion to the sender's properties.
    ''' </summary>
    Private Sub CarregarValoresEnvioEmail(enviaWhatsapp As Boolean)
        _envioEmail.CodEmpresa = vCODEMPRESA
        _envioEmail.CodCliente = CodCliente

        If Not enviaWhatsapp Then
            _envioEmail.Processo = CboProcesso.SelectedValue
            _envioEmail.Acao = CboAcao.SelectedValue
            _envioEmail.TipoLayoutBoleto = CboBoleto.SelectedValue
            ' False as the last argument looks up an e-mail template by the selected internal code
            ' for the current company.
            _envioEmail.ModeloEmail = ModeloEmail.Encontrar(CboModelo.SelectedValue, vCODEMPRESA, enviaWhatsapp)
            _envioEmail.ManterArquivos = ChkManterArquivos.Checked
            _envioEmail.EnviarArquivoXml = ChkEnviarArquivoXml.Checked
            _envioEmail.EnviarReciboLocacao = ChkEnviarReciboLocacao.Checked
            _envioEmail.UsaEmailDadosGerais = ChkUsaEmailDadosGerais.Checked
            _envioEmail.UsaEmailEnderecoNota = ChkUsaEmailEnderecoNota.Checked
            _envioEmail.UsaEmailCobrancaCliente = ChkUsaEmailCobrancaCliente.Checked
            _envioEmail.OpcaoFiltroData = CboOpcaoFiltroData.SelectedValue
            _envioEmail.DataInicial = TxtDataInicial.Value
            _envioEmail.DataFinal = TxtDataFinal.Value
            _envioEmail.OpcaoFiltroNumeracao = CboOpcaoFiltroNumeracao.SelectedValue
            _envioEmail.TipoEnvioDoBoleto = CboTipoEnvioBoleto.SelectedValue
            _envioEmail.NumeroInicial = TxtNumeroInicial.Text
            _envioEmail.NumeroFinal = TxtNumeroFinal.Text
            ' The series is upper-cased and trimmed so it matches the form produced by
            ' LimparFiltros.
            _envioEmail.SerieRps = TxtSerie.Text.ToUpper().Trim()
            _envioEmail.ListarDocumentosEnviados = ChkListarDocumentosEnviados.Checked
            _envioEmail.ListarDocumentosCancelados = ChkListarDocumentosCancelados.Checked
            _envioEmail.ListarSomenteComEntradaConfirmada = ChkListarSomenteComEntradaConfirmada.Checked
        Else
            _envioEmail.Processo = CboProcessoWhats.SelectedValue
            _envioEmail.TipoLayoutBoleto = CboBoletoWhats.SelectedValue
            _envioEmail.ModeloEmail = ModeloEmail.Encontrar(CboModeloWhats.SelectedValue, vCODEMPRESA, enviaWhatsapp)
            _envioEmail.ManterArquivos = ChkManterArquivosWhats.Checked
            _envioEmail.EnviarArquivoXml = ChkEnviarArquivoXmlWhats.Checked
            _envioEmail.EnviarReciboLocacao = ChkEnviarReciboLocacaoWhats.Checked
            _envioEmail.UsaContatoDadosGerais = ChkUsaContatoDadosGerais.Checked
            _envioEmail.UsaContatoCobrancaCliente = ChkUsaContatoDadosCobranca.Checked
            _envioEmail.OpcaoFiltroData = CboOpcaoFiltroDataWhats.SelectedValue
            _envioEmail.DataInicial = TxtDataInicialWhats.Value
            _envioEmail.DataFinal = TxtDataFinalWhats.Value
            _envioEmail.OpcaoFiltroNumeracao = CboOpcaoFiltroNumeracaoWhats.SelectedValue
            _envioEmail.TipoEnvioDoBoleto = CboTipoEnvioBoletoWhats.SelectedValue
            _envioEmail.NumeroInicial = TxtNumeroInicialWhats.Text
            _envioEmail.NumeroFinal = TxtNumeroFinalWhats.Text
            _envioEmail.SerieRps = TxtSerieWhats.Text.ToUpper().Trim()
            _envioEmail.ListarDocumentosEnviados = ChkListarDocumentosEnviadosWhats.Checked
            _envioEmail.ListarDocumentosCancelados = ChkListarDocumentosCanceladosWhats.Checked
            _envioEmail.ListarSomenteComEntradaConfirmada = ChkListarSomenteComEntradaConfirmadaWhats.Checked
        End If
    End Sub

    ''' <summary>
    ''' A lighter refresh than CarregarValoresEnvioEmail: it updates only the action (e-mail only),
    ''' the boleto layout and the template. Not envioEmail makes the template lookup search WhatsApp
    ''' templates on the WhatsApp tab.
    ''' </summary>
    Private Sub AtualizarOpcoesEnvio(envioEmail As Boolean)
        If envioEmail Then _envioEmail.Acao = CboAcao.SelectedValue
        _envioEmail.TipoLayoutBoleto = If(envioEmail, CboBoleto.SelectedValue, CboBoletoWhats.SelectedValue)
        _envioEmail.ModeloEmail = ModeloEmail.Encontrar(If(envioEmail, CboModelo.SelectedValue, CboModeloWhats.SelectedValue), vCODEMPRESA, Not envioEmail)
    End Sub

    ''' <summary>
    ''' Unbinds the grid and turns off column auto-generation, so only the columns defined on the
    ''' grid appear once data is bound. It also enables double buffering for the grid.
    ''' </summary>
    Private Sub InicializarDataGridView(envioEmail As Boolean)
        If envioEmail Then
            DgvDados.DataSource = Nothing
            DgvDados.AutoGenerateColumns = False
            DataGridViewExtension.DoubleBuffered(DgvDados, True)
        Else
            DgvDadosWhats.DataSource = Nothing
            DgvDadosWhats.AutoGenerateColumns = False
            DataGridViewExtension.DoubleBuffered(DgvDadosWhats, True)
        End If
    End Sub

    ''' <summary>
    ''' Enables the selection, mark-as-sent and execute buttons of one tab; nothing here disables
    ''' them again.
    ''' </summary>
    Private Sub HabilitarBotoes(envioEmail As Boolean)
        If envioEmail Then
            BtnSelecionarTodos.Enabled = True
            BtnDeselecionarTodos.Enabled = True
            BtnInverterSelecao.Enabled = True
            BtnAtribuirEmailEnviado.Enabled = True
            BtnExecutar.Enabled = True
        Else
            BtnSelecionarTodosWhats.Enabled = True
            BtnDeselecionarTodosWhats.Enabled = True
            BtnInverterSelecaoWhats.Enabled = True
            BtnAtribuirWhatsEnviado.Enabled = True
            BtnExecutarWhats.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The status bar is refreshed so its text paints before the company list and form reset run.
    ''' </summary>
    Private Sub FrmEnvioMensagens_Load(sender As Object, e As EventArgs) Handles Me.Load
        TsLblInformacoes.Text = RetornaInformacaoBarraStatus()
        StsBarraStatus.Refresh()
        InicializarFormulario()
    End Sub

    ''' <summary>
    ''' A single handler serves both grids and chooses the grid by the selected tab, not by sender.
    ''' Committing a dirty cell at once, such as a checkbox click, pushes the value to the bound
    ''' data immediately instead of when the cell loses focus.
    ''' </summary>
    Private Sub DgvDados_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles DgvDados.CurrentCellDirtyStateChanged, DgvDadosWhats.CurrentCellDirtyStateChanged
        If TabControl.SelectedIndex.Equals(0) Then
            If DgvDados.IsCurrentCellDirty Then
                DgvDados.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        Else
            If DgvDadosWhats.IsCurrentCellDirty Then
                DgvDadosWhats.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End If
    End Sub

End Class
End Namespace
