Namespace Forms
Partial Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim Resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfiguracoesNFSe))
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal.UseVisualStyleBackColor = True
        Me.ChkEnviaValorAliquotaISSConformeTelaPrincipal.Visible = False
        '
        'ChkEnviarAliquotaISSGeracaoLote
        '
        Me.ChkEnviarAliquotaISSGeracaoLote.AutoSize = True
        Me.ChkEnviarAliquotaISSGeracaoLote.Enabled = False
        Me.ChkEnviarAliquotaISSGeracaoLote.Location = New System.Drawing.Point(465, 339)
        Me.ChkEnviarAliquotaISSGeracaoLote.Name = "ChkEnviarAliquotaISSGeracaoLote"
        Me.ChkEnviarAliquotaISSGeracaoLote.Size = New System.Drawing.Size(217, 18)
        Me.ChkEnviarAliquotaISSGeracaoLote.TabIndex = 61
        Me.ChkEnviarAliquotaISSGeracaoLote.Text = "Enviar Alíquota ISS na Geração do Lote"
        Me.ChkEnviarAliquotaISSGeracaoLote.UseVisualStyleBackColor = True
        Me.ChkEnviarAliquotaISSGeracaoLote.Visible = False
        '
        'ChkEnviarAliquotaIssComoPadrao
        '
        Me.ChkEnviarAliquotaIssComoPadrao.AutoSize = True
        Me.ChkEnviarAliquotaIssComoPadrao.Enabled = False
        Me.ChkEnviarAliquotaIssComoPadrao.Location = New System.Drawing.Point(465, 363)
        Me.ChkEnviarAliquotaIssComoPadrao.Name = "ChkEnviarAliquotaIssComoPadrao"
        Me.ChkEnviarAliquotaIssComoPadrao.Size = New System.Drawing.Size(186, 18)
        Me.ChkEnviarAliquotaIssComoPadrao.TabIndex = 58
        Me.ChkEnviarAliquotaIssComoPadrao.Text = "Enviar Alíquota ISS como padrão"
        Me.ChkEnviarAliquotaIssComoPadrao.UseVisualStyleBackColor = True
        Me.ChkEnviarAliquotaIssComoPadrao.Visible = False
        '
        'ChkEnviarIE
        '
        Me.ChkEnviarIE.AutoSize = True
        Me.ChkEnviarIE.Enabled = False
        Me.ChkEnviarIE.Location = New System.Drawing.Point(465, 387)
        Me.ChkEnviarIE.Name = "ChkEnviarIE"
        Me.ChkEnviarIE.Size = New System.Drawing.Size(148, 18)
        Me.ChkEnviarIE.TabIndex = 0
        Me.ChkEnviarIE.Text = "Enviar Inscrição Estadual"
        Me.ChkEnviarIE.UseVisualStyleBackColor = True
        Me.ChkEnviarIE.Visible = False
        '
        'ChkUtilizaRpsPrefeituraParaCancelamento
        '
        Me.ChkUtilizaRpsPrefeituraParaCancelamento.AutoSize = True
        Me.ChkUtilizaRpsPrefeituraParaCancelamento.Enabled = False
        Me.ChkUtilizaRpsPrefeituraParaCancelamento.Location = New System.Drawing.Point(465, 411)
        Me.ChkUtilizaRpsPrefeituraParaCancelamento.Name = "ChkUtilizaRpsPrefeituraParaCancelamento"
        Me.ChkUtilizaRpsPrefeituraParaCancelamento.Size = New System.Drawing.Size(278, 18)
        Me.ChkUtilizaRpsPrefeituraParaCancelamento.TabIndex = 56
        Me.ChkUtilizaRpsPrefeituraParaCancelamento.Text = "Usa RPS Prefeitura para pesquisa no Cancelamento"
        Me.ChkUtilizaRpsPrefeituraParaCancelamento.UseVisualStyleBackColor = True
        Me.ChkUtilizaRpsPrefeituraParaCancelamento.Visible = False
        '
        'ChkEnviarServicoDescricaoItemNota
        '
        Me.ChkEnviarServicoDescricaoItemNota.AutoSize = True
        Me.ChkEnviarServicoDescricaoItemNota.Enabled = False
        Me.ChkEnviarServicoDescricaoItemNota.Location = New System.Drawing.Point(465, 435)
        Me.ChkEnviarServicoDescricaoItemNota.Name = "ChkEnviarServicoDescricaoItemNota"
        Me.ChkEnviarServicoDescricaoItemNota.Size = New System.Drawing.Size(243, 18)
        Me.ChkEnviarServicoDescricaoItemNota.TabIndex = 1
        Me.ChkEnviarServicoDescricaoItemNota.Text = "Enviar serviço na descrição do item da nota "
        Me.ChkEnviarServicoDescricaoItemNota.UseVisualStyleBackColor = True
        Me.ChkEnviarServicoDescricaoItemNota.Visible = False
        '
        'ChkNaoInformarIMCancelamento
        '
        Me.ChkNaoInformarIMCancelamento.AutoSize = True
        Me.ChkNaoInformarIMCancelamento.Enabled = False
        Me.ChkNaoInformarIMCancelamento.Location = New System.Drawing.Point(465, 459)
        Me.ChkNaoInformarIMCancelamento.Name = "ChkNaoInformarIMCancelamento"
        Me.ChkNaoInformarIMCancelamento.Size = New System.Drawing.Size(196, 18)
        Me.ChkNaoInformarIMCancelamento.TabIndex = 1
        Me.ChkNaoInformarIMCancelamento.Text = "Não Informar IM no Cancelamento"
        Me.ChkNaoInformarIMCancelamento.UseVisualStyleBackColor = True
        Me.ChkNaoInformarIMCancelamento.Visible = False
        '
        'gbxSerieAutorizada
        '
        Me.gbxSerieAutorizada.Controls.Add(Me.TxtSerieAutorizada)
        Me.gbxSerieAutorizada.Controls.Add(Me.Label10)
        Me.gbxSerieAutorizada.Enabled = False
        Me.gbxSerieAutorizada.Location = New System.Drawing.Point(816, 3)
        Me.gbxSerieAutorizada.Name = "gbxSerieAutorizada"
        Me.gbxSerieAutorizada.Size = New System.Drawing.Size(187, 49)
        Me.gbxSerieAutorizada.TabIndex = 9
        Me.gbxSerieAutorizada.TabStop = False
        Me.gbxSerieAutorizada.Visible = False
        '
        'TxtSerieAutorizada
        '
        Me.TxtSerieAutorizada.Location = New System.Drawing.Point(97, 13)
        Me.TxtSerieAutorizada.MaxLength = 5
        Me.TxtSerieAutorizada.Name = "TxtSerieAutorizada"
        Me.TxtSerieAutorizada.Size = New System.Drawing.Size(79, 22)
        Me.TxtSerieAutorizada.TabIndex = 280
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(0, 17)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(91, 14)
        Me.Label10.TabIndex = 279
        Me.Label10.Text = "Série Autorizada:"
        '
        'gbxIdEntidade
        '
        Me.gbxIdEntidade.Controls.Add(Me.TxtIdEntidade)
        Me.gbxIdEntidade.Controls.Add(Me.LblIdEntidade)
        Me.gbxIdEntidade.Enabled = False
        Me.gbxIdEntidade.Location = New System.Drawing.Point(816, 58)
        Me.gbxIdEntidade.Name = "gbxIdEntidade"
        Me.gbxIdEntidade.Size = New System.Drawing.Size(148, 49)
        Me.gbxIdEntidade.TabIndex = 7
        Me.gbxIdEntidade.TabStop = False
        Me.gbxIdEntidade.Visible = False
        '
        'LblIdEntidade
        '
        Me.LblIdEntidade.AutoSize = True
        Me.LblIdEntidade.Location = New System.Drawing.Point(3, 20)
        Me.LblIdEntidade.Name = "LblIdEntidade"
        Me.LblIdEntidade.Size = New System.Drawing.Size(67, 14)
        Me.LblIdEntidade.TabIndex = 2
        Me.LblIdEntidade.Text = "ID Entidade:"
        '
        'GbxRegApTribSN
        '
        Me.GbxRegApTribSN.Controls.Add(Me.lblRegApTribSN)
        Me.GbxRegApTribSN.Controls.Add(Me.CbxRegApTribSN)
        Me.GbxRegApTribSN.Enabled = False
        Me.GbxRegApTribSN.Location = New System.Drawing.Point(816, 113)
        Me.GbxRegApTribSN.Name = "GbxRegApTribSN"
        Me.GbxRegApTribSN.Size = New System.Drawing.Size(640, 56)
        Me.GbxRegApTribSN.TabIndex = 25
        Me.GbxRegApTribSN.TabStop = False
        Me.GbxRegApTribSN.Visible = False
        '
        'lblRegApTribSN
        '
        Me.lblRegApTribSN.AutoSize = True
        Me.lblRegApTribSN.Location = New System.Drawing.Point(4, 21)
        Me.lblRegApTribSN.Name = "lblRegApTribSN"
        Me.lblRegApTribSN.Size = New System.Drawing.Size(74, 14)
        Me.lblRegApTribSN.TabIndex = 8
        Me.lblRegApTribSN.Text = "RegApTribSN:"
        '
        'CbxRegApTribSN
        '
        Me.CbxRegApTribSN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxRegApTribSN.FormattingEnabled = True
        Me.CbxRegApTribSN.Location = New System.Drawing.Point(84, 21)
        Me.CbxRegApTribSN.Name = "CbxRegApTribSN"
        Me.CbxRegApTribSN.Size = New System.Drawing.Size(546, 22)
        Me.CbxRegApTribSN.TabIndex = 7
        '
        'GbxDataAdesaoSN
        '
        Me.GbxDataAdesaoSN.Controls.Add(Me.dtpDataAdesaoSimplesNacional)
        Me.GbxDataAdesaoSN.Controls.Add(Me.lblDataAdesaoSimplesNacional)
        Me.GbxDataAdesaoSN.Enabled = False
        Me.GbxDataAdesaoSN.Location = New System.Drawing.Point(816, 175)
        Me.GbxDataAdesaoSN.Name = "GbxDataAdesaoSN"
        Me.GbxDataAdesaoSN.Size = New System.Drawing.Size(288, 49)
        Me.GbxDataAdesaoSN.TabIndex = 28
        Me.GbxDataAdesaoSN.TabStop = False
        Me.GbxDataAdesaoSN.Visible = False
        '
        'dtpDataAdesaoSimplesNacional
        '
        Me.dtpDataAdesaoSimplesNacional.CustomFormat = "dd/MM/yyyy"
        Me.dtpDataAdesaoSimplesNacional.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDataAdesaoSimplesNacional.Location = New System.Drawing.Point(173, 14)
        Me.dtpDataAdesaoSimplesNacional.Name = "dtpDataAdesaoSimplesNacional"
        Me.dtpDataAdesaoSimplesNacional.Size = New System.Drawing.Size(105, 22)
        Me.dtpDataAdesaoSimplesNacional.TabIndex = 4
        '
        'lblDataAdesaoSimplesNacional
        '
        Me.lblDataAdesaoSimplesNacional.AutoSize = True
        Me.lblDataAdesaoSimplesNacional.Location = New System.Drawing.Point(6, 16)
        Me.lblDataAdesaoSimplesNacional.Name = "lblDataAdesaoSimplesNacional"
        Me.lblDataAdesaoSimplesNacional.Size = New System.Drawing.Size(161, 14)
        Me.lblDataAdesaoSimplesNacional.TabIndex = 0
        Me.lblDataAdesaoSimplesNacional.Text = "Data Adesão Simples Nacional:"
        '
        'GbxAliquotaSN
        '
        Me.GbxAliquotaSN.Controls.Add(Me.txtAliquotaSimplesNacional)
        Me.GbxAliquotaSN.Controls.Add(Me.lblAliquotaSimplesNacional)
        Me.GbxAliquotaSN.Enabled = False
        Me.GbxAliquotaSN.Location = New System.Drawing.Point(816, 230)
        Me.GbxAliquotaSN.Name = "GbxAliquotaSN"
        Me.GbxAliquotaSN.Size = New System.Drawing.Size(288, 49)
        Me.GbxAliquotaSN.TabIndex = 29
        Me.GbxAliquotaSN.TabStop = False
        Me.GbxAliquotaSN.Visible = False
        '
        'txtAliquotaSimplesNacional
        '
        Me.txtAliquotaSimplesNacional.DecimalPlaces = 4
        Me.txtAliquotaSimplesNacional.Location = New System.Drawing.Point(149, 18)
        Me.txtAliquotaSimplesNacional.Maximum = New Decimal(New Integer() {276447232, 23283, 0, 0})
        Me.txtAliquotaSimplesNacional.Name = "txtAliquotaSimplesNacional"
        Me.txtAliquotaSimplesNacional.Size = New System.Drawing.Size(127, 22)
        Me.txtAliquotaSimplesNacional.TabIndex = 6
        Me.txtAliquotaSimplesNacional.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblAliquotaSimplesNacional
        '
        Me.lblAliquotaSimplesNacional.AutoSize = True
        Me.lblAliquotaSimplesNacional.Location = New System.Drawing.Point(4, 18)
        Me.lblAliquotaSimplesNacional.Name = "lblAliquotaSimplesNacional"
        Me.lblAliquotaSimplesNacional.Size = New System.Drawing.Size(139, 14)
        Me.lblAliquotaSimplesNacional.TabIndex = 5
        Me.lblAliquotaSimplesNacional.Text = "Alíquota Simples Nacional:"
        '
        'GbxReceitaBruta
        '
        Me.GbxReceitaBruta.Controls.Add(Me.txtReceitaBrutaPrefeitura)
        Me.GbxReceitaBruta.Controls.Add(Me.Label1)
        Me.GbxReceitaBruta.Enabled = False
        Me.GbxReceitaBruta.Location = New System.Drawing.Point(816, 285)
        Me.GbxReceitaBruta.Name = "GbxReceitaBruta"
        Me.GbxReceitaBruta.Size = New System.Drawing.Size(205, 49)
        Me.GbxReceitaBruta.TabIndex = 33
        Me.GbxReceitaBruta.TabStop = False
        Me.GbxReceitaBruta.Visible = False
        '
        'txtReceitaBrutaPrefeitura
        '
        Me.txtReceitaBrutaPrefeitura.DecimalPlaces = 2
        Me.txtReceitaBrutaPrefeitura.Location = New System.Drawing.Point(84, 14)
        Me.txtReceitaBrutaPrefeitura.Maximum = New Decimal(New Integer() {276447232, 23283, 0, 0})
        Me.txtReceitaBrutaPrefeitura.Name = "txtReceitaBrutaPrefeitura"
        Me.txtReceitaBrutaPrefeitura.Size = New System.Drawing.Size(109, 22)
        Me.txtReceitaBrutaPrefeitura.TabIndex = 0
        Me.txtReceitaBrutaPrefeitura.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 14)
        Me.Label1.TabIndex = 276
        Me.Label1.Text = "Receita Bruta:"
        '
        'GbxAnexo
        '
        Me.GbxAnexo.Controls.Add(Me.txtAnexoPrefeitura)
        Me.GbxAnexo.Controls.Add(Me.Label2)
        Me.GbxAnexo.Enabled = False
        Me.GbxAnexo.Location = New System.Drawing.Point(816, 340)
        Me.GbxAnexo.Name = "GbxAnexo"
        Me.GbxAnexo.Size = New System.Drawing.Size(222, 47)
        Me.GbxAnexo.TabIndex = 34
        Me.GbxAnexo.TabStop = False
        Me.GbxAnexo.Visible = False
        '
        'txtAnexoPrefeitura
        '
        Me.txtAnexoPrefeitura.Location = New System.Drawing.Point(54, 15)
        Me.txtAnexoPrefeitura.Name = "txtAnexoPrefeitura"
        Me.txtAnexoPrefeitura.Size = New System.Drawing.Size(159, 22)
        Me.txtAnexoPrefeitura.TabIndex = 279
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 14)
        Me.Label2.TabIndex = 280
        Me.Label2.Text = "Anexo:"
        '
        'GbxDataInicioAtividade
        '
        Me.GbxDataInicioAtividade.Controls.Add(Me.dtDataInicioAtividadesPrefeitura)
        Me.GbxDataInicioAtividade.Controls.Add(Me.Label4)
        Me.GbxDataInicioAtividade.Enabled = False
        Me.GbxDataInicioAtividade.Location = New System.Drawing.Point(816, 393)
        Me.GbxDataInicioAtividade.Name = "GbxDataInicioAtividade"
        Me.GbxDataInicioAtividade.Size = New System.Drawing.Size(285, 47)
        Me.GbxDataInicioAtividade.TabIndex = 35
        Me.GbxDataInicioAtividade.TabStop = False
        Me.GbxDataInicioAtividade.Visible = False
        '
        'dtDataInicioAtividadesPrefeitura
        '
        Me.dtDataInicioAtividadesPrefeitura.CustomFormat = "dd/MM/yyyy"
        Me.dtDataInicioAtividadesPrefeitura.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtDataInicioAtividadesPrefeitura.Location = New System.Drawing.Point(122, 14)
        Me.dtDataInicioAtividadesPrefeitura.Name = "dtDataInicioAtividadesPrefeitura"
        Me.dtDataInicioAtividadesPrefeitura.Size = New System.Drawing.Size(157, 22)
        Me.dtDataInicioAtividadesPrefeitura.TabIndex = 281
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(113, 14)
        Me.Label4.TabIndex = 282
        Me.Label4.Text = "Data Inicio Atividade:"
        '
        'GbxTokenAcesso
        '
        Me.GbxTokenAcesso.Controls.Add(Me.TxtD2tiTokenEmissaoNFSe)
        Me.GbxTokenAcesso.Controls.Add(Me.Label9)
        Me.GbxTokenAcesso.Enabled = False
        Me.GbxTokenAcesso.Location = New System.Drawing.Point(816, 446)
        Me.GbxTokenAcesso.Name = "GbxTokenAcesso"
        Me.GbxTokenAcesso.Size = New System.Drawing.Size(552, 45)
        Me.GbxTokenAcesso.TabIndex = 50
        Me.GbxTokenAcesso.TabStop = False
        Me.GbxTokenAcesso.Visible = False
        '
        'TxtD2tiTokenEmissaoNFSe
        '
        Me.TxtD2tiTokenEmissaoNFSe.Location = New System.Drawing.Point(114, 17)
        Me.TxtD2tiTokenEmissaoNFSe.Name = "TxtD2tiTokenEmissaoNFSe"
        Me.TxtD2tiTokenEmissaoNFSe.Size = New System.Drawing.Size(432, 22)
        Me.TxtD2tiTokenEmissaoNFSe.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 17)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(109, 14)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Token Acesso NFS-e:"
        '
        'GbxChaveAutenticacao
        '
        Me.GbxChaveAutenticacao.Controls.Add(Me.txtChaveAutenticacao)
        Me.GbxChaveAutenticacao.Controls.Add(Me.Label6)
        Me.GbxChaveAutenticacao.Enabled = False
        Me.GbxChaveAutenticacao.Location = New System.Drawing.Point(1462, 3)
        Me.GbxChaveAutenticacao.Name = "GbxChaveAutenticacao"
        Me.GbxChaveAutenticacao.Size = New System.Drawing.Size(552, 45)
        Me.GbxChaveAutenticacao.TabIndex = 51
        Me.GbxChaveAutenticacao.TabStop = False
        Me.GbxChaveAutenticacao.Visible = False
        '
        'txtChaveAutenticacao
        '
        Me.txtChaveAutenticacao.Enabled = False
        Me.txtChaveAutenticacao.Location = New System.Drawing.Point(131, 17)
        Me.txtChaveAutenticacao.Name = "txtChaveAutenticacao"
        Me.txtChaveAutenticacao.Size = New System.Drawing.Size(415, 22)
        Me.txtChaveAutenticacao.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(122, 14)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Chave de Autenticação:"
        '
        'GbxCnpjRemetente
        '
        Me.GbxCnpjRemetente.Controls.Add(Me.TxtCnpjRemetenteDsf)
        Me.GbxCnpjRemetente.Controls.Add(Me.Label12)
        Me.GbxCnpjRemetente.Enabled = False
        Me.GbxCnpjRemetente.Location = New System.Drawing.Point(1462, 54)
        Me.GbxCnpjRemetente.Name = "GbxCnpjRemetente"
        Me.GbxCnpjRemetente.Size = New System.Drawing.Size(321, 48)
        Me.GbxCnpjRemetente.TabIndex = 52
        Me.GbxCnpjRemetente.TabStop = False
        Me.GbxCnpjRemetente.Visible = False
        '
        'TxtCnpjRemetenteDsf
        '
        Me.TxtCnpjRemetenteDsf.Location = New System.Drawing.Point(146, 18)
        Me.TxtCnpjRemetenteDsf.Mask = "00000000/0000-00"
        Me.TxtCnpjRemetenteDsf.Name = "TxtCnpjRemetenteDsf"
        Me.TxtCnpjRemetenteDsf.Size = New System.Drawing.Size(161, 22)
        Me.TxtCnpjRemetenteDsf.TabIndex = 0
        Me.TxtCnpjRemetenteDsf.TabStop = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(3, 18)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(137, 14)
        Me.Label12.TabIndex = 3
        Me.Label12.Text = "CNPJ Empresa Remetente:"
        '
        'GbxModeloDoc
        '
        Me.GbxModeloDoc.Controls.Add(Me.Label11)
        Me.GbxModeloDoc.Controls.Add(Me.CbxModeloDocumentoExportaIssNet)
        Me.GbxModeloDoc.Enabled = False
        Me.GbxModeloDoc.Location = New System.Drawing.Point(1462, 108)
        Me.GbxModeloDoc.Name = "GbxModeloDoc"
        Me.GbxModeloDoc.Size = New System.Drawing.Size(358, 48)
        Me.GbxModeloDoc.TabIndex = 53
        Me.GbxModeloDoc.TabStop = False
        Me.GbxModeloDoc.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 18)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(69, 14)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Modelo Doc."
        '
        'CbxModeloDocumentoExportaIssNet
        '
        Me.CbxModeloDocumentoExportaIssNet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxModeloDocumentoExportaIssNet.FormattingEnabled = True
        Me.CbxModeloDocumentoExportaIssNet.Location = New System.Drawing.Point(81, 15)
        Me.CbxModeloDocumentoExportaIssNet.Name = "CbxModeloDocumentoExportaIssNet"
        Me.CbxModeloDocumentoExportaIssNet.Size = New System.Drawing.Size(270, 22)
        Me.CbxModeloDocumentoExportaIssNet.TabIndex = 1
        '
        'GbxTipoEnquadramento
        '
        Me.GbxTipoEnquadramento.Controls.Add(Me.LblTipoEnquadramento)
        Me.GbxTipoEnquadramento.Controls.Add(Me.CbxTipoEnquadramento)
        Me.GbxTipoEnquadramento.Enabled = False
        Me.GbxTipoEnquadramento.Location = New System.Drawing.Point(1462, 162)
        Me.GbxTipoEnquadramento.Name = "GbxTipoEnquadramento"
        Me.GbxTipoEnquadramento.Size = New System.Drawing.Size(307, 45)
        Me.GbxTipoEnquadramento.TabIndex = 54
        Me.GbxTipoEnquadramento.TabStop = False
        Me.GbxTipoEnquadramento.Visible = False
        '
        'LblTipoEnquadramento
        '
        Me.LblTipoEnquadramento.AutoSize = True
        Me.LblTipoEnquadramento.Location = New System.Drawing.Point(6, 18)
        Me.LblTipoEnquadramento.Name = "LblTipoEnquadramento"
        Me.LblTipoEnquadramento.Size = New System.Drawing.Size(127, 14)
        Me.LblTipoEnquadramento.TabIndex = 2
        Me.LblTipoEnquadramento.Text = "Tipo de enquadramento:"
        '
        'CbxTipoEnquadramento
        '
        Me.CbxTipoEnquadramento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxTipoEnquadramento.FormattingEnabled = True
        Me.CbxTipoEnquadramento.Location = New System.Drawing.Point(139, 15)
        Me.CbxTipoEnquadramento.Name = "CbxTipoEnquadramento"
        Me.CbxTipoEnquadramento.Size = New System.Drawing.Size(155, 22)
        Me.CbxTipoEnquadramento.TabIndex = 0
        '
        'GbxTipoRecolhimentoIss
        '
        Me.GbxTipoRecolhimentoIss.Controls.Add(Me.Label15)
        Me.GbxTipoRecolhimentoIss.Controls.Add(Me.CbxTipoRecolhimentoISS)
        Me.GbxTipoRecolhimentoIss.Enabled = False
        Me.GbxTipoRecolhimentoIss.Location = New System.Drawing.Point(1462, 213)
        Me.GbxTipoRecolhimentoIss.Name = "GbxTipoRecolhimentoIss"
        Me.GbxTipoRecolhimentoIss.Size = New System.Drawing.Size(319, 45)
        Me.GbxTipoRecolhimentoIss.TabIndex = 55
        Me.GbxTipoRecolhimentoIss.TabStop = False
        Me.GbxTipoRecolhimentoIss.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 18)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(147, 14)
        Me.Label15.TabIndex = 5
        Me.Label15.Text = "Tipo de recolhimento do ISS:"
        '
        'CbxTipoRecolhimentoISS
        '
        Me.CbxTipoRecolhimentoISS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxTipoRecolhimentoISS.FormattingEnabled = True
        Me.CbxTipoRecolhimentoISS.Location = New System.Drawing.Point(154, 15)
        Me.CbxTipoRecolhimentoISS.Name = "CbxTipoRecolhimentoISS"
        Me.CbxTipoRecolhimentoISS.Size = New System.Drawing.Size(155, 22)
        Me.CbxTipoRecolhimentoISS.TabIndex = 4
        '
        'GbxCasasDecimaisAliquota
        '
        Me.GbxCasasDecimaisAliquota.Controls.Add(Me.Label18)
        Me.GbxCasasDecimaisAliquota.Controls.Add(Me.CbxAliquotaEtheriumtech)
        Me.GbxCasasDecimaisAliquota.Enabled = False
        Me.GbxCasasDecimaisAliquota.Location = New System.Drawing.Point(1462, 264)
        Me.GbxCasasDecimaisAliquota.Name = "GbxCasasDecimaisAliquota"
        Me.GbxCasasDecimaisAliquota.Size = New System.Drawing.Size(247, 46)
        Me.GbxCasasDecimaisAliquota.TabIndex = 63
        Me.GbxCasasDecimaisAliquota.TabStop = False
        Me.GbxCasasDecimaisAliquota.Visible = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(0, 18)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(131, 14)
        Me.Label18.TabIndex = 4
        Me.Label18.Text = "Casas Decimais Alíquota:"
        '
        'CbxAliquotaEtheriumtech
        '
        Me.CbxAliquotaEtheriumtech.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CbxAliquotaEtheriumtech.FormattingEnabled = True
        Me.CbxAliquotaEtheriumtech.Location = New System.Drawing.Point(131, 15)
        Me.CbxAliquotaEtheriumtech.Name = "CbxAliquotaEtheriumtech"
        Me.CbxAliquotaEtheriumtech.Size = New System.Drawing.Size(109, 22)
        Me.CbxAliquotaEtheriumtech.TabIndex = 2
        '
        'pnlChave
        '
        Me.pnlChave.Controls.Add(Me.btnCadastrarEmpresa)
        Me.pnlChave.Controls.Add(Me.btnCancelarCadastro)
        Me.pnlChave.Controls.Add(Me.cbxSelecionarEmpresa)
        Me.pnlChave.Controls.Add(Me.lbEmpresa)
        Me.pnlChave.Controls.Add(Me.txtChave)
        Me.pnlChave.Controls.Add(Me.lbChave)
        Me.pnlChave.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlChave.Location = New System.Drawing.Point(2, 2)
        Me.pnlChave.Name = "pnlChave"
        Me.pnlChave.Size = New System.Drawing.Size(1004, 86)
        Me.pnlChave.TabIndex = 0
        '
        'btnCadastrarEmpresa
        '
        Me.btnCadastrarEmpresa.AutoEllipsis = True
        Me.btnCadastrarEmpresa.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCadastrarEmpresa.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnCadastrarEmpresa.Image = My.Resources.Resources.Icon_Add
        Me.btnCadastrarEmpresa.Location = New System.Drawing.Point(3, 54)
        Me.btnCadastrarEmpresa.Name = "btnCadastrarEmpresa"
        Me.btnCadastrarEmpresa.Size = New System.Drawing.Size(95, 26)
        Me.btnCadastrarEmpresa.TabIndex = 33
        Me.btnCadastrarEmpresa.TabStop = False
        Me.btnCadastrarEmpresa.Text = "&Cadastrar"
        Me.btnCadastrarEmpresa.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCadastrarEmpresa.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCadastrarEmpresa.UseVisualStyleBackColor = True
        '
        'btnCancelarCadastro
        '
        Me.btnCancelarCadastro.AutoEllipsis = True
        Me.btnCancelarCadastro.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCancelarCadastro.Enabled = False
        Me.btnCancelarCadastro.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnCancelarCadastro.Image = My.Resources.Resources.Icon_Cancel
        Me.btnCancelarCadastro.Location = New System.Drawing.Point(104, 54)
        Me.btnCancelarCadastro.Name = "btnCancelarCadastro"
        Me.btnCancelarCadastro.Size = New System.Drawing.Size(113, 26)
        Me.btnCancelarCadastro.TabIndex = 4
        Me.btnCancelarCadastro.TabStop = False
        Me.btnCancelarCadastro.Text = "&Cancelar"
        Me.btnCancelarCadastro.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancelarCadastro.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelarCadastro.UseVisualStyleBackColor = True
        '
        'cbxSelecionarEmpresa
        '
        Me.cbxSelecionarEmpresa.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cbxSelecionarEmpresa.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cbxSelecionarEmpresa.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cbxSelecionarEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSelecionarEmpresa.Enabled = False
        Me.cbxSelecionarEmpresa.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cbxSelecionarEmpresa.ForeColor = System.Drawing.Color.Black
        Me.cbxSelecionarEmpresa.FormattingEnabled = True
        Me.cbxSelecionarEmpresa.IntegralHeight = False
        Me.cbxSelecionarEmpresa.ItemHeight = 14
        Me.cbxSelecionarEmpresa.Location = New System.Drawing.Point(3, 26)
        Me.cbxSelecionarEmpresa.MaxDropDownItems = 15
        Me.cbxSelecionarEmpresa.Name = "cbxSelecionarEmpresa"
        Me.cbxSelecionarEmpresa.Size = New System.Drawing.Size(688, 22)
        Me.cbxSelecionarEmpresa.TabIndex = 31
        Me.cbxSelecionarEmpresa.Tag = ""
        '
        'lbEmpresa
        '
        Me.lbEmpresa.AutoSize = True
        Me.lbEmpresa.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbEmpresa.Location = New System.Drawing.Point(3, 6)
        Me.lbEmpresa.Name = "lbEmpresa"
        Me.lbEmpresa.Size = New System.Drawing.Size(53, 14)
        Me.lbEmpresa.TabIndex = 0
        Me.lbEmpresa.Text = "Empresa:"
        '
        'pnlBotoesAcoes
        '
        Me.pnlBotoesAcoes.Controls.Add(Me.BtnEliminar)
        Me.pnlBotoesAcoes.Controls.Add(Me.BtnCancelar)
        Me.pnlBotoesAcoes.Controls.Add(Me.BtnGravar)
        Me.pnlBotoesAcoes.Controls.Add(Me.lbOperacao)
        Me.pnlBotoesAcoes.Location = New System.Drawing.Point(2, 660)
        Me.pnlBotoesAcoes.Name = "pnlBotoesAcoes"
        Me.pnlBotoesAcoes.Size = New System.Drawing.Size(1004, 42)
        Me.pnlBotoesAcoes.TabIndex = 2
        '
        'BtnEliminar
        '
        Me.BtnEliminar.AutoEllipsis = True
        Me.BtnEliminar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnEliminar.Font = New System.Drawing.Font("Calibri", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnEliminar.Image = My.Resources.Resources.Icon_Bin
        Me.BtnEliminar.Location = New System.Drawing.Point(788, 5)
        Me.BtnEliminar.Name = "BtnEliminar"
        Me.BtnEliminar.Size = New System.Drawing.Size(100, 32)
        Me.BtnEliminar.TabIndex = 2
        Me.BtnEliminar.TabStop = False
        Me.BtnEliminar.Text = "&Eliminar"
        Me.BtnEliminar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnEliminar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnEliminar.UseVisualStyleBackColor = True
        '
        'BtnCancelar
        '
        Me.BtnCancelar.AutoEllipsis = True
        Me.BtnCancelar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnCancelar.Font = New System.Drawing.Font("Calibri", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnCancelar.Image = My.Resources.Resources.Icon_Cancel
        Me.BtnCancelar.Location = New System.Drawing.Point(894, 5)
        Me.BtnCancelar.Name = "BtnCancelar"
        Me.BtnCancelar.Size = New System.Drawing.Size(100, 32)
        Me.BtnCancelar.TabIndex = 3
        Me.BtnCancelar.TabStop = False
        Me.BtnCancelar.Text = "&Cancelar"
        Me.BtnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnCancelar.UseVisualStyleBackColor = True
        '
        'BtnGravar
        '
        Me.BtnGravar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnGravar.Font = New System.Drawing.Font("Calibri", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnGravar.Image = My.Resources.Resources.Icon_Save
        Me.BtnGravar.Location = New System.Drawing.Point(682, 5)
        Me.BtnGravar.Name = "BtnGravar"
        Me.BtnGravar.Size = New System.Drawing.Size(100, 32)
        Me.BtnGravar.TabIndex = 1
        Me.BtnGravar.Text = "&Gravar"
        Me.BtnGravar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnGravar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnGravar.UseVisualStyleBackColor = True
        '
        'lbOperacao
        '
        Me.lbOperacao.BackColor = System.Drawing.Color.FromArgb(CType(CType(91, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.lbOperacao.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbOperacao.ForeColor = System.Drawing.Color.Transparent
        Me.lbOperacao.Location = New System.Drawing.Point(3, 12)
        Me.lbOperacao.Name = "lbOperacao"
        Me.lbOperacao.Size = New System.Drawing.Size(77, 19)
        Me.lbOperacao.TabIndex = 0
        Me.lbOperacao.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbOperacao.Visible = False
        '
        'StsBarraStatus
        '
        Me.StsBarraStatus.AllowMerge = False
        Me.StsBarraStatus.AutoSize = False
        Me.StsBarraStatus.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StsBarraStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsLblInformacoes})
        Me.StsBarraStatus.Location = New System.Drawing.Point(2, 705)
        Me.StsBarraStatus.Name = "StsBarraStatus"
        Me.StsBarraStatus.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StsBarraStatus.Size = New System.Drawing.Size(1004, 22)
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
        'ImgsOlhoMagico
        '
        Me.ImgsOlhoMagico.ImageStream = CType(Resources.GetObject("ImgsOlhoMagico.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgsOlhoMagico.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgsOlhoMagico.Images.SetKeyName(0, "eye.png")
        Me.ImgsOlhoMagico.Images.SetKeyName(1, "private(2).png")
        '
        'FrmConfiguracoesNFSe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1008, 729)
        Me.Controls.Add(Me.StsBarraStatus)
        Me.Controls.Add(Me.tabControl)
        Me.Controls.Add(Me.pnlChave)
        Me.Controls.Add(Me.pnlBotoesAcoes)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(Resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConfiguracoesNFSe"
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configurações"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NumericIntervaloDataInicialFinal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericListaRpsGeradosMaisDeXDias, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRelatorioNfse.ResumeLayout(False)
        Me.tabRelatorioNfse.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        CType(Me.pictureBoxPublicidadeBoleto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GbLogoDanfe.ResumeLayout(False)
        CType(Me.PictureBoxLogoDanfe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LogoPrefeituraGroupBox.ResumeLayout(False)
        CType(Me.PictureBoxLogoPrefeitura, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LogoEmpresaGroupBox.ResumeLayout(False)
        CType(Me.pictureBoxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutDevExpressGroupBox.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.tabTributacao.ResumeLayout(False)
        Me.GroupConfiguracoes2.ResumeLayout(False)
        Me.GroupConfiguracoes2.PerformLayout()
        Me.GroupConfiguracoes.ResumeLayout(False)
        Me.GroupConfiguracoes.PerformLayout()
        Me.gbxEmpresa.ResumeLayout(False)
        Me.gbxEmpresa.PerformLayout()
        CType(Me.PictureBoxLogoEmpresa, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxServicosAtividades.ResumeLayout(False)
        CType(Me.GridCodigosTributacao, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabControl.ResumeLayout(False)
        Me.TabGerais.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.gbxReciboLocacao.ResumeLayout(False)
        Me.gbxReciboLocacao.PerformLayout()
        Me.Diversos.ResumeLayout(False)
        Me.Diversos.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.TabConfiguracoesEmail.ResumeLayout(False)
        Me.grbAcoesEnvioEmail.ResumeLayout(False)
        Me.grbAcoesEnvioEmail.PerformLayout()
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox15.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.TabEspecificoPrestadora.ResumeLayout(False)
        Me.TabEspecificoPrestadora.PerformLayout()
        Me.FlpEspecificoPrestadora.ResumeLayout(False)
        Me.FlpEspecificoPrestadora.PerformLayout()
        Me.gbxSerieAutorizada.ResumeLayout(False)
        Me.gbxSerieAutorizada.PerformLayout()
        Me.gbxIdEntidade.ResumeLayout(False)
        Me.gbxIdEntidade.PerformLayout()
        Me.GbxRegApTribSN.ResumeLayout(False)
        Me.GbxRegApTribSN.PerformLayout()
        Me.GbxDataAdesaoSN.ResumeLayout(False)
        Me.GbxDataAdesaoSN.PerformLayout()
        Me.GbxAliquotaSN.ResumeLayout(False)
        Me.GbxAliquotaSN.PerformLayout()
        CType(Me.txtAliquotaSimplesNacional, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GbxReceitaBruta.ResumeLayout(False)
        Me.GbxReceitaBruta.PerformLayout()
        CType(Me.txtReceitaBrutaPrefeitura, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GbxAnexo.ResumeLayout(False)
        Me.GbxAnexo.PerformLayout()
        Me.GbxDataInicioAtividade.ResumeLayout(False)
        Me.GbxDataInicioAtividade.PerformLayout()
        Me.GbxTokenAcesso.ResumeLayout(False)
        Me.GbxTokenAcesso.PerformLayout()
        Me.GbxChaveAutenticacao.ResumeLayout(False)
        Me.GbxChaveAutenticacao.PerformLayout()
        Me.GbxCnpjRemetente.ResumeLayout(False)
        Me.GbxCnpjRemetente.PerformLayout()
        Me.GbxModeloDoc.ResumeLayout(False)
        Me.GbxModeloDoc.PerformLayout()
        Me.GbxTipoEnquadramento.ResumeLayout(False)
        Me.GbxTipoEnquadramento.PerformLayout()
        Me.GbxTipoRecolhimentoIss.ResumeLayout(False)
        Me.GbxTipoRecolhimentoIss.PerformLayout()
        Me.GbxCasasDecimaisAliquota.ResumeLayout(False)
        Me.GbxCasasDecimaisAliquota.PerformLayout()
        Me.pnlChave.ResumeLayout(False)
        Me.pnlChave.PerformLayout()
        Me.pnlBotoesAcoes.ResumeLayout(False)
        Me.StsBarraStatus.ResumeLayout(False)
        Me.StsBarraStatus.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
