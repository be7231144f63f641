' Builds ABRASF-style NFS-e request XML, sends it inside a SOAP envelope, and turns the service's
' replies into DataTables while updating the database. GerarXml writes the batch document through
' MontarXml. It also writes each RPS alone to a temporary file and hands that file to
' GravarXmlRps. The consult and cancel functions pass XML building to PadraoAbrasf and return the
' file path. TransmitirServicos posts the file at pathArquivoAssinado and saves the reply under
' PATH_Respostas, and ProcessarRespostas parses a reply file. Shared state such as vNUMEROLOTE,
' vPROTOCOLO, vSERIE, dadosEmpresa and dadosConfigurador is read throughout, and
' ProcessarRespostas can overwrite vPROTOCOLO.
Imports System.Globalization
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports System.IO
Imports ServiceNFSe.Util.Funcoes
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports Inside.Integradocs
Imports System.Data
Imports System.Text
Imports System.Windows.Forms
Imports System.Security.Cryptography.X509Certificates

Namespace Integracoes
    Public Class VitoriaWs
        ''' <summary>
        ''' Writes one EnviarLoteRpsSincronoEnvio document to path with the given notes under
        ''' ListaRps. The lot header (number, CNPJ, municipal registration) comes from shared state
        ''' rather than from the notes, so a one-note list gets the same header as the full batch.
        ''' The Using block disposes the writer even when a write throws, which can leave a partial
        ''' file on disk.
        ''' </summary>
        Private Shared Sub MontarXml(ByVal listaNotas As List(Of NotaDados), path As String)
            Using writer As New System.Xml.XmlTextWriter(path, Encoding.UTF8)
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("EnviarLoteRpsSincronoEnvio")
                    .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                    .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                    .WriteStartElement("LoteRps")
                    ' The Id attribute keeps vNUMEROLOTE as text, for example "0015" gives
                    ' "Id0015LOTE". NumeroLote goes through Val, so the same value is written as
                    ' 15.
                    .WriteAttributeString("Id", String.Format("Id{0}LOTE", vNUMEROLOTE))
                    .WriteAttributeString("versao", "2.01")
                    .WriteElementString("NumeroLote", Val(vNUMEROLOTE))
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    ' QuantidadeRps is the size of the list passed in, so the per-note files built
                    ' by GerarXml report 1.
                    .WriteElementString("QuantidadeRps", listaNotas.Count.ToString())
                    .WriteStartElement("ListaRps")

                    For Each nota As NotaDados In listaNotas
                        .WriteStartElement("Rps")
                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        ' The Id is the formatted number and series followed by Val of the number.
                        ' For NumeroRps "12" and SerieRps "A" this gives "Id12A" & 12, which is
                        ' "Id12A12".
                        .WriteAttributeString("Id", String.Format("Id{0}{1}", nota.NumeroRps, nota.SerieRps) & Val(nota.NumeroRps))
                        .WriteStartElement("Rps")
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", nota.NumeroRps)
                        .WriteElementString("Serie", nota.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()

                        ' For units 342, 345 and 357 the emission date is taken from the current
                        ' clock instead of the note. Format "s" yields "yyyy-MM-ddTHH:mm:ss", and
                        ' Left 10 keeps only the "yyyy-MM-dd" part. For other units the first 10
                        ' characters of nota.DataEmissao are sent as they are.
                        If dadosEmpresa.Unidade = "342" OrElse dadosEmpresa.Unidade = "345" OrElse dadosEmpresa.Unidade = "357" Then
                            .WriteElementString("DataEmissao", Left(Format(Now, "s").ToString(), 10))
                        Else
                            .WriteElementString("DataEmissao", Left(nota.DataEmissao, 10))
                        End If

                        .WriteElementString("Status", nota.Status)
                        .WriteEndElement()

                        ' The same unit rule applies to Competencia, so for those units it always
                        ' matches DataEmissao.
                        If dadosEmpresa.Unidade = "342" OrElse dadosEmpresa.Unidade = "345" OrElse dadosEmpresa.Unidade = "357" Then
                            .WriteElementString("Competencia", Left(Format(Now, "s").ToString(), 10))
                        Else
                            .WriteElementString("Competencia", Left(nota.DataEmissao, 10))
                        End If

                        .WriteStartElement("Servico")
                        .WriteStartElement("Valores")
                        .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        ' Deductions are sent only for item "0702", as gross value minus ISS base:
                        ' ValorBruto 1000 with BaseISS 700 gives 300.00. Every other item sends
                        ' 0.00.
                        Dim valorDeducoes As Decimal = Decimal.Zero
                        If nota.ItemListaServico.Equals("0702") Then
                            valorDeducoes = CDbl(nota.ValorBruto) - nota.BaseISS
                        End If
                        .WriteElementString("ValorDeducoes", valorDeducoes.ToString("F2", CultureInfo.InvariantCulture))
                        ' Each federal retention is reported only when its Deduz flag is set,
                        ' otherwise 0.00. The invariant culture with "F2" always gives a dot
                        ' separator and two decimals, whatever the machine locale.
                        .WriteElementString("ValorPis", (If(nota.DeduzPIS, nota.ValorPIS, 0)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCofins", (If(nota.DeduzCOFINS, nota.ValorCOFINS, 0)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorInss", (If(nota.DeduzINSS, nota.ValorINSS, 0)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIr", (If(nota.DeduzIR, nota.ValorIR, 0)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCsll", (If(nota.DeduzCSLL, nota.ValorCSLL, 0)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                        ' AliquotaISS is held as a fraction and sent as a percentage with four
                        ' decimals, so 0.05 becomes "5.0000".
                        .WriteElementString("Aliquota", (nota.AliquotaISS * 100.0).ToString("F4", CultureInfo.InvariantCulture))
                        .WriteEndElement()

                        ' 1 means ISS retained and 2 means not retained. ResponsavelRetencao is
                        ' written only in the retained case.
                        .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))

                        If nota.DeduzISS Then
                            .WriteElementString("ResponsavelRetencao", "1")
                        End If

                        ' The four-digit item code is rewritten as "N.NN", and CInt drops the
                        ' leading zero. For example "0702" becomes "7.02". If the first two
                        ' characters are not numeric, CInt throws.
                        .WriteElementString("ItemListaServico", CInt(Microsoft.VisualBasic.Left(nota.ItemListaServico, 2)) & "." & Microsoft.VisualBasic.Right(nota.ItemListaServico, 2))
                        ' CodigoCnae is filled from the note's CodigoTributacaoMunicipio value.
                        .WriteElementString("CodigoCnae", nota.CodigoTributacaoMunicipio)
                        ' Spaces and carriage returns are trimmed from both ends. Inner CRLF pairs
                        ' are then replaced with the literal four characters \r\n, so the line
                        ' breaks travel as text inside a single element.
                        Dim descricao As String = ServiceNFSe.Util.Funcoes.RetornaTextoNota(nota, True, True, True)
                        descricao = descricao.Trim(" "c, ControlChars.Cr)
                        descricao = descricao.Replace(vbCrLf, "\r\n")
                        .WriteElementString("Discriminacao", descricao)
                        ' The service municipality falls back to the client's IBGE code when
                        ' IbgePrestacaoServico is blank. The incidence municipality below uses the
                        ' same fallback.
                        .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))
                        .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                        .WriteElementString("MunicipioIncidencia", If(String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeClienteDadosGerais, nota.IbgeIncidenciaIss))
                        .WriteEndElement()

                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()

                        ' The provider's municipal registration is optional and is cut to 15
                        ' characters.
                        If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                            .WriteElementString("InscricaoMunicipal", Microsoft.VisualBasic.Left(dadosEmpresa.IM, 15))
                        End If

                        .WriteEndElement()

                        .WriteStartElement("Tomador")
                        .WriteStartElement("IdentificacaoTomador")
                        .WriteStartElement("CpfCnpj")
                        ' CnpjCpf carries a "Cpf" or "Cnpj" marker inside the value. The marker
                        ' picks the element name and is then stripped, so "Cpf12345678901" becomes
                        ' <Cpf>12345678901</Cpf>. Any value without "Cpf" is written as Cnpj.
                        .WriteElementString(If(nota.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteEndElement()
                        If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then
                            .WriteElementString("InscricaoMunicipal", Microsoft.VisualBasic.Left(nota.ClienteInscricaoMunicipal, 15))
                        End If
                        .WriteEndElement()

                        ' The Left calls here and in the address cap each field at a fixed length
                        ' (150, 125, 10, 60, 80). Longer values are cut silently.
                        .WriteElementString("RazaoSocial", Microsoft.VisualBasic.Left(nota.ClienteRazao, 150))

                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", Microsoft.VisualBasic.Left(nota.Endereco, 125))
                        ' The street number is left out entirely when the configuration says
                        ' NaoEnviar.
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("Numero", Microsoft.VisualBasic.Left(nota.EnderecoNumero, 10))
                        End If
                        If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then
                            .WriteElementString("Complemento", Microsoft.VisualBasic.Left(nota.ComplementoEndereco, 60))
                        End If
                        .WriteElementString("Bairro", Microsoft.VisualBasic.Left(nota.Bairro, 60))
                        ' Outside production the client's municipality is always the fixed code
                        ' "3504800" instead of nota.IbgeNotaFiscal.
                        .WriteElementString("CodigoMunicipio", If(Not dadosConfigurador.AmbienteProducao, "3504800", nota.IbgeNotaFiscal))
                        .WriteElementString("Uf", nota.Estado)
                        .WriteElementString("Cep", nota.Cep)
                        .WriteEndElement()

                        ' Contato is opened only when there is a phone or an email, so no empty
                        ' element is written.
                        If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                            .WriteStartElement("Contato")
                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then
                                .WriteElementString("Telefone", nota.ClienteTelefone)
                            End If
                            If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                .WriteElementString("Email", Microsoft.VisualBasic.Left(nota.ClienteEmailNotaDigital, 80))
                            End If
                            .WriteEndElement()
                        End If

                        ' Closes Tomador. The remaining fields belong directly to
                        ' InfDeclaracaoPrestacaoServico.
                        .WriteEndElement()
                        ' RegimeTributacao is converted to a number, and 0 means the element is
                        ' omitted. A non-numeric value makes CType throw.
                        If CType(dadosConfigurador.RegimeTributacao, Double) <> 0.0 Then
                            .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)
                        End If
                        .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                        .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                        ' Closes InfDeclaracaoPrestacaoServico and then the outer Rps for this
                        ' note.
                        .WriteEndElement()
                        .WriteEndElement()
                    Next


                    ' Closes ListaRps and LoteRps. The root element is then closed with a full end
                    ' tag before the writer is closed.
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteFullEndElement()
                    .Close()
                End With
            End Using
        End Sub

        ''' <summary>
        ''' The target path comes from the shared lot, range, series and company values. The whole
        ''' batch is written first. Then each note is written to its own temporary file in the
        ''' application folder, passed to GravarXmlRps and deleted. On any exception the SQL
        ''' transaction is ended, a message is shown and an empty string is returned, so callers
        ''' must treat "" as failure. The batch file may already exist at that point.
        ''' </summary>
        Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
            Dim path As String = ServiceNFSe.Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

            Try
                MontarXml(listaNotas, path)

                listaNotas.ForEach(Sub(nota)
                                       ' The file name uses number and series, for example
                                       ' "TempVitoriaWs12_A.xml". Because the same name is reused
                                       ' for that RPS, each run overwrites the previous temporary
                                       ' file.
                                       Dim auxPath As String = String.Format("{0}\TempVitoriaWs{1}_{2}.xml", Application.StartupPath, nota.NumeroRps, nota.SerieRps)
                                       MontarXml(New List(Of NotaDados) From {nota}, auxPath)

                                       ' Grava a nota individualmente no banco pra controle
                                       GravarXmlRps(auxPath, dadosEmpresa.CodEmpresa, vNUMEROLOTE, nota.NumeroRps, nota.SerieRps)

                                       ' Exclui a nota gerada aqui, só estava gerando para copiar pro banco
                                       File.Delete(auxPath)
                                   End Sub)
            Catch ex As Exception
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), 64, "Atenção")
                Return String.Empty
            End Try
            Return path
        End Function

        ''' <summary>
        ''' Builds the lot consult XML with the ABRASF namespace. numeroLote and codEmpresa only
        ''' shape the file path, while protocolo goes into the XML.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(ByVal codEmpresa As Integer, ByVal numeroLote As String, ByVal protocolo As String) As String
            Dim path As String = ServiceNFSe.Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, codEmpresa, "", False)

            PadraoAbrasf.GerarXmlConsultaLoteRpsV200(path, protocolo, "http://www.abrasf.org.br/nfse.xsd", Nothing)

            Return path
        End Function

        ''' <summary>
        ''' Builds the consult-by-RPS XML. The RPS number and series go both into the path and into
        ''' the XML.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(ByVal codigoEmpresa As Integer, ByVal numeroRps As Integer, ByVal serie As String, ByVal numeroLote As Integer) As String
            Dim path As String = ServiceNFSe.Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codigoEmpresa, "", False)

            PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(path, numeroRps, serie, "http://www.abrasf.org.br/nfse.xsd", Nothing)

            Return path
        End Function

        ''' <summary>
        ''' Builds the cancellation XML. numeroNfse names the file and is also written with
        ''' codigoCancelamento into the request.
        ''' </summary>
        Public Shared Function CancelarNfse(ByVal codigoEmpresa As Integer, ByVal numeroNfse As String, ByVal codigoCancelamento As String) As String
            Dim path As String = ServiceNFSe.Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroNfse, False)

            PadraoAbrasf.GerarXmlCancelamentoNfseV200(path, numeroNfse, codigoCancelamento, "http://www.abrasf.org.br/nfse.xsd", Nothing, False)

            Return path
        End Function

        ''' <summary>
        ''' The reply is saved under PATH_Respostas with the same file name as the request, so
        ''' resending the same file replaces the earlier reply. Returns True when a reply was
        ''' stored, by either route below.
        ''' </summary>
        Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal pathArquivoAssinado As String, ByVal certificado As X509Certificate2) As Boolean
            Dim url As String = dadosConfigurador.UrlWebService
            Dim xmlRetorno As String = String.Empty

            Dim pathXmlRetorno As String = PATH_Respostas + Path.GetFileName(pathArquivoAssinado)

            Dim nomeAcaoWebService As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)

            ' The SOAP action is the ABRASF namespace plus "/" plus the method name PadraoAbrasf
            ' gives for this service.
            Dim soapAction As String = String.Format("http://www.abrasf.org.br/nfse.xsd/{0}", nomeAcaoWebService)

            Try
                Dim xmlDoc As New XmlDocument()
                xmlDoc.Load(pathArquivoAssinado)

                ' The loaded request is embedded through OuterXml inside CDATA, so it is sent
                ' unescaped within mensagemXML. Placeholders 0 and 2 both take the method name so
                ' the opening and closing tags match.
                Dim wssecurityXml As String = String.Format("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:nfse=""http://www.abrasf.org.br/nfse.xsd"">
                                    <soapenv:Header/>
                                    <soapenv:Body>
                                       <nfse:{0}>
                                          <nfse:mensagemXML><![CDATA[{1}]]></nfse:mensagemXML>
                                       </nfse:{2}>
                                    </soapenv:Body>
                                 </soapenv:Envelope>", nomeAcaoWebService, xmlDoc.OuterXml, nomeAcaoWebService)

                ' After a successful call the reply text in xmlRetorno is parsed and saved. If
                ' that text is not well-formed XML, LoadXml throws and the catch block below takes
                ' over.
                If RequisicaoWebServiceRestSharp(servico, soapAction, dadosConfigurador.UrlWebService, wssecurityXml, xmlRetorno, certificado, True, Encoding.UTF8, True, False, True, False, Nothing, "") Then

                    'Quando dá erro na requisição, não retorna XML
                    xmlDoc.LoadXml(xmlRetorno)

                    xmlDoc.Save(pathXmlRetorno)

                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' If any reply text arrived before the failure, it is stored through
                ' GravarRetornoWsXmlPadrao using the ABRASF message table names and reported as
                ' success, so the error can still be processed. Only when no text arrived is the
                ' transaction ended and a message shown.
                If Not String.IsNullOrWhiteSpace(xmlRetorno) Then
                    GravarRetornoWsXmlPadrao(servico, xmlRetorno, pathXmlRetorno, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")

                    Return True
                Else
                    finalizarSqlTransaction()
                    MsgBox(GetExceptionInfo(ex, String.Format("TransmitirServicos2. Serviço: {0}", servico)), 64, "Atenção")
                End If
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Reads the reply file into a DataSet, where each nested element becomes a table. It
        ''' decides between the error and success layouts, fills a table whose columns come from
        ''' RetornarColunasDataTable, and updates RPS and lot records. On an exception a message is
        ''' shown and whatever rows were already added are returned.
        ''' </summary>
        Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos, ByVal arquivoResposta As String, Optional ByVal numeroRps As String = "", Optional ByVal serieRps As String = "", Optional ByVal numeroNfse As String = "") As System.Data.DataTable
            Dim tabela As New System.Data.DataTable()

            Try
                Using ds As New System.Data.DataSet()
                    ds.ReadXml(arquivoResposta)

                    ' True for the two consult services. It is passed to UPDATE_EnviosLoteRps in
                    ' both the error and the success paths.
                    Dim eLoteOuNfse As Boolean = (servico.Equals(Enumeradores.Servicos.ConsultarLoteRps) OrElse servico.Equals(Enumeradores.Servicos.ConsultarNfsePorRps))

                    ' A reply counts as an error when either message-list table exists. For
                    ' cancellation this is replaced: the reply is an error whenever
                    ' ConfirmacaoCancelamento is missing.
                    Dim erro As Boolean = ds.Tables.Contains("ListaMensagemRetornoLote") OrElse ds.Tables.Contains("ListaMensagemRetorno")

                    If servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                        erro = Not ds.Tables.Contains("ConfirmacaoCancelamento")
                    End If

                    CriarColunasDataTable(tabela, RetornarColunasDataTable(servico, erro, False))

                    If erro Then
                        Dim cod As String = ""
                        Dim mens As String = ""
                        Dim corr As String = ""
                        Dim mensRetorno As String = ""

                        ' One output row is made per MensagemRetorno row, all carrying the shared
                        ' lot and protocol. Each message adds "cod: mens-corr;" to mensRetorno,
                        ' for example "E10: Duplicado-Verifique;". A blank correction leaves just
                        ' ";".
                        For iLinha As Integer = 0 To ds.Tables("MensagemRetorno").Rows.Count - 1
                            If ds.Tables("MensagemRetorno").Columns.Contains("Codigo") Then
                                cod = retornarCampoXml(ds, "MensagemRetorno", iLinha, "Codigo", False)
                            End If

                            If ds.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then
                                mens = retornarCampoXml(ds, "MensagemRetorno", iLinha, "Mensagem", False)
                            End If

                            If ds.Tables("MensagemRetorno").Columns.Contains("Correcao") Then
                                corr = retornarCampoXml(ds, "MensagemRetorno", iLinha, "Correcao", False)
                            End If

                            mensRetorno &= (If(String.IsNullOrWhiteSpace(cod), "", cod & ": ")) & (If(String.IsNullOrWhiteSpace(mens), "", mens & "-")) & (If(String.IsNullOrWhiteSpace(corr), ";", corr & ";"))

                            Dim row As DataRow = tabela.NewRow

                            row("NumeroLote") = vNUMEROLOTE
                            row("Situacao") = "Processado com Erro"
                            row("Protocolo") = vPROTOCOLO
                            row("Codigo") = cod
                            row("Mensagem") = mens
                            row("Correcao") = corr

                            tabela.Rows.Add(row)
                        Next

                        ' Cancellation errors stay only in the returned table. For other services
                        ' the lot record gets the accumulated message text.
                        If servico <> Enumeradores.Servicos.CancelarNfse Then
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, Now, vPROTOCOLO, "Processado com Erro", mensRetorno, eLoteOuNfse)
                        End If
                    Else
                        Select Case servico
                            Case Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.ConsultarLoteRps, Enumeradores.Servicos.ConsultarNfsePorRps
                                ' The protocol is taken only from a synchronous-send reply that
                                ' has the column. Otherwise vPROTOCOLO keeps its earlier value.
                                If ds.Tables.Contains("EnviarLoteRpsSincronoResposta") AndAlso ds.Tables("EnviarLoteRpsSincronoResposta").Columns.Contains("Protocolo") Then
                                    vPROTOCOLO = retornarCampoXml(ds, "EnviarLoteRpsSincronoResposta", 0, "Protocolo", False)
                                End If

                                Dim row As DataRow = tabela.NewRow

                                ' The note count is the number of CompNfse rows. Index iNota is
                                ' then used on IdentificacaoRps, InfNfse and Servico, which relies
                                ' on each of those tables holding one row per CompNfse in the same
                                ' order.
                                Dim qtdNotas As Integer = If(ds.Tables.Contains("CompNfse"), ds.Tables("CompNfse").Rows.Count, 0)

                                For iNota As Integer = 0 To qtdNotas - 1
                                    row = tabela.NewRow

                                    row("NumeroLote") = vNUMEROLOTE
                                    row("NumeroRPS") = retornarCampoXml(ds, "IdentificacaoRps", iNota, "Numero", False)
                                    row("SerieRPS") = retornarCampoXml(ds, "IdentificacaoRps", iNota, "Serie", False)
                                    row("NumeroNFSe") = retornarCampoXml(ds, "InfNfse", iNota, "Numero", False)
                                    Dim dhEmissao As Date = CType(NZ(retornarCampoXml(ds, "InfNfse", iNota, "DataEmissao", False), Now), Date)
                                    ' The emission date is stored as "dd/MM/yyyy HH:mm:ss" text.
                                    ' Competencia is the same date as "MM/yyyy".
                                    row("DataEmissaoNFSe") = dhEmissao.ToString("dd/MM/yyyy HH:mm:ss")
                                    row("Competencia") = dhEmissao.ToString("MM/yyyy")
                                    row("CodigoVerificacao") = retornarCampoXml(ds, "InfNfse", iNota, "CodigoVerificacao", False)

                                    If Not String.IsNullOrWhiteSpace(dadosConfigurador.UrlAutenticidade) Then
                                        ' The authenticity URL template has its {CNPJ}, {NFSE},
                                        ' {CV} and {IM} placeholders replaced with company and
                                        ' note values. If no template is set, the column is left
                                        ' unfilled.
                                        row("URL NFS-e") = dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", dadosEmpresa.CNPJ).Replace("{NFSE}", row("NumeroNFSe")).Replace("{CV}", row("CodigoVerificacao")).Replace("{IM}", dadosEmpresa.IM)
                                    End If

                                    Dim codigoTributacaoMunicipio As String = retornarCampoXml(ds, "Servico", iNota, "CodigoTributacaoMunicipio", False)
                                    Dim codigoCnae As String = retornarCampoXml(ds, "Servico", iNota, "CodigoCnae", False)
                                    Dim exigibilidadeIss As String = retornarCampoXml(ds, "Servico", iNota, "ExigibilidadeISS", False)
                                    Dim itemListaServico As String = retornarCampoXml(ds, "Servico", iNota, "ItemListaServico", False)
                                    Dim ibgePrestacaoNfs As String = retornarCampoXml(ds, "Servico", iNota, "CodigoMunicipio", False)

                                    Dim docNfseZip() As Byte = Nothing

                                    ' caso for = 1, Compactar arquivo xml com função ja existente na DLL
                                    If qtdNotas = 1 Then
                                        ' The whole reply file is zipped only when it holds
                                        ' exactly one note. With several notes, Nothing is passed
                                        ' to UPDATE_RPS.
                                        docNfseZip = ZipUtil.CompactarArquivoXML(arquivoResposta)
                                    End If

                                    ' The RPS record is identified by RPS number, series and lot,
                                    ' and receives the NFS-e number, verification code, URL, dates
                                    ' and the service codes read from the reply.
                                    UPDATE_RPS(row("NumeroNFSe"), row("CodigoVerificacao"), row("URL NFS-e"), dhEmissao, CStr(row("Competencia")), CStr(row("NumeroRPS")), CStr(row("SerieRPS")), CInt(row("NumeroLote")), codigoTributacaoMunicipio, codigoCnae, exigibilidadeIss, itemListaServico, ibgePrestacaoNfs, docNfseZip, "")

                                    Dim uf As String = String.Empty
                                    ' The check uses the shared vSERIE, not the series read from
                                    ' the reply. uf starts empty and is passed on to the event
                                    ' call.
                                    If VerificaRPSgeradaOS(CStr(row("NumeroRPS")), vSERIE, uf) Then
                                        RegistraEventoEmissaoNFSeOS(row("NumeroNFSe"), vSERIE, row("NumeroRPS"), uf)
                                    End If

                                    Dim cancelada As Boolean = False
                                    ' InfPedidoCancelamento rows cover the whole reply.
                                    ' PertenceACompNfse links each one to the current CompNfse,
                                    ' and the note is marked cancelled only when the link holds
                                    ' and CodigoCancelamento is not blank.
                                    If ds.Tables.Contains("InfPedidoCancelamento") Then
                                        For iCanc As Integer = 0 To ds.Tables("InfPedidoCancelamento").Rows.Count - 1
                                            If PertenceACompNfse(ds.Tables("InfPedidoCancelamento").Rows(iCanc), ds.Tables("CompNfse").Rows(iNota)) AndAlso Not String.IsNullOrWhiteSpace(retornarCampoXml(ds, "InfPedidoCancelamento", iCanc, "CodigoCancelamento", False)) Then
                                                cancelada = True
                                            End If
                                        Next
                                    End If
                                    If cancelada Then
                                        AtualizarRpsCancelado(Now, row("NumeroRPS"), row("NumeroNFSe"), "", "")
                                    End If

                                    ' ATUALIZAR TABELA LOTES SE FOI FINALIZADO O STATUS DO LOTE
                                    If iNota = qtdNotas - 1 Then
                                        UPDATE_EnviosLoteRps(CStr(row("NumeroLote")), Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, eLoteOuNfse)
                                    End If

                                    tabela.Rows.Add(row)
                                Next

                            Case Enumeradores.Servicos.CancelarNfse
                                ' The cancellation time comes from
                                ' ConfirmacaoCancelamento/DataHora. The NFS-e number in the reply
                                ' replaces the caller's numeroNfse when present.
                                Dim dhCancelamento As Date = CType(NZ(retornarCampoXml(ds, "ConfirmacaoCancelamento", 0, "DataHora", False), Now), Date)
                                numeroNfse = NZ(retornarCampoXml(ds, "InfPedidoCancelamento", 0, "Numero", False), numeroNfse)

                                Dim row As DataRow = tabela.NewRow

                                row("Status") = "Sucesso"
                                row("NumeroNfse") = numeroNfse
                                row("DataCancelamento") = dhCancelamento.ToString("dd/MM/yyyy HH:mm:ss")

                                tabela.Rows.Add(row)

                                ' The text date is converted back with CDate for the update.
                                ' numeroRps is the caller's optional argument and is empty unless
                                ' it was supplied.
                                AtualizarRpsCancelado(CDate(row("DataCancelamento")), numeroRps, CStr(row("NumeroNfse")), "", "")
                        End Select
                    End If
                End Using
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, String.Format("ProcessarRespostas - Servico: {0}", servico)), 64, "Atenção")
            End Try

            Return tabela
        End Function

        ''' <summary>
        ''' Climbs from linha through its parent rows and returns True on reaching compNfse by
        ''' reference. At each level it follows the first parent relation that yields a parent, and
        ''' it returns False once a row has no parent. For example, a cancellation row nested under
        ''' the second CompNfse returns True for that row and False for the first.
        ''' </summary>
        Private Shared Function PertenceACompNfse(ByVal linha As DataRow, ByVal compNfse As DataRow) As Boolean
            Dim atual As DataRow = linha
            While atual IsNot Nothing
                If atual Is compNfse Then Return True
                Dim pai As DataRow = Nothing
                For Each rel As DataRelation In atual.Table.ParentRelations
                    pai = atual.GetParentRow(rel)
                    If pai IsNot Nothing Then Exit For
                Next
                atual = pai
            End While
            Return False
        End Function
    End Class
End Namespace
