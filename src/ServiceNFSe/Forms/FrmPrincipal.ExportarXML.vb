' Handles the main form's controls: a checkbox that enables the operations filter list, a form
' reset, XML export of the selected log row, and filling and ticking the operations checklist. The
' export reads columns from the first selected row of listaDados, and which column means what
' depends on the service text in cbxServicos. Each export branch builds a list of LogRPS and hands
' it with the log code to Funcoes.ExportarArquivo. Only the "Enviar Lote Rps" branch passes True
' and a list loaded from the database.
Imports DevExpress.XtraReports.UI
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Imports System.Xml
Imports DevExpress.Data.PivotGrid
Imports ServiceNFSe.Models.MapeamentosRPS
Imports Newtonsoft.Json
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraBars
Imports System.Linq

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

#Region "CHK da Nfse que tiveram a duplicata liquidada e contar com opções de filtro"

    Private Sub ChkExibirNfseComDuplicataLiquidada_CheckedChanged(sender As Object, e As EventArgs) Handles ChkExibirNfseComDuplicataLiquidada.CheckedChanged
        ' The operations list can only be used while the checkbox is ticked. Unticking disables
        ' the list but leaves its ticked items as they are.
        ChkListOperacoes.Enabled = ChkExibirNfseComDuplicataLiquidada.Checked
    End Sub

#End Region

#Region "Reset Formulário"

    ''' <summary>
    ''' Clears the service and company selectors, then re-runs the form's Load handler with a new
    ''' sender and empty event args, so the load starts from cleared controls.
    ''' </summary>
    Private Sub ResetarFormulario()
        gbxGerarLote.Enabled = False

        cbxServicos.DataSource = Nothing
        cbxServicos.Enabled = False

        cbxEmpresas.Items.Clear()
        lbPrestadoraAmbiente.Text = String.Empty
        cbxServicos.SelectedIndex = -1
        ' This runs while no service is selected, since SelectedIndex was just set to -1.
        AtivarServicoSelecionado()

        FrmPrincipal_Load(New Object, New System.EventArgs)
    End Sub

