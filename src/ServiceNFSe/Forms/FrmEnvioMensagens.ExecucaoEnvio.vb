' Runs the shared handlers of a two-tab message-sending form, where tab index 0 is the e-mail tab
' and index 1 is the WhatsApp tab, and each handler reads TabControl.SelectedIndex to choose which
' tab's grid, labels and text boxes to update. A search worker fills the single _listaEmails list,
' and on completion that list is bound to the active tab's grid. The send button validates the
' bound list and then starts a second worker that processes the selected documents. Both workers
' report messages or exceptions through progress events to the wait form in _formEspera.
Imports ServiceNFSe.Controladores
Imports ServiceNFSe.Controladores.Emails
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmEnvioMensagens
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Wired to both tabs' buttons; it clears the flag on every item of the shared list, then
    ''' recounts for the active tab only.
    ''' </summary>
    Private Sub BtnDeselecionarTodos_Click(sender As Object, e As EventArgs) Handles BtnDeselecionarTodos.Click, BtnDeselecionarTodosWhats.Click
        If _listaEmails Is Nothing Then Exit Sub

        _listaEmails.ToList().ForEach(Sub(x) x.Selecionado = False)

        If TabControl.SelectedIndex.Equals(0) Then
            lbListados.Text = String.Format("{0} - E-mails listados", _listaEmails.Count)
            lbSelecionados.Text = String.Format("{0} - E-mails selecionados", _listaEmails.ToList().FindAll(Function(x) x.Selecionado.Equals(True)).Count)
            ' Refresh redraws the grid so the cleared check boxes show without waiting for a
            ' repaint.
            DgvDados.Refresh()
        Else
            lbListadosWhats.Text = String.Format("{0} - Documentos listados", _listaEmails.Count)
            lbSelecionadosWhats.Text = String.Format("{0} - Documentos selecionados", _listaEmails.ToList().FindAll(Function(x) x.Selecionado.Equals(True)).Count)
            DgvDadosWhats.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Resolves the typed client code to CodCliente, using -1 to mean no client filter when the box
    ''' is blank.
    ''' </summary>
    Private Sub TxtCodCliente_Leave(sender As Object, e As EventArgs) Handles TxtCodCliente.Leave, TxtCodClienteWhats.Leave
        Dim vCodigo As Integer = -1

        If TabControl.SelectedIndex.Equals(0) Then
            If String.IsNullOrWhiteSpace(TxtCodCliente.Text) Then
                vCodigo = -1
            Else

                Using vFrm As FrmBusca = FrmBusca.Pesquisar(TipoBusca.Clientes, New String() {TxtCodCliente.Text})

                    ' The picker dialog opens only when the search found rows; Retorno is
                    ' converted with CInt either way, so its value with no matches decides the
                    ' code.
                    If vFrm.QuantidadeRegistros > 0 Then
                        vFrm.ShowDialog()
                    End If

                    vCodigo = CInt(vFrm.Retorno)
                End Using
            End If
        Else
            If String.IsNullOrWhiteSpace(TxtCodClienteWhats.Text) Then
                vCodigo = -1
            Else

                Using vFrm As FrmBusca = FrmBusca.Pesquisar(TipoBusca.Clientes, New String() {TxtCodClienteWhats.Text})

                    If vFrm.QuantidadeRegistros > 0 Then
                        vFrm.ShowDialog()
                    End If

                    vCodigo = CInt(vFrm.Retorno)
                End Using
            End If
        End If

        CodCliente = vCodigo
    End Sub

    ''' <summary>
    ''' Fixes the channel in _whatsapp before validating, so the send worker later reads the same
    ''' grid that was validated here.
    ''' </summary>
    Private Sub BtnExecutar_Click(sender As Object, e As EventArgs) Handles BtnExecutar.Click, BtnExecutarWhats.Click
        Try
            _whatsapp = TabControl.SelectedIndex.Equals(1)
            ' Passes True on the e-mail tab and False on the WhatsApp tab.
            AtualizarOpcoesEnvio(_whatsapp = False)

            If Not _envioEmail.ValidarProcesso(DirectCast(If(_whatsapp, DgvDadosWhats.DataSource, DgvDados.DataSource), List(Of InfoEnvioEmail)), _whatsapp) Then
                ' On a failed validation the reason from UltimoErro is shown and no worker or wait
                ' form is started.
                MsgBox(_envioEmail.UltimoErro(), MsgBoxStyle.Information, "Atenção")
                Exit Sub
            End If

            ' The wait form is created before the worker starts so the progress handlers have a
            ' target for their messages.
            _formEspera = FrmEspera.Iniciar(Me, "Iniciando processo.", "Aguarde")
            BwkEnviarEmails.RunWorkerAsync()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

