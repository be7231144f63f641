Imports System.IO
Imports System.Text
Imports System.Xml
Imports Inside.Service.Arquivos.Models
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes

    ''' <summary>
    ''' Shared-only builder and sender for one NFS-e integration. Each request method writes an XML
    ''' file at a path from RetornaPathPorServico and returns that path, or "" on a handled failure.
    ''' TransmitirServicos posts a signed file and saves the reply under PATH_Respostas, and
    ''' ProcessarRespostas turns that reply into a DataTable. The XML layout and the web-service
    ''' client are chosen only by dadosEmpresa.Cidade, through UtilizaLayout203 and the city Select
    ''' Case. Data comes from shared globals such as dadosEmpresa, dadosConfigurador and
    ''' vNUMEROLOTE, so they must already hold the current company's values.
    ''' </summary>
    Public Class Tiplan

        ''' <summary>
        ''' Writes the RPS lote in lista to path and returns True on success. For the 2.03 cities it
        ''' writes EnviarLoteRpsSincronoEnvio and rethrows any error wrapped in a new Exception. For
        ''' every other city it writes EnviarLoteRpsEnvio; on error it shows a message box, calls
        ''' finalizarSqlTransaction and returns False. The legacy branch also rewrites
        ''' item.DiscriminacaoServico in place, which is why GerarXml saves and restores the
        ''' original texts around its calls.
        ''' </summary>
        Private Shared Function MontarXml(ByVal lista As List(Of NotaDados), ByVal path As String) As Boolean
            If UtilizaLayout203() Then
                Dim xmlw As XmlTextWriter = Nothing
                Try

                    ' The writer is created inside the Try, so a failure opening path is also
                    ' caught and rethrown with the wrapped message below.
                    xmlw = New XmlTextWriter(path, Encoding.UTF8)
                    Using xmlw
                        With xmlw
                            .Formatting = Formatting.Indented
                            .WriteStartDocument()

                            .WriteStartElement("EnviarLoteRpsSincronoEnvio")
                            .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")

                            .WriteStartElement("LoteRps")
                            ' The lote number is used as stored, between "Id" and "LOTE": lote 15
                            ' gives "Id15LOTE". The legacy branch converts it to Integer and gives
                            ' "Id15".
                            .WriteAttributeString("Id", String.Format("Id{0}LOTE", vNUMEROLOTE))
                            .WriteAttributeString("versao", "2.03")

                            ' The CNPJ and IM come from the shared dadosEmpresa, so every lote
                            ' carries the currently loaded company, whatever the notes contain.
                            .WriteElementString("NumeroLote", vNUMEROLOTE)
                            .WriteStartElement("CpfCnpj")
                            .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                            .WriteEndElement()
                            .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                            ' QuantidadeRps is the list count, matching the number of Rps elements
                            ' the loop writes; an empty list gives 0 and an empty ListaRps.
                            .WriteElementString("QuantidadeRps", lista.Count.ToString)
                            .WriteStartElement("ListaRps")
                            For Each item In lista
                                ' Decided before any element of this RPS is written; it only gates
                                ' the Aliquota element inside Valores further down.
                                Dim add As Boolean = PadraoAbrasf.InformarAliquotaISS(item)

                                ' Two nested elements are both named Rps. The outer one wraps
                                ' InfDeclaracaoPrestacaoServico. The inner one, opened just after,
                                ' holds IdentificacaoRps, DataEmissao and Status and is closed
                                ' before Competencia.
                                .WriteStartElement("Rps")
                                .WriteStartElement("InfDeclaracaoPrestacaoServico")
                                ' Number and series are joined with no separator: RPS 123, series
                                ' "A" gives "Id123A", while the inner Rps below gets "Id123".
                                .WriteAttributeString("Id", "Id" & item.NumeroRps & item.SerieRps)

                                .WriteStartElement("Rps")
                                .WriteAttributeString("Id", "Id" & item.NumeroRps)
                                .WriteStartElement("IdentificacaoRps")
                                .WriteElementString("Numero", item.NumeroRps)
                                .WriteElementString("Serie", item.SerieRps)
                                .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                                .WriteEndElement()

                                ' DataEmissao goes through CDate, so it must be a date or text the
                                ' current culture can parse; a failure here ends the whole lote
                                ' through the Catch.
                                .WriteElementString("DataEmissao", CDate(item.DataEmissao).ToString("yyyy-MM-dd"))
                                .WriteElementString("Status", 1)
                                .WriteEndElement()

                                ' Competencia repeats the emission date in the same yyyy-MM-dd
                                ' form.
                                .WriteElementString("Competencia", CDate(item.DataEmissao).ToString("yyyy-MM-dd"))

                                .WriteStartElement("Servico")
                                .WriteStartElement("Valores")
                                ' Amounts use InvariantCulture with two decimals so the separator
                                ' is a dot on any machine: 1234.5 becomes "1234.50".
                                .WriteElementString("ValorServicos", item.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("ValorDeducoes", "0.00")
                                ' Each federal retention is reported only when its Deduz flag is
                                ' True; otherwise the literal 0 is formatted, giving "0.00".
                                .WriteElementString("ValorPis", If(item.DeduzPIS = True, item.ValorPIS, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("ValorCofins", If(item.DeduzCOFINS = True, item.ValorCOFINS, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("ValorInss", If(item.DeduzINSS = True, item.ValorINSS, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("ValorIr", If(item.DeduzIR = True, item.ValorIR, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("ValorCsll", If(item.DeduzCSLL = True, item.ValorCSLL, 0).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("OutrasRetencoes", item.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                                ' The incidence municipality falls back to the invoice IBGE code
                                ' when IbgeIncidenciaIss is blank; it is worked out again the same
                                ' way before MunicipioIncidencia.
                                Dim ibgeMunicipio As String = If(Not String.IsNullOrWhiteSpace(item.IbgeIncidenciaIss), item.IbgeIncidenciaIss, item.IbgeNotaFiscal)
                                ' ValorIss is written for natureza "1" or "6". For "7" it is
                                ' written only when the incidence municipality differs from the
                                ' company's IBGE code, and it is left out for any other natureza.
                                ' Equals throws if ClienteNaturezaOperacao is Nothing.
                                If item.ClienteNaturezaOperacao.Equals("1") OrElse item.ClienteNaturezaOperacao.Equals("6") OrElse (item.ClienteNaturezaOperacao.Equals("7") AndAlso Not dadosEmpresa.IBGE = ibgeMunicipio) Then
                                    .WriteElementString("ValorIss", item.ValorISS.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))
                                End If
                                If add Then
                                    ' AliquotaISS is multiplied by 100 here, so 0.05 is sent as
                                    ' "5.00". The legacy branch sends the same field unscaled with
                                    ' four decimals ("0.0500").
                                    .WriteElementString("Aliquota", (item.AliquotaISS * 100).ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                End If

                                .WriteElementString("DescontoIncondicionado", "0.00")
                                .WriteElementString("DescontoCondicionado", "0.00")
                                .WriteEndElement()

                                ' "1" marks ISS retained and "2" not retained, taken only from
                                ' DeduzISS.
                                .WriteElementString("IssRetido", If(item.DeduzISS = True, "1", "2"))
                                ' ResponsavelRetencao appears only together with IssRetido "1".
                                If item.DeduzISS = True Then .WriteElementString("ResponsavelRetencao", "1")

                                Dim strItemListaServico As String = item.ItemListaServico
                                ' A dot is put after the second character: "1401" becomes "14.01".
                                ' Insert needs at least two characters, so a shorter code raises
                                ' and the Catch rethrows it.
                                strItemListaServico = strItemListaServico.Insert(2, ".")

                                If dadosEmpresa.Cidade.Equals("ANGRA DOS REIS") Then
                                    .WriteElementString("ItemListaServico", strItemListaServico)
                                Else
                                    ' Outside that city, a leading zero is dropped through CInt
                                    ' before the dot goes after the first digit: "0107" becomes
                                    ' 107 and then "1.07". Codes without a leading zero keep the
                                    ' two-digit form built above.
                                    If item.ItemListaServico.StartsWith("0") Then
                                        Dim aux As Integer = CInt(item.ItemListaServico)
                                        strItemListaServico = aux.ToString.Insert(1, ".")
                                    End If
                                    .WriteElementString("ItemListaServico", strItemListaServico)
                                End If

                                ' CNAE and municipal tax code are optional and left out when blank
                                ' rather than sent empty.
                                If Not String.IsNullOrWhiteSpace(item.CodigoCnae) Then .WriteElementString("CodigoCnae", item.CodigoCnae)
                                If Not String.IsNullOrWhiteSpace(item.CodigoTributacaoMunicipio) Then .WriteElementString("CodigoTributacaoMunicipio", item.CodigoTributacaoMunicipio)
                                ' The text comes from RetornaTextoNota rather than
                                ' DiscriminacaoServico and is cut to 2000 characters.
                                .WriteElementString("Discriminacao", Left(RetornaTextoNota(item, True, True, True), 2000))
                                ' Falls back to IbgeClienteDadosGerais when IbgePrestacaoServico
                                ' is blank; the legacy branch falls back to IbgeNotaFiscal
                                ' instead.
                                .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(item.IbgePrestacaoServico), item.IbgePrestacaoServico, item.IbgeClienteDadosGerais))

                                ' The country code is added only for natureza "4".
                                If item.ClienteNaturezaOperacao = "4" Then .WriteElementString("CodigoPais", "1058")

                                ' The natureza value is passed through unchanged, so the same code
                                ' drives ExigibilidadeISS and the ValorIss and MunicipioIncidencia
                                ' conditions.
                                .WriteElementString("ExigibilidadeISS", item.ClienteNaturezaOperacao)
                                ' MunicipioIncidencia is sent for naturezas "1", "6" and "7"
                                ' whether or not it differs from the company's IBGE code, unlike
                                ' the ValorIss test above.
                                If item.ClienteNaturezaOperacao.Equals("1") OrElse item.ClienteNaturezaOperacao.Equals("6") OrElse item.ClienteNaturezaOperacao.Equals("7") Then
                                    ibgeMunicipio = If(Not String.IsNullOrWhiteSpace(item.IbgeIncidenciaIss), item.IbgeIncidenciaIss, item.IbgeNotaFiscal)
                                    .WriteElementString("MunicipioIncidencia", ibgeMunicipio)
                                End If
                                .WriteEndElement()

                                .WriteStartElement("Prestador")
                                .WriteStartElement("CpfCnpj")
                                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                                .WriteEndElement()
                                ' Here the IM is left out when blank, while the lote header above
                                ' writes it even when empty.
                                If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                                .WriteEndElement()

                                .WriteStartElement("Tomador")
                                .WriteStartElement("IdentificacaoTomador")
                                .WriteStartElement("CpfCnpj")
                                ' CnpjCpf carries a "Cnpj" or "Cpf" marker. The element is Cnpj
                                ' when "Cnpj" appears and Cpf otherwise, and both markers are
                                ' removed from the value, so "Cpf123" gives a Cpf element with
                                ' 123. An unmarked value becomes Cpf here but Cnpj in the legacy
                                ' branch.
                                .WriteElementString(If(item.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), item.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                                .WriteEndElement()
                                If Not String.IsNullOrWhiteSpace(item.ClienteInscricaoMunicipal) Then .WriteElementString("InscricaoMunicipal", item.ClienteInscricaoMunicipal)
                                .WriteEndElement()
                                ' Tomador texts are cut to each field's limit (150 for the name,
                                ' 125 for the street, 60 for complement and district) before
                                ' removerCaracteresEspeciais runs on them.
                                .WriteElementString("RazaoSocial", removerCaracteresEspeciais(Left(item.ClienteRazao, 150)))
                                .WriteStartElement("Endereco")
                                .WriteElementString("Endereco", removerCaracteresEspeciais(Left(item.Endereco, 125)))
                                ' Numero is omitted only when FormaEnvioNumeroEndereco is
                                ' NaoEnviar; when sent it is cut to 10 characters but not cleaned.
                                If Not dadosConfigurador.FormaEnvioNumeroEndereco = Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", Left(item.EnderecoNumero.ToString, 10))
                                If Not String.IsNullOrWhiteSpace(item.ComplementoEndereco) Then .WriteElementString("Complemento", removerCaracteresEspeciais(Left(item.ComplementoEndereco, 60)))
                                .WriteElementString("Bairro", removerCaracteresEspeciais(Left(item.Bairro, 60)))
                                ' The tomador address uses the invoice IBGE code, not the service
                                ' or incidence code chosen above.
                                .WriteElementString("CodigoMunicipio", item.IbgeNotaFiscal)
                                .WriteElementString("Uf", item.Estado)
                                .WriteElementString("Cep", item.Cep)
                                .WriteEndElement()

                                ' Contato is written only when a phone or e-mail is present, so no
                                ' empty Contato element appears.
                                If Not String.IsNullOrWhiteSpace(item.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(item.ClienteEmailNotaDigital) Then

                                    .WriteStartElement("Contato")
                                    If Not String.IsNullOrWhiteSpace(item.ClienteTelefone) Then .WriteElementString("Telefone", item.ClienteTelefone)
                                    ' Only the first address of a semicolon-separated list is
                                    ' sent, cut to 80 characters.
                                    If Not String.IsNullOrWhiteSpace(item.ClienteEmailNotaDigital) Then .WriteElementString("Email", Left(item.ClienteEmailNotaDigital.Split(";").First, 80))
                                    .WriteEndElement()
                                End If

                                .WriteEndElement()

                                ' Left out when the regime is empty or "0".
                                If Not String.IsNullOrEmpty(dadosConfigurador.RegimeTributacao) AndAlso Not (dadosConfigurador.RegimeTributacao = "0") Then .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao.ToString)
                                .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples = True, "1", "2"))

                                ' Both flags map True to "1" and anything else to "2", the same
                                ' convention as IssRetido.
                                .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal = True, "1", "2"))
                                ' Closes InfDeclaracaoPrestacaoServico, then the outer Rps opened
                                ' at the top of the loop.
                                .WriteEndElement()
                                .WriteEndElement()
                            Next
                            ' Closes ListaRps, LoteRps and the root element, in that order.
                            .WriteEndElement()
                            .WriteEndElement()
                            .WriteEndElement()

                            .WriteEndDocument()
                        End With
                    End Using
                Catch ex As Exception
                    ' Any failure is rethrown carrying a function label, the original message and
                    ' its source; GerarXml's Catch then shows it in a message box.
                    Throw New Exception($"{Environment.NewLine}Function: GerarXmlEnvioLoteRpsV203.{Environment.NewLine}Message: {ex.Message}{Environment.NewLine}Source: {ex.Source}")
                Finally
                    ' Runs after the Using has already disposed the writer, and also covers a
                    ' failure before the Using was entered.
                    If xmlw IsNot Nothing Then xmlw.Close()
                End Try

                ' Reached only when nothing was thrown, so this branch never returns False.
                Return True
            Else

                ' Created outside the Try, so a failure opening path reaches the caller instead of
                ' the message box below.
                Dim xmlw = New XmlTextWriter(path, New UTF8Encoding())

                Try
                    With xmlw
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        ' The namespace is passed to WriteStartElement here instead of being
                        ' written as an attribute, and the root name differs from the 2.03 layout.
                        .WriteStartElement("EnviarLoteRpsEnvio", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")
                        .WriteStartElement("LoteRps")
                        ' CInt drops leading zeros when the lote is held as text: "007" gives
                        ' "Id7".
                        .WriteAttributeString("Id", $"Id{CInt(vNUMEROLOTE)}")
                        .WriteElementString("NumeroLote", vNUMEROLOTE)
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        ' The header carries Cnpj directly, without the CpfCnpj wrapper used in
                        ' the 2.03 layout.
                        .WriteElementString("QuantidadeRps", lista.Count.ToString)
                        .WriteStartElement("ListaRps")

                        For Each item In lista
                            With xmlw
                                .WriteStartElement("Rps")
                                .WriteStartElement("InfRps")
                                ' Number and series are joined with an underscore: RPS 123, series
                                ' "A" gives "Id123_A".
                                .WriteAttributeString("Id", $"Id{item.NumeroRps}_{item.SerieRps}")

                                .WriteStartElement("IdentificacaoRps")
                                .WriteElementString("Numero", item.NumeroRps)
                                .WriteElementString("Serie", item.SerieRps)
                                .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                                .WriteEndElement()

                                ' DataEmissao is written exactly as stored, without the CDate
                                ' formatting used in the 2.03 branch.
                                .WriteElementString("DataEmissao", item.DataEmissao)
                                .WriteElementString("NaturezaOperacao", item.ClienteNaturezaOperacao)
                                ' Only "0" suppresses the element here; an empty RegimeTributacao
                                ' still yields an empty RegimeEspecialTributacao.
                                If Not dadosConfigurador.RegimeTributacao = "0" Then .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)

                                .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples = True, "1", "2"))
                                .WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal = True, "1", "2"))

                                ' Valores informados

                                .WriteElementString("Status", item.Status)

                                .WriteStartElement("Servico")
                                .WriteStartElement("Valores")
                                ' Same InvariantCulture F2 rule as the 2.03 branch, so amounts
                                ' always use a dot.
                                .WriteElementString("ValorServicos", item.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                .WriteElementString("ValorDeducoes", "0.00")

                                ' Retentions not flagged for deduction are sent as the literal
                                ' "0.00"; flagged ones are formatted F2.
                                .WriteElementString("ValorPis", If(item.DeduzPIS = True, item.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                                .WriteElementString("ValorCofins", If(item.DeduzCOFINS = True, item.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                                .WriteElementString("ValorInss", If(item.DeduzINSS = True, item.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                                .WriteElementString("ValorIr", If(item.DeduzIR = True, item.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                                .WriteElementString("ValorCsll", If(item.DeduzCSLL = True, item.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))

                                .WriteElementString("IssRetido", If(item.DeduzISS = True, "1", "2"))
                                .WriteElementString("ValorIss", item.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                                ' ValorIss is sent unconditionally in this layout; ValorIssRetido
                                ' repeats it when ISS is retained and is "0.00" otherwise.
                                .WriteElementString("ValorIssRetido", If(item.DeduzISS = True, item.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))

                                .WriteElementString("OutrasRetencoes", item.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                                ' BaseCalculo comes straight from BaseISS; it is not derived from
                                ' the values above.
                                .WriteElementString("BaseCalculo", item.BaseISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                                ' For a Simples Nacional company, Aliquota is sent only with
                                ' retained ISS. Otherwise it is left out for naturezas "3" and
                                ' "4". Values are F4 and not scaled: 0.05 gives "0.0500".
                                If dadosEmpresa.OptanteSimples Then
                                    If item.DeduzISS Then .WriteElementString("Aliquota", item.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture))
                                Else
                                    If (Not item.ClienteNaturezaOperacao = "3") AndAlso (Not item.ClienteNaturezaOperacao = "4") Then .WriteElementString("Aliquota", item.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture))
                                End If

                                .WriteElementString("DescontoIncondicionado", "0.00")
                                .WriteElementString("DescontoCondicionado", "0.00")

                                .WriteEndElement() ' Valores

                                ' Rodapé
                                .WriteElementString("ItemListaServico", item.ItemListaServico)
                                ' Optional codes follow the same blank-means-omit rule as the 2.03
                                ' branch.
                                If Not String.IsNullOrWhiteSpace(item.CodigoCnae) Then .WriteElementString("CodigoCnae", item.CodigoCnae)
                                If Not String.IsNullOrWhiteSpace(item.CodigoTributacaoMunicipio) Then .WriteElementString("CodigoTributacaoMunicipio", item.CodigoTributacaoMunicipio)

                                ''verifica se separa ou nao por linha de servico
                                If dadosConfigurador.SeparaServicos = True Then
                                    ''Se for ordem de servico do retorno a lista de servicos e produtos
                                    If item.Operacao.Contains("OS") Then
                                        ' For OS notes the description is rebuilt from scratch
                                        ' from ListaItensOS, one "description - R$ value" line per
                                        ' item, each ending in the #BR# marker. This overwrites
                                        ' the note object's own field.
                                        item.DiscriminacaoServico = ""
                                        Dim itemOs As New ItemOS
                                        For i As Integer = 0 To item.ListaItensOS.Count - 1
                                            itemOs = item.ListaItensOS.Item(i)

                                            ' Format with "0.00" follows the current culture,
                                            ' unlike the InvariantCulture amounts: 10.5 gives
                                            ' "10.50" or "10,50" depending on the machine.
                                            item.DiscriminacaoServico &= itemOs.Descricao & " - " & "R$ " & Format(itemOs.ValorTotal, "0.00") & "#BR#"
                                        Next

                                    ElseIf (item.Operacao.Contains("FatLote") Or item.Operacao.Contains("FatAvulso")) Then
                                        ' Lote and avulso billing rebuild the text from
                                        ' ListaItensServicosAdicionais instead, again clearing it
                                        ' first.
                                        item.DiscriminacaoServico = ""

                                        Dim itemServicoAdicional As New ItemServicosAdicionais

                                        For i As Integer = 0 To item.ListaItensServicosAdicionais.Count - 1
                                            itemServicoAdicional = item.ListaItensServicosAdicionais.Item(i)

                                            ' With exactly one item, only its description is
                                            ' written. With two or more, each line also gets "R$:
                                            ' " and the unit value, e.g. "X - R$: 5.00#BR#".
                                            If (item.ListaItensServicosAdicionais.Count - 1) = 0 Then
                                                item.DiscriminacaoServico &= itemServicoAdicional.Descricao & "#BR#"
                                            Else
                                                item.DiscriminacaoServico &= itemServicoAdicional.Descricao & " - " & "R$: " & Format(itemServicoAdicional.ValorUnitario, "0.00") & "#BR#"
                                            End If
                                        Next
                                    End If
                                End If

                                ' And does not short-circuit, so both conditions are evaluated.
                                ' After a rebuild the text already ends in #BR#, so the due date
                                ' is appended directly; otherwise a #BR# is put before it.
                                If dadosConfigurador.ExibeVencimentoNota And Not item.DataVencimento = String.Empty Then
                                    If dadosConfigurador.SeparaServicos = True Then
                                        item.DiscriminacaoServico &= "Vencimento: " & item.DataVencimento
                                    Else
                                        item.DiscriminacaoServico &= "#BR#Vencimento: " & item.DataVencimento
                                    End If
                                End If
                                ' One trailing #BR# (4 characters) is removed: "A#BR#B#BR#"
                                ' becomes "A#BR#B".
                                If item.DiscriminacaoServico.EndsWith("#BR#") = True Then
                                    item.DiscriminacaoServico = Mid(item.DiscriminacaoServico, 1, item.DiscriminacaoServico.Length - 4)
                                Else
                                    item.DiscriminacaoServico = item.DiscriminacaoServico
                                End If


                                'verifica se utiliza transparencia de imposto
                                If item.usaTransparenciaImpostos = "1" Then 'utiliza transparencia de impostos
                                    ' With transparency on, "0" selects the percentualPadrao
                                    ' figure and any other value selects percentualServico with an
                                    ' IBPT source note. The suffix is added before the
                                    ' 2000-character cut, so a long description can truncate it.
                                    ' Only the description passes through
                                    ' removerCaracteresEspeciais.
                                    If item.tipoIndiceUtilizado = "0" Then
                                        'PADRAO
                                        .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(item.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & item.percentualPadrao.ToString, 2000))
                                    Else
                                        'IBPT
                                        .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(item.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & item.percentualServico.ToString & " Fonte IBPT", 2000))
                                    End If
                                Else
                                    'nao utiliza transparencia de impostos
                                    .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(item.DiscriminacaoServico), 2000))
                                End If

                                ' Falls back to the invoice IBGE code when IbgePrestacaoServico is
                                ' blank.
                                .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(item.IbgePrestacaoServico), item.IbgePrestacaoServico, item.IbgeNotaFiscal))

                                .WriteEndElement() ' Servico

                                ' Dados Prestador
                                .WriteStartElement("Prestador")
                                ' This layout puts Cnpj directly under Prestador, with no CpfCnpj
                                ' wrapper, and writes the IM even when empty.
                                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                                .WriteEndElement() ' Prestador

                                ' Dados Tomador
                                .WriteStartElement("Tomador")
                                .WriteStartElement("IdentificacaoTomador")
                                .WriteStartElement("CpfCnpj")
                                ' Here "Cpf" is tested first and anything else is treated as Cnpj,
                                ' so an unmarked value becomes a Cnpj element.
                                If item.CnpjCpf.Contains("Cpf") Then
                                    .WriteElementString("Cpf", item.CnpjCpf.Replace("Cpf", ""))
                                Else
                                    .WriteElementString("Cnpj", item.CnpjCpf.Replace("Cnpj", ""))
                                End If
                                .WriteEndElement() 'CpfCnpj
                                ' InscricaoMunicipal is added only when non-empty.
                                If Not item.ClienteInscricaoMunicipal = String.Empty Then .WriteElementString("InscricaoMunicipal", item.ClienteInscricaoMunicipal)
                                .WriteEndElement() 'IdentificacaoTomador
                                ' Name and address fields in this branch are sent as stored, with
                                ' no length cut applied here.
                                .WriteElementString("RazaoSocial", item.ClienteRazao)
                                .WriteStartElement("Endereco")
                                .WriteElementString("Endereco", item.Endereco)
                                If Not dadosConfigurador.FormaEnvioNumeroEndereco = Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", item.EnderecoNumero)
                                If Not item.ComplementoEndereco = String.Empty Then .WriteElementString("Complemento", item.ComplementoEndereco)
                                .WriteElementString("Bairro", item.Bairro)
                                ' The tomador address uses the invoice IBGE code, as in the 2.03
                                ' branch.
                                .WriteElementString("CodigoMunicipio", item.IbgeNotaFiscal)
                                .WriteElementString("Uf", item.Estado)
                                .WriteElementString("Cep", item.Cep)
                                .WriteEndElement() ' Endereco

                                ' Or evaluates both sides. Contato appears only when phone or
                                ' e-mail is non-empty, and the e-mail text is sent whole, list
                                ' separators included.
                                If Not item.ClienteTelefone = String.Empty Or Not item.ClienteEmailNotaDigital = String.Empty Then
                                    .WriteStartElement("Contato")
                                    If Not item.ClienteTelefone = String.Empty Then .WriteElementString("Telefone", item.ClienteTelefone)
                                    If Not item.ClienteEmailNotaDigital = String.Empty Then .WriteElementString("Email", item.ClienteEmailNotaDigital)
                                    .WriteEndElement() 'Contato
                                End If

                                .WriteEndElement() ' Tomador

                                ' Fechando ultimas tags
                                .WriteEndElement() ' InfRps
                                .WriteEndElement() ' Rps
                            End With
                        Next
                        ' WriteFullEndElement writes an explicit closing ListaRps tag even when
                        ' the list is empty, instead of a self-closing one.
                        .WriteFullEndElement() ' ListaRps
                    End With
                    ' Closing releases the file so it can be read or deleted afterwards.
                    xmlw.Close()
                Catch ex As Exception
                    ' On failure the file is closed, finalizarSqlTransaction runs and False is
                    ' returned, which makes GerarXml return an empty string.
                    xmlw.Close()
                    finalizarSqlTransaction()
                    MsgBox(ex.Message & vbNewLine & "Método: MontarXml.", vbCritical, "Informação")
                    Return False
                End Try

                Return True
            End If

        End Function
        ''' <summary>
        ''' Builds the lote file for listaNotas and returns its path, then stores a one-note XML per
        ''' RPS through GravarXmlRps. The path comes from RetornaPathPorServico using the shared
        ''' lote, note range, series and company globals. An empty string means MontarXml returned
        ''' False. An exception from MontarXml's 2.03 branch or from the per-note loop is shown in a
        ''' message box, and the path is still returned.
        ''' </summary>
        Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
            'VERIFICA PATH DO ARQUIVO
            '-------------------------------------------------
            Dim path = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
            Try
                ' Any earlier file at the path is removed first; an error here lands in the Catch,
                ' which shows it and still returns the path.
                If File.Exists(path) Then File.Delete(path)

                ' Every note's description is captured before MontarXml because the legacy branch
                ' rewrites DiscriminacaoServico in place. Without restoring it, each one-note pass
                ' would append "Vencimento:" again to text that already has it.
                Dim descricoesOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)
                If Not MontarXml(listaNotas, path) Then Return String.Empty

                listaNotas.ForEach(Sub(x)
                                       ' A temporary file per note in the application folder,
                                       ' named by number and series, e.g. TempTiplan123_A.xml; it
                                       ' is deleted once GravarXmlRps has stored it.
                                       Dim pathTmp = $"{Application.StartupPath}\TempTiplan{x.NumeroRps}_{x.SerieRps}.xml"
                                       'monta o novo xml apenas para a nota corrente
                                       x.DiscriminacaoServico = descricoesOriginais(listaNotas.IndexOf(x))
                                       ' The same builder with a one-item list, so the per-note
                                       ' XML has the same layout with QuantidadeRps 1.
                                       MontarXml(New List(Of NotaDados) From {x}, pathTmp)
                                       ' CInt and CDec need a numeric company code, lote and RPS
                                       ' number. A non-numeric value throws and ends the loop
                                       ' through the Catch.
                                       GravarXmlRps(pathTmp, CInt(dadosEmpresa.CodEmpresa), CDec(vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                                       File.Delete(pathTmp)
                                   End Sub)
            Catch ex As Exception
                finalizarSqlTransaction()
                MsgBox(ex.Message & vbNewLine & "Método: GerarXml.", vbCritical, "Informação")
            End Try

            Return path
        End Function
        ''' <summary>
        ''' Writes the lote-status query and returns its path, or "" when the company has no IM or
        ''' writing fails. There is no 2.03 branch, so every city gets the
        ''' ConsultarSituacaoLoteRpsEnvio document. The old file is not deleted first; the writer
        ''' creates or overwrites it.
        ''' </summary>
        Public Shared Function ConsultarSituacaoLoteRps(ByVal codEmpresa As Integer, ByVal numeroLote As String, ByVal protocolo As String) As String
            ' New Integer() passes 0 for both note-range arguments.
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarSituacao, False, numeroLote, New Integer(), New Integer(), vSERIE, codEmpresa, "", False)
            ' Checked after the path is computed but before anything is written, so a missing IM
            ' leaves no new file.
            If dadosEmpresa.IM = String.Empty Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return ""
            End If

            ' Opened outside the Try, so a failure creating the file reaches the caller.
            Dim xmlw = New XmlTextWriter(path, New UTF8Encoding())

            xmlw.Formatting = Formatting.Indented
            Try
                With xmlw
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarSituacaoLoteRpsEnvio")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()
                    .WriteElementString("Protocolo", protocolo)

                    .WriteEndElement()
                    ' Close inside the With ends the document; the Catch closes again only for
                    ' errors raised before this point.
                    .Close()
                End With
            Catch ex As Exception
                If xmlw IsNot Nothing Then xmlw.Close()
                MsgBox(ex.Message & vbNewLine & "Método: ConsultarSituacaoLoteRpsEnvio", MsgBoxStyle.Critical, "Informação")
                path = ""
            End Try

            Return path
        End Function
        ''' <summary>
        ''' Writes the lote query by protocol and returns its path, or "" when the IM is missing or
        ''' the legacy writer fails. The 2.03 cities get their file from PadraoAbrasf, and the
        ''' others get a ConsultarLoteRpsEnvio with the same Prestador block as the status query.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(ByVal codEmpresa As String, ByVal protocolo As String, ByVal numeroLote As String) As String
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, New Integer(), New Integer(), vSERIE, codEmpresa, "", False)
            If dadosEmpresa.IM = String.Empty Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return ""
            End If

            Try
                ' Deletion errors are ignored; the file is written again below in both branches.
                If File.Exists(path) Then File.Delete(path)
            Catch
            End Try

            If UtilizaLayout203() Then
                ' The 2.03 cities are handed to the shared generator with the 2.03 namespace;
                ' numeroLote is used only for the path.
                PadraoAbrasf.GerarXmlConsultaLoteRpsV200(path, protocolo, "http://www.abrasf.org.br/nfse.xsd", Nothing)
            Else

                Dim xmlw = New XmlTextWriter(path, New UTF8Encoding())

                xmlw.Formatting = Formatting.Indented
                Try
                    With xmlw
                        .WriteStartDocument()
                        .WriteStartElement("ConsultarLoteRpsEnvio")
                        .WriteAttributeString("xmlns", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")

                        .WriteStartElement("Prestador")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement()
                        .WriteElementString("Protocolo", protocolo)

                        .WriteEndElement()
                        .Close()
                    End With
                Catch ex As Exception
                    If xmlw IsNot Nothing Then xmlw.Close()
                    MsgBox(ex.Message & vbNewLine & "Método: ConsultarLoteRpsEnvio.", MsgBoxStyle.Critical, "Informação")
                    path = ""
                End Try
            End If
            Return path
        End Function
        ''' <summary>
        ''' Writes the query for one NFS-e by RPS number and series and returns its path, or "" when
        ''' the IM is missing or the legacy writer fails.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(ByVal codEmpresa As String, ByVal numeroNota As String, ByVal serie As String, ByVal numeroLote As String) As String
            ' numeroNota fills the note-start argument of RetornaPathPorServico, so the file name
            ' reflects the RPS being queried.
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroNota, New Integer(), serie, codEmpresa, "", False)
            If dadosEmpresa.IM = String.Empty Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return ""
            End If

            Try
                If File.Exists(path) Then File.Delete(path)
            Catch
            End Try
            If UtilizaLayout203() Then
                ' The 2.03 cities delegate to the shared generator with the same number and
                ' series.
                PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(path, numeroNota, serie, "http://www.abrasf.org.br/nfse.xsd", Nothing)
            Else
                Dim xmlw = New XmlTextWriter(path, New UTF8Encoding())

                xmlw.Formatting = Formatting.Indented

                Try
                    With xmlw
                        .WriteStartDocument()
                        .WriteStartElement("ConsultarNfseRpsEnvio")
                        .WriteAttributeString("xmlns", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")

                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", numeroNota)
                        .WriteElementString("Serie", serie)
                        ' Tipo comes from the configurator, the same value used when the RPS was
                        ' sent in the lote.
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()

                        .WriteStartElement("Prestador")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement()

                        .WriteEndElement()
                        .Close()
                    End With
                Catch ex As Exception
                    If xmlw IsNot Nothing Then xmlw.Close()
                    MsgBox(ex.Message & vbNewLine & "Método: ConsultarNfseRpsEnvio", MsgBoxStyle.Critical, "Informação")
                    Return ""
                End Try

            End If

            Return path
        End Function
        ''' <summary>
        ''' Writes a query by emission period and tomador and returns its path, or "" on a missing
        ''' IM or any error. There is no 2.03 branch. numeroNfse is used only in the file path and
        ''' does not appear in the XML.
        ''' </summary>
        Public Shared Function ConsultarNfse(ByVal codEmpresa As String, ByVal dataInicial As String, ByVal dataFinal As String, ByVal cnpjCpf As String, ByVal numeroNfse As String) As String
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, vNUMEROLOTE, New Integer(), New Integer(), vSERIE, codEmpresa, numeroNfse, False)
            If dadosEmpresa.IM = String.Empty Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return ""
            End If

            Try
                If File.Exists(path) Then File.Delete(path)
            Catch
            End Try

            ' Opened outside the Try, like the other legacy writers.
            Dim xmlw = New XmlTextWriter(path, New UTF8Encoding())

            xmlw.Formatting = Formatting.Indented

            Try
                With xmlw
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarNfseEnvio")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()

                    .WriteStartElement("PeriodoEmissao")
                    ' CDate parses the input with the current culture and the result is written as
                    ' yyyy-MM-dd; unparseable text raises, and the Catch returns "".
                    .WriteElementString("DataInicial", Format(CDate(dataInicial), "yyyy-MM-dd").ToString)
                    .WriteElementString("DataFinal", Format(CDate(dataFinal), "yyyy-MM-dd").ToString)
                    .WriteEndElement()

                    ' Dados Tomador
                    .WriteStartElement("Tomador")
                    .WriteStartElement("CpfCnpj")
                    ' Same marker rule as the legacy lote: "Cpf" is tested first and anything else
                    ' becomes Cnpj.
                    If cnpjCpf.Contains("Cpf") Then
                        .WriteElementString("Cpf", cnpjCpf.Replace("Cpf", ""))
                    Else
                        .WriteElementString("Cnpj", cnpjCpf.Replace("Cnpj", ""))
                    End If

                    .WriteEndElement() 'CpfCnpj
                    .WriteEndElement() 'Tomador

                    .Close()
                End With
            Catch ex As Exception
                If xmlw IsNot Nothing Then xmlw.Close()
                MsgBox(ex.Message & vbNewLine & "Método: ConsultarNfse", MsgBoxStyle.Critical, "Informação")
                Return ""
            End Try
            Return path
        End Function

        ''' <summary>
        ''' Writes a cancellation request for numeroNfse and returns its path, or "" when the
        ''' company lacks an IM or IBGE code or the legacy writer fails. Both checks run before any
        ''' file is touched.
        ''' </summary>
        Public Shared Function CancelarNfseEnvio(ByVal codigoEmpresa As String, ByVal numeroNfse As String, ByVal codigoCancelamento As String) As String
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, New Integer(), New Integer(), New Integer(), String.Empty, codigoEmpresa, numeroNfse, False)

            If dadosEmpresa.IM = String.Empty Then
                MsgBox("Inscrição Municipal da empresa não encontrada!" & vbNewLine & "Informe a IM e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return ""
            End If

            If dadosEmpresa.IBGE = String.Empty Then
                MsgBox("Código do IBGE da empresa não encontrado!" & vbNewLine & "Verifique o nome da Cidade/Estado no cadastro da Empresa, corrija se necessário e tente novamente!", MsgBoxStyle.Critical, "Informação")
                Return ""
            End If

            Try
                If File.Exists(path) Then File.Delete(path)
            Catch
            End Try

            If UtilizaLayout203() Then
                ' The 2.03 cities delegate with the number and cancellation code.
                PadraoAbrasf.GerarXmlCancelamentoNfseV200(path, numeroNfse, codigoCancelamento, "http://www.abrasf.org.br/nfse.xsd", Nothing, False)
            Else
                Dim xmlw = New XmlTextWriter(path, New UTF8Encoding())

                xmlw.Formatting = Formatting.Indented

                Try
                    With xmlw
                        .WriteStartDocument()
                        .WriteStartElement("CancelarNfseEnvio")
                        .WriteAttributeString("xmlns", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")

                        .WriteStartElement("Pedido")
                        ' Pedido declares the same default namespace again as an attribute.
                        .WriteAttributeString("xmlns", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")

                        .WriteStartElement("InfPedidoCancelamento")
                        ' The Id is "Id" plus the NFS-e number: NFS-e 42 gives "Id42".
                        .WriteAttributeString("Id", "Id" & numeroNfse.ToString)

                        .WriteStartElement("IdentificacaoNfse")
                        .WriteElementString("Numero", numeroNfse)
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        ' The municipality is the company's IBGE code, which is why an empty code
                        ' is rejected above.
                        .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                        .WriteEndElement() ' IdentificacaoNfse
                        .WriteElementString("CodigoCancelamento", codigoCancelamento)

                        .WriteEndElement() ' InfPedidoCancelamento
                        .WriteEndElement() ' Pedido
                        .Close()
                    End With
                Catch ex As Exception
                    If xmlw IsNot Nothing Then xmlw.Close()
                    MsgBox(ex.Message & vbNewLine & "Método: CancelarNfse", MsgBoxStyle.Critical, "Informação")
                    Return ""
                End Try
            End If

            Return path
        End Function
        ''' <summary>
        ''' Writes a substitution request and returns its path. Every city gets the shared 2.03
        ''' generator with version "2.03", whatever UtilizaLayout203 says. There is no IM check and
        ''' no Try, so any error reaches the caller.
        ''' </summary>
        Public Shared Function SubstituirNfse(ByVal lista As List(Of NotaDados), ByVal rpsSubstituido As String, ByVal nfse As String, ByVal numeroRps As String, ByVal codigoCancelamento As String, ByVal codigoMunicipioTomador As String) As String
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, New Integer(), rpsSubstituido, numeroRps, vSERIE, vCODEMPRESA, "", False)

            ' Deletion is not guarded here, so a locked file throws to the caller.
            If File.Exists(path) Then File.Delete(path)

            ' CLng requires nfse to be numeric text.
            PadraoAbrasf.GerarXmlSubstituicaoV200(lista, CLng(nfse), codigoCancelamento, codigoMunicipioTomador, path, "http://www.abrasf.org.br/nfse.xsd", "2.03", True, True, Nothing, True, True, False, False, False, False, 2, True)

            Return path
        End Function
        ''' <summary>
        ''' Sends the signed file for servico to the city's web service and saves the reply. Returns
        ''' True when a reply was received: parsed and saved under PATH_Respostas, or, if parsing
        ''' failed, stored through GravarRetornoWsXmlPadrao. Returns False when no reply arrived or
        ''' an error occurred with no reply.
        ''' </summary>
        Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal pathArquivoAssinado As String, Optional ByVal certificado As Security.Cryptography.X509Certificates.X509Certificate = Nothing) As Boolean
            Dim retorno As String = String.Empty


            Dim doc = New XmlDocument()
            ' The reply file reuses the signed file's name.
            Dim nome = Path.GetFileName(pathArquivoAssinado)
            ' Plain concatenation, so PATH_Respostas must end with a directory separator.
            Dim pathResposta = PATH_Respostas & nome

            Dim URL = dadosConfigurador.UrlWebService
            Dim Usuario = LimpaCaracteres(dadosConfigurador.Usuario)
            ' The stored password is passed through decrypt before use.
            Dim Senha = decrypt(dadosConfigurador.Senha)

            Try
                ' Load throws on a missing or malformed file; retorno is still empty at that
                ' point, so the Catch shows the error and returns False.
                doc.Load(pathArquivoAssinado)

                ' Identifica cidade da empresa, pessoas com webservice proprio "Abrasf" ou costomizados
                Select Case dadosEmpresa.Cidade
                    ' This city has only a production client. In homologation nothing is sent,
                    ' retorno stays empty and the method returns False after the no-response
                    ' message.
                    Case "RIO DAS OSTRAS"
                        If dadosConfigurador.AmbienteProducao = True Then
                            Using WebService = New TIPLAN_RioDasOstras_P.Nfse
                                'Declara o WS
                                WebService.Url = URL
                                ' The client certificate is attached only when one was supplied.
                                If certificado IsNot Nothing Then WebService.ClientCertificates.Add(certificado)
                                WebService.Timeout = dadosConfigurador.Timeout
                                ' Proxy
                                ConfigurarPROXY(WebService)

                                If servico = Enumeradores.Servicos.EnviarLoteRps Then
                                    ' This city maps the asynchronous EnviarLoteRps. A service
                                    ' with no branch leaves retorno empty, with the same False
                                    ' outcome.
                                    retorno = WebService.RecepcionarLoteRps(doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarSituacao Then
                                    retorno = WebService.ConsultarSituacaoLoteRps(doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                                    retorno = WebService.ConsultarLoteRps(doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                                    retorno = WebService.ConsultarNfsePorRps(doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarNfse Then
                                    retorno = WebService.ConsultarNfse(doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                                    retorno = WebService.CancelarNfse(doc.OuterXml)

                                End If
                            End Using
                        End If
                    Case "NITEROI"
                        ' The header is built once and passed as the first argument to every call
                        ' in both environments.
                        Dim CabecalhoString = PadraoAbrasf.RetornarCabecalho("2.03")

                        If dadosConfigurador.AmbienteProducao = True Then
                            Using WebService = New TIPLAN_Niteroi_P.NfseWSService
                                'Declara o WS
                                WebService.Url = URL
                                WebService.Timeout = dadosConfigurador.Timeout
                                If certificado IsNot Nothing Then WebService.ClientCertificates.Add(certificado)
                                ' Proxy
                                ConfigurarPROXY(WebService)

                                ' Only the synchronous send is mapped, matching the
                                ' EnviarLoteRpsSincronoEnvio document MontarXml writes for this
                                ' city; ConsultarSituacao and ConsultarNfse have no branch.
                                If servico = Enumeradores.Servicos.EnviarLoteRpsSincrono Then
                                    retorno = WebService.RecepcionarLoteRpsSincrono(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                                    retorno = WebService.ConsultarLoteRps(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                                    retorno = WebService.ConsultarNfsePorRps(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                                    retorno = WebService.CancelarNfse(CabecalhoString, doc.OuterXml)
                                ElseIf servico = Enumeradores.Servicos.SubstituirNfse Then
                                    retorno = WebService.SubstituirNfse(CabecalhoString, doc.OuterXml)

                                End If

                            End Using
                        Else
                            ' The homologation client uses the same call mapping as production.
                            Using WebService = New TIPLAN_Niteroi_H.NfseWSService
                                'Declara o WS
                                WebService.Url = URL
                                WebService.Timeout = dadosConfigurador.Timeout
                                If certificado IsNot Nothing Then WebService.ClientCertificates.Add(certificado)
                                ' Proxy
                                ConfigurarPROXY(WebService)

                                If servico = Enumeradores.Servicos.EnviarLoteRpsSincrono Then
                                    retorno = WebService.RecepcionarLoteRpsSincrono(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                                    retorno = WebService.ConsultarLoteRps(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                                    retorno = WebService.ConsultarNfsePorRps(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                                    retorno = WebService.CancelarNfse(CabecalhoString, doc.OuterXml)
                                ElseIf servico = Enumeradores.Servicos.SubstituirNfse Then
                                    retorno = WebService.SubstituirNfse(CabecalhoString, doc.OuterXml)

                                End If
                            End Using
                        End If

                    Case "ANGRA DOS REIS"
                        ' Same header and mapping as the previous city, through that city's own
                        ' client types.
                        Dim CabecalhoString = PadraoAbrasf.RetornarCabecalho("2.03")

                        If dadosConfigurador.AmbienteProducao = True Then
                            Using WebService = New TIPLAN_AngraDosReis_P.NfseWSService
                                'Declara o WS
                                WebService.Url = URL
                                WebService.Timeout = dadosConfigurador.Timeout
                                If certificado IsNot Nothing Then WebService.ClientCertificates.Add(certificado)
                                ' Proxy
                                ConfigurarPROXY(WebService)

                                If servico = Enumeradores.Servicos.EnviarLoteRpsSincrono Then
                                    retorno = WebService.RecepcionarLoteRpsSincrono(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                                    retorno = WebService.ConsultarLoteRps(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                                    retorno = WebService.ConsultarNfsePorRps(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                                    retorno = WebService.CancelarNfse(CabecalhoString, doc.OuterXml)
                                ElseIf servico = Enumeradores.Servicos.SubstituirNfse Then
                                    retorno = WebService.SubstituirNfse(CabecalhoString, doc.OuterXml)

                                End If

                            End Using
                        Else


                            Using WebService = New TIPLAN_AngraDosReis_H.NfseWSService
                                'Declara o WS
                                WebService.Url = URL
                                WebService.Timeout = dadosConfigurador.Timeout
                                If certificado IsNot Nothing Then WebService.ClientCertificates.Add(certificado)
                                ' Proxy
                                ConfigurarPROXY(WebService)

                                If servico = Enumeradores.Servicos.EnviarLoteRpsSincrono Then
                                    retorno = WebService.RecepcionarLoteRpsSincrono(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps Then
                                    retorno = WebService.ConsultarLoteRps(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps Then
                                    retorno = WebService.ConsultarNfsePorRps(CabecalhoString, doc.OuterXml)

                                ElseIf servico = Enumeradores.Servicos.CancelarNfse Then
                                    retorno = WebService.CancelarNfse(CabecalhoString, doc.OuterXml)
                                ElseIf servico = Enumeradores.Servicos.SubstituirNfse Then
                                    retorno = WebService.SubstituirNfse(CabecalhoString, doc.OuterXml)

                                End If

                            End Using
                        End If

                    Case Else
                        ' Padrão ABRASF com outro nome de cidade

                        Dim nomeMetodoRequisicao = PadraoAbrasf.ObtemNomeMetodoWebServiceV100(servico)
                        ' The SOAPAction joins a fixed namespace prefix with the method name
                        ' chosen for servico.
                        Dim soapAction As String = $"http://www.nfe.com.br/{nomeMetodoRequisicao}"

                        ' The signed document is placed in a CDATA section inside inputXML, so it
                        ' travels as text without escaping.
                        Dim requisicao As String = $"<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/""> 
                                            <Body> 
                                                <{nomeMetodoRequisicao}Request xmlns=""http://www.nfe.com.br/""> 
                                                    <inputXML><![CDATA[{doc.OuterXml}]]></inputXML> 
                                                </{nomeMetodoRequisicao}Request> 
                                            </Body> 
                                        </Envelope>"

                        ' ServicePointManager settings are process-wide, so they also apply to any
                        ' later HTTP request in the application.
                        System.Net.ServicePointManager.Expect100Continue = False 'Proxy
                        System.Net.ServicePointManager.ServerCertificateValidationCallback = Nothing
                        ' The protocol flags are combined with Or so the handshake can use any of
                        ' the listed versions.
                        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Ssl3 Or Net.SecurityProtocolType.Tls Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12
                        If Not RequisicaoWebServiceSOAP(servico, soapAction, URL,
                                                            requisicao,
                                                            retorno,
                                                            certificado, True, Nothing) Then

                            ' If the first attempt fails, one retry is made with Expect100Continue
                            ' flipped; whatever the retry leaves in retorno is handled below.
                            System.Net.ServicePointManager.Expect100Continue = Not System.Net.ServicePointManager.Expect100Continue
                            System.Net.ServicePointManager.ServerCertificateValidationCallback = Nothing

                            RequisicaoWebServiceSOAP(servico, soapAction, URL,
                                                         requisicao,
                                                         retorno,
                                                         certificado, True, Nothing)
                        End If


                End Select

                '-----------------------------------------------------------
                'GRAVAR ARQUIVOS GERADOS
                '-----------------------------------------------------------
                If File.Exists(pathArquivoAssinado) = True Then nome = Path.GetFileName(pathArquivoAssinado)
                '-----------------------------------------------------------
                If String.IsNullOrWhiteSpace(retorno) Then
                    ' An empty reply from any branch ends here with the list of likely causes.
                    MsgBox("Não houve resposta do Web Service, possíveis problemas:" &
                           vbNewLine & "- Bloqueio por Proxy ou Firewall;" &
                           vbNewLine & "- Problemas com a conexão;" &
                           vbNewLine & "- Problemas com o Web Service;", MsgBoxStyle.Critical, "Informação")
                    Return False
                Else
                    '-----------------------------------------------------------
                    Dim doc1 = New XmlDocument
                    ' LoadXml requires well-formed XML. A non-XML reply throws, and the Catch then
                    ' stores the raw text and still returns True.
                    doc1.LoadXml(retorno)
                    doc1.Save(pathResposta)
                    '-----------------------------------------------------------
                End If

            Catch ex As Exception
                ' The Catch separates failures after a reply, which is still saved, from failures
                ' before any reply.
                If Not String.IsNullOrWhiteSpace(retorno) Then
                    GravarRetornoWsXmlPadrao(servico, retorno, pathResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                    Return True
                Else
                    ' With no reply, the pending SQL transaction is finalized before the error is
                    ' shown.
                    finalizarSqlTransaction()
                    MsgBox(GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & servico), MsgBoxStyle.Information, "Erro")
                    Return False
                End If
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Reads a saved reply into a DataTable: the 2.03 cities use the V200 processor and all
        ''' others the V100 one. Both receive numeroRps before serieRps, the reverse of this
        ''' method's parameter order.
        ''' </summary>
        Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos, ByVal arquivoResposta As String, Optional ByVal serieRps As String = "", Optional ByVal numeroRps As Integer = 0, Optional ByVal numeroNfse As String = "0") As DataTable
            If UtilizaLayout203() Then
                Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, False)
            Else
                Return PadraoAbrasf.ProcessarRespostaV100(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, True)
            End If
        End Function

        ''' <summary>
        ''' An exact, case-sensitive match on two city names, so "Niteroi" selects the legacy
        ''' layout; it throws if Cidade is Nothing. MontarXml, ConsultarLoteRps,
        ''' ConsultarNfsePorRps, CancelarNfseEnvio and ProcessarRespostas rely on it.
        ''' TransmitirServicos matches the same names in its own Select Case, so the two must be
        ''' kept in step.
        ''' </summary>
        Public Shared Function UtilizaLayout203() As Boolean
            Return dadosEmpresa.Cidade.Equals("NITEROI") OrElse dadosEmpresa.Cidade.Equals("ANGRA DOS REIS")
        End Function
    End Class
End Namespace
