' Handles the search button on the main form. It checks the company, the service, the filter radio
' button, the date or number range and the series in turn, and stops at the first failure. It then
' loads matching rows into listaDados through CarregarConsultas, with arguments chosen by the pair
' of service text and checked filter. When rows come back, it enables the action button for that
' service (generate lot, transmit or cancel) and, for some providers, shows the last lot number.
' For SAO_PAULO_WS lot sending by date, a dialog first lists RPS older than a configured day count
' and narrows the date range before the main load.
Imports ServiceNFSe.Util.Funcoes

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Declaração de Variáveis"
#End Region

#Region "Programação dos Botões"
    Private Sub btnPesquisar_Click(sender As Object, e As EventArgs) Handles btnPesquisar.Click
        ' Passes an empty text and this method's name, read through reflection, to
        ' gravarLogErrosProcessos before anything else runs.
        Util.Funcoes.gravarLogErrosProcessos("", System.Reflection.MethodBase.GetCurrentMethod().Name)
        Dim total As Integer = 0
        ' Clears earlier results and messages before validating, so a search that fails validation
        ' leaves no stale rows in the grid.
        gridResposta.DataSource = Nothing
        txtValidacao.SendToBack()
        lbMensagem.Text = ""

        ' Each check below follows the same pattern: show a message, focus the offending control
        ' and exit. Only the first failing check is reported.
        If String.IsNullOrWhiteSpace(cbxEmpresas.Text) Then
            MsgBox("Informe a Empresa!", MsgBoxStyle.Critical, "Informação")
            cbxEmpresas.Focus()
            ' Opens the list so the user can pick a company right away.
            cbxEmpresas.DroppedDown = True
            Exit Sub
        End If

        If String.IsNullOrWhiteSpace(cbxServicos.Text) Then
            MsgBox("Selecione uma das opções!", MsgBoxStyle.Critical, "Informação")
            cbxServicos.Focus()
            cbxServicos.DroppedDown = True
            Exit Sub
        End If

        ' At least one of the four filter radio buttons must be checked. Which one is checked
        ' decides the range validated next and the arguments passed to CarregarConsultas.
        If rdbPorData.Checked = False AndAlso rdbPorRPS.Checked = False AndAlso rdbPorLoteRPS.Checked = False AndAlso rdbPorNFSE.Checked = False Then
            MsgBox("Selecione um dos Filtros: Por Data, Por RPS ou Por Lotes com Erro!      ", MsgBoxStyle.Critical, "Informação")
            rdbPorData.Focus()
            Exit Sub
        Else
            If rdbPorData.Checked = True Then
                ' A picker still holding DataMinimaDatePicker is treated as a date that was never
                ' entered.
                If DataInicialDateTimePicker.Value = DataMinimaDatePicker Then
                    MsgBox("Informe a Data Inicial!      ", MsgBoxStyle.Critical, "Informação")
                    DataInicialDateTimePicker.Focus()
                    Exit Sub
                ElseIf DataFinalDateTimePicker.Value = DataMinimaDatePicker Then
                    MsgBox("Informe a Data Final!      ", MsgBoxStyle.Critical, "Informação")
                    DataFinalDateTimePicker.Focus()
                    Exit Sub

                ElseIf DataInicialDateTimePicker.Value <> DataMinimaDatePicker And DataFinalDateTimePicker.Value <> DataMinimaDatePicker Then
                    ' Equal start and end dates pass, so a single-day search is allowed; only an
                    ' end earlier than the start is rejected.
                    If CDate(DataFinalDateTimePicker.Value) < CDate(DataInicialDateTimePicker.Value) Then
                        MsgBox("Data Final não pode ser Menor que a Data Inicial!      ", MsgBoxStyle.Critical, "Informação")
                        DataFinalDateTimePicker.Focus()
                        Exit Sub
                    End If
                End If
            ElseIf rdbPorLoteRPS.Checked = True OrElse rdbPorRPS.Checked = True OrElse rdbPorNFSE.Checked = True Then
                ' Val reads the leading numeric part of the text. Empty or non-numeric text gives
                ' 0 and counts as missing: "12abc" gives 12, "abc" gives 0, so 0 itself can never
                ' be used as a bound.
                If Val(txtNotaInicial.Text) = 0 Then
                    MsgBox("Informe o Número Inicial!", MsgBoxStyle.Critical, "Informação")
                    txtNotaInicial.Focus()
                    Exit Sub
                ElseIf Val(txtNotaFinal.Text) = 0 Then
                    MsgBox("Informe o Número Final!", MsgBoxStyle.Critical, "Informação")
                    txtNotaFinal.Focus()
                    Exit Sub
                ElseIf Val(txtNotaInicial.Text) <> 0 And Val(txtNotaFinal.Text) <> 0 Then
                    ' The comparison is numeric, not textual, so a start of "9" and an end of "10"
                    ' pass because 9 < 10.
                    If Val(txtNotaFinal.Text) < Val(txtNotaInicial.Text) Then
                        MsgBox("Número Final não pode ser Menor que o Número Inicial!      ", MsgBoxStyle.Critical, "Informação")
                        txtNotaFinal.Focus()
                        Exit Sub
                    End If
                End If
            End If

        End If

        ' The series is required for every filter, even in branches below that pass an empty
        ' series to CarregarConsultas.
        If String.IsNullOrWhiteSpace(txtSerie.Text) Then
            MsgBox("Informe a Série!      ", MsgBoxStyle.Critical, "Informação")
            txtSerie.Focus()
            Exit Sub
        End If

        ' Resets the count label and disables lot generation before loading. Each branch
        ' re-enables it only when its query returns rows.
        lbRegistros.Text = "0 RPS's listados."
        btnGerarLote.Enabled = False
        ' Repaints the form so the cleared state shows before the query runs.
        Me.Refresh()
        ' The dialog is created on every search, but only the SAO_PAULO_WS date branch fills and
        ' shows it.
        Dim frmListaNota = New FrmExibeNotasQueNaoSeraoListadas
        If cbxServicos.Text = "Enviar Lote Rps" OrElse cbxServicos.Text = "Substituir NFS-e" Then
            If rdbPorData.Checked = True Then
                If vPrestadora = Enumeradores.Prestadora.SAO_PAULO_WS Then
                    ' A configured value of 0 turns the old-RPS check off entirely.
                    Dim qtdRPlsMaisXdias As Integer = dadosConfigurador.ListaRpsGeradosMaisDeXDias
                    If Not qtdRPlsMaisXdias.Equals(0) Then
                        ' Today minus the configured days, at midnight. With 30 days and today on
                        ' 15/04, dataReduzida is 16/03.
                        Dim dataReduzida As Date = Now.AddDays(-dadosConfigurador.ListaRpsGeradosMaisDeXDias).Date
                        ' Fills the dialog's listaNotas for the span from the chosen start date to
                        ' dataReduzida. The returned count decides whether the dialog is shown.
                        Dim qdtNotas As Integer = CarregarConsultaNotasNaoListadas(vCODEMPRESA, frmListaNota.listaNotas, cbxServicos.Text.Trim, txtSerie.Text.Trim, DataInicialDateTimePicker.Value, dataReduzida, True)
                        ' The dialog appears only when this comparison between dataReduzida,
                        ' formatted as dd/MM/yyyy, and the start date holds, and the count above
                        ' is not zero.
                        If dataReduzida.ToString("dd/MM/yyyy") > DataInicialDateTimePicker.Value AndAlso Not qdtNotas.Equals(0) Then
                            frmListaNota.MensagemNotasNaoListadas.Text = String.Format("De acordo com a configuração definida os RPS´s com mais de {0} dias não serão listados para a geração de lote.", dadosConfigurador.ListaRpsGeradosMaisDeXDias)
                            frmListaNota.lbTitulo.Text = String.Format("Lista de RPS´s com mais de {0} dias", dadosConfigurador.ListaRpsGeradosMaisDeXDias)
                            frmListaNota.ShowDialog()
                            ' After the dialog closes, the range becomes the last configured days
                            ' through today. This must happen before the load below, which reads
                            ' the pickers again.
                            DataInicialDateTimePicker.Value = Now.AddDays(-dadosConfigurador.ListaRpsGeradosMaisDeXDias).Date
                            DataFinalDateTimePicker.Value = Now.Date
                        End If
                    End If
                End If
                ' The date filter passes the picker values and empty number bounds. The last
                ' argument is True only in the NFS-e number branches, and False here.
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text.Trim, DataInicialDateTimePicker.Value, DataFinalDateTimePicker.Value, "", "", True, False)
                If total > 0 Then
                    btnGerarLote.Enabled = True
                    ' For these five providers, the box shows the next available lot number minus
                    ' one. If UltimoNumeroLoteDisponivel returns 58, the box shows 57.
                    If vPrestadora = Enumeradores.Prestadora.ERECHIM OrElse vPrestadora = Enumeradores.Prestadora.ALEGRETE OrElse vPrestadora = Enumeradores.Prestadora.SIMPLISS OrElse vPrestadora = Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.SYSTEM Then
                        txtUltimoLote.Text = UltimoNumeroLoteDisponivel(Val(vCODEMPRESA)) - 1
                        gbxUltimoLoteImportado.Visible = True
                        ' AndAlso binds tighter than OrElse, so the box is enabled for every
                        ' provider other than TECNOS. For TECNOS it is enabled only when
                        ' VoltarNumeracaoLoteNaExclusao is False.
                        gbxUltimoLoteImportado.Enabled = If((vPrestadora <> Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.TECNOS AndAlso Not dadosConfigurador.VoltarNumeracaoLoteNaExclusao), True, False)
                    End If
                Else
                    MsgBox("Nenhum resultado encontrado!", MsgBoxStyle.Critical, "Informação")
                    DataInicialDateTimePicker.Focus()
                End If
            ElseIf rdbPorRPS.Checked = True Then
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text.Trim, "", "", txtNotaInicial.Text, txtNotaFinal.Text, True, False)
                If total > 0 Then
                    btnGerarLote.Enabled = True
                    ' Unlike the date and NFS-e branches, the RPS-number branch also shows the
                    ' last lot for PUBLICA.
                    If vPrestadora = Enumeradores.Prestadora.ERECHIM OrElse vPrestadora = Enumeradores.Prestadora.ALEGRETE OrElse vPrestadora = Enumeradores.Prestadora.SIMPLISS OrElse vPrestadora = Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.SYSTEM OrElse vPrestadora = Enumeradores.Prestadora.PUBLICA Then
                        txtUltimoLote.Text = UltimoNumeroLoteDisponivel(Val(vCODEMPRESA)) - 1
                        gbxUltimoLoteImportado.Visible = True
                        gbxUltimoLoteImportado.Enabled = If((vPrestadora <> Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.TECNOS AndAlso Not dadosConfigurador.VoltarNumeracaoLoteNaExclusao), True, False)
                    End If
                Else
                    MsgBox("Nenhum resultado encontrado!", MsgBoxStyle.Critical, "Informação")
                    txtNotaInicial.Focus()
                End If
            ElseIf rdbPorNFSE.Checked = True Then
                ' Same bounds as the RPS branch, but the final True makes CarregarConsultas treat
                ' the range as NFS-e numbers.
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text.Trim, "", "", txtNotaInicial.Text, txtNotaFinal.Text, True, True)
                If total > 0 Then
                    btnGerarLote.Enabled = True
                    If vPrestadora = Enumeradores.Prestadora.ERECHIM OrElse vPrestadora = Enumeradores.Prestadora.ALEGRETE OrElse vPrestadora = Enumeradores.Prestadora.SIMPLISS OrElse vPrestadora = Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.SYSTEM Then
                        txtUltimoLote.Text = UltimoNumeroLoteDisponivel(Val(vCODEMPRESA)) - 1
                        gbxUltimoLoteImportado.Visible = True
                        gbxUltimoLoteImportado.Enabled = If((vPrestadora <> Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.TECNOS AndAlso Not dadosConfigurador.VoltarNumeracaoLoteNaExclusao), True, False)
                    End If
                Else
                    MsgBox("Nenhum resultado encontrado!", MsgBoxStyle.Critical, "Informação")
                    txtNotaInicial.Focus()
                End If
            End If
        ElseIf cbxServicos.Text.Trim = "Consultar NFS-e por Rps" OrElse cbxServicos.Text.Trim = "Consultar NFS-e" OrElse cbxServicos.Text.Trim = "Cancelar NFS-e" Then
            ' With the lot filter checked, none of these calls runs, total stays 0 and the "no
            ' result" path below is taken.
            If rdbPorData.Checked = True Then
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text.Trim, DataInicialDateTimePicker.Value, DataFinalDateTimePicker.Value, "", "", True, False)

            ElseIf rdbPorRPS.Checked = True Then
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text.Trim, "", "", txtNotaInicial.Text, txtNotaFinal.Text, True, False)
            ElseIf rdbPorNFSE.Checked = True Then
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text.Trim, "", "", txtNotaInicial.Text, txtNotaFinal.Text, True, True)
            End If
            If total > 0 Then
                ' Cancellation enables only the cancel button and the two query services enable
                ' only transmit. With no rows, both are disabled.
                If cbxServicos.Text = "Cancelar NFS-e" Then
                    btnCancelarNF.Enabled = True
                Else
                    btnTransmitir.Enabled = True
                End If
            Else
                MsgBox("Nenhum resultado encontrado!", MsgBoxStyle.Critical, "Informação")
                btnCancelarNF.Enabled = False
                btnTransmitir.Enabled = False
            End If
        ElseIf cbxServicos.Text.Trim = "Consultar Situação do Lote Rps" OrElse cbxServicos.Text.Trim = "Consultar Lote Rps" Then
            If rdbPorLoteRPS.Checked = True Then
                ' Unlike most branches, the series text is passed untrimmed here.
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text, "", "", txtNotaInicial.Text, txtNotaFinal.Text, True, False)
            ElseIf rdbPorData.Checked = True Then
                ' The date filter for lot queries passes an empty series, so the series typed into
                ' the form does not restrict this query.
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, "", DataInicialDateTimePicker.Value, DataFinalDateTimePicker.Value, "", "", True, False)
            End If
            If total > 0 Then
                ' For these providers, transmit stays disabled even when rows were found.
                If vPrestadora = Enumeradores.Prestadora.SAATRI OrElse vPrestadora = Enumeradores.Prestadora.LONDRINA OrElse vPrestadora = Enumeradores.Prestadora.SIGCORP OrElse vPrestadora = Enumeradores.Prestadora.SATURNO OrElse vPrestadora = Enumeradores.Prestadora.D2TI OrElse vPrestadora = Enumeradores.Prestadora.SIGEP OrElse vPrestadora = Enumeradores.Prestadora.IPM OrElse vPrestadora = Enumeradores.Prestadora.GOIANIA Then
                    btnTransmitir.Enabled = False
                Else
                    btnTransmitir.Enabled = True
                End If
            Else
                btnTransmitir.Enabled = False
                MsgBox("Nenhum resultado encontrado!", MsgBoxStyle.Critical, "Informação")
            End If
        ElseIf cbxServicos.Text = "Gerar Arquivo para Exportação" Then
            If rdbPorData.Checked = True Then
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text.Trim, DataInicialDateTimePicker.Value, DataFinalDateTimePicker.Value, "", "", True, False)
            ElseIf rdbPorRPS.Checked = True Then
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text.Trim, "", "", txtNotaInicial.Text, txtNotaFinal.Text, True, False)
            End If
            If total > 0 Then
                btnGerarLote.Enabled = True
                ' Only ERECHIM and ALEGRETE show the last lot here, and the box is always enabled,
                ' with no TECNOS rule.
                If vPrestadora = Enumeradores.Prestadora.ERECHIM Or vPrestadora = Enumeradores.Prestadora.ALEGRETE Then
                    txtUltimoLote.Text = UltimoNumeroLoteDisponivel(Val(vCODEMPRESA)) - 1
                    gbxUltimoLoteImportado.Visible = True
                    gbxUltimoLoteImportado.Enabled = True
                End If
            Else
                ' This service reports an empty result with an informational icon rather than the
                ' critical one used elsewhere.
                MsgBox("O Filtro não gerou nenhum resultado!      ", MsgBoxStyle.Information, "Informação")
                txtNotaInicial.Focus()
            End If
        ElseIf cbxServicos.Text = "Consultar Lotes Gerados" Then
            If rdbPorData.Checked = True Then
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text, DataInicialDateTimePicker.Value, DataFinalDateTimePicker.Value, "", "", True, False)
            ElseIf rdbPorLoteRPS.Checked = True Then
                total = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text.Trim, txtSerie.Text, "", "", txtNotaInicial.Text, txtNotaFinal.Text, True, False)
            End If

            If total > 0 Then
                'Testado apenas para Ipm, porém para os demais o comportamento será o mesmo, apesar da programação diferente (código antigo).
                If vPrestadora = Enumeradores.Prestadora.BHISSDIGITAL Or
                    vPrestadora = Enumeradores.Prestadora.SIAT Or
                    vPrestadora = Enumeradores.Prestadora.NFSE_NACIONAL Or
                    vPrestadora = Enumeradores.Prestadora.SAO_PAULO_SP Or
                    vPrestadora = Enumeradores.Prestadora.EQUIPLANO Or
                    vPrestadora = Enumeradores.Prestadora.GISS Or
                    vPrestadora = Enumeradores.Prestadora.ISS Or
                    vPrestadora = Enumeradores.Prestadora.DEMMS Or
                    vPrestadora = Enumeradores.Prestadora.DMSE Or
                    vPrestadora = Enumeradores.Prestadora.DEISS Or
                    vPrestadora = Enumeradores.Prestadora.BRASILIA Or
                    vPrestadora = Enumeradores.Prestadora.DIGITAL_ISS Or
                    vPrestadora = Enumeradores.Prestadora.ALEGRETE Or
                    vPrestadora = Enumeradores.Prestadora.CONAM Or
                    vPrestadora = Enumeradores.Prestadora.VVISS_WS Or
                    vPrestadora = Enumeradores.Prestadora.VITORIA_XML Or
                    vPrestadora = Enumeradores.Prestadora.RLZ Or
                    vPrestadora = Enumeradores.Prestadora.INFISC_XML Then
                    ' For the listed providers, rows are only displayed and transmit stays
                    ' disabled.
                    btnTransmitir.Enabled = False
                Else
                    btnTransmitir.Enabled = True
                End If
            Else
                btnTransmitir.Enabled = False
                MsgBox("Nenhum resultado encontrado!", MsgBoxStyle.Critical, "Informação")
                DataInicialDateTimePicker.Focus()
            End If
        End If

        ' The label counts the items in listaDados rather than using total. When the list is
        ' empty, the "0 RPS's listados." text set before loading remains.
        If listaDados.Items.Count > 0 Then
            ' Only "Consultar Lote Rps" is labelled as lots. Every other service, including
            ' "Consultar Lotes Gerados", uses the RPS wording.
            If cbxServicos.Text = "Consultar Lote Rps" Then
                lbRegistros.Text = listaDados.Items.Count.ToString & " Lote(s) listados."
            Else
                lbRegistros.Text = listaDados.Items.Count.ToString & " RPS's listados."
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
