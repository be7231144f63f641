Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml

Namespace Integracoes
''' <summary>
''' Builds ABRASF 2.01 request files, sends signed files to a city web service chosen by the
''' company's city, and turns the saved reply into a DataTable while updating the lote and RPS
''' records. Every member is Shared and reads or writes the global state in Util.Funcoes, such as
''' vNUMEROLOTE, vPROTOCOLO, vSERIE and dadosEmpresa.
''' </summary>
Public Class WebGoverno

    ''' <summary>
    ''' Every PadraoAbrasf generator in this class gets this namespace. The header built in
    ''' TransmitirServicos repeats the same URI as a literal, so a change here must also be made
    ''' there.
    ''' </summary>
    Private Const nameSpaceXml As String = "http://www.abrasf.org.br/nfse.xsd"

    ''' <summary>
    ''' Writes one lote file at path for the given notes, using the lote number in vNUMEROLOTE and
    ''' version "2.01". On any exception it ends the SQL transaction, shows a message and returns
    ''' False instead of rethrowing, so callers must check the result.
    ''' </summary>
    Public Shared Function MontarXml(ByVal listaNotas As List(Of Models.NotaDados), ByVal [path] As String) As Boolean
        Try
            ' The two calls differ only in the thirteenth and fourteenth arguments. They are
            ' False, False when the company's IBGE code is the single listed value, and True, True
            ' otherwise. What those flags control is decided inside PadraoAbrasf.
            If {"5205109"}.Contains(Util.Funcoes.dadosEmpresa.IBGE) Then
                PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, Util.Funcoes.vNUMEROLOTE, [path], False, nameSpaceXml, "2.01", True, True, Nothing, False, False, True, False, False, True, 2, False, False, False)
            Else
                PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, Util.Funcoes.vNUMEROLOTE, [path], False, nameSpaceXml, "2.01", True, True, Nothing, False, False, True, True, True, True, 2, False, False, False)
            End If
            Return True
        Catch ex As Exception
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the path of the full lote file, or an empty string on failure. After the lote file
    ''' is written, each note is also rebuilt on its own so that its RPS XML can be stored
    ''' separately through GravarXmlRps. The path comes from the global lote, note range, series and
    ''' company values.
    ''' </summary>
    Public Shared Function GerarXml(ByVal listaNotas As List(Of Models.NotaDados)) As String
        Dim pathArqRps As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, "", False)
        Try
            ' Removing the old file keeps a previous lote from being reused if generation stops
            ' before it writes a new one.
            If File.Exists(pathArqRps) Then
                File.Delete(pathArqRps)
            End If
            ' MontarXml has already shown the error and ended the transaction, so only the empty
            ' result is passed on.
            If Not MontarXml(listaNotas, pathArqRps) Then
                Return String.Empty
            End If
            ' Each note goes to a temp file in the application folder named after its RPS number
            ' and series. For example, RPS 15 with series A gives TempWebGoverno15_A.xml. The file
            ' is stored and then deleted. If any note throws, the catch clears the path even
            ' though the lote file was already written.
            listaNotas.ForEach(Sub(x)
                                   Dim tempPath = $"{Application.StartupPath}\TempWebGoverno{x.NumeroRps}_{x.SerieRps}.xml"
                                   MontarXml(New List(Of Models.NotaDados) From {x}, tempPath)
                                   Util.Funcoes.GravarXmlRps(tempPath, Util.Funcoes.dadosEmpresa.CodEmpresa, Util.Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(tempPath)
                               End Sub)
        Catch ex As Exception
            ' An empty return is how callers detect failure. A lote file written before the
            ' exception stays on disk.
            pathArqRps = ""
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try
        Return pathArqRps
    End Function

    ''' <summary>
    ''' Writes the lote query request for the given protocol and returns its path, or an empty
    ''' string when generation throws. The path is keyed by lote number, the global series and the
    ''' company, with both note numbers set to zero.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(ByVal codEmpresa As String, ByVal protocolo As String, ByVal numeroLote As String) As String
        Dim pathArqConsultaLote As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, Util.Funcoes.vSERIE, codEmpresa, "", False)
        Try
            ' Errors while deleting are ignored. The generator below then either overwrites the
            ' file or fails and is reported on its own.
            If File.Exists(pathArqConsultaLote) Then
                File.Delete(pathArqConsultaLote)
            End If
        Catch
        End Try

        Try
            Call PadraoAbrasf.GerarXmlConsultaLoteRpsV200(pathArqConsultaLote, protocolo, nameSpaceXml, Nothing)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarLoteRpsEnvio."), MsgBoxStyle.Critical, "Informação")
            pathArqConsultaLote = ""
        End Try


        Return pathArqConsultaLote
    End Function

    ''' <summary>
    ''' Writes the query-by-RPS request. The RPS number and series identify the note, and the lote
    ''' number and company only shape the file path. Returns the path, or an empty string if
    ''' generation throws.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(ByVal codEmpresa As String, ByVal numeroNota As String, ByVal serie As String, ByVal numeroLote As String) As String
        Dim pathArqConsultaNfse As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroNota, 0, serie, codEmpresa, "", False)

        Try
            If File.Exists(pathArqConsultaNfse) Then
                File.Delete(pathArqConsultaNfse)
            End If
        Catch
        End Try

        Try
            Call PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(pathArqConsultaNfse, numeroNota, serie, nameSpaceXml, Nothing)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarNfseRpsEnvio."), MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return pathArqConsultaNfse
    End Function

    ''' <summary>
    ''' Writes the cancellation request for one NFS-e and returns its path, or an empty string on
    ''' error. The path is keyed by company and NFS-e number, with lote and notes at zero and an
    ''' empty series. Unlike the two query functions, no existing file is deleted first.
    ''' </summary>
    Public Shared Function CancelarNfseEnvio(ByVal codigoEmpresa As String, ByVal numeroNfse As String, ByVal codigoCancelamento As String) As String
        Dim pathXml = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroNfse, False)

        Try
            Call PadraoAbrasf.GerarXmlCancelamentoNfseV200(pathXml, numeroNfse, codigoCancelamento, nameSpaceXml, Nothing, False)
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "CancelarNfse."), MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return pathXml
    End Function

    ''' <summary>
    ''' Loads the signed file, sends the header and the document to the city's NfseWSService through
    ''' RequisicaoWebService, and saves the reply in PATH_Respostas under the request's file name,
    ''' which is where ProcessarRespostas reads it later. Returns True on success, and also when an
    ''' error happened but a reply body was still received.
    ''' </summary>
    Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal pathArquivoAssinado As String, Optional ByVal certificado As X509Certificate2 = Nothing) As Boolean

        Dim responseXml = String.Empty
        Dim xmlDoc = New XmlDocument()

        Dim nomeArqRequestXml = Path.GetFileName(pathArquivoAssinado)
        Dim nomeArqResponseXml = Util.Funcoes.PATH_Respostas & nomeArqRequestXml
        Dim nomeMetodo As String = String.Empty
        ' The header's namespace and version must match those used to build the body. Each {""""}
        ' inserts one literal double quote.
        Dim cabecalhoXml As String = $"<cabecalho xmlns={""""}http://www.abrasf.org.br/nfse.xsd{""""} versao={""""}2.01{""""}><versaoDados>2.01</versaoDados></cabecalho>"
        Dim msgRetornoWebService As String = String.Empty
        ' The operation name depends on both city and service. It stays empty for ConsultarNfse,
        ' ConsultarNfseFaixa, any other service, and any city other than the two handled.
        nomeMetodo = ObterNomeMetodo(servico, nomeMetodo)

        Try
            xmlDoc.Load(pathArquivoAssinado)
            ' The request data is a two-element array: the header first, then the whole signed
            ' document as text.
            Dim dadosXml As String() = {cabecalhoXml, xmlDoc.OuterXml}

            ' Only production is handled. In any other environment the exception reaches the catch
            ' with responseXml still empty, so the message is shown and False is returned.
            If Util.Funcoes.dadosConfigurador.AmbienteProducao Then

                ' The city match is exact and case-sensitive. Any other city sends nothing, which
                ' leaves responseXml empty and leads to the no-response message below.
                If Util.Funcoes.dadosEmpresa.Cidade.Equals("CATALAO") Then
                    Util.Funcoes.RequisicaoWebService(Of ServiceNFSe.WEBGOVERNO_Catalao_GO_P.NfseWSService)(nomeMetodo, dadosXml, certificado, responseXml, msgRetornoWebService)
                ElseIf Util.Funcoes.dadosEmpresa.Cidade.Equals("PIRENOPOLIS") Then
                    ' These ServicePointManager settings apply to the whole process and remain in
                    ' effect for later requests, including later Catalão calls.
                    ServicePointManager.Expect100Continue = False
                    ServicePointManager.ServerCertificateValidationCallback = Nothing
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    Util.Funcoes.RequisicaoWebService(Of ServiceNFSe.WEBGOVERNO_Pirenopolis_NFSeWS_P.NfseWSService)(nomeMetodo, dadosXml, certificado, responseXml, msgRetornoWebService)
                End If

            Else
                Throw New Exception("Não há ambiente de homologação disponível.")
            End If

            ' A non-empty error text from RequisicaoWebService becomes an exception so it reaches
            ' the catch. If a reply body also arrived, the catch still stores it and returns True.
            If Not String.IsNullOrWhiteSpace(msgRetornoWebService) Then
                Throw New Exception(msgRetornoWebService)
            End If

            If File.Exists(pathArquivoAssinado) Then
                nomeArqRequestXml = Path.GetFileName(pathArquivoAssinado)
            End If

            ' Comparing a String with Nothing using = is true for both Nothing and "", so an empty
            ' reply counts as no reply.
            If responseXml = Nothing Then
                MsgBox(" Não houve resposta do Web Service, possíveis problemas:" & vbNewLine & "- Bloqueio por Proxy ou Firewall;" & vbNewLine & "- Problemas com a conexão;" & vbNewLine & "- Problemas com o Web Service;", MsgBoxStyle.Critical, "Informação")
                Return False
            End If

            ' The reply is parsed before saving, so only well-formed XML is written here. A
            ' malformed reply throws, and the catch stores it through GravarRetornoWsXmlPadrao
            ' instead.
            Dim xmlResp As New XmlDocument()
            xmlResp.LoadXml(responseXml)
            xmlResp.Save(nomeArqResponseXml)
        Catch objException As Exception
            ' When any reply text exists, it is written using the ABRASF message element names and
            ' treated as success, leaving ProcessarRespostas to read the errors in it.
            If Not String.IsNullOrWhiteSpace(responseXml) Then
                Util.Funcoes.GravarRetornoWsXmlPadrao(servico, responseXml, nomeArqResponseXml, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            End If
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(objException, "TransmitirServicos. Servico: " & servico), MsgBoxStyle.Critical, "Informação")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Maps a service to the web service operation name. Both city branches give the same names,
    ''' and any other city gets an empty string.
    ''' </summary>
    Private Shared Function ObterNomeMetodo(servico As Enumeradores.Servicos, metodo As String) As String
        Dim nomeRetorno = String.Empty
        If Util.Funcoes.dadosEmpresa.Cidade.Equals("CATALAO") Then
            Select Case servico
                Case Enumeradores.Servicos.EnviarLoteRps
                    nomeRetorno = "RecepcionarLoteRps"
                Case Enumeradores.Servicos.ConsultarLoteRps
                    nomeRetorno = "ConsultarLoteRps"
                Case Enumeradores.Servicos.ConsultarNfsePorRps
                    nomeRetorno = "ConsultarNfsePorRps"
                Case Enumeradores.Servicos.CancelarNfse
                    nomeRetorno = "CancelarNfse"
                ' These two cases have no body, so they return an empty name, the same as any
                ' service not listed.
                Case Enumeradores.Servicos.ConsultarNfse
                Case Enumeradores.Servicos.ConsultarNfseFaixa

            End Select
        ElseIf Util.Funcoes.dadosEmpresa.Cidade.Equals("PIRENOPOLIS") Then
            Select Case servico
                Case Enumeradores.Servicos.EnviarLoteRps
                    nomeRetorno = "RecepcionarLoteRps"
                Case Enumeradores.Servicos.ConsultarLoteRps
                    nomeRetorno = "ConsultarLoteRps"
                Case Enumeradores.Servicos.ConsultarNfsePorRps
                    nomeRetorno = "ConsultarNfsePorRps"
                Case Enumeradores.Servicos.CancelarNfse
                    nomeRetorno = "CancelarNfse"
                Case Enumeradores.Servicos.ConsultarNfse
                Case Enumeradores.Servicos.ConsultarNfseFaixa

            End Select
        End If

        Return nomeRetorno
    End Function
    ''' <summary>
    ''' Reads the saved reply and returns a DataTable whose columns depend on the outcome: error
    ''' messages, lote receipt, generated notes, a plain situação, or a cancellation. It also
    ''' updates the lote and RPS records and sets the shared vPROTOCOLO. On an exception it shows a
    ''' message and returns whatever table had been built so far.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable

        Dim dtRespostas As New DataTable
        Dim ds As New DataSet
        Dim dr As DataRow = Nothing

        Try

            ' ReadXml infers one table per repeated or nested element. Tables are therefore found
            ' by element name, and rows in different tables are matched by index.
            ds.ReadXml(arquivoResposta)

            ' An error list takes priority over the service-specific parsing for every service.
            ' Either list table being present leads straight to reading a MensagemRetorno table.
            If ds.Tables.Contains("ListaMensagemRetornoLote") Or ds.Tables.Contains("ListaMensagemRetorno") Then
                Dim Codigo = ""
                Dim Mensagem = ""
                Dim Correcao = ""
                Dim MsgConcatenada = ""

                If Not dtRespostas.Columns.Contains("NumeroLote") Then
                    dtRespostas.Columns.Add("NumeroLote", GetType(String))
                End If
                If Not dtRespostas.Columns.Contains("Situacao") Then
                    dtRespostas.Columns.Add("Situacao", GetType(String))
                End If
                If Not dtRespostas.Columns.Contains("Codigo") Then
                    dtRespostas.Columns.Add("Codigo", GetType(String))
                End If
                If Not dtRespostas.Columns.Contains("Mensagem") Then
                    dtRespostas.Columns.Add("Mensagem", GetType(String))
                End If
                If Not dtRespostas.Columns.Contains("Correcao") Then
                    dtRespostas.Columns.Add("Correcao", GetType(String))
                End If

                For i = 0 To ds.Tables("MensagemRetorno").Rows.Count - 1
                    ' Each field is read only when ReadXml inferred that column. A message without
                    ' the field keeps the empty initial value.
                    If ds.Tables("MensagemRetorno").Columns.Contains("Codigo") Then Codigo = Util.Funcoes.retornarCampoXml(ds, "MensagemRetorno", i, "Codigo", False)
                    If ds.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then Mensagem = Util.Funcoes.retornarCampoXml(ds, "MensagemRetorno", i, "Mensagem", False)
                    If ds.Tables("MensagemRetorno").Columns.Contains("Correcao") Then Correcao = Util.Funcoes.retornarCampoXml(ds, "MensagemRetorno", i, "Correcao", False)

                    ' Each message adds one segment ending in ";". For example, Codigo "E10",
                    ' Mensagem "Duplicado" and an empty Correcao give "E10: Duplicado-;".
                    MsgConcatenada += If(String.IsNullOrEmpty(Codigo), "", Codigo & ": ") + If(String.IsNullOrEmpty(Mensagem), "", Mensagem & "-") + If(String.IsNullOrEmpty(Correcao), ";", Correcao & ";")

                    dr = dtRespostas.NewRow
                    dr("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                    dr("Situacao") = "Processado com Erro"
                    dr("Codigo") = Codigo
                    dr("Mensagem") = Mensagem
                    dr("Correcao") = Correcao
                    dtRespostas.Rows.Add(dr)

                Next
                ' Cancellation errors only fill the table. Every other service marks the lote
                ' "Processado com Erro" with the joined text and the current vPROTOCOLO.
                If servico <> Enumeradores.Servicos.CancelarNfse Then Sollemex.UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now, Util.Funcoes.vPROTOCOLO, "Processado com Erro", MsgConcatenada, False)
                Return dtRespostas
            End If

            Select Case servico
                Case Enumeradores.Servicos.EnviarLoteRps
                    Dim dtEnvioLoteRPSresposta = ""

                    If Not dtRespostas.Columns.Contains("NumeroLote") Then
                        dtRespostas.Columns.Add("NumeroLote", GetType(String))
                    End If

                    If Not dtRespostas.Columns.Contains("Situacao") Then
                        dtRespostas.Columns.Add("Situacao", GetType(String))
                    End If

                    If Not dtRespostas.Columns.Contains("Protocolo") Then
                        dtRespostas.Columns.Add("Protocolo", GetType(String))
                    End If

                    If Not dtRespostas.Columns.Contains("DataRecebimento") Then
                        dtRespostas.Columns.Add("DataRecebimento", GetType(String))
                    End If

                    ' The protocol is kept in the shared vPROTOCOLO, which later lote updates use.
                    ' Replacing "T" turns "yyyy-MM-ddTHH:mm:ss" into "yyyy-MM-dd HH:mm:ss" before
                    ' it is stored on the lote.
                    Util.Funcoes.vPROTOCOLO = Util.Funcoes.retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "Protocolo", False)
                    dtEnvioLoteRPSresposta = Util.Funcoes.retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "DataRecebimento", False).Replace("T", " ")

                    dr = dtRespostas.NewRow
                    dr("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                    dr("Situacao") = "Enviado"
                    dr("Protocolo") = Util.Funcoes.vPROTOCOLO
                    dr("DataRecebimento") = dtEnvioLoteRPSresposta
                    dtRespostas.Rows.Add(dr)

                    Sollemex.UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, dtEnvioLoteRPSresposta, Util.Funcoes.vPROTOCOLO, "Enviado", "", False)
                    Return dtRespostas

                Case Enumeradores.Servicos.ConsultarLoteRps,
                     Enumeradores.Servicos.ConsultarNfsePorRps,
                     Enumeradores.Servicos.EnviarLoteRpsSincrono

                    Dim dtSituacao = ""

                    ' Situação codes 1 to 4 are replaced by text. Any other code stays as the raw
                    ' value.
                    If ds.Tables.Contains("ConsultarLoteRpsResposta") Then
                        If ds.Tables("ConsultarLoteRpsResposta").Columns.Contains("Situacao") Then dtSituacao = Util.Funcoes.retornarCampoXml(ds, "ConsultarLoteRpsResposta", 0, "Situacao", False)
                        If dtSituacao = "1" Then dtSituacao = "Não Recebido"
                        If dtSituacao = "2" Then dtSituacao = "Não Processado"
                        If dtSituacao = "3" Then dtSituacao = "Processado com Erro"
                        If dtSituacao = "4" Then dtSituacao = "NFS-e Gerada"
                    End If

                    ' A synchronous reply brings its own protocol, which replaces the shared
                    ' vPROTOCOLO used by the lote update below.
                    If ds.Tables.Contains("EnviarLoteRpsSincronoResposta") Then
                        If ds.Tables("EnviarLoteRpsSincronoResposta").Columns.Contains("Protocolo") Then
                            Util.Funcoes.vPROTOCOLO = Util.Funcoes.retornarCampoXml(ds, "EnviarLoteRpsSincronoResposta", 0, "Protocolo", False)
                        End If
                    End If

                    ' OBS: EnviarLoteRpsSincrono ja retorna as notas, ja que é processado na hora do envio.
                    If dtSituacao = "NFS-e Gerada" Or dtSituacao = "" Then
                        ' An empty situação, as in a query-by-RPS or synchronous reply with no
                        ' ConsultarLoteRpsResposta table, is handled the same way as generated
                        ' notes.
                        If Not dtRespostas.Columns.Contains("Lote") Then
                            dtRespostas.Columns.Add("Lote", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("NFS-e") Then
                            dtRespostas.Columns.Add("NFS-e", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("Autenticidade") Then
                            dtRespostas.Columns.Add("Autenticidade", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("Data Emissão NFS-e") Then
                            dtRespostas.Columns.Add("Data Emissão NFS-e", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("Número RPS") Then
                            dtRespostas.Columns.Add("Número RPS", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("Série RPS") Then
                            dtRespostas.Columns.Add("Série RPS", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("Tomador") Then
                            dtRespostas.Columns.Add("Tomador", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("ISS Retido") Then
                            dtRespostas.Columns.Add("ISS Retido", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("Valor ISS") Then
                            dtRespostas.Columns.Add("Valor ISS", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("URL NFS-e") Then
                            dtRespostas.Columns.Add("URL NFS-e", GetType(String))
                        End If
                        ' Row i of CompNfse is paired with row i of InfNfse, IdentificacaoRps,
                        ' Tomador, Servico and Valores, so each note must have exactly one of
                        ' each. If CompNfse is missing, an exception is thrown and the outer catch
                        ' shows it.
                        For i = 0 To ds.Tables("CompNfse").Rows.Count - 1
                            dr = dtRespostas.NewRow
                            dr("Lote") = Util.Funcoes.vNUMEROLOTE
                            dr("NFS-e") = Util.Funcoes.retornarCampoXml(ds, "InfNfse", i, "Numero", False)
                            dr("Autenticidade") = Util.Funcoes.retornarCampoXml(ds, "InfNfse", i, "CodigoVerificacao", False)
                            dr("Data Emissão NFS-e") = Util.Funcoes.retornarCampoXml(ds, "InfNfse", i, "DataEmissao", False).Replace("T", " ")
                            dr("Número RPS") = Util.Funcoes.retornarCampoXml(ds, "IdentificacaoRps", i, "Numero", False)
                            dr("Série RPS") = Util.Funcoes.retornarCampoXml(ds, "IdentificacaoRps", i, "Serie", False)
                            dr("Tomador") = Util.Funcoes.retornarCampoXml(ds, "Tomador", i, "RazaoSocial", False)
                            ' An IssRetido value of "1" is shown as SIM, and any other value,
                            ' including a missing one, as NAO.
                            dr("ISS Retido") = If(Util.Funcoes.retornarCampoXml(ds, "Servico", i, "IssRetido", False) = "1", "SIM", "NAO")
                            dr("Valor ISS") = Util.Funcoes.retornarCampoXml(ds, "Valores", i, "ValorIss", False)
                            ' The configured template has its "{CV}" marker replaced by the
                            ' verification code. For example, code AB12 gives the template with
                            ' AB12 in place of the marker.
                            dr("URL NFS-e") = Util.Funcoes.dadosConfigurador.UrlAutenticidade.Replace("{CV}", dr("Autenticidade").ToString)
                            dtRespostas.Rows.Add(dr)
                        Next

                        ' Records are updated only when at least one note was read. Each RPS is
                        ' then checked for a link to an order, and when one is found the returned
                        ' call number is used to register the emission event.
                        If dtRespostas.Rows.Count > 0 Then
                            Sollemex.UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now, Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", "", False)
                            Sollemex.UPDATE_RPS(dtRespostas)
                            For Each row As DataRow In dtRespostas.Rows
                                Dim numeroChamadoOS As String = String.Empty
                                If Util.Funcoes.VerificaRPSgeradaOS(row("Número RPS"), Util.Funcoes.vSERIE, numeroChamadoOS) Then
                                    Util.Funcoes.RegistraEventoEmissaoNFSeOS(row("NFS-e"), Util.Funcoes.vSERIE, row("Número RPS"), numeroChamadoOS)
                                End If
                            Next
                        End If
                    Else

                        ' Any other situação produces a single row with that text, and the lote
                        ' record gets the same text.
                        If Not dtRespostas.Columns.Contains("Lote") Then
                            dtRespostas.Columns.Add("Lote", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("Situação") Then
                            dtRespostas.Columns.Add("Situação", GetType(String))
                        End If

                        dr = dtRespostas.NewRow
                        dr("Lote") = Util.Funcoes.vNUMEROLOTE
                        dr("Situação") = dtSituacao
                        dtRespostas.Rows.Add(dr)

                        Sollemex.UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now, Util.Funcoes.vPROTOCOLO, dtSituacao, "", False)

                    End If
                    Return dtRespostas

                Case Enumeradores.Servicos.CancelarNfse
                    ' Without a RetCancelamento table, the table comes back empty and nothing is
                    ' updated.
                    If ds.Tables.Contains("RetCancelamento") Then

                        If Not dtRespostas.Columns.Contains("Lote") Then
                            dtRespostas.Columns.Add("Lote", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("Número RPS") Then
                            dtRespostas.Columns.Add("Número RPS", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("NFS-e") Then
                            dtRespostas.Columns.Add("NFS-e", GetType(String))
                        End If
                        If Not dtRespostas.Columns.Contains("Data Hora Cancelamento") Then
                            dtRespostas.Columns.Add("Data Hora Cancelamento", GetType(String))
                        End If
                        Dim DataCancelamentoNFSe As String = ""
                        ' The NFS-e number in the reply goes into the WHERE clause, while the
                        ' returned row shows the numeroNfse argument.
                        Dim numeroNfseCancelada = CStr(ds.Tables("IdentificacaoNfse").Rows(0)("Numero"))
                        Try
                            ' The date is read from Confirmacao first. If that table or column is
                            ' missing, it falls back to CancelarNfseResposta. If both fail, the
                            ' outer catch shows the error and the table is returned with columns
                            ' but no rows.
                            DataCancelamentoNFSe = ds.Tables("Confirmacao").Rows(0)("DataHora").ToString.Trim.Replace("T", " ")
                        Catch ex As Exception
                            DataCancelamentoNFSe = ds.Tables("CancelarNfseResposta").Rows(0)("DataHora").ToString.Trim.Replace("T", " ")
                        End Try

                        dr = dtRespostas.NewRow
                        dr("Lote") = Util.Funcoes.vNUMEROLOTE
                        dr("Número RPS") = numeroRps
                        dr("NFS-e") = numeroNfse
                        dr("Data Hora Cancelamento") = DataCancelamentoNFSe

                        dtRespostas.Rows.Add(dr)

                        Using cmd As New SqlClient.SqlCommand
                            cmd.CommandText = "UPDATE RPS SET DataCancelamento=@DataCancelamento, StatusRps=@Status WHERE NumeroLote=@NumeroLote AND NumeroRPS=@NumeroRPS AND SerieRps=@Serie AND NumeroNFSe=@NumeroNFSe AND CodEmpresa=@CodEmpresa AND RPSProducao=@Ambiente;"
                            cmd.Connection = Util.Funcoes.strConn1
                            ' CDate parses the text in the current culture, and the result is
                            ' written as "yyyy/MM/dd HH:mm:ss". Val reads the leading number of
                            ' each text, so Val("12A") is 12 and non-numeric text gives 0.
                            cmd.Parameters.AddWithValue("@DataCancelamento", Format(CDate(DataCancelamentoNFSe), "yyyy/MM/dd HH:mm:ss"))
                            cmd.Parameters.AddWithValue("@Status", "C")
                            cmd.Parameters.AddWithValue("@NumeroLote", Val(Util.Funcoes.vNUMEROLOTE))
                            cmd.Parameters.AddWithValue("@NumeroRPS", Val(numeroRps))
                            cmd.Parameters.AddWithValue("@NumeroNFSe", Val(numeroNfseCancelada))
                            cmd.Parameters.AddWithValue("@CodEmpresa", Val(Util.Funcoes.vCODEMPRESA))
                            cmd.Parameters.AddWithValue("@Serie", serieRps)
                            ' Matching RPSProducao to the current environment flag means only rows
                            ' from that environment are marked cancelled.
                            cmd.Parameters.AddWithValue("@Ambiente", Util.Funcoes.dadosConfigurador.AmbienteProducao)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                    Return dtRespostas
            End Select

        Catch ex As Exception
            ' The service value is added to the message text. The table is returned in whatever
            ' state it had reached.
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "processarRespostas. Serviço: " & servico), MsgBoxStyle.Critical, "Erro")
        End Try

        Return dtRespostas
    End Function

End Class
End Namespace
