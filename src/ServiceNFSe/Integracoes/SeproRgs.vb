' Builds ABRASF 2.02 request files for an NFS-e web service, adds a Token element to each, sends
' signed files inside a SOAP envelope and saves the replies. GerarXml, ConsultarNfsePorRps,
' ConsultarLoteRps, ConsultarNfseFaixa and CancelarNfse each write a request file to a path from
' RetornaPathPorServico and return that path. The caller passes the signed file to
' TransmitirServicos, which stores the reply in the responses folder for ProcessarRespostas to
' parse. Every document shares NamespaceURI and Token, which is decrypted once from
' dadosConfigurador.Senha.
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models

Namespace Integracoes
Public Class SeproRgs
    ''' <summary>
    ''' Shared property initializers run when the class is first used, so a later change to the
    ''' configured value is not picked up, and a decrypt failure surfaces as a
    ''' TypeInitializationException.
    ''' </summary>
    Private Shared Property Token As String = Util.Funcoes.decrypt(Util.Funcoes.dadosConfigurador.Senha).ToString()
    Private Shared Property NamespaceURI As String = "http://www.abrasf.org.br/nfse.xsd"

    Private Shared Sub MontarXml(listaNotas As List(Of NotaDados), path As String)
        ' CInt throws if vNUMEROLOTE is not numeric, before any file is written.
        PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, CInt(Util.Funcoes.vNUMEROLOTE), path, False, NamespaceURI, "2.02", True)
        ' Token goes under the first LoteRps element, after the first InscricaoMunicipal in the
        ' document.
        InsereTagToken(path, "LoteRps")
    End Sub

    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2, Optional vMensagem As Boolean = True) As Boolean
        ' The reply keeps the signed file's name, so resending the same file overwrites its
        ' earlier reply.
        Dim pathResposta As String = Util.Funcoes.PATH_Respostas & IO.Path.GetFileName(pathArquivoAssinado)

        ' The header is already entity-escaped, so it travels as text inside nfseCabecMsg, like
        ' the data message.
        Dim cabecalho As String = String.Format("&lt;?xml version=""1.0"" encoding=""utf-8""?&gt;&lt;cabecalho versao=""2.02"" xmlns=""{0}""&gt;&lt;versaoDados&gt;2.02&lt;/versaoDados&gt;&lt;/cabecalho&gt;", NamespaceURI)
        Dim urlNomeMetodo As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)

        Dim xmlInner As New XmlDocument
        Dim strRetorno As String = ""

        Try
            xmlInner.Load(pathArquivoAssinado)

            ' "&" is replaced first so the entities added by the later replacements are not
            ' escaped again, e.g. "<a>" becomes "&lt;a&gt;", not "&amp;lt;a&amp;gt;".
            Dim soapEnvelope As String = String.Format("
<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
    <Body>
        <{0} xmlns=""http://nfse.abrasf.org.br"">
            <parameters>
                <nfseCabecMsg>{1}</nfseCabecMsg>
                <nfseDadosMsg>{2}</nfseDadosMsg>
            </parameters>
        </{3}>
    </Body>
</Envelope>", urlNomeMetodo, cabecalho, xmlInner.OuterXml.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"), urlNomeMetodo)

            ' The SOAP action is the ABRASF base plus the method name, and the endpoint is the
            ' configured URL with "wsdl" replaced by "soap". A reply that is not XML makes LoadXml
            ' throw and is handled in the Catch.
            If Util.Funcoes.RequisicaoWebServiceRestSharp(servico, "http://nfse.abrasf.org.br/" & urlNomeMetodo, Util.Funcoes.dadosConfigurador.UrlWebService.Replace("wsdl", "soap"), soapEnvelope, strRetorno, certificado) Then
                xmlInner.LoadXml(strRetorno)
                xmlInner.Save(pathResposta)
                Return True
            End If
        Catch ex As Exception
            ' Any received reply text counts as success and is stored through
            ' GravarRetornoWsXmlPadrao. A message box appears only when nothing came back, for
            ' example when the signed file fails to load.
            If Not String.IsNullOrWhiteSpace(strRetorno) Then
                Util.Funcoes.GravarRetornoWsXmlPadrao(servico, strRetorno, pathResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            Else
                MsgBox(Util.Funcoes.GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & servico), MsgBoxStyle.Information, "Atenção")
            End If
        End Try
        ' Also reached when the request returns False without throwing, and then no message is
        ' shown.
        Return False
    End Function

    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String,
                                              Optional numeroRps As String = "", Optional serieRps As String = "",
                                              Optional numeroNfse As String = "") As DataTable
        ' An empty or whitespace series falls back to vSERIE.
        Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, If(String.IsNullOrWhiteSpace(serieRps), Util.Funcoes.vSERIE, serieRps), numeroNfse, False)
    End Function
    Public Shared Function ConsultarNfsePorRps(codigoEmpresa As Integer, numeroRps As String, serie As String, numeroLote As String) As String
        Dim caminhoArquivo As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, "0", serie, CStr(codigoEmpresa), "", False)

        PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(caminhoArquivo, numeroRps, serie, NamespaceURI, Nothing)

        ' In query requests Token belongs inside Prestador.
        InsereTagToken(caminhoArquivo, "Prestador")
        Return caminhoArquivo
    End Function
    Public Shared Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As String) As String
        Dim caminhoArquivo As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, "0", "0", Util.Funcoes.vSERIE, codEmpresa, "", False)

        PadraoAbrasf.GerarXmlConsultaLoteRpsV200(caminhoArquivo, protocolo, NamespaceURI, Nothing)

        InsereTagToken(caminhoArquivo, "Prestador")
        Return caminhoArquivo
    End Function
    Public Shared Function ConsultarNfseFaixa(codEmpresa As String, notaInicial As String, notaFinal As String) As String
        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfseFaixa, False, Util.Funcoes.vNUMEROLOTE, "0", "0", Util.Funcoes.vSERIE, codEmpresa, notaInicial, False)
        Dim xmlDoc As XmlTextWriter = Nothing
        Try
            ' Using captures xmlDoc while it is still Nothing, so the writer created inside is
            ' closed by the Finally block.
            Using xmlDoc
                xmlDoc = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                With xmlDoc
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarNfseFaixaEnvio", NamespaceURI)
                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    ' Token is written directly here, so InsereTagToken is not needed.
                    .WriteElementString("Token", Token)
                    .WriteEndElement()
                    .WriteStartElement("Faixa")
                    .WriteElementString("NumeroNfseInicial", notaInicial)
                    .WriteElementString("NumeroNfseFinal", notaFinal)
                    .WriteEndElement()
                    ' Only the first page of results is requested.
                    .WriteElementString("Pagina", "1")
                    .WriteEndElement()
                End With
            End Using
            ' Finally closes the writer before the caller receives the path, so the file is
            ' complete when it is read.
            Return path
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "SeproRgs.ConsultarNfseFaixaEnvio()"), MsgBoxStyle.Information, "Atenção")
        Finally
            If xmlDoc IsNot Nothing Then
                xmlDoc.Close()
            End If
        End Try
        Return String.Empty
    End Function
    Public Shared Function CancelarNfse(codEmpresa As Integer, nfse As String, codCancelamento As String) As String
        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, "0", "0", "0", String.Empty, CStr(codEmpresa), nfse, False)

        Try
            PadraoAbrasf.GerarXmlCancelamentoNfseV200(path, nfse, codCancelamento, NamespaceURI, Nothing, False)

            ' For cancellation, Token is placed inside IdentificacaoNfse.
            InsereTagToken(path, "IdentificacaoNfse")
            Return path
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "SeproRgs.CancelarNfse()"), MsgBoxStyle.Information, "Atenção")
        End Try
        Return String.Empty
    End Function

    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
        Dim pathArquivo As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, CStr(Util.Funcoes.vCODEMPRESA), "", False)
        Try
            ' The whole lot is written first. Then each note is built as a one-note lot in a
            ' temporary file under StartupPath, stored with GravarXmlRps and deleted. If any note
            ' fails, the method returns an empty string even though the lot file already exists.
            MontarXml(listaNotas, pathArquivo)

            listaNotas.ForEach(Sub(x)
                                   Dim tmpLote As String = $"{Application.StartupPath}\TempSeproRgs{x.NumeroRps}_{x.SerieRps}.xml"
                                   MontarXml(New List(Of NotaDados) From {x}, tmpLote)

                                   Util.Funcoes.GravarXmlRps(tmpLote, CInt(Util.Funcoes.dadosEmpresa.CodEmpresa), CDec(Util.Funcoes.vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                                   IO.File.Delete(tmpLote)
                               End Sub)

            Return pathArquivo
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "SeproRgs.GerarXml()"), MsgBoxStyle.Information, "Atenção")
        End Try
        Return String.Empty
    End Function
    Private Shared Sub InsereTagToken(pathXml As String, tagPai As String)
        Dim doc As New XmlDocument
        doc.Load(pathXml)

        ' Only the first match of each name counts. A missing parent throws a
        ' NullReferenceException. If InscricaoMunicipal is missing, InsertAfter puts Token first
        ' under the parent. If it is not a child of the parent, InsertAfter throws.
        Dim nodePai As XmlNode = doc.GetElementsByTagName(tagPai)?(0)
        Dim nodeInscMunicipal As XmlNode = doc.GetElementsByTagName("InscricaoMunicipal")?(0)

        ' Creating the element in NamespaceURI gives it the same namespace as the ABRASF elements
        ' around it.
        Dim elementToken As XmlElement = doc.CreateElement("Token", NamespaceURI)
        elementToken.InnerText = Token
        nodePai.InsertAfter(elementToken, nodeInscMunicipal)
        doc.Save(pathXml)
    End Sub
End Class
End Namespace
