Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' One provider's way of speaking ABRASF (1.00 or 2.0x) over SOAP 1.1: the layout version,
    ''' the namespaces, the SOAP action and the body element. The provider classes that differ
    ''' from plain ABRASF only in these hold one instance and hand it their calls: the requests are
    ''' written by PadraoAbrasf, sent to ParametrosNFSe.URLWebService, and the replies are read by
    ''' PadraoAbrasf's parsers, which also update the RPS and lot rows.
    ''' </summary>
    Public Class AbrasfWs

        Public Property Versao As String
        Public Property Sincrono As Boolean
        Public Property NamespaceXml As String = PadraoAbrasf.NamespacePadrao
        Public Property NamespaceSoap As String = "http://nfse.abrasf.org.br"
        ''' <summary>{0} is the operation name.</summary>
        Public Property AcaoSoap As String = "http://nfse.abrasf.org.br/{0}"
        ''' <summary>{0} operation, {1} NamespaceSoap, {2} header, {3} request document.</summary>
        Public Property Corpo As String = "<{0}Request xmlns=""{1}""><nfseCabecMsg><![CDATA[{2}]]></nfseCabecMsg><nfseDadosMsg><![CDATA[{3}]]></nfseDadosMsg></{0}Request>"
        Public Property ItemComPonto As Boolean = True
        Public Property AliquotaPercentual As Boolean
        ''' <summary>Overrides the operation name of a service; Nothing keeps the ABRASF name.</summary>
        Public Property Metodo As Func(Of Enumeradores.Servicos, String)
        ''' <summary>Overrides the address of a service; Nothing keeps URLWebService.</summary>
        Public Property Url As Func(Of Enumeradores.Servicos, String)

        Public Sub New(versao As String, Optional sincrono As Boolean = False, Optional namespaceSoap As String = Nothing, Optional acaoSoap As String = Nothing)
            Me.Versao = versao
            Me.Sincrono = sincrono
            If namespaceSoap IsNot Nothing Then Me.NamespaceSoap = namespaceSoap
            If acaoSoap IsNot Nothing Then Me.AcaoSoap = acaoSoap
        End Sub

        Public ReadOnly Property V1 As Boolean
            Get
                Return Versao.StartsWith("1")
            End Get
        End Property

        Public ReadOnly Property ServicoEnvio As Enumeradores.Servicos
            Get
                Return If(Sincrono, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.EnviarLoteRps)
            End Get
        End Property

        ''' <summary>
        ''' The service as this profile carries it out: a batch is sent the way the profile sends
        ''' batches, whichever of the two the caller names, and a 1.00 substitution is a batch.
        ''' </summary>
        Private Function ServicoDoPerfil(servico As Enumeradores.Servicos) As Enumeradores.Servicos
            If servico = Enumeradores.Servicos.EnviarLoteRps OrElse servico = Enumeradores.Servicos.EnviarLoteRpsSincrono OrElse
               (V1 AndAlso servico = Enumeradores.Servicos.SubstituirNfse) Then Return ServicoEnvio
            Return servico
        End Function

#Region " Requests "

        ''' <summary>
        ''' Writes the batch of the current lot (Funcoes.vNUMEROLOTE, vNOTAi..vNOTAf) and stores
        ''' each RPS alone through GravarXmlRps. With rpsSubstituido (1.00 only) the RPS replaces
        ''' that one. Returns the path, or an empty string after showing the error.
        ''' </summary>
        Public Function GerarLote(notas As List(Of NotaDados), Optional rpsSubstituido As String = "", Optional numeroRps As String = "") As String
            Try
                Dim substituicao = Not String.IsNullOrWhiteSpace(rpsSubstituido) AndAlso Not String.IsNullOrWhiteSpace(numeroRps)
                Dim path = If(substituicao,
                    Funcoes.RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, 0, rpsSubstituido, numeroRps, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False),
                    Funcoes.RetornaPathPorServico(ServicoEnvio, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False))
                EscreverLote(notas, path, If(substituicao, rpsSubstituido, ""))
                For Each nota In notas
                    Dim pathRps = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("Rps{0}_{1}.xml", nota.NumeroRps, nota.SerieRps))
                    EscreverLote(New List(Of NotaDados) From {nota}, pathRps, "")
                    Funcoes.GravarXmlRps(pathRps, Funcoes.dadosEmpresa.CodEmpresa, Funcoes.vNUMEROLOTE, nota.NumeroRps, nota.SerieRps)
                    File.Delete(pathRps)
                Next
                Return path
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            End Try
        End Function

        Private Sub EscreverLote(notas As List(Of NotaDados), path As String, rpsSubstituido As String)
            If V1 Then
                PadraoAbrasf.GerarXmlEnvioLoteRpsV100(notas, path)
                If rpsSubstituido <> "" Then InserirRpsSubstituido(path, rpsSubstituido)
            ElseIf Versao = "2.04" Then
                PadraoAbrasf.GerarXmlEnvioLoteRpsV204(notas, Funcoes.vNUMEROLOTE, path, Sincrono, NamespaceXml, ItemComPonto, AliquotaPercentual)
            Else
                PadraoAbrasf.GerarXmlEnvioLoteRpsV200(notas, Funcoes.vNUMEROLOTE, path, Sincrono, NamespaceXml, Versao, ItemComPonto, AliquotaPercentual)
            End If
        End Sub

        ''' <summary>1.00 substitution: RpsSubstituido follows Status inside InfRps.</summary>
        Private Shared Sub InserirRpsSubstituido(path As String, rpsSubstituido As String)
            Dim doc As New XmlDocument
            doc.Load(path)
            Dim ns = doc.DocumentElement.NamespaceURI
            For Each status As XmlElement In doc.GetElementsByTagName("Status", ns)
                Dim substituido = doc.CreateElement("RpsSubstituido", ns)
                substituido.AppendChild(doc.CreateElement("Numero", ns)).InnerText = rpsSubstituido
                substituido.AppendChild(doc.CreateElement("Serie", ns)).InnerText = Funcoes.vSERIE
                substituido.AppendChild(doc.CreateElement("Tipo", ns)).InnerText = Funcoes.dadosConfigurador.TipoRps
                status.ParentNode.InsertAfter(substituido, status)
            Next
            doc.Save(path)
        End Sub

        ''' <summary>GerarNfseEnvio for the first RPS of the list (one NFS-e per request).</summary>
        Public Function GerarNfse(notas As List(Of NotaDados)) As String
            Try
                Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.GerarNfse, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
                PadraoAbrasf.GerarXmlGerarNfseV200(notas(0), path)
                Funcoes.GravarXmlRps(path, Funcoes.dadosEmpresa.CodEmpresa, Funcoes.vNUMEROLOTE, notas(0).NumeroRps, notas(0).SerieRps)
                Return path
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "GerarNfse"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            End Try
        End Function

        Public Function Substituir(notas As List(Of NotaDados), rpsSubstituido As String, nfseSubstituida As String, codigoCancelamento As String, Optional codigoMunicipio As String = "") As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, 0, rpsSubstituido, notas(0).NumeroRps, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
            PadraoAbrasf.GerarXmlSubstituicaoV200(notas, CLng(Val(nfseSubstituida)), codigoCancelamento, If(String.IsNullOrWhiteSpace(codigoMunicipio), Funcoes.dadosEmpresa.IBGE, codigoMunicipio), path, NamespaceXml, Versao, ItemComPonto, AliquotaPercentual)
            Return path
        End Function

        Public Function ConsultarLote(protocolo As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, Funcoes.vNUMEROLOTE, "", "", Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
            If V1 Then PadraoAbrasf.GerarXmlConsultaLoteRpsV100(path, protocolo) Else PadraoAbrasf.GerarXmlConsultaLoteRpsV200(path, protocolo, NamespaceXml)
            Return path
        End Function

        Public Function ConsultarPorRps(numeroRps As String, serieRps As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, Funcoes.vNUMEROLOTE, numeroRps, "", serieRps, Funcoes.vCODEMPRESA, "", False)
            If V1 Then PadraoAbrasf.GerarXmlConsultaNfsePorRpsV100(path, numeroRps, serieRps) Else PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(path, numeroRps, serieRps, NamespaceXml)
            Return path
        End Function

        ''' <summary>
        ''' With codigoMunicipio the NFS-e is named with that municipality (the service's) instead of
        ''' the company's; a motivo goes in MotivoCancelamento (cut to 255 characters).
        ''' </summary>
        Public Function Cancelar(numeroNfse As String, codigoCancelamento As String, Optional codigoMunicipio As String = "", Optional motivo As String = "") As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, "", "", "", "", Funcoes.vCODEMPRESA, numeroNfse, False)
            If V1 Then PadraoAbrasf.GerarXmlCancelamentoNfseV100(path, numeroNfse, codigoCancelamento) Else PadraoAbrasf.GerarXmlCancelamentoNfseV200(path, numeroNfse, codigoCancelamento, NamespaceXml)
            If String.IsNullOrWhiteSpace(codigoMunicipio) AndAlso String.IsNullOrWhiteSpace(motivo) Then Return path
            Dim doc As New XmlDocument
            doc.Load(path)
            If Not String.IsNullOrWhiteSpace(codigoMunicipio) Then doc.GetElementsByTagName("CodigoMunicipio")(0).InnerText = codigoMunicipio
            If Not String.IsNullOrWhiteSpace(motivo) Then doc.GetElementsByTagName("InfPedidoCancelamento")(0).AppendChild(doc.CreateElement("MotivoCancelamento", doc.DocumentElement.NamespaceURI)).InnerText = Left(motivo, 255)
            doc.Save(path)
            Return path
        End Function

        ''' <summary>1.00 ConsultarSituacaoLoteRpsEnvio: the company and the protocol.</summary>
        Public Function ConsultarSituacao(protocolo As String) As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarSituacao, False, Funcoes.vNUMEROLOTE, "", "", Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
            EscreverConsulta(path, "ConsultarSituacaoLoteRpsEnvio", Sub(w) w.WriteElementString("Protocolo", protocolo))
            Return path
        End Function

        ''' <summary>
        ''' NFS-e query: 1.00 ConsultarNfseEnvio by number and issue period; 2.0x the range query
        ''' of that one number.
        ''' </summary>
        Public Function ConsultarNfse(numeroNfse As String, Optional dataInicial As String = "", Optional dataFinal As String = "") As String
            Dim path = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, Funcoes.vNUMEROLOTE, 0, 0, Funcoes.vSERIE, Funcoes.vCODEMPRESA, numeroNfse, False)
            If Not V1 Then
                PadraoAbrasf.GerarXmlConsultaNfseFaixaV200(path, numeroNfse, NamespaceXml)
                Return path
            End If
            EscreverConsulta(path, "ConsultarNfseEnvio",
                Sub(w)
                    If Not String.IsNullOrWhiteSpace(numeroNfse) Then w.WriteElementString("NumeroNfse", numeroNfse)
                    If IsDate(dataInicial) AndAlso IsDate(dataFinal) Then
                        w.WriteStartElement("PeriodoEmissao")
                        w.WriteElementString("DataInicial", CDate(dataInicial).ToString("yyyy-MM-dd"))
                        w.WriteElementString("DataFinal", CDate(dataFinal).ToString("yyyy-MM-dd"))
                        w.WriteEndElement()
                    End If
                End Sub)
            Return path
        End Function

        Private Shared Sub EscreverConsulta(path As String, raiz As String, conteudo As Action(Of XmlTextWriter))
            Using w As New XmlTextWriter(path, Text.Encoding.UTF8)
                w.Formatting = Formatting.Indented
                w.WriteStartDocument()
                w.WriteStartElement(raiz, PadraoAbrasf.NamespacePadrao)
                w.WriteStartElement("Prestador")
                w.WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                w.WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                w.WriteEndElement()
                conteudo(w)
                w.WriteEndElement()
                w.WriteEndDocument()
            End Using
        End Sub

#End Region

#Region " Transmissão e retorno "

        Public Function NomeMetodo(servico As Enumeradores.Servicos) As String
            If Metodo IsNot Nothing Then Return Metodo(servico)
            Return If(V1, PadraoAbrasf.ObtemNomeMetodoWebServiceV100(servico), PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico))
        End Function

        ''' <summary>
        ''' Posts the (signed) request in a SOAP 1.1 envelope and saves the reply under the same
        ''' file name in PATH_Respostas (PATHTEMP_Resposta points at it too). A reply carried as
        ''' escaped text is saved as the document it holds. Returns False when nothing came back.
        ''' </summary>
        Public Function Transmitir(servico As Enumeradores.Servicos, path As String, certificado As X509Certificate2, Optional exibirMensagem As Boolean = True) As Boolean
            servico = ServicoDoPerfil(servico)
            Dim resposta As String = String.Empty
            Dim pathRetorno = Funcoes.PATH_Respostas & IO.Path.GetFileName(path)
            Funcoes.PATHTEMP_Resposta = pathRetorno
            Try
                Dim envio As New XmlDocument
                envio.Load(path)
                Dim metodo = NomeMetodo(servico)
                Dim envelope = "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                               String.Format(Corpo, metodo, NamespaceSoap, PadraoAbrasf.RetornarCabecalho(Versao), envio.DocumentElement.OuterXml) &
                               "</soap:Body></soap:Envelope>"
                Dim endereco = If(Url IsNot Nothing, Url(servico), Funcoes.dadosConfigurador.UrlWebService.Replace("?wsdl", ""))
                If Not Funcoes.RequisicaoWebServiceRestSharp(servico, String.Format(AcaoSoap, metodo), endereco, envelope, resposta, certificado) OrElse String.IsNullOrWhiteSpace(resposta) Then
                    Throw New Exception("Falha ao realizar requisição.")
                End If
                SalvarRetorno(resposta, pathRetorno)
                Return True
            Catch ex As Exception
                If Not String.IsNullOrWhiteSpace(resposta) Then
                    Funcoes.GravarRetornoWsXmlPadrao(servico, resposta, pathRetorno, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                    Return True
                End If
                If exibirMensagem Then MsgBox(Funcoes.GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & CInt(servico)), MsgBoxStyle.Information, "Atenção")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Saves a SOAP reply: the first element whose text is itself XML (outputXML, return, …)
        ''' is saved as that document, otherwise the reply as it came.
        ''' </summary>
        Public Shared Sub SalvarRetorno(resposta As String, pathRetorno As String)
            Dim doc As New XmlDocument
            doc.LoadXml(resposta)
            For Each elemento As XmlElement In doc.GetElementsByTagName("*")
                If Not elemento.HasChildNodes OrElse elemento.ChildNodes.OfType(Of XmlElement).Any() Then Continue For
                Dim texto = elemento.InnerText.Trim()
                If texto.StartsWith("<") Then
                    doc.LoadXml(texto)
                    Exit For
                End If
            Next
            doc.Save(pathRetorno)
        End Sub

        Public Function Processar(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            servico = ServicoDoPerfil(servico)
            If V1 Then Return PadraoAbrasf.ProcessarRespostaV100(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
            Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function

#End Region

    End Class
End Namespace
