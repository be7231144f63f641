' Builds the XML documents that the GIAP municipal NFS-e web service expects, posts them, and
' turns its replies into result tables and database updates. GerarXml writes a batch of RPS notes
' through MontarXml. CancelarNfse and ConsultarNfse write small request files. Each returned path
' is then handed to TransmitirServicos, which saves the service's reply under PATH_Respostas with
' the same file name. ProcessarRespostas reads that saved reply back. All methods are shared and
' read company and configuration values from dadosEmpresa, dadosConfigurador and the vNUMEROLOTE,
' vSERIE and vPROTOCOLO variables, so those must be loaded before any call.
Imports System.IO
Imports System.Net.Http
Imports System.Xml
Imports RestSharp
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Models
Imports ServiceNFSe.ServiceLoteRps
Imports ServiceNFSe.Util

Namespace Integracoes
''' <summary>
''' Holds no state of its own; every method works only through its arguments, the files it writes
''' and the shared company and configuration values.
''' </summary>
Public Class Giap

    ''' <summary>
    ''' Writes one notaFiscal element per note under a single nfe root and overwrites any file
    ''' already at path. GerarXml calls it both for the whole batch and for each note alone, so both
    ''' files share this exact layout.
    ''' </summary>
    Private Shared Sub MontarXml(lista As List(Of NotaDados), path As String)
        Using writer As XmlTextWriter = New XmlTextWriter(path, System.Text.Encoding.UTF8)
            writer.Formatting = Formatting.Indented
            writer.WriteStartDocument()
            writer.WriteStartElement("nfe")

            For Each nota In lista
                writer.WriteStartElement("notaFiscal")
                writer.WriteStartElement("dadosPrestador")
                ' DataEmissao is converted with CDate before formatting, so it must parse as a
                ' date; otherwise the exception ends the whole file.
                writer.WriteElementString("dataEmissao", Format(CDate(nota.DataEmissao), "dd/MM/yyyy"))
                writer.WriteElementString("im", Left(dadosEmpresa.IM, 9))
                ' Pads short RPS numbers with zeros to six characters, e.g. "123" becomes
                ' "000123"; longer numbers are kept whole.
                writer.WriteElementString("numeroRps", nota.NumeroRps.PadLeft(6, "0"c))
                writer.WriteEndElement()
                writer.WriteStartElement("dadosServico")
                writer.WriteElementString("bairro", Left(nota.Bairro, 50))
                writer.WriteElementString("cep", nota.Cep)
                writer.WriteElementString("cidade", Left(If(Not String.IsNullOrWhiteSpace(nota.MunicipioIss), nota.MunicipioIss, nota.Cidade), 50))
                ' VB string equality treats Nothing as equal to String.Empty, so a missing
                ' complement also becomes "SEM COMPLEMENTO".
                writer.WriteElementString("complemento", If(nota.ComplementoEndereco = String.Empty, "SEM COMPLEMENTO", Left(nota.ComplementoEndereco, 35)))
                writer.WriteElementString("logradouro", Left(nota.Endereco, 50))
                ' The number element is omitted entirely when the configuration says not to send
                ' it; "S/N" becomes "000000", and "45" becomes "000045".
                If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    writer.WriteElementString("numero", If(nota.EnderecoNumero = "S/N", "000000", nota.EnderecoNumero.PadLeft(6, "0"c)))
                End If
                writer.WriteElementString("pais", "BRASIL")
                writer.WriteElementString("uf", If(Not String.IsNullOrWhiteSpace(nota.EstadoIss), nota.EstadoIss, nota.Estado))
                ' codObra is written only when the company IBGE code contains this value and the
                ' note carries a work code.
                If dadosEmpresa.IBGE.Contains("3513009") AndAlso Not String.IsNullOrWhiteSpace(nota.CodigoObra) Then
                    writer.WriteElementString("codObra", nota.CodigoObra)
                End If
                writer.WriteEndElement()
                writer.WriteStartElement("dadosTomador")
                writer.WriteElementString("bairro", Left(nota.Bairro, 50))
                writer.WriteElementString("cep", nota.Cep)
                writer.WriteElementString("cidade", Left(nota.Cidade, 50))
                writer.WriteElementString("complemento", If(nota.ComplementoEndereco = String.Empty, "SEM COMPLEMENTO", Left(nota.ComplementoEndereco, 35)))
                writer.WriteElementString("documento", nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", ""))
                ' A blank client e-mail is sent as "NT".
                writer.WriteElementString("email", If(String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital), "NT", nota.ClienteEmailNotaDigital))
                writer.WriteElementString("ie", nota.ClienteInscricaoEstadual)
                writer.WriteElementString("logradouro", Left(nota.Endereco, 50))
                writer.WriteElementString("nomeTomador", Left(nota.ClienteRazao, 50))
                If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    writer.WriteElementString("numero", If(nota.EnderecoNumero = "S/N", "000000", nota.EnderecoNumero.PadLeft(6, "0"c)))
                End If
                writer.WriteElementString("pais", "BRASIL")
                writer.WriteElementString("tipoDoc", If(nota.CnpjCpf.Contains("Cpf"), "F", "J"))
                writer.WriteElementString("uf", nota.Estado)
                writer.WriteEndElement()
                writer.WriteStartElement("detalheServico")
                ' Each federal withholding is sent only when its Deduz flag is set, otherwise
                ' "0.00". Invariant culture keeps a dot as the decimal separator, so 1234.5 is
                ' sent as "1234.50" on any machine locale.
                writer.WriteElementString("cofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                writer.WriteElementString("csll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                writer.WriteElementString("deducaoMaterial", "0.00")
                writer.WriteElementString("descontoIncondicional", "0.00")
                writer.WriteElementString("inss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                writer.WriteElementString("ir", If(nota.DeduzIR, nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                writer.WriteElementString("issRetido", If(nota.DeduzISS, "1", "0"))
                writer.WriteStartElement("item")
                ' AliquotaISS is held as a fraction and sent as a percentage, e.g. 0.05 becomes
                ' "5.00".
                writer.WriteElementString("aliquota", (nota.AliquotaISS * 100).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                writer.WriteElementString("codigo", nota.ItemListaServico)
                If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then
                    writer.WriteElementString("cnae", nota.CodigoCnae)
                End If
                ' The description text is cut to 1500 characters.
                writer.WriteElementString("descricao", Left(RetornaTextoNota(nota, True, False, True), 1500))
                writer.WriteElementString("valor", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                writer.WriteEndElement()
                writer.WriteElementString("obs", String.Empty)
                writer.WriteElementString("pisPasep", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                ' The first close ends detalheServico, and the one on the next line ends
                ' notaFiscal; obs and pisPasep sit after item, inside detalheServico.
                writer.WriteEndElement()
                writer.WriteEndElement()
            Next

            ' Closes the nfe root; disposing the writer at End Using flushes the file.
            writer.WriteEndElement()
        End Using
    End Sub

    ''' <summary>
    ''' Writes a cancellation request for one NFS-e number with the trimmed reason code. It returns
    ''' the file path for TransmitirServicos, or an empty string after showing the error when
    ''' writing fails.
    ''' </summary>
    Public Shared Function CancelarNfse(ByVal numeroNfse As String, codigoCancelamento As String) As String
        ' The path is derived from the service, company code and NFS-e number, so repeated
        ' cancellations of the same note overwrite the same file.
        Dim pathArquivo As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty,
                                                            CStr(vCODEMPRESA), numeroNfse, False)

        Try
            Using writer As XmlTextWriter = New XmlTextWriter(pathArquivo, System.Text.Encoding.UTF8)
                writer.Formatting = Formatting.Indented

                writer.WriteStartDocument()
                writer.WriteStartElement("nfe")
                writer.WriteStartElement("cancelaNota")
                writer.WriteElementString("codigoMotivo", codigoCancelamento.Trim)
                writer.WriteElementString("numeroNota", numeroNfse)
                writer.WriteEndElement()
                writer.WriteEndElement()
            End Using

            Return pathArquivo
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Writes a query keyed only by the company IM and the verification code. numeroNfseRps,
    ''' numerolote and serie affect only the file path. It returns the path, or an empty string
    ''' after an error message.
    ''' </summary>
    Public Shared Function ConsultarNfse(numeroNfseRps As String, codVerificacao As String, numerolote As String, Optional serie As String = "") As String
        Dim pathArquivo As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, numerolote, 0, 0, serie,
                                                            CStr(vCODEMPRESA), numeroNfseRps, False)

        Try
            Using writer As XmlTextWriter = New XmlTextWriter(pathArquivo, System.Text.Encoding.UTF8)
                writer.Formatting = Formatting.Indented

                writer.WriteStartDocument()
                writer.WriteStartElement("consulta")
                writer.WriteElementString("inscricaoMunicipal", dadosEmpresa.IM)
                writer.WriteElementString("codigoVerificacao", codVerificacao)
                writer.WriteEndElement()
            End Using

            Return pathArquivo
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ConsultarNfse"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Posts a request file and stores the reply XML under PATH_Respostas with the request's file
    ''' name, which is where ProcessarRespostas is later pointed. It returns True when a reply was
    ''' stored and False when nothing usable came back or the call failed.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String) As Boolean
        Dim fileName As String = Path.GetFileName(pathArquivoAssinado)
        Dim arquivoSaidaResposta As String = PATH_Respostas & fileName
        Dim respostaWs As String = ""

        Try
            Dim xmlDoc As XmlDocument = New XmlDocument()
            ' The file is loaded and re-serialised through OuterXml, so the body sent is the
            ' document without the indentation written by the XmlTextWriter.
            xmlDoc.Load(pathArquivoAssinado)
            Dim urlServico = String.Empty

            ' Emission goes to the simulation endpoint unless the production environment is
            ' configured. Any service not listed here leaves the relative path empty and posts to
            ' the base URL itself.
            Select Case servico
                Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                    urlServico = If(dadosConfigurador.AmbienteProducao, "v2/emissao", "v2/emissao/simula")
                Case Enumeradores.Servicos.ConsultarNfse
                    urlServico = "consulta"
                Case Enumeradores.Servicos.CancelarNfse
                    urlServico = "v2/cancela"
            End Select

            Dim client As New RestClient(dadosConfigurador.UrlWebService & urlServico)
            ConfigurarPROXY(client)
            client.Timeout = dadosConfigurador.Timeout
            Dim request As New RestRequest(Method.POST)
            request.AddHeader("content-type", "application/xml; charset=ISO-8859-1")
            ' The Authorization header is the company IM, a hyphen and the decrypted configured
            ' password.
            request.AddHeader("Authorization", $"{dadosEmpresa.IM}-{decrypt(dadosConfigurador.Senha)}")
            ' The body is re-encoded to ISO-8859-1 to match the charset declared in the headers.
            request.AddParameter("application/xml; charset=ISO-8859-1", CodificarText_Em_ISO88591(xmlDoc.OuterXml), ParameterType.RequestBody)

            Dim response As IRestResponse = client.Execute(request)

            ' A 401 is raised as an exception. Since respostaWs is still empty at that point, it
            ' reaches the error path that ends the SQL transaction and returns False.
            If response.StatusCode = Net.HttpStatusCode.Unauthorized Then
                Throw New Exception("Prefeitura retornou status não autorizado!")
            End If

            respostaWs = NormalizaXml(response.Content, False, False)

            ' An empty reply shows a list of likely causes and returns False without writing a
            ' reply file.
            If String.IsNullOrWhiteSpace(respostaWs) Then
                MsgBox("Não Houve Resposta do WebService, Possíveis Problemas:" & vbNewLine &
                       "- Nome da Cidade da Empresa Incorreto;" & vbNewLine &
                       "- Bloqueio por Proxy ou FireWall ;" & vbNewLine &
                       "- Problemas com Conexão" & vbNewLine &
                       "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")

                Return False
            End If

            ' A reply that is not well-formed XML fails here with respostaWs already filled. The
            ' catch then stores it through GravarRetornoWsXmlPadrao under
            ' messages/message/notaFiscal names, so ProcessarRespostas can still read it, and
            ' returns True.
            xmlDoc.LoadXml(respostaWs)
            xmlDoc.Save(arquivoSaidaResposta)

            Return True
        Catch ex As Exception
            If Not String.IsNullOrWhiteSpace(respostaWs) Then
                GravarRetornoWsXmlPadrao(servico, respostaWs, arquivoSaidaResposta, "messages", "message", "notaFiscal")

                Return True
            End If

            finalizarSqlTransaction()

            MsgBox(GetExceptionInfo(ex, "TransmitirServicos"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Reads a stored reply into a DataSet, decides success or failure per service, and fills a
    ''' table whose columns depend on both. It also updates RPS, lot and cancellation records. On an
    ''' exception it shows a message and returns whatever rows were added so far.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "") As DataTable
        Using dtResposta As DataTable = New DataTable()

            Using ds As DataSet = New DataSet()
                Try
                    ds.ReadXml(arquivoResposta)
                    ' erro starts True, so any service other than the three handled below is
                    ' always treated as an error.
                    Dim erro As Boolean = True

                    If servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) OrElse
                        servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                        ' Emission and cancellation succeed only when a notaFiscal table exists
                        ' and its first row has statusEmissao "200"; other rows are not checked.
                        erro = Not ds.Tables.Contains("notaFiscal") OrElse Not retornarCampoXml(ds, "notaFiscal", 0, "statusEmissao", False).Equals("200")
                    ElseIf servico.Equals(Enumeradores.Servicos.ConsultarNfse) Then
                        ' A query succeeds only when notaExiste is exactly "Sim".
                        erro = retornarCampoXml(ds, "consultaResposta", 0, "notaExiste", False) <> "Sim"
                    End If

                    ' The columns must be created before any row is built, because the rows below
                    ' assign them by name.
                    CriarColunasDataTable(dtResposta, RetornarColunasDataTable(servico, erro, False))

                    If erro Then
                        Dim codigo As String = String.Empty
                        Dim mensagem As String = String.Empty
                        Dim msgCompleta As String = String.Empty

                        If ds.Tables.Contains("notaFiscal") Then
                            ' Each notaFiscal row is paired with the messages row at the same
                            ' index. msgCompleta joins them with no separator, e.g. code "E1" and
                            ' message "X" add "E1: X".
                            For i = 0 To ds.Tables("notaFiscal").Rows.Count - 1
                                codigo = retornarCampoXml(ds, "messages", i, "code", False)
                                mensagem = retornarCampoXml(ds, "messages", i, "message", False)

                                msgCompleta &= (If(String.IsNullOrWhiteSpace(codigo), "", codigo & ": ")) &
                                                     (If(String.IsNullOrWhiteSpace(mensagem), "", mensagem))

                                Dim dr As DataRow = dtResposta.NewRow()
                                dr("NumeroLote") = vNUMEROLOTE
                                dr("Situacao") = "Processado com Erro"
                                dr("Protocolo") = vPROTOCOLO
                                dr("Codigo") = codigo
                                dr("Mensagem") = mensagem
                                dtResposta.Rows.Add(dr)
                            Next
                        Else
                            Dim dr As DataRow = dtResposta.NewRow()
                            dr("NumeroLote") = vNUMEROLOTE
                            dr("Situacao") = "Processado com Erro"
                            dr("Protocolo") = vPROTOCOLO
                            dr("Codigo") = "ServiceNFSe"
                            dr("Mensagem") = "Não foi possível identificar o motivo da rejeição da prefeitura."
                            msgCompleta = (dr("Codigo") & dr("Mensagem"))
                            dtResposta.Rows.Add(dr)
                        End If

                        ' Only emission records the rejection on the lot; a failed query or
                        ' cancellation changes only the returned table.
                        If servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) Then
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Processado com Erro", msgCompleta, False)
                        End If
                    Else
                        Select Case servico
                            Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                                Dim qtde As Integer = ds.Tables("notaFiscal").Rows.Count

                                For i = 0 To qtde - 1
                                    Dim dr As DataRow = dtResposta.NewRow()
                                    dr("NumeroLote") = vNUMEROLOTE
                                    dr("NumeroRPS") = retornarCampoXml(ds, "notaFiscal", i, "numeroRps", False)
                                    dr("SerieRPS") = vSERIE
                                    dr("NumeroNFSe") = retornarCampoXml(ds, "notaFiscal", i, "numeroNota", False)
                                    ' Emission date and competence come from the local clock at
                                    ' processing time, not from the reply.
                                    dr("DataEmissaoNFSe") = Now.ToString("dd/MM/yyyy HH:mm:ss")
                                    dr("Competencia") = Now.ToString("MM/yyyy")
                                    dr("CodigoVerificacao") = retornarCampoXml(ds, "notaFiscal", i, "codigoVerificacao", False)
                                    dr("URL NFS-e") = retornarCampoXml(ds, "notaFiscal", i, "link", False)

                                    ' When the reply has no link, the URL is built from the
                                    ' verification code through ObtemUrlNfse, but only if a URL
                                    ' template is configured.
                                    If String.IsNullOrWhiteSpace(dr("URL NFS-e")) AndAlso Not String.IsNullOrWhiteSpace(dadosConfigurador.UrlAutenticidade) Then
                                        dr("URL NFS-e") = ObtemUrlNfse(dr("CodigoVerificacao"))
                                    End If

                                    dtResposta.Rows.Add(dr)

                                    UPDATE_RPS(dr("NumeroNFSe"), dr("CodigoVerificacao"), dr("URL NFS-e"), dr("DataEmissaoNFSe"), dr("Competencia"), dr("NumeroRPS"), dr("SerieRPS"))

                                    ' The lot is marked "NFS-e Gerada" once, after the last note
                                    ' has been recorded.
                                    If i = qtde - 1 Then
                                        UPDATE_EnviosLoteRps(dr("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", "", False)
                                    End If

                                    Dim im As String = String.Empty

                                    ' VerificaRPSgeradaOS fills im by reference, and that value is
                                    ' passed on to the event registration.
                                    If VerificaRPSgeradaOS(dr("NumeroRPS"), vSERIE, im) Then
                                        RegistraEventoEmissaoNFSeOS(dr("NumeroNFSe"), vSERIE, dr("NumeroRPS"), im)
                                    End If
                                Next
                            Case Enumeradores.Servicos.ConsultarNfse
                                Dim dr As DataRow = dtResposta.NewRow()
                                dr("NumeroLote") = vNUMEROLOTE
                                dr("NumeroRPS") = numeroRps
                                dr("SerieRPS") = vSERIE
                                dr("NumeroNFSe") = retornarCampoXml(ds, "consultaResposta", 0, "numeroNota", False)
                                ' The date and time from the reply are joined with a space and
                                ' parsed with the current culture. If they don't parse, the
                                ' current time is used, and competence is derived from the same
                                ' value.
                                Dim textoDataEmissao As String = $"{retornarCampoXml(ds, "consultaResposta", 0, "dataEmissao", False)} {retornarCampoXml(ds, "consultaResposta", 0, "horaEmissao", False)}"
                                Dim dataEmissao As Date = Now
                                If Not Date.TryParse(textoDataEmissao, dataEmissao) Then
                                    dataEmissao = Now
                                End If
                                dr("DataEmissaoNFSe") = dataEmissao.ToString("dd/MM/yyyy HH:mm:ss")
                                dr("Competencia") = dataEmissao.ToString("MM/yyyy")
                                dr("CodigoVerificacao") = retornarCampoXml(ds, "consultaResposta", 0, "codigoVerificacao", False)
                                dtResposta.Rows.Add(dr)

                                UPDATE_RPS(dr("NumeroNFSe"), dr("CodigoVerificacao"), "", dr("DataEmissaoNFSe"), dr("Competencia"), dr("NumeroRPS"), dr("SerieRPS"))

                                UPDATE_EnviosLoteRps(dr("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", "", True)
                            Case Enumeradores.Servicos.CancelarNfse
                                Dim dr As DataRow = dtResposta.NewRow()
                                dr("NumeroNfse") = retornarCampoXml(ds, "notaFiscal", 0, "numeroNota", False)
                                dr("Status") = "Sucesso"
                                dr("DataCancelamento") = Now.ToString("dd/MM/yyyy")
                                dtResposta.Rows.Add(dr)

                                ' The cancellation is recorded against the numeroRps argument, so
                                ' callers must pass it for this service.
                                AtualizarRpsCancelado(Now, numeroRps, dr("NumeroNfse"), "", "")
                        End Select
                    End If
                Catch ex As Exception
                    MsgBox(GetExceptionInfo(ex, "ProcessarRespostas. Serviço: " & servico), MsgBoxStyle.Information, "Atenção")
                End Try
            End Using

            Return dtResposta
        End Using
    End Function

    ''' <summary>
    ''' Writes the whole batch to the lot file for transmission, then writes each note on its own to
    ''' a temporary file in the startup folder. GravarXmlRps stores that file before it is deleted.
    ''' Any failure shows a message and returns an empty string, even if the lot file was already
    ''' written.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
        ' The lot file path comes from the shared lot number, first and last note numbers and
        ' series, so all of these must be set before calling.
        Dim pathArquivo As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRpsSincrono, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, CStr(vCODEMPRESA), "", False)

        Try
            MontarXml(listaNotas, pathArquivo)

            listaNotas.ForEach(Sub(x)
                                   ' Temporary names combine RPS number and series, so two notes
                                   ' in one batch get separate files.
                                   Dim pathTemp As String = $"{Application.StartupPath}\TempGiap{x.NumeroRps}_{x.SerieRps}.xml"
                                   MontarXml(New List(Of NotaDados) From {x}, pathTemp)
                                   GravarXmlRps(pathTemp, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(pathTemp)
                               End Sub)

            Return pathArquivo
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds the public verification URL from the configured template. Replacing "{CV}" leaves
    ''' "{CV_SOMENTENUMEROS}" untouched, because that longer placeholder never contains the exact
    ''' text "{CV}".
    ''' </summary>
    Public Shared Function ObtemUrlNfse(codVerificacao As String) As String
        ' The {CV_SOMENTENUMEROS} placeholder gets the first eight digits of the code, letters
        ' removed, e.g. "AB12CD34EF" gives "1234"; shorter results are used whole.
        Return dadosConfigurador.UrlAutenticidade.Replace("{IM}", dadosEmpresa.IM).Replace("{CV}", codVerificacao).Replace("{CV_SOMENTENUMEROS}", Left(System.Text.RegularExpressions.Regex.Replace(If(codVerificacao, String.Empty), "[^0-9]", String.Empty), 8))
    End Function
End Class
End Namespace
