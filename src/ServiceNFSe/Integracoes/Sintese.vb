' Builds ABRASF 2.04 request XML for NFS-e services, sends the requests to the municipal web
' service as SOAP, and hands query, cancellation and response parsing to PadraoAbrasf. GerarXml
' writes the whole batch to the path given by Funcoes.RetornaPathPorServico. It then rewrites each
' note as a one-RPS temporary document, stores that through Funcoes.GravarXmlRps, and deletes it.
' The query and cancel methods only compute a path and let PadraoAbrasf write the request there.
' TransmitirServicos loads a finished file, posts it, and saves the reply under
' Funcoes.PATH_Respostas. Every method reads shared state from Funcoes (vNUMEROLOTE, vSERIE,
' dadosEmpresa, dadosConfigurador), so that state must be filled before any call.
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Holds no state of its own; every member is Shared and reads its settings from Funcoes.
    ''' </summary>
    Public Class Sintese

        ''' <summary>
        ''' Returns the batch file path, or an empty string after showing a message box when
        ''' anything throws, so callers must test for empty. A failure partway through the per-note
        ''' loop leaves the batch file and earlier notes' records already written.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of Models.NotaDados)) As String
            Try
                Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRpsSincrono, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
                MontarXml(listaNotas, path)
                listaNotas.ForEach(
                Sub(x)
                    ' Temp files are named by RPS number and series in the startup folder, e.g.
                    ' RPS 123 series "A" gives TempSintese123_A.xml. Each one is deleted before
                    ' the next note is processed, so equal names do not collide.
                    Dim path2 = String.Format("{0}\TempSintese{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                    ' A one-item list makes the copy carry QuantidadeRps 1 and the same lot header
                    ' as the batch.
                    MontarXml(New List(Of Models.NotaDados) From {x}, path2)
                    Funcoes.GravarXmlRps(path2, Funcoes.dadosEmpresa.CodEmpresa, Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                    ' Runs only when GravarXmlRps did not throw; otherwise the temp file stays and
                    ' the outer Catch returns an empty string.
                    System.IO.File.Delete(path2)
                End Sub)
                Return path
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "Sintese.GerarXml()"), vbInformation, "Atenção")
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Writes one EnviarLoteRpsSincronoEnvio document to path, overwriting any existing file.
        ''' Any error is rethrown as a new Exception that keeps only the message and source, which
        ''' the caller then shows.
        ''' </summary>
        Private Shared Sub MontarXml(listaNotas As List(Of Models.NotaDados), path As String)
            Dim writer As XmlTextWriter = Nothing
            Try
                writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                Using writer
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()
                        .WriteStartElement("EnviarLoteRpsSincronoEnvio")
                        .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                        .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                        .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                        .WriteStartElement("LoteRps")
                        ' Lot Id is "Id" + lot number + "LOTE", e.g. lot 15 gives "Id15LOTE".
                        .WriteAttributeString("Id", String.Format("Id{0}LOTE", Funcoes.vNUMEROLOTE))
                        .WriteAttributeString("versao", "2.04")
                        .WriteElementString("NumeroLote", Funcoes.vNUMEROLOTE)
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                        .WriteEndElement()
                        ' The count is the list size, so it always matches the number of Rps
                        ' elements written below.
                        .WriteElementString("QuantidadeRps", listaNotas.Count)
                        .WriteStartElement("ListaRps")
                        For Each nota In listaNotas
                            .WriteStartElement("Rps")
                            .WriteStartElement("InfDeclaracaoPrestacaoServico")
                            ' RPS Id concatenates number and series, e.g. 123 and "A" give
                            ' "Id123A". Two notes with the same pair in one batch would therefore
                            ' share an Id.
                            .WriteAttributeString("Id", String.Format("Id{0}{1}", nota.NumeroRps, nota.SerieRps))
                            .WriteStartElement("Rps")
                            .WriteStartElement("IdentificacaoRps")
                            .WriteElementString("Numero", nota.NumeroRps)
                            .WriteElementString("Serie", nota.SerieRps)
                            .WriteElementString("Tipo", Funcoes.dadosConfigurador.TipoRps)
                            .WriteEndElement()
                            ' CDate converts DataEmissao, and only the date part is kept. The same
                            ' date is reused below as Competencia.
                            .WriteElementString("DataEmissao", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))
                            .WriteElementString("Status", 1)
                            .WriteEndElement()
                            .WriteElementString("Competencia", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))
                            .WriteStartElement("Servico")
                            .WriteStartElement("Valores")
                            ' InvariantCulture keeps a dot as decimal separator whatever the
                            ' machine locale, e.g. 1234.5 becomes "1234.50".
                            .WriteElementString("ValorServicos", nota.ValorServicos.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))
                            .WriteElementString("ValorDeducoes", "0.00")
                            ' Each federal retention is sent only when its Deduz flag is set,
                            ' otherwise "0.00". The same rule holds for COFINS, INSS, IR and CSLL.
                            .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS, 0.0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS, 0.0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                            .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS, 0.0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                            .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR, 0.0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL, 0.0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                            .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                            Dim mun As String = String.Empty
                            If nota.ClienteNaturezaOperacao.Equals("1") OrElse nota.ClienteNaturezaOperacao.Equals("6") OrElse nota.ClienteNaturezaOperacao.Equals("7") Then
                                mun = If(String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeNotaFiscal, nota.IbgeIncidenciaIss)
                            End If
                            ' ValorIss is emitted only when PadraoAbrasf.InformarValorIss accepts
                            ' this note.
                            If PadraoAbrasf.InformarValorIss(nota) Then
                                .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                            End If
                            ' AliquotaISS is held as a fraction and sent as a percentage, e.g.
                            ' 0.05 becomes "5.00".
                            .WriteElementString("Aliquota", (nota.AliquotaISS * 100.0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                            .WriteElementString("DescontoIncondicionado", "0.00")
                            .WriteElementString("DescontoCondicionado", "0.00")
                            .WriteEndElement()
                            ' 1 means ISS withheld and 2 means not withheld; ResponsavelRetencao 1
                            ' appears only in the withheld case.
                            .WriteElementString("IssRetido", If(nota.DeduzISS, 1, 2))
                            If nota.DeduzISS Then
                                .WriteElementString("ResponsavelRetencao", "1")
                            End If
                            Dim itemListaServico = nota.ItemListaServico
                            ' Puts a dot after the first two characters, e.g. "1401" becomes
                            ' "14.01". Insert throws for values shorter than two characters, and a
                            ' value that already has a dot gets a second one.
                            itemListaServico = itemListaServico.Insert(2, ".")
                            .WriteElementString("ItemListaServico", itemListaServico)
                            If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then
                                .WriteElementString("CodigoCnae", nota.CodigoCnae)
                            End If
                            If Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) Then
                                .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)
                            End If
                            ' Left cuts the service text to at most 2000 characters and returns
                            ' shorter text unchanged.
                            .WriteElementString("Discriminacao", Left(Funcoes.RetornaTextoNota(nota, True, False, True), 2000))
                            ' Uses the place where the service was provided, or the client's
                            ' general IBGE code when that is blank.
                            .WriteElementString("CodigoMunicipio", If(String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgeClienteDadosGerais, nota.IbgePrestacaoServico))
                            ' ExigibilidadeISS repeats ClienteNaturezaOperacao as is.
                            ' MunicipioIncidencia follows only for codes 1, 6 and 7, preferring
                            ' IbgeIncidenciaIss and falling back to IbgeNotaFiscal.
                            .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                            If nota.ClienteNaturezaOperacao.Equals("1") OrElse nota.ClienteNaturezaOperacao.Equals("6") OrElse nota.ClienteNaturezaOperacao.Equals("7") Then
                                mun = If(String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeNotaFiscal, nota.IbgeIncidenciaIss)
                                .WriteElementString("MunicipioIncidencia", mun)
                            End If
                            .WriteEndElement()
                            .WriteStartElement("Prestador")
                            .WriteStartElement("CpfCnpj")
                            .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                            .WriteEndElement()
                            ' Unlike the lot-level Prestador, which always writes
                            ' InscricaoMunicipal, this per-RPS copy omits it when blank.
                            If Not String.IsNullOrWhiteSpace(Funcoes.dadosEmpresa.IM) Then
                                .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                            End If
                            .WriteEndElement()
                            .WriteStartElement("TomadorServico")
                            .WriteStartElement("IdentificacaoTomador")
                            .WriteStartElement("CpfCnpj")
                            ' CnpjCpf holds the word "Cnpj" or "Cpf" next to the digits. The
                            ' element name depends on whether "Cnpj" is present, and both words
                            ' are stripped from the text. For example, "Cnpj12345678000199"
                            ' becomes a Cnpj element with 12345678000199, and anything without
                            ' "Cnpj" is sent as Cpf.
                            .WriteElementString(If(nota.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                            .WriteEndElement()
                            If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then
                                .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                            End If
                            .WriteEndElement()
                            ' Truncation happens before special characters are removed, so the
                            ' final text can be shorter than 150.
                            .WriteElementString("RazaoSocial", Funcoes.removerCaracteresEspeciais(Left(nota.ClienteRazao, 150)))
                            .WriteStartElement("Endereco")
                            .WriteElementString("Endereco", Funcoes.removerCaracteresEspeciais(Left(nota.Endereco, 125)))
                            ' Numero is left out only when the configurator says NaoEnviar;
                            ' otherwise it is cut to 10 characters.
                            If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                                .WriteElementString("Numero", Left(nota.EnderecoNumero.ToString(), 10))
                            End If
                            If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then
                                .WriteElementString("Complemento", Funcoes.removerCaracteresEspeciais(Left(nota.ComplementoEndereco, 60)))
                            End If
                            .WriteElementString("Bairro", Funcoes.removerCaracteresEspeciais(Left(nota.Bairro, 60)))
                            ' The client address municipality comes from IbgeNotaFiscal, not from
                            ' the incidence or service codes used above.
                            .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                            .WriteElementString("Uf", nota.Estado)
                            .WriteElementString("Cep", nota.Cep)
                            .WriteEndElement()
                            ' Contato is opened when either phone or e-mail is non-blank. A phone
                            ' of ten zeros is skipped, so with no e-mail the element can be
                            ' written empty.
                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                .WriteStartElement("Contato")
                                If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) AndAlso nota.ClienteTelefone.Equals("0000000000") = False Then
                                    .WriteElementString("Telefone", nota.ClienteTelefone)
                                End If
                                If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                    ' Only the first address of a semicolon-separated list is
                                    ' sent, truncated to 80 characters.
                                    .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital.Split(";"c).First, 80))
                                End If
                                .WriteEndElement()
                            End If
                            .WriteEndElement()
                            ' RegimeEspecialTributacao is omitted when the setting is empty or
                            ' "0".
                            If Not String.IsNullOrEmpty(Funcoes.dadosConfigurador.RegimeTributacao) Then
                                If Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then
                                    .WriteElementString("RegimeEspecialTributacao", Funcoes.dadosConfigurador.RegimeTributacao)
                                End If
                            End If
                            ' Both flags use 1 for yes and 2 for no.
                            .WriteElementString("OptanteSimplesNacional", If(Funcoes.dadosEmpresa.OptanteSimples, 1, 2))
                            .WriteElementString("IncentivoFiscal", If(Funcoes.dadosConfigurador.IncentivoCulturalFiscal, 1, 2))
                            .WriteEndElement()
                            .WriteEndElement()
                        Next
                        ' These three closes end ListaRps, LoteRps and the root element, in that
                        ' order.
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndDocument()
                    End With
                End Using
            Catch ex As Exception
                Throw New Exception($"{vbNewLine}Function: GerarXmlEnvioLoteRpsV204.{vbNewLine}Message: {ex.Message}{vbNewLine}Source: {ex.Source}")
            Finally
                If writer IsNot Nothing Then writer.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Writes a lot-query request for the given protocol, named with the current global lot
        ''' number and series, and returns its path for transmission.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(codEmpresa As Integer, protocolo As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, Funcoes.vNUMEROLOTE, "", "", Funcoes.vSERIE, codEmpresa, "", False)
            PadraoAbrasf.GerarXmlConsultaLoteRpsV200(path, protocolo, PadraoAbrasf.NamespacePadrao, System.Text.Encoding.UTF8)
            Return path
        End Function

        ''' <summary>
        ''' Writes a query by RPS number and series and returns its path; the RPS number also goes
        ''' into the file name.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(codEmpresa As Integer, numeroRPS As String, serieRPS As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, Funcoes.vNUMEROLOTE, numeroRPS, "", serieRPS, codEmpresa, "", False)
            PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(path, numeroRPS, serieRPS, PadraoAbrasf.NamespacePadrao, System.Text.Encoding.UTF8)
            Return path
        End Function

        ''' <summary>
        ''' Writes a cancellation request for numeroNfse with the given reason and returns its path;
        ''' the lot and series arguments are blank here.
        ''' </summary>
        Public Shared Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, motivoCancelamento As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, "", "", "", "", codEmpresa, numeroNfse, False)
            PadraoAbrasf.GerarXmlCancelamentoNfseV200(path, numeroNfse, motivoCancelamento, PadraoAbrasf.NamespacePadrao, System.Text.Encoding.UTF8, False)
            Return path
        End Function

        ''' <summary>
        ''' Returns True only when the request succeeds and the reply parses and is saved. Any
        ''' exception shows a message box and yields False.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean
            Dim resposta As String = String.Empty
            Dim xmlDoc As New System.Xml.XmlDocument()
            Try
                ' ServicePointManager settings are process-wide, so every later HTTP connection
                ' uses only TLS 1.2, skips Expect 100-continue and uses default certificate
                ' validation.
                System.Net.ServicePointManager.Expect100Continue = False
                System.Net.ServicePointManager.ServerCertificateValidationCallback = Nothing
                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                xmlDoc.Load(pathArquivoAssinado)
                ' An unmapped service yields an empty name, which makes the body element plain
                ' "Envio".
                Dim NomeWs = ObtemNomeMetodoWebServiceV200(servico)
                Dim cabecalho = PadraoAbrasf.RetornarCabecalho("2.04")
                ' Only the first word changes, e.g. EnviarLoteRpsSincrono gives
                ' RecepcionarLoteRpsSincrono; names without "Enviar" pass through unchanged.
                Dim SOAPAction As String = String.Format("http://nfsews.sintesenotafiscal.com.br/{0}", NomeWs.Replace("Enviar", "Recepcionar"))
                ' The "?wsdl" suffix is dropped so the post goes to the service endpoint itself.
                Dim urlWS = Funcoes.dadosConfigurador.UrlWebService.Replace("?wsdl", "")

                ' Header and loaded document go inside CDATA sections of an element named after
                ' the method plus "Envio", e.g. EnviarLoteRpsSincronoEnvio.
                Dim post As String = String.Format("<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                                     <Body>
                                         <{0}Envio xmlns=""http://nfse.abrasf.org.br"">
                                             <nfseCabecMsg xmlns=""""><![CDATA[{1}]]></nfseCabecMsg>
                                             <nfseDadosMsg xmlns=""""><![CDATA[{2}]]></nfseDadosMsg>
                                         </{3}Envio>
                                     </Body>
                                 </Envelope>", NomeWs, cabecalho, xmlDoc.OuterXml, NomeWs)

                If Funcoes.RequisicaoWebServiceRestSharp(servico, SOAPAction, urlWS, post, resposta, certificado, True, System.Text.Encoding.UTF8, True, True, True, True, Nothing, "") Then
                    Dim xmlRetorno = New XmlDocument()
                    ' The whole reply is parsed first. When it carries outputXML, the inner XML of
                    ' the first such element replaces it before being parsed again.
                    xmlRetorno.LoadXml(resposta)
                    If resposta.Contains("outputXML") Then
                        resposta = xmlRetorno.GetElementsByTagName("outputXML")(0).InnerXml
                    End If
                    xmlDoc.LoadXml(resposta)
                    ' The reply is saved under the same file name as the sent file, replacing any
                    ' earlier reply with that name.
                    xmlDoc.Save(String.Format("{0}{1}", Funcoes.PATH_Respostas, IO.Path.GetFileName(pathArquivoAssinado)))
                    Return True
                End If
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "Sintese.TransmitirServicos()"), vbInformation, "Atenção")
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Maps a service to its web method name. ConsultarNfsePorRps maps to "ConsultarNfseRps",
        ''' both ConsultarNfse and ConsultarNfseFaixa map to "ConsultarNfseFaixa", and any other
        ''' value gives an empty string.
        ''' </summary>
        Public Shared Function ObtemNomeMetodoWebServiceV200(servico As Enumeradores.Servicos) As String
            Select Case servico
                Case Enumeradores.Servicos.GerarNfse
                    Return "GerarNfse"
                Case Enumeradores.Servicos.EnviarLoteRps
                    Return "EnviarLoteRps"
                Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                    Return "EnviarLoteRpsSincrono"
                Case Enumeradores.Servicos.ConsultarLoteRps
                    Return "ConsultarLoteRps"
                Case Enumeradores.Servicos.ConsultarNfsePorRps
                    Return "ConsultarNfseRps"
                Case Enumeradores.Servicos.CancelarNfse
                    Return "CancelarNfse"
                Case Enumeradores.Servicos.ConsultarNfse, Enumeradores.Servicos.ConsultarNfseFaixa
                    Return "ConsultarNfseFaixa"
                Case Enumeradores.Servicos.SubstituirNfse
                    Return "SubstituirNfse"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Passes every argument through to PadraoAbrasf.ProcessarRespostasV200, adding True as the
        ''' last argument.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, True)
        End Function

    End Class
End Namespace
