' Handles the events of the NFSe configuration form for the provider choice, web-service URLs,
' folders, the logo and advertising images, and DevExpress report layouts. Much of the work reads
' or writes shared state in Util.Funcoes. In dadosConfigurador, ModeloRelatorio decides which of
' three stored layout byte arrays the edit, new, preview, import and export paths use. In
' dadosEmpresa, CodEmpresa scopes the preview queries. URL boxes are filled from Util.Prefeituras
' according to chkProducao, and the button handlers wrap their helpers in Try/Catch so a failure
' ends in a message box rather than an unhandled exception.
Imports ServiceNFSe.Models
Imports DevExpress.XtraReports.UI
Imports System.IO

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits Form

    ''' <summary>
    ''' Fills both URL boxes with the production items when chkProducao is checked and with the
    ''' homologação items otherwise. Unlike chkProducao_CheckedChanged, it leaves the text colours
    ''' unchanged.
    ''' </summary>
    Private Sub ObtemUrlsWebService()
        If chkProducao.Checked Then
            txtUrlWebService.Text = Util.Prefeituras.RetonaItemPrefeitura(Enumeradores.ItemPrefeitura.WebServiceProducao)
            txtUrlAutenticidade.Text = Util.Prefeituras.RetonaItemPrefeitura(Enumeradores.ItemPrefeitura.UrlAutenticidadeProducao)
        Else
            txtUrlWebService.Text = Util.Prefeituras.RetonaItemPrefeitura(Enumeradores.ItemPrefeitura.WebServiceHomologacao)
            txtUrlAutenticidade.Text = Util.Prefeituras.RetonaItemPrefeitura(Enumeradores.ItemPrefeitura.UrlAutenticidadeHomologacao)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when a real provider is selected: the value must not be Nenhuma and an item must
    ''' be selected (index not -1).
    ''' </summary>
    Private Sub cbxPrestadora_SelectedValueChanged(sender As Object, e As EventArgs) Handles cbxPrestadora.SelectedValueChanged
        If cbxPrestadora.SelectedValue <> Enumeradores.Prestadora.Nenhuma AndAlso cbxPrestadora.SelectedIndex <> -1 Then

            ' Because AndAlso short-circuits, the "keep data" question appears only when four
            ' things hold: the label reads "Empresa:", the chosen provider differs from the
            ' configured one, and tabControl is enabled. A No answer, or any of those tests
            ' failing, falls through to the Else branch.
            If lbEmpresa.Text.Equals("Empresa:") AndAlso Not Util.Funcoes.dadosConfigurador.Prestadora = cbxPrestadora.Text AndAlso tabControl.Enabled = True AndAlso
                    MsgBox("Deseja manter os dados da prestadora atual?", vbQuestion + vbYesNo, "Atenção") = vbYes Then
                ' Yes path: the new provider name is saved first, and the form is rebuilt for it.
                ' Then the fields are cleared and the configured company is reloaded under that
                ' provider, so its URLs are refreshed last from the new provider's data.
                Dim prestadoraNova = cbxPrestadora.Text
                ControlarObjetosDoFormulario()
                PrepararFormularioPorPrestadora(prestadoraNova)
                LimparCampos()
                SelecionarEmpresa(Util.Funcoes.dadosConfigurador.CodEmpresa, prestadoraNova)

                ObtemUrlsWebService()
            Else
                ' Else path: the form is set up for the selected provider and the tax-code grid is
                ' reloaded with Nothing as its argument. The current company is not reloaded.
                PrepararFormularioPorPrestadora(cbxPrestadora.Text)
                ControlarObjetosDoFormulario()
                CarregarGridCodigosTributacao(Nothing)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks every key press as handled, so typed characters never change the combo text.
    ''' </summary>
    Private Sub cbxPrestadora_KeyPress(sender As Object, e As KeyPressEventArgs)
        e.Handled = True
    End Sub

    Private Sub cbxPrestadora_Enter(sender As Object, e As EventArgs) Handles cbxPrestadora.Enter
        ' Keeps in Tag the provider text the combo had when it gained focus, so the earlier value
        ' stays available after the selection changes.
        cbxPrestadora.Tag = cbxPrestadora.Text
    End Sub

    Private Sub chkProducao_CheckedChanged(sender As Object, e As EventArgs) Handles chkProducao.CheckedChanged
