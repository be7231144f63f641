Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes
Imports ServiceNFSe.Util.ZipUtil

Namespace Integracoes
    ''' <summary>
    ''' What a reply of a provider outside ABRASF (DSF, Equiplano, Infisc, Governa, IssOnline,
    ''' Bauhaus, Belsavik) said, once its family's reader has found it; Tabela turns it into the
    ''' grid's table and updates the lot and RPS rows as PadraoAbrasf does for ABRASF replies.
    ''' </summary>
    Public Class RespostaNfse
        ''' <summary>Code and text of each error or warning of the reply.</summary>
        Public Erros As New List(Of String())
        ''' <summary>The NFS-e the reply names: number, verification code, RPS, RPS series, issue date, URL.</summary>
        Public Notas As New List(Of String())
        ''' <summary>The protocol of a lot the city received and will process later.</summary>
        Public Protocolo As String = String.Empty
        Public Cancelada As Boolean
        ''' <summary>A lot's situation, when that is all the reply says.</summary>
        Public Situacao As String = String.Empty

        ''' <summary>The reply's text, for a family whose reply is not XML.</summary>
        Public Texto As String = String.Empty

        ''' <summary>
        ''' Reads a saved reply with leitor (the document, Nothing when the reply is not XML, and what
        ''' it found) and returns its table; a failure is shown and what was found stays.
        ''' </summary>
        Public Shared Function Ler(servico As Enumeradores.Servicos, arquivoResposta As String, numeroRps As String, numeroNfse As String, leitor As Action(Of XmlDocument, RespostaNfse)) As DataTable
            Dim resposta As New RespostaNfse
            Try
                resposta.Texto = File.ReadAllText(arquivoResposta).Trim()
                Dim xml As XmlDocument = Nothing
                If resposta.Texto.StartsWith("<") Then
                    xml = New XmlDocument
                    xml.LoadXml(resposta.Texto)
                End If
                leitor(xml, resposta)
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ProcessarRespostas. Serviço: " & CInt(servico)), MsgBoxStyle.Information, "Atenção")
            End Try
            Return resposta.Tabela(servico, arquivoResposta, numeroRps, numeroNfse)
        End Function

        ''' <summary>The text of the first element (by local name) of any of the names below no.</summary>
        Public Shared Function Campo(no As XmlNode, ParamArray nomes() As String) As String
            If no Is Nothing Then Return String.Empty
            For Each nome In nomes
                Dim achado As XmlNode = If(no.LocalName = nome, no, no.SelectSingleNode($".//*[local-name()='{nome}']"))
                If achado IsNot Nothing Then Return achado.InnerText.Trim()
            Next
            Return String.Empty
        End Function

        ''' <summary>Every element (by local name) of the given name in the document.</summary>
        Public Shared Function Elementos(xml As XmlDocument, nome As String) As XmlNodeList
            Return xml.SelectNodes($"//*[local-name()='{nome}']")
        End Function

        Public Function Tabela(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            Dim dt As New DataTable
            Notas.RemoveAll(Function(n) String.IsNullOrWhiteSpace(n(0)))
            If Erros.Count > 0 Then
                For Each coluna In {"NumeroLote", "Situacao", "Codigo", "Mensagem"}
                    dt.Columns.Add(coluna, GetType(String))
                Next
                For Each e In Erros
                    dt.Rows.Add(vNUMEROLOTE, "Processado com Erro", e(0), e(1))
                Next
                If servico <> Enumeradores.Servicos.CancelarNfse Then
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "Processado com Erro", String.Join(" ", Erros.Select(Function(e) e(1))), servico <> Enumeradores.Servicos.ConsultarSituacao)
                End If
            ElseIf Notas.Count > 0 AndAlso servico <> Enumeradores.Servicos.CancelarNfse Then
                For Each coluna In {"Lote", "Situacao", "NFS-e", "Autenticidade", "Série", "RPS", "Emissão", "URL NFS-e"}
                    dt.Columns.Add(coluna, GetType(String))
                Next
                Dim xmlOriginal As Byte() = CompactarArquivoXML(arquivoResposta)
                Dim xmlTexto As String = DescompactarString(xmlOriginal)
                For Each n In Notas
                    Dim serie As String = If(String.IsNullOrWhiteSpace(n(3)), vSERIE, n(3))
                    Dim emissao As Date = Date.Now
                    If Not Date.TryParse(n(4), emissao) Then emissao = Date.Now
                    dt.Rows.Add(vNUMEROLOTE, "NFS-e Gerada", n(0), n(1), serie, n(2), emissao.ToString("dd/MM/yyyy"), n(5))
                    UPDATE_RPS(n(0), n(1), n(5), emissao, emissao.ToString("MM-yyyy"), n(2), serie, vNUMEROLOTE, "", xmlTexto, xmlOriginal)
                Next
                UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, If(Protocolo = String.Empty, vPROTOCOLO, Protocolo), "NFS-e Gerada", String.Empty, servico <> Enumeradores.Servicos.EnviarLoteRpsSincrono AndAlso servico <> Enumeradores.Servicos.EnviarLoteRps)
            ElseIf Cancelada Then
                For Each coluna In {"NumeroLote", "NumeroRPS", "NumeroNFSe", "DataHoraCancelamento"}
                    dt.Columns.Add(coluna, GetType(String))
                Next
                dt.Rows.Add(vNUMEROLOTE, numeroRps, numeroNfse, Date.Now)
                AtualizarRpsCancelado(Date.Now, numeroRps, numeroNfse, "", "")
            ElseIf Not String.IsNullOrWhiteSpace(Protocolo) Then
                For Each coluna In {"NumeroLote", "Situacao", "Protocolo"}
                    dt.Columns.Add(coluna, GetType(String))
                Next
                vPROTOCOLO = Protocolo
                dt.Rows.Add(vNUMEROLOTE, If(String.IsNullOrWhiteSpace(Situacao), "Enviado", Situacao), Protocolo)
                UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "Enviado", Situacao, False)
            Else
                dt.Columns.Add("Retorno", GetType(String))
                dt.Rows.Add(If(String.IsNullOrWhiteSpace(Situacao), "Retorno inesperado!", Situacao))
            End If
            Return dt
        End Function

        ''' <summary>
        ''' The reply of a provider's own query (saved under PATH_Respostas with the name of the request
        ''' sent), as the grid shows it: one row per record of the reply (an element whose children are
        ''' all plain values), their names as the columns; an empty table when nothing was received.
        ''' </summary>
        Public Shared Function Registros(arquivoEnviado As String, recebido As Boolean) As DataTable
            Dim dt As New DataTable
            If Not recebido Then Return dt
            Dim xml As New XmlDocument
            xml.Load(PATH_Respostas & Path.GetFileName(arquivoEnviado))
            For Each registro As XmlNode In xml.SelectNodes("//*[*][not(*/*)]")
                Dim filhos = registro.SelectNodes("*").Cast(Of XmlNode)().ToList()
                For Each filho In filhos.Where(Function(f) Not dt.Columns.Contains(f.LocalName))
                    dt.Columns.Add(filho.LocalName, GetType(String))
                Next
                Dim linha As DataRow = dt.NewRow()
                filhos.ForEach(Sub(f) linha(f.LocalName) = f.InnerText.Trim())
                dt.Rows.Add(linha)
            Next
            Return dt
        End Function

        ''' <summary>The usual body: the operation's element (namespace ns) with the request as its one text parameter.</summary>
        Public Shared Function EnviarSoap(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2,
                                          operacao As String, ns As String, parametro As String, Optional acao As String = "") As Boolean
            Return EnviarSoap(servico, pathArquivoAssinado, certificado, True,
                              Function(x) $"<ws:{operacao} xmlns:ws=""{ns}""><{parametro}><![CDATA[{x}]]></{parametro}></ws:{operacao}>", Function() acao)
        End Function

        ''' <summary>
        ''' Sends the signed request (its text), wrapped by corpo in a SOAP 1.1 envelope, to the configured URL
        ''' (SOAPAction from acao, read after corpo) and saves the reply under PATH_Respostas with
        ''' the request's name. A reply whose document comes back escaped in a string element is
        ''' saved unescaped, so the readers find its elements.
        ''' </summary>
        Public Shared Function EnviarSoap(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2, vMensagem As Boolean,
                                          corpo As Func(Of String, String), acao As Func(Of String)) As Boolean
            Dim resposta As String = String.Empty
            Dim pathRetorno As String = PATH_Respostas & Path.GetFileName(pathArquivoAssinado)
            Try
                Dim envelope As String = $"<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/""><soapenv:Body>{corpo(File.ReadAllText(pathArquivoAssinado).Trim())}</soapenv:Body></soapenv:Envelope>"

                If Not RequisicaoWebServiceRestSharp(servico, acao(), dadosConfigurador.UrlWebService.Replace("?wsdl", String.Empty), envelope, resposta, certificado, True, Nothing, True, False, False, False, Nothing, "") Then
                    Throw New Exception("Falha ao realizar requisição.")
                End If
                If String.IsNullOrWhiteSpace(resposta) Then
                    If vMensagem Then MsgBox($"Não houve resposta do Web Service, possíveis problemas:{vbCrLf}- Bloqueio por Proxy ou Firewall;{vbCrLf}- Problemas com a conexão;{vbCrLf}- Problemas com o Web Service;", vbCritical + vbOKOnly, "Informação")
                    Return False
                End If
                Dim xmlRetorno As New XmlDocument
                xmlRetorno.LoadXml(resposta)
                Dim texto As String = xmlRetorno.DocumentElement.InnerText.Trim()
                If texto.StartsWith("<") Then xmlRetorno.LoadXml(texto)
                xmlRetorno.Save(pathRetorno)
            Catch ex As Exception
                If Not String.IsNullOrWhiteSpace(resposta) Then
                    GravarRetornoWsXmlPadrao(servico, resposta, pathRetorno, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                    Return True
                End If
                finalizarSqlTransaction()
                If vMensagem Then MsgBox(GetExceptionInfo(ex, $"TransmitirServicos. Serviço: {CInt(servico)}"), vbCritical + vbOKOnly, "Erro")
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Writes a request of a family outside ABRASF with escrever (the document's content, UTF-8
        ''' without BOM) at the path RetornaPathPorServico names; "" after showing the error.
        ''' </summary>
        Public Shared Function GerarRequisicao(servico As Enumeradores.Servicos, numeroLote As String, notaI As String, serie As String, extra As String, escrever As Action(Of XmlWriter)) As String
            Dim path As String = RetornaPathPorServico(servico, False, numeroLote, notaI, 0, serie, vCODEMPRESA, extra, False)
            Try
                Using writer As New XmlTextWriter(path, New Text.UTF8Encoding(False))
                    writer.Formatting = Formatting.Indented
                    writer.WriteStartDocument()
                    escrever(writer)
                    writer.WriteEndDocument()
                End Using
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, servico.ToString()), vbCritical + vbOKOnly, "Erro")
                Return String.Empty
            End Try
            Return path
        End Function

        ''' <summary>Writes each pair of campos (name, value) as an element.</summary>
        Public Shared Sub EscreverCampos(writer As XmlWriter, campos As String(,))
            For i = 0 To campos.GetUpperBound(0)
                writer.WriteElementString(campos(i, 0), campos(i, 1))
            Next
        End Sub
    End Class
End Namespace
