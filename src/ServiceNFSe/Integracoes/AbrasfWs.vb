Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' The ABRASF web-service providers (1.00 and 2.0x) that differ only in layout version,
    ''' namespaces, SOAP action and envelope. A provider class inherits AbrasfWs(Of itself), sets
    ''' its differences in its constructor and redeclares (Shadows) only the members whose
    ''' argument order its callers use differently. Requests are written by PadraoAbrasf, sent
    ''' in SOAP to dadosConfigurador.UrlWebService and read back by PadraoAbrasf.
    ''' </summary>
    Public Class AbrasfWs(Of T As {AbrasfWs(Of T), New})

#Region " Diferenças do provedor "

        ''' <summary>"1.00" uses PadraoAbrasf's 1.0 writers and reader; "2.0x" the 2.0x ones.</summary>
        Protected Versao As String = "2.02"
        ''' <summary>Namespace of the request documents.</summary>
        Protected NamespaceXml As String = PadraoAbrasf.NamespacePadrao
        ''' <summary>Namespace of the SOAP operation element.</summary>
        Protected NamespaceServico As String = "http://nfse.abrasf.org.br"
        ''' <summary>SOAPAction; {0} is the operation.</summary>
        Protected AcaoSoap As String = "http://nfse.abrasf.org.br/{0}"
        ''' <summary>SOAP body; {0} operation, {1} NamespaceServico, {2} header, {3} request.</summary>
        Protected CorpoSoap As String = "<{0}Request xmlns=""{1}""><nfseCabecMsg><![CDATA[{2}]]></nfseCabecMsg><nfseDadosMsg><![CDATA[{3}]]></nfseDadosMsg></{0}Request>"
        ''' <summary>The 2.0x send goes to RecepcionarLoteRpsSincrono.</summary>
        Protected EnvioSincrono As Boolean

        Protected Shared ReadOnly Provedor As New T()

        Public Sub New()
        End Sub

        ''' <summary>A provider that differs only in its version and send mode.</summary>
        Protected Sub New(versao As String, sincrono As Boolean)
            Me.Versao = versao
            EnvioSincrono = sincrono
        End Sub

        Protected Overridable Function Sincrono() As Boolean
            Return EnvioSincrono
        End Function

        ''' <summary>Layout flags: whether the configured URL names one of these texts.</summary>
        Protected Shared Function UrlContem(ParamArray textos() As String) As Boolean
            If dadosConfigurador Is Nothing OrElse dadosConfigurador.UrlWebService Is Nothing Then Return False
            Return textos.Any(Function(x) dadosConfigurador.UrlWebService.ToLower().Contains(x.ToLower()))
        End Function

        ''' <summary>
        ''' The NFS-e's page: the authenticity URL with {CNPJ}, {IM}, {NFSE} and {CV} filled; with no
        ''' mark, the number and code follow as query parameters.
        ''' </summary>
        Protected Shared Function MontarUrlNfse(url As String, cnpj As String, numeroNfse As String, codigoVerificacao As String) As String
            If String.IsNullOrWhiteSpace(url) Then Return String.Empty
            If Not url.Contains("{") Then Return $"{url}{If(url.Contains("?"), "&", "?")}numero={numeroNfse}&codigo={codigoVerificacao}"
            Return url.Replace("{CNPJ}", cnpj).Replace("{IM}", dadosEmpresa.IM).Replace("{NFSE}", numeroNfse).Replace("{CV}", codigoVerificacao)
        End Function

        ''' <summary>The version in use now; a provider whose version follows the company overrides it.</summary>
        Protected Overridable Function VersaoAtual() As String
            Return Versao
        End Function

        Protected ReadOnly Property LayoutV100 As Boolean
            Get
                Return VersaoAtual().StartsWith("1")
            End Get
        End Property

#End Region

