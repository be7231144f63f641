' Substitutes an already issued NFS-e with a new RPS for the provider held in vPrestadora, driven
' from the main form. SubstituirNfse reads the original RPS, NFS-e number, IBGE code and
' verification code for the selected row's planilha, asks for confirmation and loads the
' substitute note. It then runs three parallel Select Case blocks over the provider: the first
' generates the XML file, the second transmits it and the third turns the reply into a DataTable
' for the grid. Between generation and transmission the XML is optionally signed and saved either
' over the generated file or into the substitution folder. The method depends on form-level state
' such as strConn1, vCODEMPRESA, vSERIE and the PATH_ folders, and on a SQL transaction shared
' through Funcoes. That transaction is finalized when generation or transmission fails or an
' exception is caught, and it is confirmed only after a successful transmission.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.ModelWs.BuscarProvedorResponse
Imports ServiceNFSe.ModelWs.ServicoListarNFSeEnvio
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Assinatura

Namespace Forms
Partial Public Class FrmPrincipal

#Region "Substituir NFSe"

    ''' <summary>
    ''' Returns True only when the whole chain completes: lookup, generation, transmission, response
    ''' processing and reloading the list. Every early exit returns False. The method works on the
    ''' selected row of listaDados, so the list must already be populated by a search.
    ''' </summary>
    Private Function SubstituirNfse() As Boolean
        ' Logs the current method's name through gravarLogErrosProcessos before doing anything
        ' else, passing an empty first argument.
        Util.Funcoes.gravarLogErrosProcessos("", System.Reflection.MethodBase.GetCurrentMethod().Name)

        Dim arquivoGerado As String = String.Empty
        Dim arquivo As String = String.Empty
        ' arquivoNoFTP receives the final, possibly signed, XML and is the path every transmitter
        ' reads. arquivoNaPasta is where most response processors look, and it uses the same file
        ' name.
        Dim arquivoNoFTP As String
        Dim arquivoNaPasta As String
        ' Holds the XML text after the optional signing step. It is parsed back into xmldoc before
        ' saving, so the signed text is what gets written.
        Dim xmlAssinado As String = String.Empty
        Dim xmldoc As New XmlDocument
        ' Index of the selected row, captured after processing so the same position can be
        ' reselected once the list is reloaded. It stays 0 if nothing is selected by then.
        Dim x As Integer = 0
        Dim listaNotas As List(Of Models.NotaDados) = Nothing
        ' Remains Nothing unless VerificarCertificado is called. That happens for the national
        ' standard or when vUsaCertificado is set; in every other case the transmitters and
        ' ConsultarLoteRps receive Nothing.
        Dim certificado As X509Certificates.X509Certificate2 = Nothing
        ' Passed empty to listarNotas and not read again in this method.
        Dim codigosTributacao As New List(Of Models.CodigosTributacaoNFSe)

        ' Clears the previous reply from the grid and locks the generate and search buttons so the
        ' operation cannot be started twice while it runs.
        gridResposta.DataSource = Nothing

        btnGerarLote.Enabled = False
        btnPesquisar.Enabled = False

        txtValidacao.SendToBack()

        ' Refresh repaints the form at once. All the work below runs on the UI thread, so without
        ' these calls the form would keep showing its old state until the method ended.
        Me.Refresh()

        If listaDados.SelectedItems.Count = 0 Then
            MsgBox("Selecione um item na lista!", MsgBoxStyle.Critical, "Informação")
            btnGerarLote.Enabled = True
            btnPesquisar.Enabled = True
            Return False
        End If

        Try
            ' Filled from the lookup below. Each of these stays an empty string when no original
            ' row matches.
            Dim notaOriginal As String = String.Empty
            Dim nfseOriginal As String = String.Empty
            Dim codigoVerificacao As String = String.Empty
            Dim codigoIbge As String = String.Empty

            ' Column positions are fixed: SubItems(2) holds the substitute RPS number and
            ' SubItems(10) the planilha used to find the original. Reordering the ListView's
            ' columns would make both reads pick up wrong values. Only the first selected row is
            ' used, even when several are selected.
            Dim notaSubstituta = listaDados.SelectedItems(0).SubItems(2).Text
            Dim planilhaNotaSubstituta = listaDados.SelectedItems(0).SubItems(10).Text


            ' Finds the original note, the sale invoice with status 'C' in the same planilha and
            ' company. It is joined to its RPS record on company, RPS number and series to obtain
            ' the issued NFS-e number, the IBGE code of the place of service and the verification
            ' code.
            Using cmdPar As New SqlClient.SqlCommand
                cmdPar.CommandText = "SELECT nfs.Empresa, 
                                                       nfs.Planílha, 
                                                       nfs.NúmeroNota, 
                                                       nfs.Série, 
                                                       r.CodEmpresa, 
                                                       r.NumeroRps, 
                                                       r.SerieRps, 
                                                       r.NumeroNfse, 
                                                       r.IbgeLocalPrestacao,
                                                       r.CodigoVerificacao
                                                FROM NotasFiscaisSaída nfs INNER JOIN 
                                                     RPS r ON r.CodEmpresa = nfs.Empresa
                                                          AND r.NumeroRps = nfs.NúmeroNota
                                                          AND r.SerieRps = nfs.Série
                                                WHERE nfs.Status = 'C' 
                                                  AND nfs.Planílha = @planilha
                                                  AND nfs.Empresa = @empresa"
                ' Both values are sent as parameters, so the planilha text is never concatenated
                ' into the SQL. AddWithValue infers each parameter type from the value passed.
                cmdPar.Parameters.AddWithValue("@planilha", planilhaNotaSubstituta)
                cmdPar.Parameters.AddWithValue("@empresa", vCODEMPRESA)
                ' Uses the shared connection strConn1 as it is. ExecuteReader requires that
                ' connection to be open already.
                cmdPar.Connection = strConn1
                Dim dataReader As SqlClient.SqlDataReader = Nothing

                Try
                    dataReader = cmdPar.ExecuteReader()
                    ' Only the first matching row is read. With no match, all four strings stay
                    ' empty, the confirmation shows empty quotes and the empty values are passed
                    ' on to the generators.
                    If dataReader.HasRows Then
                        dataReader.Read()
                        notaOriginal = dataReader.Item("NúmeroNota").ToString
                        nfseOriginal = dataReader.Item("NumeroNfse").ToString
                        codigoIbge = dataReader.Item("IbgeLocalPrestacao").ToString
                        codigoVerificacao = dataReader.Item("CodigoVerificacao").ToString
                    End If
                Finally
                    ' Closing the reader in Finally releases the shared connection even if reading
                    ' a column throws. A SqlConnection accepts only one open reader at a time
                    ' unless multiple active result sets are enabled.
                    If dataReader IsNot Nothing Then dataReader.Close()
                End Try
            End Using

            ' Val turns the substitute number into a number, dropping leading zeros: a SubItems(2)
            ' text of "000045" is shown, and passed to most generators, as 45. Answering No goes
            ' straight to the final Else, which returns False.
            If MsgBox("Confirma a substituição do RPS '" & notaOriginal & "' (NFS-e " & nfseOriginal & ") pelo RPS '" & Val(notaSubstituta) & "' ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirmação") = MsgBoxResult.Yes Then

                lbMensagem.Text = "Aguarde, substituindo NFS-e..."
                lbMensagem.ForeColor = Drawing.Color.Red
                Me.Refresh()

                'Selecionar os dados
                listaNotas = Models.NotaDados.listarNotas(vCODEMPRESA, txtSerie.Text, Val(notaSubstituta), Val(notaSubstituta), codigosTributacao, "", False, True, False, False)

                ' An empty list means the substitute RPS was not found, and the process stops
                ' before any XML is generated.
                If listaNotas.Count = 0 Then
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Drawing.Color.Red
                    btnGerarLote.Enabled = True
                    btnGerarLote.Focus()
                    Me.Refresh()
                    Return False
                End If

                Dim cancelamento As String = String.Empty

                ' Providers in this list must have a cancellation reason code entered before
                ' generation. Providers outside the list, GISSONLINE among them, skip the dialog
                ' and get an empty cancelamento wherever their generator takes one.
                Select Case vPrestadora
                    Case Enumeradores.Prestadora.SUPERNOVA,
                         Enumeradores.Prestadora.WEBISS_WS,
                         Enumeradores.Prestadora.DIGIFRED,
                         Enumeradores.Prestadora.SIGCORP_ABRASF,
                         Enumeradores.Prestadora.ETHERIUMTECH,
                         Enumeradores.Prestadora.TIPLAN,
                         Enumeradores.Prestadora.TECNOS,
                         Enumeradores.Prestadora.PRONIM_WS,
                         Enumeradores.Prestadora.ISSNET,
                         Enumeradores.Prestadora.LIBRE,
                         Enumeradores.Prestadora.ERECEITA,
                         Enumeradores.Prestadora.FINTEL,
                         Enumeradores.Prestadora.DSF_ABRASF,
                         Enumeradores.Prestadora.COPLAN_V203,
                         Enumeradores.Prestadora.ELOTECH_WS,
                         Enumeradores.Prestadora.RIO_BRANCO,
                         Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL,
                         Enumeradores.Prestadora.UDIGITAL,
                         Enumeradores.Prestadora.SIL_TECNOLOGIA_V204

                        ' The dialog is modal, so codigoDescreveCancelamento is read only after
                        ' the user closes it.
                        Using frm As New FrmMotivoCancela
                            frm.ShowDialog()

                            ' A blank or whitespace-only code cancels the whole substitution and
                            ' clears the selection. A code that is entered is trimmed before use.
                            If Not String.IsNullOrWhiteSpace(frm.codigoDescreveCancelamento) Then
                                cancelamento = frm.codigoDescreveCancelamento.Trim
                            Else
                                listaDados.SelectedItems.Clear()

                                lbMensagem.Text = "Processo Cancelado!"
                                lbMensagem.ForeColor = Drawing.Color.Red
                                Me.Cursor = Cursors.Default
                                MsgBox("Código do cancelamento não informado!", MsgBoxStyle.Critical, "Informação")
                                Me.Refresh()
                                Return False
                            End If
                        End Using
                End Select

                ' Each generator builds the substitution XML for its provider and returns the path
                ' of the file it wrote. The arguments differ by provider: some take the substitute
                ' number through Val and others the raw text, and Goiania receives only the note
                ' list. A provider with no case here leaves arquivoGerado empty.
                Select Case vPrestadora
                    Case Enumeradores.Prestadora.SYSTEM : arquivoGerado = Integracoes.SystemWs.SubstituirNfse(listaNotas, notaOriginal, nfseOriginal, Val(notaSubstituta))
                    Case Enumeradores.Prestadora.GINFES : arquivoGerado = Integracoes.Ginfes.GerarXml(listaNotas, notaOriginal, Val(notaSubstituta))
                    Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS : arquivoGerado = Integracoes.SaoJoseDosPinhais.GerarXml(listaNotas, notaOriginal, Val(notaSubstituta))
                    Case Enumeradores.Prestadora.ABACO : arquivoGerado = Integracoes.Abaco.GerarXml(listaNotas, notaOriginal, Val(notaSubstituta))
                    Case Enumeradores.Prestadora.WEBISS_WS : arquivoGerado = Integracoes.WebIssWs.SubstituirNfse202(listaNotas, notaOriginal, nfseOriginal, Val(notaSubstituta), cancelamento)
                    Case Enumeradores.Prestadora.GOIANIA : arquivoGerado = Integracoes.Goiania.GerarXml(listaNotas)
                    Case Enumeradores.Prestadora.SUPERNOVA : arquivoGerado = Integracoes.Supernova.SubstituirNfse(listaNotas, notaOriginal, nfseOriginal, Val(notaSubstituta), cancelamento, codigoIbge)
                    Case Enumeradores.Prestadora.TECNOS : arquivoGerado = Integracoes.Tecnos.SubstituirNfse(listaNotas, notaOriginal, nfseOriginal, notaSubstituta, cancelamento)
                    ' Digifred and SigCorpAbrasf build from listaNotas(0) only. The list is known
                    ' to be non-empty here because of the Count check above.
                    Case Enumeradores.Prestadora.DIGIFRED : arquivoGerado = Integracoes.Digifred.SubstituirNfse(listaNotas(0), notaOriginal, notaSubstituta, nfseOriginal, cancelamento)
                    Case Enumeradores.Prestadora.SIGCORP_ABRASF : arquivoGerado = Integracoes.SigCorpAbrasf.SubstituirNfse(listaNotas(0), notaOriginal, notaSubstituta, nfseOriginal, cancelamento)
                    Case Enumeradores.Prestadora.ETHERIUMTECH : arquivoGerado = Integracoes.Etheriumtech.SubstituirNfse(listaNotas, nfseOriginal, cancelamento, notaOriginal, notaSubstituta, vSERIE, vCODEMPRESA)
                    Case Enumeradores.Prestadora.TIPLAN : arquivoGerado = Integracoes.Tiplan.SubstituirNfse(listaNotas, notaOriginal, nfseOriginal, Val(notaSubstituta), cancelamento, codigoIbge)
                    Case Enumeradores.Prestadora.ISSINTEL_WS : arquivoGerado = Integracoes.IssIntelWs.GerarXml(listaNotas, notaOriginal, Val(notaSubstituta))
                    Case Enumeradores.Prestadora.TINUS : arquivoGerado = Integracoes.Tinus.GerarXml(listaNotas, False, notaOriginal, Val(notaSubstituta))
                    Case Enumeradores.Prestadora.PRONIM_WS : arquivoGerado = Integracoes.PronimWs.SubstituirNFSe(nfseOriginal, listaNotas, cancelamento, codigoIbge)
                    Case Enumeradores.Prestadora.ISSNET : arquivoGerado = Integracoes.IssNet.SubstituirNFSe(nfseOriginal, listaNotas, cancelamento, codigoIbge)
                    Case Enumeradores.Prestadora.LIBRE : arquivoGerado = Integracoes.Libre.SubstituirNFSe(nfseOriginal, listaNotas, cancelamento, codigoIbge)
                    Case Enumeradores.Prestadora.ERECEITA : arquivoGerado = Integracoes.EReceita.SubstituirNFSe(listaNotas, vCODEMPRESA, vSERIE, nfseOriginal, notaSubstituta, cancelamento)
                    Case Enumeradores.Prestadora.DSF_ABRASF : arquivoGerado = Integracoes.DsfAbrasf.SubstituirNfse(listaNotas, nfseOriginal, cancelamento, notaOriginal, notaSubstituta, vSERIE, vCODEMPRESA)
                    Case Enumeradores.Prestadora.COPLAN_V203 : arquivoGerado = Integracoes.CoplanV203.SubstituirNfse(listaNotas, nfseOriginal, cancelamento, notaOriginal, notaSubstituta, vSERIE, vCODEMPRESA)
                    Case Enumeradores.Prestadora.DB_SELLER : arquivoGerado = Integracoes.DbSeller.GerarXml(listaNotas, notaOriginal, notaSubstituta)
                    Case Enumeradores.Prestadora.FINTEL : arquivoGerado = Integracoes.Fintel.SubstituirNfse(listaNotas, nfseOriginal, cancelamento, notaOriginal, notaSubstituta, vSERIE, vCODEMPRESA)
                    Case Enumeradores.Prestadora.ELOTECH_WS : arquivoGerado = Integracoes.ElotechWs.SubstituirNfse(listaNotas, notaOriginal, nfseOriginal, Val(notaSubstituta), cancelamento)
                    Case Enumeradores.Prestadora.RIO_BRANCO : arquivoGerado = Integracoes.RioBranco.SubstituirNfse(listaNotas, notaOriginal, nfseOriginal, Val(notaSubstituta), cancelamento)
                    ' The national generator can query the city's convention with the certificate, so it
                    ' is checked here, before the XML is generated; the others receive no certificate.
                    Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL : If VerificarCertificado(certificado, btnGerarLote) Then arquivoGerado = Integracoes.PadraoNFSeNacional.GerarXml(listaNotas, certificado, chkInformarAliquotaISS.Checked, False, notaOriginal, Val(notaSubstituta), codigoVerificacao, cancelamento)
                    Case Enumeradores.Prestadora.UDIGITAL : arquivoGerado = Integracoes.Udigital.SubstituirNfse(listaNotas, nfseOriginal, cancelamento, notaOriginal, notaSubstituta, vSERIE, vCODEMPRESA)
                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204 : arquivoGerado = Integracoes.SilTecnologiaV204.SubstituirNfse(listaNotas, nfseOriginal, cancelamento, notaOriginal, notaSubstituta, vSERIE, vCODEMPRESA)
                    Case Enumeradores.Prestadora.GISSONLINE : arquivoGerado = Integracoes.GissOnline.SubstituirNfse(listaNotas, nfseOriginal, cancelamento, notaOriginal, notaSubstituta, vSERIE, vCODEMPRESA)
                End Select

                ' File.Exists is False both for an empty path and for a generator that wrote no
                ' file. Either case finalizes the shared SQL transaction and runs the search again
                ' to refresh the list.
                If Not IO.File.Exists(arquivoGerado) Then
                    Funcoes.finalizarSqlTransaction()
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Drawing.Color.Red
                    listaDados.SelectedItems.Clear()
                    Me.Refresh()
                    btnGerarLote.Enabled = True
                    btnPesquisar.PerformClick()
                    btnPesquisar.Focus()
                    Return False
                End If

                ' Only the file name is kept; it is combined below with the substitution folder
                ' and the response folder.
                arquivo = IO.Path.GetFileName(arquivoGerado)
                arquivoNoFTP = ""
                arquivoNaPasta = ""


                'VERIFICAR SE NESTE PROVEDOR É OBRIGATÓRIO USAR CERTIFICADO DIGITAL
                If vUsaCertificado Then

                    ' For the national standard the certificate may already have been checked
                    ' before generation, so with vUsaCertificado set it is checked again here.
                    If Not VerificarCertificado(certificado, btnGerarLote) Then
                        Return False
                    End If

                    xmldoc.Load(arquivoGerado)
                    ' The loaded XML passes through RemoverAssinaturas and then Assinar with the
                    ' provider and the "SubstituirNfse" operation name. The returned text is what
                    ' gets saved and transmitted.
                    xmlAssinado = Assinatura.Assinar(RemoverAssinaturas(xmldoc.OuterXml), certificado, vPrestadora, "SubstituirNfse", 0)
                Else
                    ' Without a certificate the generated XML is sent unsigned, only round-tripped
                    ' through Load and OuterXml.
                    xmldoc.Load(arquivoGerado)
                    xmlAssinado = xmldoc.OuterXml
                End If

                'SE O MUNICÍPIO USAR BUCKET: MANDAR O CAMINHO DO ARQUIVO GERADO
                'SE O MUNICÍPIO AINDA NÃO FAZ USO DO PROJETO: MANDAR O CAMINHO NO FTP (PATH_Substituicao) + ARQUIVO 
                arquivoNoFTP = If(MunicipiosAjustadosBucket(), arquivoGerado, PATH_Substituicao & arquivo)
                ' When MunicipiosAjustadosBucket is true, arquivoNoFTP equals arquivoGerado, so
                ' the save below overwrites the generated file with the signed text. Otherwise a
                ' generated "sub45.xml" is written to PATH_Substituicao & "sub45.xml". The
                ' response path uses the same file name under PATH_Respostas.
                arquivoNaPasta = PATH_Respostas & arquivo

                ' Parses the signed text back into xmldoc so the save writes the signed version
                ' rather than the file loaded above.
                xmldoc.LoadXml(xmlAssinado)

                'SALVA O XML ENVIADO
                Try
                    ' Writes UTF-8 without a byte order mark and overwrites any existing file. The
                    ' exception is rethrown to the outer handler, which finalizes the transaction
                    ' and shows the error.
                    Using writer As System.IO.TextWriter = New System.IO.StreamWriter(arquivoNoFTP, False, New Text.UTF8Encoding(False))
                        xmldoc.Save(writer)
                    End Using
                Catch
                    Throw
                End Try
                ' Hides the validation text box and sends it behind the other controls now that
                ' the XML has been written.
                txtValidacao.Refresh()
                txtValidacao.Visible = False
                txtValidacao.SendToBack()

                ' True only when the provider's transmitter returns True. Both failure handling
                ' and the commit of the shared transaction depend on it.
                Dim lote As Boolean = False

                'TRANSMITIR XML
                Select Case vPrestadora

                    ' Every transmitter reads the XML from arquivoNoFTP and receives the
                    ' certificate, or Nothing when none was verified. The same 28 providers appear
                    ' in the generation, transmission and response blocks, so adding a provider
                    ' means adding a case to all three. Libre, Supernova, Tecnos and Tinus get an
                    ' extra True flag, and DsfAbrasf is called through TransmitirServico.
                    Case Enumeradores.Prestadora.SYSTEM : lote = Integracoes.SystemWs.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.ISSNET : lote = Integracoes.IssNet.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.LIBRE : lote = Integracoes.Libre.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado, True)
                    Case Enumeradores.Prestadora.GINFES : lote = Integracoes.Ginfes.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS : lote = Integracoes.SaoJoseDosPinhais.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.ABACO : lote = Integracoes.Abaco.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.WEBISS_WS : lote = Integracoes.WebIssWs.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.GOIANIA : lote = Integracoes.Goiania.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.SUPERNOVA : lote = Integracoes.Supernova.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado, True)
                    Case Enumeradores.Prestadora.TECNOS : lote = Integracoes.Tecnos.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado, True)
                    Case Enumeradores.Prestadora.DIGIFRED : lote = Integracoes.Digifred.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.SIGCORP_ABRASF : lote = Integracoes.SigCorpAbrasf.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.ETHERIUMTECH : lote = Integracoes.Etheriumtech.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.TIPLAN : lote = Integracoes.Tiplan.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.ISSINTEL_WS : lote = Integracoes.IssIntelWs.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.TINUS : lote = Integracoes.Tinus.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado, True)
                    Case Enumeradores.Prestadora.PRONIM_WS : lote = Integracoes.PronimWs.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.ERECEITA : lote = Integracoes.EReceita.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.DSF_ABRASF : lote = Integracoes.DsfAbrasf.TransmitirServico(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.COPLAN_V203 : lote = Integracoes.CoplanV203.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.DB_SELLER : lote = Integracoes.DbSeller.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.FINTEL : lote = Integracoes.Fintel.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.ELOTECH_WS : lote = Integracoes.ElotechWs.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.RIO_BRANCO : lote = Integracoes.RioBranco.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL : lote = Integracoes.PadraoNFSeNacional.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado, "")
                    Case Enumeradores.Prestadora.UDIGITAL : lote = Integracoes.Udigital.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204 : lote = Integracoes.SilTecnologiaV204.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)
                    Case Enumeradores.Prestadora.GISSONLINE : lote = Integracoes.GissOnline.TransmitirServicos(Enumeradores.Servicos.SubstituirNfse, arquivoNoFTP, certificado)

                End Select

                ' A failed transmission finalizes the shared SQL transaction and stops before any
                ' reply is read.
                If Not lote Then
                    Funcoes.finalizarSqlTransaction()

                    lbMensagem.Text = "Não foi possível transmitir o lote. Processo Cancelado!"
                    lbMensagem.ForeColor = Drawing.Color.Red
                    Me.Refresh()
                    Return False
                End If

                ' Reached only after the transmitter returned True, so the shared SQL transaction
                ' is confirmed only for a transmitted substitution.
                Funcoes.confirmarSqlTransaction()


                lbMensagem.Text = "Lote Enviado! Aguarde, processando resposta da prefeitura..."
                lbMensagem.ForeColor = Drawing.Color.Red
                Me.Refresh()

                ' Blocks the UI thread for one second before the reply is read.
                Threading.Thread.Sleep(1000)

                'CAPTURAR RESPOSTAS
                Dim gridRespostasSubstituir As New DataTable

                ' Turns the provider's reply into a DataTable for the grid. Most processors read
                ' arquivoNaPasta, while GINFES and GISSONLINE read Funcoes.PATHTEMP_Resposta
                ' instead. The identifiers passed vary: some providers get the substitute number,
                ' others the original RPS and NFS-e numbers, and ERECEITA gets the lot number in
                ' Funcoes.vNUMEROLOTE.
                Select Case vPrestadora
                    Case Enumeradores.Prestadora.SYSTEM : gridRespostasSubstituir = Integracoes.SystemWs.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaSubstituta, Funcoes.vSERIE, "")
                    Case Enumeradores.Prestadora.ISSNET : gridRespostasSubstituir = Integracoes.IssNet.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaSubstituta, nfseOriginal)
                    Case Enumeradores.Prestadora.LIBRE : gridRespostasSubstituir = Integracoes.Libre.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaSubstituta, Funcoes.vSERIE, "")
                    Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS : gridRespostasSubstituir = Integracoes.SaoJoseDosPinhais.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta)
                    Case Enumeradores.Prestadora.ABACO : gridRespostasSubstituir = Integracoes.Abaco.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", "", "")
                    Case Enumeradores.Prestadora.WEBISS_WS : gridRespostasSubstituir = Integracoes.WebIssWs.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", notaSubstituta, notaOriginal)
                    Case Enumeradores.Prestadora.GOIANIA : gridRespostasSubstituir = Integracoes.Goiania.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", notaSubstituta, notaOriginal, "")
                    Case Enumeradores.Prestadora.SUPERNOVA : gridRespostasSubstituir = Integracoes.Supernova.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", notaSubstituta, notaOriginal)
                    Case Enumeradores.Prestadora.TECNOS : gridRespostasSubstituir = Integracoes.Tecnos.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", "", "")
                    Case Enumeradores.Prestadora.DIGIFRED : gridRespostasSubstituir = Integracoes.Digifred.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaSubstituta, Funcoes.vSERIE, "")
                    Case Enumeradores.Prestadora.SIGCORP_ABRASF : gridRespostasSubstituir = Integracoes.SigCorpAbrasf.ProcessarResposta(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaSubstituta, Funcoes.vSERIE, "")
                    Case Enumeradores.Prestadora.ETHERIUMTECH : gridRespostasSubstituir = Integracoes.Etheriumtech.ProcessarResposta(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaSubstituta, Funcoes.vSERIE, "")
                    Case Enumeradores.Prestadora.TIPLAN : gridRespostasSubstituir = Integracoes.Tiplan.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", notaSubstituta, notaOriginal)
                    Case Enumeradores.Prestadora.ISSINTEL_WS : gridRespostasSubstituir = Integracoes.IssIntelWs.ProcessarResposta(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", "", "")
                    Case Enumeradores.Prestadora.TINUS : gridRespostasSubstituir = Integracoes.Tinus.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", "", "")
                    Case Enumeradores.Prestadora.PRONIM_WS : gridRespostasSubstituir = Integracoes.PronimWs.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", "", "")
                    Case Enumeradores.Prestadora.ERECEITA : gridRespostasSubstituir = Integracoes.EReceita.ProcessarResposta(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, Funcoes.vNUMEROLOTE, notaOriginal, nfseOriginal)
                    Case Enumeradores.Prestadora.GINFES : gridRespostasSubstituir = Integracoes.Ginfes.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, Funcoes.PATHTEMP_Resposta, "", "", notaSubstituta, notaOriginal)
                    Case Enumeradores.Prestadora.DSF_ABRASF : gridRespostasSubstituir = Integracoes.DsfAbrasf.ProcessarResposta(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaOriginal, Funcoes.vSERIE, nfseOriginal)
                    Case Enumeradores.Prestadora.COPLAN_V203 : gridRespostasSubstituir = Integracoes.CoplanV203.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaOriginal, Funcoes.vSERIE, nfseOriginal)
                    Case Enumeradores.Prestadora.DB_SELLER : gridRespostasSubstituir = Integracoes.DbSeller.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, Funcoes.vSERIE, notaOriginal, nfseOriginal)
                    Case Enumeradores.Prestadora.FINTEL : gridRespostasSubstituir = Integracoes.Fintel.ProcessarResposta(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaSubstituta, Funcoes.vSERIE, "")
                    Case Enumeradores.Prestadora.ELOTECH_WS : gridRespostasSubstituir = Integracoes.ElotechWs.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, "", notaSubstituta, notaOriginal)
                    Case Enumeradores.Prestadora.RIO_BRANCO : gridRespostasSubstituir = Integracoes.RioBranco.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaOriginal, Funcoes.vSERIE, nfseOriginal)
                    Case Enumeradores.Prestadora.UDIGITAL : gridRespostasSubstituir = Integracoes.Udigital.ProcessarResposta(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaSubstituta, Funcoes.vSERIE, "")
                    Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204 : gridRespostasSubstituir = Integracoes.SilTecnologiaV204.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, arquivoNaPasta, notaOriginal, Funcoes.vSERIE, nfseOriginal)
                    Case Enumeradores.Prestadora.GISSONLINE : gridRespostasSubstituir = Integracoes.GissOnline.ProcessarRespostas(Enumeradores.Servicos.SubstituirNfse, Funcoes.PATHTEMP_Resposta, notaOriginal, Funcoes.vSERIE, nfseOriginal, "")
                    ' The national standard's reply is processed with the GerarNfse service value
                    ' rather than SubstituirNfse, reading only arquivoNaPasta.
                    Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL : gridRespostasSubstituir = Integracoes.PadraoNFSeNacional.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, arquivoNaPasta)

                End Select

                ' Binds through the table's DefaultView, which replaces the Nothing assigned to
                ' the grid at the start.
                gridResposta.DataSource = gridRespostasSubstituir.DefaultView

                Me.Refresh()

                ' Only Tecnos gets an immediate lot query, and only when a protocol is held in
                ' Funcoes.vPROTOCOLO. Because the check uses an array, more providers can be added
                ' to it. The query runs after a two-second wait, using the protocol, the lot
                ' number and the first loaded note's RPS number.
                If Not String.IsNullOrWhiteSpace(Funcoes.vPROTOCOLO) AndAlso {Enumeradores.Prestadora.TECNOS}.Contains(Funcoes.vPrestadora) Then

                    lbMensagem.Text = "Aguarde, consultando o lote " + Funcoes.vNUMEROLOTE + "..."
                    lbMensagem.ForeColor = Drawing.Color.Red

                    Me.Refresh()

                    Threading.Thread.Sleep(2000)

                    ConsultarLoteRps(Funcoes.vPROTOCOLO, vNUMEROLOTE, certificado, listaNotas(0).NumeroRps)

                End If


                lbMensagem.Text = "Processo Concluído!"
                lbMensagem.ForeColor = System.Drawing.Color.Blue

                Me.Refresh()

                ' The selected position is read before CarregarConsultas is given listaDados, so
                ' that row can be reselected by position afterwards.
                If listaDados.SelectedItems.Count > 0 Then
                    x = listaDados.SelectedItems(0).Index
                End If

                ' Reloads the list in the filter mode the user chose: by date range, or by the RPS
                ' range in txtNotaInicial and txtNotaFinal. When neither option is checked, the
                ' list is not reloaded. The result is stored in Funcoes.vRESULTADO.
                If rdbPorData.Checked Then
                    Funcoes.vRESULTADO = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text, txtSerie.Text, DataInicialDateTimePicker.Value, DataFinalDateTimePicker.Value, "", "", False, False)
                Else
                    If rdbPorLoteRPS.Checked Then
                        Funcoes.vRESULTADO = CarregarConsultas(vCODEMPRESA, listaDados, cbxServicos.Text, txtSerie.Text, "", "", txtNotaInicial.Text, txtNotaFinal.Text, False, False)
                    End If
                End If

                ' Reselection is by position, not by content. An index beyond the reloaded list
                ' throws; the exception is swallowed and the method still returns True.
                Try
                    listaDados.Focus()
                    listaDados.Items(x).Selected = True
                    listaDados.Items(x).EnsureVisible()
                Catch ex As Exception

                End Try

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any exception from the lookup, generation, signing, saving, transmission or response
            ' processing ends here. The shared SQL transaction is finalized, the details from
            ' GetExceptionInfo are shown, and the method returns False.
            finalizarSqlTransaction()
            MsgBox(Funcoes.GetExceptionInfo(ex, "SubstituirNfse"), MsgBoxStyle.Critical, "Erro")
            lbMensagem.Text = "Processo Cancelado!"
            lbMensagem.ForeColor = Drawing.Color.Red
            Me.Refresh()
            Return False
        End Try
    End Function


#End Region

End Class
End Namespace
