' Handles events for several tabs of the NFS-e configuration form. These cover the tax-code grid,
' the ISS rate format switch, syncing of the 'Tipo ISS' entity rows, web service URLs, report
' buttons, password reveal and image buttons. The tax-code grid is bound straight to a List(Of
' CodigosTributacaoNFSe). The new, edit and delete handlers change that same list instance and
' then rebind it through CarregarGridCodigosTributacao. Form-level state such as vPrestadora,
' dadosEmpresa, dadosConfigurador and the open connection strConn1 decides which columns show and
' which SQL runs. Changes that affect tax calculation or shared tables go through
' FrmSenhaLiberacao with administrative level before anything is applied.
Imports System.Data.SqlClient
Imports ServiceNFSe.Util
Imports Funcoes = ServiceNFSe.Util.Funcoes

Namespace Forms
Partial Public Class FrmConfiguracoesNFSe
    Inherits Form

    ''' <summary>
    ''' Clears the advertising image. Any exception is shown to the user with its details instead of
    ''' escaping the click handler.
    ''' </summary>
    Private Sub btnLimparImagemPublicidade_Click(sender As Object, e As EventArgs) Handles btnLimparImagemPublicidade.Click
        Try
            LimparImagem(pictureBoxPublicidadeBoleto)
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "LimparImagemPublicidade"), MsgBoxStyle.Critical, "Erro")
        End Try
    End Sub

