' Builds the XML request files for issuing, querying and cancelling NFS-e in this provider's
' layout, posts a prepared file to the configured web service, and turns a saved reply into a
' result DataTable while updating the local RPS and lot records. GerarXml, ConsultarNfse and
' CancelarNfse each write a request file and return its path, or an empty string on failure.
' TransmitirServicos posts a file by path and saves the reply under PATH_Respostas with the same
' file name, and ProcessarRespostas reads a reply file for a given service. Most inputs come from
' shared state rather than parameters: company data in dadosEmpresa, settings in
' dadosConfigurador, and the current lot, series and protocol in vNUMEROLOTE, vSERIE and
' vPROTOCOLO, so these must be set before any call. Errors are shown with MsgBox and signalled by
' an empty string, False or Nothing instead of being rethrown.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
''' <summary>
''' All members are Shared and the class keeps no fields of its own, so every call depends only on
''' its arguments and the shared globals it reads.
''' </summary>
Public Class IpmSistemas

#Region "Gerar Arquivo Xml Lote"

    ''' <summary>
    ''' Produces the lot file for all notes and, as a side effect, stores a separate single-note XML
    ''' for each RPS through Funcoes.GravarXmlRps. Returns the lot path, or an empty string if any
    ''' step throws, including a failure on one note after earlier notes were already stored.
    ''' </summary>
    Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
        Try
            Dim xmlPath As String
            ' The lot path is derived from the current lot number, first and last note, series and
            ' company held in globals, not from listaNotas, so those globals must describe the
            ' same lot.
            xmlPath = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRpsSincrono, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

            MontarXml(listaNotas, xmlPath)

            ' Each note is written again on its own so a per-RPS copy can be recorded; the
            ' temporary file is removed once GravarXmlRps has read it.
            listaNotas.ForEach(
                Sub(x)
                    ' The file name includes both number and series, so two RPS with the same
                    ' number in different series do not overwrite each other's temporary file.
                    Dim pathRps As String = $"{Application.StartupPath}\TempIpmSistemas{x.NumeroRps}_{x.SerieRps}.xml"
                    MontarXml(New List(Of NotaDados) From {x}, pathRps)
                    Funcoes.GravarXmlRps(pathRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                    File.Delete(pathRps)
                End Sub)

            Return xmlPath
        Catch ex As Exception
            ' Any failure is shown to the user and reported to the caller only through the empty
            ' return value.
            MsgBox(GetExceptionInfo(ex, "IpmSistemas.GerarXml()"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Writes one nfse element per note into the file at path, overwriting it. The same routine
    ''' serves both the multi-note lot file and the single-note copies made by GerarXml.
    ''' </summary>
    Private Shared Sub MontarXml(ByVal listaNotas As List(Of NotaDados), ByVal path As String)

        Dim writer As XmlTextWriter = Nothing
        Try
            Using writer
                ' The file is written in ISO-8859-1, the same encoding TransmitirServicos uses
                ' when it turns the document into bytes for upload.
                writer = New XmlTextWriter(path, System.Text.Encoding.GetEncoding("ISO-8859-1"))
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()

                    ' With several notes the document gets several nfse elements directly under
                    ' the document node; with an empty list only the XML declaration is written.
                    For Each nota In listaNotas
                        .WriteStartElement("nfse")
                        .WriteAttributeString("id", $"id{nota.NumeroRps}")

                        ' For the municipality whose IBGE code is compared here the rps block is
                        ' left out entirely, so number, series and RPS emission date and time are
                        ' not sent for it.
                        If Not dadosEmpresa.IBGE.Equals("4211900") Then
                            .WriteStartElement("rps")
                            .WriteElementString("nro_recibo_provisorio", nota.NumeroRps)
                            ' The series sent comes from the company's city, not from the note's
                            ' own SerieRps.
                            .WriteElementString("serie_recibo_provisorio", RetornaSerieAutorizada)
                            Dim dataEmissao As Date = nota.DataEmissao
                            .WriteElementString("data_emissao_recibo_provisorio", dataEmissao.ToString("dd/MM/yyyy"))
                            .WriteElementString("hora_emissao_recibo_provisorio", dataEmissao.ToString("HH:mm:ss"))
                            .WriteEndElement()
                        End If

                        'NOTA FISCAL
                        .WriteStartElement("nf")
                        ' Discount, deduction and RPS values are always sent as fixed zero
                        ' strings; only the service total and the withheld taxes vary.
                        .WriteElementString("valor_total", nota.ValorServicos.ToString("F2", CultureInfoBr))
                        .WriteElementString("valor_desconto", "0,00")
                        ' Each federal tax is sent only when its matching Deduz flag is set;
                        ' otherwise 0 is written, so an unflagged tax is never reported even if
                        ' its value is filled in.
                        .WriteElementString("valor_ir", If(nota.DeduzIR, nota.ValorIR, 0D).ToString("F2", CultureInfoBr))
                        .WriteElementString("valor_inss", If(nota.DeduzINSS, nota.ValorINSS, 0D).ToString("F2", CultureInfoBr))
                        .WriteElementString("valor_contribuicao_social", If(nota.DeduzCSLL, nota.ValorCSLL, 0D).ToString("F2", CultureInfoBr))
                        .WriteElementString("valor_rps", "0,00")
                        .WriteElementString("valor_pis", If(nota.DeduzPIS, nota.ValorPIS, 0D).ToString("F2", CultureInfoBr))
                        .WriteElementString("valor_cofins", If(nota.DeduzCOFINS, nota.ValorCOFINS, 0D).ToString("F2", CultureInfoBr))
                        .WriteElementString("observacao", nota.ObservacoesServico)
                        .WriteEndElement()

                        'PRESTADOR
                        .WriteStartElement("prestador")
                        .WriteElementString("cpfcnpj", dadosEmpresa.CNPJ)
                        .WriteElementString("cidade", dadosEmpresa.CodigoTOM)
                        .WriteEndElement()
                        'FIM PRESTADOR

                        'CLIENTE
                        .WriteStartElement("tomador")
                        ' endereco_informado is included only when the configuration says the city
                        ' accepts the address given in the XML; when absent, no flag is sent at
                        ' all rather than "N".
                        If dadosConfigurador.PrefeituraAcataEnderecoXml Then
                            .WriteElementString("endereco_informado", "S")
                        End If
                        ' CnpjCpf carries a "Cpf" or "Cnpj" marker next to the digits: the marker
                        ' picks person type F or J and is then stripped, so "Cpf12345678901" gives
                        ' tipo F and cpfcnpj 12345678901.
                        .WriteElementString("tipo", If(nota.CnpjCpf.Contains("Cpf"), "F", "J"))
                        .WriteElementString("cpfcnpj", nota.CnpjCpf.Replace("Cpf", String.Empty).Replace("Cnpj", String.Empty))
                        ' The state registration is omitted only for the exact text "ISENTO"; an
                        ' empty value is still written as an empty ie element.
                        If nota.ClienteInscricaoEstadual <> "ISENTO" Then
                            .WriteElementString("ie", nota.ClienteInscricaoEstadual)
                        End If
                        .WriteElementString("nome_razao_social", nota.ClienteRazao)
                        .WriteElementString("sobrenome_nome_fantasia", nota.ClienteFantasia)
                        .WriteElementString("logradouro", nota.Endereco)
                        .WriteElementString("email", nota.ClienteEmailNotaDigital)
                        ' The house number element is written for every configured mode except
                        ' NaoEnviar.
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("numero_residencia", nota.EnderecoNumero)
                        End If
                        .WriteElementString("complemento", nota.ComplementoEndereco)
                        .WriteElementString("ponto_referencia", "Sem referência")
                        .WriteElementString("bairro", nota.Bairro)
                        .WriteElementString("cidade", nota.CodTomNotaFiscal)
                        .WriteElementString("cep", nota.Cep)

                        ' The phone is split by position: the first two characters become the area
                        ' code with a leading zero and the last nine become the number, so
                        ' "47999998888" gives ddd "047" and fone "999998888". The same pair fills
                        ' the commercial, residential and fax fields.
                        Dim ddd As String = $"0{Left(nota.ClienteTelefone, 2)}"
                        Dim fone As String = Right(nota.ClienteTelefone, 9)
                        .WriteElementString("ddd_fone_comercial", ddd)
                        .WriteElementString("fone_comercial", fone)
                        .WriteElementString("ddd_fone_residencial", ddd)
                        .WriteElementString("fone_residencial", fone)
                        .WriteElementString("ddd_fax", ddd)
                        .WriteElementString("fone_fax", fone)

                        .WriteEndElement()
                        'FIM CLIENTE

                        'SERVICO
                        .WriteStartElement("itens")
                        .WriteStartElement("lista")

                        ' tributa_municipio_prestador is decided by where the service is taxed:
                        ' NaoSeAplica gives "N" only when an incidence IBGE code is filled in and
                        ' differs from the company's, otherwise "S"; MunicipioPrestador gives "S";
                        ' every other case gives "N".
                        Dim issRetido As String = String.Empty
                        Select Case nota.LocalTributacaoServico
                            Case Enumeradores.TipoLocalTributacaoServico.NaoSeAplica
                                If Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss) AndAlso nota.IbgeIncidenciaIss <> dadosEmpresa.IBGE Then
                                    issRetido = "N"
                                Else
                                    issRetido = "S"
                                End If
                            Case Enumeradores.TipoLocalTributacaoServico.MunicipioPrestador
                                issRetido = "S"
                            Case Else
                                issRetido = "N"
                        End Select

                        ' The service location code comes from RetornaCodTomLocalPrestacao, the
                        ' same value callers may later pass to ProcessarRespostas as
                        ' codigoTomLocalPrestacao.
                        Dim tomadorLocalPrestacao As String = RetornaCodTomLocalPrestacao(nota)
                        .WriteElementString("codigo_local_prestacao_servico", tomadorLocalPrestacao)
                        .WriteElementString("codigo_item_lista_servico", nota.ItemListaServico)
                        ' codigo_atividade is written only for the two cities named here; for all
                        ' others the element is absent.
                        If dadosEmpresa.Cidade.Equals("MARMELEIRO") OrElse dadosEmpresa.Cidade.Equals("BOMBINHAS") Then
                            .WriteElementString("codigo_atividade", nota.CodigoTributacaoMunicipio)
                        End If
                        ' The second argument of RetornaTextoNota is False only when the company's
                        ' city is PINHAIS, so that city alone gets the description built with that
                        ' option turned off.
                        .WriteElementString("descritivo", RetornaTextoNota(nota, Not {"PINHAIS"}.Contains(dadosEmpresa.Cidade), False, True))
                        ' The rate is stored as a fraction and sent as a percentage: 0.025 becomes
                        ' 2.5, written with four decimals for the cities listed here and two
                        ' decimals for the rest.
                        If {"APUCARANA", "BOMBINHAS", "MARMELEIRO", "VIDEIRA", "CACHOEIRINHA", "SAO JOSE", "CONCORDIA", "BENTO GONCALVES",
                            "POMERODE", "BOM DESPACHO", "MARECHAL CANDIDO RONDON", "COLOMBO", "GUARAPUAVA", "PARANAGUA"}.Contains(dadosEmpresa.Cidade) Then
                            .WriteElementString("aliquota_item_lista_servico", (nota.AliquotaISS * 100D).ToString("F4", CultureInfoBr))
                        Else
                            .WriteElementString("aliquota_item_lista_servico", (nota.AliquotaISS * 100D).ToString("F2", CultureInfoBr))
                        End If
                        .WriteElementString("situacao_tributaria", nota.ClienteNaturezaOperacao)
                        .WriteElementString("valor_tributavel", nota.BaseISS.ToString("F2", CultureInfoBr))
                        .WriteElementString("valor_deducao", "0,00")
                        .WriteElementString("valor_issrf", If(nota.DeduzISS, nota.ValorISS, 0D).ToString("F2", CultureInfoBr))
                        .WriteElementString("tributa_municipio_prestador", issRetido)
                        .WriteElementString("unidade_codigo", RetornaCodigoUnidadeMedida)
                        .WriteElementString("unidade_quantidade", "1")
                        .WriteElementString("unidade_valor_unitario", nota.ValorServicos.ToString("F2", CultureInfoBr))

                        .WriteEndElement()
                        .WriteEndElement()

                        ' Payment details are sent only when the configuration enables them and
                        ' the note has at least one duplicata; a null ListaDuplicatas is treated
                        ' the same as an empty one.
                        If dadosConfigurador.EnviarFormaPagamento Then
                            If nota.ListaDuplicatas?.Any Then
                                .WriteStartElement("forma_pagamento")
                                ' Payment type is "1" when the emission and due dates fall on the
                                ' same day, time ignored, and "2" otherwise.
                                .WriteElementString("tipo_pagamento", If(CType(nota.DataEmissao, Date).Date.Equals(CType(nota.DataVencimento, Date).Date), "1", "2"))

                                .WriteStartElement("parcelas")
                                ' With SeparaRecibo a single parcel for the whole service value
                                ' and the note's due date is sent, ignoring the individual
                                ' duplicatas; otherwise one parcel is written per duplicata with
                                ' its own number, value and date.
                                If nota.SeparaRecibo Then
                                    .WriteStartElement("parcela")
                                    .WriteElementString("numero", "1")
                                    .WriteElementString("valor", nota.ValorServicos.ToString("F2", CultureInfoBr))
                                    .WriteElementString("data_vencimento", nota.DataVencimento)
                                    .WriteEndElement()
                                Else
                                    For Each duplicata In nota.ListaDuplicatas
                                        .WriteStartElement("parcela")
                                        .WriteElementString("numero", duplicata.Numero)
                                        .WriteElementString("valor", duplicata.Valor.ToString("F2", CultureInfoBr))
                                        .WriteElementString("data_vencimento", duplicata.Vencimento.ToString("dd/MM/yyyy"))
                                        .WriteEndElement()
                                    Next
                                End If
                                .WriteEndElement()
                                .WriteEndElement()
                            End If
                        End If

                        .WriteEndElement()
                    Next
                End With
            End Using
        Finally
            ' Closing here releases the file even when writing failed partway, so the caller can
            ' delete or reuse the path right after this returns.
            If writer IsNot Nothing Then
                writer.Close()
            End If
        End Try
    End Sub

#End Region

#Region "Consultar NFS-e"

    ''' <summary>
    ''' Writes a query request for one NFS-e number and returns the file path, or an empty string
    ''' after showing the error.
    ''' </summary>
    Public Shared Function ConsultarNfse(ByVal codEmpresa As Integer, ByVal numeroNfse As String) As String
        Dim writer As XmlTextWriter = Nothing
        Try
            Dim xmlPath As String
            ' The NFS-e number is passed both as the first-note argument and as the last argument,
            ' so the generated path is tied to that number.
            xmlPath = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, vNUMEROLOTE, numeroNfse, "", vSERIE, codEmpresa, numeroNfse, False)

            Using writer

                writer = New XmlTextWriter(xmlPath, System.Text.Encoding.GetEncoding("ISO-8859-1"))
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("nfse")
                    .WriteAttributeString("id", $"id{numeroNfse}")
                    .WriteStartElement("pesquisa")

                    .WriteElementString("numero", numeroNfse)
                    ' The query always asks for series 1 and identifies the provider by municipal
                    ' registration, not by CNPJ.
                    .WriteElementString("serie_nfse", "1")
                    .WriteElementString("cadastro", dadosEmpresa.IM)

                    .WriteEndElement()
                    .WriteEndElement()
                End With

            End Using

            Return xmlPath
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "IpmSistemas.ConsultarNfsePorRps()"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        Finally
            ' The writer is closed after the Catch as well, so a partly written file is not left
            ' locked.
            If writer IsNot Nothing Then
                writer.Close()
            End If
        End Try

    End Function

#End Region

#Region "Cancelar NFS-e"

    ''' <summary>
    ''' Writes a cancellation request for one NFS-e with the given reason and returns the path, or
    ''' an empty string on failure. The XML layout depends on the company's city.
    ''' </summary>
    Public Shared Function CancelarNfse(ByVal codEmpresa As Integer, ByVal numeroNfse As String, ByVal motivoCancelamento As String) As String
        Dim writer As XmlTextWriter = Nothing
        Try
            Dim xmlPath As String
            xmlPath = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, "", "", "", "", codEmpresa, numeroNfse, False)

            Using writer

                writer = New XmlTextWriter(xmlPath, System.Text.Encoding.GetEncoding("ISO-8859-1"))
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()

                    ' The two cities listed here use a solicitacao_cancelamento document with a
                    ' documentos list and series 1; every other city uses an nfse element with
                    ' situacao "C" and the series from RetornaSerieAutorizada.
                    Select Case dadosEmpresa.Cidade
                        Case "CASCAVEL", "LAGOA VERMELHA"
                            .WriteStartElement("solicitacao_cancelamento")

                            'PRESTADOR
                            .WriteStartElement("prestador")
                            .WriteElementString("cpfcnpj", dadosEmpresa.CNPJ)
                            .WriteElementString("cidade", dadosEmpresa.CodigoTOM)
                            .WriteEndElement()
                            'FIM PRESTADOR

                            .WriteStartElement("documentos")
                            .WriteStartElement("nfse")
                            .WriteElementString("numero", numeroNfse)
                            .WriteElementString("serie", 1)
                            .WriteElementString("observacao", motivoCancelamento)
                            .WriteEndElement()
                            .WriteEndElement()

                            .WriteEndElement()
                        Case Else
                            .WriteStartElement("nfse")
                            .WriteAttributeString("id", $"id{numeroNfse}")

                            'NOTA FISCAL
                            .WriteStartElement("nf")
                            .WriteElementString("numero", numeroNfse)
                            .WriteElementString("serie_nfse", RetornaSerieAutorizada)
                            .WriteElementString("situacao", "C")
                            .WriteElementString("observacao", motivoCancelamento)
                            .WriteEndElement()

                            'PRESTADOR
                            .WriteStartElement("prestador")
                            .WriteElementString("cpfcnpj", dadosEmpresa.CNPJ)
                            .WriteElementString("cidade", dadosEmpresa.CodigoTOM)
                            .WriteEndElement()
                            'FIM PRESTADOR

                            .WriteEndElement()
                    End Select
                End With

            End Using

            Return xmlPath
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "IpmSistemas.CancelarNfse()"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        Finally
            If writer IsNot Nothing Then
                writer.Close()
            End If
        End Try
    End Function

#End Region

#Region "Transmitir Serviço"
    ''' <summary>
    ''' Uploads the file as a multipart form with Basic authentication, cleans the reply and saves
    ''' it as XML under PATH_Respostas with the same file name. Returns True only when the reply was
    ''' parsed and saved; a denied access, the missing-user code or any exception returns False
    ''' after a message.
    ''' </summary>
    Public Shared Function TransmitirServicos(ByVal pathArquivoAssinado As String, ByVal certificado As X509Certificate2) As Boolean
        Dim pathResposta As String = PATH_Respostas & Path.GetFileName(pathArquivoAssinado)
        Dim xmlDoc As XmlDocument = New XmlDocument()
        xmlDoc.Load(pathArquivoAssinado)

        Dim retornoWs As String = ""

        Try
            xmlDoc.Load(pathArquivoAssinado)
            ' The document is reparsed and its OuterXml encoded as ISO-8859-1, so the bytes sent
            ' are a serialisation of the loaded document rather than a byte copy of the file.
            Dim arquivoBytes As Byte() = System.Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(xmlDoc.OuterXml)
            ' The stored password is decrypted only to build the Basic credential, which is
            ' "user:password" encoded in Base64.
            Dim authorization As String = StringToBase64String($"{dadosConfigurador.Usuario}:{decrypt(dadosConfigurador.Senha)}")
            Dim client As New RestSharp.RestClient(dadosConfigurador.UrlWebService)
            Dim request As New RestSharp.RestRequest(RestSharp.Method.POST)

            client.Timeout = dadosConfigurador.Timeout

            request.AddHeader("Content-Type", "multipart/form-data")
            request.AddHeader("Authorization", $"Basic {authorization}")
            ' The server receives the file under the form field "arquivo" with the original file
            ' name.
            request.AddFile("arquivo", arquivoBytes, Path.GetFileName(pathArquivoAssinado))
            Funcoes.ConfigurarPROXY(client)

            retornoWs = client.Execute(request).Content
            ' XML comments followed by whitespace are stripped before parsing; Singleline lets a
            ' comment span several lines.
            Dim regEx As String = "(<!--.*?--\>\s+)"
            retornoWs = Funcoes.CodificarText_Em_ISO88591(RegularExpressions.Regex.Replace(retornoWs, regEx, String.Empty, RegexOptions.Singleline))
            ' Every ampersand is removed so that a bare & in the reply cannot make LoadXml fail;
            ' escaped entities lose their & too.
            retornoWs = retornoWs.Replace("&", "")

            ' A denial is detected by text anywhere in the reply, case-insensitive, and turned
            ' into an exception so the Catch shows it with the reply content.
            If retornoWs.ToUpper.Contains("ACESSO NEGADO") Then
                Throw New Exception($"Acesso negado{vbNewLine}{retornoWs}")
            End If

            ' This code arrives in a JSON-style reply rather than XML, so it is checked before any
            ' XML parsing; the user is told how to enable web service access and the call returns
            ' False.
            If retornoWs.Contains("""code"":""000394""") Then
                MsgBox($"Favor criar o usuário de WebService através do portal da NFS-e da prefeitura.{vbNewLine}{vbNewLine}Após login, acessar Menu Empresa => Emissão de NFS-e por WebService => Clique em Acessar => Marcar a opção Liberar acesso ao usuário => Clique em Confirmar", vbInformation, "Atenção")
                Return False
            End If

            ' The reply is normalised and parsed before saving, so a reply that is not valid XML
            ' raises here and nothing is written to pathResposta.
            retornoWs = Funcoes.NormalizaXml(retornoWs.Trim, True, False)
            xmlDoc.LoadXml(retornoWs)
            xmlDoc.Save(pathResposta)
            Return True
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "IpmSistemas.TransmitirServicos()"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return False

    End Function
#End Region

    ''' <summary>
    ''' Reads a reply file into a DataSet, decides whether it reports an error, and fills a table
    ''' whose columns depend on the service and the error state. It also updates the lot, RPS and
    ''' cancellation records to match. Returns Nothing if reading, date conversion or any update
    ''' throws.
    ''' </summary>
    Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos, ByVal arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "",
                                              Optional numeroNfse As String = "", Optional codigoTomLocalPrestacao As String = "") As DataTable
        Try
            Using tblRetorno As New DataTable, ds As New DataSet
                ds.ReadXml(arquivoResposta)
                Dim code As String = ""
                Dim multiplasMensagens As Boolean = False
                Dim houveErro As Boolean = False

                'ANALISA DE EXISTE ERRO
                If servico <> Enumeradores.Servicos.ConsultarNfse Then
                    ' For issue and cancel replies the status text is taken from the first
                    ' mensagem row's codigo field.
                    code = Funcoes.retornarCampoXml(ds, "mensagem", 0, "codigo", False)

                    If String.IsNullOrWhiteSpace(code) Then
                        ' When that field is empty, the separate codigo table is checked; more
                        ' than one row means several messages, and the first becomes the status
                        ' text.
                        multiplasMensagens = ds.Tables("codigo").Rows.Count > 1
                    End If

                    If ds.Tables.Contains("codigo") Then
                        If multiplasMensagens Then
                            code = ds.Tables("codigo").Rows(0).Item(0).ToString
                        End If
                    End If

                    ' Success needs both markers in the status text: "00001 - Sucesso" passes,
                    ' while a text with only one of them, or an empty one, counts as an error.
                    houveErro = Not code.ToUpper.Contains("SUCESSO") OrElse Not code.Contains("00001")
                Else
                    ' A query reply counts as successful only if it contains an nf table, whatever
                    ' messages it holds.
                    houveErro = Not ds.Tables.Contains("nf")
                End If
                'FIM ANALISE ERRO

                Funcoes.CriarColunasDataTable(tblRetorno, Funcoes.RetornarColunasDataTable(servico, houveErro, False))

                ' Each error row repeats the current lot and protocol from the globals, and all
                ' messages are joined without separator into msgErro.
                If houveErro Then
                    Dim msgErro As String = ""
                    If multiplasMensagens Then
                        'MENSAGENS DE ERRO SE HOUVEREM APÓS A ANÁLISE
                        For Each row As DataRow In ds.Tables("codigo").Rows
                            Dim valor As String = row.ItemArray(0).ToString
                            Dim newRow = tblRetorno.NewRow
                            newRow("NumeroLote") = vNUMEROLOTE
                            newRow("Situacao") = "Processado com Erro"
                            newRow("Protocolo") = vPROTOCOLO
                            newRow("Codigo") = ""
                            newRow("Mensagem") = valor
                            newRow("Correcao") = ""
                            msgErro &= valor
                            tblRetorno.Rows.Add(newRow)
                        Next
                    Else
                        'MENSAGEM DE ERRO ÚNICA
                        Dim valor As String = code
                        Dim newRow = tblRetorno.NewRow
                        newRow("NumeroLote") = vNUMEROLOTE
                        newRow("Situacao") = "Processado com Erro"
                        newRow("Protocolo") = vPROTOCOLO
                        newRow("Codigo") = ""
                        newRow("Mensagem") = valor
                        newRow("Correcao") = ""
                        msgErro &= valor
                        tblRetorno.Rows.Add(newRow)
                    End If

                    ' For a cancellation, an error text containing the code checked here still
                    ' marks the RPS as cancelled locally, with the current time and no user.
                    If servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                        If msgErro.Contains("00300") Then
                            Funcoes.AtualizarRpsCancelado(DateTime.Now, numeroRps, numeroNfse, "", "")
                        End If
                    End If

                    ' The lot record is updated with the error for issue and query replies only;
                    ' failed cancellations do not touch it.
                    If servico <> Enumeradores.Servicos.CancelarNfse Then
                        Funcoes.UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Processado com Erro", msgErro, Funcoes.EConsulta(servico))
                    End If
                Else
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                            ' The issue reply is read from the retorno group first; if no NFS-e
                            ' number is found there, the nf group is used for number, date, code
                            ' and link.
                            Dim group As String = "retorno"
                            Dim row = tblRetorno.NewRow
                            row("NumeroLote") = vNUMEROLOTE
                            row("NumeroRPS") = numeroRps
                            row("SerieRPS") = If(String.IsNullOrWhiteSpace(serieRps), vSERIE, serieRps)
                            row("NumeroNFSe") = Funcoes.retornarCampoXml(ds, group, 0, "numero_nfse", False)

                            If String.IsNullOrWhiteSpace(row("NumeroNFSe")) Then
                                group = "nf"
                                row("NumeroNFSe") = Funcoes.retornarCampoXml(ds, group, 0, "numero_nfse", False)
                            End If

                            numeroNfse = row("NumeroNFSe")

                            ' Date and time are joined and converted with the current culture, for
                            ' example "10/05/2024" and "14:30:00" give one Date; missing or
                            ' unreadable values throw and end in the Catch.
                            Dim dataEmissao As Date = $"{Funcoes.retornarCampoXml(ds, group, 0, "data_nfse", False)} {Funcoes.retornarCampoXml(ds, group, 0, "hora_nfse", False)}"
                            row("DataEmissaoNFSe") = dataEmissao.ToString("dd/MM/yyyy HH:mm:ss")
                            row("Competencia") = dataEmissao.ToString("MM/yyyy")
                            row("CodigoVerificacao") = Funcoes.retornarCampoXml(ds, group, 0, "cod_verificador_autenticidade", False)
                            row("URL NFS-e") = Funcoes.retornarCampoXml(ds, group, 0, "link_nfse", False)
                            tblRetorno.Rows.Add(row)

                            ' The reply file is passed through CompactarArquivoXML and the result
                            ' back through DescompactarString, so UPDATE_RPS receives both a byte
                            ' form and a string form built from the same reply.
                            Dim pdfBytes As Byte() = ZipUtil.CompactarArquivoXML(arquivoResposta)
                            Dim xmlNfse As String = ZipUtil.DescompactarString(pdfBytes)
                            Funcoes.UPDATE_RPS(numeroNfse, row("CodigoVerificacao"), row("URL NFS-e"), dataEmissao, row("Competencia"), row("NumeroRPS"), row("SerieRPS"), row("NumeroLote"), codigoTomLocalPrestacao, xmlNfse, pdfBytes)
                            Funcoes.UPDATE_EnviosLoteRps(row("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", "", Funcoes.EConsulta(servico))

                            Dim IdRemessaOS As String = String.Empty
                            ' If the RPS was generated from an OS remittance, the issue event is
                            ' recorded against it, using the global series rather than the row's
                            ' series.
                            If Funcoes.VerificaRPSgeradaOS(row("NumeroRPS"), vSERIE, IdRemessaOS) Then
                                Funcoes.RegistraEventoEmissaoNFSeOS(row("NumeroNFSe"), vSERIE, row("NumeroRPS"), IdRemessaOS)
                            End If

                        Case Enumeradores.Servicos.ConsultarNfse
                            Dim row = tblRetorno.NewRow
                            row("NumeroLote") = vNUMEROLOTE
                            row("NumeroRPS") = numeroRps
                            row("SerieRPS") = If(String.IsNullOrWhiteSpace(serieRps), vSERIE, serieRps)
                            row("NumeroNFSe") = Funcoes.retornarCampoXml(ds, "nf", 0, "numero_nfse", False)

                            Dim dataEmissao As Date = $"{Funcoes.retornarCampoXml(ds, "nf", 0, "data_nfse", False)} {Funcoes.retornarCampoXml(ds, "nf", 0, "hora_nfse", False)}"
                            row("DataEmissaoNFSe") = dataEmissao.ToString("dd/MM/yyyy HH:mm:ss")
                            row("Competencia") = dataEmissao.ToString("MM/yyyy")
                            row("CodigoVerificacao") = Funcoes.retornarCampoXml(ds, "nf", 0, "cod_verificador_autenticidade", False)
                            row("URL NFS-e") = Funcoes.retornarCampoXml(ds, "nf", 0, "link_nfse", False)
                            ' For a query, the service location code is read from the reply's
                            ' lista group instead of using the codigoTomLocalPrestacao parameter.
                            Dim codLocalPrestacaoServico As String = Funcoes.retornarCampoXml(ds, "lista", 0, "codigo_local_prestacao_servico", False)
                            tblRetorno.Rows.Add(row)

                            Dim pdfBytes As Byte() = ZipUtil.CompactarArquivoXML(arquivoResposta)
                            Dim xmlNfse As String = ZipUtil.DescompactarString(pdfBytes)

                            Funcoes.UPDATE_RPS(row("NumeroNFSe"), row("CodigoVerificacao"), row("URL NFS-e"), dataEmissao, row("Competencia"), row("NumeroRPS"), row("SerieRPS"), row("NumeroLote"), codLocalPrestacaoServico, xmlNfse, pdfBytes)
                            Funcoes.UPDATE_EnviosLoteRps(row("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", "", Funcoes.EConsulta(servico))


                        Case Enumeradores.Servicos.CancelarNfse
                            Dim row = tblRetorno.NewRow
                            ' The cancelled NFS-e number falls back in order: retorno/numero_nfse,
                            ' then dados/numero, then the numeroNfse passed in.
                            Dim nfse As String = Funcoes.retornarCampoXml(ds, "retorno", 0, "numero_nfse", False)

                            If String.IsNullOrWhiteSpace(nfse) Then
                                nfse = Funcoes.retornarCampoXml(ds, "dados", 0, "numero", False)

                                If String.IsNullOrWhiteSpace(nfse) Then
                                    nfse = numeroNfse
                                End If
                            End If

                            row("NumeroNfse") = nfse
                            row("Status") = "Sucesso"
                            ' Unlike issue and query, an unreadable or missing cancellation date
                            ' is not an error here: TryParse failure leaves the current time.
                            Dim dataCancelamentoTexto As String = $"{Funcoes.retornarCampoXml(ds, "retorno", 0, "data_nfse", False)} {Funcoes.retornarCampoXml(ds, "retorno", 0, "hora_nfse", False)}"
                            Dim dataCancelamento As Date = Now
                            If Not DateTime.TryParse(dataCancelamentoTexto, dataCancelamento) Then
                                dataCancelamento = Now
                            End If
                            row("DataCancelamento") = dataCancelamento.ToString("dd/MM/yyyy HH:mm:ss")
                            tblRetorno.Rows.Add(row)

                            ' The RPS is marked cancelled with the user currently logged in, taken
                            ' from vNOMEUsuario.
                            Funcoes.AtualizarRpsCancelado(dataCancelamento, numeroRps, row("NumeroNfse"), vNOMEUsuario, "")

                    End Select
                End If

                Return tblRetorno
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "IpmSistemas.ProcessarRespostas()"), MsgBoxStyle.Information, "Atenção")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Series sent in issue and cancellation requests, chosen only by the company's city: "2" and
    ''' "13" for the two cities listed, "1" for every other.
    ''' </summary>
    Private Shared Function RetornaSerieAutorizada() As String
        Dim serie As String
        Select Case dadosEmpresa.Cidade
            Case "GUARAPUAVA"
                serie = "2"
            Case "CASCAVEL"
                serie = "13"
            Case Else
                serie = "1"
        End Select
        Return serie
    End Function

    ''' <summary>
    ''' Unit code sent for the single service item: "2" when the company unit is "68", "1" for any
    ''' other value, including an empty one.
    ''' </summary>
    Private Shared Function RetornaCodigoUnidadeMedida() As String
        Select Case dadosEmpresa.Unidade
            Case "68"
                Return "2"
            Case Else
                Return "1"
        End Select
    End Function

End Class
End Namespace
