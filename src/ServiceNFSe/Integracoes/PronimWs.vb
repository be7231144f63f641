Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Models
Imports ServiceNFSe.PRONIM_Maravilha_H

Namespace Integracoes
''' <summary>
''' Holds only Shared members, so all state lives outside it, chiefly in Util.Funcoes: company data
''' (dadosEmpresa), configurator settings (dadosConfigurador) and the current lot, series and
''' protocol globals. Request builders write an XML file to a path from RetornaPathPorServico and
''' return that path, or an empty string after showing a message box. TransmitirServicos sends a
''' file's content and saves the reply under PATH_Respostas with the same file name.
''' ProcessarRespostas turns a reply file into a DataTable and updates the database. The layout
''' family is chosen on each call from dadosEmpresa.Cidade.
''' </summary>
Public Class PronimWs

#Region "Métodos Principais"

    ''' <summary>
    ''' True when the company city is in either the 2.02 or the 2.03 list; every builder and
    ''' TransmitirServicos branch on this to choose between the version 1 shapes and the 2.0x
    ''' shapes.
    ''' </summary>
    Public Shared Function UtilizaLayoutV2Superior() As Boolean
        Return UtilizaLayoutV202() OrElse UtilizaLayoutV203()
    End Function

    ''' <summary>
    ''' Array.Contains does an exact, case-sensitive match against dadosEmpresa.Cidade, so a city
    ''' stored with accents, lower case or extra spaces is treated as a version 1 city.
    ''' </summary>
    Public Shared Function UtilizaLayoutV202() As Boolean
        Return {"SAQUAREMA", "CORONEL VIVIDA", "CACHOEIRA DO SUL", "MAGUEIRINHA",
            "NOVA PETROPOLIS", "RENASCENCA", "TAPERA", "ITAPERUNA", "JACAREZINHO", "MONTES CLAROS"}.Contains(Util.Funcoes.dadosEmpresa.Cidade)
    End Function
    ''' <summary>
    ''' RENASCENCA is listed here and in the 2.02 list; VersaoLayout tests the 2.02 list first, so
    ''' that city is given "2.02".
    ''' </summary>
    Public Shared Function UtilizaLayoutV203() As Boolean
        Return {"ITAPEJARA D'OESTE", "PATO BRANCO", "CLEVELANDIA", "SOLEDADE", "URUGUAIANA",
            "NAVIRAI", "ASSIS CHATEAUBRIAND", "CAMPO ERE", "CHOPINZINHO", "ITABIRA", "RENASCENCA", "VIAMAO", "SAO FRANCISCO DE ASSIS",
            "ARROIO DO SAL", "SANTO ANTONIO DE PADUA", "MONTENEGRO", "ELDORADO DO SUL", "PORTO FELIZ", "RIO PARDO", "ROSARIO DO SUL",
                                               "GUAPORE", "MIRASSOL", "ALEGRETE", "IJUI"}.Contains(Util.Funcoes.dadosEmpresa.Cidade)
    End Function

    ''' <summary>
    ''' Supplies the versao attribute of LoteRps and both version values in the SOAP header. The
    ''' empty result only occurs for cities outside both lists, and both places that use it are
    ''' reached only when UtilizaLayoutV2Superior is True.
    ''' </summary>
    Private Shared Function VersaoLayout() As String
        If UtilizaLayoutV202() Then
            Return "2.02"
        ElseIf UtilizaLayoutV203() Then
            Return "2.03"
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' Entry point for lot building: 2.0x cities get the synchronous lot shape and receive
    ''' informarAliquota, while version 1 cities ignore that flag. Both paths return False after
    ''' reporting an exception, True otherwise.
    ''' </summary>
    Public Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String,
                                     Optional informarAliquota As Boolean = False) As Boolean
        If UtilizaLayoutV2Superior() Then
            Return MontarXmlLayoutV200Superior(listaNotas, path, informarAliquota)
        Else
            Return MontarXmlLayoutV100(listaNotas, path)
        End If
    End Function

    ''' <summary>
    ''' Writes the version 1 EnviarLoteRpsEnvio document without an XML declaration, in UTF-8
    ''' without a byte order mark. It changes each NotaDados it receives: ClienteNaturezaOperacao
    ''' and DiscriminacaoServico are overwritten, and the caller's list sees those changes
    ''' afterwards.
    ''' </summary>
    Private Shared Function MontarXmlLayoutV100(listaNotas As List(Of NotaDados), path As String) As Boolean
        Dim xmlGeracao As New XmlTextWriter(path, New UTF8Encoding(False))
        ' When Unidade is "742", every Discriminacao gets an extra line naming its RPS number.
        Dim campoComReferenciaLoteRps As Boolean = Util.Funcoes.dadosEmpresa.Unidade = "742"

        Try
            With xmlGeracao
                .WriteStartElement("EnviarLoteRpsEnvio")
                .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                .WriteStartElement("LoteRps")
                ' The lot Id is "Id" plus vNUMEROLOTE, unless some note's RPS number equals the
                ' lot number numerically; then "_2" is appended so it differs from that note's
                ' InfRps Id, which is "Id" plus the RPS number. Example: lot "15" and RPS "15"
                ' give lot Id "Id15_2" and InfRps Id "Id15"; because Val is used, an RPS "015"
                ' also triggers the suffix.
                .WriteAttributeString("Id", "Id" + If(Not listaNotas.Exists(Function(x) Val(x.NumeroRps) = Val(Util.Funcoes.vNUMEROLOTE)), Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNUMEROLOTE & "_2"))
                ' Val turns the lot text into a Double, so leading zeros are dropped: "00015" is
                ' written as "15".
                .WriteElementString("NumeroLote", Val(Util.Funcoes.vNUMEROLOTE))
                .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                .WriteElementString("QuantidadeRps", listaNotas.Count.ToString)
                .WriteStartElement("ListaRps")
                For Each nota In listaNotas
                    .WriteStartElement("Rps")
                    .WriteStartElement("InfRps")
                    .WriteAttributeString("Id", "Id" & nota.NumeroRps)
                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", nota.NumeroRps)
                    .WriteElementString("Serie", nota.SerieRps)
                    ' TipoRps comes from the configurator for every note, not from the note
                    ' itself.
                    .WriteElementString("Tipo", Util.Funcoes.dadosConfigurador.TipoRps)
                    .WriteEndElement()
                    'Data e hora de Configuração do PC.
                    .WriteElementString("DataEmissao", nota.DataEmissao)
                    'Natureza da Operação
                    If nota.ClienteNaturezaOperacao = "4" Then
                        ' Natureza "4" is rewritten as "5" on the note object itself, so the
                        ' change persists; GerarXml builds each note twice and the rewrite simply
                        ' repeats with the same result.
                        nota.ClienteNaturezaOperacao = "5"
                    End If
                    ' An empty natureza falls back to the configurator default; by this point a
                    ' "4" has already become "5".
                    .WriteElementString("NaturezaOperacao", If(nota.ClienteNaturezaOperacao <> String.Empty, nota.ClienteNaturezaOperacao, Util.Funcoes.dadosConfigurador.NaturezaOperacao))

                    ' The special regime is only sent for Simples Nacional optants whose
                    ' configured regime is not "0"; the 2.0x builder drops the optant condition.
                    If Util.Funcoes.dadosEmpresa.OptanteSimples AndAlso
                        Util.Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then

                        .WriteElementString("RegimeEspecialTributacao", Util.Funcoes.dadosConfigurador.RegimeTributacao)
                    End If
                    ' Boolean flags follow the "1" for yes, "2" for no convention used throughout
                    ' both layouts.
                    .WriteElementString("OptanteSimplesNacional", If(Util.Funcoes.dadosEmpresa.OptanteSimples, "1", "2"))
                    .WriteElementString("IncentivadorCultural", If(Util.Funcoes.dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

                    .WriteElementString("Status", nota.Status)
                    .WriteStartElement("Servico")
                    .WriteStartElement("Valores")
                    ' Invariant culture with "F2" forces a dot separator and two decimals whatever
                    ' the PC locale: 1234.5 becomes "1234.50", never "1234,50".
                    .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorDeducoes", "0.00")
                    ' Federal withholdings are reported only when the matching Deduz flag is set;
                    ' otherwise the element is still present with "0.00".
                    .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))
                    ' ValorIss is always the computed ISS, while ValorIssRetido repeats it only
                    ' when DeduzISS is True and is "0.00" otherwise.
                    .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("BaseCalculo", nota.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                    ' The configurator decides how the rate is expressed: in percent form 0.025
                    ' becomes "2.50"; otherwise the fraction is written with four decimals,
                    ' "0.0250".
                    If Util.Funcoes.dadosConfigurador.InformaAliquotaISSEmValorPercentual Then
                        .WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString("F2", CultureInfo.InvariantCulture))
                    Else
                        .WriteElementString("Aliquota", nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                    End If
                    .WriteElementString("ValorLiquidoNfse", nota.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorIssRetido", If(nota.DeduzISS, nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("DescontoIncondicionado", "0.00")
                    .WriteEndElement()
                    ' The service item is rebuilt as its first two characters, a dot and its last
                    ' two: "0107" gives "01.07", "01.07" stays "01.07", and a three-digit "107"
                    ' gives "10.07".
                    .WriteElementString("ItemListaServico", Strings.Left(nota.ItemListaServico, 2) & "." & Strings.Right(nota.ItemListaServico, 2))
                    ' CNAE and municipal tax code are optional; blank values omit the element
                    ' rather than writing it empty.
                    If String.IsNullOrWhiteSpace(nota.CodigoCnae) = False Then
                        .WriteElementString("CodigoCnae", nota.CodigoCnae)
                    End If
                    If String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) = False Then
                        .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)
                    End If
                    ' The text comes from RetornaTextoNota and is stored back on the note before
                    ' being written, so the caller keeps the exact text that was sent.
                    nota.DiscriminacaoServico = Util.Funcoes.RetornaTextoNota(nota, True, True, True) & If(campoComReferenciaLoteRps, String.Format("{0}{1}", vbNewLine, $"REFERENTE AO RPS {nota.NumeroRps}"), "")
                    .WriteElementString("Discriminacao", nota.DiscriminacaoServico)
                    ' For natureza "1" the service municipality is the company's IBGE code; for
                    ' any other natureza it is the service-place code when filled, else the
                    ' client's general IBGE code.
                    .WriteElementString("CodigoMunicipio", If(nota.ClienteNaturezaOperacao = "1", Util.Funcoes.dadosEmpresa.IBGE, If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais)))
                    .WriteEndElement()
                    ' Prestador repeats the company CNPJ and omits the municipal registration when
                    ' it is empty.
                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    End If
                    .WriteEndElement() '          |            Fecha a TAG Prestador

                    .WriteStartElement("Tomador") '     <<<< abre TOMADOR 
                    .WriteStartElement("IdentificacaoTomador")
                    .WriteStartElement("CpfCnpj")
                    ' CnpjCpf carries a "Cpf" or "Cnpj" marker in front of the digits; the marker
                    ' picks the element and is stripped from the value. With neither marker the
                    ' CpfCnpj element is written with no child.
                    If nota.CnpjCpf.Contains("Cpf") Then
                        .WriteElementString("Cpf", nota.CnpjCpf.Replace("Cpf", ""))
                    ElseIf nota.CnpjCpf.Contains("Cnpj") Then
                        .WriteElementString("Cnpj", nota.CnpjCpf.Replace("Cnpj", ""))
                    End If
                    .WriteEndElement()
                    ' The client's municipal registration is written only when it has non-blank
                    ' text.
                    If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then
                        .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                    End If
                    .WriteEndElement() '          |            Fecha a TAG IdentificacaoTomador
                    .WriteElementString("RazaoSocial", nota.ClienteRazao)     '<<<<                  RAZAO SOCIAL DO TOMADOR

                    .WriteStartElement("Endereco") '<<                 Abre a tag Endereço dentro de Tomador
                    .WriteElementString("Endereco", nota.Endereco) '<<<<          ENDEREÇO DO TOMADOR
                    ' The house number is omitted only when FormaEnvioNumeroEndereco is NaoEnviar;
                    ' every other setting sends it.
                    If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("Numero", nota.EnderecoNumero) '<< NUMERO DO TOMADOR
                    End If
                    If Not String.IsNullOrWhiteSpace(nota.ClienteComplementoEndereco) Then '<                   Complemento tomador
                        ' The complement is cut to 60 characters; this layout reads
                        ' ClienteComplementoEndereco, while the 2.0x builder reads
                        ' ComplementoEndereco.
                        .WriteElementString("Complemento", Strings.Left(nota.ClienteComplementoEndereco, 60)) '<< Complemento do endereço do tomador
                    End If
                    .WriteElementString("Bairro", nota.Bairro) '<<<< BAIRRO
                    ' The address municipality uses IbgeNotaFiscal, which can differ from the
                    ' service municipality written inside Servico.
                    .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                    .WriteElementString("Uf", nota.Estado)
                    .WriteElementString("Cep", nota.Cep)
                    .WriteEndElement() '<<             Fecha a tag Endereço

                    ' Contato is written only if there is a phone or an e-mail; inside it each
                    ' child is written only when non-blank, and the e-mail list is first shortened
                    ' by RecuperarEmails to fit the length limit.
                    If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                        .WriteStartElement("Contato") '<<                     abre a tag contato.
                        If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then
                            .WriteElementString("Telefone", nota.ClienteTelefone) '<<<<< Telefone do tomador
                        End If
                        Dim emails = RecuperarEmails(nota.ClienteEmailNotaDigital)
                        If Not String.IsNullOrWhiteSpace(emails) Then
                            .WriteElementString("Email", emails) '<<<< email
                        End If
                        .WriteEndElement()
                    End If
                    ' Closes Tomador; ConstrucaoCivil that follows is a sibling of Tomador inside
                    ' InfRps.
                    .WriteEndElement()

                    ' ConstrucaoCivil is emitted only when the company IBGE code is exactly this
                    ' value; a missing obra code or ART is sent as "Não se aplica" instead of an
                    ' empty element.
                    If {"4124053"}.Contains(Util.Funcoes.dadosEmpresa.IBGE) Then
                        .WriteStartElement("ConstrucaoCivil")
                        .WriteElementString("CodigoObra", If(String.IsNullOrEmpty(nota.CodigoObra), "Não se aplica", nota.CodigoObra))
                        .WriteElementString("Art", If(String.IsNullOrEmpty(nota.Art), "Não se aplica", nota.Art))
                        .WriteEndElement()
                    End If

                    ' Closes InfRps; the WriteFullEndElement after it writes an explicit closing
                    ' Rps tag.
                    .WriteEndElement()
                    .WriteFullEndElement() '      |            Fecha a TAG Rps
                Next
            End With
            ' ListaRps, LoteRps and the root are never explicitly ended here; XmlTextWriter.Close
            ' closes every element still open before closing the file.
            xmlGeracao.Close()
        Catch ex As Exception
            ' On any exception the writer is closed, which can leave a partial file at path; the
            ' SQL transaction is finished and False tells the caller the lot was not built.
            xmlGeracao.Close()
            Util.Funcoes.finalizarSqlTransaction

            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "MontarXmlLayoutV100"), vbCritical, "Erro")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes the 2.0x EnviarLoteRpsSincronoEnvio document, without declaration and in UTF-8
    ''' without byte order mark. Unlike version 1, each note is an InfDeclaracaoPrestacaoServico
    ''' holding a nested Rps identification, the CNPJs are wrapped in CpfCnpj, and the regime and
    ''' Simples flags come after the Tomador and ConstrucaoCivil blocks.
    ''' </summary>
    Private Shared Function MontarXmlLayoutV200Superior(listaNotas As List(Of NotaDados), path As String, informarAliquota As Boolean) As Boolean
        Dim gerarXmlGeracao As New XmlTextWriter(path, New UTF8Encoding(False))
        Try
            With gerarXmlGeracao

                .WriteStartElement("EnviarLoteRpsSincronoEnvio")

                .WriteStartElement("LoteRps")
                ' Same lot Id rule as version 1: the "_2" suffix appears when some note's RPS
                ' number numerically equals the lot number.
                .WriteAttributeString("Id", "Id" + If(Not listaNotas.Exists(Function(x) Val(x.NumeroRps) = Val(Util.Funcoes.vNUMEROLOTE)), Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNUMEROLOTE & "_2"))

                ' The versao attribute is "2.02" or "2.03" depending on which city list matched
                ' first.
                .WriteAttributeString("versao", PronimWs.VersaoLayout())
                .WriteElementString("NumeroLote", Val(Util.Funcoes.vNUMEROLOTE))

                .WriteStartElement("CpfCnpj")
                .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                .WriteEndElement()

                .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                .WriteElementString("QuantidadeRps", listaNotas.Count.ToString)
                .WriteStartElement("ListaRps")

                For Each nota In listaNotas
                    .WriteStartElement("Rps")
                    .WriteStartElement("InfDeclaracaoPrestacaoServico")

                    ' The declaration Id joins RPS number and series with an underscore: RPS "15"
                    ' series "1" gives "Id15_1".
                    .WriteAttributeString("Id", "Id" + nota.NumeroRps & "_" & nota.SerieRps)

                    .WriteStartElement("Rps")
                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", nota.NumeroRps)
                    .WriteElementString("Serie", nota.SerieRps)
                    .WriteElementString("Tipo", Util.Funcoes.dadosConfigurador.TipoRps)
                    .WriteEndElement()

                    'Data e hora de Configuração do PC.
                    .WriteElementString("DataEmissao", Strings.Left(nota.DataEmissao, 10))
                    .WriteElementString("Status", nota.Status)
                    .WriteEndElement()

                    ' DataEmissao and Competencia both take only the first 10 characters of
                    ' DataEmissao, so a value in the form yyyy-MM-ddTHH:mm:ss is sent as
                    ' yyyy-MM-dd in both.
                    .WriteElementString("Competencia", Strings.Left(nota.DataEmissao, 10))

                    .WriteStartElement("Servico")
                    .WriteStartElement("Valores")

                    .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))

                    .WriteElementString("ValorDeducoes", "0.00")
                    .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))

                    ' The incidence municipality falls back to IbgeNotaFiscal here, while the
                    ' MunicipioIncidencia element written further down falls back to
                    ' IbgeClienteDadosGerais; the two can differ for the same note.
                    Dim ibgeIncidencia As String = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeNotaFiscal)
                    ' And binds tighter than OrElse, so ValorIss is written when natureza is 1 and
                    ' incidence is outside the company municipality, or the client is a CPF, or
                    ' ISS is retained. Otherwise natureza "3", "4" or "5" gets "0.00" and every
                    ' other case omits ValorIss: natureza "1" inside the company municipality, for
                    ' a CNPJ client without retention, writes none.
                    If nota.ClienteNaturezaOperacao = 1 And Not ibgeIncidencia.Equals(Util.Funcoes.dadosEmpresa.IBGE) OrElse nota.CnpjCpf.Contains("Cpf") OrElse nota.DeduzISS Then
                        .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    ElseIf {"3", "4", "5"}.Contains(nota.ClienteNaturezaOperacao) Then
                        .WriteElementString("ValorIss", "0.00")
                    End If

                    ' The rate is written, always as a percentage with two decimals, when ISS is
                    ' due outside the company municipality, when a Simples optant has ISS
                    ' retained, or when the caller forces it with informarAliquota. The
                    ' configurator's percent setting used in version 1 plays no part here.
                    If Not ibgeIncidencia.Equals(Util.Funcoes.dadosEmpresa.IBGE) OrElse (nota.DeduzISS And Util.Funcoes.dadosEmpresa.OptanteSimples) OrElse informarAliquota Then
                        .WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString("F2", CultureInfo.InvariantCulture))
                    End If

                    ' Both discounts are fixed at zero for every note.
                    .WriteElementString("DescontoIncondicionado", "0.00")
                    .WriteElementString("DescontoCondicionado", "0.00")
                    .WriteEndElement()

                    ' ResponsavelRetencao "1" accompanies IssRetido "1"; when ISS is not retained
                    ' the element is absent.
                    .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))
                    If nota.DeduzISS Then
                        .WriteElementString("ResponsavelRetencao", "1")
                    End If

                    ' The item code is sent as stored unless the city is in
                    ' FormataItemListaServico, which inserts the dot as version 1 always does.
                    Dim listaServico = nota.ItemListaServico
                    If FormataItemListaServico() Then
                        listaServico = Strings.Left(nota.ItemListaServico, 2) & "." & Strings.Right(nota.ItemListaServico, 2)
                    End If

                    .WriteElementString("ItemListaServico", listaServico)

                    If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then
                        .WriteElementString("CodigoCnae", nota.CodigoCnae)
                    End If

                    If Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) Then
                        .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)
                    End If

                    ' Same text source as version 1, without the RPS reference line.
                    nota.DiscriminacaoServico = Util.Funcoes.RetornaTextoNota(nota, True, True, True)
                    .WriteElementString("Discriminacao", nota.DiscriminacaoServico)

                    ' Unlike version 1, natureza "1" does not switch this to the company's IBGE
                    ' code.
                    .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))
                    ' The natureza value is sent as the exigibility code unchanged, without the
                    ' "4" to "5" rewrite that version 1 applies.
                    .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                    .WriteElementString("MunicipioIncidencia", If(String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeClienteDadosGerais, nota.IbgeIncidenciaIss))
                    .WriteEndElement()

                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    ' The company municipal registration is written even when empty, unlike the
                    ' other Prestador blocks in this class.
                    .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    .WriteEndElement()

                    .WriteStartElement("Tomador")
                    .WriteStartElement("IdentificacaoTomador")

                    .WriteStartElement("CpfCnpj")
                    ' Only values containing "Cpf" go out as Cpf; anything else, including values
                    ' with no marker, is sent as Cnpj, and both markers are stripped from the
                    ' digits.
                    .WriteElementString(If(nota.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    .WriteEndElement()
                    If Not String.IsNullOrEmpty(nota.ClienteInscricaoMunicipal) Then
                        ' Free-text fields are cut with Strings.Left to fixed maximums: 15 for
                        ' this registration, then 150 for razão social, 125 for street, 10 for
                        ' number, 60 for complement and district, and 80 for e-mail.
                        .WriteElementString("InscricaoMunicipal", Strings.Left(nota.ClienteInscricaoMunicipal, 15))
                    End If

                    .WriteEndElement()

                    .WriteElementString("RazaoSocial", Strings.Left(nota.ClienteRazao, 150))

                    .WriteStartElement("Endereco")
                    .WriteElementString("Endereco", Strings.Left(nota.Endereco, 125))
                    If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("Numero", Strings.Left(nota.EnderecoNumero, 10))
                    End If
                    If Not nota.ComplementoEndereco = String.Empty Then
                        .WriteElementString("Complemento", Strings.Left(nota.ComplementoEndereco, 60))
                    End If
                    .WriteElementString("Bairro", Strings.Left(nota.Bairro, 60))
                    .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                    .WriteElementString("Uf", nota.Estado)
                    .WriteElementString("Cep", nota.Cep)
                    .WriteEndElement()

                    ' Uses <> "" rather than a blank check, so a whitespace-only phone or e-mail
                    ' still produces elements; VB string comparison treats Nothing as "", so
                    ' missing values are skipped. The e-mail is cut at 80 characters instead of at
                    ' address boundaries as RecuperarEmails does.
                    If nota.ClienteTelefone <> "" Or nota.ClienteEmailNotaDigital <> "" Then
                        .WriteStartElement("Contato")
                        If nota.ClienteTelefone <> "" Then
                            .WriteElementString("Telefone", nota.ClienteTelefone)
                        End If
                        If nota.ClienteEmailNotaDigital <> "" Then
                            .WriteElementString("Email", Strings.Left(nota.ClienteEmailNotaDigital, 80))
                        End If

                        .WriteEndElement()

                    End If
                    ' Closes Tomador; construction and tax flags follow as its siblings.
                    .WriteEndElement()

                    ' The construction block is tied to a different IBGE code here than in version
                    ' 1.
                    If {"4118501"}.Contains(Util.Funcoes.dadosEmpresa.IBGE) Then
                        .WriteStartElement("ConstrucaoCivil")
                        .WriteElementString("CodigoObra", If(String.IsNullOrEmpty(nota.CodigoObra), "Não se aplica", nota.CodigoObra))
                        .WriteElementString("Art", If(String.IsNullOrEmpty(nota.Art), "Não se aplica", nota.Art))
                        .WriteEndElement()
                    End If

                    ' The special regime is sent whenever it is not "0", whether or not the
                    ' company is a Simples optant.
                    If Util.Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then
                        .WriteElementString("RegimeEspecialTributacao", Util.Funcoes.dadosConfigurador.RegimeTributacao)
                    End If
                    .WriteElementString("OptanteSimplesNacional", If(Util.Funcoes.dadosEmpresa.OptanteSimples, "1", "2"))
                    .WriteElementString("IncentivoFiscal", If(Util.Funcoes.dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                    ' Closes InfDeclaracaoPrestacaoServico, then the outer Rps on the next step.
                    .WriteEndElement()
                    .WriteEndElement()
                Next

                ' Closes ListaRps; LoteRps and the root are closed by Close below.
                .WriteFullEndElement()
            End With
            gerarXmlGeracao.Close()
        Catch ex1 As Exception
            gerarXmlGeracao.Close()
            Util.Funcoes.finalizarSqlTransaction()

            MsgBox(Util.Funcoes.GetExceptionInfo(ex1, "MontarXmlLayoutV200Superior"), vbCritical, "Erro")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Cities whose service item is written with a dot in the 2.0x lot and in substitution
    ''' requests. Several names here are in neither layout list, so for those cities the list only
    ''' affects SubstituirNFSe.
    ''' </summary>
    Private Shared Function FormataItemListaServico() As Boolean
        Return {"CORONEL VIVIDA", "CACHOEIRA DO SUL", "ITAPEJARA D'OESTE", "SAQUAREMA", "SANTA TEREZINHA DE ITAIPU", "PATO BRANCO", "ITAPERUNA",
            "CAMAQUA", "SOLEDADE", "CLEVELANDIA", "NAVIRAI", "URUGUAIANA", "ASSIS CHATEAUBRIAND", "CAMPO ERE", "CHOPINZINHO", "ITABIRA",
            "RENASCENCA", "ROLANDIA", "VIAMAO", "ALTONIA", "QUARAI", "SAO FRANCISCO DE ASSIS", "ARROIO DO SAL", "TAPERA", "SANTO ANTONIO DE PADUA",
            "MONTENEGRO", "ELDORADO DO SUL", "ROSARIO DO SUL", "RIO PARDO", "PORTO FELIZ", "JACAREZINHO", "GUAPORE", "MIRASSOL", "ALEGRETE", "MONTES CLAROS", "IJUI"}.Contains(Util.Funcoes.dadosEmpresa.Cidade)
    End Function

    ''' <summary>
    ''' Builds the lot file at the service path, then builds each note again alone into a temporary
    ''' file in the application folder, stores it with GravarXmlRps under lot, RPS number and
    ''' series, and deletes it. Returns the lot path, or an empty string when the lot could not be
    ''' built or any later step threw.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of NotaDados), Optional informarAliquota As Boolean = False) As String
        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, "", False)
        Try
            ' A previous lot file at the same path is removed before writing.
            If File.Exists(path) Then
                File.Delete(path)
            End If

            ' MontarXml has already shown its own error message, so only the empty result is
            ' returned here.
            If Not PronimWs.MontarXml(listaNotas, path, informarAliquota) Then
                Return String.Empty
            End If

            listaNotas.ForEach(
                Sub(x)
                    ' One temporary file per note, named from number and series: RPS 15 series 1
                    ' gives TempPronimWs15_1.xml. Each single-note file carries the same lot
                    ' number and QuantidadeRps 1.
                    Dim tempPath As String = $"{Application.StartupPath}\TempPronimWs{x.NumeroRps}_{x.SerieRps}.xml"
                    PronimWs.MontarXml(New List(Of NotaDados) From {x}, tempPath, informarAliquota)
                    Util.Funcoes.GravarXmlRps(tempPath, Util.Funcoes.dadosEmpresa.CodEmpresa, Util.Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                    File.Delete(tempPath)
                End Sub)
        Catch ex As Exception
            ' Returning an empty path signals failure even when the lot file was written before
            ' the exception.
            path = String.Empty

            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "GerarXml"), vbCritical, "Erro")
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Builds the lot situation query. It has no layout branch, so Cnpj sits directly under
    ''' Prestador for every city. The writer is indented, starts with an XML declaration and uses
    ''' Encoding.UTF8, whereas lot files pass UTF8Encoding(False) to leave out the byte order mark.
    ''' </summary>
    Public Shared Function ConsultarSituacaoLoteRps(codigoEmpresa As Integer, protocolo As String, numeroLote As String) As String
        Dim pathConsultaSituacao As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarSituacao, False, numeroLote, 0, 0, Util.Funcoes.vSERIE, codigoEmpresa, "", False)
        ' Monta Objetos para a geração do XML
        Dim xmlSituacao As XmlTextWriter
        ' The writer is created before Try, so a failure to open the file reaches the caller
        ' instead of the message box.
        xmlSituacao = New XmlTextWriter(pathConsultaSituacao, Text.Encoding.UTF8)
        xmlSituacao.Formatting = Formatting.Indented

        Try
            With xmlSituacao
                .WriteStartDocument()
                .WriteStartElement("ConsultarSituacaoLoteRpsEnvio")
                .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                .WriteStartElement("Prestador")
                .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                    .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                End If
                .WriteEndElement()
                .WriteElementString("Protocolo", protocolo)
                .WriteEndElement()
                .Close()
            End With
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine + "Método: ConsultarLoteRpsEnvio.", MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        ' Assigning to the function name sets the return value; this is reached only when the
        ' document was written and closed.
        ConsultarSituacaoLoteRps = pathConsultaSituacao ' Variável de retorno da Função
    End Function

    ''' <summary>
    ''' Builds the lot query. The two branches differ only in wrapping the company CNPJ in CpfCnpj
    ''' for 2.0x cities; the protocol comes from the argument, not from vPROTOCOLO.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(codigoEmpresa As Integer, protocolo As String, numeroLote As String) As String
        Dim pathConsultaLote As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, 0, 0, Util.Funcoes.vSERIE, codigoEmpresa, "", False)
        ' Monta Objetos para a geração do XML
        Dim xmlSituacao As XmlTextWriter = Nothing

        Try
            xmlSituacao = New XmlTextWriter(pathConsultaLote, Text.Encoding.UTF8)

            With xmlSituacao
                If PronimWs.UtilizaLayoutV2Superior() Then
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarLoteRpsEnvio")
                    .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                    .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    End If
                    .WriteEndElement()
                    .WriteElementString("Protocolo", protocolo)
                    .WriteEndElement()
                    .Close()
                Else
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarLoteRpsEnvio")
                    .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                    .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    End If
                    .WriteEndElement()
                    .WriteElementString("Protocolo", protocolo)
                    .WriteEndElement()
                    .Close()
                End If
            End With
        Catch ex As Exception
            ' The writer is still Nothing if its creation failed, hence the check before closing.
            If xmlSituacao IsNot Nothing Then
                xmlSituacao.Close()
            End If

            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarLoteRps"), vbCritical, "Informação")
            Return String.Empty
        End Try

        ConsultarLoteRps = pathConsultaLote ' Variável de retorno da Função
    End Function

    ''' <summary>
    ''' Builds the query for the NFS-e issued from one RPS. The RPS number is also passed to
    ''' RetornaPathPorServico, so each RPS gets its own request path; as in ConsultarLoteRps, the
    ''' layouts differ only in the CpfCnpj wrapper.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(codigoEmpresa As Integer, numeroRps As String, serie As String, numeroLote As String) As String
        Dim pathConsultaNFSePorRPS As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, 0, serie, codigoEmpresa, "", False)
        ' Monta Objetos para a geração do XML
        Dim xmlNFSePorRPS As XmlTextWriter = Nothing

        Try
            xmlNFSePorRPS = New XmlTextWriter(pathConsultaNFSePorRPS, Text.Encoding.UTF8)
            With xmlNFSePorRPS
                If PronimWs.UtilizaLayoutV2Superior() Then
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarNfseRpsEnvio")
                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", numeroRps)
                    .WriteElementString("Serie", serie)
                    .WriteElementString("Tipo", Util.Funcoes.dadosConfigurador.TipoRps)
                    .WriteEndElement()
                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    End If
                    .WriteEndElement()
                    ' WriteFullEndElement writes an explicit closing tag for the root before
                    ' Close.
                    .WriteFullEndElement()
                    .Close()
                Else
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarNfseRpsEnvio")
                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", numeroRps)
                    .WriteElementString("Serie", serie)
                    .WriteElementString("Tipo", Util.Funcoes.dadosConfigurador.TipoRps)
                    .WriteEndElement()
                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    End If
                    .WriteEndElement()
                    .WriteFullEndElement()
                    .Close()
                End If
            End With
        Catch ex As Exception
            If xmlNFSePorRPS IsNot Nothing Then
                xmlNFSePorRPS.Close()
            End If

            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "ConsultarNfsePorRps"), vbCritical, "Informação")
            Return String.Empty
        End Try

        ConsultarNfsePorRps = pathConsultaNFSePorRPS ' Variável de retorno da Função
    End Function

    ''' <summary>
    ''' Writes the version 1 NFS-e query into a writer whose declaration the caller has already
    ''' written. It always returns True; CDate parses the dates with the current culture and throws
    ''' on invalid text, which ConsultarNfse catches. The root is left open for the caller's Close.
    ''' </summary>
    Private Shared Function GerarXMLConsultarNfseV100(ByRef xml As XmlTextWriter, dataInicial As String,
                                                      dataFinal As String, cnpjCpf As String, numeroNfse As String) As Boolean
        With xml
            .WriteStartElement("ConsultarNfseEnvio")
            .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
            .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
            .WriteStartElement("Prestador")
            .WriteStartElement("CpfCnpj")
            .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
            .WriteEndElement()
            If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
            End If
            .WriteEndElement()
            .WriteElementString("NumeroNfse", numeroNfse)
            .WriteStartElement("PeriodoEmissao")
            ' Dates are normalized to yyyy-MM-dd whatever form the caller passed in.
            .WriteElementString("DataInicial", Format(CDate(dataInicial), "yyyy-MM-dd").ToString)
            .WriteElementString("DataFinal", Format(CDate(dataFinal), "yyyy-MM-dd"))
            .WriteEndElement()
            .WriteStartElement("Tomador")
            .WriteStartElement("CpfCnpj")
            ' Any value without the "Cpf" marker is sent as Cnpj.
            .WriteElementString(If(cnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), cnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
            .WriteEndElement()
            .WriteEndElement()
        End With

        Return True
    End Function

    ''' <summary>
    ''' Writes the 2.0x query for services rendered, asking for page 1 only, and closes its root
    ''' itself. Its company block always writes the municipal registration, even when empty.
    ''' </summary>
    Private Shared Function GerarXMLConsultarNfseV200Superior(ByRef xml As XmlTextWriter, dataInicial As String,
                                                              dataFinal As String, cnpjCpf As String, numeroNfse As String) As Boolean
        With xml
            .WriteStartElement("ConsultarNfseServicoPrestadoEnvio")
            .WriteStartElement("Prestador")
            .WriteStartElement("CpfCnpj")
            .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
            .WriteEndElement()
            .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
            .WriteEndElement()
            .WriteElementString("NumeroNfse", numeroNfse)
            .WriteStartElement("PeriodoEmissao")
            .WriteElementString("DataInicial", Format(CDate(dataInicial), "yyyy-MM-dd").ToString)
            .WriteElementString("DataFinal", Format(CDate(dataFinal), "yyyy-MM-dd"))
            .WriteEndElement()
            .WriteStartElement("Tomador")
            .WriteStartElement("CpfCnpj")
            ' The test is reversed from version 1: only values with the "Cnpj" marker are sent as
            ' Cnpj, so an unmarked document number goes out as Cpf here but as Cnpj in version 1.
            .WriteElementString(If(cnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), cnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
            .WriteEndElement()
            .WriteEndElement()
            .WriteElementString("Pagina", 1)
            .WriteEndElement()
        End With

        Return True
    End Function

    ''' <summary>
    ''' Opens the writer, writes the declaration and hands the writer to the layout builder. The
    ''' NFS-e number goes into RetornaPathPorServico, so different numbers get different files. Any
    ''' exception, including an invalid date, closes the writer and returns an empty string.
    ''' </summary>
    Public Shared Function ConsultarNfse(codigoEmpresa As Integer, dataInicial As String, dataFinal As String,
                                         cnpjCpf As String, numeroNfse As String) As String
        Dim pathConsultaNFSe As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, Util.Funcoes.vNUMEROLOTE, 0, 0, Util.Funcoes.vSERIE, codigoEmpresa, numeroNfse, False)
        Dim xmlNFSe As XmlTextWriter = Nothing
        Try
            ' Monta Objetos para a geração do XML
            xmlNFSe = New XmlTextWriter(pathConsultaNFSe, Text.Encoding.UTF8)
            With xmlNFSe
                .Formatting = Formatting.Indented
                .WriteStartDocument()

                If PronimWs.UtilizaLayoutV2Superior() Then
                    If Not GerarXMLConsultarNfseV200Superior(xmlNFSe, dataInicial, dataFinal, cnpjCpf, numeroNfse) Then Return String.Empty
                ElseIf Not GerarXMLConsultarNfseV100(xmlNFSe, dataInicial, dataFinal, cnpjCpf, numeroNfse) Then
                    Return String.Empty
                End If

                .Close()
            End With
        Catch ex As Exception
            If xmlNFSe IsNot Nothing Then
                xmlNFSe.Close()
            End If
            ' Only the exception message is shown, without the method name that other handlers
            ' add.
            MsgBox(ex.Message, vbCritical, "Informação")
            Return String.Empty
        End Try

        ConsultarNfse = pathConsultaNFSe ' Variável de retorno da Função
    End Function

    ''' <summary>
    ''' Builds the cancellation request. 2.0x cities get an Id on InfPedidoCancelamento, a CpfCnpj
    ''' wrapper and the caller's codCancelamento, which by default yields an empty element; version
    ''' 1 cities ignore codCancelamento and always send "E46".
    ''' </summary>
    Public Shared Function CancelarNfse(numeroNfse As String, codigoEmpresa As Integer, Optional codCancelamento As String = "") As String
        Dim pathCancelarNfse As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, 0, 0, 0, String.Empty, codigoEmpresa, numeroNfse, False)
        Dim xmlCancelarNF As XmlTextWriter = Nothing
        Try
            xmlCancelarNF = New XmlTextWriter(pathCancelarNfse, Text.Encoding.UTF8)
            xmlCancelarNF.WriteStartDocument()

            If PronimWs.UtilizaLayoutV2Superior() Then
                With xmlCancelarNF
                    .WriteStartElement("CancelarNfseEnvio")
                    .WriteStartElement("Pedido")
                    .WriteStartElement("InfPedidoCancelamento")
                    ' The Id keeps the number as given while Numero passes through Val: "000123"
                    ' gives Id "Id000123" and Numero "123".
                    .WriteAttributeString("Id", "Id" & numeroNfse.ToString)
                    .WriteStartElement("IdentificacaoNfse")
                    .WriteElementString("Numero", Val(numeroNfse).ToString)
                    .WriteStartElement("CpfCnpj") : .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ) : .WriteEndElement()
                    If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    End If
                    .WriteElementString("CodigoMunicipio", Util.Funcoes.dadosEmpresa.IBGE)
                    .WriteEndElement()
                    .WriteElementString("CodigoCancelamento", codCancelamento)
                    .WriteEndElement()
                    .WriteEndElement()
                End With
            Else
                With xmlCancelarNF
                    .WriteStartElement("CancelarNfseEnvio")
                    .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                    .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                    .WriteStartElement("Pedido")
                    .WriteStartElement("InfPedidoCancelamento")
                    .WriteStartElement("IdentificacaoNfse")
                    .WriteElementString("Numero", Val(numeroNfse).ToString)
                    .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                    End If
                    .WriteElementString("CodigoMunicipio", Util.Funcoes.dadosEmpresa.IBGE)
                    .WriteEndElement()
                    .WriteElementString("CodigoCancelamento", "E46")
                    .WriteEndElement()
                    .WriteEndElement()
                End With
            End If

            ' Close flushes the file before its path is returned.
            xmlCancelarNF.Close()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine + "Método: cancelarNfse", vbCritical, "Informação")
            Return String.Empty
        End Try

        CancelarNfse = pathCancelarNfse ' Variável de retorno da Função

    End Function

    ''' <summary>
    ''' Delegates to PadraoAbrasf.GerarXmlSubstituicaoV200 with version "2.03" for every city,
    ''' whatever VersaoLayout would give, and with FormataItemListaServico deciding the dotted item
    ''' format. Returns the path, or an empty string after ending the transaction and showing a
    ''' message.
    ''' </summary>
    Public Shared Function SubstituirNFSe(numeroNFse As String, listaNotas As List(Of NotaDados), motivoCancelamento As String, codigoMunicipio As String) As String

        Try
            Dim pathSubstituicao As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, String.Empty, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf,
                      Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, numeroNFse, False)
            PadraoAbrasf.GerarXmlSubstituicaoV200(listaNotas, numeroNFse, motivoCancelamento, codigoMunicipio, pathSubstituicao, String.Empty, "2.03", FormataItemListaServico(), True,
                      Encoding.UTF8, True, True, True, False, False, False, 2, False)
            Return pathSubstituicao
        Catch ex As Exception
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(ex.Message & vbNewLine & "Método: SubstituirNFSe", vbInformation, "Informação")
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Sends the XML file at pathArquivoAssinado and saves the reply under PATH_Respostas with the
    ''' same file name. Returns True when reply text was received, including replies carrying
    ''' errors, and False only when no reply came back or an exception happened before any reply
    ''' text arrived.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean
        Dim urlWSService As String = Util.Funcoes.dadosConfigurador.UrlWebService
        Dim cidadeEmpresa = Util.Funcoes.dadosEmpresa.Cidade
        Dim xmlRetorno As String = String.Empty
        ' The file is reloaded as an XmlDocument so OuterXml yields its markup as one string for
        ' the request.
        Dim xmlEnvio As New XmlDocument
        Dim nomeArquivo = IO.Path.GetFileName(pathArquivoAssinado)
        Dim pathRetorno As String = Util.Funcoes.PATH_Respostas & nomeArquivo

        Try
            xmlEnvio.Load(pathArquivoAssinado)

            ' Turning off Expect100Continue stops .NET from sending the "Expect: 100-continue"
            ' header; ServicePointManager settings are process-wide and stay in force for later
            ' requests.
            Net.ServicePointManager.Expect100Continue = False

            Dim stringErroRequisicao As String = String.Empty

            Dim nomeServico As String = String.Empty
            ' The proxy call takes its arguments as an object array; here that is the single
            ' request XML string.
            Dim args = New Object() {xmlEnvio.OuterXml}
            ' This name is used only in the MARAVILHA branch; services without a case, such as
            ' EnviarLoteRpsSincrono and SubstituirNfse, leave it empty.
            Select Case servico
                Case Enumeradores.Servicos.EnviarLoteRps
                    nomeServico = "RecepcionarLoteRps"
                Case Enumeradores.Servicos.ConsultarSituacao
                    nomeServico = "ConsultarSituacaoLoteRps"
                Case Enumeradores.Servicos.ConsultarLoteRps
                    nomeServico = "ConsultarLoteRps"
                Case Enumeradores.Servicos.ConsultarNfsePorRps
                    nomeServico = "ConsultarNfsePorRps"
                Case Enumeradores.Servicos.ConsultarNfse
                    nomeServico = "ConsultarNfse"
                Case Enumeradores.Servicos.CancelarNfse
                    nomeServico = "CancelarNfse"
            End Select

            ' MARAVILHA goes through proxy classes instead of a hand-built envelope:
            ' AmbienteProducao picks the production or homologation namespace, sending and
            ' cancelling use the Geracao client, and all queries use the Consultas client. Errors
            ' come back in stringErroRequisicao rather than as exceptions.
            If cidadeEmpresa = "MARAVILHA" Then
                If Util.Funcoes.dadosConfigurador.AmbienteProducao Then
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRps, Enumeradores.Servicos.CancelarNfse
                            Util.Funcoes.RequisicaoWebService(Of PRONIM_Maravilha_P.basic_INFSEGeracao)(nomeServico, args, certificado, xmlRetorno, stringErroRequisicao)
                        Case Enumeradores.Servicos.ConsultarSituacao, Enumeradores.Servicos.ConsultarLoteRps,
                                Enumeradores.Servicos.ConsultarNfsePorRps, Enumeradores.Servicos.ConsultarNfse
                            Util.Funcoes.RequisicaoWebService(Of PRONIM_Maravilha_P.basic_INFSEConsultas)(nomeServico, args, certificado, xmlRetorno, stringErroRequisicao)
                    End Select
                Else
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRps, Enumeradores.Servicos.CancelarNfse
                            Util.Funcoes.RequisicaoWebService(Of PRONIM_Maravilha_H.basic_INFSEGeracao)(nomeServico, args, certificado, xmlRetorno, stringErroRequisicao)
                        Case Enumeradores.Servicos.ConsultarSituacao, Enumeradores.Servicos.ConsultarLoteRps,
                                Enumeradores.Servicos.ConsultarNfsePorRps, Enumeradores.Servicos.ConsultarNfse
                            Util.Funcoes.RequisicaoWebService(Of PRONIM_Maravilha_H.basic_INFSEConsultas)(nomeServico, args, certificado, xmlRetorno, stringErroRequisicao)
                    End Select
                End If
            Else
                ' Other cities build the SOAP envelope by hand. The 2.0x operation names include
                ' the synchronous lot and substitution, and ConsultarNfse maps to
                ' ConsultarNfseServicoPrestado to match the root written by
                ' GerarXMLConsultarNfseV200Superior.
                If UtilizaLayoutV2Superior() Then
                    Dim nomeServicoComplemento As String = String.Empty
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                            nomeServicoComplemento = "EnviarLoteRpsSincrono"
                        Case Enumeradores.Servicos.EnviarLoteRps
                            nomeServicoComplemento = "RecepcionarLoteRps"
                        Case Enumeradores.Servicos.ConsultarSituacao
                            nomeServicoComplemento = "ConsultarSituacaoLoteRps"
                        Case Enumeradores.Servicos.ConsultarLoteRps
                            nomeServicoComplemento = "ConsultarLoteRps"
                        Case Enumeradores.Servicos.ConsultarNfsePorRps
                            nomeServicoComplemento = "ConsultarNfsePorRps"
                        Case Enumeradores.Servicos.ConsultarNfse
                            nomeServicoComplemento = "ConsultarNfseServicoPrestado"
                        Case Enumeradores.Servicos.CancelarNfse
                            nomeServicoComplemento = "CancelarNfse"
                        Case Enumeradores.Servicos.SubstituirNfse
                            nomeServicoComplemento = "SubstituirNfse"
                    End Select

                    ' The 2.0x envelope carries a cabecalho header with VersaoLayout as both the
                    ' versao attribute and versaoDados; the request XML travels inside CDATA, so
                    ' it is sent as text without escaping.
                    Dim soapEnvelope As String = "<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">" +
                                                    String.Format("<Header><cabecalho xmlns=""http://tempuri.org/"" versao=""{0}""><versaoDados><![CDATA[{1}]]></versaoDados></cabecalho></Header>", PronimWs.VersaoLayout(), PronimWs.VersaoLayout()) +
                                                            "<Body>" +
                                                                "<" & nomeServicoComplemento & " xmlns=""http://tempuri.org/"">" +
                                                                        "<xmlEnvio><![CDATA[" & xmlEnvio.OuterXml & "]]></xmlEnvio>" +
                                                                "</" & nomeServicoComplemento & ">" +
                                                            "</Body>" +
                                                    "</Envelope>"

                    ' These are global settings: the callback accepts the server certificate only
                    ' when there are no SSL policy errors, and SecurityProtocol allows SSL 3.0,
                    ' TLS 1.0 and TLS 1.2.
                    Net.ServicePointManager.ServerCertificateValidationCallback = Function(s, certificate, chain, policyErrors) policyErrors = SslPolicyErrors.None
                    Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls12

                    ' The SOAP action uses the INFSEGeracao interface for sending, synchronous
                    ' sending, cancelling and substitution, and INFSEConsultas for every query.
                    Dim acao As String = If(servico.Equals(Enumeradores.Servicos.EnviarLoteRps) OrElse servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) OrElse servico.Equals(Enumeradores.Servicos.CancelarNfse) OrElse servico.Equals(Enumeradores.Servicos.SubstituirNfse), $"http://tempuri.org/INFSEGeracao/{nomeServicoComplemento}", $"http://tempuri.org/INFSEConsultas/{nomeServicoComplemento}")
                    ' A False result becomes an exception; if some reply text was already
                    ' received, the catch block still saves it and returns True.
                    If Not Util.Funcoes.RequisicaoWebServiceRestSharp(servico, acao, urlWSService, soapEnvelope, xmlRetorno, certificado, True, Nothing, True, False, True, False, Nothing, "") Then Throw New Exception("Falha ao realizar requisição.")
                Else
                    ' Version 1 cities get an envelope with no header, and their operation list
                    ' has no synchronous or substitution entries.
                    Dim nomeServicoComplemento As String = String.Empty
                    Select Case servico
                        Case Enumeradores.Servicos.EnviarLoteRps
                            nomeServicoComplemento = "RecepcionarLoteRps"
                        Case Enumeradores.Servicos.ConsultarSituacao
                            nomeServicoComplemento = "ConsultarSituacaoLoteRps"
                        Case Enumeradores.Servicos.ConsultarLoteRps
                            nomeServicoComplemento = "ConsultarLoteRps"
                        Case Enumeradores.Servicos.ConsultarNfsePorRps
                            nomeServicoComplemento = "ConsultarNfsePorRps"
                        Case Enumeradores.Servicos.CancelarNfse
                            nomeServicoComplemento = "CancelarNfse"
                    End Select

                    Dim soapEnvelope As String = String.Empty

                    soapEnvelope = soapEnvelope & "<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">"
                    soapEnvelope = soapEnvelope & "<Body>"
                    soapEnvelope = soapEnvelope & String.Format("<{0} xmlns=""http://tempuri.org/"">", nomeServicoComplemento)
                    soapEnvelope = soapEnvelope & String.Format("<xmlEnvio><![CDATA[{0}]]></xmlEnvio>", xmlEnvio.OuterXml)
                    soapEnvelope = soapEnvelope & String.Format("</{0}>", nomeServicoComplemento)
                    soapEnvelope = soapEnvelope & "</Body>"
                    soapEnvelope = soapEnvelope & "</Envelope>"

                    Net.ServicePointManager.Expect100Continue = False
                    Net.ServicePointManager.ServerCertificateValidationCallback = Function(s, certificate, chain, policyErrors) policyErrors = SslPolicyErrors.None
                    Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls12

                    ' Same action split as the 2.0x branch, with only sending and cancelling on
                    ' the generation side.
                    Dim acao As String = If(servico.Equals(Enumeradores.Servicos.EnviarLoteRps) OrElse servico.Equals(Enumeradores.Servicos.CancelarNfse), $"http://tempuri.org/INFSEGeracao/{nomeServicoComplemento}", $"http://tempuri.org/INFSEConsultas/{nomeServicoComplemento}")
                    If Not Util.Funcoes.RequisicaoWebServiceRestSharp(servico, acao, urlWSService, soapEnvelope, xmlRetorno, certificado, True, Nothing, True, False, False, False, Nothing, "") Then Throw New Exception("Falha ao realizar requisição.")
                End If
            End If

            ' Only the proxy path fills this; its error text is raised so it reaches the common
            ' handler.
            If Not String.IsNullOrWhiteSpace(stringErroRequisicao) Then Throw New Exception(stringErroRequisicao)
            ' An empty reply is the only case reported as False without passing through the catch
            ' block.
            If String.IsNullOrWhiteSpace(xmlRetorno) Then
                MsgBox("Não houve resposta do WebService, possíveis problemas:" + vbNewLine +
                           "- Bloqueio por Proxy ou FireWall;" + vbNewLine +
                           "- Problemas com a conexão;" + vbNewLine +
                           "- Problemas com o WebService;", MsgBoxStyle.Critical, "Informação")
                Return False
            End If

            Dim retornoWS As New XmlDocument

            ' An unavailability reply is saved when it looks like XML and then raised as an
            ' exception; because xmlRetorno is not blank, the catch block hands it to
            ' GravarRetornoWsXmlPadrao and the method returns True.
            If xmlRetorno.Contains("Sistema indisponível no momento") Then
                If xmlRetorno.StartsWith("<") AndAlso xmlRetorno.EndsWith(">") Then
                    retornoWS.LoadXml(xmlRetorno)
                    retornoWS.Save(pathRetorno)
                End If

                Throw New Exception("Sistema da prefeitura indisponível no momento.")
            ElseIf UtilizaLayoutV2Superior() Then
                ' The 2.0x reply arrives with the inner XML escaped, so &lt; and &gt; become angle
                ' brackets again and escaped carriage returns are removed. When Encoding.Default
                ' is a legacy code page, the byte round trip turns any character it cannot
                ' represent into "?", and the next Replace drops a "?" found directly before the
                ' inner XML declaration.
                xmlRetorno = xmlRetorno.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&#xD;", "")
                Dim byteRetorno = Encoding.Default.GetBytes(xmlRetorno)
                xmlRetorno = Encoding.Default.GetString(byteRetorno)
                xmlRetorno = xmlRetorno.Replace("?<?xml version=""1.0"" encoding=""utf-8""?>", "<?xml version=""1.0"" encoding=""utf-8""?>")

                ' The parsed reply is written in UTF-8 without byte order mark; a failure to write
                ' it is swallowed and the method still returns True.
                retornoWS.LoadXml(xmlRetorno)
                Try
                    Using writerXml As TextWriter = New StreamWriter(pathRetorno, False, New UTF8Encoding(False))
                        retornoWS.Save(writerXml)
                    End Using
                Catch
                End Try
            Else
                ' Version 1 replies lose the UTF-8 declaration and any byte order mark followed by
                ' a line break before "<", then are parsed and saved with XmlDocument.Save.
                xmlRetorno = xmlRetorno.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", "")
                xmlRetorno = xmlRetorno.Replace(ChrW(&HFEFF) & vbCrLf & "<", "<")
                retornoWS.LoadXml(xmlRetorno)
                retornoWS.Save(pathRetorno)
            End If
            TransmitirServicos = True
        Catch ex As Exception
            ' Any reply text, even unparsable, is written in the standard error form using the
            ' MensagemRetorno, Mensagem and ListaMensagemRetorno element names, and the method
            ' reports True.
            If Not String.IsNullOrWhiteSpace(xmlRetorno) Then
                Util.Funcoes.GravarRetornoWsXmlPadrao(servico, xmlRetorno, pathRetorno, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True
            End If

            ' The transaction is ended only when no reply text exists; the message includes the
            ' service value.
            Util.Funcoes.finalizarSqlTransaction
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "TransmitirServicos. Serviço: " & servico), vbInformation, "Atenção")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the reply file into a DataSet, where each element with children becomes a table named
    ''' after it. Error lists take priority over the service: if ListaMensagemRetornoLote or
    ''' ListaMensagemRetorno is present, every MensagemRetorno row is returned as an error.
    ''' Otherwise the service decides the columns and database updates. Exceptions are shown and the
    ''' rows collected so far are returned; SubstituirNfse returns the table from PadraoAbrasf
    ''' instead.
    ''' </summary>
    Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String,
                                              Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable

        Dim tabelaRetorno As New DataTable
        Dim dataSetResposta As New DataSet
        Dim linha As DataRow = Nothing

        Try
            dataSetResposta.ReadXml(arquivoResposta)

            If dataSetResposta.Tables.Contains("ListaMensagemRetornoLote") Or dataSetResposta.Tables.Contains("ListaMensagemRetorno") Then
                'Erro(s) ao inserir os registro no LoteRps
                Dim codigoResposta = String.Empty
                ' These hold the last message read; they are not cleared per row, so after the
                ' loop codigoResposta is the last message's code.
                Dim mensagemResposta = String.Empty
                Dim correcaoResposta = String.Empty
                Dim todosRetornos = String.Empty

                If Not tabelaRetorno.Columns.Contains("NumeroLote") Then tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                If Not tabelaRetorno.Columns.Contains("Situacao") Then tabelaRetorno.Columns.Add("Situacao", GetType(String))
                If Not tabelaRetorno.Columns.Contains("Codigo") Then tabelaRetorno.Columns.Add("Codigo", GetType(String))
                If Not tabelaRetorno.Columns.Contains("Mensagem") Then tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                If Not tabelaRetorno.Columns.Contains("Correcao") Then tabelaRetorno.Columns.Add("Correcao", GetType(String))

                ' Expects a MensagemRetorno table whenever a list table exists; its absence raises
                ' an exception that ends in the message box.
                For i = 0 To dataSetResposta.Tables("MensagemRetorno").Rows.Count - 1
                    If dataSetResposta.Tables("MensagemRetorno").Columns.Contains("Codigo") Then codigoResposta = Util.Funcoes.retornarCampoXml(dataSetResposta, "MensagemRetorno", i, "Codigo", False)
                    If dataSetResposta.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then mensagemResposta = Util.Funcoes.retornarCampoXml(dataSetResposta, "MensagemRetorno", i, "Mensagem", False)
                    If dataSetResposta.Tables("MensagemRetorno").Columns.Contains("Correcao") Then correcaoResposta = Util.Funcoes.retornarCampoXml(dataSetResposta, "MensagemRetorno", i, "Correcao", False)

                    ' Each message adds "Codigo: Mensagem-Correcao;" with empty parts left out:
                    ' code "E10", message "X" and no correction give "E10: X-;".
                    todosRetornos &= If(String.IsNullOrEmpty(codigoResposta), "", codigoResposta & ": ") & If(String.IsNullOrEmpty(mensagemResposta), "", mensagemResposta & "-") & If(String.IsNullOrEmpty(correcaoResposta), ";", correcaoResposta & ";")

                    linha = tabelaRetorno.NewRow()
                    linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                    linha.Item("Situacao") = "Processado com Erro"
                    linha.Item("Codigo") = codigoResposta
                    linha.Item("Mensagem") = mensagemResposta
                    linha.Item("Correcao") = correcaoResposta
                    tabelaRetorno.Rows.Add(linha)
                Next

                ' Only the last message's code is checked, so a cancellation reply with several
                ' messages marks the RPS cancelled only when E79 comes last.
                If servico.Equals(Enumeradores.Servicos.CancelarNfse) AndAlso codigoResposta.Equals("E79") Then
                    'Notas não pode ser canceladas, pois já se encontram canceladas.
                    Util.Funcoes.AtualizarRpsCancelado(Date.Now, numeroRps, numeroNfse, "", "")
                End If

                ' Non-cancellation errors mark the lot "Processado com Erro" with the concatenated
                ' messages under the current vPROTOCOLO.
                If Not servico = Enumeradores.Servicos.CancelarNfse Then
                    Util.Funcoes.UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now, Util.Funcoes.vPROTOCOLO, "Processado com Erro", todosRetornos, False)
                End If
            Else
                Select Case servico
                    Case Enumeradores.Servicos.EnviarLoteRps
                        Dim dataRecebimento As String = String.Empty

                        If Not tabelaRetorno.Columns.Contains("NumeroLote") Then tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                        If Not tabelaRetorno.Columns.Contains("Situacao") Then tabelaRetorno.Columns.Add("Situacao", GetType(String))
                        If Not tabelaRetorno.Columns.Contains("Protocolo") Then tabelaRetorno.Columns.Add("Protocolo", GetType(String))
                        If Not tabelaRetorno.Columns.Contains("DataRecebimento") Then tabelaRetorno.Columns.Add("DataRecebimento", GetType(String))

                        ' The protocol is stored in the shared vPROTOCOLO, which later status
                        ' updates on this lot use.
                        Util.Funcoes.vPROTOCOLO = Util.Funcoes.retornarCampoXml(dataSetResposta, "EnviarLoteRpsResposta", 0, "Protocolo", False)
                        ' The "T" between date and time is replaced by a space for display.
                        dataRecebimento = Util.Funcoes.retornarCampoXml(dataSetResposta, "EnviarLoteRpsResposta", 0, "DataRecebimento", False).Replace("T", " ")

                        linha = tabelaRetorno.NewRow()
                        linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                        linha.Item("Situacao") = "Enviado"
                        linha.Item("Protocolo") = Util.Funcoes.vPROTOCOLO
                        linha.Item("DataRecebimento") = dataRecebimento
                        tabelaRetorno.Rows.Add(linha)

                        Util.Funcoes.UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now(), Util.Funcoes.vPROTOCOLO, "Enviado", String.Empty, False)
                    Case Enumeradores.Servicos.ConsultarSituacao
                        Dim sit = String.Empty

                        If Not tabelaRetorno.Columns.Contains("NumeroLote") Then tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                        If Not tabelaRetorno.Columns.Contains("Situacao") Then tabelaRetorno.Columns.Add("Situacao", GetType(String))

                        ' Situation codes 1 to 4 become text; any other value is kept as is, both
                        ' in the row and in the lot status.
                        sit = Util.Funcoes.retornarCampoXml(dataSetResposta, "ConsultarSituacaoLoteRpsResposta", 0, "Situacao", False)
                        If sit = "1" Then sit = "Não Recebido"
                        If sit = "2" Then sit = "Não Processado"
                        If sit = "3" Then sit = "Processado com Erro"
                        If sit = "4" Then sit = "Processado com Sucesso"

                        linha = tabelaRetorno.NewRow()
                        linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                        linha.Item("Situacao") = sit
                        tabelaRetorno.Rows.Add(linha)

                        Util.Funcoes.UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Date.Now(), Util.Funcoes.vPROTOCOLO, sit, String.Empty, False)
                    ' The synchronous lot reply carries the issued notes just as the queries do,
                    ' so all four share one parser.
                    Case Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.ConsultarLoteRps, Enumeradores.Servicos.ConsultarNfsePorRps, Enumeradores.Servicos.ConsultarNfse
                        Dim naturezaOperacao = String.Empty
                        Dim itemCodigoServico = String.Empty

                        ' The same index i is used across the InfNfse, IdentificacaoRps, Valores
                        ' and Servico tables, so rows line up only when each CompNfse contributes
                        ' exactly one row to each table, in the same order.
                        If dataSetResposta.Tables.Contains("CompNfse") Then
                            If Not tabelaRetorno.Columns.Contains("Lote") Then tabelaRetorno.Columns.Add("Lote", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("NFS-e") Then tabelaRetorno.Columns.Add("NFS-e", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("Autenticidade") Then tabelaRetorno.Columns.Add("Autenticidade", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("Série") Then tabelaRetorno.Columns.Add("Série", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("RPS") Then tabelaRetorno.Columns.Add("RPS", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("Emissão") Then tabelaRetorno.Columns.Add("Emissão", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("ValorISS") Then tabelaRetorno.Columns.Add("ValorISS", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("URL NFS-e") Then tabelaRetorno.Columns.Add("URL NFS-e", GetType(String))

                            Dim qtdDeNotas = dataSetResposta.Tables("CompNfse").Rows.Count
                            For i = 0 To qtdDeNotas - 1
                                linha = tabelaRetorno.NewRow()
                                linha.Item("Lote") = Util.Funcoes.vNUMEROLOTE
                                linha.Item("NFS-e") = Util.Funcoes.retornarCampoXml(dataSetResposta, "InfNfse", i, "Numero", False)
                                linha.Item("Autenticidade") = Util.Funcoes.retornarCampoXml(dataSetResposta, "InfNfse", i, "CodigoVerificacao", False)
                                linha.Item("RPS") = Util.Funcoes.retornarCampoXml(dataSetResposta, "IdentificacaoRps", i, "Numero", False)
                                linha.Item("Série") = Util.Funcoes.retornarCampoXml(dataSetResposta, "IdentificacaoRps", i, "Serie", False)
                                linha.Item("Emissão") = Util.Funcoes.retornarCampoXml(dataSetResposta, "InfNfse", i, "DataEmissao", False).Replace("T", " ")
                                linha.Item("ValorISS") = Util.Funcoes.retornarCampoXml(dataSetResposta, "Valores", i, "ValorIss", False)

                                ' For 2.0x cities and the four listed in
                                ' ObtemUrlAutenticidadeAtravesRequisicao the link is fetched per
                                ' note from the web service; otherwise the configured template
                                ' gets {CNPJ}, {NFSE} and {CV} replaced by CNPJ, NFS-e number and
                                ' verification code; with neither, it stays empty.
                                If ObtemUrlAutenticidadeAtravesRequisicao() Then
                                    linha.Item("URL NFS-e") = ObtemUrlAutenticidade(Convert.ToString(linha.Item("NFS-e")), Convert.ToString(linha.Item("Autenticidade")))
                                ElseIf Not String.IsNullOrWhiteSpace(Util.Funcoes.dadosConfigurador.UrlAutenticidade) Then
                                    linha.Item("URL NFS-e") = Util.Funcoes.dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", Util.Funcoes.dadosEmpresa.CNPJ) _
                                                             .Replace("{NFSE}", Convert.ToString(linha.Item("NFS-e"))).Replace("{CV}", Convert.ToString(linha.Item("Autenticidade")))
                                Else
                                    linha.Item("URL NFS-e") = String.Empty
                                End If

                                Dim dataEmissao As Date
                                ' An unparsable emission date falls back to the current time; its
                                ' month and year become the competence text, so month 3 gives
                                ' "03/" followed by the four-digit year.
                                If Not Date.TryParse(Util.Funcoes.retornarCampoXml(dataSetResposta, "InfNfse", i, "DataEmissao", False), dataEmissao) Then
                                    dataEmissao = Now
                                End If

                                Dim codigoTributacaoMunicipio As String = Util.Funcoes.retornarCampoXml(dataSetResposta, "Servico", i, "CodigoTributacaoMunicipio", False)
                                ' For ROSARIO DO SUL the CNAE code and natureza are never read and
                                ' stay empty; for other cities each note overwrites them.
                                If Not Util.Funcoes.dadosEmpresa.Cidade.Equals("ROSARIO DO SUL") Then
                                    itemCodigoServico = Util.Funcoes.retornarCampoXml(dataSetResposta, "Servico", i, "CodigoCnae", False)
                                    naturezaOperacao = Util.Funcoes.retornarCampoXml(dataSetResposta, "InfNfse", i, "NaturezaOperacao", False)
                                End If

                                Dim itemListaServico As String = Util.Funcoes.retornarCampoXml(dataSetResposta, "Servico", i, "ItemListaServico", False)
                                Dim codigoIBGE As String = Util.Funcoes.retornarCampoXml(dataSetResposta, "Servico", i, "CodigoMunicipio", False)

                                ' The compressed reply file is stored only for single-note
                                ' replies; with several notes Nothing is passed.
                                Dim arrLote As Byte() = Nothing
                                If qtdDeNotas = 1 Then
                                    arrLote = Util.ZipUtil.CompactarArquivoXML(arquivoResposta)
                                End If

                                ' A non-blank serieRps argument overrides the series found in the
                                ' reply.
                                Util.Funcoes.UPDATE_RPS(Convert.ToString(linha.Item("NFS-e")), Convert.ToString(linha.Item("Autenticidade")), Convert.ToString(linha.Item("URL NFS-e")),
                                                        dataEmissao, dataEmissao.ToString("MM/yyyy"), Convert.ToString(linha.Item("RPS")), If(String.IsNullOrWhiteSpace(serieRps), linha.Item("Série"), serieRps), Util.Funcoes.vNUMEROLOTE,
                                                        codigoTributacaoMunicipio, itemCodigoServico, naturezaOperacao, itemListaServico, codigoIBGE, arrLote, "")

                                'Se o RPS foi gerado pelo Webservice, grava um evento para a OS.
                                Dim referenciaOs As String = String.Empty
                                ' The OS lookup uses the global vSERIE, not the series in the row.
                                If Util.Funcoes.VerificaRPSgeradaOS(linha.Item("RPS"), Util.Funcoes.vSERIE, referenciaOs) Then
                                    Util.Funcoes.RegistraEventoEmissaoNFSeOS(linha.Item("NFS-e"), Util.Funcoes.vSERIE, linha.Item("RPS"), referenciaOs)
                                End If

                                'Atualiza o status na tabela EnvioLoteRps
                                If i = qtdDeNotas - 1 Then 'Nota com a maior data-hora no IF, para garantir o status.
                                    Util.Funcoes.UPDATE_EnviosLoteRps(Util.Funcoes.vNUMEROLOTE, Now, Util.Funcoes.vPROTOCOLO, "NFS-e Gerada", String.Empty, Util.Funcoes.EConsulta(servico))
                                End If
                                ' The row is added after the database updates, so an exception in
                                ' them drops that note from the returned table.
                                tabelaRetorno.Rows.Add(linha)
                            Next
                        Else
                            ' No notes in the reply: a single advisory row is returned and nothing
                            ' is written to the database.
                            If Not tabelaRetorno.Columns.Contains("Mensagem") Then tabelaRetorno.Columns.Add("Mensagem", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("Correcao") Then tabelaRetorno.Columns.Add("Correcao", GetType(String))

                            linha = tabelaRetorno.NewRow()
                            linha.Item("Mensagem") = "Consulta sem retorno de informação."
                            linha.Item("Correcao") = "Realize a consulta desse lote mais tarde."
                            tabelaRetorno.Rows.Add(linha)
                        End If

                    Case Enumeradores.Servicos.CancelarNfse
                        ' Without a Confirmacao table the cancellation reply yields an empty table
                        ' and no database update.
                        If dataSetResposta.Tables.Contains("Confirmacao") Then
                            Dim dataHoraCancelamento = Util.Funcoes.retornarCampoXml(dataSetResposta, "Confirmacao", 0, "DataHora", False)
                            ' Some replies use DataHora and others DataHoraCancelamento;
                            ' unparsable text falls back to the current time.
                            If String.IsNullOrEmpty(dataHoraCancelamento) Then dataHoraCancelamento = Util.Funcoes.retornarCampoXml(dataSetResposta, "Confirmacao", 0, "DataHoraCancelamento", False)

                            Dim dataCancelamento As Date
                            If Not Date.TryParse(dataHoraCancelamento, dataCancelamento) Then dataCancelamento = Date.Now

                            If Not tabelaRetorno.Columns.Contains("NumeroLote") Then tabelaRetorno.Columns.Add("NumeroLote", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("NumeroRPS") Then tabelaRetorno.Columns.Add("NumeroRPS", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("NumeroNFSe") Then tabelaRetorno.Columns.Add("NumeroNFSe", GetType(String))
                            If Not tabelaRetorno.Columns.Contains("DataHoraCancelamento") Then tabelaRetorno.Columns.Add("DataHoraCancelamento", GetType(String))

                            linha = tabelaRetorno.NewRow()
                            linha.Item("NumeroLote") = Util.Funcoes.vNUMEROLOTE
                            linha.Item("NumeroRPS") = numeroRps
                            linha.Item("NumeroNFSe") = numeroNfse
                            ' Displayed as day/month/year with a 24-hour time.
                            linha.Item("DataHoraCancelamento") = dataCancelamento.ToString("dd/MM/yyyy HH:mm:ss")
                            tabelaRetorno.Rows.Add(linha)

                            Util.Funcoes.AtualizarRpsCancelado(dataCancelamento, numeroRps, numeroNfse, "", "")
                        End If

                    Case Enumeradores.Servicos.SubstituirNfse
                        ' Substitution replies are parsed entirely by PadraoAbrasf, bypassing this
                        ' table.
                        Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, False)
                End Select
            End If
        Catch ex As Exception
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "processarRespostas. Serviço: " & servico), vbCritical, "Informação")
        End Try

        Return tabelaRetorno
    End Function

    ''' <summary>
    ''' Shortens a ";"-separated list only when, with spaces removed, it is longer than 80
    ''' characters. Distinct addresses are joined in order while the current length plus the next
    ''' address stays under 80, not counting the separator, so the result is at most 80. Example:
    ''' three 30-character addresses give 30, then 61, and the third is dropped since 61 + 30 is 91;
    ''' the loop stops there even if a later address would fit. Shorter lists, or lists without ";",
    ''' only lose their spaces.
    ''' </summary>
    Private Shared Function RecuperarEmails(listaEmails As String) As String
        Dim emails = String.Empty
        If Not String.IsNullOrWhiteSpace(listaEmails) AndAlso listaEmails.Contains(";") AndAlso listaEmails.Replace(" ", "").Length > 80 Then
            For Each email In listaEmails.Replace(" ", String.Empty).Split(";").Distinct
                If emails.Length + email.Length >= 80 Then Exit For
                emails &= String.Format("{0}{1}", If(String.IsNullOrWhiteSpace(emails), "", ";"), email)
            Next
        Else
            emails = listaEmails.Replace(" ", String.Empty)
        End If

        Return emails
    End Function

    ''' <summary>
    ''' Asks the authenticity service for the note's encrypted identifier with a JSON POST and turns
    ''' it into a PDF download link. Any exception, including a null identifier in the reply, gives
    ''' an empty string; an empty identifier gives an empty URL too.
    ''' </summary>
    Public Shared Function ObtemUrlAutenticidade(numeroNfse As String, cv As String) As String
        ' The query endpoint is the configured authenticity URL with "/ConsultarPorFiltros"
        ' appended.
        Dim enderecoWsConsulta As String = Util.Funcoes.dadosConfigurador.UrlAutenticidade & "/ConsultarPorFiltros"
        Dim url As String = String.Empty

        Try
            If Not String.IsNullOrWhiteSpace(enderecoWsConsulta) Then
                Dim requestWeb = DirectCast(WebRequest.Create(enderecoWsConsulta), HttpWebRequest)
                requestWeb.Method = "POST"
                requestWeb.ContentType = "application/json; charset=UTF-8"
                requestWeb.KeepAlive = True

                ' Only {NFSE}, {CV} and {CNPJ} change between requests; every other field is sent
                ' exactly as written.
                Dim postData = "{""IdentificadorCriptografado"":null,""NumeroNota"":""{NFSE}"",""CodigoVerificador"":""{CV}"",""NumeroDocumentoPrestador"":""{CNPJ}"",""CodigoBarras"":null, " &
            """DataEmissao"": null, ""ValorTotal"": null, ""NomeRazaoSocialPrestador"": null, ""SituacaoDescricao"": null, ""NumeroNotaSubstituidora"": null," &
            """CodigoVerificadorSubstituidora"":null, ""ExisteCCe"": null, ""__ko_mapping__"": {""ignore"":[],""include"":[""_destroy""],""copy"":[],""observe"":[]," &
            """mappedProperties"":{""IdentificadorCriptografado"":true,""NumeroNota"":true,""CodigoVerificador"":true,""NumeroDocumentoPrestador"":true,""CodigoBarras"":true,""DataEmissao"":true," &
            """ValorTotal"":true,""NomeRazaoSocialPrestador"":true,""SituacaoDescricao"":true,""NumeroNotaSubstituidora"":true,""CodigoVerificadorSubstituidora"":true,""ExisteCCe"":true},""copiedProperties"":{}}," &
            """mostraBotaoConsultar"":true,""mostraBotaoVisualizar"":false,""mostraAbaInformacoes"":true,""mostraAbaCodigoBarras"":false,""mostraDadosNFSe"":false,""mostrarNotaSubstituida"":false,""habilitarCampos"":true,""ativado"":""ativado"",""aba"":""informacoes""}"

                postData = postData.Replace("{NFSE}", numeroNfse).Replace("{CV}", cv).Replace("{CNPJ}", Util.Funcoes.dadosEmpresa.CNPJ)

                ' ASCII encoding turns any non-ASCII character in the body into "?".
                Dim encoding = New ASCIIEncoding()
                Dim byteData = encoding.GetBytes(postData)

                Using postStream = requestWeb.GetRequestStream()
                    postStream.Write(byteData, 0, byteData.Length)
                End Using

                Dim JSON As String
                Using responseWeb = DirectCast(requestWeb.GetResponse(), HttpWebResponse)
                    Using reader = New StreamReader(responseWeb.GetResponseStream())
                        JSON = reader.ReadToEnd()
                    End Using
                End Using

                ' The reply is read as a flat dictionary, and only IdentificadorCriptografado is
                ' used.
                Dim Dic = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(JSON)
                If Dic.ContainsKey("IdentificadorCriptografado") Then
                    Dim notasCriptografadas As String = Dic("IdentificadorCriptografado").ToString()
                    If Not String.IsNullOrWhiteSpace(notasCriptografadas) Then
                        ' The link is made by replacing "AutenticidadeNota/ConsultarPorFiltros" in
                        ' the endpoint, so a configured URL ending in AutenticidadeNota becomes
                        ' its Prestador/Nota/DownloadPDF path with the identifier as the notas
                        ' value; if that text is absent, the endpoint comes back unchanged.
                        url = enderecoWsConsulta.Replace("AutenticidadeNota/ConsultarPorFiltros", $"Prestador/Nota/DownloadPDF/?notas={notasCriptografadas}")
                    End If
                End If
            End If

        Catch
            Return String.Empty
        End Try

        Return url
    End Function

    ''' <summary>
    ''' True for every 2.0x city and for four more listed here; ProcessarRespostas then calls
    ''' ObtemUrlAutenticidade per note instead of filling the configured template.
    ''' </summary>
    Public Shared Function ObtemUrlAutenticidadeAtravesRequisicao() As Boolean
        Return UtilizaLayoutV2Superior() OrElse {"QUARAI", "IJUI", "SANTA TEREZINHA DE ITAIPU", "ALTONIA"}.Contains(Util.Funcoes.dadosEmpresa.Cidade)
    End Function

#End Region

End Class
End Namespace
