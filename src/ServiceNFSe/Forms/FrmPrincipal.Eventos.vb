Imports System.Data.SqlClient
Imports System.IO
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Botões das rotinas"

    ''' <summary>Gerar Lote / Gerar RPS: envia os RPS listados, gera o arquivo de exportação ou substitui a NFS-e selecionada.</summary>
    Private Sub btnGerarLote_Click(sender As Object, e As EventArgs) Handles btnGerarLote.Click
        ' Only the exact option "Substituir NFS-e", compared after trimming, goes to substitution.
        ' Every other option on this button, including lot generation and the export file, goes
        ' through GerarLoteRPS.
        If cbxServicos.Text.Trim = "Substituir NFS-e" Then
            SubstituirNfse()
        Else
            GerarLoteRPS()
        End If
    End Sub

    ''' <summary>Consultar: roda a consulta escolhida com o lote, RPS ou NFS-e selecionado na lista.</summary>
    Private Sub btnTransmitir_Click(sender As Object, e As EventArgs) Handles btnTransmitir.Click
        Dim servico As String = cbxServicos.Text.Trim
        ' An enabled filter group is read as a sign that the list holds filtered items, so a
        ' selected row is demanded only then. "Consultar NFS-e" is exempt because its branch reads
        ' nothing from the list.
        Dim listaFiltrada As Boolean = gbxFiltros.Enabled

        If listaFiltrada AndAlso servico <> "Consultar NFS-e" AndAlso listaDados.SelectedItems.Count = 0 Then
            MsgBox("Selecione um item na lista!", MsgBoxStyle.Critical, "Informação")
            Exit Sub
        End If

        ' The button is disabled and the wait cursor set before any query. The Finally block
        ' restores both even when a query throws, so the button never stays locked after an error.
        btnTransmitir.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        ' The previous answer is unbound up front, so a failed or empty query never leaves old
        ' rows on screen under a new message.
        gridResposta.DataSource = Nothing
        Try
            Select Case servico
                Case "Consultar Lote Rps", "Consultar Lotes Gerados"
                    With listaDados.SelectedItems(0)
                        ' Both lot queries take the same two subitems of the selected row: column
                        ' 3 first, then column 1, which this list uses for the lot number.
                        ConsultarLoteRps(.SubItems(3).Text, .SubItems(1).Text)
                    End With
                Case "Consultar Situação do Lote Rps"
                    With listaDados.SelectedItems(0)
                        ConsultarSituacaoLoteRps(.SubItems(3).Text, .SubItems(1).Text)
                    End With
                Case "Consultar NFS-e por Rps"
                    With listaDados.SelectedItems(0)
                        ' vNOTAi is shared form state and is set to the RPS number before the
                        ' query runs. Subitems 5 and 6 of the same row go along as the remaining
                        ' arguments.
                        vNOTAi = .SubItems(1).Text
                        ConsultarNfsePorRps(.SubItems(1).Text, .SubItems(5).Text, .SubItems(6).Text)
                    End With
                Case "Consultar NFS-e"
                    ConsultarNfse()
                Case Else
                    ' Consultas próprias do provedor (EL_ISSONLINE: CNAE, serviços, último lote...; ABASE:
                    ' contribuinte, protocolo, assinatura; DSF: sequencial do RPS; SIL: atividades).
                    Dim tabela As DataTable = Nothing
                    ' Provider-specific queries are chosen by vPrestadora, and EL_ISSONLINE and
                    ' ABASE also use the option text. A provider outside these cases leaves tabela
                    ' as Nothing, which the code below reports as an option not available.
                    Select Case vPrestadora
                        Case Enumeradores.Prestadora.EL_ISSONLINE : tabela = Integracoes.ElIssOnline.Consultas(servico)
                        Case Enumeradores.Prestadora.ABASE : tabela = Integracoes.Abase.Consultas(servico)
                        Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW : tabela = Integracoes.Dsf.ConsultarSequencialRps()
                        Case Enumeradores.Prestadora.SIL_TECNOLOGIA : tabela = Integracoes.SilTecnologia.ConsultarAtividades()
                    End Select
                    If tabela IsNot Nothing Then
                        gridResposta.DataSource = tabela.DefaultView
                        ' An empty table still gets bound, so the grid shows its columns; only the
                        ' message and its colour change between found (blue) and not found (red).
                        lbMensagem.Text = If(tabela.Rows.Count > 0, "Processo Concluído!", "Nenhum resultado encontrado!")
                        lbMensagem.ForeColor = If(tabela.Rows.Count > 0, Color.Blue, Color.Red)
                    Else
                        lbMensagem.Text = "Opção não disponível para esta prestadora."
                        lbMensagem.ForeColor = Color.Red
                    End If
            End Select
            ' The count is read from the grid after whichever branch ran. It reflects what that
            ' branch bound, or the cleared grid when nothing was bound.
            lbQtdRegistroResposta.Text = gridResposta.Rows.Count.ToString & " registro(s)."
        Catch ex As Exception
            ' Any exception from a query is shown with the handler name for context and is not
            ' rethrown. The Finally block then restores the UI.
            MsgBox(GetExceptionInfo(ex, "btnTransmitir_Click"), MsgBoxStyle.Critical, "Erro")
        Finally
            Me.Cursor = Cursors.Default
            btnTransmitir.Enabled = True
        End Try
    End Sub

    ''' <summary>Abre a pasta dos XML da empresa (a do último XML exportado, quando houver).</summary>
    Private Sub BtnAbrirDiretorioXML_Click(sender As Object, e As EventArgs) Handles BtnAbrirDiretorioXML.Click
        ' The folder of the last exported XML takes priority. When none is recorded, the company's
        ' default lot-sending folder is used.
        Dim pasta As String = If(String.IsNullOrWhiteSpace(DiretorioEnvioXML), PATH_EnviosLoteRps, DiretorioEnvioXML)
        If String.IsNullOrWhiteSpace(pasta) OrElse Not Directory.Exists(pasta) Then
            MsgBox("Diretório não encontrado: " & pasta, MsgBoxStyle.Information, "Atenção")
            Exit Sub
        End If
        ' Quoted, without a closing backslash that would escape the quote.
        Process.Start("Explorer", """" & pasta.TrimEnd("\"c) & """")
    End Sub

    ''' <summary>Comandos SQL (ADMIN): cria ou atualiza as tabelas e colunas da NFS-e no banco.</summary>
    Private Sub btnSQL_Click(sender As Object, e As EventArgs) Handles btnSQL.Click
        ' DefaultButton2 makes "No" the default, so pressing Enter on the prompt does not run the
        ' schema commands.
        If MsgBox("Executar os comandos SQL de criação/atualização das tabelas da NFS-e?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Confirmação") <> MsgBoxResult.Yes Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Tables are created in the database named by strConn1 before the columns step runs.
            ' There is no Catch, so an error propagates after the Finally block restores the
            ' cursor.
            BancoDeDados.CriarTabelasParaNFSe(strConn1.Database)
            BancoDeDados.CriarColunasDB()
            lbMensagem.Text = "Comandos SQL executados."
            lbMensagem.ForeColor = Color.Blue
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>Grava o número do último lote usado (o próximo lote será esse número mais um).</summary>
    Private Sub btnGravarUltimoLote_Click(sender As Object, e As EventArgs) Handles btnGravarUltimoLote.Click
        ' Val reads only the leading numeric part of the text: "abc" or blank gives 0 and is
        ' rejected, while "12x" is accepted as 12.
        If Val(txtUltimoLote.Text) <= 0 Then
            MsgBox("Informe o número do último lote!", MsgBoxStyle.Critical, "Informação")
            txtUltimoLote.Focus()
            Exit Sub
        End If
        If MsgBox("Confirma o último lote: " & Val(txtUltimoLote.Text) & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirmação") = MsgBoxResult.Yes Then
            ' CInt rounds the Val result to even, so "12.5" is stored as 12. The number stored is
            ' the last lot used, not the next one.
            atualizaNumeroLote(vCODEMPRESA, CInt(Val(txtUltimoLote.Text)))
            lbMensagem.Text = "Último lote gravado!"
            lbMensagem.ForeColor = Color.Blue
        End If
    End Sub

#End Region

#Region "Importação de arquivo"

    ''' <summary>
    ''' Opens the file picker with a filter suited to the chosen option, loads the file into
    ''' listaDados, and enables Processar only when the file produced rows.
    ''' </summary>
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Dim servico As String = cbxServicos.Text.Trim
        OpenFileDialog1.FileName = ""
        ' ".AIDF" is tested first, so an option naming both kinds gets the AIDF filter. Options
        ' mentioning ".txt" or ".RET" accept return files, and any other option defaults to XML.
        OpenFileDialog1.Filter = If(servico.Contains(".AIDF"), "Arquivo AIDF (*.AIDF)|*.AIDF|Todos os arquivos (*.*)|*.*",
                                    If(servico.Contains(".txt") OrElse servico.Contains(".RET"), "Arquivos de retorno (*.xml;*.txt;*.ret)|*.xml;*.txt;*.ret|Todos os arquivos (*.*)|*.*",
                                       "Arquivos XML (*.xml)|*.xml|Todos os arquivos (*.*)|*.*"))
        If OpenFileDialog1.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

        txtArquivo.Text = OpenFileDialog1.FileName
        lbMensagem.Text = ""
        ' carregarArquivo fills listaDados from the file. The item count read right after it
        ' decides whether Processar can run.
        carregarArquivo(vCODEMPRESA, txtArquivo.Text)
        btnProcessar.Enabled = listaDados.Items.Count > 0
        btnCancelar.Enabled = True
        lbRegistros.Text = listaDados.Items.Count.ToString & " RPS's listados."
    End Sub

    ''' <summary>Processar: grava o que o arquivo importado trouxe (vínculo NFS-e/RPS, substituição ou AIDF).</summary>
    Private Sub btnProcessar_Click(sender As Object, e As EventArgs) Handles btnProcessar.Click
        Dim servico As String = cbxServicos.Text.Trim
        ' With nothing loaded there is nothing to process, so the click is ignored before the
        ' button is disabled.
        If listaDados.Items.Count = 0 Then Exit Sub
        btnProcessar.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Substitution matches the whole option text. AIDF matches any option containing
            ' ".AIDF", and any other import is treated as a return file to link to the RPS.
            If servico = "Importar XML de Substituição" Then
                lerXMLsubstituicao(True)
            ElseIf servico.Contains(".AIDF") Then
                GravarAIDFImportado()
            Else
                VincularRetornoImportado()
            End If
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "btnProcessar_Click"), MsgBoxStyle.Critical, "Erro")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns the import area to its initial state: the file path and list are emptied, and only
    ''' Buscar stays available.
    ''' </summary>
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        txtArquivo.Text = ""
        carregarListaRetornoEmBranco()
        btnProcessar.Enabled = False
        btnCancelar.Enabled = False
        btnBuscar.Enabled = True
        lbRegistros.Text = "0 RPS's listados."
        lbMensagem.Text = "Processo Cancelado!"
        lbMensagem.ForeColor = Color.Red
    End Sub

    ''' <summary>Índice da coluna da lista cujo título (sem acentos, espaços e hífens) atende ao teste; -1 sem ela.</summary>
    Private Function ColunaDaLista(teste As Func(Of String, Boolean)) As Integer
        ' Titles are normalized before the test, so "Número RPS" becomes "numerorps" and "NFS-e"
        ' becomes "nfse". The first matching column wins.
        For i As Integer = 0 To listaDados.Columns.Count - 1
            Dim titulo As String = RemoveAcentos(listaDados.Columns(i).Text).ToLower.Replace(" ", "").Replace("-", "")
            If teste(titulo) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Vincula a cada RPS da lista a NFS-e que o arquivo de retorno trouxe (número, código de
    ''' verificação, emissão e endereço), no lote em que o RPS foi gravado, que passa a "NFS-e Gerada".
    ''' </summary>
    Private Sub VincularRetornoImportado()
        ' AndAlso binds tighter than OrElse, so a column matches when it contains both "rps" and
        ' "numero", or is exactly "rps". For example, "Número do RPS" becomes "numerodorps" and
        ' matches.
        Dim colRps = ColunaDaLista(Function(t) t.Contains("rps") AndAlso t.Contains("numero") OrElse t = "rps")
        ' A title such as "Número NFS-e Substituta" contains both "nfse" and "numero" but is
        ' excluded by "substitu". This keeps the replaced note's number out of the link.
        Dim colNfse = ColunaDaLista(Function(t) (t.Contains("nfse") AndAlso (t.Contains("numero") OrElse t = "nfse")) AndAlso Not t.Contains("substitu"))
        Dim colSerie = ColunaDaLista(Function(t) t.StartsWith("serie"))
        Dim colCodigo = ColunaDaLista(Function(t) t.Contains("verificacao") OrElse t = "codigo")
        ' Titles mentioning "rps" are excluded, so an RPS emission date column is not taken as the
        ' NFS-e emission date.
        Dim colEmissao = ColunaDaLista(Function(t) (t.StartsWith("dtemissao") OrElse t.StartsWith("dataemissao")) AndAlso Not t.Contains("rps"))
        Dim colUrl = ColunaDaLista(Function(t) t.Contains("url") OrElse t.Contains("autenticidade"))

        ' The RPS and NFS-e numbers are mandatory. Series, verification code, emission date and
        ' URL each have a fallback when their column is missing.
        If colRps < 0 OrElse colNfse < 0 Then
            MsgBox("O arquivo não traz o número do RPS e o da NFS-e.", MsgBoxStyle.Critical, "Informação")
            Exit Sub
        End If

        Dim vinculados As Integer = 0
        For Each item As ListViewItem In listaDados.Items
            ' Val and ToString normalize the numbers, so "000123" becomes "123". A blank or
            ' non-numeric cell becomes "0" and the row is skipped.
            Dim numeroRps As String = Val(item.SubItems(colRps).Text).ToString
            Dim numeroNfse As String = Val(item.SubItems(colNfse).Text).ToString
            If numeroRps = "0" OrElse numeroNfse = "0" Then Continue For
            ' A missing column or blank cell falls back to the form's current series in vSERIE.
            Dim serie As String = If(colSerie >= 0 AndAlso Not String.IsNullOrWhiteSpace(item.SubItems(colSerie).Text), item.SubItems(colSerie).Text.Trim, vSERIE)
            ' When there is no date column or the text is not a valid date, the import moment is
            ' used as the emission date.
            Dim emissao As Date = Now
            If colEmissao >= 0 AndAlso IsDate(item.SubItems(colEmissao).Text) Then emissao = CDate(item.SubItems(colEmissao).Text)

            ' MAX picks the latest lot in which this RPS was sent for the company, series and
            ' current environment. strConn1 is used as it is, so it must already be open.
            Using cmd As New SqlCommand("SELECT MAX(NumeroLote) FROM RPS WHERE CodEmpresa=@Empresa AND NumeroRPS=@Rps AND SerieRPS=@Serie AND RPSProducao=@Producao", strConn1)
                cmd.Parameters.AddWithValue("@Empresa", vCODEMPRESA)
                cmd.Parameters.AddWithValue("@Rps", Val(numeroRps))
                cmd.Parameters.AddWithValue("@Serie", serie)
                cmd.Parameters.AddWithValue("@Producao", dadosConfigurador.AmbienteProducao)
                Dim lote As Object = cmd.ExecuteScalar()
                ' An RPS with no recorded lot is skipped. It stays uncoloured and is not counted.
                If lote Is Nothing OrElse IsDBNull(lote) Then Continue For
                ' vNUMEROLOTE is shared form state, set here so the updates below apply to the lot
                ' just found.
                vNUMEROLOTE = lote.ToString
            End Using

            ' The verification code and URL become empty strings when their columns are missing.
            ' The competence is the emission's month and year in "MM/yyyy" form.
            UPDATE_RPS(numeroNfse, If(colCodigo >= 0, item.SubItems(colCodigo).Text.Trim, ""), If(colUrl >= 0, item.SubItems(colUrl).Text.Trim, ""),
                       emissao, Format(emissao, "MM/yyyy"), numeroRps, serie)
            ' The lot of each linked RPS is marked "NFS-e Gerada". The row turns blue as a visible
            ' sign that it was linked.
            UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, String.Empty, "NFS-e Gerada", String.Empty, True)
            item.ForeColor = Color.Blue
            vinculados += 1
        Next

        lbMensagem.Text = String.Format("{0} NFS-e vinculada(s) aos RPS's.", vinculados)
        lbMensagem.ForeColor = If(vinculados > 0, Color.Blue, Color.Red)
        btnCancelar.Enabled = True
    End Sub

    ''' <summary>Grava na AIDFGoverna a numeração da prefeitura (RPS, código e sequencial) lida do arquivo AIDF.</summary>
    Private Sub GravarAIDFImportado()
        ' Processes every row of listaDados and counts only the rows that actually inserted a
        ' record.
        Dim gravados As Integer = 0
        For Each item As ListViewItem In listaDados.Items
            ' The existence check makes re-importing the same file harmless. An RPS number already
            ' stored for the company is left untouched, and its row is not counted.
            Using cmd As New SqlCommand("IF NOT EXISTS (SELECT 1 FROM AIDFGoverna WHERE CodEmpresa=@Empresa AND NumeroRpsPref=@Rps) " &
                                        "INSERT INTO AIDFGoverna (CodEmpresa, NumeroRpsPref, CodigoVerificacaoPref, NumeroSequencialPref, Utilizado) VALUES (@Empresa, @Rps, @Codigo, @Sequencial, 0)", strConn1)
                cmd.Parameters.AddWithValue("@Empresa", vCODEMPRESA)
                ' The AIDF list supplies the prefecture RPS number in column 1, the verification
                ' code in column 2 and the sequential number in column 3. New rows start as not
                ' used.
                cmd.Parameters.AddWithValue("@Rps", Val(item.SubItems(1).Text))
                cmd.Parameters.AddWithValue("@Codigo", item.SubItems(2).Text.Trim)
                cmd.Parameters.AddWithValue("@Sequencial", CInt(Val(item.SubItems(3).Text)))
                If cmd.ExecuteNonQuery() > 0 Then gravados += 1
            End Using
        Next
        lbMensagem.Text = String.Format("{0} registro(s) AIDF gravado(s).", gravados)
        lbMensagem.ForeColor = Color.Blue
    End Sub

#End Region

#Region "Menu da lista de lotes"

    ''' <summary>
    ''' The menu acts only on lot lists. More than six columns are required because the actions read
    ''' up to subitem 6.
    ''' </summary>
    Private Function ListaDeLotes() As Boolean
        Return {"Consultar Lote Rps", "Consultar Situação do Lote Rps", "Consultar Lotes Gerados"}.Contains(cbxServicos.Text.Trim) AndAlso listaDados.Columns.Count > 6
    End Function

    ''' <summary>Lote que pode ser excluído: sem NFS-e gerada nem processamento com sucesso.</summary>
    Private Function LotePermiteExclusao(item As ListViewItem) As Boolean
        ' The status in column 2 is compared in upper case by substring. Any status containing
        ' either phrase blocks deletion.
        Dim status As String = item.SubItems(2).Text.ToUpper
        Return Not status.Contains("NFS-E GERADA") AndAlso Not status.Contains("PROCESSADO COM SUCESSO")
    End Function

    Private Sub ContextMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenu.Opening
        ' As opções agem sobre o lote selecionado na lista de lotes.
        If Not ListaDeLotes() OrElse listaDados.Items.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If
        Dim selecionado As Boolean = listaDados.SelectedItems.Count > 0
        mnuVisualizarRPS.Enabled = selecionado
        mnuLocalizarLote.Enabled = True
        mnuImprimirRPS.Enabled = selecionado
        mnuExcluirLote.Enabled = selecionado AndAlso LotePermiteExclusao(listaDados.SelectedItems(0))
        ' The bulk option depends on any listed lot qualifying, not on the selection, so it can be
        ' enabled with nothing selected.
        ExcluirLotesComErroToolStripMenuItem.Enabled = listaDados.Items.Cast(Of ListViewItem).Any(Function(x) LotePermiteExclusao(x))
    End Sub

    ''' <summary>Mostra em gridResposta os RPS do lote selecionado.</summary>
    Private Sub mnuVisualizarRPS_Click(sender As Object, e As EventArgs) Handles mnuVisualizarRPS.Click
        If listaDados.SelectedItems.Count = 0 Then
            MsgBox("Selecione um Lote na Lista.", MsgBoxStyle.Information, "Informação")
            Exit Sub
        End If
        Dim tabela As New DataTable
        Using cmd As New SqlCommand("SELECT NumeroLote, NumeroRPS, SerieRPS, NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, StatusRps, DataCancelamento FROM RPS WHERE CodEnvioLoteRPS=@CodEnvio ORDER BY NumeroRPS", strConn1)
            ' Column 6 holds the lot's send code, which ties the RPS rows to this lot.
            cmd.Parameters.AddWithValue("@CodEnvio", Val(listaDados.SelectedItems(0).SubItems(6).Text))
            Using leitor As SqlDataReader = cmd.ExecuteReader()
                ' DataTable.Load builds the grid columns from the query's column names.
                tabela.Load(leitor)
            End Using
        End Using
        gridResposta.DataSource = tabela.DefaultView
        lbQtdRegistroResposta.Text = tabela.Rows.Count.ToString & " RPS(s) no lote " & listaDados.SelectedItems(0).SubItems(1).Text & "."
    End Sub

    Private Sub mnuExcluirLote_Click(sender As Object, e As EventArgs) Handles mnuExcluirLote.Click
        If listaDados.SelectedItems.Count = 0 Then
            MsgBox("Selecione um Lote na Lista.", MsgBoxStyle.Information, "Informação")
            Exit Sub
        End If
        ExcluirLoteSelecionado()
    End Sub

    ''' <summary>Excluir Todos os Lotes Permitidos: exclui, um a um, os lotes listados sem NFS-e gerada.</summary>
    Private Sub ExcluirLotesComErroToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExcluirLotesComErroToolStripMenuItem.Click
        ' The qualifying rows are copied into a list first, so the loop does not enumerate
        ' listaDados.Items itself while each deletion runs.
        For Each item As ListViewItem In listaDados.Items.Cast(Of ListViewItem).Where(Function(x) LotePermiteExclusao(x)).ToList()
            ' ExcluirLoteSelecionado works only on the first selected item, so each lot is made
            ' the only selection before the call.
            listaDados.SelectedItems.Clear()
            item.Selected = True
            ExcluirLoteSelecionado()
        Next
        lbRegistros.Text = listaDados.Items.Count.ToString & " Lote(s) listados."
    End Sub

    Private Sub ExcluirLoteSelecionado()
        With listaDados.SelectedItems(0)
            ' The check is repeated here because the single-lot menu path also reaches this
            ' method. A blocked lot gets a message showing its number and status.
            If Not LotePermiteExclusao(listaDados.SelectedItems(0)) Then
                MsgBox("O Lote " & .SubItems(1).Text & " não pode ser excluído (" & .SubItems(2).Text & ").", MsgBoxStyle.Information, "Informação")
                Exit Sub
            End If
            ' Columns 5, 1 and 6 are passed as integers through Val and CInt, followed by the
            ' status text and the text of column 3.
            deletarLoteRPS(CInt(Val(.SubItems(5).Text)), CInt(Val(.SubItems(1).Text)), CInt(Val(.SubItems(6).Text)), .SubItems(2).Text, .SubItems(3).Text)
        End With
    End Sub

#End Region

#Region "Resposta da prefeitura"

    ''' <summary>Duplo clique na resposta: abre a NFS-e no endereço de autenticidade da prefeitura.</summary>
    Private Sub gridResposta_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridResposta.CellDoubleClick
        ' A double click on the header row gives index -1 and is ignored.
        If e.RowIndex < 0 Then Exit Sub
        Dim linha As DataGridViewRow = gridResposta.Rows(e.RowIndex)
        ' Each field is looked up under several column names, so the lookup works whatever names
        ' the current response's columns carry. A field with no matching column is passed as an
        ' empty string.
        Dim url As String = RetornaUrlNfse(ValorDaResposta(linha, "NumeroNfse", "Nfse", "NFS-e"), ValorDaResposta(linha, "CodigoVerificacao", "CodVerificacao", "Codigo Verificacao"),
                                           ValorDaResposta(linha, "NumeroRps", "Rps"), ValorDaResposta(linha, "SerieRps", "Serie"), ValorDaResposta(linha, "UrlNfse", "Url", "URL NFS-e", "LinkNfse"))
        If String.IsNullOrWhiteSpace(url) Then
            MsgBox("Não há endereço de autenticidade para esta NFS-e.", MsgBoxStyle.Information, "Informação")
            Exit Sub
        End If
        ' The URL is wrapped in quotes so that characters such as "&" reach the browser as one
        ' argument.
        Process.Start("IExplore.exe", """" & url & """")
    End Sub

    ''' <summary>Valor, na linha da resposta, da primeira coluna com um destes nomes (sem diferenciar maiúsculas).</summary>
    Private Function ValorDaResposta(linha As DataGridViewRow, ParamArray nomes() As String) As String
        ' The order of the names sets the priority. The first name that exists as a column returns
        ' its value, even an empty one, without trying the later names.
        For Each nome In nomes
            For Each coluna As DataGridViewColumn In gridResposta.Columns
                If String.Equals(coluna.Name, nome, StringComparison.OrdinalIgnoreCase) Then Return NZ(linha.Cells(coluna.Index).Value, "").ToString.Trim
            Next
        Next
        Return String.Empty
    End Function

#End Region

#Region "Filtros e campos"

    Private Sub cbxServicos_SelectedValueChanged(sender As Object, e As EventArgs) Handles cbxServicos.SelectedValueChanged
        AtivarServicoSelecionado()
    End Sub

    Private Sub cbxServicos_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cbxServicos.KeyPress
        ' A opção só se escolhe na lista.
        e.Handled = True
    End Sub

    Private Sub cbxEmpresas_Enter(sender As Object, e As EventArgs) Handles cbxEmpresas.Enter
        ' Sem empresa escolhida, a lista abre ao entrar no campo.
        If cbxEmpresas.SelectedIndex < 0 AndAlso cbxEmpresas.Items.Count > 0 Then cbxEmpresas.DroppedDown = True
    End Sub

    Private Sub rdbPorFiltro_CheckedChanged(sender As Object, e As EventArgs) Handles rdbPorData.CheckedChanged, rdbPorRPS.CheckedChanged, rdbPorLoteRPS.CheckedChanged, rdbPorNFSE.CheckedChanged
        ' CheckedChanged fires for both the button being cleared and the one being checked, so
        ' AtivarFiltro runs twice on each switch.
        AtivarFiltro()
    End Sub

    Private Sub rdbPorFiltro_Enter(sender As Object, e As EventArgs) Handles rdbPorData.Enter, rdbPorRPS.Enter, rdbPorLoteRPS.Enter
        ' Chegar ao filtro pelo teclado já o escolhe.
        DirectCast(sender, RadioButton).Checked = True
    End Sub

    Private Sub lbDataInicial_Click(sender As Object, e As EventArgs) Handles lbDataInicial.Click
        DataInicialDateTimePicker.Focus()
    End Sub

    Private Sub lbDataFinal_Click(sender As Object, e As EventArgs) Handles lbDataFinal.Click
        DataFinalDateTimePicker.Focus()
    End Sub

    Private Sub lbNotaInicial_Click(sender As Object, e As EventArgs) Handles lbNotaInicial.Click
        txtNotaInicial.Focus()
    End Sub

    Private Sub lbNotaFinal_Click(sender As Object, e As EventArgs) Handles lbNotaFinal.Click
        txtNotaFinal.Focus()
    End Sub

    Private Sub Campo_Enter(sender As Object, e As EventArgs) Handles DataInicialDateTimePicker.Enter, DataFinalDateTimePicker.Enter, txtNotaInicial.Enter, txtNotaFinal.Enter, txtSerie.Enter
        ' The focused field is highlighted, and Campo_Leave restores white when focus leaves.
        DirectCast(sender, Control).BackColor = Color.LightCyan
    End Sub

    Private Sub Campo_Leave(sender As Object, e As EventArgs) Handles DataInicialDateTimePicker.Leave, DataFinalDateTimePicker.Leave, txtNotaInicial.Leave, txtNotaFinal.Leave, txtSerie.Leave
        DirectCast(sender, Control).BackColor = Color.White
        ' Leaving the initial number corrects the final number. The series is stored trimmed and
        ' in upper case.
        If sender Is txtNotaInicial Then AjustarNumeroFinal()
        If sender Is txtSerie Then txtSerie.Text = txtSerie.Text.Trim.ToUpper
    End Sub

    Private Sub txtNotaInicial_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNotaInicial.KeyDown
        If e.KeyCode = Keys.Enter Then AjustarNumeroFinal()
    End Sub

    ''' <summary>O número final nunca fica abaixo do inicial (vazio ou menor recebe o inicial).</summary>
    Private Sub AjustarNumeroFinal()
        ' For example, an initial 150 with a final 100 makes the final 150. An empty final reads
        ' as 0 through Val and also becomes 150.
        If Val(txtNotaFinal.Text) < Val(txtNotaInicial.Text) Then txtNotaFinal.Text = txtNotaInicial.Text
    End Sub

    ''' <summary>A data final nunca fica antes da inicial.</summary>
    Private Sub Datas_Validated(sender As Object, e As EventArgs) Handles DataInicialDateTimePicker.Validated, DataFinalDateTimePicker.Validated
        ' The final date is moved to the initial date, never the other way, whichever picker was
        ' validated.
        If IsDate(DataInicialDateTimePicker.Value) AndAlso IsDate(DataFinalDateTimePicker.Value) AndAlso
           CDate(DataFinalDateTimePicker.Value) < CDate(DataInicialDateTimePicker.Value) Then
            DataFinalDateTimePicker.Value = CDate(DataInicialDateTimePicker.Value)
        End If
    End Sub

    ''' <summary>O texto personalizado substitui a discriminação montada; as demais opções do texto não se somam a ele.</summary>
    Private Sub OpcoesTexto_CheckedChanged(sender As Object, e As EventArgs) Handles chkDadosBoleto.CheckedChanged, chkSepararServicos.CheckedChanged, chkTextoPersonalizado.CheckedChanged, chkVencimentoNota.CheckedChanged
        ' Clearing the other boxes raises this handler again with Checked False. That call reaches
        ' the Else branch and changes nothing, so the cascade stops there.
        If sender Is chkTextoPersonalizado Then
            If chkTextoPersonalizado.Checked Then
                chkDadosBoleto.Checked = False
                chkSepararServicos.Checked = False
                chkVencimentoNota.Checked = False
            End If
        ElseIf DirectCast(sender, CheckBox).Checked Then
            chkTextoPersonalizado.Checked = False
        End If
    End Sub

#End Region

End Class
End Namespace