#Region "-- Aba Configurações Email --"
    Private Sub btnVisualizarConfiguracoesEmail_Click(sender As Object, e As EventArgs) Handles btnVisualizarConfiguracoesEmail.Click
        Funcoes.novoForm(My.Forms.frmConfiguracoesEmail, Nothing)
    End Sub

    ''' <summary>
    ''' The send-test button is usable only while the server-email option is unchecked.
    ''' </summary>
    Private Sub chkUsaServidorEmail_CheckedChanged(sender As Object, e As EventArgs) Handles chkUsaServidorEmail.CheckedChanged
        btnTestarEnvioEmail.Enabled = Not chkUsaServidorEmail.Checked
    End Sub
#End Region

#Region "-- Aba Parametros NFSe --"
    ''' <summary>
    ''' The field informaAliquotaISSEmValorPercentual holds the last accepted value. The checkbox is
    ''' reverted unless the user answers Yes twice and an administrative release succeeds.
    ''' </summary>
    Private Sub chkInformaAliquotaISSEmValorPercentual_CheckedChanged(sender As Object, e As EventArgs) Handles chkInformaAliquotaISSEmValorPercentual.CheckedChanged
        Try
            ' Acts as a re-entry guard. Reverting Checked in the Else branch raises this event
            ' again, but by then the checkbox equals the field, so nothing runs a second time.
            If informaAliquotaISSEmValorPercentual <> chkInformaAliquotaISSEmValorPercentual.Checked Then
                Dim liberado As Boolean = False
                Dim valor As Boolean = chkInformaAliquotaISSEmValorPercentual.Checked
                Dim dadosEmpresa As String = String.Format("{0} - {1}", Funcoes.dadosConfigurador.CodEmpresa, Funcoes.dadosConfigurador.Fantasia)
                Dim tituloLiberacao As String = String.Format("Alterar o formato de envio da alíqutoa de ISS, da prestadora BETHA, para {0} na empresa {1}", If(valor, "percentual", "centesimal"), dadosEmpresa)

                Dim mensagemAviso As String = String.Format("Caso essa alteração seja feita poderá resultar em cálculo incorreto de imposto.{0}Deseja continuar?", vbNewLine)
                ' DefaultButton2 makes No the default answer, so pressing Enter keeps the current
                ' format.
                If MsgBox(mensagemAviso, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Atenção") = MsgBoxResult.Yes Then
                    Dim mensagemLiberacao As String = String.Format("{0}!{1}Solicita liberação?", tituloLiberacao, vbNewLine)
                    If MsgBox(mensagemLiberacao, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Atenção") = MsgBoxResult.Yes Then
                        Using liberacao = New FrmSenhaLiberacao(Enumeradores.NivelLiberacao.Administrativo, tituloLiberacao)
                            liberacao.ShowDialog()
                            liberado = liberacao.Liberado
                        End Using
                    End If
                End If

                ' liberado stays False when either question is answered No or the release dialog
                ' is not granted. In those cases the checkbox goes back to the stored value.
                If liberado Then
                    informaAliquotaISSEmValorPercentual = chkInformaAliquotaISSEmValorPercentual.Checked
                Else
                    chkInformaAliquotaISSEmValorPercentual.Checked = informaAliquotaISSEmValorPercentual
                End If
            End If
        Catch
            MsgBox("Ocorreu um erro ao alterar a forma de envio da aíquota", MsgBoxStyle.Critical, "Falha!")
        End Try
    End Sub

    ''' <summary>
    ''' The list taken from the grid is the same instance passed to the dialog and rebound
    ''' afterwards, so any change the dialog makes to that list shows up in the grid.
    ''' </summary>
    Private Sub btnNovoCodigoTributacao_Click(sender As Object, e As EventArgs) Handles btnNovoCodigoTributacao.Click
        Dim listaCodigosTributacao = DirectCast(GridCodigosTributacao.DataSource, List(Of Models.CodigosTributacaoNFSe))
        Using FrmCodigosTributacao As New FrmCodigosTributacao(CStr(Funcoes.dadosConfigurador.CodEmpresa), listaCodigosTributacao)
            FrmCodigosTributacao.ShowDialog()
            GridCodigosTributacao.DataSource = New BindingSource
            CarregarGridCodigosTributacao(listaCodigosTributacao)
        End Using
    End Sub
    ''' <summary>
    ''' Binds the given list, or loads the company's codes from the database when no list is passed.
    ''' It then shows, hides, renames and reorders columns according to vPrestadora. Each column
    ''' name used here must exist as a property of the bound model.
    ''' </summary>
    Public Sub CarregarGridCodigosTributacao(Optional lista As List(Of Models.CodigosTributacaoNFSe) = Nothing)
        ' Detaching first with an empty BindingSource makes the grid rebuild its rows even when
        ' the same list instance is bound again.
        GridCodigosTributacao.DataSource = New BindingSource
        If lista Is Nothing Then
            GridCodigosTributacao.DataSource = Models.CodigosTributacaoNFSe.ListarCodigosTributacao(vCODEMPRESA, "")
        Else
            GridCodigosTributacao.DataSource = lista
        End If
        GridCodigosTributacao.Columns("CodInterno").Visible = False
        GridCodigosTributacao.Columns("CodEmpresa").Visible = False
        GridCodigosTributacao.Columns("ItemListaServico").HeaderText = "Serviço"
        GridCodigosTributacao.Columns("CodigoTributacaoMunicipio").HeaderText = "Cod. Tributação"
        GridCodigosTributacao.Columns("Cnae").HeaderText = "CNAE"
        GridCodigosTributacao.Columns("Nbs").HeaderText = "NBS"
        ' Only these prestadoras use the location columns. DisplayIndex 5 and 6 place them right
        ' after the visible base columns.
        If {Enumeradores.Prestadora.IPM, Enumeradores.Prestadora.IPM_SISTEMAS}.Contains(vPrestadora) Then
            GridCodigosTributacao.Columns("LocalTributacaoServico").HeaderText = "Local Tributação"
            GridCodigosTributacao.Columns("LocalTributacaoServico").DisplayIndex = 5
            GridCodigosTributacao.Columns("LocalPrestacaoServico").HeaderText = "Local Prestação"
            GridCodigosTributacao.Columns("LocalPrestacaoServico").DisplayIndex = 6
        Else
            GridCodigosTributacao.Columns("LocalTributacaoServico").Visible = False
            GridCodigosTributacao.Columns("LocalPrestacaoServico").Visible = False
        End If
        ' The custom service column is shown only for this prestadora. Otherwise it is hidden,
        ' even though the model always carries it.
        If vPrestadora = Enumeradores.Prestadora.SIAPSISTEMAS Then
            GridCodigosTributacao.Columns("ItemListaServicoPersonalizado").HeaderText = "Serviço Personalizado"
            GridCodigosTributacao.Columns("ItemListaServicoPersonalizado").DisplayIndex = 5
        Else
            GridCodigosTributacao.Columns("ItemListaServicoPersonalizado").Visible = False
        End If
        If vPrestadora = Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL Then
            ' Migrates the column schema when needed. If the column is still of type bit, it
            ' becomes NVARCHAR(20), and rows left holding 0 (the old false value) are set to null.
            ' Once the type has changed, the query no longer returns "bit", so the migration runs
            ' only once.
            Using cmd = New SqlClient.SqlCommand("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'CodigosTributacaoNFSe' AND COLUMN_NAME = 'CodigoTributacaoMunicipioPadraoNacional'", strConn1)
                ' Convert.ToString turns a missing column (Nothing from ExecuteScalar) into an
                ' empty string, so the migration is skipped when the column does not exist.
                If Convert.ToString(cmd.ExecuteScalar()) = "bit" Then
                    cmd.CommandText = "ALTER TABLE CodigosTributacaoNFSe ALTER COLUMN CodigoTributacaoMunicipioPadraoNacional NVARCHAR(20)"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "UPDATE CodigosTributacaoNFSe SET CodigoTributacaoMunicipioPadraoNacional = null WHERE CodigoTributacaoMunicipioPadraoNacional = 0"
                    cmd.ExecuteNonQuery()
                End If
            End Using
            GridCodigosTributacao.Columns("CodigoTributacaoMunicipioPadraoNacional").HeaderText = "Código Tributação Municipal"
        Else
            GridCodigosTributacao.Columns("CodigoTributacaoMunicipioPadraoNacional").Visible = False
        End If
        ' The work-code column is shown only for the prestadoras in this array.
        If {Enumeradores.Prestadora.GINFES, Enumeradores.Prestadora.UDIGITAL, Enumeradores.Prestadora.SAO_PAULO_WS, Enumeradores.Prestadora.GIAP, Enumeradores.Prestadora.GISSONLINE, Enumeradores.Prestadora.DSF_ABRASF}.Contains(vPrestadora) Then
            GridCodigosTributacao.Columns("EnviaCodigoObra").HeaderText = "Código Obra"
        Else
            GridCodigosTributacao.Columns("EnviaCodigoObra").Visible = False
        End If
        GridCodigosTributacao.Refresh()
        GridCodigosTributacao.Enabled = True
    End Sub
    ''' <summary>
    ''' Removes the selected rows from the bound list by grid row index. This relies on the grid
    ''' rows being in the same order as the list items. The reduced list is then rebound.
    ''' </summary>
    Private Sub btnExcluirCodigoTributacao_Click(sender As Object, e As EventArgs) Handles btnExcluirCodigoTributacao.Click
        If GridCodigosTributacao.SelectedRows.Count = 0 Then
            MessageBox.Show("Nenhum item Selecionado", "Informação", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim ListaCodigosTributacao = DirectCast(GridCodigosTributacao.DataSource, List(Of Models.CodigosTributacaoNFSe))
        For Each c As DataGridViewRow In GridCodigosTributacao.SelectedRows
            ListaCodigosTributacao.RemoveAt(c.Index)
        Next
        CarregarGridCodigosTributacao(ListaCodigosTributacao)
    End Sub
    Private Sub btnEditarCodigoTributacao_Click(sender As Object, e As EventArgs) Handles btnEditarCodigoTributacao.Click
        EditaItemsGrid()
    End Sub
    Private Sub gridCodigosTributacao_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles GridCodigosTributacao.CellDoubleClick
        EditaItemsGrid()
    End Sub
    ''' <summary>
    ''' Splits a comma-separated string, trims each part and checks the first item in
    ''' ChkListOperacoes whose text matches it, ignoring case. For example, "venda, Troca" checks
    ''' the items "VENDA" and "troca". Parts that match no item are ignored, and items that are
    ''' already checked stay as they are.
    ''' </summary>
    Private Sub SetaItemsChkListaOperacoes(opcoesString As String)
        Dim opcoesArray As String() = opcoesString.Split(","c)
        Dim opcoesList As List(Of String) = (From s In opcoesArray Select s.Trim).ToList()
        For Each opcao In opcoesList
            For i As Integer = 0 To ChkListOperacoes.Items.Count - 1
                If String.Compare(opcao, ChkListOperacoes.Items(i).ToString(), StringComparison.OrdinalIgnoreCase) = 0 Then
                    If ChkListOperacoes.GetItemChecked(i) Then Exit For
                    ChkListOperacoes.SetItemChecked(i, True)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Edits the first selected row by setting its CodInterno to -1 before opening the dialog. The
    ''' dialog receives only the company code and the list, so that -1 is the only thing here that
    ''' marks the entry to edit. The grid is rebound from the same list afterwards.
    ''' </summary>
    Private Sub EditaItemsGrid()
        If GridCodigosTributacao.SelectedRows.Count = 0 Then
            MessageBox.Show("Nenhum item Selecionado", "Informação", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim listaCodigosTributacao = DirectCast(GridCodigosTributacao.DataSource, List(Of Models.CodigosTributacaoNFSe))
        listaCodigosTributacao(GridCodigosTributacao.SelectedRows(0).Index).CodInterno = -1
        Using FrmCodigosTributacao As New FrmCodigosTributacao(CStr(Funcoes.dadosConfigurador.CodEmpresa), listaCodigosTributacao)
            FrmCodigosTributacao.ShowDialog()
            GridCodigosTributacao.DataSource = New BindingSource
            CarregarGridCodigosTributacao(listaCodigosTributacao)
        End Using
    End Sub
    ''' <summary>
    ''' Returns a map from service code to the text "code - description", read from TipoServiços in
    ''' ascending code order. Dictionary.Add throws on a repeated key, so each code can appear only
    ''' once. For one prestadora, a single extra entry is appended whose code depends on the
    ''' company's city.
    ''' </summary>
    Private Shared Function RetornaCodItemListaServico() As Dictionary(Of String, String)
        Dim ret As New Dictionary(Of String, String)
        Using Command As New SqlClient.SqlCommand("SELECT Código, Descrição FROM TipoServiços ORDER BY Código ASC", strConn1)
            Dim dtr As SqlDataReader = Command.ExecuteReader
            If dtr.HasRows = True Then
                Do While dtr.Read = True
                    ret.Add(CStr(dtr.Item("Código")), String.Format("{0} - {1}", dtr.Item("Código"), dtr.Item("Descrição")))
                Loop
            End If
            dtr.Close()
        End Using
        If vPrestadora = Enumeradores.Prestadora.MODERNA Then
            ' Verifica se o municipio já estará utilizando o serviço novo
            If dadosEmpresa.Cidade.Equals("CAPANEMA") Then
                ret.Add("96353", "96353 - Atividades de Monitoramento de Sistemas de Segurança Eletrônico")
            Else
                ret.Add("233", "233 - Atividades de Monitoramento de Sistemas de Segurança Eletrônico")
            End If
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Rewrites the entity 221 rows in dadosentidades from the nature-of-operation list for the
    ''' current prestadora and IBGE code. This happens only after confirmation and an administrative
    ''' release. The button is disabled during the work and always re-enabled in Finally.
    ''' </summary>
    Private Sub btnSincronizaTipoIssService_Click(sender As Object, e As EventArgs) Handles btnSincronizaTipoIssService.Click
        Try
            btnSincronizaTipoIssService.Enabled = False
            btnSincronizaTipoIssService.Refresh()

            ' With these defaults, a denied release changes nothing. If the release is granted,
            ' naoPermitidoOutrosMunicipios stays True unless the checks below clear it.
            Dim naoPermitidoNfseNacional = False
            Dim naoPermitidoOutrosMunicipios = True
            Dim dict = ParametrosNFSE.RetornaNaturezaOperacao(vPrestadora, dadosEmpresa.IBGE)
            If dict.Count <> 0 Then
                Dim tituloLiberacao As String = "Realizar a sincronização das informações do campo 'Tipo ISS', do Service, com base nas informações do campo 'Natureza da Operação' do Service NFS-e."
                If MsgBox($"{tituloLiberacao}{vbNewLine}{vbNewLine}Solicitar liberação?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Confirmação") = MsgBoxResult.Yes Then
                    tituloLiberacao &= $" (Empresa: {dadosEmpresa.CodEmpresa.PadLeft(4, "0"c)}, Prestadora: {vPrestadora.ToString}, Cidade: {dadosEmpresa.Cidade}-{dadosEmpresa.UF})"
                    Using liberacao = New FrmSenhaLiberacao(Enumeradores.NivelLiberacao.Administrativo, tituloLiberacao)
                        liberacao.ShowDialog()
                        If liberacao.Liberado Then
                            Using Command As New SqlClient.SqlCommand("SELECT TOP(1) 1 FROM ParametrosNFSe WHERE Prestadora = 'PADRAO_NFSE_NACIONAL'", strConn1)
                                ' ExecuteScalar returns Nothing when no row exists, and
                                ' CBool(Nothing) is False. The flag is therefore True only when
                                ' some ParametrosNFSe row uses the national standard.
                                naoPermitidoNfseNacional = CBool(Command.ExecuteScalar())
                            End Using

                            ' The company-scoped rewrite is used when the national standard is
                            ' present or when another company is in a different município. The
                            ' global rewrite with a NULL company is used only when all companies
                            ' share this município and the national standard is absent.
                            If Not naoPermitidoNfseNacional Then
                                Using cmdOutrosMunicipios = New SqlClient.SqlCommand("SELECT TOP(1) 1 FROM Empresas WHERE Município <> @Municipio", strConn1)
                                    cmdOutrosMunicipios.Parameters.AddWithValue("@Municipio", dadosEmpresa.Cidade)
                                    naoPermitidoOutrosMunicipios = CBool(cmdOutrosMunicipios.ExecuteScalar())
                                End Using
                                'diferente de vazio significa que tem outros municipios
                                'sendo utilizada diferente de NFSe Nacional
                            End If
                            Using cmd As New SqlClient.SqlCommand()
                                cmd.Connection = strConn1
                                ' indice gives each row its own parameter names, such as
                                ' @Codigo0/@Descreve0 and @Codigo1/@Descreve1. This lets every
                                ' INSERT be sent as one batch in a single ExecuteNonQuery.
                                Dim indice As Integer = 0
                                If naoPermitidoOutrosMunicipios Then
                                    cmd.CommandText = "DELETE FROM dadosentidades WHERE CodEntidade = 221 AND Empresa = @CodEmpresa"
                                    cmd.Parameters.AddWithValue("@CodEmpresa", dadosConfigurador.CodEmpresa)
                                    cmd.ExecuteNonQuery()
                                    ' The text is cleared, but the @CodEmpresa parameter added for
                                    ' the DELETE stays on the command and is reused by every
                                    ' INSERT.
                                    cmd.CommandText = String.Empty
                                    ' This count runs after the company's own rows are deleted. It
                                    ' only finds entity 221 rows in this unit that belong to other
                                    ' companies or to no company. When such rows exist, the new
                                    ' rows also get the Unidade column.
                                    If dCount("CodInterno", "DadosEntidades", $"CodEntidade=221 And Unidade={dadosEmpresa.Unidade}") > 0 Then
                                        For Each kvp In dict
                                            cmd.CommandText &= $"INSERT INTO dadosentidades (CodEntidade, Codigo, Descreve, Unidade, Empresa) VALUES (221, @Codigo{indice}, @Descreve{indice}, @Unidade, @CodEmpresa); {vbNewLine}"
                                            cmd.Parameters.AddWithValue($"@Codigo{indice}", kvp.Key)
                                            ' Strips the "key - " prefix from the display text.
                                            ' For example, key "1" with value "1 - Tributação no
                                            ' município" is stored with the description
                                            ' "Tributação no município".
                                            cmd.Parameters.AddWithValue($"@Descreve{indice}", kvp.Value.Replace($"{kvp.Key} - ", String.Empty))
                                            indice += 1
                                        Next
                                        cmd.Parameters.AddWithValue("@Unidade", dadosEmpresa.Unidade)
                                    Else
                                        For Each kvp In dict
                                            cmd.CommandText &= $"INSERT INTO dadosentidades (CodEntidade, Codigo, Descreve, Empresa) VALUES (221, @Codigo{indice}, @Descreve{indice}, @CodEmpresa);"
                                            cmd.Parameters.AddWithValue($"@Codigo{indice}", kvp.Key)
                                            cmd.Parameters.AddWithValue($"@Descreve{indice}", kvp.Value.Replace($"{kvp.Key} - ", String.Empty))
                                            indice += 1
                                        Next
                                    End If
                                    cmd.ExecuteNonQuery()
                                Else
                                    ' In this case, the entity 221 rows of every company are
                                    ' removed. They are replaced with rows whose Empresa is NULL.
                                    cmd.CommandText = "Delete From dadosentidades where CodEntidade = 221;"
                                    cmd.ExecuteNonQuery()
                                    cmd.CommandText = String.Empty
                                    For Each kvp In dict
                                        cmd.CommandText &= $"INSERT INTO dadosentidades (codentidade, codigo, descreve, empresa) VALUES (221, @Codigo{indice}, @Descreve{indice}, NULL);"
                                        cmd.Parameters.AddWithValue($"@Codigo{indice}", kvp.Key)
                                        cmd.Parameters.AddWithValue($"@Descreve{indice}", kvp.Value.Replace($"{kvp.Key} - ", String.Empty))
                                        indice += 1
                                    Next
                                    cmd.ExecuteNonQuery()
                                End If
                                MsgBox("Sincronizado com sucesso", MsgBoxStyle.Information, "Informação")
                            End Using
                        End If
                    End Using
                End If
            Else
                MsgBox("Lista de Natureza de operações está vazia e não poderá ser sincronizada", MsgBoxStyle.Information, "Informação")
            End If
        Catch ex As Exception
            ' Any failure, including during the database steps, produces the same generic message
            ' and no exception details.
            MsgBox("Não foi possível realizar sincronização do Tipo ISS", MsgBoxStyle.Information, "Informação")
        Finally
            btnSincronizaTipoIssService.Enabled = True
            btnSincronizaTipoIssService.Refresh()
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the numeric codes 0 to 3 in the two location columns with their labels, for example
    ''' 2 becomes "2 - Município Tomador". Other values are left unchanged. If a column is missing,
    ''' ?.Index gives Nothing, so the comparison for that column is never true.
    ''' </summary>
    Private Sub gridCodigosTributacao_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles GridCodigosTributacao.CellFormatting
        If (e.RowIndex > -1 AndAlso e.ColumnIndex > -1) AndAlso (e.ColumnIndex = GridCodigosTributacao.Columns("LocalTributacaoServico")?.Index OrElse e.ColumnIndex = GridCodigosTributacao.Columns("LocalPrestacaoServico")?.Index) Then
            Select Case e.Value
                Case 0
                    e.Value = $"{0} - Não se Aplica"
                    Exit Select
                Case 1
                    e.Value = $"{1} - Município Prestador"
                    Exit Select
                Case 2
                    e.Value = $"{2} - Município Tomador"
                    Exit Select
                Case 3
                    e.Value = $"{3} - Outro Município"
                    Exit Select
            End Select
        End If
    End Sub
#End Region

#Region "-- Aba Webservice --"
    Private Sub btnAtualizarURLWebService_Click(sender As Object, e As EventArgs) Handles btnAtualizarURLWebService.Click
        ' Both text boxes take the production or homologation items of the current prefeitura,
        ' depending on chkProducao.
        txtUrlWebService.Text = If(chkProducao.Checked, Prefeituras.RetonaItemPrefeitura(Util.Enumeradores.ItemPrefeitura.WebServiceProducao), Prefeituras.RetonaItemPrefeitura(Util.Enumeradores.ItemPrefeitura.WebServiceHomologacao))
        txtUrlAutenticidade.Text = If(chkProducao.Checked, Prefeituras.RetonaItemPrefeitura(Util.Enumeradores.ItemPrefeitura.UrlAutenticidadeProducao), Prefeituras.RetonaItemPrefeitura(Util.Enumeradores.ItemPrefeitura.UrlAutenticidadeHomologacao))
    End Sub
#End Region


#Region "Aba Relatório"

    ''' <summary>
    ''' Stores the chosen report type in dadosConfigurador before refreshing the buttons, because
    ''' ManipulaBotoesRelatorio reads the type from there. A Nothing selection is ignored.
    ''' </summary>
    Private Sub CbxModeloRelatorio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbxModeloRelatorio.SelectedIndexChanged
        If CbxModeloRelatorio.SelectedValue IsNot Nothing Then
            dadosConfigurador.ModeloRelatorio = DirectCast(CbxModeloRelatorio.SelectedValue, Enumeradores.TipoRelatorio)
            ManipulaBotoesRelatorio()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the stored report of the current type for the company after confirmation. The
    ''' buttons are refreshed only when the deletion reports success.
    ''' </summary>
    Private Sub btnExcluirRelatorioDevExpress_Click(sender As Object, e As EventArgs) Handles btnExcluirRelatorioDevExpress.Click
        If MsgBox($"Deseja realizar a exclusão do relatório de {dadosConfigurador.ModeloRelatorio}?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Atenção") = MsgBoxResult.Yes Then
            If Funcoes.ExcluirRelatorioDevExpress(dadosConfigurador.ModeloRelatorio, dadosConfigurador.CodEmpresa) Then
                MsgBox($"O Relatório de {dadosConfigurador.ModeloRelatorio} foi excluído com sucesso.", MsgBoxStyle.Information, "Atenção")
                ManipulaBotoesRelatorio()
            Else
                MsgBox($"Não foi possível realizar a exclusão do relatório de {dadosConfigurador.ModeloRelatorio}.", MsgBoxStyle.Information, "Atenção")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the stored report object for the current type. The delete, edit, view and export
    ''' buttons are enabled only when that object is not Nothing. Layout checking is allowed only
    ''' for the service invoice report. For any other type, relatorioConfigurado stays Nothing, so
    ''' those four buttons are disabled and btnVerificaLayout keeps its state.
    ''' </summary>
    Private Sub ManipulaBotoesRelatorio()
        Dim relatorioConfigurado As Object = Nothing
        Select Case dadosConfigurador.ModeloRelatorio
            Case Enumeradores.TipoRelatorio.NotaFiscalServico
                relatorioConfigurado = dadosConfigurador.RelatorioDevExpressArray
                btnVerificaLayout.Enabled = True
            Case Enumeradores.TipoRelatorio.GestaoRisco
                relatorioConfigurado = dadosConfigurador.RelatorioGestaoRisco
                btnVerificaLayout.Enabled = False
            Case Enumeradores.TipoRelatorio.CriticaOS
                relatorioConfigurado = dadosConfigurador.RelatorioCriticaOS
                btnVerificaLayout.Enabled = False
        End Select

        btnExcluirRelatorioDevExpress.Enabled = (Not relatorioConfigurado Is Nothing)
        btnEditarLayoutDevExpress.Enabled = (Not relatorioConfigurado Is Nothing)
        btnVisualizarLayoutDevExpress.Enabled = (Not relatorioConfigurado Is Nothing)
        btnExportarLayoutDevExpress.Enabled = (Not relatorioConfigurado Is Nothing)
    End Sub

    ''' <summary>
    ''' Refreshes the buttons every time the tab is entered, so they match the current report type.
    ''' </summary>
    Private Sub tabRelatorioNfse_Enter(sender As Object, e As EventArgs) Handles tabRelatorioNfse.Enter
        ManipulaBotoesRelatorio()
    End Sub

#End Region

#Region "Botões"


#Region "Aba Geral - Prestadora NFSE"
    ''' <summary>
    ''' Fills the edit dialog with the selected service code and with its description, looked up by
    ''' putting that code unquoted into the filter. After the dialog closes, the combo box is
    ''' reloaded so that edits or deletions show up.
    ''' </summary>
    Private Sub BtnEditarCodServico_Click(sender As Object, e As EventArgs) Handles BtnEditarCodServico.Click
        Using CadastroCodServico = New FrmCadastroCodServico
            CadastroCodServico.MtxtCodigo.Text = CStr(cbxCodItemListaServico.SelectedValue)
            CadastroCodServico.TxtDescricao.Text = CStr(Funcoes.pesquisa("Descrição", "TipoServiços", String.Format("Código = {0}", cbxCodItemListaServico.SelectedValue)))
            CadastroCodServico.BtnGravar.Enabled = True
            CadastroCodServico.BtnEliminar.Enabled = True
            CadastroCodServico.ShowDialog()
            CarregarComboBoxPorPRESTADORA(cbxCodItemListaServico)
        End Using
    End Sub

    ''' <summary>
    ''' Opens an empty registration dialog and then reloads the combo box, so a newly saved code can
    ''' be selected.
    ''' </summary>
    Private Sub BtnCadastroCodServico_Click(sender As Object, e As EventArgs) Handles BtnCadastroCodServico.Click
        Using CadastroCodServico = New FrmCadastroCodServico
            CadastroCodServico.ShowDialog()
            CarregarComboBoxPorPRESTADORA(cbxCodItemListaServico)
        End Using
    End Sub
#End Region

#Region "Botões Olho Mágico"
    ''' <summary>
    ''' Toggles masking of the password box linked to the clicked button. The user button controls
    ''' txtSenha, and any other button controls txtSenhaProxy. CChar(String.Empty) yields Chr(0),
    ''' which removes the mask. Image 1 is shown while the text is visible and image 0 while it is
    ''' masked.
    ''' </summary>
    Private Sub ExibirOcultarSenha(ByVal botaoOlhoMagico As Button)
        Dim senha As TextBox = txtSenhaProxy
        If botaoOlhoMagico Is BtnOlhoMagicoUsuario Then
            senha = txtSenha
        End If
        If senha.PasswordChar = "*" Then
            botaoOlhoMagico.Image = ImgsOlhoMagico.Images(1)
            senha.PasswordChar = CChar(String.Empty)
        Else
            botaoOlhoMagico.Image = ImgsOlhoMagico.Images(0)
            senha.PasswordChar = "*"c
        End If
    End Sub
    Private Sub BotaoOlhoMagico_Click(sender As Object, e As EventArgs) Handles BtnOlhoMagicoUsuario.Click, BtnOlhoMagicoProxy.Click
        ' One handler serves both eye buttons, and the sender decides which text box is toggled.
        ExibirOcultarSenha(DirectCast(sender, Button))
    End Sub
#End Region

#Region "Logo Danfe"

    ''' <summary>
    ''' Loads an image into the logo box using the box's current width and height. Errors are shown
    ''' to the user instead of being raised.
    ''' </summary>
    Private Sub BtnAdicionarLogoDanfe_Click(sender As Object, e As EventArgs) Handles BtnAdicionarLogoDanfe.Click
        Try
            AdicionarImagemPictureBox(PictureBoxLogoDanfe, PictureBoxLogoDanfe.Width, PictureBoxLogoDanfe.Height, True)
        Catch exeption As Exception
            MsgBox(Funcoes.GetExceptionInfo(exeption, "AdicionarLogoDanfe"), MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the logo image, and any exception is shown with its details.
    ''' </summary>
    Private Sub BtnLimparLogoDanfe_Click(sender As Object, e As EventArgs) Handles BtnLimparLogoDanfe.Click
        Try
            LimparImagem(PictureBoxLogoDanfe)
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "LimparLogo"), MsgBoxStyle.Critical, "Erro")
        End Try
    End Sub
#End Region

#End Region

End Class
End Namespace
