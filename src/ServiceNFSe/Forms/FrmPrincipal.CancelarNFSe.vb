Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Data.OleDb
Imports System.ServiceModel
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.Common
Imports System.Xml.Serialization
Imports System.Math
Imports ServiceNFSe.Util.Funcoes
Imports ServiceNFSe.ValidarCertificadoA1.ValidarCertificadoA1
Imports ServiceNFSe.ServiceNFeConsultaProtocolo_homologacao
Imports Microsoft.CSharp
Imports ServiceNFSe.ServiceConsultaDistribuicao_homologacao
Imports ServiceNFSe.FuncoesXml
Imports ServiceNFSe.ConsultasUf
Imports ServiceNFSe.Forms
Imports System.IO.Path

Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPrinting.Drawing
Imports DevExpress.XtraBars
Imports System.Reflection

Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports
Imports DevExpress.Export
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Parameters
Imports System.Web.Hosting

Imports ServiceNFSe.Models
Imports System.Net.Http
Imports ServiceNFSe.WSGinfes
Imports ServiceNFSe.Integracoes

Namespace Forms
Partial Class FrmPrincipal
    Inherits System.Windows.Forms.Form

#Region " Métodos "

    ''' <summary>
    ''' Cancels the NFS-e selected in listaDados through the city provider held in vPrestadora. Each
    ''' provider group follows the same steps: read the note fields from the selected row, ask for a
    ''' reason where the group needs one, and let the integration write the request XML and return
    ''' its path. The request is then optionally signed, saved and transmitted, and the parsed
    ''' response is shown in gridResposta. Everything runs synchronously on the UI thread, and the
    ''' Refresh calls repaint the status label between the blocking steps.
    ''' </summary>
    Private Sub CancelarNFSe()

        ' The second argument is this method's own name, "CancelarNFSe", read by reflection, so
        ' renaming the method changes what is passed. The first argument is empty.
        gravarLogErrosProcessos("", MethodBase.GetCurrentMethod.Name)

        ' caminho is the request file that is saved and transmitted. caminhoResposta is the file
        ' most response processors read. Each branch sets both only after its request has been
        ' generated.
        Dim caminho, caminhoResposta As String
        caminho = String.Empty
        caminhoResposta = String.Empty

        ' Every response processor receives vSerieNfse and VMES. The branches fill them from
        ' columns 1 and 2: most go through Val and Trim, and the cancellation-code branch keeps
        ' the raw cell text.
        Dim vSerieNfse, VMES As String
        vSerieNfse = String.Empty
        VMES = String.Empty

        ' Str receives the path of the request an integration generates, xmlSubstituta the text
        ' returned by RemoverAssinaturas, and StrCanc the final text that is saved. Starting them
        ' empty matters: a branch that skips building the request leaves Str empty, and
        ' File.Exists on an empty path is False, which ends the run as cancelled.
        Dim Str, nomeArquivoCanc, StrCanc, vNumeroNF, vNumeroNFSeCanc, vServicoCanc, vMotivoCancelamentoNfse, xmlSubstituta, serieNota, descricaoDoMotivoCancelamento As String
        nomeArquivoCanc = String.Empty
        Str = String.Empty
        vNumeroNF = String.Empty
        vNumeroNFSeCanc = String.Empty
        vServicoCanc = String.Empty
        xmlSubstituta = String.Empty
        StrCanc = String.Empty
        vMotivoCancelamentoNfse = String.Empty
        serieNota = String.Empty
        descricaoDoMotivoCancelamento = String.Empty

        ' Starts as an empty table, so a response Select with no matching Case leaves a table with
        ' no rows rather than Nothing.
        Dim vTabelaRetorno As New DataTable
        Dim xmlCanc As XmlDocument = Nothing
        ' Starts as Nothing. In this method only the SAO_PAULO_WS case assigns it. Everywhere else
        ' it is passed on as is to VerificarCertificado, the signing calls and the transmitters.
        Dim certificado As X509Certificate2 = Nothing

        ' Stays empty. It is only handed to NotaDados.listarNotas in the ATENDE_NET and IPM cases.
        Dim codigosTributacao As New List(Of CodigosTributacaoNFSe)

        ' The previous answer is cleared before any check, so an aborted run never shows the grid
        ' of an earlier one.
        gridResposta.DataSource = Nothing
        ' Sends the validation box behind the other controls before the repaint, so the cleared
        ' answer area shows while the checks and dialogs run.
        txtValidacao.SendToBack()
        Me.Refresh()

        ' Both conditions must hold: the configuration must ask for the check, and the label must
        ' already mark the current company's certificate as expired. Opening the company list
        ' points the user to choosing another company.
        If dadosConfigurador.ValidaCertificadoVencido And LblCertificadoVencido.Visible Then
            MsgBox("Certificado Digital Está Vencido!", vbCritical, "Informação")
            cbxEmpresas.Focus()
            cbxEmpresas.DroppedDown = True
            btnTransmitir.Enabled = True
            btnPesquisar.Enabled = True
            Exit Sub
        End If

        ' Every branch reads SelectedItems(0), so at least one row must be selected. With several
        ' rows selected, only the first is cancelled.
        If listaDados.SelectedItems.Count = 0 Then
            ' Only the message text needs resetting here. The cursor and btnCancelarNF have not
            ' been changed yet at this point.
            MsgBox("Selecione a NFS-e na lista!", vbCritical, "Informação")
            lbMensagem.Text = ""
            Exit Sub
        End If

        ' Every Exit Sub from here on still passes through the Finally block at the end, which
        ' restores the cursor, clears the selection and re-enables btnCancelarNF. The two early
        ' exits above this Try do not reach it. That is why the expired-certificate path turns its
        ' buttons back on itself.
        Try
            ' Val keeps only the leading numeric part of the cell text. So "000123" is shown as
            ' 123, "12A" as 12, and a blank cell as 0.
            If MsgBox("Confirma cancelamento da Nfs-e N°:  " & " " + Val(listaDados.SelectedItems(0).SubItems(7).Text).ToString + " ?", vbQuestion + vbYesNo, "Confirmação") = vbYes Then

                ' Reached only when the user answers Yes. Answering No skips every branch and goes
                ' straight to Finally, which still clears the row selection, so the user must pick
                ' the note again to retry.
                Me.Cursor = Cursors.WaitCursor
                ' The button stays disabled for the whole run. Each branch, and in any case the
                ' Finally block, turns it back on.
                btnCancelarNF.Enabled = False
                ' Clears the message left by a previous run. The Refresh shows the wait cursor and
                ' the disabled button before the first blocking step.
                lbMensagem.Text = ""
                Me.Refresh()

                ' The order of the ElseIf tests decides the branch for any provider named in more
                ' than one condition. PRONIM_WS takes the branch below this one when
                ' UtilizaLayoutV2Superior is False and the cancellation-code branch otherwise.
                ' SIMPLISS takes the reason branch when UtilizaLayoutV203 is True and the
                ' cancellation-code branch otherwise. A provider that matches no condition runs
                ' nothing, and only Finally executes.
                If vPrestadora = Enumeradores.Prestadora.EL_ISSONLINE Then

                    ' Column layout used throughout this method: 1 feeds vSerieNfse, 2 VMES, 5
                    ' vNUMEROLOTE, 7 vNumeroNF, 8 the date, 9 the provider CNPJ. These indexes
                    ' must stay in line with how listaDados is filled. In this group the number
                    ' and series go through Val, while month and lot keep their trimmed text.
                    vNumeroNF = Val(listaDados.SelectedItems(0).SubItems(7).Text).ToString
                    vSerieNfse = Val(listaDados.SelectedItems(0).SubItems(1).Text).ToString
                    VMES = listaDados.SelectedItems(0).SubItems(2).Text.Trim
                    ' vNUMEROLOTE is not declared in this method, so the lot written here outlives
                    ' the call. Each branch writes it again from column 5.
                    vNUMEROLOTE = listaDados.SelectedItems(0).SubItems(5).Text.Trim

                    ' The message is painted first because the integration call below blocks the
                    ' UI thread until it returns.
                    lbMensagem.Text = "Aguarde, CANCELANDO Nfs-e..."
                    lbMensagem.ForeColor = Color.Red
                    btnCancelarNF.Enabled = False
                    Me.Refresh()

                    ' The request file name pads the number to ten digits and adds the company
                    ' code, plus "_H" outside production. Number 123 for company 5 in homologation
                    ' gives "CancelarNfse_NFSe_0000000123_E5_H.xml".
                    nomeArquivoCanc = "CancelarNfse_NFSe_" & vNumeroNF.PadLeft(10, "0"c) & "_E" & vCODEMPRESA.ToString + If(dadosConfigurador.AmbienteProducao = False, "_H", "") + ".xml"

                    ' Both paths use the same file name, so a request and its response pair up by
                    ' name across the two folders. Only caminho is handed to the integration
                    ' below.
                    caminho = PATH_Cancelamentos & nomeArquivoCanc
                    caminhoResposta = PATH_Respostas & nomeArquivoCanc

                    ' EL_ISSONLINE builds, sends and parses in a single call that returns the
                    ' response table. Both Nothing and an empty table are treated as failure. This
                    ' branch asks for no reason and does no signing.
                    vTabelaRetorno = Integracoes.ElIssOnline.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, Nothing, vNumeroNF)

                    ' Nothing is tested before Rows is touched. Reading Rows.Count on Nothing
                    ' would throw and reach the outer Catch with a generic error instead of this
                    ' message.
                    If vTabelaRetorno Is Nothing Then

                        ' The number in the message is the Val-normalised one, e.g. "123" for a
                        ' cell holding "000123".
                        lbMensagem.Text = "PROBLEMAS AO CANCELAR A NOTA (" & vNumeroNF & ")"
                        lbMensagem.ForeColor = Color.Red
                        Me.Refresh()
                        btnCancelarNF.Enabled = True
                        btnCancelarNF.Focus()

                    Else

                        ' Any table with at least one row counts as the answer and is bound to the
                        ' grid as it is. Its content is not inspected before the success message.
                        If vTabelaRetorno.Rows.Count > 0 Then
                            gridResposta.DataSource = vTabelaRetorno.DefaultView
                            Me.Refresh()

                            lbMensagem.Text = "Processo Concluído!"
                            lbMensagem.ForeColor = Color.Red
                            Me.Refresh()
                        Else

                            ' An empty table gets the same message as Nothing. The grid stays as
                            ' cleared at the start of the run.
                            lbMensagem.Text = "PROBLEMAS AO CANCELAR A NOTA (" & vNumeroNF & ")"
                            lbMensagem.ForeColor = Color.Red
                            Me.Refresh()
                            btnCancelarNF.Enabled = True
                            btnCancelarNF.Focus()

                        End If

                    End If

                ElseIf vPrestadora = Enumeradores.Prestadora.GINFES OrElse vPrestadora = Enumeradores.Prestadora.ISSONLINE OrElse
                    (vPrestadora = Enumeradores.Prestadora.PRONIM_WS AndAlso Integracoes.PronimWs.UtilizaLayoutV2Superior = False) OrElse vPrestadora = Enumeradores.Prestadora.RESENDE OrElse vPrestadora = Enumeradores.Prestadora.RIO_DE_JANEIRO OrElse
                    vPrestadora = Enumeradores.Prestadora.SAO_PAULO_WS OrElse vPrestadora = Enumeradores.Prestadora.THEMA OrElse vPrestadora = Enumeradores.Prestadora.EISSNFE OrElse
                    vPrestadora = Enumeradores.Prestadora.D2TI OrElse vPrestadora = Enumeradores.Prestadora.MEMORY Then

                    ' This group needs no cancellation reason; the request is built from the note
                    ' data alone.
                    vNumeroNF = Val(listaDados.SelectedItems(0).SubItems(7).Text).ToString
                    ' The number, series, month and lot are read exactly as in the EL_ISSONLINE
                    ' branch, so a row yields the same values whichever of the two branches
                    ' handles it.
                    vSerieNfse = Val(listaDados.SelectedItems(0).SubItems(1).Text).ToString
                    VMES = listaDados.SelectedItems(0).SubItems(2).Text.Trim
                    vNUMEROLOTE = listaDados.SelectedItems(0).SubItems(5).Text.Trim
                    Dim cnpjPrestadora = listaDados.SelectedItems(0).SubItems(9).Text
                    ' The text of column 8 is converted to Date implicitly. A blank or unparsable
                    ' cell raises InvalidCastException before any request is built, and the outer
                    ' Catch reports it.
                    Dim dataEmissao As Date = listaDados.SelectedItems(0).SubItems(8).Text

                    ' Painted before the integration writes the request file, since that call also
                    ' blocks the UI thread.
                    lbMensagem.Text = "Aguarde, CANCELANDO Nfs-e..."
                    lbMensagem.ForeColor = Color.Red
                    btnCancelarNF.Enabled = False
                    Me.Refresh()

                    ' Each Case only builds the request XML on disk and returns its path in Str;
                    ' nothing is sent yet. The transmit Select further down needs a Case for every
                    ' provider this branch admits. Without one, retorno stays False and the run
                    ' ends with the failure message.
                    Select Case vPrestadora
                        Case Enumeradores.Prestadora.GINFES
                            Str = Integracoes.Ginfes.CancelarNfse(vNumeroNF, vCODEMPRESA)
                        Case Enumeradores.Prestadora.ISSONLINE
                            ' ISSONLINE identifies the note by the lot from column 5 and the
                            ' Val-normalised series from column 1, not by vNumeroNF.
                            Str = Integracoes.IssOnline.CancelarNfse(vCODEMPRESA, vNUMEROLOTE, vSerieNfse)
                        Case Enumeradores.Prestadora.PRONIM_WS
                            ' The empty third argument is the position where the cancellation-code
                            ' branch passes the chosen code for PRONIM_WS on the newer layout.
                            ' This layout sends none.
                            Str = Integracoes.PronimWs.CancelarNfse(vNumeroNF, vCODEMPRESA, "")
                        Case Enumeradores.Prestadora.RESENDE
                            Str = Integracoes.Resende.CancelarNfse(vNumeroNF, vCODEMPRESA)
                        Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                            Str = Integracoes.RioDeJaneiro.CancelarNfse(vNumeroNF, vCODEMPRESA)
                        Case Enumeradores.Prestadora.SAO_PAULO_WS
                            ' Only SAO_PAULO_WS loads the certificate before building the request,
                            ' because PedidoCancelamentoNfse takes it as an argument. For the
                            ' other providers of this group, certificado is still Nothing at this
                            ' point.
                            certificado = Util.Certificados.RetornarCertificado
                            Str = Integracoes.SaoPauloWs.PedidoCancelamentoNfse(vNumeroNF, certificado)
                        Case Enumeradores.Prestadora.THEMA
                            Str = Integracoes.Thema.CancelarNfse(vNumeroNF, vCODEMPRESA)
                        Case Enumeradores.Prestadora.EISSNFE
                            Str = Integracoes.EIssNfe.CancelarNfse(vCODEMPRESA, vNumeroNF)
                        Case Enumeradores.Prestadora.D2TI
                            ' D2TI is the only provider in this branch that uses the date parsed
                            ' from column 8. It also takes the text of column 10.
                            Str = Integracoes.D2ti.CancelarNfse(vCODEMPRESA, vNumeroNF, listaDados.SelectedItems(0).SubItems(10).Text, dataEmissao)
                        Case Enumeradores.Prestadora.MEMORY
                            Str = Integracoes.Memory.CancelarNfse(vCODEMPRESA, vNumeroNF)
                        Case Enumeradores.Prestadora.BAUHAUS
                            Str = Integracoes.Bauhaus.CancelarSubstituirNfse(vNumeroNF, descricaoDoMotivoCancelamento, vServicoCanc, vNumeroNFSeCanc)
                        Case Enumeradores.Prestadora.SIG_ISS_WEB_WS
                            Str = Integracoes.SigIssWebWs.CancelarNfse(vNumeroNF, "NFE", descricaoDoMotivoCancelamento)
                        Case Enumeradores.Prestadora.CENTI
                            Str = Integracoes.Centi.CancelarNfse(vNumeroNF, descricaoDoMotivoCancelamento, "", "", "")
                    End Select

                    ' When MunicipiosAjustadosBucket() is True, the request is saved back over the
                    ' generated file itself. Otherwise a file with the same name is written under
                    ' PATH_Cancelamentos. The response path always reuses that file name under
                    ' PATH_Respostas, so a request "X.xml" pairs with PATH_Respostas & "X.xml".
                    caminho = If(MunicipiosAjustadosBucket(), Str, PATH_Cancelamentos & Path.GetFileName(Str))

                    caminhoResposta = PATH_Respostas & Path.GetFileName(Str)

                    ' File.Exists returns False for an empty or Nothing path. An integration that
                    ' returns no path, or a path it never wrote, therefore ends the cancellation
                    ' here as "Processo Cancelado!" without contacting the city web service.
                    If Not File.Exists(Str) Then
                        ' Clearing the selection here and again in Finally has the same effect:
                        ' the row must be picked again for a retry.
                        lbMensagem.Text = "Processo Cancelado!"
                        lbMensagem.ForeColor = Color.Red
                        listaDados.SelectedItems.Clear()
                        btnCancelarNF.Enabled = True
                        btnCancelarNF.Focus()
                        Me.Refresh()
                        Exit Sub
                    End If

                    nomeArquivoCanc = Path.GetFileName(Str)

                    ' When vUsaCertificado is False the request is sent as generated. In that case
                    ' certificado reaches the transmitters as Nothing for every provider except
                    ' SAO_PAULO_WS, which loaded it above.
                    If vUsaCertificado Then

                        ' A False result ends the run before the file is loaded, so nothing is
                        ' signed, saved or sent. The Finally block restores the cursor and the
                        ' button.
                        If VerificarCertificado(certificado, btnCancelarNF) = False Then Exit Sub

                        ' This flag is read only when vUsaCertificado is True. With certificates
                        ' off the request is never signed, even if the flag is set.
                        If vAssinarXmlCancelamento Then
                            xmlCanc = New XmlDocument
                            xmlCanc.Load(Str)
                            ' In this group the element to sign is chosen inside Assinar from the
                            ' provider and the "CancelarNfse" service name. This method does not
                            ' choose it, unlike the per-provider element names in the second
                            ' group.
                            xmlSubstituta = Util.Assinatura.RemoverAssinaturas(xmlCanc.OuterXml)
                            ' The cancellation-code branch makes the same Assinar call with the
                            ' same "CancelarNfse" service name and 0. A change to how one branch
                            ' signs usually has to be mirrored in the other.
                            StrCanc = Util.Assinatura.Assinar(xmlSubstituta, certificado, vPrestadora, "CancelarNfse", 0)
                        Else
                            xmlCanc = New XmlDocument
                            xmlCanc.Load(Str)
                            ' When signing is off, StrCanc is the loaded document's text. The
                            ' saved copy then carries the generated content without going through
                            ' RemoverAssinaturas.
                            StrCanc = xmlCanc.OuterXml
                        End If

                    Else
                        xmlCanc = New XmlDocument
                        xmlCanc.Load(Str)
                        ' Same as the unsigned path above: with certificates off, the generated
                        ' request is saved and sent without touching any signature it may already
                        ' contain.
                        StrCanc = xmlCanc.OuterXml
                    End If

                    ' Reloading the final text makes the file saved below hold the signed version
                    ' whenever signing ran. An empty StrCanc makes LoadXml throw, and the outer
                    ' Catch reports it.
                    xmlCanc.LoadXml(StrCanc)
                    Try
                        ' UTF8Encoding(False) writes no byte-order mark. An error while writing is
                        ' passed on to the outer handler, and nothing is transmitted.
                        Using writer As TextWriter = New StreamWriter(caminho, False, New UTF8Encoding(False))
                            ' XmlDocument.Save writes through the given writer, so the UTF-8
                            ' encoding without BOM chosen here decides the bytes of the file that
                            ' is transmitted.
                            xmlCanc.Save(writer)
                        End Using
                    Catch
                        Throw
                    End Try

                    ' The number goes into the message without padding, e.g. "Aguarde, cancelando
                    ' a NFS-e 123...".
                    lbMensagem.Text = "Aguarde, cancelando a NFS-e " + vNumeroNF + "..."
                    lbMensagem.ForeColor = Color.Red
                    ' Hidden and sent back so a validation text left by another operation stays
                    ' out of view while the response is loaded.
                    txtValidacao.Visible = False
                    txtValidacao.SendToBack()
                    Me.Refresh()

                    ' Starts False, so a provider with no Case in the Select below counts as a
                    ' failed transmission and ends with the failure message.
                    Dim retorno As Boolean = False

                    Select Case vPrestadora
                        Case Enumeradores.Prestadora.EISSNFE
                            ' EISSNFE is the only transmitter in this Select that takes an extra
                            ' True as its last argument.
                            retorno = Integracoes.EIssNfe.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                        Case Enumeradores.Prestadora.GINFES
                            retorno = Integracoes.Ginfes.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.GNOTA
                            retorno = Integracoes.Gnota.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.GEFISCO_WS
                            retorno = Integracoes.GefiscoWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                        Case Enumeradores.Prestadora.ISSONLINE
                            retorno = Integracoes.IssOnline.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.PRONIM_WS
                            retorno = Integracoes.PronimWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.RESENDE
                            retorno = Integracoes.Resende.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                            retorno = Integracoes.RioDeJaneiro.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.SAO_PAULO_WS
                            retorno = Integracoes.SaoPauloWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.THEMA
                            retorno = Integracoes.Thema.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.D2TI
                            retorno = Integracoes.D2ti.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.MEMORY
                            ' MEMORY is called without the certificate, whatever vUsaCertificado
                            ' says.
                            retorno = Integracoes.Memory.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                    End Select


                    ' A False from the transmitter ends the run before any response file is read.
                    If Not retorno Then
                        ' The response file is never read on this path, so the grid stays empty
                        ' from the start of the run.
                        lbMensagem.Text = "Não foi possível cancelar a NFS-e!"
                        lbMensagem.ForeColor = Color.Red
                        btnCancelarNF.Enabled = True
                        btnCancelarNF.Focus()
                        Me.Refresh()
                        Exit Sub
                    End If

                    ' Responses are read only after a True transmit. The message is painted first
                    ' because parsing also runs on the UI thread.
                    lbMensagem.Text = "Aguarde, processando resposta da prefeitura..."
                    lbMensagem.ForeColor = Color.Red
                    Me.Refresh()

                    ' Each Case turns the response file into the DataTable shown in the grid. The
                    ' argument lists differ by integration, so a new Case must follow the target
                    ' method's own signature.
                    Select Case vPrestadora
                        Case Enumeradores.Prestadora.EISSNFE
                            ' EISSNFE reads caminhoResposta, the request's own file name under
                            ' PATH_Respostas.
                            vTabelaRetorno = Integracoes.EIssNfe.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.GINFES
                            ' GINFES and SAO_PAULO_WS read their response from PATHTEMP_Resposta
                            ' rather than from caminhoResposta. The other providers read the file
                            ' named after the request.
                            vTabelaRetorno = Integracoes.Ginfes.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, PATHTEMP_Resposta, vSerieNfse, VMES, vNumeroNF, "")
                        Case Enumeradores.Prestadora.GNOTA
                            vTabelaRetorno = Integracoes.Gnota.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.GEFISCO_WS
                            vTabelaRetorno = Integracoes.GefiscoWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.ISSONLINE
                            ' Integrations do not agree on parameter order. ISSONLINE and
                            ' SAO_PAULO_WS take VMES before vSerieNfse, the others the reverse.
                            ' Match each integration's signature rather than copying a
                            ' neighbouring line.
                            vTabelaRetorno = Integracoes.IssOnline.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.PRONIM_WS
                            ' PRONIM_WS on the older layout is parsed with vSerieNfse before VMES,
                            ' the same order the cancellation-code branch uses for its newer
                            ' layout.
                            vTabelaRetorno = Integracoes.PronimWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.RESENDE
                            vTabelaRetorno = Integracoes.Resende.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                            vTabelaRetorno = Integracoes.RioDeJaneiro.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.SAO_PAULO_WS
                            vTabelaRetorno = Integracoes.SaoPauloWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, PATHTEMP_Resposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.THEMA
                            vTabelaRetorno = Integracoes.Thema.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.D2TI
                            vTabelaRetorno = Integracoes.D2ti.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.MEMORY
                            vTabelaRetorno = Integracoes.Memory.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                    End Select

                    ' Blue marks success. Every other message this method writes to lbMensagem is
                    ' red.
                    lbMensagem.Text = "Processo Concluído!"
                    lbMensagem.ForeColor = Color.Blue
                    ' This group reports success whenever the transmit returned True, whatever
                    ' rows the table holds. A Nothing returned by ProcessarRespostas throws on
                    ' DefaultView and is reported by the outer Catch.
                    gridResposta.DataSource = vTabelaRetorno.DefaultView
                    btnCancelarNF.Enabled = True
                    btnCancelarNF.Focus()
                    ' Deselects the cancelled row before the final repaint; the Finally block
                    ' repeats it.
                    listaDados.SelectedItems.Clear()
                    Me.Refresh()

                ElseIf vPrestadora = Enumeradores.Prestadora.TINUS OrElse vPrestadora = Enumeradores.Prestadora.BETHA OrElse
                       vPrestadora = Enumeradores.Prestadora.FISSLEX OrElse vPrestadora = Enumeradores.Prestadora.ISSNET OrElse vPrestadora = Enumeradores.Prestadora.CURITIBA OrElse
                       vPrestadora = Enumeradores.Prestadora.SIAPPA OrElse vPrestadora = Enumeradores.Prestadora.LONDRINA OrElse vPrestadora = Enumeradores.Prestadora.PUBLICA OrElse
                       vPrestadora = Enumeradores.Prestadora.SIGCORP OrElse vPrestadora = Enumeradores.Prestadora.EL OrElse vPrestadora = Enumeradores.Prestadora.GOV_DIGITAL OrElse
                       vPrestadora = Enumeradores.Prestadora.SEPRORGS OrElse vPrestadora = Enumeradores.Prestadora.VILAVELHA_WS OrElse vPrestadora = Enumeradores.Prestadora.SIGEP OrElse
                       vPrestadora = Enumeradores.Prestadora.GIAP OrElse vPrestadora = Enumeradores.Prestadora.SOFTPLAN OrElse vPrestadora = Enumeradores.Prestadora.SMARAPD OrElse
                       vPrestadora = Enumeradores.Prestadora.RLZ_INFORMATICA OrElse vPrestadora = Enumeradores.Prestadora.SPEEDGOV OrElse vPrestadora = Enumeradores.Prestadora.NFSD OrElse
                       vPrestadora = Enumeradores.Prestadora.SIAPSISTEMAS OrElse vPrestadora = Enumeradores.Prestadora.PORTAL_FACIL OrElse vPrestadora = Enumeradores.Prestadora.SIAPNET_WS OrElse
                       vPrestadora = Enumeradores.Prestadora.INFISC_NEW OrElse vPrestadora = Enumeradores.Prestadora.DIGIFRED OrElse vPrestadora = Enumeradores.Prestadora.IIBRASIL OrElse
                       vPrestadora = Enumeradores.Prestadora.SIGCORP_ABRASF OrElse vPrestadora = Enumeradores.Prestadora.ETHERIUMTECH OrElse vPrestadora = Enumeradores.Prestadora.MGA OrElse vPrestadora = Enumeradores.Prestadora.ISSINTEL_WS OrElse
                       (vPrestadora = Enumeradores.Prestadora.SIMPLISS AndAlso Integracoes.SimplIss.UtilizaLayoutV203) OrElse vPrestadora = Enumeradores.Prestadora.GOVERNA OrElse vPrestadora = Enumeradores.Prestadora.OBARATEC OrElse vPrestadora = Enumeradores.Prestadora.INFOGOV OrElse vPrestadora = Enumeradores.Prestadora.ERECEITA OrElse vPrestadora = Enumeradores.Prestadora.NEA OrElse
                       vPrestadora = Enumeradores.Prestadora.FINTEL OrElse vPrestadora = Enumeradores.Prestadora.AGILI OrElse vPrestadora = Enumeradores.Prestadora.DSF_ABRASF OrElse vPrestadora = Enumeradores.Prestadora.PREFEITURA_RAPIDA OrElse vPrestadora = Enumeradores.Prestadora.BELSAVIK_INFORMATICA OrElse
                       vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS OrElse vPrestadora = Enumeradores.Prestadora.SINSOFT OrElse vPrestadora = Enumeradores.Prestadora.ISANETO OrElse vPrestadora = Enumeradores.Prestadora.SIMPLISS_ABRASF OrElse vPrestadora = Enumeradores.Prestadora.PORTAL_TRIBUTARIO OrElse
                       vPrestadora = Enumeradores.Prestadora.SINTESE OrElse vPrestadora = Enumeradores.Prestadora.SIL_TECNOLOGIA_V204 OrElse vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF OrElse vPrestadora = Enumeradores.Prestadora.FISCO OrElse vPrestadora = Enumeradores.Prestadora.LENCOIS_PAULISTA OrElse
                       vPrestadora = Enumeradores.Prestadora.BAUHAUS OrElse vPrestadora = Enumeradores.Prestadora.SIG_ISS_WEB_WS OrElse vPrestadora = Enumeradores.Prestadora.CENTI OrElse
                       vPrestadora = Enumeradores.Prestadora.LIBRE OrElse vPrestadora = Enumeradores.Prestadora.GESTAO_ISS OrElse vPrestadora = Enumeradores.Prestadora.EL_NFSE OrElse vPrestadora = Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL OrElse vPrestadora = Enumeradores.Prestadora.UDIGITAL OrElse
                       vPrestadora = Enumeradores.Prestadora.TCHE_INFORMATICA OrElse vPrestadora = Enumeradores.Prestadora.GISSONLINE Then

                    ' This group asks the user for a cancellation reason. Rows reaching it must
                    ' also have column 18 (serieNota) filled and a convertible date in column 8.
                    lbMensagem.Text = "Aguarde, cancelando NFS-e..."
                    ' Refreshes only the label, so the new text shows before the reason dialog
                    ' opens without repainting the whole form.
                    lbMensagem.Refresh()
                    btnCancelarNF.Enabled = False
                    ' The number is read as Val text such as "123", the form every integration
                    ' below receives as vNumeroNF.
                    vNumeroNF = Val(listaDados.SelectedItems(0).SubItems(7).Text).ToString
                    vSerieNfse = Val(listaDados.SelectedItems(0).SubItems(1).Text).ToString
                    VMES = listaDados.SelectedItems(0).SubItems(2).Text.Trim
                    vNUMEROLOTE = listaDados.SelectedItems(0).SubItems(5).Text.Trim
                    ' In this branch column 9 is sent by SOFTPLAN, SIGEP, GOVERNA and CENTI.
                    Dim cnpjPrestadora = listaDados.SelectedItems(0).SubItems(9).Text
                    serieNota = listaDados.SelectedItems(0).SubItems(18).Text
                    ' The date is parsed before any dialog opens, so a bad cell fails the run
                    ' before the user is asked for a reason. Only LENCOIS_PAULISTA uses the value.
                    Dim anoCompetencia As Date = listaDados.SelectedItems(0).SubItems(8).Text

                    ' Both result fields are copied inside the Using block, before End Using
                    ' disposes the form.
                    Using frm As New FrmMotivoCancela

                        ' These providers accept a free-text reason instead of a code from the
                        ' list. ISSNET does so only when the company city is "NOVO HAMBURGO", and
                        ' Equals compares that text case-sensitively.
                        If vPrestadora = Enumeradores.Prestadora.SIGCORP OrElse vPrestadora = Enumeradores.Prestadora.ACESSOR_PUBLICO OrElse (vPrestadora = Enumeradores.Prestadora.ISSNET AndAlso dadosEmpresa.Cidade.Equals("NOVO HAMBURGO")) OrElse
                            vPrestadora = Enumeradores.Prestadora.GOVERNA OrElse vPrestadora = Enumeradores.Prestadora.PREFEITURA_RAPIDA OrElse vPrestadora = Enumeradores.Prestadora.BELSAVIK_INFORMATICA OrElse vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS Then
                            ' Set before ShowDialog, because the form reads the flag only while
                            ' loading. In this mode the typed text becomes both the code and the
                            ' description.
                            frm.motivoCancelamentoTextoLivre = True
                        End If

                        ' The dialog result is not tested. A cancelled dialog is recognised later
                        ' only by the empty code, which skips request building and ends the run at
                        ' the File.Exists check.
                        frm.ShowDialog()

                        ' codigoDescreveCancelamento is the value most providers send.
                        ' descricaoMotivoCancelamento is sent only where a call takes it as a
                        ' separate argument: ISSNET, AGILI, LENCOIS_PAULISTA, BAUHAUS,
                        ' SIG_ISS_WEB_WS, CENTI and PADRAO_NFSE_NACIONAL.
                        vMotivoCancelamentoNfse = frm.codigoDescreveCancelamento.Trim
                        ' Kept apart from the code because, in list mode, the code is the key
                        ' (e.g. "2") while the description is the text in the box, possibly edited
                        ' by the user.
                        descricaoDoMotivoCancelamento = frm.descricaoMotivoCancelamento.Trim
                    End Using

                    ' Code "C999" requires an extra typed reason. The reason is appended after a
                    ' space with accents removed and surrounding spaces trimmed, e.g. "C999 Erro
                    ' de digitacao". With a blank reason the code is cleared, no request is built,
                    ' and the run ends at the File.Exists check as "Processo Cancelado!".
                    If vMotivoCancelamentoNfse = "C999" Then
                        ' FrmMotivoCancelaDSF is used through its default instance. That instance
                        ' clears its box each time it is shown and again when closed without
                        ' confirming.
                        FrmMotivoCancelaDSF.ShowDialog()
                        ' The box is read twice, once for this test and once for the value below,
                        ' both after the dialog has closed, so the two reads see the same text.
                        If RemoveAcentos(Trim(FrmMotivoCancelaDSF.txtMotivoCancelamento.Text)) = String.Empty Then
                            MsgBox("Para o código de cancelamento 'C999' deve-se informar o Motivo!", vbCritical, "Erro")
                            ' Clearing the code makes the blank-reason check below skip request
                            ' building, so this path ends as "Processo Cancelado!".
                            vMotivoCancelamentoNfse = String.Empty
                        Else
                            vMotivoCancelamentoNfse = "C999 " & RemoveAcentos(Trim(FrmMotivoCancelaDSF.txtMotivoCancelamento.Text))
                        End If
                    End If

                    ' BAUHAUS cancels by substitution. The user picks the replacing note, and the
                    ' chosen service (cancel or substitute) and that note's number are sent with the
                    ' request and used by the transmit and response steps. Closing the picker with
                    ' ValidaSair True ends the cancellation.
                    If vPrestadora = Enumeradores.Prestadora.BAUHAUS Then
                        ' LBNCancelada shows the number being cancelled while the user picks the
                        ' note that replaces it.
                        Dim frmSelecionaNotas As New FrmSelecionaNotasParaSubstituir
                        frmSelecionaNotas.LBNCancelada.Text = vNumeroNF
                        frmSelecionaNotas.ShowDialog()


                        ' With ValidaSair False the picker's choices are kept. vServicoCanc
                        ' replaces Enumeradores.Servicos.CancelarNfse as the service given to
                        ' Bauhaus.TransmitirServicos and Bauhaus.ProcessarRespostas.
                        If frmSelecionaNotas.ValidaSair = False Then
                            vServicoCanc = frmSelecionaNotas.ValidaServico
                            vNumeroNFSeCanc = frmSelecionaNotas.retornaNumeroNfse
                        Else
                            lbMensagem.Text = "Processo Cancelado!"
                            ' This exit leaves "Processo Cancelado!" in the label. The Finally
                            ' block still restores the cursor and the button and clears the
                            ' selection.
                            Exit Sub
                        End If
                    End If

                    ' A blank reason, from closing the dialog without a choice or from C999
                    ' without text, skips building the request. Str then stays empty, so the
                    ' File.Exists check below ends the process.
                    If Not String.IsNullOrWhiteSpace(vMotivoCancelamentoNfse) Then
                        ' Each Case builds the request file and returns its path. The argument
                        ' order varies: the company code comes first for some integrations and
                        ' later for others, so match each method's own signature.
                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.BETHA
                                Str = Integracoes.Betha.CancelarNfse(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.LIBRE
                                Str = Integracoes.Libre.CancelarNfse(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.FISSLEX
                                Str = Integracoes.Fisslex.CancelarNfse(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SOFTPLAN
                                ' SOFTPLAN gets the column 9 CNPJ and the trimmed month instead of
                                ' the company code.
                                Str = Integracoes.Softplan.CancelarNfse(vNumeroNF, cnpjPrestadora, VMES, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.GIAP
                                ' GIAP is built from the number and the code alone, without the
                                ' company code.
                                Str = Integracoes.Giap.CancelarNfse(vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.GOV_DIGITAL
                                Str = Integracoes.GovDigital.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SEPRORGS
                                Str = Integracoes.SeproRgs.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.EL
                                Str = Integracoes.El.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.VILAVELHA_WS
                                Str = Integracoes.VilaVelhaWs.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.ISSNET
                                ' ISSNET receives both the code and the description. With the
                                ' free-text dialog used in NOVO HAMBURGO, both hold the same typed
                                ' text.
                                Str = Integracoes.IssNet.CancelarNfseEnvio(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse, descricaoDoMotivoCancelamento)
                            Case Enumeradores.Prestadora.CURITIBA
                                Str = Integracoes.Curitiba.CancelarNfse(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.PORTAL_FACIL
                                Str = Integracoes.PortalFacilWs.CancelarNfse(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.NFSD
                                Str = Integracoes.NFSd.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.PUBLICA
                                Str = Integracoes.Publica.CancelarNfse(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SIAPPA
                                ' SIAPPA uses a method named CancelarNota and also takes the text
                                ' of column 10.
                                Str = Integracoes.Siappa.CancelarNota(vNumeroNF, vCODEMPRESA, listaDados.SelectedItems(0).SubItems(10).Text, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SIGCORP, Enumeradores.Prestadora.LONDRINA
                                ' SIGCORP and LONDRINA share the Sigcorp integration in all three
                                ' Selects, so a change made for one applies to both.
                                Str = Integracoes.Sigcorp.CancelarNota(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SIGEP
                                Str = Integracoes.Sigep.CancelarNfse(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse, cnpjPrestadora)
                            Case Enumeradores.Prestadora.SMARAPD
                                Str = Integracoes.SmaraPd.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.RLZ_INFORMATICA
                                Str = Integracoes.RlzInformatica.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SPEEDGOV
                                Str = Integracoes.SpeedGov.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.TINUS
                                Str = Integracoes.Tinus.CancelarNfse(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SIAPNET_WS
                                Str = Integracoes.SiapNetWS.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.INFISC_NEW
                                Str = Integracoes.InfiscNew.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.DIGIFRED
                                Str = Integracoes.Digifred.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SIGCORP_ABRASF
                                Str = Integracoes.SigCorpAbrasf.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.ETHERIUMTECH
                                Str = Integracoes.Etheriumtech.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.MGA
                                ' MGA, GOVERNA and OBARATEC are called without the Integracoes
                                ' prefix and resolve through the imported Integracoes namespace.
                                ' MGA gets String.Empty as its third argument.
                                Str = Mga.CancelarNfse(vCODEMPRESA, vNumeroNF, String.Empty, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.ISSINTEL_WS
                                Str = Integracoes.IssIntelWs.CancelarNfse(vNumeroNF, vMotivoCancelamentoNfse, vCODEMPRESA)
                            Case Enumeradores.Prestadora.SIMPLISS
                                ' SIMPLISS reaches this Case only on the V203 layout. Otherwise
                                ' the cancellation-code branch handles it with the code from the
                                ' list.
                                Str = Integracoes.SimplIss.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.GOVERNA
                                ' GOVERNA uses the column 9 CNPJ instead of the company code.
                                Str = Governa.CancelarNfse(vNumeroNF, cnpjPrestadora, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.OBARATEC
                                ' OBARATEC also receives the Val-normalised series as its last
                                ' argument.
                                Str = Obaratec.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse, vSerieNfse)
                            Case Enumeradores.Prestadora.INFOGOV
                                ' INFOGOV takes the reason first and the number second, the
                                ' reverse of most calls here.
                                Str = Integracoes.Infogov.CancelarNFSe(vMotivoCancelamentoNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.ERECEITA
                                Str = Integracoes.EReceita.CancelarNFSe(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.NEA
                                ' NEA takes the lot, the series and the month as well as the
                                ' number and reason.
                                Str = Integracoes.Nea.CancelarNfse(vCODEMPRESA, vNUMEROLOTE, vSerieNfse, VMES, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.DSF_ABRASF
                                Str = Integracoes.DsfAbrasf.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.FINTEL
                                Str = Integracoes.Fintel.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.AGILI
                                ' AGILI is sent the description alongside the code.
                                Str = Integracoes.Agili.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse, descricaoDoMotivoCancelamento)
                            Case Enumeradores.Prestadora.PREFEITURA_RAPIDA
                                ' PREFEITURA_RAPIDA is built from the number and the typed reason
                                ' only.
                                Str = Integracoes.PrefeituraRapida.CancelarNfse(vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.BELSAVIK_INFORMATICA
                                Str = Integracoes.BelsavikInformatica.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS
                                Str = Integracoes.IpmSistemas.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SINSOFT
                                Str = Integracoes.Sinsoft.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.ISANETO
                                Str = Integracoes.Isaneto.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO
                                Str = Integracoes.PortalTributario.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SINTESE
                                Str = Integracoes.Sintese.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204
                                Str = Integracoes.SilTecnologiaV204.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF
                                Str = Integracoes.IpmSistemasAbrasf.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.FISCO
                                Str = Integracoes.Fisco.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.LENCOIS_PAULISTA
                                ' LENCOIS_PAULISTA takes the most inputs: code, description,
                                ' series, the date parsed from column 8 and the text of column 10.
                                Str = Integracoes.LencoisPaulista.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse, descricaoDoMotivoCancelamento, vSerieNfse, anoCompetencia, listaDados.SelectedItems(0).SubItems(10).Text)
                            Case Enumeradores.Prestadora.EL_NFSE
                                Str = Integracoes.ElNfse.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.BAUHAUS
                                ' BAUHAUS and SIG_ISS_WEB_WS send the description, not the code.
                                ' The code only has to be non-blank to pass the check above.
                                Str = Integracoes.Bauhaus.CancelarSubstituirNfse(vNumeroNF, descricaoDoMotivoCancelamento, vServicoCanc, vNumeroNFSeCanc)
                            Case Enumeradores.Prestadora.SIG_ISS_WEB_WS
                                Str = Integracoes.SigIssWebWs.CancelarNfse(vNumeroNF, "NFE", descricaoDoMotivoCancelamento)
                            Case Enumeradores.Prestadora.CENTI
                                ' CENTI is the only call that uses serieNota from column 18. It
                                ' also takes the code, the description and the column 9 CNPJ.
                                Str = Integracoes.Centi.CancelarNfse(vNumeroNF, descricaoDoMotivoCancelamento, vMotivoCancelamentoNfse, cnpjPrestadora, serieNota)
                            Case Enumeradores.Prestadora.GESTAO_ISS
                                Str = Integracoes.GestaoIss.CancelarNfse(vNumeroNF, vCODEMPRESA, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                                ' PADRAO_NFSE_NACIONAL passes the column 10 text here and again to
                                ' its transmitter.
                                Str = Integracoes.PadraoNFSeNacional.CancelarNfse(vNumeroNF, vMotivoCancelamentoNfse, descricaoDoMotivoCancelamento, listaDados.SelectedItems(0).SubItems(10).Text)
                            Case Enumeradores.Prestadora.UDIGITAL
                                Str = Integracoes.Udigital.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.TCHE_INFORMATICA
                                Str = Integracoes.TcheInformatica.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                            Case Enumeradores.Prestadora.GISSONLINE
                                Str = Integracoes.GissOnline.CancelarNfse(vCODEMPRESA, vNumeroNF, vMotivoCancelamentoNfse)
                        End Select
                    End If

                    If Not File.Exists(Str) Then
                        ' This exit does not clear the selection itself; the Finally block does.
                        lbMensagem.Text = "Processo Cancelado!"
                        lbMensagem.Refresh()
                        btnCancelarNF.Enabled = True
                        btnCancelarNF.Focus()
                        Exit Sub
                    End If

                    ' Set here but used only after signing, where it builds caminho and
                    ' caminhoResposta.
                    nomeArquivoCanc = Path.GetFileName(Str)

                    If Not String.IsNullOrWhiteSpace(Str) Then

                        xmlCanc = New XmlDocument
                        ' The file is loaded once, and every later step works on strings derived
                        ' from this document.
                        xmlCanc.Load(Str)
                        ' In this group the XML always passes through RemoverAssinaturas, even
                        ' when it is sent unsigned. In the first and last groups, an unsigned
                        ' request is sent exactly as the file was loaded.
                        xmlSubstituta = Util.Assinatura.RemoverAssinaturas(xmlCanc.OuterXml)

                        If vUsaCertificado Then

                            ' A False result ends the run before signing, so nothing is saved or
                            ' sent.
                            If VerificarCertificado(certificado, btnCancelarNF) = False Then Exit Sub

                            ' Each provider expects the signature on one specific element. The
                            ' names below must match the element in the generated request exactly,
                            ' including case and any namespace prefix, or the signing call has no
                            ' element to sign.
                            If vAssinarXmlCancelamento Then
                                ' BETHA signs InfPedidoCancelamento, the same name as the generic
                                ' branch, but the ISSNET prefix rule never applies to it.
                                If (vPrestadora = Enumeradores.Prestadora.BETHA) Then
                                    StrCanc = Util.Assinatura.AssinarXMLPorElemento(xmlSubstituta,
                                                                                    certificado,
                                                                                    "InfPedidoCancelamento",
                                                                                    False)
                                ElseIf vPrestadora = Enumeradores.Prestadora.SOFTPLAN OrElse vPrestadora = Enumeradores.Prestadora.LIBRE Then
                                    ' SOFTPLAN and LIBRE go through AssinarXML with an empty
                                    ' element name instead of AssinarXMLPorElemento. Keep them out
                                    ' of the generic branch below.
                                    StrCanc = Util.Assinatura.AssinarXML(xmlSubstituta, certificado, "")
                                ElseIf vPrestadora = Enumeradores.Prestadora.VILAVELHA_WS Then
                                    ' VILAVELHA_WS and TCHE_INFORMATICA both sign the element
                                    ' named "Pedido".
                                    StrCanc = Util.Assinatura.AssinarXMLPorElemento(xmlSubstituta,
                                                                                     certificado,
                                                                                   "Pedido",
                                                                                   False)
                                ElseIf vPrestadora = Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL Then
                                    ' PADRAO_NFSE_NACIONAL signs "infPedReg", spelled with a
                                    ' lower-case first letter.
                                    StrCanc = Util.Assinatura.AssinarXMLPorElemento(xmlSubstituta, certificado, "infPedReg", False)
                                ElseIf vPrestadora = Enumeradores.Prestadora.TCHE_INFORMATICA Then
                                    StrCanc = Util.Assinatura.AssinarXMLPorElemento(xmlSubstituta, certificado, "Pedido", False)
                                Else
                                    ' Asynchronous ISSNET builds its request with the "tc" prefix,
                                    ' so the element is looked up as "tc:InfPedidoCancelamento".
                                    ' Synchronous ISSNET and all remaining providers of this group
                                    ' use the unprefixed name.
                                    StrCanc = Util.Assinatura.AssinarXMLPorElemento(xmlSubstituta,
                                                                                    certificado,
                                                                                    If(vPrestadora = Enumeradores.Prestadora.ISSNET AndAlso Integracoes.IssNet.UltilizaEnvioSincrono = False,
                                                                                       "tc:InfPedidoCancelamento",
                                                                                       "InfPedidoCancelamento"),
                                                                                       False)
                                End If
                            Else
                                ' With the flag off, the text without signatures is sent unsigned
                                ' even though the certificate has been checked.
                                StrCanc = xmlSubstituta
                            End If

                        Else
                            ' With certificates off, VerificarCertificado is never called and the
                            ' text without signatures goes out unsigned.
                            StrCanc = xmlSubstituta
                        End If

                        ' An empty result from signing ends the process silently with the label
                        ' cleared. The Finally block re-enables the button.
                        If String.IsNullOrWhiteSpace(StrCanc) Then
                            lbMensagem.Text = ""
                            btnCancelarNF.Enabled = True
                            btnCancelarNF.Focus()
                            Exit Sub
                        End If

                        ' The paths are set only after signing produced text. They use the file
                        ' name of the generated request.
                        caminho = If(MunicipiosAjustadosBucket(), Str, PATH_Cancelamentos & nomeArquivoCanc)

                        caminhoResposta = PATH_Respostas & nomeArquivoCanc

                        ' Loading StrCanc replaces the document content, so the file saved below
                        ' holds the signed or stripped text, not the file as generated.
                        xmlCanc.LoadXml(StrCanc)
                        Try
                            Dim codificacao As Encoding = Nothing
                            ' IPM_SISTEMAS and SIG_ISS_WEB_WS are written as ISO-8859-1, all other
                            ' providers as UTF-8 without a byte-order mark. With ISO-8859-1,
                            ' characters outside Latin-1 are written as replacement characters, so
                            ' reasons typed with such characters change on the way out.
                            If {Enumeradores.Prestadora.IPM_SISTEMAS, Enumeradores.Prestadora.SIG_ISS_WEB_WS}.Contains(vPrestadora) Then
                                codificacao = Encoding.GetEncoding("ISO-8859-1")
                            Else
                                codificacao = New UTF8Encoding(False)
                            End If
                            ' The False argument makes StreamWriter overwrite an existing file.
                            ' When MunicipiosAjustadosBucket() is True, caminho equals Str, so the
                            ' generated file itself is replaced by the final text.
                            Using writer As TextWriter = New StreamWriter(caminho, False, codificacao)
                                xmlCanc.Save(writer)
                            End Using
                        Catch
                            Throw
                        End Try

                        ' Starts False, so a provider without a Case below ends with the failure
                        ' message.
                        Dim retorno As Boolean = False
                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.BETHA
                                ' An extra True as last argument goes to BETHA, LIBRE,
                                ' GOV_DIGITAL, SEPRORGS, EL, VILAVELHA_WS, NFSD, SPEEDGOV,
                                ' SMARAPD, RLZ_INFORMATICA, TINUS, INFISC_NEW and GESTAO_ISS. Keep
                                ' it when editing these lines.
                                retorno = Integracoes.Betha.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.LIBRE
                                retorno = Integracoes.Libre.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.FISSLEX
                                ' FISSLEX passes Nothing as its last argument.
                                retorno = Integracoes.Fisslex.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, Nothing)
                            Case Enumeradores.Prestadora.GOV_DIGITAL
                                retorno = Integracoes.GovDigital.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.SEPRORGS
                                retorno = Integracoes.SeproRgs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.EL
                                retorno = Integracoes.El.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.VILAVELHA_WS
                                retorno = Integracoes.VilaVelhaWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.GIAP
                                ' GIAP, SIAPPA, SIGCORP/LONDRINA, AGILI, PREFEITURA_RAPIDA,
                                ' BELSAVIK_INFORMATICA, SINSOFT, LENCOIS_PAULISTA and
                                ' SIG_ISS_WEB_WS are transmitted without the certificate, whatever
                                ' vUsaCertificado says.
                                retorno = Integracoes.Giap.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                            Case Enumeradores.Prestadora.SOFTPLAN
                                ' SOFTPLAN's transmitter takes three extra strings, all passed
                                ' empty here.
                                retorno = Integracoes.Softplan.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, "", "", "")
                            Case Enumeradores.Prestadora.ISSNET
                                retorno = Integracoes.IssNet.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.CURITIBA
                                retorno = Integracoes.Curitiba.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.NFSD
                                retorno = Integracoes.NFSd.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.PORTAL_FACIL
                                retorno = Integracoes.PortalFacilWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.PUBLICA
                                retorno = Integracoes.Publica.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.SIAPPA
                                retorno = Integracoes.Siappa.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                            Case Enumeradores.Prestadora.SIGCORP, Enumeradores.Prestadora.LONDRINA
                                ' Sigcorp takes two empty strings and no certificate.
                                retorno = Integracoes.Sigcorp.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, "", "")
                            Case Enumeradores.Prestadora.SIGEP
                                retorno = Integracoes.Sigep.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.SPEEDGOV
                                retorno = Integracoes.SpeedGov.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.SMARAPD
                                retorno = Integracoes.SmaraPd.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.RLZ_INFORMATICA
                                retorno = Integracoes.RlzInformatica.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.TINUS
                                retorno = Integracoes.Tinus.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.SIAPNET_WS
                                retorno = Integracoes.SiapNetWS.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.INFISC_NEW
                                retorno = Integracoes.InfiscNew.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.DIGIFRED
                                retorno = Integracoes.Digifred.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.SIGCORP_ABRASF
                                retorno = Integracoes.SigCorpAbrasf.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.ETHERIUMTECH
                                retorno = Integracoes.Etheriumtech.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.MGA
                                retorno = Mga.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.ISSINTEL_WS
                                retorno = Integracoes.IssIntelWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.SIMPLISS
                                retorno = Integracoes.SimplIss.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.GOVERNA
                                retorno = Governa.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.OBARATEC
                                retorno = Obaratec.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.INFOGOV
                                retorno = Integracoes.Infogov.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.ERECEITA
                                retorno = Integracoes.EReceita.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.NEA
                                retorno = Integracoes.Nea.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.DSF_ABRASF
                                ' DSF_ABRASF's transmit method is named TransmitirServico, in the
                                ' singular.
                                retorno = Integracoes.DsfAbrasf.TransmitirServico(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.FINTEL
                                retorno = Integracoes.Fintel.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.AGILI
                                retorno = Integracoes.Agili.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                            Case Enumeradores.Prestadora.PREFEITURA_RAPIDA
                                ' PREFEITURA_RAPIDA's transmitter takes only the path, with no
                                ' service or certificate.
                                retorno = Integracoes.PrefeituraRapida.TransmitirServico(caminho)
                            Case Enumeradores.Prestadora.BELSAVIK_INFORMATICA
                                retorno = Integracoes.BelsavikInformatica.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS
                                ' IPM_SISTEMAS takes the path and the certificate with no service
                                ' argument.
                                retorno = Integracoes.IpmSistemas.TransmitirServicos(caminho, certificado)
                            Case Enumeradores.Prestadora.SINSOFT
                                retorno = Integracoes.Sinsoft.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                            Case Enumeradores.Prestadora.ISANETO
                                retorno = Integracoes.Isaneto.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO
                                retorno = Integracoes.PortalTributario.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.SINTESE
                                retorno = Integracoes.Sintese.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204
                                retorno = Integracoes.SilTecnologiaV204.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF
                                retorno = Integracoes.IpmSistemasAbrasf.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.FISCO
                                retorno = Integracoes.Fisco.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.LENCOIS_PAULISTA
                                retorno = Integracoes.LencoisPaulista.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                            Case Enumeradores.Prestadora.EL_NFSE
                                retorno = Integracoes.ElNfse.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.BAUHAUS
                                ' BAUHAUS passes the service chosen in the substitution picker,
                                ' then VMES and vSerieNfse after the certificate.
                                retorno = Integracoes.Bauhaus.TransmitirServicos(vServicoCanc, caminho, certificado, VMES, vSerieNfse)
                            Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                                ' The column 10 text used to build the PADRAO_NFSE_NACIONAL
                                ' request goes to its transmitter as well.
                                retorno = Integracoes.PadraoNFSeNacional.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, listaDados.SelectedItems(0).SubItems(10).Text)
                            Case Enumeradores.Prestadora.SIG_ISS_WEB_WS
                                retorno = Integracoes.SigIssWebWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                            Case Enumeradores.Prestadora.CENTI
                                ' CENTI also passes VMES and vSerieNfse after the certificate, in
                                ' that order.
                                retorno = Integracoes.Centi.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, VMES, vSerieNfse)
                            Case Enumeradores.Prestadora.GESTAO_ISS
                                retorno = Integracoes.GestaoIss.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                            Case Enumeradores.Prestadora.UDIGITAL
                                retorno = Integracoes.Udigital.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.TCHE_INFORMATICA
                                retorno = Integracoes.TcheInformatica.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Case Enumeradores.Prestadora.GISSONLINE
                                retorno = Integracoes.GissOnline.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        End Select

                        If Not retorno Then
                            ' The response file is not read on this path, and the grid stays
                            ' cleared.
                            lbMensagem.Text = "Não foi possível cancelar a NFS-e!"
                            lbMensagem.ForeColor = Color.Red
                            btnCancelarNF.Enabled = True
                            btnCancelarNF.Focus()
                            Me.Refresh()
                            Exit Sub
                        End If

                        lbMensagem.Text = "Aguarde, processando resposta da prefeitura..."
                        lbMensagem.ForeColor = Color.Red
                        Me.Refresh()

                        ' Each Case parses the response into the grid table. Parameter order and
                        ' count vary by integration, so copy from the method's signature, not from
                        ' a neighbouring line.
                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.BETHA
                                vTabelaRetorno = Integracoes.Betha.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.LIBRE
                                vTabelaRetorno = Integracoes.Libre.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.FISSLEX
                                ' FISSLEX uses a method named ProcessarRespostas1 and takes VMES
                                ' before vSerieNfse.
                                vTabelaRetorno = Integracoes.Fisslex.ProcessarRespostas1(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.GIAP
                                ' GIAP's parser takes only the series. GOVERNA and NEA do the
                                ' same.
                                vTabelaRetorno = Integracoes.Giap.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse)
                            Case Enumeradores.Prestadora.SOFTPLAN
                                vTabelaRetorno = Integracoes.Softplan.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.GOV_DIGITAL
                                vTabelaRetorno = Integracoes.GovDigital.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.SEPRORGS
                                vTabelaRetorno = Integracoes.SeproRgs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.EL
                                vTabelaRetorno = Integracoes.El.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.VILAVELHA_WS
                                vTabelaRetorno = Integracoes.VilaVelhaWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.ISSNET
                                ' ISSNET's parser takes no month, only series and number. MGA,
                                ' INFOGOV, PREFEITURA_RAPIDA and SIG_ISS_WEB_WS follow the same
                                ' pattern.
                                vTabelaRetorno = Integracoes.IssNet.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.CURITIBA
                                vTabelaRetorno = Integracoes.Curitiba.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.NFSD
                                vTabelaRetorno = Integracoes.NFSd.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.PORTAL_FACIL
                                vTabelaRetorno = Integracoes.PortalFacilWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.PUBLICA
                                vTabelaRetorno = Integracoes.Publica.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.SIAPPA
                                ' SIAPPA, SIGCORP/LONDRINA and SIMPLISS take VMES before
                                ' vSerieNfse.
                                vTabelaRetorno = Integracoes.Siappa.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.SIGCORP, Enumeradores.Prestadora.LONDRINA
                                vTabelaRetorno = Integracoes.Sigcorp.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.SIGEP
                                vTabelaRetorno = Integracoes.Sigep.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.SPEEDGOV
                                vTabelaRetorno = Integracoes.SpeedGov.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.SMARAPD
                                vTabelaRetorno = Integracoes.SmaraPd.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.RLZ_INFORMATICA
                                ' RLZ_INFORMATICA takes two extra empty strings after the number.
                                vTabelaRetorno = Integracoes.RlzInformatica.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF, "", "")
                            Case Enumeradores.Prestadora.TINUS
                                vTabelaRetorno = Integracoes.Tinus.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.SIAPNET_WS
                                vTabelaRetorno = Integracoes.SiapNetWS.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.INFISC_NEW
                                vTabelaRetorno = Integracoes.InfiscNew.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.DIGIFRED
                                vTabelaRetorno = Integracoes.Digifred.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.SIGCORP_ABRASF
                                ' SIGCORP_ABRASF, ETHERIUMTECH, ISSINTEL_WS, GOVERNA, OBARATEC,
                                ' INFOGOV, ERECEITA, DSF_ABRASF, FINTEL, PREFEITURA_RAPIDA,
                                ' BELSAVIK_INFORMATICA and UDIGITAL use a method named
                                ' ProcessarResposta, in the singular.
                                vTabelaRetorno = Integracoes.SigCorpAbrasf.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.ETHERIUMTECH
                                vTabelaRetorno = Integracoes.Etheriumtech.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.MGA
                                vTabelaRetorno = Mga.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.ISSINTEL_WS
                                vTabelaRetorno = Integracoes.IssIntelWs.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.SIMPLISS
                                vTabelaRetorno = Integracoes.SimplIss.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.GOVERNA
                                vTabelaRetorno = Governa.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse)
                            Case Enumeradores.Prestadora.OBARATEC
                                ' OBARATEC takes the number before the series.
                                vTabelaRetorno = Obaratec.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vNumeroNF, vSerieNfse)
                            Case Enumeradores.Prestadora.INFOGOV
                                vTabelaRetorno = Integracoes.Infogov.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.ERECEITA
                                ' ERECEITA takes the lot in the position where most parsers take
                                ' the series, and the series where they take the month.
                                vTabelaRetorno = Integracoes.EReceita.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vNUMEROLOTE, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.NEA
                                vTabelaRetorno = Integracoes.Nea.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse)
                            Case Enumeradores.Prestadora.DSF_ABRASF
                                vTabelaRetorno = Integracoes.DsfAbrasf.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.FINTEL
                                vTabelaRetorno = Integracoes.Fintel.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.AGILI
                                vTabelaRetorno = Integracoes.Agili.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.PREFEITURA_RAPIDA
                                vTabelaRetorno = Integracoes.PrefeituraRapida.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.BELSAVIK_INFORMATICA
                                vTabelaRetorno = Integracoes.BelsavikInformatica.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS
                                ' IPM_SISTEMAS receives the series and the month followed by two
                                ' empty strings, with no note number.
                                vTabelaRetorno = Integracoes.IpmSistemas.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, "", "")
                            Case Enumeradores.Prestadora.SINSOFT
                                vTabelaRetorno = Integracoes.Sinsoft.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.ISANETO
                                vTabelaRetorno = Integracoes.Isaneto.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO
                                vTabelaRetorno = Integracoes.PortalTributario.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.SINTESE
                                vTabelaRetorno = Integracoes.Sintese.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204
                                vTabelaRetorno = Integracoes.SilTecnologiaV204.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF
                                vTabelaRetorno = Integracoes.IpmSistemasAbrasf.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.FISCO
                                vTabelaRetorno = Integracoes.Fisco.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.LENCOIS_PAULISTA
                                vTabelaRetorno = Integracoes.LencoisPaulista.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.EL_NFSE
                                vTabelaRetorno = Integracoes.ElNfse.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.BAUHAUS
                                ' BAUHAUS again passes the service chosen in the picker instead of
                                ' CancelarNfse.
                                vTabelaRetorno = Integracoes.Bauhaus.ProcessarRespostas(vServicoCanc, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                                vTabelaRetorno = Integracoes.PadraoNFSeNacional.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse,
                                                                                                   caminhoResposta,
                                                                                                   vSerieNfse,
                                                                                                   VMES,
                                                                                                   vNumeroNF)
                            Case Enumeradores.Prestadora.SIG_ISS_WEB_WS
                                vTabelaRetorno = Integracoes.SigIssWebWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, vNumeroNF)
                            Case Enumeradores.Prestadora.CENTI
                                vTabelaRetorno = Integracoes.Centi.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF, "")
                            Case Enumeradores.Prestadora.GESTAO_ISS
                                vTabelaRetorno = Integracoes.GestaoIss.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.UDIGITAL
                                vTabelaRetorno = Integracoes.Udigital.ProcessarResposta(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Case Enumeradores.Prestadora.TCHE_INFORMATICA
                                vTabelaRetorno = Integracoes.TcheInformatica.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF, "")
                            Case Enumeradores.Prestadora.GISSONLINE
                                ' GISSONLINE reads PATHTEMP_Resposta instead of caminhoResposta,
                                ' like GINFES and SAO_PAULO_WS in the first group and RECIFE in
                                ' the cancellation-code branch.
                                vTabelaRetorno = Integracoes.GissOnline.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, PATHTEMP_Resposta, vSerieNfse, VMES, vNumeroNF, "")
                        End Select

                        ' A "Mensagem" column in the returned table means the city answered with
                        ' messages rather than a confirmation. The grid is then shown with
                        ' "Processo Cancelado!" in red. Any other table counts as a completed
                        ' cancellation.
                        If vTabelaRetorno.Columns.Contains("Mensagem") Then
                            ' The grid shows the table either way. Only the label text and its
                            ' colour differ between the two outcomes, and a Nothing table throws
                            ' on Columns above and reaches the outer Catch.
                            gridResposta.DataSource = vTabelaRetorno.DefaultView
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            Me.Refresh()
                        Else
                            gridResposta.DataSource = vTabelaRetorno.DefaultView
                            lbMensagem.Text = "Processo Concluído!"
                            lbMensagem.ForeColor = Color.Blue
                            Me.Refresh()
                        End If

                    End If

                    ' Reached after either outcome of the Mensagem test, but not after the signing
                    ' exits. The Finally block repeats the deselection.
                    btnCancelarNF.Enabled = True
                    btnCancelarNF.Focus()
                    listaDados.SelectedItems.Clear()

                ElseIf vPrestadora = Enumeradores.Prestadora.ISS_ELETRONICO Then
                    ' ISS_ELETRONICO takes a typed reason only, with no code list, and sends the
                    ' request without signing. Val here yields numbers that are converted back to
                    ' text in vNUMEROLOTE and vNumeroNF, so "000045" becomes "45".
                    vNUMEROLOTE = Val(listaDados.SelectedItems(0).SubItems(5).Text)

                    vNumeroNF = Val(listaDados.SelectedItems(0).SubItems(7).Text)
                    vSerieNfse = Val(listaDados.SelectedItems(0).SubItems(1).Text).ToString

                    ' Painted before the reason dialog opens.
                    lbMensagem.Text = "Aguarde, cancelando NFS-e..."
                    lbMensagem.Refresh()

                    btnCancelarNF.Enabled = False
                    Dim cnpjPrestador As String = listaDados.Items(0).SubItems(9).Text
                    Dim MotivoCancelamentoNfse As String = ""

                    ' The typed reason is trimmed and stripped of accents. A blank reason leaves
                    ' Str empty, and the run ends at the File.Exists check.
                    FrmMotivoCancelaDSF.ShowDialog()
                    ' A reason made only of spaces is empty after Trim and ends the run at the
                    ' File.Exists check below.
                    MotivoCancelamentoNfse = RemoveAcentos(Trim(FrmMotivoCancelaDSF.txtMotivoCancelamento.Text))

                    If Not String.IsNullOrWhiteSpace(MotivoCancelamentoNfse) Then
                        ' The request is built from the number, the column 9 CNPJ read above and
                        ' the reason. No company code is passed.
                        Str = Integracoes.IssEletronico.CancelarNfSe(vNumeroNF, cnpjPrestador, MotivoCancelamentoNfse)
                    End If

                    If Not File.Exists(Str) Then
                        ' This exit clears the selection itself before Finally does the same.
                        lbMensagem.Text = "Processo Cancelado!"
                        lbMensagem.Refresh()
                        btnCancelarNF.Enabled = True
                        btnCancelarNF.Focus()
                        listaDados.SelectedItems.Clear()
                        Exit Sub
                    End If
                    ' Names both paths below; caminhoResposta pairs with the request by this name.
                    nomeArquivoCanc = Path.GetFileName(Str)

                    If Not String.IsNullOrWhiteSpace(Str) Then

                        ' Here caminho is always under PATH_Cancelamentos, without the
                        ' MunicipiosAjustadosBucket check. Nothing is written to caminho in this
                        ' branch; the request is neither signed nor re-saved.
                        caminho = PATH_Cancelamentos & nomeArquivoCanc
                        caminhoResposta = PATH_Respostas & nomeArquivoCanc

                        xmlCanc = New XmlDocument
                        xmlCanc.Load(Str)

                        ' When the transmit returns False, no failure message is shown. The label
                        ' is cleared below either way.
                        If Integracoes.IssEletronico.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho) Then
                            ' The parser gets vSerieNfse and two empty strings, with no month or
                            ' number. A Nothing result throws on DefaultView and reaches the outer
                            ' Catch.
                            Dim tabelaResposta As DataTable = Integracoes.IssEletronico.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, "", "")
                            gridResposta.DataSource = tabelaResposta.DefaultView
                        End If
                    End If

                    ' The label ends empty whether the transmit succeeded or not, so the grid is
                    ' the only sign of the result.
                    lbMensagem.Text = ""
                    lbMensagem.Refresh()
                    btnCancelarNF.Enabled = True
                    btnCancelarNF.Focus()
                    listaDados.SelectedItems.Clear()

                ElseIf vPrestadora = Enumeradores.Prestadora.DSF Or vPrestadora = Enumeradores.Prestadora.DSF_NEW Then

                    ' Read as in the other branches. vSerieNfse is read again later as raw text
                    ' for the response step.
                    vNumeroNF = Val(listaDados.SelectedItems(0).SubItems(7).Text).ToString
                    vSerieNfse = Val(listaDados.SelectedItems(0).SubItems(1).Text).ToString
                    VMES = listaDados.SelectedItems(0).SubItems(2).Text.Trim
                    vNUMEROLOTE = listaDados.SelectedItems(0).SubItems(5).Text.Trim

                    lbMensagem.Text = "Aguarde, cancelando NFS-e..."
                    lbMensagem.Refresh()

                    btnCancelarNF.Enabled = False
                    Dim cnpjPrestador As String = listaDados.Items(0).SubItems(9).Text
                    Dim MotivoCancelamentoNfse As String = ""

                    ' For Campinas the reason comes from FrmMotivoCancela as its description text,
                    ' without accent removal, and the GoTo skips the DSF reason form. Leaving the
                    ' Using block through GoTo still disposes f.
                    If vPrestadora = Enumeradores.Prestadora.DSF OrElse vPrestadora = Enumeradores.Prestadora.DSF_NEW Then
                        ' "CAMPINAS" must match Cidade exactly, case included. A Nothing Cidade
                        ' makes Equals throw, and the outer Catch reports it.
                        If dadosEmpresa.Cidade.Equals("CAMPINAS") Then
                            Using f As New FrmMotivoCancela
                                ' The form is left in list mode, so the user picks a code and the
                                ' description box supplies the reason that is sent.
                                f.ShowDialog()

                                ' Only the description is taken; the code picked in the list is
                                ' not sent for this city.
                                MotivoCancelamentoNfse = f.descricaoMotivoCancelamento.Trim
                                GoTo CONTEXTO
                            End Using
                        End If
                    End If

                    ' Every other city types the reason in FrmMotivoCancelaDSF.
                    FrmMotivoCancelaDSF.ShowDialog()
                    MotivoCancelamentoNfse = RemoveAcentos(Trim(FrmMotivoCancelaDSF.txtMotivoCancelamento.Text))

' Both reason sources meet here with MotivoCancelamentoNfse already set.
CONTEXTO:

                    If Not String.IsNullOrWhiteSpace(MotivoCancelamentoNfse) Then
                        ' Built from the number, the CNPJ and the reason. A blank reason leaves
                        ' Str empty and ends the run at the next check.
                        Str = Integracoes.Dsf.CancelarNfse(vNumeroNF, cnpjPrestador, MotivoCancelamentoNfse)
                    End If

                    If Not File.Exists(Str) Then
                        lbMensagem.Text = "Processo Cancelado!"
                        lbMensagem.Refresh()
                        btnCancelarNF.Enabled = True
                        btnCancelarNF.Focus()
                        listaDados.SelectedItems.Clear()
                        Exit Sub
                    End If

                    nomeArquivoCanc = Path.GetFileName(Str)

                    If Not String.IsNullOrWhiteSpace(Str) Then

                        ' DSF always signs the Lote element, regardless of vUsaCertificado and
                        ' vAssinarXmlCancelamento.
                        VerificarCertificado(certificado, btnCancelarNF)

                        xmlCanc = New XmlDocument
                        xmlCanc.Load(Str)
                        xmlSubstituta = Util.Assinatura.RemoverAssinaturas(xmlCanc.OuterXml)
                        ' The XML is passed through RemoverAssinaturas and then signed on "Lote",
                        ' using the certificado variable passed to VerificarCertificado above.
                        StrCanc = Util.Assinatura.AssinarXMLPorElemento(xmlSubstituta, certificado, "Lote", False)

                        ' vRESULTADO is set to False only on this path.
                        If StrCanc = String.Empty Then
                            ' vRESULTADO is not declared in this method, so this False remains
                            ' after the method returns.
                            vRESULTADO = False
                            lbMensagem.Text = ""
                            btnCancelarNF.Enabled = True
                            btnCancelarNF.Focus()
                            Exit Sub
                        End If

                        ' Always under PATH_Cancelamentos, with no MunicipiosAjustadosBucket
                        ' check, unlike the other branches that sign.
                        caminho = PATH_Cancelamentos & nomeArquivoCanc
                        caminhoResposta = PATH_Respostas & nomeArquivoCanc

                        ' Replaces the loaded document with the signed text before it is saved.
                        xmlCanc.LoadXml(StrCanc)
                        Try
                            Using writer As TextWriter = New StreamWriter(caminho, False, New UTF8Encoding(False))
                                xmlCanc.Save(writer)
                            End Using
                        Catch
                            Throw
                        End Try

                        If Integracoes.Dsf.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado) Then
                            ' On a successful transmit, vNFeCANCELAR receives the note number.
                            ' vSerieNfse is re-read as the raw text of column 1, so the response
                            ' step gets e.g. "001" instead of the "1" that Val produced above.
                            vNFeCANCELAR = vNumeroNF
                            vSerieNfse = listaDados.SelectedItems(0).SubItems(1).Text

                            ' vSERIE, which is not declared in this method, goes in the third
                            ' position. The raw series text goes in the fourth, before the number.
                            Dim tabelaResposta As DataTable = Integracoes.Dsf.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSERIE, vSerieNfse, vNumeroNF)
                            ' A Nothing table throws on DefaultView and reaches the outer Catch.
                            gridResposta.DataSource = tabelaResposta.DefaultView
                            lbMensagem.Text = ""
                            lbMensagem.Refresh()
                        Else
                            ' A failed transmit clears the label and shows no failure message.
                            lbMensagem.Text = ""
                            lbMensagem.Refresh()
                            btnCancelarNF.Enabled = True
                            btnCancelarNF.Focus()
                        End If
                    End If

                    ' Runs after either outcome of the transmit. The Finally block repeats these
                    ' steps.
                    btnCancelarNF.Enabled = True
                    btnCancelarNF.Focus()
                    listaDados.SelectedItems.Clear()

                ElseIf vPrestadora = Enumeradores.Prestadora.QUATRO_R OrElse vPrestadora = Enumeradores.Prestadora.ABACO OrElse vPrestadora = Enumeradores.Prestadora.ELOTECH_WS OrElse
                        vPrestadora = Enumeradores.Prestadora.RIO_BRANCO OrElse vPrestadora = Enumeradores.Prestadora.BH_WS OrElse vPrestadora = Enumeradores.Prestadora.COPLAN OrElse
                        vPrestadora = Enumeradores.Prestadora.COPLAN_V203 OrElse vPrestadora = Enumeradores.Prestadora.CONAM_WS OrElse vPrestadora = Enumeradores.Prestadora.DB_SELLER OrElse
                        vPrestadora = Enumeradores.Prestadora.EQUIPLANO OrElse vPrestadora = Enumeradores.Prestadora.ISSWEB_WS OrElse vPrestadora = Enumeradores.Prestadora.INFISC OrElse vPrestadora = Enumeradores.Prestadora.JOAO_PESSOA OrElse
                        vPrestadora = Enumeradores.Prestadora.LEXSOM OrElse vPrestadora = Enumeradores.Prestadora.GNOTA OrElse vPrestadora = Enumeradores.Prestadora.GEFISCO_WS OrElse
                        vPrestadora = Enumeradores.Prestadora.METROPOLIS_WEB OrElse vPrestadora = Enumeradores.Prestadora.PORTO_ALEGRE OrElse
                      (vPrestadora = Enumeradores.Prestadora.PRONIM_WS AndAlso Integracoes.PronimWs.UtilizaLayoutV2Superior) OrElse vPrestadora = Enumeradores.Prestadora.SAATRI OrElse vPrestadora = Enumeradores.Prestadora.SIL_TECNOLOGIA OrElse vPrestadora = Enumeradores.Prestadora.SIMPLISS OrElse
                      vPrestadora = Enumeradores.Prestadora.SYSTEM OrElse vPrestadora = Enumeradores.Prestadora.TIPLAN OrElse vPrestadora = Enumeradores.Prestadora.VITORIA_WS OrElse
                      vPrestadora = Enumeradores.Prestadora.WEBFISCO OrElse vPrestadora = Enumeradores.Prestadora.WEB_GOVERNO OrElse vPrestadora = Enumeradores.Prestadora.MODERNIZACAO_PUBLICA OrElse vPrestadora = Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.WEBISS_WS OrElse
                      vPrestadora = Enumeradores.Prestadora.SEMUT_WS OrElse vPrestadora = Enumeradores.Prestadora.ATENDE_NET OrElse vPrestadora = Enumeradores.Prestadora.IPM OrElse vPrestadora = Enumeradores.Prestadora.RECIFE OrElse vPrestadora = Enumeradores.Prestadora.ABASE OrElse vPrestadora = Enumeradores.Prestadora.SUPERNOVA OrElse vPrestadora = Enumeradores.Prestadora.PRIMAX Then

                    ' This group requires a cancellation code. Columns 13 to 17 carry the
                    ' municipality data used for the IBGE lookup and for the cmun sent by
                    ' CONAM_WS.
                    Dim codigoIbge As String = ""
                    ' Column 9 is sent by ELOTECH_WS, RIO_BRANCO and INFISC.
                    Dim cpfCnpjCancel As String = listaDados.SelectedItems(0).SubItems(9).Text
                    ' Column 13 goes unchanged, as cmun, to CONAM_WS only.
                    Dim cmun As String = listaDados.SelectedItems(0).SubItems(13).Text
                    ' Unlike the other groups, vSerieNfse and VMES keep the raw cell text here,
                    ' without Val or Trim. Only vNumeroNF is normalised.
                    vSerieNfse = listaDados.SelectedItems(0).SubItems(1).Text
                    VMES = listaDados.SelectedItems(0).SubItems(2).Text
                    ' CStr(Val(...)) turns "000123" into "123". ABACO and SAATRI convert this text
                    ' back to Integer.
                    vNumeroNF = CStr(Val(listaDados.SelectedItems(0).SubItems(7).Text))
                    vNUMEROLOTE = listaDados.SelectedItems(0).SubItems(5).Text

                    Try
                        ' Only three providers read the IBGE code from column 17. For the rest,
                        ' codigoIbge stays blank until the lookups below.
                        Select Case vPrestadora
                            ' ISSWEB_WS, SEMUT_WS and SUPERNOVA take the IBGE code straight from
                            ' column 17. For other providers, or when that cell is blank, the code
                            ' is looked up from columns 13/14 and then from 14/15. Lookup errors
                            ' are discarded and leave codigoIbge blank. Only ISSWEB_WS, SEMUT_WS
                            ' and SUPERNOVA send this value.
                            Case Enumeradores.Prestadora.ISSWEB_WS, Enumeradores.Prestadora.SEMUT_WS, Enumeradores.Prestadora.SUPERNOVA
                                codigoIbge = listaDados.SelectedItems(0).SubItems(17).Text
                        End Select
                        ' For example, when column 17 is blank for SEMUT_WS, the code comes from
                        ' the 13/14 lookup. The 14/15 pair is tried only if that lookup also
                        ' returns blank.
                        If String.IsNullOrWhiteSpace(codigoIbge) Then
                            codigoIbge = Municipio.ObtemCodigoIbge(listaDados.SelectedItems(0).SubItems(13).Text,
                                                                   listaDados.SelectedItems(0).SubItems(14).Text)
                            If String.IsNullOrWhiteSpace(codigoIbge) Then
                                codigoIbge = Municipio.ObtemCodigoIbge(listaDados.SelectedItems(0).SubItems(14).Text,
                                                                       listaDados.SelectedItems(0).SubItems(15).Text)
                            End If
                        End If
                    Catch
                    End Try

                    ' Painted before the reason dialog opens.
                    lbMensagem.Text = "Aguarde, cancelando Nfs-e..."
                    lbMensagem.ForeColor = Color.Red
                    btnCancelarNF.Enabled = False
                    Me.Refresh()

                    ' infCancelamento receives the trimmed code, or the typed text in free-text
                    ' mode. dscMotivoCancelamento receives the untrimmed description.
                    Dim infCancelamento As String = ""
                    Dim dscMotivoCancelamento As String = ""

                    ' frm is not in a Using block; it is disposed explicitly on both paths below.
                    Dim frm As New FrmMotivoCancela

                    ' These providers use the free-text reason. INFISC uses it except for the four
                    ' listed cities, matched by exact string equality with dadosEmpresa.Cidade.
                    ' SIL_TECNOLOGIA uses it only when not on version 2.03.
                    If vPrestadora = Enumeradores.Prestadora.EQUIPLANO OrElse
                       (vPrestadora = Enumeradores.Prestadora.SIL_TECNOLOGIA AndAlso Not Integracoes.SilTecnologia.UtilizaVersao203) OrElse
                        vPrestadora = Enumeradores.Prestadora.CONAM_WS OrElse
                       (vPrestadora = Enumeradores.Prestadora.INFISC AndAlso Not {"CAMPO BOM", "CAXIAS DO SUL", "CANOAS", "SAO BORJA"}.Contains(dadosEmpresa.Cidade)) OrElse
                        vPrestadora = Enumeradores.Prestadora.ATENDE_NET OrElse
                        vPrestadora = Enumeradores.Prestadora.IPM OrElse
                        vPrestadora = Enumeradores.Prestadora.WEBFISCO OrElse
                        vPrestadora = Enumeradores.Prestadora.PRIMAX Then
                        ' Set before ShowDialog because the form reads the flag only while
                        ' loading.
                        frm.motivoCancelamentoTextoLivre = True
                        frm.ShowDialog()
                    Else
                        ' In list mode the selected code becomes infCancelamento and the
                        ' description box becomes dscMotivoCancelamento.
                        frm.ShowDialog()
                    End If



                    ' dscMotivoCancelamento is only sent by TECNOS.
                    If frm.descricaoMotivoCancelamento <> String.Empty Then
                        ' Copied without trimming, unlike the code below.
                        dscMotivoCancelamento = frm.descricaoMotivoCancelamento
                    End If

                    If frm.codigoDescreveCancelamento <> String.Empty Then
                        infCancelamento = frm.codigoDescreveCancelamento.Trim
                        ' The form is disposed on both paths, after both fields have been copied.
                        frm.Dispose()
                    Else
                        frm.Dispose()
                    End If
                    ' Clearing the reference keeps the disposed form from being used later in this
                    ' method.
                    frm = Nothing

                    ' Every provider of this group needs a non-blank value from the dialog. The
                    ' message says "Motivo" for EQUIPLANO, SIL_TECNOLOGIA and TECNOS and "Código"
                    ' for the rest.
                    If String.IsNullOrWhiteSpace(infCancelamento) Then
                        ' This exit restores the cursor itself before the message box opens, since
                        ' Finally runs only after the box is closed.
                        listaDados.SelectedItems.Clear()
                        lbMensagem.Text = "Processo Cancelado!"
                        lbMensagem.ForeColor = Color.Red
                        Me.Refresh()
                        btnCancelarNF.Enabled = True
                        Me.Cursor = Cursors.Default
                        ' TECNOS gets the "Motivo" wording even though its dialog runs in list
                        ' mode.
                        If vPrestadora = Enumeradores.Prestadora.EQUIPLANO Or vPrestadora = Enumeradores.Prestadora.SIL_TECNOLOGIA Or vPrestadora = Enumeradores.Prestadora.TECNOS Then
                            MsgBox("Motivo do cancelamento não informado!", vbCritical, "Informação")
                        Else
                            MsgBox("Código do cancelamento não informado!", vbCritical, "Informação")
                        End If

                        Me.Refresh()
                        Exit Sub
                    End If

                    ' Each Case builds the request file from infCancelamento and returns its path
                    ' in Str. Some calls put the company code first and others the number, so
                    ' follow each signature.
                    Select Case vPrestadora
                        Case Enumeradores.Prestadora.QUATRO_R
                            Str = Integracoes.QuatroR.CancelarNfse(vNumeroNF, vCODEMPRESA, infCancelamento)

                        Case Enumeradores.Prestadora.ABACO
                            ' CInt accepts values only up to 2,147,483,647. A larger note number
                            ' raises OverflowException, which the outer Catch reports. The same
                            ' limit applies to SAATRI.
                            Str = Integracoes.Abaco.CancelarNfse(vCODEMPRESA, CInt(vNumeroNF), infCancelamento)

                        Case Enumeradores.Prestadora.ELOTECH_WS
                            ' ELOTECH_WS and RIO_BRANCO identify the provider by column 9 instead
                            ' of the company code.
                            Str = Integracoes.ElotechWs.CancelarNfse(cpfCnpjCancel, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.RIO_BRANCO
                            Str = Integracoes.RioBranco.CancelarNfse(cpfCnpjCancel, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.WEBFISCO
                            ' WEBFISCO and PRIMAX pass vSerieNfse, the raw text of column 1, where
                            ' most calls pass vNumeroNF.
                            Str = Integracoes.WebFisco.CancelarNfse(vSerieNfse, vCODEMPRESA, infCancelamento)

                        Case Enumeradores.Prestadora.BH_WS
                            Str = Integracoes.BhWs.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.COPLAN
                            ' COPLAN chooses between the 2.02 layout and the older one by
                            ' CoplanV202.UtilizaLayoutV202. The transmit and response steps below
                            ' test the same flag, so all three must pick the same integration.
                            If Integracoes.CoplanV202.UtilizaLayoutV202 Then
                                Str = Integracoes.CoplanV202.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)
                            Else
                                Str = Integracoes.Coplan.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)
                            End If

                        Case Enumeradores.Prestadora.COPLAN_V203
                            ' COPLAN_V203 is a separate provider value and needs no layout flag.
                            Str = Integracoes.CoplanV203.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.CONAM_WS
                            ' CONAM_WS gets VMES in two argument positions and cmun from column
                            ' 13.
                            Str = Integracoes.ConamWs.CancelarNfse(vCODEMPRESA, vSerieNfse, vNumeroNF, VMES, VMES, infCancelamento, cmun)

                        Case Enumeradores.Prestadora.DB_SELLER
                            Str = Integracoes.DbSeller.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.EQUIPLANO
                            Str = Integracoes.Equiplano.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.INFISC
                            ' INFISC builds its request with PedCancelaNfSe and the column 9
                            ' document.
                            Str = Integracoes.Infisc.PedCancelaNfSe(vCODEMPRESA, vNumeroNF, cpfCnpjCancel, infCancelamento)

                        Case Enumeradores.Prestadora.ISSWEB_WS
                            ' ISSWEB_WS, SEMUT_WS and SUPERNOVA send codigoIbge, which stays blank
                            ' if every lookup failed.
                            Str = Integracoes.IssWebWs.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento, codigoIbge)

                        Case Enumeradores.Prestadora.JOAO_PESSOA
                            Str = Integracoes.JoaoPessoa.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.GEFISCO_WS
                            Str = Integracoes.GefiscoWs.CancelarNfse(vNumeroNF, vCODEMPRESA, infCancelamento)

                        Case Enumeradores.Prestadora.GNOTA
                            Str = Integracoes.Gnota.CancelarNfse(vNumeroNF, vCODEMPRESA, infCancelamento)

                        Case Enumeradores.Prestadora.LEXSOM
                            Str = Integracoes.Lexsom.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.METROPOLIS_WEB
                            Str = Integracoes.MetropolisWeb.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.PORTO_ALEGRE
                            Str = Integracoes.PortoAlegre.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.PRONIM_WS
                            ' PRONIM_WS on the newer layout sends the chosen code where the older
                            ' layout passes "".
                            Str = Integracoes.PronimWs.CancelarNfse(vNumeroNF, vCODEMPRESA, infCancelamento)

                        Case Enumeradores.Prestadora.SAATRI
                            Str = Integracoes.Saatri.CancelarNfse(vCODEMPRESA, CInt(vNumeroNF), infCancelamento)

                        Case Enumeradores.Prestadora.SIL_TECNOLOGIA
                            ' SIL_TECNOLOGIA gets free text unless UtilizaVersao203 is True, in
                            ' which case it gets the list code.
                            Str = Integracoes.SilTecnologia.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.SIMPLISS
                            Str = Integracoes.SimplIss.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.SYSTEM
                            Str = Integracoes.SystemWs.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.TIPLAN
                            Str = Integracoes.Tiplan.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.VITORIA_WS
                            Str = Integracoes.VitoriaWs.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.WEB_GOVERNO
                            Str = Integracoes.WebGoverno.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                            Str = Integracoes.ModernizacaoPublica.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.WEBISS_WS
                            Str = Integracoes.WebIssWs.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.TECNOS
                            ' TECNOS is the only call here that also takes the description.
                            Str = Integracoes.Tecnos.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento, dscMotivoCancelamento)

                        Case Enumeradores.Prestadora.SEMUT_WS
                            Str = Integracoes.SemutWs.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento, codigoIbge)

                        Case Enumeradores.Prestadora.RECIFE
                            Str = Integracoes.Recife.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.ABASE
                            Str = Integracoes.Abase.CancelarNfseEnvio(vCODEMPRESA, vNumeroNF, infCancelamento)

                        Case Enumeradores.Prestadora.ATENDE_NET
                            ' ATENDE_NET and IPM build the request from the stored note record,
                            ' not from the list row. The lookup for the company, VMES and
                            ' vSerieNfse (given as both bounds) must return exactly one note. Zero
                            ' matches or several matches end the process with a message.
                            Dim listaDeNotas As List(Of NotaDados) = NotaDados.listarNotas(vCODEMPRESA,
                                                                                           VMES,
                                                                                           vSerieNfse,
                                                                                           vSerieNfse,
                                                                                           codigosTributacao,
                                                                                           String.Empty,
                                                                                           False,
                                                                                           False,
                                                                                           True,
                                                                                           True)
                            ' Exactly one note must match. Zero matches and duplicate RPS numbers
                            ' end the run the same way.
                            If listaDeNotas.Count = 1 Then
                                Str = Integracoes.AtendeNet.CancelarNfse(listaDeNotas(0), vNumeroNF, infCancelamento)
                            Else
                                ' This exit leaves "Processo Cancelado!" in the label. Finally
                                ' restores the cursor and the button.
                                lbMensagem.Text = "Processo Cancelado!"
                                MsgBox(String.Format("A NFSe não está mais disponível para o cancelamento, ou existe mais de um RPS com o mesmo número.{0}{1}Por favor, verifique!", vbCrLf, vbCrLf), vbCritical, "Informação")
                                Exit Sub
                            End If
                        Case Enumeradores.Prestadora.IPM
                            ' Same lookup and same arguments as ATENDE_NET.
                            Dim listaDeNotas As List(Of NotaDados) = NotaDados.listarNotas(vCODEMPRESA,
                                                                                           VMES,
                                                                                           vSerieNfse,
                                                                                           vSerieNfse,
                                                                                           codigosTributacao,
                                                                                           String.Empty,
                                                                                           False,
                                                                                           False,
                                                                                           True,
                                                                                           True)
                            If listaDeNotas.Count = 1 Then
                                Str = Integracoes.Ipm.CancelarNfse(listaDeNotas(0), vNumeroNF, infCancelamento)
                            Else
                                lbMensagem.Text = "Processo Cancelado!"
                                MsgBox(String.Format("A NFSe não está mais disponível para o cancelamento, ou existe mais de um RPS com o mesmo número.{0}{1}Por favor, verifique!", vbCrLf, vbCrLf), vbCritical, "Informação")
                                Exit Sub
                            End If
                        Case Enumeradores.Prestadora.SUPERNOVA
                            Str = Integracoes.Supernova.CancelarNfse(vCODEMPRESA, vNumeroNF, infCancelamento, codigoIbge)
                        Case Enumeradores.Prestadora.PRIMAX
                            Str = Integracoes.Primax.CancelarNfse(vSerieNfse, vCODEMPRESA, infCancelamento)
                    End Select

                    ' Path.GetFileName of an empty Str gives an empty name. These paths only mean
                    ' something after the File.Exists check below passes.
                    caminho = If(MunicipiosAjustadosBucket(), Str, PATH_Cancelamentos & Path.GetFileName(Str))
                    ' Pairs the response with the request by file name.
                    caminhoResposta = PATH_Respostas & Path.GetFileName(Str)


                    If Not File.Exists(Str) Then
                        ' This exit restores the cursor itself, like the blank-code exit above.
                        lbMensagem.Text = "Processo Cancelado!"
                        lbMensagem.ForeColor = Color.Red
                        listaDados.SelectedItems.Clear()
                        btnCancelarNF.Enabled = True
                        btnCancelarNF.Focus()
                        Me.Refresh()
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If

                    nomeArquivoCanc = Path.GetFileName(Str)

                    If vUsaCertificado Then

                        If VerificarCertificado(certificado, btnCancelarNF) = False Then Exit Sub

                        If vAssinarXmlCancelamento Then
                            xmlCanc = New XmlDocument
                            xmlCanc.Load(Str)
                            xmlSubstituta = Util.Assinatura.RemoverAssinaturas(xmlCanc.OuterXml)
                            ' The same Assinar call as in the first group. The element is chosen
                            ' inside Assinar from the provider.
                            StrCanc = Util.Assinatura.Assinar(xmlSubstituta, certificado, vPrestadora, "CancelarNfse", 0)
                        Else
                            xmlCanc = New XmlDocument
                            xmlCanc.Load(Str)
                            StrCanc = xmlCanc.OuterXml
                        End If

                    Else
                        xmlCanc = New XmlDocument
                        xmlCanc.Load(Str)
                        StrCanc = xmlCanc.OuterXml
                    End If

                    ' Replaces the document with StrCanc, so the file saved below holds the signed
                    ' text whenever signing ran.
                    xmlCanc.LoadXml(StrCanc)

                    Try
                        ' Overwrites any existing file at caminho, using UTF-8 without a
                        ' byte-order mark.
                        Using writer As TextWriter = New StreamWriter(caminho, False, New UTF8Encoding(False))
                            xmlCanc.Save(writer)
                        End Using
                    Catch
                        Throw
                    End Try

                    ' SAATRI also rewrites the generated file with StrCanc minus the exact
                    ' declaration text <?xml version="1.0" encoding="utf-8"?>. The match is
                    ' case-sensitive and quote-sensitive, so a declaration written any other way
                    ' stays in place. The rewritten file is the one transmitted only when caminho
                    ' equals Str, i.e. when MunicipiosAjustadosBucket() is True. Otherwise the
                    ' copy saved above under PATH_Cancelamentos, declaration included, is what
                    ' gets sent.
                    If vPrestadora = Enumeradores.Prestadora.SAATRI Then
                        Try
                            ' The generated file is deleted and rewritten, and StrCanc changes
                            ' without the declaration.
                            If File.Exists(Str) Then File.Delete(Str)
                            ' StreamWriter(path) writes UTF-8 without a byte-order mark.
                            Dim writer As New StreamWriter(Str)
                            StrCanc = StrCanc.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", "")
                            writer.Write(StrCanc)
                            writer.Flush()
                            writer.Close()
                        Catch ex As Exception
                            ' The message names "btnCancelarNF" as its source.
                            MsgBox(GetExceptionInfo(ex, "btnCancelarNF"), vbCritical, "Erro")
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            btnCancelar.Enabled = True
                            btnCancelar.Focus()
                            Me.Refresh()
                            Exit Sub
                        End Try
                    End If

                    ' The number shows without padding, e.g. "Aguarde, cancelando a NFS-e 123...".
                    lbMensagem.Text = "Aguarde, cancelando a NFS-e " + vNumeroNF + "..."
                    lbMensagem.ForeColor = Color.Red
                    txtValidacao.Visible = False
                    txtValidacao.SendToBack()
                    Me.Refresh()

                    ' numeroNota starts empty and is passed to the SIL_TECNOLOGIA, ATENDE_NET and
                    ' IPM transmit calls, and then to their response processing.
                    Dim retorno = False
                    Dim numeroNota As String = ""

                    Select Case vPrestadora
                        Case Enumeradores.Prestadora.QUATRO_R
                            retorno = Integracoes.QuatroR.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.ABACO
                            retorno = Integracoes.Abaco.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.BH_WS
                            retorno = Integracoes.BhWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.COPLAN
                            If Integracoes.CoplanV202.UtilizaLayoutV202 Then
                                retorno = Integracoes.CoplanV202.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            Else
                                retorno = Integracoes.Coplan.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                            End If
                        Case Enumeradores.Prestadora.COPLAN_V203
                            retorno = Integracoes.CoplanV203.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.CONAM_WS
                            ' CONAM_WS also passes the raw series text after the certificate.
                            retorno = Integracoes.ConamWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, vSerieNfse)
                        Case Enumeradores.Prestadora.DB_SELLER
                            retorno = Integracoes.DbSeller.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.EQUIPLANO
                            retorno = Integracoes.Equiplano.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.ELOTECH_WS
                            retorno = Integracoes.ElotechWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.RIO_BRANCO
                            retorno = Integracoes.RioBranco.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.WEBFISCO
                            ' WEBFISCO, GEFISCO_WS, SAATRI and PRIMAX are sent without the
                            ' certificate. INFISC and SIMPLISS pass Nothing in its place.
                            retorno = Integracoes.WebFisco.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                        Case Enumeradores.Prestadora.INFISC
                            retorno = Integracoes.Infisc.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, Nothing)
                        Case Enumeradores.Prestadora.ISSWEB_WS
                            retorno = Integracoes.IssWebWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.JOAO_PESSOA
                            retorno = Integracoes.JoaoPessoa.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.LEXSOM
                            retorno = Integracoes.Lexsom.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.GNOTA
                            retorno = Integracoes.Gnota.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.GEFISCO_WS
                            retorno = Integracoes.GefiscoWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                        Case Enumeradores.Prestadora.METROPOLIS_WEB
                            retorno = Integracoes.MetropolisWeb.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.PORTO_ALEGRE
                            retorno = Integracoes.PortoAlegre.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.PRONIM_WS
                            retorno = Integracoes.PronimWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.SAATRI
                            retorno = Integracoes.Saatri.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                        Case Enumeradores.Prestadora.SIL_TECNOLOGIA
                            ' SIL_TECNOLOGIA passes the empty numeroNota and two empty strings
                            ' after the certificate.
                            retorno = Integracoes.SilTecnologia.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, numeroNota, "", "")
                        Case Enumeradores.Prestadora.SIMPLISS
                            retorno = Integracoes.SimplIss.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, Nothing)
                        Case Enumeradores.Prestadora.SYSTEM
                            retorno = Integracoes.SystemWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.TECNOS
                            ' TECNOS, SEMUT_WS and SUPERNOVA take an extra True as their last
                            ' argument.
                            retorno = Integracoes.Tecnos.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                        Case Enumeradores.Prestadora.TIPLAN
                            retorno = Integracoes.Tiplan.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.VITORIA_WS
                            retorno = Integracoes.VitoriaWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.WEB_GOVERNO
                            retorno = Integracoes.WebGoverno.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                            retorno = Integracoes.ModernizacaoPublica.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.WEBISS_WS
                            retorno = Integracoes.WebIssWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.SEMUT_WS
                            retorno = Integracoes.SemutWs.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                        Case Enumeradores.Prestadora.RECIFE
                            retorno = Integracoes.Recife.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.ATENDE_NET
                            ' ATENDE_NET and IPM take numeroNota where the others take the
                            ' certificate.
                            retorno = Integracoes.AtendeNet.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, numeroNota)
                        Case Enumeradores.Prestadora.IPM
                            retorno = Integracoes.Ipm.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, numeroNota)
                        Case Enumeradores.Prestadora.ABASE
                            retorno = Integracoes.Abase.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado)
                        Case Enumeradores.Prestadora.SUPERNOVA
                            retorno = Integracoes.Supernova.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho, certificado, True)
                        Case Enumeradores.Prestadora.PRIMAX
                            retorno = Integracoes.Primax.TransmitirServicos(Enumeradores.Servicos.CancelarNfse, caminho)
                    End Select

                    ' A False from the transmitter ends the run before any response file is read.
                    If Not retorno Then
                        lbMensagem.Text = "Não foi possível cancelar a NFS-e!"
                        lbMensagem.ForeColor = Color.Red
                        btnCancelarNF.Enabled = True
                        btnCancelarNF.Focus()
                        Me.Refresh()
                        Exit Sub
                    End If


                    lbMensagem.Text = "Aguarde, processando resposta da prefeitura..."
                    lbMensagem.ForeColor = Color.Red
                    Me.Refresh()

                    ' Each Case parses the response into the grid table. Argument order varies, so
                    ' match each integration's signature.
                    Select Case vPrestadora
                        Case Enumeradores.Prestadora.QUATRO_R
                            vTabelaRetorno = Integracoes.QuatroR.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.ABACO
                            vTabelaRetorno = Integracoes.Abaco.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.BH_WS
                            ' BH_WS, CONAM_WS, DB_SELLER, INFISC, JOAO_PESSOA, LEXSOM,
                            ' METROPOLIS_WEB, PORTO_ALEGRE, SIMPLISS and TIPLAN take VMES before
                            ' vSerieNfse.
                            vTabelaRetorno = Integracoes.BhWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.COPLAN
                            If Integracoes.CoplanV202.UtilizaLayoutV202 Then
                                vTabelaRetorno = Integracoes.CoplanV202.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            Else
                                vTabelaRetorno = Integracoes.Coplan.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                            End If
                        Case Enumeradores.Prestadora.COPLAN_V203
                            vTabelaRetorno = Integracoes.CoplanV203.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.CONAM_WS
                            vTabelaRetorno = Integracoes.ConamWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.DB_SELLER
                            vTabelaRetorno = Integracoes.DbSeller.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.EQUIPLANO
                            ' EQUIPLANO's parser takes no month, only series and number.
                            vTabelaRetorno = Integracoes.Equiplano.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.ELOTECH_WS
                            ' ELOTECH_WS and RIO_BRANCO take no month and add an empty string at
                            ' the end.
                            vTabelaRetorno = Integracoes.ElotechWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, vNumeroNF, "")
                        Case Enumeradores.Prestadora.RIO_BRANCO
                            vTabelaRetorno = Integracoes.RioBranco.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, vNumeroNF, "")
                        Case Enumeradores.Prestadora.WEBFISCO
                            vTabelaRetorno = Integracoes.WebFisco.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.INFISC
                            vTabelaRetorno = Integracoes.Infisc.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.ISSWEB_WS
                            vTabelaRetorno = Integracoes.IssWebWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.JOAO_PESSOA
                            vTabelaRetorno = Integracoes.JoaoPessoa.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.LEXSOM
                            vTabelaRetorno = Integracoes.Lexsom.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.GNOTA
                            vTabelaRetorno = Integracoes.Gnota.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.GEFISCO_WS
                            vTabelaRetorno = Integracoes.GefiscoWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.METROPOLIS_WEB
                            vTabelaRetorno = Integracoes.MetropolisWeb.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.PORTO_ALEGRE
                            vTabelaRetorno = Integracoes.PortoAlegre.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.PRONIM_WS
                            vTabelaRetorno = Integracoes.PronimWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.SAATRI
                            vTabelaRetorno = Integracoes.Saatri.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.SIL_TECNOLOGIA
                            ' SIL_TECNOLOGIA puts numeroNota third and the series last, after VMES
                            ' and the number.
                            vTabelaRetorno = Integracoes.SilTecnologia.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, numeroNota, VMES, vNumeroNF, vSerieNfse)
                        Case Enumeradores.Prestadora.SIMPLISS
                            vTabelaRetorno = Integracoes.SimplIss.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.SYSTEM
                            vTabelaRetorno = Integracoes.SystemWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.TECNOS
                            vTabelaRetorno = Integracoes.Tecnos.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.TIPLAN
                            vTabelaRetorno = Integracoes.Tiplan.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, VMES, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.VITORIA_WS
                            vTabelaRetorno = Integracoes.VitoriaWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.WEB_GOVERNO
                            vTabelaRetorno = Integracoes.WebGoverno.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                            vTabelaRetorno = Integracoes.ModernizacaoPublica.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.WEBISS_WS
                            vTabelaRetorno = Integracoes.WebIssWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.SEMUT_WS
                            vTabelaRetorno = Integracoes.SemutWs.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.RECIFE
                            ' RECIFE reads its response from PATHTEMP_Resposta instead of
                            ' caminhoResposta.
                            vTabelaRetorno = Integracoes.Recife.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, PATHTEMP_Resposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.ATENDE_NET
                            ' ATENDE_NET takes numeroNota, an empty string, the series and the
                            ' number.
                            vTabelaRetorno = Integracoes.AtendeNet.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, numeroNota, String.Empty, vSerieNfse, vNumeroNF)
                        Case Enumeradores.Prestadora.IPM
                            ' IPM takes numeroNota, VMES, the series, an empty string and the
                            ' number.
                            vTabelaRetorno = Integracoes.Ipm.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, numeroNota, VMES, vSerieNfse, String.Empty, vNumeroNF)
                        Case Enumeradores.Prestadora.ABASE
                            vTabelaRetorno = Integracoes.Abase.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.SUPERNOVA
                            vTabelaRetorno = Integracoes.Supernova.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                        Case Enumeradores.Prestadora.PRIMAX
                            vTabelaRetorno = Integracoes.Primax.ProcessarRespostas(Enumeradores.Servicos.CancelarNfse, caminhoResposta, vSerieNfse, VMES, vNumeroNF)
                    End Select

                    ' As in the first group, success is shown whenever the transmit returned True,
                    ' without inspecting the rows of the returned table.
                    lbMensagem.Text = "Processo Concluído!"
                    lbMensagem.ForeColor = Color.Blue
                    ' A Nothing table throws on DefaultView and reaches the outer Catch.
                    gridResposta.DataSource = vTabelaRetorno.DefaultView
                    btnCancelarNF.Enabled = True
                    btnCancelarNF.Focus()
                    listaDados.SelectedItems.Clear()
                    Me.Refresh()

                End If

            End If


        Catch ex As Exception

            ' Any exception from the steps above ends here, including failed casts of cell text,
            ' XML load errors and overflow in CInt. The message names "btnCancelarNF_Click" as its
            ' source.
            lbMensagem.Text = ""
            ' The wait cursor is reset only in Finally, so it stays set while this message box is
            ' open.
            listaDados.SelectedItems.Clear()
            btnCancelarNF.Enabled = True
            ' The error box uses the information style and the "Atenção" title.
            MsgBox(ServiceNFSe.Util.Funcoes.GetExceptionInfo(ex, "btnCancelarNF_Click"), vbInformation, "Atenção")

        Finally

            ' Runs after every exit inside the Try, including the early Exit Sub calls, so the
            ' cursor and the button are always restored.
            Me.Cursor = Cursors.Default
            ' Repeating these steps here covers the exits that skipped them, including the Catch
            ' above.
            listaDados.SelectedItems.Clear()
            btnCancelarNF.Enabled = True
            Me.Refresh()

        End Try

    End Sub

#End Region

End Class
End Namespace