#Region "  BACKGROUNDWORKERS BUSCAR DOCUMENTOS  "

    ''' <summary>
    ''' Runs off the UI thread and only stores the result in _listaEmails; binding to a grid waits
    ''' for RunWorkerCompleted, which runs on the UI thread.
    ''' </summary>
    Private Sub BwkFiltrarDocumentos_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BwkFiltrarDocumentos.DoWork
        Try
            _listaEmails = _envioEmail.FiltrarDocumentos()
        Catch ex As Exception
            ' Exceptions are handed to Funcoes.EnviarExceptionWorker together with this worker
            ' instead of propagating from DoWork.
            Funcoes.EnviarExceptionWorker(ex, BwkFiltrarDocumentos)
        End Try
    End Sub

    Private Sub BwkFiltrarDocumentos_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BwkFiltrarDocumentos.ProgressChanged
        ' An Exception arriving as UserState is treated as a failure and closes the wait form; any
        ' other UserState is shown as a status text.
        If TypeOf e.UserState Is Exception Then
            If _formEspera IsNot Nothing Then _formEspera.Finalizar()
            MsgBox(DirectCast(e.UserState, Exception).Message, MsgBoxStyle.Information, "Atenção")
        Else
            If _formEspera IsNot Nothing Then _formEspera.AtualizarMensagem(CStr(e.UserState))
        End If
    End Sub

    Private Sub BwkFiltrarDocumentos_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BwkFiltrarDocumentos.RunWorkerCompleted
        ' Closes the wait form before any message box, so the box is not hidden behind it.
        If _formEspera IsNot Nothing Then _formEspera.Finalizar()

        ' Nothing and an empty list get different messages: Nothing means no result was stored,
        ' while zero items means the filters matched nothing.
        If _listaEmails Is Nothing Then
            MsgBox("Lista de documentos não preenchida.", MsgBoxStyle.Information, "Atenção")
        ElseIf _listaEmails.Count = 0 Then
            MsgBox($"Nenhum resultado encontrado.{vbNewLine}Verifique os filtros utilizados e tente novamente.", MsgBoxStyle.Information, "Atenção")
        Else
            ' The tab cannot change while the search runs, so the active tab is the one it
            ' started on. Both tabs share the one _listaEmails.
            If TabControl.SelectedIndex.Equals(0) Then
                DgvDados.DataSource = _listaEmails
                lbListados.Text = String.Format("{0} - E-mails listados", _listaEmails.Count)
                lbSelecionados.Text = String.Format("{0} - E-mails selecionados", _listaEmails.ToList().FindAll(Function(x) x.Selecionado.Equals(True)).Count)
            Else
                DgvDadosWhats.DataSource = _listaEmails
                lbListadosWhats.Text = String.Format("{0} - Documentos listados", _listaEmails.Count)
                lbSelecionadosWhats.Text = String.Format("{0} - Documentos selecionados", _listaEmails.ToList().FindAll(Function(x) x.Selecionado.Equals(True)).Count)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fires on any cell edit in either grid and recounts flagged items in the shared list, falling
    ''' back to zero when no search has run yet.
    ''' </summary>
    Private Sub BuscaSelecionados(sender As Object, e As DataGridViewCellEventArgs) Handles DgvDados.CellValueChanged, DgvDadosWhats.CellValueChanged
        If TabControl.SelectedIndex.Equals(0) Then
            If IsNothing(_listaEmails) Then
                lbSelecionados.Text = "0 - E-mails selecionados"
            Else
                lbSelecionados.Text = String.Format("{0} - E-mails selecionados", _listaEmails.ToList().FindAll(Function(x) x.Selecionado.Equals(True)).Count)
            End If
        Else
            If IsNothing(_listaEmails) Then
                lbSelecionadosWhats.Text = "0 - Documentos selecionados"
            Else
                lbSelecionadosWhats.Text = String.Format("{0} - Documentos selecionados", _listaEmails.ToList().FindAll(Function(x) x.Selecionado.Equals(True)).Count)
            End If
        End If
    End Sub

    Private Sub TabControl_SelectingBuscaDocumentos(sender As Object, e As TabControlCancelEventArgs) Handles TabControl.Selecting
        ' The search result is bound to the active tab, so the tab stays fixed until it ends.
        If BwkFiltrarDocumentos.IsBusy Then e.Cancel = True
    End Sub

