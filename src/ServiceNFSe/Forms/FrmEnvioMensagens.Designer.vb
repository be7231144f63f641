Namespace Forms
Partial Class FrmEnvioMensagens
    Inherits System.Windows.Forms.Form

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Ele pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEnvioMensagens))
        Me.StsBarraStatus = New System.Windows.Forms.StatusStrip()
        Me.TsLblInformacoes = New System.Windows.Forms.ToolStripStatusLabel()
        Me.gbxEmpresa = New System.Windows.Forms.GroupBox()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPageEmail = New System.Windows.Forms.TabPage()
        Me.BtnAtribuirEmailEnviado = New System.Windows.Forms.Button()
        Me.lbSelecionados = New System.Windows.Forms.Label()
        Me.BtnInverterSelecao = New System.Windows.Forms.Button()
        Me.BtnDeselecionarTodos = New System.Windows.Forms.Button()
        Me.BtnSelecionarTodos = New System.Windows.Forms.Button()
        Me.lbListados = New System.Windows.Forms.Label()
        Me.PnlDados = New System.Windows.Forms.Panel()
        Me.DgvDados = New System.Windows.Forms.DataGridView()
        Me.PnlBotoes = New System.Windows.Forms.Panel()
        Me.BtnAbrirDiretorioXML = New System.Windows.Forms.Button()
        Me.BtnAbrirDiretorioPDF = New System.Windows.Forms.Button()
        Me.gbMensagem = New System.Windows.Forms.GroupBox()
        Me.rtMensagem = New System.Windows.Forms.RichTextBox()
        Me.BtnExecutar = New System.Windows.Forms.Button()
        Me.GbxFiltros = New System.Windows.Forms.GroupBox()
        Me.btnAtivarModelo = New System.Windows.Forms.Button()
        Me.btnCadastrarModelo = New System.Windows.Forms.Button()
        Me.btnEditarModelo = New System.Windows.Forms.Button()
        Me.CboBoleto = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CboModelo = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CboProcesso = New System.Windows.Forms.ComboBox()
        Me.Ação = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CboAcao = New System.Windows.Forms.ComboBox()
        Me.GbxFiltros2 = New System.Windows.Forms.GroupBox()
        Me.CboTipoEnvioBoleto = New System.Windows.Forms.ComboBox()
        Me.lblTipoEnvioBoleto = New System.Windows.Forms.Label()
        Me.lblFiltrarPor = New System.Windows.Forms.Label()
        Me.rdbNumero = New System.Windows.Forms.RadioButton()
        Me.ChkListarSomenteComEntradaConfirmada = New System.Windows.Forms.CheckBox()
        Me.ChkListarDocumentosCancelados = New System.Windows.Forms.CheckBox()
        Me.ChkListarDocumentosEnviados = New System.Windows.Forms.CheckBox()
        Me.rdbData = New System.Windows.Forms.RadioButton()
        Me.TxtCodCliente = New System.Windows.Forms.TextBox()
        Me.flpFiltrarPor = New System.Windows.Forms.FlowLayoutPanel()
        Me.GbxUtilizarData = New System.Windows.Forms.GroupBox()
        Me.TxtDataFinal = New BetterEditBox.BetterDateTimePicker()
        Me.CboOpcaoFiltroData = New System.Windows.Forms.ComboBox()
        Me.lbDataFinal = New System.Windows.Forms.Label()
        Me.lbDataInicial = New System.Windows.Forms.Label()
        Me.TxtDataInicial = New BetterEditBox.BetterDateTimePicker()
        Me.GbxUtilizarNumero = New System.Windows.Forms.GroupBox()
        Me.lbNotaFinal = New System.Windows.Forms.Label()
        Me.CboOpcaoFiltroNumeracao = New System.Windows.Forms.ComboBox()
        Me.lbNotaInicial = New System.Windows.Forms.Label()
        Me.TxtNumeroInicial = New ServiceNFSe.TextBoxNumeros()
        Me.TxtNumeroFinal = New ServiceNFSe.TextBoxNumeros()
        Me.Cliente = New System.Windows.Forms.Label()
        Me.TxtSerie = New System.Windows.Forms.TextBox()
        Me.LblSerie = New System.Windows.Forms.Label()
        Me.BtnFiltrar = New System.Windows.Forms.Button()
        Me.GbxFiltros3 = New System.Windows.Forms.GroupBox()
        Me.ChkManterArquivos = New System.Windows.Forms.CheckBox()
        Me.ChkUsaEmailDadosGerais = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarArquivoXml = New System.Windows.Forms.CheckBox()
        Me.ChkUsaEmailEnderecoNota = New System.Windows.Forms.CheckBox()
        Me.ChkUsaEmailCobrancaCliente = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarReciboLocacao = New System.Windows.Forms.CheckBox()
        Me.TabPageWhats = New System.Windows.Forms.TabPage()
        Me.BtnAtribuirWhatsEnviado = New System.Windows.Forms.Button()
        Me.lbSelecionadosWhats = New System.Windows.Forms.Label()
        Me.BtnInverterSelecaoWhats = New System.Windows.Forms.Button()
        Me.BtnDeselecionarTodosWhats = New System.Windows.Forms.Button()
        Me.BtnSelecionarTodosWhats = New System.Windows.Forms.Button()
        Me.lbListadosWhats = New System.Windows.Forms.Label()
        Me.PnlDadosWhats = New System.Windows.Forms.Panel()
        Me.DgvDadosWhats = New System.Windows.Forms.DataGridView()
        Me.ChkSelecionadoWhats = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ImgSituacaoWhats = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataHoraProcessoWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtCodigoClienteWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNomeClienteWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtParaWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNumeroLoteWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNumeroRPSWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNumeroNFSeWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNumeroReciboLocacaoWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImgXMLEnviadoWhats = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgNFSeEnviadaWhats = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgBoletoEnviadoWhats = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgReciboLocacaoEnviadoWhats = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgDanfeEnviadaWhats = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgDanfceEnviadaWhats = New System.Windows.Forms.DataGridViewImageColumn()
        Me.TxtCCWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtCCOWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtDataEmissaoDuplicataWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtChaveSigmaWhats = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BtnAbrirDiretorioXMLWhats = New System.Windows.Forms.Button()
        Me.BtnAbrirDiretorioPDFWhats = New System.Windows.Forms.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.rtMensagemWhats = New System.Windows.Forms.RichTextBox()
        Me.BtnExecutarWhats = New System.Windows.Forms.Button()
        Me.BtnFiltrarWhats = New System.Windows.Forms.Button()
        Me.GbxFiltrosWhats = New System.Windows.Forms.GroupBox()
        Me.btnAtivarModeloWhats = New System.Windows.Forms.Button()
        Me.btnCadastrarModeloWhats = New System.Windows.Forms.Button()
        Me.btnEditarModeloWhats = New System.Windows.Forms.Button()
        Me.CboBoletoWhats = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CboModeloWhats = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CboProcessoWhats = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GbxFiltros2Whats = New System.Windows.Forms.GroupBox()
        Me.CboTipoEnvioBoletoWhats = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ChkListarSomenteComEntradaConfirmadaWhats = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.rdbNumeroWhats = New System.Windows.Forms.RadioButton()
        Me.ChkListarDocumentosCanceladosWhats = New System.Windows.Forms.CheckBox()
        Me.ChkListarDocumentosEnviadosWhats = New System.Windows.Forms.CheckBox()
        Me.rdbDataWhats = New System.Windows.Forms.RadioButton()
        Me.TxtCodClienteWhats = New System.Windows.Forms.TextBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.GbxUtilizarDataWhats = New System.Windows.Forms.GroupBox()
        Me.TxtDataFinalWhats = New BetterEditBox.BetterDateTimePicker()
        Me.CboOpcaoFiltroDataWhats = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxtDataInicialWhats = New BetterEditBox.BetterDateTimePicker()
        Me.GbxUtilizarNumeroWhats = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.CboOpcaoFiltroNumeracaoWhats = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TxtNumeroInicialWhats = New ServiceNFSe.TextBoxNumeros()
        Me.TxtNumeroFinalWhats = New ServiceNFSe.TextBoxNumeros()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxtSerieWhats = New System.Windows.Forms.TextBox()
        Me.LblSerieWhats = New System.Windows.Forms.Label()
        Me.GbxFiltros3Whats = New System.Windows.Forms.GroupBox()
        Me.ChkUsaContatoDadosGerais = New System.Windows.Forms.CheckBox()
        Me.ChkManterArquivosWhats = New System.Windows.Forms.CheckBox()
        Me.ChkUsaContatoDadosCobranca = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarArquivoXmlWhats = New System.Windows.Forms.CheckBox()
        Me.ChkEnviarReciboLocacaoWhats = New System.Windows.Forms.CheckBox()
        Me.CboEmpresas = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BwkFiltrarDocumentos = New System.ComponentModel.BackgroundWorker()
        Me.BwkEnviarEmails = New System.ComponentModel.BackgroundWorker()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChkSelecionado = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ImgSituacao = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataHoraProcesso = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtCodigoCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNomeCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtPara = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNumeroLote = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNumeroRPS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNumeroNFSe = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtNumeroReciboLocacao = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImgXMLEnviado = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgNFSeEnviada = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgBoletoEnviado = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgReciboLocacaoEnviado = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgDanfeEnviada = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ImgDanfceEnviada = New System.Windows.Forms.DataGridViewImageColumn()
        Me.TxtCC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtCCO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtDataEmissaoDuplicata = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtChaveSigma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StsBarraStatus.SuspendLayout()
        Me.gbxEmpresa.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPageEmail.SuspendLayout()
        Me.PnlDados.SuspendLayout()
        CType(Me.DgvDados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlBotoes.SuspendLayout()
        Me.gbMensagem.SuspendLayout()
        Me.GbxFiltros.SuspendLayout()
        Me.GbxFiltros2.SuspendLayout()
        Me.flpFiltrarPor.SuspendLayout()
        Me.GbxUtilizarData.SuspendLayout()
        Me.GbxUtilizarNumero.SuspendLayout()
        Me.GbxFiltros3.SuspendLayout()
        Me.TabPageWhats.SuspendLayout()
        Me.PnlDadosWhats.SuspendLayout()
        CType(Me.DgvDadosWhats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GbxFiltrosWhats.SuspendLayout()
        Me.GbxFiltros2Whats.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.GbxUtilizarDataWhats.SuspendLayout()
        Me.GbxUtilizarNumeroWhats.SuspendLayout()
        Me.GbxFiltros3Whats.SuspendLayout()
        Me.SuspendLayout()
        '
        'StsBarraStatus
        '
        Me.StsBarraStatus.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.StsBarraStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsLblInformacoes})
        Me.StsBarraStatus.Location = New System.Drawing.Point(0, 694)
        Me.StsBarraStatus.Name = "StsBarraStatus"
        Me.StsBarraStatus.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StsBarraStatus.Size = New System.Drawing.Size(1084, 22)
        Me.StsBarraStatus.SizingGrip = False
        Me.StsBarraStatus.TabIndex = 5
        '
        'TsLblInformacoes
        '
        Me.TsLblInformacoes.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.TsLblInformacoes.Name = "TsLblInformacoes"
        Me.TsLblInformacoes.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.TsLblInformacoes.Size = New System.Drawing.Size(0, 17)
        '
        'gbxEmpresa
        '
        Me.gbxEmpresa.Controls.Add(Me.TabControl)
        Me.gbxEmpresa.Controls.Add(Me.CboEmpresas)
        Me.gbxEmpresa.Controls.Add(Me.Label4)
        Me.gbxEmpresa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxEmpresa.Location = New System.Drawing.Point(0, 0)
        Me.gbxEmpresa.Name = "gbxEmpresa"
        Me.gbxEmpresa.Size = New System.Drawing.Size(1084, 694)
        Me.gbxEmpresa.TabIndex = 0
        Me.gbxEmpresa.TabStop = False
        '
        'TabControl
        '
        Me.TabControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl.Controls.Add(Me.TabPageEmail)
        Me.TabControl.Controls.Add(Me.TabPageWhats)
        Me.TabControl.Location = New System.Drawing.Point(6, 42)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(1073, 646)
        Me.TabControl.TabIndex = 3
        '
        'TabPageEmail
        '
        Me.TabPageEmail.Controls.Add(Me.BtnAtribuirEmailEnviado)
        Me.TabPageEmail.Controls.Add(Me.lbSelecionados)
        Me.TabPageEmail.Controls.Add(Me.BtnInverterSelecao)
        Me.TabPageEmail.Controls.Add(Me.BtnDeselecionarTodos)
        Me.TabPageEmail.Controls.Add(Me.BtnSelecionarTodos)
        Me.TabPageEmail.Controls.Add(Me.lbListados)
        Me.TabPageEmail.Controls.Add(Me.PnlDados)
        Me.TabPageEmail.Controls.Add(Me.GbxFiltros)
        Me.TabPageEmail.Controls.Add(Me.GbxFiltros2)
        Me.TabPageEmail.Controls.Add(Me.BtnFiltrar)
        Me.TabPageEmail.Controls.Add(Me.GbxFiltros3)
        Me.TabPageEmail.Location = New System.Drawing.Point(4, 23)
        Me.TabPageEmail.Name = "TabPageEmail"
        Me.TabPageEmail.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageEmail.Size = New System.Drawing.Size(1065, 619)
        Me.TabPageEmail.TabIndex = 0
        Me.TabPageEmail.Text = "E-mail"
        Me.TabPageEmail.UseVisualStyleBackColor = True
        '
        'BtnAtribuirEmailEnviado
        '
        Me.BtnAtribuirEmailEnviado.Enabled = False
        Me.BtnAtribuirEmailEnviado.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Mail
        Me.BtnAtribuirEmailEnviado.Location = New System.Drawing.Point(886, 174)
        Me.BtnAtribuirEmailEnviado.Name = "BtnAtribuirEmailEnviado"
        Me.BtnAtribuirEmailEnviado.Size = New System.Drawing.Size(30, 30)
        Me.BtnAtribuirEmailEnviado.TabIndex = 3
        Me.BtnAtribuirEmailEnviado.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnAtribuirEmailEnviado, "Atribuí o status de email enviado para os itens selecionados.")
        Me.BtnAtribuirEmailEnviado.UseVisualStyleBackColor = True
        '
        'lbSelecionados
        '
        Me.lbSelecionados.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbSelecionados.ForeColor = System.Drawing.Color.Black
        Me.lbSelecionados.Location = New System.Drawing.Point(3, 199)
        Me.lbSelecionados.Name = "lbSelecionados"
        Me.lbSelecionados.Size = New System.Drawing.Size(152, 14)
        Me.lbSelecionados.TabIndex = 14
        Me.lbSelecionados.Tag = ""
        Me.lbSelecionados.Text = "0 - E-mails selecionados"
        Me.lbSelecionados.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnInverterSelecao
        '
        Me.BtnInverterSelecao.Enabled = False
        Me.BtnInverterSelecao.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_transaction
        Me.BtnInverterSelecao.Location = New System.Drawing.Point(849, 174)
        Me.BtnInverterSelecao.Name = "BtnInverterSelecao"
        Me.BtnInverterSelecao.Size = New System.Drawing.Size(30, 30)
        Me.BtnInverterSelecao.TabIndex = 2
        Me.BtnInverterSelecao.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnInverterSelecao, "Inverter a marcação dos documentos")
        Me.BtnInverterSelecao.UseVisualStyleBackColor = True
        '
        'BtnDeselecionarTodos
        '
        Me.BtnDeselecionarTodos.Enabled = False
        Me.BtnDeselecionarTodos.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Uncheck
        Me.BtnDeselecionarTodos.Location = New System.Drawing.Point(812, 174)
        Me.BtnDeselecionarTodos.Name = "BtnDeselecionarTodos"
        Me.BtnDeselecionarTodos.Size = New System.Drawing.Size(30, 30)
        Me.BtnDeselecionarTodos.TabIndex = 1
        Me.BtnDeselecionarTodos.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnDeselecionarTodos, "Desmarcar todos os documentos")
        Me.BtnDeselecionarTodos.UseVisualStyleBackColor = True
        '
        'BtnSelecionarTodos
        '
        Me.BtnSelecionarTodos.Enabled = False
        Me.BtnSelecionarTodos.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Check
        Me.BtnSelecionarTodos.Location = New System.Drawing.Point(775, 174)
        Me.BtnSelecionarTodos.Name = "BtnSelecionarTodos"
        Me.BtnSelecionarTodos.Size = New System.Drawing.Size(30, 30)
        Me.BtnSelecionarTodos.TabIndex = 0
        Me.BtnSelecionarTodos.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnSelecionarTodos, "Marcar todos os documentos")
        Me.BtnSelecionarTodos.UseVisualStyleBackColor = True
        '
        'lbListados
        '
        Me.lbListados.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbListados.ForeColor = System.Drawing.Color.Black
        Me.lbListados.Location = New System.Drawing.Point(157, 200)
        Me.lbListados.Name = "lbListados"
        Me.lbListados.Size = New System.Drawing.Size(133, 12)
        Me.lbListados.TabIndex = 13
        Me.lbListados.Tag = ""
        Me.lbListados.Text = "0 - E-mails listados"
        Me.lbListados.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PnlDados
        '
        Me.PnlDados.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PnlDados.Controls.Add(Me.DgvDados)
        Me.PnlDados.Controls.Add(Me.PnlBotoes)
        Me.PnlDados.Location = New System.Drawing.Point(6, 216)
        Me.PnlDados.Name = "PnlDados"
        Me.PnlDados.Size = New System.Drawing.Size(1053, 389)
        Me.PnlDados.TabIndex = 12
        '
        'DgvDados
        '
        Me.DgvDados.AllowUserToAddRows = False
        Me.DgvDados.AllowUserToDeleteRows = False
        Me.DgvDados.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.DgvDados.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DgvDados.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DgvDados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DgvDados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ChkSelecionado, Me.ImgSituacao, Me.DataHoraProcesso, Me.TxtCodigoCliente, Me.TxtNomeCliente, Me.TxtPara, Me.TxtNumeroLote, Me.TxtNumeroRPS, Me.TxtNumeroNFSe, Me.TxtNumeroReciboLocacao, Me.ImgXMLEnviado, Me.ImgNFSeEnviada, Me.ImgBoletoEnviado, Me.ImgReciboLocacaoEnviado, Me.ImgDanfeEnviada, Me.ImgDanfceEnviada, Me.TxtCC, Me.TxtCCO, Me.txtDataEmissaoDuplicata, Me.txtChaveSigma})
        Me.DgvDados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvDados.Location = New System.Drawing.Point(0, 0)
        Me.DgvDados.MultiSelect = False
        Me.DgvDados.Name = "DgvDados"
        Me.DgvDados.RowHeadersVisible = False
        Me.DgvDados.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvDados.Size = New System.Drawing.Size(1053, 250)
        Me.DgvDados.TabIndex = 0
        '
        'PnlBotoes
        '
        Me.PnlBotoes.Controls.Add(Me.BtnAbrirDiretorioXML)
        Me.PnlBotoes.Controls.Add(Me.BtnAbrirDiretorioPDF)
        Me.PnlBotoes.Controls.Add(Me.gbMensagem)
        Me.PnlBotoes.Controls.Add(Me.BtnExecutar)
        Me.PnlBotoes.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlBotoes.Location = New System.Drawing.Point(0, 250)
        Me.PnlBotoes.Name = "PnlBotoes"
        Me.PnlBotoes.Size = New System.Drawing.Size(1053, 139)
        Me.PnlBotoes.TabIndex = 0
        '
        'BtnAbrirDiretorioXML
        '
        Me.BtnAbrirDiretorioXML.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnAbrirDiretorioXML.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Folder
        Me.BtnAbrirDiretorioXML.Location = New System.Drawing.Point(628, 103)
        Me.BtnAbrirDiretorioXML.Name = "BtnAbrirDiretorioXML"
        Me.BtnAbrirDiretorioXML.Size = New System.Drawing.Size(137, 33)
        Me.BtnAbrirDiretorioXML.TabIndex = 2
        Me.BtnAbrirDiretorioXML.Text = "Abrir Diretório XML"
        Me.BtnAbrirDiretorioXML.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAbrirDiretorioXML.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnAbrirDiretorioXML.UseVisualStyleBackColor = True
        '
        'BtnAbrirDiretorioPDF
        '
        Me.BtnAbrirDiretorioPDF.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnAbrirDiretorioPDF.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Folder
        Me.BtnAbrirDiretorioPDF.Location = New System.Drawing.Point(772, 103)
        Me.BtnAbrirDiretorioPDF.Name = "BtnAbrirDiretorioPDF"
        Me.BtnAbrirDiretorioPDF.Size = New System.Drawing.Size(137, 33)
        Me.BtnAbrirDiretorioPDF.TabIndex = 3
        Me.BtnAbrirDiretorioPDF.Text = "Abrir Diretório PDF"
        Me.BtnAbrirDiretorioPDF.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAbrirDiretorioPDF.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnAbrirDiretorioPDF.UseVisualStyleBackColor = True
        '
        'gbMensagem
        '
        Me.gbMensagem.Controls.Add(Me.rtMensagem)
        Me.gbMensagem.Dock = System.Windows.Forms.DockStyle.Top
        Me.gbMensagem.Location = New System.Drawing.Point(0, 0)
        Me.gbMensagem.Name = "gbMensagem"
        Me.gbMensagem.Size = New System.Drawing.Size(1053, 100)
        Me.gbMensagem.TabIndex = 0
        Me.gbMensagem.TabStop = False
        Me.gbMensagem.Text = " Mensagem "
        '
        'rtMensagem
        '
        Me.rtMensagem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtMensagem.Location = New System.Drawing.Point(3, 18)
        Me.rtMensagem.Name = "rtMensagem"
        Me.rtMensagem.ReadOnly = True
        Me.rtMensagem.Size = New System.Drawing.Size(1047, 79)
        Me.rtMensagem.TabIndex = 0
        Me.rtMensagem.Text = ""
        '
        'BtnExecutar
        '
        Me.BtnExecutar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnExecutar.Enabled = False
        Me.BtnExecutar.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Ok
        Me.BtnExecutar.Location = New System.Drawing.Point(916, 103)
        Me.BtnExecutar.Name = "BtnExecutar"
        Me.BtnExecutar.Size = New System.Drawing.Size(137, 33)
        Me.BtnExecutar.TabIndex = 4
        Me.BtnExecutar.Text = "Executar"
        Me.BtnExecutar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnExecutar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnExecutar.UseVisualStyleBackColor = True
        '
        'GbxFiltros
        '
        Me.GbxFiltros.Controls.Add(Me.btnAtivarModelo)
        Me.GbxFiltros.Controls.Add(Me.btnCadastrarModelo)
        Me.GbxFiltros.Controls.Add(Me.btnEditarModelo)
        Me.GbxFiltros.Controls.Add(Me.CboBoleto)
        Me.GbxFiltros.Controls.Add(Me.Label2)
        Me.GbxFiltros.Controls.Add(Me.CboModelo)
        Me.GbxFiltros.Controls.Add(Me.Label5)
        Me.GbxFiltros.Controls.Add(Me.CboProcesso)
        Me.GbxFiltros.Controls.Add(Me.Ação)
        Me.GbxFiltros.Controls.Add(Me.Label1)
        Me.GbxFiltros.Controls.Add(Me.CboAcao)
        Me.GbxFiltros.Location = New System.Drawing.Point(6, 1)
        Me.GbxFiltros.Name = "GbxFiltros"
        Me.GbxFiltros.Size = New System.Drawing.Size(323, 165)
        Me.GbxFiltros.TabIndex = 11
        Me.GbxFiltros.TabStop = False
        '
        'btnAtivarModelo
        '
        Me.btnAtivarModelo.AutoEllipsis = True
        Me.btnAtivarModelo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAtivarModelo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnAtivarModelo.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_send4
        Me.btnAtivarModelo.Location = New System.Drawing.Point(148, 133)
        Me.btnAtivarModelo.Name = "btnAtivarModelo"
        Me.btnAtivarModelo.Size = New System.Drawing.Size(83, 26)
        Me.btnAtivarModelo.TabIndex = 35
        Me.btnAtivarModelo.TabStop = False
        Me.btnAtivarModelo.Text = "&Reativar"
        Me.btnAtivarModelo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAtivarModelo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAtivarModelo.UseVisualStyleBackColor = True
        '
        'btnCadastrarModelo
        '
        Me.btnCadastrarModelo.AutoEllipsis = True
        Me.btnCadastrarModelo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCadastrarModelo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnCadastrarModelo.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Add
        Me.btnCadastrarModelo.Location = New System.Drawing.Point(62, 133)
        Me.btnCadastrarModelo.Name = "btnCadastrarModelo"
        Me.btnCadastrarModelo.Size = New System.Drawing.Size(83, 26)
        Me.btnCadastrarModelo.TabIndex = 35
        Me.btnCadastrarModelo.TabStop = False
        Me.btnCadastrarModelo.Text = "&Cadastrar"
        Me.btnCadastrarModelo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCadastrarModelo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCadastrarModelo.UseVisualStyleBackColor = True
        '
        'btnEditarModelo
        '
        Me.btnEditarModelo.AutoEllipsis = True
        Me.btnEditarModelo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnEditarModelo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnEditarModelo.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Edit
        Me.btnEditarModelo.Location = New System.Drawing.Point(234, 133)
        Me.btnEditarModelo.Name = "btnEditarModelo"
        Me.btnEditarModelo.Size = New System.Drawing.Size(83, 26)
        Me.btnEditarModelo.TabIndex = 34
        Me.btnEditarModelo.TabStop = False
        Me.btnEditarModelo.Text = "&Editar"
        Me.btnEditarModelo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnEditarModelo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEditarModelo.UseVisualStyleBackColor = True
        '
        'CboBoleto
        '
        Me.CboBoleto.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CboBoleto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboBoleto.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboBoleto.ForeColor = System.Drawing.Color.DarkRed
        Me.CboBoleto.FormattingEnabled = True
        Me.CboBoleto.Items.AddRange(New Object() {"Não Enviar", "Individual", "Carnê", "Fatura 2", "Publicidade", "Aceite"})
        Me.CboBoleto.Location = New System.Drawing.Point(65, 67)
        Me.CboBoleto.Name = "CboBoleto"
        Me.CboBoleto.Size = New System.Drawing.Size(253, 22)
        Me.CboBoleto.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 14)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Boleto:"
        '
        'CboModelo
        '
        Me.CboModelo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CboModelo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboModelo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboModelo.ForeColor = System.Drawing.Color.DarkRed
        Me.CboModelo.FormattingEnabled = True
        Me.CboModelo.Location = New System.Drawing.Point(65, 95)
        Me.CboModelo.Name = "CboModelo"
        Me.CboModelo.Size = New System.Drawing.Size(253, 22)
        Me.CboModelo.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(53, 14)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Processo:"
        '
        'CboProcesso
        '
        Me.CboProcesso.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboProcesso.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.CboProcesso.ForeColor = System.Drawing.Color.DarkRed
        Me.CboProcesso.FormattingEnabled = True
        Me.CboProcesso.Items.AddRange(New Object() {"0 - Todos", "1 - Envio E-mail NFS", "2 - Envio E-mail Recibo Locação"})
        Me.CboProcesso.Location = New System.Drawing.Point(65, 11)
        Me.CboProcesso.Name = "CboProcesso"
        Me.CboProcesso.Size = New System.Drawing.Size(253, 22)
        Me.CboProcesso.TabIndex = 1
        '
        'Ação
        '
        Me.Ação.AutoSize = True
        Me.Ação.Location = New System.Drawing.Point(25, 42)
        Me.Ação.Name = "Ação"
        Me.Ação.Size = New System.Drawing.Size(34, 14)
        Me.Ação.TabIndex = 2
        Me.Ação.Text = "Ação:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 100)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 14)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Modelo:"
        '
        'CboAcao
        '
        Me.CboAcao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CboAcao.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboAcao.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboAcao.ForeColor = System.Drawing.Color.DarkRed
        Me.CboAcao.FormattingEnabled = True
        Me.CboAcao.Location = New System.Drawing.Point(65, 39)
        Me.CboAcao.Name = "CboAcao"
        Me.CboAcao.Size = New System.Drawing.Size(253, 22)
        Me.CboAcao.TabIndex = 3
        '
        'GbxFiltros2
        '
        Me.GbxFiltros2.Controls.Add(Me.CboTipoEnvioBoleto)
        Me.GbxFiltros2.Controls.Add(Me.lblTipoEnvioBoleto)
        Me.GbxFiltros2.Controls.Add(Me.lblFiltrarPor)
        Me.GbxFiltros2.Controls.Add(Me.rdbNumero)
        Me.GbxFiltros2.Controls.Add(Me.ChkListarSomenteComEntradaConfirmada)
        Me.GbxFiltros2.Controls.Add(Me.ChkListarDocumentosCancelados)
        Me.GbxFiltros2.Controls.Add(Me.ChkListarDocumentosEnviados)
        Me.GbxFiltros2.Controls.Add(Me.rdbData)
        Me.GbxFiltros2.Controls.Add(Me.TxtCodCliente)
        Me.GbxFiltros2.Controls.Add(Me.flpFiltrarPor)
        Me.GbxFiltros2.Controls.Add(Me.Cliente)
        Me.GbxFiltros2.Controls.Add(Me.TxtSerie)
        Me.GbxFiltros2.Controls.Add(Me.LblSerie)
        Me.GbxFiltros2.Location = New System.Drawing.Point(335, 1)
        Me.GbxFiltros2.Name = "GbxFiltros2"
        Me.GbxFiltros2.Size = New System.Drawing.Size(534, 165)
        Me.GbxFiltros2.TabIndex = 11
        Me.GbxFiltros2.TabStop = False
        '
        'CboTipoEnvioBoleto
        '
        Me.CboTipoEnvioBoleto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTipoEnvioBoleto.FormattingEnabled = True
        Me.CboTipoEnvioBoleto.Location = New System.Drawing.Point(402, 59)
        Me.CboTipoEnvioBoleto.Name = "CboTipoEnvioBoleto"
        Me.CboTipoEnvioBoleto.Size = New System.Drawing.Size(126, 22)
        Me.CboTipoEnvioBoleto.TabIndex = 16
        '
        'lblTipoEnvioBoleto
        '
        Me.lblTipoEnvioBoleto.AutoSize = True
        Me.lblTipoEnvioBoleto.Location = New System.Drawing.Point(402, 42)
        Me.lblTipoEnvioBoleto.Name = "lblTipoEnvioBoleto"
        Me.lblTipoEnvioBoleto.Size = New System.Drawing.Size(126, 14)
        Me.lblTipoEnvioBoleto.TabIndex = 15
        Me.lblTipoEnvioBoleto.Text = "Tipo de Envio do Boleto:"
        '
        'lblFiltrarPor
        '
        Me.lblFiltrarPor.AutoSize = True
        Me.lblFiltrarPor.Location = New System.Drawing.Point(6, 14)
        Me.lblFiltrarPor.Name = "lblFiltrarPor"
        Me.lblFiltrarPor.Size = New System.Drawing.Size(59, 14)
        Me.lblFiltrarPor.TabIndex = 12
        Me.lblFiltrarPor.Text = "Filtrar por:"
        '
        'rdbNumero
        '
        Me.rdbNumero.AutoSize = True
        Me.rdbNumero.Location = New System.Drawing.Point(126, 12)
        Me.rdbNumero.Name = "rdbNumero"
        Me.rdbNumero.Size = New System.Drawing.Size(65, 18)
        Me.rdbNumero.TabIndex = 14
        Me.rdbNumero.Text = "Número"
        Me.rdbNumero.UseVisualStyleBackColor = True
        '
        'ChkListarSomenteComEntradaConfirmada
        '
        Me.ChkListarSomenteComEntradaConfirmada.AutoSize = True
        Me.ChkListarSomenteComEntradaConfirmada.Location = New System.Drawing.Point(278, 83)
        Me.ChkListarSomenteComEntradaConfirmada.Name = "ChkListarSomenteComEntradaConfirmada"
        Me.ChkListarSomenteComEntradaConfirmada.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkListarSomenteComEntradaConfirmada.Size = New System.Drawing.Size(123, 32)
        Me.ChkListarSomenteComEntradaConfirmada.TabIndex = 7
        Me.ChkListarSomenteComEntradaConfirmada.Text = "Listar somente com" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "entrada confirmada"
        Me.ToolTip1.SetToolTip(Me.ChkListarSomenteComEntradaConfirmada, "Filtra apenas documentos cujo boleto tenha a entrada confirmada")
        Me.ChkListarSomenteComEntradaConfirmada.UseVisualStyleBackColor = True
        '
        'ChkListarDocumentosCancelados
        '
        Me.ChkListarDocumentosCancelados.AutoSize = True
        Me.ChkListarDocumentosCancelados.Location = New System.Drawing.Point(278, 66)
        Me.ChkListarDocumentosCancelados.Name = "ChkListarDocumentosCancelados"
        Me.ChkListarDocumentosCancelados.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkListarDocumentosCancelados.Size = New System.Drawing.Size(110, 18)
        Me.ChkListarDocumentosCancelados.TabIndex = 7
        Me.ChkListarDocumentosCancelados.Text = "Listar canceladas"
        Me.ToolTip1.SetToolTip(Me.ChkListarDocumentosCancelados, "Lista documentos cuja nota fiscal tenha sido cancelada")
        Me.ChkListarDocumentosCancelados.UseVisualStyleBackColor = True
        '
        'ChkListarDocumentosEnviados
        '
        Me.ChkListarDocumentosEnviados.AutoSize = True
        Me.ChkListarDocumentosEnviados.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkListarDocumentosEnviados.Location = New System.Drawing.Point(278, 42)
        Me.ChkListarDocumentosEnviados.Name = "ChkListarDocumentosEnviados"
        Me.ChkListarDocumentosEnviados.Size = New System.Drawing.Size(100, 18)
        Me.ChkListarDocumentosEnviados.TabIndex = 4
        Me.ChkListarDocumentosEnviados.Text = "Listar enviados"
        Me.ToolTip1.SetToolTip(Me.ChkListarDocumentosEnviados, "Lista documentos que já foram enviados")
        Me.ChkListarDocumentosEnviados.UseVisualStyleBackColor = True
        '
        'rdbData
        '
        Me.rdbData.AutoSize = True
        Me.rdbData.Checked = True
        Me.rdbData.Location = New System.Drawing.Point(71, 12)
        Me.rdbData.Name = "rdbData"
        Me.rdbData.Size = New System.Drawing.Size(49, 18)
        Me.rdbData.TabIndex = 13
        Me.rdbData.TabStop = True
        Me.rdbData.Text = "Data"
        Me.rdbData.UseVisualStyleBackColor = True
        '
        'TxtCodCliente
        '
        Me.TxtCodCliente.BackColor = System.Drawing.Color.White
        Me.TxtCodCliente.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TxtCodCliente.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCodCliente.Location = New System.Drawing.Point(67, 134)
        Me.TxtCodCliente.Name = "TxtCodCliente"
        Me.TxtCodCliente.Size = New System.Drawing.Size(461, 22)
        Me.TxtCodCliente.TabIndex = 3
        '
        'flpFiltrarPor
        '
        Me.flpFiltrarPor.Controls.Add(Me.GbxUtilizarData)
        Me.flpFiltrarPor.Controls.Add(Me.GbxUtilizarNumero)
        Me.flpFiltrarPor.Location = New System.Drawing.Point(6, 34)
        Me.flpFiltrarPor.Name = "flpFiltrarPor"
        Me.flpFiltrarPor.Size = New System.Drawing.Size(266, 80)
        Me.flpFiltrarPor.TabIndex = 12
        '
        'GbxUtilizarData
        '
        Me.GbxUtilizarData.Controls.Add(Me.TxtDataFinal)
        Me.GbxUtilizarData.Controls.Add(Me.CboOpcaoFiltroData)
        Me.GbxUtilizarData.Controls.Add(Me.lbDataFinal)
        Me.GbxUtilizarData.Controls.Add(Me.lbDataInicial)
        Me.GbxUtilizarData.Controls.Add(Me.TxtDataInicial)
        Me.GbxUtilizarData.Location = New System.Drawing.Point(3, 3)
        Me.GbxUtilizarData.Name = "GbxUtilizarData"
        Me.GbxUtilizarData.Size = New System.Drawing.Size(259, 74)
        Me.GbxUtilizarData.TabIndex = 12
        Me.GbxUtilizarData.TabStop = False
        '
        'TxtDataFinal
        '
        Me.TxtDataFinal.AllowNull = False
        Me.TxtDataFinal.Checked = False
        Me.TxtDataFinal.DateFormat = BetterEditBox.BetterDateTimePicker.DateFormatTypes.ptBR
        Me.TxtDataFinal.Location = New System.Drawing.Point(167, 41)
        Me.TxtDataFinal.Name = "TxtDataFinal"
        Me.TxtDataFinal.Size = New System.Drawing.Size(87, 24)
        Me.TxtDataFinal.TabIndex = 5
        Me.TxtDataFinal.Value = "11/03/2025"
        '
        'CboOpcaoFiltroData
        '
        Me.CboOpcaoFiltroData.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboOpcaoFiltroData.FormattingEnabled = True
        Me.CboOpcaoFiltroData.Location = New System.Drawing.Point(6, 12)
        Me.CboOpcaoFiltroData.Name = "CboOpcaoFiltroData"
        Me.CboOpcaoFiltroData.Size = New System.Drawing.Size(248, 22)
        Me.CboOpcaoFiltroData.TabIndex = 2
        '
        'lbDataFinal
        '
        Me.lbDataFinal.AutoSize = True
        Me.lbDataFinal.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbDataFinal.Location = New System.Drawing.Point(134, 47)
        Me.lbDataFinal.Name = "lbDataFinal"
        Me.lbDataFinal.Size = New System.Drawing.Size(34, 14)
        Me.lbDataFinal.TabIndex = 4
        Me.lbDataFinal.Text = "Final:"
        '
        'lbDataInicial
        '
        Me.lbDataInicial.AutoSize = True
        Me.lbDataInicial.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbDataInicial.Location = New System.Drawing.Point(4, 46)
        Me.lbDataInicial.Name = "lbDataInicial"
        Me.lbDataInicial.Size = New System.Drawing.Size(39, 14)
        Me.lbDataInicial.TabIndex = 1
        Me.lbDataInicial.Text = "Inicial:"
        '
        'TxtDataInicial
        '
        Me.TxtDataInicial.AllowNull = False
        Me.TxtDataInicial.Checked = False
        Me.TxtDataInicial.DateFormat = BetterEditBox.BetterDateTimePicker.DateFormatTypes.ptBR
        Me.TxtDataInicial.Location = New System.Drawing.Point(42, 41)
        Me.TxtDataInicial.Name = "TxtDataInicial"
        Me.TxtDataInicial.Size = New System.Drawing.Size(87, 24)
        Me.TxtDataInicial.TabIndex = 3
        Me.TxtDataInicial.Value = "11/03/2025"
        '
        'GbxUtilizarNumero
        '
        Me.GbxUtilizarNumero.Controls.Add(Me.lbNotaFinal)
        Me.GbxUtilizarNumero.Controls.Add(Me.CboOpcaoFiltroNumeracao)
        Me.GbxUtilizarNumero.Controls.Add(Me.lbNotaInicial)
        Me.GbxUtilizarNumero.Controls.Add(Me.TxtNumeroInicial)
        Me.GbxUtilizarNumero.Controls.Add(Me.TxtNumeroFinal)
        Me.GbxUtilizarNumero.Enabled = False
        Me.GbxUtilizarNumero.Location = New System.Drawing.Point(3, 83)
        Me.GbxUtilizarNumero.Name = "GbxUtilizarNumero"
        Me.GbxUtilizarNumero.Size = New System.Drawing.Size(259, 76)
        Me.GbxUtilizarNumero.TabIndex = 12
        Me.GbxUtilizarNumero.TabStop = False
        Me.GbxUtilizarNumero.Visible = False
        '
        'lbNotaFinal
        '
        Me.lbNotaFinal.AutoSize = True
        Me.lbNotaFinal.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbNotaFinal.Location = New System.Drawing.Point(132, 49)
        Me.lbNotaFinal.Name = "lbNotaFinal"
        Me.lbNotaFinal.Size = New System.Drawing.Size(34, 14)
        Me.lbNotaFinal.TabIndex = 4
        Me.lbNotaFinal.Text = "Final:"
        '
        'CboOpcaoFiltroNumeracao
        '
        Me.CboOpcaoFiltroNumeracao.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboOpcaoFiltroNumeracao.FormattingEnabled = True
        Me.CboOpcaoFiltroNumeracao.Items.AddRange(New Object() {"Lote", "NFS-e", "RPS"})
        Me.CboOpcaoFiltroNumeracao.Location = New System.Drawing.Point(6, 15)
        Me.CboOpcaoFiltroNumeracao.Name = "CboOpcaoFiltroNumeracao"
        Me.CboOpcaoFiltroNumeracao.Size = New System.Drawing.Size(247, 22)
        Me.CboOpcaoFiltroNumeracao.TabIndex = 1
        '
        'lbNotaInicial
        '
        Me.lbNotaInicial.AutoSize = True
        Me.lbNotaInicial.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbNotaInicial.Location = New System.Drawing.Point(4, 49)
        Me.lbNotaInicial.Name = "lbNotaInicial"
        Me.lbNotaInicial.Size = New System.Drawing.Size(39, 14)
        Me.lbNotaInicial.TabIndex = 2
        Me.lbNotaInicial.Text = "Inicial:"
        '
        'TxtNumeroInicial
        '
        Me.TxtNumeroInicial.BackColor = System.Drawing.Color.White
        Me.TxtNumeroInicial.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNumeroInicial.Location = New System.Drawing.Point(44, 45)
        Me.TxtNumeroInicial.Name = "TxtNumeroInicial"
        Me.TxtNumeroInicial.QuantidadeDeNúmeros = 15
        Me.TxtNumeroInicial.Size = New System.Drawing.Size(78, 22)
        Me.TxtNumeroInicial.TabIndex = 3
        Me.TxtNumeroInicial.Text = "000000000000000"
        Me.TxtNumeroInicial.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtNumeroInicial.UtilizarMáscara = True
        '
        'TxtNumeroFinal
        '
        Me.TxtNumeroFinal.BackColor = System.Drawing.Color.White
        Me.TxtNumeroFinal.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNumeroFinal.Location = New System.Drawing.Point(168, 45)
        Me.TxtNumeroFinal.Name = "TxtNumeroFinal"
        Me.TxtNumeroFinal.QuantidadeDeNúmeros = 15
        Me.TxtNumeroFinal.Size = New System.Drawing.Size(84, 22)
        Me.TxtNumeroFinal.TabIndex = 5
        Me.TxtNumeroFinal.Text = "000000000000000"
        Me.TxtNumeroFinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtNumeroFinal.UtilizarMáscara = True
        '
        'Cliente
        '
        Me.Cliente.AutoSize = True
        Me.Cliente.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cliente.Location = New System.Drawing.Point(64, 117)
        Me.Cliente.Name = "Cliente"
        Me.Cliente.Size = New System.Drawing.Size(44, 14)
        Me.Cliente.TabIndex = 2
        Me.Cliente.Text = "Cliente:"
        '
        'TxtSerie
        '
        Me.TxtSerie.BackColor = System.Drawing.Color.White
        Me.TxtSerie.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TxtSerie.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSerie.Location = New System.Drawing.Point(9, 134)
        Me.TxtSerie.MaxLength = 5
        Me.TxtSerie.Name = "TxtSerie"
        Me.TxtSerie.Size = New System.Drawing.Size(52, 22)
        Me.TxtSerie.TabIndex = 1
        Me.TxtSerie.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LblSerie
        '
        Me.LblSerie.AutoSize = True
        Me.LblSerie.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSerie.Location = New System.Drawing.Point(6, 117)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(35, 14)
        Me.LblSerie.TabIndex = 0
        Me.LblSerie.Text = "Série:"
        '
        'BtnFiltrar
        '
        Me.BtnFiltrar.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Search
        Me.BtnFiltrar.Location = New System.Drawing.Point(923, 173)
        Me.BtnFiltrar.Name = "BtnFiltrar"
        Me.BtnFiltrar.Size = New System.Drawing.Size(137, 30)
        Me.BtnFiltrar.TabIndex = 6
        Me.BtnFiltrar.Text = "Filtrar"
        Me.BtnFiltrar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnFiltrar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnFiltrar.UseVisualStyleBackColor = True
        '
        'GbxFiltros3
        '
        Me.GbxFiltros3.Controls.Add(Me.ChkManterArquivos)
        Me.GbxFiltros3.Controls.Add(Me.ChkUsaEmailDadosGerais)
        Me.GbxFiltros3.Controls.Add(Me.ChkEnviarArquivoXml)
        Me.GbxFiltros3.Controls.Add(Me.ChkUsaEmailEnderecoNota)
        Me.GbxFiltros3.Controls.Add(Me.ChkUsaEmailCobrancaCliente)
        Me.GbxFiltros3.Controls.Add(Me.ChkEnviarReciboLocacao)
        Me.GbxFiltros3.Location = New System.Drawing.Point(875, 1)
        Me.GbxFiltros3.Name = "GbxFiltros3"
        Me.GbxFiltros3.Size = New System.Drawing.Size(184, 165)
        Me.GbxFiltros3.TabIndex = 2
        Me.GbxFiltros3.TabStop = False
        '
        'ChkManterArquivos
        '
        Me.ChkManterArquivos.AutoSize = True
        Me.ChkManterArquivos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkManterArquivos.Location = New System.Drawing.Point(11, 131)
        Me.ChkManterArquivos.Name = "ChkManterArquivos"
        Me.ChkManterArquivos.Size = New System.Drawing.Size(126, 18)
        Me.ChkManterArquivos.TabIndex = 0
        Me.ChkManterArquivos.Text = "Manter Arquivo PDF"
        Me.ChkManterArquivos.UseVisualStyleBackColor = True
        '
        'ChkUsaEmailDadosGerais
        '
        Me.ChkUsaEmailDadosGerais.AutoSize = True
        Me.ChkUsaEmailDadosGerais.Checked = True
        Me.ChkUsaEmailDadosGerais.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkUsaEmailDadosGerais.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkUsaEmailDadosGerais.Location = New System.Drawing.Point(11, 21)
        Me.ChkUsaEmailDadosGerais.Name = "ChkUsaEmailDadosGerais"
        Me.ChkUsaEmailDadosGerais.Size = New System.Drawing.Size(165, 18)
        Me.ChkUsaEmailDadosGerais.TabIndex = 0
        Me.ChkUsaEmailDadosGerais.Text = "E-mail Posto / Dados Gerais"
        Me.ChkUsaEmailDadosGerais.UseVisualStyleBackColor = True
        '
        'ChkEnviarArquivoXml
        '
        Me.ChkEnviarArquivoXml.AutoSize = True
        Me.ChkEnviarArquivoXml.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkEnviarArquivoXml.Location = New System.Drawing.Point(11, 87)
        Me.ChkEnviarArquivoXml.Name = "ChkEnviarArquivoXml"
        Me.ChkEnviarArquivoXml.Size = New System.Drawing.Size(123, 18)
        Me.ChkEnviarArquivoXml.TabIndex = 1
        Me.ChkEnviarArquivoXml.Text = "Enviar Arquivo XML"
        Me.ChkEnviarArquivoXml.UseVisualStyleBackColor = True
        '
        'ChkUsaEmailEnderecoNota
        '
        Me.ChkUsaEmailEnderecoNota.AutoSize = True
        Me.ChkUsaEmailEnderecoNota.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkUsaEmailEnderecoNota.Location = New System.Drawing.Point(11, 43)
        Me.ChkUsaEmailEnderecoNota.Name = "ChkUsaEmailEnderecoNota"
        Me.ChkUsaEmailEnderecoNota.Size = New System.Drawing.Size(148, 18)
        Me.ChkUsaEmailEnderecoNota.TabIndex = 1
        Me.ChkUsaEmailEnderecoNota.Text = "E-mail Endereço de Nota"
        Me.ChkUsaEmailEnderecoNota.UseVisualStyleBackColor = True
        '
        'ChkUsaEmailCobrancaCliente
        '
        Me.ChkUsaEmailCobrancaCliente.AutoSize = True
        Me.ChkUsaEmailCobrancaCliente.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkUsaEmailCobrancaCliente.Location = New System.Drawing.Point(11, 65)
        Me.ChkUsaEmailCobrancaCliente.Name = "ChkUsaEmailCobrancaCliente"
        Me.ChkUsaEmailCobrancaCliente.Size = New System.Drawing.Size(143, 18)
        Me.ChkUsaEmailCobrancaCliente.TabIndex = 2
        Me.ChkUsaEmailCobrancaCliente.Text = "E-mail Cobrança Cliente"
        Me.ChkUsaEmailCobrancaCliente.UseVisualStyleBackColor = True
        '
        'ChkEnviarReciboLocacao
        '
        Me.ChkEnviarReciboLocacao.AutoSize = True
        Me.ChkEnviarReciboLocacao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkEnviarReciboLocacao.Location = New System.Drawing.Point(11, 109)
        Me.ChkEnviarReciboLocacao.Name = "ChkEnviarReciboLocacao"
        Me.ChkEnviarReciboLocacao.Size = New System.Drawing.Size(135, 18)
        Me.ChkEnviarReciboLocacao.TabIndex = 2
        Me.ChkEnviarReciboLocacao.Text = "Enviar Recibo Locação"
        Me.ChkEnviarReciboLocacao.UseVisualStyleBackColor = True
        '
        'TabPageWhats
        '
        Me.TabPageWhats.Controls.Add(Me.BtnAtribuirWhatsEnviado)
        Me.TabPageWhats.Controls.Add(Me.lbSelecionadosWhats)
        Me.TabPageWhats.Controls.Add(Me.BtnInverterSelecaoWhats)
        Me.TabPageWhats.Controls.Add(Me.BtnDeselecionarTodosWhats)
        Me.TabPageWhats.Controls.Add(Me.BtnSelecionarTodosWhats)
        Me.TabPageWhats.Controls.Add(Me.lbListadosWhats)
        Me.TabPageWhats.Controls.Add(Me.PnlDadosWhats)
        Me.TabPageWhats.Controls.Add(Me.BtnFiltrarWhats)
        Me.TabPageWhats.Controls.Add(Me.GbxFiltrosWhats)
        Me.TabPageWhats.Controls.Add(Me.GbxFiltros2Whats)
        Me.TabPageWhats.Controls.Add(Me.GbxFiltros3Whats)
        Me.TabPageWhats.Location = New System.Drawing.Point(4, 23)
        Me.TabPageWhats.Name = "TabPageWhats"
        Me.TabPageWhats.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageWhats.Size = New System.Drawing.Size(1065, 619)
        Me.TabPageWhats.TabIndex = 1
        Me.TabPageWhats.Text = "Whatsapp"
        Me.TabPageWhats.UseVisualStyleBackColor = True
        '
        'BtnAtribuirWhatsEnviado
        '
        Me.BtnAtribuirWhatsEnviado.Enabled = False
        Me.BtnAtribuirWhatsEnviado.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Mail
        Me.BtnAtribuirWhatsEnviado.Location = New System.Drawing.Point(886, 174)
        Me.BtnAtribuirWhatsEnviado.Name = "BtnAtribuirWhatsEnviado"
        Me.BtnAtribuirWhatsEnviado.Size = New System.Drawing.Size(30, 30)
        Me.BtnAtribuirWhatsEnviado.TabIndex = 19
        Me.BtnAtribuirWhatsEnviado.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnAtribuirWhatsEnviado, "Atribuí o status de email enviado para os itens selecionados.")
        Me.BtnAtribuirWhatsEnviado.UseVisualStyleBackColor = True
        '
        'lbSelecionadosWhats
        '
        Me.lbSelecionadosWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbSelecionadosWhats.ForeColor = System.Drawing.Color.Black
        Me.lbSelecionadosWhats.Location = New System.Drawing.Point(3, 199)
        Me.lbSelecionadosWhats.Name = "lbSelecionadosWhats"
        Me.lbSelecionadosWhats.Size = New System.Drawing.Size(152, 14)
        Me.lbSelecionadosWhats.TabIndex = 23
        Me.lbSelecionadosWhats.Tag = ""
        Me.lbSelecionadosWhats.Text = "0 - Documentos selecionados"
        Me.lbSelecionadosWhats.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnInverterSelecaoWhats
        '
        Me.BtnInverterSelecaoWhats.Enabled = False
        Me.BtnInverterSelecaoWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_transaction
        Me.BtnInverterSelecaoWhats.Location = New System.Drawing.Point(849, 174)
        Me.BtnInverterSelecaoWhats.Name = "BtnInverterSelecaoWhats"
        Me.BtnInverterSelecaoWhats.Size = New System.Drawing.Size(30, 30)
        Me.BtnInverterSelecaoWhats.TabIndex = 18
        Me.BtnInverterSelecaoWhats.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnInverterSelecaoWhats, "Inverter a marcação dos documentos")
        Me.BtnInverterSelecaoWhats.UseVisualStyleBackColor = True
        '
        'BtnDeselecionarTodosWhats
        '
        Me.BtnDeselecionarTodosWhats.Enabled = False
        Me.BtnDeselecionarTodosWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Uncheck
        Me.BtnDeselecionarTodosWhats.Location = New System.Drawing.Point(812, 174)
        Me.BtnDeselecionarTodosWhats.Name = "BtnDeselecionarTodosWhats"
        Me.BtnDeselecionarTodosWhats.Size = New System.Drawing.Size(30, 30)
        Me.BtnDeselecionarTodosWhats.TabIndex = 17
        Me.BtnDeselecionarTodosWhats.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnDeselecionarTodosWhats, "Desmarcar todos os documentos")
        Me.BtnDeselecionarTodosWhats.UseVisualStyleBackColor = True
        '
        'BtnSelecionarTodosWhats
        '
        Me.BtnSelecionarTodosWhats.Enabled = False
        Me.BtnSelecionarTodosWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Check
        Me.BtnSelecionarTodosWhats.Location = New System.Drawing.Point(775, 174)
        Me.BtnSelecionarTodosWhats.Name = "BtnSelecionarTodosWhats"
        Me.BtnSelecionarTodosWhats.Size = New System.Drawing.Size(30, 30)
        Me.BtnSelecionarTodosWhats.TabIndex = 16
        Me.BtnSelecionarTodosWhats.TabStop = False
        Me.ToolTip1.SetToolTip(Me.BtnSelecionarTodosWhats, "Marcar todos os documentos")
        Me.BtnSelecionarTodosWhats.UseVisualStyleBackColor = True
        '
        'lbListadosWhats
        '
        Me.lbListadosWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbListadosWhats.ForeColor = System.Drawing.Color.Black
        Me.lbListadosWhats.Location = New System.Drawing.Point(157, 200)
        Me.lbListadosWhats.Name = "lbListadosWhats"
        Me.lbListadosWhats.Size = New System.Drawing.Size(133, 12)
        Me.lbListadosWhats.TabIndex = 22
        Me.lbListadosWhats.Tag = ""
        Me.lbListadosWhats.Text = "0 - Documentos listados"
        Me.lbListadosWhats.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PnlDadosWhats
        '
        Me.PnlDadosWhats.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PnlDadosWhats.Controls.Add(Me.DgvDadosWhats)
        Me.PnlDadosWhats.Controls.Add(Me.Panel2)
        Me.PnlDadosWhats.Location = New System.Drawing.Point(6, 216)
        Me.PnlDadosWhats.Name = "PnlDadosWhats"
        Me.PnlDadosWhats.Size = New System.Drawing.Size(1053, 404)
        Me.PnlDadosWhats.TabIndex = 21
        '
        'DgvDadosWhats
        '
        Me.DgvDadosWhats.AllowUserToAddRows = False
        Me.DgvDadosWhats.AllowUserToDeleteRows = False
        Me.DgvDadosWhats.AllowUserToResizeRows = False
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.DgvDadosWhats.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle2
        Me.DgvDadosWhats.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DgvDadosWhats.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DgvDadosWhats.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ChkSelecionadoWhats, Me.ImgSituacaoWhats, Me.DataHoraProcessoWhats, Me.TxtCodigoClienteWhats, Me.TxtNomeClienteWhats, Me.TxtParaWhats, Me.TxtNumeroLoteWhats, Me.TxtNumeroRPSWhats, Me.TxtNumeroNFSeWhats, Me.TxtNumeroReciboLocacaoWhats, Me.ImgXMLEnviadoWhats, Me.ImgNFSeEnviadaWhats, Me.ImgBoletoEnviadoWhats, Me.ImgReciboLocacaoEnviadoWhats, Me.ImgDanfeEnviadaWhats, Me.ImgDanfceEnviadaWhats, Me.TxtCCWhats, Me.TxtCCOWhats, Me.txtDataEmissaoDuplicataWhats, Me.txtChaveSigmaWhats})
        Me.DgvDadosWhats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvDadosWhats.Location = New System.Drawing.Point(0, 0)
        Me.DgvDadosWhats.MultiSelect = False
        Me.DgvDadosWhats.Name = "DgvDadosWhats"
        Me.DgvDadosWhats.RowHeadersVisible = False
        Me.DgvDadosWhats.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvDadosWhats.Size = New System.Drawing.Size(1053, 265)
        Me.DgvDadosWhats.TabIndex = 0
        '
        'ChkSelecionadoWhats
        '
        Me.ChkSelecionadoWhats.DataPropertyName = "Selecionado"
        Me.ChkSelecionadoWhats.HeaderText = "#"
        Me.ChkSelecionadoWhats.Name = "ChkSelecionadoWhats"
        Me.ChkSelecionadoWhats.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ChkSelecionadoWhats.Width = 19
        '
        'ImgSituacaoWhats
        '
        Me.ImgSituacaoWhats.HeaderText = "Situação"
        Me.ImgSituacaoWhats.Name = "ImgSituacaoWhats"
        Me.ImgSituacaoWhats.ReadOnly = True
        Me.ImgSituacaoWhats.Width = 55
        '
        'DataHoraProcessoWhats
        '
        Me.DataHoraProcessoWhats.DataPropertyName = "DataHoraProcesso"
        Me.DataHoraProcessoWhats.HeaderText = "Data/Hora Processamento"
        Me.DataHoraProcessoWhats.Name = "DataHoraProcessoWhats"
        Me.DataHoraProcessoWhats.ReadOnly = True
        Me.DataHoraProcessoWhats.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataHoraProcessoWhats.Visible = False
        Me.DataHoraProcessoWhats.Width = 140
        '
        'TxtCodigoClienteWhats
        '
        Me.TxtCodigoClienteWhats.DataPropertyName = "CodigoCliente"
        Me.TxtCodigoClienteWhats.HeaderText = "Cod."
        Me.TxtCodigoClienteWhats.Name = "TxtCodigoClienteWhats"
        Me.TxtCodigoClienteWhats.ReadOnly = True
        Me.TxtCodigoClienteWhats.Width = 53
        '
        'TxtNomeClienteWhats
        '
        Me.TxtNomeClienteWhats.DataPropertyName = "RazaoSocial"
        Me.TxtNomeClienteWhats.HeaderText = "Nome Cliente"
        Me.TxtNomeClienteWhats.Name = "TxtNomeClienteWhats"
        Me.TxtNomeClienteWhats.ReadOnly = True
        Me.TxtNomeClienteWhats.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNomeClienteWhats.Width = 99
        '
        'TxtParaWhats
        '
        Me.TxtParaWhats.DataPropertyName = "EnderecosEmail"
        Me.TxtParaWhats.HeaderText = "Para"
        Me.TxtParaWhats.Name = "TxtParaWhats"
        Me.TxtParaWhats.ReadOnly = True
        Me.TxtParaWhats.Width = 54
        '
        'TxtNumeroLoteWhats
        '
        Me.TxtNumeroLoteWhats.DataPropertyName = "NumeroLote"
        Me.TxtNumeroLoteWhats.HeaderText = "Lote"
        Me.TxtNumeroLoteWhats.Name = "TxtNumeroLoteWhats"
        Me.TxtNumeroLoteWhats.ReadOnly = True
        Me.TxtNumeroLoteWhats.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNumeroLoteWhats.Width = 53
        '
        'TxtNumeroRPSWhats
        '
        Me.TxtNumeroRPSWhats.DataPropertyName = "NumeroRPS"
        Me.TxtNumeroRPSWhats.HeaderText = "RPS"
        Me.TxtNumeroRPSWhats.Name = "TxtNumeroRPSWhats"
        Me.TxtNumeroRPSWhats.ReadOnly = True
        Me.TxtNumeroRPSWhats.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNumeroRPSWhats.Width = 51
        '
        'TxtNumeroNFSeWhats
        '
        Me.TxtNumeroNFSeWhats.DataPropertyName = "NumeroNFSe"
        Me.TxtNumeroNFSeWhats.HeaderText = "NFS-e"
        Me.TxtNumeroNFSeWhats.Name = "TxtNumeroNFSeWhats"
        Me.TxtNumeroNFSeWhats.ReadOnly = True
        Me.TxtNumeroNFSeWhats.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNumeroNFSeWhats.Width = 62
        '
        'TxtNumeroReciboLocacaoWhats
        '
        Me.TxtNumeroReciboLocacaoWhats.DataPropertyName = "NumeroReciboLocacao"
        Me.TxtNumeroReciboLocacaoWhats.HeaderText = "Recibo de Locação"
        Me.TxtNumeroReciboLocacaoWhats.Name = "TxtNumeroReciboLocacaoWhats"
        Me.TxtNumeroReciboLocacaoWhats.ReadOnly = True
        Me.TxtNumeroReciboLocacaoWhats.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNumeroReciboLocacaoWhats.Width = 122
        '
        'ImgXMLEnviadoWhats
        '
        Me.ImgXMLEnviadoWhats.HeaderText = "Arquivo XML"
        Me.ImgXMLEnviadoWhats.Name = "ImgXMLEnviadoWhats"
        Me.ImgXMLEnviadoWhats.ReadOnly = True
        Me.ImgXMLEnviadoWhats.Width = 76
        '
        'ImgNFSeEnviadaWhats
        '
        Me.ImgNFSeEnviadaWhats.HeaderText = "Arquivo NFS-e"
        Me.ImgNFSeEnviadaWhats.Name = "ImgNFSeEnviadaWhats"
        Me.ImgNFSeEnviadaWhats.ReadOnly = True
        Me.ImgNFSeEnviadaWhats.Width = 84
        '
        'ImgBoletoEnviadoWhats
        '
        Me.ImgBoletoEnviadoWhats.HeaderText = "Arquivo Boleto"
        Me.ImgBoletoEnviadoWhats.Name = "ImgBoletoEnviadoWhats"
        Me.ImgBoletoEnviadoWhats.ReadOnly = True
        Me.ImgBoletoEnviadoWhats.Width = 86
        '
        'ImgReciboLocacaoEnviadoWhats
        '
        Me.ImgReciboLocacaoEnviadoWhats.HeaderText = "Arquivo Recibo de Locação"
        Me.ImgReciboLocacaoEnviadoWhats.Name = "ImgReciboLocacaoEnviadoWhats"
        Me.ImgReciboLocacaoEnviadoWhats.ReadOnly = True
        Me.ImgReciboLocacaoEnviadoWhats.Width = 144
        '
        'ImgDanfeEnviadaWhats
        '
        Me.ImgDanfeEnviadaWhats.HeaderText = "Arquivo Danfe"
        Me.ImgDanfeEnviadaWhats.Name = "ImgDanfeEnviadaWhats"
        Me.ImgDanfeEnviadaWhats.ReadOnly = True
        Me.ImgDanfeEnviadaWhats.Width = 84
        '
        'ImgDanfceEnviadaWhats
        '
        Me.ImgDanfceEnviadaWhats.HeaderText = "Arquivo Danfce"
        Me.ImgDanfceEnviadaWhats.Name = "ImgDanfceEnviadaWhats"
        Me.ImgDanfceEnviadaWhats.ReadOnly = True
        Me.ImgDanfceEnviadaWhats.Width = 89
        '
        'TxtCCWhats
        '
        Me.TxtCCWhats.DataPropertyName = "EnderecosCC"
        Me.TxtCCWhats.HeaderText = "CC"
        Me.TxtCCWhats.Name = "TxtCCWhats"
        Me.TxtCCWhats.ReadOnly = True
        Me.TxtCCWhats.Width = 44
        '
        'TxtCCOWhats
        '
        Me.TxtCCOWhats.DataPropertyName = "EnderecosCCO"
        Me.TxtCCOWhats.HeaderText = "CCO"
        Me.TxtCCOWhats.Name = "TxtCCOWhats"
        Me.TxtCCOWhats.ReadOnly = True
        Me.TxtCCOWhats.Visible = False
        Me.TxtCCOWhats.Width = 54
        '
        'txtDataEmissaoDuplicataWhats
        '
        Me.txtDataEmissaoDuplicataWhats.DataPropertyName = "DataEmissaoDuplicata"
        Me.txtDataEmissaoDuplicataWhats.HeaderText = "Data de Emissão da Duplicata"
        Me.txtDataEmissaoDuplicataWhats.Name = "txtDataEmissaoDuplicataWhats"
        Me.txtDataEmissaoDuplicataWhats.ReadOnly = True
        Me.txtDataEmissaoDuplicataWhats.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.txtDataEmissaoDuplicataWhats.Width = 180
        '
        'txtChaveSigmaWhats
        '
        Me.txtChaveSigmaWhats.DataPropertyName = "ChaveSigma"
        Me.txtChaveSigmaWhats.HeaderText = "Chave do Sigma"
        Me.txtChaveSigmaWhats.Name = "txtChaveSigmaWhats"
        Me.txtChaveSigmaWhats.ReadOnly = True
        Me.txtChaveSigmaWhats.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.txtChaveSigmaWhats.Width = 111
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.BtnAbrirDiretorioXMLWhats)
        Me.Panel2.Controls.Add(Me.BtnAbrirDiretorioPDFWhats)
        Me.Panel2.Controls.Add(Me.GroupBox6)
        Me.Panel2.Controls.Add(Me.BtnExecutarWhats)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 265)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1053, 139)
        Me.Panel2.TabIndex = 0
        '
        'BtnAbrirDiretorioXMLWhats
        '
        Me.BtnAbrirDiretorioXMLWhats.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnAbrirDiretorioXMLWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Folder
        Me.BtnAbrirDiretorioXMLWhats.Location = New System.Drawing.Point(628, 103)
        Me.BtnAbrirDiretorioXMLWhats.Name = "BtnAbrirDiretorioXMLWhats"
        Me.BtnAbrirDiretorioXMLWhats.Size = New System.Drawing.Size(137, 33)
        Me.BtnAbrirDiretorioXMLWhats.TabIndex = 2
        Me.BtnAbrirDiretorioXMLWhats.Text = "Abrir Diretório XML"
        Me.BtnAbrirDiretorioXMLWhats.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAbrirDiretorioXMLWhats.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnAbrirDiretorioXMLWhats.UseVisualStyleBackColor = True
        '
        'BtnAbrirDiretorioPDFWhats
        '
        Me.BtnAbrirDiretorioPDFWhats.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnAbrirDiretorioPDFWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Folder
        Me.BtnAbrirDiretorioPDFWhats.Location = New System.Drawing.Point(772, 103)
        Me.BtnAbrirDiretorioPDFWhats.Name = "BtnAbrirDiretorioPDFWhats"
        Me.BtnAbrirDiretorioPDFWhats.Size = New System.Drawing.Size(137, 33)
        Me.BtnAbrirDiretorioPDFWhats.TabIndex = 3
        Me.BtnAbrirDiretorioPDFWhats.Text = "Abrir Diretório PDF"
        Me.BtnAbrirDiretorioPDFWhats.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAbrirDiretorioPDFWhats.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnAbrirDiretorioPDFWhats.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.rtMensagemWhats)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox6.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(1053, 100)
        Me.GroupBox6.TabIndex = 0
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = " Mensagem "
        '
        'rtMensagemWhats
        '
        Me.rtMensagemWhats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtMensagemWhats.Location = New System.Drawing.Point(3, 18)
        Me.rtMensagemWhats.Name = "rtMensagemWhats"
        Me.rtMensagemWhats.ReadOnly = True
        Me.rtMensagemWhats.Size = New System.Drawing.Size(1047, 79)
        Me.rtMensagemWhats.TabIndex = 0
        Me.rtMensagemWhats.Text = ""
        '
        'BtnExecutarWhats
        '
        Me.BtnExecutarWhats.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnExecutarWhats.Enabled = False
        Me.BtnExecutarWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Ok
        Me.BtnExecutarWhats.Location = New System.Drawing.Point(916, 103)
        Me.BtnExecutarWhats.Name = "BtnExecutarWhats"
        Me.BtnExecutarWhats.Size = New System.Drawing.Size(137, 33)
        Me.BtnExecutarWhats.TabIndex = 4
        Me.BtnExecutarWhats.Text = "Executar"
        Me.BtnExecutarWhats.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnExecutarWhats.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnExecutarWhats.UseVisualStyleBackColor = True
        '
        'BtnFiltrarWhats
        '
        Me.BtnFiltrarWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Search
        Me.BtnFiltrarWhats.Location = New System.Drawing.Point(923, 173)
        Me.BtnFiltrarWhats.Name = "BtnFiltrarWhats"
        Me.BtnFiltrarWhats.Size = New System.Drawing.Size(137, 30)
        Me.BtnFiltrarWhats.TabIndex = 20
        Me.BtnFiltrarWhats.Text = "Filtrar"
        Me.BtnFiltrarWhats.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnFiltrarWhats.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnFiltrarWhats.UseVisualStyleBackColor = True
        '
        'GbxFiltrosWhats
        '
        Me.GbxFiltrosWhats.Controls.Add(Me.btnAtivarModeloWhats)
        Me.GbxFiltrosWhats.Controls.Add(Me.btnCadastrarModeloWhats)
        Me.GbxFiltrosWhats.Controls.Add(Me.btnEditarModeloWhats)
        Me.GbxFiltrosWhats.Controls.Add(Me.CboBoletoWhats)
        Me.GbxFiltrosWhats.Controls.Add(Me.Label3)
        Me.GbxFiltrosWhats.Controls.Add(Me.CboModeloWhats)
        Me.GbxFiltrosWhats.Controls.Add(Me.Label6)
        Me.GbxFiltrosWhats.Controls.Add(Me.CboProcessoWhats)
        Me.GbxFiltrosWhats.Controls.Add(Me.Label8)
        Me.GbxFiltrosWhats.Location = New System.Drawing.Point(6, 1)
        Me.GbxFiltrosWhats.Name = "GbxFiltrosWhats"
        Me.GbxFiltrosWhats.Size = New System.Drawing.Size(323, 165)
        Me.GbxFiltrosWhats.TabIndex = 14
        Me.GbxFiltrosWhats.TabStop = False
        '
        'btnAtivarModeloWhats
        '
        Me.btnAtivarModeloWhats.AutoEllipsis = True
        Me.btnAtivarModeloWhats.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAtivarModeloWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnAtivarModeloWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_send4
        Me.btnAtivarModeloWhats.Location = New System.Drawing.Point(148, 133)
        Me.btnAtivarModeloWhats.Name = "btnAtivarModeloWhats"
        Me.btnAtivarModeloWhats.Size = New System.Drawing.Size(83, 26)
        Me.btnAtivarModeloWhats.TabIndex = 36
        Me.btnAtivarModeloWhats.TabStop = False
        Me.btnAtivarModeloWhats.Text = "&Reativar"
        Me.btnAtivarModeloWhats.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAtivarModeloWhats.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAtivarModeloWhats.UseVisualStyleBackColor = True
        '
        'btnCadastrarModeloWhats
        '
        Me.btnCadastrarModeloWhats.AutoEllipsis = True
        Me.btnCadastrarModeloWhats.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCadastrarModeloWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnCadastrarModeloWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Add
        Me.btnCadastrarModeloWhats.Location = New System.Drawing.Point(62, 133)
        Me.btnCadastrarModeloWhats.Name = "btnCadastrarModeloWhats"
        Me.btnCadastrarModeloWhats.Size = New System.Drawing.Size(83, 26)
        Me.btnCadastrarModeloWhats.TabIndex = 35
        Me.btnCadastrarModeloWhats.TabStop = False
        Me.btnCadastrarModeloWhats.Text = "&Cadastrar"
        Me.btnCadastrarModeloWhats.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCadastrarModeloWhats.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCadastrarModeloWhats.UseVisualStyleBackColor = True
        '
        'btnEditarModeloWhats
        '
        Me.btnEditarModeloWhats.AutoEllipsis = True
        Me.btnEditarModeloWhats.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnEditarModeloWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnEditarModeloWhats.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Edit
        Me.btnEditarModeloWhats.Location = New System.Drawing.Point(234, 133)
        Me.btnEditarModeloWhats.Name = "btnEditarModeloWhats"
        Me.btnEditarModeloWhats.Size = New System.Drawing.Size(83, 26)
        Me.btnEditarModeloWhats.TabIndex = 34
        Me.btnEditarModeloWhats.TabStop = False
        Me.btnEditarModeloWhats.Text = "&Editar"
        Me.btnEditarModeloWhats.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnEditarModeloWhats.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEditarModeloWhats.UseVisualStyleBackColor = True
        '
        'CboBoletoWhats
        '
        Me.CboBoletoWhats.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CboBoletoWhats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboBoletoWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboBoletoWhats.ForeColor = System.Drawing.Color.DarkRed
        Me.CboBoletoWhats.FormattingEnabled = True
        Me.CboBoletoWhats.Items.AddRange(New Object() {"Não Enviar", "Individual", "Carnê", "Fatura 2", "Publicidade", "Aceite"})
        Me.CboBoletoWhats.Location = New System.Drawing.Point(65, 39)
        Me.CboBoletoWhats.Name = "CboBoletoWhats"
        Me.CboBoletoWhats.Size = New System.Drawing.Size(253, 22)
        Me.CboBoletoWhats.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 43)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 14)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Boleto:"
        '
        'CboModeloWhats
        '
        Me.CboModeloWhats.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CboModeloWhats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboModeloWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboModeloWhats.ForeColor = System.Drawing.Color.DarkRed
        Me.CboModeloWhats.FormattingEnabled = True
        Me.CboModeloWhats.Location = New System.Drawing.Point(65, 67)
        Me.CboModeloWhats.Name = "CboModeloWhats"
        Me.CboModeloWhats.Size = New System.Drawing.Size(253, 22)
        Me.CboModeloWhats.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 14)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Processo:"
        '
        'CboProcessoWhats
        '
        Me.CboProcessoWhats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboProcessoWhats.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.CboProcessoWhats.ForeColor = System.Drawing.Color.DarkRed
        Me.CboProcessoWhats.FormattingEnabled = True
        Me.CboProcessoWhats.Items.AddRange(New Object() {"0 - Todos", "1 - Envio E-mail NFS", "2 - Envio E-mail Recibo Locação"})
        Me.CboProcessoWhats.Location = New System.Drawing.Point(65, 11)
        Me.CboProcessoWhats.Name = "CboProcessoWhats"
        Me.CboProcessoWhats.Size = New System.Drawing.Size(253, 22)
        Me.CboProcessoWhats.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 71)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(47, 14)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Modelo:"
        '
        'GbxFiltros2Whats
        '
        Me.GbxFiltros2Whats.Controls.Add(Me.CboTipoEnvioBoletoWhats)
        Me.GbxFiltros2Whats.Controls.Add(Me.Label7)
        Me.GbxFiltros2Whats.Controls.Add(Me.ChkListarSomenteComEntradaConfirmadaWhats)
        Me.GbxFiltros2Whats.Controls.Add(Me.Label9)
        Me.GbxFiltros2Whats.Controls.Add(Me.rdbNumeroWhats)
        Me.GbxFiltros2Whats.Controls.Add(Me.ChkListarDocumentosCanceladosWhats)
        Me.GbxFiltros2Whats.Controls.Add(Me.ChkListarDocumentosEnviadosWhats)
        Me.GbxFiltros2Whats.Controls.Add(Me.rdbDataWhats)
        Me.GbxFiltros2Whats.Controls.Add(Me.TxtCodClienteWhats)
        Me.GbxFiltros2Whats.Controls.Add(Me.FlowLayoutPanel1)
        Me.GbxFiltros2Whats.Controls.Add(Me.Label14)
        Me.GbxFiltros2Whats.Controls.Add(Me.TxtSerieWhats)
        Me.GbxFiltros2Whats.Controls.Add(Me.LblSerieWhats)
        Me.GbxFiltros2Whats.Location = New System.Drawing.Point(335, 1)
        Me.GbxFiltros2Whats.Name = "GbxFiltros2Whats"
        Me.GbxFiltros2Whats.Size = New System.Drawing.Size(534, 165)
        Me.GbxFiltros2Whats.TabIndex = 15
        Me.GbxFiltros2Whats.TabStop = False
        '
        'CboTipoEnvioBoletoWhats
        '
        Me.CboTipoEnvioBoletoWhats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTipoEnvioBoletoWhats.FormattingEnabled = True
        Me.CboTipoEnvioBoletoWhats.Location = New System.Drawing.Point(402, 59)
        Me.CboTipoEnvioBoletoWhats.Name = "CboTipoEnvioBoletoWhats"
        Me.CboTipoEnvioBoletoWhats.Size = New System.Drawing.Size(126, 22)
        Me.CboTipoEnvioBoletoWhats.TabIndex = 18
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(402, 42)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(126, 14)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Tipo de Envio do Boleto:"
        '
        'ChkListarSomenteComEntradaConfirmadaWhats
        '
        Me.ChkListarSomenteComEntradaConfirmadaWhats.AutoSize = True
        Me.ChkListarSomenteComEntradaConfirmadaWhats.Location = New System.Drawing.Point(278, 83)
        Me.ChkListarSomenteComEntradaConfirmadaWhats.Name = "ChkListarSomenteComEntradaConfirmadaWhats"
        Me.ChkListarSomenteComEntradaConfirmadaWhats.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkListarSomenteComEntradaConfirmadaWhats.Size = New System.Drawing.Size(123, 32)
        Me.ChkListarSomenteComEntradaConfirmadaWhats.TabIndex = 15
        Me.ChkListarSomenteComEntradaConfirmadaWhats.Text = "Listar somente com" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "entrada confirmada"
        Me.ToolTip1.SetToolTip(Me.ChkListarSomenteComEntradaConfirmadaWhats, "Filtra apenas documentos cujo boleto tenha a entrada confirmada")
        Me.ChkListarSomenteComEntradaConfirmadaWhats.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 14)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(59, 14)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Filtrar por:"
        '
        'rdbNumeroWhats
        '
        Me.rdbNumeroWhats.AutoSize = True
        Me.rdbNumeroWhats.Location = New System.Drawing.Point(126, 12)
        Me.rdbNumeroWhats.Name = "rdbNumeroWhats"
        Me.rdbNumeroWhats.Size = New System.Drawing.Size(65, 18)
        Me.rdbNumeroWhats.TabIndex = 14
        Me.rdbNumeroWhats.Text = "Número"
        Me.rdbNumeroWhats.UseVisualStyleBackColor = True
        '
        'ChkListarDocumentosCanceladosWhats
        '
        Me.ChkListarDocumentosCanceladosWhats.AutoSize = True
        Me.ChkListarDocumentosCanceladosWhats.Location = New System.Drawing.Point(278, 66)
        Me.ChkListarDocumentosCanceladosWhats.Name = "ChkListarDocumentosCanceladosWhats"
        Me.ChkListarDocumentosCanceladosWhats.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkListarDocumentosCanceladosWhats.Size = New System.Drawing.Size(110, 18)
        Me.ChkListarDocumentosCanceladosWhats.TabIndex = 7
        Me.ChkListarDocumentosCanceladosWhats.Text = "Listar canceladas"
        Me.ChkListarDocumentosCanceladosWhats.UseVisualStyleBackColor = True
        '
        'ChkListarDocumentosEnviadosWhats
        '
        Me.ChkListarDocumentosEnviadosWhats.AutoSize = True
        Me.ChkListarDocumentosEnviadosWhats.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkListarDocumentosEnviadosWhats.Location = New System.Drawing.Point(278, 42)
        Me.ChkListarDocumentosEnviadosWhats.Name = "ChkListarDocumentosEnviadosWhats"
        Me.ChkListarDocumentosEnviadosWhats.Size = New System.Drawing.Size(100, 18)
        Me.ChkListarDocumentosEnviadosWhats.TabIndex = 4
        Me.ChkListarDocumentosEnviadosWhats.Text = "Listar enviados"
        Me.ChkListarDocumentosEnviadosWhats.UseVisualStyleBackColor = True
        '
        'rdbDataWhats
        '
        Me.rdbDataWhats.AutoSize = True
        Me.rdbDataWhats.Checked = True
        Me.rdbDataWhats.Location = New System.Drawing.Point(71, 12)
        Me.rdbDataWhats.Name = "rdbDataWhats"
        Me.rdbDataWhats.Size = New System.Drawing.Size(49, 18)
        Me.rdbDataWhats.TabIndex = 13
        Me.rdbDataWhats.TabStop = True
        Me.rdbDataWhats.Text = "Data"
        Me.rdbDataWhats.UseVisualStyleBackColor = True
        '
        'TxtCodClienteWhats
        '
        Me.TxtCodClienteWhats.BackColor = System.Drawing.Color.White
        Me.TxtCodClienteWhats.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TxtCodClienteWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtCodClienteWhats.Location = New System.Drawing.Point(67, 134)
        Me.TxtCodClienteWhats.Name = "TxtCodClienteWhats"
        Me.TxtCodClienteWhats.Size = New System.Drawing.Size(461, 22)
        Me.TxtCodClienteWhats.TabIndex = 3
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.GbxUtilizarDataWhats)
        Me.FlowLayoutPanel1.Controls.Add(Me.GbxUtilizarNumeroWhats)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(6, 34)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(266, 80)
        Me.FlowLayoutPanel1.TabIndex = 12
        '
        'GbxUtilizarDataWhats
        '
        Me.GbxUtilizarDataWhats.Controls.Add(Me.TxtDataFinalWhats)
        Me.GbxUtilizarDataWhats.Controls.Add(Me.CboOpcaoFiltroDataWhats)
        Me.GbxUtilizarDataWhats.Controls.Add(Me.Label10)
        Me.GbxUtilizarDataWhats.Controls.Add(Me.Label11)
        Me.GbxUtilizarDataWhats.Controls.Add(Me.TxtDataInicialWhats)
        Me.GbxUtilizarDataWhats.Location = New System.Drawing.Point(3, 3)
        Me.GbxUtilizarDataWhats.Name = "GbxUtilizarDataWhats"
        Me.GbxUtilizarDataWhats.Size = New System.Drawing.Size(259, 74)
        Me.GbxUtilizarDataWhats.TabIndex = 12
        Me.GbxUtilizarDataWhats.TabStop = False
        '
        'TxtDataFinalWhats
        '
        Me.TxtDataFinalWhats.AllowNull = False
        Me.TxtDataFinalWhats.Checked = False
        Me.TxtDataFinalWhats.DateFormat = BetterEditBox.BetterDateTimePicker.DateFormatTypes.ptBR
        Me.TxtDataFinalWhats.Location = New System.Drawing.Point(167, 41)
        Me.TxtDataFinalWhats.Name = "TxtDataFinalWhats"
        Me.TxtDataFinalWhats.Size = New System.Drawing.Size(87, 24)
        Me.TxtDataFinalWhats.TabIndex = 5
        Me.TxtDataFinalWhats.Value = "11/03/2025"
        '
        'CboOpcaoFiltroDataWhats
        '
        Me.CboOpcaoFiltroDataWhats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboOpcaoFiltroDataWhats.FormattingEnabled = True
        Me.CboOpcaoFiltroDataWhats.Location = New System.Drawing.Point(6, 12)
        Me.CboOpcaoFiltroDataWhats.Name = "CboOpcaoFiltroDataWhats"
        Me.CboOpcaoFiltroDataWhats.Size = New System.Drawing.Size(248, 22)
        Me.CboOpcaoFiltroDataWhats.TabIndex = 2
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(134, 47)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(34, 14)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "Final:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(4, 46)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(39, 14)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "Inicial:"
        '
        'TxtDataInicialWhats
        '
        Me.TxtDataInicialWhats.AllowNull = False
        Me.TxtDataInicialWhats.Checked = False
        Me.TxtDataInicialWhats.DateFormat = BetterEditBox.BetterDateTimePicker.DateFormatTypes.ptBR
        Me.TxtDataInicialWhats.Location = New System.Drawing.Point(42, 41)
        Me.TxtDataInicialWhats.Name = "TxtDataInicialWhats"
        Me.TxtDataInicialWhats.Size = New System.Drawing.Size(87, 24)
        Me.TxtDataInicialWhats.TabIndex = 3
        Me.TxtDataInicialWhats.Value = "11/03/2025"
        '
        'GbxUtilizarNumeroWhats
        '
        Me.GbxUtilizarNumeroWhats.Controls.Add(Me.Label12)
        Me.GbxUtilizarNumeroWhats.Controls.Add(Me.CboOpcaoFiltroNumeracaoWhats)
        Me.GbxUtilizarNumeroWhats.Controls.Add(Me.Label13)
        Me.GbxUtilizarNumeroWhats.Controls.Add(Me.TxtNumeroInicialWhats)
        Me.GbxUtilizarNumeroWhats.Controls.Add(Me.TxtNumeroFinalWhats)
        Me.GbxUtilizarNumeroWhats.Enabled = False
        Me.GbxUtilizarNumeroWhats.Location = New System.Drawing.Point(3, 83)
        Me.GbxUtilizarNumeroWhats.Name = "GbxUtilizarNumeroWhats"
        Me.GbxUtilizarNumeroWhats.Size = New System.Drawing.Size(259, 76)
        Me.GbxUtilizarNumeroWhats.TabIndex = 12
        Me.GbxUtilizarNumeroWhats.TabStop = False
        Me.GbxUtilizarNumeroWhats.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(132, 49)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(34, 14)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "Final:"
        '
        'CboOpcaoFiltroNumeracaoWhats
        '
        Me.CboOpcaoFiltroNumeracaoWhats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboOpcaoFiltroNumeracaoWhats.FormattingEnabled = True
        Me.CboOpcaoFiltroNumeracaoWhats.Items.AddRange(New Object() {"Lote", "NFS-e", "RPS"})
        Me.CboOpcaoFiltroNumeracaoWhats.Location = New System.Drawing.Point(6, 15)
        Me.CboOpcaoFiltroNumeracaoWhats.Name = "CboOpcaoFiltroNumeracaoWhats"
        Me.CboOpcaoFiltroNumeracaoWhats.Size = New System.Drawing.Size(247, 22)
        Me.CboOpcaoFiltroNumeracaoWhats.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(4, 49)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(39, 14)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Inicial:"
        '
        'TxtNumeroInicialWhats
        '
        Me.TxtNumeroInicialWhats.BackColor = System.Drawing.Color.White
        Me.TxtNumeroInicialWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNumeroInicialWhats.Location = New System.Drawing.Point(44, 45)
        Me.TxtNumeroInicialWhats.Name = "TxtNumeroInicialWhats"
        Me.TxtNumeroInicialWhats.QuantidadeDeNúmeros = 15
        Me.TxtNumeroInicialWhats.Size = New System.Drawing.Size(78, 22)
        Me.TxtNumeroInicialWhats.TabIndex = 3
        Me.TxtNumeroInicialWhats.Text = "000000000000000"
        Me.TxtNumeroInicialWhats.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtNumeroInicialWhats.UtilizarMáscara = True
        '
        'TxtNumeroFinalWhats
        '
        Me.TxtNumeroFinalWhats.BackColor = System.Drawing.Color.White
        Me.TxtNumeroFinalWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNumeroFinalWhats.Location = New System.Drawing.Point(168, 45)
        Me.TxtNumeroFinalWhats.Name = "TxtNumeroFinalWhats"
        Me.TxtNumeroFinalWhats.QuantidadeDeNúmeros = 15
        Me.TxtNumeroFinalWhats.Size = New System.Drawing.Size(84, 22)
        Me.TxtNumeroFinalWhats.TabIndex = 5
        Me.TxtNumeroFinalWhats.Text = "000000000000000"
        Me.TxtNumeroFinalWhats.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtNumeroFinalWhats.UtilizarMáscara = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(64, 117)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(44, 14)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Cliente:"
        '
        'TxtSerieWhats
        '
        Me.TxtSerieWhats.BackColor = System.Drawing.Color.White
        Me.TxtSerieWhats.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TxtSerieWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtSerieWhats.Location = New System.Drawing.Point(9, 134)
        Me.TxtSerieWhats.MaxLength = 5
        Me.TxtSerieWhats.Name = "TxtSerieWhats"
        Me.TxtSerieWhats.Size = New System.Drawing.Size(52, 22)
        Me.TxtSerieWhats.TabIndex = 1
        Me.TxtSerieWhats.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LblSerieWhats
        '
        Me.LblSerieWhats.AutoSize = True
        Me.LblSerieWhats.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSerieWhats.Location = New System.Drawing.Point(6, 117)
        Me.LblSerieWhats.Name = "LblSerieWhats"
        Me.LblSerieWhats.Size = New System.Drawing.Size(35, 14)
        Me.LblSerieWhats.TabIndex = 0
        Me.LblSerieWhats.Text = "Série:"
        '
        'GbxFiltros3Whats
        '
        Me.GbxFiltros3Whats.Controls.Add(Me.ChkUsaContatoDadosGerais)
        Me.GbxFiltros3Whats.Controls.Add(Me.ChkManterArquivosWhats)
        Me.GbxFiltros3Whats.Controls.Add(Me.ChkUsaContatoDadosCobranca)
        Me.GbxFiltros3Whats.Controls.Add(Me.ChkEnviarArquivoXmlWhats)
        Me.GbxFiltros3Whats.Controls.Add(Me.ChkEnviarReciboLocacaoWhats)
        Me.GbxFiltros3Whats.Location = New System.Drawing.Point(875, 1)
        Me.GbxFiltros3Whats.Name = "GbxFiltros3Whats"
        Me.GbxFiltros3Whats.Size = New System.Drawing.Size(184, 165)
        Me.GbxFiltros3Whats.TabIndex = 12
        Me.GbxFiltros3Whats.TabStop = False
        '
        'ChkUsaContatoDadosGerais
        '
        Me.ChkUsaContatoDadosGerais.AutoSize = True
        Me.ChkUsaContatoDadosGerais.Checked = True
        Me.ChkUsaContatoDadosGerais.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkUsaContatoDadosGerais.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkUsaContatoDadosGerais.Location = New System.Drawing.Point(11, 22)
        Me.ChkUsaContatoDadosGerais.Name = "ChkUsaContatoDadosGerais"
        Me.ChkUsaContatoDadosGerais.Size = New System.Drawing.Size(153, 18)
        Me.ChkUsaContatoDadosGerais.TabIndex = 0
        Me.ChkUsaContatoDadosGerais.Text = "Contato dos Dados Gerais"
        Me.ChkUsaContatoDadosGerais.UseVisualStyleBackColor = True
        '
        'ChkManterArquivosWhats
        '
        Me.ChkManterArquivosWhats.AutoSize = True
        Me.ChkManterArquivosWhats.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkManterArquivosWhats.Location = New System.Drawing.Point(11, 112)
        Me.ChkManterArquivosWhats.Name = "ChkManterArquivosWhats"
        Me.ChkManterArquivosWhats.Size = New System.Drawing.Size(126, 18)
        Me.ChkManterArquivosWhats.TabIndex = 0
        Me.ChkManterArquivosWhats.Text = "Manter Arquivo PDF"
        Me.ChkManterArquivosWhats.UseVisualStyleBackColor = True
        '
        'ChkUsaContatoDadosCobranca
        '
        Me.ChkUsaContatoDadosCobranca.AutoSize = True
        Me.ChkUsaContatoDadosCobranca.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkUsaContatoDadosCobranca.Location = New System.Drawing.Point(11, 46)
        Me.ChkUsaContatoDadosCobranca.Name = "ChkUsaContatoDadosCobranca"
        Me.ChkUsaContatoDadosCobranca.Size = New System.Drawing.Size(127, 18)
        Me.ChkUsaContatoDadosCobranca.TabIndex = 2
        Me.ChkUsaContatoDadosCobranca.Text = "Contato de Cobrança"
        Me.ChkUsaContatoDadosCobranca.UseVisualStyleBackColor = True
        '
        'ChkEnviarArquivoXmlWhats
        '
        Me.ChkEnviarArquivoXmlWhats.AutoSize = True
        Me.ChkEnviarArquivoXmlWhats.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkEnviarArquivoXmlWhats.Location = New System.Drawing.Point(11, 68)
        Me.ChkEnviarArquivoXmlWhats.Name = "ChkEnviarArquivoXmlWhats"
        Me.ChkEnviarArquivoXmlWhats.Size = New System.Drawing.Size(123, 18)
        Me.ChkEnviarArquivoXmlWhats.TabIndex = 1
        Me.ChkEnviarArquivoXmlWhats.Text = "Enviar Arquivo XML"
        Me.ChkEnviarArquivoXmlWhats.UseVisualStyleBackColor = True
        '
        'ChkEnviarReciboLocacaoWhats
        '
        Me.ChkEnviarReciboLocacaoWhats.AutoSize = True
        Me.ChkEnviarReciboLocacaoWhats.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkEnviarReciboLocacaoWhats.Location = New System.Drawing.Point(11, 90)
        Me.ChkEnviarReciboLocacaoWhats.Name = "ChkEnviarReciboLocacaoWhats"
        Me.ChkEnviarReciboLocacaoWhats.Size = New System.Drawing.Size(135, 18)
        Me.ChkEnviarReciboLocacaoWhats.TabIndex = 2
        Me.ChkEnviarReciboLocacaoWhats.Text = "Enviar Recibo Locação"
        Me.ChkEnviarReciboLocacaoWhats.UseVisualStyleBackColor = True
        '
        'CboEmpresas
        '
        Me.CboEmpresas.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CboEmpresas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboEmpresas.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboEmpresas.ForeColor = System.Drawing.Color.Black
        Me.CboEmpresas.FormattingEnabled = True
        Me.CboEmpresas.Location = New System.Drawing.Point(69, 14)
        Me.CboEmpresas.Name = "CboEmpresas"
        Me.CboEmpresas.Size = New System.Drawing.Size(468, 22)
        Me.CboEmpresas.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 17)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 14)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Empresa:"
        '
        'BwkFiltrarDocumentos
        '
        Me.BwkFiltrarDocumentos.WorkerReportsProgress = True
        Me.BwkFiltrarDocumentos.WorkerSupportsCancellation = True
        '
        'BwkEnviarEmails
        '
        Me.BwkEnviarEmails.WorkerReportsProgress = True
        Me.BwkEnviarEmails.WorkerSupportsCancellation = True
        '
        'ChkSelecionado
        '
        Me.ChkSelecionado.DataPropertyName = "Selecionado"
        Me.ChkSelecionado.HeaderText = "#"
        Me.ChkSelecionado.Name = "ChkSelecionado"
        Me.ChkSelecionado.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ChkSelecionado.Width = 19
        '
        'ImgSituacao
        '
        Me.ImgSituacao.HeaderText = "Situação"
        Me.ImgSituacao.Name = "ImgSituacao"
        Me.ImgSituacao.ReadOnly = True
        Me.ImgSituacao.Width = 55
        '
        'DataHoraProcesso
        '
        Me.DataHoraProcesso.DataPropertyName = "DataHoraProcesso"
        Me.DataHoraProcesso.HeaderText = "Data/Hora Processamento"
        Me.DataHoraProcesso.Name = "DataHoraProcesso"
        Me.DataHoraProcesso.ReadOnly = True
        Me.DataHoraProcesso.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataHoraProcesso.Visible = False
        Me.DataHoraProcesso.Width = 144
        '
        'TxtCodigoCliente
        '
        Me.TxtCodigoCliente.DataPropertyName = "CodigoCliente"
        Me.TxtCodigoCliente.HeaderText = "Cod."
        Me.TxtCodigoCliente.Name = "TxtCodigoCliente"
        Me.TxtCodigoCliente.ReadOnly = True
        Me.TxtCodigoCliente.Width = 53
        '
        'TxtNomeCliente
        '
        Me.TxtNomeCliente.DataPropertyName = "RazaoSocial"
        Me.TxtNomeCliente.HeaderText = "Nome Cliente"
        Me.TxtNomeCliente.Name = "TxtNomeCliente"
        Me.TxtNomeCliente.ReadOnly = True
        Me.TxtNomeCliente.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNomeCliente.Width = 99
        '
        'TxtPara
        '
        Me.TxtPara.DataPropertyName = "EnderecosEmail"
        Me.TxtPara.HeaderText = "Para"
        Me.TxtPara.Name = "TxtPara"
        Me.TxtPara.ReadOnly = True
        Me.TxtPara.Width = 54
        '
        'TxtNumeroLote
        '
        Me.TxtNumeroLote.DataPropertyName = "NumeroLote"
        Me.TxtNumeroLote.HeaderText = "Lote"
        Me.TxtNumeroLote.Name = "TxtNumeroLote"
        Me.TxtNumeroLote.ReadOnly = True
        Me.TxtNumeroLote.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNumeroLote.Width = 53
        '
        'TxtNumeroRPS
        '
        Me.TxtNumeroRPS.DataPropertyName = "NumeroRPS"
        Me.TxtNumeroRPS.HeaderText = "RPS"
        Me.TxtNumeroRPS.Name = "TxtNumeroRPS"
        Me.TxtNumeroRPS.ReadOnly = True
        Me.TxtNumeroRPS.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNumeroRPS.Width = 51
        '
        'TxtNumeroNFSe
        '
        Me.TxtNumeroNFSe.DataPropertyName = "NumeroNFSe"
        Me.TxtNumeroNFSe.HeaderText = "NFS-e"
        Me.TxtNumeroNFSe.Name = "TxtNumeroNFSe"
        Me.TxtNumeroNFSe.ReadOnly = True
        Me.TxtNumeroNFSe.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNumeroNFSe.Width = 62
        '
        'TxtNumeroReciboLocacao
        '
        Me.TxtNumeroReciboLocacao.DataPropertyName = "NumeroReciboLocacao"
        Me.TxtNumeroReciboLocacao.HeaderText = "Recibo de Locação"
        Me.TxtNumeroReciboLocacao.Name = "TxtNumeroReciboLocacao"
        Me.TxtNumeroReciboLocacao.ReadOnly = True
        Me.TxtNumeroReciboLocacao.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.TxtNumeroReciboLocacao.Width = 122
        '
        'ImgXMLEnviado
        '
        Me.ImgXMLEnviado.HeaderText = "Arquivo XML"
        Me.ImgXMLEnviado.Name = "ImgXMLEnviado"
        Me.ImgXMLEnviado.ReadOnly = True
        Me.ImgXMLEnviado.Width = 76
        '
        'ImgNFSeEnviada
        '
        Me.ImgNFSeEnviada.HeaderText = "Arquivo NFS-e"
        Me.ImgNFSeEnviada.Name = "ImgNFSeEnviada"
        Me.ImgNFSeEnviada.ReadOnly = True
        Me.ImgNFSeEnviada.Width = 84
        '
        'ImgBoletoEnviado
        '
        Me.ImgBoletoEnviado.HeaderText = "Arquivo Boleto"
        Me.ImgBoletoEnviado.Name = "ImgBoletoEnviado"
        Me.ImgBoletoEnviado.ReadOnly = True
        Me.ImgBoletoEnviado.Width = 86
        '
        'ImgReciboLocacaoEnviado
        '
        Me.ImgReciboLocacaoEnviado.HeaderText = "Arquivo Recibo de Locação"
        Me.ImgReciboLocacaoEnviado.Name = "ImgReciboLocacaoEnviado"
        Me.ImgReciboLocacaoEnviado.ReadOnly = True
        Me.ImgReciboLocacaoEnviado.Width = 144
        '
        'ImgDanfeEnviada
        '
        Me.ImgDanfeEnviada.HeaderText = "Arquivo Danfe"
        Me.ImgDanfeEnviada.Name = "ImgDanfeEnviada"
        Me.ImgDanfeEnviada.ReadOnly = True
        Me.ImgDanfeEnviada.Width = 84
        '
        'ImgDanfceEnviada
        '
        Me.ImgDanfceEnviada.HeaderText = "Arquivo Danfce"
        Me.ImgDanfceEnviada.Name = "ImgDanfceEnviada"
        Me.ImgDanfceEnviada.ReadOnly = True
        Me.ImgDanfceEnviada.Width = 89
        '
        'TxtCC
        '
        Me.TxtCC.DataPropertyName = "EnderecosCC"
        Me.TxtCC.HeaderText = "CC"
        Me.TxtCC.Name = "TxtCC"
        Me.TxtCC.ReadOnly = True
        Me.TxtCC.Width = 44
        '
        'TxtCCO
        '
        Me.TxtCCO.DataPropertyName = "EnderecosCCO"
        Me.TxtCCO.HeaderText = "CCO"
        Me.TxtCCO.Name = "TxtCCO"
        Me.TxtCCO.ReadOnly = True
        Me.TxtCCO.Width = 52
        '
        'txtDataEmissaoDuplicata
        '
        Me.txtDataEmissaoDuplicata.DataPropertyName = "DataEmissaoDuplicata"
        Me.txtDataEmissaoDuplicata.HeaderText = "Data de Emissão da Duplicata"
        Me.txtDataEmissaoDuplicata.Name = "txtDataEmissaoDuplicata"
        Me.txtDataEmissaoDuplicata.ReadOnly = True
        Me.txtDataEmissaoDuplicata.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.txtDataEmissaoDuplicata.Width = 180
        '
        'txtChaveSigma
        '
        Me.txtChaveSigma.DataPropertyName = "ChaveSigma"
        Me.txtChaveSigma.HeaderText = "Chave do Sigma"
        Me.txtChaveSigma.Name = "txtChaveSigma"
        Me.txtChaveSigma.ReadOnly = True
        Me.txtChaveSigma.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.txtChaveSigma.Width = 111
        '
        'FrmEnvioMensagens
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1084, 716)
        Me.Controls.Add(Me.gbxEmpresa)
        Me.Controls.Add(Me.StsBarraStatus)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1100, 710)
        Me.Name = "FrmEnvioMensagens"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Envio de E-mail/Whatsapp"
        Me.StsBarraStatus.ResumeLayout(False)
        Me.StsBarraStatus.PerformLayout()
        Me.gbxEmpresa.ResumeLayout(False)
        Me.gbxEmpresa.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.TabPageEmail.ResumeLayout(False)
        Me.PnlDados.ResumeLayout(False)
        CType(Me.DgvDados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlBotoes.ResumeLayout(False)
        Me.gbMensagem.ResumeLayout(False)
        Me.GbxFiltros.ResumeLayout(False)
        Me.GbxFiltros.PerformLayout()
        Me.GbxFiltros2.ResumeLayout(False)
        Me.GbxFiltros2.PerformLayout()
        Me.flpFiltrarPor.ResumeLayout(False)
        Me.GbxUtilizarData.ResumeLayout(False)
        Me.GbxUtilizarData.PerformLayout()
        Me.GbxUtilizarNumero.ResumeLayout(False)
        Me.GbxUtilizarNumero.PerformLayout()
        Me.GbxFiltros3.ResumeLayout(False)
        Me.GbxFiltros3.PerformLayout()
        Me.TabPageWhats.ResumeLayout(False)
        Me.PnlDadosWhats.ResumeLayout(False)
        CType(Me.DgvDadosWhats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GbxFiltrosWhats.ResumeLayout(False)
        Me.GbxFiltrosWhats.PerformLayout()
        Me.GbxFiltros2Whats.ResumeLayout(False)
        Me.GbxFiltros2Whats.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.GbxUtilizarDataWhats.ResumeLayout(False)
        Me.GbxUtilizarDataWhats.PerformLayout()
        Me.GbxUtilizarNumeroWhats.ResumeLayout(False)
        Me.GbxUtilizarNumeroWhats.PerformLayout()
        Me.GbxFiltros3Whats.ResumeLayout(False)
        Me.GbxFiltros3Whats.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