#Region "Click Exportar Xml f2 f5"
    Private Sub btnExportarXML_Click_1(sender As System.Object, e As System.EventArgs) Handles btnExportarXML.Click
        Dim ServicoDesc As String = cbxServicos.Text.Trim
        Dim listaLogXML As New List(Of LogRPS)
        Try
            If listaDados.SelectedItems.Count > 0 Then
                Dim item As ListViewItem.ListViewSubItemCollection = listaDados.SelectedItems(0).SubItems
                ' Column 0 holds the log code. Text that is not numeric makes CInt throw, and the
                ' Catch below shows that as a message.
                Dim CodLog As Integer = CInt(item(0).Text)
                If ServicoDesc = "Enviar Lote Rps" Then

                    Dim objLogRPS As New LogRPS
                    ' Column 2 is passed to BuscaLog. An empty result shows a message and exports
                    ' nothing.
                    Dim lote As List(Of LogRPS) = objLogRPS.BuscaLog(CInt(item(2).Text))

                    If lote.Any() Then
                        Funcoes.ExportarArquivo(CodLog, True, lote)
                    Else
                        MsgBox("Nenhum arquivo encontrado", MsgBoxStyle.Information, "Atenção")
                    End If

                ElseIf ServicoDesc = "Consultar NFS-e por Rps" Then
                    Dim objLogRPS As New LogRPS

                    objLogRPS.NumeroLote = CInt(item(5).Text)
                    ' The lot number is joined into the filter text. For example, lot 15 gives
                    ' "NumeroLote = 15", and the matching CodEnvioLoteRPS is read from the RPS
                    ' table.
                    objLogRPS.CodEnvioLoteRPS = CInt(Funcoes.pesquisa("CodEnvioLoteRPS", "RPS", "NumeroLote = " & objLogRPS.NumeroLote))
                    ' Start and end both come from column 1, so the range covers exactly one RPS.
                    ' For example, 42 gives the range 42 to 42.
                    objLogRPS.NumeroRPSInicial = CInt(item(1).Text)
                    objLogRPS.NumeroRPSFinal = CInt(item(1).Text)
                    CodLog = CInt(item(0).Text)

                    listaLogXML.Add(objLogRPS)

                    Funcoes.ExportarArquivo(CodLog, False, listaLogXML)

                ElseIf ServicoDesc = "Consultar NFS-e" Then
                    Dim objLogRPS As New LogRPS

                    objLogRPS.NumeroLote = CInt(item(5).Text)
                    objLogRPS.CodEnvioLoteRPS = CInt(Funcoes.pesquisa("CodEnvioLoteRPS", "RPS", "NumeroLote = " & objLogRPS.NumeroLote))
                    CodLog = CInt(item(0).Text)

                    listaLogXML.Add(objLogRPS)

                    Funcoes.ExportarArquivo(CodLog, False, listaLogXML)
                Else
                    ' Any other service text uses a different column layout: column 6 holds
                    ' CodEnvioLoteRPS and column 1 holds the lot number.
                    Dim objLogRPS As New LogRPS
                    objLogRPS.CodEnvioLoteRPS = CInt(item(6).Text)
                    objLogRPS.NumeroLote = CInt(item(1).Text)
                    CodLog = CInt(item(0).Text)
                    listaLogXML.Add(objLogRPS)
                    Funcoes.ExportarArquivo(CodLog, False, listaLogXML)
                End If
            Else
                MsgBox("Nenhuma item foi selecionado, selecione um item para exportar os XML's", MsgBoxStyle.Information, "Atenção")
            End If
        Catch ex As Exception
            ' Every failure, including bad column text, ends up here and is shown as an
            ' information message tagged with a context string.
            MsgBox(Funcoes.GetExceptionInfo(ex, "FrmPrincipal.MnuExportarXml_Click"), MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub
#End Region

#Region "Carregar Checkboxs"

    ''' <summary>
    ''' Only ChkListOperacoes gets items. Any other list passed in gets an empty ArrayList as its
    ''' DataSource.
    ''' </summary>
    Public Sub CarregarCheckedListBoxParametros(ByVal Combo As CheckedListBox)
        Dim List As New ArrayList
        Dim listKey() As Integer
        Dim listValue() As String
        Try
            If Combo Is ChkListOperacoes Then
                ' Key and name arrays are paired by index. Key "1" goes with "FatLote" and key "8"
                ' with "Interna", and each key is converted back to a string when the item is
                ' built.
                listKey = {"1", "2", "3", "4", "5", "6", "7", "8"}
                listValue = {"FatLote", "FatAvulso", "Manutenção Corretiva", "Vendas Instalação", "Manutenção Preventiva", "Vendas Ampliação", "Retirada Equipamento", "Interna"}

                For i As Integer = 0 To listKey.Length - 1
                    List.Add(New ClassItemDoCbx(listValue(i), CStr(listKey(i)))) 'adiciona ao list os itens
                Next
            End If

            Combo.DataSource = List
            'carrega o datasource

        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "CarregarComboBoxParametros"), MsgBoxStyle.Critical, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' Takes comma-separated names, trims each one, and ticks every item whose ToString matches,
    ''' ignoring case. For example, " fatlote ,x" becomes "fatlote" and "x". Names with no match are
    ''' ignored, and no item is ever unticked.
    ''' </summary>
    Private Sub SetaItemsChkListaOperacoes(opcoesString As String)
        Dim opcoes As String() = opcoesString.Split(New Char() {","c})
        Dim listaOpcoes = opcoes.Select(Function(s) s.Trim()).ToList()

        For Each opcao In listaOpcoes
            For i As Integer = 0 To ChkListOperacoes.Items.Count - 1
                If String.Compare(opcao, ChkListOperacoes.Items(i).ToString(), StringComparison.OrdinalIgnoreCase) = 0 Then
                    ' Both branches leave the inner loop, so only the first matching item is
                    ' ticked for each name.
                    If ChkListOperacoes.GetItemChecked(i) Then
                        Exit For
                    Else
                        ChkListOperacoes.SetItemChecked(i, True)
                        Exit For
                    End If
                End If
            Next i
        Next opcao
    End Sub
#End Region

#End Region

End Class
End Namespace
