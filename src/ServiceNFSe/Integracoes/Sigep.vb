' Builds the XML request files for issuing, cancelling and querying service invoices, sends them
' to the municipal web service, and turns the replies into result tables and database updates. The
' three builders write a file to a path from RetornaPathPorServico and return that path, or an
' empty string when no file exists. TransmitirServicos takes a file path, loads it, posts its XML
' and saves the reply under PATH_Respostas with the same file name. ProcessarRespostas reads that
' saved reply. Every method depends on shared global state: dadosEmpresa, dadosConfigurador and
' the batch variables vNUMEROLOTE, vPROTOCOLO, vSERIE and vCODEMPRESA.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports ServiceNFSe.Enumeradores
Imports ServiceNFSe.Util.Funcoes
Imports System.Security.Cryptography.X509Certificates

Namespace Integracoes
    Public Class Sigep

        ''' <summary>
        ''' Writes a batch file from the list, then a separate temporary file for each note that is
        ''' stored through GravarXmlRps and deleted. Returns the batch path, or an empty string when
        ''' building failed and the batch file was removed.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of Models.NotaDados)) As String

            Dim pathArquivo = RetornaPathPorServico(Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA)

            Try
                ' MontarXml overwrites DiscriminacaoServico on the note it writes, so the original
                ' texts are captured first. Each per-note build can then start from the untouched
                ' description instead of an already formatted one.
                Dim descricoesOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)
                ' MontarXml writes only listaNotas(0), so the batch file holds the first note
                ' alone.
                MontarXml(listaNotas, pathArquivo)
                listaNotas.ForEach(Sub(x)
                                       Dim pathArquivoTemp = $"{Application.StartupPath}\TempSigep{x.NumeroRps}_{x.SerieRps}.xml"
                                       ' The description is restored before each rebuild. Without
                                       ' this, the first note would be formatted a second time on
                                       ' top of the text that the batch build already changed.
                                       x.DiscriminacaoServico = descricoesOriginais(listaNotas.IndexOf(x))
                                       MontarXml(New List(Of Models.NotaDados) From {x}, pathArquivoTemp)
                                       GravarXmlRps(pathArquivoTemp, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                       File.Delete(pathArquivoTemp)
                                   End Sub)
            Catch ex As Exception
                ' On any failure the open SQL transaction is finalized and the partial batch file
                ' is deleted. The existence check below then returns an empty string.
                finalizarSqlTransaction()
                File.Delete(pathArquivo)
                MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Information, "Atenção")
            End Try

            If Not File.Exists(pathArquivo) Then Return String.Empty

            Return pathArquivo

        End Function

        ''' <summary>
        ''' Writes one GerarNfseEnvio document for the first note in the list, in ISO-8859-1. The
        ''' document holds credentials, RPS identification, service values, provider, and the
        ''' taker's address and contact. Its side effect of replacing nota.DiscriminacaoServico is
        ''' what GerarXml works around.
        ''' </summary>
        Public Shared Sub MontarXml(listaNotas As List(Of Models.NotaDados), ByVal path As String)

            Using writer As New XmlTextWriter(path, Encoding.GetEncoding("ISO-8859-1"))

                With writer

                    .Formatting = Formatting.Indented

                    Dim nota = listaNotas(0)

                    .WriteStartDocument()

                    .WriteStartElement("GerarNfseEnvio", "http://www.abrasf.org.br/nfse.xsd")
                    .WriteStartElement("credenciais")
                    ' The user is CNPJ and municipal registration joined by a hyphen. The stored
                    ' password is decrypted, with Nothing treated as empty. chavePrivada takes the
                    ' configurator's Usuario field.
                    .WriteElementString("usuario", $"{dadosEmpresa.CNPJ}-{dadosEmpresa.IM}")
                    .WriteElementString("senha", decrypt(NZ(dadosConfigurador.Senha, "")))
                    .WriteElementString("chavePrivada", dadosConfigurador.Usuario)
                    .WriteEndElement() ' credenciais

                    .WriteStartElement("Rps")

                    .WriteStartElement("InfDeclaracaoPrestacaoServico")

                    .WriteStartElement("Rps")

                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", nota.NumeroRps)
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement() 'IdentificacaoRps

                    .WriteElementString("DataEmissao", nota.DataEmissao)
                    ' Only status "1" is sent as CO; any other value, including empty, becomes CA.
                    .WriteElementString("Status", If(nota.Status = "1", "CO", "CA"))

                    .WriteEndElement() 'Rps

                    .WriteStartElement("Servico")
                    .WriteStartElement("Valores")
                    ' All amounts use the invariant culture with two decimals, so the decimal
                    ' point is always "." whatever the machine locale is.
                    .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("ValorDeducoes", 0.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    ' Each retention is reported only when its Deduz flag is set; otherwise 0.00
                    ' is written.
                    .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("OutrasRetencoes", 0.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    ' The rate is held as a fraction and sent as a percentage. For example, 0.05
                    ' becomes "5.00".
                    .WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("DescontoIncondicionado", 0.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("DescontoCondicionado", 0.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteEndElement() 'Valores

                    ' The first two characters become an integer and the last two are appended
                    ' after a dot. So "0107" becomes "1.07", and "14.01" becomes "14.01".
                    ' Non-numeric leading characters make CInt throw, which GerarXml catches.
                    .WriteElementString("ItemListaServico", CInt(Microsoft.VisualBasic.Left(nota.ItemListaServico, 2)) & "." & Microsoft.VisualBasic.Right(nota.ItemListaServico, 2))
                    If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then .WriteElementString("CodigoCnae", nota.CodigoCnae)
                    If Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) Then .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)

                    ' RetornaTextoNota builds the text. CR, LF and spaces are trimmed from both
                    ' ends, and each inner CRLF becomes the literal marker " \s\n ". For example,
                    ' "A" CRLF "B" becomes "A \s\n B".
                    nota.DiscriminacaoServico = RetornaTextoNota(nota, True, True, True).Trim(ControlChars.Cr, ControlChars.Lf, " "c).Replace(vbCrLf, " \s\n ")
                    .WriteElementString("Discriminacao", nota.DiscriminacaoServico)

                    ' The municipality of service provision is preferred. The client's
                    ' general-data IBGE code is used only when that field is blank.
                    .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))
                    ' The client's operation nature is left-padded to two digits, so "1" is sent
                    ' as "01".
                    .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao.PadLeft(2, "0"))

                    .WriteEndElement() 'Servico

                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement() 'CpfCnpj
                    If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement() ' Prestador

                    .WriteStartElement("Tomador")

                    .WriteStartElement("IdentificacaoTomador")
                    .WriteStartElement("CpfCnpj")
                    ' The document type is read from a marker inside CnpjCpf. For example,
                    ' "Cpf12345678901" yields a Cpf element with "12345678901". Without the "Cpf"
                    ' marker the value goes into Cnpj, with any "Cnpj" marker removed.
                    .WriteElementString(If(nota.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    .WriteEndElement() ' CpfCnpj
                    If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                    If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoEstadual) Then .WriteElementString("InscricaoEstadual", nota.ClienteInscricaoEstadual)
                    .WriteEndElement() 'IdentificacaoTomador

                    .WriteElementString("RazaoSocial", nota.ClienteRazao)

                    .WriteStartElement("Endereco")
                    .WriteElementString("Logradouro", nota.Endereco)
                    ' The house number is left out only when the configuration says NaoEnviar.
                    If Not dadosConfigurador.FormaEnvioNumeroEndereco = FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", nota.EnderecoNumero)
                    If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then .WriteElementString("Complemento", nota.ComplementoEndereco)
                    .WriteElementString("Bairro", nota.Bairro)
                    .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                    .WriteElementString("Uf", nota.Estado)
                    .WriteElementString("Cep", nota.Cep)
                    .WriteEndElement() 'Endereco

                    .WriteStartElement("Contato")
                    ' The first two characters of the phone are taken as the area code and the
                    ' rest as the number. For example, "6432221111" gives Ddd "64" and Telefone
                    ' "32221111".
                    If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then
                        Dim ddd = Microsoft.VisualBasic.Left(nota.ClienteTelefone, 2)
                        Dim telefone = Microsoft.VisualBasic.Right(nota.ClienteTelefone, nota.ClienteTelefone.Length - 2)
                        .WriteElementString("Telefone", telefone)
                        .WriteElementString("Ddd", ddd)
                        .WriteElementString("TipoTelefone", "CE")
                    End If
                    If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then .WriteElementString("Email", nota.ClienteEmailNotaDigital)
                    .WriteEndElement() 'Contato

                    .WriteEndElement() 'Tomador

                    .WriteEndElement() 'InfDeclaracaoPrestacaoServico

                    .WriteEndElement() 'Rps

                    ' Closes the GerarNfseEnvio root opened at the top; the explicit closes above
                    ' handle every inner element.
                    .WriteFullEndElement()
                    .Close()

                End With

            End Using

        End Sub

        ''' <summary>
        ''' Writes a UTF-8 CancelarNfseEnvio request for one invoice, carrying the same credentials
        ''' block as issuing. The invoice is identified by number, provider CNPJ, municipal
        ''' registration and verification code, followed by the cancellation code and its text
        ''' description.
        ''' </summary>
        Public Shared Function CancelarNfse(numeroNota As String, codEmpresa As String, codMotivoCancelamento As String, codVerificacao As String) As String

            Dim pathArquivo = RetornaPathPorServico(Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, numeroNota)

            Using writer As New XmlTextWriter(pathArquivo, Encoding.UTF8)

                Try

                    writer.Formatting = Formatting.Indented
                    With writer
                        .WriteStartDocument()

                        .WriteStartElement("CancelarNfseEnvio", "http://www.abrasf.org.br/nfse.xsd")

                        .WriteStartElement("credenciais")
                        .WriteElementString("usuario", dadosEmpresa.CNPJ & "-" & dadosEmpresa.IM)
                        .WriteElementString("senha", decrypt(NZ(dadosConfigurador.Senha, "")))
                        .WriteElementString("chavePrivada", dadosConfigurador.Usuario)
                        .WriteEndElement()

                        .WriteStartElement("Pedido")

                        .WriteStartElement("InfPedidoCancelamento")

                        .WriteStartElement("IdentificacaoNfse")
                        .WriteElementString("Numero", numeroNota)
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteElementString("CodigoVerificacao", codVerificacao)
                        .WriteEndElement()

                        .WriteElementString("CodigoCancelamento", codMotivoCancelamento)
                        ' An unknown cancellation code yields an empty DescricaoCancelamento
                        ' element.
                        .WriteElementString("DescricaoCancelamento", RetornarDescricaoCancelamento(codMotivoCancelamento))

                        .WriteEndElement() ' InfPedidoCancelamento
                        .WriteEndElement() ' Pedido

                        .WriteFullEndElement()
                        .Close()
                    End With

                Catch ex As Exception
                    ' On error the writer is closed and a message shown. The result then depends
                    ' only on whether a file exists at the path.
                    writer.Close()
                    MsgBox(GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Information, "Atenção")
                End Try

            End Using

            If Not File.Exists(pathArquivo) Then Return String.Empty

            Return pathArquivo

        End Function

        ''' <summary>
        ''' Writes a UTF-8 ConsultarNfseRpsEnvio request that looks up an invoice by RPS number and
        ''' configured RPS type for this provider. numeroLote and serie only feed the file path;
        ''' they are not written into the XML.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(numeroRps As String, numeroLote As String, serie As String) As String

            Dim pathArquivo = RetornaPathPorServico(Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, vCODEMPRESA)

            Using writer As New XmlTextWriter(pathArquivo, Encoding.UTF8)

                Try

                    With writer

                        .Formatting = Formatting.Indented

                        .WriteStartDocument()

                        .WriteStartElement("ConsultarNfseRpsEnvio", "http://www.abrasf.org.br/nfse.xsd")

                        .WriteStartElement("credenciais")
                        .WriteElementString("usuario", dadosEmpresa.CNPJ & "-" & dadosEmpresa.IM)
                        .WriteElementString("senha", decrypt(NZ(dadosConfigurador.Senha, "")))
                        .WriteElementString("chavePrivada", dadosConfigurador.Usuario)
                        .WriteEndElement() '' Credenciais

                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", numeroRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement() 'IdentificacaoRps

                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement() 'CpfCnpj
                        ' The municipal registration is optional here and omitted when blank. The
                        ' cancellation request writes it unconditionally.
                        If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement() ' Prestador

                        .WriteFullEndElement()
                        .Close()
                    End With

                Catch ex As Exception
                    writer.Close()
                    MsgBox(GetExceptionInfo(ex, "ConsultarNfsePorRps"), MsgBoxStyle.Information, "Atenção")
                End Try

            End Using

            If Not File.Exists(pathArquivo) Then Return String.Empty

            Return pathArquivo

        End Function

        ''' <summary>
        ''' Maps the two-letter cancellation codes used in the cancel request to upper-case
        ''' descriptions without accents. Any other code, including empty, returns an empty string.
        ''' </summary>
        Public Shared Function RetornarDescricaoCancelamento(codCancelamento As String) As String
            Select Case codCancelamento
                Case "EE"
                    Return "ERRO DE EMISSAO"
                Case "ED"
                    Return "ERRO DE DIGITACAO"
                Case "OU"
                    Return "OUTROS"
                Case "SB"
                    Return "SUBSTITUICAO"
                Case Else
                    Return String.Empty
            End Select

        End Function

        ''' <summary>
        ''' Sends the XML loaded from the given file to the matching web service operation and saves
        ''' the XML reply to PATH_Respostas under the same file name. Returns True when a reply was
        ''' saved or handed on for storage, and False otherwise.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean

            Dim result As String = String.Empty
            Dim pathRetorno As String = PATH_Respostas & Path.GetFileName(pathArquivoAssinado)

            Dim documento As XmlDocument = New XmlDocument
            Dim msgErro = String.Empty

            Try

                documento.Load(pathArquivoAssinado)

                ' In production, only the city JATAI has a client. For any other city no call is
                ' made, result stays empty, and the "no response" message below is shown.
                If dadosConfigurador.AmbienteProducao Then

                    Select Case dadosEmpresa.Cidade
                        Case "JATAI"

                            Using ws As New SIGEP_Jatai_P.nfseWS

                                ws.Url = dadosConfigurador.UrlWebService
                                ws.Timeout = dadosConfigurador.Timeout

                                If certificado IsNot Nothing Then ws.ClientCertificates.Add(certificado)

                                ' The XML text is packed into an argument array for
                                ' RequisicaoWebService, which receives the operation name, the
                                ' certificate, result and msgErro.
                                Dim param As Object() = {documento.OuterXml}
                                Select Case servico
                                    Case Servicos.GerarNfse
                                        RequisicaoWebService(Of SIGEP_Jatai_P.nfseWS)("gerarNfse", param, certificado, result, msgErro)
                                    Case Servicos.ConsultarNfsePorRps
                                        RequisicaoWebService(Of SIGEP_Jatai_P.nfseWS)("consultarNfseRps", param, certificado, result, msgErro)
                                    Case Servicos.CancelarNfse
                                        RequisicaoWebService(Of SIGEP_Jatai_P.nfseWS)("cancelarNfse", param, certificado, result, msgErro)
                                End Select

                            End Using

                    End Select

                Else

                    ' Outside production, the homologation client is called directly through its
                    ' typed methods. Services other than the three listed leave result empty.
                    Using ws As New SIGEP_Homologacao.nfseWS

                        ws.Url = dadosConfigurador.UrlWebService
                        ws.Timeout = dadosConfigurador.Timeout

                        If certificado IsNot Nothing Then ws.ClientCertificates.Add(certificado)

                        Select Case servico
                            Case Servicos.GerarNfse
                                result = ws.gerarNfse(documento.OuterXml)
                            Case Servicos.ConsultarNfsePorRps
                                result = ws.consultarNfseRps(documento.OuterXml)
                            Case Servicos.CancelarNfse
                                result = ws.cancelarNfse(documento.OuterXml)
                        End Select

                    End Using

                End If

                ' A message from the production helper is turned into an exception so it goes
                ' through the same catch path as other failures.
                If Not String.IsNullOrWhiteSpace(msgErro) Then Throw New Exception(msgErro)

                result = NormalizaXml(result)

                If String.IsNullOrWhiteSpace(result) Then

                    MsgBox("Não Houve Resposta do WebService, Possíveis Problemas:" & vbCrLf &
                           "- Nome da Cidade da Empresa Incorreto;" & vbCrLf &
                           "- Bloqueio por Proxy ou FireWall ;" & vbCrLf &
                           "- Problemas com Conexão" & vbCrLf &
                           "- Problemas com o WebService;", MsgBoxStyle.Information, "Atenção")

                Else

                    ' Parsing the reply before saving means the file under PATH_Respostas holds
                    ' the XML re-serialized by XmlDocument.
                    Dim docRetorno As New XmlDocument
                    docRetorno.LoadXml(result)
                    docRetorno.Save(pathRetorno)

                    Return True

                End If

            Catch ex As Exception
                ' When a reply was received but could not be handled, for example text that is not
                ' well-formed XML, the raw text is passed to GravarRetornoWsXmlPadrao. It receives
                ' the reply path and the message element names, and the call still counts as
                ' successful.
                If Not String.IsNullOrWhiteSpace(result) Then
                    GravarRetornoWsXmlPadrao(servico, result, pathRetorno, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                    Return True
                End If
                ' Only failures without any reply text finalize the SQL transaction and reach the
                ' error message.
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & servico), MsgBoxStyle.Information, "Atenção")
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Reads a saved reply into a DataSet and decides whether it is an error list or a success.
        ''' It then fills a result table whose columns depend on the service and that decision, and
        ''' updates the RPS, batch and cancellation records. On an exception it shows a message and
        ''' returns whatever the table holds so far.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable

            Dim dtResultado As New DataTable
            Dim dsResultado As New DataSet

            Try

                dsResultado.ReadXml(arquivoResposta)

                ' For issuing and querying, any list-of-messages table marks the reply as an
                ' error.
                Dim mensagemRetorno = dsResultado.Tables.Contains("ListaMensagemRetornoLote") OrElse dsResultado.Tables.Contains("ListaMensagemRetorno")

                If servico = Servicos.CancelarNfse Then
                    ' For cancellation the test is reversed: the reply is an error whenever no
                    ' Confirmacao table is present.
                    mensagemRetorno = Not dsResultado.Tables.Contains("Confirmacao")
                End If

                CriarColunasDataTable(dtResultado, RetornarColunasDataTable(servico, mensagemRetorno))

                If mensagemRetorno Then

                    Dim codigoMensagem As String = String.Empty
                    Dim strMensagem As String = String.Empty
                    Dim strCorrecao As String = String.Empty
                    Dim strRetorno As String = String.Empty

                    ' Each MensagemRetorno row produces one result row. A column missing from the
                    ' table leaves that field as an empty string.
                    For i = 0 To dsResultado.Tables("MensagemRetorno").Rows.Count - 1

                        If dsResultado.Tables("MensagemRetorno").Columns.Contains("Codigo") Then
                            codigoMensagem = retornarCampoXml(dsResultado, "MensagemRetorno", i, "Codigo")
                        End If

                        If dsResultado.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then
                            strMensagem = retornarCampoXml(dsResultado, "MensagemRetorno", i, "Mensagem")
                        End If

                        If dsResultado.Tables("MensagemRetorno").Columns.Contains("Correcao") Then
                            strCorrecao = retornarCampoXml(dsResultado, "MensagemRetorno", i, "Correcao")
                        End If

                        ' Each message is appended as "code: message-correction;", with parts
                        ' skipped when blank. For example, code E10, message X and no correction
                        ' add "E10: X-;".
                        strRetorno &= If(String.IsNullOrWhiteSpace(codigoMensagem), "", codigoMensagem & ": ") &
                                      If(String.IsNullOrWhiteSpace(strMensagem), "", strMensagem & "-") &
                                      If(String.IsNullOrWhiteSpace(strCorrecao), ";", strCorrecao & ";")


                        Dim dr As DataRow = dtResultado.NewRow
                        dr("NumeroLote") = vNUMEROLOTE
                        dr("Situacao") = "Processado com Erro"
                        dr("Protocolo") = vPROTOCOLO
                        dr("Codigo") = codigoMensagem
                        dr("Mensagem") = strMensagem
                        dr("Correcao") = strCorrecao
                        dtResultado.Rows.Add(dr)

                    Next

                    ' codigoMensagem still holds the last row's code after the loop. A
                    ' cancellation whose last message code is E79 still marks the RPS as
                    ' cancelled, using the current time.
                    If servico.Equals(Servicos.CancelarNfse) AndAlso codigoMensagem.Equals("E79") Then
                        AtualizarRpsCancelado(Date.Now, numeroRps, numeroNfse)
                    End If

                    ' Error replies for issuing and querying store the accumulated message text on
                    ' the current batch record; cancellation errors do not touch the batch.
                    If servico <> Servicos.CancelarNfse Then
                        UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "Processado com Erro", strRetorno)
                    End If

                Else

                    Select Case servico

                        Case Servicos.GerarNfse, Servicos.ConsultarNfsePorRps

                            Dim dr As DataRow = dtResultado.NewRow
                            dr("NumeroLote") = vNUMEROLOTE
                            ' The RPS number comes from the reply, while the series comes from the
                            ' caller's argument.
                            dr("NumeroRPS") = retornarCampoXml(dsResultado, "IdentificacaoRps", 0, "Numero")
                            dr("SerieRPS") = serieRps
                            dr("NumeroNFSe") = retornarCampoXml(dsResultado, "InfNfse", 0, "Numero")

                            ' CDate parses the returned emission date with the current culture.
                            ' The competence is the month and year of that same date.
                            Dim dataEmissao = CDate(retornarCampoXml(dsResultado, "InfNfse", 0, "DataEmissao"))
                            dr("DataEmissaoNFSe") = dataEmissao.ToString("dd/MM/yyyy HH:mm:ss")
                            dr("Competencia") = dataEmissao.ToString("MM/yyyy")
                            dr("CodigoVerificacao") = retornarCampoXml(dsResultado, "InfNfse", 0, "CodigoVerificacao")
                            dr("URL NFS-e") = retornarCampoXml(dsResultado, "InfNfse", 0, "UrlNfse")

                            dtResultado.Rows.Add(dr)

                            ' These service fields are taken from the returned invoice rather than
                            ' from the sent data, and stored with the RPS.
                            Dim codigoTributacaoMunicipio As String = retornarCampoXml(dsResultado, "Servico", 0, "CodigoTributacaoMunicipio")
                            Dim codigoCnae As String = retornarCampoXml(dsResultado, "Servico", 0, "CodigoCnae")
                            Dim exigibilidadeIss As String = retornarCampoXml(dsResultado, "Servico", 0, "ExigibilidadeISS")
                            Dim itemListaServico As String = retornarCampoXml(dsResultado, "Servico", 0, "ItemListaServico")
                            Dim codigoMunicipio As String = retornarCampoXml(dsResultado, "Servico", 0, "CodigoMunicipio")

                            ' The reply file is compressed by ZipUtil and the result is saved with
                            ' the RPS record.
                            Dim arqRetorno = Util.ZipUtil.CompactarArquivoXML(arquivoResposta)

                            UPDATE_RPS(dr("NumeroNFSe"), dr("CodigoVerificacao"), dr("URL NFS-e"), dr("DataEmissaoNFSe"), dr("Competencia"), dr("NumeroRPS"), dr("SerieRPS"), dr("NumeroLote"), codigoTributacaoMunicipio, codigoCnae, exigibilidadeIss, itemListaServico, codigoMunicipio, arqRetorno)
                            ' The final flag is True only for the query service, telling
                            ' UPDATE_EnviosLoteRps that the batch status comes from a lookup.
                            UPDATE_EnviosLoteRps(dr("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, servico = Servicos.ConsultarNfsePorRps)

                            Dim numeroOs = String.Empty
                            ' Uses the global vSERIE, not serieRps. The emission event is recorded
                            ' only when VerificaRPSgeradaOS returns True, passing the numeroOs it
                            ' was given.
                            If VerificaRPSgeradaOS(dr("NumeroRPS"), vSERIE, numeroOs) Then
                                RegistraEventoEmissaoNFSeOS(dr("NumeroNFSe"), vSERIE, dr("NumeroRPS"), numeroOs)
                            End If

                        Case Servicos.CancelarNfse

                            ' The confirmation timestamp is converted implicitly to Date. It is
                            ' used both for display and as the cancellation time stored by
                            ' AtualizarRpsCancelado.
                            Dim DataCancelamento As Date = retornarCampoXml(dsResultado, "Confirmacao", 0, "DataHora")

                            Dim dr As DataRow = dtResultado.NewRow
                            dr("NumeroNfse") = numeroNfse
                            dr("Status") = "Cancelada com sucesso"
                            dr("DataCancelamento") = DataCancelamento.ToString("dd/MM/yyyy HH:mm:ss")
                            dtResultado.Rows.Add(dr)

                            AtualizarRpsCancelado(DataCancelamento, numeroRps, numeroNfse)

                    End Select

                End If

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ProcessarRespostas. Serviço: " & servico), MsgBoxStyle.Information, "Atenção")
            End Try

            Return dtResultado

        End Function

    End Class
End Namespace
