' Builds, sends and reads back the NFS-e XML for the Lencois Paulista municipal web service.
' GerarXml writes the issuance document through MontarXml, and CancelarNfse writes the
' cancellation document. TransmitirServicos wraps a given file in a SOAP 1.2 envelope, posts it,
' and saves the reply under PATH_Respostas with the same file name. ProcessarRespostas turns a
' saved reply into a result table and database updates. The PAS number in My.Settings.NumeroPAS is
' shared state: every document carries it, ProcessarRespostas increments and saves it after an
' accepted generation or cancellation, and TransmitirServicos overwrites it from a 403 error
' reply.
Imports System.Data.Common
Imports System.Xml
Imports RestSharp
Imports ServiceNFSe.Enumeradores
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    Public Class LencoisPaulista
        ''' <summary>
        ''' Writes the lot file at the path chosen for synchronous lot sending. It then writes each
        ''' note to a temporary file under the startup folder, passes that file to GravarXmlRps with
        ''' the current company, lot, RPS number and series, and deletes it. Returns the lot path.
        ''' If any step throws, it shows the error and returns an empty string; an empty list does
        ''' this because MontarXml indexes the first entry.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Try
                Dim pathXml As String = RetornaPathPorServico(Servicos.EnviarLoteRpsSincrono, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
                ' MontarXml reads only listaNotas(0), so the lot file holds the first note; the
                ' per-note loop below is what produces a document for every note.
                MontarXml(listaNotas, pathXml)

                listaNotas.ForEach(Sub(x)
                                       Dim path = $"{Application.StartupPath}\TempLencoisPaulista{x.NumeroRps}_{x.SerieRps}.xml"
                                       MontarXml(New List(Of NotaDados) From {x}, path)
                                       GravarXmlRps(path, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                       IO.File.Delete(path)
                                   End Sub)

                Return pathXml
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "LencoisPaulista.GerarXml()"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Writes one Nota document to path from the first entry of listaNotas and ignores any
        ''' later entries. Exceptions are rethrown to the caller, and the Finally closes the writer,
        ''' which flushes the file to disk.
        ''' </summary>
        Private Shared Sub MontarXml(listaNotas As List(Of NotaDados), path As String)
            Dim writer As XmlTextWriter = Nothing
            Try
                Using writer
                    writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                    With writer
                        .WriteStartDocument()
                        .Formatting = Formatting.Indented

                        Dim notas As NotaDados = listaNotas(0)
                        ' CnpjCpf carries a type prefix; a case-insensitive "cpf" anywhere in it
                        ' marks the tomador as a private person, which makes Particular 1 below.
                        Dim cpf As Boolean = notas.CnpjCpf.IndexOf("cpf", StringComparison.OrdinalIgnoreCase) >= 0
                        ' The execution city prefers the service-location IBGE code and falls back
                        ' to the invoice's IBGE code when that is blank or whitespace.
                        Dim codCidade = If(Not String.IsNullOrWhiteSpace(notas.IbgePrestacaoServico), notas.IbgePrestacaoServico, notas.IbgeNotaFiscal)

                        .WriteStartElement("Nota")
                        .WriteAttributeString("xmlns", "NotaFiscal-Geracao.xsd")

                        .WriteElementString("Versao", "1.1")
                        ' Uses the note's CodigoTributacaoMunicipio when filled, otherwise the
                        ' company IM; CancelarNfse reads that same field back from the RPS table.
                        .WriteElementString("InscricaoMunicipal", If(Not String.IsNullOrWhiteSpace(notas.CodigoTributacaoMunicipio), notas.CodigoTributacaoMunicipio, dadosEmpresa.IM))

                        .WriteStartElement("PASNF")
                        .WriteElementString("Numero", My.Settings.NumeroPAS)
                        .WriteElementString("Data", Now.ToString("yyyy-MM-dd"))
                        .WriteEndElement()

                        .WriteStartElement("RPS")
                        .WriteElementString("Numero", notas.NumeroRps)
                        .WriteElementString("EmissaoData", Now.ToString("yyyy-MM-dd"))
                        .WriteEndElement()

                        .WriteStartElement("Tomador")
                        ' Only the exact-case prefixes "Cpf" and "Cnpj" are removed, so
                        ' "Cnpj12345678000199" becomes "12345678000199".
                        .WriteElementString("CPF_CNPJ", notas.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteElementString("Nome", notas.ClienteRazao)
                        .WriteStartElement("Endereco")
                        .WriteElementString("Logradouro", notas.Endereco)
                        .WriteElementString("Numero", notas.EnderecoNumero)
                        .WriteElementString("Complemento", notas.ComplementoEndereco)
                        .WriteElementString("Bairro", notas.Bairro)
                        .WriteElementString("Municipio", notas.IbgeNotaFiscal)
                        .WriteElementString("Cep", notas.Cep)
                        .WriteEndElement()
                        .WriteElementString("Email", notas.ClienteEmailNotaDigital)
                        .WriteElementString("Particular", If(cpf, "1", "0"))
                        .WriteEndElement()

                        .WriteElementString("CidadeExecucao", codCidade)
                        .WriteElementString("Descricao", RetornaTextoNota(notas, True, True, True))
                        ' Amounts use the invariant culture so the decimal separator is a dot, and
                        ' F2 fixes two decimals: 1500.5 is written as "1500.50".
                        .WriteElementString("ValorTotal", notas.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducao", "0.00")
                        ' AliquotaISS is multiplied by 100 and written with six decimals, so 0.05
                        ' becomes "5.000000"; the same string is repeated under RecolhimentoFora.
                        Dim aliq As String = (notas.AliquotaISS * 100).ToString("F6", System.Globalization.CultureInfo.InvariantCulture)
                        .WriteElementString("Aliquota", aliq)
                        .WriteElementString("LeiIncentivo", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "0"))

                        .WriteElementString("ValorPIS", notas.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCOFINS", notas.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        ' Each retention is sent only when its Deduz flag is set, otherwise
                        ' "0.00"; ValorPIS and ValorCOFINS above are sent in full whatever the
                        ' flags are.
                        .WriteElementString("RetencaoIRRF", If(notas.DeduzIR, notas.ValorIR, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("RetencaoINSS", If(notas.DeduzINSS, notas.ValorINSS, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("RetencaoPIS", If(notas.DeduzPIS, notas.ValorPIS, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("RetencaoCOFINS", If(notas.DeduzCOFINS, notas.ValorCOFINS, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("RetencaoCSLL", If(notas.DeduzCSLL, notas.ValorCSLL, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                        ' The setting is phrased as a negative, so it is inverted:
                        ' NaoEnviarEmailEmissaoNota True gives 0.
                        .WriteElementString("EnviarEmail", If(dadosConfigurador.NaoEnviarEmailEmissaoNota, "0", "1"))
                        .WriteElementString("TributacaoISS", "0")
                        .WriteStartElement("RecolhimentoFora")
                        .WriteElementString("Aliquota", aliq)
                        ' Obrigacao is 1 when the note deducts ISS and 0 otherwise.
                        .WriteElementString("Obrigacao", If(notas.DeduzISS, "1", "0"))
                        .WriteEndElement()

                        ' Closes the root Nota with an explicit end tag.
                        .WriteFullEndElement()
                    End With
                End Using
            Catch ex As Exception
                Throw
            Finally
                If writer IsNot Nothing Then
                    writer.Close()
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Writes the cancellation document to the path chosen for CancelarNfse and this NFS-e
        ''' number, then returns that path. On error it shows the message and returns an empty
        ''' string. The Finally also runs when Return path executes, so the writer is closed before
        ''' the caller gets the path.
        ''' </summary>
        Public Shared Function CancelarNfse(codEmpresa As Integer, numeroNfse As String, codigoCancelamento As String, descricaoCancelamento As String, numeroRps As String, dataEmissaoRps As Date, codigoVerificacao As String) As String
            Dim path As String = RetornaPathPorServico(Servicos.CancelarNfse, False, "", "", "", "", codEmpresa, numeroNfse, False)

            Dim writer As XmlTextWriter = Nothing
            ' The registration comes from the stored CodigoTributacaoMunicipio of the RPS row that
            ' matches the NFS-e, RPS and company, the same field MontarXml prefers for
            ' InscricaoMunicipal; dadosEmpresa.IM is passed to NZ together with that result.
            Dim inscMunicipalTomador As String = CStr(NZ(pesquisa("CodigoTributacaoMunicipio", "RPS", $"NumeroNFSe = {numeroNfse} AND NumeroRPS = {numeroRps} AND CodEmpresa = {codEmpresa}"), dadosEmpresa.IM))
            Try
                Using writer
                    writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
                    With writer
                        .WriteStartDocument()
                        .Formatting = Formatting.Indented

                        .WriteStartElement("Nota")
                        .WriteAttributeString("xmlns", "NotaFiscal-Cancelamento.xsd")

                        .WriteElementString("Versao", "1.1")
                        .WriteElementString("InscricaoMunicipal", inscMunicipalTomador)

                        .WriteStartElement("PASNF")
                        .WriteElementString("Numero", My.Settings.NumeroPAS)
                        .WriteElementString("Data", Now.ToString("yyyy-MM-dd"))
                        .WriteEndElement()

                        .WriteElementString("NotaNumero", numeroNfse)
                        ' CodigoValidacao is the same element name that ProcessarRespostas reads
                        ' as the verification code from a generation reply.
                        .WriteElementString("CodigoValidacao", codigoVerificacao)
                        .WriteElementString("DescricaoCancelamento", descricaoCancelamento)

                        .WriteElementString("CodigoCancelamento", codigoCancelamento)

                        .WriteEndElement()

                    End With
                End Using
                Return path
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "LencoisPaulista.CancelarNfse()"), MsgBoxStyle.Information, "Atenção")
            Finally
                If writer IsNot Nothing Then
                    writer.Close()
                End If
            End Try
            Return String.Empty
        End Function
        ''' <summary>
        ''' Loads the file and wraps its XML in a SOAP 1.2 envelope with the company IM and the
        ''' configured authentication key, then posts it. Returns True when the request succeeds and
        ''' the reply has no 403 error, even if other Erro entries remain in the saved reply.
        ''' Returns False on request failure, on a 403, or after showing any exception.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Servicos, pathArquivoAssinado As String) As Boolean
            Dim xmlSoap As New Xml.XmlDocument

            Try
                xmlSoap.Load(pathArquivoAssinado)

                Dim metodo = ""
                ' Only GerarNfse and CancelarNfse map to an operation; any other service leaves
                ' metodo empty, which gives an empty element name and action suffix.
                Select Case servico
                    Case Servicos.GerarNfse : metodo = "GerarNotaFiscal"
                    Case Servicos.CancelarNfse : metodo = "CancelarNotaFiscal"
                End Select

                ' The service names the registration element differently for each operation:
                ' inscricao for cancellation and inscricaoMunicipal otherwise.
                Dim tag = If(servico.Equals(Servicos.CancelarNfse), "inscricao", "inscricaoMunicipal")
                ' The XML declaration is stripped before the document goes into the CDATA payload.
                ' The match is exact, so only a declaration with version 1.0 and lowercase utf-8
                ' is removed.
                Dim info = $"<soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope"" xmlns:apl2=""http://apl2.lencoispaulista.sp.gov.br/"">
                                    <soap:Header/>
                                    <soap:Body>
                                       <apl2:{metodo}>
                                          <apl2:{tag}>{dadosEmpresa.IM}</apl2:{tag}>
                                          <apl2:validacao>{dadosConfigurador.ChaveAutenticacao}</apl2:validacao>
                                          <apl2:xml><![CDATA[{xmlSoap.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", "")}]]></apl2:xml>
                                       </apl2:{metodo}>
                                    </soap:Body>
                                 </soap:Envelope>"

                Dim actionName = $"http://apl2.lencoispaulista.sp.gov.br/{metodo}"
                Dim resposta As String = ""

                ' The endpoint is the configured WSDL address with "?wsdl" removed.
                Dim urlAux = dadosConfigurador.UrlWebService.Replace("?wsdl", "")
                If RequisicaoWebServiceRestSharp(servico, actionName, urlAux, info, resposta, Nothing, True, System.Text.Encoding.UTF8, True, True, True, True, Nothing, "") Then
                    xmlSoap.LoadXml(resposta)
                    ' The reply is saved before the error scan, so it exists on disk even when
                    ' False is returned.
                    xmlSoap.Save($"{PATH_Respostas}{IO.Path.GetFileName(pathArquivoAssinado)}")

                    For Each node As Xml.XmlElement In xmlSoap.GetElementsByTagName("Erro")
                        ' The first child holds the error code. For a 403, the text after
                        ' "Esperado:" in the last child holds the number expected. For example,
                        ' text ending "Esperado: 57" gives an index just past the colon, Substring
                        ' returns " 57", Trim gives "57", and that value goes into NumeroPAS for
                        ' the next document.
                        If node.FirstChild.InnerText.Equals("403") Then
                            Dim strNumero As String = node.LastChild.InnerText
                            Dim busca As String = "Esperado:"
                            Dim index As Integer = strNumero.IndexOf(busca) + busca.Length
                            Dim resultado As String = strNumero.Substring(index).Trim()
                            Int32.TryParse(resultado, My.Settings.NumeroPAS)

                            MsgBox($"A Sequência do número PAS foi vínculada ao sistema, favor pesquisar e gerar o lote novamente!{vbCrLf}", MsgBoxStyle.Information, "Número PAS incorreto")
                            Return False
                        End If
                    Next

                    Return True
                End If

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "LencoisPaulista.TransmitirServicos()"), MsgBoxStyle.Information, "Atenção")
            End Try

            Return False
        End Function
        ''' <summary>
        ''' Reads a saved reply into a DataSet and returns a table whose columns depend on the
        ''' service and on whether the reply is an error. Each branch also updates the database. PAS
        ''' increments are persisted by the Save at the end of the Try, which an exception skips.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            Using tabela As New DataTable
                Try
                    Using resposta As New DataSet
                        resposta.ReadXml(arquivoResposta)

                        ' A reply counts as an error when it has an Erros table or lacks a Nota
                        ' table, and that flag also selects the columns.
                        Dim temErro As Boolean = resposta.Tables.Contains("Erros") OrElse Not resposta.Tables.Contains("Nota")
                        CriarColunasDataTable(tabela, RetornarColunasDataTable(servico, temErro, False))
                        If temErro Then
                            Dim correcao As String = ""

                            For e As Integer = 0 To resposta.Tables("Erro").Rows.Count - 1
                                Dim codigo = retornarCampoXml(resposta, "Erro", e, "Codigo", False)
                                Dim mensagem = retornarCampoXml(resposta, "Erro", e, "Descricao", False)
                                Dim correcaoAux = retornarCampoXml(resposta, "Erro", e, "AvisoTecnico", False)
                                ' correcao collects every error into one text for the lot record;
                                ' codigo "10", mensagem "Falha" and an empty AvisoTecnico add "10:
                                ' Falha-;".
                                correcao &= If(String.IsNullOrWhiteSpace(codigo), "", codigo & ": ") + If(String.IsNullOrWhiteSpace(mensagem), "", mensagem & "-") + If(String.IsNullOrWhiteSpace(correcaoAux), ";", correcaoAux & ";")

                                Dim row = tabela.NewRow
                                row("NumeroLote") = vNUMEROLOTE
                                row("Situacao") = "Processado com Erro"
                                row("Protocolo") = vPROTOCOLO
                                row("Codigo") = codigo
                                row("Mensagem") = mensagem
                                row("Correcao") = correcaoAux
                                tabela.Rows.Add(row)
                            Next
                            ' Cancellation errors only fill the table; the lot record is updated
                            ' for every other service.
                            If servico <> Servicos.CancelarNfse Then
                                UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Processado com Erro", correcao, EConsulta(servico))
                            End If
                        Else

                            Select Case servico
                                Case Servicos.GerarNfse
                                    Dim xmlCombinado As New Xml.XmlDocument
                                    ' The raw file is loaded again because the DataSet flattens
                                    ' the XML, while the whole Nota element is needed for the
                                    ' compressed copy stored with the RPS.
                                    xmlCombinado.Load(arquivoResposta)

                                    Dim row = tabela.NewRow
                                    row("NumeroLote") = vNUMEROLOTE
                                    row("NumeroRPS") = numeroRps
                                    row("SerieRPS") = vSERIE
                                    row("NumeroNFSe") = retornarCampoXml(resposta, "Nota", 0, "Numero", False)
                                    ' The issue date is today at midnight and the competence is
                                    ' today's month and year; neither is taken from the reply.
                                    row("DataEmissaoNFSe") = Now.ToString("dd/MM/yyyy 00:00:00")
                                    row("Competencia") = Now.ToString("MM/yyyy")
                                    row("CodigoVerificacao") = retornarCampoXml(resposta, "Nota", 0, "CodigoValidacao", False)
                                    ' Spaces and the leftover "amp;" of escaped ampersands are
                                    ' stripped, so "&amp;" becomes "&".
                                    row("URL NFS-e") = retornarCampoXml(resposta, "Retorno", 0, "url", False).Replace(" ", "").Replace("amp;", "")
                                    tabela.Rows.Add(row)

                                    Dim tributacaoISS As String = retornarCampoXml(resposta, "Nota", 0, "TributacaoISS", False)
                                    Dim atividade As String = retornarCampoXml(resposta, "Atividade", 0, "Codigo", False)
                                    Dim cidade As String = retornarCampoXml(resposta, "Nota", 0, "CidadeExecucao", False)
                                    Dim informacaoSerialize As Byte() = ZipUtil.CompactarString(xmlCombinado.GetElementsByTagName("Nota")(0).OuterXml)

                                    UPDATE_RPS(row("NumeroNFSe"), row("CodigoVerificacao"), row("URL NFS-e"), row("DataEmissaoNFSe"), row("Competencia"), row("NumeroRPS"), row("SerieRPS"), row("NumeroLote"), "", "", tributacaoISS, atividade, cidade, informacaoSerialize, "")
                                    UPDATE_EnviosLoteRps(row("NumeroLote"), Now, "", "NFS-e Gerada", "", False)

                                    Dim numeroRPSOS As String = String.Empty
                                    ' When VerificaRPSgeradaOS returns True, the issuance event is
                                    ' registered with the numeroRPSOS value it received.
                                    If VerificaRPSgeradaOS(row("NumeroRPS"), vSERIE, numeroRPSOS) Then
                                        RegistraEventoEmissaoNFSeOS(row("NumeroNFSe"), vSERIE, row("NumeroRPS"), numeroRPSOS)
                                    End If
                                    ' Advances the PAS sequence after an accepted note; the Save
                                    ' after the Select persists it.
                                    My.Settings.NumeroPAS += 1

                                Case Servicos.CancelarNfse
                                    Dim dataCancelamento As String = retornarCampoXml(resposta, "Cancelamento", 0, "DataCancelamento", False)
                                    Dim data As DateTime = Now
                                    ' The cancellation date falls back to the current time when
                                    ' the field is missing or cannot be parsed as a date.
                                    If Not Date.TryParse(dataCancelamento, data) Then
                                        data = Now
                                    End If
                                    Dim row As DataRow = tabela.NewRow()
                                    row("NumeroNfse") = numeroNfse
                                    row("Status") = "Sucesso"
                                    row("DataCancelamento") = data.ToString("dd/MM/yyyy")
                                    tabela.Rows.Add(row)
                                    AtualizarRpsCancelado(data, numeroRps, numeroNfse, vNOMEUsuario, "")
                                    ' A cancellation also consumes a PAS number, so the next
                                    ' document uses the following one.
                                    My.Settings.NumeroPAS += 1

                            End Select

                        End If
                        ' Persists the NumeroPAS changes made here, together with any value
                        ' TransmitirServicos stored earlier in the session.
                        My.Settings.Save()
                    End Using
                Catch ex As Exception
                    MsgBox(GetExceptionInfo(ex, "LencoisPaulista.ProcessarRespostas()"), MsgBoxStyle.Information, "Atenção")
                End Try
                Return tabela
            End Using
        End Function

    End Class
End Namespace