#End Region
#Region "  BACKGROUNDWORKERS ENVIAR EMAILS "

    ''' <summary>
    ''' Reads the grid chosen by _whatsapp, which BtnExecutar_Click set before starting this worker.
    ''' </summary>
    Private Sub BwkEnviarEmails_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BwkEnviarEmails.DoWork
        Try
            _envioEmail.ProcessarDocumentosSelecionados(DirectCast(If(_whatsapp, DgvDadosWhats.DataSource, DgvDados.DataSource), List(Of InfoEnvioEmail)))
        Catch ex As Exception
            Funcoes.EnviarExceptionWorker(ex, BwkEnviarEmails)
        End Try
    End Sub

    Private Sub BwkEnviarEmails_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BwkEnviarEmails.ProgressChanged
        If TypeOf e.UserState Is Exception Then
            If _formEspera IsNot Nothing Then _formEspera.Finalizar()
            MsgBox(DirectCast(e.UserState, Exception).Message, MsgBoxStyle.Information, "Atenção")
        Else
            If _formEspera IsNot Nothing Then _formEspera.AtualizarMensagem(CStr(e.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Returns focus to the active tab's grid once sending ends, whether it succeeded or not.
    ''' </summary>
    Private Sub BwkEnviarEmails_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BwkEnviarEmails.RunWorkerCompleted
        If _formEspera IsNot Nothing Then _formEspera.Finalizar()

        If TabControl.SelectedIndex.Equals(0) Then DgvDados.Focus() Else DgvDadosWhats.Focus()
    End Sub

#End Region

    Private Sub BtnAbrirDiretorioPDF_Click(sender As Object, e As EventArgs) Handles BtnAbrirDiretorioPDF.Click, BtnAbrirDiretorioPDFWhats.Click

        ' When bucket storage is in use, both folder buttons open the in-app explorer on
        ' Relatórios instead of a local folder.
        If Funcoes._utilizaBucket Then
            Funcoes.AbrirFormularioExplorador("Relatórios")
        Else
            ' Uses the configured PDF folder, or StartupPath\Relatórios when the setting is blank,
            ' and opens it through Explorer.
            Process.Start("Explorer", If(Not String.IsNullOrWhiteSpace(Funcoes.dadosConfigurador.DiretorioNotasPdf), Funcoes.dadosConfigurador.DiretorioNotasPdf, Application.StartupPath + "\Relatórios"))
        End If

    End Sub

    Private Sub BtnAbrirDiretorioXML_Click(sender As Object, e As EventArgs) Handles BtnAbrirDiretorioXML.Click, BtnAbrirDiretorioXMLWhats.Click

        If Funcoes._utilizaBucket Then
            Funcoes.AbrirFormularioExplorador("Relatórios")
        Else
            ' Passes the folder path straight to Process.Start and falls back to the same
            ' Relatórios folder as the PDF button.
            Process.Start(If(Not String.IsNullOrWhiteSpace(Funcoes.vPastaXMLs), Funcoes.vPastaXMLs, Application.StartupPath + "\Relatórios"))
        End If
    End Sub

    ''' <summary>
    ''' Keeps the final number at or above the initial one: Val reads the leading digits, so with
    ''' initial "120" and final "100" the final becomes "120", and a blank final reads as 0 and is
    ''' overwritten by any positive initial.
    ''' </summary>
    Private Sub TxtNumeroInicial_Leave(sender As Object, e As EventArgs) Handles TxtNumeroInicial.Leave, TxtNumeroInicialWhats.Leave
        If TabControl.SelectedIndex.Equals(0) Then
            If Val(TxtNumeroFinal.Text) < Val(TxtNumeroInicial.Text) Then
                TxtNumeroFinal.Text = TxtNumeroInicial.Text
            End If
        Else
            If Val(TxtNumeroFinalWhats.Text) < Val(TxtNumeroInicialWhats.Text) Then
                TxtNumeroFinalWhats.Text = TxtNumeroInicialWhats.Text
            End If
        End If
    End Sub

End Class
End Namespace
