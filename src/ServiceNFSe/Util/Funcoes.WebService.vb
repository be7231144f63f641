Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports RestSharp

Namespace Util
Partial Module Funcoes

    ''' <summary>
    ''' Lê o texto de uma coluna (elemento) de uma tabela do DataSet carregado com ReadXml. Uma
    ''' tabela, linha ou coluna que não existe, ou um valor nulo, devolve String.Empty.
    ''' </summary>
    Public Function retornarCampoXml(ByVal ds As DataSet, ByVal tabela As String, ByVal linha As Integer, ByVal campo As String, Optional ByVal exibirMensagem As Boolean = True) As String
        Try
            If ds Is Nothing OrElse Not ds.Tables.Contains(tabela) Then Return String.Empty
            Dim dt As DataTable = ds.Tables(tabela)
            If Not dt.Columns.Contains(campo) OrElse linha < 0 OrElse linha >= dt.Rows.Count Then Return String.Empty
            Dim valor As Object = dt.Rows(linha)(campo)
            If valor Is Nothing OrElse IsDBNull(valor) Then Return String.Empty
            Return valor.ToString
        Catch ex As Exception
            If exibirMensagem Then MsgBox(GetExceptionInfo(ex, "retornarCampoXml"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Serializa o objeto com XmlSerializer (com os prefixos de namespaces, quando dados) e
    ''' devolve o texto XML (UTF-8, com declaração).
    ''' </summary>
    Public Function transformarObject_em_stringXML(ByVal objeto As Object, Optional ByVal namespaces As XmlSerializerNamespaces = Nothing) As String
        If objeto Is Nothing Then Return String.Empty
        Dim serializador As New XmlSerializer(objeto.GetType)
        Using ms As New MemoryStream
            Using escritor As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
                If namespaces Is Nothing Then
                    serializador.Serialize(escritor, objeto)
                Else
                    serializador.Serialize(escritor, objeto, namespaces)
                End If
            End Using
            Return Encoding.UTF8.GetString(ms.ToArray)
        End Using
    End Function

    ''' <summary>
    ''' Desserializa o texto XML no tipo informado com XmlSerializer.
    ''' </summary>
    Public Function TransformarStringXML_Em_OBJ(ByVal xml As String, ByVal tipo As Type) As Object
        Dim serializador As New XmlSerializer(tipo)
        Using leitor As New StringReader(xml)
            Return serializador.Deserialize(leitor)
        End Using
    End Function

    ''' <summary>
    ''' Aplica ao cliente (RestClient, proxy asmx, WebRequest ou WebClient) o proxy configurado em
    ''' ParametrosNFSe (Proxy, Porta, Dominio, UsuarioProxy, SenhaProxy). Sem proxy configurado,
    ''' nada muda.
    ''' </summary>
    Public Sub ConfigurarPROXY(ByVal cliente As Object)
        If cliente Is Nothing OrElse dadosConfigurador Is Nothing OrElse String.IsNullOrWhiteSpace(dadosConfigurador.Proxy) Then Exit Sub

        Dim enderecoProxy As String = dadosConfigurador.Proxy.Trim
        If Not String.IsNullOrWhiteSpace(dadosConfigurador.Porta) Then enderecoProxy &= ":" & dadosConfigurador.Porta.Trim
        If Not enderecoProxy.Contains("://") Then enderecoProxy = "http://" & enderecoProxy

        Dim proxy As New WebProxy(enderecoProxy, True)
        If Not String.IsNullOrWhiteSpace(dadosConfigurador.UsuarioProxy) Then
            proxy.Credentials = New NetworkCredential(dadosConfigurador.UsuarioProxy, DescriptografaSenha(NZ(dadosConfigurador.SenhaProxy, "")), NZ(dadosConfigurador.Dominio, ""))
        Else
            proxy.UseDefaultCredentials = True
        End If

        If TypeOf cliente Is IRestClient Then
            DirectCast(cliente, IRestClient).Proxy = proxy
        ElseIf TypeOf cliente Is Web.Services.Protocols.HttpWebClientProtocol Then
            DirectCast(cliente, Web.Services.Protocols.HttpWebClientProtocol).Proxy = proxy
        ElseIf TypeOf cliente Is WebRequest Then
            DirectCast(cliente, WebRequest).Proxy = proxy
        ElseIf TypeOf cliente Is WebClient Then
            DirectCast(cliente, WebClient).Proxy = proxy
        Else
            ' Outros clientes gerados expõem a propriedade Proxy por convenção.
            Try
                cliente.Proxy = proxy
            Catch
            End Try
        End If
    End Sub

    Private Sub DefinirProtocolosSeguranca(ByVal tls12 As Boolean, ByVal tls11 As Boolean, ByVal tls10 As Boolean, ByVal ssl3 As Boolean)
        Dim protocolos As SecurityProtocolType = 0
        If tls12 Then protocolos = protocolos Or SecurityProtocolType.Tls12
        If tls11 Then protocolos = protocolos Or SecurityProtocolType.Tls11
        If tls10 Then protocolos = protocolos Or SecurityProtocolType.Tls
        If ssl3 Then protocolos = protocolos Or SecurityProtocolType.Ssl3
        If protocolos = 0 Then Exit Sub
        Try
            ServicePointManager.SecurityProtocol = protocolos
        Catch
            ' Ambientes sem SSL 3 recusam a combinação; fica somente o TLS pedido.
            ServicePointManager.SecurityProtocol = protocolos And Not SecurityProtocolType.Ssl3
        End Try
    End Sub

    ''' <summary>
    ''' True quando o envelope é SOAP 1.2 (a ação vai no próprio Content-Type); SOAP 1.1 usa text/xml e
    ''' o cabeçalho SOAPAction.
    ''' </summary>
    Private Function EhSoap12(ByVal envelope As String) As Boolean
        Return envelope IsNot Nothing AndAlso envelope.Contains("http://www.w3.org/2003/05/soap-envelope")
    End Function

    ''' <summary>
    ''' Troca o texto XML escapado (ou em CDATA) que o web service devolve dentro de um elemento
    ''' pelos próprios elementos, e remove os namespaces, para que o retorno possa ser lido por
    ''' nome com XmlDocument/DataSet. Um retorno que não é XML volta como veio.
    ''' </summary>
    Public Function TratarRetornoWebService(ByVal retorno As String) As String
        If String.IsNullOrWhiteSpace(retorno) Then Return retorno
        Try
            Dim doc As New XmlDocument
            doc.LoadXml(retorno.Trim)

            Dim pendentes As New Queue(Of XmlElement)
            pendentes.Enqueue(doc.DocumentElement)
            While pendentes.Count > 0
                Dim elemento As XmlElement = pendentes.Dequeue()
                If elemento.ChildNodes.Count = 1 AndAlso (elemento.FirstChild.NodeType = XmlNodeType.Text OrElse elemento.FirstChild.NodeType = XmlNodeType.CDATA) Then
                    Dim texto As String = elemento.FirstChild.Value.Trim
                    If texto.StartsWith("<") AndAlso texto.EndsWith(">") Then
                        If texto.StartsWith("<?xml") Then texto = texto.Substring(texto.IndexOf("?>") + 2)
                        Try
                            Dim fragmento As XmlDocumentFragment = doc.CreateDocumentFragment()
                            fragmento.InnerXml = texto
                            elemento.RemoveAll()
                            elemento.AppendChild(fragmento)
                        Catch
                            ' Texto que só parece XML fica como texto.
                        End Try
                    End If
                End If
                For Each filho As XmlNode In elemento.ChildNodes
                    If filho.NodeType = XmlNodeType.Element Then pendentes.Enqueue(DirectCast(filho, XmlElement))
                Next
            End While

            Return NormalizaXml(doc.DocumentElement.OuterXml)
        Catch
            Return retorno
        End Try
    End Function

    ''' <summary>
    ''' Envia o corpo (envelope SOAP ou XML) por POST ao endereço, com a SOAPAction, o certificado
    ''' do cliente (TLS) e o proxy configurados. Devolve True quando o servidor respondeu (qualquer
    ''' status HTTP; uma falha SOAP também é resposta) e o corpo da resposta em retorno, tratado por
    ''' TratarRetornoWebService quando tratarRetorno é True. Sem resposta, devolve False e retorno
    ''' vazio.
    ''' </summary>
    Public Function RequisicaoWebServiceRestSharp(ByVal servico As Enumeradores.Servicos,
                                                  ByVal soapAction As String,
                                                  ByVal url As String,
                                                  ByVal corpo As String,
                                                  ByRef retorno As String,
                                                  Optional ByVal certificado As X509Certificate2 = Nothing,
                                                  Optional ByVal tratarRetorno As Boolean = True,
                                                  Optional ByVal codificacao As Encoding = Nothing,
                                                  Optional ByVal usarTls12 As Boolean = True,
                                                  Optional ByVal usarTls11 As Boolean = False,
                                                  Optional ByVal usarTls10 As Boolean = False,
                                                  Optional ByVal usarSsl3 As Boolean = False,
                                                  Optional ByVal cabecalhos As Dictionary(Of String, String) = Nothing,
                                                  Optional ByVal contentType As String = "") As Boolean
        retorno = String.Empty
        If codificacao Is Nothing Then codificacao = Encoding.UTF8

        DefinirProtocolosSeguranca(usarTls12, usarTls11, usarTls10, usarSsl3)

        Dim cliente As New RestClient(url)
        cliente.Timeout = If(dadosConfigurador IsNot Nothing, dadosConfigurador.Timeout, 100000)
        If certificado IsNot Nothing Then
            cliente.ClientCertificates = New X509CertificateCollection From {certificado}
        End If
        ConfigurarPROXY(cliente)

        Dim requisicao As New RestRequest(Method.POST)
        Dim soap12 As Boolean = EhSoap12(corpo)
        If String.IsNullOrWhiteSpace(contentType) Then
            contentType = If(soap12, "application/soap+xml", "text/xml")
            contentType &= "; charset=" & codificacao.WebName
            If soap12 AndAlso Not String.IsNullOrWhiteSpace(soapAction) Then contentType &= $"; action=""{soapAction}"""
        End If
        If Not soap12 AndAlso soapAction IsNot Nothing Then requisicao.AddHeader("SOAPAction", $"""{soapAction}""")
        If cabecalhos IsNot Nothing Then
            For Each cabecalho In cabecalhos
                requisicao.AddHeader(cabecalho.Key, cabecalho.Value)
            Next
        End If
        requisicao.AddParameter(contentType, codificacao.GetBytes(If(corpo, String.Empty)), ParameterType.RequestBody)

        Dim resposta As IRestResponse = cliente.Execute(requisicao)

        If resposta.ResponseStatus <> ResponseStatus.Completed OrElse resposta.StatusCode = 0 Then
            GravarLogRequisicao(servico, url, If(resposta.ErrorMessage, resposta.ResponseStatus.ToString))
            Return False
        End If

        retorno = If(resposta.RawBytes IsNot Nothing, codificacao.GetString(resposta.RawBytes), resposta.Content)
        ' A marca de ordem de bytes, se vier, impede o LoadXml dos chamadores.
        retorno = retorno.TrimStart(ChrW(&HFEFF))
        If tratarRetorno Then retorno = TratarRetornoWebService(retorno)
        Return True
    End Function

    ''' <summary>
    ''' Mesmo envio por HttpWebRequest (sem RestSharp): POST do envelope com SOAPAction e
    ''' certificado. Devolve True com o corpo da resposta (também nas respostas de erro HTTP).
    ''' </summary>
    Public Function RequisicaoWebServiceSOAP(ByVal servico As Enumeradores.Servicos,
                                             ByVal soapAction As String,
                                             ByVal url As String,
                                             ByVal corpo As String,
                                             ByRef retorno As String,
                                             Optional ByVal certificado As X509Certificate2 = Nothing,
                                             Optional ByVal tratarRetorno As Boolean = True,
                                             Optional ByVal codificacao As Encoding = Nothing) As Boolean
        retorno = String.Empty
        If codificacao Is Nothing Then codificacao = Encoding.UTF8
        Try
            Dim requisicao As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
            requisicao.Method = "POST"
            requisicao.Timeout = If(dadosConfigurador IsNot Nothing, dadosConfigurador.Timeout, 100000)
            If EhSoap12(corpo) Then
                requisicao.ContentType = $"application/soap+xml; charset={codificacao.WebName}; action=""{soapAction}"""
            Else
                requisicao.ContentType = $"text/xml; charset={codificacao.WebName}"
                requisicao.Headers.Add("SOAPAction", $"""{soapAction}""")
            End If
            If certificado IsNot Nothing Then requisicao.ClientCertificates.Add(certificado)
            ConfigurarPROXY(requisicao)

            Dim bytes As Byte() = codificacao.GetBytes(If(corpo, String.Empty))
            requisicao.ContentLength = bytes.Length
            Using fluxo As Stream = requisicao.GetRequestStream()
                fluxo.Write(bytes, 0, bytes.Length)
            End Using

            Dim resposta As WebResponse
            Try
                resposta = requisicao.GetResponse()
            Catch exWeb As WebException When exWeb.Response IsNot Nothing
                resposta = exWeb.Response
            End Try

            Using resposta
                Using leitor As New StreamReader(resposta.GetResponseStream(), codificacao)
                    retorno = leitor.ReadToEnd().TrimStart(ChrW(&HFEFF))
                End Using
            End Using

            If tratarRetorno Then retorno = TratarRetornoWebService(retorno)
            Return True
        Catch ex As Exception
            GravarLogRequisicao(servico, url, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Chama, por nome, o método do proxy de web service gerado (T) com os argumentos dados, com
    ''' o endereço de ParametrosNFSe.URLWebService (sem "?wsdl") quando informado, o certificado e
    ''' o proxy. O resultado (texto, nó XML ou objeto serializado) vem em retorno; a falha vem em
    ''' mensagemErro, sem exceção.
    ''' </summary>
    Public Sub RequisicaoWebService(Of T As New)(ByVal metodo As String, ByVal argumentos As Object(), ByVal certificado As X509Certificate2, ByRef retorno As String, ByRef mensagemErro As String)
        retorno = String.Empty
        mensagemErro = String.Empty
        Try
            Dim servicoWeb As New T()
            Dim cliente As Object = servicoWeb

            If TypeOf cliente Is Web.Services.Protocols.WebClientProtocol Then
                Dim protocolo = DirectCast(cliente, Web.Services.Protocols.WebClientProtocol)
                If dadosConfigurador IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(dadosConfigurador.UrlWebService) Then
                    protocolo.Url = dadosConfigurador.UrlWebService.Replace("?wsdl", String.Empty)
                End If
                If dadosConfigurador IsNot Nothing Then protocolo.Timeout = dadosConfigurador.Timeout
            End If
            If certificado IsNot Nothing AndAlso TypeOf cliente Is Web.Services.Protocols.HttpWebClientProtocol Then
                DirectCast(cliente, Web.Services.Protocols.HttpWebClientProtocol).ClientCertificates.Add(certificado)
            End If
            ConfigurarPROXY(cliente)

            Dim metodoInfo As MethodInfo = GetType(T).GetMethod(metodo, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If metodoInfo Is Nothing Then Throw New MissingMethodException(GetType(T).FullName, metodo)

            Dim resultado As Object = metodoInfo.Invoke(cliente, argumentos)

            If resultado Is Nothing Then
                retorno = String.Empty
            ElseIf TypeOf resultado Is String Then
                retorno = DirectCast(resultado, String)
            ElseIf TypeOf resultado Is XmlNode Then
                retorno = DirectCast(resultado, XmlNode).OuterXml
            Else
                retorno = transformarObject_em_stringXML(resultado)
            End If

            If TypeOf cliente Is IDisposable Then DirectCast(cliente, IDisposable).Dispose()
        Catch ex As TargetInvocationException
            mensagemErro = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
        Catch ex As Exception
            mensagemErro = ex.Message
        End Try
    End Sub

    Private Sub GravarLogRequisicao(ByVal servico As Enumeradores.Servicos, ByVal url As String, ByVal mensagem As String)
        gravarLogErrosProcessos($"{servico} {url} {mensagem}", "RequisicaoWebService")
    End Sub

    ''' <summary>
    ''' Grava um texto de retorno que não pôde ser lido como XML num arquivo XML padrão:
    ''' &lt;tagLista&gt;&lt;tagMensagem&gt;&lt;tagTexto&gt;texto&lt;/tagTexto&gt;&lt;/tagMensagem&gt;&lt;/tagLista&gt;,
    ''' que o leitor de respostas do provedor trata como mensagem de erro.
    ''' </summary>
    Public Sub GravarRetornoWsXmlPadrao(ByVal servico As Enumeradores.Servicos, ByVal textoRetorno As String, ByVal caminhoArquivo As String,
                                        ByVal tagMensagem As String, ByVal tagTexto As String, ByVal tagLista As String)
        Dim pasta As String = Path.GetDirectoryName(caminhoArquivo)
        If Not String.IsNullOrEmpty(pasta) AndAlso Not Directory.Exists(pasta) Then Directory.CreateDirectory(pasta)

        Using escritor As XmlWriter = XmlWriter.Create(caminhoArquivo, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False), .Indent = True})
            escritor.WriteStartDocument()
            escritor.WriteStartElement(tagLista)
            escritor.WriteStartElement(tagMensagem)
            escritor.WriteElementString(tagTexto, If(textoRetorno, String.Empty))
            escritor.WriteEndElement()
            escritor.WriteEndElement()
            escritor.WriteEndDocument()
        End Using
    End Sub

    ''' <summary>
    ''' Compacta o texto (UTF-8) com GZip e devolve o resultado em Base64.
    ''' </summary>
    Public Function CompactaGZip(ByVal texto As String) As String
        Using ms As New MemoryStream
            Using gzip As New GZipStream(ms, CompressionMode.Compress)
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(texto)
                gzip.Write(bytes, 0, bytes.Length)
            End Using
            Return Convert.ToBase64String(ms.ToArray)
        End Using
    End Function

    ''' <summary>
    ''' Inverso de CompactaGZip: Base64 de um GZip para o texto UTF-8.
    ''' </summary>
    Public Function DescompactaGZip(ByVal base64 As String) As String
        Using entrada As New MemoryStream(Convert.FromBase64String(base64))
            Using gzip As New GZipStream(entrada, CompressionMode.Decompress)
                Using leitor As New StreamReader(gzip, Encoding.UTF8)
                    Return leitor.ReadToEnd
                End Using
            End Using
        End Using
    End Function

    Public Function StringToBase64String(ByVal texto As String) As String
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(texto))
    End Function

    ''' <summary>
    ''' Devolve o texto limitado aos caracteres que existem em ISO-8859-1 (os demais viram "?"),
    ''' para ser enviado ou gravado nessa codificação.
    ''' </summary>
    Public Function CodificarText_Em_ISO88591(ByVal texto As String) As String
        Dim iso As Encoding = Encoding.GetEncoding("ISO-8859-1")
        Return iso.GetString(iso.GetBytes(If(texto, String.Empty)))
    End Function

    ''' <summary>
    ''' Remove do documento todos os elementos com o nome local informado.
    ''' </summary>
    Public Sub RemoveElementoXML(ByVal documento As XmlDocument, ByVal nomeElemento As String)
        Dim nos As New List(Of XmlNode)
        For Each no As XmlNode In documento.SelectNodes($"//*[local-name()='{nomeElemento}']")
            nos.Add(no)
        Next
        For Each no As XmlNode In nos
            no.ParentNode.RemoveChild(no)
        Next
    End Sub

    ''' <summary>
    ''' Hash SHA-1 do texto (ASCII), em hexadecimal minúsculo.
    ''' </summary>
    Public Function GerarHashSHA1(ByVal texto As String) As String
        Using sha As SHA1 = SHA1.Create()
            Dim hash As Byte() = sha.ComputeHash(Encoding.ASCII.GetBytes(If(texto, String.Empty)))
            Return BitConverter.ToString(hash).Replace("-", String.Empty).ToLower
        End Using
    End Function

    ''' <summary>
    ''' Valida o XML contra o schema do provedor (o arquivo .xsd e os que ele inclui/importa, na
    ''' mesma pasta). Sem schema configurado ou sem o arquivo, ou com a validação desligada em
    ''' ParametrosNFSe, o XML é aceito. Os erros são mostrados e o botão volta a ficar ativo.
    ''' </summary>
    Public Function VerificarSchemas(ByVal caminhoXml As String, ByVal caminhoSchema As String, Optional ByVal botao As Control = Nothing) As Boolean
        If dadosConfigurador IsNot Nothing AndAlso Not dadosConfigurador.ValidarArquivoXmlAntesTransmissao Then Return True
        If String.IsNullOrWhiteSpace(caminhoSchema) OrElse Not caminhoSchema.ToLower.EndsWith(".xsd") OrElse Not File.Exists(caminhoSchema) Then Return True

        Dim erros As New List(Of String)
        Try
            Dim configuracao As New XmlReaderSettings With {.ValidationType = ValidationType.Schema, .DtdProcessing = DtdProcessing.Ignore}
            configuracao.ValidationFlags = configuracao.ValidationFlags Or XmlSchemaValidationFlags.ReportValidationWarnings
            configuracao.Schemas.XmlResolver = New XmlUrlResolver()
            configuracao.Schemas.Add(Nothing, caminhoSchema)
            AddHandler configuracao.ValidationEventHandler, Sub(s, e)
                                                                If e.Severity = XmlSeverityType.Error Then erros.Add($"Linha {e.Exception.LineNumber}: {e.Message}")
                                                            End Sub
            Using leitor As XmlReader = XmlReader.Create(caminhoXml, configuracao)
                While leitor.Read()
                End While
            End Using
        Catch ex As Exception
            erros.Add(ex.Message)
        End Try

        If erros.Count = 0 Then Return True

        MsgBox("O arquivo XML não passou na validação do schema " & Path.GetFileName(caminhoSchema) & ":" & vbNewLine & vbNewLine &
               String.Join(vbNewLine, erros.Take(20)), MsgBoxStyle.Critical, "Validação do XML")
        finalizarSqlTransaction()
        If botao IsNot Nothing Then botao.Enabled = True
        Return False
    End Function

    ''' <summary>
    ''' Baixa o arquivo da NFS-e (PDF) pelo endereço para a pasta e nome dados. Devolve True
    ''' quando o arquivo foi gravado.
    ''' </summary>
    Public Function BaixarNfse(ByVal url As String, ByVal pasta As String, ByVal nomeArquivo As String, Optional ByVal certificado As X509Certificate2 = Nothing) As Boolean
        If String.IsNullOrWhiteSpace(url) Then Return False
        Try
            Dim requisicao As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
            requisicao.Timeout = If(dadosConfigurador IsNot Nothing, dadosConfigurador.Timeout, 100000)
            If certificado IsNot Nothing Then requisicao.ClientCertificates.Add(certificado)
            ConfigurarPROXY(requisicao)

            If Not Directory.Exists(pasta) Then Directory.CreateDirectory(pasta)
            Dim destino As String = pasta.TrimEnd("\"c, "/"c) & "\" & nomeArquivo

            Using resposta As WebResponse = requisicao.GetResponse()
                Using fluxo As Stream = resposta.GetResponseStream()
                    Using arquivo As New FileStream(destino, FileMode.Create)
                        fluxo.CopyTo(arquivo)
                    End Using
                End Using
            End Using

            Return File.Exists(destino) AndAlso New FileInfo(destino).Length > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
End Namespace
