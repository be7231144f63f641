<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmVincularNFSeRPS
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblEmpresa = New System.Windows.Forms.Label()
        Me.cbxEmpresas = New System.Windows.Forms.ComboBox()
        Me.lblPrestadoraAmbiente = New System.Windows.Forms.Label()
        Me.gbVerificarNotaFiscal = New System.Windows.Forms.GroupBox()
        Me.lblNumeroNotaFiscal = New System.Windows.Forms.Label()
        Me.txtNumeroNotaFiscal = New ServiceNFSe.TextBoxNumeros()
        Me.lblSerieNotaFiscal = New System.Windows.Forms.Label()
        Me.txtSerieNotaFiscal = New System.Windows.Forms.TextBox()
        Me.btnVerificarNotaFiscal = New System.Windows.Forms.Button()
        Me.gbVerificarArquivo = New System.Windows.Forms.GroupBox()
        Me.txtPathXML = New System.Windows.Forms.TextBox()
        Me.btnPesquisarXML = New System.Windows.Forms.Button()
        Me.gridVinculaRPS = New System.Windows.Forms.DataGridView()
        Me.btnVincularNotaFiscal = New System.Windows.Forms.Button()
        Me.BtnCancelar = New System.Windows.Forms.Button()
        Me.StsBarraStatus = New System.Windows.Forms.StatusStrip()
        Me.TsLblInformacoes = New System.Windows.Forms.ToolStripStatusLabel()
        Me.gbVerificarNotaFiscal.SuspendLayout()
        Me.gbVerificarArquivo.SuspendLayout()
        CType(Me.gridVinculaRPS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StsBarraStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblEmpresa
        '
        Me.lblEmpresa.AutoSize = True
        Me.lblEmpresa.Location = New System.Drawing.Point(12, 15)
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.Size = New System.Drawing.Size(51, 13)
        Me.lblEmpresa.TabIndex = 0
        Me.lblEmpresa.Text = "Empresa:"
        '
        'cbxEmpresas
        '
        Me.cbxEmpresas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxEmpresas.FormattingEnabled = True
        Me.cbxEmpresas.Location = New System.Drawing.Point(69, 12)
        Me.cbxEmpresas.Name = "cbxEmpresas"
        Me.cbxEmpresas.Size = New System.Drawing.Size(503, 21)
        Me.cbxEmpresas.TabIndex = 1
        '
        'lblPrestadoraAmbiente
        '
        Me.lblPrestadoraAmbiente.AutoSize = True
        Me.lblPrestadoraAmbiente.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrestadoraAmbiente.Location = New System.Drawing.Point(66, 38)
        Me.lblPrestadoraAmbiente.Name = "lblPrestadoraAmbiente"
        Me.lblPrestadoraAmbiente.Size = New System.Drawing.Size(0, 13)
        Me.lblPrestadoraAmbiente.TabIndex = 2
        '
        'gbVerificarNotaFiscal
        '
        Me.gbVerificarNotaFiscal.Controls.Add(Me.lblNumeroNotaFiscal)
        Me.gbVerificarNotaFiscal.Controls.Add(Me.txtNumeroNotaFiscal)
        Me.gbVerificarNotaFiscal.Controls.Add(Me.lblSerieNotaFiscal)
        Me.gbVerificarNotaFiscal.Controls.Add(Me.txtSerieNotaFiscal)
        Me.gbVerificarNotaFiscal.Controls.Add(Me.btnVerificarNotaFiscal)
        Me.gbVerificarNotaFiscal.Location = New System.Drawing.Point(12, 60)
        Me.gbVerificarNotaFiscal.Name = "gbVerificarNotaFiscal"
        Me.gbVerificarNotaFiscal.Size = New System.Drawing.Size(560, 52)
        Me.gbVerificarNotaFiscal.TabIndex = 3
        Me.gbVerificarNotaFiscal.TabStop = False
        Me.gbVerificarNotaFiscal.Text = "1 - Verificar Nota Fiscal"
        '
        'lblNumeroNotaFiscal
        '
        Me.lblNumeroNotaFiscal.AutoSize = True
        Me.lblNumeroNotaFiscal.Location = New System.Drawing.Point(6, 22)
        Me.lblNumeroNotaFiscal.Name = "lblNumeroNotaFiscal"
        Me.lblNumeroNotaFiscal.Size = New System.Drawing.Size(47, 13)
        Me.lblNumeroNotaFiscal.TabIndex = 0
        Me.lblNumeroNotaFiscal.Text = "Número:"
        '
        'txtNumeroNotaFiscal
        '
        Me.txtNumeroNotaFiscal.Location = New System.Drawing.Point(59, 19)
        Me.txtNumeroNotaFiscal.Name = "txtNumeroNotaFiscal"
        Me.txtNumeroNotaFiscal.QuantidadeDeNúmeros = 15
        Me.txtNumeroNotaFiscal.Size = New System.Drawing.Size(110, 20)
        Me.txtNumeroNotaFiscal.TabIndex = 1
        Me.txtNumeroNotaFiscal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtNumeroNotaFiscal.UtilizarMáscara = False
        '
        'lblSerieNotaFiscal
        '
        Me.lblSerieNotaFiscal.AutoSize = True
        Me.lblSerieNotaFiscal.Location = New System.Drawing.Point(185, 22)
        Me.lblSerieNotaFiscal.Name = "lblSerieNotaFiscal"
        Me.lblSerieNotaFiscal.Size = New System.Drawing.Size(34, 13)
        Me.lblSerieNotaFiscal.TabIndex = 2
        Me.lblSerieNotaFiscal.Text = "Série:"
        '
        'txtSerieNotaFiscal
        '
        Me.txtSerieNotaFiscal.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSerieNotaFiscal.Location = New System.Drawing.Point(225, 19)
        Me.txtSerieNotaFiscal.MaxLength = 10
        Me.txtSerieNotaFiscal.Name = "txtSerieNotaFiscal"
        Me.txtSerieNotaFiscal.Size = New System.Drawing.Size(60, 20)
        Me.txtSerieNotaFiscal.TabIndex = 3
        '
        'btnVerificarNotaFiscal
        '
        Me.btnVerificarNotaFiscal.Location = New System.Drawing.Point(434, 17)
        Me.btnVerificarNotaFiscal.Name = "btnVerificarNotaFiscal"
        Me.btnVerificarNotaFiscal.Size = New System.Drawing.Size(120, 23)
        Me.btnVerificarNotaFiscal.TabIndex = 4
        Me.btnVerificarNotaFiscal.Text = "Verificar Nota Fiscal"
        Me.btnVerificarNotaFiscal.UseVisualStyleBackColor = True
        '
        'gbVerificarArquivo
        '
        Me.gbVerificarArquivo.Controls.Add(Me.txtPathXML)
        Me.gbVerificarArquivo.Controls.Add(Me.btnPesquisarXML)
        Me.gbVerificarArquivo.Enabled = False
        Me.gbVerificarArquivo.Location = New System.Drawing.Point(12, 118)
        Me.gbVerificarArquivo.Name = "gbVerificarArquivo"
        Me.gbVerificarArquivo.Size = New System.Drawing.Size(560, 52)
        Me.gbVerificarArquivo.TabIndex = 4
        Me.gbVerificarArquivo.TabStop = False
        Me.gbVerificarArquivo.Text = "2 - Verificar Arquivo XML da NFS-e"
        '
        'txtPathXML
        '
        Me.txtPathXML.Location = New System.Drawing.Point(9, 19)
        Me.txtPathXML.Name = "txtPathXML"
        Me.txtPathXML.ReadOnly = True
        Me.txtPathXML.Size = New System.Drawing.Size(419, 20)
        Me.txtPathXML.TabIndex = 0
        '
        'btnPesquisarXML
        '
        Me.btnPesquisarXML.Location = New System.Drawing.Point(434, 17)
        Me.btnPesquisarXML.Name = "btnPesquisarXML"
        Me.btnPesquisarXML.Size = New System.Drawing.Size(120, 23)
        Me.btnPesquisarXML.TabIndex = 1
        Me.btnPesquisarXML.Text = "Pesquisar XML"
        Me.btnPesquisarXML.UseVisualStyleBackColor = True
        '
        'gridVinculaRPS
        '
        Me.gridVinculaRPS.AllowUserToAddRows = False
        Me.gridVinculaRPS.AllowUserToDeleteRows = False
        Me.gridVinculaRPS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridVinculaRPS.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridVinculaRPS.Location = New System.Drawing.Point(12, 176)
        Me.gridVinculaRPS.MultiSelect = False
        Me.gridVinculaRPS.Name = "gridVinculaRPS"
        Me.gridVinculaRPS.ReadOnly = True
        Me.gridVinculaRPS.RowHeadersVisible = False
        Me.gridVinculaRPS.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridVinculaRPS.Size = New System.Drawing.Size(560, 150)
        Me.gridVinculaRPS.TabIndex = 5
        '
        'btnVincularNotaFiscal
        '
        Me.btnVincularNotaFiscal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVincularNotaFiscal.Location = New System.Drawing.Point(366, 332)
        Me.btnVincularNotaFiscal.Name = "btnVincularNotaFiscal"
        Me.btnVincularNotaFiscal.Size = New System.Drawing.Size(100, 23)
        Me.btnVincularNotaFiscal.TabIndex = 6
        Me.btnVincularNotaFiscal.Text = "Vincular"
        Me.btnVincularNotaFiscal.UseVisualStyleBackColor = True
        '
        'BtnCancelar
        '
        Me.BtnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancelar.Location = New System.Drawing.Point(472, 332)
        Me.BtnCancelar.Name = "BtnCancelar"
        Me.BtnCancelar.Size = New System.Drawing.Size(100, 23)
        Me.BtnCancelar.TabIndex = 7
        Me.BtnCancelar.Text = "Cancelar"
        Me.BtnCancelar.UseVisualStyleBackColor = True
        '
        'StsBarraStatus
        '
        Me.StsBarraStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsLblInformacoes})
        Me.StsBarraStatus.Location = New System.Drawing.Point(0, 362)
        Me.StsBarraStatus.Name = "StsBarraStatus"
        Me.StsBarraStatus.Size = New System.Drawing.Size(584, 22)
        Me.StsBarraStatus.TabIndex = 8
        '
        'TsLblInformacoes
        '
        Me.TsLblInformacoes.Name = "TsLblInformacoes"
        Me.TsLblInformacoes.Size = New System.Drawing.Size(0, 17)
        '
        'FrmVincularNFSeRPS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 384)
        Me.Controls.Add(Me.lblEmpresa)
        Me.Controls.Add(Me.cbxEmpresas)
        Me.Controls.Add(Me.lblPrestadoraAmbiente)
        Me.Controls.Add(Me.gbVerificarNotaFiscal)
        Me.Controls.Add(Me.gbVerificarArquivo)
        Me.Controls.Add(Me.gridVinculaRPS)
        Me.Controls.Add(Me.btnVincularNotaFiscal)
        Me.Controls.Add(Me.BtnCancelar)
        Me.Controls.Add(Me.StsBarraStatus)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(600, 423)
        Me.Name = "FrmVincularNFSeRPS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Vincular NFS-e com RPS"
        Me.gbVerificarNotaFiscal.ResumeLayout(False)
        Me.gbVerificarNotaFiscal.PerformLayout()
        Me.gbVerificarArquivo.ResumeLayout(False)
        Me.gbVerificarArquivo.PerformLayout()
        CType(Me.gridVinculaRPS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StsBarraStatus.ResumeLayout(False)
        Me.StsBarraStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblEmpresa As System.Windows.Forms.Label
    Friend WithEvents lblNumeroNotaFiscal As System.Windows.Forms.Label
    Friend WithEvents lblSerieNotaFiscal As System.Windows.Forms.Label
    Friend WithEvents btnVerificarNotaFiscal As System.Windows.Forms.Button
    Friend WithEvents btnPesquisarXML As System.Windows.Forms.Button
End Class
