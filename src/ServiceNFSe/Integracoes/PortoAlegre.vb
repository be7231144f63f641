' Builds and exchanges ABRASF 1.00 NFS-e messages: it writes request XML files for sending an RPS
' batch, querying batch status, batch contents, NFS-e by RPS or by period, and cancelling an
' NFS-e, posts a file inside a SOAP envelope, and turns the saved reply into a DataTable while
' updating batch and RPS records. Every member is Shared and reads shared state: dadosEmpresa,
' dadosConfigurador and the globals vNUMEROLOTE, vPROTOCOLO, vSERIE and vCODEMPRESA. A send runs
' GerarXml, which calls MontarXml once for the batch file and once per RPS for stored copies. The
' file is then given to TransmitirServicos, and ProcessarRespostas reads the saved reply and
' stores the protocol that later status and batch queries reuse. The request builders return the
' written path, or an empty string after a message box on failure.
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports System.Windows.Forms
Imports RestSharp
Imports System.Text
Imports System.Security.Cryptography.X509Certificates

Namespace Integracoes
    Public Class PortoAlegre

        ''' <summary>
        ''' Writes one EnviarLoteRpsEnvio document to path holding every note in listaNotas, in list
        ''' order. It also changes the items as it goes: NaturezaOperacao may be forced,
        ''' ItemListaServico loses leading zeros, and DiscriminacaoServico is rebuilt and extended.
        ''' A second call on the same items therefore sees the changed values. It returns False
        ''' after closing the writer and ending the SQL transaction when anything throws during
        ''' writing, and True otherwise.
        ''' </summary>
        Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean
            ' UTF8Encoding(False) writes no byte-order mark, so the file starts directly with the
            ' XML declaration.
            Dim encoding = New UTF8Encoding(False)

            ' The writer is created outside the Try, so a path that cannot be opened throws
            ' straight to the caller instead of returning False.
            Dim writer As New Xml.XmlTextWriter(path, encoding)
            writer.Formatting = Formatting.Indented

            Try
                writer.WriteStartDocument()

                writer.WriteStartElement("EnviarLoteRpsEnvio")
                writer.WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")

                writer.WriteStartElement("LoteRps")
                ' The lot Id is the batch number wrapped in fixed text; batch 25 gives "ID25LOTE".
                writer.WriteAttributeString("Id", "ID" & Funcoes.vNUMEROLOTE & "LOTE")
                writer.WriteAttributeString("versao", "1.00")

                writer.WriteElementString("NumeroLote", Funcoes.vNUMEROLOTE)
                writer.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                writer.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                ' QuantidadeRps is the list size, so the single-item lists that GerarXml passes
                ' give 1.
                writer.WriteElementString("QuantidadeRps", listaNotas.Count.ToString)

                writer.WriteStartElement("ListaRps")

                For Each item As NotaDados In listaNotas
                    ' A filled CodPostoServico switches the municipality codes and the whole
                    ' Tomador address block below from the client's own fields to the
                    ' PostoServicoCliente fields.
                    Dim usaCodServicoPrestador = Not String.IsNullOrWhiteSpace(item.CodPostoServico)

                    writer.WriteStartElement("Rps")

                    writer.WriteStartElement("InfRps")
                    ' The InfRps Id is "ID" followed by the RPS number, e.g. RPS 15 gives "ID15",
                    ' so the number must be unique within the batch.
                    writer.WriteAttributeString("Id", "ID" & item.NumeroRps)
                    writer.WriteStartElement("IdentificacaoRps")
                    writer.WriteElementString("Numero", item.NumeroRps)
                    writer.WriteElementString("Serie", item.SerieRps)
                    writer.WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    writer.WriteEndElement()
                    writer.WriteElementString("DataEmissao", item.DataEmissao)
                    ' When the company has UnidadeSYNOZA set, an OS operation with service item
                    ' 1401 is forced to nature "1". The assignment writes back into the item, so
                    ' it also drives the CodigoMunicipio choice further down.
                    If dadosEmpresa.UnidadeSYNOZA AndAlso (item.Operacao.Contains("OS") And item.ItemListaServico = "1401") Then item.ClienteNaturezaOperacao = "1"
                    writer.WriteElementString("NaturezaOperacao", item.ClienteNaturezaOperacao)
                    ' "0" stands for no special regime, and in that case the element is left out
                    ' entirely.
                    If dadosConfigurador.RegimeTributacao <> "0" Then writer.WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)
                    writer.WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                    writer.WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                    writer.WriteElementString("Status", item.Status)
                    writer.WriteStartElement("Servico")
                    writer.WriteStartElement("Valores")
                    ' Money values use the invariant culture with two decimals, so the separator
                    ' is always a point whatever the machine locale; 1234.5 is written as
                    ' "1234.50".
                    writer.WriteElementString("ValorServicos", item.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    writer.WriteElementString("ValorDeducoes", "0.00")
                    ' A retention amount is sent only when its Deduz flag is set; otherwise the
                    ' field carries "0.00" even if the item holds a value.
                    writer.WriteElementString("ValorPis", If(item.DeduzPIS, item.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    writer.WriteElementString("ValorCofins", If(item.DeduzCOFINS, item.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    writer.WriteElementString("ValorInss", If(item.DeduzINSS, item.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    writer.WriteElementString("ValorIr", If(item.DeduzIR, item.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    writer.WriteElementString("ValorCsll", If(item.DeduzCSLL, item.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    ' IssRetido uses the code 1 for retained and 2 for not retained, taken from
                    ' DeduzISS.
                    writer.WriteElementString("IssRetido", If(item.DeduzISS, "1", "2"))
                    writer.WriteElementString("ValorIss", item.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    writer.WriteElementString("OutrasRetencoes", item.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    ' The rate is written with four decimals in the invariant culture, e.g. 5
                    ' becomes "5.0000".
                    writer.WriteElementString("Aliquota", item.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture))
                    writer.WriteElementString("DescontoIncondicionado", "0.00")
                    writer.WriteElementString("DescontoCondicionado", "0.00")
                    writer.WriteEndElement()

                    ' The round trip through CInt strips leading zeros, so the length test below
                    ' picks the format: "1401" stays four digits and becomes "14.01", while "0107"
                    ' becomes "107" and then "1.07". A non-numeric code throws here and MontarXml
                    ' returns False.
                    item.ItemListaServico = CInt(item.ItemListaServico)
                    If item.ItemListaServico.Length = 4 Then
                        writer.WriteElementString("ItemListaServico", Left(item.ItemListaServico, 2) & "." & Right(item.ItemListaServico, 2))
                    Else
                        writer.WriteElementString("ItemListaServico", Left(item.ItemListaServico, 1) & "." & Right(item.ItemListaServico, 2))
                    End If

                    If Not String.IsNullOrWhiteSpace(item.CodigoTributacaoMunicipio) Then
                        writer.WriteElementString("CodigoTributacaoMunicipio", item.CodigoTributacaoMunicipio)
                    End If

                    ' With SeparaServicos on, the free text is thrown away and rebuilt from the
                    ' itemized lists. OS items become "description - R$ value" joined by "#BR".
                    ' Batch or loose billing uses the additional-services list joined by "#BR#".
                    If dadosConfigurador.SeparaServicos Then
                        If item.Operacao.Contains("OS") Then
                            item.DiscriminacaoServico = String.Empty
                            Dim itemOS As New ItemOS()
                            For j = 0 To item.ListaItensOS.Count - 1
                                itemOS = item.ListaItensOS(j)
                                item.DiscriminacaoServico += itemOS.Descricao + " - R$ " + Format(itemOS.ValorTotal, "0.00") + "#BR"
                            Next
                        ElseIf item.Operacao.Contains("FatLote") Or item.Operacao.Contains("FatAvulso") Then
                            item.DiscriminacaoServico = String.Empty
                            Dim objAdicional As New ItemServicosAdicionais
                            For j = 0 To item.ListaItensServicosAdicionais.Count - 1
                                objAdicional = item.ListaItensServicosAdicionais(j)
                                ' With exactly one additional service only its description is
                                ' written, with no price. With two or more, each line carries its
                                ' unit value.
                                If (item.ListaItensServicosAdicionais.Count - 1) = 0 Then
                                    item.DiscriminacaoServico += objAdicional.Descricao & "#BR#"
                                Else
                                    item.DiscriminacaoServico += objAdicional.Descricao & " - R$: " & Format(objAdicional.ValorUnitario, "0.00") & "#BR#"
                                End If
                            Next
                        End If
                    End If

                    ' The due date is appended only when configured and present. Without
                    ' SeparaServicos it gets its own "#BR#" line break; with SeparaServicos it
                    ' follows the text built above directly.
                    If dadosConfigurador.ExibeVencimentoNota AndAlso Not String.IsNullOrWhiteSpace(item.DataVencimento) Then
                        If dadosConfigurador.SeparaServicos Then
                            item.DiscriminacaoServico += "Vencimento: " & item.DataVencimento
                        Else
                            item.DiscriminacaoServico += "#BR#Vencimento: " & item.DataVencimento
                        End If
                    End If

                    ' Observations go after a " - " separator and carry a trailing space.
                    If Not String.IsNullOrEmpty(item.ObservacoesServico) Then item.DiscriminacaoServico += " - " + item.ObservacoesServico + " "
                    ' A trailing "#BR#" left by the item loops is cut off (the last four
                    ' characters), so the description does not end with an empty line marker.
                    item.DiscriminacaoServico = If(item.DiscriminacaoServico.EndsWith("#BR#"), Mid(item.DiscriminacaoServico, 1, item.DiscriminacaoServico.Length - 4), item.DiscriminacaoServico)
                    ' When tax transparency is on, the approximate tax text is appended.
                    ' tipoIndiceUtilizado "0" uses percentualPadrao; any other value uses
                    ' percentualServico and adds " Fonte IBPT". In every branch,
                    ' removerCaracteresEspeciais runs first and Left then caps the result at 2000
                    ' characters, so the appended text is lost first on long descriptions.
                    If item.usaTransparenciaImpostos = "1" Then
                        If item.tipoIndiceUtilizado = "0" Then
                            writer.WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(item.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & item.percentualPadrao.ToString, 2000))
                        Else
                            writer.WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(item.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & item.percentualServico.ToString & " Fonte IBPT", 2000))
                        End If
                    Else
                        writer.WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(item.DiscriminacaoServico), 2000))
                    End If

                    ' CodigoMunicipio falls back in order. First comes the place-of-service code
                    ' from the posto or the item. If that is empty, nature "1" uses the company's
                    ' IBGE code. Any other nature uses the incidence code, and the client's
                    ' general IBGE code when that is empty too.
                    Dim ibgePrestacao = If(usaCodServicoPrestador, item.PostoServicoClienteIBGEPrestacao, item.IbgePrestacaoServico)
                    If Not String.IsNullOrWhiteSpace(ibgePrestacao) Then
                        writer.WriteElementString("CodigoMunicipio", ibgePrestacao)
                    Else
                        Dim ibgeIncidencia As String = String.Empty
                        If item.ClienteNaturezaOperacao = "1" Then
                            ibgeIncidencia = dadosEmpresa.IBGE
                        Else
                            Dim tmpIbgeIncidencia = If(usaCodServicoPrestador, item.PostoServicoClienteIBGEIncidencia, item.IbgeIncidenciaIss)
                            ibgeIncidencia = If(String.IsNullOrWhiteSpace(tmpIbgeIncidencia), item.IbgeClienteDadosGerais, tmpIbgeIncidencia)
                        End If
                        writer.WriteElementString("CodigoMunicipio", ibgeIncidencia)
                    End If

                    ' Closes Servico; Prestador and Tomador are siblings of Servico inside InfRps.
                    writer.WriteEndElement()

                    writer.WriteStartElement("Prestador")
                    writer.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    writer.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    writer.WriteEndElement()

                    Dim enderecoEnvio = If(usaCodServicoPrestador, item.PostoServicoClienteEndereco, item.Endereco)
                    Dim enderecoNumero = If(usaCodServicoPrestador, item.PostoServicoClienteNumCasa, item.EnderecoNumero)
                    Dim enderecoComplemento = If(usaCodServicoPrestador, item.PostoServicoClienteComplementoEndereco, item.ComplementoEndereco)
                    Dim enderecoBairro = If(usaCodServicoPrestador, item.PostoServicoClienteBairro, item.Bairro)
                    Dim enderecoIBGE = If(usaCodServicoPrestador, item.PostoServicoClienteIBGE, item.IbgeNotaFiscal)
                    Dim enderecoEstado = If(usaCodServicoPrestador, item.PostoServicoClienteEstado, item.Estado)
                    Dim enderecoCEP = If(usaCodServicoPrestador, item.PostoServicoClienteCEP, item.Cep)
                    Dim enderecoTelefone = If(usaCodServicoPrestador, item.PostoServicoClienteTelefone, item.ClienteTelefone)
                    Dim enderecoEmail = If(usaCodServicoPrestador, item.PostoServicoClienteEmail, item.ClienteEmailNotaDigital)

                    writer.WriteStartElement("Tomador")
                    writer.WriteStartElement("IdentificacaoTomador")
                    writer.WriteStartElement("CpfCnpj")
                    ' CnpjCpf carries its kind as a text prefix: a value starting "Cpf" followed
                    ' by digits is written as Cpf with the prefix removed. Anything else is
                    ' treated as a CNPJ with "Cnpj" removed.
                    If item.CnpjCpf.Contains("Cpf") Then
                        writer.WriteElementString("Cpf", item.CnpjCpf.Replace("Cpf", ""))
                    Else
                        writer.WriteElementString("Cnpj", item.CnpjCpf.Replace("Cnpj", ""))
                    End If
                    writer.WriteEndElement()
                    ' The client's municipal registration is optional and is omitted when blank.
                    If Not String.IsNullOrWhiteSpace(item.ClienteInscricaoMunicipal) Then writer.WriteElementString("InscricaoMunicipal", item.ClienteInscricaoMunicipal)
                    writer.WriteEndElement()
                    writer.WriteElementString("RazaoSocial", item.ClienteRazao)
                    writer.WriteStartElement("Endereco")
                    writer.WriteElementString("Endereco", enderecoEnvio)
                    ' The street number is skipped only for the NaoEnviar setting; every other
                    ' setting writes the number, even when it is empty.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        writer.WriteElementString("Numero", enderecoNumero)
                    End If
                    If Not String.IsNullOrWhiteSpace(enderecoComplemento) Then writer.WriteElementString("Complemento", enderecoComplemento)

                    writer.WriteElementString("Bairro", enderecoBairro)
                    writer.WriteElementString("CodigoMunicipio", enderecoIBGE)
                    writer.WriteElementString("Uf", enderecoEstado)
                    writer.WriteElementString("Cep", enderecoCEP)
                    writer.WriteEndElement()
                    ' Contato is opened only when there is a telephone or an email. The
                    ' placeholder telephone "0000000000" is never sent.
                    If Not String.IsNullOrWhiteSpace(enderecoTelefone) OrElse Not String.IsNullOrWhiteSpace(enderecoEmail) Then
                        writer.WriteStartElement("Contato")
                        If Not String.IsNullOrWhiteSpace(enderecoTelefone) AndAlso Not enderecoTelefone.Equals("0000000000") Then writer.WriteElementString("Telefone", enderecoTelefone)
                        If Not String.IsNullOrWhiteSpace(enderecoEmail) Then writer.WriteElementString("Email", enderecoEmail)
                        writer.WriteEndElement()
                    End If
                    writer.WriteEndElement() 'fecha Tomador
                    writer.WriteEndElement() 'fecha InfRps
                    ' WriteFullEndElement always writes a separate closing tag for Rps, never the
                    ' self-closing form.
                    writer.WriteFullEndElement() 'fecha Rps
                Next
                ' Closing the writer also closes the still open ListaRps, LoteRps and root
                ' elements and flushes the file.
                writer.Close() 'fecha document

            Catch ex As Exception
                If Not writer Is Nothing Then
                    writer.Close()
                End If
                ' On failure the SQL transaction held by Funcoes is ended before returning False,
                ' so the caller does not need to roll it back itself.
                Funcoes.finalizarSqlTransaction()
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Returns the path of the batch file, or an empty string on any failure after the error
        ''' has been shown. The path comes from RetornaPathPorServico for the current global batch,
        ''' note range, series and company.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Dim pathArquivo As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
            Try
                ' Any file left from an earlier run for the same batch is removed before writing.
                If System.IO.File.Exists(pathArquivo) Then System.IO.File.Delete(pathArquivo)

                ' ConvertAll copies each item's current description into a parallel list with the
                ' same indexes. Without this restore, the second pass would append the due date,
                ' observations and tax text a second time.
                Dim discriminacoes = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)
                If Not MontarXml(listaNotas, pathArquivo) Then
                    Return String.Empty
                End If

                ' MontarXml has already changed fields of each item: NaturezaOperacao,
                ' ItemListaServico and DiscriminacaoServico. DiscriminacaoServico is restored to
                ' its original text before this second pass, which writes one file per RPS. A
                ' failure throws, and the temporary file is stored through GravarXmlRps and then
                ' deleted.
                For i = 0 To listaNotas.Count - 1
                    listaNotas(i).DiscriminacaoServico = discriminacoes(i)
                Next
                listaNotas.ForEach(
                    Sub(x)
                        ' Each per-RPS copy goes to a temporary file in the application folder,
                        ' named by RPS number and series, e.g. TempPortoAlegre15_1.xml.
                        Dim path = $"{Application.StartupPath}\TempPortoAlegre{x.NumeroRps}_{x.SerieRps}.xml"
                        ' A one-element list makes MontarXml write a complete batch document
                        ' holding just this RPS. That file is stored through GravarXmlRps with the
                        ' company, batch, number and series.
                        If Not MontarXml(New List(Of NotaDados) From {x}, path) Then Throw New Exception($"Não foi possível gerar o XML do RPS {x.NumeroRps}")
                        Funcoes.GravarXmlRps(path, dadosEmpresa.CodEmpresa, Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                        System.IO.File.Delete(path)
                    End Sub)
            Catch ex As Exception
                ' Any exception from either pass ends here. The path is emptied so the caller sees
                ' failure, even if the batch file was already written.
                pathArquivo = String.Empty
                Funcoes.finalizarSqlTransaction()
                MsgBox(Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            End Try
            Return pathArquivo
        End Function

        ''' <summary>
        ''' Loads the given file, sends it as CDATA inside a SOAP envelope, and saves the reply
        ''' under PATH_Respostas with the same file name. It returns True when the reply was saved,
        ''' and also when processing failed after a reply was received, since that reply is then
        ''' stored in the standard format. It returns False when the request itself failed or threw
        ''' with no reply.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, Optional certificado As X509Certificate = Nothing) As Boolean
            Dim xmlRetorno = String.Empty
            Dim xmlDoc As New Xml.XmlDocument
            ' The reply is stored under the request's file name in the responses folder; a request
            ' file lote25.xml is answered in PATH_Respostas & "lote25.xml".
            Dim pathRespostaWebService As String = $"{Funcoes.PATH_Respostas}{IO.Path.GetFileName(pathArquivoAssinado)}"
            Dim nomeMetodoWebService As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV100(servico)
            ' The ABRASF header declaring data version 1.00 is sent as its own CDATA block next to
            ' the data message.
            Dim nfseCabecMsg As String = $"<?xml version=""1.0"" encoding=""UTF-8""?><cabecalho xmlns=""http://www.abrasf.org.br/nfse.xsd"" versao=""1.00""><versaoDados>1.00</versaoDados></cabecalho>"
            Try
                xmlDoc.Load(pathArquivoAssinado)
                ' The data message is the file's OuterXml with the exact lowercase utf-8
                ' declaration text removed, so the CDATA holds bare XML. A declaration written any
                ' other way would stay inside the payload.
                Dim textXmlEnvio As String =
                $"<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                                    <Body>
                                        <{nomeMetodoWebService}Request xmlns=""http://ws.bhiss.pbh.gov.br"">
                                            <nfseCabecMsg xmlns=""""><![CDATA[{nfseCabecMsg}]]></nfseCabecMsg>
                                            <nfseDadosMsg xmlns=""""><![CDATA[{xmlDoc.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", String.Empty)}]]></nfseDadosMsg>
                                        </{nomeMetodoWebService}Request>
                                    </Body>
                                </Envelope>"
                ' The SOAP action is the service namespace followed by the method name for this
                ' service. Any "?wsdl" suffix is stripped from the configured URL before posting.
                If Funcoes.RequisicaoWebServiceRestSharp(servico, $"http://ws.bhiss.pbh.gov.br/{nomeMetodoWebService}", dadosConfigurador.UrlWebService.Replace("?wsdl", String.Empty), textXmlEnvio, xmlRetorno, certificado, False, Encoding.UTF8, True, False, True, True, Nothing, "") Then
                    ' These replacements clean signature references in the reply. Doubled quotes
                    ' are collapsed first, then an opening URI quote is doubled, and every quote
                    ' followed by "#" is removed. Traced through, URI="#abc" becomes URI=""#abc"
                    ' and finally URI="abc".
                    xmlRetorno = xmlRetorno.Replace("""""", """").Replace("URI=""", "URI=""""").Replace("""#", String.Empty)
                    xmlRetorno = Funcoes.NormalizaXml(xmlRetorno, True, False)
                    ' LoadXml throws if the normalized reply is still not well-formed XML; the
                    ' Catch then stores the raw reply instead.
                    xmlDoc.LoadXml(xmlRetorno)
                    xmlDoc.Save(pathRespostaWebService)
                    Return True
                End If
            Catch ex As Exception
                If Not String.IsNullOrWhiteSpace(xmlRetorno) Then
                    ' The reply text is kept even when it could not be parsed, so the error
                    ' messages it may hold are saved under the response path with the
                    ' ListaMensagemRetorno, MensagemRetorno and Mensagem tag names.
                    GravarRetornoWsXmlPadrao(servico, xmlRetorno, pathRespostaWebService, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                    Return True
                Else
                    Funcoes.finalizarSqlTransaction()
                    MsgBox(Funcoes.GetExceptionInfo(ex, "TransmitirServicos PortoAlegre"), MsgBoxStyle.Information, "Atenção")
                End If
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Reads a saved reply and returns a DataTable whose columns depend on which branch
        ''' matched. Any error message list takes priority over the service type. Along the way it
        ''' updates the batch record, the RPS records or the cancellation in the database. When no
        ''' branch matches, when cancellation is not confirmed, or when an exception is shown, the
        ''' table comes back empty.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As Integer = 0, Optional numeroNfse As String = "") As DataTable
            Dim retornoTabela As New DataTable
            Dim ds As New DataSet
            Dim dr As DataRow = Nothing
            ' This streaming reader is used only by the cancellation branch, but it is opened here
            ' for every call and closed in Finally.
            Dim reader As XmlTextReader = New XmlTextReader(arquivoResposta)
            reader.WhitespaceHandling = WhitespaceHandling.None

            Dim xmlElementos As New Dictionary(Of String, String)
            Dim currentXmlElemento As String = New String("")
            Dim currentXmlValue As String = New String("")

            Dim numeroRecibo = New String("")

            Dim codigoErro = New String("")
            Dim mensagemErro = New String("")
            Dim correcaoErro = New String("")

            Dim mensagensRetorno = New String("")

            Try
                ' ReadXml turns each repeated element name into a table. Rows of different tables
                ' are then matched by index i, so row i of IdentificacaoRps is taken to belong
                ' with row i of MensagemRetorno or InfNfse.
                ds.ReadXml(arquivoResposta)

                If ds.Tables.Contains("MensagemRetorno") Then
                    For i As Integer = 0 To ds.Tables("MensagemRetorno").Rows.Count - 1
                        If ds.Tables.Contains("IdentificacaoRps") AndAlso ds.Tables("IdentificacaoRps").Columns.Contains("Numero") Then
                            ' numeroRecibo keeps the last value read, so when IdentificacaoRps has
                            ' fewer rows than the messages, later messages may show an earlier RPS
                            ' number or fail on the missing row.
                            numeroRecibo = retornarCampoXml(ds, "IdentificacaoRps", i, "Numero", False)
                        End If

                        codigoErro = retornarCampoXml(ds, "MensagemRetorno", i, "Codigo", False)
                        mensagemErro = retornarCampoXml(ds, "MensagemRetorno", i, "Mensagem", False)

                        If ds.Tables("MensagemRetorno").Columns.Contains("Correcao") Then
                            correcaoErro = retornarCampoXml(ds, "MensagemRetorno", i, "Correcao", False)
                        End If

                        ' Builds the summary stored on the batch. Code E10 for RPS 15 with message
                        ' "X" and no correction gives "(E10|RPS: 15|X)"; a correction adds
                        ' "|correction" before the closing parenthesis.
                        mensagensRetorno += $"({codigoErro}|{If(String.IsNullOrEmpty(numeroRecibo), "", $"RPS: {numeroRecibo}|")}{mensagemErro}{If(String.IsNullOrEmpty(correcaoErro), "", $"|{correcaoErro}")})"

                        dr = retornoTabela.NewRow

                        If Not retornoTabela.Columns.Contains("NumeroLote") Then retornoTabela.Columns.Add("NumeroLote", Type.GetType("System.String"))
                        If Not retornoTabela.Columns.Contains("NumeroRps") Then retornoTabela.Columns.Add("NumeroRps", Type.GetType("System.String"))
                        If Not retornoTabela.Columns.Contains("Situacao") Then retornoTabela.Columns.Add("Situacao", Type.GetType("System.String"))
                        If Not retornoTabela.Columns.Contains("MensagemRetorno") Then retornoTabela.Columns.Add("MensagemRetorno", Type.GetType("System.String"))

                        dr("NumeroLote") = vNUMEROLOTE
                        dr("NumeroRps") = numeroRecibo
                        dr("Situacao") = "Processado com Erro"
                        ' The per-row message has the form code|message; with the correction
                        ' appended as |correction before the final semicolon when present.
                        dr("MensagemRetorno") = codigoErro & "|" & mensagemErro & If(String.IsNullOrEmpty(correcaoErro), ";", "|" & correcaoErro & ";")

                        retornoTabela.Rows.Add(dr)
                    Next

                    ' For a cancellation the errors are only returned; they are not written onto
                    ' the batch record.
                    If servico <> Enumeradores.Servicos.CancelarNfse Then
                        UPDATE_EnviosLoteRps(vNUMEROLOTE, Now(), vPROTOCOLO, "Processado com Erro", mensagensRetorno, True)
                    End If
                    Return retornoTabela

                ElseIf servico = Enumeradores.Servicos.EnviarLoteRps AndAlso String.IsNullOrWhiteSpace(mensagensRetorno) Then
                    Dim numeroLoteRetorno = New String("")
                    Dim dataRecebimento = New String("")
                    Dim protocolo = New String("")

                    If ds.Tables("EnviarLoteRpsResposta").Columns.Contains("NumeroLote") Then numeroLoteRetorno = retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "NumeroLote", False)
                    If ds.Tables("EnviarLoteRpsResposta").Columns.Contains("DataRecebimento") Then dataRecebimento = retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "DataRecebimento", False).Replace("T", " ")
                    If ds.Tables("EnviarLoteRpsResposta").Columns.Contains("Protocolo") Then protocolo = retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "Protocolo", False)

                    ' The received protocol is kept in the global vPROTOCOLO, which the later
                    ' status, batch query and update calls reuse.
                    vPROTOCOLO = protocolo
                    dr = retornoTabela.NewRow

                    If Not retornoTabela.Columns.Contains("NumeroLote") Then retornoTabela.Columns.Add("NumeroLote", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("Situacao") Then retornoTabela.Columns.Add("Situacao", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("DataRecebimento") Then retornoTabela.Columns.Add("DataRecebimento", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("Protocolo") Then retornoTabela.Columns.Add("Protocolo", Type.GetType("System.String"))

                    dr("NumeroLote") = numeroLoteRetorno
                    dr("Situacao") = "Enviado"
                    dr("DataRecebimento") = dataRecebimento
                    dr("Protocolo") = protocolo

                    retornoTabela.Rows.Add(dr)
                    ' DataRecebimento had its "T" replaced by a space so CDate can parse it. An
                    ' empty or missing date makes CDate throw, and the message box is shown with
                    ' an empty table returned.
                    UPDATE_EnviosLoteRps(numeroLoteRetorno, CDate(dataRecebimento), protocolo, "Enviado", String.Empty, False)

                    Return retornoTabela
                ElseIf servico = Enumeradores.Servicos.ConsultarSituacao Then
                    Dim numeroLoteRetorno = String.Empty
                    Dim situacao = String.Empty

                    If ds.Tables("ConsultarSituacaoLoteRpsResposta").Columns.Contains("NumeroLote") Then numeroLoteRetorno = retornarCampoXml(ds, "ConsultarSituacaoLoteRpsResposta", 0, "NumeroLote", False)
                    If ds.Tables("ConsultarSituacaoLoteRpsResposta").Columns.Contains("Situacao") Then
                        situacao = retornarCampoXml(ds, "ConsultarSituacaoLoteRpsResposta", 0, "Situacao", False)

                        ' Situation codes 1 to 4 are turned into display text; any other value
                        ' passes through unchanged.
                        If situacao = "1" Then situacao = "Não Recebido"
                        If situacao = "2" Then situacao = "Não Processado"
                        If situacao = "3" Then situacao = "Processado com Erro"
                        If situacao = "4" Then situacao = "NFS-e Gerada"

                        dr = retornoTabela.NewRow

                        If Not retornoTabela.Columns.Contains("NumeroLote") Then retornoTabela.Columns.Add("NumeroLote", Type.GetType("System.String"))
                        If Not retornoTabela.Columns.Contains("Situacao") Then retornoTabela.Columns.Add("Situacao", Type.GetType("System.String"))

                        dr("NumeroLote") = vNUMEROLOTE
                        dr("Situacao") = situacao

                        retornoTabela.Rows.Add(dr)
                    End If

                    ' The batch is updated even when the reply had no Situacao column, in which
                    ' case an empty situation is written.
                    Funcoes.UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, situacao, "", True)
                    Return retornoTabela

                ElseIf (servico = Enumeradores.Servicos.ConsultarLoteRps Or servico = Enumeradores.Servicos.ConsultarNfsePorRps Or servico = Enumeradores.Servicos.ConsultarNfse) And mensagensRetorno = "" Then

                    ' All NFS-e columns are created up front, so a query with no CompNfse still
                    ' returns an empty table with the full layout.
                    If Not retornoTabela.Columns.Contains("Lote") Then retornoTabela.Columns.Add("Lote", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("RPS") Then retornoTabela.Columns.Add("RPS", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("Serie RPS") Then retornoTabela.Columns.Add("Serie RPS", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("Emissão RPS") Then retornoTabela.Columns.Add("Emissão RPS", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("NFS-e") Then retornoTabela.Columns.Add("NFS-e", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("Emissão NFS-e") Then retornoTabela.Columns.Add("Emissão NFS-e", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("Autenticidade") Then retornoTabela.Columns.Add("Autenticidade", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("Tomador") Then retornoTabela.Columns.Add("Tomador", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("Valor Serviços") Then retornoTabela.Columns.Add("Valor Serviços", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("ISS Retido") Then retornoTabela.Columns.Add("ISS Retido", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("Valor Líquido") Then retornoTabela.Columns.Add("Valor Líquido", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("CodigoTributacaoMunicipio") Then retornoTabela.Columns.Add("CodigoTributacaoMunicipio", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("CnaeServico") Then retornoTabela.Columns.Add("CnaeServico", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("NaturezaOperacao") Then retornoTabela.Columns.Add("NaturezaOperacao", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("ItemListaServico") Then retornoTabela.Columns.Add("ItemListaServico", Type.GetType("System.String"))
                    If Not retornoTabela.Columns.Contains("IbgeLocalPrestacao") Then retornoTabela.Columns.Add("IbgeLocalPrestacao", Type.GetType("System.String"))

                    If ds.Tables.Contains("CompNfse") Then

                        Dim contador = ds.Tables("CompNfse").Rows.Count
                        Dim xmlCompacto As New Xml.XmlDocument
                        ' The reply file is loaded a second time as a DOM so that the raw CompNfse
                        ' element at index i can be taken and compressed whole.
                        xmlCompacto.Load(arquivoResposta)
                        For i As Integer = 0 To contador - 1

                            dr = retornoTabela.NewRow
                            dr("Lote") = vNUMEROLOTE
                            dr("RPS") = retornarCampoXml(ds, "IdentificacaoRps", i, "Numero", False)
                            dr("Serie RPS") = retornarCampoXml(ds, "IdentificacaoRps", i, "Serie", False)
                            dr("Emissão RPS") = retornarCampoXml(ds, "InfNfse", i, "DataEmissaoRps", False)
                            dr("NFS-e") = retornarCampoXml(ds, "InfNfse", i, "Numero", False)
                            dr("Emissão NFS-e") = retornarCampoXml(ds, "InfNfse", i, "DataEmissao", False)
                            dr("Autenticidade") = retornarCampoXml(ds, "InfNfse", i, "CodigoVerificacao", False)
                            dr("Tomador") = retornarCampoXml(ds, "TomadorServico", i, "RazaoSocial", False)
                            dr("Valor Serviços") = retornarCampoXml(ds, "Valores", i, "ValorServicos", False)
                            ' IssRetido "1" is shown as SIM; any other value, including missing,
                            ' as NAO.
                            dr("ISS Retido") = If(retornarCampoXml(ds, "Valores", i, "IssRetido", False) = "1", "SIM", "NAO")
                            dr("Valor Líquido") = retornarCampoXml(ds, "Valores", i, "ValorLiquidoNfse", False)
                            dr("CodigoTributacaoMunicipio") = retornarCampoXml(ds, "Servico", i, "CodigoTributacaoMunicipio", False)
                            dr("CnaeServico") = retornarCampoXml(ds, "Servico", i, "Cnae", False)
                            dr("NaturezaOperacao") = retornarCampoXml(ds, "InfNfse", i, "NaturezaOperacao", False)
                            dr("ItemListaServico") = retornarCampoXml(ds, "Servico", i, "ItemListaServico", False)
                            dr("IbgeLocalPrestacao") = retornarCampoXml(ds, "Servico", i, "CodigoMunicipio", False)

                            retornoTabela.Rows.Add(dr)

                            Dim dataEmissao As Date
                            ' TryParse leaves dataEmissao at the default date when the emission
                            ' text cannot be parsed, instead of throwing.
                            Date.TryParse(dr("Emissão NFS-e"), dataEmissao)

                            Dim dataCompetencia = retornarCampoXml(ds, "InfNfse", i, "Competencia", False).Replace("T", " ")
                            ' An empty competence falls back to today's date; a filled one is
                            ' reformatted as dd/MM/yyyy after the "T" is replaced.
                            dataCompetencia = If(String.IsNullOrWhiteSpace(dataCompetencia), Now.ToString("dd/MM/yyyy"), CDate(dataCompetencia).ToString("dd/MM/yyyy"))

                            Dim xmlComp = xmlCompacto.GetElementsByTagName("CompNfse")(i).OuterXml
                            Dim vCompressed As Byte() = ZipUtil.CompactarString(xmlComp)
                            ' Each RPS record gets its NFS-e number, verification code, dates, tax
                            ' codes and the compressed CompNfse XML. CInt(vNUMEROLOTE) throws for
                            ' a non-numeric batch number.
                            UPDATE_RPS(dr("NFS-e"), dr("Autenticidade"), String.Empty, dataEmissao, dataCompetencia, dr("RPS"), dr("Serie RPS"), CInt(vNUMEROLOTE),
                                       dr("CodigoTributacaoMunicipio"), dr("CnaeServico"), dr("NaturezaOperacao"), dr("ItemListaServico"), dr("IbgeLocalPrestacao"), vCompressed, "")

                            Dim os = String.Empty
                            ' When the RPS came from an OS, its NFS-e emission event is recorded
                            ' against that OS, which VerificaRPSgeradaOS returns through the os
                            ' variable.
                            If VerificaRPSgeradaOS(dr("RPS"), vSERIE, os) Then
                                RegistraEventoEmissaoNFSeOS(dr("NFS-e"), vSERIE, dr("RPS"), os)
                            End If

                            ' The batch is marked "NFS-e Gerada" only once, after the last
                            ' CompNfse row has been handled.
                            If contador - 1 = i Then
                                Funcoes.UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "NFS-e Gerada", "", True)
                            End If

                        Next
                    End If

                    Return retornoTabela

                ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                    Dim numeroNota = ""

                    Dim sucesso = False

                    Dim dataHora = ""

                    ' The reply is scanned as a stream. A Confirmacao element anywhere marks
                    ' success, and each text node is credited to the most recent element name. So
                    ' numeroNota ends as the last Numero text in the document.
                    While reader.Read
                        Select Case reader.NodeType
                            Case XmlNodeType.Element
                                currentXmlElemento = reader.Name.ToString()
                                If currentXmlElemento = "Confirmacao" Then sucesso = True
                            Case XmlNodeType.Text
                                currentXmlValue = reader.Value.Trim
                                If currentXmlElemento = "Numero" Then numeroNota = currentXmlValue

                                If currentXmlElemento = "DataHoraCancelamento" Then dataHora = currentXmlValue.ToString.Replace("T", " ")
                        End Select
                    End While

                    ' Without a Confirmacao element nothing is written and the function falls
                    ' through to return the empty table.
                    If sucesso Then
                        Using cmdUpdate As New SqlClient.SqlCommand
                            ' The update is limited to the current batch, the given RPS and NFS-e
                            ' numbers, the company and the configured environment, and it sets
                            ' status "C".
                            cmdUpdate.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente"
                            ' The command runs on the shared connection strConn1, inside whatever
                            ' transaction that connection already holds.
                            cmdUpdate.Connection = strConn1
                            ' CDate throws when the reply carried no DataHoraCancelamento. The Catch then
                            ' shows the error and an empty table is returned.
                            cmdUpdate.Parameters.AddWithValue("@DataCancelamento", Format(CDate(dataHora), "yyyy/MM/dd HH:mm:ss"))
                            cmdUpdate.Parameters.AddWithValue("@Status", "C")
                            cmdUpdate.Parameters.AddWithValue("@NumeroLote", vNUMEROLOTE)
                            cmdUpdate.Parameters.AddWithValue("@NumeroRPS", numeroRps)
                            cmdUpdate.Parameters.AddWithValue("@NumeroNFSe", numeroNota)
                            ' Val turns the company code into a number, so non-numeric text
                            ' becomes 0.
                            cmdUpdate.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                            cmdUpdate.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                            cmdUpdate.ExecuteNonQuery()
                        End Using

                        If Not retornoTabela.Columns.Contains("NumeroLote") Then retornoTabela.Columns.Add("NumeroLote", Type.GetType("System.String"))
                        If Not retornoTabela.Columns.Contains("Empresa") Then retornoTabela.Columns.Add("Empresa", Type.GetType("System.String"))
                        If Not retornoTabela.Columns.Contains("NumeroRPS") Then retornoTabela.Columns.Add("NumeroRPS", Type.GetType("System.String"))
                        If Not retornoTabela.Columns.Contains("NumeroNFSe") Then retornoTabela.Columns.Add("NumeroNFSe", Type.GetType("System.String"))
                        If Not retornoTabela.Columns.Contains("DataHoraCancelamento") Then retornoTabela.Columns.Add("DataHoraCancelamento", Type.GetType("System.String"))

                        dr = retornoTabela.NewRow
                        dr("NumeroLote") = vNUMEROLOTE
                        dr("Empresa") = vCODEMPRESA
                        dr("NumeroRPS") = numeroRps
                        dr("NumeroNFSe") = numeroNota
                        dr("DataHoraCancelamento") = dataHora

                        retornoTabela.Rows.Add(dr)

                        Return retornoTabela
                    End If
                End If


            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "ProcessarRespostas. Serviço: " & servico), MsgBoxStyle.Information, "Atenção")
            Finally
                reader.Close()
            End Try

            Return retornoTabela
        End Function

        ''' <summary>
        ''' Writes a ConsultarSituacaoLoteRpsEnvio file holding the provider and the protocol, and
        ''' returns its path. It returns an empty string when the company has no municipal
        ''' registration or writing fails.
        ''' </summary>
        Public Shared Function ConsultarSituacaoLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarSituacao, False, numeroLote, 0, 0, vSERIE, codEmpresa, "", False)

            ' The municipal registration is checked before the writer opens the file, so a missing
            ' IM leaves no file behind.
            If String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End If

            Dim encoding = New UTF8Encoding(False)

            Dim writer As New Xml.XmlTextWriter(path, encoding)
            writer.Formatting = Formatting.Indented

            Try

                With writer
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarSituacaoLoteRpsEnvio")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()

                    .WriteElementString("Protocolo", protocolo)

                    .WriteEndElement()
                    ' Close finishes the document; the root was already closed by the preceding
                    ' WriteEndElement.
                    .Close()

                End With

            Catch ex As Exception
                If writer IsNot Nothing Then
                    writer.Close()
                End If
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarSituacaoLoteRpsEnvio"), MsgBoxStyle.Critical, "Informação")
                path = String.Empty
            End Try

            Return path
        End Function

        ''' <summary>
        ''' Writes a ConsultarNfseRpsEnvio file that identifies one RPS by number, series and the
        ''' configured RPS type, together with the provider, and returns its path or an empty string
        ''' on failure.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(codEmpresa As String, numeroNota As String, serie As String, numeroLote As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroNota, 0, serie, codEmpresa, "", False)

            If String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End If

            ' Unlike the later builders, a failing delete here is not caught and throws to the
            ' caller.
            If System.IO.File.Exists(path) Then System.IO.File.Delete(path)

            Dim encoding = New UTF8Encoding(False)

            Dim writer As New Xml.XmlTextWriter(path, encoding)
            writer.Formatting = Formatting.Indented

            Try

                With writer
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarNfseRpsEnvio")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", numeroNota)
                    .WriteElementString("Serie", serie)
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement()

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()

                    .WriteEndElement()
                    .Close()

                End With
            Catch ex As Exception
                If Not writer Is Nothing Then
                    writer.Close()
                End If
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarNfseRpsEnvio"), MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            Return path
        End Function

        ''' <summary>
        ''' Writes a ConsultarLoteRpsEnvio file with the provider and the protocol the batch send
        ''' returned, and returns its path or an empty string on failure.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(codEmpresa As String, protocolo As String, numeroLote As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, codEmpresa, "", False)

            If String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End If

            Try
                ' A failing delete is ignored here; creating the writer then either overwrites the
                ' file or throws to the caller.
                If System.IO.File.Exists(path) Then System.IO.File.Delete(path)
            Catch
            End Try

            Dim encoding = New UTF8Encoding(False)

            Dim writer As New Xml.XmlTextWriter(path, encoding)
            writer.Formatting = Formatting.Indented

            Try

                With writer
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarLoteRpsEnvio")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()

                    .WriteElementString("Protocolo", protocolo)

                    .WriteEndElement()
                    .Close()

                End With
            Catch ex As Exception
                If writer IsNot Nothing Then
                    writer.Close()
                End If
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarLoteRpsEnvio"), MsgBoxStyle.Critical, "Informação")
                path = String.Empty
            End Try
            Return path
        End Function

        ''' <summary>
        ''' Writes a ConsultarNfseEnvio file for an emission period and a client, keyed to the
        ''' current global batch and series, and returns its path or an empty string on failure.
        ''' </summary>
        Public Shared Function ConsultarNfse(codEmpresa As String, dataInicial As String, dataFinal As String, cnpjCpf As String, numeroNfse As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, vNUMEROLOTE, 0, 0, vSERIE, codEmpresa, numeroNfse, False)
            If String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End If

            Try
                If System.IO.File.Exists(path) Then System.IO.File.Delete(path)
            Catch
            End Try

            Dim encoding = New UTF8Encoding(False)

            Dim writer As New Xml.XmlTextWriter(path, encoding)
            writer.Formatting = Formatting.Indented

            Try
                With writer
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarNfseEnvio")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()

                    .WriteStartElement("PeriodoEmissao")
                    ' The dates are parsed with CDate in the current culture and written as
                    ' yyyy-MM-dd. Text that cannot be parsed throws, and the Catch returns an
                    ' empty string.
                    .WriteElementString("DataInicial", Format(CDate(dataInicial), "yyyy-MM-dd").ToString)
                    .WriteElementString("DataFinal", Format(CDate(dataFinal), "yyyy-MM-dd").ToString)
                    .WriteEndElement()

                    .WriteStartElement("Tomador")
                    .WriteStartElement("CpfCnpj")
                    ' The client document uses the same prefix rule as the batch file: a leading
                    ' "Cpf" selects the Cpf element and is stripped; anything else is written as
                    ' Cnpj.
                    If cnpjCpf.Contains("Cpf") Then
                        .WriteElementString("Cpf", cnpjCpf.Replace("Cpf", ""))
                    Else
                        .WriteElementString("Cnpj", cnpjCpf.Replace("Cnpj", ""))
                    End If
                    .WriteEndElement()
                    .WriteEndElement()

                    .Close()
                End With
            Catch ex As Exception
                If writer IsNot Nothing Then
                    writer.Close()
                End If
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarNfseEnvio"), MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try

            Return path
        End Function

        ''' <summary>
        ''' Writes a CancelarNfseEnvio file that identifies the NFS-e by number, company CNPJ, IM
        ''' and IBGE code plus the cancellation code, and returns its path or an empty string on
        ''' failure.
        ''' </summary>
        Public Shared Function CancelarNfseEnvio(codigoEmpresa As String, numeroNfse As String, codigoCancelamento As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroNfse, False)

            If String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End If

            ' The company IBGE code is needed for CodigoMunicipio in the request, so its absence
            ' stops before any file is written.
            If String.IsNullOrWhiteSpace(dadosEmpresa.IBGE) Then
                MsgBox("Código do IBGE da empresa não encontrado!" & vbNewLine & "Verifique o nome da Cidade/Estado no cadastro da Empresa, corrija se necessário e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End If

            Try
                If System.IO.File.Exists(path) Then System.IO.File.Delete(path)
            Catch
            End Try

            Dim encoding = New UTF8Encoding(False)
            Dim writer As New Xml.XmlTextWriter(path, encoding)
            writer.Formatting = Formatting.Indented

            Try
                With writer
                    .WriteStartDocument()
                    .WriteStartElement("CancelarNfseEnvio")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                    .WriteStartElement("Pedido")
                    ' Pedido repeats the default ABRASF namespace already declared on the root
                    ' element.
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                    .WriteStartElement("InfPedidoCancelamento")
                    ' The request Id is "Id" followed by the NFS-e number, e.g. NFS-e 120 gives
                    ' "Id120".
                    .WriteAttributeString("Id", "Id" & numeroNfse.ToString)
                    .WriteStartElement("IdentificacaoNfse")
                    .WriteElementString("Numero", numeroNfse)
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                    .WriteEndElement() 'fecha identificacao
                    .WriteElementString("CodigoCancelamento", codigoCancelamento)
                    .WriteEndElement() 'fecha InfPedidoCancelamento
                    .WriteEndElement() 'fecha pedido
                    .Close() 'fecha document
                End With
            Catch ex As Exception
                If writer IsNot Nothing Then
                    writer.Close()
                End If
                MsgBox(Funcoes.GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Critical, "Informação")
                Return String.Empty
            End Try
            Return path
        End Function

    End Class

End Namespace