#Region "Atualiza Url WebService"
        ' The branch is chosen from Util.Funcoes.vPrestadora, not from the combo. For every
        ' provider listed in the first Case, toggling production does nothing to the URL boxes.
        Select Case Util.Funcoes.vPrestadora

            Case Enumeradores.Prestadora.SIAT,
                     Enumeradores.Prestadora.NFSE_NACIONAL,
                      Enumeradores.Prestadora.SAO_PAULO_SP,
                       Enumeradores.Prestadora.GISS,
                        Enumeradores.Prestadora.ISS,
                         Enumeradores.Prestadora.DMSE,
                          Enumeradores.Prestadora.DEMMS,
                          Enumeradores.Prestadora.DEISS,
                           Enumeradores.Prestadora.SIAT,
                           Enumeradores.Prestadora.ISSWEB,
                      Enumeradores.Prestadora.OSASCO,
                       Enumeradores.Prestadora.PRONIM,
                        Enumeradores.Prestadora.RLZ,
                         Enumeradores.Prestadora.WEBISS,
                          Enumeradores.Prestadora.ISSINTEL,
                           Enumeradores.Prestadora.LINHARES,
                           If(Util.Funcoes.dadosEmpresa.Cidade <> "CASCAVEL", Enumeradores.Prestadora.ATENDE_NET, Enumeradores.Prestadora.SIAT),
                           Enumeradores.Prestadora.SIGISS,
                           Enumeradores.Prestadora.BHISSDIGITAL,
                           Enumeradores.Prestadora.TRIBUTUS

            Case Else
                ' URLs are rewritten only while the form is editing or inserting ("Alterando" or
                ' "Incluindo"). In those states, blue text marks production URLs and red text
                ' marks homologação URLs.
                If lbOperacao.Text = "Alterando" Or lbOperacao.Text = "Incluindo" Then
                    If chkProducao.Checked Then
                        txtUrlWebService.ForeColor = Color.Blue
                        txtUrlAutenticidade.ForeColor = Color.Blue
                        txtUrlWebService.Text = Util.Prefeituras.RetonaItemPrefeitura(Enumeradores.ItemPrefeitura.WebServiceProducao)
                        txtUrlAutenticidade.Text = Util.Prefeituras.RetonaItemPrefeitura(Enumeradores.ItemPrefeitura.UrlAutenticidadeProducao)
                    Else
                        txtUrlWebService.ForeColor = Color.Red
                        txtUrlAutenticidade.ForeColor = Color.Red
                        txtUrlWebService.Text = Util.Prefeituras.RetonaItemPrefeitura(Enumeradores.ItemPrefeitura.WebServiceHomologacao)
                        txtUrlAutenticidade.Text = Util.Prefeituras.RetonaItemPrefeitura(Enumeradores.ItemPrefeitura.UrlAutenticidadeHomologacao)
                    End If
                End If
        End Select
