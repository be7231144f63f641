' Builds ABRASF 2.03 request XML files for sending RPS batches, querying an NFS-e by RPS, querying
' a batch by protocol and cancelling an NFS-e, then posts a given XML file to the configured web
' service and saves the reply for parsing. Each builder gets its file location from
' RetornaPathPorServico and returns that path, or an empty string on failure. TransmitirServicos
' wraps the file named by its path argument in a SOAP envelope and writes the reply under
' PATH_Respostas, which ProcessarRespostas then reads into a DataTable. Batch numbers, series,
' company data and the URL come from shared globals such as vNUMEROLOTE, dadosEmpresa and
' dadosConfigurador.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
Public Class NFSd

#Region "Gera XML"

    ''' <summary>
    ''' Delegates all layout to PadraoAbrasf with the ABRASF namespace, version 2.03 and UTF-8
    ''' without a byte order mark. Exceptions are shown in a message box rather than rethrown, so
    ''' callers must check the Boolean.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean
        Try
            PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, vNUMEROLOTE, path, True, "http://www.abrasf.org.br/nfse.xsd", "2.03", True, True, New System.Text.UTF8Encoding(False), True, True, True, False, False, False, 2, False, False, False)
            Return True
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "MontarXml"), vbInformation + vbOKOnly, "Informacao")
            Return False
        End Try
    End Function

    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String

        ' The path is derived from the global batch number, first and last note, series and
        ' company, so a rerun of the same batch maps to the same file.
        Dim pathXmlLote As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

        If File.Exists(pathXmlLote) Then
            'Caso exista um do mesmo lote, apaga
            File.Delete(pathXmlLote)
        End If

        Try

            Dim GerouXml = MontarXml(listaNotas, pathXmlLote)

            ' An empty string is the failure signal that callers receive instead of a path.
            If GerouXml = False Then
                Return String.Empty
            End If

            ' Each note is also rendered alone as a one-note batch in a temporary file and
            ' recorded through GravarXmlRps under its company, batch, number and series. For
            ' example, RPS 15 in series A uses TempNFSd15_A.xml in the startup folder, which is
            ' deleted once it has been recorded.
            listaNotas.ForEach(Sub(x)
                                   Dim pathXml As String = $"{Application.StartupPath}\TempNFSd{x.NumeroRps}_{x.SerieRps}.xml"
                                   MontarXml(New List(Of NotaDados) From {x}, pathXml)
                                   GravarXmlRps(pathXml, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(pathXml)
                               End Sub)
        Catch ex As Exception
            ' Clearing the path makes the function return an empty string, so an exception during
            ' per-note recording fails the whole generation and the open SQL transaction is
            ' finalized.
            pathXmlLote = ""
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), vbCritical + vbOKOnly, "Erro")
        End Try

        Return pathXmlLote
    End Function

#End Region

