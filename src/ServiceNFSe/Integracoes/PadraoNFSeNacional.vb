' Builds, sends and reads back the XML and JSON exchanged with the national NFS-e REST service.
' GerarXml renders notes as DPS elements into a lot or substitution file and stores a per-note
' copy through GravarXmlRps, while ConsultarNfse and CancelarNfse write the query and
' cancellation-event files. TransmitirServicos loads such a file, sends it gzip-compressed (or
' just the key in the URL) over a certificate-authenticated call, and saves the raw JSON reply
' wrapped in XML under PATH_Respostas. ProcessarRespostas reads that saved reply, turns errors or
' the returned NFS-e into a DataTable and updates lot and RPS records. Much input comes from
' shared state (dadosEmpresa, dadosConfigurador, vNUMEROLOTE, vSERIE, vPROTOCOLO), and the MEI
' lookup result is cached in shared fields across calls.
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Util.Funcoes
Imports RestSharp
Imports System.Windows.Forms

Namespace Integracoes
Public Class PadraoNFSeNacional

    ''' <summary>
    ''' Marks that the MEI lookup has already run. It is shared by every call in the process, so one
    ''' result is reused for all later notes; because it is public, other code can set it back to
    ''' False to force a fresh lookup on the next MontarXml.
    ''' </summary>
    Public Shared _utilizouConsultaMei As Boolean = False
    ''' <summary>
    ''' Cached ValidaMei result for dadosEmpresa.CNPJ, meaningful only once _utilizouConsultaMei is
    ''' True. It picks the opSimpNac value and suppresses regApTribSN, cTribMun and pAliq for MEI
    ''' issuers.
    ''' </summary>
    Private Shared _CnpjMei As Boolean = False

    ''' <summary>
    ''' Renders the notes into the file chosen by RetornaPathPorServico and returns that path, or an
    ''' empty string when anything fails. Only the main file receives chaveAcessoDpsSubstituido and
    ''' motivoCancelamento.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of ServiceNFSe.Models.NotaDados), certificado As X509Certificate2, Optional informarAliquota As Boolean = False, Optional InscricaoMunicipal As Boolean = False, Optional rpsSubstituido As String = "", Optional numeroRps As String = "", Optional chaveAcessoDpsSubstituido As String = "", Optional motivoCancelamento As String = "") As String

        Dim pathArquivoLote As String = String.Empty
        Dim substituicao As Boolean = False

        ' Substitution is chosen only when both rpsSubstituido and numeroRps are non-blank.
        ' Otherwise the lot path is built from the global lot number and note range.
        If Not String.IsNullOrWhiteSpace(rpsSubstituido) AndAlso Not String.IsNullOrWhiteSpace(numeroRps) Then
            pathArquivoLote = RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, 0, rpsSubstituido, numeroRps, vSERIE, vCODEMPRESA)
            substituicao = True
        Else
            pathArquivoLote = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA)
        End If

        Try
            ' The main file is written before the per-note copies, so an exception here stores no
            ' copies at all.
            MontarXml(listaNotas, pathArquivoLote, substituicao, certificado, informarAliquota, InscricaoMunicipal, chaveAcessoDpsSubstituido, motivoCancelamento)
            listaNotas.ForEach(Sub(x)
                                   ' The temp name comes from the startup folder, RPS number and
                                   ' series: number 15 with series A gives
                                   ' TempPadraoNfseNacional15_A.xml. Each copy is deleted before
                                   ' the next is written, so equal names do not collide.
                                   Dim pathArquivoLoteTemp As String = String.Format("{0}\TempPadraoNfseNacional{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                   ' This render passes no substitution key or reason. A note
                                   ' whose rpsSubstituido is set therefore gets empty chSubstda
                                   ' and xMotivo in its stored copy.
                                   MontarXml(New List(Of ServiceNFSe.Models.NotaDados) From {x}, pathArquivoLoteTemp, substituicao, certificado, informarAliquota, InscricaoMunicipal)
                                   ' Stores the single-note XML against the company, global lot
                                   ' number, RPS number and series. CInt and CDec throw on
                                   ' non-numeric values, which sends control to the catch.
                                   GravarXmlRps(pathArquivoLoteTemp, CInt(dadosEmpresa.CodEmpresa), CDec(vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                                   ' Runs only after storage succeeds, so an exception earlier in
                                   ' the lambda leaves the temp file on disk.
                                   System.IO.File.Delete(pathArquivoLoteTemp)
                               End Sub)
            Return pathArquivoLote
        Catch ex As Exception
            ' Any failure ends the open SQL transaction and shows the error. The empty return
            ' tells the caller that no file was produced.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Writes one DPS element per note with an indented UTF-8 writer. The Using block closes the
    ''' file even on exception, and the exception still reaches GerarXml. Element order is fixed by
    ''' the sequence of Write calls, so new elements must go in at the matching position.
    ''' </summary>
    Private Shared Sub MontarXml(listaNotas As List(Of ServiceNFSe.Models.NotaDados), path As String, substituicao As Boolean, certificado As X509Certificate2, Optional informarAliquota As Boolean = False, Optional InscricaoMunicipal As Boolean = False, Optional chaveAcessoDpsSubstituido As String = "", Optional motivoCancelamento As String = "")

        Dim xmlWriter As XmlTextWriter = New XmlTextWriter(path, System.Text.Encoding.UTF8)

        Using xmlWriter

            With xmlWriter

                .Formatting = Formatting.Indented
                .WriteStartDocument()

                For Each item In listaNotas
                    .WriteStartElement("DPS")
                    .WriteAttributeString("versao", "1.00")
                    .WriteAttributeString("xmlns", "http://www.sped.fazenda.gov.br/nfse")

                    .WriteStartElement("infDPS")
                    ' The Id joins "DPS", the company IBGE code, a literal 2, the CNPJ as stored,
                    ' the series zero-padded to 5 and the number zero-padded to 15. Series 1 and
                    ' number 123 end the Id with 00001000000000000123. PadLeft never truncates, so
                    ' longer values lengthen the Id.
                    .WriteAttributeString("Id", $"DPS{dadosEmpresa.IBGE}2{dadosEmpresa.CNPJ}{item.SerieRps.PadLeft(5, "0"c)}{item.NumeroRps.PadLeft(15, "0"c)}")

                    ' A production configuration sends 1; anything else sends 2.
                    .WriteElementString("tpAmb", If(dadosConfigurador.AmbienteProducao, "1", "2"))
                    ' Emission time is the local clock at generation, including its UTC offset
                    ' such as -03:00.
                    .WriteElementString("dhEmi", Now.ToString("yyyy-MM-ddTHH:mm:sszzz"))
                    .WriteElementString("verAplic", "InsideServiceNfse")
                    .WriteElementString("serie", item.SerieRps)
                    .WriteElementString("nDPS", item.NumeroRps)
                    ' The competence date comes from the note's emission date; CDate throws on an
                    ' unparsable value.
                    .WriteElementString("dCompet", CDate(item.DataEmissao).ToString("yyyy-MM-dd"))
                    .WriteElementString("tpEmit", "1")
                    .WriteElementString("cLocEmi", dadosEmpresa.IBGE)

                    ' Whether subst is written depends on the note's own rpsSubstituido, not on
                    ' the substituicao argument. The key and reason come from the method
                    ' parameters, and cMotivo is always 99.
                    If Not String.IsNullOrEmpty(item.rpsSubstituido) Then

                        .WriteStartElement("subst")
                        .WriteElementString("chSubstda", chaveAcessoDpsSubstituido)
                        .WriteElementString("cMotivo", "99")
                        .WriteElementString("xMotivo", motivoCancelamento)
                        .WriteEndElement()

                    End If

                    .WriteStartElement("prest")
                    .WriteElementString("CNPJ", dadosEmpresa.CNPJ)
                    ' IM is written only when the caller asks. Phone and email are written only
                    ' when filled, and the ten-zero phone is treated as empty.
                    If InscricaoMunicipal Then
                        .WriteElementString("IM", dadosEmpresa.IM)
                    End If

                    If Not String.IsNullOrWhiteSpace(dadosEmpresa.Telefone) AndAlso Not dadosEmpresa.Telefone.Equals("0000000000") Then
                        .WriteElementString("fone", dadosEmpresa.Telefone)
                    End If

                    If Not String.IsNullOrWhiteSpace(dadosEmpresa.Email) Then
                        .WriteElementString("email", dadosEmpresa.Email)
                    End If

                    .WriteStartElement("regTrib")

                    ' The first note triggers a network ValidaMei call with a digits-only CNPJ,
                    ' and every later note and call reuses the cached result. If the lookup
                    ' throws, the flag stays False, so the next attempt retries.
                    If Not _utilizouConsultaMei Then
                        _CnpjMei = ValidaMei(removerCaracteresEspeciais(dadosEmpresa.CNPJ))
                        _utilizouConsultaMei = True
                    End If

                    ' A non-optante writes 1, an optante that is MEI writes 2, and any other
                    ' optante writes 3.
                    .WriteElementString("opSimpNac", If(dadosEmpresa.OptanteSimples, If(_CnpjMei, "2", "3"), "1"))

                    ' And binds tighter than AndAlso. regApTribSN is written only for a non-MEI
                    ' issuer with regime 0, 3 or 6 and a filled RegApTribSN, and the enum's
                    ' integer value becomes the text.
                    If Not _CnpjMei And {"0", "3", "6"}.Contains(dadosConfigurador.RegimeTributacao) AndAlso dadosConfigurador.RegApTribSN <> Enumeradores.RegimeApuracaoSN.NaoPreenchido Then
                        .WriteElementString("regApTribSN", CStr(CInt(dadosConfigurador.RegApTribSN)))
                    End If

                    .WriteElementString("regEspTrib", dadosConfigurador.RegimeTributacao)
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteStartElement("toma")
                    ' CnpjCpf carries a "Cnpj" or "Cpf" prefix before the digits. The prefix picks
                    ' the element and both prefixes are stripped, so "Cpf123" becomes CPF 123; a
                    ' value with neither prefix is written as CPF unchanged.
                    .WriteElementString(If(item.CnpjCpf.Contains("Cnpj"), "CNPJ", "CPF"), item.CnpjCpf.Replace("Cpf", String.Empty).Replace("Cnpj", String.Empty))

                    If Not String.IsNullOrWhiteSpace(item.ClienteInscricaoMunicipal) Then
                        .WriteElementString("IM", item.ClienteInscricaoMunicipal)
                    End If

                    .WriteElementString("xNome", item.ClienteRazao)

                    ' endNac holds only the municipality code and CEP and closes before street,
                    ' number, complement and district, which stay directly inside end.
                    .WriteStartElement("end")
                    .WriteStartElement("endNac")
                    .WriteElementString("cMun", item.IbgeNotaFiscal)
                    .WriteElementString("CEP", item.Cep)
                    .WriteEndElement()
                    .WriteElementString("xLgr", item.Endereco)
                    .WriteElementString("nro", item.EnderecoNumero)

                    If Not String.IsNullOrWhiteSpace(item.ComplementoEndereco) Then
                        .WriteElementString("xCpl", item.ComplementoEndereco)
                    End If

                    .WriteElementString("xBairro", item.Bairro)
                    .WriteEndElement()

                    If Not String.IsNullOrWhiteSpace(item.ClienteTelefone) AndAlso Not item.ClienteTelefone.Equals("0000000000") Then
                        .WriteElementString("fone", item.ClienteTelefone)
                    End If

                    If Not String.IsNullOrWhiteSpace(item.ClienteEmailNotaDigital) Then
                        .WriteElementString("email", item.ClienteEmailNotaDigital)
                    End If

                    .WriteEndElement()

                    .WriteStartElement("serv")
                    .WriteStartElement("locPrest")
                    ' The place of service is the note's own IBGE code when present, otherwise the
                    ' client's general IBGE code. It is reused below for the convenio lookup and
                    ' the local-service test.
                    Dim IbgePrestServ = If(Not String.IsNullOrWhiteSpace(item.IbgePrestacaoServico), item.IbgePrestacaoServico, item.IbgeClienteDadosGerais)
                    .WriteElementString("cLocPrestacao", IbgePrestServ)
                    .WriteEndElement()

                    .WriteStartElement("cServ")
                    ' cTribNac takes CodigoTributacaoMunicipio, while cTribMun takes the
                    ' PadraoNacional field. cTribMun is written only for non-MEI issuers with that
                    ' field filled.
                    .WriteElementString("cTribNac", item.CodigoTributacaoMunicipio)
                    If Not _CnpjMei And Not String.IsNullOrWhiteSpace(item.CodigoTributacaoMunicipioPadraoNacional) Then
                        ' And binds tighter than OrElse, so the first branch means MARABA for any
                        ' issuer, or PORTO ALEGRE only for an optante. Any other city except
                        ' MARABA writes cTribMun when ISS is not retained and the taker is a CNPJ;
                        ' this includes a non-optante in PORTO ALEGRE.
                        If dadosEmpresa.Cidade.Equals("MARABA") OrElse dadosEmpresa.Cidade.Equals("PORTO ALEGRE") And dadosEmpresa.OptanteSimples Then
                            .WriteElementString("cTribMun", item.CodigoTributacaoMunicipioPadraoNacional)
                        ElseIf Not dadosEmpresa.Cidade.Equals("MARABA") And Not item.DeduzISS And item.CnpjCpf.Contains("Cnpj") Then
                            .WriteElementString("cTribMun", item.CodigoTributacaoMunicipioPadraoNacional)
                        End If
                    End If

                    ' The description is the note text from RetornaTextoNota, cut to at most 1000
                    ' characters by Left; shorter text passes unchanged.
                    .WriteElementString("xDescServ", Microsoft.VisualBasic.Left(RetornaTextoNota(item, True, False, True), 1000))
                    If Not String.IsNullOrWhiteSpace(item.CodigoNomencBrasServicos) Then
                        .WriteElementString("cNBS", item.CodigoNomencBrasServicos)
                    End If
                    .WriteEndElement()

                    ' For these service-list item codes an obra block is added. It uses the
                    ' Cliente-prefixed address fields, which differ from the taker address fields
                    ' written above.
                    If {"0702", "0704", "0705", "0706", "0707", "0708", "0717", "0719"}.Contains(item.ItemListaServico) Then

                        .WriteStartElement("obra")

                        .WriteStartElement("end")

                        .WriteElementString("CEP", item.ClienteCEP)
                        .WriteElementString("xLgr", item.ClienteEndereco)
                        .WriteElementString("nro", item.ClienteEnderecoNumero)

                        If Not String.IsNullOrWhiteSpace(item.ClienteComplementoEndereco) Then
                            .WriteElementString("xCpl", item.ClienteComplementoEndereco)
                        End If

                        .WriteElementString("xBairro", item.ClienteBairro)
                        .WriteEndElement()

                        .WriteEndElement()

                    End If

                    .WriteEndElement()

                    .WriteStartElement("valores")
                    .WriteStartElement("vServPrest")
                    ' F2 with the invariant culture always gives a dot and two decimals, e.g.
                    ' 1500.5 becomes 1500.50, whatever the Windows regional settings.
                    .WriteElementString("vServ", item.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                    .WriteEndElement()

                    .WriteStartElement("trib")
                    .WriteStartElement("tribMun")

                    ' tribISSQN takes the note's ClienteNaturezaOperacao value as is.
                    .WriteElementString("tribISSQN", item.ClienteNaturezaOperacao)

                    If Not _CnpjMei Then

                        ' The rate is written when informarAliquota is set, or when ISS is
                        ' retained and either the place has no active convenio, the service is
                        ' local with natureza "1", or the regime contains "3". And does not
                        ' short-circuit, so the convenio request runs for every non-MEI note
                        ' reaching here with informarAliquota False, even when DeduzISS is False.
                        If informarAliquota OrElse (item.DeduzISS And (Not ConsultaConvenioIbge(IbgePrestServ, certificado) OrElse (IbgePrestServ.Equals(dadosEmpresa.IBGE) And item.ClienteNaturezaOperacao.Equals("1")) OrElse dadosConfigurador.RegimeTributacao.Contains("3"))) Then
                            ' Format follows the current culture, so any decimal comma is
                            ' replaced. AliquotaISS is a fraction: 0.05 gives "5,00" or "5.00",
                            ' and is written as 5.00.
                            .WriteElementString("pAliq", Format(item.AliquotaISS * 100, "0.00").Replace(",", "."))
                        End If

                    End If

                    ' Writes 2 when the taker retains ISS, otherwise 1.
                    .WriteElementString("tpRetISSQN", If(item.DeduzISS, "2", "1"))

                    .WriteEndElement()

                    .WriteStartElement("tribFed")
                    .WriteStartElement("piscofins")

                    ' Uses the company CST, or "00" when it is blank.
                    Dim cst As String = If(Not String.IsNullOrWhiteSpace(dadosEmpresa.CST), dadosEmpresa.CST, "00")

                    .WriteElementString("CST", cst)

                    ' CST 00, 08 and 09 carry only the code and amounts. Any other CST adds the
                    ' PIS/COFINS base and both rates, formatted like pAliq.
                    If Not {"00", "08", "09"}.Contains(cst) Then

                        .WriteElementString("vBCPisCofins", item.BasePIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("pAliqPis", Format(item.AliquotaPIS * 100, "0.00").Replace(",", "."))
                        .WriteElementString("pAliqCofins", Format(item.AliquotaCOFINS * 100, "0.00").Replace(",", "."))

                    End If

                    ' Only retained amounts are reported; a non-retained tax is written as 0.00.
                    ' The same pattern follows for COFINS, CP, IRRF and CSLL.
                    .WriteElementString("vPis", CDbl(If(item.DeduzPIS, item.ValorPIS, 0)).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                    .WriteElementString("vCofins", CDbl(If(item.DeduzCOFINS, item.ValorCOFINS, 0)).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                    ' Writes 1 only when both PIS and COFINS are retained; either one alone gives
                    ' 2.
                    .WriteElementString("tpRetPisCofins", If(item.DeduzPIS And item.DeduzCOFINS, "1", "2"))

                    .WriteEndElement()

                    .WriteElementString("vRetCP", CDbl(If(item.DeduzINSS, item.ValorINSS, 0)).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                    .WriteElementString("vRetIRRF", CDbl(If(item.DeduzIR, item.ValorIR, 0)).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                    .WriteElementString("vRetCSLL", CDbl(If(item.DeduzCSLL, item.ValorCSLL, 0)).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                    .WriteEndElement()

                    ' Sums only the retained federal amounts: PIS 6.50 and COFINS 30.00 retained,
                    ' with the rest not retained, gives 36.50. Keep it in step with the five
                    ' elements above.
                    Dim totalTributosFederais = CDbl(If(item.DeduzPIS, item.ValorPIS, 0) + If(item.DeduzCOFINS, item.ValorCOFINS, 0) + If(item.DeduzINSS, item.ValorINSS, 0) + If(item.DeduzIR, item.ValorIR, 0) + If(item.DeduzCSLL, item.ValorCSLL, 0))
                    .WriteStartElement("totTrib")
                    .WriteStartElement("vTotTrib")
                    .WriteElementString("vTotTribFed", totalTributosFederais.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    ' The state total is always 0.00. The municipal total is the ISS value when
                    ' retained, otherwise 0.00.
                    .WriteElementString("vTotTribEst", "0.00")
                    .WriteElementString("vTotTribMun", CDbl(If(item.DeduzISS, item.ValorISS, 0)).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteEndElement()
                    .WriteEndElement()

                    ' These four closes end trib, valores, infDPS and DPS in that order. Adding or
                    ' removing one shifts the nesting of the next note.
                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteEndElement()

                    .WriteEndElement()

                Next

            End With

        End Using

    End Sub

    ''' <summary>
    ''' Writes a minimal XmlConsultaNfse file carrying the access key as an attribute, then returns
    ''' its path, or an empty string on failure. TransmitirServicos still loads this file, but a
    ''' query puts the key in the URL and sends no body. The writer is not in a Using block, so each
    ''' path closes it explicitly.
    ''' </summary>
    Public Shared Function ConsultarNfse(chaveAcesso As String, numeroNfse As String) As String

        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, vNUMEROLOTE, 0, 0, vSERIE, vCODEMPRESA, numeroNfse)
        Dim xmlWriter As New XmlTextWriter(path, System.Text.Encoding.UTF8)

        With xmlWriter

            Try

                .WriteStartDocument()
                .WriteStartElement("XmlConsultaNfse")
                .WriteAttributeString("chaveAcesso", chaveAcesso)

                .WriteEndElement()
                .Close()

            Catch ex As Exception
                If xmlWriter IsNot Nothing Then xmlWriter.Close()
                MsgBox(GetExceptionInfo(ex, "consultarNota"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            End Try

        End With

        Return path

    End Function

    ''' <summary>
    ''' Builds a pedRegEvento cancellation request whose e101101 element carries the caller's reason
    ''' code and text. It returns the path, or an empty string on failure, and TransmitirServicos
    ''' posts it gzip-compressed under pedidoRegistroEventoXmlGZipB64.
    ''' </summary>
    Public Shared Function CancelarNfse(numeroNfse As String, vCodigoCancelamento As String, vMotivoCancelamentoNfse As String, chaveAcesso As String) As String

        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, String.Empty, vSERIE, vCODEMPRESA, numeroNfse)
        Dim xmlWriter As New XmlTextWriter(path, System.Text.Encoding.UTF8)

        With xmlWriter

            Try

                .WriteStartDocument()

                .WriteStartElement("pedRegEvento")
                .WriteAttributeString("versao", "1.00")
                .WriteAttributeString("xmlns", "http://www.sped.fazenda.gov.br/nfse")

                .WriteStartElement("infPedReg")
                ' The Id joins "PRE", the access key and a fixed suffix, so it changes only with
                ' the key.
                .WriteAttributeString("Id", $"PRE{chaveAcesso}101101001")

                .WriteElementString("tpAmb", If(dadosConfigurador.AmbienteProducao, "1", "2"))
                .WriteElementString("verAplic", "InsideApiNfse")
                .WriteElementString("dhEvento", Now.ToString("yyyy-MM-ddTHH:mm:sszzz"))
                .WriteElementString("CNPJAutor", dadosEmpresa.CNPJ)
                .WriteElementString("chNFSe", chaveAcesso)
                ' The request number is fixed at 1, so every run builds the same number for a
                ' given key.
                .WriteElementString("nPedRegEvento", "1")

                .WriteStartElement("e101101")
                .WriteElementString("xDesc", "Cancelamento de NFS-e")
                .WriteElementString("cMotivo", vCodigoCancelamento)
                .WriteElementString("xMotivo", vMotivoCancelamentoNfse)
                .WriteEndElement()

                .WriteEndElement()
                .WriteEndElement()

                .Close()

            Catch ex As Exception
                If xmlWriter IsNot Nothing Then xmlWriter.Close()
                ' The error caption is the same one ConsultarNfse uses.
                MsgBox(GetExceptionInfo(ex, "consultarNota"), MsgBoxStyle.Information, "Atenção")
                Return String.Empty
            End Try

        End With

        Return path

    End Function

    ''' <summary>
    ''' Sends a GET for the municipality's convenio parameters, authenticating with the client
    ''' certificate. It returns True only when the raw reply text contains aderenteAmbienteNacional
    ''' followed by ": 1," with exactly that spacing. The status code is not checked, so an error
    ''' reply, another value, other spacing or the key last in its object all give False. Network
    ''' exceptions reach MontarXml and from there GerarXml's catch.
    ''' </summary>
    Private Shared Function ConsultaConvenioIbge(ibge As String, cert As X509Certificate2) As Boolean
        Dim convenioAtivo As Boolean

        Dim url As String = $"https://sefin.nfse.gov.br/sefinnacional/parametros_municipais/{ibge}/convenio"
        Dim client = New RestClient(url)
        client.ClientCertificates = New System.Security.Cryptography.X509Certificates.X509CertificateCollection From {cert}

        Dim request = New RestRequest(Method.GET)
        request.AddHeader("Content-Type", "application/json")
        Dim response As IRestResponse = client.Execute(request)

        convenioAtivo = response.Content.Contains("aderenteAmbienteNacional"": 1,")

        Return convenioAtivo
    End Function

    ''' <summary>
    ''' Queries a public CNPJ service and returns True when the mei field under simples does not
    ''' contain "Não"; a reply without simples (a company outside Simples, or an error reply)
    ''' gives False. Errors are not caught here and reach the caller.
    ''' </summary>
    Public Shared Function ValidaMei(Cnpj As String) As Boolean
        Dim optanteSimples As Boolean = False

        ' The CNPJ goes into the URL path exactly as given; MontarXml removes special characters
        ' from it first.
        Dim url As String = $"https://publica.cnpj.ws/cnpj/{Cnpj}"
        Dim client = New RestClient(url)
        Dim request = New RestRequest(Method.GET)
        request.AddHeader("Content-Type", "application/json")
        request.AddHeader("Accept", "application/json")

        Dim response As IRestResponse = client.Execute(request)
        Dim jsonMei As String = response.Content

        Using leitorJson = New System.IO.StringReader(jsonMei)
            Dim resultadoDeserialized As Models.PadraoNFSeNacional.Base = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Models.PadraoNFSeNacional.Base)(leitorJson.ReadToEnd)
            Dim mei As String = resultadoDeserialized.simples?.mei

            optanteSimples = mei IsNot Nothing AndAlso Not mei.Contains("Não")
        End Using

        Return optanteSimples
    End Function

    ''' <summary>
    ''' Wraps the reply text as msg/json and writes it as UTF-8 without a byte-order mark. The CDATA
    ''' markers pass through WriteElementString, so they are escaped as ordinary text and read back
    ''' as literal characters; ProcessarRespostas strips them by string replacement. On failure it
    ''' ends the SQL transaction, shows the error and returns an empty string, and
    ''' TransmitirServicos does not look at the return value.
    ''' </summary>
    Private Shared Function JsonParaXml(json As String, path As String)

        Dim xmlWriter As New XmlTextWriter(path, New System.Text.UTF8Encoding(False))

        With xmlWriter
            Try
                .WriteStartDocument()
                .WriteStartElement("msg")
                .WriteElementString("json", $"<![CDATA[{json}]]>")
                .WriteEndElement()
                .Close()
            Catch ex As Exception
                xmlWriter.Close()
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Critical, "Erro")
                Return String.Empty
            End Try
        End With

        Return xmlWriter

    End Function

    ''' <summary>
    ''' Sends the request to the configured base URL plus the operation path, using the certificate,
    ''' and saves the reply under PATH_Respostas with the request's file name. It returns True
    ''' whenever a reply is received and saved, whatever the HTTP status; ProcessarRespostas later
    ''' decides whether the service accepted it.
    ''' </summary>
    Public Shared Function TransmitirServicos(operacao As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2, Optional chaveAcesso As String = "") As Boolean

        Dim jsonResposta As String = String.Empty
        Dim urlOperacao As String = String.Empty
        Dim nomeArquivo As String = IO.Path.GetFileName(pathArquivoAssinado)
        Dim pathArquivoResposta As String = PATH_Respostas & nomeArquivo
        Dim dadosXml As New Xml.XmlDocument

        ' The load sits outside the Try, so a missing or malformed file throws to the caller
        ' instead of showing the message box. It runs for every operation, although only POSTs use
        ' the content.
        dadosXml.Load(pathArquivoAssinado)

        ' ConsultarNfseFaixa, or any value not listed, leaves the path empty, so the GET goes to
        ' the base URL itself.
        Select Case operacao
            Case Enumeradores.Servicos.GerarNfse
                urlOperacao = "/nfse"
            Case Enumeradores.Servicos.ConsultarNfse
                urlOperacao = $"/nfse/{chaveAcesso}"
            Case Enumeradores.Servicos.CancelarNfse
                urlOperacao = $"/nfse/{chaveAcesso}/eventos"
            Case Enumeradores.Servicos.ConsultarNfseFaixa
                ' Não implementado
            Case Enumeradores.Servicos.SubstituirNfse
                urlOperacao = "/nfse"
        End Select

        Try

            Dim url As String = $"{dadosConfigurador.UrlWebService}{urlOperacao}"
            Dim client = New RestClient(url)
            client.ClientCertificates = New X509CertificateCollection
            client.ClientCertificates.Add(certificado)

            ' Generation, substitution (a DPS with subst) and cancellation are sent as POST with a body; every other operation
            ' is a GET without one.
            Dim method As Method = If(operacao.Equals(Enumeradores.Servicos.GerarNfse) OrElse operacao.Equals(Enumeradores.Servicos.SubstituirNfse) OrElse operacao.Equals(Enumeradores.Servicos.CancelarNfse), Method.POST, Method.GET)

            Dim request = New RestRequest(method)
            request.AddHeader("Content-Type", "application/json")

            If operacao.Equals(Enumeradores.Servicos.GerarNfse) OrElse operacao.Equals(Enumeradores.Servicos.SubstituirNfse) Then
                ' The XML text is compressed by CompactaGZip and embedded as dpsXmlGZipB64 in a
                ' JSON body built by interpolation, where doubled braces produce the literal { and
                ' }.
                Dim dadosZipados As String = CompactaGZip(dadosXml.OuterXml)
                request.AddParameter("application/json", $"{{""dpsXmlGZipB64"": ""{dadosZipados}""}}", ParameterType.RequestBody)
            ElseIf operacao.Equals(Enumeradores.Servicos.CancelarNfse) Then
                Dim dadosZipados As String = CompactaGZip(dadosXml.OuterXml)
                request.AddParameter("application/json", $"{{""pedidoRegistroEventoXmlGZipB64"": ""{dadosZipados}""}}", ParameterType.RequestBody)
            End If

            Dim response As IRestResponse = client.Execute(request)
            ' The trimmed body is kept so the catch below can show it if a later step fails.
            jsonResposta = response.Content.Trim

            ' The reply is persisted wrapped in XML so ProcessarRespostas can read it back with a
            ' DataSet.
            JsonParaXml(jsonResposta, pathArquivoResposta)

            Return True

        Catch ex As Exception

            ' A body that looks like an HTML page is shown raw as the rejection reason; anything
            ' else shows the exception details.
            If jsonResposta.Contains("html") Then
                MsgBox(jsonResposta, MsgBoxStyle.Information, "Motivo rejeição")
            Else
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos"), MsgBoxStyle.Information, "Atenção")
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads a saved reply and returns a DataTable. An error reply gives one summary row and marks
    ''' the lot "Processado com Erro". A generate or query success gives the NFS-e data and updates
    ''' the RPS, and a cancellation marks the RPS cancelled. On exception it shows a message and
    ''' returns the table as built so far, possibly empty.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable

        Dim dtErro As New DataTable
        Dim ds As New DataSet

        Try

            ds.ReadXml(arquivoResposta)

            ' The DataSet unescapes the json element, so the literal CDATA markers are removed
            ' here, with the opening one replaced by a space.
            Dim json As String = retornarCampoXml(ds, "msg", 0, "json").Replace("<![CDATA[", " ").Replace("]]>", "")
            Dim tipoAmbiente As String = String.Empty
            Dim versaoAplicativo As String = String.Empty
            Dim dataHoraProcessamento As String = String.Empty

            ' "erros" is tested before "erro" because any text containing "erros" also contains
            ' "erro". Both are plain substring tests over the whole JSON, so these letters
            ' anywhere in a reply, even inside a description, send it down an error path.
            If json.Contains("erros") Then

                Using leitorJson = New System.IO.StringReader(json)

                    Dim resultadoDeserialized As Models.PadraoNFSeNacional.Base = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Models.PadraoNFSeNacional.Base)(leitorJson.ReadToEnd)

                    Dim parametros As String = String.Empty
                    Dim codigos As String = String.Empty
                    Dim descricoes As String = String.Empty
                    Dim complementos As String = String.Empty

                    If Not String.IsNullOrWhiteSpace(resultadoDeserialized.tipoAmbiente) Then
                        tipoAmbiente = resultadoDeserialized.tipoAmbiente.ToString
                    End If

                    If Not String.IsNullOrWhiteSpace(resultadoDeserialized.versaoAplicativo) Then
                        versaoAplicativo = resultadoDeserialized.versaoAplicativo.ToString
                    End If

                    If Not String.IsNullOrWhiteSpace(resultadoDeserialized.dataHoraProcessamento) Then
                        dataHoraProcessamento = resultadoDeserialized.dataHoraProcessamento.ToString
                    End If

                    ' Each non-null value is appended with " | " after it, so codes E1 and E2 give
                    ' "E1 | E2 | ".
                    For Each item In resultadoDeserialized.erros
                        If item.Parametros IsNot Nothing Then
                            parametros += $"{item.Parametros} | "
                        End If
                        If item.Codigo IsNot Nothing Then
                            codigos += $"{item.Codigo} | "
                        End If
                        If item.Descricao IsNot Nothing Then
                            descricoes += $"{item.Descricao} | "
                        End If
                        If item.Complemento IsNot Nothing Then
                            complementos += $"{item.Complemento} | "
                        End If
                    Next

                    ' This branch uses capitalised column names while the single-error branch uses
                    ' lowercase ones, so consumers see different column names depending on the
                    ' reply shape.
                    If Not dtErro.Columns.Contains("tipoAmbiente") Then
                        dtErro.Columns.Add("tipoAmbiente", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("versaoAplicativo") Then
                        dtErro.Columns.Add("versaoAplicativo", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("dataHoraProcessamento") Then
                        dtErro.Columns.Add("dataHoraProcessamento", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("Parametros") Then
                        dtErro.Columns.Add("Parametros", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("Codigo") Then
                        dtErro.Columns.Add("Codigo", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("Descricao") Then
                        dtErro.Columns.Add("Descricao", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("Complemento") Then
                        dtErro.Columns.Add("Complemento", GetType(String))
                    End If

                    Dim dtrow As DataRow
                    dtrow = dtErro.NewRow

                    dtrow("tipoAmbiente") = tipoAmbiente
                    dtrow("versaoAplicativo") = versaoAplicativo
                    dtrow("dataHoraProcessamento") = dataHoraProcessamento
                    dtrow("Parametros") = parametros
                    dtrow("Codigo") = codigos
                    dtrow("Descricao") = descricoes
                    dtrow("Complemento") = complementos

                    ' The lot message joins the four accumulated strings. It is stored through
                    ' UPDATE_EnviosLoteRps with the global lot number and the current vPROTOCOLO.
                    Dim mensagem As String = $"{parametros} | {codigos} | {descricoes} | {complementos}"

                    dtErro.Rows.Add(dtrow)

                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "Processado com Erro", mensagem)

                    Return dtErro

                End Using

            ElseIf json.Contains("erro") Then

                Using leitorJson = New System.IO.StringReader(json)

                    Dim resultadoDeserialized As Models.PadraoNFSeNacional.Base = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Models.PadraoNFSeNacional.Base)(leitorJson.ReadToEnd)

                    Dim codigos As String = String.Empty
                    Dim descricoes As String = String.Empty
                    Dim complementos As String = String.Empty

                    If Not String.IsNullOrWhiteSpace(resultadoDeserialized.tipoAmbiente) Then
                        tipoAmbiente = resultadoDeserialized.tipoAmbiente.ToString
                    End If

                    If Not String.IsNullOrWhiteSpace(resultadoDeserialized.versaoAplicativo) Then
                        versaoAplicativo = resultadoDeserialized.versaoAplicativo.ToString
                    End If

                    If Not String.IsNullOrWhiteSpace(resultadoDeserialized.dataHoraProcessamento) Then
                        dataHoraProcessamento = resultadoDeserialized.dataHoraProcessamento.ToString
                    End If

                    ' A single erro object supplies code, description and complement; blank ones
                    ' stay empty strings.
                    If Not String.IsNullOrWhiteSpace(resultadoDeserialized.erro.codigo) Then
                        codigos = resultadoDeserialized.erro.codigo.ToString
                    End If

                    If Not String.IsNullOrWhiteSpace(resultadoDeserialized.erro.descricao) Then
                        descricoes = resultadoDeserialized.erro.descricao.ToString
                    End If

                    If Not String.IsNullOrWhiteSpace(resultadoDeserialized.erro.complemento) Then
                        complementos = resultadoDeserialized.erro.complemento.ToString
                    End If

                    If Not dtErro.Columns.Contains("tipoAmbiente") Then
                        dtErro.Columns.Add("tipoAmbiente", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("versaoAplicativo") Then
                        dtErro.Columns.Add("versaoAplicativo", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("dataHoraProcessamento") Then
                        dtErro.Columns.Add("dataHoraProcessamento", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("codigo") Then
                        dtErro.Columns.Add("codigo", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("descricao") Then
                        dtErro.Columns.Add("descricao", GetType(String))
                    End If

                    If Not dtErro.Columns.Contains("complemento") Then
                        dtErro.Columns.Add("complemento", GetType(String))
                    End If

                    Dim dtrow As DataRow
                    dtrow = dtErro.NewRow

                    dtrow("tipoAmbiente") = tipoAmbiente
                    dtrow("versaoAplicativo") = versaoAplicativo
                    dtrow("dataHoraProcessamento") = dataHoraProcessamento
                    dtrow("codigo") = codigos
                    dtrow("descricao") = descricoes
                    dtrow("complemento") = complementos

                    dtErro.Rows.Add(dtrow)

                    ' The lot message here is code | description | complement.
                    Dim mensagem As String = $"{codigos} | {descricoes} | {complementos}"

                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "Processado com Erro", mensagem)

                    Return dtErro

                End Using
            End If


            ' Reached only when neither error marker appears in the JSON.
            Select Case servico

                Case Enumeradores.Servicos.GerarNfse, Enumeradores.Servicos.ConsultarNfse

                    Using leitorJson = New System.IO.StringReader(json)

                        Dim resultadoDeserialized As Models.PadraoNFSeNacional.Base = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Models.PadraoNFSeNacional.Base)(leitorJson.ReadToEnd)

                        If resultadoDeserialized IsNot Nothing Then

                            ' The access key is stored in the shared vPROTOCOLO, which serves
                            ' below as verification code, inside the URL and in the lot update.
                            vPROTOCOLO = resultadoDeserialized.chaveAcesso.ToString
                            ' The NFS-e XML arrives GZip-compressed in nfseXmlGZipB64. It is
                            ' decompressed and loaded into a DataSet so retornarCampoXml can read
                            ' fields by element name.
                            Dim xmlDescompactado As String = DescompactaGZip(resultadoDeserialized.nfseXmlGZipB64.ToString)

                            Dim leitorXml = New System.IO.StringReader(xmlDescompactado)
                            Dim dsXml As New DataSet

                            dsXml.ReadXml(leitorXml)

                            If Not dtErro.Columns.Contains("Numero NFSe") Then
                                dtErro.Columns.Add("Numero NFSe", GetType(String))
                            End If

                            If Not dtErro.Columns.Contains("Numero DPS") Then
                                dtErro.Columns.Add("Numero DPS", GetType(String))
                            End If

                            If Not dtErro.Columns.Contains("CodigoVerificacao") Then
                                dtErro.Columns.Add("CodigoVerificacao", GetType(String))
                            End If

                            If Not dtErro.Columns.Contains("URL NFS-e") Then
                                dtErro.Columns.Add("URL NFS-e", GetType(String))
                            End If

                            If Not dtErro.Columns.Contains("Data Emissão") Then
                                dtErro.Columns.Add("Data Emissão", GetType(String))
                            End If

                            If Not dtErro.Columns.Contains("Data Competência ") Then
                                dtErro.Columns.Add("Data Competência", GetType(String))
                            End If

                            Dim dtrow As DataRow
                            dtrow = dtErro.NewRow

                            ' Each value is read from the first row of the infNFSe or infDPS
                            ' table.
                            dtrow("Numero NFSe") = retornarCampoXml(dsXml, "infNFSe", 0, "nNFSe")
                            dtrow("Numero DPS") = retornarCampoXml(dsXml, "infDPS", 0, "nDPS")
                            dtrow("CodigoVerificacao") = vPROTOCOLO
                            ' The authenticity URL is the configured template with {chaveAcesso}
                            ' replaced by the key; a template without that placeholder is used
                            ' unchanged.
                            dtrow("URL NFS-e") = dadosConfigurador.UrlAutenticidade.Replace("{chaveAcesso}", vPROTOCOLO)
                            dtrow("Data Emissão") = retornarCampoXml(dsXml, "infDPS", 0, "dhEmi")
                            dtrow("Data Competência") = retornarCampoXml(dsXml, "infDPS", 0, "dCompet")


                            dtErro.Rows.Add(dtrow)

                            ' UPDATE_RPS receives the emission value converted by CDate and the
                            ' rest as strings, with the series taken from the global vSERIE.
                            UPDATE_RPS(CStr(dtrow("Numero NFSe")), CStr(dtrow("CodigoVerificacao")), CStr(dtrow("URL NFS-e")), CDate(dtrow("Data Emissão")), CStr(dtrow("Data Competência")), CStr(dtrow("Numero DPS")), vSERIE)

                            ' Only generation sets the lot to "NFS-e Gerada"; a query refreshes
                            ' the RPS without touching the lot.
                            If servico.Equals(Enumeradores.Servicos.GerarNfse) Then
                                UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "NFS-e Gerada", String.Empty)
                            End If

                            Dim chaveOS As String = String.Empty
                            ' VerificaRPSgeradaOS fills chaveOS by reference. When it returns
                            ' True, the emission event is registered with that key.
                            If VerificaRPSgeradaOS(CStr(dtrow("Numero DPS")), vSERIE, chaveOS) Then
                                RegistraEventoEmissaoNFSeOS(CStr(dtrow("Numero NFSe")), vSERIE, CStr(dtrow("Numero DPS")), chaveOS)
                            End If

                        End If

                    End Using

                Case Enumeradores.Servicos.CancelarNfse

                    Using leitorJson = New System.IO.StringReader(json)

                        Dim resultadoDeserialized As Models.PadraoNFSeNacional.Base = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Models.PadraoNFSeNacional.Base)(leitorJson.ReadToEnd)

                        If resultadoDeserialized IsNot Nothing Then

                            ' The cancellation reply carries the event XML in eventoXmlGZipB64.
                            ' Only dhEvento from infPedReg is read, and it lands in the "Data
                            ' Emissão" column.
                            Dim XmlDescompactado = DescompactaGZip(resultadoDeserialized.eventoXmlGZipB64.ToString)
                            Dim leitorXml = New System.IO.StringReader(XmlDescompactado)
                            Dim dsXml As New DataSet

                            dsXml.ReadXml(leitorXml)

                            If Not dtErro.Columns.Contains("Numero NFSe") Then
                                dtErro.Columns.Add("Numero NFSe", GetType(String))
                            End If

                            If Not dtErro.Columns.Contains("Numero DPS") Then
                                dtErro.Columns.Add("Numero DPS", GetType(String))
                            End If


                            If Not dtErro.Columns.Contains("Data Emissão") Then
                                dtErro.Columns.Add("Data Emissão", GetType(String))
                            End If

                            Dim dtrow As DataRow
                            dtrow = dtErro.NewRow

                            ' The NFS-e and DPS numbers come from the parameters, not from the
                            ' reply, so the caller must pass them for a cancellation.
                            dtrow("Numero NFSe") = numeroNfse
                            dtrow("Numero DPS") = numeroRps
                            dtrow("Data Emissão") = retornarCampoXml(dsXml, "infPedReg", 0, "dhEvento")

                            dtErro.Rows.Add(dtrow)
                            ' Marks the RPS cancelled with the event time, RPS and NFS-e numbers
                            ' and the current user; the last argument is empty.
                            AtualizarRpsCancelado(CDate(dtrow("Data Emissão")), numeroRps, numeroNfse, vNOMEUsuario, "")

                        End If

                    End Using

                ' No handling here, so this service returns the table empty.
                Case Enumeradores.Servicos.ConsultarNfseFaixa

            End Select

            Return dtErro

        Catch ex As Exception
            ' The caption includes the service's integer value to identify which operation failed.
            MsgBox(GetExceptionInfo(ex, "ProcessarRespostas. Serviço: " & CStr(CInt(servico))), MsgBoxStyle.Critical, "Erro")
        End Try

        Return dtErro

    End Function

End Class
End Namespace
