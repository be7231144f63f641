Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Util

Namespace Integracoes
Public Class SiapNetWS

    Const nameSpaceXml As String = "http://www.abrasf.org.br/nfse.xsd"

    ''' <summary>
    ''' Writes a lot-submission XML for the given notes to path through the shared ABRASF 2.02
    ''' generator, encoded as ISO-8859-1. On failure it finalizes the pending SQL transaction and
    ''' shows the exception, so a False result means the error was already reported and callers only
    ''' need to stop.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of Models.NotaDados), path As String) As Boolean
        Try
            ' vNUMEROLOTE is shared module state set outside this class, so the full lot and every
            ' single-note file built by GerarXml carry the same lot number.
            PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, vNUMEROLOTE, path, True, nameSpaceXml, "2.02", True, True,
                                                  Text.Encoding.GetEncoding("iso-8859-1"), True, True, False, False, False, False, 2, False, False, False)
        Catch ex As Exception
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Builds the lot file at the path chosen for EnviarLoteRps, then regenerates and stores one
    ''' XML per RPS. Returns the lot path, or an empty string when lot generation or any per-note
    ''' step fails.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of Models.NotaDados)) As String
        ' The path is derived from the global lot number, note range, series and company, so
        ' rebuilding the same lot maps to the same file; hence the delete below.
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

        Try
            ' Removing a leftover file first means the file at path is the one generated in this
            ' call.
            If IO.File.Exists(path) Then
                IO.File.Delete(path)
            End If

            ' MontarXml has already shown the error and finalized the transaction, so only the
            ' empty result is needed here.
            If Not MontarXml(listaNotas, path) Then Return String.Empty

            ' Each note is rebuilt alone as a one-item lot so GravarXmlRps can keep a per-RPS
            ' copy; for RPS 15 series A this writes TempSiapNetWS15_A.xml in the startup folder,
            ' stores it, then deletes it.
            listaNotas.ForEach(
                Sub(x)
                    Dim pathEnvio = String.Format("{0}\TempSiapNetWS{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)

                    MontarXml(New List(Of Models.NotaDados) From {x}, pathEnvio)

                    ' The per-RPS XML is stored keyed by company, lot number, RPS number and
                    ' series.
                    GravarXmlRps(pathEnvio, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                    IO.File.Delete(pathEnvio)
                End Sub)
        Catch ex As Exception
            ' An exception in any note's step clears path, so the caller gets an empty result even
            ' though the lot file was already written.
            path = String.Empty
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Produces the ABRASF 2.02 lot-status query for a protocol at the ConsultarLoteRps path;
    ''' returns that path, or an empty string after showing the error.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String) As String
        ' Zeros fill the note-range slots because this query is identified by lot number and
        ' protocol, not by notes.
        Dim path = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, codEmpresa, "", False)

        ' Errors while deleting the old file are ignored; the generator below then overwrites it
        ' or fails and reports on its own.
        Try
            If IO.File.Exists(path) Then
                IO.File.Delete(path)
            End If
        Catch
        End Try

        Try
            PadraoAbrasf.GerarXmlConsultaLoteRpsV200(path, protocolo, nameSpaceXml, Nothing)
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ConsultarLoteRpsEnvio."), MsgBoxStyle.Critical, "Informação")
            path = ""
        End Try
        Return path
    End Function

    ''' <summary>
    ''' Builds the query for one NFS-e by RPS number and series; returns the query file path, or an
    ''' empty string after showing the error.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(codEmpresa As Integer, numeroNota As String,
                                               serie As String, numeroLote As String) As String
        ' numeroNota fills the initial-note slot of the path helper, so each RPS gets its own
        ' query file.
        Dim path = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroNota, 0, serie, codEmpresa, "", False)

        Try
            If IO.File.Exists(path) Then
                IO.File.Delete(path)
            End If
        Catch
        End Try

        Try
            PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(path, numeroNota, serie, nameSpaceXml, Nothing)
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ConsultarNfseRpsEnvio."), MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Builds the cancellation request for an NFS-e number and cancellation code; the path is keyed
    ''' by company and numeroNfse, with zeros for lot and note range. Returns the path, or an empty
    ''' string after showing the error.
    ''' </summary>
    Public Shared Function CancelarNfseEnvio(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String) As String
        Dim path = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, numeroNfse, False)

        Try
            PadraoAbrasf.GerarXmlCancelamentoNfseV200(path, numeroNfse, codigoCancelamento, nameSpaceXml, Nothing, False)
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "CancelarNfse."), MsgBoxStyle.Critical, "Informação")
            Return ""
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Sends a signed XML file to the configured web service, chosen by dadosEmpresa.Cidade, and
    ''' saves the reply under PATH_Respostas. Pindamonhangaba goes through a generated proxy class;
    ''' Jacarei, Guaratingueta and Lorena get a hand-built SOAP envelope; any other city returns
    ''' False without sending. True means a reply was saved or an error reply was recorded.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String,
                                              Optional certificado As X509Certificate2 = Nothing) As Boolean
        Dim resposta As String = ""
        Dim xmlDoc As New XmlDocument

        Dim arquivoResposta = IO.Path.GetFileName(pathArquivoAssinado)
        ' The reply file reuses the signed file's name, so each reply can be matched to its
        ' request by name.
        Dim caminhoResposta = PATH_Respostas & arquivoResposta

        Dim url = dadosConfigurador.UrlWebService

        ' The quote characters are supplied as format arguments, yielding a cabecalho element with
        ' quoted xmlns and versao="2.02" attributes and versaoDados 2.02.
        Dim cabecalho = String.Format("<cabecalho xmlns={0}http://www.abrasf.org.br/nfse.xsd{1} versao={2}2.02{3}><versaoDados>2.02</versaoDados></cabecalho>",
                    """", """", """", """")

        Try
            xmlDoc.Load(pathArquivoAssinado)

            Dim xcabec = New String() {cabecalho, xmlDoc.OuterXml}

            ' These ServicePointManager settings are process-wide and apply to every later HTTP
            ' request in the program, including the one in ObtemUrlNfse.
            ServicePointManager.Expect100Continue = True
            ServicePointManager.ServerCertificateValidationCallback = Nothing
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls12

            Select Case dadosEmpresa.Cidade
                Case "PINDAMONHANGABA"
                    ' The certificate is attached only when one is given; the timeout comes from
                    ' the configurator.
                    Dim protocolo As New SIAPNETWS_Pindamhonangaba_P.NfseWSService
                    protocolo.Url = url

                    If (certificado IsNot Nothing) Then _
                        protocolo.ClientCertificates.Add(certificado)

                    protocolo.Timeout = dadosConfigurador.Timeout

                    ConfigurarPROXY(protocolo)

                    ' Only the four service values with calls reach the web service; any other
                    ' value leaves resposta empty and ends in the no-response message and False.
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRpsSincrono : resposta = protocolo.RecepcionarLoteRpsSincrono(cabecalho, xmlDoc.OuterXml)

                        Case Enumeradores.Servicos.ConsultarLoteRps : resposta = protocolo.ConsultarLoteRps(cabecalho, xmlDoc.OuterXml)
                        Case Enumeradores.Servicos.ConsultarNfsePorRps : resposta = protocolo.ConsultarNfsePorRps(cabecalho, xmlDoc.OuterXml)

                        Case Enumeradores.Servicos.CancelarNfse : resposta = protocolo.CancelarNfse(cabecalho, xmlDoc.OuterXml)

                        Case Enumeradores.Servicos.GerarNfse
                        Case Enumeradores.Servicos.ConsultarSituacao

                    End Select

                    protocolo = Nothing

                    If IO.File.Exists(pathArquivoAssinado) Then _
                             arquivoResposta = IO.Path.GetFileName(pathArquivoAssinado)

                    If String.IsNullOrWhiteSpace(resposta) Then
                        MsgBox("Não houve resposta do Web Service, possíveis problemas:" & vbNewLine & _
                               "- Bloqueio por Proxy ou Firewall;" & vbNewLine & _
                               "- Problemas com a conexão;" & vbNewLine & _
                               "- Problemas com o Web Service;", MsgBoxStyle.Critical, "Informação")
                        Return False

                    Else
                        Dim r As New XmlDocument

                        ' LoadXml throws on a non-XML reply; because resposta is then non-empty,
                        ' the catch branch records it through GravarRetornoWsXmlPadrao instead of
                        ' failing.
                        r.LoadXml(resposta)
                        r.Save(caminhoResposta)

                    End If

                Case "JACAREI",
                     "GUARATINGUETA",
                     "LORENA"
                    ' The method name drives both the request element and the SOAPAction: for a
                    ' method X the body holds nfse:XRequest and the action is the ABRASF namespace
                    ' followed by X.
                    Dim metodoWs = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)

                    Dim cabecalhoAbrasf = PadraoAbrasf.RetornarCabecalho("2.02")

                    ' Header and data travel inside CDATA sections, so the embedded XML is not
                    ' escaped; the signed document goes in nfseDadosMsg.
                    Dim soapEnvio = String.Format("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:nfse=""http://nfse.abrasf.org.br"">
                                            <soapenv:Header/>
                                            <soapenv:Body>
                                               <nfse:{0}Request>
                                                  <nfseCabecMsg><![CDATA[{1}]]></nfseCabecMsg>
                                                  <nfseDadosMsg><![CDATA[{2}]]></nfseDadosMsg>
                                               </nfse:{3}Request>
                                            </soapenv:Body>
                                         </soapenv:Envelope>", metodoWs, cabecalhoAbrasf, xmlDoc.OuterXml, metodoWs)

                    Dim soapAction = String.Format("http://nfse.abrasf.org.br/{0}", metodoWs)

                    ' The configured URL may point at the WSDL; removing the ?wsdl suffix gives
                    ' the endpoint the envelope is posted to.
                    Dim urlSoap = dadosConfigurador.UrlWebService.Replace("?wsdl", "")


                    ' On success resposta holds the reply, which is parsed and saved at
                    ' caminhoResposta; on failure False is returned with no message here.
                    If RequisicaoWebServiceRestSharp(servico, soapAction, urlSoap, soapEnvio,
                                                     resposta, certificado, True, Text.Encoding.UTF8,
                                                     True, True, True, True, Nothing, "") Then

                        xmlDoc.LoadXml(resposta)
                        xmlDoc.Save(caminhoResposta)

                    Else
                        Return False
                    End If

                Case Else
                    Return False
            End Select

        Catch ex As Exception
            ' A reply that arrived but could not be processed is still saved through
            ' GravarRetornoWsXmlPadrao with the ABRASF message element names, and the call counts
            ' as successful; only when there was no reply is the SQL transaction finalized and the
            ' error shown.
            If Not String.IsNullOrWhiteSpace(resposta) Then
                GravarRetornoWsXmlPadrao(servico, resposta, caminhoResposta, "MensagemRetorno",
                                         "Mensagem",
                                         "ListaMensagemRetorno")
                Return True
            Else
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos. Servico: " & servico), MsgBoxStyle.Critical, "Informação")
                Return False
            End If


        End Try

        Return True
    End Function

    ''' <summary>
    ''' Parses a saved reply through ProcessarRespostaCompleta, then for each eight-column row
    ''' fetches the public verification link, persists it with AtualizaUrlNfse and writes it into
    ''' the "URL NFS-e" column.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
        Dim retorno = ProcessarRespostaCompleta(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, False, False, Nothing)

        For Each linha As DataRow In retorno.Rows
            ' Only rows with exactly eight values are treated as issued notes holding NumeroNFSe,
            ' CodigoVerificacao, NumeroRPS, SerieRPS and the URL column; rows of any other width
            ' pass through untouched.
            If linha.ItemArray.Count = 8 Then
                Dim urlNfse = ObtemUrlNfse(linha("NumeroNFSe"), linha("CodigoVerificacao"))

                ' An empty URL (unlisted city, no hash or a failed request) leaves both the row
                ' and the stored data unchanged.
                If Not String.IsNullOrWhiteSpace(urlNfse) Then
                    AtualizaUrlNfse(urlNfse, linha("NumeroNFSe"), linha("NumeroRPS"), linha("SerieRPS"))

                    linha("URL NFS-e") = urlNfse


                End If

            End If
        Next

        Return retorno
    End Function

    ''' <summary>
    ''' Posts the provider CNPJ, NFS-e number and verification code as form data to the city's
    ''' validation page and reads a JSON reply. When it holds a non-empty "hash", that hash replaces
    ''' {HASH} in UrlAutenticidade; in every other case the result is an empty string.
    ''' </summary>
    Private Shared Function ObtemUrlNfse(numeroNfse As String, codVerificacao As String) As String
        Dim linkValidar As String = String.Empty
        Dim linkcompleto As String = String.Empty

        Dim hash As String = String.Empty

        ' Cities not listed leave linkValidar empty, so no request is made and the result stays
        ' empty.
        Select Case dadosEmpresa.Cidade
            Case "LORENA" : linkValidar = "https://siap.lorena.sp.gov.br/pmlorena/issonline/validar/validar.nfse.php"

            Case "JACAREI" : linkValidar = "https://egov.jacarei.sp.gov.br/pmjacarei/issonline/validar/validar.nfse.php"

            Case "PINDAMONHANGABA" : linkValidar = "https://siapegov.pindamonhangaba.sp.gov.br/pmpinda/issonline/validar/validar.nfse.php"

            Case "GUARATINGUETA" : linkValidar = "https://pmguaratingueta.geosiap.net.br/pmguaratingueta/issonline/validar/validar.nfse.php"

        End Select
        Try
            If Not String.IsNullOrWhiteSpace(linkValidar) Then
                Dim requisicao = CType(HttpWebRequest.Create(linkValidar), HttpWebRequest)

                requisicao.Method = "POST"
                requisicao.ContentType = "application/x-www-form-urlencoded"
                requisicao.KeepAlive = True

                Dim envio = Text.Encoding.ASCII.GetBytes(String.Format("cpfcnpj_prestador={0}&nr_nfse={1}&cd_verificacao={2}",
                                                                        dadosEmpresa.CNPJ, numeroNfse, codVerificacao))
                Using reqStream = requisicao.GetRequestStream()
                    reqStream.Write(envio, 0, envio.Length)
                End Using

                Dim json As String
                Using result = CType(requisicao.GetResponse(), HttpWebResponse)
                    Using sr = New IO.StreamReader(result.GetResponseStream())
                        json = sr.ReadToEnd()
                    End Using
                End Using

                ' The reply must be a JSON object; any other shape throws and ends in the catch
                ' below.
                Dim parseJson = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(json)

                If parseJson.ContainsKey("hash") Then
                    hash = parseJson("hash").ToString

                    If Not String.IsNullOrWhiteSpace(hash) Then
                        linkcompleto = dadosConfigurador.UrlAutenticidade.Replace("{HASH}", hash)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures are only shown as information, and the empty result makes
            ' ProcessarRespostas skip that row.
            MsgBox(GetExceptionInfo(ex, "SiapNetWs.ObtemUrlNfse()"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return linkcompleto
    End Function

End Class
End Namespace