#Region "Serviços"

    ''' <summary>
    ''' The RPS number goes in the first-note slot and 0 in the last-note slot of the path lookup.
    ''' The method returns the path, or an empty string if building the query fails.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(codigoEmpresa As Integer, numeroRps As String, serie As String, numeroLote As String) As String

        Dim pathXml = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codigoEmpresa, "", False)

        Try

            PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(pathXml, numeroRps, serie, "http://www.abrasf.org.br/nfse.xsd", Nothing)

        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ConsultarNfsePorRps"), vbCritical + vbOKOnly, "Erro")
            Return String.Empty
        End Try

        Return pathXml
    End Function

    ''' <summary>
    ''' The file is keyed by batch number, the global series vSERIE and the company, while the
    ''' request body carries only the protocol.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As String) As String
        Dim pathXml As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, codEmpresa, "", False)

        Try
            PadraoAbrasf.GerarXmlConsultaLoteRpsV200(pathXml, protocolo, "http://www.abrasf.org.br/nfse.xsd", Nothing)
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ConsultarLoteRps"), vbCritical + vbOKOnly, "Erro")
            Return String.Empty
        End Try

        Return pathXml
    End Function

    ''' <summary>
    ''' The path is keyed only by company and NFS-e number. The cancellation code is written into
    ''' the request alongside the NFS-e number.
    ''' </summary>
    Public Shared Function CancelarNfse(codEmpresa As Integer, nfse As String, codCancelamento As String) As String
        Dim pathXml As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, nfse, False)

        Try
            PadraoAbrasf.GerarXmlCancelamentoNfseV200(pathXml, nfse, codCancelamento, "http://www.abrasf.org.br/nfse.xsd", Nothing, False)
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "CancelarNfse"), vbCritical + vbOKOnly, "Erro")
            Return String.Empty
        End Try

        Return pathXml
    End Function

    ''' <summary>
    ''' Returns True when a reply was saved, including through the fallback writer. Returns False on
    ''' a failed request, an empty reply or an error with no reply text.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2, Optional vMensagem As Boolean = True) As Boolean

        Dim xmlEnvio As New XmlDocument
        Dim metodo As String = ObtemNomeMetodoWebService(servico)
        Dim strEnvelope As String

        Dim URL As String = dadosConfigurador.UrlWebService

        Dim resposta As String = String.Empty

        Dim nomeArquivoAssinado = Path.GetFileName(pathArquivoAssinado)
        Dim pathRetorno = PATH_Respostas & nomeArquivoAssinado
        Dim textoRetornoWs As String = String.Empty
        Try
            xmlEnvio.Load(pathArquivoAssinado)

            ServicePointManager.Expect100Continue = False
            ' These ServicePointManager settings are process-wide. The callback accepts a server
            ' certificate only when there are no SSL policy errors, and TLS 1.2 is forced.
            ServicePointManager.ServerCertificateValidationCallback = Function(ByVal s As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) policyErrors = SslPolicyErrors.None
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            strEnvelope = String.Empty
            strEnvelope &= "<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:ws=""http://ws.integracao.nfsd.desenvolve/"">"
            strEnvelope &= "<soapenv:Body>"
            strEnvelope &= $"<ws:{metodo}>"
            ' The signed XML is sent as escaped text inside the xml element, not as nested markup.
            ' The ampersand is replaced first so the entities produced for angle brackets are not
            ' escaped again; "<a>&" becomes "&lt;a&gt;&amp;".
            strEnvelope &= $"<xml>{xmlEnvio.OuterXml.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")}</xml>"
            strEnvelope &= $"</ws:{metodo}>"
            strEnvelope &= "</soapenv:Body>"
            strEnvelope &= "</soapenv:Envelope>"

            Dim retorno = RequisicaoWebServiceRestSharp(servico, "", URL, strEnvelope, resposta, certificado, True, Nothing, True, False, False, False, Nothing, "")

            If Not retorno Then
                Throw New Exception("Falha ao realizar requisição.")
            End If

            If Not String.IsNullOrWhiteSpace(textoRetornoWs) Then Throw New Exception(textoRetornoWs)

            ' An empty reply means nothing can be saved or parsed, so the user sees likely network
            ' causes and False is returned.
            If String.IsNullOrWhiteSpace(resposta) Then

                MsgBox($"Não houve resposta do Web Service, possíveis problemas:{vbCrLf}" & "- Bloqueio por Proxy ou Firewall;" & vbCrLf & "- Problemas com a conexão;" & vbCrLf & "- Problemas com o Web Service;", vbCritical + vbOKOnly, "Informação")
                Return False

            End If

            ' The reply keeps the signed file's name, so "lote.xml" is saved as PATH_Respostas &
            ' "lote.xml".
            Dim xmlRetorno As New XmlDocument
            xmlRetorno.LoadXml(resposta)
            xmlRetorno.Save(pathRetorno)

        Catch ex As Exception
            ' When the reply exists but cannot be loaded or saved as XML, GravarRetornoWsXmlPadrao
            ' writes it using the ABRASF message element names, and the call still counts as
            ' successful.
            If Not String.IsNullOrWhiteSpace(resposta) Then
                'Caso o xml do retorno esteja com problema, vamos acertar para salvar pelo byte []
                GravarRetornoWsXmlPadrao(servico, resposta, pathRetorno, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            Else
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & CInt(servico)), vbCritical + vbOKOnly, "Erro")
                Return False
            End If
        End Try

        Return True
    End Function

#End Region

    ''' <summary>
    ''' Thin wrapper over the ABRASF 2.0 response parser, which reads the saved reply file for the
    ''' given service and optional RPS or NFS-e filters.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
        Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, False)
    End Function

    ''' <summary>
    ''' Supplies the SOAP operation element placed inside the envelope body. Any service not listed
    ''' here yields an empty string.
    ''' </summary>
    Public Shared Function ObtemNomeMetodoWebService(servico As Enumeradores.Servicos) As String

        Select Case servico
            Case Enumeradores.Servicos.EnviarLoteRps
                Return "enviarLoteRpsEnvio"
            Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                Return "enviarLoteRpsSincronoEnvio"
            Case Enumeradores.Servicos.ConsultarLoteRps
                Return "consultarLoteRpsEnvio"
            Case Enumeradores.Servicos.ConsultarNfsePorRps
                Return "consultarNfseRpsEnvio"
            Case Enumeradores.Servicos.CancelarNfse
                Return "cancelarNfseEnvio"
            Case Else
                Return String.Empty
        End Select
    End Function


End Class
End Namespace
