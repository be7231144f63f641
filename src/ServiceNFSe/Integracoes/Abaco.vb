' Builds the request XML files for the municipal service-invoice (NFS-e) web service, sends them
' inside a SOAP envelope and stores the replies. GerarXml chooses a file path for a lot or a
' substitution and calls MontarXml to write the whole lot. It then rewrites each note into its own
' temporary file for GravarXmlRps. The Consultar functions and CancelarNfse each write one small
' request file and return its path, or an empty string on failure. TransmitirServicos escapes a
' given file into the Nfsedadosmsg element, posts it with RestSharp and saves the cleaned reply
' under PATH_Respostas with the same file name. Company, configuration and lot data come from
' shared values such as dadosEmpresa, dadosConfigurador, vNUMEROLOTE and vSERIE, so these must be
' filled before any call.
Imports System.Data.Common
Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Web.Mail
Imports System.Xml
Imports Inside.Service.Arquivos
Imports RestSharp
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes
Imports System.IO


Namespace Integracoes
''' <summary>
''' Holds only Shared functions and no fields, so each call works from its arguments plus shared
''' values. Each builder writes one file with XmlTextWriter and returns its path. On any exception
''' it shows a message box and returns an empty path; MontarXml returns False instead.
''' </summary>
Public Class Abaco
    ''' <summary>
    ''' Writes every note of lista into one EnviarLoteRpsEnvio document at path and returns True
    ''' once the writer is closed. The notes are changed along the way, because DiscriminacaoServico
    ''' is rebuilt or extended for each one. A second call on the same notes, as GerarXml makes,
    ''' therefore relies on the reset and EndsWith guards further down.
    ''' </summary>
    Private Shared Function MontarXml(lista As List(Of NotaDados), path As String) As Boolean

        Dim xmlWt As XmlTextWriter = Nothing
        Try
            ' Opening the writer on path replaces any file already there, and the document is
            ' written with UTF-8 encoding.
            xmlWt = New XmlTextWriter(path, Encoding.UTF8)
            xmlWt.Formatting = Formatting.Indented

            xmlWt.WriteStartDocument()

            xmlWt.WriteStartElement("EnviarLoteRpsEnvio")
            ' The default namespace is written as a plain xmlns attribute and is left off only
            ' when Cidade is exactly "MANAUS". Equals is case-sensitive, so "Manaus" still gets
            ' the namespace.
            If Not dadosEmpresa.Cidade.Equals("MANAUS") Then
                xmlWt.WriteAttributeString("xmlns", "http://www.e-nfs.com.br")
            End If
            xmlWt.WriteStartElement("LoteRps")

            ' CInt turns vNUMEROLOTE into a number. A lot held as the text "0012" gives the id
            ' "id12LOTE", while NumeroLote below keeps "0012" as written.
            xmlWt.WriteAttributeString("id", "id" & CInt(vNUMEROLOTE) & "LOTE")

            xmlWt.WriteElementString("NumeroLote", vNUMEROLOTE)
            xmlWt.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
            ' Left cuts the municipal registration to 15 characters. It is written here even when
            ' blank, unlike the Prestador block further down, which skips a blank value.
            xmlWt.WriteElementString("InscricaoMunicipal", Left(dadosEmpresa.IM, 15))
            ' QuantidadeRps is simply the list size, so an empty list gives "0" and an empty
            ' ListaRps element.
            xmlWt.WriteElementString("QuantidadeRps", lista.Count.ToString)

            xmlWt.WriteStartElement("ListaRps")

            For Each RPS As NotaDados In lista

                With xmlWt
                    .WriteStartElement("Rps")
                    .WriteStartElement("InfRps")

                    ' Each InfRps id is "id" followed by the RPS number, so RPS 57 gets "id57".
                    ' Two notes with the same number in one lot would share an id.
                    .WriteAttributeString("id", "id" & RPS.NumeroRps)

                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", RPS.NumeroRps)
                    .WriteElementString("Serie", RPS.SerieRps)
                    ' Tipo comes from the configurator, not from the note. The same value is
                    ' reused for RpsSubstituido and in ConsultarNfsePorRps.
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement()

                    ' CDate parses DataEmissao with the current culture. In the pattern, the T is
                    ' literal text and the time is fixed, so every emission is sent at 00:00:00.
                    .WriteElementString("DataEmissao", CDate(RPS.DataEmissao).ToString("yyyy-MM-ddT00:00:00"))

                    .WriteElementString("NaturezaOperacao", RPS.ClienteNaturezaOperacao)

                    ' A RegimeTributacao of "0" leaves the element out entirely; any other value
                    ' is sent as stored.
                    If dadosConfigurador.RegimeTributacao <> "0" Then .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)

                    ' Flags map to "1" for yes and "2" for no. IncentivadorCultural and IssRetido
                    ' use the same pair.
                    .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))

                    .WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

                    .WriteElementString("Status", RPS.Status)

                    ' The substitution block appears only when rpsSubstituido is non-empty. A
                    ' substitution RPS without a serie still writes an empty Serie element.
                    If (Not String.IsNullOrEmpty(RPS.rpsSubstituido)) Then
                        .WriteStartElement("RpsSubstituido")
                        .WriteElementString("Numero", RPS.rpsSubstituido)
                        .WriteElementString("Serie", RPS.rpsSerieSubstituido)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()
                    End If

                    .WriteStartElement("Servico")

                    .WriteStartElement("Valores")

                    ' ValorServicos is sent gross of the discount, which is sent separately as
                    ' DescontoIncondicionado. A note with ValorServicos 90 and ValorDesconto 10
                    ' writes "100.00" here and "10.00" below.
                    .WriteElementString("ValorServicos", (RPS.ValorServicos + RPS.ValorDesconto).ToString("F2", CultureInfo.InvariantCulture))

                    .WriteElementString("ValorDeducoes", "0.00")
                    ' Each federal retention carries its amount only when its Deduz flag is set.
                    ' Otherwise it is still written as "0.00", so the elements and their order do
                    ' not change.
                    .WriteElementString("ValorPis", If(RPS.DeduzPIS, RPS.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCofins", If(RPS.DeduzCOFINS, RPS.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorInss", If(RPS.DeduzINSS, RPS.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                    .WriteElementString("ValorIr", If(RPS.DeduzIR, RPS.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCsll", If(RPS.DeduzCSLL, RPS.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                    ''
                    '' Itens retidos só para prefeitura de Canoas
                    ''
                    If dadosEmpresa.UnidadeSYNOZA AndAlso dadosEmpresa.Cidade = "CANOAS" Then
                        ' The Canoas rules apply only when UnidadeSYNOZA is set and the city is
                        ' exactly "CANOAS". A natureza other than "1" or "2", or a CnpjCpf
                        ' containing neither "Cpf" nor "Cnpj", writes none of the six ISS
                        ' elements. "Cpf" is tested first, and both tests are case-sensitive.
                        If RPS.ClienteNaturezaOperacao = "1" Then
                            ' Natureza "1" with a CPF taker: ISS is charged but not retained, so
                            ' ValorIss carries ValorISS and ValorIssRetido is zero.
                            If RPS.CnpjCpf.Contains("Cpf") Then
                                .WriteElementString("IssRetido", "2")
                                .WriteElementString("ValorIss", RPS.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("ValorIssRetido", "0.00")
                                .WriteElementString("OutrasRetencoes", RPS.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("BaseCalculo", RPS.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                                ' AliquotaISS is sent with four decimals exactly as stored, so
                                ' 0.05 becomes "0.0500". No conversion between percent and
                                ' fraction happens here.
                                .WriteElementString("Aliquota", RPS.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                            ElseIf RPS.CnpjCpf.Contains("Cnpj") Then
                                .WriteElementString("IssRetido", "1")
                                .WriteElementString("ValorIss", RPS.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("ValorIssRetido", RPS.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("OutrasRetencoes", RPS.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("BaseCalculo", RPS.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("Aliquota", RPS.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                            End If
                        ElseIf RPS.ClienteNaturezaOperacao = "2" Then
                            ' Natureza "2": the ISS amounts and Aliquota are written as zeros
                            ' whatever ValorISS and AliquotaISS hold, and IssRetido is "2" for
                            ' both kinds of taker.
                            If RPS.CnpjCpf.Contains("Cpf") Then
                                .WriteElementString("IssRetido", "2")
                                .WriteElementString("ValorIss", "0.00")
                                .WriteElementString("ValorIssRetido", "0.00")
                                .WriteElementString("OutrasRetencoes", RPS.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("BaseCalculo", RPS.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("Aliquota", "0.0000")
                            ElseIf RPS.CnpjCpf.Contains("Cnpj") Then
                                .WriteElementString("IssRetido", "2")
                                .WriteElementString("ValorIss", "0.00")
                                .WriteElementString("ValorIssRetido", "0.00")
                                ' For a CNPJ taker under natureza "2", OutrasRetencoes carries
                                ' ValorISS rather than ValorOutrasRetencoes.
                                .WriteElementString("OutrasRetencoes", RPS.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("BaseCalculo", RPS.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                                .WriteElementString("Aliquota", "0.0000")
                            End If
                        End If

                    Else

                        ' Outside the Canoas rule, DeduzISS alone decides retention. With ValorISS
                        ' 5 and DeduzISS set, IssRetido is "1" and ValorIssRetido is "5.00";
                        ' without the flag, ValorIssRetido is "0.00" while ValorIss still shows
                        ' "5.00".
                        .WriteElementString("IssRetido", If(RPS.DeduzISS, "1", "2"))
                        .WriteElementString("ValorIss", RPS.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIssRetido", If(RPS.DeduzISS, RPS.ValorISS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("OutrasRetencoes", RPS.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("BaseCalculo", RPS.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("Aliquota", RPS.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))

                    End If

                    ' The net value is taken from the note as given; nothing here recomputes it
                    ' from the amounts above.
                    .WriteElementString("ValorLiquidoNfse", RPS.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture))

                    ' A zero or negative discount is sent as "0.00", whereas the gross
                    ' ValorServicos above adds ValorDesconto back unchanged.
                    .WriteElementString("DescontoIncondicionado", If(RPS.ValorDesconto > 0, RPS.ValorDesconto.ToString("F2", CultureInfo.InvariantCulture), "0.00"))

                    .WriteElementString("DescontoCondicionado", "0.00")

                    ' Closes Valores. In the next elements, an ItemListaServico that starts with
                    ' "0" keeps only its last three characters, so "0107" is sent as "107" and
                    ' "1401" stays as is. The same value also fills CodigoTributacaoMunicipio,
                    ' while CodigoCnae prefers CodigoTributacaoMunicipio when that is not blank.
                    .WriteEndElement()

                    '
                    ' Item lista do serviço
                    '
                    .WriteElementString("ItemListaServico", If(RPS.ItemListaServico.StartsWith("0"), Microsoft.VisualBasic.Right(RPS.ItemListaServico, 3), RPS.ItemListaServico))

                    '
                    ' Codigo CNAE
                    '
                    .WriteElementString("CodigoCnae", If(Not String.IsNullOrWhiteSpace(RPS.CodigoTributacaoMunicipio), RPS.CodigoTributacaoMunicipio, RPS.CodigoCnae))

                    '
                    ' Item Tributação Municipal
                    '
                    .WriteElementString("CodigoTributacaoMunicipio", If(RPS.ItemListaServico.StartsWith("0"), Microsoft.VisualBasic.Right(RPS.ItemListaServico, 3), RPS.ItemListaServico))

                    '
                    ' Discriminação
                    '
                    If (dadosConfigurador.SeparaServicos) Then
                        ' Contains is case-sensitive and matches anywhere in Operacao. Any
                        ' operation text holding "OS" takes this branch before the FatLote and
                        ' FatAvulso test.
                        If (RPS.Operacao.Contains("OS")) Then
                            ' Clearing the text first makes the rebuild repeatable, so a second
                            ' call does not double the items. An empty ListaItensOS leaves an
                            ' empty description.
                            RPS.DiscriminacaoServico = ""
                            Dim itemOS As New ItemOS
                            For i = 0 To RPS.ListaItensOS.Count - 1
                                itemOS = RPS.ListaItensOS(i)
                                ' Format follows the current culture, so 12.5 becomes "12,50"
                                ' under a comma-decimal culture. Every item ends in the #BR#
                                ' marker.
                                RPS.DiscriminacaoServico &= itemOS.Descricao & " - R$: " & Format(itemOS.ValorTotal, "0.00") & "#BR#"
                            Next
                        ElseIf (RPS.Operacao.Contains("FatLote") Or RPS.Operacao.Contains("FatAvulso")) Then
                            RPS.DiscriminacaoServico = ""
                            Dim item As New ItemServicosAdicionais
                            For i = 0 To RPS.ListaItensServicosAdicionais.Count - 1
                                item = RPS.ListaItensServicosAdicionais(i)
                                ' tratamento para descrição
                                If (RPS.ListaItensServicosAdicionais.Count - 1) = 0 Then
                                    RPS.DiscriminacaoServico &= item.Descricao & "#BR#"
                                Else
                                    RPS.DiscriminacaoServico &= item.Descricao & " - R$: " & Format(item.ValorUnitario, "0.00") & "#BR#"
                                End If
                            Next
                        End If
                    End If

                    ' ADD Vencimento NA DISCRIMINAÇÃO
                    If (dadosConfigurador.ExibeVencimentoNota) Then
                        ' The EndsWith check stops a repeated call on the same note from adding
                        ' the due date twice. If treats a Nothing description as empty for this
                        ' test.
                        If Not String.IsNullOrWhiteSpace(RPS.DataVencimento) AndAlso
                            Not If(RPS.DiscriminacaoServico, String.Empty).EndsWith("Vencimento: " & RPS.DataVencimento) Then
                            ' With SeparaServicos, the rebuilt text already ends in #BR#, so the
                            ' date is appended directly. Without it, the marker is added first, so
                            ' "Servico A" becomes "Servico A#BR#Vencimento: " plus the date.
                            If (dadosConfigurador.SeparaServicos) Then
                                RPS.DiscriminacaoServico &= "Vencimento: " & RPS.DataVencimento
                            Else
                                RPS.DiscriminacaoServico &= "#BR#Vencimento: " & RPS.DataVencimento
                            End If
                        End If
                    End If

                    ' Only one trailing marker is removed: "A#BR#B#BR#" becomes "A#BR#B". A
                    ' Nothing description raises here, and the Catch turns that into a message and
                    ' False.
                    RPS.DiscriminacaoServico = If(RPS.DiscriminacaoServico.EndsWith("#BR#"), Mid(RPS.DiscriminacaoServico, 1, RPS.DiscriminacaoServico.Length - 4), RPS.DiscriminacaoServico)

                    ' The flag is compared as the text "1". The tax note then comes from the
                    ' company percentage when tipoIndiceUtilizado is "0", else from textoIbpt when
                    ' present, else from the IBPT fields.
                    If (RPS.usaTransparenciaImpostos = "1") Then
                        If (RPS.tipoIndiceUtilizado = "0") Then
                            ' pesquisa reads the Descreve column of dadosEntidades for entity 227
                            ' and the numeric value of vCODEMPRESA. A missing or non-numeric value
                            ' makes Decimal.Parse below throw, which ends the whole lot with
                            ' False.
                            Dim percentual As String = CStr(pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'"))
                            ' The stored percentage is turned into dot form and parsed with the
                            ' invariant culture. Under a comma-decimal culture, "16.5" becomes
                            ' 16.5 and is shown as "16,50".
                            percentual = Format(Decimal.Parse(percentual.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture), "0.00")
                            ' Only the description goes through removerCaracteresEspeciais, while
                            ' RemoveAcentos covers the appended tax text too. Left then cuts the
                            ' result to 2000 characters, so a long description can truncate the
                            ' tax note.
                            .WriteElementString("Discriminacao", Left(RemoveAcentos(removerCaracteresEspeciais(RPS.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & RPS.percentualPadrao.ToString & " (" & percentual & "%) - Lei N. 12.741/2012"), 2000))
                        ElseIf Not String.IsNullOrWhiteSpace(RPS.textoIbpt) Then
                            ' textoIbpt is appended directly with no separator, so any spacing has
                            ' to be part of that text.
                            .WriteElementString("Discriminacao", Left(RemoveAcentos(removerCaracteresEspeciais(RPS.DiscriminacaoServico) & RPS.textoIbpt), 2000))
                        Else
                            ' percentualServico and percentualIbpt are turned into text with the
                            ' current culture, unlike the invariant amounts in Valores.
                            .WriteElementString("Discriminacao", Left(RemoveAcentos(removerCaracteresEspeciais(RPS.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & RPS.percentualServico.ToString & " (" & RPS.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"), 2000))
                        End If
                    Else
                        .WriteElementString("Discriminacao", Left(RemoveAcentos(removerCaracteresEspeciais(RPS.DiscriminacaoServico)), 2000))
                    End If

                    ' The incidence municipality falls back to IbgeNotaFiscal when
                    ' IbgeIncidenciaIss is blank. It feeds the default CodigoMunicipio and the
                    ' taker registration test below.
                    Dim ibgeIncidencia As String
                    If (Not String.IsNullOrWhiteSpace(RPS.IbgeIncidenciaIss)) Then
                        ibgeIncidencia = RPS.IbgeIncidenciaIss
                    Else
                        ibgeIncidencia = RPS.IbgeNotaFiscal
                    End If
                    ' An explicit IbgePrestacaoServico always wins. The unit-specific rules below
                    ' apply only when it is blank.
                    If (Not String.IsNullOrWhiteSpace(RPS.IbgePrestacaoServico)) Then
                        .WriteElementString("CodigoMunicipio", RPS.IbgePrestacaoServico)
                    Else
                        ' Units "315" and "351" choose by natureza. Naturezas outside 1, 2, 3 and
                        ' 5 write no CodigoMunicipio at all.
                        If (dadosEmpresa.Unidade = "315") Or (dadosEmpresa.Unidade = "351") Then
                            Select Case RPS.ClienteNaturezaOperacao
                                'CASO SEJA UM SERVIÇO PRESTADO PARA CANOAS
                                'EX: EMPRESAS DE CONTABILIDADE/PROTEÇÃO/ALARME E ETC...
                                'PASSA O IBGE DO CLIENTE PARA O CÓDIGO DO MUNICÍPIO.
                                Case "1"
                                    ' Both branches send the same code when the two values match,
                                    ' so natureza "1" always yields IbgeClienteDadosGerais.
                                    If (RPS.IbgeNotaFiscal = RPS.IbgeClienteDadosGerais) Then
                                        .WriteElementString("CodigoMunicipio", RPS.IbgeNotaFiscal)
                                    Else
                                        .WriteElementString("CodigoMunicipio", RPS.IbgeClienteDadosGerais)
                                    End If
                                Case "2", "3", "5"
                                    .WriteElementString("CodigoMunicipio", RPS.IbgeNotaFiscal)
                            End Select
                        ElseIf dadosEmpresa.Unidade = "652" OrElse dadosEmpresa.Unidade = "673" OrElse dadosEmpresa.Unidade = "675" Then
                            If RPS.ClienteNaturezaOperacao = "1" Then
                                .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                            ElseIf RPS.ClienteNaturezaOperacao = "2" Then
                                .WriteElementString("CodigoMunicipio", RPS.IbgeClienteDadosGerais)
                            End If
                        ElseIf (dadosEmpresa.IBGE = RPS.IbgeClienteDadosGerais) AndAlso dadosEmpresa.Unidade = "104" AndAlso RPS.ClienteNaturezaOperacao = "1" Then
                            .WriteElementString("CodigoMunicipio", RPS.IbgeClienteDadosGerais)
                        Else
                            ' The default rule uses the company municipality for natureza "1" and
                            ' the incidence municipality for every other natureza.
                            If RPS.ClienteNaturezaOperacao = "1" Then
                                .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                            Else
                                .WriteElementString("CodigoMunicipio", ibgeIncidencia)
                            End If
                        End If
                    End If

                    '
                    ' Finaliza Bloco Servico
                    '
                    .WriteEndElement() '  Servico

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    ' The provider registration is omitted when blank and otherwise cut to 15
                    ' characters, as in the lot header.
                    If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                        .WriteElementString("InscricaoMunicipal", Left(dadosEmpresa.IM, 15))
                    End If
                    .WriteEndElement()

                    .WriteStartElement("Tomador")

                    .WriteStartElement("IdentificacaoTomador")

                    .WriteStartElement("CpfCnpj")
                    ' Any CnpjCpf containing "Cpf" is sent as a CPF using its last 11 characters;
                    ' everything else is sent as a CNPJ using its last 14 characters, so any
                    ' leading label is dropped.
                    If RPS.CnpjCpf.Contains("Cpf") Then
                        .WriteElementString("Cpf", Microsoft.VisualBasic.Right(RPS.CnpjCpf, 11))
                    Else
                        .WriteElementString("Cnpj", Microsoft.VisualBasic.Right(RPS.CnpjCpf, 14))
                    End If
                    .WriteEndElement()

                    ' The taker registration is sent only when the company and the incidence
                    ' municipality are the same and a value exists. Equals is an exact text
                    ' comparison of the two codes.
                    If dadosEmpresa.IBGE.Equals(ibgeIncidencia) AndAlso Not String.IsNullOrWhiteSpace(RPS.ClienteInscricaoMunicipal) Then
                        .WriteElementString("InscricaoMunicipal", Left(RPS.ClienteInscricaoMunicipal, 15))
                    End If

                    .WriteEndElement() ' IdentificacaoTomador

                    ' The name is cut to 115 characters before cleaning, so removed characters can
                    ' make the final text shorter than that.
                    .WriteElementString("RazaoSocial", RemoveAcentos(removerCaracteresEspeciais(Left(RPS.ClienteRazao, 115))))

                    .WriteStartElement("Endereco")

                    ' Endereco, Numero, Complemento and Bairro are cut to 125, 10, 60 and 60
                    ' characters. Endereco and Bairro are written even when empty.
                    .WriteElementString("Endereco", Left(RPS.Endereco, 125))

                    ' Only the NaoEnviar setting drops Numero. Every other
                    ' FormaEnvioNumeroEndereco value sends it, even when blank.
                    If (dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar) Then
                        .WriteElementString("Numero", Left(RPS.EnderecoNumero, 10))
                    End If

                    If (Not String.IsNullOrWhiteSpace(RPS.ComplementoEndereco)) Then
                        .WriteElementString("Complemento", Left(RPS.ComplementoEndereco, 60))
                    End If

                    .WriteElementString("Bairro", Left(RPS.Bairro, 60))
                    ' The address municipality is always IbgeNotaFiscal, whatever code was chosen
                    ' for the service above.
                    .WriteElementString("CodigoMunicipio", RPS.IbgeNotaFiscal)
                    .WriteElementString("Uf", RPS.Estado)
                    .WriteElementString("Cep", RPS.Cep)

                    .WriteEndElement() ' Endereco

                    ' Contato is written only when at least one of phone or e-mail is present, and
                    ' each child only when it has a value.
                    If Not String.IsNullOrWhiteSpace(RPS.ClienteTelefone) OrElse
                        Not String.IsNullOrWhiteSpace(RPS.ClienteEmailNotaDigital) Then
                        .WriteStartElement("Contato")
                        If Not String.IsNullOrWhiteSpace(RPS.ClienteTelefone) Then
                            .WriteElementString("Telefone", RPS.ClienteTelefone)
                        End If
                        If Not String.IsNullOrWhiteSpace(RPS.ClienteEmailNotaDigital) Then
                            ' The e-mail is cut to 80 characters; the phone is sent without any
                            ' cut.
                            .WriteElementString("Email", Left(RPS.ClienteEmailNotaDigital, 80))
                        End If
                        .WriteEndElement()
                    End If

                    ' Closes Tomador.
                    .WriteEndElement()

                    .WriteEndElement() '  InfRps


                    ' Closes Rps with a full end tag, which keeps the nesting balanced for the
                    ' next note.
                    .WriteFullEndElement()
                End With

            Next RPS

            ' Close also ends the still-open ListaRps, LoteRps and root elements and flushes the
            ' file.
            xmlWt.Close()

        Catch ex As Exception
            ' Closing on failure releases the file. The partly written file stays on disk, and the
            ' method reports False after the message.
            If xmlWt IsNot Nothing Then
                xmlWt.Close()
            End If
            MsgBox(GetExceptionInfo(ex, NameOf(MontarXml)), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the path of the complete lot file, or an empty string when building it fails. Before
    ''' returning, it also stores a one-note XML for every RPS through GravarXmlRps.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of NotaDados), Optional rpsSubstituido As String = "", Optional numeroRps As String = "") As String
        Dim pathArquivo As String = String.Empty
        '
        ' Substituir Nota ;)
        '
        If Not String.IsNullOrWhiteSpace(rpsSubstituido) AndAlso
            (Not String.IsNullOrWhiteSpace(numeroRps)) Then
            ' A substitution is chosen only when both rpsSubstituido and numeroRps are non-blank.
            ' Otherwise the regular lot path is built from vNUMEROLOTE and the vNOTAi to vNOTAf
            ' range.
            pathArquivo = RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, 0, rpsSubstituido, numeroRps,
                                                vSERIE, vCODEMPRESA)
        Else ' Arquivo Normal Somente Solicitar Nota/Rps
            pathArquivo = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi,
                                                vNOTAf, vSERIE, vCODEMPRESA)
        End If

        Try
            ' Any earlier file at the same path is removed before MontarXml writes a fresh one.
            If (System.IO.File.Exists(pathArquivo)) Then
                System.IO.File.Delete(pathArquivo)
            End If
            ' When MontarXml fails, it has already shown its message, so this returns an empty
            ' path without a second message.
            If (Not MontarXml(listaNotas, pathArquivo)) Then Return String.Empty

            ' Each note is written again on its own into a temporary file under the startup
            ' folder, named after its number and serie. For example, RPS 57 serie A gives
            ' TempAbaco57_A.xml, which is stored and then deleted. These calls change the notes a
            ' second time, which the guards in MontarXml allow.
            listaNotas.ForEach(Sub(x)
                                   Dim pathAbaco As String = $"{Application.StartupPath}\TempAbaco{x.NumeroRps}_{x.SerieRps}.xml"
                                   Abaco.MontarXml(New List(Of NotaDados) From {x}, pathAbaco)
                                   GravarXmlRps(pathAbaco, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(pathAbaco)
                               End Sub)
        Catch ex As Exception
            ' On any failure here, finalizarSqlTransaction is called before the message is shown,
            ' and the empty path tells the caller to stop.
            pathArquivo = String.Empty
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, NameOf(GerarXml)), MsgBoxStyle.Critical, "Erro")
        End Try
        Return pathArquivo
    End Function

    ''' <summary>
    ''' Writes the lot-status request for a protocol and returns its path, or an empty string on
    ''' failure. numeroLote and codEmpresa are used only to name the file.
    ''' </summary>
    Public Shared Function ConsultarSituacaoLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
        Dim pathArquivo As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarSituacao, False, numeroLote, 0, 0, vSERIE, codEmpresa)
        Dim xmlWt As XmlTextWriter = Nothing
        Try
            xmlWt = New XmlTextWriter(pathArquivo, Encoding.UTF8)
            xmlWt.Formatting = Formatting.Indented

            With xmlWt
                .WriteStartDocument()

                ' This overload always sets the default namespace on the root, whatever the city,
                ' unlike the lot and cancellation files.
                .WriteStartElement("ConsultarSituacaoLoteRpsEnvio", "http://www.e-nfs.com.br")

                .WriteStartElement("Prestador")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                ' The registration is sent in full here, without the 15-character cut used in the
                ' lot file.
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                .WriteEndElement()

                .WriteElementString("Protocolo", protocolo)

                .WriteEndElement()

                ' Close also flushes the file; the writer is not reused after this.
                .Close()
            End With
        Catch ex As Exception
            ' The writer is closed on failure so the partly written file is not left locked.
            If xmlWt IsNot Nothing Then
                xmlWt.Close()
            End If
            pathArquivo = ""
            MsgBox(GetExceptionInfo(ex, NameOf(ConsultarSituacaoLoteRps)), MsgBoxStyle.Critical, "Erro")
        End Try
        Return pathArquivo
    End Function

    ''' <summary>
    ''' Writes the request for the full result of a lot by protocol, following the same pattern as
    ''' ConsultarSituacaoLoteRps with a different root name.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String, protocolo As String) As String
        Dim pathArquivo As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, vSERIE, codEmpresa)
        Dim xmlWt As XmlTextWriter = Nothing
        Try
            xmlWt = New XmlTextWriter(pathArquivo, Encoding.UTF8)
            xmlWt.Formatting = Formatting.Indented

            With xmlWt
                .WriteStartDocument()

                ' The namespace is always set on this root, even for Manaus.
                .WriteStartElement("ConsultarLoteRpsEnvio", "http://www.e-nfs.com.br")

                .WriteStartElement("Prestador")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                .WriteEndElement()

                .WriteElementString("Protocolo", protocolo)

                .WriteEndElement()

                .Close()
            End With
        Catch ex As Exception
            If xmlWt IsNot Nothing Then
                xmlWt.Close()
            End If
            pathArquivo = ""
            MsgBox(GetExceptionInfo(ex, NameOf(ConsultarLoteRps)), MsgBoxStyle.Critical, "Erro")
        End Try
        Return pathArquivo
    End Function

    ''' <summary>
    ''' Writes the request that looks up an invoice by RPS number, serie and the configured RPS
    ''' type. numeroLote only takes part in the file name.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(codEmpresa As Integer, numeroNota As Integer, serie As String, numeroLote As Integer) As String
        Dim pathArquivo As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroNota, 0, serie, codEmpresa)
        Dim xmlWt As XmlTextWriter = Nothing
        Try
            xmlWt = New XmlTextWriter(pathArquivo, Encoding.UTF8)
            xmlWt.Formatting = Formatting.Indented

            With xmlWt
                .WriteStartDocument()

                .WriteStartElement("ConsultarNfseRpsEnvio", "http://www.e-nfs.com.br")

                .WriteStartElement("IdentificacaoRps")
                .WriteElementString("Numero", numeroNota.ToString)
                ' A Nothing serie makes ToString throw, which the Catch turns into an empty path.
                .WriteElementString("Serie", serie.ToString)
                .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                .WriteEndElement()

                .WriteStartElement("Prestador")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                .WriteEndElement()

                ' The root is never ended explicitly; Close ends it before the file is finished.
                .Close()
            End With
        Catch ex As Exception
            If xmlWt IsNot Nothing Then
                xmlWt.Close()
            End If
            pathArquivo = ""
            MsgBox(GetExceptionInfo(ex, NameOf(ConsultarNfsePorRps)), MsgBoxStyle.Critical, "Erro")
        End Try
        Return pathArquivo
    End Function

    ''' <summary>
    ''' Writes the request that looks up an invoice by its number. The number is also passed to
    ''' RetornaPathPorServico for the file name.
    ''' </summary>
    Public Shared Function ConsultarNfSe(codEmpresa As Integer, numeroLote As Integer, numeroNfSe As Integer) As String
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, numeroLote, 0, 0, vSERIE, codEmpresa, numeroNfSe)
        Dim xmlWt As XmlTextWriter = Nothing

        Try
            ' A failure to create the file, for example a bad path, lands in the Catch below.
            xmlWt = New XmlTextWriter(path, Encoding.UTF8)
            xmlWt.Formatting = Formatting.Indented

            With xmlWt
                .WriteStartDocument()

                .WriteStartElement("ConsultarNfseEnvio", "http://www.e-nfs.com.br")

                .WriteStartElement("Prestador")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                .WriteEndElement()

                .WriteElementString("NumeroNfse", numeroNfSe.ToString)

                .WriteEndElement()

                .Close()

            End With
        Catch ex As Exception
            If xmlWt IsNot Nothing Then
                xmlWt.Close()
            End If
            path = ""
            MsgBox(GetExceptionInfo(ex, "ConsultarNFSe"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Writes the cancellation request for one invoice number with the given cancellation code and
    ''' returns its path, or an empty string on failure.
    ''' </summary>
    Public Shared Function CancelarNfse(codEmpresa As Integer, numeroNfSe As Integer, codCancelamento As String) As String
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codEmpresa, numeroNfSe)
        Dim xmlWt As XmlTextWriter = Nothing

        Try
            xmlWt = New XmlTextWriter(path, Encoding.UTF8)
            xmlWt.Formatting = Formatting.Indented
            xmlWt.WriteStartDocument()
            ' As in the lot file, the namespace attribute is left off only when Cidade is exactly
            ' "MANAUS".
            xmlWt.WriteStartElement("CancelarNfseEnvio")
            If dadosEmpresa.Cidade <> "MANAUS" Then
                xmlWt.WriteAttributeString("xmlns", "http://www.e-nfs.com.br")
            End If
            xmlWt.WriteStartElement("Pedido")
            xmlWt.WriteStartElement("InfPedidoCancelamento")
            ' The request id is "id" followed by the invoice number, so invoice 123 gets "id123".
            xmlWt.WriteAttributeString("id", "id" & numeroNfSe.ToString())
            xmlWt.WriteStartElement("IdentificacaoNfse")
            xmlWt.WriteElementString("Numero", numeroNfSe.ToString())
            xmlWt.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
            xmlWt.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
            xmlWt.WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
            xmlWt.WriteEndElement() '  IdentificacaoNfse
            ' A Nothing codCancelamento makes ToString throw, which leaves an empty path and a
            ' message.
            xmlWt.WriteElementString("CodigoCancelamento", codCancelamento.ToString())
            xmlWt.WriteEndElement() '  InfPedidoCancelamento
            ' Pedido and the root are still open here; Close ends them before the file is
            ' finished.
            xmlWt.Close()
            ' Clearing the reference keeps the Catch from closing the writer a second time.
            xmlWt = Nothing
        Catch ex As Exception
            If xmlWt IsNot Nothing Then
                xmlWt.Close()
            End If
            path = ""
            MsgBox(GetExceptionInfo(ex, NameOf(CancelarNfse)), MsgBoxStyle.Critical, "Erro")
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Sends the file at pathArquivoAssinado to the service chosen by servico and saves the reply
    ''' under PATH_Respostas. Returns True when a reply is stored in any form. Returns False when no
    ''' reply arrives or an error happens before one does.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String,
                                       Optional certificado As X509Certificate2 = Nothing) As Boolean

        '
        ' Lógica pré parametrizada para evitar erros!
        '
        Dim url As String = dadosConfigurador.UrlWebService
        ' The reply keeps the request's file name: a request named lote.xml is saved as
        ' PATH_Respostas joined with lote.xml. The join is plain concatenation, so PATH_Respostas
        ' must already end with a separator.
        Dim nomeArquivo = System.IO.Path.GetFileName(pathArquivoAssinado)
        Dim pathResposta As String = PATH_Respostas & nomeArquivo

        '
        ' Variaveis Padrão
        '
        Dim stringResposta As String = String.Empty

        Try

            '
            ' Inicializando Variaveis se não Usa VS Vai Ficar Vermelho
            '
            Dim operacao As String = String.Empty
            Dim servicoHeader As String = String.Empty
            Dim servicoFooter As String = String.Empty

            '
            ' Controle para Montar Variaveis mesmo estruturas
            ' Que mudam somente por serviço
            '
            Select Case servico

                ' Sending and substitution share the reception operation, and the configured URL
                ' is used unchanged for both.
                Case Enumeradores.Servicos.EnviarLoteRps, Enumeradores.Servicos.SubstituirNfse

                    operacao = "RecepcionarLoteRPS"
                    servicoHeader = "<e:RecepcionarLoteRPS.Execute>"
                    servicoFooter = "</e:RecepcionarLoteRPS.Execute>"

                Case Enumeradores.Servicos.ConsultarSituacao
                    ' The other operations are reached by replacing the text "arecepcionarloterps"
                    ' in the configured URL. Replace is case-sensitive, so a URL without that
                    ' exact lowercase text is posted to unchanged.
                    url = url.Replace("arecepcionarloterps", "aconsultarsituacaoloterps")
                    operacao = "ConsultarSituacaoLoteRps"
                    servicoHeader = "<e:ConsultarSituacaoLoteRps.Execute>"
                    servicoFooter = "</e:ConsultarSituacaoLoteRps.Execute>"

                Case Enumeradores.Servicos.ConsultarLoteRps
                    url = url.Replace("arecepcionarloterps", "aconsultarloterps")
                    operacao = "ConsultarLoteRps"
                    servicoHeader = "<e:ConsultarLoteRps.Execute>"
                    servicoFooter = "</e:ConsultarLoteRps.Execute>"

                Case Enumeradores.Servicos.ConsultarNfsePorRps
                    url = url.Replace("arecepcionarloterps", "aconsultarnfseporrps")
                    operacao = "ConsultarNfsePorRps"
                    servicoHeader = "<e:ConsultarNfsePorRps.Execute>"
                    servicoFooter = "</e:ConsultarNfsePorRps.Execute>"

                Case Enumeradores.Servicos.ConsultarNfse
                    url = url.Replace("arecepcionarloterps", "aconsultarnfse")
                    operacao = "ConsultarNfse"
                    servicoHeader = "<e:ConsultarNfse.Execute>"
                    servicoFooter = "</e:ConsultarNfse.Execute>"

                Case Enumeradores.Servicos.CancelarNfse
                    url = url.Replace("arecepcionarloterps", "acancelarnfse")
                    operacao = "CancelarNfse"
                    servicoHeader = "<e:CancelarNfse.Execute>"
                    servicoFooter = "</e:CancelarNfse.Execute>"

            End Select

            '
            ' Verificando Esta Utilizando Certificado Digital
            '
            If operacao = "RecepcionarLoteRPS" OrElse operacao = "CancelarNfse" Then
                ' PossuiCertificado is called only for sending, substitution and cancellation; the
                ' queries skip it.
                PossuiCertificado(certificado)
            End If

            '
            ' Carregando Arquivo Assinado
            '
            Dim xmlDoc As New XmlDocument
            ' The request file is read here; a missing or malformed file throws before anything is
            ' sent and ends in the message branch.
            xmlDoc.Load(pathArquivoAssinado)

            Dim strXml As String = String.Empty
            strXml = xmlDoc.OuterXml
            ' Ampersands are escaped first. Otherwise the ampersands produced by the later
            ' replacements would be escaped again. For example, "<a>&</a>" becomes
            ' "&lt;a&gt;&amp;&lt;/a&gt;".
            strXml = strXml.Replace("&", "&amp;")
            strXml = strXml.Replace("<", "&lt;")
            strXml = strXml.Replace(">", "&gt;")
            ' Removes the escaped declaration only when it matches this exact lowercase form. Any
            ' other spelling stays inside the message text.
            strXml = strXml.Replace("&lt;?xml version=""1.0"" encoding=""utf-8""?&gt;", "")

            Dim soapEnvelope As String = String.Empty

            ' The envelope always declares the e prefix used by the operation wrapper and the
            ' header and data elements.
            soapEnvelope += "<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:e=""http://www.e-nfs.com.br"">"
            soapEnvelope += "<soapenv:Header/><soapenv:Body>"

            soapEnvelope += servicoHeader

            '
            ' Cabeçalho ;D
            '
            soapEnvelope += $"<e:Nfsecabecmsg>&lt;cabecalho versao=""201001""&gt;" &
                            "&lt;versaoDados&gt;V2010&lt;/versaoDados&gt;" &
                            "&lt;/cabecalho&gt;" &
                            "</e:Nfsecabecmsg>"

            ' The whole request travels as escaped text inside Nfsedadosmsg, not as child
            ' elements.
            soapEnvelope &= $"<e:Nfsedadosmsg>{strXml}</e:Nfsedadosmsg>"

            soapEnvelope += servicoFooter

            soapEnvelope += "</soapenv:Body></soapenv:Envelope>"

            '
            ' SOAP Action ;D
            '
            Dim soapAction As String = If(dadosEmpresa.Cidade.Equals("MANAUS"),
                                          $"http://www.e-nfs.com.braction/{("A" & operacao.ToUpper)}.Execute",
                                          String.Empty)

            ' ConfigurarPROXY runs before any certificate or timeout is applied to this client.
            Dim client As New RestClient(url)

            ConfigurarPROXY(client)

            ' A client certificate is attached only when one is passed, for any operation.
            If certificado IsNot Nothing Then
                client.ClientCertificates = New X509CertificateCollection()
                client.ClientCertificates.Add(certificado)
            End If

            ' The timeout comes straight from the configurator; RestSharp reads it in
            ' milliseconds.
            client.Timeout = dadosConfigurador.Timeout

            '
            ' Tratamento para Erros de Encoding;D
            '
            Dim enc As Encoding = Encoding.UTF8

            Dim request As New RestRequest(Method.POST)
            request.AddHeader("cache-control", "no-cache")
            ' BodyName of UTF-8 is "utf-8", so the header reads text/xml; charset="utf-8".
            request.AddHeader("content-type", $"text/xml; charset=""{enc.BodyName}""")

            ' SOAPAction is sent only for Manaus. Its value is a fixed prefix, "A", the operation
            ' in upper case and ".Execute", so ConsultarNfse gives ACONSULTARNFSE.Execute.
            If Not String.IsNullOrWhiteSpace(soapAction) Then
                request.AddHeader("SOAPAction", soapAction)
            End If

            ' With ParameterType.RequestBody, RestSharp uses the parameter name as the body
            ' content type, so the same text/xml value is repeated here.
            request.AddParameter($"text/xml; charset=""{enc.BodyName}""", soapEnvelope.Trim, ParameterType.RequestBody)

            ' RestSharp reports transport failures inside the response instead of throwing, so a
            ' dead endpoint usually reaches the empty-reply branch below.
            Dim response = client.Execute(request)

            ' Emptiness is judged from the raw bytes decoded as UTF-8, while the text that is kept
            ' comes from response.Content below.
            stringResposta = If(response.RawBytes IsNot Nothing, enc.GetString(response.RawBytes), String.Empty)

            If String.IsNullOrWhiteSpace(stringResposta) Then
                ' For a lot sent from Manaus, an empty reply returns False without the message.
                If Not (servico.Equals(Enumeradores.Servicos.EnviarLoteRps) AndAlso dadosEmpresa.Cidade.Equals("MANAUS")) Then
                    MsgBox("Não Houve Resposta do WebService, Possíveis Problemas: " & vbCrLf &
                           "- Nome da Cidade da Empresa Incorreto;" & vbCrLf &
                           "- Bloqueio por Proxy ou FireWall ;" & vbCrLf &
                           "- Problemas com Conexão" & vbCrLf &
                           "- Problemas com o WebService;", MsgBoxStyle.Information, "Informação")
                End If
                Return False
            Else
                ' Unescaping &lt;, &gt; and &quot; turns the XML embedded in the reply into real
                ' markup, and each declaration variant is removed. &amp; is left as is.
                stringResposta = response.Content?.Replace("&lt;", "<").Replace("&gt;", ">") _
                    .Replace("&quot;", """").Trim() _
                    .Replace(" standalone=""yes""", "") _
                    .Replace("<?xml version=""1.0"" encoding=""utf-8""?>", "") _
                    .Replace("<?xml version=""1.0"" encoding=""UTF-8""?>", "") _
                    .Replace("<?xml version=""1.0"" encoding=""ISO-8859-1""?>", "") _
                    .Replace("<?xml version=""1.0"" encoding=""utf-16""?>", String.Empty)
                Try
                    Try
                        ' RemoverElemento is tried first. If it throws, the nested Endereco
                        ' structure is renamed instead. Any failure in that fallback is swallowed
                        ' by the outer Try, keeping the text as it was.
                        stringResposta = Assinatura.RemoverElemento(stringResposta, "Endereco")
                    Catch ex As Exception
                        '
                        ' Ajuste, Alguns Municipos o Numero Não Vem, Tratar Somente Nestes Casos
                        ' Gera um Bug nos XML que Possuem Estrutura OK
                        '
                        stringResposta = XElement.Parse(stringResposta).ToString(SaveOptions.DisableFormatting)

                        ' The parse with DisableFormatting puts the reply on one line, so these
                        ' exact tag pairs can match. For example, "<Endereco><Endereco>Rua
                        ' X</Endereco><Numero>" becomes "<Endereco><Rua>Rua X</Rua><Numero>".
                        stringResposta = stringResposta.Replace("<Endereco><Endereco>", "<Endereco><Rua>")
                        stringResposta = stringResposta.Replace("</Endereco><Numero>", "</Rua><Numero>")
                        stringResposta = stringResposta.Replace("</Endereco><Numero/>", "</Rua><Numero/>")
                        stringResposta = stringResposta.Replace("</CodigoPais><Endereco>", "</CodigoPais><Rua>")
                        stringResposta = stringResposta.Replace("</Endereco><Bairro>", "</Rua><Bairro>")
                    End Try
                Catch ex As Exception

                End Try
            End If

            Dim dc As New XmlDocument()
            ' If the cleaned reply is not well-formed XML, LoadXml throws and the Catch saves it
            ' through GravarRetornoWsXmlPadrao instead.
            dc.LoadXml(stringResposta)
            ' Saving overwrites an earlier reply for the same request file name.
            dc.Save(pathResposta)

            Return True
        Catch ex As Exception
            ' Apenas Registrar e Continuar Processando;
            ' Não parar o Sistema por QQ Erro no WebService;
            '
            If (Not String.IsNullOrWhiteSpace(stringResposta)) Then
                ' A reply that arrived but could not be saved as XML is written in the standard
                ' return layout with the MensagemRetorno, Mensagem and ListaMensagemRetorno tag
                ' names, and the call still counts as successful.
                GravarRetornoWsXmlPadrao(servico, stringResposta, pathResposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            Else
                ' Without any reply text, the failure happened before or during the call.
                ' finalizarSqlTransaction runs, the error is shown, and the method falls through
                ' to False.
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, NameOf(TransmitirServicos)), MsgBoxStyle.Information, "Atenção")
            End If
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Hands the reply file and identifiers to ProcessarRespostaCompleta with the fixed arguments
    ''' True, False and Nothing, and returns its table unchanged.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfSe As String = "") As DataTable

        Dim respostaResultado As DataTable = ProcessarRespostaCompleta(servico, arquivoResposta, numeroRps, serieRps, numeroNfSe, True, False, Nothing)

        Return respostaResultado

    End Function

End Class
End Namespace
