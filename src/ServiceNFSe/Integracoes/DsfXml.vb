' Builds the batch-submission XML (ReqEnvioLoteRPS) for a list of notes and also stores a one-note
' copy of that XML for each RPS. GerarXml resolves the batch path and calls MontarXml once for the
' whole list. It then calls MontarXml again for each note on its own, writing to a temporary file
' that it hands to Funcoes.GravarXmlRps and then deletes. MontarXml writes a header with totals
' and the date range, then one RPS element per note with a SHA-1 signature, taker data, taxes,
' deductions and items. Both methods read shared settings from Funcoes.dadosEmpresa and
' Funcoes.dadosConfigurador, and on an exception both call Funcoes.finalizarSqlTransaction and
' show a message box.
Imports System.Text
Imports System.IO
Imports System.Math
Imports System.Xml
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Globalization
Imports ServiceNFSe.Util
Imports ServiceNFSe.InsideAPI
Imports ServiceNFSe.Models

Namespace Integracoes
    Public Class DsfXml

#Region "Gerar XML"

        ''' <summary>
        ''' Writes the XML for listaNotas to path and returns True, or returns False after any
        ''' exception. An empty list fails at First and ends in the Catch branch. Changes made to
        ''' the notes here (activity code, discrimination text) stay on the objects, so GerarXml's
        ''' later per-note pass sees them.
        ''' </summary>
        Private Shared Function MontarXml(ByVal listaNotas As List(Of NotaDados), ByVal path As String) As Boolean
            ' UTF8Encoding(False) writes no byte-order mark at the start of the file.
            Dim encoding As New UTF8Encoding(False)
            Dim file As New XmlTextWriter(path, encoding)
            file.Formatting = Formatting.Indented

            Try
                Dim dataInicio As String = ""
                Dim dataFim As String = ""
                Dim valorTotalServicos As String = ""
                Dim valorTotalDeducoes As String = ""

                ' Unit "377" turns on the forced activity code for CFOP 5908/6908 below. The
                ' Integer 1 or 0 converts to the Boolean True or False on the next line.
                Dim usarCNAE As Integer = If(Funcoes.dadosEmpresa.Unidade = "377", 1, 0)
                Dim deduzDedutivelINSSFixoZero As Boolean = usarCNAE

                ' dtInicio and dtFim come from the first and last list items, not from a minimum
                ' and maximum, so the list has to be in emission-date order for the range to be
                ' right.
                dataInicio = Format(CType(listaNotas.First.DataEmissao, DateTime), "yyyy-MM-dd")
                dataFim = Format(CType(listaNotas.Last.DataEmissao, DateTime), "yyyy-MM-dd")

                Dim totalServicos As Decimal = 0
                Dim totalDeducoes As Decimal = 0

                'Somatória do Valor Total de Serviços
                For Each nota As NotaDados In listaNotas
                    ' Each amount is rounded to two decimals before it is added, so the header
                    ' total equals the sum of the per-note values as printed.
                    totalServicos = totalServicos + CDec(nota.ValorServicos.ToString("F2"))
                    ' Deductions are the ISS deduction notes plus each federal tax whose Deduz
                    ' flag is set. Example: ISS deductions 100.00 and DeduzIR with ValorIR 15.00
                    ' give a total of 115.00; PIS 6.50 is left out when DeduzPIS is False.
                    totalDeducoes = totalDeducoes + CDec(nota.ValorTotalNotasDeducaoISS.ToString("F2"))
                    If nota.DeduzIR Then totalDeducoes += CDec(nota.ValorIR.ToString("F2"))
                    If nota.DeduzINSS Then totalDeducoes += CDec(nota.ValorINSS.ToString("F2"))
                    If nota.DeduzPIS Then totalDeducoes += CDec(nota.ValorPIS.ToString("F2"))
                    If nota.DeduzCOFINS Then totalDeducoes += CDec(nota.ValorCOFINS.ToString("F2"))
                    If nota.DeduzCSLL Then totalDeducoes += CDec(nota.ValorCSLL.ToString("F2"))
                Next

                ' Format uses the current culture and the pattern has no group separator, so a
                ' comma can only be the decimal mark. Under pt-BR, "1234,50" becomes "1234.50".
                valorTotalServicos = Format(totalServicos, "0.00").Replace(",", ".")
                valorTotalDeducoes = Format(totalDeducoes, "0.00").Replace(",", ".")

                file.WriteStartDocument()
                ' The ns1 prefix and its namespace declarations are written as a literal element
                ' name and literal xmlns attributes, not through the writer's namespace handling.
                file.WriteStartElement("ns1:ReqEnvioLoteRPS")
                file.WriteAttributeString("xmlns:ns1", "http://localhost:8080/WsNFe2/lote")
                file.WriteAttributeString("xmlns:tipos", "http://localhost:8080/WsNFe2/tp")
                file.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                file.WriteAttributeString("xsi:schemaLocation", "http://localhost:8080/WsNFe2/lote http://localhost:8080/WsNFe2/xsd/ReqEnvioLoteRPS.xsd")
                file.WriteStartElement("Cabecalho")
                file.WriteElementString("CodCidade", Funcoes.dadosEmpresa.CodigoSiafi)
                file.WriteElementString("CPFCNPJRemetente", Funcoes.dadosEmpresa.CNPJ)
                file.WriteElementString("RazaoSocialRemetente", Microsoft.VisualBasic.Left(Funcoes.dadosEmpresa.RazaoSocial, 120))
                file.WriteElementString("transacao", "true")
                file.WriteElementString("dtInicio", dataInicio)
                file.WriteElementString("dtFim", dataFim)
                ' QtdRPS is the list count, so a file built by the per-note pass in GerarXml
                ' reports 1.
                file.WriteElementString("QtdRPS", listaNotas.Count.ToString)
                file.WriteElementString("ValorTotalServicos", valorTotalServicos)
                file.WriteElementString("ValorTotalDeducoes", valorTotalDeducoes)
                file.WriteElementString("Versao", "1")
                file.WriteElementString("MetodoEnvio", "WS")
                file.WriteEndElement()
                file.WriteStartElement("Lote")
                file.WriteAttributeString("Id", "lote:1ABCDZ")

                For Each nota As NotaDados In listaNotas

                    ' For unit 377, notes with CFOP 5908 or 6908 get activity code "771100003".
                    ' The assignment changes the note object itself, so the code is used in the
                    ' signature, in CodigoAtividade and in every later build from the same note.
                    If deduzDedutivelINSSFixoZero AndAlso (nota.CFOP = "5908" Or nota.CFOP = "6908") Then
                        nota.CodigoTributacaoMunicipio = "" 'Usamos essa medida para gerar em branco e não entrar em exceção na classe de geração de TAG.
                        nota.CodigoTributacaoMunicipio = "771100003" 'Forçado conforme vide regra definida pela DSF, devem usar esse CNAE para todos os LB.
                    End If

                    Dim assinatura As String = ""
                    Dim deduzISSIncondicional As String = ""
                    Dim codigoSiafi As String = Funcoes.dadosEmpresa.CodigoSiafi
                    Dim cidade As String = Funcoes.dadosEmpresa.Cidade
                    Dim exigibilidadeISS As String = ""
                    ' TipoRecolhimento is "R" when the note deducts ISS and "A" otherwise. The
                    ' signature's incentive flag is taken from it further down: "A" gives "N", and
                    ' "R" gives "S".
                    If nota.DeduzISS Then
                        deduzISSIncondicional = "R" 'Apenas as deduções, e sempre devem ser enviadas!
                    Else
                        deduzISSIncondicional = "A" 'Serviço prestado sem dedução
                    End If
                    exigibilidadeISS = nota.ClienteNaturezaOperacao
                    Dim valorTotal As String = ""
                    Dim valorServicos As String = ""
                    Dim tomadorDocumento As String = nota.CnpjCpf
                    Dim codigoServico As String = ""
                    Dim anoMes As String = ""
                    Dim numeroRps As String = ""
                    Dim tipoRps As String = ""
                    Dim incentivador As String = ""
                    Dim dataEmissaoRps As String = ""
                    Dim tipoExigibilidadeISS As String = ""
                    Dim inscricaoEmpresa As String = ""

                    ' The next lines build the fixed-width fields of the signature string:
                    ' registration number (11, zero-padded), "NF" padded to 5, RPS number (12),
                    ' date yyyyMMdd, exigibility (2, space-padded), situation, flag, service value
                    ' (15), deduction value (15), activity code (10) and taker document.
                    inscricaoEmpresa = Funcoes.dadosEmpresa.IM.PadLeft(11, "0")
                    ' Val reads the leading number in NumeroRps, which drops leading zeros before
                    ' the value is padded again to 12 digits. Example: "0042" gives 42, which
                    ' gives "000000000042".
                    anoMes = Val(nota.NumeroRps).ToString().PadLeft(12, "0"c)
                    tipoRps = "NF   "
                    dataEmissaoRps = Format(CType(nota.DataEmissao, DateTime), "yyyyMMdd")
                    tipoExigibilidadeISS = exigibilidadeISS.PadRight(2, " "c)
                    incentivador = If(deduzISSIncondicional = "A", "N", "S")
                    ' The deduction total is formatted pt-BR with two decimals, then the
                    ' separators are stripped and it is zero-padded to 15. Example: 1234.5 gives
                    ' "1234,50", then "123450", then "000000000123450".
                    valorTotal = nota.ValorTotalNotasDeducaoISS.ToString("F2", Funcoes.CultureInfoBr).Replace(".", "").Replace(",", "").PadLeft(15, "0")

                    ' With SeparaServicos, the service value is the sum of item totals of at least
                    ' 0.01, minus the ISS deductions. Example: items 600, 400 and 0 with
                    ' deductions 100 give 900,00. An operation that contains neither OS, FatLote
                    ' nor FatAvulso leaves the string empty, and the padding below turns it into
                    ' fifteen zeros.
                    If Funcoes.dadosConfigurador.SeparaServicos Then
                        If nota.Operacao.Contains("OS") Then
                            valorServicos = ((From itemOS In nota.ListaItensOS
                                              Where CDbl(itemOS.ValorTotal) >= 0.01
                                              Select valorItem = itemOS.ValorTotal).Sum() - nota.ValorTotalNotasDeducaoISS).ToString("F2", Funcoes.CultureInfoBr)
                        ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                            valorServicos = ((From itemOS In nota.ListaItensServicosAdicionais
                                              Where CDbl(itemOS.ValorTotal) >= 0.01
                                              Select valorItem = itemOS.ValorTotal).Sum() - nota.ValorTotalNotasDeducaoISS).ToString("F2", Funcoes.CultureInfoBr)
                        End If
                    Else
                        ' Without SeparaServicos, ValorServicosDSF minus the ISS deductions is
                        ' used instead.
                        valorServicos = (nota.ValorServicosDSF - nota.ValorTotalNotasDeducaoISS).ToString("F2", Funcoes.CultureInfoBr)
                    End If

                    valorServicos = valorServicos.Replace(".", "").Replace(",", "").PadLeft(15, "0")
                    codigoServico = nota.CodigoTributacaoMunicipio.PadLeft(10, "0")
                    ' The document string holds a "Cpf" or "Cnpj" marker that is removed. Only a
                    ' CPF is zero-padded to 14; a CNPJ is taken as it is.
                    tomadorDocumento = If(nota.CnpjCpf.Contains("Cpf"), nota.CnpjCpf.Replace("Cpf", "").PadLeft(14, "0"), nota.CnpjCpf.Replace("Cnpj", ""))

                    ' Status "1" counts as a normal RPS ("N"); any other status is signed as
                    ' cancelled ("C"). The same rule feeds SituacaoRPS, so the two stay
                    ' consistent.
                    assinatura = inscricaoEmpresa & tipoRps & anoMes & dataEmissaoRps & tipoExigibilidadeISS & If(nota.Status = "1", "N", "C") & incentivador & valorServicos & valorTotal & codigoServico & (tomadorDocumento)
                    file.WriteStartElement("RPS")
                    ' The Id and NumeroRPS use Val, so they carry the number without leading
                    ' zeros, while the signature carries the padded form.
                    file.WriteAttributeString("Id", "rps:" & Val(nota.NumeroRps))
                    file.WriteElementString("Assinatura", Funcoes.GerarHashSHA1(assinatura))
                    file.WriteElementString("InscricaoMunicipalPrestador", Funcoes.dadosEmpresa.IM)
                    file.WriteElementString("RazaoSocialPrestador", Microsoft.VisualBasic.Left(Funcoes.dadosEmpresa.RazaoSocial, 120))
                    file.WriteElementString("TipoRPS", Funcoes.dadosConfigurador.TipoRps)
                    file.WriteElementString("SerieRPS", "NF")
                    file.WriteElementString("NumeroRPS", Val(nota.NumeroRps))
                    ' DataEmissaoRPS is written in the note's own string form, unlike the yyyyMMdd
                    ' form used in the signature.
                    file.WriteElementString("DataEmissaoRPS", nota.DataEmissao)
                    file.WriteElementString("SituacaoRPS", If(nota.Status = "1", "N", "C"))
                    file.WriteElementString("SeriePrestacao", "99")
                    file.WriteElementString("InscricaoMunicipalTomador", nota.ClienteInscricaoMunicipal)
                    ' A document with neither marker writes no CPFCNPJTomador element at all.
                    If nota.CnpjCpf.Contains("Cpf") Then
                        file.WriteElementString("CPFCNPJTomador", nota.CnpjCpf.Replace("Cpf", ""))
                    ElseIf nota.CnpjCpf.Contains("Cnpj") Then
                        file.WriteElementString("CPFCNPJTomador", nota.CnpjCpf.Replace("Cnpj", ""))
                    End If

                    file.WriteElementString("RazaoSocialTomador", Microsoft.VisualBasic.Left(nota.ClienteRazao, 120))

                    Dim tipoLogradouroTomador As String = "Rua"
                    ' Only the first three letters, upper-cased, decide the street type. "Rua" is
                    ' the default. An address shorter than three characters is checked as it is
                    ' and keeps the default unless it matches.
                    Dim inicioEndereco As String = Microsoft.VisualBasic.Left(nota.Endereco, 3).ToUpper
                    If inicioEndereco.Contains("AV") Then
                        tipoLogradouroTomador = "Avenida"
                    End If
                    If inicioEndereco.Contains("AV.") Then
                        tipoLogradouroTomador = "Avenida"
                    End If
                    ' The Rodovia checks run after the Avenida checks, so if both matched, the
                    ' later assignment would win.
                    If inicioEndereco.Contains("ROD") Then
                        tipoLogradouroTomador = "Rodovia"
                    End If
                    If inicioEndereco.Contains("ROD.") Then
                        tipoLogradouroTomador = "Rodovia"
                    End If

                    file.WriteElementString("TipoLogradouroTomador", Microsoft.VisualBasic.Left(tipoLogradouroTomador, 10))
                    file.WriteElementString("LogradouroTomador", Microsoft.VisualBasic.Left(nota.Endereco, 50))
                    ' The street number is sent unless the configuration says NaoEnviar.
                    If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        file.WriteElementString("NumeroEnderecoTomador", Microsoft.VisualBasic.Left(nota.EnderecoNumero, 9))
                    End If
                    If nota.ComplementoEndereco <> String.Empty Then file.WriteElementString("ComplementoEnderecoTomador", Microsoft.VisualBasic.Left(nota.ComplementoEndereco, 30))
                    file.WriteElementString("TipoBairroTomador", "Bairro")
                    ' The district name is cut to 10 characters, while the street name is cut to
                    ' 50 and the complement to 30.
                    file.WriteElementString("BairroTomador", Microsoft.VisualBasic.Left(nota.Bairro, 10))
                    file.WriteElementString("CidadeTomador", nota.ClienteCodigoSIAFI)
                    file.WriteElementString("CidadeTomadorDescricao", Microsoft.VisualBasic.Left(nota.Cidade, 50))

                    file.WriteElementString("CEPTomador", nota.Cep)
                    ' An empty e-mail is replaced by "-" so the element always has a value.
                    file.WriteElementString("EmailTomador", If(nota.ClienteEmailNotaDigital = String.Empty, "-", Microsoft.VisualBasic.Left(nota.ClienteEmailNotaDigital, 60)))
                    ' Service items 0702, 0704 and 0705 also get a construction registration of
                    ' nine zeros.
                    If nota.ItemListaServico = "0702" _
                    OrElse nota.ItemListaServico = "0704" _
                    OrElse nota.ItemListaServico = "0705" Then
                        file.WriteElementString("InscricaoMunicipalObra", "000000000")
                    End If
                    file.WriteElementString("CodigoAtividade", nota.CodigoTributacaoMunicipio)
                    file.WriteElementString("AliquotaAtividade", Dsf.ObtemAliquotaAtividade(nota))
                    file.WriteElementString("TipoRecolhimento", deduzISSIncondicional)
                    ' Unit 377 reports the taker's municipality as the place of service; all other
                    ' units report the company's own.
                    If Funcoes.dadosEmpresa.Unidade = "377" Then
                        file.WriteElementString("MunicipioPrestacao", nota.ClienteCodigoSIAFI)
                        file.WriteElementString("MunicipioPrestacaoDescricao", Microsoft.VisualBasic.Left(nota.ClienteCidade, 30))
                    Else
                        file.WriteElementString("MunicipioPrestacao", codigoSiafi)
                        file.WriteElementString("MunicipioPrestacaoDescricao", Microsoft.VisualBasic.Left(cidade, 30))
                    End If
                    file.WriteElementString("Operacao", Funcoes.dadosConfigurador.RegimeTributacao)
                    file.WriteElementString("Tributacao", exigibilidadeISS)                                      'Tipo de exigibilidade do ISS 
                    ' Federal tax values are written in invariant format with a dot, and only when
                    ' the matching Deduz flag is set. Otherwise the element holds "0.00", which
                    ' matches the header deduction sum.
                    file.WriteElementString("ValorPIS", If(nota.DeduzPIS = False, "0.00", nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture)))
                    file.WriteElementString("ValorCOFINS", If(nota.DeduzCOFINS = False, "0.00", nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture)))
                    file.WriteElementString("ValorINSS", If(nota.DeduzINSS = False, "0.00", nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture)))
                    file.WriteElementString("ValorIR", If(nota.DeduzIR = False, "0.00", nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture)))
                    file.WriteElementString("ValorCSLL", If(nota.DeduzCSLL = False, "0.00", nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture)))

                    ' Rates are written as percentages with four decimals whatever the deduct
                    ' flags are. Example: 0.0065 gives "0.6500".
                    file.WriteElementString("AliquotaPIS", (nota.AliquotaPIS * 100).ToString("F4", CultureInfo.InvariantCulture))
                    file.WriteElementString("AliquotaCOFINS", (nota.AliquotaCOFINS * 100).ToString("F4", CultureInfo.InvariantCulture))
                    file.WriteElementString("AliquotaINSS", (nota.AliquotaINSS * 100).ToString("F4", CultureInfo.InvariantCulture))
                    file.WriteElementString("AliquotaIR", (nota.AliquotaIRRF * 100).ToString("F4", CultureInfo.InvariantCulture))
                    file.WriteElementString("AliquotaCSLL", (nota.AliquotaCSLL * 100).ToString("F4", CultureInfo.InvariantCulture))

                    ' The normative-instruction text for the service item is appended to the
                    ' description, and the whole description is cut to 1500 characters.
                    Dim instrucaoNormativaRFBINSS As String = Dsf.RetornaInstrucaoNormativaRFBInss(nota.ItemListaServico)

                    If Funcoes.dadosConfigurador.EnviarServicoDescricaoItemNota Then
                        file.WriteElementString("DescricaoRPS", Microsoft.VisualBasic.Left(Funcoes.RetornaTextoNota(nota, True, True, True) & vbNewLine & instrucaoNormativaRFBINSS, 1500))
                    Else
                        file.WriteElementString("DescricaoRPS", Microsoft.VisualBasic.Left(nota.ObservacoesServico & vbNewLine & instrucaoNormativaRFBINSS, 1500)) ' Algumas cidades aceitam até de 1500 a 8000 caracteres
                    End If

                    ' A phone number is split only when it has exactly 10 characters: "0" plus the
                    ' first two digits form the area code, and the rest is the number. Example:
                    ' "1933334444" gives "019" and "33334444". Any other length sends empty
                    ' elements.
                    If Funcoes.dadosEmpresa.Telefone <> String.Empty And
                        Funcoes.dadosEmpresa.Telefone.Length = 10 Then

                        file.WriteElementString("DDDPrestador", "0" & Microsoft.VisualBasic.Left(Funcoes.dadosEmpresa.Telefone, 2))
                        file.WriteElementString("TelefonePrestador", Microsoft.VisualBasic.Mid(Funcoes.dadosEmpresa.Telefone, 3, Funcoes.dadosEmpresa.Telefone.Length))
                    Else
                        file.WriteElementString("DDDPrestador", "")
                        file.WriteElementString("TelefonePrestador", "")
                    End If

                    If nota.ClienteTelefone <> String.Empty And
                        nota.ClienteTelefone.Length = 10 Then

                        file.WriteElementString("DDDTomador", "0" & Microsoft.VisualBasic.Left(nota.ClienteTelefone, 2))
                        file.WriteElementString("TelefoneTomador", Microsoft.VisualBasic.Mid(nota.ClienteTelefone, 3, nota.ClienteTelefone.Length))
                    Else
                        file.WriteElementString("DDDTomador", "")
                        file.WriteElementString("TelefoneTomador", "")
                    End If

                    ' Status "2" adds a fixed cancellation reason.
                    If nota.Status = "2" Then
                        file.WriteElementString("MotCancelamento", "Inconsistência nos dados da nota.")
                    End If

                    ' Deducoes is always written, and it stays empty when the note has no
                    ' deduction list.
                    file.WriteStartElement("Deducoes")
                    If nota.ListaNotasDeducaoISS IsNot Nothing Then
                        For Each deducaoIss As NotaDeducaoISS In nota.ListaNotasDeducaoISS
                            file.WriteStartElement("Deducao")
                            file.WriteElementString("DeducaoPor", deducaoIss.DeducaoPor)

                            ' DeducaoPor 0 writes an empty TipoDeducao. For other values, a
                            ' TipoDeducao outside the two listed enum values writes no TipoDeducao
                            ' element.
                            If deducaoIss.DeducaoPor = 0 Then
                                file.WriteElementString("TipoDeducao", String.Empty)
                            Else
                                Select Case deducaoIss.TipoDeducao
                                    Case Enumeradores.TipoNotaDeducao.DespesasMateriais
                                        file.WriteElementString("TipoDeducao", "Despesas com Materiais")
                                    Case Enumeradores.TipoNotaDeducao.DespesasSubEmpreitada
                                        file.WriteElementString("TipoDeducao", "Despesas com Sub-empreitada")
                                End Select
                            End If

                            file.WriteElementString("CPFCNPJReferencia", deducaoIss.CPFCNPJReferencia)
                            file.WriteElementString("NumeroNFReferencia", deducaoIss.NumeroNFReferencia)
                            file.WriteElementString("ValorTotalReferencia", deducaoIss.ValorTotalReferencia.ToString("F2", CultureInfo.InvariantCulture))
                            file.WriteElementString("PercentualDeduzir", deducaoIss.PercentualDeduzir.ToString("F2", CultureInfo.InvariantCulture))
                            file.WriteElementString("ValorDeduzir", deducaoIss.ValorDeduzir.ToString("F2", CultureInfo.InvariantCulture))
                            file.WriteEndElement()
                        Next
                    End If
                    file.WriteEndElement()

                    file.WriteStartElement("Itens")
                    ' EnviarServicoDescricaoItemNota takes priority over SeparaServicos. It sends
                    ' one item with quantity 1 and ValorServicosDSF as both the unit value and the
                    ' total.
                    If Funcoes.dadosConfigurador.EnviarServicoDescricaoItemNota Then
                        file.WriteStartElement("Item")
                        file.WriteElementString("DiscriminacaoServico", nota.DescricaoCodServico)
                        file.WriteElementString("Quantidade", "1.0000")
                        file.WriteElementString("ValorUnitario", Format(CType(nota.ValorServicosDSF, Decimal), "0.00").Replace(",", "."))
                        file.WriteElementString("ValorTotal", Format(CType(nota.ValorServicosDSF, Decimal), "0.00").Replace(",", "."))
                        file.WriteElementString("Tributavel", "S")
                        file.WriteEndElement()
                    ElseIf Funcoes.dadosConfigurador.SeparaServicos Then
                        If nota.Operacao.Contains("OS") Then
                            ' Clearing DiscriminacaoServico changes the note object. Later builds
                            ' from the same note that take the single-item branch would find it
                            ' empty.
                            nota.DiscriminacaoServico = ""
                            Dim item As New ItemOS

                            ' Every OS item is written, including items under 0.01 that the
                            ' signature sum leaves out.
                            For i As Integer = 0 To nota.ListaItensOS.Count - 1
                                item = nota.ListaItensOS(i)

                                file.WriteStartElement("Item")

                                ' Tax-transparency text uses percentualPadrao when
                                ' tipoIndiceUtilizado is "0"; otherwise it uses percentualServico
                                ' with an " Fonte IBPT" suffix. The OS reference is added only
                                ' when NumeroOS is not blank, and the text is cut to 250
                                ' characters.
                                If nota.usaTransparenciaImpostos = "1" Then
                                    If nota.tipoIndiceUtilizado = "0" Then
                                        file.WriteElementString("DiscriminacaoServico", Left($"{item.Descricao}{If(String.IsNullOrWhiteSpace(nota.NumeroOS), String.Empty, $" - REFERENTE OS: {nota.NumeroOS}")}{" - Valor aproximado dos tributos: R$ " & nota.percentualPadrao.ToString}", 250))
                                    Else
                                        file.WriteElementString("DiscriminacaoServico", Left($"{item.Descricao}{If(String.IsNullOrWhiteSpace(nota.NumeroOS), String.Empty, $" - REFERENTE OS: {nota.NumeroOS}")}{" - Valor aproximado dos tributos: R$ " & nota.percentualServico.ToString & " Fonte IBPT"}", 250))
                                    End If
                                Else
                                    file.WriteElementString("DiscriminacaoServico", Left($"{item.Descricao}", 250))
                                End If

                                ' Quantity and unit value use four decimals and the total uses
                                ' two, with the culture's comma turned into a dot.
                                file.WriteElementString("Quantidade", Format(item.Quantidade, "0.0000").Replace(",", "."))
                                file.WriteElementString("ValorUnitario", Format(item.ValorUnitario, "0.0000").Replace(",", "."))
                                file.WriteElementString("ValorTotal", Format(item.ValorTotal, "0.00").Replace(",", "."))
                                file.WriteElementString("Tributavel", "S")
                                file.WriteEndElement()
                            Next
                        ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                            nota.DiscriminacaoServico = ""
                            Dim item As New ItemServicosAdicionais

                            For i As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                item = nota.ListaItensServicosAdicionais(i)

                                file.WriteStartElement("Item")

                                ' Same transparency rule as the OS items, but without an OS
                                ' reference.
                                If nota.usaTransparenciaImpostos = "1" Then
                                    If nota.tipoIndiceUtilizado = "0" Then
                                        file.WriteElementString("DiscriminacaoServico", Left($"{item.Descricao}{" Valor aproximado dos tributos: R$ " & nota.percentualPadrao.ToString}", 250))
                                    Else
                                        file.WriteElementString("DiscriminacaoServico", Left($"{item.Descricao}{" Valor aproximado dos tributos: R$ " & nota.percentualServico.ToString & " Fonte IBPT"}", 250))
                                    End If
                                Else
                                    file.WriteElementString("DiscriminacaoServico", Left($"{item.Descricao}", 250))
                                End If

                                file.WriteElementString("Quantidade", Format(item.Quantidade, "0.0000").Replace(",", "."))
                                file.WriteElementString("ValorUnitario", Format(item.ValorUnitario, "0.0000").Replace(",", "."))
                                file.WriteElementString("ValorTotal", Format(item.ValorTotal, "0.00").Replace(",", "."))
                                file.WriteElementString("Tributavel", "S")
                                file.WriteEndElement()
                            Next
                        End If
                    Else
                        ' With neither setting, one item with quantity 1 and the note's
                        ' ValorServicos carries the whole service.
                        file.WriteStartElement("Item")
                        If nota.usaTransparenciaImpostos = "1" Then
                            If nota.tipoIndiceUtilizado = "0" Then
                                file.WriteElementString("DiscriminacaoServico", Left(nota.DiscriminacaoServico & " Valor aproximado dos tributos: R$ " & nota.percentualPadrao.ToString, 250))
                            Else
                                file.WriteElementString("DiscriminacaoServico", Left(nota.DiscriminacaoServico & " Valor aproximado dos tributos: R$ " & nota.percentualServico.ToString & " Fonte IBPT", 250))
                            End If
                        Else
                            file.WriteElementString("DiscriminacaoServico", Left(nota.DiscriminacaoServico, 250))
                        End If
                        file.WriteElementString("Quantidade", "1.0000")
                        ' The value is rounded to two decimals, read back as a Decimal and shown
                        ' with four decimals and a dot, while ValorTotal keeps two.
                        file.WriteElementString("ValorUnitario", Format(CType(nota.ValorServicos.ToString("F2", Funcoes.CultureInfoBr), Decimal), "0.0000").Replace(",", "."))
                        file.WriteElementString("ValorTotal", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        file.WriteElementString("Tributavel", "S")
                        file.WriteEndElement()
                    End If
                    ' The first end closes Itens and the second closes the RPS. Lote stays open
                    ' across the loop.
                    file.WriteEndElement()
                    file.WriteEndElement()
                Next

                ' Closing the writer completes the elements still open (Lote and the root) and
                ' flushes the file.
                file.Close()
            Catch ex As Exception
                ' On failure the partly written file is closed and left at path, the SQL
                ' transaction is finalized, and the caller gets False.
                file.Close()
                Funcoes.finalizarSqlTransaction()
                MsgBox(Funcoes.GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Returns the path of the batch XML, or an empty string when MontarXml returns False or
        ''' any step throws.
        ''' </summary>
        Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
            Dim sFilePath As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)

            Try
                ' Any earlier batch file at the same path is removed before it is rebuilt.
                If File.Exists(sFilePath) Then File.Delete(sFilePath)

                'O arquivo pode acabar ficando 'grande' quando temos 20 ou +
                'notas para rodar na função lote, por isso, decidi trabalhar por
                'lotes no arquivo.
                If Not MontarXml(listaNotas, sFilePath) Then Return String.Empty

                ' Each note is built again on its own into a temporary file named after its RPS
                ' number and series, so the stored copy has a one-note header and totals.
                ' MontarXml's result is not checked here, and the file is deleted after
                ' Funcoes.GravarXmlRps has been given its path.
                listaNotas.ForEach(Sub(x)
                                       Dim pathRps As String = $"{Application.StartupPath}\TempDsfXml{x.NumeroRps}_{x.SerieRps}.xml"
                                       MontarXml(New List(Of NotaDados) From {x}, pathRps)

                                       Funcoes.GravarXmlRps(pathRps, Funcoes.dadosEmpresa.CodEmpresa, Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                       File.Delete(pathRps)
                                   End Sub)

            Catch ex As Exception
                ' An empty path tells the caller that generation or per-note storage failed, even
                ' if the batch file was already written.
                sFilePath = String.Empty
                Funcoes.finalizarSqlTransaction()
                MsgBox(Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return sFilePath
        End Function

#End Region

    End Class
End Namespace
