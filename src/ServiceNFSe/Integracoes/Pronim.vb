' Writes the XML batch file that sends a list of RPS records (NotaDados) for electronic service
' invoices, and one single-RPS copy per note. GerarXml is the entry point: it works out the batch
' path, saves each note's description text, and calls MontarXml for the whole list. Unless the
' company unit is "540", it then calls MontarXml again once per note into a temporary file, hands
' that file to GravarXmlRps and deletes it. MontarXml chooses between two element layouts by
' asking GeraXmlV202. Both passes read the shared globals dadosEmpresa, dadosConfigurador and
' vNUMEROLOTE, and they write back into the notes, so the order of calls in GerarXml matters.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' Every member is Shared and no field is declared, so every input comes from the arguments or
    ''' from the shared globals dadosEmpresa, dadosConfigurador and the v-prefixed lot variables.
    ''' </summary>
    Public Class Pronim

        ''' <summary>
        ''' True selects the version 2.02 layout (InfDeclaracaoPrestacaoServico), False the older
        ''' InfRps layout. The test is an exact string match on dadosEmpresa.Cidade against five
        ''' city names, so any other spelling of a city name falls to the older layout.
        ''' </summary>
        Private Shared Function GeraXmlV202() As Boolean

            If dadosEmpresa.Cidade = "GUARAPUAVA" Then Return True

            If dadosEmpresa.Cidade = "SAQUAREMA" Then Return True

            If dadosEmpresa.Cidade = "JOSE BONIFACIO" Then Return True

            If dadosEmpresa.Cidade = "MARAU" Then Return True

            If dadosEmpresa.Cidade = "RENASCENCA" Then Return True

            Return False
        End Function

        ''' <summary>
        ''' Returns True once the file at path has been written and closed. On an error inside the
        ''' Try it shows a message box and returns False. The writer is created before the Try, so a
        ''' failure to open the file is not caught here and goes up to the caller.
        ''' </summary>
        Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean

            ' Only unit "548" sets this flag, and it is read only in the Aliquota choice below,
            ' after unit "120" has been handled separately.
            Dim dividePor100 As Boolean = (dadosEmpresa.Unidade = "548")

            Dim tw = New XmlTextWriter(path, System.Text.Encoding.UTF8)

            tw.Formatting = Formatting.Indented
            ' Emits the XML declaration, which carries the UTF-8 encoding given to the writer.
            tw.WriteStartDocument()

            Try
                If GeraXmlV202() Then
                    With tw

                        .WriteStartElement("EnviarLoteRpsEnvio")
                        .WriteStartElement("LoteRps")
                        ' The lot Id attribute uses vNUMEROLOTE as text, but NumeroLote goes
                        ' through Val, which drops leading zeros: "0005" gives Id "Id0005" and
                        ' NumeroLote 5.
                        .WriteAttributeString("Id", "Id" & vNUMEROLOTE)
                        .WriteAttributeString("versao", "2.02")

                        .WriteElementString("NumeroLote", Val(vNUMEROLOTE))
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteElementString("QuantidadeRps", listaNotas.Count.ToString())

                        .WriteStartElement("ListaRps")

                        For Each nota As NotaDados In listaNotas
                            .WriteStartElement("Rps")
                            .WriteStartElement("InfDeclaracaoPrestacaoServico")
                            ' The Id is built from Val(NumeroRps), while IdentificacaoRps/Numero
                            ' below takes the raw text, so "007" gives Id "Id7" and Numero "007".
                            .WriteAttributeString("Id", "Id" & Val(nota.NumeroRps))


                            ' This inner Rps sits inside InfDeclaracaoPrestacaoServico and holds
                            ' only the identification, date and status; it is closed before
                            ' Competencia.
                            .WriteStartElement("Rps")

                            .WriteStartElement("IdentificacaoRps") 'Chave do Rps

                            .WriteElementString("Numero", nota.NumeroRps)
                            .WriteElementString("Serie", nota.SerieRps)
                            .WriteElementString("Tipo", dadosConfigurador.TipoRps)

                            .WriteEndElement() 'Chave do Rps

                            ' Left(…, 10) keeps only the first ten characters of DataEmissao, so
                            ' any time part after a ten-character date is dropped. Competencia
                            ' reuses the same value.
                            .WriteElementString("DataEmissao", Left(nota.DataEmissao, 10))

                            .WriteElementString("Status", nota.Status)

                            .WriteEndElement()

                            .WriteElementString("Competencia", Left(nota.DataEmissao, 10))
                            .WriteStartElement("Servico") 'Inicio Servico


                            .WriteStartElement("Valores") 'inicio valores

                            ' F2 with the invariant culture always writes a dot and two decimals
                            ' whatever the machine culture is, so 1234.5 becomes "1234.50".
                            .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))

                            .WriteElementString("ValorDeducoes", "0.00")
                            ' Each federal retention amount is sent only when its Deduz flag is
                            ' set. Otherwise the element is still written, as "0.00".
                            .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                            ' ValorIss is written only when the client's nature of operation is
                            ' "1". This is the same code that is later sent as ExigibilidadeISS
                            ' and that controls MunicipioIncidencia.
                            If nota.ClienteNaturezaOperacao = "1" Then .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))

                            ' Unit "120" sends Aliquota when the note's IBGE city differs from the
                            ' company's, or when the client is not marked as generating ICMS
                            ' credit. Unit "548" sends it only on the city difference. Other units
                            ' follow the rules in the Else.
                            If dadosEmpresa.Unidade = "120" Then
                                ' The rate is formatted to four invariant decimals, converted back
                                ' with CDec, divided by 100 and formatted "0.00". The Replace then
                                ' turns a comma decimal separator from the current culture into a
                                ' dot.
                                If dadosEmpresa.IBGE <> nota.IbgeNotaFiscal OrElse Not CBool(nota.ClienteGeraCreditoICMS) Then .WriteElementString("Aliquota", Format(CDec(nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", "."))
                            ElseIf dividePor100 Then
                                If dadosEmpresa.IBGE <> nota.IbgeNotaFiscal Then .WriteElementString("Aliquota", Format(CDec(nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", "."))
                            Else

                                ' Unit "110" and Renascenca always send Aliquota. Any other unit
                                ' sends it only when ISS is withheld, the client activity is
                                ' "3043", or the taker is a CPF. In every other case the element
                                ' is left out.
                                If dadosEmpresa.Unidade = "110" OrElse dadosEmpresa.Cidade = "RENASCENCA" Then

                                    .WriteElementString("Aliquota", Format(CDec(nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", "."))
                                ElseIf nota.DeduzISS OrElse nota.ClienteAtividade = "3043" OrElse nota.CnpjCpf.Contains("Cpf") Then
                                    .WriteElementString("Aliquota", Format(CDec(nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", "."))
                                End If
                            End If

                            .WriteElementString("DescontoIncondicionado", "0.00")
                            .WriteElementString("DescontoCondicionado", "0.00")


                            .WriteEndElement() 'Fim valores

                            ' "1" marks ISS as withheld and "2" as not withheld.
                            ' ResponsavelRetencao is written only in the withheld case, with the
                            ' fixed value "1".
                            .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))

                            If nota.DeduzISS Then
                                .WriteElementString("ResponsavelRetencao", "1")
                            End If

                            ' Expects a four-character item code: "1401" becomes "14.01". A
                            ' shorter code reuses characters, so "701" would give "70.01".
                            .WriteElementString("ItemListaServico", Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2))
                            .WriteElementString("CodigoCnae", nota.CodigoCnae)


                            ' Unit "120" builds the municipal tax code from the service item and
                            ' the rate. A leading digit chosen by the rate bucket is put in front
                            ' of the item code: item "1102" with a rate formatted "0.0250" gives
                            ' "21102". Item 1102 also accepts 0.0250 and 0.0350. Any other item,
                            ' or a rate not listed, writes no CodigoTributacaoMunicipio at all.
                            If dadosEmpresa.Unidade = "120" Then

                                If nota.ItemListaServico.Equals("1102") Then
                                    If nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0100") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "11102")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0200") Or nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0250") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "21102")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0300") Or nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0350") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "31102")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0400") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "41102")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0500") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "51102")
                                    End If
                                ElseIf nota.ItemListaServico.Equals("0702") Then
                                    If nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0100") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "10702")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0200") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "20702")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0300") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "30702")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0400") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "40702")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0500") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "50702")
                                    End If
                                ElseIf nota.ItemListaServico.Equals("1401") Then
                                    If nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0100") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "11401")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0200") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "21401")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0300") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "31401")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0400") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "41401")
                                    ElseIf nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture).Equals("0.0500") Then
                                        .WriteElementString("CodigoTributacaoMunicipio", "51401")
                                    End If
                                End If
                            Else

                                ' Every unit other than "120" sends the note's own municipal code
                                ' unchanged, even when it is empty.
                                .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)

                            End If

                            ' This block and the ones below change DiscriminacaoServico on the
                            ' shared NotaDados, not a copy. GerarXml runs MontarXml again on the
                            ' same notes for the per-RPS files, and puts the original text back
                            ' before that second pass.
                            If dadosConfigurador.SeparaServicos Then

                                ' Service-order notes get a new description, one line per item in
                                ' the form "Descricao - R$: value". Each line ends in a newline,
                                ' and the value uses the current culture's "0.00" format. An empty
                                ' item list leaves the description empty.
                                If nota.Operacao.Contains("OS") Then
                                    nota.DiscriminacaoServico = ""
                                    Dim itemOrdem As ItemOS = New ItemOS()

                                    For i As Integer = 0 To nota.ListaItensOS.Count - 1
                                        itemOrdem = nota.ListaItensOS(i)
                                        nota.DiscriminacaoServico &= itemOrdem.Descricao & " - R$: " & Format(itemOrdem.ValorTotal, "0.00") & ControlChars.NewLine
                                    Next
                                ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                                    nota.DiscriminacaoServico = ""
                                    Dim itemServico As ItemServicosAdicionais = New ItemServicosAdicionais
                                    For i As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                        itemServico = nota.ListaItensServicosAdicionais(i)
                                        ' Count - 1 = 0 means exactly one item. In that case only
                                        ' its description is written, with no unit value.
                                        If (nota.ListaItensServicosAdicionais.Count - 1) = 0 Then
                                            nota.DiscriminacaoServico &= itemServico.Descricao & ControlChars.NewLine
                                        Else
                                            nota.DiscriminacaoServico &= itemServico.Descricao & " - R$: " & Format(itemServico.ValorUnitario, "0.00") & ControlChars.NewLine
                                        End If

                                    Next
                                End If
                            End If

                            ' When SeparaServicos is on, the rebuilt text already ends in a
                            ' newline, so none is added before the due-date line. Otherwise a
                            ' newline is put in first. With no due date this step adds nothing.
                            If dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then
                                If dadosConfigurador.SeparaServicos Then
                                    nota.DiscriminacaoServico &= "VENCIMENTO: " & nota.DataVencimento
                                Else
                                    nota.DiscriminacaoServico &= ControlChars.NewLine & "VENCIMENTO: " & nota.DataVencimento
                                End If
                            End If

                            ' Drops one trailing CR LF (two characters, Mid is 1-based) so the
                            ' text does not end in a blank line. For example, "A\r\nB\r\n" becomes
                            ' "A\r\nB".
                            nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith(ControlChars.NewLine), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 2), nota.DiscriminacaoServico)

                            ' Runs on the finished description only. The tax-transparency sentence
                            ' is added later at write time, so it does not pass through these two
                            ' helpers.
                            nota.DiscriminacaoServico = RemoveAcentos(removerCaracteresEspeciais(nota.DiscriminacaoServico))

                            ' Stays empty unless the note uses tax transparency ("1"). When set,
                            ' it is added directly after the description, with a leading space and
                            ' no newline.
                            Dim pulaLinha = ""

                            'código de inserir Valores Aproximados
                            If nota.usaTransparenciaImpostos = "1" Then 'Separa em linhas diferentes e insere o IBPT apenas uma vez.

                                ' Index type "0" builds the sentence from the company's default
                                ' percentage. Other types use the ready-made textoIbpt when it is
                                ' present, and otherwise compose the IBPT sentence from the note's
                                ' service amount and IBPT percentage.
                                If nota.tipoIndiceUtilizado = "0" Then
                                    Dim perc As String

                                    ' The percentage comes from dadosEntidades entity 227 for the
                                    ' current company. It is read in dot form with the invariant
                                    ' culture, and the result is shown with two decimals.
                                    perc = pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'")
                                    ' A comma is first turned into a dot so the invariant parse
                                    ' accepts both forms: "12,5" becomes 12.5, which Format shows
                                    ' as "12.50" or "12,50" depending on the current culture.
                                    perc = Format(Decimal.Parse(perc.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture), "0.00")
                                    ' percentualPadrao is put in as the amount through its default
                                    ' ToString, so it follows the current culture and is not
                                    ' forced to two decimals.
                                    pulaLinha = " Valor aproximado dos tributos R$ " & nota.percentualPadrao.ToString & " (" & perc & "%) - Lei N. 12.741/2012"

                                ElseIf nota.textoIbpt <> String.Empty Then

                                    pulaLinha = nota.textoIbpt
                                Else
                                    pulaLinha = " Valor aproximado dos tributos R$ " & nota.percentualServico.ToString & " (" & nota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"

                                End If

                            End If
                            'fim do codigo de inserir Valores Aproximados

                            .WriteElementString("Discriminacao", nota.DiscriminacaoServico & pulaLinha)
                            ' Uses the place where the service was provided when it is filled in,
                            ' and otherwise the client's general IBGE code.
                            .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))
                            .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)

                            If nota.ClienteNaturezaOperacao = "1" Then
                                ' Sent only for nature "1". It falls back to the client's general
                                ' IBGE code when no incidence city is set.
                                .WriteElementString("MunicipioIncidencia", If(nota.IbgeIncidenciaIss = String.Empty, nota.IbgeClienteDadosGerais, nota.IbgeIncidenciaIss))
                            End If

                            .WriteEndElement() 'Fim servico


                            ' The provider block repeats the same company CNPJ and municipal
                            ' registration already sent in the lot header.
                            .WriteStartElement("Prestador") 'Inicio Dados Prestador
                            .WriteStartElement("CpfCnpj")
                            .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                            .WriteEndElement()
                            .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                            .WriteEndElement() 'Fim Dados Prestador

                            .WriteStartElement("Tomador") 'Inicio Dados Tomador

                            .WriteStartElement("IdentificacaoTomador")

                            .WriteStartElement("CpfCnpj")
                            ' CnpjCpf carries a "Cpf" or "Cnpj" marker. The marker picks the
                            ' element name and then both markers are stripped, so "Cpf123" gives
                            ' <Cpf>123</Cpf>.
                            .WriteElementString(If(nota.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                            .WriteEndElement()

                            If nota.ClienteInscricaoMunicipal <> String.Empty Then
                                ' The taker's municipal registration is cut to 15 characters, and
                                ' the company name below to 150. The older layout cuts the name to
                                ' 115 instead.
                                .WriteElementString("InscricaoMunicipal", Left(nota.ClienteInscricaoMunicipal, 15))
                            End If

                            .WriteEndElement()

                            .WriteElementString("RazaoSocial", Left(nota.ClienteRazao, 150))

                            .WriteStartElement("Endereco")

                            .WriteElementString("Endereco", Left(nota.Endereco, 125))
                            ' The house number is sent unless the configuration says not to send
                            ' it, and it is cut to 10 characters.
                            If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                                .WriteElementString("Numero", Left(nota.EnderecoNumero, 10))
                            End If

                            If nota.ComplementoEndereco <> String.Empty Then .WriteElementString("Complemento", Left(nota.ComplementoEndereco, 60))

                            .WriteElementString("Bairro", Left(nota.Bairro, 60))
                            .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                            .WriteElementString("Uf", nota.Estado)
                            .WriteElementString("Cep", nota.Cep)

                            .WriteEndElement()

                            ' Fim endereço tomador

                            If nota.ClienteTelefone <> String.Empty Or nota.ClienteEmailNotaDigital <> String.Empty Then
                                .WriteStartElement("Contato")

                                If nota.ClienteTelefone <> String.Empty Then .WriteElementString("Telefone", nota.ClienteTelefone)

                                If nota.ClienteEmailNotaDigital <> String.Empty Then .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital, 80))

                                .WriteEndElement()
                            End If

                            .WriteEndElement() 'Fim Dados Tomador
                            ' In this layout the special regime follows Tomador and is left out
                            ' when it is "0". The two closes after it end
                            ' InfDeclaracaoPrestacaoServico and then the outer Rps.
                            If dadosConfigurador.RegimeTributacao <> "0" Then .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)

                            .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                            .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                            .WriteEndElement()

                            .WriteEndElement()
                        Next

                    End With
                Else

                    ' In the older layout the lot carries no versao attribute, and the provider
                    ' CNPJ sits directly under LoteRps with no CpfCnpj wrapper.
                    tw.WriteStartElement("EnviarLoteRpsEnvio")
                    tw.WriteStartElement("LoteRps")
                    tw.WriteAttributeString("Id", "Id" & vNUMEROLOTE)

                    tw.WriteElementString("NumeroLote", Val(vNUMEROLOTE))
                    tw.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then tw.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    tw.WriteElementString("QuantidadeRps", listaNotas.Count.ToString())

                    tw.WriteStartElement("ListaRps")

                    For Each nota As NotaDados In listaNotas

                        With tw
                            .WriteStartElement("Rps")
                            .WriteStartElement("InfRps")
                            ' Unlike the 2.02 layout, the Id here uses NumeroRps as is, without
                            ' Val.
                            .WriteAttributeString("Id", "Id" & nota.NumeroRps)

                            .WriteStartElement("IdentificacaoRps") 'Chave do Rps

                            .WriteElementString("Numero", nota.NumeroRps)
                            .WriteElementString("Serie", nota.SerieRps)
                            .WriteElementString("Tipo", dadosConfigurador.TipoRps)

                            .WriteEndElement() 'Chave do Rps

                            ' The full DataEmissao text is sent, with no truncation.
                            .WriteElementString("DataEmissao", nota.DataEmissao)

                            ' Nature "4" is sent as "5". The change is written into the shared
                            ' note, so the Discriminacao city choice below and the later per-RPS
                            ' pass both see "5".
                            Select Case nota.ClienteNaturezaOperacao
                                Case "4"

                                    nota.ClienteNaturezaOperacao = "5"

                            End Select

                            .WriteElementString("NaturezaOperacao", nota.ClienteNaturezaOperacao)

                            ' The special regime is written only for Simples Nacional companies
                            ' whose regime is not "0".
                            If dadosEmpresa.OptanteSimples AndAlso dadosConfigurador.RegimeTributacao <> "0" Then .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)

                            .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                            .WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                            .WriteElementString("Status", nota.Status)

                            .WriteStartElement("Servico") 'Inicio Servico

                            .WriteStartElement("Valores") 'inicio valores

                            .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorDeducoes", "0.00")
                            .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                            .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))

                            ' When ISS is withheld, ValorIss is "0.00" and the amount moves to
                            ' ValorIssRetido. Otherwise ValorIss carries the note's ISS.
                            .WriteElementString("ValorIss", If(nota.DeduzISS, "0.00", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture)))
                            .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))


                            .WriteElementString("BaseCalculo", nota.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                            ' The rate is sent as stored, with seven invariant decimals and no
                            ' division: 0.05 becomes "0.0500000".
                            .WriteElementString("Aliquota", nota.AliquotaISS.ToString("F7", CultureInfo.InvariantCulture))
                            ' With ISS withheld, the note's ValorLiquido is used. Otherwise the
                            ' net is ValorServicos minus each federal tax whose Deduz flag is set:
                            ' 1000.00 with PIS 6.50 and COFINS 30.00 withheld gives "963.50".
                            .WriteElementString("ValorLiquidoNfse", If(nota.DeduzISS, nota.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture), (nota.ValorServicos - If(nota.DeduzPIS, nota.ValorPIS, 0) - If(nota.DeduzCOFINS, nota.ValorCOFINS, 0) - If(nota.DeduzINSS, nota.ValorINSS, 0) - If(nota.DeduzIR, nota.ValorIR, 0) - If(nota.DeduzCSLL, nota.ValorCSLL, 0)).ToString("F2", CultureInfo.InvariantCulture)))
                            .WriteElementString("ValorIssRetido", If(nota.DeduzISS, nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                            .WriteEndElement() 'Fim valores


                            .WriteElementString("ItemListaServico", Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2))
                            ' In this layout, CNAE and municipal code are left out when blank
                            ' instead of being sent empty.
                            If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then .WriteElementString("CodigoCnae", nota.CodigoCnae)

                            If Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) Then .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)

                            ' This layout does not rebuild the description. It sends the stored
                            ' text cut to 2000 characters, with no due-date or transparency text
                            ' added.
                            .WriteElementString("Discriminacao", Left(nota.DiscriminacaoServico, 2000))
                            ' Nature "2" uses the client's IBGE code, and every other nature uses
                            ' the company's.
                            .WriteElementString("CodigoMunicipio", If(nota.ClienteNaturezaOperacao = "2", nota.IbgeClienteDadosGerais, dadosEmpresa.IBGE))

                            .WriteEndElement() 'Fim servico


                            .WriteStartElement("Prestador") 'Inicio Dados Prestador

                            .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                            If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)

                            .WriteEndElement() 'Fim Dados Prestador

                            .WriteStartElement("Tomador") 'Inicio Dados Tomador

                            .WriteStartElement("IdentificacaoTomador")

                            .WriteStartElement("CpfCnpj")
                            If nota.CnpjCpf.Contains("Cpf") Then
                                .WriteElementString("Cpf", nota.CnpjCpf.Replace("Cpf", ""))
                            Else
                                .WriteElementString("Cnpj", nota.CnpjCpf.Replace("Cnpj", ""))
                            End If
                            .WriteEndElement()

                            If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then
                                .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                            End If

                            .WriteEndElement()

                            .WriteElementString("RazaoSocial", Left(nota.ClienteRazao, 115))

                            .WriteStartElement("Endereco")

                            .WriteElementString("Endereco", Left(nota.Endereco, 125))
                            If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                                .WriteElementString("Numero", Left(nota.EnderecoNumero, 10))
                            End If

                            If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then
                                .WriteElementString("Complemento", Left(nota.ComplementoEndereco, 60))
                            End If

                            .WriteElementString("Bairro", Left(nota.Bairro, 60))
                            .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                            .WriteElementString("Uf", nota.Estado)
                            .WriteElementString("Cep", nota.Cep)

                            .WriteEndElement()
                            ' Fim endereço tomador

                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                .WriteStartElement("Contato")

                                If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then
                                    .WriteElementString("Telefone", nota.ClienteTelefone)
                                End If

                                If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                    .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital, 80))
                                End If

                                .WriteEndElement()
                            End If

                            .WriteEndElement() 'Fim Dados Tomador

                            ' Closes InfRps. WriteFullEndElement then closes Rps with an explicit
                            ' end tag rather than a self-closing one.
                            .WriteEndElement()

                            .WriteFullEndElement()
                        End With
                    Next

                End If
                ' Closing the writer also ends the elements still open (ListaRps, LoteRps and the
                ' root) in both layouts, and releases the file.
                tw.Close()
                Return True

            Catch ex As Exception
                ' The writer is closed so the file handle is freed before the message box. The
                ' partly written file stays on disk.
                If Not tw Is Nothing Then tw.Close()
                ' Runs before the message is shown, on the same path as the error handler in
                ' GerarXml.
                finalizarSqlTransaction()
                MsgBox(ex.Message & ControlChars.NewLine & "Método: MontarXml.", MsgBoxStyle.Critical, "Informação")
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Returns the batch file path when everything succeeds. It returns an empty string when
        ''' the batch pass fails or any exception is raised, including one from a per-note pass.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String

            ' The path is built from the current lot, RPS range, series and company globals, so
            ' these must be set before this call.
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

            Try
                ' Removes any earlier file for the same lot before it is rewritten.
                If File.Exists(path) Then File.Delete(path)

                ' Saves each description by its list position before MontarXml changes it, because
                ' the first pass rebuilds and appends to DiscriminacaoServico in place.
                Dim descricoesOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)

                If Not MontarXml(listaNotas, path) Then
                    Return String.Empty
                End If

                ' Unit "540" gets only the batch file. Every other unit also gets one file per
                ' RPS.
                If dadosEmpresa.Unidade <> "540" Then
                    listaNotas.ForEach(Sub(x)
                                           ' Temporary file in the application folder, named by
                                           ' number and series: RPS 15 of series "A" gives
                                           ' TempPronim15_A.xml.
                                           Dim newPath As String = String.Format("{0}\TempPronim{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)

                                           ' Puts back the saved text before the second pass.
                                           ' Without this, the due-date line would be appended a
                                           ' second time to the description that the first pass
                                           ' already rebuilt.
                                           x.DiscriminacaoServico = descricoesOriginais(listaNotas.IndexOf(x))

                                           ' Writes a one-note batch with the same lot globals, so
                                           ' the per-RPS XML matches that note's part of the
                                           ' batch.
                                           MontarXml(New List(Of NotaDados) From {x}, newPath)

                                           ' Passes the single-RPS file, with company, lot, number
                                           ' and series, to GravarXmlRps before the file is
                                           ' removed.
                                           GravarXmlRps(newPath, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)

                                           ' Deletes the temporary file once it has been handed
                                           ' on, so nothing is left in the application folder.
                                           File.Delete(newPath)
                                       End Sub)
                End If

            Catch ex As Exception
                ' Clearing the path is how the caller sees that the run failed. The message names
                ' GerarXml through GetExceptionInfo.
                path = String.Empty
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return path
        End Function

    End Class
End Namespace