#End Region
    End Sub

    ''' <summary>
    ''' Opens the clicked LinkLabel's text as a URL by starting IExplore.exe with that text as its
    ''' argument.
    ''' </summary>
    Private Sub link_Clicked(sender As Object, e As EventArgs)
        Dim obj As LinkLabel = CType(sender, LinkLabel)
        Dim url As String = obj.Text
        System.Diagnostics.Process.Start("IExplore.exe", url)
    End Sub

    ''' <summary>
    ''' Together with the KeyDown handler below, this blocks typing and the Delete key, so the
    ''' layout version can only change by picking an item from the list.
    ''' </summary>
    Private Sub cbxVersaoLayout_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cbxVersaoLayout.KeyPress
        e.Handled = True
    End Sub

    Private Sub cbxVersaoLayout_KeyDown(sender As Object, e As KeyEventArgs) Handles cbxVersaoLayout.KeyDown
        If e.KeyCode = Keys.Delete Then e.Handled = True
    End Sub

    Private Sub txtNumeroLote_Leave(sender As Object, e As EventArgs) Handles txtNumeroLote.Leave
        ' Leaving the lot number field moves focus straight to the save button.
        BtnGravar.Focus()
    End Sub

    ''' <summary>
    ''' Lets the user pick a folder and writes it into the XML box or the PDF box, depending on
    ''' pastaXml. When salvarPastaBackup is True, the folder is also stored in
    ''' My.Settings.PastaBackup and saved to disk.
    ''' </summary>
    Private Sub ProcuraPasta(pastaXml As Boolean, Optional salvarPastaBackup As Boolean = False)
        Try
            ' If the dialog is cancelled, or the path is blank, nothing changes.
            If SelecionaDiretorio.ShowDialog() <> DialogResult.OK Then Exit Sub

            If Not String.IsNullOrWhiteSpace(SelecionaDiretorio.SelectedPath) Then
                ' A folder that fails Util.Funcoes.TesteEscritaDiretorio is dropped silently:
                ' neither the text box nor the settings are updated.
                If Util.Funcoes.TesteEscritaDiretorio(SelecionaDiretorio.SelectedPath) = False Then Exit Sub

                If pastaXml Then
                    txtPastaXmls.Text = SelecionaDiretorio.SelectedPath
                Else
                    Me.TxtPastaPdfs.Text = SelecionaDiretorio.SelectedPath
                End If

                If salvarPastaBackup Then
                    My.Settings.PastaBackup = SelecionaDiretorio.SelectedPath
                    My.Settings.Save()
                End If
            End If
        Catch ex As Exception
            ' Any exception, including one from the write test, is reported with the method name
            ' as context instead of propagating.
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "FrmConfiguracoesNfse.ProcuraPasta"), vbInformation Or vbOKOnly, "Atenção")
        End Try
    End Sub

    Private Sub btnProcuraPastaXml_Click(sender As Object, e As EventArgs) Handles btnProcuraPastaXml.Click
        ' The XML folder is also saved as the backup folder. The PDF folder button below passes
        ' False for both flags, so its choice stays only in the text box.
        ProcuraPasta(True, True)
    End Sub

    ''' <summary>
    ''' Decodes an image from a byte array. Any decoding failure gives Nothing instead of an
    ''' exception, so callers must test the result for Nothing.
    ''' </summary>
    Private Function ConverteArrayParaImage(bytes As Byte()) As Image
        Dim result As Image
        Try
            result = Image.FromStream(New System.IO.MemoryStream(bytes))
        Catch ex As Exception
            result = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Stretches the image to fill the box and resizes the box to the given width and height before
    ''' assigning the image. Callers pass the box's own current size, so in practice only stretching
    ''' changes.
    ''' </summary>
    Private Sub AtualizarImagemPictureBox(imagem As Image, caixaImagem As PictureBox, largura As Integer, altura As Integer)
        caixaImagem.SizeMode = PictureBoxSizeMode.StretchImage
        caixaImagem.Width = largura
        caixaImagem.Height = altura
        caixaImagem.Image = imagem
        caixaImagem.Refresh()
    End Sub

    ''' <summary>
    ''' Loads an image file into caixaImagem. When ajustaTamanhoImagem is True, the image is first
    ''' resized with Util.Funcoes.AjustarTamanhoImagem to largura by altura; when it is False, the
    ''' original pixels are kept, but the box still shows the image stretched to that size.
    ''' </summary>
    Private Sub AdicionarImagemPictureBox(caixaImagem As PictureBox, largura As Integer, altura As Integer, Optional ajustaTamanhoImagem As Boolean = True)
        Dim openFileDialog1 As OpenFileDialog = New OpenFileDialog()
        openFileDialog1.Multiselect = False
        openFileDialog1.Title = "Selecione a Imagem"
        openFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        openFileDialog1.Filter = "Images (*.BMP;*.JPG;*.PNG)|*.BMP;*.JPG;*.PNG;"

        If openFileDialog1.ShowDialog = DialogResult.OK Then
            ' Multiselect is False, so FileNames holds a single path and this loop runs once.
            For Each arquivo In openFileDialog1.FileNames
                Dim imagem As Image = Image.FromFile(arquivo)
                If ajustaTamanhoImagem Then
                    imagem = Util.Funcoes.AjustarTamanhoImagem(imagem, New Size(largura, altura))
                End If
                AtualizarImagemPictureBox(imagem, caixaImagem, largura, altura)
                'Utilizada apenas para o pictureBoxLogo: a mesma imagem também é exibida no logo da empresa
                If caixaImagem.Name = "pictureBoxLogo" Then
                    AtualizarImagemPictureBox(imagem, PictureBoxLogoEmpresa, largura, altura)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears only the given box. Clearing pictureBoxLogo leaves the copy in PictureBoxLogoEmpresa
    ''' unchanged.
    ''' </summary>
    Private Sub LimparImagem(caixaImagem As PictureBox)
        caixaImagem.Image = Nothing
        caixaImagem.Refresh()
    End Sub

    Private Sub btnAdicionarLogo_Click(sender As Object, e As EventArgs) Handles btnAdicionarLogo.Click
        Try
            AdicionarImagemPictureBox(pictureBoxLogo, pictureBoxLogo.Width, pictureBoxLogo.Height)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "AdicionarLogo"), vbCritical + vbOKOnly, "Erro")
        End Try
    End Sub

    Private Sub btnLimparLogo_Click(sender As Object, e As EventArgs) Handles btnLimparLogo.Click
        Try
            LimparImagem(pictureBoxLogo)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "LimparLogo"), vbCritical + vbOKOnly, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the report designer on the report class that matches ModeloRelatorio, after
    ''' CarregarLayout has loaded its stored layout. For any other model the method returns without
    ''' showing the dialog, and Using still disposes the editor form.
    ''' </summary>
    Private Sub EditarLayoutDevExpress()
        Using frmEdicao As New FrmEdicaoRelatorio
            Dim tipoRelatorio = Util.Funcoes.dadosConfigurador.ModeloRelatorio
            Select Case tipoRelatorio
                Case Enumeradores.TipoRelatorio.NotaFiscalServico
                    Dim RelatorioNfse As New EspelhoNFSeRelatorio
                    RelatorioNfse.CarregarLayout()
                    frmEdicao.Relatorio = RelatorioNfse
                    frmEdicao.ShowDialog()
                Case Enumeradores.TipoRelatorio.GestaoRisco
                    Dim relatorioRisco As New RelatorioGestaoRisco()
                    relatorioRisco.CarregarLayout()
                    frmEdicao.Relatorio = relatorioRisco
                    frmEdicao.ShowDialog()
                Case Enumeradores.TipoRelatorio.CriticaOS
                    Dim relatorioCritica As New RelatorioCriticaOS()
                    relatorioCritica.CarregarLayout()
                    frmEdicao.Relatorio = relatorioCritica
                    frmEdicao.ShowDialog()
                Case Else
                    Exit Sub
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Builds a preview populated with the company's latest data and shows it modelessly, so the
    ''' configuration form stays usable.
    ''' </summary>
    Private Sub VisualizarLayoutDevExpress()
        Dim report As XtraReport = CriarRelatorio()
        Dim frm = New FrmVisualizarRelatorio
        frm.ExibirRelatorio(report)
        frm.Show()
    End Sub

    Private Function CriarRelatorio() As XtraReport
        ' report is typed as Object, so the CarregarLayout, DataSource and CreateDocument calls
        ' below are resolved at run time against the concrete report class.
        Dim report = Nothing

        Dim tipoRelatorio = Util.Funcoes.dadosConfigurador.ModeloRelatorio
        Select Case tipoRelatorio
            Case Enumeradores.TipoRelatorio.NotaFiscalServico
                report = New EspelhoNFSeRelatorio
                report.CarregarLayout()

                ' The NFSe preview uses the company's most recently issued NFSe: TOP 1 NumeroNfse
                ' from Rps, ordered by DataEmissaoNfse descending.
                Dim numeroNfse As String = Util.Funcoes.pesquisa($"TOP 1 NumeroNfse", "Rps",
                $"CodEmpresa = {Util.Funcoes.dadosEmpresa.CodEmpresa} " &
                $"Order by DataEmissaoNfse Desc")

                Dim notasDadosRelatorio = NotaDadosRelatorio.ListarNotaDadosRelatorioVisualizacao(Util.Funcoes.dadosEmpresa.CodEmpresa, numeroNfse)


                ' Each case binds a one-element list, so the report renders exactly one record.
                ' CreateDocument builds the pages before the preview form receives the report.
                Dim espelhoNota = New List(Of NotaEspelhoView) From {
                    New NotaEspelhoView(notasDadosRelatorio,
                                        New List(Of Empresa) From {Util.Funcoes.dadosEmpresa},
                                        New List(Of ConfiguracaoEmpresa) From {Util.Funcoes.dadosConfigurador})
                }

                report.DataSource = espelhoNota
                report.CreateDocument()
            Case Enumeradores.TipoRelatorio.GestaoRisco
                report = New RelatorioGestaoRisco()
                report.CarregarLayout()

                ' The risk report takes the newest outgoing invoice by DataEmissão, then a second
                ' lookup reads that invoice's client. If either lookup yields a value CInt cannot
                ' convert, CInt throws, and the preview button shows the message.
                Dim numeroNota = Util.Funcoes.pesquisa("TOP(1) NúmeroNota", "NotasFiscaisSaída",
                $"Empresa={Util.Funcoes.dadosEmpresa.CodEmpresa} ORDER BY DataEmissão DESC")

                Dim clienteNota = Util.Funcoes.pesquisa("TOP(1) Cliente", "NotasFiscaisSaída",
                $"Empresa={Util.Funcoes.dadosEmpresa.CodEmpresa} AND NúmeroNota={numeroNota}")

                Dim gestaoRiscoView = New List(Of RelatorioGestaoRiscoView) From {
                    New RelatorioGestaoRiscoView(
                        CInt(clienteNota),
                        CInt(numeroNota),
                        Util.Funcoes.dadosEmpresa,
                        Util.Funcoes.dadosConfigurador
                    )
                }

                report.DataSource = gestaoRiscoView
                report.CreateDocument()
            Case Enumeradores.TipoRelatorio.CriticaOS
                report = New RelatorioCriticaOS()
                report.CarregarLayout()

                ' The CriticaOS preview uses the company's most recently opened OS (ordered by
                ' DataAbertura) and converts its number with CInt.
                Dim numeroOs = Util.Funcoes.pesquisa("TOP(1) Planílha", "OSs",
                $"Empresa={Util.Funcoes.dadosEmpresa.CodEmpresa} ORDER BY DataAbertura DESC")

                Dim criticaOsView = New List(Of RelatorioCriticaOSView) From {
                    New RelatorioCriticaOSView(
                        Util.Funcoes.dadosConfigurador,
                        Util.Funcoes.dadosEmpresa,
                        CInt(numeroOs)
                    )
                }

                report.DataSource = criticaOsView
                report.CreateDocument()

            Case Else
                ' For an unknown model, Exit Function returns Nothing as the report.
                Exit Function
        End Select

        Return report
    End Function

    ''' <summary>
    ''' Replaces the stored layout for the current model with the full text of a chosen XML file,
    ''' encoded as UTF-8 bytes. The button state is then refreshed so the export and related buttons
    ''' reflect the new layout.
    ''' </summary>
    Private Sub ImportarLayout()
        Using openFileDialog1 As OpenFileDialog = New OpenFileDialog()
            openFileDialog1.Multiselect = False
            openFileDialog1.Title = "Selecione o arquivo para importar"
            openFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            openFileDialog1.Filter = "XML (*.xml)|*.xml;"

            If openFileDialog1.ShowDialog = DialogResult.OK Then
                Dim textoLayout = File.ReadAllText(openFileDialog1.FileName)
                Select Case Util.Funcoes.dadosConfigurador.ModeloRelatorio
                    Case Enumeradores.TipoRelatorio.NotaFiscalServico
                        Util.Funcoes.dadosConfigurador.RelatorioDevExpressArray = System.Text.Encoding.UTF8.GetBytes(textoLayout)
                    Case Enumeradores.TipoRelatorio.GestaoRisco
                        Util.Funcoes.dadosConfigurador.RelatorioGestaoRisco = System.Text.Encoding.UTF8.GetBytes(textoLayout)
                    Case Enumeradores.TipoRelatorio.CriticaOS
                        Util.Funcoes.dadosConfigurador.RelatorioCriticaOS = System.Text.Encoding.UTF8.GetBytes(textoLayout)
                End Select
                ' Runs after the Select for every model. If the model is outside the three cases,
                ' no array has changed, yet this call and the success message still happen.
                Util.Funcoes.dadosConfigurador.AtualizarRelatorioDevExpress(Util.Funcoes.dadosConfigurador.ModeloRelatorio)
                MsgBox("Layout importado com sucesso.", vbInformation)
                ManipulaBotoesRelatorio()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the stored layout for the current model to a file the user picks, decoding the bytes
    ''' as UTF-8. The layout is written as text exactly as it is stored.
    ''' </summary>
    Private Sub ExportarLayout()
        Dim tipoRelatorio = Util.Funcoes.dadosConfigurador.ModeloRelatorio

        ' Export is refused only when the array for the current model is Nothing. For a model
        ' outside the three cases this test is False, so the dialog still opens, with an empty
        ' text and no suggested name.
        If (tipoRelatorio.Equals(Enumeradores.TipoRelatorio.NotaFiscalServico) AndAlso Util.Funcoes.dadosConfigurador.RelatorioDevExpressArray Is Nothing) OrElse
                (tipoRelatorio.Equals(Enumeradores.TipoRelatorio.GestaoRisco) AndAlso Util.Funcoes.dadosConfigurador.RelatorioGestaoRisco Is Nothing) OrElse
                (tipoRelatorio.Equals(Enumeradores.TipoRelatorio.CriticaOS) AndAlso Util.Funcoes.dadosConfigurador.RelatorioCriticaOS Is Nothing) Then
            MsgBox("Não existe layout para ser exportado.", vbExclamation, "Atenção!")
        Else
            Using saveFileDialog1 As SaveFileDialog = New SaveFileDialog()
                saveFileDialog1.Title = "Selecione um local para salvar"
                saveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                Dim textoLayout As String = String.Empty

                Select Case tipoRelatorio
                    Case Enumeradores.TipoRelatorio.NotaFiscalServico
                        ' The suggested name carries a day-month-year-hour-minute stamp with no
                        ' seconds, so two exports in the same minute propose the same file name.
                        saveFileDialog1.FileName = $"EspelhoNfseExportacao-{DateTime.Now.ToString("dd-MM-yyyy-HH-mm")}.xml"
                        textoLayout = System.Text.Encoding.UTF8.GetString(Util.Funcoes.dadosConfigurador.RelatorioDevExpressArray)
                    Case Enumeradores.TipoRelatorio.GestaoRisco
                        saveFileDialog1.FileName = $"RelatorioGestaoRiscoExportacao-{DateTime.Now.ToString("dd-MM-yyyy-HH-mm")}.xml"
                        textoLayout = System.Text.Encoding.UTF8.GetString(Util.Funcoes.dadosConfigurador.RelatorioGestaoRisco)
                    Case Enumeradores.TipoRelatorio.CriticaOS
                        saveFileDialog1.FileName = $"RelatorioCriticaOSExportacao-{DateTime.Now.ToString("dd-MM-yyyy-HH-mm")}.xml"
                        textoLayout = System.Text.Encoding.UTF8.GetString(Util.Funcoes.dadosConfigurador.RelatorioCriticaOS)
                End Select

                saveFileDialog1.DefaultExt = "xml"
                saveFileDialog1.Filter = "XML (*.xml)|*.xml|All files (*.*)|*.*"
                If saveFileDialog1.ShowDialog() = DialogResult.OK Then
                    File.WriteAllText(saveFileDialog1.FileName, textoLayout)
                    MsgBox("Layout exportado com sucesso.", vbInformation)
                End If
            End Using
        End If
    End Sub

    Private Sub BloquearDesbloquearGroupDevExpress()
        ' The layout group is usable only while chkUtilizarDevExpress is checked.
        LayoutDevExpressGroupBox.Enabled = chkUtilizarDevExpress.Checked
    End Sub

    Private Sub btnEditarLayoutDevExpress_Click(sender As Object, e As EventArgs) Handles btnEditarLayoutDevExpress.Click
        Try
            EditarLayoutDevExpress()
        Catch ex As Exception
            MsgBox(ex.Message, vbInformation Or vbOKOnly, "Atenção")
        End Try
    End Sub

    Private Sub BtnProcurarPastaPdf_Click(sender As Object, e As EventArgs) Handles BtnProcurarPastaPdf.Click
        ProcuraPasta(False)
    End Sub

    Private Sub chkUtilizarDevExpress_CheckedChanged(sender As Object, e As EventArgs) Handles chkUtilizarDevExpress.CheckedChanged
        BloquearDesbloquearGroupDevExpress()
    End Sub

    Private Sub btnNovoLayoutDevExpress_Click(sender As Object, e As EventArgs) Handles btnNovoLayoutDevExpress.Click
        Try
            ' Asks for confirmation first. Answering No leaves the stored layout untouched.
            If MsgBox("Deseja criar um novo layout?", vbQuestion Or vbYesNo, "Atenção") = vbNo Then
                Exit Sub
            End If

            ' Clears the stored bytes for the current model before the editor loads its layout, so
            ' the editor does not load the old layout. The old layout is cleared in
            ' dadosConfigurador even if the user closes the editor without saving.
            Select Case Util.Funcoes.dadosConfigurador.ModeloRelatorio
                Case Enumeradores.TipoRelatorio.NotaFiscalServico
                    Util.Funcoes.dadosConfigurador.RelatorioDevExpressArray = Nothing
                Case Enumeradores.TipoRelatorio.GestaoRisco
                    Util.Funcoes.dadosConfigurador.RelatorioGestaoRisco = Nothing
                Case Enumeradores.TipoRelatorio.CriticaOS
                    Util.Funcoes.dadosConfigurador.RelatorioCriticaOS = Nothing
            End Select

            EditarLayoutDevExpress()
            ' Refreshes the button states after editing, because the stored layout may now exist
            ' or may still be Nothing.
            ManipulaBotoesRelatorio()
        Catch ex As Exception
            MsgBox(ex.Message, vbInformation Or vbOKOnly, "Atenção")
        End Try
    End Sub

    Private Sub btnVisualizarLayoutDevExpress_Click(sender As Object, e As EventArgs) Handles btnVisualizarLayoutDevExpress.Click
        Try
            VisualizarLayoutDevExpress()
        Catch ex As Exception
            MsgBox(ex.Message, vbInformation Or vbOKOnly, "Atenção")
        End Try
    End Sub

    Private Sub btnImportarLayoutDevExpress_Click(sender As Object, e As EventArgs) Handles btnImportarLayoutDevExpress.Click
        Try
            ImportarLayout()
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ImportarLayout"), vbCritical Or vbOKOnly, "Falha")
        End Try
    End Sub

    Private Sub btnExportarLayoutDevExpress_Click(sender As Object, e As EventArgs) Handles btnExportarLayoutDevExpress.Click
        Try
            ExportarLayout()
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ExportarLayout"), vbCritical Or vbOKOnly, "Falha")
        End Try
    End Sub

    Private Sub btnAdicionarLogoPrefeitura_Click(sender As Object, e As EventArgs) Handles btnAdicionarLogoPrefeitura.Click
        Try
            AdicionarImagemPictureBox(PictureBoxLogoPrefeitura, PictureBoxLogoPrefeitura.Width, PictureBoxLogoPrefeitura.Height)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "AdicionarLogo"), vbCritical + vbOKOnly, "Erro")
        End Try
    End Sub

    Private Sub btnLimparLogoPrefeitura_Click(sender As Object, e As EventArgs) Handles btnLimparLogoPrefeitura.Click
        Try
            LimparImagem(PictureBoxLogoPrefeitura)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "LimparLogo"), vbCritical + vbOKOnly, "Erro")
        End Try
    End Sub

    Private Sub chkUsaNumeroReciboService_CheckedChanged(sender As Object, e As EventArgs)
        ' Checking chkUsaNumeroReciboService disables both the RPS-number-on-receipt option and
        ' the "nota de cobrança" naming option.
        chkImprimirNumeroRpsRecibo.Enabled = Not chkUsaNumeroReciboService.Checked
        Me.ChkAlterarNomenclaturaParaNotaCobranca.Enabled = Not chkUsaNumeroReciboService.Checked
    End Sub

    Private Sub chkSomenteEnviarLoteQuandoNaoHouverPendencias_CheckedChanged(sender As Object, e As EventArgs)
        ' The lot-number rollback option is available only when lots are sent only with no pending
        ' items. When it becomes unavailable, it is also unchecked, so it can never stay on while
        ' disabled.
        chkVoltarNumeracaoLoteNaExclusao.Enabled = chkSomenteEnviarLoteQuandoNaoHouverPendencias.Checked
        If Not chkVoltarNumeracaoLoteNaExclusao.Enabled Then
            Me.chkVoltarNumeracaoLoteNaExclusao.Checked = False
        End If
    End Sub

    Private Sub chkVoltarNumeracaoLoteNaExclusao_CheckedChanged(sender As Object, e As EventArgs)
        ' Checking this option is refused while pending lots exist. CodEmpresa goes through Val
        ' before CInt, so a non-numeric code becomes 0 instead of throwing. Resetting Checked to
        ' False raises this handler again, but the AndAlso then stops at Checked = False, so no
        ' second lookup or message happens.
        If chkVoltarNumeracaoLoteNaExclusao.Checked AndAlso Util.Funcoes.VerificarExistenciaLotesPendentes(CInt(Val(Util.Funcoes.dadosConfigurador.CodEmpresa))) Then
            chkVoltarNumeracaoLoteNaExclusao.Checked = False
            MsgBox("Não é possível marcar este parâmetro enquanto houver lotes pendentes de envio.", vbOKOnly Or vbInformation, "Informação")
            Exit Sub
        End If
    End Sub

    Private Sub btnAddImagemPublicidade_Click(sender As Object, e As EventArgs) Handles btnAddImagemPublicidade.Click
        Try
            ' Passes False, so the advertising image keeps its original pixels and is only
            ' stretched in the box.
            AdicionarImagemPictureBox(pictureBoxPublicidadeBoleto, pictureBoxPublicidadeBoleto.Width, pictureBoxPublicidadeBoleto.Height, False)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "AddImagemPublicidade"), vbCritical + vbOKOnly, "Erro")
        End Try
    End Sub

End Class
End Namespace
