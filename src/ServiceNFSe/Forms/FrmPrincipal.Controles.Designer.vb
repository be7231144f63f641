Namespace Forms
Partial Class FrmPrincipal
    Inherits System.Windows.Forms.Form

    Friend WithEvents gbxPrestadora As System.Windows.Forms.GroupBox
    Friend WithEvents txtValidacao As System.Windows.Forms.TextBox
    Friend WithEvents gridResposta As System.Windows.Forms.DataGridView
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cbxServicos As System.Windows.Forms.ComboBox
    Friend WithEvents cbxEmpresas As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbMensagem As System.Windows.Forms.Label
    Friend WithEvents grpRespostaWebService As System.Windows.Forms.GroupBox
    Friend WithEvents groupStatusProcedimentos As System.Windows.Forms.GroupBox
    Friend WithEvents lbVerAutenticidadeNFSe As System.Windows.Forms.Label
    Friend WithEvents legenda As System.Windows.Forms.ToolTip
    Friend WithEvents lbQtdRegistroResposta As System.Windows.Forms.Label
    Friend WithEvents lbPrestadoraAmbiente As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ContextMenu As ContextMenuStrip
    Friend WithEvents mnuVisualizarRPS As ToolStripMenuItem
    Friend WithEvents mnuLocalizarLote As ToolStripMenuItem
    Friend WithEvents mnuImprimirRPS As ToolStripMenuItem
    Friend WithEvents mnuExcluirLote As ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents gbxImportarArquivo As GroupBox
    Friend WithEvents Label4 As Label
    Friend WithEvents btnCancelar As Button
    Friend WithEvents btnProcessar As Button
    Friend WithEvents btnBuscar As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents txtArquivo As TextBox
    Friend WithEvents gbxFiltros As GroupBox
    Friend WithEvents lbDataInicial As Label
    Friend WithEvents lbNotaFinal As Label
    Friend WithEvents lbNotaInicial As Label
    Friend WithEvents lbDataFinal As Label
    Friend WithEvents lbStatus As Label
    Friend WithEvents txtNotaFinal As TextBoxNumeros
    Friend WithEvents lbSerie As Label
    Friend WithEvents txtSerie As TextBox
    Friend WithEvents txtNotaInicial As TextBoxNumeros
    Friend WithEvents cbxStatus As ComboBox
    Friend WithEvents rdbPorLoteRPS As RadioButton
    Friend WithEvents rdbPorData As RadioButton
    Friend WithEvents rdbPorRPS As RadioButton
    Friend WithEvents btnPesquisar As Button
    Friend WithEvents btnGerarLote As Button
    Friend WithEvents listaDados As ListView
    Friend WithEvents btnTransmitir As Button
    Friend WithEvents btnCancelarNF As Button
    Friend WithEvents lbRegistros As Label
    Friend WithEvents lbAutenticidade As Label
    Friend WithEvents btnSQL As Button
    Friend WithEvents gbxGerarLote As GroupBox
End Class
End Namespace
