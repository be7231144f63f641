' Event handlers for the message-sending form, shared by an email tab (index 0) and a WhatsApp tab
' (index 1); in almost every handler the selected tab, not the sender, decides which set of
' controls is read or changed. Switching tabs builds a new _envioEmail sender for the active
' channel and reloads its combos. The filter, manual-status and grid handlers then use that sender
' and the _listaEmails list. The model buttons open FrmCadModeloEmail or FrmReativarModelos and
' then reload the active tab's model combo. RetornaCodigoModelo picks which model to select after
' a deletion.
Imports System.Data.Sqlclient
Imports ServiceNFSe.Controladores.Emails
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmEnvioMensagens
    Inherits System.Windows.Forms.Form

    'Controladores de email e listas

    Private Enum AcaoSelecao
        SelecionarTodos
        DeselecionarTodos
        InverterSelecao
    End Enum

#Region "DataGridView"
    ''' <summary>
    ''' One handler serves both grids. It reacts only to a double-click on the boleto-sent image
    ''' column of the grid on the active tab, and shows that row's free-text message with its RPS
    ''' number in the title.
    ''' </summary>
    Private Sub DgvDados_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvDados.CellContentDoubleClick, DgvDadosWhats.CellContentDoubleClick
        Dim row = e.RowIndex
        Dim col = e.ColumnIndex

        ' RowIndex is -1 for the column header, so header clicks are ignored.
        If row > -1 Then
            ' The column index is read from the grid of the active tab (ImgBoletoEnviado, or
            ' ImgBoletoEnviadoWhats in the WhatsApp grid).
            If col = If(TabControl.SelectedIndex.Equals(0),
                        Me.DgvDados.Columns("ImgBoletoEnviado").Index,
                        Me.DgvDadosWhats.Columns("ImgBoletoEnviadoWhats").Index) Then

                ' The grid row index is used directly as the index into the bound list, so rows
                ' must be shown in the same order as that list for the right item to be picked.
                Dim item As InfoEnvioEmail = If(TabControl.SelectedIndex.Equals(0),
                    Me.DgvDados.DataSource(e.RowIndex),
                    Me.DgvDadosWhats.DataSource(e.RowIndex))

                MsgBox(Boleto.RetornaMensagemLivre(item.Planilha), MsgBoxStyle.Information, String.Format("Mensagem Livre | RPS {0}", item.NumeroRPS))

            End If
        End If
    End Sub

#End Region

    'Evento quando seleciona a ação
    Private Sub CboAcao_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboAcao.SelectedIndexChanged
        Try
            ' SelectedIndex is -1 while the combo is cleared or being rebound; the guard keeps
            ' AcaoAtual from being overwritten in that case.
            If CboAcao.SelectedIndex >= 0 Then
                Me.AcaoAtual = CboAcao.SelectedValue
            End If

        Catch ex As Exception
            MsgBox(String.Format("Não foi possível realizar o processo.{0}{1}", vbNewLine, Funcoes.GetExceptionInfo(ex, "CboAcao_SelectedIndexChanged")),
                   MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

#Region "Botões do form"
    Private Sub BtnAtribuirEmailEnviado_Click(sender As Object, e As EventArgs) Handles BtnAtribuirEmailEnviado.Click, BtnAtribuirWhatsEnviado.Click
        ' Nothing to do when no items are listed.
        If _listaEmails Is Nothing OrElse _listaEmails.Count < 1 Then Exit Sub

        ' The action runs only if at least one item is not a resend; when every item has Reenvio
        ' set, the click does nothing.
        If Not _listaEmails.All(Function(x) x.Reenvio) Then
            If TabControl.SelectedIndex.Equals(0) Then
                If MsgBox("Realmente gostaria de atribuir, aos itens selecionados, o status de 'Email Enviado'?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Atenção") = MsgBoxResult.Yes Then
                    ' Both tabs make the same call with the current sender's company, model,
                    ' process and action; only the confirmation text differs. Re-running the
                    ' filter afterwards reloads the grid so the new status shows.
                    _envioEmail.AtribuirEmailEnviadoManualmente(_listaEmails, _envioEmail.CodEmpresa, _envioEmail.ModeloEmail, _envioEmail.Processo, _envioEmail.Acao)
                    BtnFiltrar_Click(BtnAtribuirEmailEnviado, EventArgs.Empty)
                End If
            Else
                If MsgBox("Realmente gostaria de atribuir, aos itens selecionados, o status de 'Whatsapp Enviado'?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Atenção") = MsgBoxResult.Yes Then
                    _envioEmail.AtribuirEmailEnviadoManualmente(_listaEmails, _envioEmail.CodEmpresa, _envioEmail.ModeloEmail, _envioEmail.Processo, _envioEmail.Acao)
                    BtnFiltrar_Click(BtnAtribuirEmailEnviado, EventArgs.Empty)
                End If
            End If
        End If
    End Sub
#End Region 'Botões do form

#Region "Campos do form"
    ''' <summary>
    ''' Switches the active tab to filtering by date. The number-range fields are reset to "0" so
    ''' the hidden filter holds neutral values.
    ''' </summary>
    Private Sub rdbData_CheckedChanged(sender As Object, e As EventArgs) Handles rdbData.CheckedChanged, rdbDataWhats.CheckedChanged
        If TabControl.SelectedIndex.Equals(0) Then
            GbxUtilizarData.Enabled = True
            GbxUtilizarData.Visible = True
            GbxUtilizarNumero.Enabled = False
            GbxUtilizarNumero.Visible = False

            TxtNumeroInicial.Text = "0"
            TxtNumeroFinal.Text = "0"
        Else
            GbxUtilizarDataWhats.Enabled = True
            GbxUtilizarDataWhats.Visible = True
            GbxUtilizarNumeroWhats.Enabled = False
            GbxUtilizarNumeroWhats.Visible = False

            TxtNumeroInicialWhats.Text = "0"
            TxtNumeroFinalWhats.Text = "0"
        End If
    End Sub
    ''' <summary>
    ''' The mirror of the date handler: it shows the number-range group and resets the hidden date
    ''' range to the last 30 days. For example, on the 31st it gives midnight of the 1st through
    ''' midnight today.
    ''' </summary>
    Private Sub rdbNumero_CheckedChanged(sender As Object, e As EventArgs) Handles rdbNumero.CheckedChanged, rdbNumeroWhats.CheckedChanged
        If Me.TabControl.SelectedIndex.Equals(0) Then
            GbxUtilizarNumero.Enabled = True
            GbxUtilizarNumero.Visible = True
            GbxUtilizarData.Enabled = False
            GbxUtilizarData.Visible = False

            TxtDataInicial.Value = Date.Now.AddDays(-30).Date
            TxtDataFinal.Value = Date.Now.Date
        Else
            GbxUtilizarNumeroWhats.Enabled = True
            GbxUtilizarNumeroWhats.Visible = True
            GbxUtilizarDataWhats.Enabled = False
            GbxUtilizarDataWhats.Visible = False

            TxtDataInicialWhats.Value = Date.Now.AddDays(-30).Date
            TxtDataFinalWhats.Value = Date.Now.Date
        End If
    End Sub

