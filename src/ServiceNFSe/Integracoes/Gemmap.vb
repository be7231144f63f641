' Imports System.Globalization
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports ServiceNFSe.Classes
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes
Imports ServiceNFSe.Util.ZipUtil

Namespace Integracoes
    Public Class Gemmap
        ''' <summary>
        ''' Returns the path of the lot file, or an empty string if anything throws. It also writes
        ''' one file per note, passes each to GravarXmlRps and deletes it. MontarXml writes only the
        ''' first note of the list it gets, so the lot file at path describes only listaNotas(0). An
        ''' empty list throws inside MontarXml and ends here as an empty string.
        ''' </summary>
        Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
            Try
                ' The lot file name comes from the global lot number, note range, series and
                ' company. The same globals must already hold the current lot when this runs.
                Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

                'Gera o XML como 1 único XML.
                MontarXml(listaNotas, path)

                ' An exception on any note stops the loop and the function returns an empty
                ' string. Files saved by GravarXmlRps for earlier notes stay saved.
                listaNotas.ForEach(Sub(x)
                                       ' For RPS 15, series "A", this gives "TempGemmap15_A.xml"
                                       ' in the startup folder. The file is deleted once it is
                                       ' saved, so it is overwritten on the next run.
                                       Dim pathEachRps As String = String.Format("{0}\TempGemmap{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                       MontarXml(New List(Of NotaDados) From {x}, pathEachRps)

                                       'Grava o arquivo com o nome original.
                                       '12/03/2018 - Grava o XML de envio.
                                       GravarXmlRps(pathEachRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)

                                       'Apaga o arquivo do disco.
                                       File.Delete(pathEachRps)
                                   End Sub)

                Return path
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Gemmap.GerarXml()"), vbInformation, "Atenção")
            End Try
            Return String.Empty
        End Function

        Private Shared Sub MontarXml(ByVal listaNotas As List(Of NotaDados), ByVal path As String)
            ' The writer overwrites the target file. The Using block flushes and closes it before
            ' GerarXml reads or deletes it.
            Using xml = New XmlTextWriter(path, Encoding.UTF8)
                xml.Formatting = Formatting.Indented

                With xml
                    .WriteStartDocument()
                    ' Only the first item is written. An empty list throws
                    ' ArgumentOutOfRangeException here.
                    Dim nota = listaNotas.Item(0)

                    .WriteStartElement("rps")
                    ' The password is decrypted from the stored configuration value. The file
                    ' holds it unencrypted until TransmitirServicos encrypts every text node
                    ' except key before sending.
                    .WriteElementString("pass", decrypt(dadosConfigurador.Senha))
                    .WriteElementString("key", dadosConfigurador.Usuario)

                    .WriteElementString("numero", nota.NumeroRps)
                    ' CDate parses DataEmissao with the current culture. The output is always
                    ' day/month/year with a 24-hour time.
                    .WriteElementString("dataHoraEmissao", CDate(nota.DataEmissao).ToString("dd/MM/yyyy HH:mm:ss"))
                    .WriteElementString("descServico", RetornaTextoNota(nota, True, True, True))
                    ' Only a DeduzISS of True gives "S". False or any other value gives "N".
                    .WriteElementString("retidoNaFonte", If(nota.DeduzISS = True, "S", "N"))
                    ' If MunicipioPrestacao is blank, the invoice's IBGE code is used. Otherwise
                    ' the service-location IBGE code is used.
                    .WriteElementString("localExecucao", If(String.IsNullOrWhiteSpace(nota.MunicipioPrestacao), nota.IbgeNotaFiscal, nota.IbgePrestacaoServico))
                    ' A dot is inserted after the second character, so "0107" becomes "01.07". A
                    ' code shorter than two characters throws. ProcessarRespostas strips these
                    ' dots again when it reads the response.
                    .WriteElementString("codigoServicoPrestado", nota.ItemListaServico.Insert(2, "."))
                    ' "F2" with the invariant culture always gives a dot decimal separator and two
                    ' places, whatever the machine locale, e.g. 123.456 becomes "123.46".
                    .WriteElementString("valorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("valorBaseCalculo", nota.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                    ' Deductions are always sent as zero, whatever the note holds.
                    .WriteElementString("valorDeducoes", "0.00")
                    .WriteElementString("valorNota", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    ' The ISS rate is multiplied by 100 before formatting, so a stored 0.05 is
                    ' sent as "5.00". The retention percentages below are sent without this
                    ' scaling.
                    .WriteElementString("aliquota", (nota.AliquotaISS * 100).ToString("F2", CultureInfo.InvariantCulture))

                    .WriteElementString("cpfCnpjPrestador", dadosEmpresa.CNPJ)
                    .WriteElementString("nomeRazaoPrestador", dadosEmpresa.RazaoSocial)
                    .WriteElementString("enderecoPrestador", dadosEmpresa.Endereco)
                    .WriteElementString("cidadePrestador", dadosEmpresa.Cidade)
                    .WriteElementString("imPrestador", dadosEmpresa.IM)
                    .WriteElementString("ieRgPrestador", dadosEmpresa.IE)
                    .WriteElementString("estadoPrestador", dadosEmpresa.Estado)
                    .WriteElementString("cepPrestador", dadosEmpresa.CEP)
                    .WriteElementString("emailPrestador", dadosEmpresa.Email)

                    ' The label text "Cpf" or "Cnpj" is removed and the digits are kept.
                    ' TransmitirServicos later reads this element back to fill documentoTomador.
                    .WriteElementString("cpfCnpjTomador", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    .WriteElementString("nomeRazaoTomador", nota.ClienteRazao)
                    .WriteElementString("enderecoTomador", nota.Endereco)
                    .WriteElementString("cidadeTomador", nota.Cidade)
                    .WriteElementString("imTomador", nota.ClienteInscricaoMunicipal)
                    .WriteElementString("ieRgTomador", nota.ClienteInscricaoEstadual)
                    .WriteElementString("cepTomador", nota.Cep)
                    .WriteElementString("estadoTomador", nota.Estado)
                    .WriteElementString("emailTomador", nota.ClienteEmailNotaDigital)

                    ' These percentages are formatted as stored, with no factor of 100, unlike
                    ' aliquota.
                    .WriteElementString("porcentagemPIS", nota.AliquotaPIS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("porcentagemCOFINS", nota.AliquotaCOFINS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("porcentagemCSLL", nota.AliquotaCSLL.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("porcentagemIRRF", nota.AliquotaIRRF.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("porcentagemINSS", nota.AliquotaINSS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("porcentagemOutros", nota.AliquotaOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("valorPIS", nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("valorCOFINS", nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("valorCSLL", nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("valorIRRF", nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("valorINSS", nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("valorOutros", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteEndElement()
                End With

            End Using
        End Sub

        ''' <summary>
        ''' Writes the query file whose four elements TransmitirServicos later reads back by tag
        ''' name to build the GET URL, so these tag names must match there. Returns the file path,
        ''' or an empty string on error.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(ByVal codEmpresa As Integer, ByVal documentoTomador As String, ByVal numeroRps As String) As String
            Dim path As String
            Try
                ' Unlike GerarXml, this passes the codEmpresa parameter instead of the global
                ' company code, and leaves the final note number blank.
                path = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, vNUMEROLOTE, vNOTAi, "", vSERIE, codEmpresa, "", False)

                Using writer As XmlTextWriter = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                    writer.Formatting = Formatting.Indented

                    With writer
                        .WriteStartDocument()

                        .WriteStartElement("ConsultarNfsePorRps")
                        ' The value is empty when the company's city has no mapping in
                        ' RetornaCodigoCidade.
                        .WriteElementString("CodigoCidade", RetornaCodigoCidade())
                        .WriteElementString("DocumentoPrestador", dadosEmpresa.CNPJ)
                        .WriteElementString("DocumentoTomador", documentoTomador)
                        .WriteElementString("NumeroRps", numeroRps)
                        .WriteEndElement()
                    End With
                End Using
                Return path
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Gemmap.ConsultarNfsePorRps()"), vbInformation, "Atenção")
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Loads a prepared request file, sends it, and saves the response under PATH_Respostas
        ''' with the same file name. Returns True only when a non-blank response was saved. For a
        ''' send, documentoTomador is set by reference from the file's cpfCnpjTomador.
        ''' </summary>
        Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal pathArquivoAssinado As String, Optional ByRef documentoTomador As String = "") As Boolean
            Dim xml As XmlDocument = New XmlDocument
            ' This is plain concatenation, so PATH_Respostas must end with a separator. For
            ' example, "...\lote15.xml" is saved as PATH_Respostas & "lote15.xml".
            Dim pathResposta As String = String.Format("{0}{1}", PATH_Respostas, Path.GetFileName(pathArquivoAssinado))
            Dim ResultadoRequisicao As String = ""

            Try
                'Carrega o arquivo
                xml.Load(pathArquivoAssinado)

                ' The configured base URL is joined directly to the paths below, so it must end
                ' with "/". Any other service gets no path added and is posted to the base URL
                ' itself.
                Dim requestUri As String = dadosConfigurador.UrlWebService
                Select Case servico
                    Case Enumeradores.Servicos.EnviarLoteRps
                        ' In production this gives base & "novo/enviar/" & city code. In test it
                        ' gives base & "teste/enviar/" & city code.
                        requestUri += String.Format("{0}/enviar/{1}", If(dadosConfigurador.AmbienteProducao, "novo", "teste"), RetornaCodigoCidade())
                        ' The null-conditional operators leave documentoTomador as Nothing when
                        ' the element is absent.
                        documentoTomador = xml.GetElementsByTagName("cpfCnpjTomador")?(0)?.InnerText

                    Case Enumeradores.Servicos.ConsultarNfsePorRps
                        Dim codigoCidade As String = xml.GetElementsByTagName("CodigoCidade")?(0)?.InnerText
                        Dim documentoPrestador As String = xml.GetElementsByTagName("DocumentoPrestador")?(0)?.InnerText
                        Dim documentoTomadorConsulta As String = xml.GetElementsByTagName("DocumentoTomador")?(0)?.InnerText
                        Dim numeroRps As String = xml.GetElementsByTagName("NumeroRps")?(0)?.InnerText
                        ' The four values become path segments in the order city, provider, taker,
                        ' RPS. A missing element leaves an empty segment, e.g.
                        ' "consulta/4//123/15".
                        requestUri += String.Format("consulta/{0}/{1}/{2}/{3}", codigoCidade, documentoPrestador, documentoTomadorConsulta, numeroRps)

                End Select

                Using client = New WebClient
                    ' The proxy is set on the client before either request is made.
                    Call ConfigurarPROXY(client)

                    ' Every service except the query is posted as encrypted XML. The query sends
                    ' its data only in the URL, through a plain GET, so nothing is encrypted for
                    ' it.
                    If servico <> Enumeradores.Servicos.ConsultarNfsePorRps Then
                        client.Headers.Add("Content-Type", "application/xml")
                        Dim xmlCriptografado = RetornaXmlCriptografado(xml)
                        ResultadoRequisicao = client.UploadString(requestUri, xmlCriptografado)
                    Else
                        ResultadoRequisicao = client.DownloadString(requestUri)
                    End If

                    ' A blank response skips the save, and the function returns False.
                    If Not String.IsNullOrWhiteSpace(ResultadoRequisicao) Then

                        ResultadoRequisicao = NormalizaXml(ResultadoRequisicao, True, False)
                        'Homologação do ISSMap não está retornando em camelCase.
                        If Not dadosConfigurador.AmbienteProducao Then
                            ' Order matters here. "resposta" is renamed before "codigo", so
                            ' "<resposta><codigo>100</codigo></resposta>" becomes
                            ' "<nfse><resposta>100</resposta></nfse>". That is the layout
                            ' ProcessarRespostas reads. Any text containing these words is
                            ' replaced too, not only tag names.
                            ResultadoRequisicao = ResultadoRequisicao.Replace("resposta", "nfse").Replace("codigo", "resposta")
                        End If

                        xml.LoadXml(ResultadoRequisicao)

                        Dim xmlStart As XDocument = XDocument.Parse(ResultadoRequisicao)
                        ' Descendants returns an empty sequence rather than Nothing, so value is
                        ' Nothing only when no resposta element exists.
                        Dim value = xmlStart.Descendants("resposta")?.FirstOrDefault?.Value

                        ' In VB, Nothing compares equal to vbNullString. A missing resposta is
                        ' therefore decrypted like code "100", and any other code is saved as
                        ' received. A decryption failure throws out of TextoAesBase64, and the
                        ' function returns False with nothing saved.
                        If value = "100" OrElse value = vbNullString Then
                            Dim xmlFull = RetornaXmlDescriptografado(xml)
                            xml.LoadXml(xmlFull)
                        End If

                        ' This saved file is the arquivoResposta that ProcessarRespostas reads.
                        xml.Save(pathResposta)
                        Return True
                    End If

                End Using

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Gemmap.TransmitirServicos()"), vbInformation, "Atenção")
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Reads the saved response into a DataSet and builds a one-row table. The row holds either
        ''' an error message or the NFS-e data. It also updates the RPS and lot records in the
        ''' database. Returns Nothing if anything throws.
        ''' </summary>
        Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos, ByVal arquivoResposta As String, Optional ByVal numeroRps As String = "", Optional ByVal serieRps As String = "") As DataTable
            Try

                Using dtEnviosLoteRps As DataTable = New DataTable()
                    Using ds As DataSet = New DataSet()

                        ds.ReadXml(arquivoResposta)

                        ' This reads row 0, column resposta, of the table the DataSet creates for
                        ' the nfse element.
                        Dim codigoErro As String = retornarCampoXml(ds, "nfse", 0, "resposta", False)
                        'Na Gemmap sempre é código 100 para emissão com ou sem erro. 
                        Dim ocorreuErro = Not String.IsNullOrWhiteSpace(codigoErro) AndAlso Not codigoErro.Contains("100")

                        If ocorreuErro Then
                            CriarColunasDataTable(dtEnviosLoteRps, RetornarColunasDataTable(servico, ocorreuErro, False))

                            ' For example, "205" gives "205 - Senha Incorreta ou Inválida". A code
                            ' with no mapping gives "999 - ", with nothing after the dash.
                            Dim mensagemErro As String = String.Format("{0} - {1}", codigoErro, RetornaDescricaoErro(codigoErro))

                            Dim drEnviosLoteRps As DataRow = dtEnviosLoteRps.NewRow
                            drEnviosLoteRps("NumeroLote") = vNUMEROLOTE
                            drEnviosLoteRps("Situacao") = "Processado com Erro"
                            drEnviosLoteRps("Protocolo") = vPROTOCOLO
                            drEnviosLoteRps("Mensagem") = mensagemErro
                            dtEnviosLoteRps.Rows.Add(drEnviosLoteRps)

                            ' The lot record is marked "Processado com Erro" with the same message
                            ' shown in the returned row.
                            UPDATE_EnviosLoteRps(drEnviosLoteRps("NumeroLote"), Now, drEnviosLoteRps("Protocolo"), drEnviosLoteRps("Situacao"), mensagemErro, EConsulta(servico))
                        Else

                            ' Both services use the ConsultarNfsePorRps column layout on success,
                            ' so both branches fill the same columns. The query branch also adds
                            ' Cancelada.
                            CriarColunasDataTable(dtEnviosLoteRps, RetornarColunasDataTable(Enumeradores.Servicos.ConsultarNfsePorRps, ocorreuErro, False))

                            Select Case servico
                                Case Enumeradores.Servicos.EnviarLoteRps
                                    Dim drNfse As DataRow = dtEnviosLoteRps.NewRow

                                    drNfse("NumeroLote") = vNUMEROLOTE
                                    ' A send response is read from the nfse table. The query
                                    ' branch reads the rps table, because the two services return
                                    ' differently shaped XML.
                                    drNfse("NumeroRPS") = retornarCampoXml(ds, "nfse", 0, "numeroRPS", False)
                                    drNfse("SerieRPS") = vSERIE
                                    drNfse("NumeroNFSe") = retornarCampoXml(ds, "nfse", 0, "numeroNFSE", False)

                                    Dim dataEmissao As String = retornarCampoXml(ds, "nfse", 0, "dataHoraEmissao", False)
                                    Dim dtEmissao As Date = Now
                                    ' Date.TryParse sets dtEmissao to Date.MinValue on failure, so
                                    ' Now has to be assigned again. The text is parsed with the
                                    ' current culture.
                                    If Not Date.TryParse(dataEmissao, dtEmissao) Then dtEmissao = Now

                                    drNfse("CodigoVerificacao") = retornarCampoXml(ds, "nfse", 0, "codigoVerifica", False)

                                    drNfse("DataEmissaoNFSe") = dtEmissao.ToString("dd/MM/yyyy HH:mm:ss")
                                    drNfse("Competencia") = dtEmissao.ToString("MM/yyyy")
                                    ' The {CIDADE}, {CNPJ} and {RPS} placeholders in the
                                    ' configured template are filled in. RetornaUrlNfse then
                                    ' resolves the result to the address the server finally
                                    ' answers from.
                                    drNfse("URL NFS-e") = RetornaUrlNfse(dadosConfigurador.UrlAutenticidade.Replace("{CIDADE}", RetornaCodigoCidade()).Replace("{CNPJ}", dadosEmpresa.CNPJ).Replace("{RPS}", drNfse("NumeroRPS")))

                                    ' For "01.07 - Description", the dots are removed, giving
                                    ' "0107 - Description", and the text is split at "-" to give
                                    ' "0107". A code with no dash is kept whole.
                                    Dim codigoServicoPrestado As String = retornarCampoXml(ds, "nfse", 0, "servicoPrestado", False).Replace(".", "")
                                    codigoServicoPrestado = codigoServicoPrestado.Split("-"c).First.Replace(".", "").Trim

                                    ' The compressed response file is stored with the RPS record.
                                    Dim xmlFile = CompactarArquivoXML(arquivoResposta)

                                    ' This branch passes the raw dataHoraEmissao text to
                                    ' UPDATE_RPS. The query branch passes the parsed date.
                                    UPDATE_RPS(drNfse("NumeroNFSe"), drNfse("CodigoVerificacao"), drNfse("URL NFS-e"), retornarCampoXml(ds, "nfse", 0, "dataHoraEmissao", False),
                                      drNfse("Competencia"), drNfse("NumeroRPS"), drNfse("SerieRPS"), drNfse("NumeroLote"), "", "", "", codigoServicoPrestado, "", xmlFile, "")

                                    UPDATE_EnviosLoteRps(drNfse("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", "", EConsulta(servico))
                                    Dim textoEvento As String = String.Empty
                                    ' An event is registered only when VerificaRPSgeradaOS reports
                                    ' that the RPS came from an order, and it fills textoEvento
                                    ' for that event.
                                    If VerificaRPSgeradaOS(drNfse("NumeroRPS"), vSERIE, textoEvento) Then RegistraEventoEmissaoNFSeOS(drNfse("NumeroNFSe"), vSERIE, drNfse("NumeroRPS"), textoEvento)
                                    dtEnviosLoteRps.Rows.Add(drNfse)

                                Case Enumeradores.Servicos.ConsultarNfsePorRps
                                    dtEnviosLoteRps.Columns.Add("Cancelada")
                                    ' Only the exact, case-sensitive text "CANCELADA" counts as
                                    ' cancelled. A missing or different value means not cancelled.
                                    Dim cancelada As Boolean = retornarCampoXml(ds, "rps", 0, "cancelada", False).Equals("CANCELADA")

                                    Dim dr As DataRow = dtEnviosLoteRps.NewRow()
                                    dr("NumeroLote") = vNUMEROLOTE
                                    dr("NumeroRPS") = retornarCampoXml(ds, "rps", 0, "numero", False)
                                    dr("SerieRPS") = vSERIE
                                    dr("NumeroNFSe") = retornarCampoXml(ds, "rps", 0, "numeroNfse", False)
                                    Dim dataEmissao As String = retornarCampoXml(ds, "rps", 0, "dataHoraEmissao", False)
                                    Dim dtEmissao As Date = Now
                                    If Not Date.TryParse(dataEmissao, dtEmissao) Then dtEmissao = Now
                                    dr("Cancelada") = If(cancelada, "Sim", "Não")
                                    dr("CodigoVerificacao") = retornarCampoXml(ds, "rps", 0, "codigoVerifica", False)

                                    dr("DataEmissaoNFSe") = dtEmissao.ToString("dd/MM/yyyy HH:mm:ss")
                                    dr("Competencia") = dtEmissao.ToString("MM/yyyy")
                                    dr("URL NFS-e") = RetornaUrlNfse(dadosConfigurador.UrlAutenticidade.Replace("{CIDADE}", RetornaCodigoCidade()).Replace("{CNPJ}", dadosEmpresa.CNPJ).Replace("{RPS}", dr("NumeroRPS")))

                                    Dim codigoServicoPrestado As String = retornarCampoXml(ds, "rps", 0, "codigoServicoPrestado", False).Replace(".", "")

                                    Dim bytes = CompactarArquivoXML(arquivoResposta)

                                    UPDATE_RPS(dr("NumeroNFSe"), dr("CodigoVerificacao"), dr("URL NFS-e"), dtEmissao,
                                      dr("Competencia"), dr("NumeroRPS"), dr("SerieRPS"), dr("NumeroLote"), "", "", "", codigoServicoPrestado, "", bytes, "")

                                    UPDATE_EnviosLoteRps(dr("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", "", EConsulta(servico))
                                    Dim textoEvento As String = String.Empty
                                    If VerificaRPSgeradaOS(dr("NumeroRPS"), vSERIE, textoEvento) Then RegistraEventoEmissaoNFSeOS(dr("NumeroNFSe"), vSERIE, dr("NumeroRPS"), textoEvento)
                                    ' The RPS is first recorded as generated. If it is cancelled,
                                    ' it is then marked cancelled with the current time and user.
                                    If cancelada Then AtualizarRpsCancelado(Now(), dr("NumeroRPS"), dr("NumeroNFSe"), vNOMEUsuario, "")
                                    dtEnviosLoteRps.Rows.Add(dr)

                            End Select

                        End If

                    End Using

                    Return dtEnviosLoteRps
                End Using

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Gemmap.ProcessarRespostas()"), vbInformation, "Atenção")
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Only one city name has a mapping. Any other city gives an empty string, which leaves an
        ''' empty city segment in the URLs and an empty CodigoCidade in the query file.
        ''' </summary>
        Private Shared Function RetornaCodigoCidade() As String
            Select Case dadosEmpresa.Cidade
                Case "SANTA CRUZ DO RIO PARDO"
                    Return "4"
            End Select
            Return String.Empty
        End Function

        ''' <summary>
        ''' Walks every text node of the loaded document. Each value not directly inside a key
        ''' element is replaced with its AES/Base64 ciphertext. The document passed in is changed in
        ''' place, and its full XML is returned.
        ''' </summary>
        Private Shared Function RetornaXmlCriptografado(xml As XmlDocument) As String
            Dim document As XmlDocument = New XmlDocument()
            Dim navigator As XPathNavigator = xml.CreateNavigator()
            For Each nodeNavigator As XPathNavigator In navigator.SelectDescendants(XPathNodeType.Text, False)
                Dim val = nodeNavigator.Value
                Dim node As Object = nodeNavigator.UnderlyingObject
                ' A text node's ParentNode is its element, so only the contents of key elements
                ' stay readable.
                If node?.ParentNode.Name <> "key" Then nodeNavigator.SetValue(TextoAesBase64(val, True))
            Next
            Return navigator.OuterXml
        End Function

        ''' <summary>
        ''' Reverses RetornaXmlCriptografado on the response, changing the passed document in place.
        ''' The caller reloads the returned XML into the same document.
        ''' </summary>
        Private Shared Function RetornaXmlDescriptografado(xml As XmlDocument) As String
            Dim document As XmlDocument = New XmlDocument()
            Dim navigator As XPathNavigator = xml.CreateNavigator()
            For Each nodeNavigator As XPathNavigator In navigator.SelectDescendants(XPathNodeType.Text, False)
                Dim val = nodeNavigator.Value
                Dim lsNames As String() = {"key", "resposta"}
                Dim node As Object = nodeNavigator.UnderlyingObject
                Dim nomeCampo = node?.ParentNode.Name
                ' key and resposta come back unencrypted and are left as they are. Every other
                ' text node must be Base64 ciphertext. Any other value makes TextoAesBase64 show a
                ' message and throw.
                If Not lsNames.Contains(CStr(nomeCampo)) Then nodeNavigator.SetValue(TextoAesBase64(val, False))
            Next
            Return navigator.OuterXml
        End Function

        ''' <summary>
        ''' When encrypting, the text is written through StreamWriter's default UTF-8 into an AES
        ''' CryptoStream and the bytes are Base64-encoded. When decrypting, Base64 is decoded and
        ''' the plaintext is read back. For example, the 5 bytes of "TESTE" pad to one 16-byte
        ''' block, which encodes to a 24-character Base64 string.
        ''' </summary>
        Private Shared Function TextoAesBase64(ByVal texto As String, ByVal encrypt As Boolean) As String
            Try
                Using aes As AesManaged = New AesManaged()
                    ' ChaveAutenticacao must decode from Base64 to 16, 24 or 32 bytes. Any other
                    ' length throws here, and the method then passes the error to the caller.
                    aes.Key = System.Convert.FromBase64String(dadosConfigurador.ChaveAutenticacao)
                    ' ECB uses no IV, so the aes.IV passed to CreateEncryptor and CreateDecryptor
                    ' has no effect. The same text under the same key always gives the same
                    ' ciphertext.
                    aes.Mode = CipherMode.ECB
                    ' PKCS7 always adds 1 to 16 padding bytes, so even empty text encrypts to one
                    ' full block.
                    aes.Padding = PaddingMode.PKCS7

                    If (encrypt) Then
                        Using encryptor As ICryptoTransform = aes.CreateEncryptor(aes.Key, aes.IV)
                            Using ms As MemoryStream = New MemoryStream()
                                Using cryptoStream As CryptoStream = New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
                                    ' The writer must be disposed before ms.ToArray. Disposing it
                                    ' closes the CryptoStream, which writes the final padded
                                    ' block. Reading the array inside this Using would lose that
                                    ' block.
                                    Using writer As StreamWriter = New StreamWriter(cryptoStream)
                                        writer.Write(texto)
                                    End Using

                                    Return Convert.ToBase64String(ms.ToArray())
                                End Using
                            End Using
                        End Using
                    Else
                        ' Text that is not valid Base64 throws FormatException here, which the
                        ' Catch reports and rethrows.
                        Dim buffer = Convert.FromBase64String(texto)

                        Using decryptor As ICryptoTransform = aes.CreateDecryptor(aes.Key, aes.IV)

                            Using ms As MemoryStream = New MemoryStream(buffer)
                                Using cryptoStream As CryptoStream = New CryptoStream(ms, decryptor, CryptoStreamMode.Read)
                                    Using reader As StreamReader = New StreamReader(cryptoStream)
                                        Return reader.ReadToEnd()
                                    End Using
                                End Using
                            End Using

                        End Using

                    End If

                End Using
            Catch ex As Exception
                ' Any failure, including a key or Base64 text that cannot be read, shows a message
                ' and is passed on to the caller.
                MsgBox(GetExceptionInfo(ex, "Gemmap.TextoAesBase64"), vbInformation, "Atenção")
                Throw
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Encrypts "TESTE" with the configured key, posts it with the user key, and returns True
        ''' only when the reply contains the decrypted "&lt;mensagem&gt;TESTE&lt;/mensagem&gt;".
        ''' Otherwise it shows the sent user, the key and the reply, then returns False.
        ''' </summary>
        Private Shared Function TesteCriptografia() As Boolean
            Try
                Dim requestUri As String = String.Format("https://www.issmap.com.br/ws/rps/transmitir/{0}/", RetornaCodigoCidade())
                Dim xmlString As String = String.Format("<transmissao><key>{0}</key><mensagem>{1}</mensagem></transmissao>", dadosConfigurador.Usuario, TextoAesBase64("TESTE", True))
                Using client = New WebClient
                    client.Headers.Add("Content-Type", "application/xml")
                    Dim response = client.UploadString(requestUri, xmlString)
                    ' A reply that differs even slightly from this exact fragment is treated as a
                    ' failed check.
                    If response.Contains("<mensagem>TESTE</mensagem>") Then Return True

                    MsgBox($"Não foi possível se autenticar com a prefeitura, dados enviados:{vbCrLf}{vbCrLf}" +
                            $"Usuario: {dadosConfigurador.Usuario}{vbCrLf}" +
                            $"Chave Autenticação: {dadosConfigurador.ChaveAutenticacao}{vbCrLf}{vbCrLf}" +
                            $"Resposta da prefeitura:{vbCrLf}{response}{vbCrLf}{vbCrLf}" +
                            $"Favor verificar através do portal se a chave e usuário estão corretos, caso esteja, possivelmente ocorreu uma instabilidade no WebService da prefeitura!", MsgBoxStyle.Information, "Atenção")

                End Using
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Gemmap.TesteCriptografia"), vbInformation, "Atenção")
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Maps a status code to its description. Any code not listed returns an empty string.
        ''' Codes 210, 211 and 214 to 219 share one text.
        ''' </summary>
        Private Shared Function RetornaDescricaoErro(codigo As String) As String
            Select Case codigo
                Case "100"
                    Return "Processo concluído com sucesso"
                Case "200"
                    Return "Erro no recebimento dos dados"
                Case "201"
                    Return "Código da chave de criptografia (campo Key) Inválida"
                Case "202"
                    Return "Erro de criptografia"
                Case "203"
                    Return "Cadastro Contribuinte Mobiliário (CCM) não existe"
                Case "204"
                    Return "CNPJ/CPF do prestador não é a mesma do CCM dono da chave"
                Case "205"
                    Return "Senha Incorreta ou Inválida"
                Case "206"
                    Return "RPS Inválida (Não encontrou a RPS)"
                Case "207"
                    Return "RPS foi cancelada"
                Case "208"
                    Return "RPS possui uma solicitação de cancelamento"
                Case "209"
                    Return "O prazo para cancelamento da nota expirou"
                Case "210", "211", "214", "215", "216", "217", "218", "219"
                    Return "a 219 Erro no acesso aos Dados do Banco"
                Case "212"
                    Return "Contribuinte não liberado para emitir de RPS"
                Case "213"
                    Return "Contribuinte está bloqueado no sistema IssMap"
                Case "221"
                    Return "Erro na validação do campo Número da RPS"
                Case "222"
                    Return "Erro na validação do campo Data/Hora de Emissão da Nota"
                Case "223"
                    Return "Erro na validação do campo Descrição do Serviço da Nota"
                Case "224"
                    Return "Erro na validação do campo Flag de Cancelamento da Nota"
                Case "225"
                    Return "Erro na validação do campo Motivo do Cancelamento da Nota"
                Case "226"
                    Return "Erro na validação do campo Flag Retido na Fonte"
                Case "227"
                    Return "Erro na validação do campo Local de Execução"
                Case "228"
                    Return "Erro na validação do campo Código do Serviço Prestado"
                Case "229"
                    Return "Erro na validação do campo Serviço Prestado"
                Case "230"
                    Return "Erro na validação do campo Valor da Nota"
                Case "231"
                    Return "Erro na validação do campo Valor das Deduções"
                Case "232"
                    Return "Erro na validação do campo Valor da Base de Cálculo"
                Case "233"
                    Return "Erro na validação do campo Alíquota"
                Case "234"
                    Return "Erro na validação do campo Valor do ISS25"
                Case "235"
                    Return "Retenção não permitida"
                Case "236"
                    Return "Retenção não permitida para pessoa física"
                Case "237"
                    Return "E-mail Tomador Obrigatório em retenções"
                Case "241"
                    Return "Erro na validação do campo CPF/CNPJ do Prestador"
                Case "242"
                    Return "Erro na validação do campo Nome/Razão do Prestador"
                Case "243"
                    Return "Erro na validação do campo Endereço do Prestador"
                Case "244"
                    Return "Erro na validação do campo Cidade do Prestador"
                Case "245"
                    Return "Erro na validação do campo de Inscrição Municipal do Prest"
                Case "246"
                    Return "Erro na validação do campo Inscrição Estadual/Registro Geral do Prestador"
                Case "247"
                    Return "Erro na validação do campo Estado do Prestador"
                Case "248"
                    Return "Erro na validação do campo CEP do Prestador"
                Case "249"
                    Return "Erro na validação do campo Email do Prestador"
                Case "251"
                    Return "Erro na validação do campo CPF/CNPJ do Tomador"
                Case "252"
                    Return "Erro na validação do campo Nome/Razão do Tomador"
                Case "253"
                    Return "Erro na validação do campo Endereço do Tomador"
                Case "254"
                    Return "Erro na validação do campo Cidade do Tomador"
                Case "255"
                    Return "Erro na validação do campo Inscrição Municipal do Tomador"
                Case "256"
                    Return "Erro na validação do campo Inscrição Estadual/Registro Geral do Tomador"
                Case "257"
                    Return "Erro na validação do campo Estado do Tomador"
                Case "258"
                    Return "Erro na validação do campo CEP do Tomador"
                Case "259"
                    Return "Erro na validação do campo Email do Tomador"
                Case "261"
                    Return "Erro na validação da Pass"
                Case "262"
                    Return "Erro na validação da Key"
                Case "271"
                    Return "Erro de validação na porcentagem do campo porcentagemPIS"
                Case "272"
                    Return "Erro de validação na porcentagem do campo porcentagemCOFINS"
                Case "273"
                    Return "Erro de validação na porcentagem do campo porcentagemCSLL"
                Case "274"
                    Return "Erro de validação na porcentagem do campo porcentagemIRRF"
                Case "275"
                    Return "Erro de validação na porcentagem do campo porcentagemINSS"
                Case "276"
                    Return "Erro de validação na porcentagem do campo porcentagemOutros"
                Case "281"
                    Return "Erro de validação no valor do campo valorPIS"
                Case "282"
                    Return "Erro de validação no valor do campo valorCOFINS"
                Case "283"
                    Return "Erro de validação no valor do campo valorCSLL"
                Case "284"
                    Return "Erro de validação no valor do campo valorIRRF"
                Case "285"
                    Return "Erro de validação no valor do campo valorINSS"
                Case "286"
                    Return "Erro de validação no valor do campo valorOutros"
                Case "294"
                    Return "Sua cidade não permite este serviço"
                Case "295"
                    Return "Solicitação de Integração Pendente"
                Case "296"
                    Return "Solicitação Indeferida"
                Case "297"
                    Return "Integração Bloqueada"
                Case "298"
                    Return "Emissão de RPS não permitida em Homologação"
                Case "299"
                    Return "Sua cidade não possui emissão de RPS"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Sends a GET to the filled-in template URL and returns the absolute URI of the final
        ''' response. HttpWebRequest follows redirects by default, so this is the address after any
        ''' redirects. A blank input, a network error or an error status (GetResponse throws
        ''' WebException) gives an empty string, which is then stored as the NFS-e URL.
        ''' </summary>
        Private Shared Function RetornaUrlNfse(urlRequisicao As String) As String
            Try

                If String.IsNullOrWhiteSpace(urlRequisicao) Then Return String.Empty

                Dim request As HttpWebRequest = HttpWebRequest.CreateHttp(urlRequisicao)
                request.Method = "GET"

                Using response As HttpWebResponse = request.GetResponse
                    Return response.ResponseUri.AbsoluteUri
                End Using
            Catch
                Return String.Empty
            End Try
        End Function

    End Class

End Namespace
