Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' São Paulo web service (NF-e Paulistana, schema version 1): PedidoEnvioLoteRPS,
    ''' PedidoConsultaLote, PedidoConsultaNFe and PedidoCancelamentoNFe, sent over SOAP 1.1 to
    ''' URLWebService as MensagemXML; the reply's RetornoXML is saved as the reply. Each RPS and
    ''' each cancellation carries the RSA-SHA1 signature (company certificate) of the fixed-width
    ''' text the layout names. The file-only São Paulo layout is SaoPauloRps.
    ''' </summary>
    Public Class SaoPauloWs
        ''' <summary>
        ''' Namespace of the request root element and the SOAP body wrapper, and the base of the
        ''' SOAP action, which is built as NamespaceNfe &amp; "/ws/" &amp; the operation name.
        ''' </summary>
        Private Const NamespaceNfe As String = "http://www.prefeitura.sp.gov.br/nfe"

        ''' <summary>
        ''' The operation name is used twice in TransmitirServicos: as the body element (name &amp;
        ''' "Request") and as the last part of the SOAP action. For example, ConsultarNfsePorRps
        ''' gives ConsultaNFe, so the body is ConsultaNFeRequest and the action ends in
        ''' /ws/ConsultaNFe. Any service not listed, including EnviarLoteRps, falls to EnvioLoteRPS.
        ''' </summary>
        Private Shared Function Metodo(servico As Enumeradores.Servicos) As String
            Select Case servico
                Case Enumeradores.Servicos.ConsultarLoteRps : Return "ConsultaLote"
                Case Enumeradores.Servicos.ConsultarNfse, Enumeradores.Servicos.ConsultarNfsePorRps : Return "ConsultaNFe"
                Case Enumeradores.Servicos.CancelarNfse : Return "CancelamentoNFe"
                Case Else : Return "EnvioLoteRPS"
            End Select
        End Function

#Region " Pedidos "

        ''' <summary>
        ''' Keeps only the digits of the company's IM and left-pads them to 8 with zeros, so
        ''' "1.234.56-7" becomes "01234567". Longer values are not cut. The same string goes into
        ''' ChaveRPS and ChaveNFe and into both signed texts, so the XML and the signatures agree.
        ''' </summary>
        Private Shared Function InscricaoPrestador() As String
            Return New String(Funcoes.dadosEmpresa.IM.Where(AddressOf Char.IsDigit).ToArray()).PadLeft(8, "0"c)
        End Function

        ''' <summary>
        ''' Signs the ASCII bytes of the text with the certificate's RSA private key, using SHA-1
        ''' and PKCS#1 v1.5 padding, and returns Base64. ASCII encoding turns any non-ASCII
        ''' character into "?", so the signed text should hold only ASCII. With no certificate the
        ''' signature element is written empty.
        ''' </summary>
        Private Shared Function Assinar(texto As String, certificado As X509Certificate2) As String
            If certificado Is Nothing Then Return String.Empty
            Using rsa = certificado.GetRSAPrivateKey()
                Return Convert.ToBase64String(rsa.SignData(Encoding.ASCII.GetBytes(texto), HashAlgorithmName.SHA1, RSASignaturePadding.Pkcs1))
            End Using
        End Function

        ''' <summary>
        ''' Creates an element with no namespace in the parent's document and appends it. Text is
        ''' set only when a value is given, so a call without one gives an empty container.
        ''' Returning the element lets calls nest, and each call appends in order, which fixes the
        ''' element order in the output.
        ''' </summary>
        Private Shared Function Campo(pai As XmlNode, nome As String, Optional valor As String = Nothing) As XmlElement
            Dim elemento = pai.OwnerDocument.CreateElement(nome)
            If valor IsNot Nothing Then elemento.InnerText = valor
            Return pai.AppendChild(elemento)
        End Function

        ''' <summary>The request root in the city's namespace, with Cabecalho Versao="1" naming the company.</summary>
        Private Shared Function NovoPedido(raiz As String, ByRef cabecalho As XmlElement) As XmlDocument
            Dim doc As New XmlDocument
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))
            ' The root is p1-prefixed in the city's namespace. Children made by Campo have no
            ' namespace, so they serialize unqualified under it.
            doc.AppendChild(doc.CreateElement("p1", raiz, NamespaceNfe))
            ' Cabecalho is handed back through ByRef so each request can append its own header
            ' fields after CPFCNPJRemetente.
            cabecalho = Campo(doc.DocumentElement, "Cabecalho")
            cabecalho.SetAttribute("Versao", "1")
            Campo(Campo(cabecalho, "CPFCNPJRemetente"), "CNPJ", Funcoes.dadosEmpresa.CNPJ)
            Return doc
        End Function

        ''' <summary>
        ''' Series and number are written as given, unpadded. Only the RPS signature text pads them.
        ''' </summary>
        Private Shared Sub ChaveRps(pai As XmlNode, serie As String, numero As String)
            Dim chave = Campo(pai, "ChaveRPS")
            Campo(chave, "InscricaoPrestador", InscricaoPrestador())
            Campo(chave, "SerieRPS", serie)
            Campo(chave, "NumeroRPS", numero)
        End Sub

        ''' <summary>
        ''' Gives two decimals in the invariant culture, so the separator is always a point whatever
        ''' the machine locale; for example, 1234.5 becomes "1234.50".
        ''' </summary>
        Private Shared Function Valor(numero As Double) As String
            Return numero.ToString("0.00", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Natureza (ABRASF 1.00 code) to TributacaoRPS: T in the city, F outside, I exempt, J immune, M suspended.</summary>
        Private Shared Function Tributacao(natureza As String) As String
            ' Any other code, including "1" and an empty or Nothing value (VB compares Nothing as
            ' ""), is taxed in the city (T).
            Select Case natureza
                Case "2" : Return "F"
                Case "3" : Return "I"
                Case "4" : Return "J"
                Case "5", "6" : Return "M"
                Case Else : Return "T"
            End Select
        End Function

        Private Shared Function PedidoEnvio(notas As List(Of NotaDados), certificado As X509Certificate2) As XmlDocument
            Dim cabecalho As XmlElement = Nothing
            Dim doc = NovoPedido("PedidoEnvioLoteRPS", cabecalho)
            ' dtInicio and dtFim are the earliest and latest emission dates in the list. An empty
            ' list makes Min throw, and the error ends in GerarXml's catch.
            Dim datas = notas.Select(Function(x) CDate(x.DataEmissao)).ToList()
            Campo(cabecalho, "transacao", "true")
            Campo(cabecalho, "dtInicio", datas.Min().ToString("yyyy-MM-dd"))
            Campo(cabecalho, "dtFim", datas.Max().ToString("yyyy-MM-dd"))
            Campo(cabecalho, "QtdRPS", notas.Count.ToString())
            ' The total is the sum of ValorServicos. Deductions are always zero: here, in each
            ' RPS, and as the 15 zeros of the signed text.
            Campo(cabecalho, "ValorTotalServicos", Valor(notas.Sum(Function(x) x.ValorServicos)))
            Campo(cabecalho, "ValorTotalDeducoes", "0.00")
            For Each nota In notas
                ' CnpjCpf holds a "Cpf" or "Cnpj" tag plus the number. Removing both tags leaves
                ' the number, and the tag sets the kind: "Cnpj12345678000199" gives documento
                ' "12345678000199" and cnpj True.
                Dim documento = nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "")
                Dim cnpj = nota.CnpjCpf.Contains("Cnpj")
                Dim tributacaoRps = Tributacao(nota.ClienteNaturezaOperacao)
                ' The service code takes the digits of CodigoTributacaoMunicipio, zero-padded to
                ' 5; "7.617" gives "07617", and Nothing gives "00000". The same value goes into
                ' the signed text and CodigoServico.
                Dim codigoServico = New String(If(nota.CodigoTributacaoMunicipio, "").Where(AddressOf Char.IsDigit).ToArray()).PadLeft(5, "0"c)
                ' IM(8) serie(5) numero(12) data(8) tributação status ISS-retido valor(15) deduções(15) serviço(5) indicador documento(14)
                Dim textoAssinatura = InscricaoPrestador() & Left(nota.SerieRps, 5).PadRight(5) & nota.NumeroRps.PadLeft(12, "0"c) &
                    CDate(nota.DataEmissao).ToString("yyyyMMdd") & tributacaoRps & "N" & If(nota.DeduzISS, "S", "N") &
                    CLng(nota.ValorServicos * 100).ToString().PadLeft(15, "0"c) & New String("0"c, 15) & codigoServico &
                    If(String.IsNullOrWhiteSpace(documento), "3", If(cnpj, "2", "1")) & documento.PadLeft(14, "0"c)

                Dim rps = Campo(doc.DocumentElement, "RPS")
                ' Signs the fixed-width text built above. Example: "01234567" + series "A    " +
                ' number "000000000015" + yyyyMMdd date + T + N + N + value 150.75 as
                ' "000000000015075" + 15 zeros + "07617" + indicator (1 CPF, 2 CNPJ, 3 none) +
                ' document padded to 14. CLng rounds to nearest, so 0.29*100 still gives 29.
                Campo(rps, "Assinatura", Assinar(textoAssinatura, certificado))
                ChaveRps(rps, nota.SerieRps, nota.NumeroRps)
                Campo(rps, "TipoRPS", "RPS")
                Campo(rps, "DataEmissao", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))
                ' The signed text also hard-codes "N" for status, and it uses the same
                ' tributacaoRps. If either element changes without the text, the signature no
                ' longer matches the RPS.
                Campo(rps, "StatusRPS", "N")
                Campo(rps, "TributacaoRPS", tributacaoRps)
                Campo(rps, "ValorServicos", Valor(nota.ValorServicos))
                Campo(rps, "ValorDeducoes", "0.00")
                ' Each federal tax is reported only when its Deduz flag is set; otherwise it is
                ' 0.00.
                Campo(rps, "ValorPIS", Valor(If(nota.DeduzPIS, nota.ValorPIS, 0)))
                Campo(rps, "ValorCOFINS", Valor(If(nota.DeduzCOFINS, nota.ValorCOFINS, 0)))
                Campo(rps, "ValorINSS", Valor(If(nota.DeduzINSS, nota.ValorINSS, 0)))
                Campo(rps, "ValorIR", Valor(If(nota.DeduzIR, nota.ValorIR, 0)))
                Campo(rps, "ValorCSLL", Valor(If(nota.DeduzCSLL, nota.ValorCSLL, 0)))
                Campo(rps, "CodigoServico", codigoServico)
                ' The rate is written with four invariant decimals exactly as stored, without
                ' scaling.
                Campo(rps, "AliquotaServicos", nota.AliquotaISS.ToString("0.0000", CultureInfo.InvariantCulture))
                ' DeduzISS drives both this flag and the S/N in the signed text.
                Campo(rps, "ISSRetido", If(nota.DeduzISS, "true", "false"))
                ' The tomador document is written only when there is one, which matches indicator
                ' 3 in the signature.
                If Not String.IsNullOrWhiteSpace(documento) Then Campo(Campo(rps, "CPFCNPJTomador"), If(cnpj, "CNPJ", "CPF"), documento)
                ' Left cuts to the layout length before special characters are removed. Left on
                ' Nothing returns "".
                Campo(rps, "RazaoSocialTomador", Funcoes.removerCaracteresEspeciais(Left(nota.ClienteRazao, 75)))
                Dim endereco = Campo(rps, "EnderecoTomador")
                Campo(endereco, "Logradouro", Funcoes.removerCaracteresEspeciais(Left(nota.Endereco, 50)))
                Campo(endereco, "NumeroEndereco", Left(nota.EnderecoNumero.ToString(), 10))
                If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then Campo(endereco, "ComplementoEndereco", Funcoes.removerCaracteresEspeciais(Left(nota.ComplementoEndereco, 30)))
                Campo(endereco, "Bairro", Funcoes.removerCaracteresEspeciais(Left(nota.Bairro, 30)))
                Campo(endereco, "Cidade", nota.IbgeNotaFiscal)
                Campo(endereco, "UF", nota.Estado)
                Campo(endereco, "CEP", nota.Cep)
                ' Only the first address of a semicolon-separated list is sent, cut to 75
                ' characters.
                If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then Campo(rps, "EmailTomador", Left(nota.ClienteEmailNotaDigital.Split(";"c).First, 75))
                Campo(rps, "Discriminacao", Left(Funcoes.RetornaTextoNota(nota, True, False, True), 2000))
            Next
            Return doc
        End Function

        Private Shared Function Salvar(doc As XmlDocument, path As String) As String
            doc.Save(path)
            Return path
        End Function

        ''' <summary>
        ''' Any exception, such as an empty list, an unparsable date or a signing failure, is shown
        ''' in a message box, and an empty string is returned instead of a path.
        ''' </summary>
        Public Shared Function GerarXml(notas As List(Of NotaDados), certificado As X509Certificate2) As String
            Try
                Return Salvar(PedidoEnvio(notas, certificado), Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False))
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "SaoPauloWs.GerarXml"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' The lot is asked for by number only, in the header, without a signature.
        ''' </summary>
        Public Shared Function PedidoConsultaLote(codEmpresa As Integer, numeroLote As String) As String
            Dim cabecalho As XmlElement = Nothing
            Dim doc = NovoPedido("PedidoConsultaLote", cabecalho)
            Campo(cabecalho, "NumeroLote", numeroLote)
            Return Salvar(doc, Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, "", "", Funcoes.vSERIE, codEmpresa, "", False))
        End Function

        ''' <summary>
        ''' With a verification code, asks for NFS-e numero; without one, for the NFS-e of RPS
        ''' numero of that series.
        ''' </summary>
        Public Shared Function PedidoConsultaNfSe(numero As String, codigoVerificacao As String, numeroLote As String, serie As String) As String
            Dim cabecalho As XmlElement = Nothing
            Dim doc = NovoPedido("PedidoConsultaNFe", cabecalho)
            Dim detalhe = Campo(doc.DocumentElement, "Detalhe")
            If String.IsNullOrWhiteSpace(codigoVerificacao) Then
                ChaveRps(detalhe, serie, numero)
            Else
                Dim chave = Campo(detalhe, "ChaveNFe")
                Campo(chave, "InscricaoPrestador", InscricaoPrestador())
                Campo(chave, "NumeroNFe", numero)
                Campo(chave, "CodigoVerificacao", codigoVerificacao)
            End If
            ' The query is saved under the ConsultarNfse path whichever key is used.
            Return Salvar(doc, Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, numeroLote, numero, "", serie, Funcoes.vCODEMPRESA, "", False))
        End Function

        Public Shared Function PedidoCancelamentoNfse(numeroNfse As String, certificado As X509Certificate2) As String
            Dim cabecalho As XmlElement = Nothing
            Dim doc = NovoPedido("PedidoCancelamentoNFe", cabecalho)
            Campo(cabecalho, "transacao", "true")
            Dim detalhe = Campo(doc.DocumentElement, "Detalhe")
            Dim chave = Campo(detalhe, "ChaveNFe")
            Campo(chave, "InscricaoPrestador", InscricaoPrestador())
            Campo(chave, "NumeroNFe", numeroNfse)
            ' Signs IM(8) plus the NFS-e number zero-padded to 12; number 123 gives
            ' "01234567000000000123". The file path is keyed by the NFS-e number.
            Campo(detalhe, "AssinaturaCancelamento", Assinar(InscricaoPrestador() & numeroNfse.PadLeft(12, "0"c), certificado))
            Return Salvar(doc, Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, "", "", "", "", Funcoes.vCODEMPRESA, numeroNfse, False))
        End Function

#End Region

#Region " Transmissão e retorno "

        ''' <summary>
        ''' Sends the request as MensagemXML (schema version 1) to the operation of the service; the
        ''' reply (RetornoXML) is saved under PATH_Respostas, where PATHTEMP_Resposta points.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, path As String, certificado As X509Certificate2, Optional vMensagem As Boolean = True) As Boolean
            ' The shared PATHTEMP_Resposta is set before sending, to the request's file name under
            ' PATH_Respostas. RetornaNumeroRpsExistePrefeitura reads the reply from there
            ' afterwards.
            PATHTEMP_Resposta = PATH_Respostas & IO.Path.GetFileName(path)
            ' The body builder removes the leading XML declaration and surrounding whitespace from
            ' the saved request, so the CDATA message starts at its root element. The action
            ' builder gives NamespaceNfe/ws/operation.
            Return RespostaNfse.EnviarSoap(servico, path, certificado, vMensagem,
                                           Function(xml) $"<{Metodo(servico)}Request xmlns=""{NamespaceNfe}""><VersaoSchema>1</VersaoSchema><MensagemXML><![CDATA[{Text.RegularExpressions.Regex.Replace(xml, "^\s*<\?xml[^>]*\?>\s*", "")}]]></MensagemXML></{Metodo(servico)}Request>",
                                           Function() $"{NamespaceNfe}/ws/{Metodo(servico)}")
        End Function

        ''' <summary>
        ''' Before a batch is built: asks the city for the NFS-e of these RPSs and returns those
        ''' it already has, ready to be linked.
        ''' </summary>
        Public Shared Function RetornaNumeroRpsExistePrefeitura(notas As List(Of NotaDados), certificado As X509Certificate2) As List(Of DadosNFSe)
            Dim existentes As New List(Of DadosNFSe)
            Dim cabecalho As XmlElement = Nothing
            Dim doc = NovoPedido("PedidoConsultaNFe", cabecalho)
            For Each nota In notas
                ' A Detalhe with a ChaveRPS is added for each RPS, so one query covers the whole
                ' list.
                ChaveRps(Campo(doc.DocumentElement, "Detalhe"), nota.SerieRps, nota.NumeroRps)
            Next
            Dim path = Salvar(doc, Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False))
            ' Sends without messages (False). On failure, an empty list means no RPS is treated as
            ' already issued.
            If Not TransmitirServicos(Enumeradores.Servicos.ConsultarNfsePorRps, path, certificado, False) Then Return existentes
            Dim retorno As New XmlDocument
            retorno.Load(Funcoes.PATHTEMP_Resposta)
            For Each nfe As XmlNode In RespostaNfse.Elementos(retorno, "NFe")
                Dim emissao As Date = Date.Now
                ' A missing or unparsable DataEmissaoNFe falls back to now, and Competencia is its
                ' MM-yyyy.
                If Not Date.TryParse(RespostaNfse.Campo(nfe, "DataEmissaoNFe"), emissao) Then emissao = Date.Now
                ' Val gives 0 for a non-numeric RPS number. The lot comes from the current global
                ' vNUMEROLOTE, and every entry points at the same reply file.
                existentes.Add(New DadosNFSe With {
                    .NumeroRps = Val(RespostaNfse.Campo(nfe, "NumeroRPS")), .SerieRps = RespostaNfse.Campo(nfe, "SerieRPS"), .NumeroLote = Val(Funcoes.vNUMEROLOTE),
                    .NumeroNFSe = RespostaNfse.Campo(nfe, "NumeroNFe"), .CodigoVerificacao = RespostaNfse.Campo(nfe, "CodigoVerificacao"),
                    .DataEmissaoNFSe = emissao, .Competencia = emissao.ToString("MM-yyyy"), .IssRetido = RespostaNfse.Campo(nfe, "ISSRetido") = "true",
                    .ValorIss = Val(RespostaNfse.Campo(nfe, "ValorISS")), .UrlNFSe = Url(RespostaNfse.Campo(nfe, "NumeroNFe"), RespostaNfse.Campo(nfe, "CodigoVerificacao")), .PathXmlNfse = Funcoes.PATHTEMP_Resposta})
            Next
            Return existentes
        End Function

        ''' <summary>
        ''' Fills {CNPJ}, {IM} (raw, not digits-only), {NFSE} and {CV} in the configured template.
        ''' Placeholders that are absent are simply left alone.
        ''' </summary>
        Private Shared Function Url(numeroNfse As String, codigoVerificacao As String) As String
            Return Funcoes.dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", Funcoes.dadosEmpresa.CNPJ).Replace("{IM}", Funcoes.dadosEmpresa.IM).Replace("{NFSE}", numeroNfse).Replace("{CV}", codigoVerificacao)
        End Function

        ''' <summary>
        ''' Erro elements mark the lot "Processado com Erro"; a cancellation without them marks the
        ''' NFS-e cancelled; otherwise every ChaveNFeRPS (send) or NFe (queries) is an NFS-e issued
        ''' for its RPS.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            Dim tabela As New DataTable
            Try
                Dim retorno As New XmlDocument
                retorno.Load(arquivoResposta)
                ' Errors are checked first, so a reply with any Erro is handled as an error even
                ' if it also lists NFS-e.
                Dim erros = RespostaNfse.Elementos(retorno, "Erro")
                If erros.Count > 0 Then
                    For Each coluna In {"NumeroLote", "Situacao", "Codigo", "Mensagem"}
                        tabela.Columns.Add(coluna)
                    Next
                    For Each erro As XmlNode In erros
                        tabela.Rows.Add(Funcoes.vNUMEROLOTE, "Processado com Erro", RespostaNfse.Campo(erro, "Codigo"), RespostaNfse.Campo(erro, "Descricao"))
                    Next
                    ' The lot's status is updated only for services other than cancellation; the
                    ' messages are joined with "; ".
                    If servico <> Enumeradores.Servicos.CancelarNfse Then Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "Processado com Erro", String.Join("; ", tabela.Rows.Cast(Of DataRow).Select(Function(r) r("Mensagem"))), False)
                    Return tabela
                End If

                ' A cancellation without errors takes its row from the caller's RPS and NFS-e
                ' numbers, with the current time.
                If servico = Enumeradores.Servicos.CancelarNfse Then
                    tabela.Columns.Add("NumeroRPS")
                    tabela.Columns.Add("NumeroNFSe")
                    tabela.Columns.Add("DataHoraCancelamento")
                    tabela.Rows.Add(numeroRps, numeroNfse, Date.Now)
                    Funcoes.AtualizarRpsCancelado(Date.Now, numeroRps, numeroNfse, "", "")
                    Return tabela
                End If

                ' local-name() matches whatever prefix the reply uses. When neither element is
                ' found, the throw leads to the catch, which shows a message and returns the
                ' table.
                Dim notas = retorno.SelectNodes("//*[local-name()='ChaveNFeRPS' or local-name()='NFe']")
                If notas.Count = 0 Then Throw New Exception("Retorno inesperado!")
                For Each coluna In {"Lote", "Situacao", "NFS-e", "Autenticidade", "Série", "RPS", "Emissão", "ValorISS", "URL NFS-e"}
                    tabela.Columns.Add(coluna)
                Next
                For Each nota As XmlNode In notas
                    Dim emissao As Date = Date.Now
                    If Not Date.TryParse(RespostaNfse.Campo(nota, "DataEmissaoNFe"), emissao) Then emissao = Date.Now
                    Dim numero = RespostaNfse.Campo(nota, "NumeroNFe")
                    Dim codigo = RespostaNfse.Campo(nota, "CodigoVerificacao")
                    ' The series falls back to the global vSERIE when the reply has no SerieRPS.
                    Dim serie = If(String.IsNullOrWhiteSpace(RespostaNfse.Campo(nota, "SerieRPS")), Funcoes.vSERIE, RespostaNfse.Campo(nota, "SerieRPS"))
                    tabela.Rows.Add(Funcoes.vNUMEROLOTE, "NFS-e Gerada", numero, codigo, serie, RespostaNfse.Campo(nota, "NumeroRPS"), emissao, RespostaNfse.Campo(nota, "ValorISS"), Url(numero, codigo))
                    Funcoes.UPDATE_RPS(numero, codigo, Url(numero, codigo), emissao, emissao.ToString("MM-yyyy"), RespostaNfse.Campo(nota, "NumeroRPS"), serie)
                Next
                ' The last argument is True for every service except EnviarLoteRps.
                Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "NFS-e Gerada", String.Empty, servico <> Enumeradores.Servicos.EnviarLoteRps)
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "SaoPauloWs.ProcessarRespostas"), MsgBoxStyle.Information, "Atenção")
            End Try
            ' After an exception the table may be partly filled or have no columns.
            Return tabela
        End Function

#End Region

    End Class
End Namespace
