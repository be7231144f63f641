' Builds, sends and reads back NFS-e batches for the Barueri web service. MontarXml lays the notes
' out as a fixed-width text file (header, one type-2 line per note, optional type-3 deduction
' lines, trailer), base64-encodes it and wraps it in an NFeLoteEnviarArquivo XML; GerarXml calls
' it for the whole batch and again per note. The two query methods write request XMLs keyed by the
' protocol, and TransmitirServicos wraps any of these files in a SOAP 1.2 envelope, posts it and
' saves the reply under PATH_Respostas. ProcessarRespostas turns that saved reply into a one-row
' DataTable and updates lot and RPS records. The steps share globals such as dadosEmpresa,
' vNUMEROLOTE and vPROTOCOLO, so the send response must be processed before status or download
' replies, which reuse vPROTOCOLO.
#Region "Imports"

Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml
Imports Inside.Service
Imports RestSharp
Imports ServiceNFSe.Util.Enumeradores
Imports ServiceNFSe.Util.Funcoes

#End Region

Namespace Integracoes

Public Class BarueriWs

    ''' <summary>
    ''' Returns True once the XML is written and False if writing it fails, including an empty list,
    ''' where lista.First() throws inside the Try. Exceptions while building the text, such as a
    ''' Nothing field being padded, are not caught here and reach the caller.
    ''' </summary>
    Private Shared Function MontarXml(lista As List(Of Models.NotaDados), path As String) As Boolean

        Dim txt As New System.Text.StringBuilder()
        ' Counts every record written, starting at 1 for the header line, so the trailer can
        ' report the total line count.
        Dim sequence = 1
        Dim sumServicos As Double = 0
        Dim sumRetencoes As Double = 0

        'HEADER DO TXT
        txt.AppendLine(String.Format("1{0}PMB002{1}", dadosEmpresa.IM.PadLeft(7).Substring(0, 7), vNUMEROLOTE.PadLeft(11, "0"c)))

        ' Each note produces one type-2 line, plus up to four type-3 lines for the deductions it
        ' flags.
        For Each nota As Models.NotaDados In lista
            txt.Append("2")
            txt.Append("RPS".PadRight(5))
            'Serie do RPS ?
            txt.Append(nota.SerieRps.PadRight(4).Substring(0, 4))
            txt.Append(" ".PadLeft(5))
            'Numero RPS
            txt.Append(nota.NumeroRps.PadLeft(10, "0"c))
            'Data emissao RPS
            txt.Append(DateTime.Now.ToString("yyyyMMdd"))
            'Hora emissao
            txt.Append(DateTime.Now.ToString("HHmmss"))
            'Situacao do RPS
            txt.Append("E")
            'Tipo de RPS
            txt.Append(" ".PadLeft(2))
            'RPS de Origem
            txt.Append(" ".PadLeft(7))
            'Serie RPS Origem
            txt.Append(" ".PadLeft(5))
            'Data RPS Origem
            txt.Append(" ".PadLeft(8))
            ' 180 blank positions keep the following fields at their fixed columns.
            txt.Append(" ".PadRight(180))
            'Codigo IBGE Servico de Barueri
            txt.Append(nota.CodigoTributacaoMunicipio.PadLeft(9, "0"c))
            ' Writes "1" when the service location code is empty or equals "3505708", and "2" for
            ' any other code.
            txt.Append(If(Not String.IsNullOrEmpty(nota.IbgePrestacaoServico) AndAlso Not nota.IbgePrestacaoServico.Equals("3505708"), "2", "1"))
            ''TOMADOR
            txt.Append("2")
            ' Text fields are padded to their width and then cut, so every value fills exactly its
            ' slot. Estado and Cep are only padded, so longer values push later columns.
            txt.Append(nota.Endereco.PadRight(75).Substring(0, 75))
            txt.Append(nota.EnderecoNumero.PadRight(9).Substring(0, 9))
            txt.Append(nota.ComplementoEndereco.PadRight(30).Substring(0, 30))
            txt.Append(nota.Bairro.PadRight(40).Substring(0, 40))
            txt.Append(nota.Cidade.PadRight(40).Substring(0, 40))
            txt.Append(nota.Estado.PadRight(2))
            txt.Append(nota.Cep.Replace("-", "").PadRight(8))
            'ORIGEM CES OU AR
            txt.Append("000001")
            ' Amounts use two decimals in the invariant culture, drop the point and are
            ' zero-padded to 15. For example, 1234.5 gives "1234.50", then "123450", then
            ' "000000000123450".
            txt.Append(nota.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"c))
            txt.Append(" ".PadRight(5))
            txt.Append(nota.ValorTotalRetencoes.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"c))
            txt.Append("2") 'INDICA CLIENTE INSCRITO PMB (NÃO)

            'INSCRICAO MUNICIPAL
            txt.Append(" ".PadRight(3))
            txt.Append(" ".PadRight(1))
            ' Document type is "1" when the string contains "Cpf" (case-sensitive) and "2"
            ' otherwise, followed by the digits with the markers removed and zero-padded to 14.
            ' For example, "Cpf12345678901" gives "1" + "00012345678901".
            txt.Append((If(nota.CnpjCpf.Contains("Cpf"), "1", "2")) + nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").PadLeft(14, "0"c))
            txt.Append(nota.ClienteRazao.PadRight(60).Substring(0, 60))
            txt.Append(nota.Endereco.PadRight(75).Substring(0, 75))
            txt.Append(nota.EnderecoNumero.PadRight(9).Substring(0, 9))
            txt.Append(nota.ComplementoEndereco.PadRight(30).Substring(0, 30))
            txt.Append(nota.Bairro.PadRight(40).Substring(0, 40))
            txt.Append(nota.Cidade.PadRight(40).Substring(0, 40))
            txt.Append(nota.Estado.PadRight(2))
            ' The same CEP is left-padded here but right-padded in the earlier address block.
            txt.Append(nota.Cep.Replace("-", "").PadLeft(8))
            ' Multiple addresses separated by ";" are written separated by "|", in a slot of 152
            ' characters.
            txt.Append(nota.ClienteEmailNotaDigital.Replace(";", "|").PadRight(152).Substring(0, 152))
            txt.Append(" ".PadRight(6))
            txt.Append(" ".PadRight(15))
            txt.Append(" ".PadRight(15))
            ' The description is split into "|"-separated chunks and ends the type-2 line.
            txt.AppendLine(obtemDescricao(nota.DiscriminacaoServico))
            ' Totals feed the trailer, so they must cover exactly the notes written above.
            sumServicos += nota.ValorServicos
            sumRetencoes += nota.ValorTotalRetencoes
            sequence += 1

            'Inserir os dados de dedução
            If nota.DeduzIR Then
                txt.AppendLine(String.Format("301{0}", nota.ValorIR.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"c)))
                sequence += 1
            End If
            If nota.DeduzPIS Then
                txt.AppendLine(String.Format("302{0}", nota.ValorPIS.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"c)))
                sequence += 1
            End If
            If nota.DeduzCOFINS Then
                txt.AppendLine(String.Format("303{0}", nota.ValorCOFINS.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"c)))
                sequence += 1
            End If
            If nota.DeduzCSLL Then
                txt.AppendLine(String.Format("304{0}", nota.ValorCSLL.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"c)))
                sequence += 1
            End If
        Next

        ' Counts the trailer itself. For one note with only an IR deduction: header 1, note 2, IR
        ' 3, trailer 4, so the trailer shows 0000004.
        sequence += 1

        'TRAILLER DO TXT
        txt.AppendLine(String.Format("9{0}{1}{2}", sequence.ToString.PadLeft(7, "0"c), sumServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"c), sumRetencoes.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"c)))

        ' UTF8Encoding(False) writes no byte-order mark. The writer is created before the Try, so
        ' a bad path throws to the caller instead of returning False.
        Dim xmlTextWriter As New XmlTextWriter(path, New UTF8Encoding(False))

        Try
            ' The whole text is encoded as UTF-8 and then base64, so accented characters in names
            ' or descriptions change the byte length but not the character columns.
            Dim arquivoRpsBase64 = Convert.ToBase64String(Encoding.UTF8.GetBytes(txt.ToString()))

            xmlTextWriter.WriteStartDocument()
            xmlTextWriter.WriteStartElement("NFeLoteEnviarArquivo")
            xmlTextWriter.WriteAttributeString("xmlns", "http://www.barueri.sp.gov.br/nfe")
            xmlTextWriter.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
            xmlTextWriter.WriteElementString("CPFCNPJContrib", dadosEmpresa.CNPJ)
            ' The file name is taken from the first note's RPS number.
            xmlTextWriter.WriteElementString("NomeArquivoRPS", $"EnvioRps{lista.First().NumeroRps}.txt")
            xmlTextWriter.WriteElementString("ApenasValidaArq", "false")
            xmlTextWriter.WriteElementString("ArquivoRPSBase64", arquivoRpsBase64)
            xmlTextWriter.WriteEndElement()
            xmlTextWriter.WriteEndDocument()

            xmlTextWriter.Close()
            Return True
        Catch ex As Exception
            xmlTextWriter.Close()
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Writes an NFeLoteStatusArquivo request for the given protocol to a temp file and returns its
    ''' path. It returns an empty string after showing a message if writing fails. It also sets the
    ''' global PATH_LocalSistema.
    ''' </summary>
    Public Shared Function ConsultarSituacaoLoteRps(codigoEmpresa As String, protocolo As String, numeroLote As String, Optional existeRps As Boolean = False) As String

        PATH_LocalSistema = RetornaPathPorServico(Servicos.ConsultarSituacao, False, numeroLote, 0, 0, vSERIE, codigoEmpresa, "")

        Dim pathArquivoTempXML As String = CriaPathTemp(PATH_LocalSistema, Servicos.ConsultarSituacao)

        Dim xmlTextWriter As XmlTextWriter = Nothing

        Try
            xmlTextWriter = New XmlTextWriter(pathArquivoTempXML, System.Text.Encoding.UTF8)
            Using xmlTextWriter
                xmlTextWriter.Formatting = Formatting.Indented

                With xmlTextWriter
                    .WriteStartDocument()
                    .WriteStartElement("NFeLoteStatusArquivo")
                    .WriteAttributeString("xmlns", "http://www.barueri.sp.gov.br/nfe")


                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteElementString("CPFCNPJContrib", dadosEmpresa.CNPJ)
                    .WriteElementString("ProtocoloRemessa", protocolo)

                    .WriteEndElement()
                    .WriteEndDocument()
                End With

            End Using
        Catch ex As Exception
            ' The empty return lets callers tell a failed write from a path.
            MsgBox(GetExceptionInfo(ex, "ConsultarSituacaoLoteRps"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        Finally
            If (Not xmlTextWriter Is Nothing) Then
                xmlTextWriter.Close()
            End If
        End Try

        Return pathArquivoTempXML
    End Function
    ''' <summary>
    ''' Writes an NFeLoteBaixarArquivo request asking for the return file that matches the protocol,
    ''' and returns the temp path or an empty string on failure.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(codEmpresa As Integer, protocolo As String) As String

        PATH_LocalSistema = RetornaPathPorServico(Servicos.ConsultarLoteRps, False, vNUMEROLOTE, 0, 0, vSERIE, codEmpresa, "")

        Dim pathArquivoTempXML As String = CriaPathTemp(PATH_LocalSistema, Servicos.ConsultarLoteRps)

        Dim xmlTextWriter As XmlTextWriter = Nothing

        Try
            xmlTextWriter = New XmlTextWriter(pathArquivoTempXML, System.Text.Encoding.UTF8)
            Using xmlTextWriter
                xmlTextWriter.Formatting = Formatting.Indented

                With xmlTextWriter
                    .WriteStartDocument()
                    .WriteStartElement("NFeLoteBaixarArquivo")
                    .WriteAttributeString("xmlns", "http://www.barueri.sp.gov.br/nfe")


                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteElementString("CPFCNPJContrib", dadosEmpresa.CNPJ)
                    ' Every "ENV" in the protocol becomes "RET". For example, protocol "ENV123"
                    ' asks for "RET123.TXT".
                    .WriteElementString("NomeArqRetorno", $"{protocolo.Replace("ENV", "RET")}.TXT")

                    .WriteEndElement()
                    .WriteEndDocument()
                End With

            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "ConsultarLoteRps"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        Finally
            If (Not xmlTextWriter Is Nothing) Then
                xmlTextWriter.Close()
            End If
        End Try

        Return pathArquivoTempXML
    End Function
    ''' <summary>
    ''' Removes any previous batch file and writes the batch XML for all notes. Then, for each note,
    ''' it writes a one-note XML to a temp file in the startup folder, stores it with GravarXmlRps
    ''' and deletes it. Returns the batch path, or an empty string on failure.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of Models.NotaDados)) As String
        Dim path As String = RetornaPathPorServico(Servicos.GerarNfse, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "")
        Try
            If File.Exists(path) Then File.Delete(path)

            If Not MontarXml(listaNotas, path) Then
                Return String.Empty
            End If

            listaNotas.ForEach(Sub(x)
                                   Dim pathRps = $"{Application.StartupPath}\TempBarueriWs{x.NumeroRps}_{x.SerieRps}.xml"
                                   ' The one-note XML has its own header and trailer with the same
                                   ' lot number. Its True or False result is not checked.
                                   MontarXml(New List(Of Models.NotaDados) From {x}, pathRps)
                                   GravarXmlRps(pathRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(pathRps)
                               End Sub)


        Catch ex As Exception
            path = String.Empty
            ' On any failure the pending SQL transaction is ended and the returned path is
            ' cleared, so callers see an empty string.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try
        Return path
    End Function
    ''' <summary>
    ''' Posts the XML file to the service named by ObtemNomeMetodo and saves the reply under
    ''' PATH_Respostas with the same file name. Returns True when the reply is saved, and also when
    ''' an exception occurs after a non-empty reply arrived. Returns False when the request itself
    ''' fails.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean

        Dim xmlRetorno As String = String.Empty

        Dim nomeArquivoXmlResposta As String = PATH_Respostas & Path.GetFileName(pathArquivoAssinado)
        Dim metodo As String = ObtemNomeMetodo(servico)
        ' The SOAP action is the service namespace followed by the method name, which is also used
        ' as the body element.
        Dim actionHeader As String = $"http://www.barueri.sp.gov.br/nfe/{metodo}"

        Dim xml As New XmlDocument
        ' Loading happens outside the Try, so a missing or malformed file throws to the caller.
        xml.Load(pathArquivoAssinado)

        Try

            ' The XML is placed as text in a CDATA section inside MensagemXML. Only a declaration
            ' written exactly as in the Replace is removed; any other form stays inside the CDATA.
            Dim soapBody As String = String.Format("<soap:Envelope xmlns:soap=""http://www.w3.org/2003/05/soap-envelope"" xmlns:nfe=""http://www.barueri.sp.gov.br/nfe"">
                                   <soap:Header/>
                                   <soap:Body>
                                      <nfe:{0}>
                                         <nfe:VersaoSchema>1</nfe:VersaoSchema>
                                         <nfe:MensagemXML><![CDATA[{1}]]></nfe:MensagemXML>
                                      </nfe:{2}>
                                   </soap:Body>
                                </soap:Envelope>",
                                                   metodo,
                                                   xml.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", ""),
                                                   metodo)

            If RequisicaoWebServiceRestSharp(servico, actionHeader, dadosConfigurador.UrlWebService, soapBody, xmlRetorno, certificado, True, System.Text.Encoding.UTF8, True, False, True, False, Nothing, "") Then

                xml.LoadXml(xmlRetorno)
                ' Only download replies carry the returned text file, which is decoded here so
                ' later parsing can read it by position.
                If {Servicos.ConsultarLoteRps}.Contains(servico) Then
                    ' local-name() matches the element whatever namespace prefix the reply uses.
                    Dim base64Interno = xml.SelectSingleNode("//*[local-name()='ArquivoRPSBase64']")
                    If base64Interno IsNot Nothing AndAlso Not String.IsNullOrEmpty(base64Interno.InnerText) Then
                        Dim bytes() As Byte = Convert.FromBase64String(base64Interno.InnerText)
                        Dim conteudoDecodificado As String = Encoding.UTF8.GetString(bytes)

                        'Salvar o conteúdo decodificado no nó correspondente
                        base64Interno.InnerText = conteudoDecodificado
                    End If
                End If
                ' The reply file keeps the request's file name, which is how ProcessarRespostas
                ' finds it later.
                xml.Save(nomeArquivoXmlResposta)
                Return True
            End If

        Catch ex As Exception

            ' A reply that arrived but could not be parsed or decoded is still stored in the
            ' standard layout and reported as success, so it can be processed later.
            If Not String.IsNullOrWhiteSpace(xmlRetorno) Then
                GravarRetornoWsXmlPadrao(servico, xmlRetorno, nomeArquivoXmlResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            Else
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, $"TransmitirServicos2. Serviço: {servico}"), MsgBoxStyle.Information, "Atenção")
            End If
        End Try

        Return False

    End Function
    ''' <summary>
    ''' Reads a saved reply into a DataSet and builds a one-row table whose columns depend on the
    ''' service and on whether an error was returned. Records the outcome with UPDATE_EnviosLoteRps
    ''' and, for downloads, UPDATE_RPS. Returns Nothing after showing a message if anything throws.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "") As DataTable
        Dim retorno As DataTable

        Try
            Using dt As New DataTable
                Using ds As New DataSet
                    ds.ReadXml(arquivoResposta)
                    Dim respostaErro As String = retornarCampoXml(ds, "nfse", 0, "resposta")

                    ' An error is a non-empty "resposta" field in the "nfse" table that does not
                    ' contain "OK200". A missing field counts as no error.
                    Dim existeErro As Boolean = Not String.IsNullOrWhiteSpace(respostaErro) AndAlso Not respostaErro.Contains("OK200")
                    If existeErro Then
                        CriarColunasDataTable(dt, RetornarColunasDataTable(servico, existeErro))
                        ' Pairs the code with its text. For example, "R0001" gives "R0001 -
                        ' Inscrição Municipal não encontrada na base de dados da PMB".
                        Dim msg As String = $"{respostaErro} - {RetornaDescricaoErro(respostaErro)}"
                        Dim novaLinha As DataRow = dt.NewRow()
                        novaLinha("NumeroLote") = vNUMEROLOTE
                        novaLinha("Situacao") = "Processado com Erro"
                        novaLinha("Protocolo") = vPROTOCOLO
                        novaLinha("Mensagem") = msg
                        dt.Rows.Add(novaLinha)

                        UPDATE_EnviosLoteRps(novaLinha("NumeroLote"), Now, novaLinha("Protocolo"), novaLinha("Situacao"), msg, EConsulta(servico))
                    Else
                        Select Case servico
                            Case Servicos.EnviarLoteRps
                                CriarColunasDataTable(dt, RetornarColunasDataTable(Servicos.EnviarLoteRps, existeErro))
                                Dim novaLinha As DataRow = dt.NewRow()
                                novaLinha("NumeroLote") = vNUMEROLOTE
                                novaLinha("Situacao") = "Aguardando Processamento"
                                ' The protocol from the send reply is kept in the global
                                ' vPROTOCOLO, which later status and download processing writes
                                ' back to the lot.
                                vPROTOCOLO = retornarCampoXml(ds, "NFeLoteEnviarArquivoResult", 0, "ProtocoloRemessa")
                                novaLinha("Protocolo") = vPROTOCOLO
                                UPDATE_EnviosLoteRps(novaLinha("NumeroLote"), Now, novaLinha("Protocolo"), novaLinha("Situacao"), String.Empty)
                                dt.Rows.Add(novaLinha)
                            Case Servicos.ConsultarSituacao
                                CriarColunasDataTable(dt, RetornarColunasDataTable(Servicos.ConsultarSituacao, existeErro))
                                Dim novaLinha As DataRow = dt.NewRow()
                                novaLinha("NumeroLote") = vNUMEROLOTE
                                Dim codigoSituacao = retornarCampoXml(ds, "ListaNfeArquivosRPS", 0, "SituacaoArq")
                                novaLinha("Situacao") = RetornaDescricaoSituacao(codigoSituacao)
                                ' Codes -2, -1 and 0 keep the lot waiting, 1 marks it generated
                                ' and 2 marks it as failed. Any other code adds the row without
                                ' updating the lot.
                                Select Case codigoSituacao
                                    Case "-2", "-1", "0"
                                        UPDATE_EnviosLoteRps(novaLinha("NumeroLote"), Now, vPROTOCOLO, "Aguardando Processamento", String.Empty)
                                    Case "1"
                                        UPDATE_EnviosLoteRps(novaLinha("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", String.Empty)
                                    Case "2"
                                        UPDATE_EnviosLoteRps(novaLinha("NumeroLote"), Now, vPROTOCOLO, "Processado com Erro", String.Empty)
                                End Select
                                dt.Rows.Add(novaLinha)
                            Case Servicos.ConsultarLoteRps
                                CriarColunasDataTable(dt, RetornarColunasDataTable(Servicos.ConsultarLoteRps, existeErro))
                                ' Extrair apenas os dados do arquivo RPS
                                Dim arquivoRPSBase64 As String = ds.Tables("NFeLoteBaixarArquivoResult")?.Rows(0)("ArquivoRPSBase64")?.ToString()

                                ' Adicionar linha com os dados extraídos
                                Dim dr As DataRow = dt.NewRow()
                                dr("NumeroLote") = vNUMEROLOTE
                                dr("NumeroRPS") = numeroRps
                                dr("SerieRPS") = serieRps
                                ' Fields are read by fixed position at the start of the text: the
                                ' NFS-e number at offset 49 (6 characters), the issue timestamp at
                                ' 55 (14) and the verification code at 69 (24).
                                dr("NumeroNFSe") = arquivoRPSBase64.Substring(49, 6).Trim()
                                ' ParseExact throws on any value that does not match
                                ' yyyyMMddHHmmss, which makes the whole method return Nothing.
                                dr("DataEmissaoNFSe") = DateTime.ParseExact(arquivoRPSBase64.Substring(55, 14).Trim(), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
                                dr("Competencia") = dr("DataEmissaoNFSe")
                                dr("CodigoVerificacao") = arquivoRPSBase64.Substring(69, 24).Trim()
                                dr("URL NFS-e") = ""
                                Dim dataReferencia As DateTime = Date.Now
                                Date.TryParse(dr("DataEmissaoNFSe"), dataReferencia)
                                ' Competence is the issue month as "MM-yyyy", for example "03-"
                                ' followed by the four-digit year for a March issue.
                                Dim competencia = dataReferencia.ToString("MM-yyyy")
                                UPDATE_EnviosLoteRps(dr("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", String.Empty)
                                UPDATE_RPS(dr("NumeroNFSe"), dr("CodigoVerificacao"), dr("URL NFS-e"), dataReferencia, competencia, numeroRps, serieRps)
                                dt.Rows.Add(dr)
                        End Select
                    End If
                End Using
                retorno = dt
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "Gemmap.ProcessarRespostas()"), MsgBoxStyle.Information, "Atenção")
            retorno = Nothing
        End Try
        Return retorno
    End Function
    ''' <summary>
    ''' Maps the service's E and R codes to Portuguese messages. Any other code gets a generic "not
    ''' registered" message.
    ''' </summary>
    Private Shared Function RetornaDescricaoErro(codigo As String) As String
        Select Case codigo
            Case "E0001"
                Return "Certificado digital inválido ou não informado"
            Case "E0015"
                Return "Login informado não tem permissão de acesso a inscrição do CPF/CNPJ do prestador"
            Case "E0017"
                Return "Versão do Schema XML informado inexistente"
            Case "E0018"
                Return "Mensagem XML não compatível com Schema"
            Case "E9999"
                Return "Ocorreu uma exceção interna não prevista"
            Case "R0001"
                Return "Inscrição Municipal não encontrada na base de dados da PMB"
            Case "R0002"
                Return "CPF/CNPJ não pertence a Inscrição Municipal informado"
            Case "R0003"
                Return "Valor base-64 do arquivo inválido"
            Case "R0004"
                Return "4 O arquivo desejado não está mais disponível para download"
            Case "R0404"
                Return "Não há informações disponíveis com os parâmetros fornecidos"
            Case "OK200"
                Return "Procedimento executado com sucesso"
            Case Else
                Return "Erro não cadastrado no webservice da prefeitura!"
        End Select
    End Function
    ''' <summary>
    ''' Maps SituacaoArq codes to display text. Any unlisted code returns "Todas situações".
    ''' </summary>
    Private Shared Function RetornaDescricaoSituacao(codigo As String) As String
        Select Case codigo
            Case "-2"
                Return "Aguardando Processamento"
            Case "-1"
                Return "Em Processamento"
            Case "0"
                Return "Arquivo Validado"
            Case "1"
                Return "Arquivo Importado"
            Case "2"
                Return "Arquivo com Erros"
            Case Else
                Return "Todas situações"
        End Select
    End Function
    ''' <summary>
    ''' Gives the operation name used both as the SOAP body element and as the action suffix.
    ''' Services without a Barueri operation get an empty string.
    ''' </summary>
    Public Shared Function ObtemNomeMetodo(servico As Servicos) As String
        Select Case servico
            Case Servicos.EnviarLoteRps
                Return "NFeLoteEnviarArquivo"
            Case Servicos.ConsultarSituacao
                Return "NFeLoteStatusArquivo"
            Case Servicos.ConsultarLoteRps
                Return "NFeLoteBaixarArquivo"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Splits the description into chunks of up to 100 characters joined by "|", keeping at most 13
    ''' chunks (1300 characters) and dropping the rest. For example, 250 characters give 100 + "|" +
    ''' 100 + "|" + 50. Nothing or empty input gives "".
    ''' </summary>
    Private Shared Function obtemDescricao(descricao As String) As String
        Dim result = ""
        Dim Tamanho = 100
        Dim linha = 0

        linha = 13
        If (String.IsNullOrEmpty(descricao)) Then
            Return ""
        End If
        Dim i = 1
        Dim Pos = 0
        While (Pos < descricao.Length And i <= linha)
            Dim tamanhoLinha = Math.Min(Tamanho, descricao.Length - Pos)
            Dim linhaAtual = descricao.Substring(Pos, tamanhoLinha)
            result += linhaAtual

            Pos += tamanhoLinha
            ' A separator is added only when more text remains and fewer than 13 chunks are
            ' written, so the result never ends with "|".
            If (Pos < descricao.Length And i < linha) Then result += "|"
            i += 1
        End While
        Return result

    End Function

End Class

End Namespace
