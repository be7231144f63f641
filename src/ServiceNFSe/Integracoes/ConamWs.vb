' Builds, sends and interprets NFS-e requests for a fixed set of city web services: RPS batch
' submission, protocol status and note queries, and cancellation. Cities listed in
' NaoUtilizaReferenciaWeb get their request XML written with XmlTextWriter and posted as a
' hand-built SOAP envelope; the four other cities go through generated proxy classes per city and
' environment, filled by late binding. The request builders (GerarXml, ConsultarLoteRps,
' CancelarNfse) save a file and return its path. TransmitirServicos posts that file and saves the
' reply under PATH_Respostas, and ProcessarRespostas turns the reply into a DataTable and updates
' the database. Every step reads the shared globals in Funcoes (company, configurator, batch
' number, protocol, series).
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Web.Services.Protocols
Imports System.Xml
Imports EASendMail
Imports Inside.Service
Imports Microsoft.VisualBasic
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports System.Net.Http.Headers

Namespace Integracoes
    ''' <summary>
    ''' Every member is Shared and the class holds no fields. All state that crosses calls lives in
    ''' Funcoes: dadosEmpresa.Cidade picks the branch, dadosConfigurador supplies URL, credentials
    ''' and options, and vNUMEROLOTE, vPROTOCOLO and vSERIE tie a send to its later queries.
    ''' </summary>
    Public Class ConamWs

#Region "Envio RPS (E1)"

        ''' <summary>
        ''' Writes the RPS batch request for lista to path. Cities without web references are
        ''' delegated to MontarXmlEnvioSemReferencia. The four proxy cities build a typed
        ''' Sdt_ProcessarpsIn from their production (_P) namespace and serialize it. A city matching
        ''' no branch leaves path unwritten.
        ''' </summary>
        Private Shared Sub MontarXml(ByVal lista As List(Of Models.NotaDados), ByVal path As String, ByVal monitoramentoPrestadoNoEnderecoPrestador As Boolean)

            ' This check must come first: the cities it matches have no proxy types, so none of
            ' the branches below would write anything for them.
            If NaoUtilizaReferenciaWeb() Then
                MontarXmlEnvioSemReferencia(lista, path, monitoramentoPrestadoNoEnderecoPrestador)
                Exit Sub
            End If

            Dim doc As New XmlDocument

            ' The city branches differ only in the namespace of the types they create.
            ' AdicionaEnvioLoteRps receives them as Object and fills them by late binding, so the
            ' same filling code serves every city.
            If Funcoes.dadosEmpresa.Cidade = "TABOAO DA SERRA" Then
                Dim rpsIn As New CONAM_TaboaoSerra_P.Sdt_ProcessarpsIn
                ' VB array bounds are upper indexes, so this array has lista.Count + 1 slots.
                ' AdicionaEnvioLoteRps fills slots 0 to Count - 1 in list order.
                Dim rpsInSdtrpsReg20Item(lista.Count) As CONAM_TaboaoSerra_P.Sdt_ProcessarpsInSDTRPSReg20Item
                ' Only the element type of this one-slot array is used. AdicionaEnvioLoteRps
                ' replaces it per note with an array sized to that note's withheld taxes.
                Dim rpsInSdtrpsReg20ItemReg30Item(0) As CONAM_TaboaoSerra_P.Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item

                ' Each New instance here is a prototype. AdicionaEnvioLoteRps creates fresh Reg20
                ' and Reg30 objects from their runtime types through Activator, and it fills the
                ' login, SDTRPS and Reg90 instances directly.
                AdicionaEnvioLoteRps(lista, rpsIn, New CONAM_TaboaoSerra_P.Sdt_ProcessarpsInLogin,
                                     New CONAM_TaboaoSerra_P.Sdt_ProcessarpsInSDTRPS,
                                     New CONAM_TaboaoSerra_P.Sdt_ProcessarpsInSDTRPSReg20Item, rpsInSdtrpsReg20Item,
                                     New CONAM_TaboaoSerra_P.Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item, rpsInSdtrpsReg20ItemReg30Item,
                                     New CONAM_TaboaoSerra_P.Sdt_ProcessarpsInSDTRPSReg90, monitoramentoPrestadoNoEnderecoPrestador)

                ' The typed object is serialized to text and re-parsed so that doc.Save writes an
                ' ordinary XML file, which TransmitirServicos can later load and deserialize
                ' again.
                doc.LoadXml(Funcoes.transformarObject_em_stringXML(rpsIn))
                doc.Save(path)

            ElseIf Funcoes.dadosEmpresa.Cidade.Equals("MAIRIPORA") Then
                Dim rpsIn As New CONAM_Mairipora_P.Sdt_ProcessarpsIn
                Dim rpsInSdtrpsReg20Item(lista.Count) As CONAM_Mairipora_P.Sdt_ProcessarpsInSDTRPSReg20Item
                Dim rpsInSdtrpsReg20ItemReg30Item(0) As CONAM_Mairipora_P.Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item

                AdicionaEnvioLoteRps(lista, rpsIn, New CONAM_Mairipora_P.Sdt_ProcessarpsInLogin,
                                     New CONAM_Mairipora_P.Sdt_ProcessarpsInSDTRPS,
                                     New CONAM_Mairipora_P.Sdt_ProcessarpsInSDTRPSReg20Item, rpsInSdtrpsReg20Item,
                                     New CONAM_Mairipora_P.Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item, rpsInSdtrpsReg20ItemReg30Item,
                                     New CONAM_Mairipora_P.Sdt_ProcessarpsInSDTRPSReg90, monitoramentoPrestadoNoEnderecoPrestador)

                doc.LoadXml(Funcoes.transformarObject_em_stringXML(rpsIn))
                doc.Save(path)

            ElseIf Funcoes.dadosEmpresa.Cidade.Equals("ITAPEVA") Then
                Dim rpsIn As New CONAM_Itapeva_P.Sdt_ProcessarpsIn
                Dim rpsInSdtrpsReg20Item(lista.Count) As CONAM_Itapeva_P.Sdt_ProcessarpsInSDTRPSReg20Item
                Dim rpsInSdtrpsReg20ItemReg30Item(0) As CONAM_Itapeva_P.Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item

                AdicionaEnvioLoteRps(lista, rpsIn, New CONAM_Itapeva_P.Sdt_ProcessarpsInLogin,
                                     New CONAM_Itapeva_P.Sdt_ProcessarpsInSDTRPS,
                                     New CONAM_Itapeva_P.Sdt_ProcessarpsInSDTRPSReg20Item, rpsInSdtrpsReg20Item,
                                     New CONAM_Itapeva_P.Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item, rpsInSdtrpsReg20ItemReg30Item,
                                     New CONAM_Itapeva_P.Sdt_ProcessarpsInSDTRPSReg90, monitoramentoPrestadoNoEnderecoPrestador)

                doc.LoadXml(Funcoes.transformarObject_em_stringXML(rpsIn))
                doc.Save(path)

            ElseIf Funcoes.dadosEmpresa.Cidade.Equals("BRAGANCA PAULISTA") Then
                Dim rpsIn As New CONAM_BragancaPaulista_P.Sdt_ProcessarpsIn
                Dim rpsInSdtrpsReg20Item(lista.Count) As CONAM_BragancaPaulista_P.Sdt_ProcessarpsInSDTRPSReg20Item
                Dim rpsInSdtrpsReg20ItemReg30Item(0) As CONAM_BragancaPaulista_P.Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item

                AdicionaEnvioLoteRps(lista, rpsIn, New CONAM_BragancaPaulista_P.Sdt_ProcessarpsInLogin,
                                     New CONAM_BragancaPaulista_P.Sdt_ProcessarpsInSDTRPS,
                                     New CONAM_BragancaPaulista_P.Sdt_ProcessarpsInSDTRPSReg20Item, rpsInSdtrpsReg20Item,
                                     New CONAM_BragancaPaulista_P.Sdt_ProcessarpsInSDTRPSReg20ItemReg30Item, rpsInSdtrpsReg20ItemReg30Item,
                                     New CONAM_BragancaPaulista_P.Sdt_ProcessarpsInSDTRPSReg90, monitoramentoPrestadoNoEnderecoPrestador)

                doc.LoadXml(Funcoes.transformarObject_em_stringXML(rpsIn))
                doc.Save(path)

            End If

        End Sub

        ''' <summary>
        ''' Returns the path of the batch request file, or an empty string when any step throws. As
        ''' a side effect it also writes one single-RPS XML per note through Funcoes.GravarXmlRps
        ''' and deletes each temporary file afterwards.
        ''' </summary>
        Public Shared Function GerarXml(ByVal listaNotas As List(Of Models.NotaDados), monitoramentoPrestadoNoEnderecoPrestador As Boolean) As String
            ' The path is derived from the global batch number, first and last note, series and
            ' company. Because of this, those globals must describe listaNotas before the call.
            Dim caminho As String = Funcoes.RetornaPathPorServico(Servicos.EnviarLoteRps, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)

            Try
                ' A request from an earlier run under the same name is removed so the new file
                ' cannot be confused with it.
                If System.IO.File.Exists(caminho) Then
                    System.IO.File.Delete(caminho)
                End If

                ' The proxy-city builder rewrites DiscriminacaoServico on the caller's NotaDados
                ' objects: it rebuilds the item list, appends the due date and trims the trailing
                ' "\\". The snapshot is taken before that happens.
                Dim descricoesOriginais As List(Of String) = listaNotas.Select(Function(n) n.DiscriminacaoServico).ToList()
                ' The batch file is written first, using the full list. After this call the notes
                ' carry already-rewritten descriptions.
                MontarXml(listaNotas, caminho, monitoramentoPrestadoNoEnderecoPrestador)

                listaNotas.ForEach(
                    Sub(x)
                        ' Each per-RPS file is named after the note's number and series in the
                        ' application folder. Two notes with the same number and series would
                        ' share a temporary name, but they are processed one after the other.
                        Dim pathTemp As String = String.Format("{0}\TempConamWs{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                        ' Restoring the original text before the single-note build keeps the
                        ' rewrite from running twice. Without it, the due date would be appended
                        ' again to a description that already contains it.
                        x.DiscriminacaoServico = descricoesOriginais(listaNotas.IndexOf(x))
                        ' The same builder runs with a one-element list, so each stored XML has
                        ' its own Reg90 totals covering only that RPS.
                        MontarXml(New List(Of Models.NotaDados)(New Models.NotaDados() {x}), pathTemp, monitoramentoPrestadoNoEnderecoPrestador)
                        ' The single-RPS XML is stored against company, batch, RPS number and
                        ' series. The temporary file is deleted only after this call returns.
                        Funcoes.GravarXmlRps(pathTemp, CInt(Funcoes.dadosEmpresa.CodEmpresa), Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                        File.Delete(pathTemp)
                    End Sub)

            Catch ex As Exception
                ' An empty path is the failure signal the caller sees. The exception detail is
                ' shown only in the message box.
                caminho = String.Empty
                MsgBox(Funcoes.GetExceptionInfo(ex, "ConamWs.GerarXml()"), MsgBoxStyle.Information, "Atenção")
            End Try

            Return caminho
        End Function

        ''' <summary>
        ''' Posts the request file at pathArquivoAssinado for the given service and saves the reply
        ''' as PATH_Respostas plus the same file name. It returns True when a reply was stored.
        ''' numeroRps is used only for cancellations on the no-reference path, and it defaults to 0.
        ''' </summary>
        Public Shared Function TransmitirServicos(ByVal servico As Servicos, ByVal pathArquivoAssinado As String, Optional ByVal certificado As X509Certificate = Nothing, Optional numeroRps As Integer = Nothing) As Boolean
            Dim retorno As String = String.Empty
            Dim doc As New XmlDocument
            ' Reusing the request file name ties each reply to its request. ProcessarRespostas is
            ' later pointed at this file.
            Dim pathRetorno As String = Funcoes.PATH_Respostas + Path.GetFileName(pathArquivoAssinado)

            Try
                doc.Load(pathArquivoAssinado)

                ' Cities without web references skip every proxy branch below. They also return
                ' from inside this block, so the empty-reply check further down never applies to
                ' them.
                If NaoUtilizaReferenciaWeb() Then
                    Dim acao As String = ""
                    ' Only four services map to a SOAP operation name. EnviarLoteRpsSincrono and
                    ' GerarNfse leave acao empty, which produces an element named "ws_nfe." and an
                    ' action of "NFeaction/AWS_NFE.".
                    Select Case servico
                        Case Servicos.EnviarLoteRps
                            acao = "PROCESSARPS"
                        Case Servicos.ConsultarSituacao
                            acao = "CONSULTAPROTOCOLO"
                        Case Servicos.ConsultarLoteRps
                            acao = "CONSULTANOTASPROTOCOLO"
                        Case Servicos.CancelarNfse
                            acao = "CANCELANOTAELETRONICA"
                        Case Servicos.EnviarLoteRpsSincrono
                        Case Servicos.GerarNfse
                    End Select

                    ' The request document is embedded as the operation's child. doc.FirstChild is
                    ' the XML declaration written by WriteStartDocument, and it is removed by text
                    ' replacement because a declaration cannot appear inside the envelope.
                    Dim xmlSoap = $"<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                                         <Body>
                                             <ws_nfe.{acao} xmlns=""NFe"">
                                                {doc.OuterXml.Replace(doc.FirstChild.OuterXml, "")}
                                             </ws_nfe.{acao}>
                                         </Body>
                                     </Envelope>"

                    ' The SOAPAction header repeats the operation name in the form the service
                    ' expects, for example "NFeaction/AWS_NFE.PROCESSARPS" for a batch send.
                    Dim requestAction As String = $"NFeaction/AWS_NFE.{acao}"

                    ' The configured URL may point at the WSDL. The query suffix is stripped
                    ' because the post goes to the endpoint itself.
                    Dim requestUri As String = Funcoes.dadosConfigurador.UrlWebService.Replace("?wsdl", "")
                    ' The reply body is written into retorno through the ByRef argument. The
                    ' certificate is passed only when the caller supplied one.
                    If (Funcoes.RequisicaoWebServiceRestSharp(servico, requestAction, requestUri, xmlSoap, retorno, certificado, True, Text.Encoding.UTF8, True, False, True, True, Nothing, "")) Then

                        ' Only a successful post replaces doc with the reply and saves it to
                        ' pathRetorno. A failed post saves nothing and returns False.
                        doc.LoadXml(retorno)
                        doc.Save(pathRetorno)

                    Else
                        Return False
                    End If

                    ' The phrase check reads doc, which holds the reply saved above.
                    If (servico.Equals(Servicos.CancelarNfse)) Then
                        ' After a confirmed or repeated cancellation,
                        ' RegistraSequenciaRpsCancelada sends a separate RPC-type batch for the
                        ' same RPS number using the reply text in doc.
                        RegistraSequenciaRpsCancelada(doc.OuterXml, numeroRps)
                    End If

                    ' This branch returns True once the post succeeded. The outcome is read later
                    ' from the saved reply file.
                    Return True
                End If

                ' Proxy cities reuse the same request file. Its text is deserialized into the
                ' input class of whichever proxy is chosen, so a file built from _P types is also
                ' read into _H types in homologation.
                Dim xml As String = doc.OuterXml
                Dim url As String = Funcoes.dadosConfigurador.UrlWebService
                Dim obj As Object = Nothing

                ' Each city has its own homologation (_H) and production (_P) proxy. Each branch
                ' sets URL, optional client certificate, timeout and proxy settings, then
                ' dispatches on the service.
                If Funcoes.dadosEmpresa.Cidade = "TABOAO DA SERRA" Then

                    ' AmbienteProducao selects the namespace. The URL comes from configuration in
                    ' both cases, so the configured address decides which server is actually
                    ' called.
                    If Not Funcoes.dadosConfigurador.AmbienteProducao Then
                        Dim wsHomol As New CONAM_TaboaoSerra_H.ws_nfe
                        wsHomol.Url = url
                        If certificado IsNot Nothing Then wsHomol.ClientCertificates.Add(certificado)
                        wsHomol.Timeout = Funcoes.dadosConfigurador.Timeout
                        ' Proxy settings are applied after URL and certificate, just before the
                        ' call. Every branch below follows the same order.
                        Funcoes.ConfigurarPROXY(wsHomol)

                        ' Every service follows one pattern: deserialize xml into the proxy's
                        ' input type, call the matching operation, and serialize the typed reply
                        ' back to text. Any service not listed leaves retorno empty.
                        If servico = Servicos.EnviarLoteRps Then
                            Dim locObj As New CONAM_TaboaoSerra_H.Sdt_ProcessarpsIn
                            obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                            retorno = Funcoes.transformarObject_em_stringXML(wsHomol.PROCESSARPS(obj))
                        ElseIf servico = Servicos.ConsultarSituacao Then
                            Dim locObj As New CONAM_TaboaoSerra_H.SDT_ConsultaProtocoloIn
                            obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                            retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CONSULTAPROTOCOLO(obj))
                        ElseIf servico = Servicos.ConsultarLoteRps Then
                            Dim locObj As New CONAM_TaboaoSerra_H.SDT_ConsultaProtocoloIn
                            obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                            retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CONSULTANOTASPROTOCOLO(obj))
                        ElseIf servico = Servicos.CancelarNfse Then
                            Dim locObj As New CONAM_TaboaoSerra_H.Sdt_CancelaNFE
                            obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                            retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CANCELANOTAELETRONICA(obj))
                        End If

                    Else

                        ' The production proxy is disposed at the end of the block. retorno
                        ' already holds the reply text by then, so nothing later depends on the
                        ' proxy.
                        Using wsProducao As New CONAM_TaboaoSerra_P.ws_nfe
                            wsProducao.Url = url
                            If certificado IsNot Nothing Then wsProducao.ClientCertificates.Add(certificado)
                            wsProducao.Timeout = Funcoes.dadosConfigurador.Timeout
                            Funcoes.ConfigurarPROXY(wsProducao)

                            If servico = Servicos.EnviarLoteRps Then
                                Dim locObj As New CONAM_TaboaoSerra_P.Sdt_ProcessarpsIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.PROCESSARPS(obj))
                            ElseIf servico = Servicos.ConsultarSituacao Then
                                Dim locObj As New CONAM_TaboaoSerra_P.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CONSULTAPROTOCOLO(obj))
                            ElseIf servico = Servicos.ConsultarLoteRps Then
                                Dim locObj As New CONAM_TaboaoSerra_P.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CONSULTANOTASPROTOCOLO(obj))
                            ElseIf servico = Servicos.CancelarNfse Then
                                Dim locObj As New CONAM_TaboaoSerra_P.Sdt_CancelaNFE
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CANCELANOTAELETRONICA(obj))
                            End If

                        End Using
                    End If

                ElseIf Funcoes.dadosEmpresa.Cidade.Equals("MAIRIPORA") Then

                    ' The Mairiporã branch repeats the Taboão da Serra pattern with its own
                    ' namespaces.
                    If Not Funcoes.dadosConfigurador.AmbienteProducao Then
                        Dim wsHomol As New CONAM_Mairipora_H.ws_nfe
                        wsHomol.Url = url
                        If certificado IsNot Nothing Then wsHomol.ClientCertificates.Add(certificado)
                        wsHomol.Timeout = Funcoes.dadosConfigurador.Timeout
                        Funcoes.ConfigurarPROXY(wsHomol)

                        If servico = Servicos.EnviarLoteRps Then
                            Dim locObj As New CONAM_Mairipora_H.Sdt_ProcessarpsIn
                            obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                            retorno = Funcoes.transformarObject_em_stringXML(wsHomol.PROCESSARPS(obj))
                        ElseIf servico = Servicos.ConsultarSituacao Then
                            Dim locObj As New CONAM_Mairipora_H.SDT_ConsultaProtocoloIn
                            obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                            retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CONSULTAPROTOCOLO(obj))
                        ElseIf servico = Servicos.ConsultarLoteRps Then
                            Dim locObj As New CONAM_Mairipora_H.SDT_ConsultaProtocoloIn
                            obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                            retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CONSULTANOTASPROTOCOLO(obj))
                        ElseIf servico = Servicos.CancelarNfse Then
                            Dim locObj As New CONAM_Mairipora_H.Sdt_CancelaNFE
                            obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                            retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CANCELANOTAELETRONICA(obj))
                        End If

                    Else
                        Using wsProducao As New CONAM_Mairipora_P.ws_nfe
                            wsProducao.Url = url
                            If certificado IsNot Nothing Then wsProducao.ClientCertificates.Add(certificado)
                            wsProducao.Timeout = Funcoes.dadosConfigurador.Timeout
                            Funcoes.ConfigurarPROXY(wsProducao)

                            If servico = Servicos.EnviarLoteRps Then
                                Dim locObj As New CONAM_Mairipora_P.Sdt_ProcessarpsIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.PROCESSARPS(obj))
                            ElseIf servico = Servicos.ConsultarSituacao Then
                                Dim locObj As New CONAM_Mairipora_P.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CONSULTAPROTOCOLO(obj))
                            ElseIf servico = Servicos.ConsultarLoteRps Then
                                Dim locObj As New CONAM_Mairipora_P.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CONSULTANOTASPROTOCOLO(obj))
                            ElseIf servico = Servicos.CancelarNfse Then
                                Dim locObj As New CONAM_Mairipora_P.Sdt_CancelaNFE
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CANCELANOTAELETRONICA(obj))
                            End If

                        End Using
                    End If

                ElseIf Funcoes.dadosEmpresa.Cidade.Equals("ITAPEVA") Then

                    ' The Itapeva branch repeats the same pattern and wraps both proxies in Using.
                    If Not Funcoes.dadosConfigurador.AmbienteProducao Then
                        Using wsHomol As New CONAM_Itapeva_H.ws_nfe
                            wsHomol.Url = url
                            If certificado IsNot Nothing Then wsHomol.ClientCertificates.Add(certificado)
                            wsHomol.Timeout = Funcoes.dadosConfigurador.Timeout
                            Funcoes.ConfigurarPROXY(wsHomol)

                            If servico = Servicos.EnviarLoteRps Then
                                Dim locObj As New CONAM_Itapeva_H.Sdt_ProcessarpsIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsHomol.PROCESSARPS(obj))
                            ElseIf servico = Servicos.ConsultarSituacao Then
                                Dim locObj As New CONAM_Itapeva_H.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CONSULTAPROTOCOLO(obj))
                            ElseIf servico = Servicos.ConsultarLoteRps Then
                                Dim locObj As New CONAM_Itapeva_H.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CONSULTANOTASPROTOCOLO(obj))
                            ElseIf servico = Servicos.CancelarNfse Then
                                Dim locObj As New CONAM_Itapeva_H.Sdt_CancelaNFE
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CANCELANOTAELETRONICA(obj))
                            End If

                        End Using
                    Else


                        Using wsProducao As New CONAM_Itapeva_P.ws_nfe
                            wsProducao.Url = url
                            If certificado IsNot Nothing Then wsProducao.ClientCertificates.Add(certificado)
                            wsProducao.Timeout = Funcoes.dadosConfigurador.Timeout
                            Funcoes.ConfigurarPROXY(wsProducao)

                            If servico = Servicos.EnviarLoteRps Then
                                Dim locObj As New CONAM_Itapeva_P.Sdt_ProcessarpsIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.PROCESSARPS(obj))
                            ElseIf servico = Servicos.ConsultarSituacao Then
                                Dim locObj As New CONAM_Itapeva_P.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CONSULTAPROTOCOLO(obj))
                            ElseIf servico = Servicos.ConsultarLoteRps Then
                                Dim locObj As New CONAM_Itapeva_P.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CONSULTANOTASPROTOCOLO(obj))
                            ElseIf servico = Servicos.CancelarNfse Then
                                Dim locObj As New CONAM_Itapeva_P.Sdt_CancelaNFE
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CANCELANOTAELETRONICA(obj))
                            End If

                        End Using
                    End If

                ElseIf Funcoes.dadosEmpresa.Cidade.Equals("BRAGANCA PAULISTA") Then

                    ' The Bragança Paulista branch repeats the same pattern and wraps both proxies
                    ' in Using.
                    If Not Funcoes.dadosConfigurador.AmbienteProducao Then
                        Using wsHomol As New CONAM_BragancaPaulista_H.ws_nfe
                            wsHomol.Url = url
                            If certificado IsNot Nothing Then wsHomol.ClientCertificates.Add(certificado)
                            wsHomol.Timeout = Funcoes.dadosConfigurador.Timeout
                            Funcoes.ConfigurarPROXY(wsHomol)

                            If servico = Servicos.EnviarLoteRps Then
                                Dim locObj As New CONAM_BragancaPaulista_H.Sdt_ProcessarpsIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsHomol.PROCESSARPS(obj))
                            ElseIf servico = Servicos.ConsultarSituacao Then
                                Dim locObj As New CONAM_BragancaPaulista_H.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CONSULTAPROTOCOLO(obj))
                            ElseIf servico = Servicos.ConsultarLoteRps Then
                                Dim locObj As New CONAM_BragancaPaulista_H.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CONSULTANOTASPROTOCOLO(obj))
                            ElseIf servico = Servicos.CancelarNfse Then
                                Dim locObj As New CONAM_BragancaPaulista_H.Sdt_CancelaNFE
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsHomol.CANCELANOTAELETRONICA(obj))
                            End If

                        End Using
                    Else
                        Using wsProducao As New CONAM_BragancaPaulista_P.ws_nfe
                            wsProducao.Url = url
                            If certificado IsNot Nothing Then wsProducao.ClientCertificates.Add(certificado)
                            wsProducao.Timeout = Funcoes.dadosConfigurador.Timeout
                            Funcoes.ConfigurarPROXY(wsProducao)

                            If servico = Servicos.EnviarLoteRps Then
                                Dim locObj As New CONAM_BragancaPaulista_P.Sdt_ProcessarpsIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.PROCESSARPS(obj))
                            ElseIf servico = Servicos.ConsultarSituacao Then
                                Dim locObj As New CONAM_BragancaPaulista_P.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CONSULTAPROTOCOLO(obj))
                            ElseIf servico = Servicos.ConsultarLoteRps Then
                                Dim locObj As New CONAM_BragancaPaulista_P.SDT_ConsultaProtocoloIn
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CONSULTANOTASPROTOCOLO(obj))
                            ElseIf servico = Servicos.CancelarNfse Then
                                Dim locObj As New CONAM_BragancaPaulista_P.Sdt_CancelaNFE
                                obj = Funcoes.TransformarStringXML_Em_OBJ(xml, locObj.GetType)
                                retorno = Funcoes.transformarObject_em_stringXML(wsProducao.CANCELANOTAELETRONICA(obj))
                            End If

                        End Using
                    End If

                End If

                ' An empty reply also covers a city that matched none of the branches above or a
                ' service with no operation: nothing was called, so the user sees the no-response
                ' message and gets False.
                If String.IsNullOrWhiteSpace(retorno) Then
                    MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbNewLine &
                           "- Bloqueio por Proxy ou FireWall;" & vbNewLine &
                           "- Problemas com a conexão;" & vbNewLine &
                           "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")
                    Return False
                Else
                    ' Parsing through XmlDocument before saving means a reply that is not
                    ' well-formed throws here, and the Catch then handles the raw text instead.
                    Dim docRet As New XmlDocument
                    docRet.LoadXml(retorno)
                    docRet.Save(pathRetorno)
                End If

                Return True
            Catch ex As Exception
                ' When reply text exists but could not be parsed or saved,
                ' GravarRetornoWsXmlPadrao writes it to pathRetorno and the call still counts as
                ' transmitted. The names passed to it are the element names used when reading
                ' messages.
                If Not String.IsNullOrWhiteSpace(retorno) Then
                    Funcoes.GravarRetornoWsXmlPadrao(servico, retorno, pathRetorno, "Message", "Description", "ListaMensagemRetorno")
                    Return True
                Else
                    ' Only a failure with no reply text ends the pending SQL transaction and
                    ' reports False.
                    finalizarSqlTransaction()
                    MsgBox(GetExceptionInfo(ex, "ConamWs.TransmitirServicos()"), MsgBoxStyle.Information, "Atenção")
                    Return False
                End If
            End Try

        End Function

        ''' <summary>
        ''' Reads a saved reply file into a DataSet and returns a DataTable whose columns depend on
        ''' the service and outcome. Along the way it updates the batch record, the RPS table or the
        ''' cancellation state. Any exception is shown in a message box, and the rows added so far
        ''' are returned.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As Long = 0, Optional numeroNfse As Long = 0) As DataTable
            ' Columns are added on demand, so callers should check for a column before reading it.
            ' An unrecognized reply yields a table with no columns and no rows.
            Using dtError As New DataTable

                Try
                    Dim ds As New DataSet
                    Dim dtRow As DataRow = Nothing
                    Dim xrt As XmlTextReader = New XmlTextReader(arquivoResposta)
                    xrt.WhitespaceHandling = WhitespaceHandling.None

                    Dim vCODCODIGO As String = ""
                    Dim vCODTIPO As String = ""
                    Dim vCODDESCR As String = ""
                    Dim vCODLIN As String = ""
                    Dim vERRORS As String = ""
                    Dim vRETORNO As String = ""
                    Dim vSITUACAO As String = ""

                    ' DataSet.ReadXml infers one table per repeating or nested element. Each reply
                    ' type is therefore recognized by the presence of its root element as a table
                    ' name.
                    ds.ReadXml(arquivoResposta)

                    ' Only a "false" outcome sets a situation for the send reply. A "true" outcome
                    ' is handled below through the protocol it returns.
                    If ds.Tables.Contains("Sdt_ProcessarpsOut") Then
                        vRETORNO = retornarCampoXml(ds, "Sdt_ProcessarpsOut", 0, "Retorno")

                        ' The outcome is compared as text, so the service must answer with
                        ' lowercase "true" or "false". Any other value falls through to the Select
                        ' without matching either branch.
                        If vRETORNO = "false" Then
                            vSITUACAO = "Processado com Erro"
                        End If

                    End If

                    ' PrtXSts is the processing status code. Codes 1 to 5 become readable text,
                    ' and 3 and 4 both count as an error. Any other code passes through unchanged
                    ' and is stored as the batch situation.
                    If ds.Tables.Contains("SDT_ConsultaProtocoloOut") Then

                        vRETORNO = retornarCampoXml(ds, "SDT_ConsultaProtocoloOut", 0, "Retorno")
                        vSITUACAO = retornarCampoXml(ds, "SDT_ConsultaProtocoloOut", 0, "PrtXSts")
                        If vSITUACAO = "1" Then vSITUACAO = "Aguardando Processamento"
                        If vSITUACAO = "2" Then vSITUACAO = "Em Processamento"
                        If vSITUACAO = "3" Then vSITUACAO = "Processado com Erro"
                        If vSITUACAO = "4" Then vSITUACAO = "Processado com Erro"
                        If vSITUACAO = "5" Then vSITUACAO = "NFS-e Gerada"

                    End If

                    ' The notes-by-protocol and cancellation replies carry only the outcome flag
                    ' at this level. Their details are read later from Reg20Item or Message.
                    If ds.Tables.Contains("SDT_ConsultaNotasProtocoloOut") Then
                        vRETORNO = retornarCampoXml(ds, "SDT_ConsultaNotasProtocoloOut", 0, "Retorno")
                    End If

                    If ds.Tables.Contains("Sdt_RetornoCancelaNFE") Then
                        vRETORNO = retornarCampoXml(ds, "Sdt_RetornoCancelaNFE", 0, "Retorno")
                    End If

                    ' If several reply tables were present, the last one checked wins, because
                    ' each check overwrites vRETORNO.
                    If vRETORNO = "false" Then

                        ' The Message table must exist on an error reply; if it is missing, the
                        ' exception goes to the Catch. Each message produces one row.
                        For i = 0 To ds.Tables("Message").Rows.Count - 1

                            ' The optional columns are checked at table level. When a column is
                            ' absent, its variable keeps the empty value for every row.
                            If ds.Tables("Message").Columns.Contains("Id") Then
                                vCODCODIGO = retornarCampoXml(ds, "Message", i, "Id")
                            End If

                            If ds.Tables("Message").Columns.Contains("Type") Then
                                vCODTIPO = retornarCampoXml(ds, "Message", i, "Type")
                            End If

                            If ds.Tables("Message").Columns.Contains("Description") Then
                                vCODDESCR = retornarCampoXml(ds, "Message", i, "Description")
                            End If

                            If ds.Tables("Message").Columns.Contains("LinErr") Then
                                vCODLIN = retornarCampoXml(ds, "Message", i, "LinErr")
                            End If

                            ' Each message appends "Id: Type|Description|LinErr;" and skips empty
                            ' parts. For example, Id "10", Type "Erro", Description "Falha" and no
                            ' line gives "10: Erro|Falha|".
                            vERRORS = vERRORS & If(String.IsNullOrEmpty(vCODCODIGO), "", vCODCODIGO & ": ") & If(String.IsNullOrEmpty(vCODTIPO), "", vCODTIPO & "|") & If(String.IsNullOrEmpty(vCODDESCR), "", vCODDESCR & "|") & If(String.IsNullOrEmpty(vCODLIN), "", vCODLIN & ";")

                            dtRow = dtError.NewRow

                            ' The column checks sit inside the loop, but they add each column only
                            ' once, before the first row is filled.
                            If Not dtError.Columns.Contains("NumeroLote") Then
                                dtError.Columns.Add("NumeroLote", GetType(String))
                            End If
                            If Not dtError.Columns.Contains("Situacao") Then
                                dtError.Columns.Add("Situacao", GetType(String))
                            End If

                            If Not dtError.Columns.Contains("CodigoErro") Then
                                dtError.Columns.Add("CodigoErro", GetType(String))
                            End If
                            If Not dtError.Columns.Contains("TipoErro") Then
                                dtError.Columns.Add("TipoErro", GetType(String))
                            End If
                            If Not dtError.Columns.Contains("DescricaoErro") Then
                                dtError.Columns.Add("DescricaoErro", GetType(String))
                            End If
                            If Not dtError.Columns.Contains("LinhaErro") Then
                                dtError.Columns.Add("LinhaErro", GetType(String))
                            End If

                            ' The batch number comes from the global that was set before the
                            ' query, not from the reply.
                            dtRow.Item("NumeroLote") = vNUMEROLOTE
                            dtRow.Item("Situacao") = "Processado com Erro"
                            dtRow.Item("CodigoErro") = vCODCODIGO
                            dtRow.Item("TipoErro") = vCODTIPO
                            dtRow.Item("DescricaoErro") = vCODDESCR
                            dtRow.Item("LinhaErro") = vCODLIN

                            If servico.Equals(Servicos.CancelarNfse) Then
                                ' vERRORS grows across messages, so the phrase is found at the
                                ' first message that contains it or at any later one. The method
                                ' then returns at once, with the rows gathered so far plus this
                                ' one.
                                If vERRORS.ToUpper.Contains("NOTA JÁ ESTÁ CANCELADA") Then

                                    ' A note that the service reports as already cancelled is
                                    ' marked cancelled locally as if the request had succeeded.
                                    AtualizarRpsCancelado(Now, numeroRps, numeroNfse, "", "")

                                    ' The blank situation sets this row apart from a real error
                                    ' row, so the caller can treat it as a success.
                                    dtRow.Item("Situacao") = String.Empty
                                    dtError.Rows.Add(dtRow)

                                    Return dtError
                                End If
                            End If

                            dtError.Rows.Add(dtRow)

                        Next

                        ' Cancellation errors do not touch the batch record. For other services
                        ' the last argument is False only for a send, so the update can tell the
                        ' send failure apart from a query failure.
                        If Not servico = Servicos.CancelarNfse Then
                            Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Now, Funcoes.vPROTOCOLO, "Processado com Erro", vERRORS, If(servico = Servicos.EnviarLoteRps, False, True))
                        End If

                        Return dtError

                    Else

                        ' This is reached for "true" and also for any other value. Each case adds
                        ' rows only on "true" and otherwise returns an empty table.
                        Select Case servico

                            Case Servicos.EnviarLoteRps

                                If vRETORNO = "true" Then

                                    ' The table name is spelled in a different case from the check
                                    ' above. DataSet table lookup ignores case when only one table
                                    ' matches, so this reads the same Sdt_ProcessarpsOut row.
                                    Funcoes.vPROTOCOLO = retornarCampoXml(ds, "Sdt_processarpsout", 0, "Protocolo")

                                    dtRow = dtError.NewRow

                                    If Not dtError.Columns.Contains("NumeroLote") Then
                                        dtError.Columns.Add("NumeroLote", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Situacao") Then
                                        dtError.Columns.Add("Situacao", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Protocolo") Then
                                        dtError.Columns.Add("Protocolo", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Mensagem") Then
                                        dtError.Columns.Add("Mensagem", GetType(String))
                                    End If

                                    dtRow.Item("NumeroLote") = Funcoes.vNUMEROLOTE
                                    dtRow.Item("Situacao") = "Enviado"
                                    dtRow.Item("Protocolo") = Funcoes.vPROTOCOLO
                                    ' Only the first message description is kept, and only when
                                    ' the Message table has that column.
                                    dtRow.Item("Mensagem") = If(ds.Tables("Message").Columns.Contains("Description"), retornarCampoXml(ds, "Message", 0, "Description"), "")
                                    dtError.Rows.Add(dtRow)

                                    ' The protocol is stored both in vPROTOCOLO and on the batch
                                    ' record. Later calls to ConsultarLoteRps use it.
                                    Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "Enviado", "")

                                End If

                                Return dtError

                            Case Servicos.ConsultarSituacao

                                ' A successful status query always yields exactly one row. The
                                ' batch record is updated with the translated situation text.
                                If vRETORNO = "true" Then

                                    If Not dtError.Columns.Contains("NumeroLote") Then
                                        dtError.Columns.Add("NumeroLote", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Situacao") Then
                                        dtError.Columns.Add("Situacao", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Primeiro RPS Processado") Then
                                        dtError.Columns.Add("Primeiro RPS Processado", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Último RPS Processado") Then
                                        dtError.Columns.Add("Último RPS Processado", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Início Processamento") Then
                                        dtError.Columns.Add("Início Processamento", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Final Processamento") Then
                                        dtError.Columns.Add("Final Processamento", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Primeira NFSe Processada") Then
                                        dtError.Columns.Add("Primeira NFSe Processada", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Última NFSe Processada") Then
                                        dtError.Columns.Add("Última NFSe Processada", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Mensagem") Then
                                        dtError.Columns.Add("Mensagem", GetType(String))
                                    End If

                                    dtRow = dtError.NewRow
                                    dtRow.Item("NumeroLote") = Funcoes.vNUMEROLOTE
                                    dtRow.Item("Situacao") = vSITUACAO
                                    ' The _1 and _2 fields are the first and last values of the
                                    ' processed RPS range and NFS-e range in the reply.
                                    dtRow.Item("Primeiro RPS Processado") = retornarCampoXml(ds, "SDT_ConsultaProtocoloOut", 0, "PrtCRps_1")
                                    dtRow.Item("Último RPS Processado") = retornarCampoXml(ds, "SDT_ConsultaProtocoloOut", 0, "PrtCRps_2")
                                    dtRow.Item("Início Processamento") = retornarCampoXml(ds, "SDT_ConsultaProtocoloOut", 0, "PrtLPrcIni")
                                    dtRow.Item("Final Processamento") = retornarCampoXml(ds, "SDT_ConsultaProtocoloOut", 0, "PrtLFinGrv")
                                    dtRow.Item("Primeira NFSe Processada") = retornarCampoXml(ds, "SDT_ConsultaProtocoloOut", 0, "PnfCNfe_1")
                                    dtRow.Item("Última NFSe Processada") = retornarCampoXml(ds, "SDT_ConsultaProtocoloOut", 0, "PnfCnfe_2")
                                    dtRow.Item("Mensagem") = If(ds.Tables("Message").Columns.Contains("Description"), retornarCampoXml(ds, "Message", 0, "Description"), "")
                                    dtError.Rows.Add(dtRow)

                                    If dtError.Rows.Count > 0 Then
                                        Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, vSITUACAO, "", True)
                                    End If

                                End If

                                Return dtError

                            Case Servicos.ConsultarLoteRps

                                ' Each Reg20Item in the reply is one generated note. With no
                                ' Reg20Item table, the columns exist but no rows are added and the
                                ' batch stays as it was.
                                If vRETORNO = "true" Then

                                    If Not dtError.Columns.Contains("NumeroLote") Then
                                        dtError.Columns.Add("NumeroLote", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("NumeroRPS") Then
                                        dtError.Columns.Add("NumeroRPS", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("DataEmissaoRPS") Then
                                        dtError.Columns.Add("DataEmissaoRPS", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("NumeroNFSe") Then
                                        dtError.Columns.Add("NumeroNFSe", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("SerieNFSe") Then
                                        dtError.Columns.Add("SerieNFSe", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("DataEmissaoNFSe") Then
                                        dtError.Columns.Add("DataEmissaoNFSe", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("CodigoVerificacao") Then
                                        dtError.Columns.Add("CodigoVerificacao", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("ValorServicos") Then
                                        dtError.Columns.Add("ValorServicos", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("Tomador") Then
                                        dtError.Columns.Add("Tomador", GetType(String))
                                    End If

                                    If Not dtError.Columns.Contains("UrlNFSe") Then
                                        dtError.Columns.Add("UrlNFSe", GetType(String))
                                    End If

                                    If ds.Tables.Contains("Reg20Item") Then
                                        For I = 0 To ds.Tables("Reg20Item").Rows.Count - 1
                                            dtRow = dtError.NewRow
                                            dtRow.Item("NumeroLote") = Funcoes.vNUMEROLOTE
                                            ' All values are read as text from the reply row. The
                                            ' RPS number read here is also the key used for the
                                            ' RPS update and the OS check below.
                                            dtRow.Item("NumeroRPS") = retornarCampoXml(ds, "Reg20Item", I, "NumRps")
                                            dtRow.Item("DataEmissaoRPS") = retornarCampoXml(ds, "Reg20Item", I, "DtEmiRPS")
                                            dtRow.Item("NumeroNFSe") = retornarCampoXml(ds, "Reg20Item", I, "NumNf")
                                            dtRow.Item("SerieNFSe") = retornarCampoXml(ds, "Reg20Item", I, "SerNf")
                                            dtRow.Item("DataEmissaoNFSe") = retornarCampoXml(ds, "Reg20Item", I, "DtHrGerNf")
                                            dtRow.Item("CodigoVerificacao") = retornarCampoXml(ds, "Reg20Item", I, "CodVernf")
                                            ' Format with an empty pattern returns the text
                                            ' unchanged. Only the comma is swapped, so "150,00"
                                            ' becomes "150.00".
                                            dtRow.Item("ValorServicos") = Format(retornarCampoXml(ds, "Reg20Item", I, "VlNFS"), "").Replace(",", ".")
                                            dtRow.Item("Tomador") = retornarCampoXml(ds, "Reg20Item", I, "RazSocTom")
                                            ' One extra web request per note fetches the print
                                            ' link. An empty link is stored when that request
                                            ' fails.
                                            dtRow.Item("UrlNFSe") = ConsultarUrlNfse(dtRow.Item("NumeroNFSe"), dtRow.Item("NumeroRPS"), dtRow.Item("DataEmissaoNFSe"))
                                            dtError.Rows.Add(dtRow)

                                            'Atualizando situação na tabela RPS
                                            Funcoes.UPDATE_RPS(dtRow.Item("NumeroNFSe"), dtRow.Item("CodigoVerificacao"), dtRow.Item("UrlNFSe"), dtRow.Item("DataEmissaoNFSe"), Microsoft.VisualBasic.Right(Format(CDate(dtRow.Item("DataEmissaoNFSe")), "dd-MM-yyyy"), 7), dtRow.Item("NumeroRPS"), Funcoes.vSERIE)

                                            ' The UPDATE_RPS call above stores the competence as
                                            ' the last seven characters of the emission date
                                            ' formatted as dd-MM-yyyy, which is "MM-yyyy". That
                                            ' call throws if DataEmissaoNFSe is not a date. This
                                            ' step registers the emission event only for RPS that
                                            ' came from an OS, and the id is returned ByRef.
                                            Dim idOs As String = String.Empty
                                            If (VerificaRPSgeradaOS(dtRow.Item("NumeroRPS"), Funcoes.vSERIE, idOs)) Then
                                                RegistraEventoEmissaoNFSeOS(dtRow.Item("NumeroNFSe"), Funcoes.vSERIE, dtRow.Item("NumeroRPS"), idOs)
                                            End If
                                        Next

                                    End If

                                    ' The batch is marked as generated only when at least one note
                                    ' row was added.
                                    If dtError.Rows.Count > 0 Then
                                        Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "NFS-e Gerada", "", True)
                                    End If

                                End If

                                Return dtError

                            Case Servicos.CancelarNfse
                                ' A successful cancellation updates the local RPS before the
                                ' message row is added. If no Message table exists, the update has
                                ' already happened when the exception is raised.
                                If vRETORNO = "true" Then
                                    AtualizarRpsCancelado(Now, numeroRps, numeroNfse, "", "")
                                    If Not dtError.Columns.Contains("Mensagem") Then
                                        dtError.Columns.Add("Mensagem", GetType(String))
                                    End If

                                    dtRow = dtError.NewRow
                                    dtRow.Item("Mensagem") = retornarCampoXml(ds, "Message", 0, "Description")
                                    dtError.Rows.Add(dtRow)
                                End If
                                Return dtError
                        End Select
                    End If
                Catch ex As Exception
                    ' The error is reported, and the table is returned with whatever columns and
                    ' rows were added before the failure.
                    MsgBox(GetExceptionInfo(ex, "ConamWs.ProcessarRespostas()"), MsgBoxStyle.Information, "Atenção")
                    Return dtError
                End Try

                Return dtError
            End Using
        End Function

#End Region

#Region "Consulta Lote RPS (E2)"

        ''' <summary>
        ''' Writes a protocol query request and returns its path, or an empty string on failure.
        ''' consultaSituacao chooses between a status query and a query for the generated notes,
        ''' which changes both the file name and, for no-reference cities, the root element.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(ByVal codEmpresa As String, ByVal numeroLote As String, ByVal protocolo As String, consultaSituacao As Boolean) As String
            Dim retorno As String

            ' The file name comes from the service, batch number, series and company. The note
            ' range is passed as zeros.
            retorno = If(consultaSituacao,
                        Funcoes.RetornaPathPorServico(Servicos.ConsultarSituacao, False, numeroLote, 0, 0, Funcoes.vSERIE, codEmpresa, "", False),
                        Funcoes.RetornaPathPorServico(Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, Funcoes.vSERIE, codEmpresa, "", False))

            Try

                ' No-reference cities write their own document and return here. A failure inside
                ' that writer reaches the Catch below and returns an empty path.
                If NaoUtilizaReferenciaWeb() Then
                    ConsultaLoteRpsSemReferencia(retorno, consultaSituacao, protocolo)
                    Return retorno
                End If

                Dim usuario As String = Funcoes.dadosConfigurador.Usuario
                Dim senha As String = Funcoes.decrypt(Funcoes.dadosConfigurador.Senha)

                Dim doc As New XmlDocument

                ' The proxy cities use the same input type for both query kinds. The operation
                ' chosen later in TransmitirServicos is what tells a status query from a notes
                ' query.
                If Funcoes.dadosEmpresa.Cidade = "TABOAO DA SERRA" Then
                    Dim contribuinteIn As New CONAM_TaboaoSerra_P.SDT_ConsultaProtocoloIn
                    AdicionaConsultarLoteRps(protocolo, contribuinteIn, New CONAM_TaboaoSerra_P.SDT_ConsultaProtocoloInLogin)
                    doc.LoadXml(Funcoes.transformarObject_em_stringXML(contribuinteIn))
                Else
                    If Funcoes.dadosEmpresa.Cidade = "MAIRIPORA" Then
                        Dim contribuinteIn As New CONAM_Mairipora_P.SDT_ConsultaProtocoloIn
                        AdicionaConsultarLoteRps(protocolo, contribuinteIn, New CONAM_Mairipora_P.SDT_ConsultaProtocoloInLogin)
                        doc.LoadXml(Funcoes.transformarObject_em_stringXML(contribuinteIn))
                    ElseIf Funcoes.dadosEmpresa.Cidade.Equals("ITAPEVA") Then
                        Dim contribuinteIn As New CONAM_Itapeva_P.SDT_ConsultaProtocoloIn
                        AdicionaConsultarLoteRps(protocolo, contribuinteIn, New CONAM_Itapeva_P.SDT_ConsultaProtocoloInLogin)
                        doc.LoadXml(Funcoes.transformarObject_em_stringXML(contribuinteIn))
                    ElseIf Funcoes.dadosEmpresa.Cidade.Equals("BRAGANCA PAULISTA") Then
                        Dim contribuinteIn As New CONAM_BragancaPaulista_P.SDT_ConsultaProtocoloIn
                        AdicionaConsultarLoteRps(protocolo, contribuinteIn, New CONAM_BragancaPaulista_P.SDT_ConsultaProtocoloInLogin)
                        doc.LoadXml(Funcoes.transformarObject_em_stringXML(contribuinteIn))
                    End If
                End If

                ' For a city matching no branch, doc is still empty when it is saved here.
                ' Whatever Save then does decides between a file and the Catch.
                doc.Save(retorno)
            Catch ex As Exception
                retorno = String.Empty
                MsgBox(GetExceptionInfo(ex, "ConamWs.ConsultarLoteRps()"), MsgBoxStyle.Information, "Atenção")
            End Try

            Return retorno
        End Function

        ''' <summary>
        ''' Fills a protocol query input of any city's proxy namespace by late binding. The types
        ''' only need CodigoUsuario, CodigoContribuinte, Login and Protocolo members. The
        ''' contributor code is the decrypted configured password.
        ''' </summary>
        Private Shared Sub AdicionaConsultarLoteRps(protocolo As String, ByRef protocoloIn As Object, protocoloInLogin As Object)
            protocoloInLogin.CodigoUsuario = Funcoes.dadosConfigurador.Usuario
            protocoloInLogin.CodigoContribuinte = Funcoes.decrypt(Funcoes.dadosConfigurador.Senha)

            protocoloIn.Login = protocoloInLogin
            protocoloIn.Protocolo = protocolo
        End Sub

#End Region

#Region "Cancelar Nota (E3)"

        ''' <summary>
        ''' Writes a cancellation request for one NFS-e and returns its path, or an empty string on
        ''' failure. The reason code, note number and value are sent as given. Only Bragança
        ''' Paulista and the no-reference writer also send the RPS number and series.
        ''' </summary>
        Public Shared Function CancelarNfse(ByVal codigoEmpresa As String, ByVal numeroRps As String, ByVal numeroNfse As String, ByVal serieRps As String, ByVal serieNota As String, codigoCancelamento As String, ByVal valorNf As String) As String
            ' The cancellation file is named after the NFS-e number and company. It carries no
            ' batch number, so it does not depend on vNUMEROLOTE.
            Dim retorno As String = Funcoes.RetornaPathPorServico(Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroNfse, False)

            Try

                ' No-reference cities write Sdt_cancelanfe themselves. That writer also converts
                ' the value's decimal comma to a dot.
                If NaoUtilizaReferenciaWeb() Then
                    CancelarNfseSemReferencia(retorno, serieRps, numeroRps, numeroNfse, valorNf, codigoCancelamento)
                    Return retorno
                End If

                Dim usuario As String = Funcoes.dadosConfigurador.Usuario
                Dim senha As String = Funcoes.decrypt(Funcoes.dadosConfigurador.Senha)
                Dim doc As New XmlDocument

                If Funcoes.dadosEmpresa.Cidade = "TABOAO DA SERRA" Then
                    Dim contribuinteIn As New CONAM_TaboaoSerra_P.Sdt_CancelaNFE
                    Dim contribuinteInLogin As New CONAM_TaboaoSerra_P.Sdt_CancelaNFELogin
                    Dim contribuinteInNota As New CONAM_TaboaoSerra_P.Sdt_CancelaNFENota

                    contribuinteInLogin.CodigoUsuario = usuario
                    contribuinteInLogin.CodigoContribuinte = senha

                    contribuinteInNota.MotivoCancelamento = codigoCancelamento
                    contribuinteInNota.NumeroNota = numeroNfse
                    ' "N" is sent for PodeCancelarGuia in every branch, whatever the caller
                    ' passes.
                    contribuinteInNota.PodeCancelarGuia = "N"
                    ' The note series differs by city: "NFE" here and in Bragança Paulista, "NFSE"
                    ' in Mairiporã and Itapeva.
                    contribuinteInNota.SerieNota = "NFE"
                    contribuinteInNota.ValorNota = valorNf

                    contribuinteIn.Login = contribuinteInLogin
                    contribuinteIn.Nota = contribuinteInNota

                    doc.LoadXml(Funcoes.transformarObject_em_stringXML(contribuinteIn))

                ElseIf Funcoes.dadosEmpresa.Cidade.Equals("MAIRIPORA") Then
                    Dim contribuinteIn As New CONAM_Mairipora_P.Sdt_CancelaNFE
                    Dim contribuinteInLogin As New CONAM_Mairipora_P.Sdt_CancelaNFELogin
                    Dim contribuinteInNota As New CONAM_Mairipora_P.Sdt_CancelaNFENota

                    contribuinteInLogin.CodigoUsuario = usuario
                    contribuinteInLogin.CodigoContribuinte = senha

                    contribuinteInNota.MotivoCancelamento = codigoCancelamento
                    contribuinteInNota.NumeroNota = numeroNfse
                    contribuinteInNota.PodeCancelarGuia = "N"
                    contribuinteInNota.SerieNota = "NFSE"
                    contribuinteInNota.ValorNota = valorNf

                    contribuinteIn.Login = contribuinteInLogin
                    contribuinteIn.Nota = contribuinteInNota

                    doc.LoadXml(Funcoes.transformarObject_em_stringXML(contribuinteIn))

                ElseIf Funcoes.dadosEmpresa.Cidade.Equals("ITAPEVA") Then
                    Dim contribuinteIn As New CONAM_Itapeva_P.Sdt_CancelaNFE
                    Dim contribuinteInLogin As New CONAM_Itapeva_P.Sdt_CancelaNFELogin
                    Dim contribuinteInNota As New CONAM_Itapeva_P.Sdt_CancelaNFENota

                    contribuinteInLogin.CodigoUsuario = usuario
                    contribuinteInLogin.CodigoContribuinte = senha

                    contribuinteInNota.MotivoCancelamento = codigoCancelamento
                    contribuinteInNota.NumeroNota = numeroNfse
                    contribuinteInNota.PodeCancelarGuia = "N"
                    contribuinteInNota.SerieNota = "NFSE"
                    contribuinteInNota.ValorNota = valorNf

                    contribuinteIn.Login = contribuinteInLogin
                    contribuinteIn.Nota = contribuinteInNota

                    doc.LoadXml(Funcoes.transformarObject_em_stringXML(contribuinteIn))

                ElseIf Funcoes.dadosEmpresa.Cidade.Equals("BRAGANCA PAULISTA") Then
                    Dim contribuinteIn As New CONAM_BragancaPaulista_P.Sdt_CancelaNFE
                    Dim contribuinteInLogin As New CONAM_BragancaPaulista_P.Sdt_CancelaNFELogin
                    Dim contribuinteInNota As New CONAM_BragancaPaulista_P.Sdt_CancelaNFENota

                    contribuinteInLogin.CodigoUsuario = usuario
                    contribuinteInLogin.CodigoContribuinte = senha

                    contribuinteInNota.MotivoCancelamento = codigoCancelamento
                    contribuinteInNota.PodeCancelarGuia = "N"
                    contribuinteInNota.NumeroNota = numeroNfse
                    contribuinteInNota.SerieNota = "NFE"
                    ' Bragança Paulista is the only proxy city whose cancellation also identifies
                    ' the RPS.
                    contribuinteInNota.NumeroRps = numeroRps
                    contribuinteInNota.SerieRPS = serieRps
                    contribuinteInNota.ValorNota = valorNf

                    contribuinteIn.Login = contribuinteInLogin
                    contribuinteIn.Nota = contribuinteInNota

                    doc.LoadXml(Funcoes.transformarObject_em_stringXML(contribuinteIn))

                End If

                ' The value is sent as the caller formatted it. Unlike the no-reference writer,
                ' this branch does not convert commas.
                doc.Save(retorno)
            Catch ex As Exception
                retorno = String.Empty
                MsgBox(GetExceptionInfo(ex, "ConamWs.CancelarNfse()"), MsgBoxStyle.Information, "Atenção")
            End Try

            Return retorno
        End Function

#End Region

#Region "Gerar XML sem importação referencia web"

        ''' <summary>
        ''' Decides the whole code path for a city. The match is exact and case-sensitive against
        ''' dadosEmpresa.Cidade, so a different spelling falls into the proxy branches.
        ''' </summary>
        Private Shared Function NaoUtilizaReferenciaWeb() As Boolean
            Dim nomesCidadesNaoUtilizaReferencia As String() = {"CAIEIRAS", "VARGINHA", "CAJURU"}
            Return nomesCidadesNaoUtilizaReferencia.Contains(Funcoes.dadosEmpresa.Cidade)
        End Function

        ''' <summary>
        ''' Writes the batch request for a no-reference city directly as XML. Notes are written in
        ''' list order, with totals accumulated for the closing Reg90. Unlike the proxy builder, it
        ''' leaves the NotaDados objects unchanged and takes the description from RetornaTextoNota.
        ''' </summary>
        Private Shared Sub MontarXmlEnvioSemReferencia(ByVal listaNotas As List(Of Models.NotaDados), ByVal path As String, monitoramentoPrestadoNoEnderecoPrestador As Boolean)
            Dim xml As XmlTextWriter = Nothing
            Try
                ' The writer is created inside the block, so the Finally below is the step that
                ' closes it, both on success and on exception.
                Using xml
                    xml = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                    With xml
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        .WriteStartElement("Sdt_processarpsin")

                        AdicionarInformacoesLogin(xml)

                        .WriteStartElement("SDTRPS")

                        ' Year and month come from the current clock, while the proxy builder
                        ' takes them from the last note's emission date.
                        .WriteElementString("Ano", Now.Year)
                        .WriteElementString("Mes", Now.Month)
                        .WriteElementString("CPFCNPJ", Funcoes.dadosEmpresa.CNPJ)

                        ' The period runs from the first note's date to the last note's date, so
                        ' the list is expected to be in date order. An empty list throws at
                        ' Item(0).
                        Dim dataInicio As Date = CDate(listaNotas.Item(0).DataEmissao)
                        Dim dataFim As Date = CDate(listaNotas.Item(listaNotas.Count - 1).DataEmissao)

                        .WriteElementString("DTIni", dataInicio.ToString("dd/MM/yyyy"))
                        .WriteElementString("DTFin", dataFim.ToString("dd/MM/yyyy"))

                        .WriteElementString("TipoTrib", Funcoes.dadosConfigurador.NaturezaOperacao)

                        ' Natureza "4" adds the adhesion date only when one is configured, and
                        ' adds the simplified rate from the first note.
                        If (Funcoes.dadosConfigurador.NaturezaOperacao.Equals("4")) Then
                            If (Not Funcoes.dadosConfigurador.DataAdesaoSimplesNacional = Nothing) Then
                                .WriteElementString("DtAdeSN", Funcoes.dadosConfigurador.DataAdesaoSimplesNacional.ToString("dd/MM/yyyy"))
                            End If
                            ' The rate is stored as a fraction and written as a percentage: 0.02
                            ' becomes "2,00" in the Brazilian culture.
                            .WriteElementString("AlqIssSN_IP", (listaNotas.Item(0).AliquotaISS * 100).ToString("F2", Funcoes.CultureInfoBr))
                        End If

                        .WriteElementString("Versao", "2.00")

                        ' These running totals feed Reg90. ISS is split between own and withheld
                        ' amounts according to each note's DeduzISS.
                        Dim qtdRegNormal As Integer = 0
                        Dim valorNFS As Decimal = 0
                        Dim valorIss As Double = 0
                        Dim valorIssRetido As Double = 0
                        Dim qtdReg30 As Integer = 0
                        Dim valorTributos As Double = 0

                        For Each nota As Models.NotaDados In listaNotas
                            qtdRegNormal += 1

                            .WriteStartElement("Reg20")

                            .WriteStartElement("Reg20Item")

                            ' Status "1" or "A" is sent as a normal RPS. Any other status,
                            ' including the "C" used for cancellation sequences, is sent as RPC.
                            .WriteElementString("TipoNFS", If(nota.Status.Equals("1") OrElse nota.Status.Equals("A"), "RPS", "RPC"))
                            .WriteElementString("NumRps", nota.NumeroRps)
                            .WriteElementString("SerRps", nota.SerieRps)
                            .WriteElementString("DtEmi", CDate(nota.DataEmissao).ToString("dd/MM/yyyy"))

                            ' The incidence IBGE code is worked out here but not written to the
                            ' XML below.
                            Dim ibgeCidadeIncidenciaIss As String
                            If String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss) Then
                                ibgeCidadeIncidenciaIss = nota.IbgeNotaFiscal
                            Else
                                ibgeCidadeIncidenciaIss = nota.IbgeIncidenciaIss
                            End If

                            Dim possuiRetencao As Boolean = nota.DeduzISS

                            .WriteElementString("RetFonte", If(possuiRetencao, "SIM", "NAO"))
                            ' A four-digit service item such as "1102" becomes "11.02". Insert
                            ' throws for a code shorter than two characters.
                            .WriteElementString("CodSrv", nota.ItemListaServico.Insert(2, "."))
                            ' VB strings have no escape sequences, so "\\" is literally two
                            ' backslash characters. The service reads that pair as a line break in
                            ' the description.
                            .WriteElementString("DiscrSrv", Funcoes.RetornaTextoNota(nota, True, True, True).Replace(vbNewLine, "\\"))

                            valorNFS += nota.ValorServicos
                            ' Amounts are written with the Brazilian culture, for example 150.5 as
                            ' "150,50". Deductions are always zero.
                            .WriteElementString("VlNFS", nota.ValorServicos.ToString("F2", Funcoes.CultureInfoBr))
                            .WriteElementString("VlDed", "0,00")
                            .WriteElementString("DiscrDed", "")
                            .WriteElementString("VlBasCalc", nota.ValorServicos.ToString("F2", Funcoes.CultureInfoBr))
                            .WriteElementString("AlqIss", (nota.AliquotaISS * 100).ToString("F2", Funcoes.CultureInfoBr))

                            ' A withheld ISS goes only to VlIssRet and its total, otherwise only
                            ' to VlIss. For example, ValorISS 3 with DeduzISS true writes VlIss
                            ' "0,00" and VlIssRet "3,00".
                            Dim valIss As Double = If(Not possuiRetencao, nota.ValorISS, 0)
                            valorIss = valorIss + valIss

                            .WriteElementString("VlIss", valIss.ToString("F2", Funcoes.CultureInfoBr))

                            Dim valIssRet As Double = If(possuiRetencao, nota.ValorISS, 0)
                            valorIssRetido = valorIssRetido + valIssRet

                            .WriteElementString("VlIssRet", valIssRet.ToString("F2", Funcoes.CultureInfoBr))
                            ' Removing the "Cnpj" and "Cpf" markers leaves only the document
                            ' number, with whatever formatting it already had.
                            .WriteElementString("CpfCnpTom", nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", ""))
                            .WriteElementString("RazSocTom", nota.ClienteRazao)
                            ' The street type is the first word of the note's address, split on a
                            ' space. An empty address gives an empty type.
                            .WriteElementString("TipoLogtom", nota.Endereco.Split(" ")(0))
                            ' DadosGeraisTomador picks between the client's general address and
                            ' the note's address for every tomador field.
                            .WriteElementString("LogTom", If(Funcoes.dadosConfigurador.DadosGeraisTomador, nota.ClienteEndereco, nota.Endereco))
                            .WriteElementString("NumEndTom", If(Funcoes.dadosConfigurador.DadosGeraisTomador, nota.ClienteEnderecoNumero, nota.EnderecoNumero))
                            .WriteElementString("ComplEndTom", If(Funcoes.dadosConfigurador.DadosGeraisTomador, nota.ClienteComplementoEndereco, nota.ComplementoEndereco))
                            .WriteElementString("BairroTom", If(Funcoes.dadosConfigurador.DadosGeraisTomador, nota.ClienteBairro, nota.Bairro))
                            .WriteElementString("MunTom", If(Funcoes.dadosConfigurador.DadosGeraisTomador, nota.ClienteCidade, nota.Cidade))
                            .WriteElementString("SiglaUFTom", If(Funcoes.dadosConfigurador.DadosGeraisTomador, nota.ClienteEstado, nota.Estado))
                            .WriteElementString("CepTom", If(Funcoes.dadosConfigurador.DadosGeraisTomador, nota.ClienteCEP, nota.Cep))
                            .WriteElementString("Telefone", nota.ClienteTelefone)
                            .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal.Replace("ISENTO", ""))
                            .WriteElementString("TipoLogLocPre", nota.Endereco.Split(" ")(0))
                            ' Unless DadosGeraisLocalPrestacao forces the client address, each
                            ' service-location field uses the note's value and falls back to the
                            ' client's value when the note's value is empty.
                            .WriteElementString("LogLocPre", If(Funcoes.dadosConfigurador.DadosGeraisLocalPrestacao, nota.ClienteEndereco, If(Not String.IsNullOrEmpty(nota.Endereco), nota.Endereco, nota.ClienteEndereco)))
                            .WriteElementString("NumEndLocPre", If(Funcoes.dadosConfigurador.DadosGeraisLocalPrestacao, nota.ClienteEnderecoNumero, If(Not String.IsNullOrEmpty(nota.EnderecoNumero), nota.EnderecoNumero, nota.ClienteEnderecoNumero)))
                            .WriteElementString("ComplEndLocPre", If(Funcoes.dadosConfigurador.DadosGeraisLocalPrestacao, nota.ClienteComplementoEndereco, If(Not String.IsNullOrEmpty(nota.ComplementoEndereco), nota.ComplementoEndereco, nota.ClienteComplementoEndereco)))
                            .WriteElementString("BairroLocPre", If(Funcoes.dadosConfigurador.DadosGeraisLocalPrestacao, nota.ClienteBairro, If(Not String.IsNullOrEmpty(nota.Bairro), nota.Bairro, nota.ClienteBairro)))
                            .WriteElementString("MunLocPre", If(Funcoes.dadosConfigurador.DadosGeraisLocalPrestacao, nota.ClienteCidade, If(Not String.IsNullOrEmpty(nota.Cidade), nota.Cidade, nota.ClienteCidade)))
                            .WriteElementString("SiglaUFLocpre", If(Funcoes.dadosConfigurador.DadosGeraisLocalPrestacao, nota.ClienteEstado, If(Not String.IsNullOrEmpty(nota.Estado), nota.Estado, nota.ClienteEstado)))
                            .WriteElementString("CepLocPre", If(Funcoes.dadosConfigurador.DadosGeraisLocalPrestacao, nota.ClienteCEP, If(Not String.IsNullOrEmpty(nota.Cep), nota.Cep, nota.ClienteCEP)))

                            ' The e-mail list is split on ";". Only the first three addresses
                            ' become Email1 to Email3, and any further ones are dropped.
                            Dim listaEmail = nota.ClienteEmailNotaDigital.Split(";")

                            For i As Integer = 1 To listaEmail.Count
                                If (i <= 3) Then
                                    Dim indexEmail = i - 1
                                    .WriteElementString($"Email{i}", listaEmail(indexEmail))
                                End If
                            Next

                            ' Reg30 is always written, and it is empty when the note has no
                            ' withheld federal taxes.
                            .WriteStartElement("Reg30")

                            ' Each withheld tax adds one Reg30Item in the fixed order COFINS,
                            ' CSLL, INSS, IR, PIS and adds to the batch count and value totals.
                            If nota.DeduzCOFINS Then
                                AdicionarReg30Item(xml, "COFINS", nota.AliquotaCOFINS, nota.ValorCOFINS)
                                qtdReg30 += 1
                                valorTributos += nota.ValorCOFINS
                            End If
                            If nota.DeduzCSLL Then
                                AdicionarReg30Item(xml, "CSLL", nota.AliquotaCSLL, nota.ValorCSLL)
                                qtdReg30 += 1
                                valorTributos += nota.ValorCSLL
                            End If
                            If nota.DeduzINSS Then
                                AdicionarReg30Item(xml, "INSS", nota.AliquotaINSS, nota.ValorINSS)
                                qtdReg30 += 1
                                valorTributos += nota.ValorINSS
                            End If
                            If nota.DeduzIR Then
                                AdicionarReg30Item(xml, "IR", nota.AliquotaIRRF, nota.ValorIR)
                                qtdReg30 += 1
                                valorTributos += nota.ValorIR
                            End If
                            If nota.DeduzPIS Then
                                AdicionarReg30Item(xml, "PIS", nota.AliquotaPIS, nota.ValorPIS)
                                qtdReg30 += 1
                                valorTributos += nota.ValorPIS
                            End If

                            ' The three closes end Reg30, Reg20Item and Reg20, so each note gets
                            ' its own Reg20 wrapper.
                            .WriteEndElement()

                            .WriteEndElement()

                            .WriteEndElement()

                        Next

                        ' Reg90 closes the batch with the count of notes and the sums gathered in
                        ' the loop. The order is Reg90, then SDTRPS, then the root.
                        .WriteStartElement("Reg90")
                        .WriteElementString("QtdRegNormal", qtdRegNormal)
                        .WriteElementString("ValorNFS", valorNFS.ToString("F2", Funcoes.CultureInfoBr))
                        .WriteElementString("ValorISS", valorIss.ToString("F2", Funcoes.CultureInfoBr))
                        .WriteElementString("ValorDed", "0,00")
                        .WriteElementString("ValorIssRetTom", valorIssRetido.ToString("F2", Funcoes.CultureInfoBr))
                        .WriteElementString("QtdReg30", qtdReg30)
                        .WriteElementString("ValorTributos", valorTributos.ToString("F2", Funcoes.CultureInfoBr))

                        .WriteEndElement()

                        .WriteEndElement()

                        .WriteEndElement()

                    End With
                End Using
            Finally
                ' The writer assigned inside the Using block is closed here. This also flushes a
                ' partly written file when an exception stops the build.
                If (xml IsNot Nothing) Then
                    xml.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Writes one tax entry. Rate and value are formatted with two decimals in the Brazilian
        ''' culture, so the rate is written as given and not scaled.
        ''' </summary>
        Private Shared Sub AdicionarReg30Item(ByRef xml As XmlTextWriter, sigla As String, aliquota As Double, valor As Double)
            With xml
                .WriteStartElement("Reg30Item")
                .WriteElementString("TributoSigla", sigla)
                .WriteElementString("TributoAliquota", aliquota.ToString("F2", Funcoes.CultureInfoBr))
                .WriteElementString("TributoValor", valor.ToString("F2", Funcoes.CultureInfoBr))
                .WriteEndElement()
            End With
        End Sub

        ''' <summary>
        ''' Writes a protocol query for a no-reference city. TransmitirServicos later wraps this
        ''' document, without its declaration, in the SOAP envelope.
        ''' </summary>
        Private Shared Sub ConsultaLoteRpsSemReferencia(ByVal path As String, ByVal consultaSituacao As Boolean, ByVal protocolo As String)
            Dim xml As XmlTextWriter = Nothing
            Try
                ' The root name depends on the query kind, and TransmitirServicos maps the same
                ' kind to CONSULTAPROTOCOLO or CONSULTANOTASPROTOCOLO.
                Dim nomeRaizXml As String = If(consultaSituacao, "Sdt_consultaprotocoloin", "Sdt_consultanotasprotocoloin")
                Using xml
                    xml = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                    With xml
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        .WriteStartElement(nomeRaizXml)
                        ' Here the protocol comes before Login, while the send and cancel
                        ' documents open with Login.
                        .WriteElementString("Protocolo", protocolo)
                        AdicionarInformacoesLogin(xml)

                        .WriteEndElement()

                    End With
                End Using
            Finally
                If (xml IsNot Nothing) Then
                    xml.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Writes the cancellation document for a no-reference city with a fixed "NFE" note series
        ''' and PodeCancelarGuia "N".
        ''' </summary>
        Private Shared Sub CancelarNfseSemReferencia(ByVal path As String, ByVal serieRPS As String, ByVal numeroRPS As String, ByVal numeroNfse As String, ByVal valorNota As String, ByVal motivoCancelamento As String)
            Dim xml As XmlTextWriter = Nothing
            Try
                Using xml
                    xml = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                    With xml
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        .WriteStartElement("Sdt_cancelanfe")

                        AdicionarInformacoesLogin(xml)

                        .WriteStartElement("Nota")
                        .WriteElementString("SerieNota", "NFE")
                        .WriteElementString("NumeroNota", numeroNfse)
                        .WriteElementString("SerieRPS", serieRPS)
                        .WriteElementString("NumeroRps", numeroRPS)
                        ' The value's decimal comma becomes a dot, so "150,00" is sent as
                        ' "150.00".
                        .WriteElementString("ValorNota", valorNota.Replace(",", "."))
                        .WriteElementString("MotivoCancelamento", motivoCancelamento)
                        .WriteElementString("PodeCancelarGuia", "N")
                        .WriteEndElement()

                        .WriteEndElement()
                    End With
                End Using
            Finally
                If (xml IsNot Nothing) Then
                    xml.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Writes the shared Login element. The contributor code is the decrypted configured
        ''' password, the same value the proxy builders put into CodigoContribuinte.
        ''' </summary>
        Private Shared Sub AdicionarInformacoesLogin(ByRef xml As XmlTextWriter)
            With xml
                .WriteStartElement("Login")
                .WriteElementString("CodigoUsuario", Funcoes.dadosConfigurador.Usuario)
                .WriteElementString("CodigoContribuinte", Funcoes.decrypt(Funcoes.dadosConfigurador.Senha))
                .WriteEndElement()
            End With
        End Sub

        ''' <summary>
        ''' Fills a city's proxy objects for a batch send by late binding, so every parameter is
        ''' Object. Each note gets a new Reg20 instance placed in rpsInSdtrpsReg20Item at its list
        ''' index. Withheld taxes go into a per-note Reg30 array, and totals are gathered for Reg90.
        ''' DiscriminacaoServico on the caller's notes is rewritten along the way.
        ''' </summary>
        Private Shared Sub AdicionaEnvioLoteRps(lista As List(Of Models.NotaDados),
                                                 ByRef rpsIn As Object, rpsInLogin As Object, rpsInSdtrps As Object,
                                                 rpsInSdtrpsReg20 As Object, rpsInSdtrpsReg20Item() As Object,
                                                 rpsInSdtrpsReg20ItemReg30 As Object, rpsInSdtrpsReg20ItemReg30Item() As Object,
                                                 rpsInSdtrpsReg90 As Object,
                                                 monitoramentoPrestadoNoEnderecoPrestador As Boolean)

            ' The withheld-ISS flag is kept as text because the ISS split further down compares
            ' against "NAO".
            Dim deduzISS As String = ""
            Dim qtdRegNormal As Integer = 0
            Dim qtdReg30 As Integer = 0
            Dim valorNFS As Decimal = 0
            Dim valorISS As Decimal = 0
            Dim valorISSretido As Decimal = 0
            Dim valorTributos As Decimal = 0

            Dim nota As Models.NotaDados = Nothing
            ' An empty list skips the loop, and the Item(0) read after it then throws.
            For i As Integer = 0 To lista.Count - 1

                nota = New Models.NotaDados
                nota = lista.Item(i)

                ' qtdReg30 counts tax entries across the whole batch. Its value at the start of
                ' each note turns it into a 0-based index within that note's own Reg30 array.
                Dim inicioReg30 As Integer = qtdReg30
                ' Sizes the note's Reg30 array to the number of withheld taxes, using the
                ' prototype's element type. For example, COFINS and PIS withheld with the others
                ' not gives a two-element array.
                rpsInSdtrpsReg20ItemReg30Item = DirectCast(Array.CreateInstance(rpsInSdtrpsReg20ItemReg30Item.GetType.GetElementType, {nota.DeduzCOFINS, nota.DeduzCSLL, nota.DeduzINSS, nota.DeduzIR, nota.DeduzPIS}.Count(Function(d) d)), Object())

                ' Each note needs its own Reg20 instance. Reusing one object would make every
                ' array slot point to the last note.
                rpsInSdtrpsReg20 = Activator.CreateInstance(rpsInSdtrpsReg20.GetType)
                ' Only status "1" is sent as RPS in this builder. The no-reference builder also
                ' accepts "A".
                rpsInSdtrpsReg20.TipoNFS = If(nota.Status = "1", "RPS", "RPC")
                rpsInSdtrpsReg20.NumRps = nota.NumeroRps
                rpsInSdtrpsReg20.SerRps = nota.SerieRps
                rpsInSdtrpsReg20.DtEmi = Format(CDate(nota.DataEmissao), "dd/MM/yyyy")

                If nota.DeduzISS Then
                    rpsInSdtrpsReg20.RetFonte = "SIM"
                    deduzISS = "SIM"
                Else
                    rpsInSdtrpsReg20.RetFonte = "NAO"
                    deduzISS = "NAO"
                End If

                ' The first two and last two characters are joined with a dot, so "1102" becomes
                ' "11.02".
                rpsInSdtrpsReg20.CodSrv = Microsoft.VisualBasic.Left(nota.ItemListaServico, 2) & "." & Microsoft.VisualBasic.Right(nota.ItemListaServico, 2)

                ' With SeparaServicos the description is rebuilt from the note's items, and the
                ' incoming text is discarded for OS and invoicing operations.
                If Funcoes.dadosConfigurador.SeparaServicos Then

                    ' Each OS item becomes "description - R$ value\\". The value uses Format
                    ' "0.00", so the decimal separator follows the current culture.
                    If nota.Operacao.Contains("OS") Then
                        nota.DiscriminacaoServico = ""
                        Dim objOS As New Models.ItemOS
                        For Ios As Integer = 0 To nota.ListaItensOS.Count - 1
                            objOS = nota.ListaItensOS.Item(Ios)
                            nota.DiscriminacaoServico = nota.DiscriminacaoServico & objOS.Descricao & " - R$ " & Format(objOS.ValorTotal, "0.00") & "\\"
                        Next

                    ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                        ' With a single item, only its description is written. With more than one,
                        ' each item also shows its unit value.
                        nota.DiscriminacaoServico = ""
                        Dim objServAdic As New Models.ItemServicosAdicionais
                        For Is_ As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                            objServAdic = nota.ListaItensServicosAdicionais.Item(Is_)
                            If nota.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                nota.DiscriminacaoServico = nota.DiscriminacaoServico & objServAdic.Descricao & "\\"
                            Else
                                nota.DiscriminacaoServico = nota.DiscriminacaoServico & objServAdic.Descricao & " - R$: " & Format(objServAdic.ValorUnitario, "0.00") & "\\"
                            End If
                        Next

                    End If

                End If

                ' The due date is appended only when that option is on and a date is present. With
                ' SeparaServicos the text already ends in "\\", so no separator is added;
                ' otherwise one is.
                If Funcoes.dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then

                    If Funcoes.dadosConfigurador.SeparaServicos Then
                        nota.DiscriminacaoServico = nota.DiscriminacaoServico & "Vencimento: " & nota.DataVencimento
                    Else
                        nota.DiscriminacaoServico = nota.DiscriminacaoServico & "\\Vencimento: " & nota.DataVencimento
                    End If

                End If

                ' A trailing "\\" is cut off, so "Item A\\" becomes "Item A". This only matters
                ' after the rebuild and when no due date was appended.
                nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith("\\"), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 2), nota.DiscriminacaoServico)

                ' With tax transparency on, the approximate tax text is appended. Index type "0"
                ' uses the default percentage, and any other type uses the service percentage with
                ' the IBPT source.
                If nota.usaTransparenciaImpostos = "1" Then
                    If nota.tipoIndiceUtilizado = "0" Then
                        rpsInSdtrpsReg20.DiscrSrv = Microsoft.VisualBasic.Left(removerCaracteresEspeciais(nota.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & nota.percentualPadrao.ToString, 4000)
                    Else
                        rpsInSdtrpsReg20.DiscrSrv = Microsoft.VisualBasic.Left(removerCaracteresEspeciais(nota.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & nota.percentualServico.ToString & " Fonte IBPT", 4000)
                    End If
                Else
                    ' Special characters are removed and the text is cut to 4000 characters, the
                    ' same limit used in both transparency branches.
                    rpsInSdtrpsReg20.DiscrSrv = Microsoft.VisualBasic.Left(removerCaracteresEspeciais(nota.DiscriminacaoServico), 4000)
                End If

                rpsInSdtrpsReg20.VlNFS = nota.ValorServicos.ToString("F2", Funcoes.CultureInfoBr)
                ' The formatted text is added to a Decimal, and VB converts it back implicitly.
                ' The same pattern is used for the ISS and tax totals below.
                valorNFS = valorNFS + nota.ValorServicos.ToString("F2", Funcoes.CultureInfoBr)
                rpsInSdtrpsReg20.VlDed = "0,00"
                rpsInSdtrpsReg20.DiscrDed = ""
                rpsInSdtrpsReg20.VlBasCalc = nota.ValorServicos.ToString("F2", Funcoes.CultureInfoBr)
                ' AliquotaISS is divided by 100 and printed with a comma, so 2 gives "0,02". The
                ' no-reference builder multiplies by 100 instead.
                rpsInSdtrpsReg20.AlqIss = Format((CDec(nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",")

                ' Withheld ISS goes only to VlIssRet and its total, and own ISS only to VlIss and
                ' its total. The field that does not apply is sent as "0,00".
                If deduzISS = "NAO" Then
                    rpsInSdtrpsReg20.VlIss = nota.ValorISS.ToString("F2", Funcoes.CultureInfoBr)
                    rpsInSdtrpsReg20.VlIssRet = "0,00"

                    valorISS = valorISS + nota.ValorISS.ToString("F2", Funcoes.CultureInfoBr)
                Else
                    rpsInSdtrpsReg20.VlIss = "0,00"
                    rpsInSdtrpsReg20.VlIssRet = nota.ValorISS.ToString("F2", Funcoes.CultureInfoBr)

                    valorISSretido = valorISSretido + nota.ValorISS.ToString("F2", Funcoes.CultureInfoBr)
                End If

                ' Tomador address fields come from the note, unlike the no-reference builder,
                ' which can switch to the client's general data.
                rpsInSdtrpsReg20.CpfCnpTom = nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", "")
                rpsInSdtrpsReg20.RazSocTom = nota.ClienteRazao
                rpsInSdtrpsReg20.TipoLogtom = ""
                rpsInSdtrpsReg20.LogTom = nota.Endereco

                ' When the configuration says the number is not sent, NumEndTom and NumEndLocPre
                ' stay unset on the object.
                If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    rpsInSdtrpsReg20.NumEndTom = nota.EnderecoNumero
                End If

                rpsInSdtrpsReg20.ComplEndTom = nota.ComplementoEndereco
                rpsInSdtrpsReg20.BairroTom = nota.Bairro
                rpsInSdtrpsReg20.MunTom = nota.Cidade
                rpsInSdtrpsReg20.SiglaUFTom = nota.Estado
                rpsInSdtrpsReg20.CepTom = nota.Cep
                rpsInSdtrpsReg20.Telefone = nota.ClienteTelefone

                ' The municipal registration is sent only for tomadores identified by CNPJ.
                If nota.CnpjCpf.Contains("Cnpj") Then

                    rpsInSdtrpsReg20.InscricaoMunicipal = nota.ClienteInscricaoMunicipal

                End If

                ' The service location switches to the provider's own address only when the caller
                ' asks for it and the service item is "1102".
                Dim utilizarEnderecoPrestador As Boolean = monitoramentoPrestadoNoEnderecoPrestador AndAlso nota.ItemListaServico = "1102"

                rpsInSdtrpsReg20.TipoLogLocPre = ""
                rpsInSdtrpsReg20.LogLocPre = If(utilizarEnderecoPrestador, Funcoes.dadosEmpresa.Endereco, nota.ClienteEndereco)

                If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then

                    rpsInSdtrpsReg20.NumEndLocPre = If(utilizarEnderecoPrestador, Funcoes.dadosEmpresa.EnderecoNumero, nota.ClienteEnderecoNumero)
                End If

                rpsInSdtrpsReg20.ComplEndLocPre = If(utilizarEnderecoPrestador, String.Empty, nota.ClienteComplementoEndereco)
                rpsInSdtrpsReg20.BairroLocPre = If(utilizarEnderecoPrestador, Funcoes.dadosEmpresa.Bairro, nota.ClienteBairro)
                ' Otherwise, the ISS municipality and state of the note take priority over the
                ' client's city and state when they are filled in.
                rpsInSdtrpsReg20.MunLocPre = If(utilizarEnderecoPrestador, Funcoes.dadosEmpresa.Cidade, If(String.IsNullOrWhiteSpace(nota.MunicipioIss), nota.ClienteCidade, nota.MunicipioIss))
                rpsInSdtrpsReg20.SiglaUFLocpre = If(utilizarEnderecoPrestador, Funcoes.dadosEmpresa.UF, If(String.IsNullOrWhiteSpace(nota.MunicipioIss), nota.ClienteEstado, nota.EstadoIss))
                rpsInSdtrpsReg20.CepLocPre = If(utilizarEnderecoPrestador, Funcoes.dadosEmpresa.CEP, nota.ClienteCEP)

                ' The whole e-mail field goes into Email1 without splitting. Email2 and Email3 are
                ' always blank.
                If nota.ClienteEmailNotaDigital <> String.Empty Then
                    rpsInSdtrpsReg20.Email1 = nota.ClienteEmailNotaDigital
                End If

                rpsInSdtrpsReg20.Email2 = ""
                rpsInSdtrpsReg20.Email3 = ""

                ' Each withheld tax follows the same steps: create an entry, store rate and value,
                ' place it at its index in this note's array, and add to the batch totals.
                If nota.DeduzCOFINS Then

                    rpsInSdtrpsReg20ItemReg30 = Activator.CreateInstance(rpsInSdtrpsReg20ItemReg30.GetType)
                    rpsInSdtrpsReg20ItemReg30.TributoSigla = "COFINS"
                    rpsInSdtrpsReg20ItemReg30.TributoAliquota = Format((CDec(nota.AliquotaCOFINS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",")
                    rpsInSdtrpsReg20ItemReg30.TributoValor = nota.ValorCOFINS.ToString("F2", Funcoes.CultureInfoBr)
                    ' For the example with COFINS and PIS, COFINS lands at index 0 and PIS at
                    ' index 1, because qtdReg30 advances after each entry.
                    rpsInSdtrpsReg20ItemReg30Item.SetValue(rpsInSdtrpsReg20ItemReg30, qtdReg30 - inicioReg30)
                    ' Reg30 is reassigned to the same array after each entry. A note with no
                    ' withheld taxes never sets Reg30.
                    rpsInSdtrpsReg20.Reg30 = rpsInSdtrpsReg20ItemReg30Item

                    qtdReg30 = qtdReg30 + 1
                    valorTributos = valorTributos + nota.ValorCOFINS.ToString("F2", Funcoes.CultureInfoBr)

                End If

                If nota.DeduzCSLL Then

                    rpsInSdtrpsReg20ItemReg30 = Activator.CreateInstance(rpsInSdtrpsReg20ItemReg30.GetType)
                    rpsInSdtrpsReg20ItemReg30.TributoSigla = "CSLL"
                    rpsInSdtrpsReg20ItemReg30.TributoAliquota = Format((CDec(nota.AliquotaCSLL.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",")
                    rpsInSdtrpsReg20ItemReg30.TributoValor = nota.ValorCSLL.ToString("F2", Funcoes.CultureInfoBr)
                    rpsInSdtrpsReg20ItemReg30Item.SetValue(rpsInSdtrpsReg20ItemReg30, qtdReg30 - inicioReg30)
                    rpsInSdtrpsReg20.Reg30 = rpsInSdtrpsReg20ItemReg30Item

                    qtdReg30 = qtdReg30 + 1
                    valorTributos = valorTributos + nota.ValorCSLL.ToString("F2", Funcoes.CultureInfoBr)

                End If


                If nota.DeduzINSS Then

                    rpsInSdtrpsReg20ItemReg30 = Activator.CreateInstance(rpsInSdtrpsReg20ItemReg30.GetType)
                    rpsInSdtrpsReg20ItemReg30.TributoSigla = "INSS"
                    rpsInSdtrpsReg20ItemReg30.TributoAliquota = Format((CDec(nota.AliquotaINSS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",")
                    rpsInSdtrpsReg20ItemReg30.TributoValor = nota.ValorINSS.ToString("F2", Funcoes.CultureInfoBr)
                    rpsInSdtrpsReg20ItemReg30Item.SetValue(rpsInSdtrpsReg20ItemReg30, qtdReg30 - inicioReg30)
                    rpsInSdtrpsReg20.Reg30 = rpsInSdtrpsReg20ItemReg30Item

                    qtdReg30 = qtdReg30 + 1
                    valorTributos = valorTributos + nota.ValorINSS.ToString("F2", Funcoes.CultureInfoBr)

                End If

                If nota.DeduzIR Then


                    rpsInSdtrpsReg20ItemReg30 = Activator.CreateInstance(rpsInSdtrpsReg20ItemReg30.GetType)
                    rpsInSdtrpsReg20ItemReg30.TributoSigla = "IR"
                    rpsInSdtrpsReg20ItemReg30.TributoAliquota = Format((CDec(nota.AliquotaIRRF.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",")
                    rpsInSdtrpsReg20ItemReg30.TributoValor = nota.ValorIR.ToString("F2", Funcoes.CultureInfoBr)
                    rpsInSdtrpsReg20ItemReg30Item.SetValue(rpsInSdtrpsReg20ItemReg30, qtdReg30 - inicioReg30)
                    rpsInSdtrpsReg20.Reg30 = rpsInSdtrpsReg20ItemReg30Item

                    qtdReg30 = qtdReg30 + 1
                    valorTributos = valorTributos + nota.ValorIR.ToString("F2", Funcoes.CultureInfoBr)

                End If

                If nota.DeduzPIS Then

                    rpsInSdtrpsReg20ItemReg30 = Activator.CreateInstance(rpsInSdtrpsReg20ItemReg30.GetType)
                    rpsInSdtrpsReg20ItemReg30.TributoSigla = "PIS"
                    rpsInSdtrpsReg20ItemReg30.TributoAliquota = Format((CDec(nota.AliquotaPIS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",")
                    rpsInSdtrpsReg20ItemReg30.TributoValor = nota.ValorPIS.ToString("F2", Funcoes.CultureInfoBr)
                    rpsInSdtrpsReg20ItemReg30Item.SetValue(rpsInSdtrpsReg20ItemReg30, qtdReg30 - inicioReg30)
                    rpsInSdtrpsReg20.Reg30 = rpsInSdtrpsReg20ItemReg30Item

                    qtdReg30 = qtdReg30 + 1
                    valorTributos = valorTributos + nota.ValorPIS.ToString("F2", Funcoes.CultureInfoBr)

                End If

                ' The note goes into the slot matching its position in the list. Reg20 keeps
                ' pointing at the same array, so reassigning it on every pass changes nothing
                ' further.
                rpsInSdtrpsReg20Item.SetValue(rpsInSdtrpsReg20, qtdRegNormal)
                qtdRegNormal = qtdRegNormal + 1

                rpsInSdtrps.Reg20 = rpsInSdtrpsReg20Item
            Next

            ' Totals are printed with "0.00" and any dot is swapped for a comma, so 300.5 becomes
            ' "300,50".
            rpsInSdtrpsReg90.QtdRegNormal = qtdRegNormal
            rpsInSdtrpsReg90.ValorNFS = Format(valorNFS, "0.00").Replace(".", ",").ToString
            rpsInSdtrpsReg90.ValorISS = Format(valorISS, "0.00").Replace(".", ",").ToString
            rpsInSdtrpsReg90.ValorDed = "0,00"
            rpsInSdtrpsReg90.ValorIssRetTom = Format(valorISSretido, "0.00").Replace(".", ",").ToString
            rpsInSdtrpsReg90.QtdReg30 = qtdReg30
            rpsInSdtrpsReg90.ValorTributos = Format(valorTributos, "0.00").Replace(".", ",").ToString

            ' Year and month come from the last note's DataEmissao text. This relies on the text
            ' starting with a four-digit year, a separator and a two-digit month.
            rpsInSdtrps.Ano = Microsoft.VisualBasic.Left(nota.DataEmissao, 4)
            rpsInSdtrps.Mes = Microsoft.VisualBasic.Mid(nota.DataEmissao, 6, 2)
            rpsInSdtrps.CPFCNPJ = Funcoes.dadosEmpresa.CNPJ

            ' The period covers the first and last notes in list order. After this, nota refers to
            ' the last note, which the simplified rate below reads.
            nota = lista.Item(0)
            rpsInSdtrps.DTIni = Format(CDate(nota.DataEmissao), "dd/MM/yyyy")
            nota = lista.Item(lista.Count - 1)
            rpsInSdtrps.DTFin = Format(CDate(nota.DataEmissao), "dd/MM/yyyy")
            rpsInSdtrps.TipoTrib = Funcoes.dadosConfigurador.NaturezaOperacao
            ' Natureza "4" sends a fixed adhesion date and the last note's ISS rate, divided by
            ' 100 as in Reg20. Natureza "6" clears the simplified rate.
            If Funcoes.dadosConfigurador.NaturezaOperacao = "4" Then
                rpsInSdtrps.DtAdeSN = "22/05/2002"
                rpsInSdtrps.AlqIssSN_IP = Format((CDec(nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",")

            End If
            If Funcoes.dadosConfigurador.NaturezaOperacao = "6" Then
                rpsInSdtrps.AlqIssSN_IP = ""
            End If
            rpsInSdtrps.Versao = "2.00"
            rpsInSdtrps.Reg90 = rpsInSdtrpsReg90

            ' Login and SDTRPS are attached to the root last, once every nested object is
            ' complete.
            rpsInLogin.CodigoContribuinte = Funcoes.decrypt(Funcoes.dadosConfigurador.Senha)
            rpsInLogin.CodigoUsuario = Funcoes.dadosConfigurador.Usuario
            rpsIn.Login = rpsInLogin
            rpsIn.SDTRPS = rpsInSdtrps
        End Sub

        ''' <summary>
        ''' When a cancellation reply says the note was cancelled, or already was, a one-note batch
        ''' with status "C" is sent for the same RPS number. The note's date, series, service item
        ''' and ISS rate are reused, and the remaining fields are filled with fixed values.
        ''' </summary>
        Private Shared Sub RegistraSequenciaRpsCancelada(xmlRetornoCancelamento As String, numeroRps As Integer)
            ' The phrase test is done on the uppercased reply text, so both phrases must appear in
            ' it exactly as written here.
            If (xmlRetornoCancelamento.ToUpper.Contains("NOTA CANCELADA COM SUCESSO") OrElse xmlRetornoCancelamento.ToUpper.Contains("NOTA JÁ ESTÁ CANCELADA")) Then
                ' The RPS is looked up by company, the global series and the number. If it is not
                ' found, nota is Nothing, and the exception reaches the Catch of the calling
                ' TransmitirServicos.
                Dim nota As Models.NotaDados = Models.NotaDados.listarNotas(Funcoes.vCODEMPRESA, Funcoes.vSERIE, numeroRps, numeroRps, New List(Of CodigosTributacaoNFSe), String.Empty, False, False, True, True).FirstOrDefault()
                Dim listaNotasCanceladas As New List(Of Models.NotaDados)

                ' Status "C" makes the no-reference builder write TipoNFS as "RPC". The company
                ' itself is sent as the tomador.
                listaNotasCanceladas.Add(New Models.NotaDados() With {
                                      .NumeroRps = numeroRps,
                                      .DataEmissao = nota.DataEmissao,
                                      .SerieRps = nota.SerieRps,
                                      .Status = "C",
                                      .ItemListaServico = nota.ItemListaServico,
                                      .DiscriminacaoServico = "Cancelamento RPS",
                                      .Endereco = "Logradouro",
                                      .Bairro = "Bairro",
                                      .Cep = "000000000",
                                      .Cidade = "TABOÃO DA SERRA",
                                      .Estado = "SP",
                                      .IbgeNotaFiscal = "3509007",
                                      .IbgeClienteDadosGerais = "3509007",
                                      .IbgeIncidenciaIss = "3509007",
                                      .EnderecoNumero = "0",
                                      .ClienteRazao = Funcoes.dadosEmpresa.RazaoSocial,
                                      .ClienteInscricaoMunicipal = String.Empty,
                                      .ComplementoEndereco = String.Empty,
                                      .CnpjCpf = "00.000.000-00",
                                      .MunicipioIss = "TABOÃO DA SERRA",
                                      .ClienteNaturezaOperacao = If(Funcoes.dadosEmpresa.OptanteSimples, "4", "1"),
                                      .ClienteTelefone = "00000000000",
                                      .AliquotaISS = nota.AliquotaISS})

                ' The file name is the cancellation path with "CancelarNfse_" changed to
                ' "CancelarRPS_". This keeps the request, and the reply saved under the same name,
                ' separate from the cancellation files.
                Dim path As String = Funcoes.RetornaPathPorServico(Servicos.CancelarNfse, False, Funcoes.vNUMEROLOTE, numeroRps, numeroRps, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False).Replace("\CancelarNfse_", "\CancelarRPS_")
                MontarXml(listaNotasCanceladas, path, False)
                ' This is called only from the no-reference branch, so MontarXml writes through
                ' MontarXmlEnvioSemReferencia. The send runs as EnviarLoteRps without a
                ' certificate and does not lead back here.
                ConamWs.TransmitirServicos(Servicos.EnviarLoteRps, path)
            End If
        End Sub

        ''' <summary>
        ''' Asks the service for the print link of one NFS-e and returns the text between the first
        ''' LinkImpressao tags. On a failed request, a missing tag or an exception, it returns an
        ''' empty string.
        ''' </summary>
        Private Shared Function ConsultarUrlNfse(ByVal numeroNfse As String, ByVal numeroRPS As String, ByVal dataEmissaoNFSe As String) As String
            Try

                Dim usuario As String = Funcoes.dadosConfigurador.Usuario
                Dim senha As String = Funcoes.decrypt(Funcoes.dadosConfigurador.Senha)
                Dim retorno As String = String.Empty
                Dim nomeMetodo As String = "IMPRESSAOLINKNFSE"

                ' The inner request is escaped with &lt; and &gt;, so it travels as text inside
                ' Xml_entrada rather than as child elements. Competence month and year come from
                ' the NFS-e date, the RPS series from vSERIE, and the note series is fixed to NFE.
                Dim xmlSoap As String = $"<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                                    <Body>
                                        <ws_nfe.{nomeMetodo} xmlns=""NFe"">
                                            <Xml_entrada>
                                                &lt;SDT_IMPRESSAO_IN xmlns=""NFe""&gt;
                                                    &lt;Login&gt;
                                                        &lt;CodigoUsuario&gt;{usuario}&lt;/CodigoUsuario&gt;
                                                        &lt;CodigoContribuinte&gt;{senha}&lt;/CodigoContribuinte&gt;
                                                        &lt;Versao&gt;2.00&lt;/Versao&gt;
                                                    &lt;/Login&gt;
                                                    &lt;Nota&gt;
                                                        &lt;Competencia_Mes&gt;{CDate(dataEmissaoNFSe).Month}&lt;/Competencia_Mes&gt;
                                                        &lt;Competencia_Ano&gt;{CDate(dataEmissaoNFSe).Year}&lt;/Competencia_Ano&gt;
                                                        &lt;RPS_Serie&gt;{Funcoes.vSERIE}&lt;/RPS_Serie&gt;
                                                        &lt;RPS_Numero&gt;{numeroRPS}&lt;/RPS_Numero&gt;
                                                        &lt;Nota_Serie&gt;NFE&lt;/Nota_Serie&gt;
                                                        &lt;Nota_Numero&gt;{numeroNfse}&lt;/Nota_Numero&gt;
                                                    &lt;/Nota&gt;
                                                &lt;/SDT_IMPRESSAO_IN&gt;
                                            </Xml_entrada>
                                        </ws_nfe.{nomeMetodo}>
                                    </Body>
                                </Envelope>"

                Dim requestAction As String = $"NFeaction/AWS_NFE.{nomeMetodo}"
                Dim requestUri As String = Funcoes.dadosConfigurador.UrlWebService.Replace("?wsdl", "")

                ' No client certificate is passed for this request, unlike the RPS sends.
                If (Funcoes.RequisicaoWebServiceRestSharp(Servicos.ConsultarUrlNfse, requestAction, requestUri, xmlSoap, retorno, Nothing, True, Text.Encoding.UTF8, True, False, True, True, Nothing, "")) Then
                    If Not String.IsNullOrWhiteSpace(retorno) AndAlso retorno.Contains("<LinkImpressao>") AndAlso retorno.Contains("</LinkImpressao>") Then
                        ' The start index skips past the opening tag. The substring length is the
                        ' gap up to the closing tag, so no XML parsing is needed.
                        Dim indexinicio As Integer = retorno.IndexOf("<LinkImpressao>") + "<LinkImpressao>".Length
                        Dim indexTermino As Integer = retorno.IndexOf("</LinkImpressao>")

                        Return retorno.Substring(indexinicio, indexTermino - indexinicio)
                    Else
                        Return String.Empty
                    End If
                Else
                    Return String.Empty
                End If

            Catch ex As Exception
                ' The failure is shown to the user and the flow continues to the empty return, so
                ' the caller stores an empty URL.
                MsgBox(GetExceptionInfo(ex, "ConamWs.ConsultarUrlNfse()"), MsgBoxStyle.Information, "Atenção")
            End Try
            Return String.Empty
        End Function

#End Region

    End Class
End Namespace