#Region " Gera XML "

        Public Shared Function GerarXml(listaNotas As List(Of NotaDados), Optional informarAliquotaIss As Boolean = True) As String
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
            Try
                If File.Exists(path) Then File.Delete(path)
                Provedor.EscreverLote(listaNotas, path, informarAliquotaIss)
                Provedor.AjustarNamespace(path, Enumeradores.Servicos.EnviarLoteRps)
                ' Each RPS is kept on its own as well, as the other ABRASF classes do.
                For Each nota In listaNotas
                    Dim pathRps As String = $"{Application.StartupPath}\Temp{GetType(T).Name}{nota.NumeroRps}_{nota.SerieRps}.xml"
                    Provedor.EscreverLote(New List(Of NotaDados) From {nota}, pathRps, informarAliquotaIss)
                    Provedor.AjustarNamespace(pathRps, Enumeradores.Servicos.EnviarLoteRps)
                    GravarXmlRps(pathRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, nota.NumeroRps, nota.SerieRps)
                    File.Delete(pathRps)
                Next
            Catch ex As Exception
                path = String.Empty
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml " & GetType(T).Name), vbCritical + vbOKOnly, "Erro")
            End Try
            Return path
        End Function

        ''' <summary>
        ''' A lot that replaces an issued note: its RPS names the RPS it replaces (RpsSubstituido,
        ''' after Status). An empty rpsSubstituido gives the plain lot.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados), rpsSubstituido As String, rpsSubstituto As String) As String
            Dim path As String = GerarXml(listaNotas)
            If String.IsNullOrWhiteSpace(path) OrElse String.IsNullOrWhiteSpace(rpsSubstituido) OrElse rpsSubstituido = "0" Then Return path
            Dim xml As New XmlDocument
            xml.Load(path)
            Dim status As XmlNode = xml.SelectSingleNode("//*[local-name()='Rps']//*[local-name()='Status']")
            Dim substituido As XmlElement = xml.CreateElement("RpsSubstituido", status.NamespaceURI)
            substituido.AppendChild(xml.CreateElement("Numero", status.NamespaceURI)).InnerText = rpsSubstituido
            substituido.AppendChild(xml.CreateElement("Serie", status.NamespaceURI)).InnerText = vSERIE
            substituido.AppendChild(xml.CreateElement("Tipo", status.NamespaceURI)).InnerText = dadosConfigurador.TipoRps
            status.ParentNode.InsertAfter(substituido, status)
            xml.Save(path)
            Return path
        End Function

        Protected Overridable Sub EscreverLote(listaNotas As List(Of NotaDados), path As String, informarAliquotaIss As Boolean)
            If LayoutV100 Then
                PadraoAbrasf.GerarXmlEnvioLoteRpsV100(listaNotas, path)
            ElseIf VersaoAtual() = "2.04" Then
                PadraoAbrasf.GerarXmlEnvioLoteRpsV204(listaNotas, vNUMEROLOTE, path, Sincrono(), NamespaceXml, True, False, New UTF8Encoding(False), True, removerAliquotaIss:=Not informarAliquotaIss)
            Else
                PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, vNUMEROLOTE, path, Sincrono(), NamespaceXml, VersaoAtual(), True, False, New UTF8Encoding(False), True, removerAliquotaIss:=Not informarAliquotaIss)
            End If
        End Sub

        ''' <summary>
        ''' The 1.0 writers name the ABRASF namespace (the queries none); a provider with its own
        ''' gets it here, in place of the ABRASF one or on the root.
        ''' </summary>
        Private Sub AjustarNamespace(path As String, servico As Enumeradores.Servicos)
            Dim ns As String = NamespaceDe(servico)
            If Not LayoutV100 OrElse ns = PadraoAbrasf.NamespacePadrao OrElse Not File.Exists(path) Then Return
            Dim texto As String = File.ReadAllText(path)
            Dim xml As New XmlDocument
            xml.LoadXml(texto)
            If texto.Contains(PadraoAbrasf.NamespacePadrao) Then
                texto = texto.Replace(PadraoAbrasf.NamespacePadrao, ns)
            ElseIf String.IsNullOrEmpty(xml.DocumentElement.NamespaceURI) Then
                Dim raiz As String = "<" & xml.DocumentElement.Name
                texto = texto.Insert(texto.IndexOf(raiz) + raiz.Length, $" xmlns=""{ns}""")
            End If
            File.WriteAllText(path, texto)
        End Sub

        Protected Overridable Function NamespaceDe(servico As Enumeradores.Servicos) As String
            Return NamespaceXml
        End Function

        ''' <summary>Writes a request through escrever, named by RetornaPathPorServico; "" when it fails.</summary>
        Protected Shared Function Gerar(servico As Enumeradores.Servicos, numeroLote As String, notaI As String, serie As String, codEmpresa As Integer, extra As String, escrever As Action(Of String)) As String
            Dim path As String = RetornaPathPorServico(servico, False, numeroLote, notaI, 0, serie, codEmpresa, extra, False)
            Try
                If File.Exists(path) Then File.Delete(path)
                escrever(path)
                Provedor.AjustarNamespace(path, servico)
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, servico.ToString() & " " & GetType(T).Name), vbCritical + vbOKOnly, "Erro")
                Return String.Empty
            End Try
            Return path
        End Function

        Public Shared Function ConsultarLoteRps(codEmpresa As Integer, protocolo As String, Optional numeroLote As String = "") As String
            Return Gerar(Enumeradores.Servicos.ConsultarLoteRps, numeroLote, 0, vSERIE, codEmpresa, "",
                         Sub(p) If Provedor.LayoutV100 Then PadraoAbrasf.GerarXmlConsultaLoteRpsV100(p, protocolo) Else PadraoAbrasf.GerarXmlConsultaLoteRpsV200(p, protocolo, Provedor.NamespaceXml))
        End Function

        ''' <summary>The callers that pass only the protocol, or lot, protocol and company.</summary>
        Public Shared Function ConsultarLoteRps(protocolo As String) As String
            Return ConsultarLoteRps(vCODEMPRESA, protocolo, vNUMEROLOTE)
        End Function

        Public Shared Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String
            Return ConsultarLoteRps(codEmpresa, protocolo, numeroLote)
        End Function

        Public Shared Function ConsultarNfsePorRps(codEmpresa As Integer, numeroRps As String, serie As String, Optional numeroLote As String = "", Optional tipoRps As String = "") As String
            Return Gerar(Enumeradores.Servicos.ConsultarNfsePorRps, numeroLote, numeroRps, serie, codEmpresa, "",
                         Sub(p) If Provedor.LayoutV100 Then PadraoAbrasf.GerarXmlConsultaNfsePorRpsV100(p, numeroRps, serie) Else PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(p, numeroRps, serie, Provedor.NamespaceXml))
        End Function

        Public Shared Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, Optional codigoCancelamento As String = "1", Optional descricaoCancelamento As String = "") As String
            Return Gerar(Enumeradores.Servicos.CancelarNfse, 0, 0, String.Empty, codEmpresa, numeroNfse,
                         Sub(p) If Provedor.LayoutV100 Then PadraoAbrasf.GerarXmlCancelamentoNfseV100(p, numeroNfse, codigoCancelamento) Else PadraoAbrasf.GerarXmlCancelamentoNfseV200(p, numeroNfse, codigoCancelamento, Provedor.NamespaceXml, Nothing, False))
        End Function

        ''' <summary>The callers that pass the NFS-e's number first. Without a code, 1 (error in the issue) is sent, as above.</summary>
        Public Shared Function CancelarNfse(numeroNfse As String, codEmpresa As Integer, Optional codigoCancelamento As String = "1") As String
            Return CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento)
        End Function

        Public Shared Function CancelarNfseEnvio(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String) As String
            Return CancelarNfse(codEmpresa, numeroNfse, codigoCancelamento)
        End Function

        Public Shared Function ConsultarNfseFaixa(codEmpresa As Integer, numeroNfse As String) As String
            Return Gerar(Enumeradores.Servicos.ConsultarNfseFaixa, vNUMEROLOTE, 0, vSERIE, codEmpresa, numeroNfse,
                         Sub(p) PadraoAbrasf.GerarXmlConsultaNfseFaixaV200(p, numeroNfse, Provedor.NamespaceXml))
        End Function

        Public Shared Function SubstituirNfse(listaNotas As List(Of NotaDados), numeroNfse As String, codigoCancelamento As String, rpsSubstituido As String,
                                              rpsSubstituto As String, serieRps As String, codEmpresa As Integer) As String
            Dim path = RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, String.Empty, rpsSubstituido, rpsSubstituto, serieRps, codEmpresa, "", False)
            Try
                PadraoAbrasf.GerarXmlSubstituicaoV200(listaNotas, CLng(numeroNfse), codigoCancelamento, dadosEmpresa.IBGE, path, Provedor.NamespaceXml, Provedor.VersaoAtual(),
                                                      True, False, New UTF8Encoding(False), True)
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "SubstituirNfse " & GetType(T).Name), vbCritical + vbOKOnly, "Erro")
                Return String.Empty
            End Try
            Return path
        End Function

        ''' <summary>The callers that pass the NFS-e first and the city's code last.</summary>
        Public Shared Function SubstituirNfse(numeroNfse As String, listaNotas As List(Of NotaDados), codigoCancelamento As String, codigoIbge As String) As String
            Return SubstituirNfse(listaNotas, numeroNfse, codigoCancelamento, String.Empty, String.Empty, vSERIE, vCODEMPRESA)
        End Function

        ''' <summary>1.0: the lot's situation by its protocol.</summary>
        Public Shared Function ConsultarSituacaoLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
            Return Gerar(Enumeradores.Servicos.ConsultarSituacao, numeroLote, 0, vSERIE, codEmpresa, "",
                         Sub(p) EscreverConsulta(p, "ConsultarSituacaoLoteRpsEnvio", "Protocolo", protocolo))
        End Function

        ''' <summary>The order of the callers that also say whether the query is automatic.</summary>
        Public Shared Function ConsultarSituacaoLoteRps(codEmpresa As Integer, protocolo As String, numeroLote As String, automatica As Boolean) As String
            Return ConsultarSituacaoLoteRps(codEmpresa, numeroLote, protocolo)
        End Function

        ''' <summary>The NFS-e issued between two dates (1.0 ConsultarNfseEnvio, 2.0x ConsultarNfseServicoPrestadoEnvio).</summary>
        Public Shared Function ConsultarNfse(codEmpresa As Integer, dataInicial As String, dataFinal As String, cpfCnpjPrestador As String, numeroNfse As String) As String
            Return Gerar(Enumeradores.Servicos.ConsultarNfse, vNUMEROLOTE, 0, vSERIE, codEmpresa, numeroNfse,
                         Sub(p) EscreverConsulta(p, If(Provedor.LayoutV100, "ConsultarNfseEnvio", "ConsultarNfseServicoPrestadoEnvio"), "PeriodoEmissao",
                                                 Format(CDate(dataInicial), "yyyy-MM-dd"), Format(CDate(dataFinal), "yyyy-MM-dd"), numeroNfse))
        End Function

        ''' <summary>
        ''' Writes a query with the Prestador block (1.0: Cnpj; 2.0x: CpfCnpj/Cnpj) and either a
        ''' Protocolo or a PeriodoEmissao (with an optional NumeroNfse before it).
        ''' </summary>
        Private Shared Sub EscreverConsulta(path As String, raiz As String, campo As String, valor As String, Optional dataFinal As String = "", Optional numeroNfse As String = "")
            Using writer As New XmlTextWriter(path, New UTF8Encoding(False))
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement(raiz, Provedor.NamespaceXml)
                    .WriteStartElement("Prestador")
                    If Provedor.LayoutV100 Then
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    Else
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                    End If
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()
                    If campo = "PeriodoEmissao" Then
                        If Not String.IsNullOrWhiteSpace(numeroNfse) AndAlso IsNumeric(numeroNfse) Then .WriteElementString("NumeroNfse", numeroNfse)
                        .WriteStartElement(campo)
                        .WriteElementString("DataInicial", valor)
                        .WriteElementString("DataFinal", dataFinal)
                        .WriteEndElement()
                        If Not Provedor.LayoutV100 Then .WriteElementString("Pagina", "1")
                    Else
                        .WriteElementString(campo, valor)
                    End If
                    .WriteEndElement()
                    .WriteEndDocument()
                End With
            End Using
        End Sub

