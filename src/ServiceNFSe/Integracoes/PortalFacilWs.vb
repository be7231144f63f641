' Builds, sends and interprets NFS-e web service exchanges through Shared methods that read
' company and configuration state from dadosEmpresa and dadosConfigurador, and lot globals such as
' vNUMEROLOTE, vSERIE and vPROTOCOLO. Each request method (send, queries, cancellation) writes an
' XML file to a path obtained from RetornaPathPorServico and returns that path. TransmitirServicos
' loads an XML file from a given path, posts it to the matching operation and saves the reply
' under PATH_Respostas with the same file name. ProcessarRespostas reads a saved reply into a
' DataTable and records results through UPDATE_EnviosLoteRps, UPDATE_RPS and
' AtualizarRpsCancelado. When dadosEmpresa.Cidade is "UBA" the code uses the ABRASF 2.01 helpers
' and generated SOAP proxies; any other city gets a hand-built version 2.02 document and a raw
' SOAP envelope.
Imports System.Globalization
Imports System.Net
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.Util

Namespace Integracoes
''' <summary>
''' Every member is Shared and works on module-level state (vNUMEROLOTE, vSERIE, vPROTOCOLO,
''' dadosEmpresa, dadosConfigurador), so the lot-related calls depend on those globals still holding
''' the current lot's values.
''' </summary>
Public Class PortalFacilWs

#Region "Enviar Lote"

    ''' <summary>
    ''' Produces the lot request file and returns its path, or an empty string if any step throws,
    ''' so callers must treat an empty result as failure.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of ServiceNFSe.Models.NotaDados)) As String
        ' The path comes from the lot globals (lot number, first and last note, series), not from
        ' listaNotas, so those globals must be set for this lot before the call.
        Dim retorno As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRpsSincrono, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

        Try
            ' The full lot is written first to the returned path; the per-note files below are
            ' side copies and do not change it.
            MontarXml(listaNotas, retorno)
            listaNotas.ForEach(Sub(x)
                                   ' Temporary single-note file in the application folder, named
                                   ' by RPS number and series, e.g. RPS 10 series A gives
                                   ' TempPortalFacilWs10_A.xml.
                                   Dim path As String = String.Format("{0}\TempPortalFacilWs{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                   ' Reuses MontarXml with a one-item list, so each stored copy is
                                   ' a complete lot document holding just this RPS.
                                   MontarXml(New List(Of ServiceNFSe.Models.NotaDados) From {x}, path)
                                   ' GravarXmlRps receives the temporary file before it is deleted
                                   ' on the next line, keyed by company, lot, RPS number and
                                   ' series.
                                   GravarXmlRps(path, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   IO.File.Delete(path)
                               End Sub)
        Catch ex As Exception
            ' The exception is shown to the user rather than rethrown.
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Writes an EnviarLoteRpsSincronoEnvio document for the given notes to path. Element order
    ''' follows the writer calls exactly, and every WriteStartElement is paired with a
    ''' WriteEndElement further down, so adding or moving an element means keeping those pairs
    ''' balanced.
    ''' </summary>
    Private Shared Sub MontarXml(listaNotas As List(Of ServiceNFSe.Models.NotaDados), path As String)
        ' For "UBA" the whole document comes from the shared ABRASF 2.01 generator and nothing
        ' below runs.
        If dadosEmpresa.Cidade.Equals("UBA") Then
            PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, vNUMEROLOTE, path, True, RetornarNamespaceMunicipio(), "2.01", True, False, Encoding.UTF8, True, True, True, False, False, False, 4, False, True, False)
            Return
        End If

        ' The writer creates or truncates the file at path and encodes it as UTF-8.
        Using writer As New XmlTextWriter(path, Encoding.UTF8)
            With writer
                .Formatting = Formatting.Indented
                .WriteStartDocument()
                .WriteStartElement("EnviarLoteRpsSincronoEnvio")
                .WriteAttributeString("xmlns", RetornarNamespaceMunicipio)
                .WriteStartElement("LoteRps")
                ' Lot Id is "Id", the lot number and "LOTE", e.g. lot 15 gives Id15LOTE.
                .WriteAttributeString("Id", "Id" & vNUMEROLOTE & "LOTE")

                ' Lots built here always declare version 2.02, matching the nfse_v202 schema
                ' namespace from RetornarNamespaceMunicipio.
                .WriteAttributeString("versao", "2.02")

                .WriteElementString("NumeroLote", vNUMEROLOTE)
                .WriteStartElement("CpfCnpj")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                .WriteEndElement()
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                ' QuantidadeRps is the list count, so it always matches the number of Rps elements
                ' written below.
                .WriteElementString("QuantidadeRps", listaNotas.Count.ToString)
                .WriteStartElement("ListaRps")

                ' Each note becomes Rps > InfDeclaracaoPrestacaoServico, holding the inner Rps
                ' identification, Competencia, Servico, Prestador, Tomador and the regime flags.
                For Each item In listaNotas
                    .WriteStartElement("Rps")
                    .WriteStartElement("InfDeclaracaoPrestacaoServico")
                    ' Declaration Id joins number and series, e.g. RPS 10 series A gives Id10A,
                    ' while the inner Rps Id on the next element omits the series (Id10).
                    .WriteAttributeString("Id", "Id" & item.NumeroRps & item.SerieRps)
                    .WriteStartElement("Rps")
                    .WriteAttributeString("Id", "Id" & item.NumeroRps)
                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", item.NumeroRps)
                    .WriteElementString("Serie", item.SerieRps)
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement()
                    ' CDate parses DataEmissao with the current culture; only the date part is
                    ' sent, and Competencia below reuses the same date.
                    .WriteElementString("DataEmissao", CDate(item.DataEmissao).ToString("yyyy-MM-dd"))
                    .WriteElementString("Status", "1")
                    ' Closes the inner Rps element opened for identification.
                    .WriteEndElement()
                    .WriteElementString("Competencia", CDate(item.DataEmissao).ToString("yyyy-MM-dd"))

                    .WriteStartElement("Servico")
                    .WriteStartElement("Valores")
                    ' Amounts use invariant culture so the decimal separator is always a dot, e.g.
                    ' 1234.5 becomes 1234.50 regardless of regional settings.
                    .WriteElementString("ValorServicos", item.ValorServicos.ToString("0.00", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorDeducoes", "0.00")
                    ' Federal retentions are sent only when the note marks them as deducted;
                    ' otherwise 0.00 is written, e.g. ValorPIS 6.5 with DeduzPIS false gives 0.00.
                    .WriteElementString("ValorPis", If(item.DeduzPIS, item.ValorPIS, 0).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorCofins", If(item.DeduzCOFINS, item.ValorCOFINS, 0).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorInss", If(item.DeduzINSS, item.ValorINSS, 0).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorIr", If(item.DeduzIR, item.ValorIR, 0).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorCsll", If(item.DeduzCSLL, item.ValorCSLL, 0).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("OutrasRetencoes", item.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorIss", item.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    ' The rate is written with four decimals, e.g. 0.05 becomes 0.0500, while
                    ' money fields use two.
                    .WriteElementString("Aliquota", item.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                    .WriteElementString("DescontoIncondicionado", "0.00")
                    .WriteElementString("DescontoCondicionado", "0.00")
                    .WriteEndElement()

                    ' 1 means retained and 2 not retained; ResponsavelRetencao is written only in
                    ' the retained case, always with value 1.
                    .WriteElementString("IssRetido", If(item.DeduzISS, "1", "2"))
                    If item.DeduzISS Then .WriteElementString("ResponsavelRetencao", "1")
                    ' Rebuilds the service item as two characters, a dot and two characters: 1401
                    ' gives 14.01, and an already dotted 14.01 also gives 14.01 because only the
                    ' first and last two characters are kept.
                    .WriteElementString("ItemListaServico", Left(item.ItemListaServico, 2) & "." & Right(item.ItemListaServico, 2))

                    ' CNAE and municipal tax code are optional and omitted entirely when blank
                    ' rather than sent empty.
                    If Not String.IsNullOrWhiteSpace(item.CodigoCnae) Then
                        .WriteElementString("CodigoCnae", item.CodigoCnae)
                    End If

                    If Not String.IsNullOrWhiteSpace(item.CodigoTributacaoMunicipio) Then
                        .WriteElementString("CodigoTributacaoMunicipio", item.CodigoTributacaoMunicipio)
                    End If

                    ' The base description comes from RetornaTextoNota; the unit checks below may
                    ' append to it before it is cut.
                    Dim textoNota As String = RetornaTextoNota(item, True, True, True)

                    ' Units 421 and 427 append the client's state registration; unit 421 also
                    ' appends the custom text when the note uses it and SeparaServicos is enabled.
                    If dadosEmpresa.Unidade = "421" OrElse dadosEmpresa.Unidade = "427" Then
                        textoNota += String.Format(" (Inscricao Estadual Tomador: {0})", item.ClienteInscricaoEstadual)

                        If dadosEmpresa.Unidade = "421" AndAlso item.UsaTextoPersonalizado AndAlso dadosConfigurador.SeparaServicos Then
                            textoNota += String.Format(" {0}", item.TextoPersonalizado)
                        End If
                    End If

                    ' Discriminacao keeps only the first 2000 characters, so appended text past
                    ' that limit is dropped.
                    .WriteElementString("Discriminacao", Left(textoNota, 2000))
                    ' Service location prefers the note's own IBGE code and falls back to the
                    ' client's general-data code when it is blank.
                    .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(item.IbgePrestacaoServico), item.IbgePrestacaoServico, item.IbgeClienteDadosGerais))
                    ' ExigibilidadeISS carries the client's nature-of-operation code unchanged.
                    .WriteElementString("ExigibilidadeISS", item.ClienteNaturezaOperacao)

                    ' MunicipioIncidencia is written only for nature codes 1, 6 and 7, using the
                    ' ISS incidence IBGE code or, if that is blank, the note's IBGE code.
                    If item.ClienteNaturezaOperacao.Equals("1") OrElse item.ClienteNaturezaOperacao.Equals("6") OrElse item.ClienteNaturezaOperacao.Equals("7") Then
                        Dim municipio As String = If(Not String.IsNullOrWhiteSpace(item.IbgeIncidenciaIss), item.IbgeIncidenciaIss, item.IbgeNotaFiscal)
                        .WriteElementString("MunicipioIncidencia", municipio)
                    End If

                    ' Closes Servico; the provider block follows.
                    .WriteEndElement()
                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    ' Provider municipal registration is omitted when blank.
                    If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()

                    .WriteStartElement("Tomador")
                    .WriteStartElement("IdentificacaoTomador")
                    .WriteStartElement("CpfCnpj")
                    ' CnpjCpf carries a type prefix: a value containing Cnpj writes a Cnpj
                    ' element, anything else a Cpf element, and both prefixes are stripped, e.g.
                    ' Cpf followed by eleven digits writes just the digits inside Cpf.
                    .WriteElementString(If(item.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), item.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    .WriteEndElement()
                    If Not String.IsNullOrWhiteSpace(item.ClienteInscricaoMunicipal) Then .WriteElementString("InscricaoMunicipal", item.ClienteInscricaoMunicipal)
                    .WriteEndElement()
                    ' Name, street, complement and district are cut to 150, 125, 60 and 60
                    ' characters and then passed through removerCaracteresEspeciais.
                    .WriteElementString("RazaoSocial", ServiceNFSe.Util.Funcoes.removerCaracteresEspeciais(Left(item.ClienteRazao, 150)))
                    .WriteStartElement("Endereco")
                    .WriteElementString("Endereco", ServiceNFSe.Util.Funcoes.removerCaracteresEspeciais(Left(item.Endereco, 125)))
                    ' The street number is sent, cut to 10 characters, for every
                    ' FormaEnvioNumeroEndereco setting except NaoEnviar.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("Numero", Left(item.EnderecoNumero.ToString, 10))
                    End If
                    If Not String.IsNullOrWhiteSpace(item.ComplementoEndereco) Then .WriteElementString("Complemento", ServiceNFSe.Util.Funcoes.removerCaracteresEspeciais(Left(item.ComplementoEndereco, 60)))
                    .WriteElementString("Bairro", ServiceNFSe.Util.Funcoes.removerCaracteresEspeciais(Left(item.Bairro, 60)))
                    ' The address city uses IbgeNotaFiscal, which can differ from the service
                    ' location written in Servico.
                    .WriteElementString("CodigoMunicipio", item.IbgeNotaFiscal)
                    .WriteElementString("Uf", item.Estado)
                    .WriteElementString("Cep", item.Cep)
                    .WriteEndElement()

                    ' Contato is written only when there is a phone or e-mail, and each child only
                    ' when it has a value.
                    If Not String.IsNullOrWhiteSpace(item.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(item.ClienteEmailNotaDigital) Then
                        .WriteStartElement("Contato")
                        If Not String.IsNullOrWhiteSpace(item.ClienteTelefone) Then .WriteElementString("Telefone", item.ClienteTelefone)
                        ' Only the first address of a semicolon-separated list is sent, cut to 80
                        ' characters, e.g. a;b sends a.
                        If Not String.IsNullOrWhiteSpace(item.ClienteEmailNotaDigital) Then .WriteElementString("Email", Left(item.ClienteEmailNotaDigital.Split(New Char() {";"c}).First, 80))
                        .WriteEndElement()
                    End If

                    ' Closes Tomador.
                    .WriteEndElement()
                    ' The special regime element is omitted when the setting is empty or 0.
                    If Not String.IsNullOrEmpty(dadosConfigurador.RegimeTributacao) AndAlso dadosConfigurador.RegimeTributacao <> "0" Then .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao.ToString)
                    ' Simples Nacional and fiscal incentive flags use 1 for yes and 2 for no, like
                    ' IssRetido.
                    .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                    .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

                    ' Closes InfDeclaracaoPrestacaoServico and then the outer Rps for this note.
                    .WriteEndElement()
                    .WriteEndElement()
                Next
                ' Closes ListaRps, LoteRps and the root element, in that order, before ending the
                ' document.
                .WriteEndElement()
                .WriteEndElement()
                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
        End Using
    End Sub

#End Region

#Region "Consultar Lote"
    ''' <summary>
    ''' Writes the lot query request for the given protocol and returns its path; numeroLote is used
    ''' only to build the path.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(codigoEmpresa As Integer, protocolo As String, numeroLote As String) As String
        Dim retorno As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, codigoEmpresa, "", False)

        PadraoAbrasf.GerarXmlConsultaLoteRpsV200(retorno, protocolo, RetornarNamespaceMunicipio(), Nothing)

        Return retorno
    End Function

#End Region

#Region "Consultar Nfs-e por RPS"

    ''' <summary>
    ''' Writes the query-by-RPS request for the RPS number and series and returns the file path;
    ''' numeroLote is used only by RetornaPathPorServico.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(codigoEmpresa As Integer, numeroRps As String, serie As String, numeroLote As String) As String
        Dim retorno As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codigoEmpresa, "", False)

        PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(retorno, numeroRps, serie, RetornarNamespaceMunicipio(), Nothing)

        Return retorno
    End Function

#End Region

#Region "Consultar Nfs-e por Faixa"

    ''' <summary>
    ''' Writes a range query starting at notaInicial; the path uses the global lot number and series
    ''' together with codEmpresa and notaInicial.
    ''' </summary>
    Public Shared Function ConsultarNfseFaixaEnvio(codEmpresa As String, notaInicial As String) As String
        Dim retorno As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfseFaixa, False, vNUMEROLOTE, 0, 0, vSERIE, codEmpresa, notaInicial, False)

        PadraoAbrasf.GerarXmlConsultaNfseFaixaV200(retorno, notaInicial, RetornarNamespaceMunicipio(), Nothing)

        Return retorno
    End Function

#End Region

#Region "Cancelar Nfse"
    ''' <summary>
    ''' Writes a cancellation request for the NFS-e number with the given cancellation code; the
    ''' path is built from company and NFS-e number with zero lot and note values.
    ''' </summary>
    Public Shared Function CancelarNfse(numeroNfse As String, codigoEmpresa As Integer, codCancelamento As String) As String
        Dim retorno As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroNfse, False)

        PadraoAbrasf.GerarXmlCancelamentoNfseV200(retorno, numeroNfse, codCancelamento, RetornarNamespaceMunicipio, Nothing, False)

        Return retorno
    End Function

#End Region

#Region "Transmitir"

    ''' <summary>
    ''' Loads the XML file, sends it to the operation chosen by servico and saves the reply under
    ''' PATH_Respostas, returning True when a reply was saved. It returns False after the
    ''' no-response message, when the request helper fails with a non-empty reply, and when an
    ''' exception occurs with no reply.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As System.Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
        Dim retornoWs As String = String.Empty
        ' The response file name mirrors the request file name, so the reply can later be found by
        ' the same name.
        Dim pathResposta As String = PATH_Respostas & IO.Path.GetFileName(pathArquivoAssinado)

        Dim doc As New XmlDocument
        Dim xmlCabecalho As String = String.Empty
        ' Web service operation name for the service, used in the raw envelope and SOAP action.
        Dim metodo As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)

        Try
            ' Loading into XmlDocument requires well-formed XML; doc.OuterXml is then what is
            ' actually sent.
            doc.Load(pathArquivoAssinado)

            If dadosEmpresa.Cidade.Equals("UBA") Then
                ' UBA requests carry a fixed 2.01 header in the municipal namespace, passed
                ' separately from the data message.
                xmlCabecalho = String.Format("<cabecalho xmlns=""{0}"" versao=""2.01""><versaoDados>2.01</versaoDados></cabecalho>", RetornarNamespaceMunicipio)

                ' Production and homologation use separate generated proxies with identical call
                ' patterns; both get the configured timeout, proxy settings and client certificate
                ' before any call.
                If dadosConfigurador.AmbienteProducao Then
                    Using ws As New PORTALFACIL_Uba_P.NfseWSService
                        ws.Timeout = dadosConfigurador.Timeout
                        ConfigurarPROXY(ws)
                        ws.ClientCertificates.Add(certificado)

                        ' A service not listed leaves retornoWs empty, so LoadXml below throws and
                        ' control reaches the catch with no reply.
                        Select Case servico
                            Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                                retornoWs = ws.RecepcionarLoteRpsSincrono(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.ConsultarLoteRps
                                retornoWs = ws.ConsultarLoteRps(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.ConsultarNfsePorRps
                                retornoWs = ws.ConsultarNfsePorRps(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.ConsultarNfseFaixa
                                retornoWs = ws.ConsultarNfsePorFaixa(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.CancelarNfse
                                retornoWs = ws.CancelarNfse(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.SubstituirNfse
                                retornoWs = ws.SubstituirNfse(xmlCabecalho, doc.OuterXml)
                        End Select
                    End Using
                Else
                    Using wsdev As New PORTALFACIL_Uba_H.NfseWSService
                        wsdev.Timeout = dadosConfigurador.Timeout
                        ConfigurarPROXY(wsdev)
                        wsdev.ClientCertificates.Add(certificado)

                        Select Case servico
                            Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                                retornoWs = wsdev.RecepcionarLoteRpsSincrono(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.ConsultarLoteRps
                                retornoWs = wsdev.ConsultarLoteRps(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.ConsultarNfsePorRps
                                retornoWs = wsdev.ConsultarNfsePorRps(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.ConsultarNfseFaixa
                                retornoWs = wsdev.ConsultarNfsePorFaixa(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.CancelarNfse
                                retornoWs = wsdev.CancelarNfse(xmlCabecalho, doc.OuterXml)
                            Case Enumeradores.Servicos.SubstituirNfse
                                retornoWs = wsdev.SubstituirNfse(xmlCabecalho, doc.OuterXml)
                        End Select


                    End Using
                End If

                ' The reply passes through NormalizaXml, then replaces the request document in doc
                ' and is saved as the response file.
                retornoWs = NormalizaXml(retornoWs, True, False)
                doc.LoadXml(retornoWs)
                doc.Save(pathResposta)

                Return True
            Else

                ' URLs derive from UrlWebService: one ending in webservice/servicos.asmx?wsdl
                ' gives a base ending in webservice/servicos and a namespace ending in
                ' webservice/nfse.wsdl; every occurrence of servicos is replaced.
                Dim urlBase As String = dadosConfigurador.UrlWebService.Replace(".asmx?wsdl", String.Empty)
                Dim urlWs As String = urlBase.Replace("servicos", "nfse.wsdl")

                ' Header and data sit in CDATA sections inside the request element named after the
                ' operation, so the data XML travels as text without escaping; the header comes
                ' from PadraoAbrasf.RetornarCabecalho for version 2.02.
                Dim xmlRequisicao As String = String.Format("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:nfse=""{0}"">
                                        <soapenv:Header/>
                                        <soapenv:Body>
                                           <nfse:{1}Request>
                                              <nfseCabecMsg><![CDATA[{2}]]></nfseCabecMsg>
                                              <nfseDadosMsg><![CDATA[{3}]]></nfseDadosMsg>
                                           </nfse:{4}Request>
                                        </soapenv:Body>
                                     </soapenv:Envelope>", urlWs, metodo, PadraoAbrasf.RetornarCabecalho("2.02"), doc.OuterXml, metodo)

                ' The SOAP action is urlBase, # and the operation name; on success the reply text
                ' is parsed and saved as the response file.
                If RequisicaoWebServiceRestSharp(servico, String.Format("{0}#{1}", urlBase, metodo), urlBase, xmlRequisicao, retornoWs, certificado, True, Encoding.UTF8, True, False, True, True, Nothing, "") Then
                    doc.LoadXml(retornoWs)
                    doc.Save(pathResposta)
                    Return True
                Else
                    ' The message is shown only for an empty reply; a failed request with a
                    ' non-empty reply falls through to Return False without a message.
                    If String.IsNullOrWhiteSpace(retornoWs) Then
                        MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbNewLine &
                               "- Bloqueio por Proxy ou FireWall;" & vbNewLine &
                               "- Problemas com a conexão;" & vbNewLine &
                               "- Problemas com o WebService;", MsgBoxStyle.Information, "Atenção")
                        Return False
                    End If
                End If

            End If

        Catch ex As Exception
            ' If a reply arrived before the failure, e.g. one LoadXml could not parse, it is
            ' written by GravarRetornoWsXmlPadrao and the call still returns True.
            If Not String.IsNullOrWhiteSpace(retornoWs) Then
                GravarRetornoWsXmlPadrao(servico, retornoWs, pathResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            Else
                ' With no reply, finalizarSqlTransaction runs before the error message, and the
                ' method returns False.
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "transmitirServicos. Serviço: " & CInt(servico)), MsgBoxStyle.Information, "Atenção")
            End If
        End Try

        Return False
    End Function
#End Region

#Region "Processar Respostas"

    ''' <summary>
    ''' Reads a saved reply into a DataSet and turns it into a result table along one of three
    ''' paths: a SOAP fault, service error messages, or a per-service success case, updating records
    ''' along the way. Any exception is shown to the user and the table built so far is returned, so
    ''' an empty table can mean no rows or a failure.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
        Dim dtRetorno As New DataTable

        ' Synchronous sends are treated as EnviarLoteRps from here on, so their replies use that
        ' service's column layout and success case.
        If servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) Then
            servico = Enumeradores.Servicos.EnviarLoteRps
        End If

        Try
            Using ds As New DataSet
                ' ReadXml maps each repeated element name to a table, so fields below are looked
                ' up by element name and row index.
                ds.ReadXml(arquivoResposta)

                ' A fault or MensagemRetorno table marks an error; for cancellation this rule is
                ' replaced and only a missing Confirmacao table counts as an error.
                Dim possuiErro As Boolean = (ds.Tables.Contains("faultstring") OrElse ds.Tables.Contains("MensagemRetorno"))
                If servico.Equals(Enumeradores.Servicos.CancelarNfse) Then possuiErro = Not ds.Tables.Contains("Confirmacao")

                ' Query services set consultas, which is passed to the UPDATE_EnviosLoteRps calls
                ' below except the send success case.
                Dim consultas As Boolean = servico.Equals(Enumeradores.Servicos.ConsultarLoteRps) OrElse
                    servico.Equals(Enumeradores.Servicos.ConsultarNfseFaixa) OrElse
                    servico.Equals(Enumeradores.Servicos.ConsultarNfsePorRps)

                ' Monta um DataTable (ArquivosRps) somente com as colunas utilizadas no Layout
                CriarColunasDataTable(dtRetorno, RetornarColunasDataTable(servico, possuiErro, False))

                ' A SOAP fault takes priority over MensagemRetorno: one row per fault string, all
                ' with the code from the first Fault row, and the joined texts stored on the lot.
                If ds.Tables.Contains("faultstring") Then
                    Dim mensagens As String = String.Empty

                    For i As Integer = 0 To ds.Tables("faultString").Rows.Count - 1
                        Dim mensagem As String = retornarCampoXml(ds, "faultString", i, "faultString_Text", False)
                        Dim dr As DataRow = dtRetorno.NewRow()
                        dr("NumeroLote") = vNUMEROLOTE
                        dr("Situacao") = "Processado com Erro"
                        dr("Protocolo") = vPROTOCOLO
                        dr("Codigo") = retornarCampoXml(ds, "Fault", 0, "faultcode", False)
                        dr("Mensagem") = mensagem
                        ' A message mentioning CERTIFICADO in any letter case gets a hint to check
                        ' the linked certificate; others get no correction.
                        dr("Correcao") = If(mensagem.ToUpper.Contains("CERTIFICADO"), "Verifique se o certificado digital vinculado é o correto.", "")
                        dtRetorno.Rows.Add(dr)
                        mensagens &= mensagem
                    Next

                    ' Atualiza o arquivo com os retornos da consulta
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Processado com Erro", mensagens, consultas)
                ElseIf possuiErro Then
                    ' These keep the last row's values after the loop, which the cancellation
                    ' check below uses.
                    Dim codigo As String = String.Empty
                    Dim mensagem As String = String.Empty
                    Dim correcao As String = String.Empty

                    Dim mensagens As String = String.Empty

                    For i As Integer = 0 To ds.Tables("MensagemRetorno").Rows.Count - 1
                        ' Fields are read only when their column exists; a missing column keeps
                        ' the value from the previous row, or empty on the first row.
                        If ds.Tables("MensagemRetorno").Columns.Contains("Codigo") Then codigo = retornarCampoXml(ds, "MensagemRetorno", i, "Codigo", False)
                        If ds.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then mensagem = retornarCampoXml(ds, "MensagemRetorno", i, "Mensagem", False)
                        If ds.Tables("MensagemRetorno").Columns.Contains("Correcao") Then correcao = retornarCampoXml(ds, "MensagemRetorno", i, "Correcao", False)

                        ' Each message adds to the lot summary, e.g. code A1, message Falha and no
                        ' correction give "A1: Falha-;", and with correction Ajuste give "A1:
                        ' Falha-Ajuste;".
                        mensagens &= If(String.IsNullOrWhiteSpace(codigo), "", codigo & ": ") &
                                    If(String.IsNullOrWhiteSpace(mensagem), "", mensagem & "-") &
                                    If(String.IsNullOrWhiteSpace(correcao), ";", correcao & ";")

                        Dim dr As DataRow = dtRetorno.NewRow()
                        dr("NumeroLote") = vNUMEROLOTE
                        dr("Situacao") = "Processado com Erro"
                        dr("Protocolo") = vPROTOCOLO
                        dr("Codigo") = codigo
                        dr("Mensagem") = mensagem
                        dr("Correcao") = correcao
                        dtRetorno.Rows.Add(dr)
                    Next

                    ' When the last returned code is E79 or E906, a cancellation error still marks
                    ' the RPS as cancelled locally with the current time.
                    If servico.Equals(Enumeradores.Servicos.CancelarNfse) AndAlso (codigo.Equals("E79") OrElse codigo.Equals("E906")) Then
                        AtualizarRpsCancelado(Now, numeroRps, numeroNfse, "", "")
                    End If

                    ' Cancellation errors never update the lot record.
                    If servico <> Enumeradores.Servicos.CancelarNfse Then
                        ' Atualiza o arquivo com os retornos da consulta
                        UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Processado com Erro", mensagens, consultas)
                    End If
                Else
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRps
                            Dim vdataRecebimento As String = ""
                            ' The send result replaces whatever columns were created above with
                            ' just these four.
                            dtRetorno.Columns.Clear()

                            If Not dtRetorno.Columns.Contains("NumeroLote") Then dtRetorno.Columns.Add("NumeroLote", GetType(String))
                            If Not dtRetorno.Columns.Contains("Situacao") Then dtRetorno.Columns.Add("Situacao", GetType(String))
                            If Not dtRetorno.Columns.Contains("Protocolo") Then dtRetorno.Columns.Add("Protocolo", GetType(String))
                            If Not dtRetorno.Columns.Contains("DataRecebimento") Then dtRetorno.Columns.Add("DataRecebimento", GetType(String))

                            ' The protocol is stored in the shared vPROTOCOLO, which the lot
                            ' update here and later error rows reuse.
                            vPROTOCOLO = retornarCampoXml(ds, "EnviarLoteRpsSincronoResposta", 0, "Protocolo", False)
                            ' The T between date and time becomes a space.
                            vdataRecebimento = retornarCampoXml(ds, "EnviarLoteRpsSincronoResposta", 0, "DataRecebimento", False).Replace("T", " ")

                            Dim linha As DataRow = dtRetorno.NewRow()
                            linha("NumeroLote") = vNUMEROLOTE
                            linha("Situacao") = "Enviado"
                            linha("Protocolo") = vPROTOCOLO
                            linha("DataRecebimento") = vdataRecebimento
                            dtRetorno.Rows.Add(linha)

                            ' Atualiza o arquivo com os retornos da consulta
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Enviado", String.Empty, False)

                        ' One result row per CompNfse element; row i of IdentificacaoRps and
                        ' InfNfse is taken to belong to the same note.
                        Case Enumeradores.Servicos.EnviarLoteRpsSincrono,
                             Enumeradores.Servicos.ConsultarLoteRps,
                             Enumeradores.Servicos.ConsultarNfsePorRps,
                             Enumeradores.Servicos.ConsultarNfseFaixa

                            If servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) Then
                                vPROTOCOLO = retornarCampoXml(ds, "EnviarLoteRpsSincronoResposta", 0, "Protocolo", False)
                            End If

                            Dim TotalRps As Integer = ds.Tables("CompNfse").Rows.Count

                            For i As Integer = 0 To TotalRps - 1
                                Dim linha As DataRow = dtRetorno.NewRow()

                                linha("NumeroLote") = vNUMEROLOTE
                                linha("NumeroRPS") = retornarCampoXml(ds, "IdentificacaoRps", i, "Numero", False)
                                ' The series comes from the global vSERIE, not from the reply.
                                linha("SerieRPS") = vSERIE

                                linha("NumeroNFSe") = retornarCampoXml(ds, "InfNfse", i, "Numero", False)

                                Dim data As DateTime = Now
                                ' A missing or unparseable emission date falls back to the current
                                ' time, which also sets Competencia as month/year, e.g. a March
                                ' emission gives 03/ followed by the year.
                                If Not DateTime.TryParse(retornarCampoXml(ds, "InfNfse", i, "DataEmissao", False), data) Then data = Now
                                linha("DataEmissaoNFSe") = data.ToString("dd/MM/yyyy HH:mm:ss")
                                linha("Competencia") = data.ToString("MM/yyyy")
                                linha("CodigoVerificacao") = retornarCampoXml(ds, "InfNfse", i, "CodigoVerificacao", False)
                                linha("URL NFS-e") = String.Empty

                                ' The authenticity link is filled only when a URL template is
                                ' configured; otherwise the column stays empty.
                                If Not String.IsNullOrWhiteSpace(dadosConfigurador.UrlAutenticidade) Then
                                    ' The taker document is read from CpfCnpj row i + 2, trying
                                    ' Cpf first and then Cnpj.
                                    Dim cnpjTomador As String = retornarCampoXml(ds, "CpfCnpj", i + 2, "Cpf", False)

                                    If String.IsNullOrWhiteSpace(cnpjTomador) Then
                                        cnpjTomador = retornarCampoXml(ds, "CpfCnpj", i + 2, "Cnpj", False)
                                    End If

                                    linha("URL NFS-e") = RetornaUrlAutenticidade(dadosConfigurador.UrlAutenticidade, dadosEmpresa.CNPJ, cnpjTomador, linha.Item("CodigoVerificacao"), linha.Item("NumeroNFSe"))
                                End If

                                dtRetorno.Rows.Add(linha)

                                ' Service codes echoed in the reply are passed to UPDATE_RPS
                                ' together with the NFS-e data.
                                Dim codigoTributacaoMunicipio As String = retornarCampoXml(ds, "Servico", i, "CodigoTributacaoMunicipio", False)
                                Dim codigoCnae As String = retornarCampoXml(ds, "Servico", i, "CodigoCnae", False)
                                Dim exigibilidadeISS As String = retornarCampoXml(ds, "Servico", i, "ExigibilidadeISS", False)
                                Dim itemListaServico As String = retornarCampoXml(ds, "Servico", i, "ItemListaServico", False)
                                Dim codigoMunicipio As String = retornarCampoXml(ds, "Servico", i, "CodigoMunicipio", False)

                                Dim RetornoZip = Nothing
                                ' The reply file is zipped and stored only when it holds exactly
                                ' one CompNfse; otherwise Nothing is passed.
                                If TotalRps = 1 Then
                                    RetornoZip = ZipUtil.CompactarArquivoXML(arquivoResposta)
                                End If

                                UPDATE_RPS(linha("NumeroNFSe"),
                                           linha("CodigoVerificacao"),
                                           linha("URL NFS-e"),
                                           data,
                                           linha("Competencia"),
                                           linha("NumeroRPS"),
                                           linha("SerieRPS"),
                                           linha("NumeroLote"),
                                           codigoTributacaoMunicipio,
                                           codigoCnae,
                                           exigibilidadeISS,
                                           itemListaServico,
                                           codigoMunicipio,
                                           RetornoZip,
                                           "")

                                Dim aliquota As String = String.Empty

                                'Verificando se foi gerada uma RPS derivada de uma OS
                                If VerificaRPSgeradaOS(linha("NumeroRPS"), vSERIE, aliquota) Then
                                    ' The aliquota filled by VerificaRPSgeradaOS is passed to the
                                    ' OS emission event.
                                    RegistraEventoEmissaoNFSeOS(linha("NumeroNFSe"), vSERIE, linha("NumeroRPS"), aliquota)
                                End If

                                ' The lot status is set once, on the first NFS-e, with the query
                                ' flag.
                                If i = 0 Then UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, consultas)
                            Next

                        Case Enumeradores.Servicos.CancelarNfse
                            Dim dataCancelamento As Date = Now
                            ' Cancellation time is read from CancelarNfseResposta, then from
                            ' Confirmacao, and falls back to now when neither parses.
                            Dim dataHora As String = retornarCampoXml(ds, "CancelarNfseResposta", 0, "DataHora", False)

                            If String.IsNullOrWhiteSpace(dataHora) Then
                                dataHora = retornarCampoXml(ds, "Confirmacao", 0, "DataHora", False)
                            End If

                            If Not Date.TryParse(dataHora, dataCancelamento) Then
                                dataCancelamento = Now
                            End If

                            Dim linha As DataRow = dtRetorno.NewRow()
                            linha("NumeroNfse") = numeroNfse
                            ' The Status column receives the RPS number passed in by the caller.
                            linha("Status") = numeroRps
                            linha("DataCancelamento") = dataCancelamento.ToString("dd/MM/yyyy HH:mm:ss")
                            dtRetorno.Rows.Add(linha)

                            ' Atualiza o arquivo com os retornos da consulta
                            AtualizarRpsCancelado(dataCancelamento, numeroRps, numeroNfse, "", "")
                    End Select
                End If
            End Using
        Catch ex As Exception
            ' The error is shown and the partly built table is still returned below.
            MsgBox(GetExceptionInfo(ex, $"ProcessarRespostas Servico:{servico}"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return dtRetorno
    End Function

#End Region

    ''' <summary>
    ''' Namespace written into generated documents and the UBA header: fixed for UBA, otherwise
    ''' derived from UrlWebService.
    ''' </summary>
    Private Shared Function RetornarNamespaceMunicipio() As String
        Select Case dadosEmpresa.Cidade
            Case "UBA"
                Return "http://nfe.uba.mg.gov.br/schema/nfse_v201.xsd"

            Case Else
                ' A URL ending in webservice/servicos.asmx?wsdl becomes one ending in
                ' schema/nfse_v202.xsd, and every https in it becomes http.
                Return dadosConfigurador.UrlWebService.Replace("webservice/servicos.asmx?wsdl", "schema/nfse_v202.xsd") _
                                                      .Replace("https", "http")
        End Select
    End Function

    ''' <summary>
    ''' Fills the URL template, fetches the page and returns the first link found in it, or an empty
    ''' string when either URL is not a valid http or https address or anything in the fetch and
    ''' extraction throws.
    ''' </summary>
    Private Shared Function RetornaUrlAutenticidade(url As String, cnpjPrestador As String, cnpjTomador As String, codigoVerificacao As String, numeroNfse As String) As String
        ' Each placeholder {DOCPRESTADOR}, {DOCTOMADOR}, {CV} and {NFSE} is replaced wherever it
        ' appears; a template without them is fetched as is.
        Dim url_autenticidade As String = url.Replace("{DOCPRESTADOR}", cnpjPrestador) _
                                             .Replace("{DOCTOMADOR}", cnpjTomador) _
                                             .Replace("{CV}", codigoVerificacao) _
                                             .Replace("{NFSE}", numeroNfse)

        If IsValidHttpHttpsUrl(url_autenticidade) Then
            Try
                Using client As New WebClient()
                    ' The marker is the text <a href=\" with a backslash before the quote, and the
                    ' link ends at the next backslash-quote pair.
                    Dim urlRecuperarLink As String = "<a href=\"""
                    Dim html = client.DownloadString(url_autenticidade)
                    ' Extraction starts right after the marker; an out-of-range Substring throws
                    ' and ends in the empty Catch, giving an empty result.
                    Dim i = html.IndexOf(urlRecuperarLink) + urlRecuperarLink.Length
                    Dim urlRetorno As String = html.Substring(i, html.IndexOf("\""", i) - i)

                    ' The extracted text is returned only if it is itself a valid http or https
                    ' URL.
                    If IsValidHttpHttpsUrl(urlRetorno) Then
                        Return urlRetorno
                    End If
                End Using
            Catch
            End Try
        End If

        Return String.Empty
    End Function

End Class
End Namespace
