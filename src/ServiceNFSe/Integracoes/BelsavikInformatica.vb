Imports System.Globalization
Imports System.Xml
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ServiceNFSe.Integracoes_BelsavikInformatica
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Belsavik Informática's NFS-e service: each operation takes the settings' user and password
    ''' and one of the JSON documents of Integracoes_BelsavikInformatica (SetInvoice for the send,
    ''' one note at a time; SetCancelNfeOnly for the cancellation; the request file holds it as XML),
    ''' and answers with a JSON status and message.
    ''' </summary>
    Public Class BelsavikInformatica

        ''' <summary>The company's tax regime as the service's tipoEnquadramento expects it.</summary>
        Public Shared Function ObtemTipoEnquadramento() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {
                {"1", "1 - Simples Nacional"},
                {"2", "2 - Normal"},
                {"3", "3 - MEI"}
            }
        End Function

        ''' <summary>Who pays the ISS (tipoIss).</summary>
        Public Shared Function ObtemTipoRecolhimentoISS() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {
                {"1", "1 - ISS a recolher pelo prestador"},
                {"2", "2 - ISS retido pelo tomador"}
            }
        End Function

        ''' <summary>The lot's note (one per lot) as SetInvoice; amounts and rates as text with a dot.</summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Dim nota As NotaDados = listaNotas(0)
            Dim valor = Function(d As Double) d.ToString("0.00", CultureInfo.InvariantCulture)
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.GerarNfse, False, vNUMEROLOTE, nota.NumeroRps, nota.NumeroRps, nota.SerieRps, vCODEMPRESA)
            JsonConvert.DeserializeXmlNode(JsonConvert.SerializeObject(New SetInvoice With {
                .im = dadosEmpresa.IM, .NumeroNota = nota.NumeroRps, .DataEmissao = CDate(nota.DataEmissao).ToString("dd/MM/yyyy"),
                .NomeTomador = nota.ClienteRazao, .tipoDocTomador = If(nota.CnpjCpf.Contains("Cpf"), "1", "2"),
                .documentoTomador = nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""), .InscricaoEstadualTomador = nota.ClienteInscricaoEstadual,
                .logradouroTomador = nota.Endereco, .numeroTomador = nota.EnderecoNumero, .complementoTomador = nota.ComplementoEndereco,
                .bairroTomador = nota.Bairro, .cidadeTomador = nota.Cidade, .ufTomador = nota.Estado, .CEPTomador = nota.Cep,
                .emailTomador = nota.ClienteEmailNotaDigital, .issRetido = If(nota.DeduzISS, "1", "0"), .descricao = nota.DiscriminacaoServico,
                .atividade = nota.CodigoTributacaoMunicipio, .valor = valor(nota.ValorServicos), .aliquota = valor(nota.AliquotaISS * 100),
                .baseCalculo = valor(nota.BaseISS), .valorIss = valor(nota.ValorISS), .valorTotalNota = valor(nota.ValorServicos),
                .INSS = valor(nota.ValorINSS), .IRPJ = valor(nota.ValorIR), .CSLL = valor(nota.ValorCSLL), .COFINS = valor(nota.ValorCOFINS),
                .PISPASEP = valor(nota.ValorPIS), .tipoEnquadramento = dadosConfigurador.TipoEnquadramento, .tipoIss = dadosConfigurador.TipoRecolhimentoISS}), "SetInvoice").Save(path)
            Return path
        End Function

        Public Shared Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, motivoCancelamento As String) As String
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, numeroNfse, False)
            JsonConvert.DeserializeXmlNode(JsonConvert.SerializeObject(New SetCancelNfeOnly With {.im = dadosEmpresa.IM, .numeroNota = numeroNfse, .motivoCancelamento = motivoCancelamento}), "SetCancelNfeOnly").Save(path)
            Return path
        End Function

        ''' <summary>SetInvoice for the send (GerarNfse), SetCancelNfeOnly for the cancellation, with the request's JSON.</summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivo As String) As Boolean
            Dim operacao As String = If(servico = Enumeradores.Servicos.CancelarNfse, "SetCancelNfeOnly", "SetInvoice")
            Dim pedido As New XmlDocument
            pedido.Load(pathArquivo)
            Dim json As String = JsonConvert.SerializeXmlNode(pedido.DocumentElement, Newtonsoft.Json.Formatting.None, True)
            Return RespostaNfse.EnviarSoap(servico, pathArquivo, Nothing, True,
                                           Function(xml) $"<{operacao} xmlns=""http://tempuri.org/""><login>{Security.SecurityElement.Escape(dadosConfigurador.Usuario)}</login><senha>{Security.SecurityElement.Escape(decrypt(dadosConfigurador.Senha))}</senha><json><![CDATA[{json}]]></json></{operacao}>",
                                           Function() "http://tempuri.org/" & operacao)
        End Function

        ''' <summary>
        ''' The reply's JSON (inside the SOAP result): status "ok"/true is the cancellation, or for the
        ''' send the note (numeroNfse, codigoVerificacao, dataEmissao, link) of the RPS numeroRps;
        ''' otherwise its message is the error.
        ''' </summary>
        Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional mes As String = "", Optional numeroNfse As String = "") As DataTable
            Return RespostaNfse.Ler(servico, arquivoResposta, numeroRps, numeroNfse,
                Sub(xml, resposta)
                    Dim retorno As JObject = JObject.Parse(xml.DocumentElement.InnerText.Trim())
                    Dim status As String = If(retorno("status"), retorno("sucesso"))?.ToString().ToLower()
                    If (status = "ok" OrElse status = "true" OrElse status = "1") AndAlso servico = Enumeradores.Servicos.GerarNfse Then
                        resposta.Notas.Add({retorno("numeroNfse")?.ToString(), retorno("codigoVerificacao")?.ToString(), numeroRps, "", retorno("dataEmissao")?.ToString(), retorno("link")?.ToString()})
                    ElseIf status = "ok" OrElse status = "true" OrElse status = "1" Then
                        resposta.Cancelada = True
                    Else
                        resposta.Erros.Add({status, If(retorno("mensagem"), retorno("message"))?.ToString()})
                    End If
                End Sub)
        End Function
    End Class
End Namespace
