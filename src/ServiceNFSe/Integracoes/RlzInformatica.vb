' Builds request XML files for a municipal NFS-e web service, wraps them in a SOAP envelope to
' send them, and turns the replies into DataTables while updating the stored RPS and lot records.
' UtilizaLayoutV203 chooses by company city between the ABRASF 2.03 generators in PadraoAbrasf and
' a simpler one-element-per-field layout written here with XmlTextWriter; MontarXml,
' ConsultarNfsePorRps and ProcessarRespostas all branch on it. The usual sequence is GerarXml to
' write the lot file, then TransmitirServicos with the file at pathArquivoAssinado, then
' ProcessarRespostas on the saved response. Every method reads shared state such as dadosEmpresa,
' dadosConfigurador, vNUMEROLOTE and vSERIE, so that state must be filled before any call.
' Failures are shown with MsgBox and reported as an empty path, False or a partly filled table
' instead of as exceptions.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes

    Public Class RlzInformatica
#Region "Métodos associados a geração, transmissão e processamento dos arquivos XML"

        ''' <summary>
        ''' Writes the send file for listaNotas to path and returns True on success; any exception
        ''' is shown in a message box and turns into False, so callers only need to check the
        ''' result.
        ''' </summary>
        Private Shared Function MontarXml(ByVal listaNotas As List(Of NotaDados), ByVal path As String) As Boolean

            Try

                ' Cities with the 2.03 layout hand the whole list to the shared ABRASF generator;
                ' Cáceres differs from the others only in the fourth argument, which is False
                ' instead of True.
                If UtilizaLayoutV203() Then
                    If dadosEmpresa.Cidade.Equals("CACERES") Then
                        PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, vNUMEROLOTE, path, False, "http://www.abrasf.org.br/nfse.xsd", "2.03", True, True, New UTF8Encoding(False), True, True, True, False, False, False, 2, False, False, False)
                    Else
                        PadraoAbrasf.GerarXmlEnvioLoteRpsV200(listaNotas, vNUMEROLOTE, path, True, "http://www.abrasf.org.br/nfse.xsd", "2.03", True, True, New UTF8Encoding(False), True, True, True, False, False, False, 2, False, False, False)
                    End If
                Else
                    ' The writer is declared outside the Using block, so Using captures Nothing
                    ' and nothing is disposed at End Using; the Finally below is what closes the
                    ' file.
                    Dim writer As XmlTextWriter = Nothing

                    Try

                        Using writer
                            writer = New XmlTextWriter(path, Encoding.UTF8)

                            With writer
                                .WriteStartDocument()
                                .Formatting = Formatting.Indented

                                ' Only the first note is written, so in this layout each file
                                ' describes one note; an empty list throws here, and the outer
                                ' Catch returns False.
                                Dim item As NotaDados = listaNotas(0)
                                .WriteStartElement("Nota")
                                .WriteElementString("cpfcnpj", dadosEmpresa.CNPJ)
                                .WriteElementString("inscricao", dadosEmpresa.IM)
                                ' The key element holds the configurator password after decrypt,
                                ' as the web service expects it in the request body.
                                .WriteElementString("chave", decrypt(dadosConfigurador.Senha))
                                .WriteElementString("cep", item.ClienteCEP)
                                ' The date is the moment the file is built, not a date taken from
                                ' the note.
                                .WriteElementString("data", Now.ToString("yyyy-MM-dd"))

                                .WriteElementString("modelo", "Eletrônica")
                                .WriteElementString("serie", "A")

                                ' Each retention is sent only when its Deduz flag is set and is
                                ' otherwise 0.00; F2 with the invariant culture always uses a dot,
                                ' so 12.5 becomes "12.50".
                                .WriteElementString("pis", If(item.DeduzPIS, item.ValorPIS, 0R).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("csll", If(item.DeduzCSLL, item.ValorCSLL, 0R).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("cofins", If(item.DeduzCOFINS, item.ValorCOFINS, 0R).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("irff", If(item.DeduzIR, item.ValorIR, 0R).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                                .WriteElementString("situacao", "Emitida")
                                .WriteElementString("optante", If(dadosEmpresa.OptanteSimples, "Sim", "Não"))
                                ' The header rate is the ISS percentage formatted to four
                                ' decimals, parsed back with CDec, divided by 100 and formatted to
                                ' two decimals, and any comma is then turned into a dot.
                                .WriteElementString("aliquota", Format(CDec(item.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", "."))
                                ' Left cuts the free text to 3200 characters and returns an empty
                                ' string for Nothing, so a missing observation still writes an
                                ' empty element.
                                .WriteElementString("texto", Left(item.ObservacoesServico, 3200))

                                .WriteStartElement("servicos") 'servicos - início
                                .WriteStartElement("servico") 'servico - início

                                ' The note is always sent as one service line with quantity 1.00,
                                ' no deduction, and the gross value as both valor and total.
                                .WriteElementString("quantidade", "1.00")
                                .WriteElementString("atividade", Left(item.DiscriminacaoServico, 320))
                                .WriteElementString("valor", item.ValorBruto.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("deducao", "0.00")
                                .WriteElementString("codigoservico", item.ItemListaServico)
                                ' Unlike the header aliquota, this one is the raw value, not
                                ' rounded to two decimals.
                                .WriteElementString("aliquota", Convert.ToString(item.AliquotaISS, System.Globalization.CultureInfo.InvariantCulture))
                                ' The INSS rate is written with invariant formatting and no fixed
                                ' number of decimals.
                                .WriteElementString("inss", Convert.ToString(item.AliquotaINSS, System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("total", item.ValorBruto.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                                .WriteEndElement() 'servico - fim
                                .WriteEndElement() 'servicos - fim

                                .WriteStartElement("tomador") 'tomador - início

                                .WriteElementString("endereco", item.Endereco)
                                .WriteElementString("numero", item.EnderecoNumero)
                                .WriteElementString("complemento", item.ComplementoEndereco)
                                .WriteElementString("bairro", item.Bairro)
                                .WriteElementString("cep", item.Cep)
                                .WriteElementString("cidade", item.Cidade)
                                .WriteElementString("uf", item.Estado)
                                ' The name limits (80 here, 40 for trade name and e-mail) come
                                ' from Left, which never throws on shorter or Nothing input.
                                .WriteElementString("nome", Left(item.ClienteRazao, 80))
                                .WriteElementString("nomefantasia", Left(item.ClienteFantasia, 40))
                                .WriteElementString("inscricao", item.ClienteInscricaoMunicipal)
                                ' Removes the literal "Cpf" or "Cnpj" markers the stored document
                                ' value may carry, leaving the number alone.
                                .WriteElementString("cpfcnpj", item.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                                .WriteElementString("rgie", removerCaracteresEspeciais(item.ClienteInscricaoEstadual))
                                .WriteElementString("email", Left(item.ClienteEmailNotaDigital, 40))
                                ' The first two characters of the phone go to ddd and the rest to
                                ' fone, so "6533334444" is split into "65" and "33334444";
                                ' ClienteTelefone must not be Nothing, because its Length is read.
                                .WriteElementString("ddd", Left(item.ClienteTelefone, 2))
                                .WriteElementString("fone", Mid(item.ClienteTelefone, 3, item.ClienteTelefone.Length))

                                .WriteEndElement() 'tomador - fim

                                .WriteElementString("retido", If(item.DeduzISS, "Sim", "Não"))

                                ' The ISS incidence city is used when it is filled, otherwise the
                                ' note's own city; incidence is Local only when that IBGE code
                                ' equals the company's, e.g. both equal gives Local and any other
                                ' code gives Fora.
                                Dim incfiscal As String = If(Not String.IsNullOrWhiteSpace(item.IbgeIncidenciaIss), item.IbgeIncidenciaIss, item.IbgeNotaFiscal)
                                .WriteElementString("incidencia", If(incfiscal = dadosEmpresa.IBGE, "Local", "Fora"))

                                ' Closes the root Nota element opened before the header fields.
                                .WriteEndElement()

                            End With
                        End Using

                    Catch ex As Exception
                        ' Rethrowing sends the error to the outer Catch, which shows it and
                        ' returns False.
                        Throw
                    Finally

                        If writer IsNot Nothing Then writer.Close()

                    End Try
                End If
            Catch ex As Exception
                ' Shown as information rather than an error, and the False return makes GerarXml
                ' return an empty path.
                MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
                Return False
            End Try
            Return True
        End Function


        ''' <summary>
        ''' Builds the lot file for the current lot and returns its path, or an empty string when
        ''' building fails; it also saves one single-note file per RPS through GravarXmlRps.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            ' The path comes from the shared lot, note range, series and company values, so those
            ' globals must describe this lot before the call.
            Dim pathArq As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

            ' A leftover file from an earlier run is removed so MontarXml always starts a new
            ' file.
            If File.Exists(pathArq) Then File.Delete(pathArq)

            Try

                If Not MontarXml(listaNotas, pathArq) Then Return String.Empty

                listaNotas.ForEach(Sub(x)
                                       ' Each note is rebuilt alone into a temporary file in the
                                       ' application startup folder, named from RPS number and
                                       ' series (for RPS 15 series A it ends in "15_A.xml"),
                                       ' stored with GravarXmlRps and then deleted.
                                       Dim pathArqUnitario As String = String.Format("{0}\TempRlzInformatica{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                       MontarXml(New List(Of NotaDados) From {x}, pathArqUnitario)
                                       GravarXmlRps(pathArqUnitario, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                       File.Delete(pathArqUnitario)
                                   End Sub)
            Catch ex As Exception
                ' On failure the pending SQL transaction is finished through
                ' finalizarSqlTransaction before the error is shown, as TransmitirServicos also
                ' does.
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
                Return String.Empty
            End Try

            Return pathArq
        End Function

        ''' <summary>
        ''' Always uses the ABRASF 2.00 lot query generator with the given protocol, whatever the
        ''' city layout, and returns the written path or an empty string.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As String) As String
            Dim pathArq As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, codEmpresa, "", False)

            Try

                PadraoAbrasf.GerarXmlConsultaLoteRpsV200(pathArq, protocolo, "http://www.abrasf.org.br/nfse.xsd", Nothing)

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ConsultarLoteRps"), MsgBoxStyle.Critical, "Erro")
                Return String.Empty
            End Try

            Return pathArq
        End Function

        ''' <summary>
        ''' Writes the query for the note of an RPS; the RPS number goes into the path as the first
        ''' note number.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(codigoEmpresa As Integer, numeroRps As String, serie As String, numeroLote As String) As String
            Dim pathArq As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codigoEmpresa, "", False)

            Try
                ' In the simple layout the request carries no RPS number, only the current year
                ' and month together with the company CNPJ, municipal registration and key.
                If UtilizaLayoutV203() Then
                    PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(pathArq, numeroRps, serie, "http://www.abrasf.org.br/nfse.xsd", Nothing)
                Else
                    Dim writer As XmlTextWriter = Nothing

                    Try

                        Using writer
                            writer = New XmlTextWriter(pathArq, Encoding.UTF8)

                            With writer
                                .WriteStartDocument()
                                .Formatting = Formatting.Indented

                                .WriteStartElement("notas")
                                .WriteElementString("ano", Now.ToString("yyyy"))
                                .WriteElementString("mes", Now.ToString("MM"))
                                .WriteElementString("cpfcnpj", dadosEmpresa.CNPJ)
                                .WriteElementString("inscricao", dadosEmpresa.IM)
                                .WriteElementString("chave", decrypt(dadosConfigurador.Senha))
                                .WriteEndElement()
                            End With
                        End Using

                    Catch ex As Exception

                    Finally

                        ' As in MontarXml, Using got Nothing, so only this Close releases the
                        ' file.
                        If writer IsNot Nothing Then writer.Close()

                    End Try
                End If
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ConsultarNfsePorRps"), MsgBoxStyle.Critical, "Erro")
                Return String.Empty
            End Try

            Return pathArq
        End Function

        ''' <summary>
        ''' Writes a query by period; year and month come from dataInicial through CDate, so a date
        ''' string that the current culture cannot parse makes the method return an empty string
        ''' after the message.
        ''' </summary>
        Public Shared Function ConsultarNfse(codEmpresa As Integer, numeroNfse As Integer, dataInicial As String, dataFinal As String) As String
            Dim writer As XmlTextWriter = Nothing
            ' numeroNfse goes into the path both as the note number and as the last argument.
            Dim pathArq As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, vNUMEROLOTE, numeroNfse, "", vSERIE, codEmpresa, numeroNfse, False)

            Try

                Using writer
                    writer = New XmlTextWriter(pathArq, Encoding.UTF8)

                    With writer
                        .WriteStartDocument()
                        .Formatting = Formatting.Indented

                        .WriteStartElement("notas")
                        .WriteElementString("ano", CDate(dataInicial).ToString("yyyy"))
                        .WriteElementString("mes", CDate(dataInicial).ToString("MM"))
                        .WriteElementString("cpfcnpj", dadosEmpresa.CNPJ)
                        .WriteElementString("inscricao", dadosEmpresa.IM)
                        .WriteElementString("chave", decrypt(dadosConfigurador.Senha))
                        .WriteEndElement()
                    End With
                End Using
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "RlzInformatica.ConsultarNfse()"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            Finally
                If writer IsNot Nothing Then writer.Close()
            End Try

            Return pathArq
        End Function
        ''' <summary>
        ''' Writes the same request as ConsultarNfse and gets its path from the ConsultarNfse
        ''' service, so for equal arguments both methods write the same file.
        ''' </summary>
        Public Shared Function ConsultarLote(codEmpresa As Integer, numeroNfse As Integer, dataInicial As String, dataFinal As String) As String
            Dim writer As XmlTextWriter = Nothing
            Dim pathArq As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, vNUMEROLOTE, numeroNfse, "", vSERIE, codEmpresa, numeroNfse, False)

            Try

                Using writer
                    writer = New XmlTextWriter(pathArq, Encoding.UTF8)

                    With writer
                        .WriteStartDocument()
                        .Formatting = Formatting.Indented

                        .WriteStartElement("notas")
                        .WriteElementString("ano", CDate(dataInicial).ToString("yyyy"))
                        .WriteElementString("mes", CDate(dataInicial).ToString("MM"))
                        .WriteElementString("cpfcnpj", dadosEmpresa.CNPJ)
                        .WriteElementString("inscricao", dadosEmpresa.IM)
                        .WriteElementString("chave", decrypt(dadosConfigurador.Senha))
                        .WriteEndElement()
                    End With
                End Using
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "RlzInformatica.ConsultarNfse()"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            Finally
                If writer IsNot Nothing Then writer.Close()
            End Try

            Return pathArq
        End Function

        ''' <summary>
        ''' Always uses the ABRASF 2.00 cancellation generator; the path is built from the company
        ''' and NFS-e number with zero lot and note values and an empty series.
        ''' </summary>
        Public Shared Function CancelarNfse(codEmpresa As Integer, nfse As String, codCancelamento As String) As String
            Dim pathArq As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, nfse, False)
            Try

                PadraoAbrasf.GerarXmlCancelamentoNfseV200(pathArq, nfse, codCancelamento, "http://www.abrasf.org.br/nfse.xsd", Nothing, False)

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Critical, "Erro")
                Return String.Empty
            End Try

            Return pathArq
        End Function
        ''' <summary>
        ''' Sends the file at pathArquivoAssinado to the configured URL and saves the reply under
        ''' PATH_Respostas with the same file name; it returns True when a reply was stored or at
        ''' least received, and False only when nothing came back.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2, Optional vMensagem As Boolean = True) As Boolean
            Dim xmlAssinado As New XmlDocument
            ' The method name defaults to the ABRASF 2.00 name for the service and is replaced
            ' below for Votuporanga.
            Dim metodo As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)
            Dim retornoWs As String = String.Empty
            Dim pathArqResp As String = PATH_Respostas & Path.GetFileName(pathArquivoAssinado)
            Dim soapAction As String = String.Empty
            Dim cabecalho As String = String.Empty
            Dim xmlEnvioSoap As String = String.Empty

            Try
                xmlAssinado.Load(pathArquivoAssinado)

                ' These settings apply to the whole process: no 100-Continue handshake before the
                ' body, TLS 1.2 only, and the server certificate is accepted only when there are
                ' no SSL policy errors.
                ServicePointManager.Expect100Continue = False
                ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As X509Certificate, chain As X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                ' For Votuporanga, the synchronous send maps to gravaNotaXML and every other
                ' service to listarNotasXML, and the signed document goes unchanged inside a CDATA
                ' params element.
                If {"VOTUPORANGA"}.Contains(dadosEmpresa.Cidade) Then
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                            metodo = "gravaNotaXML"
                        Case Else
                            metodo = "listarNotasXML"
                    End Select

                    'SoapAction nos parâmetros da chamada do WS
                    soapAction = String.Format("urn:server.issqn#{0}", metodo)

                    ' The method name fills both the opening and the closing tag, so {0} and {2}
                    ' must stay equal.
                    xmlEnvioSoap = String.Format("<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/""><Header/>
                                    <Body>
                                        <{0} xmlns=""urn:server.issqn"">
                                            <params><![CDATA[{1}]]></params>
                                        </{2}>
                                    </Body>
                                 </Envelope>", metodo, xmlAssinado.OuterXml, metodo)
                Else
                    'SoapAction nos parâmetros da chamada do WS
                    soapAction = String.Format("http://nfse.abrasf.org.br/{0}", metodo)

                    'Cabeçalho no envio
                    cabecalho = "<cabecalho versao=""2.03"" xmlns=""http://www.abrasf.org.br/nfse.xsd""><versaoDados>2.03</versaoDados></cabecalho>"

                    ' The ABRASF 2.03 envelope carries the version header and the data in two
                    ' CDATA sections; only that exact declaration text is removed from the data,
                    ' so a declaration in another casing or quote style stays in the payload.
                    xmlEnvioSoap = String.Format("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:nfse=""http://nfse.abrasf.org.br"">
                       <soapenv:Header/>
                       <soapenv:Body>
                          <nfse:{0}Request>
                             <nfseCabecMsg><![CDATA[{1}]]></nfseCabecMsg>
                             <nfseDadosMsg><![CDATA[{2}]]></nfseDadosMsg>
                          </nfse:{3}Request>
                       </soapenv:Body>
                    </soapenv:Envelope>", metodo, cabecalho, xmlAssinado.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", String.Empty), metodo)
                End If

                ' The request helper fills retornoWs with the raw reply; a False result is turned
                ' into an exception so the Catch below decides what to do.
                If Not RequisicaoWebServiceRestSharp(servico, soapAction, dadosConfigurador.UrlWebService, xmlEnvioSoap, retornoWs, certificado, True, Nothing, True, False, False, False, Nothing, "") Then Throw New Exception("Falha ao realizar requisição.")

                Dim vDocXml As New XmlDocument

                ' The reply must be well-formed XML to be saved here; if loading or saving fails,
                ' the Catch still stores the raw text.
                vDocXml.LoadXml(retornoWs)
                vDocXml.Save(pathArqResp)

            Catch ex As Exception
                ' Any failure after some reply text arrived is stored through
                ' GravarRetornoWsXmlPadrao with the message element names and counts as success,
                ' so ProcessarRespostas can read the error returned by the service.
                If Not String.IsNullOrWhiteSpace(retornoWs) Then
                    GravarRetornoWsXmlPadrao(servico, retornoWs, pathArqResp, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                    Return True
                Else
                    finalizarSqlTransaction()
                    MsgBox(GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & servico), MsgBoxStyle.Critical, "Erro")
                    Return False
                End If
            End Try

            Return True
        End Function
        ''' <summary>
        ''' Reads a saved response and returns a DataTable whose columns depend on the service,
        ''' updating the lot and RPS records for each note it finds; other services yield an empty
        ''' table.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String,
                                                  Optional numeroRps As String = "",
                                                  Optional serieRps As String = "",
                                                  Optional numeroNfse As String = "",
                                                  Optional cnpjCpfTomador As String = "",
                                                  Optional valorNf As String = "") As DataTable

            ' Cities on the 2.03 layout are fully handled by the shared ABRASF processor.
            If UtilizaLayoutV203() Then
                Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, False)
            End If

            Dim ds As New DataSet
            Dim dt As New DataTable
            Dim row As DataRow = Nothing

            Try
                Dim docDoc As New XmlDocument
                ' The file is read twice: as an XmlDocument for a plain text check and into a
                ' DataSet whose "nota" table gives one row per returned note.
                docDoc.Load(arquivoResposta)

                ds.ReadXml(arquivoResposta)

                Select Case servico
                    Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                        ' A reply without that text is treated as rejected: each nota row becomes
                        ' a "Processado com Erro" row carrying its code and message.
                        If Not docDoc.OuterXml.Contains("escdetanoexercicio") Then
                            If Not dt.Columns.Contains("NumeroLote") Then dt.Columns.Add("NumeroLote", GetType(String))
                            If Not dt.Columns.Contains("Situacao") Then dt.Columns.Add("Situacao", GetType(String))
                            If Not dt.Columns.Contains("Codigo") Then dt.Columns.Add("Codigo", GetType(String))
                            If Not dt.Columns.Contains("Mensagem") Then dt.Columns.Add("Mensagem", GetType(String))

                            ' If the reply has no "nota" table, Tables returns Nothing, the Count
                            ' access throws, and the Catch returns the table with columns but no
                            ' rows.
                            For i As Integer = 0 To ds.Tables("nota").Rows.Count - 1
                                row = dt.NewRow()
                                row("NumeroLote") = vNUMEROLOTE
                                row("Situacao") = "Processado com Erro"
                                row("Codigo") = retornarCampoXml(ds, "nota", i, "Codigo", False)
                                row("Mensagem") = retornarCampoXml(ds, "nota", i, "mensagem", False)

                                dt.Rows.Add(row)

                                ' The lot status is updated once per error row, so with several
                                ' notes the lot keeps the message of the last one.
                                UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now.ToString, vPROTOCOLO, "Processado com Erro", row("Mensagem"), False)
                            Next
                        Else
                            If Not dt.Columns.Contains("NumeroLote") Then dt.Columns.Add("NumeroLote", GetType(String))
                            If Not dt.Columns.Contains("NumeroNFSe") Then dt.Columns.Add("NumeroNFSe", GetType(String))
                            If Not dt.Columns.Contains("Autenticidade") Then dt.Columns.Add("Autenticidade", GetType(String))
                            If Not dt.Columns.Contains("NumeroRPS") Then dt.Columns.Add("NumeroRPS", GetType(String))
                            If Not dt.Columns.Contains("SerieRPS") Then dt.Columns.Add("SerieRPS", GetType(String))
                            If Not dt.Columns.Contains("DataEmissao") Then dt.Columns.Add("DataEmissao", GetType(String))
                            If Not dt.Columns.Contains("URL NFS-e") Then dt.Columns.Add("URL NFS-e", GetType(String))

                            For i As Integer = 0 To ds.Tables("nota").Rows.Count - 1
                                row = dt.NewRow()
                                row("NumeroLote") = vNUMEROLOTE
                                row("NumeroNFSe") = retornarCampoXml(ds, "nota", i, "numero", False)
                                row("Autenticidade") = retornarCampoXml(ds, "nota", i, "codigoverificacao", False)
                                row("NumeroRPS") = numeroRps
                                row("SerieRPS") = vSERIE
                                ' The emission date is the processing time on this machine, not a
                                ' value from the reply.
                                row("DataEmissao") = Date.Now.ToString("dd/MM/yyyy HH:mm:ss")
                                row("URL NFS-e") = retornarCampoXml(ds, "nota", i, "url", False)
                                dt.Rows.Add(row)

                                ' The response file is compressed and the text recovered from
                                ' those bytes is passed to UPDATE_RPS along with the bytes, once
                                ' for each note row.
                                Dim arquivoZip() As Byte = ZipUtil.CompactarArquivoXML(arquivoResposta)
                                Dim arquivoString As String = ZipUtil.DescompactarString(arquivoZip)

                                ' Each successful note marks the whole lot "NFS-e Gerada" and then
                                ' stores number, verification code, URL and the current MM/yyyy on
                                ' the RPS.
                                UPDATE_EnviosLoteRps(vNUMEROLOTE, DateTime.Now, "", "NFS-e Gerada", "", False)
                                UPDATE_RPS(row("NumeroNFSe"), row("Autenticidade"), row("URL NFS-e"), row("DataEmissao"),
                                           Now.ToString("MM/yyyy"), row("NumeroRPS"), vSERIE, vNUMEROLOTE, "", arquivoString, arquivoZip)

                                Dim dataEmissaoRps As String = String.Empty
                                ' The event is recorded only when VerificaRPSgeradaOS returns
                                ' True, and dataEmissaoRps, passed to that check first, is then
                                ' given to RegistraEventoEmissaoNFSeOS.
                                If VerificaRPSgeradaOS(row("NumeroRPS"), vSERIE, dataEmissaoRps) Then
                                    RegistraEventoEmissaoNFSeOS(row("NumeroNFSe"), vSERIE, row("NumeroRPS"), dataEmissaoRps)
                                End If
                            Next
                        End If

                    Case Enumeradores.Servicos.ConsultarNfse, Enumeradores.Servicos.ConsultarNfsePorRps
                        If Not dt.Columns.Contains("NumeroLote") Then dt.Columns.Add("NumeroLote", GetType(String))
                        If Not dt.Columns.Contains("NumeroNFSe") Then dt.Columns.Add("NumeroNFSe", GetType(String))
                        If Not dt.Columns.Contains("Autenticidade") Then dt.Columns.Add("Autenticidade", GetType(String))
                        If Not dt.Columns.Contains("NumeroRPS") Then dt.Columns.Add("NumeroRPS", GetType(String))
                        If Not dt.Columns.Contains("SerieRPS") Then dt.Columns.Add("SerieRPS", GetType(String))
                        If Not dt.Columns.Contains("DataEmissao") Then dt.Columns.Add("DataEmissao", GetType(String))
                        If Not dt.Columns.Contains("URL NFS-e") Then dt.Columns.Add("URL NFS-e", GetType(String))

                        For i As Integer = 0 To ds.Tables("nota").Rows.Count - 1
                            ' Only the nota whose numero equals numeroNfse gets a row, so both
                            ' query services must pass the NFS-e number; with And, both sides are
                            ' always evaluated.
                            If (New Enumeradores.Servicos() {Enumeradores.Servicos.ConsultarNfse,
                                                             Enumeradores.Servicos.ConsultarNfsePorRps}).Contains(servico) And
                                                             retornarCampoXml(ds, "nota", i, "numero", False) = numeroNfse Then
                                row = dt.NewRow()
                                row("NumeroLote") = vNUMEROLOTE
                                row("NumeroNFSe") = retornarCampoXml(ds, "nota", i, "numero", False)
                                row("Autenticidade") = retornarCampoXml(ds, "nota", i, "codigoverificacao", False)
                                row("NumeroRPS") = numeroRps
                                row("SerieRPS") = vSERIE
                                row("DataEmissao") = Date.Now.ToString("dd/MM/yyyy HH:mm:ss")
                                row("URL NFS-e") = retornarCampoXml(ds, "nota", i, "url", False)
                                dt.Rows.Add(row)

                                Dim arquivoZip() As Byte = ZipUtil.CompactarArquivoXML(arquivoResposta)
                                Dim arquivoString As String = ZipUtil.DescompactarString(arquivoZip)

                                UPDATE_EnviosLoteRps(vNUMEROLOTE, DateTime.Now, "", "NFS-e Gerada", "", False)
                                UPDATE_RPS(row("NumeroNFSe"), row("Autenticidade"), row("URL NFS-e"), row("DataEmissao"),
                                           Now.ToString("MM/yyyy"), row("NumeroRPS"), vSERIE, vNUMEROLOTE, "", arquivoString, arquivoZip)
                            End If
                        Next

                End Select

            Catch ex As Exception
                ' The message names the method, and the table built so far is still returned, so
                ' callers get a partly filled or empty table instead of an exception.
                MsgBox(ex.Message & vbNewLine & "Método: processarRespostas", MsgBoxStyle.Critical, "Informação")
            End Try

            Return dt
        End Function
        ''' <summary>
        ''' The comparison is exact and case-sensitive, so the city must be stored in upper case
        ''' without accents, as in "CACERES", to select the 2.03 layout.
        ''' </summary>
        Public Shared Function UtilizaLayoutV203() As Boolean
            Return {"TANGARA DA SERRA", "CACERES", "PRIMAVERA DO LESTE"}.Contains(dadosEmpresa.Cidade)
        End Function
#End Region
    End Class
End Namespace
