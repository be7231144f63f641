' Writes the EnviarLoteRpsEnvio XML for a lot of RPS records taken from a list of
' Models.NotaDados, in one of two element layouts chosen by WebIssWs.UtilizaLayoutV202. GerarXml
' is the entry point: it gets the lot file path, has MontarXml write the whole lot there, and then
' reuses MontarXml to build a one-note XML per RPS that is passed to Funcoes.GravarXmlRps. Both
' methods read shared module-level state (vNUMEROLOTE, vCODEMPRESA, dadosEmpresa,
' dadosConfigurador) instead of parameters, so that state must be loaded before GerarXml is
' called. MontarXml rewrites each note's DiscriminacaoServico in place, which is why GerarXml
' saves the descriptions first and puts them back for each single-note pass.
Imports ServiceNFSe.Util
Imports System.IO
Imports System.Xml

Namespace Integracoes
''' <summary>
''' Holds only shared functions and no fields of its own; every value that is not on a note comes
''' from the module-level globals.
''' </summary>
Public Class WebIss
    ''' <summary>
    ''' Streams one lot element with a ListaRps child holding one Rps per note to the file at path,
    ''' in list order, and returns False after showing a message if anything inside the Try throws.
    ''' QuantidadeRps is the list count, so an empty list still yields a lot with QuantidadeRps 0
    ''' and an empty ListaRps.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of Models.NotaDados), path As String) As Boolean
        ' The writer is created before the Try, so a bad or locked path throws straight to the
        ' caller; in GerarXml that lands in its own Catch.
        Dim writer As New XmlTextWriter(path, System.Text.Encoding.UTF8)

        Try
            With writer

                ' Layout 2.02 nests the RPS data inside InfDeclaracaoPrestacaoServico and moves
                ' Competencia, ExigibilidadeISS and the Simples/incentive flags to other places;
                ' the Else branch writes the older InfRps layout.
                If WebIssWs.UtilizaLayoutV202() Then
                    .WriteStartElement("EnviarLoteRpsEnvio")
                    .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                    .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                    .WriteStartElement("LoteRps")
                    ' The Id attribute keeps the lot number as stored, while NumeroLote passes it
                    ' through Val, so leading zeros are dropped there: "0042" gives Id "Id0042"
                    ' but NumeroLote 42.
                    .WriteAttributeString("Id", "Id" + vNUMEROLOTE)
                    .WriteAttributeString("versao", "2.02")
                    .WriteElementString("NumeroLote", Val(vNUMEROLOTE))
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteElementString("QuantidadeRps", listaNotas.Count.ToString)
                    .WriteStartElement("ListaRps")
                    ' Each iteration must leave exactly the Rps element it opened closed again;
                    ' the two WriteEndElement calls at the end of the loop close
                    ' InfDeclaracaoPrestacaoServico and then the outer Rps.
                    For Each Nota As Models.NotaDados In listaNotas
                        .WriteStartElement("Rps")
                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        .WriteAttributeString("Id", "Id" + Nota.NumeroRps)
                        .WriteStartElement("Rps")
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", Nota.NumeroRps)
                        .WriteElementString("Serie", Nota.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()
                        ' Left keeps the first 10 characters, which drops any time part after the
                        ' date; the same cut value is also used as Competencia.
                        .WriteElementString("DataEmissao", Left(Nota.DataEmissao, 10))
                        .WriteElementString("Status", Nota.Status)
                        .WriteEndElement()
                        .WriteElementString("Competencia", Left(Nota.DataEmissao, 10))
                        .WriteStartElement("Servico")
                        .WriteStartElement("Valores")
                        .WriteElementString("ValorServicos", Nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        ' Each federal withholding is sent only when its Deduz flag is set;
                        ' otherwise the fixed text 0.00 is written, whatever the stored value.
                        ' Amounts use invariant culture, so the separator is always a dot.
                        .WriteElementString("ValorPis", If(Not Nota.DeduzPIS, "0.00", Nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))
                        .WriteElementString("ValorCofins", If(Not Nota.DeduzCOFINS, "0.00", Nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))
                        .WriteElementString("ValorInss", If(Not Nota.DeduzINSS, "0.00", Nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))
                        .WriteElementString("ValorIr", If(Not Nota.DeduzIR, "0.00", Nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))
                        .WriteElementString("ValorCsll", If(Not Nota.DeduzCSLL, "0.00", Nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))

                        ' OutrasRetencoes is left out entirely when zero or negative rather than
                        ' sent as 0.00.
                        If Nota.ValorOutrasRetencoes > 0 Then
                            .WriteElementString("OutrasRetencoes", Nota.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        End If

                        .WriteElementString("ValorIss", Nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        ' The ISS rate is divided by 100 and formatted with two decimals, with any
                        ' comma separator from the current culture turned into a dot, so a rate of
                        ' 5 becomes 0.05.
                        .WriteElementString("Aliquota", Format(Decimal.Divide(CDec(Nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)), 100), "0.00").Replace(",", ".")) '0.02
                        .WriteEndElement()
                        ' IssRetido uses 1 for withheld and 2 for not withheld;
                        ' ResponsavelRetencao is added only in the withheld case.
                        .WriteElementString("IssRetido", If(Nota.DeduzISS, "1", "2"))
                        If Nota.DeduzISS Then
                            .WriteElementString("ResponsavelRetencao", "1")
                        End If
                        .WriteElementString("ItemListaServico", Nota.ItemListaServico)
                        .WriteElementString("CodigoCnae", Nota.CodigoCnae)
                        .WriteElementString("CodigoTributacaoMunicipio", Nota.CodigoTributacaoMunicipio)


                        'SEPARA SERVIÇOS COM QUEBRA DE LINHA
                        If dadosConfigurador.SeparaServicos = True Then
                            ' This rebuild overwrites the note's DiscriminacaoServico on the
                            ' shared object, not on a copy, which is what GerarXml has to undo
                            ' before the single-note pass. Operacao is matched by substring, so
                            ' any operation text that contains OS takes this branch first.
                            If Nota.Operacao.Contains("OS") Then
                                Nota.DiscriminacaoServico = ""
                                Dim itemOS As New Models.ItemOS
                                For iCount As Int32 = 0 To Nota.ListaItensOS.Count - 1
                                    itemOS = Nota.ListaItensOS(iCount)
                                    ' Each item becomes one line such as "Troca - R$: 150.00"
                                    ' followed by CRLF; Format uses the current culture, so the
                                    ' decimal separator may be a comma here even though the
                                    ' Valores amounts use a dot.
                                    Nota.DiscriminacaoServico &= itemOS.Descricao + " - R$: " + Format(itemOS.ValorTotal, "0.00") + vbCrLf
                                Next
                            ElseIf Nota.Operacao.Contains("FatLote") Or Nota.Operacao.Contains("FatAvulso") Then
                                Nota.DiscriminacaoServico = ""
                                Dim itemSA As New Models.ItemServicosAdicionais
                                For ICount As Int32 = 0 To Nota.ListaItensServicosAdicionais.Count - 1
                                    itemSA = Nota.ListaItensServicosAdicionais(ICount)
                                    ' The test is on the list size, not the item position: a
                                    ' single-item list gets just its description, while in a
                                    ' longer list every item, the first included, carries its unit
                                    ' price.
                                    If (Nota.ListaItensServicosAdicionais.Count - 1) = 0 Then
                                        Nota.DiscriminacaoServico &= itemSA.Descricao + vbCrLf
                                    Else
                                        Nota.DiscriminacaoServico &= itemSA.Descricao + " - R$: " + Format(itemSA.ValorUnitario, "0.00") + vbCrLf
                                    End If
                                Next
                            End If
                        End If

                        ' When services are separated, each item line already ends in CRLF, so the
                        ' due date is appended directly; otherwise a CRLF is added first so it
                        ' starts on its own line.
                        If dadosConfigurador.ExibeVencimentoNota = True And Nota.DataVencimento <> String.Empty Then
                            If dadosConfigurador.SeparaServicos = True Then
                                Nota.DiscriminacaoServico &= "VENCIMENTO: " & Nota.DataVencimento
                            Else
                                Nota.DiscriminacaoServico &= vbCrLf & "VENCIMENTO: " & Nota.DataVencimento
                            End If

                        End If
                        ' Mid with length - 2 drops just the final CRLF pair, e.g. "A - R$: 10.00"
                        ' & vbCrLf becomes "A - R$: 10.00"; a description that ends with the due
                        ' date is left as it is.
                        Nota.DiscriminacaoServico = If(Nota.DiscriminacaoServico.EndsWith(vbCrLf), Mid(Nota.DiscriminacaoServico, 1, Nota.DiscriminacaoServico.Length - 2), Nota.DiscriminacaoServico)

                        ' Special characters and accents are stripped only in this layout; the
                        ' older layout sends the description as built.
                        Nota.DiscriminacaoServico = RemoveAcentos(removerCaracteresEspeciais(Nota.DiscriminacaoServico))

                        Dim TextoIbpt As String = ""
                        ' The tax-transparency text is built only when usaTransparenciaImpostos is
                        ' "1"; otherwise TextoIbpt stays empty and nothing is appended.
                        If Nota.usaTransparenciaImpostos = "1" Then
                            If Nota.tipoIndiceUtilizado = "0" Then
                                ' With index type "0" the percentage comes from the dadosEntidades
                                ' lookup for the current company code, not from the note.
                                Dim Percentual As String = pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'")
                                ' Dots are swapped for commas before CDec and the result is
                                ' formatted with two decimals, so the percentage is shown in the
                                ' current culture's form, e.g. 12.5 read as 12,5 and shown as
                                ' 12,50.
                                Percentual = Format(CDec(Percentual.Replace(".", ",")), "0.00")

                                TextoIbpt = " Valor aproximado dos tributos R$ " + Nota.percentualPadrao.ToString() + " (" + Percentual + "%) - Lei N. 12.741/2012"
                            Else
                                ' A ready-made textoIbpt on the note takes precedence; the message
                                ' is composed from percentualServico and percentualIbpt only when
                                ' that text is empty.
                                If Nota.textoIbpt <> String.Empty Then
                                    TextoIbpt = Nota.textoIbpt
                                Else
                                    TextoIbpt = " Valor aproximado dos tributos R$ " + Nota.percentualServico.ToString() + " (" + Nota.percentualIbpt + "%) - Lei N. 12.741/2012 - Fonte IBPT"
                                End If
                            End If
                        End If

                        ' Final text is the description, then the transparency text, then a new
                        ' line with REFERENTE OS only when NumeroOS has content; no length cut is
                        ' applied in this layout.
                        .WriteElementString("Discriminacao", Nota.DiscriminacaoServico + TextoIbpt & If(String.IsNullOrWhiteSpace(Nota.NumeroOS), "", $"{vbCrLf}REFERENTE OS: {Nota.NumeroOS}"))

                        ' The service location prefers IbgePrestacaoServico and falls back to the
                        ' client's own IBGE code when that is blank or whitespace.
                        .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(Nota.IbgePrestacaoServico), Nota.IbgePrestacaoServico, Nota.IbgeClienteDadosGerais))
                        .WriteElementString("ExigibilidadeISS", Nota.ClienteNaturezaOperacao)
                        ' In VB a Nothing string compares equal to String.Empty, so a missing
                        ' IbgeIncidenciaIss also falls back to the client's IBGE code.
                        .WriteElementString("MunicipioIncidencia", If(Nota.IbgeIncidenciaIss = String.Empty, Nota.IbgeClienteDadosGerais, Nota.IbgeIncidenciaIss))
                        .WriteEndElement()
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement()
                        .WriteStartElement("Tomador")
                        .WriteStartElement("IdentificacaoTomador")
                        .WriteStartElement("CpfCnpj")
                        ' CnpjCpf carries a marker that picks the element name and is then
                        ' stripped, so "Cpf12345678901" is written as a Cpf element with value
                        ' 12345678901; without a Cpf marker the element is always Cnpj.
                        .WriteElementString(If(Nota.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), Nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteEndElement()
                        ' Client text fields are cut with Left to fixed maximum lengths in this
                        ' layout (15, 150, 125, 10, 60, 80); Left returns shorter strings
                        ' unchanged.
                        If Nota.ClienteInscricaoMunicipal <> String.Empty Then .WriteElementString("InscricaoMunicipal", Left(Nota.ClienteInscricaoMunicipal, 15))
                        .WriteEndElement()
                        .WriteElementString("RazaoSocial", Left(Nota.ClienteRazao, 150))
                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", Left(Nota.Endereco, 125))
                        ' The street number is omitted only when the configurator is set to
                        ' NaoEnviar; any other setting sends it.
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", Left(Nota.EnderecoNumero, 10))
                        If Nota.ComplementoEndereco <> String.Empty Then .WriteElementString("Complemento", Left(Nota.ComplementoEndereco, 60))
                        .WriteElementString("Bairro", Left(Nota.Bairro, 60))
                        .WriteElementString("CodigoMunicipio", Nota.IbgeNotaFiscal)
                        .WriteElementString("Uf", Nota.Estado)
                        .WriteElementString("Cep", Nota.Cep)
                        .WriteEndElement()
                        ' Contato is opened only when there is at least a phone or an e-mail, so
                        ' no empty Contato element is written.
                        If Nota.ClienteTelefone <> String.Empty Or Nota.ClienteEmailNotaDigital <> String.Empty Then
                            .WriteStartElement("Contato")
                            If Nota.ClienteTelefone <> String.Empty Then
                                .WriteElementString("Telefone", Nota.ClienteTelefone)
                            End If

                            If Nota.ClienteEmailNotaDigital <> String.Empty Then
                                .WriteElementString("Email", Left(Nota.ClienteEmailNotaDigital, 80))
                            End If

                            .WriteEndElement()
                        End If
                        ' This end closes Tomador; the following regime and flag elements belong
                        ' to InfDeclaracaoPrestacaoServico.
                        .WriteEndElement()
                        ' A RegimeTributacao of 0 means no special regime, and the element is
                        ' omitted.
                        If dadosConfigurador.RegimeTributacao <> 0 Then
                            .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)
                        End If
                        .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2")) '1 SIM 2 NÃO
                        .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2")) '1 SIM 2 NÃO
                        .WriteEndElement()
                        .WriteEndElement()
                    Next


                Else
                    ' The older layout is indented and starts with an XML declaration, and its
                    ' root namespace is set through WriteStartElement rather than written as plain
                    ' attributes as in the 2.02 branch.
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("EnviarLoteRpsEnvio", "http://www.abrasf.org.br/nfse")
                    .WriteStartElement("LoteRps")
                    .WriteAttributeString("Id", "Id" + vNUMEROLOTE)
                    .WriteElementString("NumeroLote", Val(vNUMEROLOTE))
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    ' The company's municipal registration is optional here and skipped when
                    ' empty, while the 2.02 layout always writes it.
                    If dadosEmpresa.IM <> String.Empty Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteElementString("QuantidadeRps", listaNotas.Count.ToString)
                    .WriteStartElement("ListaRps")
                    For Each Nota As Models.NotaDados In listaNotas
                        .WriteStartElement("Rps")
                        .WriteStartElement("InfRps")
                        .WriteAttributeString("Id", "Id" + Nota.NumeroRps)
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", Nota.NumeroRps)
                        .WriteElementString("Serie", Nota.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()
                        .WriteElementString("DataEmissao", Nota.DataEmissao)
                        .WriteElementString("NaturezaOperacao", Nota.ClienteNaturezaOperacao)
                        .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2")) '1 SIM 2 NÃO
                        .WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2")) '1 SIM 2 NÃO
                        .WriteElementString("Status", Nota.Status)
                        .WriteStartElement("Servico")
                        .WriteStartElement("Valores")
                        .WriteElementString("ValorServicos", Nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("ValorPis", If(Not Nota.DeduzPIS, "0.00", Nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))
                        .WriteElementString("ValorCofins", If(Not Nota.DeduzCOFINS, "0.00", Nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))
                        .WriteElementString("ValorInss", If(Not Nota.DeduzINSS, "0.00", Nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))
                        .WriteElementString("ValorIr", If(Not Nota.DeduzIR, "0.00", Nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))
                        .WriteElementString("ValorCsll", If(Not Nota.DeduzCSLL, "0.00", Nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))
                        .WriteElementString("IssRetido", If(Nota.DeduzISS, "1", "2"))
                        ' ValorIss and ValorIssRetido are mutually exclusive: with withheld ISS
                        ' the value goes to ValorIssRetido and ValorIss is 0.00, otherwise the
                        ' reverse.
                        .WriteElementString("ValorIss", If(Not Nota.DeduzISS, Nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorIssRetido", If(Not Nota.DeduzISS, "0.00", Nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)))

                        If Nota.ValorOutrasRetencoes > 0 Then
                            .WriteElementString("OutrasRetencoes", Nota.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        End If

                        ' BaseCalculo and ValorLiquidoNfse exist only in this layout and are taken
                        ' from the note unchanged.
                        .WriteElementString("BaseCalculo", Nota.BaseISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        ' Unlike the 2.02 branch, the rate is sent as stored with four decimals
                        ' and is not divided by 100, so 0.02 is written as 0.0200.
                        .WriteElementString("Aliquota", Nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) '0.02
                        .WriteElementString("ValorLiquidoNfse", Nota.ValorLiquido.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteEndElement()
                        .WriteElementString("ItemListaServico", Nota.ItemListaServico)
                        If Not String.IsNullOrWhiteSpace(Nota.CodigoCnae) Then
                            .WriteElementString("CodigoCnae", Nota.CodigoCnae)
                        End If
                        ' Only NITEROI sends the municipal taxation code; CACOAL and every other
                        ' city send ItemListaServico in that element.
                        If dadosEmpresa.Cidade = "NITEROI" Then
                            .WriteElementString("CodigoTributacaoMunicipio", Nota.CodigoTributacaoMunicipio)
                        ElseIf dadosEmpresa.Cidade = "CACOAL" Then
                            .WriteElementString("CodigoTributacaoMunicipio", Nota.ItemListaServico)
                        Else
                            .WriteElementString("CodigoTributacaoMunicipio", Nota.ItemListaServico)
                        End If

                        If dadosConfigurador.SeparaServicos = True Then
                            'SEPARA SERVIÇOS COM QUEBRA DE LINHA
                            If Nota.Operacao.Contains("OS") Then
                                Nota.DiscriminacaoServico = ""
                                Dim itemOS As New Models.ItemOS
                                For iCount As Int32 = 0 To Nota.ListaItensOS.Count - 1
                                    itemOS = Nota.ListaItensOS(iCount)
                                    Nota.DiscriminacaoServico &= itemOS.Descricao + " - R$: " + Format(itemOS.ValorTotal, "0.00") + vbCrLf
                                Next
                            ElseIf Nota.Operacao.Contains("FatLote") Or Nota.Operacao.Contains("FatAvulso") Then
                                Nota.DiscriminacaoServico = ""
                                Dim itemSA As New Models.ItemServicosAdicionais
                                For ICount As Int32 = 0 To Nota.ListaItensServicosAdicionais.Count - 1
                                    itemSA = Nota.ListaItensServicosAdicionais(ICount)
                                    ' Here the position decides: the first item is written without
                                    ' a price and every later item gets " - R$: " and its unit
                                    ' price.
                                    If ICount = 0 Then
                                        Nota.DiscriminacaoServico &= itemSA.Descricao & vbCrLf
                                    Else
                                        Nota.DiscriminacaoServico &= itemSA.Descricao + " - R$: " + Format(itemSA.ValorUnitario, "0.00") + vbCrLf
                                    End If
                                Next
                            End If
                        End If

                        If dadosConfigurador.ExibeVencimentoNota = True And Nota.DataVencimento <> String.Empty Then
                            If dadosConfigurador.SeparaServicos = True Then
                                Nota.DiscriminacaoServico &= "Vencimento: " & Nota.DataVencimento
                            Else
                                Nota.DiscriminacaoServico &= vbCrLf & "Vencimento: " & Nota.DataVencimento
                            End If

                        End If
                        ' Removes one trailing line break.
                        Nota.DiscriminacaoServico = If(Nota.DiscriminacaoServico.EndsWith(vbCrLf), Mid(Nota.DiscriminacaoServico, 1, Nota.DiscriminacaoServico.Length - 2), Nota.DiscriminacaoServico)

                        If Nota.usaTransparenciaImpostos = "1" Then
                            If Nota.tipoIndiceUtilizado = "0" Then
                                ' The whole text, including the REFERENTE OS suffix, is cut to
                                ' 2000 characters, so on a long description the OS reference is
                                ' lost first. With index type "0" only percentualPadrao is
                                ' appended, with no percentage or IBPT lookup.
                                .WriteElementString("Discriminacao", Left(Nota.DiscriminacaoServico + " Valor aproximado dos tributos: R$ " + Nota.percentualPadrao.ToString() & If(String.IsNullOrWhiteSpace(Nota.NumeroOS), "", $"{vbCrLf}REFERENTE OS: {Nota.NumeroOS}"), 2000))
                            Else
                                .WriteElementString("Discriminacao", Left(Nota.DiscriminacaoServico + " Valor aproximado dos tributos: R$ " + Nota.percentualServico.ToString() + " Fonte IBPT" & If(String.IsNullOrWhiteSpace(Nota.NumeroOS), "", $"{vbCrLf}REFERENTE OS: {Nota.NumeroOS}"), 2000))
                            End If
                        Else
                            .WriteElementString("Discriminacao", Left(Nota.DiscriminacaoServico + If(String.IsNullOrWhiteSpace(Nota.NumeroOS), "", $"{vbCrLf}REFERENTE OS: {Nota.NumeroOS}"), 2000))
                        End If

                        ' For company units "300" and "1394" the client's IBGE code is always
                        ' sent; for others ClienteNaturezaOperacao "2" selects IbgeNotaFiscal and
                        ' any other value the company's own IBGE code.
                        If dadosEmpresa.Unidade = "300" Or dadosEmpresa.Unidade = "1394" Then
                            .WriteElementString("CodigoMunicipio", Nota.IbgeClienteDadosGerais)
                        Else
                            .WriteElementString("CodigoMunicipio", If(Nota.ClienteNaturezaOperacao = "2", Nota.IbgeNotaFiscal, dadosEmpresa.IBGE))
                        End If

                        .WriteEndElement()
                        .WriteStartElement("Prestador")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        If dadosEmpresa.IM <> String.Empty Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement()
                        .WriteStartElement("Tomador")
                        .WriteStartElement("IdentificacaoTomador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString(If(Nota.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), Nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteEndElement()
                        If Nota.ClienteInscricaoMunicipal <> String.Empty Then .WriteElementString("InscricaoMunicipal", Nota.ClienteInscricaoMunicipal)
                        .WriteEndElement()
                        .WriteElementString("RazaoSocial", Nota.ClienteRazao)
                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", Nota.Endereco)
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", Mid(Nota.EnderecoNumero, 1, 10))
                        ' Complemento is skipped for unit "385" even when the note has one.
                        If Nota.ComplementoEndereco <> String.Empty And dadosEmpresa.Unidade <> "385" Then .WriteElementString("Complemento", Nota.ComplementoEndereco)
                        .WriteElementString("Bairro", Nota.Bairro)
                        .WriteElementString("CodigoMunicipio", Nota.IbgeNotaFiscal)
                        .WriteElementString("Uf", Nota.Estado)
                        .WriteElementString("Cep", Nota.Cep)
                        .WriteEndElement()
                        If Nota.ClienteTelefone <> String.Empty Or Nota.ClienteEmailNotaDigital <> String.Empty Then
                            .WriteStartElement("Contato")
                            If Nota.ClienteTelefone <> String.Empty Then
                                .WriteElementString("Telefone", Nota.ClienteTelefone)
                            End If

                            If Nota.ClienteEmailNotaDigital <> String.Empty Then
                                .WriteElementString("Email", Nota.ClienteEmailNotaDigital)
                            End If

                            .WriteEndElement()
                        End If
                        .WriteEndElement()
                        ' Closes InfRps; the full end element below closes the outer Rps with an
                        ' explicit end tag.
                        .WriteEndElement()
                        .WriteFullEndElement()
                    Next
                End If

            End With
            ' Close ends the ListaRps, LoteRps and root elements that are still open, so the file
            ' is complete only after this call.
            writer.Close()
        Catch ex As Exception
            ' Calls Funcoes.finalizarSqlTransaction and closes the writer so the partial file is
            ' not left locked, then reports the error and returns False.
            Funcoes.finalizarSqlTransaction()
            If writer IsNot Nothing Then writer.Close()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the lot file path on success and an empty string on any failure. After the lot file
    ''' is written, each note is built again on its own, stored through GravarXmlRps and its
    ''' temporary file removed.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of Models.NotaDados)) As String
        ' The path is derived from the lot number, first and last note numbers, series and company
        ' code globals, so those must match listaNotas before this call.
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
        Try
            'Apaga o arquivo XML caso já exista sobrescreve tratando IO_Exception
            If IO.File.Exists(path) Then
                IO.File.Delete(path)
            End If
            ' Taken before MontarXml runs, in list order, so index i holds the description of note
            ' i as the caller supplied it.
            Dim descricoesOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)
            ' When the lot XML cannot be built, no per-note copies are made; MontarXml has already
            ' shown its message.
            If Not MontarXml(listaNotas, path) Then Return String.Empty
            listaNotas.ForEach(Sub(x)
                                   ' One temporary file per RPS in the application folder, e.g.
                                   ' RPS 15 series A gives TempWebIss15_A.xml, so notes with
                                   ' different number and series do not collide.
                                   Dim pathCreated = $"{Application.StartupPath}\TempWebIss{x.NumeroRps}_{x.SerieRps}.xml"
                                   ' These Nota objects were already changed by the batch pass, so
                                   ' the original description is put back before each copy is built. The copy
                                   ' keeps the same lot number, with QuantidadeRps 1.
                                   x.DiscriminacaoServico = descricoesOriginais(listaNotas.IndexOf(x))
                                   Integracoes.WebIss.MontarXml(New List(Of Models.NotaDados) From {x}, pathCreated)
                                   ' Stores the single-note XML under the company, lot number and
                                   ' RPS number and series; the temporary file is deleted only
                                   ' after this returns.
                                   Funcoes.GravarXmlRps(pathCreated, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   IO.File.Delete(pathCreated)
                               End Sub)
        Catch ex As Exception
            ' Clearing path makes the caller see the same empty result as a MontarXml failure;
            ' notes after the one that failed are not processed and its temporary file stays on
            ' disk.
            path = String.Empty
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), vbCritical + vbOKOnly, "Erro")
        End Try
        Return path
    End Function
End Class
End Namespace