#End Region

#Region " Serviços "

        Protected Overridable Function NomeOperacao(servico As Enumeradores.Servicos) As String
            If servico = Enumeradores.Servicos.GerarNfse Then Return "GerarNfse"
            If LayoutV100 Then Return PadraoAbrasf.ObtemNomeMetodoWebServiceV100(servico)
            If servico = Enumeradores.Servicos.EnviarLoteRps AndAlso Sincrono() Then Return "RecepcionarLoteRpsSincrono"
            Return PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)
        End Function

        ''' <summary>
        ''' Sends the signed request in the provider's SOAP envelope to the configured URL and
        ''' saves the reply under PATH_Respostas with the request's name. A request whose reply
        ''' comes back escaped in a string element is saved unescaped, so the reader finds its
        ''' elements.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, Optional certificado As X509Certificate2 = Nothing, Optional vMensagem As Boolean = True) As Boolean
            Dim operacao As String = Provedor.NomeOperacao(servico)
            Return RespostaNfse.EnviarSoap(servico, pathArquivoAssinado, certificado, vMensagem,
                                           Function(texto)
                                               Dim xmlEnvio As New XmlDocument
                                               xmlEnvio.LoadXml(texto)
                                               ' The period query goes to its own operation; a range query sent as ConsultarNfse keeps ConsultarNfsePorFaixa.
                                               If xmlEnvio.DocumentElement.LocalName = "ConsultarNfseServicoPrestadoEnvio" Then operacao = "ConsultarNfseServicoPrestado"
                                               Return String.Format(Provedor.Corpo(), operacao, Provedor.NamespaceServico, Provedor.Cabecalho(), xmlEnvio.DocumentElement.OuterXml)
                                           End Function, Function() String.Format(Provedor.Acao(), operacao))
        End Function

        Protected Overridable Function Corpo() As String
            Return CorpoSoap
        End Function

        Protected Overridable Function Acao() As String
            Return AcaoSoap
        End Function

        Protected Overridable Function Cabecalho() As String
            Return PadraoAbrasf.RetornarCabecalho(VersaoAtual())
        End Function


        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "", Optional outro As String = "") As DataTable
            If Provedor.LayoutV100 Then Return PadraoAbrasf.ProcessarRespostaV100(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
            Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function

        Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return ProcessarRespostas(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function

#End Region

    End Class
End Namespace
