' Builds XML request files for a municipal NFS-e web service, posts them inside SOAP envelopes,
' and turns the saved replies into result tables while updating local records. GerarXml writes the
' emission request from a note list, and CancelarNfse and ConsultarNfsePorRps write smaller cancel
' and query requests, each to a path from Funcoes.RetornaPathPorServico. TransmitirServicos loads
' such a file, picks the endpoint and SOAPAction by service, and saves the reply under
' Funcoes.PATH_Respostas with the request's file name. ProcessarRespostas reads that reply file,
' so it belongs after a transmission that returned True. State is shared through Funcoes globals
' such as the current lot number, protocol, company and configuration.
Imports ServiceNFSe.Util
Imports ServiceNFSe.Models
Imports System.Xml
Imports System.IO
Imports RestSharp
Imports System.ComponentModel

Namespace Integracoes
''' <summary>
''' Every member is Shared and holds no state of its own; company, configuration and lot data are
''' read from Funcoes globals at each call.
''' </summary>
Public Class WebFisco
    ''' <summary>
    ''' Only lista(0) is used and any further notes in the list are ignored. Returns the path of the
    ''' written file, or an empty string after showing an error box when anything in the Try fails.
    ''' </summary>
    Public Shared Function GerarXml(ByVal lista As List(Of NotaDados)) As String
        ' The path is built from the current lot, note range, series and company globals, so those
        ' must be set before this call.
        Dim xmlArquivo As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)


        ' A leftover file from an earlier attempt at the same path is removed before the writer
        ' creates a new one.
        If (File.Exists(xmlArquivo)) Then File.Delete(xmlArquivo)

        Dim wUsuario As String = Funcoes.dadosConfigurador.Usuario
        ' The stored password goes through Funcoes.decrypt, but it is only written into the
        ' document in the production branch below.
        Dim wSenha As String = Funcoes.decrypt(Funcoes.dadosConfigurador.Senha)

        Dim writer As XmlTextWriter = Nothing
        Dim itemNota As NotaDados = Nothing

        Try
            itemNota = New NotaDados
            ' The NotaDados created on the line above is replaced at once; lista(0) throws on an
            ' empty list, and the Catch then turns that into an empty return value.
            itemNota = lista(0)

            ' UTF8Encoding(False) writes no byte-order mark, so the file starts directly with the
            ' XML declaration that TransmitirServicos strips by exact text.
            writer = New XmlTextWriter(xmlArquivo, New System.Text.UTF8Encoding(False))

            writer.Formatting = Formatting.Indented

            With writer
                .WriteStartDocument()
                ' The root name matches the EnvNfe operation that TransmitirServicos puts in the
                ' SOAPAction for EnviarLoteRps.
                .WriteStartElement("EnvNfe")

                ' Production and test differ in namespace, and only production sends the usuario
                ' and pass elements; the test request carries no credentials.
                If (Funcoes.dadosConfigurador.AmbienteProducao) Then
                    .WriteAttributeString("xmlns", "http://201.16.156.170/issqn/wservice/wsnfeenvia_NEW_2018.php")
                    .WriteElementString("usuario", wUsuario)
                    .WriteElementString("pass", wSenha)
                Else
                    .WriteAttributeString("xmlns", "http://201.16.156.170/issqn/wservice/wsnfe_teste_homologacao.php")
                End If

                ' A city that ObtemCnpjPrefeitura does not know yields an empty prf element rather
                ' than an error.
                .WriteElementString("prf", Integracoes.WebFisco.ObtemCnpjPrefeitura(Funcoes.dadosEmpresa.Cidade))
                ' CNPJ must be all digits that fit a Long, otherwise CLng throws and the whole
                ' document is aborted. The custom format pads to 14 digits and inserts the
                ' punctuation, e.g. 12345678000190 becomes 12.345.678/0001-90, and leading zeros
                ' lost in the Long come back through the zero placeholders.
                .WriteElementString("usr", String.Format("{0:00\.000\.000\/0000\-00}", CLng(Funcoes.dadosEmpresa.CNPJ)))
                .WriteElementString("ctr", itemNota.NumeroRps)

                Dim msk As MaskedTextProvider

                ' CnpjCpf carries its type as a text tag: a value containing "Cpf" is masked as an
                ' 11-digit CPF after removing the tag, anything else as a 14-digit CNPJ after
                ' removing "Cnpj", e.g. "Cpf12345678901" gives 123.456.789-01.
                If (itemNota.CnpjCpf.Contains("Cpf")) Then
                    msk = New MaskedTextProvider("000\.000\.000-00")
                    msk.Set(itemNota.CnpjCpf.Replace("Cpf", ""))
                    .WriteElementString("cnpj", msk.ToString())
                Else
                    msk = New MaskedTextProvider("00\.000\.000/0000-00")
                    msk.Set(itemNota.CnpjCpf.Replace("Cnpj", ""))
                    .WriteElementString("cnpj", msk.ToString())
                End If

                ' Free-text fields are cut with Left to fixed widths (60, 20, 15, 60, then 20, 40,
                ' 40 and 50 below) so long registry data stays within the element limits.
                .WriteElementString("cnpjn", Left(itemNota.ClienteRazao, 60))
                .WriteElementString("ie", Left(itemNota.ClienteInscricaoEstadual, 20))
                .WriteElementString("im", Left(itemNota.ClienteInscricaoMunicipal, 15))
                .WriteElementString("lgr", Left(itemNota.Endereco, 60))

                ' The number element is left out entirely when configuration says not to send it;
                ' any other setting sends it cut to six characters.
                If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("num", Left(itemNota.EnderecoNumero, 6))

                .WriteElementString("cpl", Left(itemNota.ComplementoEndereco, 20))
                .WriteElementString("bai", Left(itemNota.Bairro, 40))
                .WriteElementString("cid", Left(itemNota.Cidade, 40))
                .WriteElementString("est", itemNota.Estado)
                .WriteElementString("cep", itemNota.Cep)
                .WriteElementString("fon", itemNota.ClienteTelefone)


                .WriteElementString("mail", Left(itemNota.ClienteEmailNotaDigital, 50))
                ' The date is the machine's date at generation time, not a date taken from the
                ' note.
                .WriteElementString("dat", DateTime.Now.ToString("dd/MM/yyyy"))

                ' The six f1 to f6 groups are always written with empty name and description and a
                ' zero value, so this block is identical for every note.
                .WriteElementString("f1n", String.Empty)
                .WriteElementString("f1d", String.Empty)
                .WriteElementString("f1v", "0.00")

                .WriteElementString("f2n", String.Empty)
                .WriteElementString("f2d", String.Empty)
                .WriteElementString("f2v", "0.00")

                .WriteElementString("f3n", String.Empty)
                .WriteElementString("f3d", String.Empty)
                .WriteElementString("f3v", "0.00")

                .WriteElementString("f4n", String.Empty)
                .WriteElementString("f4d", String.Empty)
                .WriteElementString("f4v", "0.00")

                .WriteElementString("f5n", String.Empty)
                .WriteElementString("f5d", String.Empty)
                .WriteElementString("f5v", "0.00")

                .WriteElementString("f6n", String.Empty)
                .WriteElementString("f6d", String.Empty)
                .WriteElementString("f6v", "0.00")

                ' Simples optants send the fixed code 52.00 here and move their real service code
                ' to iteser1 below; others send the real code. Insert(2, ".") turns "0107" into
                ' "01.07", and a code shorter than two characters throws.
                .WriteElementString("item1", If(Funcoes.dadosEmpresa.OptanteSimples, "52.00", itemNota.ItemListaServico.Insert(2, ".")))
                .WriteElementString("item2", String.Empty)
                .WriteElementString("item3", String.Empty)

                ' Rates are held as fractions and sent as percentages with four decimals, e.g.
                ' 0.05 becomes 5.0000; InvariantCulture keeps a point as separator whatever the
                ' machine culture.
                .WriteElementString("aliq1", (itemNota.AliquotaISS * 100D).ToString("F4", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("aliq2", "0.00")
                .WriteElementString("aliq3", "0.00")

                .WriteElementString("val1", itemNota.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("val2", "0.00")
                .WriteElementString("val3", "0.00")

                ' loc prefers the service-place IBGE code; otherwise it takes the ISS incidence
                ' code, else the note's own code. In that fallback a code equal to the company's
                ' IBGE is sent as "0000", so a note issued in the company's own city yields 0000.
                If Not String.IsNullOrWhiteSpace(itemNota.IbgePrestacaoServico) Then
                    .WriteElementString("loc", itemNota.IbgePrestacaoServico)
                Else
                    Dim ibge As String = If(Not String.IsNullOrWhiteSpace(itemNota.IbgeIncidenciaIss), itemNota.IbgeIncidenciaIss, itemNota.IbgeNotaFiscal)

                    .WriteElementString("loc", If(Not ibge.Equals(Funcoes.dadosEmpresa.IBGE), ibge, "0000"))
                End If

                ' SIM marks ISS as withheld; the same DeduzISS flag decides below whether issret
                ' repeats the ISS value or sends zero.
                .WriteElementString("ret", If(itemNota.DeduzISS, "SIM", "NAO"))

                Dim msgIbpt As String = ""

                ' The transparency text is built only when the flag is the string "1". Index type
                ' "0" uses a company default percentage read from dadosEntidades; otherwise a
                ' ready text on the note wins, falling back to a text built from the IBPT figures.
                If itemNota.usaTransparenciaImpostos = "1" Then
                    If itemNota.tipoIndiceUtilizado = "0" Then
                        ' Val reduces the company code to its numeric value before it is placed in
                        ' the lookup filter.
                        Dim vpercentualPadrao As String = Funcoes.pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(Funcoes.vCODEMPRESA) & "'")
                        ' The comma is turned into a point and parsed with the invariant culture;
                        ' a stored "12.5" becomes "12,50" under a comma-decimal culture. An empty
                        ' lookup result makes the parse throw, which aborts the whole document.
                        vpercentualPadrao = Format(Decimal.Parse(vpercentualPadrao.Replace(",", "."), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture), "0.00")

                        msgIbpt = " Valor aproximado dos tributos R$ " & itemNota.percentualPadrao.ToString & " (" & vpercentualPadrao & "%) - Lei N. 12.741/2012"
                    ElseIf itemNota.textoIbpt <> String.Empty Then
                        msgIbpt = itemNota.textoIbpt
                    Else
                        msgIbpt = " Valor aproximado dos tributos R$ " & itemNota.percentualServico.ToString & " (" & itemNota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"
                    End If
                End If


                ' With SeparaServicos on, the description is rebuilt from the item list: OS
                ' operations list description, quantity, unit and total value per item, and batch
                ' or single billing lists description, quantity and unit value. The text replaces
                ' DiscriminacaoServico on itemNota, and an empty list keeps the original text.
                If Funcoes.dadosConfigurador.SeparaServicos Then

                    If itemNota.Operacao.Contains("OS") Then

                        Dim item As ItemOS = New ItemOS
                        Dim discriminacao As String = ""

                        Dim i As Integer

                        For i = 0 To itemNota.ListaItensOS.Count - 1

                            item = itemNota.ListaItensOS(i)

                            ' Each item ends with vbNewLine, and its values are turned to text
                            ' with the current culture, unlike the invariant formatting of the
                            ' numeric elements.
                            discriminacao &= "Descricao: " & item.Descricao & ". Quantidade: " & item.Quantidade & ". Valor Unitario: " & item.ValorUnitario.ToString & ". Valor Total: " & item.ValorTotal.ToString + vbNewLine

                        Next

                        If discriminacao <> "" Then itemNota.DiscriminacaoServico = discriminacao


                    ElseIf itemNota.Operacao.Contains("FatLote") Or itemNota.Operacao.Contains("FatAvulso") Then

                        Dim item As ItemServicosAdicionais = New ItemServicosAdicionais
                        Dim discriminacao As String = ""

                        Dim i As Integer

                        For i = 0 To itemNota.ListaItensServicosAdicionais.Count - 1

                            item = itemNota.ListaItensServicosAdicionais(i)

                            ' Same as the OS loop but without the total value per item.
                            discriminacao &= "Descricao: " & item.Descricao & ". Quantidade: " & item.Quantidade & ". Valor Unitario: " & item.ValorUnitario.ToString + vbNewLine

                        Next

                        If discriminacao <> "" Then itemNota.DiscriminacaoServico = discriminacao

                    End If

                End If

                ' Description, a line break and the transparency text are joined and cut at 720
                ' characters, so a long item list can push the transparency text out entirely.
                .WriteElementString("txt", Left(itemNota.DiscriminacaoServico & vbNewLine & msgIbpt, 720))

                ' val repeats val1, both taken from ValorServicos with two decimals.
                .WriteElementString("val", itemNota.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("valtrib", itemNota.BaseISS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("iss", itemNota.ValorISS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                ' issret follows the ret flag: ValorISS 12.5 with DeduzISS gives 12.50, otherwise
                ' 0.00 is sent.
                .WriteElementString("issret", If(itemNota.DeduzISS, itemNota.ValorISS.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))

                .WriteElementString("desci", "0.00")
                .WriteElementString("desco", "0.00")

                ' Federal withholding fields follow one pattern: bases and values with two
                ' decimals, rates multiplied by 100 with four, e.g. AliquotaPIS 0.0065 gives
                ' 0.6500.
                .WriteElementString("binss", itemNota.BaseINSS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("birrf", itemNota.BaseIR.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("bcsll", itemNota.BaseCSLL.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("bpis", itemNota.BasePIS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("bcofins", itemNota.BaseCOFINS.ToString("F2", Globalization.CultureInfo.InvariantCulture))

                .WriteElementString("ainss", (itemNota.AliquotaINSS * 100D).ToString("F4", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("airrf", (itemNota.AliquotaIRRF * 100D).ToString("F4", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("acsll", (itemNota.AliquotaCSLL * 100D).ToString("F4", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("apis", (itemNota.AliquotaPIS * 100D).ToString("F4", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("acofins", (itemNota.AliquotaCOFINS * 100D).ToString("F4", Globalization.CultureInfo.InvariantCulture))

                .WriteElementString("inss", itemNota.ValorINSS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("irrf", itemNota.ValorIR.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("csll", itemNota.ValorCSLL.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("pis", itemNota.ValorPIS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                .WriteElementString("cofins", itemNota.ValorCOFINS.ToString("F2", Globalization.CultureInfo.InvariantCulture))

                ' Extra item slots 4 to 8, like slots 2 and 3 above, are always sent empty or
                ' zero; only the first slot ever carries data.
                .WriteElementString("item4", String.Empty)
                .WriteElementString("item5", String.Empty)
                .WriteElementString("item6", String.Empty)
                .WriteElementString("item7", String.Empty)
                .WriteElementString("item8", String.Empty)

                .WriteElementString("aliq4", "0.00")
                .WriteElementString("aliq5", "0.00")
                .WriteElementString("aliq6", "0.00")
                .WriteElementString("aliq7", "0.00")
                .WriteElementString("aliq8", "0.00")

                .WriteElementString("val4", "0.00")
                .WriteElementString("val5", "0.00")
                .WriteElementString("val6", "0.00")
                .WriteElementString("val7", "0.00")
                .WriteElementString("val8", "0.00")

                ' iteser1 and valser1 carry the service code and total only for Simples optants,
                ' mirroring item1, which then holds the fixed code.
                .WriteElementString("iteser1", If(Funcoes.dadosEmpresa.OptanteSimples, itemNota.ItemListaServico.Insert(2, "."), String.Empty))
                .WriteElementString("iteser2", String.Empty)
                .WriteElementString("iteser3", String.Empty)
                .WriteElementString("iteser4", String.Empty)
                .WriteElementString("iteser5", String.Empty)
                .WriteElementString("iteser6", String.Empty)
                .WriteElementString("iteser7", String.Empty)
                .WriteElementString("iteser8", String.Empty)

                .WriteElementString("alqser1", "0.00")
                .WriteElementString("alqser2", "0.00")
                .WriteElementString("alqser3", "0.00")
                .WriteElementString("alqser4", "0.00")
                .WriteElementString("alqser5", "0.00")
                .WriteElementString("alqser6", "0.00")
                .WriteElementString("alqser7", "0.00")
                .WriteElementString("alqser8", "0.00")

                .WriteElementString("valser1", If(Funcoes.dadosEmpresa.OptanteSimples, itemNota.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                .WriteElementString("valser2", "0.00")
                .WriteElementString("valser3", "0.00")
                .WriteElementString("valser4", "0.00")
                .WriteElementString("valser5", "0.00")
                .WriteElementString("valser6", "0.00")
                .WriteElementString("valser7", "0.00")
                .WriteElementString("valser8", "0.00")

                ' paisest is written, empty, only in production; the test request has no such
                ' element.
                If Funcoes.dadosConfigurador.AmbienteProducao Then
                    .WriteElementString("paisest", String.Empty)
                End If

                ' Simples optants also send gross revenue, annex and activity start date, all
                ' taken from configuration rather than from the note.
                If Funcoes.dadosEmpresa.OptanteSimples Then
                    .WriteElementString("ssrecbr", Funcoes.dadosConfigurador.ReceitaBrutaPrefeitura.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("ssanexo", Funcoes.dadosConfigurador.AnexoPrefeitura)
                    .WriteElementString("ssdtini", Funcoes.dadosConfigurador.DataInicioAtividadesPrefeitura.ToString("dd/MM/yyyy"))
                End If

                ' Closing flushes the file so GravarXmlRps reads a complete document, and setting
                ' writer to Nothing keeps the Catch from closing it a second time if GravarXmlRps
                ' fails.
                .WriteEndElement()
                .Close()
            End With
            writer = Nothing

            ' Registers the finished file together with the company, lot and the note's RPS number
            ' and series.
            Funcoes.GravarXmlRps(xmlArquivo, Funcoes.vCODEMPRESA, Funcoes.vNUMEROLOTE, itemNota.NumeroRps, itemNota.SerieRps)

        Catch ex As Exception
            ' The writer is closed to release the file handle; the partial file stays on disk, and
            ' the empty return tells the caller there is no usable request.
            If (Not (writer) Is Nothing) Then
                writer.Close()
            End If
            xmlArquivo = ""
            MsgBox(Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return xmlArquivo
    End Function

    ''' <summary>
    ''' Returns True only when the reply is non-blank and parses as XML, in which case it is saved
    ''' for ProcessarRespostas. Any exception, including a reply that is not XML, ends the pending
    ''' SQL transaction through Funcoes.finalizarSqlTransaction and returns False.
    ''' </summary>
    Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal pathArquivoAssinado As String) As Boolean
        Dim CorpoXmlServico As String = ""
        Dim CorpoXmlResponse As String = ""
        Dim CorpoXmlRequest As String = ""
        Dim url As String
        Dim nomeArquivo As String
        Dim nomeArquivoResposta As String

        url = Funcoes.dadosConfigurador.UrlWebService
        nomeArquivo = Path.GetFileName(pathArquivoAssinado)
        ' The reply file keeps the request's file name, so it can be found later from the signed
        ' path alone.
        nomeArquivoResposta = Funcoes.PATH_Respostas & nomeArquivo

        Dim xmlAssinado As New XmlDocument()

        Try
            xmlAssinado.Load(pathArquivoAssinado)

            ' The configured URL may end with either WSDL script name; removing both leaves the
            ' base folder, to which the script for each service is appended below.
            url = url.Replace("wsnfeenvia.php?wsdl", "").Replace("wsnfe_teste_homologacao.php?wsdl", "")


            ' The envelope uses the SOAP 1.1 namespace as default namespace with unprefixed
            ' Envelope and Body. The declaration is removed only when it matches this exact text.
            CorpoXmlServico &= "<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">"
            CorpoXmlServico &= "<Body>"
            CorpoXmlServico &= xmlAssinado.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", "")
            CorpoXmlServico &= "</Body></Envelope>"

            Dim request As RestSharp.RestRequest

            ' A service not listed here leaves the URL at the base folder and sends an empty
            ' SOAPAction.
            Select Case servico
                Case Enumeradores.Servicos.EnviarLoteRps
                    ' Sending picks the production or test script by environment, matching the
                    ' choice GerarXml made when writing the namespace and credentials.
                    url &= If(Funcoes.dadosConfigurador.AmbienteProducao, "wsnfeenvia.php", "wsnfe_teste_homologacao.php")
                    CorpoXmlRequest = url & "/EnvNfe"

                Case Enumeradores.Servicos.ConsultarNfsePorRps
                    url &= "wsnfeconsulta.php"
                    CorpoXmlRequest = url & "/ConsultaNfe"

                Case Enumeradores.Servicos.CancelarNfse
                    url &= "wsnfecancela.php"
                    CorpoXmlRequest = url & "/CancelaNfe"

            End Select

            Dim client As RestSharp.RestClient
            client = New RestSharp.RestClient(url)
            ' The timeout comes from configuration and is handed to RestClient unchanged.
            client.Timeout = Funcoes.dadosConfigurador.Timeout

            ' Funcoes.ConfigurarPROXY receives the client before the request is built, so any
            ' proxy it sets applies to this call.
            Funcoes.ConfigurarPROXY(client)

            request = New RestSharp.RestRequest(RestSharp.Method.POST)
            request.AddHeader("cache-control", "no-cache")
            request.AddHeader("content-type", "text/xml; charset=""utf-8""")
            request.AddHeader("SOAPAction", CorpoXmlRequest)
            ' The envelope goes as the raw request body; SOAPAction is the endpoint URL plus the
            ' operation, e.g. base/wsnfeconsulta.php/ConsultaNfe.
            request.AddParameter("text/xml; charset=""utf-8""", CorpoXmlServico, RestSharp.ParameterType.RequestBody)

            Dim retornoEnvio As RestSharp.IRestResponse

            retornoEnvio = client.Execute(request)
            CorpoXmlResponse = retornoEnvio.Content

            ' RestSharp's Execute reports transport failures in the response object instead of
            ' throwing, which leaves Content empty; a blank body is therefore treated as no
            ' answer.
            If String.IsNullOrWhiteSpace(CorpoXmlResponse) Then
                MsgBox("Não houve resposta do WebService, possíveis problemas:" & vbNewLine &
                       "- Bloqueio por Proxy ou FireWall;" & vbNewLine &
                       "- Problemas com a conexão;" & vbNewLine &
                       "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")

                Return False
            Else
                Dim xmlResposta As New XmlDocument
                ' LoadXml throws on content that is not XML, which lands in the Catch and returns
                ' False; Save overwrites any earlier reply with the same name.
                xmlResposta.LoadXml(CorpoXmlResponse)
                xmlResposta.Save(nomeArquivoResposta)
                Return True
            End If
        Catch ex As Exception
            Funcoes.finalizarSqlTransaction()
            MsgBox(Funcoes.GetExceptionInfo(ex, "TransmitirServicos. " & "Serviço: " & servico), MsgBoxStyle.Critical, "Erro")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a result table whose columns depend on the service. On any error a message box is
    ''' shown and the table built so far is returned, possibly empty and without columns.
    ''' </summary>
    Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos, ByVal arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
        Dim dtResultado As New DataTable
        Dim dsRespostas As New DataSet
        Dim drResultado As DataRow = Nothing
        Dim msg As String = ""

        Try
            ' ReadXml infers tables from element names; the code relies on a table named item
            ' whose okk column holds OK, a link, or an error text.
            dsRespostas.ReadXml(arquivoResposta)

            Select Case servico
                Case Enumeradores.Servicos.EnviarLoteRps
                    If Not dtResultado.Columns.Contains("NumeroLote") Then dtResultado.Columns.Add("NumeroLote", GetType(String))
                    If Not dtResultado.Columns.Contains("Situacao") Then dtResultado.Columns.Add("Situacao", GetType(String))
                    If Not dtResultado.Columns.Contains("Mensagem") Then dtResultado.Columns.Add("Mensagem", GetType(String))

                    ' A reply with no item element leaves Tables("item") as Nothing, so this line
                    ' throws and the Catch takes over.
                    Dim rowsCount As Integer = dsRespostas.Tables("item").Rows.Count - 1

                    ' Each item gives one row. Non-OK texts are appended to msg with no separator,
                    ' and any non-empty msg marks the whole lot as processed with error, e.g. two
                    ' items, one OK and one rejected, give one good row, one error row and an
                    ' error status for the lot.
                    For j As Integer = 0 To rowsCount

                        If Funcoes.retornarCampoXml(dsRespostas, "item", j, "okk", False).ToUpper.Trim.Equals("OK") Then
                            drResultado = dtResultado.NewRow()
                            drResultado("NumeroLote") = Funcoes.vNUMEROLOTE
                            drResultado("Situacao") = "NFS-e Gerada"
                            drResultado("Mensagem") = ""
                        Else
                            msg &= Funcoes.retornarCampoXml(dsRespostas, "item", j, "okk", False)
                            drResultado = dtResultado.NewRow()
                            drResultado("NumeroLote") = Funcoes.vNUMEROLOTE
                            drResultado("Situacao") = "Processado com Erro"
                            drResultado("Mensagem") = Funcoes.retornarCampoXml(dsRespostas, "item", j, "okk", False)
                        End If

                        dtResultado.Rows.Add(drResultado)
                    Next

                    ' The lot is updated once, after the loop, with the overall status; the last
                    ' argument is False here and True on the query path.
                    Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, DateTime.Now, Funcoes.vPROTOCOLO, If(String.IsNullOrWhiteSpace(msg), "NFS-e Gerada", "Processado com Erro"), msg, False)

                Case Enumeradores.Servicos.ConsultarNfsePorRps, Enumeradores.Servicos.CancelarNfse
                    If Not dtResultado.Columns.Contains("NumeroLote") Then dtResultado.Columns.Add("NumeroLote", GetType(String))
                    If Not dtResultado.Columns.Contains("NumeroRPS") Then dtResultado.Columns.Add("NumeroRPS", GetType(String))
                    If Not dtResultado.Columns.Contains("UrlNFse") Then dtResultado.Columns.Add("UrlNFse", GetType(String))
                    If Not dtResultado.Columns.Contains("Mensagem") Then dtResultado.Columns.Add("Mensagem", GetType(String))

                    drResultado = dtResultado.NewRow()
                    drResultado("NumeroLote") = Funcoes.vNUMEROLOTE
                    drResultado("NumeroRPS") = numeroRps

                    ' A query or cancel reply is judged by its first item only: text containing
                    ' the service's domain is taken as the NFS-e link, anything else as an error
                    ' message.
                    If Funcoes.retornarCampoXml(dsRespostas, "item", 0, "okk", False).Contains("webfiscotecnologia.com.br") Then
                        drResultado("UrlNFse") = Funcoes.retornarCampoXml(dsRespostas, "item", 0, "okk", False)
                        drResultado("Mensagem") = ""
                    Else
                        msg &= Funcoes.retornarCampoXml(dsRespostas, "item", 0, "okk", False)
                        drResultado("UrlNFse") = ""
                        drResultado("Mensagem") = msg
                    End If

                    dtResultado.Rows.Add(drResultado)

                    ' A cancellation marks the RPS as cancelled only when no error text came back.
                    ' A query stores the link, empty on error, on the RPS with the current date
                    ' and an MM-yyyy competence text, then updates the lot status.
                    If servico = Enumeradores.Servicos.CancelarNfse Then
                        If String.IsNullOrWhiteSpace(msg) Then Funcoes.AtualizarRpsCancelado(DateTime.Now, numeroRps, numeroNfse, "", "")
                    Else
                        Funcoes.UPDATE_RPS("", "", CStr(drResultado("UrlNFse")), DateTime.Now, DateTime.Now.ToString("MM-yyyy"), numeroRps, serieRps)
                        Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, DateTime.Now, Funcoes.vPROTOCOLO, If(String.IsNullOrWhiteSpace(msg), "NFS-e Gerada", "Processado com Erro"), msg, True)
                    End If
            End Select
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "processarRespostas. " & "Serviço: " & servico), MsgBoxStyle.Critical, "Erro")
        End Try


        Return dtResultado
    End Function

    ''' <summary>
    ''' Writes a cancel request for one RPS and returns its path, or an empty string if writing
    ''' fails. Credentials are sent in every environment and the CNPJ goes unformatted;
    ''' Encoding.UTF8 writes a byte-order mark. An exception while creating the file is raised
    ''' before the Try and reaches the caller.
    ''' </summary>
    Public Shared Function CancelarNfse(ByVal numeroRps As String, ByVal codigoEmpresa As Integer, ByVal motivoCancelamento As String) As String
        Dim xml As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroRps, False)
        Dim writer As XmlTextWriter

        writer = New XmlTextWriter(xml, System.Text.Encoding.UTF8)
        writer.Formatting = Formatting.Indented

        writer.WriteStartDocument()
        Try
            With writer
                ' The root name matches the CancelaNfe operation that TransmitirServicos sets in
                ' the SOAPAction.
                .WriteStartElement("CancelaNfe", "http://www.fgmaiss.com.br/issqn/wservice/wsnfecancela.php")
                .WriteElementString("usuario", Funcoes.dadosConfigurador.Usuario)
                .WriteElementString("pass", Funcoes.decrypt(Funcoes.dadosConfigurador.Senha))
                .WriteElementString("prf", Integracoes.WebFisco.ObtemCnpjPrefeitura(Funcoes.dadosEmpresa.Cidade))
                .WriteElementString("usr", Funcoes.dadosEmpresa.CNPJ)
                .WriteElementString("ctr", numeroRps)
                ' The Integer 2 is written as the text "2" through implicit conversion.
                .WriteElementString("tipo", 2)
                .WriteElementString("obs", motivoCancelamento)
                .WriteEndElement()
                .Close()
            End With
        Catch ex As Exception
            ' The empty string tells the caller that no request file was produced.
            MsgBox(Funcoes.GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return xml
    End Function


    ''' <summary>
    ''' Writes a query request for one RPS and returns its path, or an empty string on failure. Lot,
    ''' RPS number and series only shape the file path; only the RPS number is sent, in ctr.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(ByVal codigoEmpresa As Integer,
                                               ByVal numeroRps As Integer,
                                               ByVal serie As String,
                                               ByVal numeroLote As Integer) As String
        Dim xml As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codigoEmpresa, "", False)
        Dim writer As XmlTextWriter

        Try
            writer = New XmlTextWriter(xml, System.Text.Encoding.UTF8)
            writer.Formatting = Formatting.Indented

            writer.WriteStartDocument()
            ' The root name matches the ConsultaNfe operation that TransmitirServicos sets in the
            ' SOAPAction.
            writer.WriteStartElement("ConsultaNfe", "http://www.fgmaiss.com.br/issqn/wservice/wsnfeconsultaxml.php")
            writer.WriteElementString("usuario", Funcoes.dadosConfigurador.Usuario)
            writer.WriteElementString("pass", Funcoes.decrypt(Funcoes.dadosConfigurador.Senha))
            writer.WriteElementString("prf", Integracoes.WebFisco.ObtemCnpjPrefeitura(Funcoes.dadosEmpresa.Cidade))
            writer.WriteElementString("usr", Funcoes.dadosEmpresa.CNPJ)
            writer.WriteElementString("ctr", numeroRps)
            ' As in CancelarNfse, tipo is always "2".
            writer.WriteElementString("tipo", 2)
            writer.WriteEndElement()
            writer.Close()

        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "ConsultarNfseEnvio"), MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return xml
    End Function

    ''' <summary>
    ''' Maps the company's city name to the CNPJ sent in prf. Comparison is exact and
    ''' case-sensitive, only two names are known, any other returns an empty string, and a Nothing
    ''' city throws on Equals.
    ''' </summary>
    Private Shared Function ObtemCnpjPrefeitura(ByVal prefeitura As String) As String
        If prefeitura.Equals("MONTE AZUL PAULISTA") Then
            Return "52.942.380/0001-87"
        ElseIf prefeitura.Equals("BARRA BONITA") Then
            Return "46.172.888/0001-40"
        End If

        Return String.Empty
    End Function

End Class
End Namespace
