Namespace Forms
Partial Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        '
        'chkExibirNfseNavegador
        '
        Me.chkExibirNfseNavegador.Text = "Exibir NFS-e navegador"
        Me.chkExibirNfseNavegador.UseVisualStyleBackColor = True
        '
        'chkUtilizaQuantidadeServicosAdicionaisCliente
        '
        Me.chkUtilizaQuantidadeServicosAdicionaisCliente.AutoSize = True
        Me.chkUtilizaQuantidadeServicosAdicionaisCliente.Location = New System.Drawing.Point(6, 179)
        Me.chkUtilizaQuantidadeServicosAdicionaisCliente.Name = "chkUtilizaQuantidadeServicosAdicionaisCliente"
        Me.chkUtilizaQuantidadeServicosAdicionaisCliente.Size = New System.Drawing.Size(266, 18)
        Me.chkUtilizaQuantidadeServicosAdicionaisCliente.TabIndex = 1
        Me.chkUtilizaQuantidadeServicosAdicionaisCliente.Text = "Utilizar quantidade serviços adicionais do cliente"
        Me.chkUtilizaQuantidadeServicosAdicionaisCliente.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BtnOlhoMagicoProxy)
        Me.GroupBox2.Controls.Add(Me.txtProxy)
        Me.GroupBox2.Controls.Add(Me.Label28)
        Me.GroupBox2.Controls.Add(Me.txtSenhaProxy)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.txtDominio)
        Me.GroupBox2.Controls.Add(Me.txtUsuarioProxy)
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Controls.Add(Me.txtPorta)
        Me.GroupBox2.Location = New System.Drawing.Point(670, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(320, 230)
        Me.GroupBox2.TabIndex = 267
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Proxy"
        '
        'BtnOlhoMagicoProxy
        '
        Me.BtnOlhoMagicoProxy.BackColor = System.Drawing.SystemColors.Control
        Me.BtnOlhoMagicoProxy.Location = New System.Drawing.Point(277, 185)
        Me.BtnOlhoMagicoProxy.Name = "BtnOlhoMagicoProxy"
        Me.BtnOlhoMagicoProxy.Size = New System.Drawing.Size(37, 21)
        Me.BtnOlhoMagicoProxy.TabIndex = 227
        Me.BtnOlhoMagicoProxy.UseVisualStyleBackColor = True
        '
        'txtProxy
        '
        Me.txtProxy.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtProxy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProxy.Location = New System.Drawing.Point(6, 35)
        Me.txtProxy.Name = "txtProxy"
        Me.txtProxy.Size = New System.Drawing.Size(240, 21)
        Me.txtProxy.TabIndex = 0
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.ForeColor = System.Drawing.Color.Black
        Me.Label28.Location = New System.Drawing.Point(6, 18)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(82, 14)
        Me.Label28.TabIndex = 207
        Me.Label28.Text = "Servidor Proxy:"
        '
        'txtSenhaProxy
        '
        Me.txtSenhaProxy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSenhaProxy.Location = New System.Drawing.Point(6, 158)
        Me.txtSenhaProxy.Name = "txtSenhaProxy"
        Me.txtSenhaProxy.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSenhaProxy.Size = New System.Drawing.Size(308, 21)
        Me.txtSenhaProxy.TabIndex = 4
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.Black
        Me.Label13.Location = New System.Drawing.Point(6, 59)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(52, 14)
        Me.Label13.TabIndex = 221
        Me.Label13.Text = "Domínio:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(6, 141)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(71, 14)
        Me.Label7.TabIndex = 209
        Me.Label7.Text = "Senha Proxy:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.Black
        Me.Label14.Location = New System.Drawing.Point(252, 18)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(36, 14)
        Me.Label14.TabIndex = 224
        Me.Label14.Text = "Porta:"
        '
        'txtDominio
        '
        Me.txtDominio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDominio.Location = New System.Drawing.Point(6, 76)
        Me.txtDominio.Name = "txtDominio"
        Me.txtDominio.Size = New System.Drawing.Size(308, 21)
        Me.txtDominio.TabIndex = 2
        '
        'txtUsuarioProxy
        '
        Me.txtUsuarioProxy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUsuarioProxy.Location = New System.Drawing.Point(6, 117)
        Me.txtUsuarioProxy.Name = "txtUsuarioProxy"
        Me.txtUsuarioProxy.Size = New System.Drawing.Size(308, 21)
        Me.txtUsuarioProxy.TabIndex = 3
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.Black
        Me.Label20.Location = New System.Drawing.Point(6, 100)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(79, 14)
        Me.Label20.TabIndex = 208
        Me.Label20.Text = "Usuário Proxy:"
        '
        'txtPorta
        '
        Me.txtPorta.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtPorta.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPorta.Location = New System.Drawing.Point(252, 35)
        Me.txtPorta.MaxLength = 10
        Me.txtPorta.Name = "txtPorta"
        Me.txtPorta.Size = New System.Drawing.Size(62, 21)
        Me.txtPorta.TabIndex = 1
        Me.txtPorta.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.chkNaoEnviarServicosZeradosXml)
        Me.GroupBox8.Controls.Add(Me.chkAliquotaISSZerada)
        Me.GroupBox8.Controls.Add(Me.chkPermiteBaseIssZerada)
        Me.GroupBox8.Controls.Add(Me.ChkSolicitarLiberacaoExclusaoLote)
        Me.GroupBox8.Location = New System.Drawing.Point(753, 236)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(237, 162)
        Me.GroupBox8.TabIndex = 264
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Permissões"
        '
        'chkNaoEnviarServicosZeradosXml
        '
        Me.chkNaoEnviarServicosZeradosXml.AutoSize = True
        Me.chkNaoEnviarServicosZeradosXml.Location = New System.Drawing.Point(6, 67)
        Me.chkNaoEnviarServicosZeradosXml.Name = "chkNaoEnviarServicosZeradosXml"
        Me.chkNaoEnviarServicosZeradosXml.Size = New System.Drawing.Size(164, 18)
        Me.chkNaoEnviarServicosZeradosXml.TabIndex = 2
        Me.chkNaoEnviarServicosZeradosXml.Text = "Não enviar serviços zerados"
        Me.chkNaoEnviarServicosZeradosXml.UseVisualStyleBackColor = True
        '
        'chkAliquotaISSZerada
        '
        Me.chkAliquotaISSZerada.AutoSize = True
        Me.chkAliquotaISSZerada.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkAliquotaISSZerada.Location = New System.Drawing.Point(6, 19)
        Me.chkAliquotaISSZerada.Name = "chkAliquotaISSZerada"
        Me.chkAliquotaISSZerada.Size = New System.Drawing.Size(163, 18)
        Me.chkAliquotaISSZerada.TabIndex = 0
        Me.chkAliquotaISSZerada.Text = "Permitir alíquota ISS zerada"
        Me.chkAliquotaISSZerada.UseVisualStyleBackColor = True
        '
        'chkPermiteBaseIssZerada
        '
        Me.chkPermiteBaseIssZerada.AutoSize = True
        Me.chkPermiteBaseIssZerada.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPermiteBaseIssZerada.Location = New System.Drawing.Point(6, 43)
        Me.chkPermiteBaseIssZerada.Name = "chkPermiteBaseIssZerada"
        Me.chkPermiteBaseIssZerada.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkPermiteBaseIssZerada.Size = New System.Drawing.Size(146, 18)
        Me.chkPermiteBaseIssZerada.TabIndex = 1
        Me.chkPermiteBaseIssZerada.Text = "Permitir base ISS zerada"
        Me.chkPermiteBaseIssZerada.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.ChkNaoUtilizarApiDeOlhoNoImposto)
        Me.GroupBox7.Controls.Add(Me.ChkEnviarFormaPagamento)
        Me.GroupBox7.Controls.Add(Me.ChkDetalharRetencaoISSTextoNota)
        Me.GroupBox7.Controls.Add(Me.chkUtilizaCampoTextoNotaFiscalServicosAdicionais)
        Me.GroupBox7.Controls.Add(Me.chkQuebrarLinhasDiscriminacaoServicos)
        Me.GroupBox7.Controls.Add(Me.chkExibeVencimentoNota)
        Me.GroupBox7.Controls.Add(Me.chkSepararServicos)
        Me.GroupBox7.Controls.Add(Me.chkTransparenciaDetalhada)
        Me.GroupBox7.Controls.Add(Me.chkDetalhaServicosAdicionais)
        Me.GroupBox7.Location = New System.Drawing.Point(385, 0)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(279, 230)
        Me.GroupBox7.TabIndex = 262
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Descrição/Texto"
        '
        'ChkNaoUtilizarApiDeOlhoNoImposto
        '
        Me.ChkNaoUtilizarApiDeOlhoNoImposto.AutoSize = True
        Me.ChkNaoUtilizarApiDeOlhoNoImposto.Location = New System.Drawing.Point(7, 206)
        Me.ChkNaoUtilizarApiDeOlhoNoImposto.Name = "ChkNaoUtilizarApiDeOlhoNoImposto"
        Me.ChkNaoUtilizarApiDeOlhoNoImposto.Size = New System.Drawing.Size(205, 18)
        Me.ChkNaoUtilizarApiDeOlhoNoImposto.TabIndex = 19
        Me.ChkNaoUtilizarApiDeOlhoNoImposto.Text = "Não utilizar API De Olho No Imposto"
        Me.ChkNaoUtilizarApiDeOlhoNoImposto.UseVisualStyleBackColor = True
        '
        'ChkEnviarFormaPagamento
        '
        Me.ChkEnviarFormaPagamento.AutoSize = True
        Me.ChkEnviarFormaPagamento.Location = New System.Drawing.Point(7, 182)
        Me.ChkEnviarFormaPagamento.Name = "ChkEnviarFormaPagamento"
        Me.ChkEnviarFormaPagamento.Size = New System.Drawing.Size(164, 18)
        Me.ChkEnviarFormaPagamento.TabIndex = 19
        Me.ChkEnviarFormaPagamento.Text = "Enviar forma de pagamento"
        Me.ChkEnviarFormaPagamento.UseVisualStyleBackColor = True
        '
        'ChkDetalharRetencaoISSTextoNota
        '
        Me.ChkDetalharRetencaoISSTextoNota.AutoSize = True
        Me.ChkDetalharRetencaoISSTextoNota.Location = New System.Drawing.Point(7, 158)
        Me.ChkDetalharRetencaoISSTextoNota.Name = "ChkDetalharRetencaoISSTextoNota"
        Me.ChkDetalharRetencaoISSTextoNota.Size = New System.Drawing.Size(257, 18)
        Me.ChkDetalharRetencaoISSTextoNota.TabIndex = 6
        Me.ChkDetalharRetencaoISSTextoNota.Text = "Detalhar valores do ISS retido no texto da nota"
        Me.ChkDetalharRetencaoISSTextoNota.UseVisualStyleBackColor = True
        '
        'chkUtilizaCampoTextoNotaFiscalServicosAdicionais
        '
        Me.chkUtilizaCampoTextoNotaFiscalServicosAdicionais.AutoSize = True
        Me.chkUtilizaCampoTextoNotaFiscalServicosAdicionais.Location = New System.Drawing.Point(7, 134)
        Me.chkUtilizaCampoTextoNotaFiscalServicosAdicionais.Name = "chkUtilizaCampoTextoNotaFiscalServicosAdicionais"
        Me.chkUtilizaCampoTextoNotaFiscalServicosAdicionais.Size = New System.Drawing.Size(247, 18)
        Me.chkUtilizaCampoTextoNotaFiscalServicosAdicionais.TabIndex = 5
        Me.chkUtilizaCampoTextoNotaFiscalServicosAdicionais.Text = "Utilizar campo texto nota serviços adicionais"
        Me.chkUtilizaCampoTextoNotaFiscalServicosAdicionais.UseVisualStyleBackColor = True
        '
        'chkQuebrarLinhasDiscriminacaoServicos
        '
        Me.chkQuebrarLinhasDiscriminacaoServicos.AutoSize = True
        Me.chkQuebrarLinhasDiscriminacaoServicos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkQuebrarLinhasDiscriminacaoServicos.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkQuebrarLinhasDiscriminacaoServicos.Location = New System.Drawing.Point(6, 86)
        Me.chkQuebrarLinhasDiscriminacaoServicos.Name = "chkQuebrarLinhasDiscriminacaoServicos"
        Me.chkQuebrarLinhasDiscriminacaoServicos.Size = New System.Drawing.Size(146, 18)
        Me.chkQuebrarLinhasDiscriminacaoServicos.TabIndex = 3
        Me.chkQuebrarLinhasDiscriminacaoServicos.Text = "Quebrar texto por linhas"
        Me.chkQuebrarLinhasDiscriminacaoServicos.UseVisualStyleBackColor = True
        '
        'chkExibeVencimentoNota
        '
        Me.chkExibeVencimentoNota.AutoSize = True
        Me.chkExibeVencimentoNota.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkExibeVencimentoNota.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExibeVencimentoNota.Location = New System.Drawing.Point(6, 14)
        Me.chkExibeVencimentoNota.Name = "chkExibeVencimentoNota"
        Me.chkExibeVencimentoNota.Size = New System.Drawing.Size(192, 18)
        Me.chkExibeVencimentoNota.TabIndex = 0
        Me.chkExibeVencimentoNota.Text = "Exibir vencimento da nota no RPS"
        Me.chkExibeVencimentoNota.UseVisualStyleBackColor = True
        '
        'chkSepararServicos
        '
        Me.chkSepararServicos.AutoSize = True
        Me.chkSepararServicos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkSepararServicos.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSepararServicos.Location = New System.Drawing.Point(6, 38)
        Me.chkSepararServicos.Name = "chkSepararServicos"
        Me.chkSepararServicos.Size = New System.Drawing.Size(144, 18)
        Me.chkSepararServicos.TabIndex = 1
        Me.chkSepararServicos.Text = "Separar serviços no RPS"
        Me.chkSepararServicos.UseVisualStyleBackColor = True
        '
        'chkTransparenciaDetalhada
        '
        Me.chkTransparenciaDetalhada.AutoSize = True
        Me.chkTransparenciaDetalhada.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkTransparenciaDetalhada.Location = New System.Drawing.Point(6, 62)
        Me.chkTransparenciaDetalhada.Name = "chkTransparenciaDetalhada"
        Me.chkTransparenciaDetalhada.Size = New System.Drawing.Size(200, 18)
        Me.chkTransparenciaDetalhada.TabIndex = 2
        Me.chkTransparenciaDetalhada.Text = "Usar transparência fiscal detalhada"
        Me.chkTransparenciaDetalhada.UseVisualStyleBackColor = True
        '
        'chkDetalhaServicosAdicionais
        '
        Me.chkDetalhaServicosAdicionais.AutoSize = True
        Me.chkDetalhaServicosAdicionais.Location = New System.Drawing.Point(6, 110)
        Me.chkDetalhaServicosAdicionais.Name = "chkDetalhaServicosAdicionais"
        Me.chkDetalhaServicosAdicionais.Size = New System.Drawing.Size(164, 18)
        Me.chkDetalhaServicosAdicionais.TabIndex = 4
        Me.chkDetalhaServicosAdicionais.Text = "Detalhar serviços adicionais"
        Me.chkDetalhaServicosAdicionais.UseVisualStyleBackColor = True
        '
        'TabConfiguracoesEmail
        '
        Me.TabConfiguracoesEmail.Controls.Add(Me.BtnFiltrosWhats)
        Me.TabConfiguracoesEmail.Controls.Add(Me.BtnFiltrosEmail)
        Me.TabConfiguracoesEmail.Controls.Add(Me.btnTestarEnvioEmail)
        Me.TabConfiguracoesEmail.Controls.Add(Me.btnVisualizarConfiguracoesEmail)
        Me.TabConfiguracoesEmail.Controls.Add(Me.grbAcoesEnvioEmail)
        Me.TabConfiguracoesEmail.Controls.Add(Me.GroupBox15)
        Me.TabConfiguracoesEmail.Controls.Add(Me.GroupBox13)
        Me.TabConfiguracoesEmail.Location = New System.Drawing.Point(4, 23)
        Me.TabConfiguracoesEmail.Name = "TabConfiguracoesEmail"
        Me.TabConfiguracoesEmail.Padding = New System.Windows.Forms.Padding(3)
        Me.TabConfiguracoesEmail.Size = New System.Drawing.Size(996, 539)
        Me.TabConfiguracoesEmail.TabIndex = 7
        Me.TabConfiguracoesEmail.Text = "E-mail"
        Me.TabConfiguracoesEmail.UseVisualStyleBackColor = True
        '
        'BtnFiltrosWhats
        '
        Me.BtnFiltrosWhats.Location = New System.Drawing.Point(6, 248)
        Me.BtnFiltrosWhats.Name = "BtnFiltrosWhats"
        Me.BtnFiltrosWhats.Size = New System.Drawing.Size(216, 23)
        Me.BtnFiltrosWhats.TabIndex = 9
        Me.BtnFiltrosWhats.TabStop = False
        Me.BtnFiltrosWhats.Text = "Filtros Padrões de WhatsApp"
        Me.BtnFiltrosWhats.UseVisualStyleBackColor = True
        '
        'BtnFiltrosEmail
        '
        Me.BtnFiltrosEmail.Location = New System.Drawing.Point(6, 219)
        Me.BtnFiltrosEmail.Name = "BtnFiltrosEmail"
        Me.BtnFiltrosEmail.Size = New System.Drawing.Size(216, 23)
        Me.BtnFiltrosEmail.TabIndex = 9
        Me.BtnFiltrosEmail.TabStop = False
        Me.BtnFiltrosEmail.Text = "Filtros Padrões de E-mail"
        Me.BtnFiltrosEmail.UseVisualStyleBackColor = True
        '
        'btnTestarEnvioEmail
        '
        Me.btnTestarEnvioEmail.Location = New System.Drawing.Point(6, 190)
        Me.btnTestarEnvioEmail.Name = "btnTestarEnvioEmail"
        Me.btnTestarEnvioEmail.Size = New System.Drawing.Size(216, 23)
        Me.btnTestarEnvioEmail.TabIndex = 9
        Me.btnTestarEnvioEmail.TabStop = False
        Me.btnTestarEnvioEmail.Text = "Testar envio e-mail"
        Me.btnTestarEnvioEmail.UseVisualStyleBackColor = True
        '
        'btnVisualizarConfiguracoesEmail
        '
        Me.btnVisualizarConfiguracoesEmail.Location = New System.Drawing.Point(6, 161)
        Me.btnVisualizarConfiguracoesEmail.Name = "btnVisualizarConfiguracoesEmail"
        Me.btnVisualizarConfiguracoesEmail.Size = New System.Drawing.Size(216, 23)
        Me.btnVisualizarConfiguracoesEmail.TabIndex = 8
        Me.btnVisualizarConfiguracoesEmail.TabStop = False
        Me.btnVisualizarConfiguracoesEmail.Text = "Visualizar configurações de e-mail"
        Me.btnVisualizarConfiguracoesEmail.UseVisualStyleBackColor = True
        '
        'grbAcoesEnvioEmail
        '
        Me.grbAcoesEnvioEmail.Controls.Add(Me.cbxAcaoEnvioEmailPdfNfseNaoGerado)
        Me.grbAcoesEnvioEmail.Controls.Add(Me.lblAcaoEnvioEmailPdfNfseNaoGerado)
        Me.grbAcoesEnvioEmail.Controls.Add(Me.cbxAcaoEnvioEmailBoletoNaoGerado)
        Me.grbAcoesEnvioEmail.Controls.Add(Me.lblAcaoEnvioEmailBoletoNaoGerado)
        Me.grbAcoesEnvioEmail.Controls.Add(Me.cbxAcaoEnvioEmailEnderecoInvalido)
        Me.grbAcoesEnvioEmail.Controls.Add(Me.lblAcaoEnvioEmailEnderecoInvalido)
        Me.grbAcoesEnvioEmail.Location = New System.Drawing.Point(228, 159)
        Me.grbAcoesEnvioEmail.Name = "grbAcoesEnvioEmail"
        Me.grbAcoesEnvioEmail.Size = New System.Drawing.Size(762, 112)
        Me.grbAcoesEnvioEmail.TabIndex = 7
        Me.grbAcoesEnvioEmail.TabStop = False
        Me.grbAcoesEnvioEmail.Text = "Ações Envio de E-mail"
        '
        'cbxAcaoEnvioEmailPdfNfseNaoGerado
        '
        Me.cbxAcaoEnvioEmailPdfNfseNaoGerado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxAcaoEnvioEmailPdfNfseNaoGerado.FormattingEnabled = True
        Me.cbxAcaoEnvioEmailPdfNfseNaoGerado.Location = New System.Drawing.Point(236, 74)
        Me.cbxAcaoEnvioEmailPdfNfseNaoGerado.Name = "cbxAcaoEnvioEmailPdfNfseNaoGerado"
        Me.cbxAcaoEnvioEmailPdfNfseNaoGerado.Size = New System.Drawing.Size(520, 22)
        Me.cbxAcaoEnvioEmailPdfNfseNaoGerado.TabIndex = 2
        '
        'lblAcaoEnvioEmailPdfNfseNaoGerado
        '
        Me.lblAcaoEnvioEmailPdfNfseNaoGerado.AutoSize = True
        Me.lblAcaoEnvioEmailPdfNfseNaoGerado.Location = New System.Drawing.Point(6, 77)
        Me.lblAcaoEnvioEmailPdfNfseNaoGerado.Name = "lblAcaoEnvioEmailPdfNfseNaoGerado"
        Me.lblAcaoEnvioEmailPdfNfseNaoGerado.Size = New System.Drawing.Size(224, 14)
        Me.lblAcaoEnvioEmailPdfNfseNaoGerado.TabIndex = 2
        Me.lblAcaoEnvioEmailPdfNfseNaoGerado.Text = "Ação quando o PDF da NFSe não for gerado:"
        Me.lblAcaoEnvioEmailPdfNfseNaoGerado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbxAcaoEnvioEmailBoletoNaoGerado
        '
        Me.cbxAcaoEnvioEmailBoletoNaoGerado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxAcaoEnvioEmailBoletoNaoGerado.FormattingEnabled = True
        Me.cbxAcaoEnvioEmailBoletoNaoGerado.Location = New System.Drawing.Point(203, 46)
        Me.cbxAcaoEnvioEmailBoletoNaoGerado.Name = "cbxAcaoEnvioEmailBoletoNaoGerado"
        Me.cbxAcaoEnvioEmailBoletoNaoGerado.Size = New System.Drawing.Size(553, 22)
        Me.cbxAcaoEnvioEmailBoletoNaoGerado.TabIndex = 2
        '
        'lblAcaoEnvioEmailBoletoNaoGerado
        '
        Me.lblAcaoEnvioEmailBoletoNaoGerado.AutoSize = True
        Me.lblAcaoEnvioEmailBoletoNaoGerado.Location = New System.Drawing.Point(6, 49)
        Me.lblAcaoEnvioEmailBoletoNaoGerado.Name = "lblAcaoEnvioEmailBoletoNaoGerado"
        Me.lblAcaoEnvioEmailBoletoNaoGerado.Size = New System.Drawing.Size(191, 14)
        Me.lblAcaoEnvioEmailBoletoNaoGerado.TabIndex = 2
        Me.lblAcaoEnvioEmailBoletoNaoGerado.Text = "Ação quando o boleto não for gerado:"
        Me.lblAcaoEnvioEmailBoletoNaoGerado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbxAcaoEnvioEmailEnderecoInvalido
        '
        Me.cbxAcaoEnvioEmailEnderecoInvalido.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxAcaoEnvioEmailEnderecoInvalido.FormattingEnabled = True
        Me.cbxAcaoEnvioEmailEnderecoInvalido.Location = New System.Drawing.Point(201, 18)
        Me.cbxAcaoEnvioEmailEnderecoInvalido.Name = "cbxAcaoEnvioEmailEnderecoInvalido"
        Me.cbxAcaoEnvioEmailEnderecoInvalido.Size = New System.Drawing.Size(555, 22)
        Me.cbxAcaoEnvioEmailEnderecoInvalido.TabIndex = 1
        '
        'lblAcaoEnvioEmailEnderecoInvalido
        '
        Me.lblAcaoEnvioEmailEnderecoInvalido.AutoSize = True
        Me.lblAcaoEnvioEmailEnderecoInvalido.Location = New System.Drawing.Point(6, 21)
        Me.lblAcaoEnvioEmailEnderecoInvalido.Name = "lblAcaoEnvioEmailEnderecoInvalido"
        Me.lblAcaoEnvioEmailEnderecoInvalido.Size = New System.Drawing.Size(189, 14)
        Me.lblAcaoEnvioEmailEnderecoInvalido.TabIndex = 0
        Me.lblAcaoEnvioEmailEnderecoInvalido.Text = "Ação quando o endereço for inválido:"
        Me.lblAcaoEnvioEmailEnderecoInvalido.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.ChkEnviarDocumentoFormatoDigital)
        Me.GroupBox15.Controls.Add(Me.ChkMarcarImpressoEmailsEnviados)
        Me.GroupBox15.Controls.Add(Me.chkNaoEnviarBoletoQuandoAgrupamentoFaturas)
        Me.GroupBox15.Controls.Add(Me.chkConsideraEnvioBoletoCadClientes)
        Me.GroupBox15.Controls.Add(Me.chkNaoEnviarEmailEmissaoNota)
        Me.GroupBox15.Controls.Add(Me.cbxRpsNota)
        Me.GroupBox15.Controls.Add(Me.chkUsaServidorEmail)
        Me.GroupBox15.Controls.Add(Me.chkNaoExibirMensagemEspelhoNfse)
        Me.GroupBox15.Controls.Add(Me.chkNaoEnviarCopiaEmail)
        Me.GroupBox15.Location = New System.Drawing.Point(228, 6)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(762, 147)
        Me.GroupBox15.TabIndex = 6
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "Diversos"
        '
        'ChkEnviarDocumentoFormatoDigital
        '
        Me.ChkEnviarDocumentoFormatoDigital.AutoSize = True
        Me.ChkEnviarDocumentoFormatoDigital.Location = New System.Drawing.Point(292, 93)
        Me.ChkEnviarDocumentoFormatoDigital.Name = "ChkEnviarDocumentoFormatoDigital"
        Me.ChkEnviarDocumentoFormatoDigital.Size = New System.Drawing.Size(211, 18)
        Me.ChkEnviarDocumentoFormatoDigital.TabIndex = 8
        Me.ChkEnviarDocumentoFormatoDigital.Text = "Enviar documento em formato digital"
        Me.ChkEnviarDocumentoFormatoDigital.UseVisualStyleBackColor = True
        '
        'ChkMarcarImpressoEmailsEnviados
        '
        Me.ChkMarcarImpressoEmailsEnviados.AutoSize = True
        Me.ChkMarcarImpressoEmailsEnviados.Location = New System.Drawing.Point(292, 69)
        Me.ChkMarcarImpressoEmailsEnviados.Name = "ChkMarcarImpressoEmailsEnviados"
        Me.ChkMarcarImpressoEmailsEnviados.Size = New System.Drawing.Size(301, 18)
        Me.ChkMarcarImpressoEmailsEnviados.TabIndex = 7
        Me.ChkMarcarImpressoEmailsEnviados.Text = "Marcar como impresso os emails enviados com sucesso"
        Me.ChkMarcarImpressoEmailsEnviados.UseVisualStyleBackColor = True
        '
        'chkNaoEnviarBoletoQuandoAgrupamentoFaturas
        '
        Me.chkNaoEnviarBoletoQuandoAgrupamentoFaturas.AutoSize = True
        Me.chkNaoEnviarBoletoQuandoAgrupamentoFaturas.Location = New System.Drawing.Point(292, 45)
        Me.chkNaoEnviarBoletoQuandoAgrupamentoFaturas.Name = "chkNaoEnviarBoletoQuandoAgrupamentoFaturas"
        Me.chkNaoEnviarBoletoQuandoAgrupamentoFaturas.Size = New System.Drawing.Size(312, 18)
        Me.chkNaoEnviarBoletoQuandoAgrupamentoFaturas.TabIndex = 6
        Me.chkNaoEnviarBoletoQuandoAgrupamentoFaturas.Text = "Não enviar boleto quando houver agrupamento de faturas"
        Me.chkNaoEnviarBoletoQuandoAgrupamentoFaturas.UseVisualStyleBackColor = True
        '
        'chkConsideraEnvioBoletoCadClientes
        '
        Me.chkConsideraEnvioBoletoCadClientes.AutoSize = True
        Me.chkConsideraEnvioBoletoCadClientes.Location = New System.Drawing.Point(292, 21)
        Me.chkConsideraEnvioBoletoCadClientes.Name = "chkConsideraEnvioBoletoCadClientes"
        Me.chkConsideraEnvioBoletoCadClientes.Size = New System.Drawing.Size(294, 18)
        Me.chkConsideraEnvioBoletoCadClientes.TabIndex = 5
        Me.chkConsideraEnvioBoletoCadClientes.Text = "Considerar campo envio boleto do cadastro de clientes"
        Me.chkConsideraEnvioBoletoCadClientes.UseVisualStyleBackColor = True
        '
        'chkNaoEnviarEmailEmissaoNota
        '
        Me.chkNaoEnviarEmailEmissaoNota.AutoSize = True
        Me.chkNaoEnviarEmailEmissaoNota.Location = New System.Drawing.Point(9, 117)
        Me.chkNaoEnviarEmailEmissaoNota.Name = "chkNaoEnviarEmailEmissaoNota"
        Me.chkNaoEnviarEmailEmissaoNota.Size = New System.Drawing.Size(196, 18)
        Me.chkNaoEnviarEmailEmissaoNota.TabIndex = 4
        Me.chkNaoEnviarEmailEmissaoNota.Text = "Não enviar e-mail ao emitir NFS-e"
        Me.chkNaoEnviarEmailEmissaoNota.UseVisualStyleBackColor = True
        '
        'cbxRpsNota
        '
        Me.cbxRpsNota.AutoSize = True
        Me.cbxRpsNota.Location = New System.Drawing.Point(9, 93)
        Me.cbxRpsNota.Name = "cbxRpsNota"
        Me.cbxRpsNota.Size = New System.Drawing.Size(253, 18)
        Me.cbxRpsNota.TabIndex = 3
        Me.cbxRpsNota.Text = "Envia e-mail de RPS não convertido em NFS-e"
        Me.cbxRpsNota.UseVisualStyleBackColor = True
        '
        'chkUsaServidorEmail
        '
        Me.chkUsaServidorEmail.AutoSize = True
        Me.chkUsaServidorEmail.Location = New System.Drawing.Point(9, 21)
        Me.chkUsaServidorEmail.Name = "chkUsaServidorEmail"
        Me.chkUsaServidorEmail.Size = New System.Drawing.Size(163, 18)
        Me.chkUsaServidorEmail.TabIndex = 0
        Me.chkUsaServidorEmail.Text = "Utilizar servidor de e-mail's"
        Me.chkUsaServidorEmail.UseVisualStyleBackColor = True
        '
        'chkNaoExibirMensagemEspelhoNfse
        '
        Me.chkNaoExibirMensagemEspelhoNfse.AutoSize = True
        Me.chkNaoExibirMensagemEspelhoNfse.Location = New System.Drawing.Point(9, 69)
        Me.chkNaoExibirMensagemEspelhoNfse.Name = "chkNaoExibirMensagemEspelhoNfse"
        Me.chkNaoExibirMensagemEspelhoNfse.Size = New System.Drawing.Size(277, 18)
        Me.chkNaoExibirMensagemEspelhoNfse.TabIndex = 2
        Me.chkNaoExibirMensagemEspelhoNfse.Text = "Não exibir mensagem de espelho no PDF da NFS-e"
        Me.chkNaoExibirMensagemEspelhoNfse.UseVisualStyleBackColor = True
        '
        'chkNaoEnviarCopiaEmail
        '
        Me.chkNaoEnviarCopiaEmail.AutoSize = True
        Me.chkNaoEnviarCopiaEmail.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkNaoEnviarCopiaEmail.Location = New System.Drawing.Point(9, 45)
        Me.chkNaoEnviarCopiaEmail.Name = "chkNaoEnviarCopiaEmail"
        Me.chkNaoEnviarCopiaEmail.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkNaoEnviarCopiaEmail.Size = New System.Drawing.Size(144, 18)
        Me.chkNaoEnviarCopiaEmail.TabIndex = 1
        Me.chkNaoEnviarCopiaEmail.Text = "Não enviar copia e-mail"
        Me.chkNaoEnviarCopiaEmail.UseVisualStyleBackColor = True
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.ChkNaoUtilizaMensagemLivrePadrao)
        Me.GroupBox13.Controls.Add(Me.chkUtilizarRotinaEmailService)
        Me.GroupBox13.Controls.Add(Me.chkEnviarSomenteLinkNfse)
        Me.GroupBox13.Controls.Add(Me.chkFiltrarPorRpsEmail)
        Me.GroupBox13.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(216, 147)
        Me.GroupBox13.TabIndex = 5
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Principal"
        '
        'ChkNaoUtilizaMensagemLivrePadrao
        '
        Me.ChkNaoUtilizaMensagemLivrePadrao.AutoSize = True
        Me.ChkNaoUtilizaMensagemLivrePadrao.Location = New System.Drawing.Point(6, 93)
        Me.ChkNaoUtilizaMensagemLivrePadrao.Name = "ChkNaoUtilizaMensagemLivrePadrao"
        Me.ChkNaoUtilizaMensagemLivrePadrao.Size = New System.Drawing.Size(199, 18)
        Me.ChkNaoUtilizaMensagemLivrePadrao.TabIndex = 8
        Me.ChkNaoUtilizaMensagemLivrePadrao.Text = "Não utiliza mensagem livre padrão"
        Me.ChkNaoUtilizaMensagemLivrePadrao.UseVisualStyleBackColor = True
        '
        'chkUtilizarRotinaEmailService
        '
        Me.chkUtilizarRotinaEmailService.AutoSize = True
        Me.chkUtilizarRotinaEmailService.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkUtilizarRotinaEmailService.Location = New System.Drawing.Point(6, 21)
        Me.chkUtilizarRotinaEmailService.Name = "chkUtilizarRotinaEmailService"
        Me.chkUtilizarRotinaEmailService.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkUtilizarRotinaEmailService.Size = New System.Drawing.Size(176, 18)
        Me.chkUtilizarRotinaEmailService.TabIndex = 0
        Me.chkUtilizarRotinaEmailService.Text = "Utilizar Nova Rotina de E-mail"
        Me.chkUtilizarRotinaEmailService.UseVisualStyleBackColor = True
        '
        'chkEnviarSomenteLinkNfse
        '
        Me.chkEnviarSomenteLinkNfse.AutoSize = True
        Me.chkEnviarSomenteLinkNfse.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnviarSomenteLinkNfse.Location = New System.Drawing.Point(6, 69)
        Me.chkEnviarSomenteLinkNfse.Name = "chkEnviarSomenteLinkNfse"
        Me.chkEnviarSomenteLinkNfse.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkEnviarSomenteLinkNfse.Size = New System.Drawing.Size(156, 18)
        Me.chkEnviarSomenteLinkNfse.TabIndex = 3
        Me.chkEnviarSomenteLinkNfse.Text = "Enviar Somente Link NFSe"
        Me.chkEnviarSomenteLinkNfse.UseVisualStyleBackColor = True
        '
        'chkFiltrarPorRpsEmail
        '
        Me.chkFiltrarPorRpsEmail.AutoSize = True
        Me.chkFiltrarPorRpsEmail.Location = New System.Drawing.Point(6, 45)
        Me.chkFiltrarPorRpsEmail.Name = "chkFiltrarPorRpsEmail"
        Me.chkFiltrarPorRpsEmail.Size = New System.Drawing.Size(128, 18)
        Me.chkFiltrarPorRpsEmail.TabIndex = 1
        Me.chkFiltrarPorRpsEmail.Text = "Filtrar Email por RPS"
        Me.chkFiltrarPorRpsEmail.UseVisualStyleBackColor = True
        '
        'TabEspecificoPrestadora
        '
        Me.TabEspecificoPrestadora.Controls.Add(Me.FlpEspecificoPrestadora)
        Me.TabEspecificoPrestadora.Location = New System.Drawing.Point(4, 23)
        Me.TabEspecificoPrestadora.Name = "TabEspecificoPrestadora"
        Me.TabEspecificoPrestadora.Padding = New System.Windows.Forms.Padding(3)
        Me.TabEspecificoPrestadora.Size = New System.Drawing.Size(996, 539)
        Me.TabEspecificoPrestadora.TabIndex = 8
        Me.TabEspecificoPrestadora.Text = "Especifico Prestadora"
        Me.TabEspecificoPrestadora.UseVisualStyleBackColor = True
        '
        'FlpEspecificoPrestadora
        '
        Me.FlpEspecificoPrestadora.AutoScroll = True
        Me.FlpEspecificoPrestadora.AutoSize = True
        Me.FlpEspecificoPrestadora.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkSempreEnviarValorIss)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkUtilizaDataMovimentoParaEmissao)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkVoltarNumeracaoLoteNaExclusao)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkUsaCodCompletoLc116)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviarAliquotaIssNoXml)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkEnviarInscricaoMunicipal)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkDadosGeraisLocalPrestacao)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkMonitoramentoPrestadoNoEnderecoPrestador)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkDadosGeraisTomador)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkExibeInstrucaoNormativaRFBInss)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkUtilizaLayoutBetha202)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkPrefAcataEnderecoXml)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviarValorLiquidoObservacaoNota)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkUtilizaCodigoUnidadeServicoPreCadastrada)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkUtilizaSituacaoTributariaPadraoAtendeNet)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkNaoUtilizarValidacaoOptanteSimples)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkEnviarIdentificacaoRPSnoXML)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkExibirDuplicatasDiscriminacaoServicos)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkExibirValoresDiscriminacaoServicos)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkUtilizaAliquotaQuatroCasas)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkInformaAliquotaISSEmValorPercentual)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviaInscricaoEstadual)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkInfiscEnviaTagCobranca)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkSempreEnviarMensagemRetencaoISS)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkEnviaCSTConfigurada)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviarValorNotaTagFatura)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviarApenasServicosAdicionais)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.chkEnviarTagFatura)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkSeparaServicosAgrupados)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkExportaServicoPrestadoIssNet)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkRegimeISSHomologado)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkTributarNotaLocacaoMunicipioPrestador)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviarTextoDadosRPS)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviarAliquotaISSGeracaoLote)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviarAliquotaIssComoPadrao)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviarIE)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkUtilizaRpsPrefeituraParaCancelamento)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkEnviarServicoDescricaoItemNota)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.ChkNaoInformarIMCancelamento)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.gbxSerieAutorizada)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.gbxIdEntidade)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxRegApTribSN)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxDataAdesaoSN)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxAliquotaSN)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxReceitaBruta)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxAnexo)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxDataInicioAtividade)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxTokenAcesso)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxChaveAutenticacao)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxCnpjRemetente)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxModeloDoc)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxTipoEnquadramento)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxTipoRecolhimentoIss)
        Me.FlpEspecificoPrestadora.Controls.Add(Me.GbxCasasDecimaisAliquota)
        Me.FlpEspecificoPrestadora.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlpEspecificoPrestadora.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlpEspecificoPrestadora.Location = New System.Drawing.Point(3, 3)
        Me.FlpEspecificoPrestadora.Name = "FlpEspecificoPrestadora"
        Me.FlpEspecificoPrestadora.Size = New System.Drawing.Size(990, 533)
        Me.FlpEspecificoPrestadora.TabIndex = 3
        '
        'ChkSempreEnviarValorIss
        '
        Me.ChkSempreEnviarValorIss.AutoSize = True
        Me.ChkSempreEnviarValorIss.Enabled = False
        Me.ChkSempreEnviarValorIss.Location = New System.Drawing.Point(3, 3)
        Me.ChkSempreEnviarValorIss.Name = "ChkSempreEnviarValorIss"
        Me.ChkSempreEnviarValorIss.Size = New System.Drawing.Size(159, 18)
        Me.ChkSempreEnviarValorIss.TabIndex = 11
        Me.ChkSempreEnviarValorIss.Text = "Sempre enviar valor de ISS"
        Me.ChkSempreEnviarValorIss.UseVisualStyleBackColor = True
        Me.ChkSempreEnviarValorIss.Visible = False
        '
        'chkUtilizaDataMovimentoParaEmissao
        '
        Me.chkUtilizaDataMovimentoParaEmissao.AutoSize = True
        Me.chkUtilizaDataMovimentoParaEmissao.Enabled = False
        Me.chkUtilizaDataMovimentoParaEmissao.Location = New System.Drawing.Point(3, 27)
        Me.chkUtilizaDataMovimentoParaEmissao.Name = "chkUtilizaDataMovimentoParaEmissao"
        Me.chkUtilizaDataMovimentoParaEmissao.Size = New System.Drawing.Size(208, 18)
        Me.chkUtilizaDataMovimentoParaEmissao.TabIndex = 10
        Me.chkUtilizaDataMovimentoParaEmissao.Text = "Utilizar Data Movimento na Emissão"
        Me.chkUtilizaDataMovimentoParaEmissao.UseVisualStyleBackColor = True
        Me.chkUtilizaDataMovimentoParaEmissao.Visible = False
        '
        'chkVoltarNumeracaoLoteNaExclusao
        '
        Me.chkVoltarNumeracaoLoteNaExclusao.AutoSize = True
        Me.chkVoltarNumeracaoLoteNaExclusao.Enabled = False
        Me.chkVoltarNumeracaoLoteNaExclusao.Location = New System.Drawing.Point(3, 51)
        Me.chkVoltarNumeracaoLoteNaExclusao.Name = "chkVoltarNumeracaoLoteNaExclusao"
        Me.chkVoltarNumeracaoLoteNaExclusao.Size = New System.Drawing.Size(215, 18)
        Me.chkVoltarNumeracaoLoteNaExclusao.TabIndex = 13
        Me.chkVoltarNumeracaoLoteNaExclusao.Text = "Voltar Numeração do Lote na Exclusão"
        Me.chkVoltarNumeracaoLoteNaExclusao.UseVisualStyleBackColor = True
        Me.chkVoltarNumeracaoLoteNaExclusao.Visible = False
        '
        'chkSomenteEnviarLoteQuandoNaoHouverPendencias
        '
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias.AutoSize = True
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias.Enabled = False
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias.Location = New System.Drawing.Point(3, 75)
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias.Name = "chkSomenteEnviarLoteQuandoNaoHouverPendencias"
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias.Size = New System.Drawing.Size(346, 18)
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias.TabIndex = 12
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias.Text = "Somente Enviar Novo Lote Quando Não Houver Lotes Pendentes "
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias.UseVisualStyleBackColor = True
        Me.chkSomenteEnviarLoteQuandoNaoHouverPendencias.Visible = False
        '
        'ChkEnviarAliquotaIssNoXml
        '
        Me.ChkEnviarAliquotaIssNoXml.AutoSize = True
        Me.ChkEnviarAliquotaIssNoXml.Enabled = False
        Me.ChkEnviarAliquotaIssNoXml.Location = New System.Drawing.Point(3, 123)
        Me.ChkEnviarAliquotaIssNoXml.Name = "ChkEnviarAliquotaIssNoXml"
        Me.ChkEnviarAliquotaIssNoXml.Size = New System.Drawing.Size(159, 18)
        Me.ChkEnviarAliquotaIssNoXml.TabIndex = 27
        Me.ChkEnviarAliquotaIssNoXml.Text = "Enviar Alíquota ISS no XML"
        Me.ChkEnviarAliquotaIssNoXml.UseVisualStyleBackColor = True
        Me.ChkEnviarAliquotaIssNoXml.Visible = False
        '
        'ChkMonitoramentoPrestadoNoEnderecoPrestador
        '
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Enabled = False
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Location = New System.Drawing.Point(3, 195)
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Name = "ChkMonitoramentoPrestadoNoEnderecoPrestador"
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Size = New System.Drawing.Size(456, 20)
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.TabIndex = 5
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Text = "Enviar endereço do prestador como local de prestação para serviço de monitoramento"
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.UseVisualStyleBackColor = True
        Me.ChkMonitoramentoPrestadoNoEnderecoPrestador.Visible = False
        '
        'ChkExibeInstrucaoNormativaRFBInss
        '
        Me.ChkExibeInstrucaoNormativaRFBInss.Enabled = False
        Me.ChkExibeInstrucaoNormativaRFBInss.Location = New System.Drawing.Point(3, 245)
        Me.ChkExibeInstrucaoNormativaRFBInss.Name = "ChkExibeInstrucaoNormativaRFBInss"
        Me.ChkExibeInstrucaoNormativaRFBInss.Size = New System.Drawing.Size(401, 20)
        Me.ChkExibeInstrucaoNormativaRFBInss.TabIndex = 2
        Me.ChkExibeInstrucaoNormativaRFBInss.Text = "Exibir Instrução Normativa INSS da RFB na nota (Serviços 1102 e 1406)"
        Me.ChkExibeInstrucaoNormativaRFBInss.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.ChkExibeInstrucaoNormativaRFBInss.UseVisualStyleBackColor = True
        Me.ChkExibeInstrucaoNormativaRFBInss.Visible = False
        '
        'chkUtilizaLayoutBetha202
        '
        Me.chkUtilizaLayoutBetha202.AutoSize = True
        Me.chkUtilizaLayoutBetha202.Enabled = False
        Me.chkUtilizaLayoutBetha202.Location = New System.Drawing.Point(3, 271)
        Me.chkUtilizaLayoutBetha202.Name = "chkUtilizaLayoutBetha202"
        Me.chkUtilizaLayoutBetha202.Size = New System.Drawing.Size(156, 18)
        Me.chkUtilizaLayoutBetha202.TabIndex = 31
        Me.chkUtilizaLayoutBetha202.Text = "Utiliza Layout Betha v2.02"
        Me.chkUtilizaLayoutBetha202.UseVisualStyleBackColor = True
        Me.chkUtilizaLayoutBetha202.Visible = False
        '
        'ChkEnviarValorLiquidoObservacaoNota
        '
        Me.ChkEnviarValorLiquidoObservacaoNota.AutoSize = True
        Me.ChkEnviarValorLiquidoObservacaoNota.Enabled = False
        Me.ChkEnviarValorLiquidoObservacaoNota.Location = New System.Drawing.Point(3, 319)
        Me.ChkEnviarValorLiquidoObservacaoNota.Name = "ChkEnviarValorLiquidoObservacaoNota"
        Me.ChkEnviarValorLiquidoObservacaoNota.Size = New System.Drawing.Size(241, 18)
        Me.ChkEnviarValorLiquidoObservacaoNota.TabIndex = 41
        Me.ChkEnviarValorLiquidoObservacaoNota.Text = "Enviar Valor Líquido na Observação da Nota"
        Me.ChkEnviarValorLiquidoObservacaoNota.UseVisualStyleBackColor = True
        Me.ChkEnviarValorLiquidoObservacaoNota.Visible = False
        '
        'chkUtilizaCodigoUnidadeServicoPreCadastrada
        '
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada.AutoSize = True
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada.Enabled = False
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada.Location = New System.Drawing.Point(3, 343)
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada.Name = "chkUtilizaCodigoUnidadeServicoPreCadastrada"
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada.Size = New System.Drawing.Size(272, 18)
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada.TabIndex = 40
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada.Text = "Utilizar cód. de unidade de serviço pré-cadastrada"
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada.UseVisualStyleBackColor = True
        Me.chkUtilizaCodigoUnidadeServicoPreCadastrada.Visible = False
        '
        'chkUtilizaSituacaoTributariaPadraoAtendeNet
        '
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet.AutoSize = True
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet.Enabled = False
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet.Location = New System.Drawing.Point(3, 367)
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet.Name = "chkUtilizaSituacaoTributariaPadraoAtendeNet"
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet.Size = New System.Drawing.Size(190, 18)
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet.TabIndex = 38
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet.Text = "Utiliza Situação Tributaria Padrão"
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet.UseVisualStyleBackColor = True
        Me.chkUtilizaSituacaoTributariaPadraoAtendeNet.Visible = False
        '
        'ChkNaoUtilizarValidacaoOptanteSimples
        '
        Me.ChkNaoUtilizarValidacaoOptanteSimples.AutoSize = True
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Enabled = False
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Location = New System.Drawing.Point(3, 391)
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Name = "ChkNaoUtilizarValidacaoOptanteSimples"
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Size = New System.Drawing.Size(220, 18)
        Me.ChkNaoUtilizarValidacaoOptanteSimples.TabIndex = 64
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Text = "Não Utilizar Validação Optante Simples"
        Me.ChkNaoUtilizarValidacaoOptanteSimples.UseVisualStyleBackColor = True
        Me.ChkNaoUtilizarValidacaoOptanteSimples.Visible = False
        '
        'chkEnviarIdentificacaoRPSnoXML
        '
        Me.chkEnviarIdentificacaoRPSnoXML.AutoSize = True
        Me.chkEnviarIdentificacaoRPSnoXML.Enabled = False
        Me.chkEnviarIdentificacaoRPSnoXML.Location = New System.Drawing.Point(3, 415)
        Me.chkEnviarIdentificacaoRPSnoXML.Name = "chkEnviarIdentificacaoRPSnoXML"
        Me.chkEnviarIdentificacaoRPSnoXML.Size = New System.Drawing.Size(196, 18)
        Me.chkEnviarIdentificacaoRPSnoXML.TabIndex = 32
        Me.chkEnviarIdentificacaoRPSnoXML.Text = "Envia identificação do RPS no XML"
        Me.chkEnviarIdentificacaoRPSnoXML.UseVisualStyleBackColor = True
        Me.chkEnviarIdentificacaoRPSnoXML.Visible = False
        '
        'ChkExibirDuplicatasDiscriminacaoServicos
        '
        Me.ChkExibirDuplicatasDiscriminacaoServicos.AutoSize = True
        Me.ChkExibirDuplicatasDiscriminacaoServicos.Enabled = False
        Me.ChkExibirDuplicatasDiscriminacaoServicos.Location = New System.Drawing.Point(3, 439)
        Me.ChkExibirDuplicatasDiscriminacaoServicos.Name = "ChkExibirDuplicatasDiscriminacaoServicos"
        Me.ChkExibirDuplicatasDiscriminacaoServicos.Size = New System.Drawing.Size(226, 18)
        Me.ChkExibirDuplicatasDiscriminacaoServicos.TabIndex = 37
        Me.ChkExibirDuplicatasDiscriminacaoServicos.Text = "Exibir Duplicatas Discriminação Serviços"
        Me.ChkExibirDuplicatasDiscriminacaoServicos.UseVisualStyleBackColor = True
        Me.ChkExibirDuplicatasDiscriminacaoServicos.Visible = False
        '
        'chkExibirValoresDiscriminacaoServicos
        '
        Me.chkExibirValoresDiscriminacaoServicos.AutoSize = True
        Me.chkExibirValoresDiscriminacaoServicos.Enabled = False
        Me.chkExibirValoresDiscriminacaoServicos.Location = New System.Drawing.Point(3, 463)
        Me.chkExibirValoresDiscriminacaoServicos.Name = "chkExibirValoresDiscriminacaoServicos"
        Me.chkExibirValoresDiscriminacaoServicos.Size = New System.Drawing.Size(210, 18)
        Me.chkExibirValoresDiscriminacaoServicos.TabIndex = 36
        Me.chkExibirValoresDiscriminacaoServicos.Text = "Exibir Valores Discriminação Serviços"
        Me.chkExibirValoresDiscriminacaoServicos.UseVisualStyleBackColor = True
        Me.chkExibirValoresDiscriminacaoServicos.Visible = False
        '
        'chkUtilizaAliquotaQuatroCasas
        '
        Me.chkUtilizaAliquotaQuatroCasas.AutoSize = True
        Me.chkUtilizaAliquotaQuatroCasas.Enabled = False
        Me.chkUtilizaAliquotaQuatroCasas.Location = New System.Drawing.Point(3, 487)
        Me.chkUtilizaAliquotaQuatroCasas.Name = "chkUtilizaAliquotaQuatroCasas"
        Me.chkUtilizaAliquotaQuatroCasas.Size = New System.Drawing.Size(247, 18)
        Me.chkUtilizaAliquotaQuatroCasas.TabIndex = 42
        Me.chkUtilizaAliquotaQuatroCasas.Text = "Utilizar Alíquota com Quatro Casas Decimais"
        Me.chkUtilizaAliquotaQuatroCasas.UseVisualStyleBackColor = True
        Me.chkUtilizaAliquotaQuatroCasas.Visible = False
        '
        'chkInformaAliquotaISSEmValorPercentual
        '
        Me.chkInformaAliquotaISSEmValorPercentual.AutoSize = True
        Me.chkInformaAliquotaISSEmValorPercentual.Enabled = False
        Me.chkInformaAliquotaISSEmValorPercentual.Location = New System.Drawing.Point(465, 3)
        Me.chkInformaAliquotaISSEmValorPercentual.Name = "chkInformaAliquotaISSEmValorPercentual"
        Me.chkInformaAliquotaISSEmValorPercentual.Size = New System.Drawing.Size(273, 18)
        Me.chkInformaAliquotaISSEmValorPercentual.TabIndex = 30
        Me.chkInformaAliquotaISSEmValorPercentual.Text = "Informa Aliquota ISS em Valor Percentual (Ex: 5%)"
        Me.chkInformaAliquotaISSEmValorPercentual.UseVisualStyleBackColor = True
        Me.chkInformaAliquotaISSEmValorPercentual.Visible = False
        '
        'ChkEnviaInscricaoEstadual
        '
        Me.ChkEnviaInscricaoEstadual.AutoSize = True
        Me.ChkEnviaInscricaoEstadual.Enabled = False
        Me.ChkEnviaInscricaoEstadual.Location = New System.Drawing.Point(465, 27)
        Me.ChkEnviaInscricaoEstadual.Name = "ChkEnviaInscricaoEstadual"
        Me.ChkEnviaInscricaoEstadual.Size = New System.Drawing.Size(130, 18)
        Me.ChkEnviaInscricaoEstadual.TabIndex = 43
        Me.ChkEnviaInscricaoEstadual.Text = "Enviar IE do Tomador"
        Me.ChkEnviaInscricaoEstadual.UseVisualStyleBackColor = True
        Me.ChkEnviaInscricaoEstadual.Visible = False
        '
        'chkInfiscEnviaTagCobranca
        '
        Me.chkInfiscEnviaTagCobranca.AutoSize = True
        Me.chkInfiscEnviaTagCobranca.Enabled = False
        Me.chkInfiscEnviaTagCobranca.Location = New System.Drawing.Point(465, 51)
        Me.chkInfiscEnviaTagCobranca.Name = "chkInfiscEnviaTagCobranca"
        Me.chkInfiscEnviaTagCobranca.Size = New System.Drawing.Size(128, 18)
        Me.chkInfiscEnviaTagCobranca.TabIndex = 44
        Me.chkInfiscEnviaTagCobranca.Text = "Enviar TAG Cobrança"
        Me.chkInfiscEnviaTagCobranca.UseVisualStyleBackColor = True
        Me.chkInfiscEnviaTagCobranca.Visible = False
        '
        'ChkSempreEnviarMensagemRetencaoISS
        '
        Me.ChkSempreEnviarMensagemRetencaoISS.AutoSize = True
        Me.ChkSempreEnviarMensagemRetencaoISS.Enabled = False
        Me.ChkSempreEnviarMensagemRetencaoISS.Location = New System.Drawing.Point(465, 75)
        Me.ChkSempreEnviarMensagemRetencaoISS.Name = "ChkSempreEnviarMensagemRetencaoISS"
        Me.ChkSempreEnviarMensagemRetencaoISS.Size = New System.Drawing.Size(250, 18)
        Me.ChkSempreEnviarMensagemRetencaoISS.TabIndex = 46
        Me.ChkSempreEnviarMensagemRetencaoISS.Text = "Sempre enviar mensagem da retenção de ISS"
        Me.ChkSempreEnviarMensagemRetencaoISS.UseVisualStyleBackColor = True
        Me.ChkSempreEnviarMensagemRetencaoISS.Visible = False
        '
        'chkEnviaCSTConfigurada
        '
        Me.chkEnviaCSTConfigurada.AutoSize = True
        Me.chkEnviaCSTConfigurada.Enabled = False
        Me.chkEnviaCSTConfigurada.Location = New System.Drawing.Point(465, 99)
        Me.chkEnviaCSTConfigurada.Name = "chkEnviaCSTConfigurada"
        Me.chkEnviaCSTConfigurada.Size = New System.Drawing.Size(140, 18)
        Me.chkEnviaCSTConfigurada.TabIndex = 45
        Me.chkEnviaCSTConfigurada.Text = "Enviar CST Configurada"
        Me.chkEnviaCSTConfigurada.UseVisualStyleBackColor = True
        Me.chkEnviaCSTConfigurada.Visible = False
        '
        'ChkEnviarValorNotaTagFatura
        '
        Me.ChkEnviarValorNotaTagFatura.AutoSize = True
        Me.ChkEnviarValorNotaTagFatura.Enabled = False
        Me.ChkEnviarValorNotaTagFatura.Location = New System.Drawing.Point(465, 123)
        Me.ChkEnviarValorNotaTagFatura.Name = "ChkEnviarValorNotaTagFatura"
        Me.ChkEnviarValorNotaTagFatura.Size = New System.Drawing.Size(192, 18)
        Me.ChkEnviarValorNotaTagFatura.TabIndex = 49
        Me.ChkEnviarValorNotaTagFatura.Text = "Enviar valor da nota na tag fatura"
        Me.ChkEnviarValorNotaTagFatura.UseVisualStyleBackColor = True
        Me.ChkEnviarValorNotaTagFatura.Visible = False
        '
        'ChkEnviarApenasServicosAdicionais
        '
        Me.ChkEnviarApenasServicosAdicionais.AutoSize = True
        Me.ChkEnviarApenasServicosAdicionais.Enabled = False
        Me.ChkEnviarApenasServicosAdicionais.Location = New System.Drawing.Point(465, 147)
        Me.ChkEnviarApenasServicosAdicionais.Name = "ChkEnviarApenasServicosAdicionais"
        Me.ChkEnviarApenasServicosAdicionais.Size = New System.Drawing.Size(190, 18)
        Me.ChkEnviarApenasServicosAdicionais.TabIndex = 48
        Me.ChkEnviarApenasServicosAdicionais.Text = "Enviar apenas serviços adicionais"
        Me.ChkEnviarApenasServicosAdicionais.UseVisualStyleBackColor = True
        Me.ChkEnviarApenasServicosAdicionais.Visible = False
        '
        'chkEnviarTagFatura
        '
        Me.chkEnviarTagFatura.AutoSize = True
        Me.chkEnviarTagFatura.Enabled = False
        Me.chkEnviarTagFatura.Location = New System.Drawing.Point(465, 171)
        Me.chkEnviarTagFatura.Name = "chkEnviarTagFatura"
        Me.chkEnviarTagFatura.Size = New System.Drawing.Size(115, 18)
        Me.chkEnviarTagFatura.TabIndex = 47
        Me.chkEnviarTagFatura.Text = "Enviar TAG Fatura"
        Me.chkEnviarTagFatura.UseVisualStyleBackColor = True
        Me.chkEnviarTagFatura.Visible = False
        '
        'ChkSeparaServicosAgrupados
        '
        Me.ChkSeparaServicosAgrupados.Enabled = False
        Me.ChkSeparaServicosAgrupados.Location = New System.Drawing.Point(465, 195)
        Me.ChkSeparaServicosAgrupados.Name = "ChkSeparaServicosAgrupados"
        Me.ChkSeparaServicosAgrupados.Size = New System.Drawing.Size(167, 18)
        Me.ChkSeparaServicosAgrupados.TabIndex = 4
        Me.ChkSeparaServicosAgrupados.Text = "Separar Serviços Agrupados"
        Me.ChkSeparaServicosAgrupados.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.ChkSeparaServicosAgrupados.UseVisualStyleBackColor = True
        Me.ChkSeparaServicosAgrupados.Visible = False
        '
        'ChkExportaServicoPrestadoIssNet
        '
        Me.ChkExportaServicoPrestadoIssNet.AutoSize = True
        Me.ChkExportaServicoPrestadoIssNet.Enabled = False
        Me.ChkExportaServicoPrestadoIssNet.Location = New System.Drawing.Point(465, 219)
        Me.ChkExportaServicoPrestadoIssNet.Name = "ChkExportaServicoPrestadoIssNet"
        Me.ChkExportaServicoPrestadoIssNet.Size = New System.Drawing.Size(273, 18)
        Me.ChkExportaServicoPrestadoIssNet.TabIndex = 0
        Me.ChkExportaServicoPrestadoIssNet.Text = "Exporta Serviços Prestados para o Sistema ISS.net"
        Me.ChkExportaServicoPrestadoIssNet.UseVisualStyleBackColor = True
        Me.ChkExportaServicoPrestadoIssNet.Visible = False
        '
        'ChkRegimeISSHomologado
        '
        Me.ChkRegimeISSHomologado.AutoSize = True
        Me.ChkRegimeISSHomologado.Enabled = False
        Me.ChkRegimeISSHomologado.Location = New System.Drawing.Point(465, 243)
        Me.ChkRegimeISSHomologado.Name = "ChkRegimeISSHomologado"
        Me.ChkRegimeISSHomologado.Size = New System.Drawing.Size(275, 18)
        Me.ChkRegimeISSHomologado.TabIndex = 57
        Me.ChkRegimeISSHomologado.Text = "Simples Nacional com Regime de ISS Homologado"
        Me.ChkRegimeISSHomologado.UseVisualStyleBackColor = True
        Me.ChkRegimeISSHomologado.Visible = False
        '
        'ChkEnviarTextoDadosRPS
        '
        Me.ChkEnviarTextoDadosRPS.AutoSize = True
        Me.ChkEnviarTextoDadosRPS.Enabled = False
        Me.ChkEnviarTextoDadosRPS.Location = New System.Drawing.Point(465, 291)
        Me.ChkEnviarTextoDadosRPS.Name = "ChkEnviarTextoDadosRPS"
        Me.ChkEnviarTextoDadosRPS.Size = New System.Drawing.Size(143, 18)
        Me.ChkEnviarTextoDadosRPS.TabIndex = 62
        Me.ChkEnviarTextoDadosRPS.Text = "Enviar Texto Dados RPS"
        Me.ChkEnviarTextoDadosRPS.UseVisualStyleBackColor = True
        Me.ChkEnviarTextoDadosRPS.Visible = False
        '
        'ChkEnviaValorAliquotaISSConformeTelaPrincipal
        '
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal.AutoSize = True
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal.Enabled = False
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal.Location = New System.Drawing.Point(465, 315)
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal.Name = "ChkEnviaValorAliquotaISSConformeTelaPrincipal"
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal.Size = New System.Drawing.Size(345, 18)
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal.TabIndex = 59
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal.Text = "Envia Valor e Alíquota ISS conforme parâmetros da Tela Principal"
    End Sub

End Class
End Namespace
