' Builds the batch-submission XML (ReqEnvioLoteRPS) for a list of notes. The XML has a header with
' the period, note count and totals, then one RPS element per note. Each RPS carries a fixed-width
' signature string, provider and customer data, tax values, ISS deductions and service items.
' GerarXml writes the whole batch to one file, then rebuilds each note alone in a temporary file
' and passes it to GravarXmlRps. MontarXml changes the notes it receives: it pads the municipal
' registration, may replace CodigoTributacaoMunicipio, and briefly clears DiscriminacaoServico.
' Both passes reach the same values because PadLeft leaves a value that is already long enough
' unchanged. Flags in dadosConfigurador choose between one item per note and one item per OS or
' additional-service line.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
Public Class DsfNew

    ''' <summary>
    ''' Writes the XML for the given notes to path. Returns True on success. Any exception after the
    ''' writer opens closes the writer, calls finalizarSqlTransaction and returns False, so the file
    ''' may be left partly written. The writer is created before the Try, so a failure to open the
    ''' file reaches the caller instead.
    ''' </summary>
    Private Shared Function MontarXml(lista As List(Of NotaDados), path As String) As Boolean
        Dim xmlDocument As New XmlTextWriter(path, System.Text.Encoding.UTF8)

        Try
            ' The header total is computed the same way as the per-item values below, so the
            ' header agrees with the RPS elements.
            Dim vTOTAL As Decimal = 0

            ' With SeparaServicos on, only items worth at least 0.01 count, and each is rounded to
            ' two places before summing. For example, items of 12.50, 0.00 and 7.25 give 19.75.
            ' The OS test runs first, so an Operacao containing both markers is treated as OS. An
            ' Operacao matching neither adds nothing.
            If dadosConfigurador.SeparaServicos Then
                For Each nota As NotaDados In lista

                    If nota.Operacao.Contains("OS") Then
                        vTOTAL = vTOTAL + nota.ListaItensOS.Where(Function(x) Convert.ToDouble(x.ValorTotal) >= 0.01).Sum(Function(d) CDec(d.ValorTotal.ToString("F2")))
                    ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                        vTOTAL = vTOTAL + nota.ListaItensServicosAdicionais.Where(Function(x) Convert.ToDouble(x.ValorTotal) >= 0.01).Sum(Function(d) CDec(d.ValorTotal.ToString("F2")))
                    End If
                Next
            Else
                ' Without SeparaServicos, the header total is the plain sum of ValorServicosDSF.
                vTOTAL = lista.Select(Function(d) CDec(d.ValorServicosDSF)).Sum()
            End If

            ' dtInicio and dtFim are the earliest and latest emission dates in the list. An empty
            ' list makes Min throw, and the Catch below turns that into False.
            Dim _dataInicial As String = Format(lista.Select(Function(d) CDate(d.DataEmissao)).Min(), "yyyy-MM-dd")
            Dim _dataFinal As String = Format(lista.Select(Function(d) CDate(d.DataEmissao)).Max(), "yyyy-MM-dd")

            ' Total deductions: IR, INSS, PIS, COFINS and CSLL each count only for notes with the
            ' matching flag set, while the ISS deduction total counts for every note. For example,
            ' IR 15.00 with the flag and INSS 11.00 without it, plus 20.00 of ISS deductions,
            ' gives 35.00.
            Dim vTotalDeducoes As Decimal = lista.Where(Function(d) d.DeduzIR = "1").Select(Function(d) CDec(d.ValorIR)).Sum()
            vTotalDeducoes += lista.Where(Function(d) d.DeduzINSS = "1").Select(Function(d) CDec(d.ValorINSS)).Sum()
            vTotalDeducoes += lista.Where(Function(d) d.DeduzPIS = "1").Select(Function(d) CDec(d.ValorPIS)).Sum()
            vTotalDeducoes += lista.Where(Function(d) d.DeduzCOFINS).Select(Function(d) CDec(d.ValorCOFINS)).Sum()
            vTotalDeducoes += lista.Where(Function(d) d.DeduzCSLL = "1").Select(Function(d) CDec(d.ValorCSLL)).Sum()
            vTotalDeducoes += lista.Select(Function(d) d.ValorTotalNotasDeducaoISS).Sum()

            ' The "0.00" pattern has no group separator, and a comma decimal is turned into a dot,
            ' so 1234.5 becomes "1234.50".
            Dim valorTotalServicos = Format(vTOTAL, "0.00").Replace(",", ".")
            Dim valorDeducoes = Format(vTotalDeducoes, "0.00").Replace(",", ".")

            With xmlDocument
                .Formatting = Formatting.Indented
                .WriteStartDocument()
                ' Prefixed names and the xmlns attributes are written as literal text, so the
                ' prefixes in these element names must match the declarations on this root.
                .WriteStartElement("ns1:ReqEnvioLoteRPS")
                .WriteAttributeString("xmlns:ns1", "http://localhost:8080/WsNFe2/lote")
                .WriteAttributeString("xmlns:tipos", "http://localhost:8080/WsNFe2/tp")
                .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                .WriteAttributeString("xsi:schemaLocation", "http://localhost:8080/WsNFe2/lote http://localhost:8080/WsNFe2/xsd/ReqEnvioLoteRPS.xsd")
                .WriteStartElement("Cabecalho")
                .WriteElementString("CodCidade", dadosEmpresa.CodigoSiafi)
                .WriteElementString("CPFCNPJRemetente", Dsf.RetornaCnpjRemetente())
                .WriteElementString("RazaoSocialRemetente", Left(dadosEmpresa.RazaoSocial, 120))
                .WriteElementString("transacao", "true")
                .WriteElementString("dtInicio", _dataInicial)
                .WriteElementString("dtFim", _dataFinal)
                ' QtdRPS counts every note in the list, so the per-note rebuild in GerarXml always
                ' reports 1.
                .WriteElementString("QtdRPS", lista.Count.ToString())
                .WriteElementString("ValorTotalServicos", valorTotalServicos)
                .WriteElementString("ValorTotalDeducoes", valorDeducoes)
                .WriteElementString("Versao", "1")
                .WriteElementString("MetodoEnvio", "WS")
                .WriteEndElement()
                .WriteStartElement("Lote")
                ' The lot Id is the same literal for every batch.
                .WriteAttributeString("Id", "Id1ABCDZ")

                For Each nota In lista

                    ' For unit 377 with CFOP 5908 or 6908, the activity code is overwritten on the
                    ' note itself. That value then feeds both the signature and CodigoAtividade.
                    If (dadosEmpresa.Unidade = "377" AndAlso (nota.CFOP = "5908" Or nota.CFOP = "6908")) Then
                        nota.CodigoTributacaoMunicipio = String.Empty
                        nota.CodigoTributacaoMunicipio = "771100003"
                    End If

                    ' The customer's operation nature supplies both the two-character service code
                    ' in the signature and the Tributacao element.
                    Dim vCODIGO_OPERACAO = nota.ClienteNaturezaOperacao
                    ' vUF holds the company's city name, not a state. The description helpers
                    ' compare it with "CAMPINAS".
                    Dim vUF As String = dadosEmpresa.Cidade

                    ' Customer registrations are left-padded with zeros to a width set by city.
                    ' For example, in Teresina "1234" becomes "0001234", and an empty value
                    ' becomes "0000000". Campinas skips blank values, so they stay empty and fall
                    ' back to "0000000" below. Other cities are left untouched.
                    Select Case dadosEmpresa.Cidade
                        Case "TERESINA"
                            nota.ClienteInscricaoMunicipal = nota.ClienteInscricaoMunicipal.PadLeft(7, "0")
                        Case "BELEM"
                            nota.ClienteInscricaoMunicipal = nota.ClienteInscricaoMunicipal.PadLeft(7, "0")
                        Case "CAMPINAS"
                            If String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) = False Then
                                nota.ClienteInscricaoMunicipal = nota.ClienteInscricaoMunicipal.PadLeft(9, "0")
                            End If
                        Case "CAMPO GRANDE"
                            nota.ClienteInscricaoMunicipal = nota.ClienteInscricaoMunicipal.PadLeft(11, "0")
                        Case "UBERLANDIA"
                            nota.ClienteInscricaoMunicipal = nota.ClienteInscricaoMunicipal.PadLeft(8, "0")
                        Case "NOVA IGUACU"
                            nota.ClienteInscricaoMunicipal = nota.ClienteInscricaoMunicipal.PadLeft(6, "0")
                        Case "SAO LUIS"
                            nota.ClienteInscricaoMunicipal = nota.ClienteInscricaoMunicipal.PadLeft(11, "0")
                    End Select

                    Dim _tipoTributacao As String

                    ' DeduzISS chooses "R" (retained) or "A". That code becomes TipoRecolhimento
                    ' and sets the S/N retention flag inside the signature.
                    If nota.DeduzISS Then
                        _tipoTributacao = "R"
                    Else
                        _tipoTributacao = "A"
                    End If

                    Dim vVALOR_DEDUCOES As String = String.Empty
                    Dim vVALOR_SERVICOS As String = String.Empty
                    Dim vCNPJ_CPF As String = nota.CnpjCpf
                    Dim vCODIGO_ATIVIDADE As String = String.Empty
                    Dim vNUMERO_RPS As String = String.Empty
                    Dim vVALOR_ISSRETER As String = String.Empty
                    Dim vCODIGO_SERVICO As String = String.Empty
                    Dim vTIPO_RPS As String = String.Empty
                    Dim vSERIE_RPS As String = String.Empty
                    Dim vINSC_PRESTADOR As String = String.Empty

                    ' The signature fields have fixed widths: provider registration 11, series 5
                    ' ("NF" plus three spaces), RPS number 12, date 8, service code at least 2,
                    ' status 1, retention 1, the two values 15 each, activity code 10, then the
                    ' customer document.
                    vINSC_PRESTADOR = dadosEmpresa.IM.PadLeft(11, "0")
                    ' Val keeps only the leading number, so "0045" becomes 45 and then
                    ' "000000000045".
                    vNUMERO_RPS = Val(nota.NumeroRps).ToString.PadLeft(12, "0")
                    vSERIE_RPS = "NF   "
                    ' vTIPO_RPS holds the emission date as yyyyMMdd, for example 20240305.
                    vTIPO_RPS = Format(CDate(nota.DataEmissao), "yyyyMMdd")

                    ' A one-character code gets a trailing space. A longer code is kept whole,
                    ' which shifts every later field.
                    vCODIGO_SERVICO = vCODIGO_OPERACAO.PadRight(2, " "c)

                    vVALOR_ISSRETER = If(_tipoTributacao = "A", "N", "S")

                    ' Removing both "." and "," leaves only the digits of the two-decimal value,
                    ' padded to 15 places. For example, 1234.50 becomes "000000000123450".
                    vVALOR_DEDUCOES = nota.ValorTotalNotasDeducaoISS.ToString("F2", CultureInfoBr).Replace(".", "").Replace(",", "").PadLeft(15, "0")

                    ' The service value is the item sum (same 0.01 filter as the header, without
                    ' per-item rounding) minus ISS deductions. For example, 100.00 − 20.00 gives
                    ' "000000000008000". If Operacao matches neither marker, the value stays empty
                    ' and pads to fifteen zeros.
                    If dadosConfigurador.SeparaServicos Then
                        If nota.Operacao.Contains("OS") Then
                            vVALOR_SERVICOS = (nota.ListaItensOS.Where(Function(x) Convert.ToDouble(x.ValorTotal) >= 0.01).Sum(Function(d) d.ValorTotal) - nota.ValorTotalNotasDeducaoISS).ToString("F2", CultureInfoBr)
                        ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                            vVALOR_SERVICOS = (nota.ListaItensServicosAdicionais.Where(Function(x) Convert.ToDouble(x.ValorTotal) >= 0.01).Sum(Function(d) d.ValorTotal) - nota.ValorTotalNotasDeducaoISS).ToString("F2", CultureInfoBr)
                        End If
                    Else
                        ' Here the ISS deduction total is converted to Double before it is
                        ' subtracted from ValorServicosDSF.
                        vVALOR_SERVICOS = (nota.ValorServicosDSF - (CType(nota.ValorTotalNotasDeducaoISS, Double))).ToString("F2", CultureInfoBr)
                    End If

                    vVALOR_SERVICOS = vVALOR_SERVICOS.Replace(".", "").Replace(",", "").PadLeft(15, "0")
                    vCODIGO_ATIVIDADE = nota.CodigoTributacaoMunicipio.PadLeft(10, "0")
                    ' CnpjCpf carries a literal "Cpf" or "Cnpj" tag. The tag is removed, and only
                    ' a CPF is left-padded to 14 digits.
                    vCNPJ_CPF = If(nota.CnpjCpf.Contains("Cpf"), nota.CnpjCpf.Replace("Cpf", "").PadLeft(14, "0"), nota.CnpjCpf.Replace("Cnpj", ""))

                    Dim vCONCATENACAO As String
                    ' Changing the order or the width of any part changes the Assinatura value.
                    vCONCATENACAO = vINSC_PRESTADOR &
                                vSERIE_RPS &
                                vNUMERO_RPS &
                                vTIPO_RPS &
                                vCODIGO_SERVICO &
                                If(nota.Status = "1", "N", "C") &
                                vVALOR_ISSRETER &
                                vVALOR_SERVICOS &
                                vVALOR_DEDUCOES &
                                vCODIGO_ATIVIDADE &
                                vCNPJ_CPF

                    '
                    'ASSINATURA DO CABEÇALHO
                    '
                    .WriteStartElement("RPS")
                    ' The RPS Id uses the numeric RPS value, so "0045" gives "Id45".
                    .WriteAttributeString("Id", "Id" & Val(nota.NumeroRps))

                    ' The concatenated string is passed to GerarHashSHA1, and its result is
                    ' written as Assinatura.
                    .WriteElementString("Assinatura", GerarHashSHA1(vCONCATENACAO))

                    '
                    'IDENTIFICAÇÃO DO PRESTADOR DE SERVIÇO
                    '
                    .WriteElementString("InscricaoMunicipalPrestador", dadosEmpresa.IM)

                    .WriteElementString("RazaoSocialPrestador", Left(dadosEmpresa.RazaoSocial, 120))

                    '
                    'DADOS DO SERVIÇO PRESTADO
                    '
                    .WriteElementString("TipoRPS", dadosConfigurador.TipoRps)

                    ' The element carries "NF", while the signature uses the five-character "NF
                    ' ".
                    .WriteElementString("SerieRPS", "NF")

                    .WriteElementString("NumeroRPS", Val(nota.NumeroRps))

                    .WriteElementString("DataEmissaoRPS", nota.DataEmissao)

                    ' Status "1" is sent as N. Any other status is sent as C, the same letter used
                    ' in the signature.
                    .WriteElementString("SituacaoRPS", If(nota.Status = "1", "N", "C"))

                    .WriteElementString("SeriePrestacao", "99")

                    ' An empty customer registration is sent as "0000000".
                    .WriteElementString("InscricaoMunicipalTomador", If(nota.ClienteInscricaoMunicipal <> String.Empty, nota.ClienteInscricaoMunicipal, "0000000"))

                    ' A document with neither tag writes no CPFCNPJTomador element.
                    If nota.CnpjCpf.Contains("Cpf") Then
                        .WriteElementString("CPFCNPJTomador", nota.CnpjCpf.Replace("Cpf", ""))
                    ElseIf nota.CnpjCpf.Contains("Cnpj") Then
                        .WriteElementString("CPFCNPJTomador", nota.CnpjCpf.Replace("Cnpj", ""))
                    End If

                    .WriteElementString("RazaoSocialTomador", Left(nota.ClienteRazao, 120))

                    Dim vTIPO_ENDERECO As String = "Rua"
                    ' Only the first three characters decide the street type, and anything
                    ' unrecognised stays "Rua". A shorter address is checked as it is.
                    Dim vPREFIXO_ENDERECO As String = Left(nota.Endereco, 3).ToUpper
                    ' Contains matches anywhere in the three characters, so a prefix such as "CAV"
                    ' also counts as Avenida.
                    If vPREFIXO_ENDERECO.Contains("AV") Then
                        vTIPO_ENDERECO = "Avenida"
                    End If
                    If vPREFIXO_ENDERECO.Contains("AV.") Then
                        vTIPO_ENDERECO = "Avenida"
                    End If
                    If vPREFIXO_ENDERECO.Contains("ROD") Then
                        vTIPO_ENDERECO = "Rodovia"
                    End If
                    If vPREFIXO_ENDERECO.Contains("ROD.") Then
                        vTIPO_ENDERECO = "Rodovia"
                    End If

                    .WriteElementString("TipoLogradouroTomador", Left(vTIPO_ENDERECO, 10))
                    .WriteElementString("LogradouroTomador", Left(nota.Endereco, 50))

                    ' The house number is sent unless the configuration says NaoEnviar, and is cut
                    ' to 9 characters.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("NumeroEnderecoTomador", Left(nota.EnderecoNumero, 9))
                    End If

                    ' The complement element appears only when there is text, cut to 30
                    ' characters.
                    If nota.ComplementoEndereco <> String.Empty Then
                        .WriteElementString("ComplementoEnderecoTomador", Left(nota.ComplementoEndereco, 30))
                    End If

                    .WriteElementString("TipoBairroTomador", "Bairro")
                    .WriteElementString("BairroTomador", Left(nota.Bairro, 50))
                    ' CidadeTomador takes the customer's SIAFI code. The readable name goes in the
                    ' next element.
                    .WriteElementString("CidadeTomador", nota.ClienteCodigoSIAFI)

                    .WriteElementString("CidadeTomadorDescricao", Left(nota.Cidade, 50))

                    .WriteElementString("CEPTomador", nota.Cep)
                    ' An empty e-mail is sent as "-". Otherwise the address is cut to 60
                    ' characters.
                    .WriteElementString("EmailTomador", If(nota.ClienteEmailNotaDigital = String.Empty, "-", Left(nota.ClienteEmailNotaDigital, 60)))

                    'Atribuido para enviar o codigo 000000000 para obra quando for enviar seguindo alguns servicos
                    If nota.ItemListaServico = "0702" OrElse nota.ItemListaServico = "0704" OrElse nota.ItemListaServico = "0705" Then
                        .WriteElementString("InscricaoMunicipalObra", "000000000")
                    End If

                    .WriteElementString("CodigoAtividade", nota.CodigoTributacaoMunicipio)

                    ' CodigoServico is written only when the company is in BELEM.
                    If dadosEmpresa.Cidade = "BELEM" Then
                        .WriteElementString("CodigoServico", nota.ItemListaServico)
                    End If

                    .WriteElementString("AliquotaAtividade", Dsf.ObtemAliquotaAtividade(nota))

                    .WriteElementString("TipoRecolhimento", _tipoTributacao)

                    ' When IbgePrestacaoServico is filled, the place-of-service fields come from
                    ' it. Otherwise the customer's out-of-town SIAFI code is used. The description
                    ' then comes from the ISS municipality when IbgeIncidenciaIss is filled, or
                    ' from the customer's city.
                    If String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico) = False Then
                        .WriteElementString("MunicipioPrestacao", nota.PrestacaoServicoSIAFI)
                        .WriteElementString("MunicipioPrestacaoDescricao", Left(nota.MunicipioPrestacao, 30))
                    Else
                        .WriteElementString("MunicipioPrestacao", nota.ClienteCodigoSIAFIFora)
                        .WriteElementString("MunicipioPrestacaoDescricao", Left(If(String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss) = False, nota.MunicipioIss, nota.ClienteCidade), 30))
                    End If

                    .WriteElementString("Operacao", dadosConfigurador.RegimeTributacao)

                    .WriteElementString("Tributacao", vCODIGO_OPERACAO)

                    ' Each withheld tax value is written with a dot decimal only when its
                    ' deduction flag is set, otherwise "0.00". These are the same flags used for
                    ' ValorTotalDeducoes in the header.
                    .WriteElementString("ValorPIS", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                    .WriteElementString("ValorCOFINS", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                    .WriteElementString("ValorINSS", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                    .WriteElementString("ValorIR", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                    .WriteElementString("ValorCSLL", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                    ' Rates are stored as fractions and sent as percentages with four decimals.
                    ' For example, 0.0065 becomes "0.6500".
                    .WriteElementString("AliquotaPIS", (nota.AliquotaPIS * 100).ToString("F4", CultureInfo.InvariantCulture))

                    .WriteElementString("AliquotaCOFINS", (nota.AliquotaCOFINS * 100).ToString("F4", CultureInfo.InvariantCulture))

                    .WriteElementString("AliquotaINSS", (nota.AliquotaINSS * 100).ToString("F4", CultureInfo.InvariantCulture))

                    .WriteElementString("AliquotaIR", (nota.AliquotaIRRF * 100).ToString("F4", CultureInfo.InvariantCulture))

                    .WriteElementString("AliquotaCSLL", (nota.AliquotaCSLL * 100).ToString("F4", CultureInfo.InvariantCulture))

                    ' The returned text is appended after a line break to whichever description is
                    ' chosen below.
                    Dim INSSINSTRUCAONORMATIVARFB = Dsf.RetornaInstrucaoNormativaRFBInss(nota.ItemListaServico)

                    ' The RPS description comes from one of three sources, in this order of
                    ' precedence: RetornaTextoNota when item descriptions are sent, the raw
                    ' discrimination for unit 1803, or RetornaDescricaoRps. Each is cut to 1500
                    ' characters.
                    If dadosConfigurador.EnviarServicoDescricaoItemNota Then
                        .WriteElementString("DescricaoRPS", Left(RetornaTextoNota(nota, True, True, True) & vbCrLf & INSSINSTRUCAONORMATIVARFB, 1500))
                    ElseIf dadosEmpresa.Unidade.Equals("1803") Then
                        .WriteElementString("DescricaoRPS", Left(nota.DiscriminacaoServico & vbCrLf & INSSINSTRUCAONORMATIVARFB, 1500))
                    Else
                        .WriteElementString("DescricaoRPS", Left(RetornaDescricaoRps(nota, vUF) & vbCrLf & INSSINSTRUCAONORMATIVARFB, 1500))
                    End If


                    ' Only a phone of exactly 10 characters is split. For example, "1932345678"
                    ' gives DDD "019" and number "32345678". Any other length sends empty
                    ' elements.
                    If dadosEmpresa.Telefone <> String.Empty And dadosEmpresa.Telefone.Length = 10 Then
                        .WriteElementString("DDDPrestador", "0" & Left(dadosEmpresa.Telefone, 2))
                        .WriteElementString("TelefonePrestador", Mid(dadosEmpresa.Telefone, 3, dadosEmpresa.Telefone.Length))
                    Else
                        .WriteElementString("DDDPrestador", "")
                        .WriteElementString("TelefonePrestador", "")
                    End If

                    If nota.ClienteTelefone <> String.Empty And nota.ClienteTelefone.Length = 10 Then
                        .WriteElementString("DDDTomador", "0" & Left(nota.ClienteTelefone, 2))
                        .WriteElementString("TelefoneTomador", Mid(nota.ClienteTelefone, 3, nota.ClienteTelefone.Length))
                    Else
                        .WriteElementString("DDDTomador", "")
                        .WriteElementString("TelefoneTomador", "")
                    End If

                    ' Status "2" adds a fixed cancellation reason.
                    If nota.Status = "2" Then
                        .WriteElementString("MotCancelamento", "Inconsistência nos dados da nota.")
                    End If

                    ' Deducoes is always written, and is left empty when the note has no deduction
                    ' list.
                    .WriteStartElement("Deducoes")

                    If nota.ListaNotasDeducaoISS IsNot Nothing Then
                        For Each deducaoIss In nota.ListaNotasDeducaoISS
                            .WriteStartElement("Deducao")
                            .WriteElementString("DeducaoPor", deducaoIss.DeducaoPor)
                            ' A DeducaoPor of 0 sends an empty TipoDeducao. A type other than the
                            ' two listed writes no TipoDeducao element.
                            If deducaoIss.DeducaoPor = 0 Then
                                .WriteElementString("TipoDeducao", String.Empty)
                            Else
                                Select Case deducaoIss.TipoDeducao
                                    Case Enumeradores.TipoNotaDeducao.DespesasMateriais
                                        .WriteElementString("TipoDeducao", "Despesas com Materiais")
                                    Case Enumeradores.TipoNotaDeducao.DespesasSubEmpreitada
                                        .WriteElementString("TipoDeducao", "Despesas com Sub-empreitada")
                                End Select
                            End If
                            .WriteElementString("CPFCNPJReferencia", deducaoIss.CPFCNPJReferencia)
                            .WriteElementString("NumeroNFReferencia", deducaoIss.NumeroNFReferencia)
                            .WriteElementString("ValorTotalReferencia", deducaoIss.ValorTotalReferencia.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("PercentualDeduzir", deducaoIss.PercentualDeduzir.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorDeduzir", deducaoIss.ValorDeduzir.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteEndElement()
                        Next
                    End If

                    .WriteEndElement()

                    ' Items take one of three layouts: a single item built from the service
                    ' description, one item per OS or additional-service line, or a single item
                    ' built from the discrimination.
                    .WriteStartElement("Itens")

                    ' The single item uses quantity 1 and ValorServicosDSF as both the unit and
                    ' the total value.
                    If dadosConfigurador.EnviarServicoDescricaoItemNota Then
                        .WriteStartElement("Item")
                        .WriteElementString("DiscriminacaoServico", Left(nota.DescricaoCodServico, 80))
                        .WriteElementString("Quantidade", "1.0000")
                        .WriteElementString("ValorUnitario", Format(CDec(nota.ValorServicosDSF), "0.00").Replace(",", "."))
                        .WriteElementString("ValorTotal", Format(CDec(nota.ValorServicosDSF), "0.00").Replace(",", "."))
                        .WriteElementString("Tributavel", "S")
                        .WriteEndElement()
                    ElseIf dadosConfigurador.SeparaServicos Then
                        Dim vTOTAL_ITEM As String = String.Empty
                        Dim vDISCRIMINACAO_ORIGINAL As String = nota.DiscriminacaoServico
                        If nota.Operacao.Contains("OS") Then
                            ' This clears the field on the shared note object. It is restored
                            ' after the items, so the per-note rebuild in GerarXml sees the
                            ' original DiscriminacaoServico.
                            nota.DiscriminacaoServico = ""
                            ' The working item is replaced by each list entry on every pass, so
                            ' the instance created here is not written.
                            Dim ItemOS As ItemOS = New ItemOS
                            For i = 0 To nota.ListaItensOS.Count - 1
                                ItemOS = nota.ListaItensOS.Item(i)
                                ' Units 681 and 708 skip items under 0.01, matching the header
                                ' filter. Other units write every item, including zero-value ones.
                                If dadosEmpresa.Unidade = "681" Or dadosEmpresa.Unidade = "708" Then
                                    If Convert.ToDouble(ItemOS.ValorTotal) >= 0.01 Then
                                        .WriteStartElement("Item")
                                        .WriteElementString("DiscriminacaoServico", RetornaDiscriminacaoServico(nota, ItemOS.Descricao, vUF))
                                        .WriteElementString("Quantidade", Format(ItemOS.Quantidade, "0.0000").Replace(",", "."))
                                        .WriteElementString("ValorUnitario", Format(ItemOS.ValorUnitario, "0.00").Replace(",", "."))
                                        ' OS items send their stored ValorTotal.
                                        ' Additional-service items below recompute quantity × unit
                                        ' price instead.
                                        .WriteElementString("ValorTotal", Format(ItemOS.ValorTotal, "0.00").Replace(",", "."))
                                        .WriteElementString("Tributavel", "S")
                                        .WriteEndElement()
                                    End If
                                Else
                                    .WriteStartElement("Item")
                                    .WriteElementString("DiscriminacaoServico", RetornaDiscriminacaoServico(nota, ItemOS.Descricao, vUF))
                                    .WriteElementString("Quantidade", Format(ItemOS.Quantidade, "0.0000").Replace(",", "."))
                                    .WriteElementString("ValorUnitario", Format(ItemOS.ValorUnitario, "0.00").Replace(",", "."))
                                    .WriteElementString("ValorTotal", Format(ItemOS.ValorTotal, "0.00").Replace(",", "."))
                                    .WriteElementString("Tributavel", "S")
                                    .WriteEndElement()
                                End If
                            Next
                        ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                            ' Cleared here as in the OS branch, and restored after the items.
                            nota.DiscriminacaoServico = ""
                            Dim itemServAdd As ItemServicosAdicionais = New ItemServicosAdicionais()
                            For i = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                itemServAdd = nota.ListaItensServicosAdicionais.Item(i)
                                If dadosEmpresa.Unidade = "681" Or dadosEmpresa.Unidade = "708" Then
                                    If Convert.ToDouble(itemServAdd.ValorTotal) >= 0.01 Then
                                        .WriteStartElement("Item")
                                        .WriteElementString("DiscriminacaoServico", RetornaDiscriminacaoServico(nota, itemServAdd.Descricao, vUF))
                                        .WriteElementString("Quantidade", Format(itemServAdd.Quantidade, "0.0000").Replace(",", "."))
                                        .WriteElementString("ValorUnitario", Format(itemServAdd.ValorUnitario, "0.00").Replace(",", "."))
                                        ' Format returns strings, which are converted back to
                                        ' numbers and multiplied. The product is split on the
                                        ' comma, so the current culture must use a comma as the
                                        ' decimal separator. Decimals are rounded to two places:
                                        ' 1.5 × 2.33 = 3.495 gives "3.50".
                                        Dim vValor() As String = Split(Math.Round(CDec(Format(itemServAdd.Quantidade, "0.0000")) * CDec(Format(itemServAdd.ValorUnitario, "0.00")), 2, MidpointRounding.AwayFromZero), ",")
                                        If vValor.Length = 2 Then
                                            ' Only the first two decimal digits are kept after the
                                            ' comma is turned into a dot.
                                            vTOTAL_ITEM = vValor(0) & "." & Left(vValor(1), 2)
                                        Else
                                            vTOTAL_ITEM = vValor(0) & ".00"
                                        End If
                                        .WriteElementString("ValorTotal", vTOTAL_ITEM)
                                        .WriteElementString("Tributavel", "S")
                                        .WriteEndElement()
                                    End If
                                Else
                                    'Verificação específica para o municipio de Franca, que possuem na tela de transações descrição maior do que 80 caracteres.
                                    If dadosEmpresa.Unidade = "1803" Then
                                        ' Unit 1803 looks up the item text in the database only
                                        ' when the item has a service code. Items without one fall
                                        ' through to the standard item below.
                                        If Not String.IsNullOrEmpty(itemServAdd.CodServico) Then
                                            Dim vDescricaoWebFranca As String = String.Empty
                                            ' The query runs on the shared strConn2 connection
                                            ' inside vTRANSACAO. It finds the note's Planílha by
                                            ' note number and service code, then returns the texts
                                            ' for that service.
                                            Using scCommand = New Data.SqlClient.SqlCommand()
                                                scCommand.CommandText = "Select ST.CodServiço,ST.Texto
                                                    From ServiçosTextos ST
                                                    Inner Join ServiçosAdicionais SA On ST.CodServiço = SA.CodInterno
                                                    Inner Join NotasServiçosAdicionais NSA On NSA.CodServiço = SA.CodInterno
                                                    Where NSA.Planílha = (Select NFS.Planílha From NotasFiscaisSaída NFS inner join NotasServiçosAdicionais NSA on NSA.Planílha = NFS.Planílha Where NúmeroNota = @numeroNota and NSA.CodServiço = @codServico) And NSA.CodServiço = @codServico"
                                                scCommand.Parameters.AddWithValue("@numeroNota", nota.NumeroRps)
                                                scCommand.Parameters.AddWithValue("@codServico", itemServAdd.CodServico)
                                                scCommand.Connection = strConn2
                                                scCommand.Transaction = vTRANSACAO
                                                Using tabelaServicosTextos As New System.Data.DataTable()
                                                    tabelaServicosTextos.Load(scCommand.ExecuteReader)
                                                    ' One Item is written per returned text, each with
                                                    ' the same quantity and values. No rows means no
                                                    ' Item for this service.
                                                    For Each linha In tabelaServicosTextos.Rows
                                                        vDescricaoWebFranca = linha("Texto").ToString.Trim.ToUpper
                                                        'Cria o item como o codigo do serviço para o municipio de Franca apenas.
                                                        .WriteStartElement("Item")
                                                        .WriteElementString("DiscriminacaoServico", RetornaDiscriminacaoServico(nota, vDescricaoWebFranca, vUF))
                                                        .WriteElementString("Quantidade", Format(itemServAdd.Quantidade, "0.0000").Replace(",", "."))
                                                        .WriteElementString("ValorUnitario", Format(itemServAdd.ValorUnitario, "0.00").Replace(",", "."))
                                                        Dim vValorFranca() As String = Split(Math.Round(CDec(Format(itemServAdd.Quantidade, "0.0000")) * CDec(Format(itemServAdd.ValorUnitario, "0.00")), 2, MidpointRounding.AwayFromZero), ",")
                                                        If vValorFranca.Length = 2 Then
                                                            vTOTAL_ITEM = vValorFranca(0) & "." & Left(vValorFranca(1), 2)
                                                        Else
                                                            vTOTAL_ITEM = vValorFranca(0) & ".00"
                                                        End If
                                                        .WriteElementString("ValorTotal", vTOTAL_ITEM)
                                                        .WriteElementString("Tributavel", "S")
                                                        .WriteEndElement()
                                                    Next
                                                End Using
                                            End Using
                                            ' Skips the standard item so the service is not
                                            ' written a second time.
                                            Continue For
                                        End If
                                    End If

                                    ' Standard additional-service item, with the total recomputed
                                    ' and rounded like the branch above.
                                    .WriteStartElement("Item")
                                    .WriteElementString("DiscriminacaoServico", RetornaDiscriminacaoServico(nota, itemServAdd.Descricao, vUF))
                                    .WriteElementString("Quantidade", Format(itemServAdd.Quantidade, "0.0000").Replace(",", "."))
                                    .WriteElementString("ValorUnitario", Format(itemServAdd.ValorUnitario, "0.00").Replace(",", "."))
                                    Dim vValor() As String = Split(Math.Round(CDec(Format(itemServAdd.Quantidade, "0.0000")) * CDec(Format(itemServAdd.ValorUnitario, "0.00")), 2, MidpointRounding.AwayFromZero), ",")
                                    If vValor.Length = 2 Then
                                        vTOTAL_ITEM = vValor(0) & "." & Left(vValor(1), 2)
                                    Else
                                        vTOTAL_ITEM = vValor(0) & ".00"
                                    End If
                                    .WriteElementString("ValorTotal", vTOTAL_ITEM)
                                    .WriteElementString("Tributavel", "S")
                                    .WriteEndElement()
                                End If
                            Next
                        End If
                        ' Puts back the discrimination cleared for the item loop, so later reads
                        ' of the note see the original text.
                        nota.DiscriminacaoServico = vDISCRIMINACAO_ORIGINAL
                    Else
                        ' Without SeparaServicos, a single item carries the note's whole
                        ' discrimination and value.
                        .WriteStartElement("Item")
                        .WriteElementString("DiscriminacaoServico", RetornaDiscriminacaoServico(nota, nota.DiscriminacaoServico, vUF))
                        .WriteElementString("Quantidade", "1.0000")
                        .WriteElementString("ValorUnitario", Format(CDec(nota.ValorServicosDSF), "0.00").Replace(",", "."))
                        .WriteElementString("ValorTotal", Format(CDec(nota.ValorServicosDSF), "0.00").Replace(",", "."))
                        .WriteElementString("Tributavel", "S")
                        .WriteEndElement()
                    End If

                    ' Closes Itens. The next call closes this note's RPS.
                    .WriteEndElement()

                    .WriteEndElement()
                Next

                ' Closes the Lote element that holds all the RPS entries.
                .WriteFullEndElement()

                .Close()
            End With
        Catch ex As Exception
            ' The writer always exists here, because it was created before the Try.
            If xmlDocument IsNot Nothing Then
                xmlDocument.Close()
            End If

            finalizarSqlTransaction()

            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the path of the batch file, or an empty string if building it fails.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
        ' The file location comes from RetornaPathPorServico, using the shared batch number, note
        ' range, series and company values.
        Dim path = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

        Try
            ' Any file left at this path from an earlier run is deleted first.
            If (IO.File.Exists(path)) Then
                IO.File.Delete(path)
            End If

            ' If the batch file fails, no per-note files are produced.
            If MontarXml(listaNotas, path) = False Then
                Return String.Empty
            End If

            ' Each note is rebuilt alone, so its header shows QtdRPS 1 and only that note's
            ' totals. For example, RPS 45 with series 1 is written to TempDsfNew45_1.xml in the
            ' startup folder, stored with GravarXmlRps and then deleted.
            listaNotas.ForEach(Sub(x)
                                   Dim pathXml = $"{Application.StartupPath}\TempDsfNew{x.NumeroRps}_{x.SerieRps}.xml"

                                   MontarXml(New List(Of NotaDados) From {x},
                                             pathXml)

                                   GravarXmlRps(pathXml, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)

                                   File.Delete(pathXml)
                               End Sub)
        Catch ex As Exception
            ' Any other failure calls finalizarSqlTransaction, shows the message with this
            ' method's name, and returns an empty path.
            finalizarSqlTransaction()
            MsgBox(ex.Message & vbNewLine & "Método: GerarXml.", MsgBoxStyle.Critical, "Informação")

            path = String.Empty
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Builds an item description. For Campinas the text is only cut to 80 characters. Otherwise,
    ''' when tax transparency is on, an approximate-tax note is appended and the result is cut to
    ''' 250.
    ''' </summary>
    Private Shared Function RetornaDiscriminacaoServico(nfse As NotaDados, itemDescricao As String, cidadeEmpresa As String) As String
        If cidadeEmpresa.Equals("CAMPINAS", StringComparison.CurrentCultureIgnoreCase) Then
            Return Left(itemDescricao, 80)
        ElseIf nfse.usaTransparenciaImpostos = "1" Then
            ' With index type "0", the standard percentage is shown. Any other type shows the
            ' service percentage and cites IBPT.
            If nfse.tipoIndiceUtilizado = "0" Then
                Return Left(itemDescricao & " Valor aproximado dos tributos: R$ " & nfse.percentualPadrao.ToString, 250)
            Else
                Return Left(itemDescricao & " Valor aproximado dos tributos: R$ " & nfse.percentualServico.ToString & " Fonte IBPT", 250)
            End If
        Else
            Return Left(itemDescricao, 250)
        End If
    End Function

    ''' <summary>
    ''' Builds the RPS description. Campinas with tax transparency uses the service observations
    ''' plus an optional OS reference and the tax note, cut to 1500. Every other case uses the
    ''' discrimination.
    ''' </summary>
    Private Shared Function RetornaDescricaoRps(nfse As NotaDados, cidadeEmpresa As String) As String
        If (cidadeEmpresa.Equals("CAMPINAS", StringComparison.CurrentCultureIgnoreCase) AndAlso nfse.usaTransparenciaImpostos = "1") Then
            If nfse.tipoIndiceUtilizado = "0" Then
                Return Left(nfse.ObservacoesServico & If(String.IsNullOrWhiteSpace(nfse.NumeroOS), String.Empty, $" - REFERENTE OS: {nfse.NumeroOS}") & " - Valor aproximado dos tributos: R$ " & nfse.percentualPadrao.ToString, 1500)
            Else
                Return Left(nfse.ObservacoesServico & If(String.IsNullOrWhiteSpace(nfse.NumeroOS), String.Empty, $" - REFERENTE OS: {nfse.NumeroOS}") & " - Valor aproximado dos tributos: R$ " & nfse.percentualServico.ToString & " Fonte IBPT", 1500)
            End If
        Else
            ' The discrimination is cut to 250 characters before the OS reference is added, so the
            ' result can be longer than 250. For example, a 250-character text with OS 99 gets " -
            ' REFERENTE OS: 99" added after it.
            Return Left(nfse.DiscriminacaoServico, 250) & If(String.IsNullOrWhiteSpace(nfse.NumeroOS), String.Empty, $" - REFERENTE OS: {nfse.NumeroOS}")
        End If
    End Function


End Class
End Namespace
