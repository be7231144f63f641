Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Equiplano's e-NFS (esRecepcionarLoteRps and the es* queries, version 1 of its XML): its
    ''' own documents, sent with nrVersaoXml and xml to the service's es* operations. The entity
    ''' id the city gives the company is kept in the settings' user (Usuario).
    ''' </summary>
    Public Class Equiplano

        ''' <summary>
        ''' Namespace of the es-prefixed root element that Gerar opens around every request.
        ''' </summary>
        Private Const NamespaceEs As String = "http://www.equiplano.com.br/esnfs"

        ''' <summary>
        ''' Formats money with two decimals and a dot separator whatever the locale. For example,
        ''' 1234.5 becomes "1234.50".
        ''' </summary>
        Private Shared Function Valor(v As Double) As String
            Return v.ToString("0.00", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Provider block used by the queries and the cancellation. Here the CNPJ is tagged "cnpj",
        ''' while the lot's own provider block uses "nrCnpj". The entity id is the settings'
        ''' Usuario.
        ''' </summary>
        Private Shared Sub EscreverPrestador(writer As XmlWriter)
            writer.WriteStartElement("prestador")
            RespostaNfse.EscreverCampos(writer, {{"nrInscricaoMunicipal", dadosEmpresa.IM}, {"cnpj", dadosEmpresa.CNPJ}, {"idEntidade", dadosConfigurador.Usuario}})
            writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Wraps the caller's content in an es:raiz root under NamespaceEs. It then hands that
        ''' writer callback to RespostaNfse.GerarRequisicao along with the lot, the first note,
        ''' vSERIE and the extra value, and returns the path it gives back.
        ''' </summary>
        Private Shared Function Gerar(servico As Enumeradores.Servicos, raiz As String, numeroLote As String, notaI As String, extra As String, conteudo As Action(Of XmlWriter)) As String
            Return RespostaNfse.GerarRequisicao(servico, numeroLote, notaI, vSERIE, extra,
                Sub(writer)
                    writer.WriteStartElement("es", raiz, NamespaceEs)
                    conteudo(writer)
                    writer.WriteEndElement()
                End Sub)
        End Function

        ''' <summary>
        ''' The lot holds nrLote, qtRps (the number of notes), nrVersaoXml "1" and the provider,
        ''' followed by one rps element per note in list order.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Dim path As String = Gerar(Enumeradores.Servicos.EnviarLoteRps, "enviarLoteRpsEnvio", vNUMEROLOTE, vNOTAi, "",
                Sub(w)
                    w.WriteStartElement("lote")
                    RespostaNfse.EscreverCampos(w, {{"nrLote", vNUMEROLOTE}, {"qtRps", listaNotas.Count}, {"nrVersaoXml", "1"}})
                    w.WriteStartElement("prestador")
                    RespostaNfse.EscreverCampos(w, {{"nrCnpj", dadosEmpresa.CNPJ}, {"nrInscricaoMunicipal", dadosEmpresa.IM},
                                                    {"isOptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2")}, {"idEntidade", dadosConfigurador.Usuario}})
                    w.WriteEndElement()
                    w.WriteStartElement("listaRps")
                    For Each nota In listaNotas
                        EscreverRps(w, nota)
                    Next
                    w.WriteEndElement()
                    w.WriteEndElement()
                End Sub)
            ' An empty or blank path means the request was not generated, so no per-RPS copies are
            ' stored.
            If Not String.IsNullOrWhiteSpace(path) Then
                For Each nota In listaNotas
                    ' Each note is also saved alone. Its rps fragment goes to a temporary file in
                    ' the startup folder, named by RPS number and series, which is stored with
                    ' GravarXmlRps under the current lot and then deleted.
                    Dim pathRps As String = $"{Application.StartupPath}\TempEquiplano{nota.NumeroRps}_{nota.SerieRps}.xml"
                    IO.File.WriteAllText(pathRps, ObterRps(nota))
                    GravarXmlRps(pathRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, nota.NumeroRps, nota.SerieRps)
                    IO.File.Delete(pathRps)
                Next
            End If
            Return path
        End Function

        ''' <summary>
        ''' Produces the same rps element that the lot contains, as text with no XML declaration,
        ''' because WriteStartDocument is never called.
        ''' </summary>
        Private Shared Function ObterRps(nota As NotaDados) As String
            Dim texto As New IO.StringWriter
            ' Disposing the writer flushes it into the StringWriter before ToString reads the
            ' result.
            Using w As New XmlTextWriter(texto)
                EscreverRps(w, nota)
            End Using
            Return texto.ToString()
        End Function

        Private Shared Sub EscreverRps(w As XmlWriter, nota As NotaDados)
            ' Strips the Cpf/Cnpj marker and the punctuation. For example, "Cpf123.456.789-01"
            ' becomes "12345678901".
            Dim documento As String = nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").Replace(".", "").Replace("-", "").Replace("/", "")
            w.WriteStartElement("rps")
            ' The emission date goes through CDate, so DataEmissao must parse as a date in the
            ' current culture, or the conversion throws. The issuer number, status and taxation
            ' type are fixed at "1".
            RespostaNfse.EscreverCampos(w, {{"nrRps", nota.NumeroRps}, {"nrEmissorRps", "1"}, {"dtEmissaoRps", CDate(nota.DataEmissao).ToString("yyyy-MM-ddTHH:mm:ss")},
                                            {"stRps", "1"}, {"tpTributacao", "1"}, {"isIssRetido", If(nota.DeduzISS = "1", "1", "2")}})
            w.WriteStartElement("tomador")
            w.WriteStartElement("documento")
            ' An 11-digit document is sent as type 1 and any other length as type 2. A 14-digit
            ' CNPJ gives "2".
            RespostaNfse.EscreverCampos(w, {{"nrDocumento", documento}, {"tpDocumento", If(documento.Length = 11, "1", "2")}})
            w.WriteEndElement()
            ' The client name is cut to 80 characters, and dashes are removed from the CEP.
            RespostaNfse.EscreverCampos(w, {{"nmTomador", Left(nota.ClienteRazao, 80)}, {"dsEndereco", nota.Endereco}, {"nrEndereco", nota.EnderecoNumero},
                                            {"nmBairro", nota.Bairro}, {"nrCidadeIbge", nota.IbgeNotaFiscal}, {"nmUf", nota.Estado}, {"nrCep", nota.Cep.Replace("-", "")}})
            w.WriteEndElement()
            w.WriteStartElement("listaServicos")
            w.WriteStartElement("servico")
            ' The service code is split on its dot, and Val drops leading zeros: "14.01" gives
            ' item 14 and subitem 1. Without a dot, "1401" gives item 1401 and subitem 0.
            Dim item As String() = nota.ItemListaServico.Split("."c)
            ' The rate is scaled by 100, so 0.05 becomes "5.00". The base equals the service
            ' value, and the description is cut to 1000 characters.
            RespostaNfse.EscreverCampos(w, {{"nrServicoItem", Val(item(0))}, {"nrServicoSubItem", If(item.Length > 1, Val(item(1)), 0)},
                                            {"vlServico", Valor(nota.ValorServicos)}, {"vlAliquota", Valor(nota.AliquotaISS * 100)},
                                            {"vlBaseCalculo", Valor(nota.ValorServicos)}, {"vlIssServico", Valor(nota.ValorISS)},
                                            {"dsDiscriminacaoServico", Left(nota.DiscriminacaoServico, 1000)}})
            w.WriteEndElement()
            w.WriteEndElement()
            ' The total repeats ValorServicos, while the net value comes from ValorLiquido.
            RespostaNfse.EscreverCampos(w, {{"vlTotalRps", Valor(nota.ValorServicos)}, {"vlLiquidoRps", Valor(nota.ValorLiquido)}})
            w.WriteEndElement()
        End Sub

        Public Shared Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return ConsultarProtocolo(Enumeradores.Servicos.ConsultarLoteRps, "esConsultarLoteRpsEnvio", numeroLote, protocolo)
        End Function

        Public Shared Function ConsultarSituacaoLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return ConsultarProtocolo(Enumeradores.Servicos.ConsultarSituacao, "esConsultarSituacaoLoteRpsEnvio", numeroLote, protocolo)
        End Function

        ''' <summary>
        ''' Both protocol queries share this body, the provider followed by nrProtocolo, and differ
        ''' only in service and root name. Zero is passed as the note number.
        ''' </summary>
        Private Shared Function ConsultarProtocolo(servico As Enumeradores.Servicos, raiz As String, numeroLote As String, protocolo As String) As String
            Return Gerar(servico, raiz, numeroLote, 0, "",
                         Sub(w)
                             EscreverPrestador(w)
                             w.WriteElementString("nrProtocolo", protocolo)
                         End Sub)
        End Function

        ''' <summary>
        ''' The rps identification comes before the provider. Its issuer "1" matches the value
        ''' EscreverRps sends.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(codEmpresa As Integer, numeroRps As String, serie As String, numeroLote As String) As String
            Return Gerar(Enumeradores.Servicos.ConsultarNfsePorRps, "esConsultarNfsePorRpsEnvio", numeroLote, numeroRps, "",
                         Sub(w)
                             w.WriteStartElement("rps")
                             RespostaNfse.EscreverCampos(w, {{"nrRps", numeroRps}, {"nrEmissorRps", "1"}})
                             w.WriteEndElement()
                             EscreverPrestador(w)
                         End Sub)
        End Function

        ''' <summary>
        ''' The NFS-e number goes to Gerar as its extra value, with lot and note both 0.
        ''' </summary>
        Public Shared Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, motivoCancelamento As String) As String
            Return Gerar(Enumeradores.Servicos.CancelarNfse, "esCancelarNfseEnvio", 0, 0, numeroNfse,
                         Sub(w)
                             EscreverPrestador(w)
                             RespostaNfse.EscreverCampos(w, {{"nrNfse", numeroNfse}, {"dsMotivoCancelamento", motivoCancelamento}})
                         End Sub)
        End Function

        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean
            ' The situation query has a fixed operation name, while the others take "es" plus the
            ' version 1.00 method name. For example, ConsultarSituacao gives
            ' "esConsultarSituacaoLoteRps".
            Dim operacao As String = "es" & If(servico = Enumeradores.Servicos.ConsultarSituacao, "ConsultarSituacaoLoteRps", PadraoAbrasf.ObtemNomeMetodoWebServiceV100(servico))
            ' The signed document is embedded as CDATA in ser:xml next to nrVersaoXml 1, and the
            ' SOAP action is "urn:" followed by the operation name.
            Return RespostaNfse.EnviarSoap(servico, pathArquivoAssinado, certificado, True,
                                           Function(x) $"<ser:{operacao} xmlns:ser=""http://services.enfsws.es""><ser:nrVersaoXml>1</ser:nrVersaoXml><ser:xml><![CDATA[{x}]]></ser:xml></ser:{operacao}>",
                                           Function() "urn:" & operacao)
        End Function

        ''' <summary>
        ''' Reads es*Resposta: erro (cdMensagem, dsMensagem), the nfse of listaNfse, the
        ''' cancellation's dtCancelamento, a received lot's nrProtocolo, or the lot's stLote.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return RespostaNfse.Ler(servico, arquivoResposta, numeroRps, numeroNfse,
                Sub(xml, resposta)
                    For Each e As XmlNode In RespostaNfse.Elementos(xml, "erro")
                        ' Each erro becomes a code plus a message, with dsCorrecao appended after
                        ' a space.
                        resposta.Erros.Add({RespostaNfse.Campo(e, "cdMensagem"), RespostaNfse.Campo(e, "dsMensagem") & " " & RespostaNfse.Campo(e, "dsCorrecao")})
                    Next
                    For Each n As XmlNode In RespostaNfse.Elementos(xml, "nfse")
                        ' Each nfse fills a fixed six-slot row: number, authentication code, RPS
                        ' number, an empty slot, emission date and another empty slot.
                        resposta.Notas.Add({RespostaNfse.Campo(n, "nrNfse"), RespostaNfse.Campo(n, "cdAutenticacao"), RespostaNfse.Campo(n, "nrRps"), String.Empty,
                                            RespostaNfse.Campo(n, "dtEmissaoNfs"), String.Empty})
                    Next
                    ' A dtCancelamento anywhere in the reply marks the note as cancelled.
                    resposta.Cancelada = RespostaNfse.Elementos(xml, "dtCancelamento").Count > 0
                    resposta.Protocolo = RespostaNfse.Campo(xml.DocumentElement, "nrProtocolo")
                    ' The situation is read from the root, and Campo is given both stLote and
                    ' dsSituacao.
                    resposta.Situacao = RespostaNfse.Campo(xml.DocumentElement, "stLote", "dsSituacao")
                End Sub)
        End Function
    End Class
End Namespace
