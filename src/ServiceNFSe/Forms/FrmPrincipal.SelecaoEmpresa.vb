' Drives the main form's company selection and per-provider setup, plus deleting an RPS batch and
' the cancel button. Picking a company in cbxEmpresas loads its data and configuration, runs the
' license and certificate checks, and fills shared form state such as vPrestadora, vSERIE and
' vMAXQtdRPSLote. It then calls PrepararFormularioPorPrestadora, which shows or hides controls
' depending on whether the provider emits from a database-built batch or from a TXT file.
' deletarLoteRPS logs a batch, removes it inside a transaction, and may record a release entry
' afterwards.
Imports System.Data.SqlClient
Imports System.Drawing
Imports ServiceNFSe.Enumeradores
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Integracoes.PadraoNFSeNacional
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Puts the form back to a neutral state, then turns on the controls that fit the current
    ''' vPrestadora. The first branch covers providers whose batches are built from the database and
    ''' sent to a web service. The second covers providers fed by a TXT file. A provider listed in
    ''' both is handled by the first branch only.
    ''' </summary>
    Private Sub PrepararFormularioPorPrestadora()
        ' Resets the caption first because the branches below may change it for some providers.
        btnGerarLote.Text = "Gerar Lote"

        ' Hides the file-import group and clears the chosen file so nothing from the previously
        ' selected company carries over.
        gbxImportarArquivo.Enabled = False
        gbxImportarArquivo.Visible = False
        gbxImportarArquivo.SendToBack()

        txtArquivo.Text = ""

        Refresh()

        'Emissão através de lote por importação (consulta no banco e gera o XML)
        If (vPrestadora = Prestadora.ABACO OrElse
               vPrestadora = Prestadora.ABASE OrElse
               vPrestadora = Prestadora.BETHA OrElse
               vPrestadora = Prestadora.DSF OrElse
               vPrestadora = Prestadora.DSF_NEW OrElse
               vPrestadora = Prestadora.ELOTECH OrElse
               vPrestadora = Prestadora.EQUIPLANO OrElse
               vPrestadora = Prestadora.ELOTECH_WS OrElse
               vPrestadora = Prestadora.RIO_BRANCO OrElse
               vPrestadora = Prestadora.FISSLEX OrElse
               vPrestadora = Prestadora.GINFES OrElse
               vPrestadora = Prestadora.SAO_JOSE_DOS_PINHAIS OrElse
               vPrestadora = Prestadora.GIAP OrElse
               vPrestadora = Prestadora.GNOTA OrElse
               vPrestadora = Prestadora.ISSNET OrElse
               vPrestadora = Prestadora.ISSONLINE OrElse
               vPrestadora = Prestadora.ISSWEB_WS OrElse
               vPrestadora = Prestadora.CURITIBA OrElse
               vPrestadora = Prestadora.GOIANIA OrElse
               vPrestadora = Prestadora.LONDRINA OrElse
               vPrestadora = Prestadora.MEMORY OrElse
               vPrestadora = Prestadora.SIGCORP OrElse
               vPrestadora = Prestadora.PRONIM_WS OrElse
               vPrestadora = Prestadora.RESENDE OrElse
               vPrestadora = Prestadora.THEMA OrElse
               vPrestadora = Prestadora.PORTAL_FACIL OrElse
               vPrestadora = Prestadora.RIO_DE_JANEIRO OrElse
               vPrestadora = Prestadora.VITORIA_WS OrElse
               vPrestadora = Prestadora.SATURNO OrElse
               vPrestadora = Prestadora.SIAPPA OrElse
               vPrestadora = Prestadora.PUBLICA OrElse
               vPrestadora = Prestadora.SALVADOR OrElse
               vPrestadora = Prestadora.WEBISS_WS OrElse
               vPrestadora = Prestadora.DB_SELLER OrElse
               vPrestadora = Prestadora.NEA OrElse
               vPrestadora = Prestadora.PORTO_ALEGRE OrElse
               vPrestadora = Prestadora.SEMUT_WS) Then

            ' Web-service providers get the transmit and cancel buttons and the web-service
            ' response group.
            btnTransmitir.Visible = True
            btnCancelarNF.Visible = True
            grpRespostaWebService.Enabled = True

            listaDados.Visible = True
            listaDados.Enabled = True
            listaDados.BringToFront()

            If vPrestadora = Prestadora.GOIANIA Then
                btnGerarLote.Text = "Gerar RPS"
            End If

            Refresh()
            'Emissão através de lote por importação (consulta no banco e gera o XML)

            'Emissão através de arquivo TXT
        ElseIf (vPrestadora = Prestadora.DEMMS OrElse
               vPrestadora = Prestadora.DEISS OrElse
               vPrestadora = Prestadora.ISSWEB OrElse
               vPrestadora = Prestadora.ISSINTEL OrElse
               vPrestadora = Prestadora.ISSINTEL_XML OrElse
               vPrestadora = Prestadora.GISS OrElse
               vPrestadora = Prestadora.NFSE_NACIONAL OrElse
               vPrestadora = Prestadora.DMSE OrElse
               vPrestadora = Prestadora.PRONIM OrElse
               vPrestadora = Prestadora.GOIANIA OrElse ' Pois este layout pode processar arquivos txt
               vPrestadora = Prestadora.LINHARES OrElse
               vPrestadora = Prestadora.OSASCO OrElse
               vPrestadora = Prestadora.SAO_PAULO_SP OrElse
               vPrestadora = Prestadora.SIAT OrElse
               vPrestadora = Prestadora.SEMUT OrElse
               vPrestadora = Prestadora.SIGISS OrElse
               vPrestadora = Prestadora.ISS OrElse
               vPrestadora = Prestadora.WEBISS OrElse
               vPrestadora = Prestadora.ALEGRETE OrElse
               vPrestadora = Prestadora.VVISS_WS OrElse
               vPrestadora = Prestadora.RLZ OrElse
               vPrestadora = Prestadora.ERECHIM OrElse
               vPrestadora = Prestadora.TRIBUTUS) Then

            ' File-based providers can type a series, and the transmit and cancel buttons are
            ' hidden.
            txtSerie.Enabled = True

            btnTransmitir.Visible = False
            btnCancelarNF.Visible = False
            grpRespostaWebService.Enabled = False

            listaDados.Visible = True
            listaDados.Enabled = True
            listaDados.BringToFront()

            If vPrestadora = Prestadora.ATENDE_NET OrElse
                vPrestadora = Prestadora.IPM Then
                btnGerarLote.Text = "Gerar RPS"
            End If

            Refresh()
            'Emissão através de arquivo TXT
        End If

        ' Runs for every provider, including one in neither list, which only gets the reset above
        ' and this combo.
        cbxServicos.Enabled = True

    End Sub

    ''' <summary>
    ''' Shows which certificate label applies to the configured certificate. The expiry date is read
    ''' from the Base64 certificate and its password.
    ''' </summary>
    Public Sub ValidadeCertificado()
        ' With no certificate configured, all four labels are hidden, so nothing about validity is
        ' shown.
        If String.IsNullOrWhiteSpace(dadosConfigurador.CertificadoBase64) Then
            LblCertificadoValido.Visible = False
            LblCertificadoVencido.Visible = False
            LblCertificadoProximoVencimento.Visible = False
            LblDataVencimento.Visible = False
        Else
            Dim vDataValidadeCertificado As DateTime = Certificados.RetornaDataValidadeCertificado(dadosConfigurador.CertificadoBase64, dadosConfigurador.SenhaCertificado)

            If vDataValidadeCertificado >= Now Then
                ' DateDiff from the expiry date to now is negative while the certificate is still
                ' valid. For example, an expiry 10 days ahead gives -10, which is >= -30, so the
                ' "near expiry" label shows. An expiry 45 days ahead gives -45, so the "valid"
                ' label shows.
                If CShort(DateDiff(DateInterval.Day, vDataValidadeCertificado, Now)) >= -30 Then
                    LblDataVencimento.Visible = True
                    LblCertificadoValido.Visible = False
                    LblCertificadoVencido.Visible = False
                    LblCertificadoProximoVencimento.Visible = True
                    LblDataVencimento.Text = String.Format("Data Vencimento: {0}", vDataValidadeCertificado)
                Else
                    LblDataVencimento.Visible = True
                    LblCertificadoValido.Visible = True
                    LblCertificadoVencido.Visible = False
                    LblCertificadoProximoVencimento.Visible = False
                    LblDataVencimento.Text = String.Format("Data Vencimento: {0}", vDataValidadeCertificado)
                End If
            Else
                ' An expiry date already in the past shows the expired label along with the date.
                LblDataVencimento.Visible = True
                LblCertificadoVencido.Visible = True
                LblCertificadoValido.Visible = False
                LblCertificadoProximoVencimento.Visible = False
                LblDataVencimento.Text = String.Format("Data Vencimento: {0}", vDataValidadeCertificado)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every company change. It reloads all company-dependent state, and any exception
    ''' clears the form through ResetarFormulario.
    ''' </summary>
    Private Sub cbxEmpresas_SelectedValueChanged(sender As Object, e As EventArgs) Handles cbxEmpresas.SelectedValueChanged
        Try
            ' The company code is the first four characters of the combo text, so "0012 - ..."
            ' gives 12. Text that isn't numeric throws and ends up in the Catch.
            vCODEMPRESA = CInt(Mid(cbxEmpresas.Text, 1, 4))

            vPrestadora = RetornarPrestadora(vCODEMPRESA)

            dadosEmpresa = Empresa.ListarDadosEmpresa(vCODEMPRESA)
            dadosConfigurador = ConfiguracaoEmpresa.ListarDadosConfiguracao(vCODEMPRESA)

            If VerificaPaths(dadosEmpresa) Then
                ' A company without a municipal registration can't be used, so the form is reset
                ' and the steps below are skipped.
                If String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                    MsgBox("Não foi encontrada a inscrição municipal da empresa, favor configurar através do cadastro de empresas do Service.", vbInformation, "Atenção")
                    ResetarFormulario()
                    Exit Sub
                End If
                ' If the license check fails, the application shuts down. FinalizarSistema is set
                ' before the form closes.
                If Not VerificarChaveLiberacao(vCODEMPRESA) Then
                    MDIPrincipal.FinalizarSistema = True

                    Me.Close()
                    Application.Exit()

                    Exit Sub
                End If
                ValidadeCertificado()

                ' Action buttons and the previous response grid are cleared, so the new company
                ' starts from a fresh search.
                gbxUltimoLoteImportado.Visible = False
                gbxUltimoLoteImportado.Enabled = False
                btnPesquisar.Enabled = False
                btnGerarLote.Enabled = False
                btnTransmitir.Enabled = False
                btnCancelarNF.Enabled = False

                gridResposta.DataSource = Nothing
                BtnAbrirDiretorioXML.Enabled = True

                Refresh()

                lbPrestadoraAmbiente.Text = String.Format("{0} | Unidade {1} | CNPJ {2} | IM {3} | {4}-{5}", vPrestadora, dadosEmpresa.Unidade, dadosEmpresa.CNPJ, dadosEmpresa.IM, dadosEmpresa.Cidade, dadosEmpresa.Estado.ToUpper)

                ' The header text is blue for production and red for any other environment.
                If dadosConfigurador.AmbienteProducao Then
                    lbPrestadoraAmbiente.ForeColor = Color.Blue
                Else
                    lbPrestadoraAmbiente.ForeColor = Color.Red
                End If

                Refresh()

                ' The series comes from DadosEntidades (CodEntidade 15) for this company. If
                ' nothing is found, or only blanks, the configured SerieRps is used.
                vSERIE = NZ(pesquisa("Codigo", "DadosEntidades", "CodEntidade=15 AND Descreve= " & vCODEMPRESA), String.Empty).ToString.Trim.ToUpper
                If String.IsNullOrWhiteSpace(vSERIE) Then vSERIE = dadosConfigurador.SerieRps

                ' Falls back to 50 RPS per batch when ParametrosNFSe has no value for the company.
                vMAXQtdRPSLote = NZ(pesquisa("MaxQtdRPSLote", "ParametrosNFSe", "CodEmpresa = " & vCODEMPRESA), "50")

                ' Loads the services combo before PrepararFormularioPorPrestadora enables it.
                CarregarComboBox(cbxServicos)

                vUsaCertificado = dadosConfigurador.UsaCertificado
                vAssinarXmlConsulta = dadosConfigurador.AssinarXmlConsulta
                vAssinarXmlCancelamento = dadosConfigurador.AssinarXmlCancelamento

                PrepararFormularioPorPrestadora()

                ' For the national standard, the MEI-lookup flag is cleared on each company
                ' change.
                If Prestadora.PADRAO_NFSE_NACIONAL = vPrestadora Then
                    _utilizouConsultaMei = False
                End If

                gbxGerarLote.Enabled = True
                Refresh()
            End If

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, System.Reflection.MethodBase.GetCurrentMethod.Name), vbInformation, "Atenção")
            ResetarFormulario()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Deletes an RPS batch after confirmation and an optional release password. The log entry is
    ''' written before the delete. The RPS rows and the batch row are removed in one transaction,
    ''' and for some statuses a release record is written afterwards.
    ''' </summary>
    Public Sub deletarLoteRPS(numeroRPS As Integer, numeroLote As Integer, codEnvioLoteRps As Integer, Optional statusLote As String = "", Optional protocolo As String = "")
        gravarLogErrosProcessos(String.Empty, Reflection.MethodBase.GetCurrentMethod.Name)

        Try
            ' Reads the first and last RPS numbers of the batch for the log and the release
            ' message. If the batch has no RPS rows, dr(0) throws and the Catch handles it.
            Dim dr = retornarResultadoSELECT(String.Format("SELECT MIN(NumeroRPS) AS RPSInicial, 
                                                                                     MAX(NumeroRPS) AS RPSFinal,
                                                                                     SerieRPS 
                                                                              FROM RPS 
                                                                              WHERE CodEnvioLoteRps = {0}
                                                                              GROUP BY NumeroLote, SerieRPS ", codEnvioLoteRps))

            Dim RPSInicial As String = dr(0).Item("RPSInicial").ToString()
            Dim RPSFinal As String = dr(0).Item("RPSFinal").ToString()

            ' DefaultButton2 makes "No" the default answer, because the delete can't be undone.
            If MsgBox(String.Format("Confirma exclusão do Lote: {0} ?{1}Esta operação não poderá ser desfeita!", numeroLote, vbNewLine), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Confirmação") = MsgBoxResult.Yes Then
                ' When the configuration requires it, a finance-level password form must approve
                ' the delete. Closing it without approval leaves everything untouched.
                If dadosConfigurador.SolicitarLiberacaoExclusaoLoteNaoProcessado Then
                    Dim vAviso As String = $"O usuário '{vNOMEUsuario}' através da empresa '{vCODEMPRESA.ToString.PadLeft(4, "0"c)}' está solicitando liberação para deletar o lote '{numeroLote}' que está com status '{statusLote}'{If(Not String.IsNullOrWhiteSpace(protocolo), $" e possui o seguinte protocolo '{protocolo}'", String.Empty)}."
                    Using frmSenhaLiberacao As New FrmSenhaLiberacao(NivelLiberacao.Financeiro, vAviso)
                        frmSenhaLiberacao.ShowDialog()

                        If Not frmSenhaLiberacao.Liberado Then Exit Sub
                    End Using
                End If
                Dim regLog As New LogRPS(vCODEMPRESA,
                                         numeroRPS,
                                         numeroRPS,
                                         numeroLote,
                                         codEnvioLoteRps,
                                         "Excluir Lote",
                                         vNOMEUsuario,
                                         Now())
                regLog.GravaLog(CInt(RPSInicial), CInt(RPSFinal))

                Using comm As New SqlCommand
                    ' The deletes run on the second connection inside a ReadUncommitted
                    ' transaction, which confirmarSqlTransaction commits.
                    BancoDeDados.NovaConexao(BancoDeDados.DadosConfigIni.ObtemConexaoBancoMySettings, 2)
                    vTRANSACAO = strConn2.BeginTransaction(IsolationLevel.ReadUncommitted)
                    ' One batch runs both DELETEs with a single parameter. The RPS rows go first,
                    ' then the EnviosLoteRPS header.
                    comm.CommandText = "DELETE FROM RPS WHERE CodEnvioLoteRps=@CodEnvioLoteRps " &
                                       "DELETE FROM EnviosLoteRPS WHERE CodEnvioLoteRps=@CodEnvioLoteRps"
                    comm.Connection = strConn2
                    comm.Transaction = vTRANSACAO
                    comm.Parameters.AddWithValue("@CodEnvioLoteRps", codEnvioLoteRps)

                    comm.ExecuteNonQuery()

                    ' For TECNOS, the batch numbering is rolled back only if the configuration
                    ' allows it and the status doesn't show an issued NFS-e or a successful
                    ' process. The status check ignores case because of ToUpper. The rollback runs
                    ' before the commit.
                    If vPrestadora = Prestadora.TECNOS AndAlso
                       dadosConfigurador.VoltarNumeracaoLoteNaExclusao AndAlso
                       Not statusLote.ToUpper.Contains("NFS-E GERADA") AndAlso
                       Not statusLote.ToUpper.Contains("PROCESSADO COM SUCESSO") Then

                        Funcoes.VoltarNumeracaoUltimoLoteRPS(vCODEMPRESA, numeroLote, statusLote)
                    End If

                    confirmarSqlTransaction()
                End Using

                ' Only a status equal to "NaoProcessado", in any case, writes a release record.
                ' This runs on the first connection, outside the committed transaction. For
                ' example, batch 7 with RPS 100 to 105 gives the message "Exclusao do lote: 7 -
                ' RPS: 100_105 para reenvio."
                If statusLote.Equals("NaoProcessado", StringComparison.InvariantCultureIgnoreCase) Then
                    Using cmd As New SqlCommand
                        cmd.CommandText = "INSERT INTO Liberações (Usuário, Data, Mensagem, Nível, Ok, LiberadoPor, Unidade)" &
                                          "VALUES (@Usuario, @Data, @Mensagem, @Nivel, @Ok, @LiberadoPor, @Unidade)"
                        cmd.Connection = strConn1
                        cmd.Parameters.AddWithValue("@Usuario", vNOMEUsuario)
                        cmd.Parameters.AddWithValue("@Data", Now())
                        cmd.Parameters.AddWithValue("@Mensagem", $"Exclusao do lote: {numeroLote.ToString} - RPS: {RPSInicial}_{RPSFinal} para reenvio.")
                        cmd.Parameters.AddWithValue("@Nivel", 1)
                        cmd.Parameters.AddWithValue("@Ok", True)
                        cmd.Parameters.AddWithValue("@LiberadoPor", vNOMEUsuario)
                        cmd.Parameters.AddWithValue("@Unidade", dadosEmpresa.Unidade)

                        cmd.ExecuteNonQuery()
                    End Using
                End If

                ' Removes the first selected row of listaDados, so a row must still be selected
                ' when this runs.
                listaDados.SelectedItems(0).Remove()
                btnGerarLote.Enabled = False
            End If

        Catch ex As Exception
            ' Any failure, including the rollback path, hands the transaction begun above to
            ' finalizarSqlTransaction before the error is shown.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, System.Reflection.MethodBase.GetCurrentMethod.Name), vbCritical, "Erro")
        End Try
    End Sub

    ''' <summary>
    ''' Cancels through CancelarNFSe. The button is only visible for the web-service providers set
    ''' up in PrepararFormularioPorPrestadora.
    ''' </summary>
    Private Sub btnCancelarNF_Click(sender As Object, e As EventArgs) Handles btnCancelarNF.Click
        CancelarNFSe()
    End Sub

End Class
End Namespace
