' Builds the XML requests for a municipal NFS-e web service: a lot of RPS for sending, a lot
' query, an NFS-e query by RPS, and a cancellation. Each request is written to the path that
' RetornaPathPorServico gives for the service. TransmitirServicos loads a file from disk, rewrites
' parts of its text, wraps it in a SOAP envelope and posts it, then saves the reply under
' PATH_Respostas with the same file name. ProcessarRespostas reads such a reply into a DataTable
' and updates the lot and RPS records. Lot number, protocol, series, company data and
' configuration come from outer values such as vNUMEROLOTE, vPROTOCOLO, vSERIE, dadosEmpresa and
' dadosConfigurador rather than from parameters, so callers must set them before each step.
Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports ServiceNFSe.Integracoes.PadraoAbrasf
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Every member is Shared, so the class holds no per-instance state; the only values it changes
    ''' between calls are outer ones such as vPROTOCOLO.
    ''' </summary>
    Public Class Isaneto
        ''' <summary>
        ''' These prefix/URI pairs are written as attributes by AdicionarAtributosXmlns on the query
        ''' and cancellation roots. The send-lot root gets its nfse prefix later, in
        ''' TransmitirServicos, by text replacement instead.
        ''' </summary>
        Private Shared Property NamespaceNfse As String = "http://nfse.abrasf.org.br"
        Private Shared Property XmlnsNfse As String = "xmlns:nfse"
        Private Shared Property NamespacePadrao As String = "http://www.abrasf.org.br/nfse.xsd"
        Private Shared Property XmlnsPadrao As String = "xmlns"
        ''' <summary>
        ''' Writes the whole lot to the service path, then rebuilds each note alone in a temporary
        ''' file so GravarXmlRps can store it per RPS. Returns the lot path, or an empty string
        ''' after showing a message box if any step throws. In that case the lot file may already
        ''' have been written.
        ''' </summary>
        Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
            Try
                ' vNOTAi and vNOTAf are passed through as the first and last note of the range,
                ' alongside lot, series and company code.
                Dim path As String = RetornaPathPorServico(Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA)
                MontarXml(listaNotas, path)
                listaNotas.ForEach(Sub(x)
                                       ' The temporary name includes RPS number and series, so
                                       ' each note in the loop gets its own file under the startup
                                       ' folder.
                                       Dim pathTemp As String = $"{Application.StartupPath}\TempIsaneto{x.NumeroRps}_{x.SerieRps}.xml"
                                       MontarXml(New List(Of NotaDados) From {x}, pathTemp)
                                       ' CDec throws on a non-numeric lot or RPS number; the outer
                                       ' Catch handles that and stops the remaining notes.
                                       GravarXmlRps(pathTemp, dadosEmpresa.CodEmpresa, CDec(vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                                       ' The temporary file is removed right after it is stored;
                                       ' if GravarXmlRps throws, the delete is skipped for that
                                       ' note.
                                       File.Delete(pathTemp)
                                   End Sub)
                Return path
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Isaneto.GerarXml()"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            End Try
        End Function
        ''' <summary>
        ''' Writes one EnviarLoteRpsEnvio document for the given notes. GerarXml calls it both for
        ''' the whole lot and for single-note lists, so QuantidadeRps always equals the list size.
        ''' </summary>
        Private Shared Sub MontarXml(ByVal listaNotas As List(Of NotaDados), ByVal path As String)
            Dim xml As XmlTextWriter = Nothing
            Try
                xml = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                Using xml
                    With xml
                        .Formatting = Formatting.Indented
                        ' WriteStartDocument(True) emits a declaration with standalone="yes".
                        ' TransmitirServicos removes that exact declaration text before wrapping
                        ' the body in SOAP.
                        .WriteStartDocument(True)

                        .WriteStartElement("EnviarLoteRpsEnvio")
                        ' The text of these two attributes and their order must match the literal
                        ' that TransmitirServicos replaces. If they change, the root is not
                        ' renamed to RecepcionarLoteRpsRequest.
                        .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                        .WriteAttributeString("xmlns:ns2", "http://www.w3.org/2000/09/xmldsig#")

                        .WriteStartElement("LoteRps")
                        ' For lot 15 the Id attribute becomes "Id15LOTE".
                        .WriteAttributeString("Id", $"Id{vNUMEROLOTE}LOTE")
                        .WriteAttributeString("versao", "2.03")

                        ' The current four-digit year is prefixed to the lot number left-padded
                        ' with zeros to 11 characters. Lot "15" gives the year followed by
                        ' 00000000015, 15 characters in all. PadLeft never truncates, so a longer
                        ' lot number makes the value longer.
                        .WriteElementString("NumeroLote", $"{Now.Year}{vNUMEROLOTE.PadLeft(11, "0")}")

                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()

                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)

                        .WriteElementString("QuantidadeRps", listaNotas.Count.ToString)

                        .WriteStartElement("ListaRps")
                        For Each nota In listaNotas
                            ' Called before any of the note's values are written, so whatever it
                            ' sets on the note is in place when Aliquota and ValorIss are read
                            ' below.
                            InformarAliquotaISS(nota)
                            .WriteStartElement("Rps")

                            .WriteStartElement("InfDeclaracaoPrestacaoServico")
                            ' The outer Id uses the prefix "Id" and the inner Rps uses "IdRPS", so
                            ' the two Id attributes of one note never collide.
                            .WriteAttributeString("Id", $"Id{nota.NumeroRps}{nota.SerieRps}")

                            .WriteStartElement("Rps")
                            .WriteAttributeString("Id", $"IdRPS{nota.NumeroRps}{nota.SerieRps}")

                            .WriteStartElement("IdentificacaoRps")
                            ' Uses the same year-plus-11-digit scheme as the lot number.
                            ' ProcessarRespostas undoes it with Mid(…, 5), and ConsultarNfsePorRps
                            ' rebuilds it from the year at the time of the query.
                            .WriteElementString("Numero", $"{Now.Year}{nota.NumeroRps.PadLeft(11, "0")}")
                            ' Serie is always sent as "99"; SerieRps only reaches the Id
                            ' attributes and the temporary file name.
                            .WriteElementString("Serie", "99")
                            .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                            .WriteEndElement()

                            ' CDate parses DataEmissao with the current culture; Competencia below
                            ' reuses the same date.
                            .WriteElementString("DataEmissao", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))
                            .WriteElementString("Status", "1")
                            .WriteEndElement()

                            .WriteElementString("Competencia", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))

                            .WriteStartElement("Servico")

                            .WriteStartElement("Valores")
                            .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorDeducoes", "0.00")
                            ' Each federal retention is sent only when its Deduz flag is set;
                            ' otherwise 0.00 is written, whatever the stored value.
                            .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS, 0).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS, 0).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS, 0).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR, 0).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL, 0).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValTotTributos", "0.00")
                            .WriteElementString("ValorIss", nota.ValorISS.ToString("0.00", CultureInfo.InvariantCulture))
                            ' AliquotaISS is held as a fraction and sent as a percentage: a stored
                            ' 0.05 is written as "5.00".
                            .WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("DescontoIncondicionado", "0.00")
                            .WriteElementString("DescontoCondicionado", "0.00")
                            .WriteEndElement()

                            ' "1" marks ISS as retained and "2" as not retained.
                            ' ResponsavelRetencao is written only in the retained case.
                            .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))
                            If nota.DeduzISS Then
                                .WriteElementString("ResponsavelRetencao", "1")
                            End If

                            ' Puts a dot after the first two characters, so "0107" becomes
                            ' "01.07". A one-character value makes Insert throw, which aborts the
                            ' whole lot through GerarXml's Catch.
                            .WriteElementString("ItemListaServico", nota.ItemListaServico.Insert(2, "."))

                            If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then .WriteElementString("CodigoCnae", nota.CodigoCnae)

                            If Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) Then
                                .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)
                            End If

                            ' Line breaks in the note text become spaces, and the result is cut to
                            ' 2000 characters by Left.
                            .WriteElementString("Discriminacao", Left(RetornaTextoNota(nota, True, True, True).Replace(vbCrLf, " "), 2000))

                            ' Prefers the municipality where the service was provided and falls
                            ' back to the client's general IBGE code.
                            .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))

                            .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                            ' MunicipioIncidencia is written only for nature codes "1", "6" and
                            ' "7". It prefers the ISS incidence IBGE code, else the note's IBGE
                            ' code.
                            If (nota.ClienteNaturezaOperacao.Equals("1") OrElse nota.ClienteNaturezaOperacao.Equals("6") OrElse nota.ClienteNaturezaOperacao.Equals("7")) Then
                                Dim ibgeMunicipioIncidencia As String = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeNotaFiscal)
                                .WriteElementString("MunicipioIncidencia", ibgeMunicipioIncidencia)
                            End If
                            .WriteEndElement()

                            .WriteStartElement("Prestador")
                            .WriteStartElement("CpfCnpj")
                            .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                            .WriteEndElement()
                            If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                            .WriteEndElement()

                            .WriteStartElement("Tomador")
                            .WriteStartElement("IdentificacaoTomador")
                            .WriteStartElement("CpfCnpj")
                            ' CnpjCpf carries a "Cnpj" or "Cpf" marker inside its text. The marker
                            ' picks the element name and is then stripped, so "Cpf123" becomes
                            ' <Cpf>123</Cpf>. A value with neither marker is written unchanged as
                            ' Cpf.
                            .WriteElementString(If(nota.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                            .WriteEndElement()
                            If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)

                            .WriteEndElement()

                            ' Truncation to 150 happens before special characters are removed, so
                            ' the final text can be shorter than 150.
                            .WriteElementString("RazaoSocial", removerCaracteresEspeciais(Left(nota.ClienteRazao, 150)))

                            .WriteStartElement("Endereco")
                            .WriteElementString("Endereco", removerCaracteresEspeciais(Left(nota.Endereco, 125)))
                            ' The street number is omitted only when the configuration says
                            ' NaoEnviar; any other setting sends it cut to 10 characters.
                            If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                                .WriteElementString("Numero", Left(nota.EnderecoNumero.ToString, 10))
                            End If
                            If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then .WriteElementString("Complemento", removerCaracteresEspeciais(Left(nota.ComplementoEndereco, 60)))
                            .WriteElementString("Bairro", removerCaracteresEspeciais(Left(nota.Bairro, 60)))
                            .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                            .WriteElementString("Uf", nota.Estado)
                            .WriteElementString("Cep", nota.Cep)
                            .WriteEndElement()

                            ' Contato is written only when there is a phone or an email, so an
                            ' empty Contato element never appears.
                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                .WriteStartElement("Contato")
                                If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then .WriteElementString("Telefone", nota.ClienteTelefone)
                                ' Only the first address of a semicolon-separated list is sent,
                                ' cut to 80 characters.
                                If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital.Split(";"c).First, 80))
                                .WriteEndElement()
                            End If

                            .WriteEndElement()

                            ' RegimeEspecialTributacao is left out when the configured regime is
                            ' blank or "0".
                            If Not String.IsNullOrWhiteSpace(dadosConfigurador.RegimeTributacao) AndAlso dadosConfigurador.RegimeTributacao <> "0" Then .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)
                            .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                            .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

                            ' Closes InfDeclaracaoPrestacaoServico; the next WriteEndElement
                            ' closes the outer Rps.
                            .WriteEndElement()

                            .WriteEndElement()
                        Next
                        ' Closes ListaRps; the two that follow close LoteRps and the root, in that
                        ' order.
                        .WriteEndElement()

                        .WriteEndElement()
                        .WriteEndElement()

                        .WriteEndDocument()
                    End With
                End Using
            Finally
                If xml IsNot Nothing Then xml.Close()
            End Try
        End Sub
        ''' <summary>
        ''' Writes a lot-status query for the given protocol. On an exception the message is shown
        ''' and the path is still returned, even if the file was left incomplete.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(ByVal codEmpresa As Integer, ByVal protocolo As String) As String
            Dim path As String = RetornaPathPorServico(Servicos.ConsultarLoteRps, False, vNUMEROLOTE, "", "", vSERIE, codEmpresa)
            Dim xml As XmlTextWriter = Nothing
            Try
                Using xml
                    xml = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                    With xml
                        .Formatting = Formatting.Indented
                        .WriteStartDocument(True)

                        ' The prefixed root name is written as a plain name.
                        ' AdicionarAtributosXmlns must run right after it, before any child, so
                        ' the nfse prefix is declared on the root.
                        .WriteStartElement("nfse:ConsultarLoteRpsRequest")
                        AdicionarAtributosXmlns(xml)

                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement()

                        ' The protocol comes from the parameter, not from vPROTOCOLO, although
                        ' ProcessarRespostas stores a new protocol there after a send.
                        .WriteElementString("Protocolo", protocolo)

                        .WriteEndElement()
                    End With
                End Using
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Isaneto.ConsultarLoteRps()"), MsgBoxStyle.Information, "Atenção")
            Finally
                If xml IsNot Nothing Then xml.Close()
            End Try

            Return path
        End Function

        ''' <summary>
        ''' Looks up an NFS-e by RPS number, using the same Numero/Serie/Tipo scheme that MontarXml
        ''' writes, so the service can match the earlier submission.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(ByVal codEmpresa As Integer, ByVal numeroRps As String) As String
            Dim path As String = RetornaPathPorServico(Servicos.ConsultarNfsePorRps, False, vNUMEROLOTE, vNOTAi, "", vSERIE, codEmpresa)
            Dim xml As XmlTextWriter = Nothing
            Try
                Using xml
                    xml = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                    With xml
                        .Formatting = Formatting.Indented
                        .WriteStartDocument(True)

                        .WriteStartElement("nfse:ConsultarNfsePorRpsRequest")
                        AdicionarAtributosXmlns(xml)

                        .WriteStartElement("IdentificacaoRps")
                        ' RPS "42" becomes the current year followed by 00000000042; the year is
                        ' taken at query time, not from the send.
                        .WriteElementString("Numero", $"{Now.Year}{numeroRps.PadLeft(11, "0")}")
                        .WriteElementString("Serie", "99")
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()

                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement()

                        .WriteEndElement()
                    End With
                End Using
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Isaneto.ConsultarNfsePorRps()"), MsgBoxStyle.Information, "Atenção")
            Finally
                If xml IsNot Nothing Then xml.Close()
            End Try

            Return path
        End Function
        ''' <summary>
        ''' Builds a cancellation request for one NFS-e number. The output path is keyed by that
        ''' number rather than by lot or series.
        ''' </summary>
        Public Shared Function CancelarNfse(ByVal codEmpresa As Integer, ByVal numeroNfse As String, ByVal codigoCancelamento As String) As String
            Dim path As String = RetornaPathPorServico(Servicos.CancelarNfse, False, "", "", "", "", codEmpresa, numeroNfse)
            Dim xml As XmlTextWriter = Nothing
            Try
                Using xml
                    xml = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                    With xml
                        .Formatting = Formatting.Indented
                        .WriteStartDocument(True)

                        .WriteStartElement("nfse:CancelarNfseRequest")
                        AdicionarAtributosXmlns(xml)
                        .WriteStartElement("Pedido")
                        .WriteStartElement("InfPedidoCancelamento")
                        ' For NFS-e 1234 the Id attribute is "Id1234".
                        .WriteAttributeString("Id", $"Id{numeroNfse}")

                        .WriteStartElement("IdentificacaoNfse")
                        .WriteElementString("Numero", numeroNfse)

                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()

                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        ' The municipality code comes from the company record, not from the note.
                        .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                        .WriteEndElement()

                        .WriteElementString("CodigoCancelamento", codigoCancelamento)

                        ' Closes InfPedidoCancelamento, Pedido and the root, in that order.
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndElement()
                    End With
                End Using
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Isaneto.ConsultarNfsePorRps()"), MsgBoxStyle.Information, "Atenção")
            Finally
                If xml IsNot Nothing Then xml.Close()
            End Try

            Return path
        End Function
        ''' <summary>
        ''' Returns True only when the web request reports success and the reply parses as XML. Load
        ''' errors, request failures and a non-XML reply all end in False, with a message box for
        ''' exceptions.
        ''' </summary>
        Public Shared Function TransmitirServicos(ByVal servico As Servicos, ByVal pathArquivoAssinado As String,
                                                  ByVal certificado As Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
            Dim xmlAssinado As New XmlDocument()

            Try
                xmlAssinado.Load(pathArquivoAssinado)
                Dim conteudoXml As String = xmlAssinado.OuterXml

                If servico.Equals(Servicos.EnviarLoteRps) Then
                    ' Renames the send-lot root to RecepcionarLoteRpsRequest under the nfse prefix
                    ' and drops the ns2 declaration. This works only if the loaded root serializes
                    ' to exactly the text MontarXml wrote; otherwise the content is sent
                    ' unchanged.
                    conteudoXml = conteudoXml.Replace("<EnviarLoteRpsEnvio xmlns=""http://www.abrasf.org.br/nfse.xsd"" xmlns:ns2=""http://www.w3.org/2000/09/xmldsig#"">", "<nfse:RecepcionarLoteRpsRequest xmlns:nfse=""http://nfse.abrasf.org.br"" xmlns=""http://www.abrasf.org.br/nfse.xsd"">")
                    conteudoXml = conteudoXml.Replace("</EnviarLoteRpsEnvio>", "</nfse:RecepcionarLoteRpsRequest>")
                End If

                ' For synchronous lot sending and for cancellation, reads the value of the first
                ' URI attribute and removes every occurrence of that text from the document. If
                ' the value is X, URI="X" becomes URI="" and any other occurrence of X is removed
                ' too. A URI attribute is expected to be present.
                If servico.Equals(Servicos.EnviarLoteRpsSincrono) OrElse servico.Equals(Servicos.CancelarNfse) Then
                    Dim indexUriInicio As Integer = conteudoXml.IndexOf("URI=""") + "URI=""".Length
                    Dim indexUriFim As Integer = conteudoXml.IndexOf("""", indexUriInicio)
                    Dim conteudoIdGerado As String = conteudoXml.Substring(indexUriInicio, indexUriFim - indexUriInicio)

                    conteudoXml = conteudoXml.Replace(conteudoIdGerado, "")
                End If

                ' The declaration is removed in both the lowercase and uppercase encoding
                ' spellings, since it cannot appear inside the SOAP body. Trim drops whitespace
                ' left around the element.
                conteudoXml = conteudoXml.Replace("<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes""?>", "")
                conteudoXml = conteudoXml.Replace("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>", "")
                conteudoXml = conteudoXml.Trim()

                ' A SOAP 1.1 envelope with an empty header. The whitespace inside this literal is
                ' sent as is.
                Dim soapXml As String = $"<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"">
                                    <soapenv:Header/>
                                    <soapenv:Body>
                                           {conteudoXml}
                                    </soapenv:Body>
                                 </soapenv:Envelope>"

                Dim respostaWebService As String = ""

                ' The request result decides success, and respostaWebService is read afterwards as
                ' the reply text.
                If RequisicaoWebServiceRestSharp(servico, "", dadosConfigurador.UrlWebService,
                                                    soapXml, respostaWebService, certificado,
                                                    True, System.Text.Encoding.UTF8, True, True, True, True, Nothing, "") Then

                    ' The same XmlDocument is reused to parse the reply. Saving it under
                    ' PATH_Respostas with the input's file name lets ProcessarRespostas find the
                    ' reply for the same request.
                    xmlAssinado.LoadXml(respostaWebService)
                    xmlAssinado.Save($"{PATH_Respostas}{Path.GetFileName(pathArquivoAssinado)}")

                    Return True
                End If
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "Isaneto.TransmitirServicos()"), MsgBoxStyle.Information, "Atenção")
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Turns a saved reply into a DataTable whose columns depend on the service and on whether
        ''' the reply is a rejection. Along the way it updates lot, RPS and cancellation records.
        ''' numeroRps and numeroNfse are used only for cancellation bookkeeping.
        ''' </summary>
        Public Shared Function ProcessarRespostas(ByVal servico As Servicos, ByVal arquivoResposta As String, Optional ByVal numeroRps As String = "", Optional ByVal serieRps As String = "", Optional ByVal numeroNfse As String = "") As DataTable
            Using dtRetorno As New DataTable
                Using dsRetorno As New DataSet
                    dsRetorno.ReadXml(arquivoResposta)

                    ' A reply that has MensagemRetorno and also CompNfse counts as success, so
                    ' notes in a partly rejected reply are still processed.
                    Dim houveRejeicao As Boolean = dsRetorno.Tables.Contains("MensagemRetorno") AndAlso Not dsRetorno.Tables.Contains("CompNfse")

                    CriarColunasDataTable(dtRetorno, RetornarColunasDataTable(servico, houveRejeicao, False))

                    If houveRejeicao Then
                        Dim mensagemRetorno As String = ""
                        ' Adds one row per returned message and builds a summary. Code C with
                        ' message M adds "C: M;", and a blank part is left out along with its
                        ' separator.
                        For y As Integer = 0 To dsRetorno.Tables("MensagemRetorno").Rows.Count - 1
                            Dim dtRow As DataRow = dtRetorno.NewRow

                            dtRow.Item("NumeroLote") = vNUMEROLOTE
                            dtRow.Item("Situacao") = "Processado com Erro"
                            dtRow.Item("Protocolo") = vPROTOCOLO
                            dtRow.Item("Codigo") = retornarCampoXml(dsRetorno, "MensagemRetorno", y, "Codigo")
                            dtRow.Item("Mensagem") = retornarCampoXml(dsRetorno, "MensagemRetorno", y, "Mensagem")

                            mensagemRetorno &= If(String.IsNullOrWhiteSpace(dtRow.Item("Codigo")), "", dtRow.Item("Codigo") & ": ") & If(String.IsNullOrWhiteSpace(dtRow.Item("Mensagem")), "", dtRow.Item("Mensagem") & ";")

                            dtRetorno.Rows.Add(dtRow)
                        Next

                        ' For a cancellation, the RPS is still marked cancelled when any message
                        ' contains "E79".
                        If servico.Equals(Servicos.CancelarNfse) AndAlso mensagemRetorno.Contains("E79") Then
                            AtualizarRpsCancelado(Now, numeroRps, numeroNfse)
                        End If

                        ' Cancellation errors leave the lot record untouched; every other service
                        ' records the error text against the current lot and protocol.
                        If servico <> Servicos.CancelarNfse Then
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Processado com Erro", mensagemRetorno, EConsulta(servico))
                        End If
                    Else
                        Select Case servico
                            Case Servicos.EnviarLoteRps
                                Dim dtRow As DataRow = dtRetorno.NewRow
                                dtRow.Item("NumeroLote") = vNUMEROLOTE
                                dtRow.Item("Situacao") = "Enviado"
                                ' The protocol read from the reply is stored in vPROTOCOLO, so
                                ' later queries and error rows for this lot use it.
                                dtRow.Item("Protocolo") = retornarCampoXml(dsRetorno, "RecepcionarLoteRpsResponse", 0, "Protocolo")
                                vPROTOCOLO = dtRow.Item("Protocolo")
                                dtRetorno.Rows.Add(dtRow)

                                UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Enviado", "", EConsulta(servico))
                            Case Servicos.ConsultarLoteRps, Servicos.ConsultarNfsePorRps

                                ' The number of CompNfse rows sets the loop. Rows of
                                ' IdentificacaoRps, InfNfse and Servico are read at the same index
                                ' y, which assumes these tables line up one row per note.
                                Dim qtdeNotas As Integer = dsRetorno.Tables("CompNfse").Rows.Count

                                For y As Integer = 0 To qtdeNotas - 1
                                    Dim dtRow As DataRow = dtRetorno.NewRow
                                    dtRow.Item("NumeroLote") = vNUMEROLOTE

                                    Dim numeroRpsRetorno As String = retornarCampoXml(dsRetorno, "IdentificacaoRps", y, "Numero")
                                    ' Mid(…, 5) drops the four-digit year that MontarXml prefixed.
                                    ' A value ending in 00000000042 becomes "42". A remainder
                                    ' above Integer.MaxValue makes CInt throw, and this method
                                    ' does not catch it.
                                    numeroRpsRetorno = CInt(Mid(numeroRpsRetorno, 5)).ToString
                                    dtRow.Item("NumeroRPS") = numeroRpsRetorno

                                    ' The series comes from vSERIE, because the reply carries the
                                    ' fixed "99" that was sent.
                                    dtRow.Item("SerieRPS") = vSERIE

                                    dtRow.Item("NumeroNFSe") = retornarCampoXml(dsRetorno, "InfNfse", y, "Numero")
                                    Dim dataEmissaoNfse As DateTime
                                    ' An unparseable emission date falls back to the current time,
                                    ' which then also sets the Competencia as MM/yyyy.
                                    If Not DateTime.TryParse(retornarCampoXml(dsRetorno, "InfNfse", y, "DataEmissao"), dataEmissaoNfse) Then
                                        dataEmissaoNfse = Now
                                    End If
                                    dtRow.Item("DataEmissaoNFSe") = dataEmissaoNfse.ToString("dd/MM/yyyy HH:mm:ss")
                                    dtRow.Item("Competencia") = dataEmissaoNfse.ToString("MM/yyyy")
                                    dtRow.Item("CodigoVerificacao") = retornarCampoXml(dsRetorno, "InfNfse", y, "CodigoVerificacao")

                                    dtRow.Item("URL NFS-e") = RetornaUrlNfse(dtRow.Item("NumeroNFSe"), dtRow.Item("CodigoVerificacao"))

                                    dtRetorno.Rows.Add(dtRow)

                                    Dim cnae As String = retornarCampoXml(dsRetorno, "Servico", y, "CodigoCnae")
                                    Dim issExigivel As String = retornarCampoXml(dsRetorno, "Servico", y, "ExigibilidadeISS")
                                    Dim itemListaSrv As String = retornarCampoXml(dsRetorno, "Servico", y, "ItemListaServico")
                                    Dim codigoMun As String = retornarCampoXml(dsRetorno, "Servico", y, "CodigoMunicipio")

                                    Dim xmlCompactado As Byte() = Nothing
                                    ' The compressed reply is stored only when the reply holds a
                                    ' single note; with several notes, Nothing is passed.
                                    If qtdeNotas = 1 Then
                                        xmlCompactado = Util.ZipUtil.CompactarArquivoXML(arquivoResposta)
                                    End If
                                    UPDATE_RPS(dtRow.Item("NumeroNFSe"), dtRow.Item("CodigoVerificacao"),
                                                                             dtRow.Item("URL NFS-e"), dataEmissaoNfse, dtRow.Item("Competencia"), dtRow.Item("NumeroRPS"), dtRow.Item("SerieRPS"),
                                                                             dtRow.Item("NumeroLote"), "", cnae, issExigivel, itemListaSrv, codigoMun, xmlCompactado, "")

                                    Dim idEventoOS As String = String.Empty
                                    ' When the RPS came from a service order, an emission event is
                                    ' recorded for it using the new NFS-e number.
                                    If VerificaRPSgeradaOS(dtRow.Item("NumeroRPS"), vSERIE, idEventoOS) Then RegistraEventoEmissaoNFSeOS(dtRow.Item("NumeroNFSe"), vSERIE, dtRow.Item("NumeroRPS"), idEventoOS)

                                    ' The lot is marked as NFS-e Gerada once, after the last note,
                                    ' using that note's emission date.
                                    If y = qtdeNotas - 1 Then UPDATE_EnviosLoteRps(vNUMEROLOTE, dataEmissaoNfse, vPROTOCOLO, "NFS-e Gerada", "", True)
                                Next
                            Case Servicos.CancelarNfse
                                Dim dtRow As DataRow = dtRetorno.NewRow
                                dtRow.Item("NumeroNfse") = retornarCampoXml(dsRetorno, "IdentificacaoNfse", 0, "Numero")
                                dtRow.Item("Status") = retornarCampoXml(dsRetorno, "", 0, "")
                                dtRow.Item("DataCancelamento") = retornarCampoXml(dsRetorno, "Confirmacao", 0, "DataHora")
                                dtRetorno.Rows.Add(dtRow)
                                ' The record update uses the numbers passed in by the caller, not
                                ' the ones read from the reply.
                                AtualizarRpsCancelado(Now, numeroRps, numeroNfse)
                        End Select
                    End If

                    Return dtRetorno
                End Using
            End Using
        End Function
        ''' <summary>
        ''' Declares the nfse prefix and the default ABRASF namespace on the element just started.
        ''' It must be called before any child element is written.
        ''' </summary>
        Private Shared Sub AdicionarAtributosXmlns(ByVal xml As XmlTextWriter)
            xml.WriteAttributeString(XmlnsNfse, NamespaceNfse)
            xml.WriteAttributeString(XmlnsPadrao, NamespacePadrao)
        End Sub
        ''' <summary>
        ''' Fills the configured authenticity URL template by replacing {CNPJ}, {NFSE}, {IM} and
        ''' {CV}. The match is case-sensitive, and placeholders missing from the template are simply
        ''' skipped.
        ''' </summary>
        Public Shared Function RetornaUrlNfse(ByVal numeroNfse As String, ByVal codigoVerificacao As String) As String
            Return dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", dadosEmpresa.CNPJ).Replace("{NFSE}", numeroNfse).Replace("{IM}", dadosEmpresa.IM).Replace("{CV}", codigoVerificacao)
        End Function
    End Class
End Namespace
