' Links an output invoice held in the database to a service invoice (NFS-e) read from an XML file,
' step by step on one form. Loading disables the work areas, and choosing a company checks its
' release key, loads its provider, series and environment, and enables them. Verifying the invoice
' number and series then unlocks the XML area. Picking an XML finds the provider-specific element
' and builds a table from the file. That table is checked against the invoice row and shown in the
' grid, which enables the link button. The steps share the module-level state in Funcoes
' (vCODEMPRESA, vPrestadora, vSERIE, dadosEmpresa, dadosConfigurador), so a company must be
' selected before the buttons do meaningful work.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.Services.Description
Imports System.Xml
Imports Enumeradores
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Partial Public Class FrmVincularNFSeRPS
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtPathXML As TextBox
    Friend WithEvents gbVerificarArquivo As GroupBox
    Friend WithEvents cbxEmpresas As ComboBox
    Friend WithEvents lblPrestadoraAmbiente As Label
    ''' <summary>
    ''' Bound to the table returned by ValidarInformacoes; an empty result keeps
    ''' btnVincularNotaFiscal disabled.
    ''' </summary>
    Friend WithEvents gridVinculaRPS As DataGridView
    Friend WithEvents btnVincularNotaFiscal As Button
    Friend WithEvents txtSerieNotaFiscal As TextBox
    Friend WithEvents txtNumeroNotaFiscal As TextBoxNumeros
    Friend WithEvents gbVerificarNotaFiscal As GroupBox
    Friend WithEvents BtnCancelar As Button
    Friend WithEvents StsBarraStatus As StatusStrip
    Friend WithEvents TsLblInformacoes As System.Windows.Forms.ToolStripStatusLabel

    ''' <summary>
    ''' Turns Enter (character 13) into a Tab keystroke and marks the key handled, so Enter moves
    ''' focus to the next control.
    ''' </summary>
    Private Sub FrmVincularNFSeRPS_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Convert.ToChar(13) Then
            SendKeys.Send("{TAB}")
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The status bar is filled first, then the company list is loaded for the current user.
    ''' Everything else starts disabled until a company is chosen.
    ''' </summary>
    Private Sub FrmVincularNFSeRPS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TsLblInformacoes.Text = Funcoes.RetornaInformacaoBarraStatus
        StsBarraStatus.Refresh()
        Funcoes.carregarEmpresas(Me.cbxEmpresas, Funcoes.vNOMEUsuario)
        gridVinculaRPS.DataSource = Nothing
        HabilitarCampos(False)
    End Sub

    ''' <summary>
    ''' Toggles all work areas together. Disabling also wipes path, grid, series, number and
    ''' company, so a new company starts from empty fields.
    ''' </summary>
    Private Sub HabilitarCampos(Habilitar As Boolean)

        gbVerificarNotaFiscal.Enabled = Habilitar
        gbVerificarArquivo.Enabled = Habilitar
        gridVinculaRPS.Enabled = Habilitar
        btnVincularNotaFiscal.Enabled = Habilitar
        BtnCancelar.Enabled = Habilitar

        If Habilitar = False Then
            txtPathXML.Text = String.Empty
            gridVinculaRPS.DataSource = Nothing
            txtSerieNotaFiscal.Text = String.Empty
            txtNumeroNotaFiscal.Text = String.Empty
            ' When the index actually changes, setting -1 raises cbxEmpresas_SelectedValueChanged,
            ' which takes its no-selection branch and blanks the provider label.
            cbxEmpresas.SelectedIndex = -1
        End If

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Resets grid, number, path and company only; unlike HabilitarCampos it leaves enabled states
    ''' and the series box untouched.
    ''' </summary>
    Private Sub InicializarForm()
        gridVinculaRPS.DataSource = Nothing
        txtNumeroNotaFiscal.ResetText()
        txtPathXML.Text = String.Empty
        cbxEmpresas.SelectedIndex = -1
    End Sub

    Private Sub cbxEmpresas_SelectedValueChanged(sender As Object, e As EventArgs) Handles cbxEmpresas.SelectedValueChanged

        Try
            If cbxEmpresas.SelectedIndex >= 0 Then

                ' The company code is read from the first four characters of the combo text. For
                ' example, "0012 Empresa" gives Val("0012") = 12.
                vCODEMPRESA = Val(Mid(cbxEmpresas.Text, 1, 4))
                ' A failed release-key check ends the whole application, not just this form. The
                ' flag on MDIPrincipal is set before closing.
                If VerificarChaveLiberacao(Funcoes.vCODEMPRESA) = False Then
                    MDIPrincipal.FinalizarSistema = True
                    Me.Close()
                    Application.Exit()
                    Exit Sub
                End If

                ' The provider chosen here drives PrestadoraHabilitada, the XML tag selection and
                ' RetornaDataTable later on.
                Funcoes.vPrestadora = RetornarPrestadora(Funcoes.vCODEMPRESA)

                If PrestadoraHabilitada() = True Then
                    dadosEmpresa = Models.Empresa.ListarDadosEmpresa(vCODEMPRESA)
                    dadosConfigurador = Models.ConfiguracaoEmpresa.ListarDadosConfiguracao(vCODEMPRESA)

                    ' The series comes from ParametrosNFSe first, uppercased, with NZ turning a
                    ' null into an empty string. Only a blank result falls back to the
                    ' configurator's SerieRps.
                    vSERIE = NZ(Funcoes.pesquisa("SerieRPS", "ParametrosNFSe", $"CodEmpresa = {vCODEMPRESA}"), "").ToString().ToUpper()
                    If String.IsNullOrWhiteSpace(vSERIE) Then
                        vSERIE = dadosConfigurador.SerieRps
                    End If

                    lblPrestadoraAmbiente.Text = $"{Funcoes.vPrestadora} | Unidade {Funcoes.dadosEmpresa.Unidade} | CNPJ {Funcoes.dadosEmpresa.CNPJ} | IM {Funcoes.dadosEmpresa.IM} | {Funcoes.dadosEmpresa.Cidade}-{Funcoes.dadosEmpresa.Estado.ToUpper()}"

                    ' The label colour marks the environment: blue for production, red for any
                    ' other.
                    If Funcoes.dadosConfigurador.AmbienteProducao = True Then
                        lblPrestadoraAmbiente.ForeColor = Color.Blue
                    Else
                        lblPrestadoraAmbiente.ForeColor = Color.Red
                    End If

                    txtSerieNotaFiscal.Text = Funcoes.vSERIE

                    HabilitarCampos(True)
                    txtNumeroNotaFiscal.Focus()
                Else
                    MsgBox($"A prestadora: {Funcoes.vPrestadora} não está apta a vincular NFS-e com RPS.", MsgBoxStyle.Information, "Atenção")
                    cbxEmpresas.Focus()
                End If
            Else
                lblPrestadoraAmbiente.Text = String.Empty
            End If
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "cbxEmpresas_SelectedValueChanged"), MsgBoxStyle.Information, "Atenção")
            cbxEmpresas.Focus()
        End Try

    End Sub

    ''' <summary>
    ''' Runs three database checks in order and stops at the first failure. The invoice must exist,
    ''' must not have status "C", and must not already have an RPS with the same number and series
    ''' in the current environment.
    ''' </summary>
    Private Sub btnVerificarNotaFiscal_Click(sender As Object, e As EventArgs) Handles btnVerificarNotaFiscal.Click
        ' Val returns 0 for empty or non-numeric text, so both cases land on this message.
        If Val(txtNumeroNotaFiscal.Text) = 0 Then
            MsgBox("Informe o número da nota fiscal", MsgBoxStyle.Information, "Atenção")
            Exit Sub
        End If

        If String.IsNullOrWhiteSpace(txtSerieNotaFiscal.Text) Then
            MsgBox("Informe a série da nota fiscal", MsgBoxStyle.Information, "Atenção")
            Exit Sub
        End If

        Dim codEmpresa As Integer = Funcoes.vCODEMPRESA
        Dim numeroNF As Double = Val(txtNumeroNotaFiscal.Text)
        Dim serie As String = txtSerieNotaFiscal.Text.Trim().ToUpper()

        Using cmd As New SqlCommand("SELECT COUNT(1) FROM NotasFiscaisSaída WHERE NúmeroNota = @NumeroNF AND Série = @Serie AND Empresa = @CodEmpresa", Funcoes.strConn1)

            cmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
            cmd.Parameters.AddWithValue("@NumeroNF", numeroNF)
            cmd.Parameters.AddWithValue("@Serie", serie)

            If cmd.ExecuteScalar() = 0 Then
                MsgBox($"A Nota Fiscal {Val(txtNumeroNotaFiscal.Text)} não foi encontrada.{vbNewLine}Informe uma nota fiscal válida.", MsgBoxStyle.Information, "Atenção")
                Exit Sub
            End If

        End Using

        Using cmd As New SqlCommand("SELECT COUNT(1) FROM NotasFiscaisSaída WHERE NúmeroNota = @NumeroNF AND Série = @Serie AND Empresa = @CodEmpresa AND Status = @Status", Funcoes.strConn1)

            cmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
            cmd.Parameters.AddWithValue("@NumeroNF", numeroNF)
            cmd.Parameters.AddWithValue("@Serie", serie)
            cmd.Parameters.AddWithValue("@Status", "C")

            If cmd.ExecuteScalar() <> 0 Then
                MsgBox($"A Nota Fiscal {Val(txtNumeroNotaFiscal.Text)} está cancelada e não poderá ser vinculada.{vbNewLine}Informe uma nota fiscal que não esteja cancelada.", MsgBoxStyle.Information, "Atenção")
                Exit Sub
            End If

        End Using

        Using cmd As New SqlCommand("SELECT COUNT(1) FROM RPS WHERE NumeroRPS = @NumeroNF AND SerieRPS = @Serie AND CodEmpresa = @CodEmpresa AND RPSProducao = @RPSProducao", Funcoes.strConn1)

            cmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
            cmd.Parameters.AddWithValue("@NumeroNF", numeroNF)
            cmd.Parameters.AddWithValue("@Serie", serie)
            ' The environment flag from the configurator keeps a test-environment RPS from
            ' blocking a production link, and the reverse as well.
            cmd.Parameters.AddWithValue("@RPSProducao", Funcoes.dadosConfigurador.AmbienteProducao)

            If cmd.ExecuteScalar() <> 0 Then
                MsgBox($"A Nota Fiscal {Val(txtNumeroNotaFiscal.Text)} já possui RPS vinculado.{vbNewLine}Selecione uma Nota Fiscal que não possua vínculo com RPS.", MsgBoxStyle.Information, "Atenção")
                Exit Sub
            End If

        End Using

        ' After a successful check the number and series are locked. btnPesquisarXML_Click reads
        ' the same text boxes again, and locking them keeps that query on the verified invoice.
        gbVerificarArquivo.Enabled = True
        gbVerificarNotaFiscal.Enabled = False

    End Sub

    ''' <summary>
    ''' Loads the chosen XML, confirms it holds exactly one element of the provider's invoice tag,
    ''' and turns it into a table with RetornaDataTable. It then rejects an NFS-e already linked to
    ''' an RPS and reads the tomador data and amounts from the open invoice row. The validated table
    ''' is bound to the grid.
    ''' </summary>
    Private Sub btnPesquisarXML_Click(sender As Object, e As EventArgs) Handles btnPesquisarXML.Click
        ' Declared outside the Try so the Finally block can close the reader when an exception or
        ' an early Exit Sub leaves it open.
        Dim reader As SqlDataReader = Nothing
        Try

            Using openfiledialog As New OpenFileDialog()
                openfiledialog.DefaultExt = "xml"
                openfiledialog.Filter = "Apenas Arquivos XML|*.xml"
                ' The dialog result is not checked; on cancel FileName stays empty, which the next
                ' test catches.
                openfiledialog.ShowDialog()

                If String.IsNullOrWhiteSpace(openfiledialog.FileName) Then
                    MsgBox("Nenhum XML selecionado", MsgBoxStyle.Information, "Atenção")
                ElseIf String.IsNullOrWhiteSpace(File.ReadAllText(openfiledialog.FileName)) Then
                    MsgBox("O XML não possui texto em seu interior.", MsgBoxStyle.Information, "Atenção")
                Else
                    Dim xDoc As XmlDocument = New XmlDocument()
                    ' The normalized path is what gets parsed and passed to RetornaDataTable. The
                    ' original file name is the one shown in txtPathXML and in messages.
                    Dim _pathXmlNormalizado As String = RetornaPathXmlNormalizado(openfiledialog.FileName, True)
                    xDoc.Load(_pathXmlNormalizado)
                    Dim TagNFSe As String = String.Empty

                    ' Each provider's XML wraps a single NFS-e in a different element name. Some
                    ' providers share a name, and a few choose one at runtime from the document,
                    ' the company's city or the layout version.
                    Select Case vPrestadora
                        Case Prestadora.DB_SELLER
                            TagNFSe = "CompNfse"
                        Case Prestadora.ISS_ELETRONICO
                            TagNFSe = "DadosNotaFiscal"
                        Case Prestadora.DSF_NEW, Prestadora.SIG_ISS_WEB_WS, Prestadora.SIL_TECNOLOGIA
                            TagNFSe = "NOTA_FISCAL"
                        Case Prestadora.SIAPNET_WS
                            TagNFSe = "nf"
                        Case Prestadora.CONAM_WS
                            TagNFSe = "Reg20"
                        Case Prestadora.SIGCORP, Prestadora.SIGCORP_ABRASF, Prestadora.ETHERIUMTECH
                            TagNFSe = "NFe"
                        Case Prestadora.EISSNFE
                            TagNFSe = "NotaFiscalRelatorioDTO"
                        Case Prestadora.CURITIBA, Prestadora.SAO_JOSE_DOS_PINHAIS, Prestadora.IPM_SISTEMAS_ABRASF, Prestadora.BH_WS, Prestadora.EL_ISSONLINE, Prestadora.LONDRINA, Prestadora.RIO_DE_JANEIRO
                            TagNFSe = "Nfse"
                        Case Prestadora.IIBRASIL
                            TagNFSe = "ns2:Nfse"
                        Case Prestadora.DSF, Prestadora.IPM, Prestadora.IPM_SISTEMAS, Prestadora.ATENDE_NET
                            TagNFSe = "nfse"
                        Case Prestadora.ABACO, Prestadora.ASPEC, Prestadora.BAUHAUS, Prestadora.BETHA, Prestadora.COPLAN, Prestadora.COPLAN_V203, Prestadora.FINTEL, Prestadora.SIL_TECNOLOGIA_V204, Prestadora.TCHE_INFORMATICA, Prestadora.UDIGITAL, Prestadora.GISSONLINE
                            TagNFSe = "InfNfse"
                        Case Prestadora.OBARATEC
                            TagNFSe = "ConsultaNfse"
                        Case Prestadora.MEMORY
                            TagNFSe = "item"
                        Case Prestadora.GIAP, Prestadora.BELSAVIK_INFORMATICA
                            TagNFSe = "nfe"
                        Case Prestadora.E_NOTAFISCAL_WS
                            TagNFSe = "NFSe"
                        Case Prestadora.INFISC, Prestadora.PADRAO_NFSE_NACIONAL
                            TagNFSe = "infNFSe"
                        Case Prestadora.EQUIPLANO
                            TagNFSe = "nfs"
                        Case Prestadora.TECNOS
                            ' Exactly one CompNfse element selects that layout; zero or several
                            ' fall back to enfs_notafisc.
                            If xDoc.GetElementsByTagName("CompNfse").Count = 1 Then
                                TagNFSe = "CompNfse"
                            Else
                                TagNFSe = "enfs_notafisc"
                            End If
                        Case Prestadora.GINFES
                            ' Only one city uses InfNfse for this provider; every other city uses
                            ' Nfse.
                            If {"FORTALEZA"}.Contains(dadosEmpresa.Cidade) Then
                                TagNFSe = "InfNfse"
                            Else
                                TagNFSe = "Nfse"
                            End If
                        Case Prestadora.THEMA
                            If {"PASSO FUNDO"}.Contains(dadosEmpresa.Cidade) Then
                                TagNFSe = "Nota"
                            Else
                                TagNFSe = "CompNfse"
                            End If
                        Case Prestadora.RLZ_INFORMATICA
                            If Integracoes.RlzInformatica.UtilizaLayoutV203() = True Then
                                TagNFSe = "InfNfse"
                            Else
                                TagNFSe = "nota"
                            End If
                        Case Prestadora.LENCOIS_PAULISTA
                            TagNFSe = "Nota"
                        ' Providers not listed default to CompNfse.
                        Case Else
                            TagNFSe = "CompNfse"
                    End Select

                    ' Only a count of exactly 1 continues. Zero matches and several matches both
                    ' reach the "more than one NFSe" message.
                    If xDoc.GetElementsByTagName(TagNFSe).Count = 1 Then

                        txtPathXML.Text = openfiledialog.FileName

                        Dim table As New DataTable()
                        table = RetornaDataTable(vPrestadora, _pathXmlNormalizado)
                        If table IsNot Nothing Then

                            ' Only the first row's NumeroNFSe is used for the duplicate check.
                            Dim numeroNFSe As String = table.Rows(0).Item("NumeroNFSe").ToString()
                            Dim serie As String = txtSerieNotaFiscal.Text.Trim().ToUpper()

                            If Not String.IsNullOrWhiteSpace(numeroNFSe) Then

                                ' This duplicate check uses the NFS-e number from the XML and the
                                ' series typed on the form, always against production RPS records
                                ' (RPSProducao = 1).
                                Using cmd As New SqlCommand("SELECT COUNT(1) FROM RPS WHERE NumeroNFSe = @NumeroNFSe AND SerieRPS = @SerieRPS AND CodEmpresa = @CodEmpresa AND RPSProducao = 1", Funcoes.strConn1)

                                    cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                                    cmd.Parameters.AddWithValue("@NumeroNFSe", numeroNFSe)
                                    cmd.Parameters.AddWithValue("@SerieRPS", serie)

                                    If cmd.ExecuteScalar() <> 0 Then
                                        MsgBox("A NFS-e correspondente ao XML já está vinculada a um RPS.", MsgBoxStyle.Information, "Atenção")
                                        Exit Sub
                                    End If

                                End Using

                                Dim num_cpf As String = String.Empty
                                Dim CidadeTomador As String = String.Empty
                                Dim UFTomador As String = String.Empty
                                Dim Cliente As String = String.Empty
                                Dim ValorNF As Double = 0.0
                                Dim BaseIss As Double = 0.0
                                Dim TomadorNoExterior As Boolean

                                ' Only invoices with status 'A' are read. A row that disappeared
                                ' or changed status since the verification step ends here with the
                                ' not-found message.
                                Using cmd As New SqlCommand("SELECT * FROM NotasFiscaisSaída WHERE Empresa=@CodEmpresa AND Série=@Serie AND NúmeroNota=@NumeroNota AND Status='A'", Funcoes.strConn1)

                                    cmd.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                                    cmd.Parameters.AddWithValue("@Serie", txtSerieNotaFiscal.Text.Trim().ToUpper())
                                    cmd.Parameters.AddWithValue("@NumeroNota", Val(txtNumeroNotaFiscal.Text))

                                    reader = cmd.ExecuteReader()

                                    If reader.HasRows Then
                                        ' If several rows match, the values from the last row read
                                        ' are the ones kept.
                                        While reader.Read

                                            num_cpf = LimpaCaracteres(reader("CGCCPF"))
                                            CidadeTomador = reader("Cidade").ToString()
                                            UFTomador = reader("Estado").ToString()
                                            Cliente = reader("Cliente").ToString()

                                            ' Under ISS_ELETRONICO the note value is ValorNota.
                                            ' The ISS base is the BaseIss column when the company
                                            ' adds financial surcharge to the base, and ValorNota
                                            ' otherwise.
                                            If (vPrestadora = Prestadora.ISS_ELETRONICO) Then
                                                ValorNF = Convert.ToDouble(NZ(reader("ValorNota"), 0), System.Globalization.CultureInfo.InvariantCulture)

                                                If dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True Then
                                                    BaseIss = Convert.ToDouble(NZ(reader("BaseIss"), 0), System.Globalization.CultureInfo.InvariantCulture)
                                                Else
                                                    BaseIss = Convert.ToDouble(NZ(reader("ValorNota"), 0), System.Globalization.CultureInfo.InvariantCulture)
                                                End If
                                            Else
                                                ' For other providers the value comes from the
                                                ' BaseIss column. The base copies it only when the
                                                ' surcharge flag is on and the value is non-zero.
                                                ' For example, BaseIss = 0 gives ValorNF = 0, and
                                                ' the base is then taken from the ValorNF column.
                                                ValorNF = Convert.ToDouble(NZ(reader("BaseIss"), 0), System.Globalization.CultureInfo.InvariantCulture)

                                                If dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True AndAlso Not ValorNF.Equals(0) Then
                                                    BaseIss = Convert.ToDouble(NZ(reader("BaseIss"), 0), System.Globalization.CultureInfo.InvariantCulture)
                                                Else
                                                    BaseIss = Convert.ToDouble(NZ(reader("ValorNF"), 0), System.Globalization.CultureInfo.InvariantCulture)
                                                End If
                                            End If

                                        End While
                                    Else
                                        MsgBox($"A Nota Fiscal {Val(txtNumeroNotaFiscal.Text)} não foi encontrada.{vbNewLine}Informe uma nota fiscal válida.", MsgBoxStyle.Information, "Atenção")
                                        Exit Sub
                                    End If

                                    reader.Close()

                                End Using

                                Models.Municipio.ObtemCodigoIbge(CidadeTomador, UFTomador)

                                ' Cliente must convert to an integer. Empty or non-numeric text
                                ' makes CInt throw, and the Catch shows the error.
                                TomadorNoExterior = Funcoes.TomadorExterior(CInt(Cliente))

                                ' Validar conforme o sistema esperado, de acordo com os dados extraídos das NFS-E e NOTAS FISCAIS.
                                table = ValidarInformacoes(table, num_cpf, ValorNF, BaseIss, TomadorNoExterior)

                                ' ValidarInformacoes compares the XML table with the CPF/CNPJ,
                                ' amounts and foreign-tomador flag taken from the invoice.
                                ' Whatever rows it returns are what the user sees.
                                gridVinculaRPS.DataSource = table
                                If gridVinculaRPS.Rows.Count = 0 Then
                                    btnVincularNotaFiscal.Enabled = False
                                    Exit Sub
                                End If

                                ' Linking is enabled and the XML area is locked only when the grid
                                ' has rows, so the file cannot change after validation.
                                btnVincularNotaFiscal.Enabled = True
                                gbVerificarArquivo.Enabled = False
                            Else
                                MsgBox($"{openfiledialog.FileName}{vbNewLine}O XML está em desacordo com o esperado para vínculo de RPS. Possíveis Causas:{vbNewLine} - Número da NFSe inexistente.", MsgBoxStyle.Information, "Informação")
                            End If
                        Else
                            MsgBox($"{openfiledialog.FileName}{vbNewLine}O XML está em desacordo com o esperado para vínculo de RPS. Possíveis Causas:{vbNewLine} - Não foi possível trazer os dados do XML", MsgBoxStyle.Information, "Informação")
                        End If
                    Else
                        MsgBox($"{openfiledialog.FileName}{vbNewLine}O XML está em desacordo com o esperado para vínculo de RPS. Possíveis Causas:{vbNewLine} - XML Contém mais de uma NFSe", MsgBoxStyle.Information, "Informação")
                    End If

                End If

                Me.Refresh()
            End Using

        Catch ex As Exception
            ' Any failure, including XML parse errors and database errors, is reported with the
            ' method name and leaves the form state as it was at the moment of failure.
            MsgBox(GetExceptionInfo(ex, "btnPesquisarXML_Click"), MsgBoxStyle.Information, "Atenção")
        Finally
            If reader IsNot Nothing AndAlso reader.IsClosed = False Then
                reader.Close()
            End If
        End Try
    End Sub

End Class
