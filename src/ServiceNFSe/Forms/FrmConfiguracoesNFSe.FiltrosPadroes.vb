Imports System.Data.SqlClient
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Edita os filtros padrões que a tela de envio de e-mail/WhatsApp (FrmEnvioMensagens) traz ao
    ''' escolher a empresa: colunas Email* ou WhatsApp* de ParametrosNFSe da empresa em edição.
    ''' </summary>
    Private Sub EditarFiltrosPadroes(whatsapp As Boolean)
        ' The statement at the end is an UPDATE keyed by CodEmpresa, so the company's
        ' ParametrosNFSe row must already exist. Only the exact label text "Alterando" opens the
        ' dialog; any other text, including "Incluindo", stops here with the message.
        If lbOperacao.Text <> "Alterando" Then
            MsgBox("Grave as configurações da empresa antes de definir os filtros padrões.", MsgBoxStyle.Information, "Informação")
            Exit Sub
        End If

        ' The prefix picks the column family. With WhatsApp the option "ListarEnviados" maps to
        ' column WhatsAppListarEnviados, and with e-mail it maps to EmailListarEnviados.
        Dim prefixo As String = If(whatsapp, "WhatsApp", "Email")
        ' The values shown come from ListarDadosConfiguracao for Funcoes.vCODEMPRESA, not from the
        ' form's fields, so unsaved edits on the main screen are not reflected here.
        Dim dados = Models.ConfiguracaoEmpresa.ListarDadosConfiguracao(Funcoes.vCODEMPRESA)
        ' Coluna (sem o prefixo) e texto de cada opção; EnderecoNota só existe na tela de e-mail.
        Dim opcoes As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("ListarEnviados", "Listar documentos enviados"),
            New KeyValuePair(Of String, String)("ListarCanceladas", "Listar documentos cancelados"),
            New KeyValuePair(Of String, String)("ListarSomenteEntradaConfirmada", "Listar somente com entrada confirmada"),
            New KeyValuePair(Of String, String)("PostoDadosGerais", If(whatsapp, "Usar contato dos dados gerais", "Usar e-mail dos dados gerais")),
            New KeyValuePair(Of String, String)("CobrancaCliente", If(whatsapp, "Usar contato de cobrança do cliente", "Usar e-mail de cobrança do cliente")),
            New KeyValuePair(Of String, String)("EnviarXml", "Enviar arquivo XML"),
            New KeyValuePair(Of String, String)("EnviarReciboLocacao", "Enviar recibo de locação"),
            New KeyValuePair(Of String, String)("ManterPdf", "Manter arquivos")}
        ' Index 4 places the entry between PostoDadosGerais and CobrancaCliente. This order is
        ' also the order of the check boxes, which the save loop reads back by index, so the
        ' e-mail list has nine entries and the WhatsApp list has eight.
        If Not whatsapp Then opcoes.Insert(4, New KeyValuePair(Of String, String)("EnderecoNota", "Usar e-mail do endereço da nota"))

        ' The dialog is built in code on each call and disposed, together with the controls added
        ' to it, when the Using ends.
        Using janela As New Form With {.Text = If(whatsapp, "Filtros Padrões de WhatsApp", "Filtros Padrões de E-mail"), .FormBorderStyle = FormBorderStyle.FixedDialog,
                                       .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Size(360, 330)}
            Dim cbxProcesso As New ComboBox With {.Name = "CboProcesso", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 12), .Width = 238}
            ' The action combo and its label are hidden for WhatsApp, and only the e-mail save
            ' writes EmailAcao. The combo is still filled and given a selection in both cases.
            Dim cbxAcao As New ComboBox With {.Name = "CboAcao", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 40), .Width = 238, .Visible = Not whatsapp}
            Dim cbxLayoutBoleto As New ComboBox With {.Name = "CboLayoutBoleto", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 68), .Width = 238}
            Dim lstOpcoes As New CheckedListBox With {.Name = "ChkListFiltros", .CheckOnClick = True, .Location = New Point(12, 100), .Size = New Size(336, 180)}
            ' Both buttons carry a DialogResult, so clicking either one closes the modal dialog
            ' and makes ShowDialog return that result without a click handler.
            Dim btnOk As New Button With {.Name = "BtnGravar", .Text = "&Gravar", .DialogResult = DialogResult.OK, .Location = New Point(192, 292)}
            Dim btnCancela As New Button With {.Name = "BtnCancelar", .Text = "&Cancelar", .DialogResult = DialogResult.Cancel, .Location = New Point(273, 292)}
            janela.Controls.AddRange({New Label With {.Text = "Processo:", .Location = New Point(12, 15), .AutoSize = True}, cbxProcesso,
                                      New Label With {.Text = "Ação:", .Location = New Point(12, 43), .AutoSize = True, .Visible = Not whatsapp}, cbxAcao,
                                      New Label With {.Text = "Layout Boleto:", .Location = New Point(12, 71), .AutoSize = True}, cbxLayoutBoleto,
                                      lstOpcoes, btnOk, btnCancela})
            janela.AcceptButton = btnOk
            janela.CancelButton = btnCancela

            ' As listas são as da tela de envio (os valores gravados são os dos enumeradores).
            cbxProcesso.DataSource = {Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe, Enumeradores.ProcessoEmailWhatsapp.DocumentoReciboLocacaoAvulso, Enumeradores.ProcessoEmailWhatsapp.DocumentoBoletosAgrupados}
            cbxAcao.DataSource = [Enum].GetValues(GetType(Enumeradores.AcaoTelaEmail))
            cbxLayoutBoleto.DataSource = {Enumeradores.TipoBoleto.NaoProcessar, Enumeradores.TipoBoleto.Individual, Enumeradores.TipoBoleto.Carne, Enumeradores.TipoBoleto.Envelope,
                                          Enumeradores.TipoBoleto.Fatura, Enumeradores.TipoBoleto.Fatura2, Enumeradores.TipoBoleto.Publicidade, Enumeradores.TipoBoleto.Aceite}
            ' CallByName reads the property named at run time, for example dados.WhatsAppProcesso,
            ' so a renamed property fails only here. The integer is cast to the enum so that
            ' SelectedItem matches the enum items in DataSource. These reads run before the Try
            ' below, so their errors are not caught by it.
            cbxProcesso.SelectedItem = CType(CInt(CallByName(dados, prefixo & "Processo", CallType.Get)), Enumeradores.ProcessoEmailWhatsapp)
            cbxAcao.SelectedItem = CType(dados.EmailAcao, Enumeradores.AcaoTelaEmail)
            cbxLayoutBoleto.SelectedItem = CType(CInt(CallByName(dados, prefixo & "LayoutBoleto", CallType.Get)), Enumeradores.TipoBoleto)
            For Each opcao In opcoes
                ' Each check box starts with the stored Boolean of its prefixed property, for
                ' example EmailManterPdf for "Manter arquivos".
                lstOpcoes.Items.Add(opcao.Value, CBool(CallByName(dados, prefixo & opcao.Key, CallType.Get)))
            Next

            ' Cancel, Esc or closing the window returns here without writing anything.
            If janela.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

            Try
                ' Os nomes das colunas são fixos (prefixo e opções acima); os valores vão como
                ' parâmetros.
                Using comando As New SqlCommand(String.Empty, Funcoes.strConn1)
                    ' Process and boleto layout are always written. The action is added only for
                    ' e-mail.
                    Dim campos As New List(Of String) From {$"{prefixo}Processo = @Processo", $"{prefixo}LayoutBoleto = @LayoutBoleto"}
                    comando.Parameters.AddWithValue("@Processo", CInt(cbxProcesso.SelectedItem))
                    comando.Parameters.AddWithValue("@LayoutBoleto", CInt(cbxLayoutBoleto.SelectedItem))
                    If Not whatsapp Then
                        campos.Add("EmailAcao = @Acao")
                        comando.Parameters.AddWithValue("@Acao", CInt(cbxAcao.SelectedItem))
                    End If
                    ' Item i of lstOpcoes is the option at index i of opcoes because both were
                    ' filled in the same order, so GetItemChecked(i) gives that option's value.
                    ' Each key names both the column suffix and the parameter.
                    For i As Integer = 0 To opcoes.Count - 1
                        campos.Add($"{prefixo}{opcoes(i).Key} = @{opcoes(i).Key}")
                        comando.Parameters.AddWithValue($"@{opcoes(i).Key}", lstOpcoes.GetItemChecked(i))
                    Next
                    ' For WhatsApp this gives, for example, "UPDATE ParametrosNFSe SET
                    ' WhatsAppProcesso = @Processo, WhatsAppLayoutBoleto = @LayoutBoleto,
                    ' WhatsAppListarEnviados = @ListarEnviados, ...", with one entry per option.
                    comando.CommandText = $"UPDATE ParametrosNFSe SET {String.Join(", ", campos)} WHERE CodEmpresa = @CodEmpresa"
                    comando.Parameters.AddWithValue("@CodEmpresa", Funcoes.vCODEMPRESA)
                    ' An UPDATE that matches no row raises no error, so the success message would
                    ' still be shown.
                    comando.ExecuteNonQuery()
                End Using
                MsgBox("Filtros padrões gravados com Sucesso!", MsgBoxStyle.Information, "Informação")
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "EditarFiltrosPadroes"), MsgBoxStyle.Critical, "Erro")
            End Try
        End Using
    End Sub

End Class
End Namespace
