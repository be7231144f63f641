Namespace Forms
Partial Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents LegendaCadEmpresas As System.Windows.Forms.ToolTip
    Friend WithEvents AbreArquivoCertificado As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Legenda As System.Windows.Forms.ToolTip
    Friend WithEvents SelecionaDiretorio As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents tabRelatorioNfse As System.Windows.Forms.TabPage
    Friend WithEvents LayoutDevExpressGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents btnImportarLayoutDevExpress As System.Windows.Forms.Button
    Friend WithEvents btnExportarLayoutDevExpress As System.Windows.Forms.Button
    Friend WithEvents btnNovoLayoutDevExpress As System.Windows.Forms.Button
    Friend WithEvents btnVisualizarLayoutDevExpress As System.Windows.Forms.Button
    Friend WithEvents btnEditarLayoutDevExpress As System.Windows.Forms.Button
    Friend WithEvents chkUtilizarDevExpress As CheckBox
    Friend WithEvents tabTributacao As TabPage
    Friend WithEvents txtSenha As TextBox
    Friend WithEvents txtUsuarioCnpj As TextBox
    Friend WithEvents txtUrlAutenticidade As TextBox
    Friend WithEvents txtUrlWebService As TextBox
    Friend WithEvents txtQuantRps As TextBoxNumeros
    Friend WithEvents txtNumeroLote As TextBoxNumeros
    Friend WithEvents txtSerieRPS As TextBox
    Friend WithEvents chkUsaCertificado As CheckBox
    Friend WithEvents lbSenha As Label
    Friend WithEvents lbUsuario As Label
    Friend WithEvents lbNaturezaOperacao As Label
    Friend WithEvents lbUrlAutenticidade As Label
    Friend WithEvents lbUrlWebService As Label
    Friend WithEvents lbVersaoLayout As Label
    Friend WithEvents cbxVersaoLayout As ComboBox
    Friend WithEvents gbxServicosAtividades As GroupBox
    Friend WithEvents lbRegimeTributarioEspecial As Label
    Friend WithEvents lbTipoRps As Label
    Friend WithEvents LblQuantRps As Label
    Friend WithEvents cbxNaturezaOperacao As ComboBox
    Friend WithEvents lbCodServico As Label
    Friend WithEvents lbUltimoLote As Label
End Class
End Namespace
