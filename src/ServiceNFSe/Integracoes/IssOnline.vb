Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' ISS Online (Assessor Público): the NFSE document with upper-case elements (IDENTIFICACAO,
    ''' NOTAS/NOTA), sent with the settings' user and password as Webxml of the service's
    ''' Execute, whose Operacao says what to do: 1 send, 2 cancel, 3 query by RPS, 4 query a lot.
    ''' AcessorPublico is the same service.
    ''' </summary>
    Public Class IssOnline

        Private Shared Function Valor(v As Double) As String
            ' Brazilian format with a comma decimal and no grouping, so 1234.5 becomes 1234,50;
            ' every money and rate value in the document goes through here or is a literal 0,00.
            Return v.ToString("0.00", CultureInfo.GetCultureInfo("pt-BR"))
        End Function

        ''' <summary>The NFSE document: IDENTIFICACAO (the company's IM, version, then campos), then conteudo.</summary>
        Protected Shared Function Gerar(servico As Enumeradores.Servicos, numeroLote As String, notaI As String, extra As String, campos As String(,), Optional conteudo As Action(Of XmlWriter) = Nothing) As String
            ' IDENTIFICACAO always opens with the company's IM and version 1.00 before the
            ' service's own fields. Because conteudo is optional, queries and cancellations
            ' produce only the identification block.
            Return RespostaNfse.GerarRequisicao(servico, numeroLote, notaI, vSERIE, extra,
                Sub(w)
                    w.WriteStartElement("NFSE")
                    w.WriteStartElement("IDENTIFICACAO")
                    RespostaNfse.EscreverCampos(w, {{"INSCRICAO", dadosEmpresa.IM}, {"VERSAO", "1.00"}})
                    RespostaNfse.EscreverCampos(w, campos)
                    w.WriteEndElement()
                    If conteudo IsNot Nothing Then conteudo(w)
                    w.WriteEndElement()
                End Sub)
        End Function

        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            ' The competence month and year come from the first note alone, so the list must not
            ' be empty and every note is filed under that note's month.
            Dim competencia As Date = CDate(listaNotas(0).DataEmissao)
            Return Gerar(Enumeradores.Servicos.EnviarLoteRps, vNUMEROLOTE, vNOTAi, "", {{"MESCOMP", competencia.Month}, {"ANOCOMP", competencia.Year}},
                Sub(w)
                    w.WriteStartElement("NOTAS")
                    For Each nota In listaNotas
                        Dim emissao As Date = CDate(nota.DataEmissao)
                        w.WriteStartElement("NOTA")
                        ' LOCAL is D when the note's IBGE code equals the company's, otherwise F.
                        ' With DeduzISS 1 the ISS is flagged as retained and its value repeats in
                        ' RETENCAO; otherwise RETENCAO is 0,00. The rate becomes a percentage,
                        ' 0.05 giving 5,00, and the tax document loses its Cpf/Cnpj labels and
                        ' punctuation.
                        RespostaNfse.EscreverCampos(w, {{"LOTE", vNUMEROLOTE}, {"SEQUENCIA", nota.NumeroRps}, {"DATAEMISSAO", emissao.ToString("dd/MM/yyyy")},
                            {"HORAEMISSAO", emissao.ToString("HH:mm:ss")}, {"LOCAL", If(nota.IbgeNotaFiscal = dadosEmpresa.IBGE, "D", "F")}, {"SITUACAO", "1"},
                            {"RETIDO", If(nota.DeduzISS = "1", "S", "N")}, {"ATIVIDADE", nota.CodigoTributacaoMunicipio}, {"ALIQUOTAAPLICADA", Valor(nota.AliquotaISS * 100)},
                            {"DEDUCAO", "0,00"}, {"IMPOSTO", Valor(nota.ValorISS)}, {"RETENCAO", If(nota.DeduzISS = "1", Valor(nota.ValorISS), "0,00")}, {"OBSERVACAO", ""},
                            {"CPFCNPJ", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").Replace(".", "").Replace("-", "").Replace("/", "")}, {"NOMERAZAO", Left(nota.ClienteRazao, 100)},
                            {"MUNICIPIO", nota.IbgeNotaFiscal}, {"BAIRRO", nota.Bairro}, {"CEP", nota.Cep.Replace("-", "")}, {"LOGRADOURO", nota.Endereco},
                            {"COMPLEMENTO", nota.ComplementoEndereco}, {"NUMERO", nota.EnderecoNumero}, {"EMAIL", nota.ClienteEmailNotaDigital}, {"DENTROPAIS", "S"}})
                        w.WriteStartElement("SERVICOS")
                        w.WriteStartElement("SERVICO")
                        ' Each note carries a single service line: the whole value as the unit
                        ' price, quantity 1 and no discount.
                        RespostaNfse.EscreverCampos(w, {{"DESCRICAO", Left(nota.DiscriminacaoServico, 1000)}, {"VALORUNIT", Valor(nota.ValorServicos)}, {"QUANTIDADE", "1"}, {"DESCONTO", "0,00"}})
                        ' Three closes, in order: SERVICO, SERVICOS, then NOTA; one fewer would
                        ' nest the next note inside this one.
                        w.WriteEndElement()
                        w.WriteEndElement()
                        w.WriteEndElement()
                    Next
                    ' Closes NOTAS after the last note; Gerar then closes NFSE.
                    w.WriteEndElement()
                End Sub)
        End Function

        Public Shared Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String) As String
            ' The lot number appears both as the request's lot and as the LOTE field; the note
            ' value is 0.
            Return Gerar(Enumeradores.Servicos.ConsultarLoteRps, numeroLote, 0, "", {{"LOTE", numeroLote}})
        End Function

        Protected Shared Function ConsultarRps(numeroLote As String, numeroRps As String) As String
            ' An RPS is identified by its lot plus its SEQUENCIA, the RPS number that GerarXml
            ' writes.
            Return Gerar(Enumeradores.Servicos.ConsultarNfsePorRps, numeroLote, numeroRps, "", {{"LOTE", numeroLote}, {"SEQUENCIA", numeroRps}})
        End Function

        ''' <summary>Cancels the notes of the lot (its RPS series given).</summary>
        Public Shared Function CancelarNfse(codEmpresa As Integer, numeroLote As String, serie As String) As String
            ' Cancels by lot, not by note: the lot number also goes as the extra value, with
            ' STATUS C.
            Return Gerar(Enumeradores.Servicos.CancelarNfse, numeroLote, 0, numeroLote, {{"LOTE", numeroLote}, {"SERIE", serie}, {"STATUS", "C"}})
        End Function

        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, Optional certificado As X509Certificate2 = Nothing) As Boolean
            ' Operation codes are 2 for cancellation, 3 for the query by RPS and 4 for the lot
            ' query; any other service, situation queries included, is sent as 1, the send.
            Dim operacao As String = If(servico = Enumeradores.Servicos.CancelarNfse, "2", If(servico = Enumeradores.Servicos.ConsultarNfsePorRps, "3", If(servico = Enumeradores.Servicos.ConsultarLoteRps, "4", "1")))
            ' User and password are escaped because they are interpolated into raw XML, while the
            ' request itself travels unescaped inside CDATA; the SOAP action is always the same
            ' Execute.
            Return RespostaNfse.EnviarSoap(servico, pathArquivoAssinado, certificado, True,
                                           Function(x) $"<Nfse.Execute xmlns=""nfse""><Operacao>{operacao}</Operacao><Usuario>{SecurityElement(dadosConfigurador.Usuario)}</Usuario><Senha>{SecurityElement(dadosConfigurador.Senha)}</Senha><Webxml><![CDATA[{x}]]></Webxml></Nfse.Execute>",
                                           Function() "nfseaction/ANFSE.Execute")
        End Function

        Private Shared Function SecurityElement(texto As String) As String
            ' Replaces the XML-special characters with entities, so a&b becomes a&amp;b.
            Return Security.SecurityElement.Escape(texto)
        End Function

        ''' <summary>
        ''' Reads the RETORNO: ERRO (or MENSAGEM with ERRO) texts, each NOTA with its NUMERO, COD
        ''' (verification), SEQUENCIA (RPS) and LINK, a cancellation's STATUS C, or the lot's SITUACAO.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return RespostaNfse.Ler(servico, arquivoResposta, numeroRps, numeroNfse,
                Sub(xml, resposta)
                    For Each e As XmlNode In RespostaNfse.Elementos(xml, "ERRO")
                        ' The code is read from the ERRO's parent, so CODIGO must sit beside the
                        ' error text.
                        resposta.Erros.Add({RespostaNfse.Campo(e.ParentNode, "CODIGO"), e.InnerText.Trim()})
                    Next
                    For Each n As XmlNode In RespostaNfse.Elementos(xml, "NOTA")
                        ' A NOTA with STATUS C only marks the cancellation and is not listed as an
                        ' issued note; both statements belong to the single-line If.
                        If RespostaNfse.Campo(n, "STATUS") = "C" Then resposta.Cancelada = True : Continue For
                        ' Columns are the number, the verification code, the RPS sequence, an
                        ' empty fourth column, the issue date and the link.
                        resposta.Notas.Add({RespostaNfse.Campo(n, "NUMERO"), RespostaNfse.Campo(n, "COD"), RespostaNfse.Campo(n, "SEQUENCIA"), String.Empty,
                                            RespostaNfse.Campo(n, "DATAEMISSAO"), RespostaNfse.Campo(n, "LINK")})
                    Next
                    ' The situation is looked up under SITUACAO and MENSAGEM on the root.
                    resposta.Situacao = RespostaNfse.Campo(xml.DocumentElement, "SITUACAO", "MENSAGEM")
                End Sub)
        End Function
    End Class
End Namespace