#End Region 'Campos do form

    Private Sub btnEditarModelo_Click(sender As Object, e As EventArgs) Handles btnEditarModelo.Click, btnEditarModeloWhats.Click
        ' Reads the selected model code from the active tab's combo.
        Dim modelo = If(TabControl.SelectedIndex.Equals(0), CboModelo.SelectedValue, CboModeloWhats.SelectedValue)

        ' Nothing or -1 is treated as no model selected.
        If modelo Is Nothing OrElse
            modelo.Equals(-1) Then

            MsgBox(String.Format("Nenhum modelo selecionado.{0}", vbNewLine),
                   MsgBoxStyle.Information,
                   "Atenção")
            Exit Sub
        End If

        'Repassar para tela a aba que será exibida
        Forms.FrmCadModeloEmail._tipoEmail = TabControl.SelectedIndex.Equals(0)
        ' These shared fields on FrmCadModeloEmail must be set before the form is created, because
        ' they tell it which channel to show and that this is an edit rather than a new record.
        Forms.FrmCadModeloEmail._novoCadastro = False

        Using NovoCad As New Forms.FrmCadModeloEmail With {
                .CodEmpresa = vCODEMPRESA,
                .CodInterno = modelo
            }
            NovoCad.Owner = Me

            ' After OK, the form reports one of three outcomes, and each reloads the active model
            ' combo with a different code to select.
            If NovoCad.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' When the record was deleted, the model to select is worked out again by
                ' RetornaCodigoModelo. It uses the active tab's process, or -1 when no process is
                ' selected.
                If FrmCadModeloEmail._eliminarRegistro Then
                    Dim cod = RetornaCodigoModelo(vCODEMPRESA, TabControl.SelectedIndex.Equals(1), If(If(TabControl.SelectedIndex.Equals(0), CboProcesso.SelectedValue, CboProcessoWhats.SelectedValue), -1))
                    CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboModelo, CboModeloWhats), If(cod.Equals("0"), 0, cod))

                ElseIf NovoCad.ChkAtivo.Checked OrElse NovoCad.ChkAtivoWhats.Checked Then
                    'Novo modelo, volta mandando o novo codigo
                    CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboModelo, CboModeloWhats), NovoCad.CodInterno)

                Else
                    'Modelo editado, volta o codigo que estava sendo alterado
                    CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboModelo, CboModeloWhats), Nothing)

                End If
            End If
        End Using

    End Sub

    Private Sub btnAtivarModelo_Click(sender As Object, e As EventArgs) Handles btnAtivarModelo.Click, btnAtivarModeloWhats.Click
        Using frm As New FrmReativarModelos With {.EnviaWhatsapp = TabControl.SelectedIndex.Equals(1)}
            ' The model list is reloaded only when the reactivation dialog returns OK, so
            ' reactivated models appear.
            If frm.ShowDialog = DialogResult.OK Then CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboModelo, CboModeloWhats), Nothing)
        End Using
    End Sub

    Public Sub btnCadastrarModelo_Click(sender As Object, e As EventArgs) Handles btnCadastrarModelo.Click, btnCadastrarModeloWhats.Click
        'Nova cadastro de modelo, enviar qual o novo codigo
        Dim NovoCodigo = NZ(Funcoes.pesquisa("CodModelo", "ModeloEmailNFSe",
                                             String.Format("CodEmpresa = {0} And EnviaWhatsapp = {1} Order by CodModelo Desc",
                                                           vCODEMPRESA, If(TabControl.SelectedIndex.Equals(0), "0", "1"))), 0) + 1

        Forms.FrmCadModeloEmail._tipoEmail = TabControl.SelectedIndex.Equals(0)
        ' Flags the dialog as a new record on the active channel, before the form is built.
        Forms.FrmCadModeloEmail._novoCadastro = True

        Using NovoCad As New Forms.FrmCadModeloEmail With {
                .CodEmpresa = vCODEMPRESA,
                .CodInterno = NovoCodigo
            }
            NovoCad.Owner = Me

            If NovoCad.ShowDialog = Windows.Forms.DialogResult.OK Then
                'retorno para tela de modelo email
                CarregarComboBox(If(TabControl.SelectedIndex.Equals(0), CboModelo, CboModeloWhats), NovoCad.CodInterno)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Picks the model code to select for a company, channel and process, in this order: a default
    ''' general model (Processo = 0), then a default model for the process, then any general model,
    ''' then any process model, else 0. For example, with general model 3 not default and process
    ''' model 5 default, it returns 5; if neither were default, it returns 3.
    ''' </summary>
    Private Shared Function RetornaCodigoModelo(codEmpresa As Integer, enviaWhatsapp As Boolean, processo As Integer) As Integer
        Try
            Dim codModelo As Integer = 0
            Dim padrao As Boolean = False
            Dim strSql As String

            'Verificar se tem modelo padrão para todos os processos
            strSql = "SELECT TOP 1 CodModelo, Padrao
                           FROM ModeloEmailNFSe
                           WHERE CodEmpresa = @CodEmpresa
                           AND EnviaWhatsapp = @EnviaWhatsapp
                           AND Processo = 0
                           ORDER BY Padrao DESC"
            ' The command runs on the shared strConn1 connection, which ExecuteReader requires to
            ' be open already.
            Using CmdModelo As New SqlCommand(strSql, strConn1)
                'Parametros utilizados em ambos os pontos do sql
                CmdModelo.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = codEmpresa
                ' The channel is stored as an integer flag, 1 for WhatsApp and 0 for email.
                CmdModelo.Parameters.Add("@EnviaWhatsapp", SqlDbType.Int).Value = If(enviaWhatsapp, 1, 0)

                Using RsModelo As SqlDataReader = CmdModelo.ExecuteReader()
                    If RsModelo.HasRows = True Then
                        ' Because of ORDER BY Padrao DESC, a default model comes first when one
                        ' exists.
                        RsModelo.Read()

                        ' Assigning Nothing to a Boolean or Integer gives False or 0, so NULL
                        ' columns read as "not default" and "no model".
                        padrao = If(IsDBNull(RsModelo.Item("Padrao")), Nothing, RsModelo.Item("Padrao"))
                        codModelo = If(IsDBNull(RsModelo.Item("CodModelo")), Nothing, RsModelo.Item("CodModelo"))
                    End If
                End Using
            End Using

            ' A default general model wins without querying the process.
            If Not codModelo.Equals(0) And padrao.Equals(True) Then
                Return codModelo
            Else
                'Verificar se tem modelo padrão para o processo selecionado
                Dim codModeloProcesso As Integer = 0
                Dim padraoProcesso As Boolean = False
                strSql = "SELECT TOP 1 CodModelo, Padrao
                           FROM ModeloEmailNFSe
                           WHERE CodEmpresa = @CodEmpresa
                           AND EnviaWhatsapp = @EnviaWhatsapp
                           AND Processo = @Processo
                           ORDER BY Padrao DESC"
                Using CmdModelo As New SqlCommand(strSql, strConn1)
                    'Parametros utilizados em ambos os pontos do sql
                    CmdModelo.Parameters.Add("@CodEmpresa", SqlDbType.Int).Value = codEmpresa
                    CmdModelo.Parameters.Add("@EnviaWhatsapp", SqlDbType.Int).Value = If(enviaWhatsapp, 1, 0)
                    CmdModelo.Parameters.Add("@Processo", SqlDbType.Int).Value = processo

                    Using RsModelo As SqlDataReader = CmdModelo.ExecuteReader()
                        If RsModelo.HasRows = True Then
                            RsModelo.Read()

                            padraoProcesso = If(IsDBNull(RsModelo.Item("Padrao")), Nothing, RsModelo.Item("Padrao"))
                            codModeloProcesso = If(IsDBNull(RsModelo.Item("CodModelo")), Nothing, RsModelo.Item("CodModelo"))
                        End If
                    End Using
                End Using

                ' The general model found earlier is still held in codModelo, so the fallbacks
                ' below can prefer it over a non-default process model.
                If Not codModeloProcesso.Equals(0) And padraoProcesso.Equals(True) Then
                    Return codModeloProcesso
                Else
                    If Not codModelo.Equals(0) Then
                        Return codModelo
                    ElseIf Not codModeloProcesso.Equals(0) Then
                        Return codModeloProcesso
                    Else
                        Return 0
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Sub TabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl.SelectedIndexChanged
        ' Each tab switch rebuilds the sender and reloads its combos, so settings in _envioEmail
        ' follow the tab just opened.
        Select Case TabControl.SelectedIndex
            Case 1 'Whatsapp
                ' When WhatsApp sending is off, the WhatsApp filters and grid are left disabled
                ' and no sender is created.
                If Funcoes.UsaEnvioPorWhatsapp Then
                    GbxFiltrosWhats.Enabled = True
                    GbxFiltros2Whats.Enabled = True
                    GbxFiltros3Whats.Enabled = True
                    BtnFiltrarWhats.Enabled = True
                    PnlDadosWhats.Enabled = True
                    lbSelecionadosWhats.Enabled = True
                    lbListadosWhats.Enabled = True

                    'Definições Padrão dos campos
                    TxtDataInicialWhats.Value = Date.Now.AddDays(-30).Date
                    TxtDataFinalWhats.Value = Date.Now.Date

                    Me.Refresh()

                    ' The WhatsApp sender reuses the same two background workers as email and is
                    ' fixed to the NFSe document process.
                    _envioEmail = New EnviarPeloWhatsapp
                    With _envioEmail
                        .WorkerConsulta = Me.BwkFiltrarDocumentos
                        .WorkerProcessamentoNotas = Me.BwkEnviarEmails
                        .CodEmpresa = vCODEMPRESA
                        .Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe
                    End With

                    Funcoes.CriarDiretorios(dadosEmpresa.CodEmpresa)

                    ' False sets the grids up for the WhatsApp layout. The combos are then loaded
                    ' with the configured WhatsApp defaults preselected.
                    InicializarDataGridView(False)
                    CarregarComboBox(CboProcessoWhats, dadosConfigurador.WhatsAppProcesso)
                    CarregarComboBox(CboBoletoWhats, dadosConfigurador.WhatsAppLayoutBoleto)
                    CarregarComboBox(CboModeloWhats, Nothing)
                    CarregarComboBox(CboOpcaoFiltroDataWhats, Nothing)
                    CarregarComboBox(CboOpcaoFiltroNumeracaoWhats, Nothing)
                    CarregarComboBox(CboTipoEnvioBoletoWhats, Nothing)
                    ' For one provider in Enumeradores.Prestadora, the RPS series is read from
                    ' DadosEntidades for this company (trimmed, upper case). Every other provider
                    ' uses the configured series.
                    TxtSerieWhats.Text = If(vPrestadora.Equals(Enumeradores.Prestadora.SOFTPLAN),
                                            NZ(pesquisa("Codigo", "DadosEntidades", String.Format("CodEntidade=15 And Descreve={0}", vCODEMPRESA)), String.Empty).ToString.Trim.ToUpper,
                                            dadosConfigurador.SerieRps)
                    ChkEnviarArquivoXmlWhats.Checked = dadosConfigurador.WhatsAppEnviarXml
                    ChkEnviarReciboLocacaoWhats.Enabled = dadosConfigurador.WhatsAppEnviarReciboLocacao

                    ' Certificate and XML-signing flags are copied into globals from the
                    ' configuration.
                    vUsaCertificado = dadosConfigurador.UsaCertificado
                    vAssinarXmlConsulta = dadosConfigurador.AssinarXmlConsulta
                    vAssinarXmlCancelamento = dadosConfigurador.AssinarXmlCancelamento

                    Me.Refresh()
                    HabilitarComponentes(True, False)
                Else
                    GbxFiltrosWhats.Enabled = False
                    GbxFiltros2Whats.Enabled = False
                    GbxFiltros3Whats.Enabled = False
                    BtnFiltrarWhats.Enabled = False
                    PnlDadosWhats.Enabled = False
                    lbSelecionadosWhats.Enabled = False
                    lbListadosWhats.Enabled = False
                End If
            ' Any tab other than WhatsApp is handled as the email tab.
            Case Else 'Email
                ' CTe and NFSe documents use the note sender, and grouped boletos use the
                ' grouped-boleto sender. For any other process, _envioEmail keeps whatever object
                ' it already held, and the block below reconfigures it.
                Select Case ProcessoAtual
                    Case Enumeradores.ProcessoEmailWhatsapp.DocumentoCTe,
                         Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe
                        _envioEmail = New EnvioEmailNota

                    Case Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados
                        _envioEmail = New EnvioEmailBoletoAgrupado
                End Select

                ' Wiring and combo loading happen only when a sender exists, so a null sender
                ' leaves the email tab's combos untouched.
                If _envioEmail IsNot Nothing Then
                    _envioEmail.WorkerConsulta = Me.BwkFiltrarDocumentos
                    _envioEmail.WorkerProcessamentoNotas = Me.BwkEnviarEmails
                    _envioEmail.CodEmpresa = vCODEMPRESA
                    _envioEmail.Processo = ProcessoAtual

                    CarregarComboBox(CboAcao, dadosConfigurador.EmailAcao)
                    CarregarComboBox(CboBoleto, dadosConfigurador.EmailLayoutBoleto)
                    CarregarComboBox(CboModelo, Nothing)
                    CarregarComboBox(CboOpcaoFiltroData, Nothing)
                    CarregarComboBox(CboOpcaoFiltroNumeracao, Nothing)
                    CarregarComboBox(CboTipoEnvioBoleto, Nothing)

                End If
        End Select
    End Sub

End Class
End Namespace
