' Builds the JSON request for an NFS-e emission from note data, stores it in a small XML envelope
' (a msg element whose json text is the JSON wrapped in CDATA markers), posts it over HTTP and
' turns the JSON reply back into a result table. GerarXml writes the batch file and one stored
' copy per note. TransmitirServicos reads the JSON back out of a file and saves the reply in the
' same envelope under PATH_Respostas. ProcessarRespostas then parses that saved reply. These steps
' share module-level values such as dadosEmpresa, dadosConfigurador, vNUMEROLOTE and vSERIE, which
' must be set before the calls.
Imports System.Net.Http
Imports System.Text
Imports System.Xml
Imports EASendMail40
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ServiceNFSe.Models.Aspec
Imports ServiceNFSe.Util
Imports System.IO
Imports System.Windows.Forms
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports RestSharp
Imports System.Xml.Linq

Namespace Integracoes
Public Class Aspec

    ''' <summary>
    ''' Returns True only when the whole envelope was written to path; on any failure it returns
    ''' False after showing the error.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of ServiceNFSe.Models.NotaDados), path As String) As Boolean

        Dim xmlTextWriter = New XmlTextWriter(path, New UTF8Encoding(False))
        ' Every field below comes from this first note only, and First throws on an empty list
        ' before the Try, so that case reaches the caller rather than returning False. COFINS,
        ' CSLL, INSS, IR and PIS amounts are sent only when their Deduz flag is True, otherwise
        ' 0.00, and issRetidoPeloTomador is SIM or NAO from DeduzISS.
        Dim dadosNota As ServiceNFSe.Models.NotaDados = listaNotas.First

        ' Free text goes through EscaparJson, while codIBGE, rpsNumero and amounts are inserted
        ' raw and must already be valid JSON numbers. The place of service falls back to
        ' IbgeNotaFiscal when IbgePrestacaoServico is blank. The service code gets a dot before
        ' its last two digits: "1401" becomes "14.01", and any other length keeps one leading
        ' character, so "701" becomes "7.01". The area code is the first two characters of
        ' ClienteTelefone, which is also sent whole. The rate is divided by 100 and written with
        ' two decimals and a dot, so an AliquotaISS of 5 is sent as 0.05.
        Try
            'Monta body (Aspec) (inside 2G) 
            Dim json As String = $"[{{
                         ""cnpjPessoaPrestador"": ""{dadosEmpresa.CNPJ}"",
                         {SelecionaPFouPJ(listaNotas)}
                         ""bairroEnderecoTomador"":""{EscaparJson(dadosNota.ClienteBairro)}"",
                         ""logradouroEnderecoTomador"":""{EscaparJson(dadosNota.ClienteEndereco)}"",
                         ""numeroEnderecoTomador"":""{dadosNota.ClienteEnderecoNumero}"",
                         ""complementoEnderecoTomador"":""{EscaparJson(dadosNota.ClienteComplementoEndereco)}"",
                         ""inscricaoEstadualTomador"":""{dadosNota.ClienteInscricaoEstadual}"",
                         ""inscricaoMunicipalTomador"":""{If(Not String.IsNullOrEmpty(dadosNota.ClienteInscricaoMunicipal), dadosNota.ClienteInscricaoMunicipal, "")}"",
                         ""dddFixoTomador"":""{Left(dadosNota.ClienteTelefone, 2)}"",
                         ""telefoneFixoTomador"":""{dadosNota.ClienteTelefone}"",
                         ""emailTomador"":""{EscaparJson(dadosNota.ClienteEmailNotaDigital)}"",
                         ""paisLocalPrestacaoServico"":
                                            {{
                                             ""codigoBacen"": 1058
                                            }},
                         ""localPrestacaoServico"":
                                            {{
                                             ""codIBGE"":{If(Not String.IsNullOrWhiteSpace(dadosNota.IbgePrestacaoServico), dadosNota.IbgePrestacaoServico, dadosNota.IbgeNotaFiscal)}
                                            }},
                         ""servico"":{{
                                ""codigo"":""{If(dadosNota.ItemListaServico.Length = 4,
                                                 Left(dadosNota.ItemListaServico, 2) & "." & Right(dadosNota.ItemListaServico, 2),
                                                 Left(dadosNota.ItemListaServico, 1) & "." & Right(dadosNota.ItemListaServico, 2))}""
                                     }},

                         ""aliquota"": {Format((CDec(dadosNota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture)) / 100), "0.00").Replace(",", ".")},
                         ""issRetidoPeloTomador"": ""{If(dadosNota.DeduzISS = True, "SIM", "NAO")}"",
                         ""discriminacaoServico"": ""{EscaparJson(dadosNota.DiscriminacaoServico)}"",
                         ""valorTotal"":{dadosNota.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture)},
                         ""valorDeducoes"": {"0.00"},
                         ""descontoCondicionado"": {"0.00"},
                         ""descontoIncondicionado"":{"0.00"},
                         ""valorBaseCalculo"": {dadosNota.BaseISS.ToString("F2", CultureInfo.InvariantCulture)},
                         ""cofins"":{If(dadosNota.DeduzCOFINS = True, dadosNota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00")},
                         ""csll"":{If(dadosNota.DeduzCSLL = True, dadosNota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00")},
                         ""inss"":{If(dadosNota.DeduzINSS = True, dadosNota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00")},
                         ""irrf"":{If(dadosNota.DeduzIR = True, dadosNota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00")},
                         ""pisPasep"": {If(dadosNota.DeduzPIS = True, dadosNota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00")},
                         ""rpsDataEmissaoStr"": ""{Format(CDate(dadosNota.DataEmissao), "dd/MM/yyyy")}"",
                         ""rpsSerie"": ""{dadosNota.SerieRps}"",
                         ""rpsNumero"":{dadosNota.NumeroRps},
                         ""tokenRPS"": ""{dadosConfigurador.Usuario}""
                    }}]"

            'Escreve o xml
            With xmlTextWriter
                .WriteStartDocument()
                .WriteStartElement("msg")
                ' The JSON goes in as plain element text, so the writer entity-escapes the CDATA
                ' markers; reading the file back through a DataSet restores them, and the readers
                ' then strip them with Replace.
                .WriteElementString("json", $"<![CDATA[{json}]]>")
                .WriteEndElement()
                ' Close flushes and releases the file, so it must run before GerarXml or any other
                ' caller opens the same path.
                .Close()
            End With
        Catch ex As Exception
            ' The writer is closed here too so the partly written file is not left locked.
            xmlTextWriter.Close()
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Critical, "Erro")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the batch file path, or an empty string when any step fails, which is the failure
    ''' signal for callers. Each note is also written alone to a temporary file. That file is stored
    ''' through GravarXmlRps under the company, batch, RPS number and series, and is then deleted.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of ServiceNFSe.Models.NotaDados)) As String

        ' The path is derived from the shared batch, note range, series and company values, so
        ' they must be set before this call.
        Dim PATH_GERAR_NFSE As String = RetornaPathPorServico(Enumeradores.Servicos.GerarNfse, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

        Try

            If File.Exists(PATH_GERAR_NFSE) Then File.Delete(PATH_GERAR_NFSE)

            If (Not MontarXml(listaNotas, PATH_GERAR_NFSE)) Then
                Return String.Empty
            End If

            listaNotas.ForEach(Sub(x)
                                   ' The temporary name depends only on RPS number and series; for
                                   ' example, RPS 15 in series A gives TempBauhaus15_A.xml in the
                                   ' application folder.
                                   Dim pathTempGerarNFSe As String = String.Format("{0}\TempBauhaus{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)

                                   'monta arquivo temporário com uma nota específica
                                   If Not MontarXml(New List(Of ServiceNFSe.Models.NotaDados) From {x}, pathTempGerarNFSe) Then
                                       ' A failed note stops the loop. Notes handled before it
                                       ' have already been stored, and the Catch below turns the
                                       ' result into an empty path.
                                       Throw New IOException(pathTempGerarNFSe)
                                   End If

                                   GravarXmlRps(pathTempGerarNFSe, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)

                                   'Apaga arquivo temporário 
                                   File.Delete(pathTempGerarNFSe)
                               End Sub)

        Catch ex As Exception
            PATH_GERAR_NFSE = String.Empty
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return PATH_GERAR_NFSE
    End Function

    ''' <summary>
    ''' Returns True once the reply has been saved under PATH_Respostas with the same file name as
    ''' the sent file. True does not mean the service accepted the note; ProcessarRespostas decides
    ''' that. PATH_Respostas is joined by plain concatenation, so it must end with a separator.
    ''' </summary>
    Public Shared Function TransmitirServicos(operacao As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2, Optional numeroNfse As String = "", Optional numeroRps As String = "") As Boolean

        Dim fileName As String = Path.GetFileName(pathArquivoAssinado)
        Dim pathArquivoResposta As String = PATH_Respostas & fileName
        Dim xDoc = New XmlDocument
        Dim vResult As String = ""

        ' Loading happens before the Try, so a missing or malformed file raises to the caller
        ' instead of returning False.
        xDoc.Load(pathArquivoAssinado)

        Try

            ' The endpoint is the configured base URL plus the suffix from ObtemComplementoUrl.
            Dim client As RestClient = New RestClient(dadosConfigurador.UrlWebService & ObtemComplementoUrl(operacao, numeroNfse, numeroRps))
            Dim request As RestRequest = New RestRequest(Method.POST)
            request.AddHeader("Accept", "application/json")
            request.AddHeader("Content-Type", "application/json")

            ' Only emission, cancellation and substitution send a body; other operations post
            ' without one.
            If operacao.Equals(Enumeradores.Servicos.GerarNfse) OrElse
                operacao.Equals(Enumeradores.Servicos.CancelarNfse) OrElse
                operacao.Equals(Enumeradores.Servicos.SubstituirNfse) Then

                Dim ds As New DataSet
                Dim jsonXml As String = ""
                ds.ReadXml(pathArquivoAssinado)
                ' The envelope written by MontarXml is read back, and stripping the CDATA markers
                ' leaves the JSON array to post, preceded by a space, which JSON allows as
                ' whitespace.
                jsonXml = retornarCampoXml(ds, "msg", 0, "json", False).Replace("<![CDATA[", " ").Replace("]]>", "")
                request.AddParameter("application/json", jsonXml, ParameterType.RequestBody)
            End If

            ' The reply body is taken whatever the HTTP status, so an error page is saved and
            ' checked like any other reply.
            vResult = client.Execute(request).Content.Trim

            ' JsonParaXml returns an empty String on failure and the writer object on success, so
            ' the type test alone tells the two apart.
            If TypeOf JsonParaXml(vResult, pathArquivoResposta) Is String Then
                Return False
            End If

            Return True
        Catch ex As Exception
            ' An HTML reply is shown itself as the rejection reason instead of the exception
            ' details.
            If vResult.Contains("html") Then
                MsgBox(vResult, MsgBoxStyle.Information, "Motivo rejeição")
            Else
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos"), MsgBoxStyle.Information, "Atenção")
            End If

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Saves the reply text in the same msg/json envelope that MontarXml uses, so
    ''' ProcessarRespostas reads it the way requests are read. On failure the message is tagged
    ''' MontarXml.
    ''' </summary>
    Private Shared Function JsonParaXml(json As String, path As String) As Object

        Dim xmlTextWriter = New XmlTextWriter(path, New UTF8Encoding(False))

        Try
            'Escreve o xml                
            With xmlTextWriter
                .WriteStartDocument()
                .WriteStartElement("msg")
                .WriteElementString("json", $"<![CDATA[{json}]]>")
                .WriteEndElement()
                .Close()

            End With
        Catch ex As Exception
            xmlTextWriter.Close()

            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Critical, "Erro")

            Return String.Empty
        End Try

        ' The closed writer serves only as a success marker; TransmitirServicos only tests its
        ' type.
        Return xmlTextWriter
    End Function

    ''' <summary>
    ''' Builds a table from a saved reply. An error reply gives a row with RPS number and message. A
    ''' GerarNfse success gives a fuller row and also updates the stored RPS and the batch control
    ''' record. Other services on the success path return a table with no columns.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable

        Dim dtRetorno As New DataTable

        Dim ds As New DataSet

        Dim Row As DataRow = Nothing

        Dim jsonResponse As String = String.Empty
        Try
            ds.ReadXml(arquivoResposta)
            jsonResponse = retornarCampoXml(ds, "msg", 0, "json", False).Replace("<![CDATA[", " ").Replace("]]>", "")

            'In case of error Aspec response is different
            If jsonResponse.Contains("msg") AndAlso Not jsonResponse.Contains("emitida com sucesso!") Then
                ' Removing every square bracket unwraps the one-element array so it deserializes
                ' as a single object; brackets inside text values are removed as well.
                jsonResponse = jsonResponse.Replace("[", "").Replace("]", "")
                Using sReader As StringReader = New StringReader(jsonResponse)
                    Dim model As DadosNFSeAspec = JsonConvert.DeserializeObject(Of DadosNFSeAspec)(sReader.ReadToEnd())
                    Dim vNumeroRps As String = String.Empty
                    Dim vErrorMessage As String = String.Empty
                    ' A missing RPS_NUM or msg makes ToString throw, which ends in the Catch with
                    ' a table that has no columns yet.
                    vNumeroRps = model.RPS_NUM.ToString
                    vErrorMessage = model.msg.ToString
                    If Not dtRetorno.Columns.Contains("Número RPS") Then
                        dtRetorno.Columns.Add("Número RPS", GetType(String))
                    End If
                    If Not dtRetorno.Columns.Contains("Mensagem") Then
                        dtRetorno.Columns.Add("Mensagem", GetType(String))
                    End If
                    Row = dtRetorno.NewRow
                    Row("Número RPS") = vNumeroRps
                    Row("Mensagem") = vErrorMessage
                    dtRetorno.Rows.Add(Row) 'Leio os nós do xml e grava no datatable dtRetorno
                End Using
                'no sucess response error happens. This response changes according to the function initiated. 
            Else
                Select Case servico
                    Case Enumeradores.Servicos.GerarNfse
                        jsonResponse = jsonResponse.Replace("[", "").Replace("]", "")
                        Using sReader As StringReader = New StringReader(jsonResponse)
                            Dim model As DadosNFSeAspec = JsonConvert.DeserializeObject(Of DadosNFSeAspec)(sReader.ReadToEnd())
                            If model IsNot Nothing Then
                                Dim vNumeroNFSe As String = model.NumeroNfse.ToString
                                Dim vCompetencia As String = model.Competencia.ToString
                                Dim vErrorMessage As String = model.msg.ToString
                                Dim vCodigoVerificacao As String = model.codigoVerificacao.ToString
                                If Not dtRetorno.Columns.Contains("NumeroNFSe") Then
                                    dtRetorno.Columns.Add("NumeroNFSe", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Número RPS") Then
                                    dtRetorno.Columns.Add("Número RPS", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Série RPS") Then
                                    dtRetorno.Columns.Add("Série RPS", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Código Verificação") Then
                                    dtRetorno.Columns.Add("Código Verificação", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Competencia") Then
                                    dtRetorno.Columns.Add("Competencia", GetType(String))
                                End If
                                If Not dtRetorno.Columns.Contains("Mensagem") Then
                                    dtRetorno.Columns.Add("Mensagem", GetType(String))
                                End If
                                Row = dtRetorno.NewRow
                                Row("NumeroNFSe") = vNumeroNFSe
                                ' The RPS number comes from the parameter and the series from the
                                ' shared vSERIE, not from the reply.
                                Row("Número RPS") = numeroRps
                                Row("Série RPS") = vSERIE
                                Row("Código Verificação") = vCodigoVerificacao
                                Row("Competencia") = vCompetencia
                                Row("Mensagem") = vErrorMessage
                                dtRetorno.Rows.Add(Row) 'Leio os nós do xml e grava no datatable dtRetorno
                                ' The round trip through a string drops fractional seconds. The
                                ' row is already in dtRetorno, so it is still returned if this update
                                ' throws.
                                UPDATE_RPS(Row("NumeroNFSe"), vCodigoVerificacao, String.Empty, CDate(Date.Now.ToString), Row("Competencia"), numeroRps, vSERIE)
                                ' The batch record is found by the shared vCodEnvioLoteRPS and
                                ' stamped with vPROTOCOLO and the reply message.
                                UPDATE_EnviosLoteRpsPorCodigo(vCodEnvioLoteRPS, DateTime.Now, vPROTOCOLO, "NFS-e Gerada", vErrorMessage, False) 'Atualiza (sucesso) na tabela de controle de envio.
                                Dim idRps As String = String.Empty 'Verifico se foi gerada solicitação de OS (Bauhaus) para poder gerar o Evento
                                ' An event is registered only when VerificaRPSgeradaOS returns
                                ' True for this RPS and series, passing the idRps it was given.
                                If VerificaRPSgeradaOS(Row("Número RPS"), vSERIE, idRps) Then
                                    RegistraEventoEmissaoNFSeOS(Row("NumeroNFSe"), vSERIE, Row("Número RPS"), idRps)
                                End If 'If
                            End If 'If
                        End Using
                End Select

            End If

            Return dtRetorno
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ProcessarRespostas. Serviço: " & servico), MsgBoxStyle.Critical, "Erro")
        End Try

        ' Reached only after an exception, returning whatever columns and rows were added before
        ' it.
        Return dtRetorno
    End Function

    ''' <summary>
    ''' Only emission gets the /emitir suffix; every other operation posts to the base URL as is.
    ''' </summary>
    Private Shared Function ObtemComplementoUrl(operacao As Enumeradores.Servicos, numeroNfse As String, numeroRps As String) As String

        Dim complemento As String

        Select Case operacao

            Case Enumeradores.Servicos.GerarNfse
                complemento = "/emitir"
                Exit Select

            Case Else
                complemento = String.Empty
        End Select

        Return complemento

    End Function

    ''' <summary>
    ''' Returns JSON members ending in a comma, which MontarXml splices between its other fields. A
    ''' CnpjCpf containing Cpf is a person, so "Cpf12345678901" sends cpfPessoaTomador 12345678901
    ''' with the name. Anything else is treated as a company, with Cnpj removed and both the company
    ''' name and the trade name sent.
    ''' </summary>
    Private Shared Function SelecionaPFouPJ(listaNotas As List(Of ServiceNFSe.Models.NotaDados)) As String
        Dim dadosNota As ServiceNFSe.Models.NotaDados = listaNotas.First

        If dadosNota.CnpjCpf.Contains("Cpf") Then
            Return $"""cpfPessoaTomador"": ""{dadosNota.CnpjCpf.Replace("Cpf", "")}"",
                         ""nomePessoaTomador"": ""{EscaparJson(dadosNota.ClienteRazao)}"","
        Else
            Return $"""cnpjPessoaTomador"": ""{dadosNota.CnpjCpf.Replace("Cnpj", "")}"",
                         ""razaoSocialPessoaTomador"": ""{EscaparJson(dadosNota.ClienteRazao)}"",
                         ""nomeFantasiaTomador"": ""{EscaparJson(dadosNota.ClienteFantasia)}"","
        End If
    End Function

    ''' <summary>
    ''' JsonConvert.ToString yields a quoted JSON string literal. The outer quotes are cut so the
    ''' text fits inside the quotes already in the template, with a double quote becoming
    ''' backslash-quote. Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscaparJson(valor As String) As String
        Dim texto As String = JsonConvert.ToString(If(valor, String.Empty))
        Return texto.Substring(1, texto.Length - 2)
    End Function

End Class
End Namespace
