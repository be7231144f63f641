' Builds ABRASF 2.03 XML requests for one NFS-e web service, sends them inside a SOAP envelope,
' and turns the replies into DataTables and database updates. GerarXml and the query, cancel and
' substitution builders each write a request file and return its path. TransmitirServicos posts a
' file named by pathArquivoAssinado and saves the reply under PATH_Respostas with the same file
' name, which is the file ProcessarResposta reads. Lot number, note range, series and protocol
' come from shared variables (vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vPROTOCOLO), and
' ProcessarResposta overwrites vNUMEROLOTE and vPROTOCOLO, so values from an earlier call carry
' into later ones.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Models.LoteRps
Imports ServiceNFSe.Util

Namespace Integracoes
Public Class Etheriumtech

    ''' <summary>
    ''' Calls the shared ABRASF lot generator with the fixed flag set used for this provider:
    ''' version "2.03", the ABRASF namespace, and the IE and rate settings from dadosConfigurador.
    ''' The lot number always comes from vNUMEROLOTE, whether the list holds the whole batch or a
    ''' single note.
    ''' </summary>
    Private Shared Sub MontarXml(listaNotas As List(Of NotaDados), path As String)
        'Se for de serv para Tomador (Cidades que deve-se repitir os dados do tomador no elemento intermediáario)
        PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, vNUMEROLOTE, path, True, "http://www.abrasf.org.br/nfse.xsd", "2.03",
                                                                         True, True, Nothing, True, False, True,
                                                                         dadosConfigurador.EnviarIE, False, False,
                                                                         dadosConfigurador.AliquotaEtheriumtech, False, False, False)
    End Sub

    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
        ' The path is built from the shared lot, note range, series and company, and it is the
        ' value returned on success.
        Dim path = RetornaPathPorServico(Servicos.EnviarLoteRpsSincrono, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
        Try
            ' The full batch file is written first; the loop below then writes one file per note.
            MontarXml(listaNotas, path)
            ' Each note gets its own temporary file in the application folder, named from its RPS
            ' number and series (RPS 15, series A gives TempEtheriumtech15_A.xml). GravarXmlRps
            ' stores it against the company and lot, and the file is then deleted.
            listaNotas.ForEach(Sub(x)
                                   Dim pathGerado = $"{Application.StartupPath}\TempEtheriumtech{x.NumeroRps}_{x.SerieRps}.xml"
                                   MontarXml(New List(Of NotaDados) From {x}, pathGerado)
                                   GravarXmlRps(pathGerado, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(pathGerado)
                               End Sub)
        Catch ex As Exception
            ' Any failure ends the SQL transaction, shows the error and returns an empty string,
            ' so callers can tell failure from a real path.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml Etheriumtech"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Returns True when a reply was received and saved. It also returns True from the catch
    ''' whenever some reply text came back, even if that text could not be parsed as XML.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean
        Dim arquivoRetorno As String = String.Empty
        Dim xmlDocument As New XmlDocument
        ' The reply keeps the request's file name, so ProcessarResposta can be pointed at
        ' PATH_Respostas plus that same name.
        Dim pathSalvarResposta As String = PATH_Respostas & Path.GetFileName(pathArquivoAssinado)
        Dim metodoWebService As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)
        Dim cabecalho As String = PadraoAbrasf.RetornarCabecalho("2.03")
        Try
            xmlDocument.Load(pathArquivoAssinado)
            ' The header goes in nfseCabecMsg and the request XML goes as CDATA in nfseDadosMsg.
            ' Only the exact text <?xml version="1.0" encoding="utf-8"?> is stripped, so a
            ' declaration written differently stays inside the CDATA.
            Dim xmlSOAP As String = $"<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                                    <Body>
                                        <{metodoWebService}Request xmlns=""https://abrasftaubate.meumunicipio.online/ws/nfs"">
                                            <nfseCabecMsg><![CDATA[{cabecalho}]]></nfseCabecMsg>
                                            <nfseDadosMsg><![CDATA[{xmlDocument.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", String.Empty)}]]></nfseDadosMsg>
                                        </{metodoWebService}Request>
                                    </Body>
                                </Envelope>"
            ' The SOAP action is "nfs#" followed by the method name, so a method M is sent as
            ' nfs#M.
            Dim acao = $"nfs#{metodoWebService}"
            ' "?wsdl" is removed because the configured address may point at the service
            ' description, while the post must go to the endpoint itself.
            Dim url As String = dadosConfigurador.UrlWebService.Replace("?wsdl", String.Empty)
            ' On success the request helper fills arquivoRetorno with the raw reply, which the
            ' following steps clean up before saving.
            If RequisicaoWebServiceRestSharp(servico, acao, url, xmlSOAP, arquivoRetorno, certificado, False, Encoding.UTF8, True, False, False, False, Nothing, "") Then
                ' Doubled quotes are collapsed first, which also turns URI="" into URI=". The
                ' second Replace puts the empty pair back: URI="" becomes URI=" and then URI=""
                ' again.
                arquivoRetorno = arquivoRetorno.Replace("""""", """").Replace("URI=""", "URI=""""")
                arquivoRetorno = NormalizaXml(arquivoRetorno, True, False)
                xmlDocument.LoadXml(arquivoRetorno)
                xmlDocument.Save(pathSalvarResposta)
                Return True
            End If
        Catch ex As Exception
            ' If the reply text arrived but parsing or saving threw, it is written through
            ' GravarRetornoWsXmlPadrao using the ABRASF message element names. This branch returns
            ' True without ending the SQL transaction.
            If Not String.IsNullOrWhiteSpace(arquivoRetorno) Then
                GravarRetornoWsXmlPadrao(servico, arquivoRetorno, pathSalvarResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            End If
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "TransmitirServicos Etheriumtech"), MsgBoxStyle.Information, "Atenção")
        End Try

        ' Reached when the request helper returns False without throwing.
        Return False
    End Function

    ''' <summary>
    ''' Reads the saved reply into a DataSet and decides between three cases: error messages,
    ''' lot-received, or issued/cancelled notes. It builds one result row per message or note and
    ''' updates RPS and lot records along the way. On an exception, the table is returned with
    ''' whatever rows were already added.
    ''' </summary>
    Public Shared Function ProcessarResposta(servico As Servicos, pathArquivoResposta As String, Optional numeroRps As String = "", Optional serie As String = "", Optional numeroNFse As String = "") As DataTable
        Dim dtRetorno As New DataTable
        Try
            Using dsRetorno As New DataSet
                dsRetorno.ReadXml(pathArquivoResposta)
                ' Any MensagemRetorno table marks an error, except for cancellation, where only
                ' the absence of Confirmacao counts as an error.
                Dim retornoErro As Boolean = dsRetorno.Tables.Contains("MensagemRetorno")
                If servico.Equals(Servicos.CancelarNfse) Then retornoErro = Not dsRetorno.Tables.Contains("Confirmacao")
                ' The column set depends on both the service and the error flag, so the later
                ' column checks only add what is still missing.
                Funcoes.CriarColunasDataTable(dtRetorno, RetornarColunasDataTable(servico, retornoErro, False))
                If retornoErro Then
                    Dim xMotivoRejeicao As String = String.Empty
                    ' contErro is the last row index, not a count; a reply with three messages
                    ' gives 2.
                    Dim contErro = dsRetorno.Tables("MensagemRetorno").Rows.Count - 1
                    For i = 0 To contErro
                        Dim newRow As DataRow = dtRetorno.NewRow
                        newRow.Item("NumeroLote") = vNUMEROLOTE
                        newRow.Item("Situacao") = "Processado com erro"
                        newRow.Item("Protocolo") = ""
                        newRow.Item("Codigo") = retornarCampoXml(dsRetorno, "MensagemRetorno", i, "Codigo", False)
                        newRow.Item("Mensagem") = retornarCampoXml(dsRetorno, "MensagemRetorno", i, "Mensagem", False)
                        newRow.Item("Correcao") = retornarCampoXml(dsRetorno, "MensagemRetorno", i, "Correcao", False)
                        ' Messages accumulate as "Codigo: Mensagem - Correcao;", so two messages
                        ' give "E1: A - B;E2: C - D;".
                        xMotivoRejeicao += $"{newRow.Item("Codigo")}: {newRow.Item("Mensagem")} - {newRow.Item("Correcao")};"
                        ' The test runs on the accumulated text. Once an E79 message appears
                        ' during a cancellation, that row and every later one mark the RPS
                        ' cancelled and blank Situacao, and the lot update at the last index is
                        ' skipped.
                        If servico.Equals(Servicos.CancelarNfse) AndAlso xMotivoRejeicao.Contains("E79") Then
                            AtualizarRpsCancelado(Date.Now, numeroRps, numeroNFse, "", "")
                            newRow.Item("Situacao") = String.Empty
                        ElseIf i = contErro Then
                            ' Trimming drops separators left by empty fields at either end, so
                            ' "E1: A - ;" becomes "E1: A".
                            xMotivoRejeicao = xMotivoRejeicao.Trim(" "c, ":"c, "-"c, ";"c)
                            ' The lot is updated once, on the last message, with the full joined
                            ' rejection text.
                            UPDATE_EnviosLoteRps(newRow.Item("NumeroLote"), Now, newRow.Item("Protocolo"), newRow.Item("Situacao"), xMotivoRejeicao, False)
                        End If
                        dtRetorno.Rows.Add(newRow)
                    Next
                ElseIf servico.Equals(Servicos.EnviarLoteRps) OrElse
                        (servico.Equals(Servicos.EnviarLoteRpsSincrono) AndAlso Not dsRetorno.Tables.Contains("InfNfse")) Then
                    ' An asynchronous send, or a synchronous send with no InfNfse, only confirms
                    ' receipt. The protocol is kept in vPROTOCOLO for a later ConsultarLoteRps.
                    Dim dataRecebimento As String = ""
                    If Not dtRetorno.Columns.Contains("NumeroLote") Then dtRetorno.Columns.Add("NumeroLote", GetType(String))
                    If Not dtRetorno.Columns.Contains("Situacao") Then dtRetorno.Columns.Add("Situacao", GetType(String))
                    If Not dtRetorno.Columns.Contains("Protocolo") Then dtRetorno.Columns.Add("Protocolo", GetType(String))
                    If Not dtRetorno.Columns.Contains("DataRecebimento") Then dtRetorno.Columns.Add("DataRecebimento", GetType(String))
                    vPROTOCOLO = retornarCampoXml(dsRetorno, "EnviarLoteRpsResposta", 0, "Protocolo", False)
                    ' Every "T" is replaced, so a yyyy-MM-ddTHH:mm:ss value becomes yyyy-MM-dd
                    ' HH:mm:ss.
                    dataRecebimento = retornarCampoXml(dsRetorno, "EnviarLoteRpsResposta", 0, "DataRecebimento", False).Replace("T", " ")
                    Dim newRow As DataRow = dtRetorno.NewRow
                    newRow.Item("NumeroLote") = vNUMEROLOTE
                    newRow.Item("Situacao") = "Enviado"
                    newRow.Item("Protocolo") = vPROTOCOLO
                    newRow.Item("DataRecebimento") = dataRecebimento
                    dtRetorno.Rows.Add(newRow)
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "Enviado", String.Empty, False)
                Else
                    Select Case servico
                        Case Servicos.EnviarLoteRpsSincrono, Servicos.ConsultarLoteRps, Servicos.ConsultarNfsePorRps, Servicos.ConsultarNfse
                            ' One result row is built per InfNfse row; if that table is missing,
                            ' the exception is caught below.
                            Dim contNFSe = dsRetorno.Tables("InfNfse").Rows.Count
                            For i = 0 To contNFSe - 1
                                Dim newRowNota As DataRow = dtRetorno.NewRow
                                Dim dataEmissao As New Date
                                ' An emission date that cannot be parsed falls back to the current
                                ' time, which then also sets Competencia.
                                dataEmissao = If(Date.TryParse(retornarCampoXml(dsRetorno, "InfNfse", i, "DataEmissao", False), dataEmissao), dataEmissao, Now)
                                If servico = Servicos.EnviarLoteRpsSincrono Then
                                    ' For a synchronous send, the lot and protocol come from the
                                    ' reply and overwrite the shared values. Row 0 is read every
                                    ' time, so all notes share them.
                                    vNUMEROLOTE = retornarCampoXml(dsRetorno, "EnviarLoteRpsSincronoResposta", 0, "NumeroLote", False)
                                    vPROTOCOLO = retornarCampoXml(dsRetorno, "EnviarLoteRpsSincronoResposta", 0, "Protocolo", False)
                                End If
                                newRowNota.Item("NumeroLote") = vNUMEROLOTE
                                Dim nRPS As String = retornarCampoXml(dsRetorno, "IdentificacaoRps", i, "Numero", False)
                                ' Number and series fall back to the caller's arguments when the
                                ' reply carries no IdentificacaoRps for this index.
                                newRowNota.Item("NumeroRPS") = If(String.IsNullOrWhiteSpace(nRPS), numeroRps, nRPS)
                                Dim sRPS As String = retornarCampoXml(dsRetorno, "IdentificacaoRps", i, "Serie", False)
                                newRowNota.Item("SerieRPS") = If(String.IsNullOrWhiteSpace(sRPS), serie, sRPS)
                                newRowNota.Item("NumeroNFSe") = retornarCampoXml(dsRetorno, "InfNfse", i, "Numero", False)
                                newRowNota.Item("DataEmissaoNFSe") = dataEmissao.ToString("dd/MM/yyyy HH:mm:ss")
                                newRowNota.Item("Competencia") = dataEmissao.ToString("MM/yyyy")
                                newRowNota.Item("CodigoVerificacao") = retornarCampoXml(dsRetorno, "InfNfse", i, "CodigoVerificacao", False)
                                ' Removing "amp;" turns "&amp;" into "&". The link is also pointed
                                ' at nfe_ver.php instead of nfe_base.php.
                                newRowNota.Item("URL NFS-e") = retornarCampoXml(dsRetorno, "InfNfse", i, "LinkNota", False).Replace("amp;", String.Empty).Replace("nfe_base.php", "nfe_ver.php")
                                dtRetorno.Rows.Add(newRowNota)
                                ' Service fields are read from the Servico table at the same index
                                ' i, which relies on Servico rows lining up one-to-one with
                                ' InfNfse rows.
                                Dim servCodTrib = retornarCampoXml(dsRetorno, "Servico", i, "CodigoTributacaoMunicipio", False)
                                Dim servCodCnae = retornarCampoXml(dsRetorno, "Servico", i, "CodigoCnae", False)
                                Dim servExigIss = retornarCampoXml(dsRetorno, "Servico", i, "ExigibilidadeISS", False)
                                Dim servItemListaServico = retornarCampoXml(dsRetorno, "Servico", i, "ItemListaServico", False)
                                Dim servCodigoMunicipioPrestacao = retornarCampoXml(dsRetorno, "Servico", i, "CodigoMunicipio", False)

                                Dim arquivoZip As Byte() = Nothing
                                ' The whole reply file is zipped and stored only when it holds
                                ' exactly one note; with several notes, Nothing is passed.
                                If contNFSe = 1 Then arquivoZip = ZipUtil.CompactarArquivoXML(pathArquivoResposta)

                                UPDATE_RPS(newRowNota.Item("NumeroNFSe"), newRowNota.Item("CodigoVerificacao"), newRowNota.Item("URL NFS-e"),
                                           newRowNota.Item("DataEmissaoNFSe"), newRowNota.Item("Competencia"),
                                           newRowNota.Item("NumeroRPS"), newRowNota.Item("SerieRPS"), newRowNota.Item("NumeroLote"),
                                           servCodTrib, servCodCnae, servExigIss, servItemListaServico,
                                           servCodigoMunicipioPrestacao, arquivoZip, "")
                                ' The batch status is set once, after the last note; a query leaves the lot's protocol
                                ' and date as the send stored them (vPROTOCOLO may be another lot's).
                                If i = (contNFSe - 1) Then UPDATE_EnviosLoteRps(newRowNota.Item("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, servico <> Servicos.EnviarLoteRpsSincrono)

                                Dim OS As String = String.Empty
                                ' VerificaRPSgeradaOS fills OS when the RPS came from a service
                                ' order, and the issue event is then recorded against that order.
                                If VerificaRPSgeradaOS(newRowNota.Item("NumeroRPS"), newRowNota.Item("SerieRPS"), OS) Then
                                    RegistraEventoEmissaoNFSeOS(newRowNota.Item("NumeroNFSe"), newRowNota.Item("SerieRPS"), newRowNota.Item("NumeroRPS"), OS)
                                End If
                            Next
                        Case Servicos.CancelarNfse
                            Dim dataCancelamento As New Date
                            ' The cancellation time comes from Confirmacao row 0, falling back to
                            ' the current time when it is missing or unparsable.
                            dataCancelamento = If(Date.TryParse(retornarCampoXml(dsRetorno, "Confirmacao", 0, "DataHoraCancelamento", False), dataCancelamento), dataCancelamento, Now)
                            If Not dtRetorno.Columns.Contains("NumeroNFSe") Then dtRetorno.Columns.Add("NumeroNFSe")
                            If Not dtRetorno.Columns.Contains("NumeroRPS") Then dtRetorno.Columns.Add("NumeroRPS")
                            If Not dtRetorno.Columns.Contains("NumeroLote") Then dtRetorno.Columns.Add("NumeroLote")
                            If Not dtRetorno.Columns.Contains("Status") Then dtRetorno.Columns.Add("Status")
                            If Not dtRetorno.Columns.Contains("DataHoraCancelamento") Then dtRetorno.Columns.Add("DataHoraCancelamento")
                            Dim newRowNota As DataRow = dtRetorno.NewRow
                            newRowNota.Item("NumeroNFSe") = retornarCampoXml(dsRetorno, "IdentificacaoNfse", 0, "Numero", False)
                            newRowNota.Item("NumeroRPS") = numeroRps
                            newRowNota.Item("NumeroLote") = vNUMEROLOTE
                            newRowNota.Item("Status") = "Sucesso"
                            newRowNota.Item("DataCancelamento") = dataCancelamento.ToString("dd/MM/yyyy HH:mm:ss")
                            dtRetorno.Rows.Add(newRowNota)
                            ' The parsed cancellation time is stored, with numeroRps taken from
                            ' the caller, not from the reply.
                            AtualizarRpsCancelado(dataCancelamento, numeroRps, newRowNota.Item("NumeroNFSe"), "", "")
                    End Select
                End If
            End Using

        Catch ex As Exception
            ' Database updates made for earlier rows stay in place even when a later row throws.
            MsgBox(GetExceptionInfo(ex, "ProcessarResposta Etheriumtech"), MsgBoxStyle.Information, "Atenção")
        End Try
        Return dtRetorno
    End Function

    ''' <summary>
    ''' Writes the lot query for the given protocol and returns its path; the file still has to go
    ''' through TransmitirServicos.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
        Dim pathSalvarArquivo = RetornaPathPorServico(Servicos.ConsultarLoteRps, False, numeroLote, String.Empty, String.Empty, vSERIE, codEmpresa, "", False)
        PadraoAbrasf.GerarXmlConsultaLoteRpsV200(pathSalvarArquivo, protocolo, "http://www.abrasf.org.br/nfse.xsd", Encoding.UTF8)
        Return pathSalvarArquivo
    End Function

    Public Shared Function ConsultarNfsePorRps(numeroLote As String, numeroRps As String, serieRps As String, codEmpresa As Integer) As String
        ' The single RPS number is passed as both ends of the note range used to build the path.
        Dim path = RetornaPathPorServico(Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, numeroRps, serieRps, codEmpresa, "", False)
        PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(path, numeroRps, serieRps, "http://www.abrasf.org.br/nfse.xsd", Encoding.UTF8)
        Return path
    End Function

    Public Shared Function CancelarNfse(codEmpresa As String, numeroNfse As String, codCancelamento As String) As String
        ' The path uses the shared lot, range and series, while the XML itself carries only the
        ' NFS-e number and cancellation code.
        Dim path = RetornaPathPorServico(Servicos.CancelarNfse, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, codEmpresa, numeroNfse, False)
        PadraoAbrasf.GerarXmlCancelamentoNfseV200(path, numeroNfse, codCancelamento, "http://www.abrasf.org.br/nfse.xsd", Encoding.UTF8, False)
        Return path
    End Function

    Public Shared Function ConsultarNfseFaixa(codEmpresa As String, numeroNfse As String) As String
        Dim pathSalvarArquivo = RetornaPathPorServico(Servicos.ConsultarNfseFaixa, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, codEmpresa, numeroNfse, False)
        PadraoAbrasf.GerarXmlConsultaNfseFaixaV200(pathSalvarArquivo, numeroNfse, "http://www.abrasf.org.br/nfse.xsd", Encoding.UTF8)
        Return pathSalvarArquivo
    End Function

    Public Shared Function SubstituirNfse(listaNotas As List(Of NotaDados), numeroNfse As String, motivoCancelamento As String, rpsSubstituido As String,
                                          rpsSubstituto As String, serieRps As String, codEmpresa As Integer) As String
        ' No lot number is used here; the replaced and replacement RPS numbers take the place of
        ' the note range in the path.
        Dim path = RetornaPathPorServico(Servicos.SubstituirNfse, False, String.Empty, rpsSubstituido, rpsSubstituto, serieRps, codEmpresa, "", False)
        PadraoAbrasf.GerarXmlSubstituicaoV200(listaNotas, numeroNfse, motivoCancelamento, String.Empty, path, "", "2.03",
                                              True, True, Encoding.UTF8, True, True, True, False, False, True, 2, True)
        Return path
    End Function

End Class
End Namespace
