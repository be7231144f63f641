Namespace Forms
Partial Class FrmPrincipal
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPrincipal))
        Me.ContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuVisualizarRPS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLocalizarLote = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImprimirRPS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExcluirLote = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExcluirLotesComErroToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxPrestadora = New System.Windows.Forms.GroupBox()
        Me.LblCertificadoProximoVencimento = New System.Windows.Forms.Label()
        Me.LblDataVencimento = New System.Windows.Forms.Label()
        Me.LblCertificadoVencido = New System.Windows.Forms.Label()
        Me.LblCertificadoValido = New System.Windows.Forms.Label()
        Me.BtnAbrirDiretorioXML = New System.Windows.Forms.Button()
        Me.lbPrestadoraAmbiente = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnSQL = New System.Windows.Forms.Button()
        Me.cbxServicos = New System.Windows.Forms.ComboBox()
        Me.cbxEmpresas = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.groupStatusProcedimentos = New System.Windows.Forms.GroupBox()
        Me.lbMensagem = New System.Windows.Forms.Label()
        Me.txtValidacao = New System.Windows.Forms.TextBox()
        Me.gridResposta = New System.Windows.Forms.DataGridView()
        Me.grpRespostaWebService = New System.Windows.Forms.GroupBox()
        Me.lbQtdRegistroResposta = New System.Windows.Forms.Label()
        Me.lbVerAutenticidadeNFSe = New System.Windows.Forms.Label()
        Me.legenda = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkAtualizarXML = New System.Windows.Forms.CheckBox()
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador = New System.Windows.Forms.CheckBox()
        Me.chkInformarAliquotaISS = New System.Windows.Forms.CheckBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.gbxImportarArquivo = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnProcessar = New System.Windows.Forms.Button()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtArquivo = New System.Windows.Forms.TextBox()
        Me.gbxFiltros = New System.Windows.Forms.GroupBox()
        Me.rdbPorNFSE = New System.Windows.Forms.RadioButton()
        Me.btnExportarXML = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.FlpConfiguracoes = New System.Windows.Forms.FlowLayoutPanel()
        Me.ChkInformarValorISS = New System.Windows.Forms.CheckBox()
        Me.chkSepararServicos = New System.Windows.Forms.CheckBox()
        Me.chkTextoPersonalizado = New System.Windows.Forms.CheckBox()
        Me.cbListarRpsCancelado = New System.Windows.Forms.CheckBox()
        Me.chkDadosBoleto = New System.Windows.Forms.CheckBox()
        Me.chkVencimentoNota = New System.Windows.Forms.CheckBox()
        Me.cbIncluirObservacoes = New System.Windows.Forms.CheckBox()
        Me.ChkInformarInscricaoMunicipal = New System.Windows.Forms.CheckBox()
        Me.cbCertificado = New System.Windows.Forms.CheckBox()
        Me.ChkExibirNfseComDuplicataLiquidada = New System.Windows.Forms.CheckBox()
        Me.ChkListOperacoes = New System.Windows.Forms.CheckedListBox()
        Me.gbxUltimoLoteImportado = New System.Windows.Forms.GroupBox()
        Me.btnGravarUltimoLote = New System.Windows.Forms.Button()
        Me.txtUltimoLote = New TextBoxNumeros()
        Me.DataFinalDateTimePicker = New BetterEditBox.BetterDateTimePicker()
        Me.DataInicialDateTimePicker = New BetterEditBox.BetterDateTimePicker()
        Me.rdbPorLoteRPS = New System.Windows.Forms.RadioButton()
        Me.lbSerie = New System.Windows.Forms.Label()
        Me.rdbPorData = New System.Windows.Forms.RadioButton()
        Me.lbDataInicial = New System.Windows.Forms.Label()
        Me.rdbPorRPS = New System.Windows.Forms.RadioButton()
        Me.lbNotaFinal = New System.Windows.Forms.Label()
        Me.cbxStatus = New System.Windows.Forms.ComboBox()
        Me.lbNotaInicial = New System.Windows.Forms.Label()
        Me.lbStatus = New System.Windows.Forms.Label()
        Me.lbDataFinal = New System.Windows.Forms.Label()
        Me.txtNotaInicial = New TextBoxNumeros()
        Me.txtSerie = New System.Windows.Forms.TextBox()
        Me.txtNotaFinal = New TextBoxNumeros()
        Me.listaDados = New System.Windows.Forms.ListView()
        Me.lbRegistros = New System.Windows.Forms.Label()
        Me.lbAutenticidade = New System.Windows.Forms.Label()
        Me.gbxGerarLote = New System.Windows.Forms.GroupBox()
        Me.btnCancelarNF = New System.Windows.Forms.Button()
        Me.btnTransmitir = New System.Windows.Forms.Button()
        Me.btnGerarLote = New System.Windows.Forms.Button()
        Me.btnPesquisar = New System.Windows.Forms.Button()
        Me.StsBarraStatus = New System.Windows.Forms.StatusStrip()
        Me.TsLblInformacoes = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ChkNaoUtilizarValidacaoOptanteSimples = New System.Windows.Forms.CheckBox()
        Me.ContextMenu.SuspendLayout()
        Me.gbxPrestadora.SuspendLayout()
        Me.groupStatusProcedimentos.SuspendLayout()
        CType(Me.gridResposta, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpRespostaWebService.SuspendLayout()
        Me.gbxImportarArquivo.SuspendLayout()
        Me.gbxFiltros.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.FlpConfiguracoes.SuspendLayout()
        Me.gbxUltimoLoteImportado.SuspendLayout()
        Me.gbxGerarLote.SuspendLayout()
        Me.StsBarraStatus.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenu
        '
        Me.ContextMenu.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVisualizarRPS, Me.mnuLocalizarLote, Me.mnuImprimirRPS, Me.mnuExcluirLote, Me.ExcluirLotesComErroToolStripMenuItem})
        Me.ContextMenu.Name = "ContextMenuStrip1"
        Me.ContextMenu.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ContextMenu.Size = New System.Drawing.Size(238, 114)
        '
        'mnuVisualizarRPS
        '
        Me.mnuVisualizarRPS.Name = "mnuVisualizarRPS"
        Me.mnuVisualizarRPS.Size = New System.Drawing.Size(237, 22)
        Me.mnuVisualizarRPS.Text = "Visualizar RPS's do Lote"
        '
        'mnuLocalizarLote
        '
        Me.mnuLocalizarLote.Name = "mnuLocalizarLote"
        Me.mnuLocalizarLote.Size = New System.Drawing.Size(237, 22)
        Me.mnuLocalizarLote.Text = "Localizar Lote"
        '
        'mnuImprimirRPS
        '
        Me.mnuImprimirRPS.Name = "mnuImprimirRPS"
        Me.mnuImprimirRPS.Size = New System.Drawing.Size(237, 22)
        Me.mnuImprimirRPS.Text = "Imprimir RPS's do Lote"
        '
        'mnuExcluirLote
        '
        Me.mnuExcluirLote.Name = "mnuExcluirLote"
        Me.mnuExcluirLote.Size = New System.Drawing.Size(237, 22)
        Me.mnuExcluirLote.Text = "Excluir Lote"
        '
        'ExcluirLotesComErroToolStripMenuItem
        '
        Me.ExcluirLotesComErroToolStripMenuItem.Name = "ExcluirLotesComErroToolStripMenuItem"
        Me.ExcluirLotesComErroToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.ExcluirLotesComErroToolStripMenuItem.Text = "Excluir Todos os Lotes Permitidos"
        '
        'gbxPrestadora
        '
        Me.gbxPrestadora.Controls.Add(Me.LblCertificadoProximoVencimento)
        Me.gbxPrestadora.Controls.Add(Me.LblDataVencimento)
        Me.gbxPrestadora.Controls.Add(Me.LblCertificadoVencido)
        Me.gbxPrestadora.Controls.Add(Me.LblCertificadoValido)
        Me.gbxPrestadora.Controls.Add(Me.BtnAbrirDiretorioXML)
        Me.gbxPrestadora.Controls.Add(Me.lbPrestadoraAmbiente)
        Me.gbxPrestadora.Controls.Add(Me.Label2)
        Me.gbxPrestadora.Controls.Add(Me.Label9)
        Me.gbxPrestadora.Controls.Add(Me.btnSQL)
        Me.gbxPrestadora.Controls.Add(Me.cbxServicos)
        Me.gbxPrestadora.Controls.Add(Me.cbxEmpresas)
        Me.gbxPrestadora.Controls.Add(Me.Label1)
        Me.gbxPrestadora.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxPrestadora.Location = New System.Drawing.Point(5, 1)
        Me.gbxPrestadora.Name = "gbxPrestadora"
        Me.gbxPrestadora.Size = New System.Drawing.Size(1014, 97)
        Me.gbxPrestadora.TabIndex = 0
        Me.gbxPrestadora.TabStop = False
        '
        'LblCertificadoProximoVencimento
        '
        Me.LblCertificadoProximoVencimento.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Warning
        Me.LblCertificadoProximoVencimento.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblCertificadoProximoVencimento.Location = New System.Drawing.Point(756, 44)
        Me.LblCertificadoProximoVencimento.Name = "LblCertificadoProximoVencimento"
        Me.LblCertificadoProximoVencimento.Size = New System.Drawing.Size(216, 14)
        Me.LblCertificadoProximoVencimento.TabIndex = 478
        Me.LblCertificadoProximoVencimento.Text = "Certificado Próximo de Vencimento"
        Me.LblCertificadoProximoVencimento.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblDataVencimento
        '
        Me.LblDataVencimento.Location = New System.Drawing.Point(758, 66)
        Me.LblDataVencimento.Name = "LblDataVencimento"
        Me.LblDataVencimento.Size = New System.Drawing.Size(165, 17)
        Me.LblDataVencimento.TabIndex = 477
        '
        'LblCertificadoVencido
        '
        Me.LblCertificadoVencido.Image = Global.ServiceNFSe.My.Resources.Resources.delete1
        Me.LblCertificadoVencido.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblCertificadoVencido.Location = New System.Drawing.Point(756, 44)
        Me.LblCertificadoVencido.Name = "LblCertificadoVencido"
        Me.LblCertificadoVencido.Size = New System.Drawing.Size(140, 14)
        Me.LblCertificadoVencido.TabIndex = 475
        Me.LblCertificadoVencido.Text = "Certificado Vencido"
        Me.LblCertificadoVencido.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblCertificadoValido
        '
        Me.LblCertificadoValido.Image = Global.ServiceNFSe.My.Resources.Resources.circle_green_16x16
        Me.LblCertificadoValido.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblCertificadoValido.Location = New System.Drawing.Point(756, 44)
        Me.LblCertificadoValido.Name = "LblCertificadoValido"
        Me.LblCertificadoValido.Size = New System.Drawing.Size(125, 14)
        Me.LblCertificadoValido.TabIndex = 474
        Me.LblCertificadoValido.Text = "Certificado Válido"
        Me.LblCertificadoValido.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnAbrirDiretorioXML
        '
        Me.BtnAbrirDiretorioXML.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnAbrirDiretorioXML.Enabled = False
        Me.BtnAbrirDiretorioXML.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Folder
        Me.BtnAbrirDiretorioXML.Location = New System.Drawing.Point(973, 12)
        Me.BtnAbrirDiretorioXML.Name = "BtnAbrirDiretorioXML"
        Me.BtnAbrirDiretorioXML.Size = New System.Drawing.Size(35, 37)
        Me.BtnAbrirDiretorioXML.TabIndex = 471
        Me.BtnAbrirDiretorioXML.Text = " "
        Me.legenda.SetToolTip(Me.BtnAbrirDiretorioXML, "Abrir Diretório XML")
        Me.BtnAbrirDiretorioXML.UseVisualStyleBackColor = True
        '
        'lbPrestadoraAmbiente
        '
        Me.lbPrestadoraAmbiente.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPrestadoraAmbiente.Location = New System.Drawing.Point(69, 20)
        Me.lbPrestadoraAmbiente.Name = "lbPrestadoraAmbiente"
        Me.lbPrestadoraAmbiente.Size = New System.Drawing.Size(679, 19)
        Me.lbPrestadoraAmbiente.TabIndex = 12
        Me.lbPrestadoraAmbiente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 14)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Integração: "
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(25, 69)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(41, 14)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "Opção:"
        '
        'btnSQL
        '
        Me.btnSQL.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSQL.Image = Global.ServiceNFSe.My.Resources.Resources.sql1
        Me.btnSQL.Location = New System.Drawing.Point(973, 55)
        Me.btnSQL.Name = "btnSQL"
        Me.btnSQL.Size = New System.Drawing.Size(35, 37)
        Me.btnSQL.TabIndex = 470
        Me.btnSQL.Text = " "
        Me.legenda.SetToolTip(Me.btnSQL, "Comandos SQL.")
        Me.btnSQL.UseVisualStyleBackColor = True
        Me.btnSQL.Visible = False
        '
        'cbxServicos
        '
        Me.cbxServicos.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbxServicos.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbxServicos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxServicos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxServicos.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxServicos.ForeColor = System.Drawing.Color.DarkRed
        Me.cbxServicos.FormattingEnabled = True
        Me.cbxServicos.Location = New System.Drawing.Point(72, 66)
        Me.cbxServicos.Name = "cbxServicos"
        Me.cbxServicos.Size = New System.Drawing.Size(302, 22)
        Me.cbxServicos.TabIndex = 1
        '
        'cbxEmpresas
        '
        Me.cbxEmpresas.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbxEmpresas.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbxEmpresas.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxEmpresas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxEmpresas.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxEmpresas.ForeColor = System.Drawing.Color.DarkRed
        Me.cbxEmpresas.FormattingEnabled = True
        Me.cbxEmpresas.Location = New System.Drawing.Point(72, 41)
        Me.cbxEmpresas.Name = "cbxEmpresas"
        Me.cbxEmpresas.Size = New System.Drawing.Size(676, 22)
        Me.cbxEmpresas.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(13, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 14)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Empresa:"
        '
        'groupStatusProcedimentos
        '
        Me.groupStatusProcedimentos.Controls.Add(Me.lbMensagem)
        Me.groupStatusProcedimentos.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupStatusProcedimentos.Location = New System.Drawing.Point(5, 463)
        Me.groupStatusProcedimentos.Name = "groupStatusProcedimentos"
        Me.groupStatusProcedimentos.Size = New System.Drawing.Size(1014, 51)
        Me.groupStatusProcedimentos.TabIndex = 10
        Me.groupStatusProcedimentos.TabStop = False
        '
        'lbMensagem
        '
        Me.lbMensagem.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lbMensagem.Font = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMensagem.ForeColor = System.Drawing.Color.Red
        Me.lbMensagem.Location = New System.Drawing.Point(6, 15)
        Me.lbMensagem.Name = "lbMensagem"
        Me.lbMensagem.Size = New System.Drawing.Size(1002, 28)
        Me.lbMensagem.TabIndex = 10
        Me.lbMensagem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtValidacao
        '
        Me.txtValidacao.BackColor = System.Drawing.SystemColors.Window
        Me.txtValidacao.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValidacao.ForeColor = System.Drawing.Color.Red
        Me.txtValidacao.Location = New System.Drawing.Point(3, 18)
        Me.txtValidacao.Multiline = True
        Me.txtValidacao.Name = "txtValidacao"
        Me.txtValidacao.ReadOnly = True
        Me.txtValidacao.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtValidacao.Size = New System.Drawing.Size(964, 114)
        Me.txtValidacao.TabIndex = 1
        Me.txtValidacao.TabStop = False
        Me.txtValidacao.Visible = False
        '
        'gridResposta
        '
        Me.gridResposta.AllowUserToAddRows = False
        Me.gridResposta.AllowUserToDeleteRows = False
        Me.gridResposta.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.gridResposta.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridResposta.Cursor = System.Windows.Forms.Cursors.Hand
        Me.gridResposta.Location = New System.Drawing.Point(3, 18)
        Me.gridResposta.MultiSelect = False
        Me.gridResposta.Name = "gridResposta"
        Me.gridResposta.ReadOnly = True
        Me.gridResposta.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridResposta.Size = New System.Drawing.Size(1005, 114)
        Me.gridResposta.TabIndex = 0
        Me.gridResposta.TabStop = False
        '
        'grpRespostaWebService
        '
        Me.grpRespostaWebService.Controls.Add(Me.lbQtdRegistroResposta)
        Me.grpRespostaWebService.Controls.Add(Me.lbVerAutenticidadeNFSe)
        Me.grpRespostaWebService.Controls.Add(Me.gridResposta)
        Me.grpRespostaWebService.Controls.Add(Me.txtValidacao)
        Me.grpRespostaWebService.ForeColor = System.Drawing.Color.DarkRed
        Me.grpRespostaWebService.Location = New System.Drawing.Point(5, 520)
        Me.grpRespostaWebService.Name = "grpRespostaWebService"
        Me.grpRespostaWebService.Size = New System.Drawing.Size(1014, 154)
        Me.grpRespostaWebService.TabIndex = 2
        Me.grpRespostaWebService.TabStop = False
        Me.grpRespostaWebService.Text = "Resposta Prefeitura"
        '
        'lbQtdRegistroResposta
        '
        Me.lbQtdRegistroResposta.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbQtdRegistroResposta.ForeColor = System.Drawing.Color.Red
        Me.lbQtdRegistroResposta.Location = New System.Drawing.Point(817, 135)
        Me.lbQtdRegistroResposta.Name = "lbQtdRegistroResposta"
        Me.lbQtdRegistroResposta.Size = New System.Drawing.Size(150, 14)
        Me.lbQtdRegistroResposta.TabIndex = 461
        Me.lbQtdRegistroResposta.Tag = ""
        Me.lbQtdRegistroResposta.Text = "0 Registro(s)."
        Me.lbQtdRegistroResposta.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbVerAutenticidadeNFSe
        '
        Me.lbVerAutenticidadeNFSe.AutoSize = True
        Me.lbVerAutenticidadeNFSe.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbVerAutenticidadeNFSe.ForeColor = System.Drawing.Color.DarkRed
        Me.lbVerAutenticidadeNFSe.Location = New System.Drawing.Point(0, 135)
        Me.lbVerAutenticidadeNFSe.Name = "lbVerAutenticidadeNFSe"
        Me.lbVerAutenticidadeNFSe.Size = New System.Drawing.Size(247, 14)
        Me.lbVerAutenticidadeNFSe.TabIndex = 460
        Me.lbVerAutenticidadeNFSe.Text = "* Clique Duplo  - Verifica Autenticidade da NFS-e"
        '
        'legenda
        '
        Me.legenda.IsBalloon = True
        Me.legenda.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.legenda.ToolTipTitle = "Informação!"
        '
        'chkAtualizarXML
        '
        Me.chkAtualizarXML.AutoSize = True
        Me.chkAtualizarXML.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkAtualizarXML.Enabled = False
        Me.chkAtualizarXML.Location = New System.Drawing.Point(124, 3)
        Me.chkAtualizarXML.Name = "chkAtualizarXML"
        Me.chkAtualizarXML.Size = New System.Drawing.Size(95, 18)
        Me.chkAtualizarXML.TabIndex = 5
        Me.chkAtualizarXML.Text = "Atualizar XML"
        Me.legenda.SetToolTip(Me.chkAtualizarXML, "Atualiza o XML mesmo que a NFS-e já foi convertida")
        Me.chkAtualizarXML.UseVisualStyleBackColor = True
        '
        'ChkMonitoramentoPrestadoNoEnderecoPrestador
        '
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Location = New System.Drawing.Point(3, 147)
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Name = "ChkMonitoramentoPrestadoNoEnderecoPrestador"
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Size = New System.Drawing.Size(170, 18)
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.TabIndex = 477
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Text = "Monitoramento no prestador "
        Me.legenda.SetToolTip(Me.ChkMonitoramentoPrestadoNoEnderecoPrestador, "Quando marcado, enviará o endereço do prestador como local de prestação para ser" &
                "viço de monitoramento")
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.UseVisualStyleBackColor = True
        '
        'chkInformarAliquotaISS
        '
        Me.chkInformarAliquotaISS.AutoSize = True
        Me.chkInformarAliquotaISS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkInformarAliquotaISS.Enabled = False
        Me.chkInformarAliquotaISS.Location = New System.Drawing.Point(3, 27)
        Me.chkInformarAliquotaISS.Name = "chkInformarAliquotaISS"
        Me.chkInformarAliquotaISS.Size = New System.Drawing.Size(131, 18)
        Me.chkInformarAliquotaISS.TabIndex = 4
        Me.chkInformarAliquotaISS.Text = "Informar Alíquota ISS"
        Me.chkInformarAliquotaISS.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'gbxImportarArquivo
        '
        Me.gbxImportarArquivo.Controls.Add(Me.Label4)
        Me.gbxImportarArquivo.Controls.Add(Me.btnCancelar)
        Me.gbxImportarArquivo.Controls.Add(Me.btnProcessar)
        Me.gbxImportarArquivo.Controls.Add(Me.btnBuscar)
        Me.gbxImportarArquivo.Controls.Add(Me.Label3)
        Me.gbxImportarArquivo.Controls.Add(Me.txtArquivo)
        Me.gbxImportarArquivo.Location = New System.Drawing.Point(6, 12)
        Me.gbxImportarArquivo.Name = "gbxImportarArquivo"
        Me.gbxImportarArquivo.Size = New System.Drawing.Size(1002, 130)
        Me.gbxImportarArquivo.TabIndex = 11
        Me.gbxImportarArquivo.TabStop = False
        Me.gbxImportarArquivo.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.Red
        Me.Label4.Location = New System.Drawing.Point(7, 110)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(285, 14)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "* Esse procedimento vincula o número da NFS-e ao RPS."
        '
        'btnCancelar
        '
        Me.btnCancelar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCancelar.Enabled = False
        Me.btnCancelar.Image = Global.ServiceNFSe.My.Resources.Resources.delete11
        Me.btnCancelar.Location = New System.Drawing.Point(699, 94)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(113, 30)
        Me.btnCancelar.TabIndex = 3
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnProcessar
        '
        Me.btnProcessar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnProcessar.Enabled = False
        Me.btnProcessar.Image = Global.ServiceNFSe.My.Resources.Resources.ok_green
        Me.btnProcessar.Location = New System.Drawing.Point(587, 94)
        Me.btnProcessar.Name = "btnProcessar"
        Me.btnProcessar.Size = New System.Drawing.Size(113, 30)
        Me.btnProcessar.TabIndex = 3
        Me.btnProcessar.Text = "Processar"
        Me.btnProcessar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnProcessar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnProcessar.UseVisualStyleBackColor = True
        '
        'btnBuscar
        '
        Me.btnBuscar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnBuscar.Image = Global.ServiceNFSe.My.Resources.Resources._4035_16x16
        Me.btnBuscar.Location = New System.Drawing.Point(773, 17)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(39, 25)
        Me.btnBuscar.TabIndex = 2
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 14)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Arquivo:"
        '
        'txtArquivo
        '
        Me.txtArquivo.BackColor = System.Drawing.Color.White
        Me.txtArquivo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArquivo.Location = New System.Drawing.Point(66, 19)
        Me.txtArquivo.Name = "txtArquivo"
        Me.txtArquivo.ReadOnly = True
        Me.txtArquivo.Size = New System.Drawing.Size(705, 22)
        Me.txtArquivo.TabIndex = 1
        '
        'gbxFiltros
        '
        Me.gbxFiltros.Controls.Add(Me.rdbPorNFSE)
        Me.gbxFiltros.Controls.Add(Me.btnExportarXML)
        Me.gbxFiltros.Controls.Add(Me.Panel1)
        Me.gbxFiltros.Controls.Add(Me.gbxUltimoLoteImportado)
        Me.gbxFiltros.Controls.Add(Me.DataFinalDateTimePicker)
        Me.gbxFiltros.Controls.Add(Me.DataInicialDateTimePicker)
        Me.gbxFiltros.Controls.Add(Me.rdbPorLoteRPS)
        Me.gbxFiltros.Controls.Add(Me.lbSerie)
        Me.gbxFiltros.Controls.Add(Me.rdbPorData)
        Me.gbxFiltros.Controls.Add(Me.lbDataInicial)
        Me.gbxFiltros.Controls.Add(Me.rdbPorRPS)
        Me.gbxFiltros.Controls.Add(Me.lbNotaFinal)
        Me.gbxFiltros.Controls.Add(Me.cbxStatus)
        Me.gbxFiltros.Controls.Add(Me.lbNotaInicial)
        Me.gbxFiltros.Controls.Add(Me.lbStatus)
        Me.gbxFiltros.Controls.Add(Me.lbDataFinal)
        Me.gbxFiltros.Controls.Add(Me.txtNotaInicial)
        Me.gbxFiltros.Controls.Add(Me.txtSerie)
        Me.gbxFiltros.Controls.Add(Me.txtNotaFinal)
        Me.gbxFiltros.Enabled = False
        Me.gbxFiltros.Location = New System.Drawing.Point(6, 12)
        Me.gbxFiltros.Name = "gbxFiltros"
        Me.gbxFiltros.Size = New System.Drawing.Size(1002, 123)
        Me.gbxFiltros.TabIndex = 3
        Me.gbxFiltros.TabStop = False
        Me.gbxFiltros.Text = "Filtrar por:"
        '
        'rdbPorNFSE
        '
        Me.rdbPorNFSE.AutoSize = True
        Me.rdbPorNFSE.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdbPorNFSE.Enabled = False
        Me.rdbPorNFSE.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbPorNFSE.ForeColor = System.Drawing.Color.DarkRed
        Me.rdbPorNFSE.Location = New System.Drawing.Point(6, 98)
        Me.rdbPorNFSE.Name = "rdbPorNFSE"
        Me.rdbPorNFSE.Size = New System.Drawing.Size(98, 18)
        Me.rdbPorNFSE.TabIndex = 480
        Me.rdbPorNFSE.Text = "Número NFS-e"
        Me.rdbPorNFSE.UseVisualStyleBackColor = True
        '
        'btnExportarXML
        '
        Me.btnExportarXML.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_send4
        Me.btnExportarXML.Location = New System.Drawing.Point(863, 18)
        Me.btnExportarXML.Name = "btnExportarXML"
        Me.btnExportarXML.Size = New System.Drawing.Size(133, 43)
        Me.btnExportarXML.TabIndex = 479
        Me.btnExportarXML.Text = "Exportar XML's"
        Me.btnExportarXML.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExportarXML.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnExportarXML.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.FlpConfiguracoes)
        Me.Panel1.Location = New System.Drawing.Point(486, 21)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(371, 98)
        Me.Panel1.TabIndex = 478
        '
        'FlpConfiguracoes
        '
        Me.FlpConfiguracoes.AutoScroll = True
        Me.FlpConfiguracoes.AutoSize = True
        Me.FlpConfiguracoes.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlpConfiguracoes.Controls.Add(Me.ChkInformarValorISS)
        Me.FlpConfiguracoes.Controls.Add(Me.chkAtualizarXML)
        Me.FlpConfiguracoes.Controls.Add(Me.chkInformarAliquotaISS)
        Me.FlpConfiguracoes.Controls.Add(Me.chkSepararServicos)
        Me.FlpConfiguracoes.Controls.Add(Me.chkTextoPersonalizado)
        Me.FlpConfiguracoes.Controls.Add(Me.cbListarRpsCancelado)
        Me.FlpConfiguracoes.Controls.Add(Me.chkDadosBoleto)
        Me.FlpConfiguracoes.Controls.Add(Me.chkVencimentoNota)
        Me.FlpConfiguracoes.Controls.Add(Me.cbIncluirObservacoes)
        Me.FlpConfiguracoes.Controls.Add(Me.ChkInformarInscricaoMunicipal)
        Me.FlpConfiguracoes.Controls.Add(Me.cbCertificado)
        Me.FlpConfiguracoes.Controls.Add(Me.ChkMonitoramentoPrestadoNoEnderecoPrestador)
        Me.FlpConfiguracoes.Controls.Add(Me.ChkNaoUtilizarValidacaoOptanteSimples)
        Me.FlpConfiguracoes.Controls.Add(Me.ChkExibirNfseComDuplicataLiquidada)
        Me.FlpConfiguracoes.Controls.Add(Me.ChkListOperacoes)
        Me.FlpConfiguracoes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlpConfiguracoes.Location = New System.Drawing.Point(0, 0)
        Me.FlpConfiguracoes.Name = "FlpConfiguracoes"
        Me.FlpConfiguracoes.Size = New System.Drawing.Size(371, 98)
        Me.FlpConfiguracoes.TabIndex = 0
        '
        'ChkInformarValorISS
        '
        Me.ChkInformarValorISS.AutoSize = True
        Me.ChkInformarValorISS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkInformarValorISS.Enabled = False
        Me.ChkInformarValorISS.Location = New System.Drawing.Point(3, 3)
        Me.ChkInformarValorISS.Name = "ChkInformarValorISS"
        Me.ChkInformarValorISS.Size = New System.Drawing.Size(115, 18)
        Me.ChkInformarValorISS.TabIndex = 2
        Me.ChkInformarValorISS.Text = "Informar Valor ISS"
        Me.ChkInformarValorISS.UseVisualStyleBackColor = True
        '
        'chkSepararServicos
        '
        Me.chkSepararServicos.AutoSize = True
        Me.chkSepararServicos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkSepararServicos.Location = New System.Drawing.Point(140, 27)
        Me.chkSepararServicos.Name = "chkSepararServicos"
        Me.chkSepararServicos.Size = New System.Drawing.Size(145, 18)
        Me.chkSepararServicos.TabIndex = 13
        Me.chkSepararServicos.Text = "Separar Serviços no RPS"
        Me.chkSepararServicos.UseVisualStyleBackColor = True
        '
        'chkTextoPersonalizado
        '
        Me.chkTextoPersonalizado.AutoSize = True
        Me.chkTextoPersonalizado.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkTextoPersonalizado.Location = New System.Drawing.Point(3, 51)
        Me.chkTextoPersonalizado.Name = "chkTextoPersonalizado"
        Me.chkTextoPersonalizado.Size = New System.Drawing.Size(150, 18)
        Me.chkTextoPersonalizado.TabIndex = 14
        Me.chkTextoPersonalizado.Text = "Usar Texto Personalizado"
        Me.chkTextoPersonalizado.UseVisualStyleBackColor = True
        '
        'cbListarRpsCancelado
        '
        Me.cbListarRpsCancelado.AutoSize = True
        Me.cbListarRpsCancelado.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbListarRpsCancelado.Location = New System.Drawing.Point(159, 51)
        Me.cbListarRpsCancelado.Name = "cbListarRpsCancelado"
        Me.cbListarRpsCancelado.Size = New System.Drawing.Size(128, 18)
        Me.cbListarRpsCancelado.TabIndex = 17
        Me.cbListarRpsCancelado.Text = "Listar RPS Cancelado"
        Me.cbListarRpsCancelado.UseVisualStyleBackColor = True
        '
        'chkDadosBoleto
        '
        Me.chkDadosBoleto.AutoSize = True
        Me.chkDadosBoleto.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkDadosBoleto.Location = New System.Drawing.Point(3, 75)
        Me.chkDadosBoleto.Name = "chkDadosBoleto"
        Me.chkDadosBoleto.Size = New System.Drawing.Size(138, 18)
        Me.chkDadosBoleto.TabIndex = 16
        Me.chkDadosBoleto.Text = "Exibir Dados do Boleto"
        Me.chkDadosBoleto.UseVisualStyleBackColor = True
        '
        'chkVencimentoNota
        '
        Me.chkVencimentoNota.AutoSize = True
        Me.chkVencimentoNota.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkVencimentoNota.Location = New System.Drawing.Point(147, 75)
        Me.chkVencimentoNota.Name = "chkVencimentoNota"
        Me.chkVencimentoNota.Size = New System.Drawing.Size(157, 18)
        Me.chkVencimentoNota.TabIndex = 15
        Me.chkVencimentoNota.Text = "Exibir Vencimento na Nota"
        Me.chkVencimentoNota.UseVisualStyleBackColor = True
        '
        'cbIncluirObservacoes
        '
        Me.cbIncluirObservacoes.AutoSize = True
        Me.cbIncluirObservacoes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbIncluirObservacoes.Enabled = False
        Me.cbIncluirObservacoes.Location = New System.Drawing.Point(3, 99)
        Me.cbIncluirObservacoes.Name = "cbIncluirObservacoes"
        Me.cbIncluirObservacoes.Size = New System.Drawing.Size(164, 18)
        Me.cbIncluirObservacoes.TabIndex = 18
        Me.cbIncluirObservacoes.Text = "Incluir Observações na Nota"
        Me.cbIncluirObservacoes.UseVisualStyleBackColor = True
        '
        'ChkInformarInscricaoMunicipal
        '
        Me.ChkInformarInscricaoMunicipal.AutoSize = True
        Me.ChkInformarInscricaoMunicipal.Location = New System.Drawing.Point(173, 99)
        Me.ChkInformarInscricaoMunicipal.Name = "ChkInformarInscricaoMunicipal"
        Me.ChkInformarInscricaoMunicipal.Size = New System.Drawing.Size(166, 18)
        Me.ChkInformarInscricaoMunicipal.TabIndex = 19
        Me.ChkInformarInscricaoMunicipal.Text = "Informar Inscrição Municipal"
        Me.ChkInformarInscricaoMunicipal.UseVisualStyleBackColor = True
        '
        'cbCertificado
        '
        Me.cbCertificado.AutoSize = True
        Me.cbCertificado.Location = New System.Drawing.Point(3, 123)
        Me.cbCertificado.Name = "cbCertificado"
        Me.cbCertificado.Size = New System.Drawing.Size(201, 18)
        Me.cbCertificado.TabIndex = 19
        Me.cbCertificado.Text = "Buscar Certificado p/ Data Validade"
        Me.cbCertificado.UseVisualStyleBackColor = True
        '
        'ChkExibirNfseComDuplicataLiquidada
        '
        Me.ChkExibirNfseComDuplicataLiquidada.AutoSize = True
        Me.ChkExibirNfseComDuplicataLiquidada.Location = New System.Drawing.Point(3, 195)
        Me.ChkExibirNfseComDuplicataLiquidada.Name = "ChkExibirNfseComDuplicataLiquidada"
        Me.ChkExibirNfseComDuplicataLiquidada.Size = New System.Drawing.Size(254, 18)
        Me.ChkExibirNfseComDuplicataLiquidada.TabIndex = 478
        Me.ChkExibirNfseComDuplicataLiquidada.Text = "Exibir somente nfse com duplicatas liquidadas"
        Me.ChkExibirNfseComDuplicataLiquidada.UseVisualStyleBackColor = True
        '
        'ChkListOperacoes
        '
        Me.ChkListOperacoes.CheckOnClick = True
        Me.ChkListOperacoes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkListOperacoes.FormattingEnabled = True
        Me.ChkListOperacoes.Location = New System.Drawing.Point(3, 219)
        Me.ChkListOperacoes.Name = "ChkListOperacoes"
        Me.ChkListOperacoes.Size = New System.Drawing.Size(253, 55)
        Me.ChkListOperacoes.TabIndex = 479
        '
        'gbxUltimoLoteImportado
        '
        Me.gbxUltimoLoteImportado.Controls.Add(Me.btnGravarUltimoLote)
        Me.gbxUltimoLoteImportado.Controls.Add(Me.txtUltimoLote)
        Me.gbxUltimoLoteImportado.Location = New System.Drawing.Point(863, 67)
        Me.gbxUltimoLoteImportado.Name = "gbxUltimoLoteImportado"
        Me.gbxUltimoLoteImportado.Size = New System.Drawing.Size(133, 52)
        Me.gbxUltimoLoteImportado.TabIndex = 471
        Me.gbxUltimoLoteImportado.TabStop = False
        Me.gbxUltimoLoteImportado.Text = "Último Lote Importado"
        Me.gbxUltimoLoteImportado.Visible = False
        '
        'btnGravarUltimoLote
        '
        Me.btnGravarUltimoLote.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGravarUltimoLote.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGravarUltimoLote.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Save
        Me.btnGravarUltimoLote.Location = New System.Drawing.Point(98, 17)
        Me.btnGravarUltimoLote.Name = "btnGravarUltimoLote"
        Me.btnGravarUltimoLote.Size = New System.Drawing.Size(29, 27)
        Me.btnGravarUltimoLote.TabIndex = 229
        Me.btnGravarUltimoLote.UseVisualStyleBackColor = True
        '
        'txtUltimoLote
        '
        Me.txtUltimoLote.AcceptsTab = True
        Me.txtUltimoLote.BackColor = System.Drawing.SystemColors.Window
        Me.txtUltimoLote.Cursor = System.Windows.Forms.Cursors.Hand
        Me.txtUltimoLote.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUltimoLote.Location = New System.Drawing.Point(6, 21)
        Me.txtUltimoLote.MaxLength = 18
        Me.txtUltimoLote.Name = "txtUltimoLote"
        Me.txtUltimoLote.QuantidadeDeNúmeros = 15
        Me.txtUltimoLote.Size = New System.Drawing.Size(86, 21)
        Me.txtUltimoLote.TabIndex = 228
        Me.txtUltimoLote.TabStop = False
        Me.txtUltimoLote.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtUltimoLote.UtilizarMáscara = False
        '
        'DataFinalDateTimePicker
        '
        Me.DataFinalDateTimePicker.AllowNull = False
        Me.DataFinalDateTimePicker.Checked = False
        Me.DataFinalDateTimePicker.DateFormat = BetterEditBox.BetterDateTimePicker.DateFormatTypes.ddMMyyyy
        Me.DataFinalDateTimePicker.Location = New System.Drawing.Point(375, 21)
        Me.DataFinalDateTimePicker.Name = "DataFinalDateTimePicker"
        Me.DataFinalDateTimePicker.Size = New System.Drawing.Size(107, 24)
        Me.DataFinalDateTimePicker.TabIndex = 475
        Me.DataFinalDateTimePicker.Value = "10/12/2024"
        '
        'DataInicialDateTimePicker
        '
        Me.DataInicialDateTimePicker.AllowNull = False
        Me.DataInicialDateTimePicker.Checked = False
        Me.DataInicialDateTimePicker.DateFormat = BetterEditBox.BetterDateTimePicker.DateFormatTypes.ddMMyyyy
        Me.DataInicialDateTimePicker.Location = New System.Drawing.Point(202, 22)
        Me.DataInicialDateTimePicker.Name = "DataInicialDateTimePicker"
        Me.DataInicialDateTimePicker.Size = New System.Drawing.Size(107, 24)
        Me.DataInicialDateTimePicker.TabIndex = 474
        Me.DataInicialDateTimePicker.Value = "10/12/2024"
        '
        'rdbPorLoteRPS
        '
        Me.rdbPorLoteRPS.AutoSize = True
        Me.rdbPorLoteRPS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdbPorLoteRPS.Enabled = False
        Me.rdbPorLoteRPS.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbPorLoteRPS.ForeColor = System.Drawing.Color.DarkRed
        Me.rdbPorLoteRPS.Location = New System.Drawing.Point(6, 75)
        Me.rdbPorLoteRPS.Name = "rdbPorLoteRPS"
        Me.rdbPorLoteRPS.Size = New System.Drawing.Size(89, 18)
        Me.rdbPorLoteRPS.TabIndex = 0
        Me.rdbPorLoteRPS.Text = "Número Lote"
        Me.rdbPorLoteRPS.UseVisualStyleBackColor = True
        '
        'lbSerie
        '
        Me.lbSerie.AutoSize = True
        Me.lbSerie.Enabled = False
        Me.lbSerie.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbSerie.Location = New System.Drawing.Point(142, 87)
        Me.lbSerie.Name = "lbSerie"
        Me.lbSerie.Size = New System.Drawing.Size(57, 14)
        Me.lbSerie.TabIndex = 0
        Me.lbSerie.Text = "Série RPS:"
        '
        'rdbPorData
        '
        Me.rdbPorData.AutoSize = True
        Me.rdbPorData.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdbPorData.Enabled = False
        Me.rdbPorData.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbPorData.ForeColor = System.Drawing.Color.DarkRed
        Me.rdbPorData.Location = New System.Drawing.Point(6, 25)
        Me.rdbPorData.Name = "rdbPorData"
        Me.rdbPorData.Size = New System.Drawing.Size(108, 18)
        Me.rdbPorData.TabIndex = 0
        Me.rdbPorData.Text = "Data de Emissão"
        Me.rdbPorData.UseVisualStyleBackColor = True
        '
        'lbDataInicial
        '
        Me.lbDataInicial.AutoSize = True
        Me.lbDataInicial.Enabled = False
        Me.lbDataInicial.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbDataInicial.Location = New System.Drawing.Point(136, 27)
        Me.lbDataInicial.Name = "lbDataInicial"
        Me.lbDataInicial.Size = New System.Drawing.Size(66, 14)
        Me.lbDataInicial.TabIndex = 0
        Me.lbDataInicial.Text = "Data Inicial:"
        '
        'rdbPorRPS
        '
        Me.rdbPorRPS.AutoSize = True
        Me.rdbPorRPS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdbPorRPS.Enabled = False
        Me.rdbPorRPS.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbPorRPS.ForeColor = System.Drawing.Color.DarkRed
        Me.rdbPorRPS.Location = New System.Drawing.Point(6, 50)
        Me.rdbPorRPS.Name = "rdbPorRPS"
        Me.rdbPorRPS.Size = New System.Drawing.Size(87, 18)
        Me.rdbPorRPS.TabIndex = 0
        Me.rdbPorRPS.Text = "Número RPS"
        Me.rdbPorRPS.UseVisualStyleBackColor = True
        '
        'lbNotaFinal
        '
        Me.lbNotaFinal.AutoSize = True
        Me.lbNotaFinal.Enabled = False
        Me.lbNotaFinal.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbNotaFinal.Location = New System.Drawing.Point(325, 57)
        Me.lbNotaFinal.Name = "lbNotaFinal"
        Me.lbNotaFinal.Size = New System.Drawing.Size(49, 14)
        Me.lbNotaFinal.TabIndex = 0
        Me.lbNotaFinal.Text = "N° Final:"
        '
        'cbxStatus
        '
        Me.cbxStatus.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbxStatus.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbxStatus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxStatus.Enabled = False
        Me.cbxStatus.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxStatus.ForeColor = System.Drawing.Color.DarkRed
        Me.cbxStatus.FormattingEnabled = True
        Me.cbxStatus.Items.AddRange(New Object() {"Todos", "Enviado", "NFS-e Gerada", "Não Processado", "Processado com Erro"})
        Me.cbxStatus.Location = New System.Drawing.Point(311, 84)
        Me.cbxStatus.Name = "cbxStatus"
        Me.cbxStatus.Size = New System.Drawing.Size(169, 22)
        Me.cbxStatus.TabIndex = 4
        '
        'lbNotaInicial
        '
        Me.lbNotaInicial.AutoSize = True
        Me.lbNotaInicial.Enabled = False
        Me.lbNotaInicial.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbNotaInicial.Location = New System.Drawing.Point(145, 57)
        Me.lbNotaInicial.Name = "lbNotaInicial"
        Me.lbNotaInicial.Size = New System.Drawing.Size(54, 14)
        Me.lbNotaInicial.TabIndex = 0
        Me.lbNotaInicial.Text = "N° Inicial:"
        '
        'lbStatus
        '
        Me.lbStatus.AutoSize = True
        Me.lbStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbStatus.Location = New System.Drawing.Point(263, 89)
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Size = New System.Drawing.Size(47, 13)
        Me.lbStatus.TabIndex = 12
        Me.lbStatus.Text = "Status:"
        '
        'lbDataFinal
        '
        Me.lbDataFinal.AutoSize = True
        Me.lbDataFinal.Enabled = False
        Me.lbDataFinal.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbDataFinal.Location = New System.Drawing.Point(313, 27)
        Me.lbDataFinal.Name = "lbDataFinal"
        Me.lbDataFinal.Size = New System.Drawing.Size(61, 14)
        Me.lbDataFinal.TabIndex = 0
        Me.lbDataFinal.Text = "Data Final:"
        '
        'txtNotaInicial
        '
        Me.txtNotaInicial.BackColor = System.Drawing.Color.White
        Me.txtNotaInicial.Location = New System.Drawing.Point(202, 54)
        Me.txtNotaInicial.Name = "txtNotaInicial"
        Me.txtNotaInicial.QuantidadeDeNúmeros = 15
        Me.txtNotaInicial.Size = New System.Drawing.Size(105, 22)
        Me.txtNotaInicial.TabIndex = 1
        Me.txtNotaInicial.Text = "000000000000000"
        Me.txtNotaInicial.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtNotaInicial.UtilizarMáscara = True
        '
        'txtSerie
        '
        Me.txtSerie.BackColor = System.Drawing.Color.White
        Me.txtSerie.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSerie.Enabled = False
        Me.txtSerie.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSerie.Location = New System.Drawing.Point(202, 84)
        Me.txtSerie.MaxLength = 5
        Me.txtSerie.Name = "txtSerie"
        Me.txtSerie.Size = New System.Drawing.Size(52, 22)
        Me.txtSerie.TabIndex = 3
        Me.txtSerie.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtNotaFinal
        '
        Me.txtNotaFinal.BackColor = System.Drawing.Color.White
        Me.txtNotaFinal.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNotaFinal.Location = New System.Drawing.Point(375, 54)
        Me.txtNotaFinal.Name = "txtNotaFinal"
        Me.txtNotaFinal.QuantidadeDeNúmeros = 15
        Me.txtNotaFinal.Size = New System.Drawing.Size(105, 22)
        Me.txtNotaFinal.TabIndex = 2
        Me.txtNotaFinal.Text = "000000000000000"
        Me.txtNotaFinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtNotaFinal.UtilizarMáscara = True
        '
        'listaDados
        '
        Me.listaDados.ContextMenuStrip = Me.ContextMenu
        Me.listaDados.Cursor = System.Windows.Forms.Cursors.Hand
        Me.listaDados.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listaDados.HideSelection = False
        Me.listaDados.Location = New System.Drawing.Point(6, 158)
        Me.listaDados.MultiSelect = False
        Me.listaDados.Name = "listaDados"
        Me.listaDados.Size = New System.Drawing.Size(859, 171)
        Me.listaDados.TabIndex = 4
        Me.listaDados.TabStop = False
        Me.listaDados.UseCompatibleStateImageBehavior = False
        '
        'lbRegistros
        '
        Me.lbRegistros.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbRegistros.ForeColor = System.Drawing.Color.Red
        Me.lbRegistros.Location = New System.Drawing.Point(668, 332)
        Me.lbRegistros.Name = "lbRegistros"
        Me.lbRegistros.Size = New System.Drawing.Size(150, 14)
        Me.lbRegistros.TabIndex = 11
        Me.lbRegistros.Tag = ""
        Me.lbRegistros.Text = "0 RPS's listados."
        Me.lbRegistros.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbAutenticidade
        '
        Me.lbAutenticidade.AutoSize = True
        Me.lbAutenticidade.ForeColor = System.Drawing.Color.Red
        Me.lbAutenticidade.Location = New System.Drawing.Point(-1, 332)
        Me.lbAutenticidade.Name = "lbAutenticidade"
        Me.lbAutenticidade.Size = New System.Drawing.Size(319, 14)
        Me.lbAutenticidade.TabIndex = 469
        Me.lbAutenticidade.Text = "* Duplo clique no registro visualiza os Rps's vinculados ao Lote."
        Me.lbAutenticidade.Visible = False
        '
        'gbxGerarLote
        '
        Me.gbxGerarLote.Controls.Add(Me.lbAutenticidade)
        Me.gbxGerarLote.Controls.Add(Me.lbRegistros)
        Me.gbxGerarLote.Controls.Add(Me.btnCancelarNF)
        Me.gbxGerarLote.Controls.Add(Me.btnTransmitir)
        Me.gbxGerarLote.Controls.Add(Me.listaDados)
        Me.gbxGerarLote.Controls.Add(Me.btnGerarLote)
        Me.gbxGerarLote.Controls.Add(Me.btnPesquisar)
        Me.gbxGerarLote.Controls.Add(Me.gbxFiltros)
        Me.gbxGerarLote.Controls.Add(Me.gbxImportarArquivo)
        Me.gbxGerarLote.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxGerarLote.Location = New System.Drawing.Point(5, 104)
        Me.gbxGerarLote.Name = "gbxGerarLote"
        Me.gbxGerarLote.Size = New System.Drawing.Size(1014, 353)
        Me.gbxGerarLote.TabIndex = 1
        Me.gbxGerarLote.TabStop = False
        '
        'btnCancelarNF
        '
        Me.btnCancelarNF.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCancelarNF.Enabled = False
        Me.btnCancelarNF.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelarNF.ForeColor = System.Drawing.Color.Black
        Me.btnCancelarNF.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Cancel
        Me.btnCancelarNF.Location = New System.Drawing.Point(869, 286)
        Me.btnCancelarNF.Name = "btnCancelarNF"
        Me.btnCancelarNF.Size = New System.Drawing.Size(137, 43)
        Me.btnCancelarNF.TabIndex = 9
        Me.btnCancelarNF.Text = "&Cancelar NFS-e"
        Me.btnCancelarNF.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancelarNF.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelarNF.UseVisualStyleBackColor = True
        '
        'btnTransmitir
        '
        Me.btnTransmitir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnTransmitir.Enabled = False
        Me.btnTransmitir.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTransmitir.ForeColor = System.Drawing.Color.Black
        Me.btnTransmitir.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_transaction
        Me.btnTransmitir.Location = New System.Drawing.Point(869, 243)
        Me.btnTransmitir.Name = "btnTransmitir"
        Me.btnTransmitir.Size = New System.Drawing.Size(137, 43)
        Me.btnTransmitir.TabIndex = 8
        Me.btnTransmitir.Text = "Consultar"
        Me.btnTransmitir.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnTransmitir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnTransmitir.UseVisualStyleBackColor = True
        '
        'btnGerarLote
        '
        Me.btnGerarLote.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGerarLote.Enabled = False
        Me.btnGerarLote.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGerarLote.ForeColor = System.Drawing.Color.Black
        Me.btnGerarLote.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Ok
        Me.btnGerarLote.Location = New System.Drawing.Point(869, 200)
        Me.btnGerarLote.Name = "btnGerarLote"
        Me.btnGerarLote.Size = New System.Drawing.Size(137, 43)
        Me.btnGerarLote.TabIndex = 7
        Me.btnGerarLote.Text = "Gerar Lote"
        Me.btnGerarLote.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnGerarLote.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnGerarLote.UseVisualStyleBackColor = True
        '
        'btnPesquisar
        '
        Me.btnPesquisar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPesquisar.Enabled = False
        Me.btnPesquisar.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPesquisar.ForeColor = System.Drawing.Color.Black
        Me.btnPesquisar.Image = Global.ServiceNFSe.My.Resources.Resources.Icon_Search
        Me.btnPesquisar.Location = New System.Drawing.Point(869, 157)
        Me.btnPesquisar.Name = "btnPesquisar"
        Me.btnPesquisar.Size = New System.Drawing.Size(137, 43)
        Me.btnPesquisar.TabIndex = 6
        Me.btnPesquisar.Text = "&Pesquisar"
        Me.btnPesquisar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPesquisar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnPesquisar.UseVisualStyleBackColor = True
        '
        'StsBarraStatus
        '
        Me.StsBarraStatus.AllowMerge = False
        Me.StsBarraStatus.AutoSize = False
        Me.StsBarraStatus.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StsBarraStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsLblInformacoes})
        Me.StsBarraStatus.Location = New System.Drawing.Point(4, 674)
        Me.StsBarraStatus.Name = "StsBarraStatus"
        Me.StsBarraStatus.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StsBarraStatus.Size = New System.Drawing.Size(1017, 22)
        Me.StsBarraStatus.SizingGrip = False
        Me.StsBarraStatus.TabIndex = 138
        '
        'TsLblInformacoes
        '
        Me.TsLblInformacoes.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.TsLblInformacoes.Name = "TsLblInformacoes"
        Me.TsLblInformacoes.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.TsLblInformacoes.Size = New System.Drawing.Size(0, 17)
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ChkNaoUtilizarValidacaoOptanteSimples
        '
        Me.ChkNaoUtilizarValidacaoOptanteSimples.AutoSize = True
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Location = New System.Drawing.Point(3, 171)
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Name = "ChkNaoUtilizarValidacaoOptanteSimples"
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Size = New System.Drawing.Size(220, 18)
        Me.ChkNaoUtilizarValidacaoOptanteSimples.TabIndex = 480
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Text = "Não Utilizar Validacao Optante Simples"
        Me.ChkNaoUtilizarValidacaoOptanteSimples.UseVisualStyleBackColor = True
        '
        'FrmPrincipal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(1025, 700)
        Me.Controls.Add(Me.StsBarraStatus)
        Me.Controls.Add(Me.groupStatusProcedimentos)
        Me.Controls.Add(Me.gbxPrestadora)
        Me.Controls.Add(Me.gbxGerarLote)
        Me.Controls.Add(Me.grpRespostaWebService)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPrincipal"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Emissão de NFS-e"
        Me.ContextMenu.ResumeLayout(False)
        Me.gbxPrestadora.ResumeLayout(False)
        Me.gbxPrestadora.PerformLayout()
        Me.groupStatusProcedimentos.ResumeLayout(False)
        CType(Me.gridResposta, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpRespostaWebService.ResumeLayout(False)
        Me.grpRespostaWebService.PerformLayout()
        Me.gbxImportarArquivo.ResumeLayout(False)
        Me.gbxImportarArquivo.PerformLayout()
        Me.gbxFiltros.ResumeLayout(False)
        Me.gbxFiltros.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.FlpConfiguracoes.ResumeLayout(False)
        Me.FlpConfiguracoes.PerformLayout()
        Me.gbxUltimoLoteImportado.ResumeLayout(False)
        Me.gbxUltimoLoteImportado.PerformLayout()
        Me.gbxGerarLote.ResumeLayout(False)
        Me.gbxGerarLote.PerformLayout()
        Me.StsBarraStatus.ResumeLayout(False)
        Me.StsBarraStatus.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
