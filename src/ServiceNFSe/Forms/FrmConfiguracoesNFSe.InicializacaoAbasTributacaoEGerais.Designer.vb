Namespace Forms
Partial Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        '
        'GroupBox4
        '
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(330, 56)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Importação/Exportação Layout"
        '
        'btnExportarLayoutDevExpress
        '
        Me.btnExportarLayoutDevExpress.Location = New System.Drawing.Point(168, 19)
        Me.btnExportarLayoutDevExpress.Name = "btnExportarLayoutDevExpress"
        Me.btnExportarLayoutDevExpress.Size = New System.Drawing.Size(119, 23)
        Me.btnExportarLayoutDevExpress.TabIndex = 1
        Me.btnExportarLayoutDevExpress.Text = "Exportar Layout"
        Me.btnExportarLayoutDevExpress.UseVisualStyleBackColor = True
        '
        'btnImportarLayoutDevExpress
        '
        Me.btnImportarLayoutDevExpress.Location = New System.Drawing.Point(43, 19)
        Me.btnImportarLayoutDevExpress.Name = "btnImportarLayoutDevExpress"
        Me.btnImportarLayoutDevExpress.Size = New System.Drawing.Size(119, 23)
        Me.btnImportarLayoutDevExpress.TabIndex = 0
        Me.btnImportarLayoutDevExpress.Text = "Importar Layout"
        Me.btnImportarLayoutDevExpress.UseVisualStyleBackColor = True
        '
        'btnNovoLayoutDevExpress
        '
        Me.btnNovoLayoutDevExpress.Location = New System.Drawing.Point(54, 46)
        Me.btnNovoLayoutDevExpress.Name = "btnNovoLayoutDevExpress"
        Me.btnNovoLayoutDevExpress.Size = New System.Drawing.Size(106, 23)
        Me.btnNovoLayoutDevExpress.TabIndex = 0
        Me.btnNovoLayoutDevExpress.Text = "Novo Layout"
        Me.btnNovoLayoutDevExpress.UseVisualStyleBackColor = True
        '
        'btnVisualizarLayoutDevExpress
        '
        Me.btnVisualizarLayoutDevExpress.Location = New System.Drawing.Point(278, 46)
        Me.btnVisualizarLayoutDevExpress.Name = "btnVisualizarLayoutDevExpress"
        Me.btnVisualizarLayoutDevExpress.Size = New System.Drawing.Size(106, 23)
        Me.btnVisualizarLayoutDevExpress.TabIndex = 2
        Me.btnVisualizarLayoutDevExpress.Text = "Visualizar Layout"
        Me.btnVisualizarLayoutDevExpress.UseVisualStyleBackColor = True
        '
        'btnEditarLayoutDevExpress
        '
        Me.btnEditarLayoutDevExpress.Location = New System.Drawing.Point(166, 46)
        Me.btnEditarLayoutDevExpress.Name = "btnEditarLayoutDevExpress"
        Me.btnEditarLayoutDevExpress.Size = New System.Drawing.Size(106, 23)
        Me.btnEditarLayoutDevExpress.TabIndex = 1
        Me.btnEditarLayoutDevExpress.Text = "Editar Layout"
        Me.btnEditarLayoutDevExpress.UseVisualStyleBackColor = True
        '
        'chkUtilizarDevExpress
        '
        Me.chkUtilizarDevExpress.AutoSize = True
        Me.chkUtilizarDevExpress.Location = New System.Drawing.Point(6, 6)
        Me.chkUtilizarDevExpress.Name = "chkUtilizarDevExpress"
        Me.chkUtilizarDevExpress.Size = New System.Drawing.Size(123, 18)
        Me.chkUtilizarDevExpress.TabIndex = 0
        Me.chkUtilizarDevExpress.Text = "Utilizar DevExpress"
        Me.chkUtilizarDevExpress.UseVisualStyleBackColor = True
        '
        'tabTributacao
        '
        Me.tabTributacao.Controls.Add(Me.GroupConfiguracoes2)
        Me.tabTributacao.Controls.Add(Me.GroupConfiguracoes)
        Me.tabTributacao.Controls.Add(Me.gbxServicosAtividades)
        Me.tabTributacao.Location = New System.Drawing.Point(4, 23)
        Me.tabTributacao.Name = "tabTributacao"
        Me.tabTributacao.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTributacao.Size = New System.Drawing.Size(996, 539)
        Me.tabTributacao.TabIndex = 0
        Me.tabTributacao.Text = "Integração"
        Me.tabTributacao.UseVisualStyleBackColor = True
        '
        'GroupConfiguracoes2
        '
        Me.GroupConfiguracoes2.Controls.Add(Me.ChkValidaCertificadoVencido)
        Me.GroupConfiguracoes2.Controls.Add(Me.chkAssinarXmlConsulta)
        Me.GroupConfiguracoes2.Controls.Add(Me.chkUtilizaCertificadoDataValidade)
        Me.GroupConfiguracoes2.Controls.Add(Me.chkIncentivoCultural)
        Me.GroupConfiguracoes2.Controls.Add(Me.chkAssinarXmlCancelamento)
        Me.GroupConfiguracoes2.Controls.Add(Me.chkPrestadoraEnviaLoteContinuamente)
        Me.GroupConfiguracoes2.Controls.Add(Me.chkUsaCertificado)
        Me.GroupConfiguracoes2.Controls.Add(Me.BtnOlhoMagicoUsuario)
        Me.GroupConfiguracoes2.Controls.Add(Me.txtSenha)
        Me.GroupConfiguracoes2.Controls.Add(Me.lbUsuario)
        Me.GroupConfiguracoes2.Controls.Add(Me.txtUsuarioCnpj)
        Me.GroupConfiguracoes2.Controls.Add(Me.lbSenha)
        Me.GroupConfiguracoes2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupConfiguracoes2.Location = New System.Drawing.Point(693, 204)
        Me.GroupConfiguracoes2.Name = "GroupConfiguracoes2"
        Me.GroupConfiguracoes2.Size = New System.Drawing.Size(297, 329)
        Me.GroupConfiguracoes2.TabIndex = 27
        Me.GroupConfiguracoes2.TabStop = False
        '
        'ChkValidaCertificadoVencido
        '
        Me.ChkValidaCertificadoVencido.AutoSize = True
        Me.ChkValidaCertificadoVencido.Location = New System.Drawing.Point(9, 205)
        Me.ChkValidaCertificadoVencido.Name = "ChkValidaCertificadoVencido"
        Me.ChkValidaCertificadoVencido.Size = New System.Drawing.Size(210, 18)
        Me.ChkValidaCertificadoVencido.TabIndex = 30
        Me.ChkValidaCertificadoVencido.Text = "Validar vencimento certificado digital"
        Me.ChkValidaCertificadoVencido.UseVisualStyleBackColor = True
        '
        'chkAssinarXmlConsulta
        '
        Me.chkAssinarXmlConsulta.AutoSize = True
        Me.chkAssinarXmlConsulta.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkAssinarXmlConsulta.Location = New System.Drawing.Point(9, 133)
        Me.chkAssinarXmlConsulta.Name = "chkAssinarXmlConsulta"
        Me.chkAssinarXmlConsulta.Size = New System.Drawing.Size(106, 18)
        Me.chkAssinarXmlConsulta.TabIndex = 27
        Me.chkAssinarXmlConsulta.Text = "Assinar consulta"
        Me.chkAssinarXmlConsulta.UseVisualStyleBackColor = True
        '
        'chkUtilizaCertificadoDataValidade
        '
        Me.chkUtilizaCertificadoDataValidade.AutoSize = True
        Me.chkUtilizaCertificadoDataValidade.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkUtilizaCertificadoDataValidade.Location = New System.Drawing.Point(9, 181)
        Me.chkUtilizaCertificadoDataValidade.Name = "chkUtilizaCertificadoDataValidade"
        Me.chkUtilizaCertificadoDataValidade.Size = New System.Drawing.Size(205, 18)
        Me.chkUtilizaCertificadoDataValidade.TabIndex = 29
        Me.chkUtilizaCertificadoDataValidade.Text = "Informar validade certificado Digital"
        Me.chkUtilizaCertificadoDataValidade.UseVisualStyleBackColor = True
        '
        'chkIncentivoCultural
        '
        Me.chkIncentivoCultural.AutoSize = True
        Me.chkIncentivoCultural.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkIncentivoCultural.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkIncentivoCultural.Location = New System.Drawing.Point(9, 253)
        Me.chkIncentivoCultural.Name = "chkIncentivoCultural"
        Me.chkIncentivoCultural.Size = New System.Drawing.Size(142, 18)
        Me.chkIncentivoCultural.TabIndex = 8
        Me.chkIncentivoCultural.TabStop = False
        Me.chkIncentivoCultural.Text = "Incentivo cultural/fiscal"
        Me.chkIncentivoCultural.UseVisualStyleBackColor = True
        '
        'chkAssinarXmlCancelamento
        '
        Me.chkAssinarXmlCancelamento.AutoSize = True
        Me.chkAssinarXmlCancelamento.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAssinarXmlCancelamento.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkAssinarXmlCancelamento.Location = New System.Drawing.Point(9, 157)
        Me.chkAssinarXmlCancelamento.Name = "chkAssinarXmlCancelamento"
        Me.chkAssinarXmlCancelamento.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkAssinarXmlCancelamento.Size = New System.Drawing.Size(134, 18)
        Me.chkAssinarXmlCancelamento.TabIndex = 28
        Me.chkAssinarXmlCancelamento.Text = "Assinar cancelamento"
        Me.chkAssinarXmlCancelamento.UseVisualStyleBackColor = True
        '
        'chkPrestadoraEnviaLoteContinuamente
        '
        Me.chkPrestadoraEnviaLoteContinuamente.AutoSize = True
        Me.chkPrestadoraEnviaLoteContinuamente.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkPrestadoraEnviaLoteContinuamente.Location = New System.Drawing.Point(9, 229)
        Me.chkPrestadoraEnviaLoteContinuamente.Name = "chkPrestadoraEnviaLoteContinuamente"
        Me.chkPrestadoraEnviaLoteContinuamente.Size = New System.Drawing.Size(161, 18)
        Me.chkPrestadoraEnviaLoteContinuamente.TabIndex = 7
        Me.chkPrestadoraEnviaLoteContinuamente.Text = "Enviar lotes continuamente"
        Me.chkPrestadoraEnviaLoteContinuamente.UseVisualStyleBackColor = True
        '
        'chkUsaCertificado
        '
        Me.chkUsaCertificado.AutoSize = True
        Me.chkUsaCertificado.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkUsaCertificado.Location = New System.Drawing.Point(9, 109)
        Me.chkUsaCertificado.Name = "chkUsaCertificado"
        Me.chkUsaCertificado.Size = New System.Drawing.Size(189, 18)
        Me.chkUsaCertificado.TabIndex = 17
        Me.chkUsaCertificado.Text = "Utilizar certificado digital(A1/A3)"
        Me.chkUsaCertificado.UseVisualStyleBackColor = True
        '
        'BtnOlhoMagicoUsuario
        '
        Me.BtnOlhoMagicoUsuario.BackColor = System.Drawing.SystemColors.Control
        Me.BtnOlhoMagicoUsuario.Cursor = System.Windows.Forms.Cursors.Default
        Me.BtnOlhoMagicoUsuario.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnOlhoMagicoUsuario.Location = New System.Drawing.Point(253, 79)
        Me.BtnOlhoMagicoUsuario.Name = "BtnOlhoMagicoUsuario"
        Me.BtnOlhoMagicoUsuario.Size = New System.Drawing.Size(38, 24)
        Me.BtnOlhoMagicoUsuario.TabIndex = 0
        Me.BtnOlhoMagicoUsuario.UseVisualStyleBackColor = True
        '
        'txtSenha
        '
        Me.txtSenha.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtSenha.Location = New System.Drawing.Point(9, 79)
        Me.txtSenha.MaxLength = 100
        Me.txtSenha.Name = "txtSenha"
        Me.txtSenha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSenha.Size = New System.Drawing.Size(238, 22)
        Me.txtSenha.TabIndex = 16
        '
        'lbUsuario
        '
        Me.lbUsuario.AutoSize = True
        Me.lbUsuario.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbUsuario.Location = New System.Drawing.Point(6, 18)
        Me.lbUsuario.Name = "lbUsuario"
        Me.lbUsuario.Size = New System.Drawing.Size(48, 14)
        Me.lbUsuario.TabIndex = 23
        Me.lbUsuario.Text = "Usuário:"
        Me.lbUsuario.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtUsuarioCnpj
        '
        Me.txtUsuarioCnpj.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtUsuarioCnpj.Location = New System.Drawing.Point(9, 35)
        Me.txtUsuarioCnpj.MaxLength = 100
        Me.txtUsuarioCnpj.Name = "txtUsuarioCnpj"
        Me.txtUsuarioCnpj.Size = New System.Drawing.Size(282, 22)
        Me.txtUsuarioCnpj.TabIndex = 15
        '
        'lbSenha
        '
        Me.lbSenha.AutoSize = True
        Me.lbSenha.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbSenha.Location = New System.Drawing.Point(6, 62)
        Me.lbSenha.Name = "lbSenha"
        Me.lbSenha.Size = New System.Drawing.Size(40, 14)
        Me.lbSenha.TabIndex = 26
        Me.lbSenha.Text = "Senha:"
        '
        'GroupConfiguracoes
        '
        Me.GroupConfiguracoes.Controls.Add(Me.BtnProcurarPastaPdf)
        Me.GroupConfiguracoes.Controls.Add(Me.TxtPastaPdfs)
        Me.GroupConfiguracoes.Controls.Add(Me.LbPastaPdfs)
        Me.GroupConfiguracoes.Controls.Add(Me.lbPastaXml)
        Me.GroupConfiguracoes.Controls.Add(Me.txtPastaXmls)
        Me.GroupConfiguracoes.Controls.Add(Me.btnProcuraPastaXml)
        Me.GroupConfiguracoes.Controls.Add(Me.gbxEmpresa)
        Me.GroupConfiguracoes.Controls.Add(Me.lbNaturezaOperacao)
        Me.GroupConfiguracoes.Controls.Add(Me.btnLocalizaPrestadora)
        Me.GroupConfiguracoes.Controls.Add(Me.BtnEditarCodServico)
        Me.GroupConfiguracoes.Controls.Add(Me.cbxNaturezaOperacao)
        Me.GroupConfiguracoes.Controls.Add(Me.btnAtualizarURLWebService)
        Me.GroupConfiguracoes.Controls.Add(Me.cbxPrestadora)
        Me.GroupConfiguracoes.Controls.Add(Me.btnSincronizaTipoIssService)
        Me.GroupConfiguracoes.Controls.Add(Me.Label3)
        Me.GroupConfiguracoes.Controls.Add(Me.cbxCampoIdentificadorSimplesNacional)
        Me.GroupConfiguracoes.Controls.Add(Me.BtnCadastroCodServico)
        Me.GroupConfiguracoes.Controls.Add(Me.txtUrlAutenticidade)
        Me.GroupConfiguracoes.Controls.Add(Me.Label5)
        Me.GroupConfiguracoes.Controls.Add(Me.txtUrlWebService)
        Me.GroupConfiguracoes.Controls.Add(Me.lbRegimeTributarioEspecial)
        Me.GroupConfiguracoes.Controls.Add(Me.lbSerieRps)
        Me.GroupConfiguracoes.Controls.Add(Me.cbxTipoRPS)
        Me.GroupConfiguracoes.Controls.Add(Me.lbUltimoLote)
        Me.GroupConfiguracoes.Controls.Add(Me.lbUrlAutenticidade)
        Me.GroupConfiguracoes.Controls.Add(Me.lbCodServico)
        Me.GroupConfiguracoes.Controls.Add(Me.lbUrlWebService)
        Me.GroupConfiguracoes.Controls.Add(Me.cbxCodItemListaServico)
        Me.GroupConfiguracoes.Controls.Add(Me.chkProducao)
        Me.GroupConfiguracoes.Controls.Add(Me.LblQuantRps)
        Me.GroupConfiguracoes.Controls.Add(Me.cbxRegimeTributacao)
        Me.GroupConfiguracoes.Controls.Add(Me.lbTipoRps)
        Me.GroupConfiguracoes.Controls.Add(Me.lbVersaoLayout)
        Me.GroupConfiguracoes.Controls.Add(Me.txtSerieRPS)
        Me.GroupConfiguracoes.Controls.Add(Me.cbxVersaoLayout)
        Me.GroupConfiguracoes.Controls.Add(Me.txtNumeroLote)
        Me.GroupConfiguracoes.Controls.Add(Me.txtQuantRps)
        Me.GroupConfiguracoes.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupConfiguracoes.Location = New System.Drawing.Point(6, 6)
        Me.GroupConfiguracoes.Name = "GroupConfiguracoes"
        Me.GroupConfiguracoes.Size = New System.Drawing.Size(681, 527)
        Me.GroupConfiguracoes.TabIndex = 20
        Me.GroupConfiguracoes.TabStop = False
        '
        'BtnProcurarPastaPdf
        '
        Me.BtnProcurarPastaPdf.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnProcurarPastaPdf.Enabled = False
        Me.BtnProcurarPastaPdf.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnProcurarPastaPdf.Image = My.Resources.Resources.Icon_Search
        Me.BtnProcurarPastaPdf.Location = New System.Drawing.Point(647, 498)
        Me.BtnProcurarPastaPdf.Name = "BtnProcurarPastaPdf"
        Me.BtnProcurarPastaPdf.Size = New System.Drawing.Size(28, 24)
        Me.BtnProcurarPastaPdf.TabIndex = 256
        Me.BtnProcurarPastaPdf.UseVisualStyleBackColor = True
        '
        'TxtPastaPdfs
        '
        Me.TxtPastaPdfs.Location = New System.Drawing.Point(6, 499)
        Me.TxtPastaPdfs.MaxLength = 255
        Me.TxtPastaPdfs.Name = "TxtPastaPdfs"
        Me.TxtPastaPdfs.Size = New System.Drawing.Size(635, 22)
        Me.TxtPastaPdfs.TabIndex = 255
        '
        'LbPastaPdfs
        '
        Me.LbPastaPdfs.AutoSize = True
        Me.LbPastaPdfs.Enabled = False
        Me.LbPastaPdfs.Location = New System.Drawing.Point(6, 482)
        Me.LbPastaPdfs.Name = "LbPastaPdfs"
        Me.LbPastaPdfs.Size = New System.Drawing.Size(65, 14)
        Me.LbPastaPdfs.TabIndex = 254
        Me.LbPastaPdfs.Text = "Pasta PDFs:"
        '
        'lbPastaXml
        '
        Me.lbPastaXml.AutoSize = True
        Me.lbPastaXml.Enabled = False
        Me.lbPastaXml.Location = New System.Drawing.Point(6, 441)
        Me.lbPastaXml.Name = "lbPastaXml"
        Me.lbPastaXml.Size = New System.Drawing.Size(67, 14)
        Me.lbPastaXml.TabIndex = 253
        Me.lbPastaXml.Text = "Pasta XMLs:"
        '
        'txtPastaXmls
        '
        Me.txtPastaXmls.Location = New System.Drawing.Point(6, 457)
        Me.txtPastaXmls.MaxLength = 255
        Me.txtPastaXmls.Name = "txtPastaXmls"
        Me.txtPastaXmls.Size = New System.Drawing.Size(635, 22)
        Me.txtPastaXmls.TabIndex = 251
        Me.txtPastaXmls.TabStop = False
        '
        'btnProcuraPastaXml
        '
        Me.btnProcuraPastaXml.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnProcuraPastaXml.Enabled = False
        Me.btnProcuraPastaXml.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProcuraPastaXml.Image = My.Resources.Resources.Icon_Search
        Me.btnProcuraPastaXml.Location = New System.Drawing.Point(647, 456)
        Me.btnProcuraPastaXml.Name = "btnProcuraPastaXml"
        Me.btnProcuraPastaXml.Size = New System.Drawing.Size(28, 25)
        Me.btnProcuraPastaXml.TabIndex = 250
        Me.btnProcuraPastaXml.UseVisualStyleBackColor = True
        '
        'gbxEmpresa
        '
        Me.gbxEmpresa.Controls.Add(Me.txtDadosEmpresa)
        Me.gbxEmpresa.Controls.Add(Me.PictureBoxLogoEmpresa)
        Me.gbxEmpresa.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.gbxEmpresa.Location = New System.Drawing.Point(6, 6)
        Me.gbxEmpresa.Name = "gbxEmpresa"
        Me.gbxEmpresa.Size = New System.Drawing.Size(170, 259)
        Me.gbxEmpresa.TabIndex = 33
        Me.gbxEmpresa.TabStop = False
        '
        'txtDadosEmpresa
        '
        Me.txtDadosEmpresa.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.txtDadosEmpresa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDadosEmpresa.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDadosEmpresa.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtDadosEmpresa.HideSelection = False
        Me.txtDadosEmpresa.Location = New System.Drawing.Point(7, 175)
        Me.txtDadosEmpresa.MaxLength = 10
        Me.txtDadosEmpresa.Multiline = True
        Me.txtDadosEmpresa.Name = "txtDadosEmpresa"
        Me.txtDadosEmpresa.ReadOnly = True
        Me.txtDadosEmpresa.Size = New System.Drawing.Size(156, 78)
        Me.txtDadosEmpresa.TabIndex = 34
        Me.txtDadosEmpresa.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PictureBoxLogoEmpresa
        '
        Me.PictureBoxLogoEmpresa.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBoxLogoEmpresa.Location = New System.Drawing.Point(7, 13)
        Me.PictureBoxLogoEmpresa.Name = "PictureBoxLogoEmpresa"
        Me.PictureBoxLogoEmpresa.Size = New System.Drawing.Size(156, 156)
        Me.PictureBoxLogoEmpresa.TabIndex = 32
        Me.PictureBoxLogoEmpresa.TabStop = False
        '
        'lbNaturezaOperacao
        '
        Me.lbNaturezaOperacao.AutoSize = True
        Me.lbNaturezaOperacao.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbNaturezaOperacao.Location = New System.Drawing.Point(182, 58)
        Me.lbNaturezaOperacao.Name = "lbNaturezaOperacao"
        Me.lbNaturezaOperacao.Size = New System.Drawing.Size(135, 14)
        Me.lbNaturezaOperacao.TabIndex = 0
        Me.lbNaturezaOperacao.Text = "Natureza da Op. (Padrão):"
        Me.lbNaturezaOperacao.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbxNaturezaOperacao
        '
        Me.cbxNaturezaOperacao.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbxNaturezaOperacao.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbxNaturezaOperacao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxNaturezaOperacao.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxNaturezaOperacao.DropDownWidth = 600
        Me.cbxNaturezaOperacao.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cbxNaturezaOperacao.FormattingEnabled = True
        Me.cbxNaturezaOperacao.IntegralHeight = False
        Me.cbxNaturezaOperacao.ItemHeight = 14
        Me.cbxNaturezaOperacao.Location = New System.Drawing.Point(182, 75)
        Me.cbxNaturezaOperacao.MaxDropDownItems = 10
        Me.cbxNaturezaOperacao.Name = "cbxNaturezaOperacao"
        Me.cbxNaturezaOperacao.Size = New System.Drawing.Size(459, 22)
        Me.cbxNaturezaOperacao.TabIndex = 0
        Me.cbxNaturezaOperacao.Tag = "2"
        '
        'btnAtualizarURLWebService
        '
        Me.btnAtualizarURLWebService.AutoSize = True
        Me.btnAtualizarURLWebService.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnAtualizarURLWebService.Image = My.Resources.Resources.Icon_Sync
        Me.btnAtualizarURLWebService.Location = New System.Drawing.Point(546, 365)
        Me.btnAtualizarURLWebService.Name = "btnAtualizarURLWebService"
        Me.btnAtualizarURLWebService.Size = New System.Drawing.Size(129, 27)
        Me.btnAtualizarURLWebService.TabIndex = 14
        Me.btnAtualizarURLWebService.TabStop = False
        Me.btnAtualizarURLWebService.Text = "Atualizar URL's"
        Me.btnAtualizarURLWebService.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAtualizarURLWebService.UseVisualStyleBackColor = True
        '
        'cbxPrestadora
        '
        Me.cbxPrestadora.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbxPrestadora.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbxPrestadora.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxPrestadora.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPrestadora.Enabled = False
        Me.cbxPrestadora.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cbxPrestadora.ForeColor = System.Drawing.Color.Black
        Me.cbxPrestadora.FormattingEnabled = True
        Me.cbxPrestadora.IntegralHeight = False
        Me.cbxPrestadora.ItemHeight = 14
        Me.cbxPrestadora.Location = New System.Drawing.Point(182, 33)
        Me.cbxPrestadora.MaxDropDownItems = 15
        Me.cbxPrestadora.Name = "cbxPrestadora"
        Me.cbxPrestadora.Size = New System.Drawing.Size(459, 22)
        Me.cbxPrestadora.TabIndex = 4
        Me.cbxPrestadora.Tag = ""
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(182, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 14)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Prestadora:"
        '
        'cbxCampoIdentificadorSimplesNacional
        '
        Me.cbxCampoIdentificadorSimplesNacional.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCampoIdentificadorSimplesNacional.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cbxCampoIdentificadorSimplesNacional.FormattingEnabled = True
        Me.cbxCampoIdentificadorSimplesNacional.Location = New System.Drawing.Point(353, 243)
        Me.cbxCampoIdentificadorSimplesNacional.Name = "cbxCampoIdentificadorSimplesNacional"
        Me.cbxCampoIdentificadorSimplesNacional.Size = New System.Drawing.Size(151, 22)
        Me.cbxCampoIdentificadorSimplesNacional.TabIndex = 9
        '
        'txtUrlAutenticidade
        '
        Me.txtUrlAutenticidade.Enabled = False
        Me.txtUrlAutenticidade.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtUrlAutenticidade.ForeColor = System.Drawing.Color.Blue
        Me.txtUrlAutenticidade.Location = New System.Drawing.Point(6, 337)
        Me.txtUrlAutenticidade.Name = "txtUrlAutenticidade"
        Me.txtUrlAutenticidade.Size = New System.Drawing.Size(669, 22)
        Me.txtUrlAutenticidade.TabIndex = 13
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(353, 226)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(151, 14)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Campo Identificador Simples:"
        '
        'txtUrlWebService
        '
        Me.txtUrlWebService.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtUrlWebService.ForeColor = System.Drawing.Color.Red
        Me.txtUrlWebService.Location = New System.Drawing.Point(6, 285)
        Me.txtUrlWebService.Name = "txtUrlWebService"
        Me.txtUrlWebService.Size = New System.Drawing.Size(669, 22)
        Me.txtUrlWebService.TabIndex = 11
        '
        'lbRegimeTributarioEspecial
        '
        Me.lbRegimeTributarioEspecial.AutoSize = True
        Me.lbRegimeTributarioEspecial.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbRegimeTributarioEspecial.Location = New System.Drawing.Point(182, 100)
        Me.lbRegimeTributarioEspecial.Name = "lbRegimeTributarioEspecial"
        Me.lbRegimeTributarioEspecial.Size = New System.Drawing.Size(145, 14)
        Me.lbRegimeTributarioEspecial.TabIndex = 2
        Me.lbRegimeTributarioEspecial.Text = "Regime Tributação Especial:"
        Me.lbRegimeTributarioEspecial.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbSerieRps
        '
        Me.lbSerieRps.AutoSize = True
        Me.lbSerieRps.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbSerieRps.Location = New System.Drawing.Point(521, 185)
        Me.lbSerieRps.Name = "lbSerieRps"
        Me.lbSerieRps.Size = New System.Drawing.Size(116, 14)
        Me.lbSerieRps.TabIndex = 8
        Me.lbSerieRps.Text = "Série do Rps (Padrão):"
        Me.lbSerieRps.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbxTipoRPS
        '
        Me.cbxTipoRPS.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbxTipoRPS.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbxTipoRPS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxTipoRPS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipoRPS.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cbxTipoRPS.FormattingEnabled = True
        Me.cbxTipoRPS.IntegralHeight = False
        Me.cbxTipoRPS.ItemHeight = 14
        Me.cbxTipoRPS.Location = New System.Drawing.Point(182, 243)
        Me.cbxTipoRPS.MaxDropDownItems = 10
        Me.cbxTipoRPS.Name = "cbxTipoRPS"
        Me.cbxTipoRPS.Size = New System.Drawing.Size(151, 22)
        Me.cbxTipoRPS.TabIndex = 2
        Me.cbxTipoRPS.Tag = "2"
        '
        'lbUltimoLote
        '
        Me.lbUltimoLote.AutoSize = True
        Me.lbUltimoLote.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbUltimoLote.ForeColor = System.Drawing.Color.Black
        Me.lbUltimoLote.Location = New System.Drawing.Point(350, 184)
        Me.lbUltimoLote.Name = "lbUltimoLote"
        Me.lbUltimoLote.Size = New System.Drawing.Size(68, 14)
        Me.lbUltimoLote.TabIndex = 10
        Me.lbUltimoLote.Text = "Último Lote:"
        '
        'lbUrlAutenticidade
        '
        Me.lbUrlAutenticidade.AutoSize = True
        Me.lbUrlAutenticidade.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbUrlAutenticidade.Enabled = False
        Me.lbUrlAutenticidade.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbUrlAutenticidade.Location = New System.Drawing.Point(6, 320)
        Me.lbUrlAutenticidade.Name = "lbUrlAutenticidade"
        Me.lbUrlAutenticidade.Size = New System.Drawing.Size(149, 14)
        Me.lbUrlAutenticidade.TabIndex = 21
        Me.lbUrlAutenticidade.Text = "URL Autenticidade da NFS-e:"
        '
        'lbCodServico
        '
        Me.lbCodServico.AutoSize = True
        Me.lbCodServico.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbCodServico.Location = New System.Drawing.Point(182, 142)
        Me.lbCodServico.Name = "lbCodServico"
        Me.lbCodServico.Size = New System.Drawing.Size(127, 14)
        Me.lbCodServico.TabIndex = 6
        Me.lbCodServico.Text = "Código Serviço (Padrão):"
        Me.lbCodServico.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbUrlWebService
        '
        Me.lbUrlWebService.AutoSize = True
        Me.lbUrlWebService.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbUrlWebService.Location = New System.Drawing.Point(6, 268)
        Me.lbUrlWebService.Name = "lbUrlWebService"
        Me.lbUrlWebService.Size = New System.Drawing.Size(92, 14)
        Me.lbUrlWebService.TabIndex = 19
        Me.lbUrlWebService.Text = "URL WebService:"
        '
        'cbxCodItemListaServico
        '
        Me.cbxCodItemListaServico.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbxCodItemListaServico.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbxCodItemListaServico.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxCodItemListaServico.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCodItemListaServico.DropDownWidth = 350
        Me.cbxCodItemListaServico.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cbxCodItemListaServico.FormattingEnabled = True
        Me.cbxCodItemListaServico.IntegralHeight = False
        Me.cbxCodItemListaServico.ItemHeight = 14
        Me.cbxCodItemListaServico.Location = New System.Drawing.Point(182, 159)
        Me.cbxCodItemListaServico.MaxDropDownItems = 10
        Me.cbxCodItemListaServico.Name = "cbxCodItemListaServico"
        Me.cbxCodItemListaServico.Size = New System.Drawing.Size(425, 22)
        Me.cbxCodItemListaServico.TabIndex = 3
        Me.cbxCodItemListaServico.Tag = "2"
        '
        'chkProducao
        '
        Me.chkProducao.AutoSize = True
        Me.chkProducao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkProducao.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkProducao.Location = New System.Drawing.Point(553, 313)
        Me.chkProducao.Name = "chkProducao"
        Me.chkProducao.Size = New System.Drawing.Size(122, 18)
        Me.chkProducao.TabIndex = 12
        Me.chkProducao.TabStop = False
        Me.chkProducao.Text = "Ambiente Produção"
        Me.chkProducao.UseVisualStyleBackColor = True
        '
        'LblQuantRps
        '
        Me.LblQuantRps.AutoSize = True
        Me.LblQuantRps.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblQuantRps.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblQuantRps.Location = New System.Drawing.Point(179, 184)
        Me.LblQuantRps.Name = "LblQuantRps"
        Me.LblQuantRps.Size = New System.Drawing.Size(95, 14)
        Me.LblQuantRps.TabIndex = 12
        Me.LblQuantRps.Text = "Qtd. Rps por Lote:"
        Me.LblQuantRps.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbxRegimeTributacao
        '
        Me.cbxRegimeTributacao.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbxRegimeTributacao.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbxRegimeTributacao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxRegimeTributacao.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxRegimeTributacao.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cbxRegimeTributacao.FormattingEnabled = True
        Me.cbxRegimeTributacao.IntegralHeight = False
        Me.cbxRegimeTributacao.ItemHeight = 14
        Me.cbxRegimeTributacao.Location = New System.Drawing.Point(182, 117)
        Me.cbxRegimeTributacao.MaxDropDownItems = 10
        Me.cbxRegimeTributacao.Name = "cbxRegimeTributacao"
        Me.cbxRegimeTributacao.Size = New System.Drawing.Size(493, 22)
        Me.cbxRegimeTributacao.TabIndex = 1
        Me.cbxRegimeTributacao.Tag = "2"
        '
        'lbTipoRps
        '
        Me.lbTipoRps.AutoSize = True
        Me.lbTipoRps.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbTipoRps.Location = New System.Drawing.Point(182, 226)
        Me.lbTipoRps.Name = "lbTipoRps"
        Me.lbTipoRps.Size = New System.Drawing.Size(67, 14)
        Me.lbTipoRps.TabIndex = 4
        Me.lbTipoRps.Text = "Tipo de Rps:"
        Me.lbTipoRps.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbVersaoLayout
        '
        Me.lbVersaoLayout.AutoSize = True
        Me.lbVersaoLayout.Enabled = False
        Me.lbVersaoLayout.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbVersaoLayout.Location = New System.Drawing.Point(521, 226)
        Me.lbVersaoLayout.Name = "lbVersaoLayout"
        Me.lbVersaoLayout.Size = New System.Drawing.Size(94, 14)
        Me.lbVersaoLayout.TabIndex = 17
        Me.lbVersaoLayout.Text = "Versão do Layout:"
        Me.lbVersaoLayout.Visible = False
        '
        'txtSerieRPS
        '
        Me.txtSerieRPS.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSerieRPS.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtSerieRPS.Location = New System.Drawing.Point(524, 201)
        Me.txtSerieRPS.MaxLength = 10
        Me.txtSerieRPS.Name = "txtSerieRPS"
        Me.txtSerieRPS.Size = New System.Drawing.Size(151, 22)
        Me.txtSerieRPS.TabIndex = 4
        '
        'cbxVersaoLayout
        '
        Me.cbxVersaoLayout.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxVersaoLayout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxVersaoLayout.Enabled = False
        Me.cbxVersaoLayout.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cbxVersaoLayout.FormattingEnabled = True
        Me.cbxVersaoLayout.Items.AddRange(New Object() {"3", "4", "5"})
        Me.cbxVersaoLayout.Location = New System.Drawing.Point(524, 242)
        Me.cbxVersaoLayout.Name = "cbxVersaoLayout"
        Me.cbxVersaoLayout.Size = New System.Drawing.Size(151, 22)
        Me.cbxVersaoLayout.TabIndex = 10
        Me.cbxVersaoLayout.Visible = False
        '
        'txtQuantRps
        '
        Me.txtQuantRps.AcceptsTab = True
        Me.txtQuantRps.BackColor = System.Drawing.SystemColors.Window
        Me.txtQuantRps.Cursor = System.Windows.Forms.Cursors.Hand
        Me.txtQuantRps.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtQuantRps.Location = New System.Drawing.Point(182, 201)
        Me.txtQuantRps.MaxLength = 4
        Me.txtQuantRps.Name = "txtQuantRps"
        Me.txtQuantRps.QuantidadeDeNúmeros = 15
        Me.txtQuantRps.Size = New System.Drawing.Size(151, 22)
        Me.txtQuantRps.TabIndex = 13
        Me.txtQuantRps.UtilizarMáscara = False
        '
        'gbxServicosAtividades
        '
        Me.gbxServicosAtividades.Controls.Add(Me.btnEditarCodigoTributacao)
        Me.gbxServicosAtividades.Controls.Add(Me.GridCodigosTributacao)
        Me.gbxServicosAtividades.Controls.Add(Me.btnExcluirCodigoTributacao)
        Me.gbxServicosAtividades.Controls.Add(Me.btnNovoCodigoTributacao)
        Me.gbxServicosAtividades.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.gbxServicosAtividades.Location = New System.Drawing.Point(693, 6)
        Me.gbxServicosAtividades.Name = "gbxServicosAtividades"
        Me.gbxServicosAtividades.Size = New System.Drawing.Size(297, 192)
        Me.gbxServicosAtividades.TabIndex = 19
        Me.gbxServicosAtividades.TabStop = False
        Me.gbxServicosAtividades.Text = "Códigos de Tributação dos Serviços"
        '
        'btnEditarCodigoTributacao
        '
        Me.btnEditarCodigoTributacao.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnEditarCodigoTributacao.Image = My.Resources.Resources.Icon_Edit
        Me.btnEditarCodigoTributacao.Location = New System.Drawing.Point(217, 156)
        Me.btnEditarCodigoTributacao.Name = "btnEditarCodigoTributacao"
        Me.btnEditarCodigoTributacao.Size = New System.Drawing.Size(34, 27)
        Me.btnEditarCodigoTributacao.TabIndex = 2
        Me.btnEditarCodigoTributacao.UseVisualStyleBackColor = True
        '
        'GridCodigosTributacao
        '
        Me.GridCodigosTributacao.AllowUserToAddRows = False
        Me.GridCodigosTributacao.AllowUserToDeleteRows = False
        Me.GridCodigosTributacao.AllowUserToResizeRows = False
        Me.GridCodigosTributacao.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.GridCodigosTributacao.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.GridCodigosTributacao.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.GridCodigosTributacao.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.GridCodigosTributacao.ColumnHeadersHeight = 20
        Me.GridCodigosTributacao.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.GridCodigosTributacao.Enabled = False
        Me.GridCodigosTributacao.GridColor = System.Drawing.SystemColors.ActiveBorder
        Me.GridCodigosTributacao.Location = New System.Drawing.Point(6, 16)
        Me.GridCodigosTributacao.MultiSelect = False
        Me.GridCodigosTributacao.Name = "GridCodigosTributacao"
        Me.GridCodigosTributacao.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.GridCodigosTributacao.RowHeadersVisible = False
        Me.GridCodigosTributacao.RowHeadersWidth = 10
        Me.GridCodigosTributacao.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridCodigosTributacao.ShowCellErrors = False
        Me.GridCodigosTributacao.ShowCellToolTips = False
        Me.GridCodigosTributacao.ShowEditingIcon = False
        Me.GridCodigosTributacao.ShowRowErrors = False
        Me.GridCodigosTributacao.Size = New System.Drawing.Size(285, 134)
        Me.GridCodigosTributacao.TabIndex = 4
        Me.GridCodigosTributacao.VirtualMode = True
        '
        'btnExcluirCodigoTributacao
        '
        Me.btnExcluirCodigoTributacao.Image = My.Resources.Resources.Icon_Cancel
        Me.btnExcluirCodigoTributacao.Location = New System.Drawing.Point(257, 156)
        Me.btnExcluirCodigoTributacao.Name = "btnExcluirCodigoTributacao"
        Me.btnExcluirCodigoTributacao.Size = New System.Drawing.Size(34, 27)
        Me.btnExcluirCodigoTributacao.TabIndex = 3
        Me.btnExcluirCodigoTributacao.UseVisualStyleBackColor = True
        '
        'btnNovoCodigoTributacao
        '
        Me.btnNovoCodigoTributacao.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnNovoCodigoTributacao.Image = My.Resources.Resources.Icon_Add
        Me.btnNovoCodigoTributacao.Location = New System.Drawing.Point(177, 156)
        Me.btnNovoCodigoTributacao.Name = "btnNovoCodigoTributacao"
        Me.btnNovoCodigoTributacao.Size = New System.Drawing.Size(34, 27)
        Me.btnNovoCodigoTributacao.TabIndex = 1
        Me.btnNovoCodigoTributacao.UseVisualStyleBackColor = True
        '
        'lbChave
        '
        Me.lbChave.AutoSize = True
        Me.lbChave.Enabled = False
        Me.lbChave.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbChave.Location = New System.Drawing.Point(694, 9)
        Me.lbChave.Name = "lbChave"
        Me.lbChave.Size = New System.Drawing.Size(83, 14)
        Me.lbChave.TabIndex = 5
        Me.lbChave.Text = "Chave Sistema:"
        '
        'txtChave
        '
        Me.txtChave.BackColor = System.Drawing.Color.White
        Me.txtChave.Enabled = False
        Me.txtChave.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtChave.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtChave.Location = New System.Drawing.Point(697, 26)
        Me.txtChave.MaxLength = 20
        Me.txtChave.Name = "txtChave"
        Me.txtChave.Size = New System.Drawing.Size(304, 22)
        Me.txtChave.TabIndex = 6
        Me.txtChave.TabStop = False
        '
        'tabControl
        '
        Me.tabControl.Controls.Add(Me.tabTributacao)
        Me.tabControl.Controls.Add(Me.TabGerais)
        Me.tabControl.Controls.Add(Me.TabConfiguracoesEmail)
        Me.tabControl.Controls.Add(Me.tabRelatorioNfse)
        Me.tabControl.Controls.Add(Me.TabEspecificoPrestadora)
        Me.tabControl.Cursor = System.Windows.Forms.Cursors.Hand
        Me.tabControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabControl.Enabled = False
        Me.tabControl.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tabControl.Location = New System.Drawing.Point(2, 88)
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.tabControl.Size = New System.Drawing.Size(1004, 566)
        Me.tabControl.TabIndex = 0
        '
        'TabGerais
        '
        Me.TabGerais.Controls.Add(Me.GroupBox3)
        Me.TabGerais.Controls.Add(Me.gbxReciboLocacao)
        Me.TabGerais.Controls.Add(Me.Diversos)
        Me.TabGerais.Controls.Add(Me.GroupBox2)
        Me.TabGerais.Controls.Add(Me.GroupBox8)
        Me.TabGerais.Controls.Add(Me.GroupBox7)
        Me.TabGerais.Location = New System.Drawing.Point(4, 23)
        Me.TabGerais.Name = "TabGerais"
        Me.TabGerais.Padding = New System.Windows.Forms.Padding(3)
        Me.TabGerais.Size = New System.Drawing.Size(996, 539)
        Me.TabGerais.TabIndex = 9
        Me.TabGerais.Text = "Gerais"
        Me.TabGerais.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ChkExibirNfseComDuplicataLiquidada)
        Me.GroupBox3.Controls.Add(Me.ChkListOperacoes)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 404)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(373, 129)
        Me.GroupBox3.TabIndex = 265
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Filtragem de notas"
        '
        'ChkExibirNfseComDuplicataLiquidada
        '
        Me.ChkExibirNfseComDuplicataLiquidada.AutoSize = True
        Me.ChkExibirNfseComDuplicataLiquidada.Location = New System.Drawing.Point(6, 21)
        Me.ChkExibirNfseComDuplicataLiquidada.Name = "ChkExibirNfseComDuplicataLiquidada"
        Me.ChkExibirNfseComDuplicataLiquidada.Size = New System.Drawing.Size(260, 18)
        Me.ChkExibirNfseComDuplicataLiquidada.TabIndex = 271
        Me.ChkExibirNfseComDuplicataLiquidada.Text = "Exibir somente notas com duplicatas liquidadas"
        Me.ChkExibirNfseComDuplicataLiquidada.UseVisualStyleBackColor = True
        '
        'ChkListOperacoes
        '
        Me.ChkListOperacoes.CheckOnClick = True
        Me.ChkListOperacoes.FormattingEnabled = True
        Me.ChkListOperacoes.Location = New System.Drawing.Point(6, 45)
        Me.ChkListOperacoes.Name = "ChkListOperacoes"
        Me.ChkListOperacoes.Size = New System.Drawing.Size(361, 72)
        Me.ChkListOperacoes.TabIndex = 272
        '
        'gbxReciboLocacao
        '
        Me.gbxReciboLocacao.Controls.Add(Me.ChkAlterarNomenclaturaParaNotaCobranca)
        Me.gbxReciboLocacao.Controls.Add(Me.TxtDescricaoReciboLocacao)
        Me.gbxReciboLocacao.Controls.Add(Me.Label8)
        Me.gbxReciboLocacao.Controls.Add(Me.cbxLayoutEnvio)
        Me.gbxReciboLocacao.Controls.Add(Me.lblLayoutEnvio)
        Me.gbxReciboLocacao.Controls.Add(Me.chkImprimirNumeroRpsRecibo)
        Me.gbxReciboLocacao.Controls.Add(Me.chkUsaNumeroReciboService)
        Me.gbxReciboLocacao.Location = New System.Drawing.Point(385, 236)
        Me.gbxReciboLocacao.Name = "gbxReciboLocacao"
        Me.gbxReciboLocacao.Size = New System.Drawing.Size(362, 162)
        Me.gbxReciboLocacao.TabIndex = 269
        Me.gbxReciboLocacao.TabStop = False
        Me.gbxReciboLocacao.Text = "Recibo de Locação"
        '
        'ChkAlterarNomenclaturaParaNotaCobranca
        '
        Me.ChkAlterarNomenclaturaParaNotaCobranca.AutoSize = True
        Me.ChkAlterarNomenclaturaParaNotaCobranca.Location = New System.Drawing.Point(6, 21)
        Me.ChkAlterarNomenclaturaParaNotaCobranca.Name = "ChkAlterarNomenclaturaParaNotaCobranca"
        Me.ChkAlterarNomenclaturaParaNotaCobranca.Size = New System.Drawing.Size(233, 18)
        Me.ChkAlterarNomenclaturaParaNotaCobranca.TabIndex = 5
        Me.ChkAlterarNomenclaturaParaNotaCobranca.Text = "Utilizar nomenclatura ""NOTA COBRANÇA"""
        Me.ChkAlterarNomenclaturaParaNotaCobranca.UseVisualStyleBackColor = True
        '
        'TxtDescricaoReciboLocacao
        '
        Me.TxtDescricaoReciboLocacao.Location = New System.Drawing.Point(103, 121)
        Me.TxtDescricaoReciboLocacao.MaxLength = 30
        Me.TxtDescricaoReciboLocacao.Name = "TxtDescricaoReciboLocacao"
        Me.TxtDescricaoReciboLocacao.Size = New System.Drawing.Size(253, 22)
        Me.TxtDescricaoReciboLocacao.TabIndex = 4
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 124)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(91, 14)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Descrição recibo:"
        '
        'cbxLayoutEnvio
        '
        Me.cbxLayoutEnvio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLayoutEnvio.FormattingEnabled = True
        Me.cbxLayoutEnvio.Location = New System.Drawing.Point(100, 93)
        Me.cbxLayoutEnvio.Name = "cbxLayoutEnvio"
        Me.cbxLayoutEnvio.Size = New System.Drawing.Size(256, 22)
        Me.cbxLayoutEnvio.TabIndex = 2
        '
        'lblLayoutEnvio
        '
        Me.lblLayoutEnvio.AutoSize = True
        Me.lblLayoutEnvio.Location = New System.Drawing.Point(6, 96)
        Me.lblLayoutEnvio.Name = "lblLayoutEnvio"
        Me.lblLayoutEnvio.Size = New System.Drawing.Size(88, 14)
        Me.lblLayoutEnvio.TabIndex = 2
        Me.lblLayoutEnvio.Text = "Layout de envio:"
        '
        'chkImprimirNumeroRpsRecibo
        '
        Me.chkImprimirNumeroRpsRecibo.AutoSize = True
        Me.chkImprimirNumeroRpsRecibo.Location = New System.Drawing.Point(6, 69)
        Me.chkImprimirNumeroRpsRecibo.Name = "chkImprimirNumeroRpsRecibo"
        Me.chkImprimirNumeroRpsRecibo.Size = New System.Drawing.Size(197, 18)
        Me.chkImprimirNumeroRpsRecibo.TabIndex = 1
        Me.chkImprimirNumeroRpsRecibo.Text = "Imprmir Número do RPS no Recibo"
        Me.chkImprimirNumeroRpsRecibo.UseVisualStyleBackColor = True
        '
        'chkUsaNumeroReciboService
        '
        Me.chkUsaNumeroReciboService.AutoSize = True
        Me.chkUsaNumeroReciboService.Location = New System.Drawing.Point(6, 45)
        Me.chkUsaNumeroReciboService.Name = "chkUsaNumeroReciboService"
        Me.chkUsaNumeroReciboService.Size = New System.Drawing.Size(190, 18)
        Me.chkUsaNumeroReciboService.TabIndex = 0
        Me.chkUsaNumeroReciboService.Text = "Utilizar número de recibo Service"
        Me.chkUsaNumeroReciboService.UseVisualStyleBackColor = True
        '
        'Diversos
        '
        Me.Diversos.Controls.Add(Me.CbxFormaEnvioRelatorioGR)
        Me.Diversos.Controls.Add(Me.txtQtdeConsultas)
        Me.Diversos.Controls.Add(Me.lbQtdeConsultas)
        Me.Diversos.Controls.Add(Me.chkZerarBaseIss)
        Me.Diversos.Controls.Add(Me.Label17)
        Me.Diversos.Controls.Add(Me.NumericListaRpsGeradosMaisDeXDias)
        Me.Diversos.Controls.Add(Me.LblFormaEnvioTagEmail)
        Me.Diversos.Controls.Add(Me.chkUtilizaLayoutEspelhoPadraoDevExpress)
        Me.Diversos.Controls.Add(Me.CbxFormaEnvioTagEmail)
        Me.Diversos.Controls.Add(Me.Label16)
        Me.Diversos.Controls.Add(Me.LblFormaEnvioNumeroEndereco)
        Me.Diversos.Controls.Add(Me.ChkUtilizarDataEmissaoRpsAtual)
        Me.Diversos.Controls.Add(Me.CbxFormaEnvioNumeroEndereco)
        Me.Diversos.Controls.Add(Me.ChkVisualizarNfseUrlAutenticidade)
        Me.Diversos.Controls.Add(Me.LblNomenclaturaDosArquivos)
        Me.Diversos.Controls.Add(Me.NumericIntervaloDataInicialFinal)
        Me.Diversos.Controls.Add(Me.CbxNomenclaturaDosArquivos)
        Me.Diversos.Controls.Add(Me.LblIntervaloDataInicialFinal)
        Me.Diversos.Controls.Add(Me.ChkValidarArquivoXmlAntesTransmissao)
        Me.Diversos.Controls.Add(Me.chkConciliaLote)
        Me.Diversos.Controls.Add(Me.chkExibirNfseNavegador)
        Me.Diversos.Controls.Add(Me.chkUtilizaQuantidadeServicosAdicionaisCliente)
        Me.Diversos.Location = New System.Drawing.Point(6, 0)
        Me.Diversos.Name = "Diversos"
        Me.Diversos.Size = New System.Drawing.Size(373, 398)
        Me.Diversos.TabIndex = 268
        Me.Diversos.TabStop = False
        '
        'CbxFormaEnvioRelatorioGR
        '
        Me.CbxFormaEnvioRelatorioGR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxFormaEnvioRelatorioGR.FormattingEnabled = True
        Me.CbxFormaEnvioRelatorioGR.Location = New System.Drawing.Point(226, 282)
        Me.CbxFormaEnvioRelatorioGR.Name = "CbxFormaEnvioRelatorioGR"
        Me.CbxFormaEnvioRelatorioGR.Size = New System.Drawing.Size(141, 22)
        Me.CbxFormaEnvioRelatorioGR.TabIndex = 22
        '
        'txtQtdeConsultas
        '
        Me.txtQtdeConsultas.Location = New System.Drawing.Point(188, 254)
        Me.txtQtdeConsultas.MaxLength = 4
        Me.txtQtdeConsultas.Name = "txtQtdeConsultas"
        Me.txtQtdeConsultas.Size = New System.Drawing.Size(50, 22)
        Me.txtQtdeConsultas.TabIndex = 265
        Me.txtQtdeConsultas.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbQtdeConsultas
        '
        Me.lbQtdeConsultas.AutoSize = True
        Me.lbQtdeConsultas.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbQtdeConsultas.Location = New System.Drawing.Point(6, 257)
        Me.lbQtdeConsultas.Name = "lbQtdeConsultas"
        Me.lbQtdeConsultas.Size = New System.Drawing.Size(176, 14)
        Me.lbQtdeConsultas.TabIndex = 266
        Me.lbQtdeConsultas.Text = "Qtd. consultas de situação do lote:"
        '
        'chkZerarBaseIss
        '
        Me.chkZerarBaseIss.AutoSize = True
        Me.chkZerarBaseIss.Location = New System.Drawing.Point(6, 35)
        Me.chkZerarBaseIss.Name = "chkZerarBaseIss"
        Me.chkZerarBaseIss.Size = New System.Drawing.Size(111, 18)
        Me.chkZerarBaseIss.TabIndex = 2
        Me.chkZerarBaseIss.Text = "Zerar base do ISS"
        Me.chkZerarBaseIss.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 285)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(211, 14)
        Me.Label17.TabIndex = 21
        Me.Label17.Text = "Forma de envio relatório Gestão de Risco"
        '
        'LblFormaEnvioTagEmail
        '
        Me.LblFormaEnvioTagEmail.AutoSize = True
        Me.LblFormaEnvioTagEmail.Location = New System.Drawing.Point(6, 341)
        Me.LblFormaEnvioTagEmail.Name = "LblFormaEnvioTagEmail"
        Me.LblFormaEnvioTagEmail.Size = New System.Drawing.Size(171, 14)
        Me.LblFormaEnvioTagEmail.TabIndex = 9
        Me.LblFormaEnvioTagEmail.Text = "Forma de envio da TAG de email:"
        '
        'chkUtilizaLayoutEspelhoPadraoDevExpress
        '
        Me.chkUtilizaLayoutEspelhoPadraoDevExpress.AutoSize = True
        Me.chkUtilizaLayoutEspelhoPadraoDevExpress.Location = New System.Drawing.Point(6, 131)
        Me.chkUtilizaLayoutEspelhoPadraoDevExpress.Name = "chkUtilizaLayoutEspelhoPadraoDevExpress"
        Me.chkUtilizaLayoutEspelhoPadraoDevExpress.Size = New System.Drawing.Size(235, 18)
        Me.chkUtilizaLayoutEspelhoPadraoDevExpress.TabIndex = 5
        Me.chkUtilizaLayoutEspelhoPadraoDevExpress.Text = "Utilizar layout espelho padrão DevExpress"
        Me.chkUtilizaLayoutEspelhoPadraoDevExpress.UseVisualStyleBackColor = True
        '
        'CbxFormaEnvioTagEmail
        '
        Me.CbxFormaEnvioTagEmail.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxFormaEnvioTagEmail.FormattingEnabled = True
        Me.CbxFormaEnvioTagEmail.Location = New System.Drawing.Point(183, 338)
        Me.CbxFormaEnvioTagEmail.Name = "CbxFormaEnvioTagEmail"
        Me.CbxFormaEnvioTagEmail.Size = New System.Drawing.Size(184, 22)
        Me.CbxFormaEnvioTagEmail.TabIndex = 10
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 228)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(252, 14)
        Me.Label16.TabIndex = 19
        Me.Label16.Text = "Não listar RPS gerados a mais de                  dia(s)"
        '
        'LblFormaEnvioNumeroEndereco
        '
        Me.LblFormaEnvioNumeroEndereco.AutoSize = True
        Me.LblFormaEnvioNumeroEndereco.Location = New System.Drawing.Point(6, 313)
        Me.LblFormaEnvioNumeroEndereco.Name = "LblFormaEnvioNumeroEndereco"
        Me.LblFormaEnvioNumeroEndereco.Size = New System.Drawing.Size(176, 14)
        Me.LblFormaEnvioNumeroEndereco.TabIndex = 15
        Me.LblFormaEnvioNumeroEndereco.Text = "Forma de envio número endereço:"
        '
        'ChkUtilizarDataEmissaoRpsAtual
        '
        Me.ChkUtilizarDataEmissaoRpsAtual.AutoSize = True
        Me.ChkUtilizarDataEmissaoRpsAtual.Location = New System.Drawing.Point(6, 107)
        Me.ChkUtilizarDataEmissaoRpsAtual.Name = "ChkUtilizarDataEmissaoRpsAtual"
        Me.ChkUtilizarDataEmissaoRpsAtual.Size = New System.Drawing.Size(196, 18)
        Me.ChkUtilizarDataEmissaoRpsAtual.TabIndex = 4
        Me.ChkUtilizarDataEmissaoRpsAtual.Text = "Utilizar data emissão atual no RPS"
        Me.ChkUtilizarDataEmissaoRpsAtual.UseVisualStyleBackColor = True
        '
        'CbxFormaEnvioNumeroEndereco
        '
        Me.CbxFormaEnvioNumeroEndereco.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxFormaEnvioNumeroEndereco.FormattingEnabled = True
        Me.CbxFormaEnvioNumeroEndereco.Location = New System.Drawing.Point(183, 310)
        Me.CbxFormaEnvioNumeroEndereco.Name = "CbxFormaEnvioNumeroEndereco"
        Me.CbxFormaEnvioNumeroEndereco.Size = New System.Drawing.Size(184, 22)
        Me.CbxFormaEnvioNumeroEndereco.TabIndex = 16
        '
        'ChkVisualizarNfseUrlAutenticidade
        '
        Me.ChkVisualizarNfseUrlAutenticidade.AutoSize = True
        Me.ChkVisualizarNfseUrlAutenticidade.Location = New System.Drawing.Point(6, 83)
        Me.ChkVisualizarNfseUrlAutenticidade.Name = "ChkVisualizarNfseUrlAutenticidade"
        Me.ChkVisualizarNfseUrlAutenticidade.Size = New System.Drawing.Size(269, 18)
        Me.ChkVisualizarNfseUrlAutenticidade.TabIndex = 14
        Me.ChkVisualizarNfseUrlAutenticidade.Text = "Visualizar NFS-e a partir da URL de autenticidade"
        Me.ChkVisualizarNfseUrlAutenticidade.UseVisualStyleBackColor = True
        '
        'LblNomenclaturaDosArquivos
        '
        Me.LblNomenclaturaDosArquivos.AutoSize = True
        Me.LblNomenclaturaDosArquivos.Location = New System.Drawing.Point(6, 369)
        Me.LblNomenclaturaDosArquivos.Name = "LblNomenclaturaDosArquivos"
        Me.LblNomenclaturaDosArquivos.Size = New System.Drawing.Size(145, 14)
        Me.LblNomenclaturaDosArquivos.TabIndex = 17
        Me.LblNomenclaturaDosArquivos.Text = "Nomenclatura dos arquivos:"
        '
        'CbxNomenclaturaDosArquivos
        '
        Me.CbxNomenclaturaDosArquivos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxNomenclaturaDosArquivos.FormattingEnabled = True
        Me.CbxNomenclaturaDosArquivos.Location = New System.Drawing.Point(157, 366)
        Me.CbxNomenclaturaDosArquivos.Name = "CbxNomenclaturaDosArquivos"
        Me.CbxNomenclaturaDosArquivos.Size = New System.Drawing.Size(210, 22)
        Me.CbxNomenclaturaDosArquivos.TabIndex = 18
        '
        'LblIntervaloDataInicialFinal
        '
        Me.LblIntervaloDataInicialFinal.AutoSize = True
        Me.LblIntervaloDataInicialFinal.Location = New System.Drawing.Point(6, 200)
        Me.LblIntervaloDataInicialFinal.Name = "LblIntervaloDataInicialFinal"
        Me.LblIntervaloDataInicialFinal.Size = New System.Drawing.Size(174, 14)
        Me.LblIntervaloDataInicialFinal.TabIndex = 12
        Me.LblIntervaloDataInicialFinal.Text = "Intervalo entre data inicial e final:"
        '
        'ChkValidarArquivoXmlAntesTransmissao
        '
        Me.ChkValidarArquivoXmlAntesTransmissao.AutoSize = True
        Me.ChkValidarArquivoXmlAntesTransmissao.Location = New System.Drawing.Point(6, 155)
        Me.ChkValidarArquivoXmlAntesTransmissao.Name = "ChkValidarArquivoXmlAntesTransmissao"
        Me.ChkValidarArquivoXmlAntesTransmissao.Size = New System.Drawing.Size(230, 18)
        Me.ChkValidarArquivoXmlAntesTransmissao.TabIndex = 11
        Me.ChkValidarArquivoXmlAntesTransmissao.Text = "Validar arquivo xml antes da transmissão"
        Me.ChkValidarArquivoXmlAntesTransmissao.UseVisualStyleBackColor = True
        '
        'chkConciliaLote
        '
        Me.chkConciliaLote.AutoSize = True
        Me.chkConciliaLote.Location = New System.Drawing.Point(6, 11)
        Me.chkConciliaLote.Name = "chkConciliaLote"
        Me.chkConciliaLote.Size = New System.Drawing.Size(146, 18)
        Me.chkConciliaLote.TabIndex = 0
        Me.chkConciliaLote.Text = "Conciliar número de lote"
        Me.chkConciliaLote.UseVisualStyleBackColor = True
        '
        'chkExibirNfseNavegador
        '
        Me.chkExibirNfseNavegador.AutoSize = True
        Me.chkExibirNfseNavegador.Location = New System.Drawing.Point(6, 59)
        Me.chkExibirNfseNavegador.Name = "chkExibirNfseNavegador"
        Me.chkExibirNfseNavegador.Size = New System.Drawing.Size(142, 18)
        Me.chkExibirNfseNavegador.TabIndex = 2
    End Sub

End Class
End Namespace
