' Loads the selected company's settings and drives the filter screen for two tabs: tab 0 sends by
' e-mail and the other tab by WhatsApp, whose controls carry a "Whats" suffix. Every shared
' handler branches on TabControl.SelectedIndex rather than on the sender. A company must be chosen
' first, because that handler fills dadosEmpresa, dadosConfigurador and the combos that the other
' handlers read. The filter button validates the filters held in _envioEmail, then opens a wait
' form and starts BwkFiltrarDocumentos. The grid handlers read InfoEnvioEmail items from the
' grid's DataSource, and both tabs share _listaEmails for selection.
Imports BetterEditBox
Imports ServiceNFSe.Util

Imports DevExpress.XtraReports.UI
Imports MessagingToolkit.QRCode

Namespace Forms
Partial Public Class FrmEnvioMensagens
    Inherits Form

#Region "Componentes"

    ''' <summary>
    ''' Sets the company-wide state that the rest of the form reads. Clearing the selection empties
    ''' that state and disables the controls. A real selection loads the company, its configuration
    ''' and the combos of the active tab.
    ''' </summary>
    Private Sub CbxEmpresas_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboEmpresas.SelectedIndexChanged
        Try
            ' SelectedIndex is -1 when nothing is selected. The company code goes back to 0 and
            ' the loaded objects go back to Nothing, so no data from the previous company is left
            ' behind.
            If CboEmpresas.SelectedIndex = -1 Then
                vCODEMPRESA = 0
                dadosEmpresa = Nothing
                dadosConfigurador = Nothing
                _envioEmail = Nothing

                ' The second argument tells HabilitarComponentes which tab's controls to handle.
                ' It is True only while the e-mail tab is active.
                HabilitarComponentes(False, TabControl.SelectedIndex.Equals(0))
            Else
                ' The company code is read from the first four characters of the combo text (Mid
                ' is 1-based). For example, "0012 - Filial" gives 12. If those characters are not
                ' numeric, CInt throws and the catch block below shows the message.
                vCODEMPRESA = CInt(Mid(CboEmpresas.Text, 1, 4))
                ' RetornarPrestadora takes the code as a string. Its result is stored as an
                ' Integer so that the series lookup further down can compare it with an
                ' Enumeradores.Prestadora value.
                vPrestadora = CInt(RetornarPrestadora(CStr(vCODEMPRESA)))

                dadosEmpresa = Models.Empresa.ListarDadosEmpresa(vCODEMPRESA)

                ' An existing _envioEmail is moved to the new company here. When it is Nothing, as
                ' it is after a cleared selection, this line does nothing.
                If _envioEmail IsNot Nothing Then _envioEmail.CodEmpresa = vCODEMPRESA

                dadosConfigurador = Models.ConfiguracaoEmpresa.ListarDadosConfiguracao(vCODEMPRESA)

                ' Filters are reset to the defaults of the company just loaded, so that values from the
                ' previous company do not carry over.
                LimparFiltros(Enumeradores.ProcessoEmailWhatsapp.Todos)

                ' When the paths check fails, the handler stops before directories, grids and
                ' combos are prepared and before the controls are enabled. dadosEmpresa,
                ' dadosConfigurador and the reset filters have already been set at that point.
                If Not VerificaPaths(dadosEmpresa) Then Exit Sub

                ' True when the first (e-mail) tab is selected; the controls without the "Whats"
                ' suffix are then loaded. Every If(envioEmail, ...) below follows that mapping.
                Dim envioEmail As Boolean = TabControl.SelectedIndex.Equals(0)

                ' The directories are created from the code stored in the loaded company record,
                ' not from the parsed combo text.
                CriarDiretorios(CInt(dadosEmpresa.CodEmpresa))
                InicializarDataGridView(envioEmail)

                ' Only the active tab's combos are filled. The process list comes from the
                ' configuration section of the matching channel.
                CarregarComboBox(If(envioEmail, CboProcesso, CboProcessoWhats), If(envioEmail, dadosConfigurador.EmailProcesso, dadosConfigurador.WhatsAppProcesso))
                If envioEmail Then
                    ' Only the e-mail tab has an action combo, so WhatsApp skips this step.
                    CarregarComboBox(CboAcao, dadosConfigurador.EmailAcao)
                End If
                CarregarComboBox(If(envioEmail, CboBoleto, CboBoletoWhats), If(envioEmail, dadosConfigurador.EmailLayoutBoleto, dadosConfigurador.WhatsAppLayoutBoleto))
                ' The model combo receives Nothing as its source here.
                CarregarComboBox(If(envioEmail, CboModelo, CboModeloWhats), Nothing)

                If envioEmail Then
                    ' For one provider value, the series is read from DadosEntidades where
                    ' CodEntidade=15 and Descreve equals the company code. NZ turns a missing
                    ' result into an empty string before it is trimmed and upper-cased. Every
                    ' other provider uses SerieRps from the configuration.
                    TxtSerie.Text = If(vPrestadora.Equals(Enumeradores.Prestadora.SOFTPLAN), NZ(pesquisa("Codigo", "DadosEntidades", $"CodEntidade=15 And Descreve={vCODEMPRESA}"), String.Empty).ToString.Trim.ToUpper, dadosConfigurador.SerieRps)
                    ChkEnviarArquivoXml.Checked = dadosConfigurador.EmailEnviarXml
                Else
                    TxtSerieWhats.Text = If(vPrestadora.Equals(Enumeradores.Prestadora.SOFTPLAN), NZ(pesquisa("Codigo", "DadosEntidades", $"CodEntidade=15 And Descreve={vCODEMPRESA}"), String.Empty).ToString.Trim.ToUpper, dadosConfigurador.SerieRps)
                    ChkEnviarArquivoXmlWhats.Checked = dadosConfigurador.WhatsAppEnviarXml
                End If

                ' The certificate and signing flags are copied into form-wide variables whichever
                ' tab is active, so both channels use the same values.
                vUsaCertificado = dadosConfigurador.UsaCertificado
                vAssinarXmlConsulta = dadosConfigurador.AssinarXmlConsulta
                vAssinarXmlCancelamento = dadosConfigurador.AssinarXmlCancelamento

                ' Repaints the form before the controls are enabled.
                Refresh()

                HabilitarComponentes(True, envioEmail)
            End If
        Catch ex As Exception
            ' Any failure during the load ends here. Assignments made before the failure stay in
            ' place; for example, vCODEMPRESA may already hold the new code while the combos are
            ' still empty.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

    ''' <summary>
    ''' Records the chosen process in ProcessoAtual for the active tab. Each time the process
    ''' changes, the XML checkbox is reset to the channel's configured default, which discards any
    ''' manual change.
    ''' </summary>
    Private Sub CboProcesso_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboProcesso.SelectedIndexChanged, CboProcessoWhats.SelectedIndexChanged
        Try
            If TabControl.SelectedIndex.Equals(0) Then
                ' SelectedIndex drops to -1 while the combo is cleared or reloaded. Nothing is
                ' read in that state.
                If CboProcesso.SelectedIndex >= 0 Then
                    ProcessoAtual = CboProcesso.SelectedValue

                    ChkEnviarArquivoXml.Checked = dadosConfigurador.EmailEnviarXml
                End If
            Else
                If CboProcessoWhats.SelectedIndex >= 0 Then
                    ProcessoAtual = CboProcessoWhats.SelectedValue

                    ChkEnviarArquivoXmlWhats.Checked = dadosConfigurador.WhatsAppEnviarXml
                End If
            End If
        Catch ex As Exception
            ' GetExceptionInfo adds the handler name to the exception details in the message.
            MsgBox($"Não foi possível realizar o processo.{vbNewLine}{GetExceptionInfo(ex, "CboProcesso_SelectedIndexChanged")}", MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

    ''' <summary>
    ''' Lets Enter move focus to the next control, the same as Tab.
    ''' </summary>
    Private Sub FrmEnvioMensagens_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Convert.ToChar(Keys.Enter) Then
            'Send "Tab"
            SendKeys.Send("{TAB}")
            ' The key is marked handled, so the Enter character is not processed any further.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: check the model, reset the grid, load the screen values into
    ''' _envioEmail, set the buttons, validate, then start the background query. The boolean
    ''' arguments mean different things. InicializarDataGridView and HabilitarBotoes take True for
    ''' e-mail, while CarregarValoresEnvioEmail and ValidarFiltros take True for WhatsApp.
    ''' </summary>
    Private Sub BtnFiltrar_Click(sender As Object, e As EventArgs) Handles BtnFiltrar.Click, BtnFiltrarWhats.Click
        Try
            If TabControl.SelectedIndex.Equals(0) Then
                ' A query without a model is refused before any state changes.
                If IsNothing(CboModelo.SelectedValue) Then
                    MsgBox("Nenhum Modelo selecionado", MsgBoxStyle.Information, "Atenção")
                    Exit Sub
                End If

                InicializarDataGridView(True)
                CarregarValoresEnvioEmail(False)
                HabilitarBotoes(True)

                ' Validation runs only after CarregarValoresEnvioEmail has copied the screen
                ' values. If it fails, the grid has already been reset and no query starts.
                If Not _envioEmail.ValidarFiltros(False) Then
                    MsgBox(_envioEmail.UltimoErro(), MsgBoxStyle.Information, "Atenção")
                    Return
                End If

                ' The wait form is opened before the worker starts. If the worker is still busy,
                ' RunWorkerAsync throws, and the catch block shows that message.
                _formEspera = FrmEspera.Iniciar(Me, $"Consultando Documentos{vbNewLine}Aguarde...", "Aguarde")
                BwkFiltrarDocumentos.RunWorkerAsync()
            Else
                If IsNothing(CboModeloWhats.SelectedValue) Then
                    MsgBox("Nenhum Modelo selecionado", MsgBoxStyle.Information, "Atenção")
                    Exit Sub
                End If

                InicializarDataGridView(False)
                CarregarValoresEnvioEmail(True)
                HabilitarBotoes(False)

                If Not _envioEmail.ValidarFiltros(True) Then
                    MsgBox(_envioEmail.UltimoErro(), MsgBoxStyle.Information, "Atenção")
                    Return
                End If

                _formEspera = FrmEspera.Iniciar(Me, $"Consultando Documentos{vbNewLine}Aguarde...", "Aguarde")
                BwkFiltrarDocumentos.RunWorkerAsync()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

#Region "Eventos doDataGridView"

    ''' <summary>
    ''' Shows the message of the entered row in the rich-text box. The row's InfoEnvioEmail is found
    ''' by indexing the DataSource with the row index. Each " | " separator becomes a line break, so
    ''' "Linha 1 | Linha 2" shows on two lines.
    ''' </summary>
    Private Sub DgvDados_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DgvDados.CellEnter, DgvDadosWhats.CellEnter
        Try
            If TabControl.SelectedIndex.Equals(0) Then
                ' A row index of -1 is the header, so the message box is cleared.
                If e.RowIndex > -1 Then
                    rtMensagem.Text = CType(DgvDados.DataSource(e.RowIndex), Controladores.Emails.InfoEnvioEmail).Mensagem.Replace(" | ", vbNewLine)
                Else
                    rtMensagem.Text = String.Empty
                End If
            Else
                If e.RowIndex > -1 Then
                    rtMensagemWhats.Text = CType(DgvDadosWhats.DataSource(e.RowIndex), Controladores.Emails.InfoEnvioEmail).Mensagem.Replace(" | ", vbNewLine)
                Else
                    rtMensagemWhats.Text = String.Empty
                End If
            End If
        Catch ex As Exception
            MsgBox($"Não foi possível realizar o processo.{vbNewLine}{GetExceptionInfo(ex, "miAplicarFiltro_Click")}", MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the displayed value of icon columns for an image and sets each cell's tooltip. The
    ''' item is taken from the DataSource at the same row index. Columns that match no case keep
    ''' their value unchanged.
    ''' </summary>
    Private Sub DgvDados_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DgvDados.CellFormatting, DgvDadosWhats.CellFormatting
        Try
            If TabControl.SelectedIndex.Equals(0) Then
                Dim row As Integer = e.RowIndex, column As Integer = e.ColumnIndex

                If row > -1 Then
                    Dim informacao As Controladores.Emails.InfoEnvioEmail = DgvDados.DataSource(e.RowIndex)
                    Dim info As String = String.Empty
                    Dim enviar As Boolean = False

                    ' The status column sets its icon directly. The attachment columns only set
                    ' the enviar and info values, and the shared block after the Select applies
                    ' them.
                    Select Case e.ColumnIndex
                        Case DgvDados.Columns("ImgSituacao").Index
                            ' An Alerta, Erro or Informacao type takes priority over the
                            ' processing state.
                            Select Case informacao.TipoInformacao
                                Case Enumeradores.TipoInfoEnvioEmail.Alerta
                                    e.Value = My.Resources.exclamation_yellow_16x16
                                    DgvDados.Rows(row).Cells(column).ToolTipText = "Alerta."
                                Case Enumeradores.TipoInfoEnvioEmail.Erro
                                    e.Value = My.Resources.exclamation_red_16x16
                                    DgvDados.Rows(row).Cells(column).ToolTipText = "Erro."
                                Case Enumeradores.TipoInfoEnvioEmail.Informacao
                                    e.Value = My.Resources.information_blue_16x16
                                    DgvDados.Rows(row).Cells(column).ToolTipText = "Informação."
                                Case Else
                                    ' Date.MinValue marks a document that has not been processed.
                                    ' A later timestamp means a run has happened, and
                                    ' ProcessoFinalizado tells success from failure.
                                    If informacao.DataHoraProcesso > Date.MinValue Then
                                        If informacao.ProcessoFinalizado Then
                                            e.Value = My.Resources.ok_green
                                            DgvDados.Rows(row).Cells(column).ToolTipText = "O processo foi realizado com sucesso."
                                        Else
                                            e.Value = My.Resources.remove_16x16
                                            DgvDados.Rows(row).Cells(column).ToolTipText = "O processo não foi realizado."
                                        End If
                                    Else
                                        ' For an unprocessed document, the icon shows whether it
                                        ' would be sent again or sent for the first time.
                                        If informacao.Reenvio Then
                                            e.Value = My.Resources.mail_go_16x16
                                            DgvDados.Rows(row).Cells(column).ToolTipText = "Este documento já foi enviado anteriormente."
                                        Else
                                            e.Value = My.Resources.mail_16x16
                                            DgvDados.Rows(row).Cells(column).ToolTipText = "Este será o primeiro envio desse documento."
                                        End If
                                    End If
                            End Select

                        Case DgvDados.Columns("ImgXMLEnviado").Index
                            enviar = informacao.EnviarXML
                            info = "O arquivo XML"

                        Case DgvDados.Columns("ImgNFSeEnviada").Index
                            enviar = informacao.EnviarEspelhoNFSe
                            info = "O arquivo Do espelho da NFS-e"

                        Case DgvDados.Columns("ImgBoletoEnviado").Index
                            enviar = informacao.EnviarBoleto
                            info = "O arquivo Do boleto"

                        Case DgvDados.Columns("ImgReciboLocacaoEnviado").Index
                            enviar = informacao.EnviarReciboLocacao
                            info = "O arquivo Do recibo de locação"

                        Case DgvDados.Columns("ImgDanfeEnviada").Index
                            enviar = informacao.EnviarDanfe
                            info = "O arquivo da danfe"

                        Case DgvDados.Columns("ImgDanfceEnviada").Index
                            enviar = informacao.EnviarDanfce
                            info = "O arquivo da danfce"

                    End Select

                    ' info is only non-empty for the six attachment columns. For example,
                    ' EnviarBoleto = True in the boleto column gives the forward icon and "O
                    ' arquivo Do boleto será processado."
                    If Not String.IsNullOrWhiteSpace(info) Then
                        If enviar Then
                            e.Value = My.Resources.document_forward_16x16
                            DgvDados.Rows(row).Cells(column).ToolTipText = info & " será processado."
                        Else
                            e.Value = My.Resources.document_remove_16x16
                            DgvDados.Rows(row).Cells(column).ToolTipText = info & " não será processado."
                        End If

                        ' Only the boleto column gets the extra double-click hint.
                        If column.Equals(DgvDados.Columns("ImgBoletoEnviado").Index) Then
                            DgvDados.Rows(row).Cells(column).ToolTipText &= $"{vbNewLine}Dois cliques para visualizar a Mensagem Livre."
                        End If
                    End If
                End If
            Else
                ' Mirrors the e-mail branch with the "Whats"-suffixed column names and the same
                ' icons and texts.
                Dim row As Integer = e.RowIndex, column As Integer = e.ColumnIndex

                If row > -1 Then
                    Dim informacao As Controladores.Emails.InfoEnvioEmail = DgvDadosWhats.DataSource(e.RowIndex)
                    Dim info As String = String.Empty
                    Dim enviar As Boolean = False

                    Select Case e.ColumnIndex
                        Case DgvDadosWhats.Columns("ImgSituacaoWhats").Index
                            Select Case informacao.TipoInformacao
                                Case Enumeradores.TipoInfoEnvioEmail.Alerta
                                    e.Value = My.Resources.exclamation_yellow_16x16
                                    DgvDadosWhats.Rows(row).Cells(column).ToolTipText = "Alerta."
                                Case Enumeradores.TipoInfoEnvioEmail.Erro
                                    e.Value = My.Resources.exclamation_red_16x16
                                    DgvDadosWhats.Rows(row).Cells(column).ToolTipText = "Erro."
                                Case Enumeradores.TipoInfoEnvioEmail.Informacao
                                    e.Value = My.Resources.information_blue_16x16
                                    DgvDadosWhats.Rows(row).Cells(column).ToolTipText = "Informação."
                                Case Else
                                    If informacao.DataHoraProcesso > Date.MinValue Then
                                        If informacao.ProcessoFinalizado Then
                                            e.Value = My.Resources.ok_green
                                            DgvDadosWhats.Rows(row).Cells(column).ToolTipText = "O processo foi realizado com sucesso."
                                        Else
                                            e.Value = My.Resources.remove_16x16
                                            DgvDadosWhats.Rows(row).Cells(column).ToolTipText = "O processo não foi realizado."
                                        End If
                                    Else
                                        If informacao.Reenvio Then
                                            e.Value = My.Resources.mail_go_16x16
                                            DgvDadosWhats.Rows(row).Cells(column).ToolTipText = "Este documento já foi enviado anteriormente."
                                        Else
                                            e.Value = My.Resources.mail_16x16
                                            DgvDadosWhats.Rows(row).Cells(column).ToolTipText = "Este será o primeiro envio desse documento."
                                        End If
                                    End If
                            End Select

                        Case DgvDadosWhats.Columns("ImgXMLEnviadoWhats").Index
                            enviar = informacao.EnviarXML
                            info = "O arquivo XML"

                        Case DgvDadosWhats.Columns("ImgNFSeEnviadaWhats").Index
                            enviar = informacao.EnviarEspelhoNFSe
                            info = "O arquivo Do espelho da NFS-e"

                        Case DgvDadosWhats.Columns("ImgBoletoEnviadoWhats").Index
                            enviar = informacao.EnviarBoleto
                            info = "O arquivo Do boleto"

                        Case DgvDadosWhats.Columns("ImgReciboLocacaoEnviadoWhats").Index
                            enviar = informacao.EnviarReciboLocacao
                            info = "O arquivo Do recibo de locação"

                        Case DgvDadosWhats.Columns("ImgDanfeEnviadaWhats").Index
                            enviar = informacao.EnviarDanfe
                            info = "O arquivo da danfe"

                        Case DgvDadosWhats.Columns("ImgDanfceEnviadaWhats").Index
                            enviar = informacao.EnviarDanfce
                            info = "O arquivo da danfce"

                    End Select

                    If Not String.IsNullOrWhiteSpace(info) Then
                        If enviar Then
                            e.Value = My.Resources.document_forward_16x16
                            DgvDadosWhats.Rows(row).Cells(column).ToolTipText = info & " será processado."
                        Else
                            e.Value = My.Resources.document_remove_16x16
                            DgvDadosWhats.Rows(row).Cells(column).ToolTipText = info & " não será processado."
                        End If

                        If column.Equals(DgvDadosWhats.Columns("ImgBoletoEnviadoWhats").Index) Then
                            DgvDadosWhats.Rows(row).Cells(column).ToolTipText &= $"{vbNewLine}Dois cliques para visualizar a Mensagem Livre."
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox($"Não foi possível realizar o processo.{vbNewLine}{GetExceptionInfo(ex, "miAplicarFiltro_Click")}", MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

    Private Sub DgvDados_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DgvDados.KeyPress, DgvDadosWhats.KeyPress
        Try
            If TabControl.SelectedIndex.Equals(0) Then
                ' Space toggles the checkbox of the first selected row only. The Rows.Count guard
                ' covers an empty grid. The WhatsApp grid's column is "ChkSelecionadoWhats".
                If (DgvDados.Rows.Count > 0) AndAlso e.KeyChar = Chr(Keys.Space) Then
                    ' If the grid has rows but none is selected, SelectedRows(0) throws, and the
                    ' catch block shows the message.
                    DgvDados.Item("ChkSelecionado", DgvDados.SelectedRows(0).Index).Value = Not DgvDados.Item("ChkSelecionado", DgvDados.SelectedRows(0).Index).Value
                End If
            Else
                If (DgvDadosWhats.Rows.Count > 0) AndAlso e.KeyChar = Chr(Keys.Space) Then
                    DgvDadosWhats.Item("ChkSelecionadoWhats", DgvDadosWhats.SelectedRows(0).Index).Value = Not DgvDadosWhats.Item("ChkSelecionadoWhats", DgvDadosWhats.SelectedRows(0).Index).Value
                End If
            End If
        Catch ex As Exception
            MsgBox($"Não foi possível realizar o processo.{vbNewLine}{GetExceptionInfo(ex, "miAplicarFiltro_Click")}", MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Marks every item in _listaEmails as selected. Both tabs share this list, and only the
    ''' counters and grid of the active tab are updated. The selected count is worked out again from
    ''' the list, so it equals the listed count.
    ''' </summary>
    Private Sub BtnSelecionarTodos_Click(sender As Object, e As EventArgs) Handles BtnSelecionarTodos.Click, BtnSelecionarTodosWhats.Click
        _listaEmails.ToList.ForEach(Sub(x)
                                        x.Selecionado = True
                                    End Sub)
        If TabControl.SelectedIndex.Equals(0) Then
            lbListados.Text = $"{_listaEmails.Count} - E-mails listados"
            lbSelecionados.Text = $"{_listaEmails.ToList.FindAll(Function(x) x.Selecionado.Equals(True)).Count} - E-mails selecionados"
            ' Refresh repaints the grid so its checkbox column shows the new flags.
            DgvDados.Refresh()
        Else
            lbListadosWhats.Text = $"{_listaEmails.Count} - Documentos listados"
            lbSelecionadosWhats.Text = $"{_listaEmails.ToList.FindAll(Function(x) x.Selecionado.Equals(True)).Count} - Documentos selecionados"
            DgvDadosWhats.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Flips the flag of every item in _listaEmails. For example, 10 listed with 3 selected leaves
    ''' 7 selected. The counters are recalculated from the list for the active tab only.
    ''' </summary>
    Private Sub BtnInverterSelecao_Click(sender As Object, e As EventArgs) Handles BtnInverterSelecao.Click, BtnInverterSelecaoWhats.Click
        _listaEmails.ToList.ForEach(Sub(x)
                                        x.Selecionado = Not x.Selecionado
                                    End Sub)
        If TabControl.SelectedIndex.Equals(0) Then
            lbListados.Text = $"{_listaEmails.Count} - E-mails listados"
            lbSelecionados.Text = $"{_listaEmails.ToList.FindAll(Function(x) x.Selecionado.Equals(True)).Count} - E-mails selecionados"
            ' Repaints the e-mail grid so its checkboxes show the flipped flags.
            DgvDados.Refresh()
        Else
            lbListadosWhats.Text = $"{_listaEmails.Count} - Documentos listados"
            lbSelecionadosWhats.Text = $"{_listaEmails.ToList.FindAll(Function(x) x.Selecionado.Equals(True)).Count} - Documentos selecionados"
            ' Repaints the WhatsApp grid so its checkboxes show the flipped flags.
            DgvDadosWhats.Refresh()
        End If
    End Sub

#End Region

End Class
End Namespace
