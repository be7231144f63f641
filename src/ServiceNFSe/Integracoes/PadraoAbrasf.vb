' Builds ABRASF-style NFS-e request XML files for layouts 1.00 and 2.00/2.04, and turns the
' municipal server's response files into DataTables while recording the results through Funcoes
' helpers. Each Gerar* routine streams one document to a file path with an XmlTextWriter. RPS data
' comes from NotaDados, and issuer data and settings come from the shared Funcoes.dadosEmpresa and
' Funcoes.dadosConfigurador, with optional flags that reshape the layout for each municipality.
' The two Processar* functions load a response into a DataSet and pick a branch by service and by
' which tables exist. They read and write the shared Funcoes.vNUMEROLOTE, vPROTOCOLO and vSERIE,
' so these must describe the current lot before a response is processed. Smaller helpers map
' services to operation names, supply code lists for selection screens and decide whether the ISS
' value and rate are sent.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml

Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.ZipUtil

#End Region

Namespace Integracoes
    ''' <summary>
    ''' Every member is Shared, so the class is never instantiated. All state for a call comes from
    ''' its parameters and from the Funcoes globals, and two calls share nothing except those
    ''' globals.
    ''' </summary>
    Public Class PadraoAbrasf
#Region " Atributos "

        ''' <summary>
        ''' Holds the ABRASF nfse namespace and is exposed read-only below. The generators in this
        ''' class do not read it: they take the namespace as a parameter or write the literal
        ''' themselves, so changing this field does not change their output.
        ''' </summary>
        Private Shared _NamespacePadrao As String = "http://www.abrasf.org.br/nfse.xsd"

#End Region

#Region " Propriedades "

        ''' <summary>
        ''' Read-only view of the default namespace; callers can pass it as the nameSpace argument
        ''' of the 2.0 generators.
        ''' </summary>
        Public Shared ReadOnly Property NamespacePadrao As String
            Get
                Return _NamespacePadrao
            End Get
        End Property

        ''' <summary>
        ''' Written as element text. Visual Basic's implicit enum-to-String conversion yields the
        ''' underlying number, so Sim becomes "1" and Nao becomes "2" in IssRetido.
        ''' </summary>
        Public Enum IssRetido
            Sim = 1
            Nao = 2
        End Enum

        ''' <summary>
        ''' Chosen from dadosConfigurador.IncentivoCulturalFiscal and written as 1 or 2 to
        ''' IncentivoFiscal in the 2.0 layouts. The spelling of the name is kept as it stands.
        ''' </summary>
        Public Enum IcentivadorCultural
            Sim = 1
            Nao = 2
        End Enum

        ''' <summary>
        ''' Chosen from dadosEmpresa.OptanteSimples for the OptanteSimplesNacional element, again as
        ''' its numeric value.
        ''' </summary>
        Public Enum SimplesNacional
            Sim = 1
            Nao = 2
        End Enum

        ''' <summary>
        ''' The generators here only ever write Ativa, sometimes as the literal 1. The 1.00 lot
        ''' instead copies notaFiscal.Status as it is.
        ''' </summary>
        Public Enum StatusNota
            Ativa = 1
            Cancelada = 2
        End Enum

#End Region

#Region " Métodos "

        ''' <summary>
        ''' Translates a service to the operation name used with the 2.0 layouts by a plain Select
        ''' Case. The result is a string key and carries no behaviour of its own.
        ''' </summary>
        Public Shared Function ObtemNomeMetodoWebServiceV200(servico As Enumeradores.Servicos) As String
            Select Case servico
                Case Enumeradores.Servicos.GerarNfse
                    Return "GerarNfse"
                Case Enumeradores.Servicos.EnviarLoteRps
                    Return "RecepcionarLoteRps"
                Case Enumeradores.Servicos.EnviarLoteRpsSincrono
                    Return "RecepcionarLoteRpsSincrono"
                Case Enumeradores.Servicos.ConsultarLoteRps
                    Return "ConsultarLoteRps"
                Case Enumeradores.Servicos.ConsultarNfsePorRps
                    Return "ConsultarNfsePorRps"
                Case Enumeradores.Servicos.CancelarNfse
                    Return "CancelarNfse"
                ' Both consult services map to the range operation. GerarXmlConsultaNfseFaixaV200
                ' builds a single-number range, so a consult of one note is sent as a one-item
                ' range.
                Case Enumeradores.Servicos.ConsultarNfse,
                     Enumeradores.Servicos.ConsultarNfseFaixa
                    Return "ConsultarNfsePorFaixa"
                Case Enumeradores.Servicos.SubstituirNfse
                    Return "SubstituirNfse"
                ' An empty string means the service has no 2.0 operation here; for example,
                ' ConsultarSituacao falls into this case.
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Same mapping for the 1.00 layout. The set of supported services differs: GerarNfse,
        ''' EnviarLoteRpsSincrono and ConsultarNfseFaixa return an empty string here.
        ''' </summary>
        Public Shared Function ObtemNomeMetodoWebServiceV100(servico As Enumeradores.Servicos) As String
            Select Case servico
                ' In 1.00, substitution travels through the same lot reception operation as an
                ' ordinary lot send.
                Case Enumeradores.Servicos.EnviarLoteRps,
                     Enumeradores.Servicos.SubstituirNfse
                    Return "RecepcionarLoteRps"
                Case Enumeradores.Servicos.ConsultarSituacao
                    Return "ConsultarSituacaoLoteRps"
                Case Enumeradores.Servicos.ConsultarLoteRps
                    Return "ConsultarLoteRps"
                Case Enumeradores.Servicos.ConsultarNfsePorRps
                    Return "ConsultarNfsePorRps"
                Case Enumeradores.Servicos.ConsultarNfse
                    Return "ConsultarNfse"
                Case Enumeradores.Servicos.CancelarNfse
                    Return "CancelarNfse"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Writes an EnviarLoteRps(Sincrono)Envio document, layout 2.04, for every note in the list
        ''' into the file at path, replacing any existing file. Element order in the output is
        ''' exactly the order of the Write calls, so moving a call reorders the XML. The optional
        ''' flags switch per-municipality variants: rate scaling, text encoding, an extra Id on the
        ''' inner Rps, when to send the country code, whether ValorIss, state registration and the
        ''' rate are sent, the dotted-integer service item, and the description length.
        ''' </summary>
        Public Shared Sub GerarXmlEnvioLoteRpsV204(listaNotaFiscalServico As List(Of ServiceNFSe.Models.NotaDados),
                                                   numeroLote As Integer, path As String, envioLoteSincrono As Boolean,
                                                   [nameSpace] As String, itemListaServicoComPonto As Boolean,
                                                   Optional multiplicaAliquotaPor100 As Boolean = False,
                                                   Optional encoding As Text.Encoding = Nothing,
                                                   Optional contemIdRps As Boolean = False,
                                                   Optional somenteInformarPaisExterior As Boolean = False,
                                                   Optional informarValorIss As Boolean = True,
                                                   Optional enviaInscricaoEstadual As Boolean = False,
                                                   Optional enviaInscricaoEstadualIsento As Boolean = False,
                                                   Optional itemListaServicoComPontoInt As Boolean = False,
                                                   Optional lengthTextoDiscriminacao As Integer = 2000,
                                                   Optional removerAliquotaIss As Boolean = False)

            ' Declared before the Try so that the Finally block can reach and close the writer
            ' even when construction or a later write throws.
            Dim writer As XmlTextWriter = Nothing

            Try
                ' Encoding.UTF8 is the default. That encoding writes a byte order mark at the
                ' start of the file, so pass a different Encoding instance when a server rejects
                ' the preamble.
                writer = New XmlTextWriter(path, If(encoding IsNot Nothing, encoding, System.Text.Encoding.UTF8))
                Using writer
                    With writer
                        .Formatting = Formatting.Indented
                        ' Emits the XML declaration, which names the encoding chosen above.
                        .WriteStartDocument()
                        'startDocument
                        .WriteStartElement(If(envioLoteSincrono, "EnviarLoteRpsSincronoEnvio", "EnviarLoteRpsEnvio"))

                        ' Written as a plain xmlns attribute, so every unprefixed element below
                        ' falls into that default namespace. A blank argument leaves the document
                        ' with no namespace at all.
                        If Not String.IsNullOrWhiteSpace([nameSpace]) Then
                            .WriteAttributeString("xmlns", [nameSpace])
                        End If

                        .WriteStartElement("LoteRps")
                        ' The lot Id is the lot number wrapped in fixed text: lot 15 gives
                        ' "Id15LOTE".
                        .WriteAttributeString("Id", String.Format("Id{0}LOTE", numeroLote))
                        ' The version is fixed at 2.04 here. GerarXmlEnvioLoteRpsV200 takes it
                        ' from versaoLayout instead.
                        .WriteAttributeString("versao", "2.04")

                        ' The Integer lot number is converted to text implicitly by the string
                        ' parameter.
                        .WriteElementString("NumeroLote", numeroLote)
                        ' At lot level the issuer sits inside a Prestador wrapper.
                        ' InscricaoMunicipal is written even when blank here, while the per-RPS
                        ' Prestador further down omits a blank one.
                        .WriteStartElement("Prestador")

                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteEndElement()

                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)

                        .WriteEndElement()

                        ' QuantidadeRps is the list count. An empty list yields "0" and an empty
                        ' ListaRps, with no error raised.
                        .WriteElementString("QuantidadeRps", listaNotaFiscalServico.Count)

                        .WriteStartElement("ListaRps")

                        ' Each note becomes Rps > InfDeclaracaoPrestacaoServico, holding the inner
                        ' Rps, Competencia, Servico, Prestador, TomadorServico and the tax flags,
                        ' in that order.
                        For Each notaFiscal As Models.NotaDados In listaNotaFiscalServico
                            .WriteStartElement("Rps") ' Inicio Nota

                            .WriteStartElement("InfDeclaracaoPrestacaoServico")
                            ' The declaration Id concatenates number and series: RPS 123 with
                            ' series "A" gives "Id123A". Two notes with the same number and series
                            ' therefore get the same Id.
                            .WriteAttributeString("Id", String.Format("Id{0}{1}", notaFiscal.NumeroRps, notaFiscal.SerieRps))

                            '# RPS
                            .WriteStartElement("Rps")
                            ' With contemIdRps the inner Rps gets its own Id made from the number
                            ' alone, for example "Id123".
                            If contemIdRps Then _
                                .WriteAttributeString("Id", String.Format("Id{0}", notaFiscal.NumeroRps))

                            .WriteStartElement("IdentificacaoRps")
                            .WriteElementString("Numero", notaFiscal.NumeroRps)
                            .WriteElementString("Serie", notaFiscal.SerieRps)
                            ' The RPS type comes from configuration, not from the note. Its codes
                            ' are the ones listed by ListaTipoRPS.
                            .WriteElementString("Tipo", Funcoes.dadosConfigurador.TipoRps)
                            .WriteEndElement()
                            ' CDate converts whatever type DataEmissao holds. Only the date part
                            ' is written, as yyyy-MM-dd, and the same value is reused for
                            ' Competencia below.
                            .WriteElementString("DataEmissao", CDate(notaFiscal.DataEmissao).ToString("yyyy-MM-dd"))
                            ' The literal 1 is the value of StatusNota.Ativa.
                            .WriteElementString("Status", 1) 'StatusNota.Ativa
                            .WriteEndElement()
                            '#

                            .WriteElementString("Competencia", CDate(notaFiscal.DataEmissao).ToString("yyyy-MM-dd"))

                            '## Servico
                            .WriteStartElement("Servico")
                            ' All amounts use InvariantCulture, so the decimal separator is always
                            ' a dot whatever the machine's culture. For example, 1234.5 is written
                            ' as "1234.50".
                            .WriteStartElement("Valores")
                            ' The "0.00" custom format and "F2" both give two decimals with no
                            ' group separators, so they produce the same text for these values.
                            .WriteElementString("ValorServicos", notaFiscal.ValorServicos.ToString("0.00", CultureInfo.InvariantCulture))
                            ' Deductions and both discount fields are always sent as zero; nothing
                            ' on the note feeds them.
                            .WriteElementString("ValorDeducoes", "0.00")
                            ' Each federal retention is sent only when its Deduz flag is set;
                            ' otherwise zero is written. A ValorPIS of 12.30 with DeduzPIS False
                            ' comes out as "0.00".
                            .WriteElementString("ValorPis", (If(notaFiscal.DeduzPIS, notaFiscal.ValorPIS, 0.0)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCofins", (If(notaFiscal.DeduzCOFINS, notaFiscal.ValorCOFINS, 0.0)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorInss", (If(notaFiscal.DeduzINSS, notaFiscal.ValorINSS, 0.0)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorIr", (If(notaFiscal.DeduzIR, notaFiscal.ValorIR, 0.0)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCsll", (If(notaFiscal.DeduzCSLL, notaFiscal.ValorCSLL, 0.0)).ToString("F2", CultureInfo.InvariantCulture))
                            ' OutrasRetencoes has no flag and is always the note's value.
                            .WriteElementString("OutrasRetencoes", notaFiscal.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))

                            ' With informarValorIss False the ValorIss element is left out
                            ' entirely rather than written as zero.
                            If informarValorIss Then _
                                .WriteElementString("ValorIss", notaFiscal.ValorISS.ToString("F2", CultureInfo.InvariantCulture))

                            ' removerAliquotaIss overrides everything else, and no Aliquota
                            ' element is written. Otherwise an AliquotaISS of 0.05 becomes "5.00"
                            ' when scaled by 100, or "0.0500" when left unscaled.
                            If Not removerAliquotaIss Then
                                If multiplicaAliquotaPor100 Then
                                    .WriteElementString("Aliquota", (notaFiscal.AliquotaISS * 100).ToString("F2", CultureInfo.InvariantCulture))
                                Else
                                    .WriteElementString("Aliquota", notaFiscal.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                                End If
                            End If

                            .WriteElementString("DescontoIncondicionado", "0.00")
                            .WriteElementString("DescontoCondicionado", "0.00")
                            .WriteEndElement()

                            ' IssRetido is 1 when the note retains ISS. Only in that case is
                            ' ResponsavelRetencao added, always with the value 1.
                            .WriteElementString("IssRetido", If(notaFiscal.DeduzISS, PadraoAbrasf.IssRetido.Sim, PadraoAbrasf.IssRetido.Nao))
                            If notaFiscal.DeduzISS Then _
                                .WriteElementString("ResponsavelRetencao", "1")

                            ' The service item is reshaped per municipality. With
                            ' itemListaServicoComPonto, "0107" becomes "01.07". String.Insert
                            ' throws when the code has fewer than two characters, and that error
                            ' ends in the Catch below.
                            Dim itemListaServicoNota = notaFiscal.ItemListaServico

                            If itemListaServicoComPonto Then
                                itemListaServicoNota = itemListaServicoNota.Insert(2, ".")

                                ' The integer variant applies only to codes with a leading zero:
                                ' CInt("0107") is 107, so the result is "1.07". A code such as
                                ' "1401" stays "14.01", and a non-numeric code makes CInt throw.
                                If notaFiscal.ItemListaServico.StartsWith("0") AndAlso itemListaServicoComPontoInt Then
                                    itemListaServicoNota = CInt(notaFiscal.ItemListaServico).ToString().Insert(1, ".")
                                End If
                            End If

                            .WriteElementString("ItemListaServico", itemListaServicoNota)

                            ' The CNAE and municipal taxation codes are optional: a blank value
                            ' omits the element instead of sending it empty.
                            If Not String.IsNullOrWhiteSpace(notaFiscal.CodigoCnae) Then _
                                .WriteElementString("CodigoCnae", notaFiscal.CodigoCnae)

                            If Not String.IsNullOrWhiteSpace(notaFiscal.CodigoTributacaoMunicipio) Then _
                                .WriteElementString("CodigoTributacaoMunicipio", notaFiscal.CodigoTributacaoMunicipio)

                            ' Left cuts the description to lengthTextoDiscriminacao characters,
                            ' 2000 by default, after RetornaTextoNota has built it. The flag
                            ' pattern (True, False, True) differs from the 2.00 generator's (True,
                            ' True, True).
                            .WriteElementString("Discriminacao", Left(Funcoes.RetornaTextoNota(notaFiscal, True, False, True), lengthTextoDiscriminacao))

                            ' The service municipality prefers IbgePrestacaoServico and falls back
                            ' to the customer's general-data IBGE code when that is blank.
                            .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(notaFiscal.IbgePrestacaoServico), notaFiscal.IbgePrestacaoServico, notaFiscal.IbgeClienteDadosGerais))

                            ' When somenteInformarPaisExterior is False the fixed country code is
                            ' always written. When it is True the code is written only for nature
                            ' "4", which the 2.00 list labels Exportação.
                            If (somenteInformarPaisExterior AndAlso notaFiscal.ClienteNaturezaOperacao = "4") OrElse Not somenteInformarPaisExterior Then _
                                .WriteElementString("CodigoPais", "1058")

                            ' ExigibilidadeISS receives the stored nature code verbatim, so for
                            ' this layout the customer's code must come from
                            ' ListaNaturezaOperacaoPadraoAbrasfv200.
                            .WriteElementString("ExigibilidadeISS", notaFiscal.ClienteNaturezaOperacao)

                            ' Uses the same rule as ObterIbgeIncidencia, written out inline: codes
                            ' 1, 6 and 7 add MunicipioIncidencia, preferring IbgeIncidenciaIss
                            ' over IbgeNotaFiscal. Keep both places in step if the rule changes.
                            If notaFiscal.ClienteNaturezaOperacao.Equals("1") OrElse notaFiscal.ClienteNaturezaOperacao.Equals("6") OrElse
                                notaFiscal.ClienteNaturezaOperacao.Equals("7") Then 'Tributação é do munícipio, fora do munícipio ou exigibilidade suspensa por decisão judicial
                                Dim ibge As String = If(Not String.IsNullOrWhiteSpace(notaFiscal.IbgeIncidenciaIss), notaFiscal.IbgeIncidenciaIss, notaFiscal.IbgeNotaFiscal)
                                .WriteElementString("MunicipioIncidencia", ibge)
                            End If

                            .WriteEndElement()
                            '##

                            '## Prestador
                            .WriteStartElement("Prestador")
                            ' The per-RPS issuer repeats the company CNPJ and leaves out a blank
                            ' municipal registration.
                            .WriteStartElement("CpfCnpj")
                            .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                            .WriteEndElement()
                            If Not String.IsNullOrWhiteSpace(Funcoes.dadosEmpresa.IM) Then _
                                .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                            .WriteEndElement()
                            '##

                            ' Inicio Tomador
                            .WriteStartElement("TomadorServico")

                            .WriteStartElement("IdentificacaoTomador")

                            .WriteStartElement("CpfCnpj")

                            ' CnpjCpf carries a text marker in front of the digits. "Cnpj123"
                            ' gives <Cnpj>123</Cnpj> and "Cpf456" gives <Cpf>456</Cpf>. A value
                            ' with neither marker is written as Cpf unchanged.
                            .WriteElementString(If(notaFiscal.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), notaFiscal.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))

                            .WriteEndElement()

                            If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteInscricaoMunicipal) Then _
                                .WriteElementString("InscricaoMunicipal", notaFiscal.ClienteInscricaoMunicipal)

                            If enviaInscricaoEstadual Then
                                ' "ISENTO" reduces to an empty string after Replace, so an exempt
                                ' customer's state registration is skipped unless
                                ' enviaInscricaoEstadualIsento is set. When sent, the value is cut
                                ' to 30 characters with "ISENTO" kept.
                                If enviaInscricaoEstadualIsento OrElse Not String.IsNullOrWhiteSpace(notaFiscal.ClienteInscricaoEstadual.Replace("ISENTO", "")) Then _
                                    .WriteElementString("InscricaoEstadual", Left(notaFiscal.ClienteInscricaoEstadual, 30))
                            End If

                            .WriteEndElement()

                            ' Truncation to 150 happens before the special characters are removed,
                            ' so the result can end up shorter than 150 characters.
                            .WriteElementString("RazaoSocial", Funcoes.removerCaracteresEspeciais(Left(notaFiscal.ClienteRazao, 150)))

                            .WriteStartElement("Endereco")
                            .WriteElementString("Endereco", Funcoes.removerCaracteresEspeciais(Left(notaFiscal.Endereco, 125)))
                            ' The street number is dropped when the configured form is NaoEnviar.
                            ' Otherwise its text form is cut to 10 characters.
                            If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then _
                                .WriteElementString("Numero", Left(notaFiscal.EnderecoNumero.ToString(), 10))
                            If Not String.IsNullOrWhiteSpace(notaFiscal.ComplementoEndereco) Then _
                                .WriteElementString("Complemento", Funcoes.removerCaracteresEspeciais(Left(notaFiscal.ComplementoEndereco, 60)))
                            .WriteElementString("Bairro", Funcoes.removerCaracteresEspeciais(Left(notaFiscal.Bairro, 60)))
                            ' The address municipality is the note's registered IBGE code, which
                            ' can differ from the service CodigoMunicipio written earlier.
                            .WriteElementString("CodigoMunicipio", notaFiscal.IbgeNotaFiscal)
                            .WriteElementString("Uf", notaFiscal.Estado)
                            .WriteElementString("Cep", notaFiscal.Cep)
                            .WriteEndElement()

                            ' Contato is opened only when there is a phone or an e-mail, so an
                            ' empty contact element is never produced.
                            If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteTelefone) OrElse
                                Not String.IsNullOrWhiteSpace(notaFiscal.ClienteEmailNotaDigital) Then
                                .WriteStartElement("Contato")

                                If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteTelefone) Then _
                                    .WriteElementString("Telefone", notaFiscal.ClienteTelefone)

                                ' Only the first address of a ';'-separated list is sent, cut to
                                ' 80 characters: "a@x;b@y" is sent as "a@x".
                                If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteEmailNotaDigital) Then _
                                    .WriteElementString("Email", Left(notaFiscal.ClienteEmailNotaDigital.Split(";").First, 80))

                                .WriteEndElement()
                            End If

                            .WriteEndElement()
                            ' Fim Tomador

                            If Not String.IsNullOrEmpty(Funcoes.dadosConfigurador.RegimeTributacao) AndAlso Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then _
                                .WriteElementString("RegimeEspecialTributacao", Funcoes.dadosConfigurador.RegimeTributacao)

                            ' The preceding RegimeEspecialTributacao is skipped for an empty
                            ' regime or "0". The Simples Nacional and cultural-incentive flags are
                            ' always sent as 1 or 2.
                            .WriteElementString("OptanteSimplesNacional", If(Funcoes.dadosEmpresa.OptanteSimples, PadraoAbrasf.SimplesNacional.Sim, PadraoAbrasf.SimplesNacional.Nao))
                            .WriteElementString("IncentivoFiscal", If(Funcoes.dadosConfigurador.IncentivoCulturalFiscal, PadraoAbrasf.IcentivadorCultural.Sim, PadraoAbrasf.IcentivadorCultural.Nao))
                            ' Closes InfDeclaracaoPrestacaoServico; the next call closes the outer
                            ' Rps of this note.
                            .WriteEndElement()

                            .WriteEndElement()
                        Next

                        ' Closes ListaRps, LoteRps and the root in that order. WriteEndDocument
                        ' then ends the document.
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndDocument()
                    End With
                End Using
            Catch ex As Exception
                ' Rewraps any failure with the routine name. Only the original Message and Source
                ' survive, because the new exception is built without an inner exception or the
                ' original stack trace.
                Throw New Exception(String.Format("{0}Function: GerarXmlEnvioLoteRpsV204.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                ' Closing here runs on both success and failure, which releases the file handle
                ' even when writing stopped halfway.
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Writes a lot file in the 2.00 layout, under the version passed in versaoLayout. It
        ''' differs from the 2.04 routine in several ways: the issuer CNPJ and registration sit
        ''' directly under LoteRps without a Prestador wrapper, the rate can be filtered by
        ''' InformarAliquotaISS and given a configurable number of decimals, the taker element name
        ''' is selectable, and a ConstrucaoCivil group is added when data exists.
        ''' </summary>
        Public Shared Sub GerarXmlEnvioLoteRpsV200(listaNotaFiscalServico As List(Of ServiceNFSe.Models.NotaDados),
                                                   numeroLote As Integer, path As String, envioLoteSincrono As Boolean,
                                                   [nameSpace] As String, versaoLayout As String,
                                                   itemListaServicoComPonto As Boolean,
                                                   Optional multiplicaAliquotaPor100 As Boolean = False,
                                                   Optional encoding As Text.Encoding = Nothing,
                                                   Optional contemIdRps As Boolean = False,
                                                   Optional somenteInformarPaisExterior As Boolean = False,
                                                   Optional informarValorIss As Boolean = True,
                                                   Optional enviaInscricaoEstadual As Boolean = False,
                                                   Optional enviaInscricaoEstadualIsento As Boolean = False,
                                                   Optional itemListaServicoComPontoInt As Boolean = False,
                                                   Optional quantidadeCasasDecimaisAliquota As Integer = 2,
                                                   Optional aplicarRegraEnvioAliquota As Boolean = False,
                                                   Optional enviaTagTomadorServico As Boolean = False,
                                                   Optional removerAliquotaIss As Boolean = False)

            Dim writer As XmlTextWriter = Nothing

            Try

                ' Same encoding default as the 2.04 routine: UTF8 unless the caller supplies
                ' another encoding.
                writer = New XmlTextWriter(path, If(encoding IsNot Nothing, encoding, System.Text.Encoding.UTF8))

                Using writer

                    ' Inicializar Arquivo
                    With writer
                        .Formatting = Formatting.Indented

                        .WriteStartDocument()
                        'startDocument

                        .WriteStartElement(If(envioLoteSincrono, "EnviarLoteRpsSincronoEnvio", "EnviarLoteRpsEnvio"))
                        ' A blank namespace again yields a root with no xmlns attribute.
                        If Not String.IsNullOrWhiteSpace([nameSpace]) Then _
                            .WriteAttributeString("xmlns", [nameSpace])

                        '## LoteRps
                        .WriteStartElement("LoteRps")
                        .WriteAttributeString("Id", String.Format("Id{0}LOTE", numeroLote))
                        ' Whatever string the caller passes is written as the version attribute;
                        ' it is not checked.
                        .WriteAttributeString("versao", versaoLayout)

                        'numeroLote 
                        .WriteElementString("NumeroLote", numeroLote)

                        'cpfCnpj empresa
                        .WriteStartElement("CpfCnpj")
                        ' Unlike 2.04, CpfCnpj and InscricaoMunicipal are direct children of
                        ' LoteRps here.
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteEndElement()

                        'inscricaoMunicipal
                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)

                        'quantidadeRps 
                        .WriteElementString("QuantidadeRps", listaNotaFiscalServico.Count.ToString)

                        '### ListaRps
                        .WriteStartElement("ListaRps")

                        'percorre listagem de notas 
                        For Each notaFiscal As Models.NotaDados In listaNotaFiscalServico

                            ' Aplica Regras de envio antes de enviar
                            Dim enviarAliquotaIss As Boolean = True

                            ' The rate filter is opt-in. Without aplicarRegraEnvioAliquota,
                            ' enviarAliquotaIss stays True and Aliquota is sent as before. With
                            ' it, each note is judged separately by InformarAliquotaISS.
                            If aplicarRegraEnvioAliquota Then
                                enviarAliquotaIss = InformarAliquotaISS(notaFiscal)
                            End If

#Region " #1 Rps "

                            '#### Rps (Inicio Nota)
                            .WriteStartElement("Rps")

                            .WriteStartElement("InfDeclaracaoPrestacaoServico")

                            ' String concatenation gives the same Id as the String.Format in the
                            ' 2.04 routine: "Id" followed by the number and series.
                            .WriteAttributeString("Id", "Id" & notaFiscal.NumeroRps & notaFiscal.SerieRps)


                            '##### Rps
                            .WriteStartElement("Rps")

                            ' The optional inner Id, for example "Id123", is controlled by
                            ' contemIdRps exactly as in 2.04.
                            If contemIdRps Then _
                                .WriteAttributeString("Id", "Id" & notaFiscal.NumeroRps)
                            '##### IdentificacaoRps
                            .WriteStartElement("IdentificacaoRps")
                            .WriteElementString("Numero", notaFiscal.NumeroRps)
                            .WriteElementString("Serie", notaFiscal.SerieRps)
                            .WriteElementString("Tipo", Funcoes.dadosConfigurador.TipoRps)
                            '##### Fim IdentificacaoRps
                            .WriteEndElement()
                            ' Only the date part is kept, and the same date is written again as
                            ' Competencia.
                            .WriteElementString("DataEmissao", CDate(notaFiscal.DataEmissao).ToString("yyyy-MM-dd"))
                            '<Status> campo abaixo é de preenchimento obrigatório na lista de serviço da Abrasf 2.0 </Status>
                            .WriteElementString("Status", ServiceNFSe.Integracoes.PadraoAbrasf.StatusNota.Ativa)
                            '<RPSSubstituido> quando houver será campo de preenchimento obrigatório na lista de serviço da Abrasf 2.0 <Rps>            
                            '#### Fim Rps
                            .WriteEndElement()

                            .WriteElementString("Competencia", CDate(notaFiscal.DataEmissao).ToString("yyyy-MM-dd"))

                            '##### Servico
                            .WriteStartElement("Servico")

                            '###### Valores 
                            .WriteStartElement("Valores")
                            ' "F2" with InvariantCulture always gives two decimals and a dot
                            ' separator.
                            .WriteElementString("ValorServicos", notaFiscal.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorDeducoes", "0.00")
                            ' 0D is a Decimal zero. Retentions whose Deduz flag is off are sent as
                            ' "0.00".
                            .WriteElementString("ValorPis", (If(notaFiscal.DeduzPIS, notaFiscal.ValorPIS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCofins", (If(notaFiscal.DeduzCOFINS, notaFiscal.ValorCOFINS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorInss", (If(notaFiscal.DeduzINSS, notaFiscal.ValorINSS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorIr", (If(notaFiscal.DeduzIR, notaFiscal.ValorIR, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCsll", (If(notaFiscal.DeduzCSLL, notaFiscal.ValorCSLL, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("OutrasRetencoes", notaFiscal.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                            If informarValorIss Then _
                                .WriteElementString("ValorIss", notaFiscal.ValorISS.ToString("0.00", CultureInfo.InvariantCulture))

                            ' Three checks apply in order: removal first, then the per-note rule,
                            ' then scaling. With scaling and quantidadeCasasDecimaisAliquota = 3,
                            ' a rate of 0.05 becomes "5.000". The unscaled path ignores that count
                            ' and always uses four decimals.
                            If Not removerAliquotaIss Then
                                If enviarAliquotaIss Then
                                    If multiplicaAliquotaPor100 Then
                                        .WriteElementString("Aliquota", (notaFiscal.AliquotaISS * 100).ToString(String.Format("F{0}", quantidadeCasasDecimaisAliquota), CultureInfo.InvariantCulture))
                                    Else
                                        .WriteElementString("Aliquota", notaFiscal.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                                    End If
                                End If
                            End If

                            .WriteElementString("DescontoIncondicionado", "0.00")
                            .WriteElementString("DescontoCondicionado", "0.00")
                            '###### Fim Valores
                            .WriteEndElement()

                            '###### Informações Sobre o Serviço #######################################################################################

                            '###### FORMA ATUAL( ABRASF 2.0 )
                            .WriteElementString("IssRetido", If(notaFiscal.DeduzISS, PadraoAbrasf.IssRetido.Sim, PadraoAbrasf.IssRetido.Nao))  '2 = Nao / 1 = sim 

                            If notaFiscal.DeduzISS Then
                                .WriteElementString("ResponsavelRetencao", "1")
                            End If

                            '###### Item da lista de serviço Abrasf conforme instrução da Prefeitura, alguns modelos exigem com ponto e outros sem ponto
                            Dim itemListaServicoNota As String = notaFiscal.ItemListaServico

                            ' Same service-item reshaping as in 2.04: "0107" becomes "01.07", or
                            ' "1.07" in the integer variant.
                            If itemListaServicoComPonto Then
                                itemListaServicoNota = itemListaServicoNota.Insert(2, ".")

                                If notaFiscal.ItemListaServico.StartsWith("0") AndAlso itemListaServicoComPontoInt Then
                                    itemListaServicoNota = CInt(notaFiscal.ItemListaServico).ToString().Insert(1, ".")
                                End If

                            End If

                            .WriteElementString("ItemListaServico", itemListaServicoNota)

                            If Not String.IsNullOrWhiteSpace(notaFiscal.CodigoCnae) Then _
                                .WriteElementString("CodigoCnae", notaFiscal.CodigoCnae)

                            If Not String.IsNullOrWhiteSpace(notaFiscal.CodigoTributacaoMunicipio) Then _
                                .WriteElementString("CodigoTributacaoMunicipio", notaFiscal.CodigoTributacaoMunicipio)

                            ' The description limit is fixed at 2000 here, and RetornaTextoNota is
                            ' called with the flags (True, True, True).
                            .WriteElementString("Discriminacao", Left(Funcoes.RetornaTextoNota(notaFiscal, True, True, True), 2000))

                            ' The service municipality prefers the service-location IBGE code and
                            ' falls back to the customer's general-data code.
                            .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(notaFiscal.IbgePrestacaoServico), notaFiscal.IbgePrestacaoServico, notaFiscal.IbgeClienteDadosGerais))
                            If (somenteInformarPaisExterior AndAlso notaFiscal.ClienteNaturezaOperacao = "4") OrElse Not somenteInformarPaisExterior Then _
                                .WriteElementString("CodigoPais", "1058")
                            .WriteElementString("ExigibilidadeISS", notaFiscal.ClienteNaturezaOperacao)
                            If notaFiscal.ClienteNaturezaOperacao.Equals("1") OrElse notaFiscal.ClienteNaturezaOperacao.Equals("6") OrElse notaFiscal.ClienteNaturezaOperacao.Equals("7") Then 'Tributação é do munícipio (1) ou exigibilidade suspensa por decisão judicial (6) ou exigibilidade suspensa por procedimento administrativo (7)
                                ' The incidence municipality falls back to the note's IBGE code
                                ' when no explicit incidence code is stored.
                                Dim ibge As String = If(Not String.IsNullOrWhiteSpace(notaFiscal.IbgeIncidenciaIss), notaFiscal.IbgeIncidenciaIss, notaFiscal.IbgeNotaFiscal)
                                .WriteElementString("MunicipioIncidencia", ibge)
                            End If
                            '##### Fim Servico
                            .WriteEndElement()

#End Region

#Region " #2 Prestador "

                            '##### Prestador
                            .WriteStartElement("Prestador")

                            ' The per-RPS issuer block is identical to 2.04; a blank municipal
                            ' registration is omitted.
                            .WriteStartElement("CpfCnpj")
                            .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                            '###### Fim CPFCNPJ
                            .WriteEndElement()

                            If Not String.IsNullOrWhiteSpace(Funcoes.dadosEmpresa.IM) Then _
                                .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)

                            '##### Fim Prestador
                            .WriteEndElement()

#End Region

#Region " #3 Tomador "

                            '##### Tomador
                            .WriteStartElement(If(enviaTagTomadorServico, "TomadorServico", "Tomador"))
                            '###### Identificação
                            .WriteStartElement("IdentificacaoTomador")
                            '####### CpfCnpj
                            .WriteStartElement("CpfCnpj")
                            ' The Cnpj/Cpf choice follows the text marker, as in 2.04.
                            .WriteElementString(If(notaFiscal.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), notaFiscal.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))

                            ' '####### Fim CpfCnpj
                            .WriteEndElement()

                            If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteInscricaoMunicipal) Then
                                .WriteElementString("InscricaoMunicipal", notaFiscal.ClienteInscricaoMunicipal)
                            End If

                            If enviaInscricaoEstadual Then
                                ' Exempt state registrations are handled as in 2.04 and sent only
                                ' when the Isento flag allows.
                                If enviaInscricaoEstadualIsento OrElse Not String.IsNullOrWhiteSpace(notaFiscal.ClienteInscricaoEstadual.Replace("ISENTO", "")) Then _
                                    .WriteElementString("InscricaoEstadual", Left(notaFiscal.ClienteInscricaoEstadual, 30))
                            End If

                            '#####  Fim Identificacao do Tomador
                            .WriteEndElement()

                            ' The name is cut to 150 characters before special characters are
                            ' stripped.
                            .WriteElementString("RazaoSocial", Funcoes.removerCaracteresEspeciais(Left(notaFiscal.ClienteRazao, 150)))

                            ' Inicio do Endereco
                            .WriteStartElement("Endereco")
                            .WriteElementString("Endereco", Funcoes.removerCaracteresEspeciais(Left(notaFiscal.Endereco, 125)))

                            ' The street number is governed by the same configuration switch as in
                            ' 2.04.
                            If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                                .WriteElementString("Numero", Left(notaFiscal.EnderecoNumero.ToString(), 10))
                            End If

                            If Not String.IsNullOrWhiteSpace(notaFiscal.ComplementoEndereco) Then
                                .WriteElementString("Complemento", Funcoes.removerCaracteresEspeciais(Left(notaFiscal.ComplementoEndereco, 60)))
                            End If

                            .WriteElementString("Bairro", Funcoes.removerCaracteresEspeciais(Left(notaFiscal.Bairro, 60)))
                            'Ibge de cadastro (prestacao de servicos apontada era passada no envio do RPSs)
                            .WriteElementString("CodigoMunicipio", notaFiscal.IbgeNotaFiscal)
                            .WriteElementString("Uf", notaFiscal.Estado)

                            .WriteElementString("Cep", notaFiscal.Cep)
                            ' fim Endereco
                            .WriteEndElement()

                            If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteTelefone) OrElse
                               Not String.IsNullOrWhiteSpace(notaFiscal.ClienteEmailNotaDigital) Then

                                '	'##### Contato
                                .WriteStartElement("Contato")

                                If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteTelefone) Then
                                    .WriteElementString("Telefone", notaFiscal.ClienteTelefone)
                                End If

                                'Quando existir mais de um e-mail cadastrado é enviado apenas o primeiro
                                If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteEmailNotaDigital) Then
                                    ' Only the first e-mail is kept, up to 80 characters.
                                    .WriteElementString("Email", Left(notaFiscal.ClienteEmailNotaDigital.Split(";").First, 80))
                                End If

                                ' '##### Fim Contato
                                .WriteEndElement()

                            End If

                            '## Fim Tomador
                            .WriteEndElement()
#End Region

                            ' ConstrucaoCivil appears only when both Art and CodigoObra are
                            ' filled, written as CodigoObra then Art. Neither the 2.04 routine nor
                            ' the substitution routine writes this group.
                            If Not String.IsNullOrWhiteSpace(notaFiscal.Art) AndAlso Not String.IsNullOrWhiteSpace(notaFiscal.CodigoObra) Then
                                .WriteStartElement("ConstrucaoCivil")
                                .WriteElementString("CodigoObra", notaFiscal.CodigoObra)
                                .WriteElementString("Art", notaFiscal.Art)
                                .WriteEndElement()
                            End If

                            ' The regime element is skipped for an empty regime or "0", the same
                            ' rule as in 2.04.
                            If Not String.IsNullOrEmpty(Funcoes.dadosConfigurador.RegimeTributacao) AndAlso Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then _
                                .WriteElementString("RegimeEspecialTributacao", Funcoes.dadosConfigurador.RegimeTributacao.ToString())

                            ' The enums are used unqualified, which gives the same 1/2 text as the
                            ' qualified form in the 2.04 routine.
                            .WriteElementString("OptanteSimplesNacional", If(Funcoes.dadosEmpresa.OptanteSimples, SimplesNacional.Sim, SimplesNacional.Nao))
                            .WriteElementString("IncentivoFiscal", If(Funcoes.dadosConfigurador.IncentivoCulturalFiscal, IcentivadorCultural.Sim, IcentivadorCultural.Nao))

                            ' Closes InfDeclaracaoPrestacaoServico and then the outer Rps for this
                            ' note.
                            .WriteEndElement()
                            .WriteEndElement()

                        Next

                        ' Closes ListaRps, LoteRps and the root in turn.
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndElement()

                        .WriteEndDocument()

                    End With
                End Using

            Catch ex As Exception
                ' Rewraps the error with only Message and Source, as the other generators do.
                Throw New Exception(String.Format("{0}Function: GerarXmlEnvioLoteRpsV200.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Writes a ConsultarLoteRpsEnvio: the issuer identification followed by the protocol.
        ''' ProcessarRespostasV200 stores the protocol from an asynchronous send response in
        ''' Funcoes.vPROTOCOLO.
        ''' </summary>
        Public Shared Sub GerarXmlConsultaLoteRpsV200(path As String, protocoloLote As String, [nameSpace] As String, Optional encoding As Text.Encoding = Nothing)

            Dim writer As XmlTextWriter = Nothing

            Try
                writer = New XmlTextWriter(path, If(encoding IsNot Nothing, encoding, System.Text.Encoding.UTF8))
                Using writer
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        ' The root is written before the optional namespace attribute, which must
                        ' directly follow its start element.
                        .WriteStartElement("ConsultarLoteRpsEnvio")
                        If Not String.IsNullOrWhiteSpace([nameSpace]) Then
                            .WriteAttributeString("xmlns", [nameSpace])
                        End If

                        'Prestador
                        .WriteStartElement("Prestador")
                        'CpfCnpj empresa
                        .WriteStartElement("CpfCnpj")
                        ' The issuer CNPJ is wrapped in CpfCnpj, as in the 2.0 lot layouts.
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        ' Fim Cpfcnpj
                        'inscricaoMunicipal empresa
                        If Not String.IsNullOrWhiteSpace(Funcoes.dadosEmpresa.IM) Then
                            ' A blank municipal registration is omitted here; the RPS consult
                            ' below always writes it.
                            writer.WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                        End If

                        ' Fim prestador
                        .WriteEndElement()
                        ' Protocolo
                        .WriteElementString("Protocolo", protocoloLote)

                        'Fim ConsultarLoteRps
                        .WriteEndElement()

                        ' WriteEndDocument ends the file after the root has been closed
                        ' explicitly.
                        .WriteEndDocument()
                    End With
                End Using
            Catch ex As Exception
                ' The failure message is tagged with this routine's name.
                Throw New Exception(String.Format("{0}Function: GerarXmlConsultaLoteRpsV200.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Writes a ConsultarNfseRpsEnvio that identifies one note by RPS number, series and the
        ''' configured RPS type, followed by the issuer.
        ''' </summary>
        Public Shared Sub GerarXmlConsultaNfsePorRpsV200(path As String, numeroRps As String, serieRps As String, [nameSpace] As String, Optional encoding As Text.Encoding = Nothing)

            Dim writer As XmlTextWriter = Nothing

            Try
                writer = New XmlTextWriter(path, If(encoding IsNot Nothing, encoding, System.Text.Encoding.UTF8))
                Using writer
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        'ConsultarNfseRpsEnvio
                        .WriteStartElement("ConsultarNfseRpsEnvio")
                        If Not String.IsNullOrWhiteSpace([nameSpace]) Then
                            .WriteAttributeString("xmlns", [nameSpace])
                        End If

                        '### IdentificacaoRps
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", numeroRps)
                        .WriteElementString("Serie", serieRps)
                        ' The type is taken from configuration, so it must match the type used
                        ' when the RPS was sent.
                        .WriteElementString("Tipo", Funcoes.dadosConfigurador.TipoRps)
                        '### Fim IdentificacaoRps
                        .WriteEndElement()

                        ' # Prestador
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")

                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)

                        .WriteEndElement()
                        ' InscricaoMunicipal is written even when empty in this request.
                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                        ' # Fim Prestador
                        .WriteEndElement()

                        'Fim ConsultarNfseRpsEnvio
                        .WriteEndElement()

                        .WriteEndDocument()
                    End With
                End Using
            Catch ex As Exception
                ' The error is rewrapped with the routine name.
                Throw New Exception(String.Format("{0}Function: GerarXmlConsultaNfsePorRpsV200.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Writes a CancelarNfseEnvio for one NFS-e. The same motivoCancelamento string is used as
        ''' CodigoCancelamento and, when enviaTagMotivoCancelamento is set, also as
        ''' MotivoCancelamento, so both elements carry identical text.
        ''' </summary>
        Public Shared Sub GerarXmlCancelamentoNfseV200(path As String, numeroNFSe As String, motivoCancelamento As String, [nameSpace] As String, Optional encoding As Text.Encoding = Nothing, Optional enviaTagMotivoCancelamento As Boolean = False)

            Dim writer As XmlTextWriter = Nothing

            Try
                writer = New XmlTextWriter(path, If(encoding IsNot Nothing, encoding, System.Text.Encoding.UTF8))
                Using writer
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        .WriteStartElement("CancelarNfseEnvio")
                        If Not String.IsNullOrWhiteSpace([nameSpace]) Then
                            .WriteAttributeString("xmlns", [nameSpace])
                        End If

                        ' Pedido
                        .WriteStartElement("Pedido")

                        ' InfPedidoCancelamento
                        .WriteStartElement("InfPedidoCancelamento")
                        ' The cancellation request Id is the NFS-e number with an "Id" prefix:
                        ' note 500 gives "Id500".
                        .WriteAttributeString("Id", "Id" & numeroNFSe)

                        ' IdentificacaoNfse
                        .WriteStartElement("IdentificacaoNfse")

                        ' Numero da NFS-e
                        .WriteElementString("Numero", numeroNFSe)

                        ' Cnpj Prestador
                        .WriteStartElement("CpfCnpj")
                        ' IdentificacaoNfse combines the note number with the issuer CNPJ,
                        ' municipal registration and the company's IBGE municipality.
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteEndElement()

                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)

                        ' The municipality is always the company's own IBGE code. The substitution
                        ' request can take the taker's municipality instead.
                        .WriteElementString("CodigoMunicipio", Funcoes.dadosEmpresa.IBGE)

                        .WriteEndElement()

                        ' Codigo para cancelar a NFS-e 
                        .WriteElementString("CodigoCancelamento", motivoCancelamento)

                        ' The optional text element follows CodigoCancelamento, inside
                        ' InfPedidoCancelamento.
                        If enviaTagMotivoCancelamento Then _
                            .WriteElementString("MotivoCancelamento", motivoCancelamento)

                        ' Closes InfPedidoCancelamento and Pedido. The root is closed by
                        ' WriteEndDocument.
                        .WriteEndElement()
                        .WriteEndElement()

                        .WriteEndDocument()

                    End With
                End Using
            Catch ex As Exception
                ' The error is rewrapped with the routine name.
                Throw New Exception(String.Format("{0}Function: GerarXmlCancelamentoNfseV200.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Writes a ConsultarNfseFaixaEnvio that asks for one note as a range whose initial and
        ''' final numbers are both numeroNFSe. The range is followed by a fixed page 1.
        ''' </summary>
        Public Shared Sub GerarXmlConsultaNfseFaixaV200(path As String, numeroNFSe As String, [nameSpace] As String, Optional encoding As Text.Encoding = Nothing)

            Dim writer As XmlTextWriter = Nothing

            Try
                writer = New XmlTextWriter(path, If(encoding IsNot Nothing, encoding, System.Text.Encoding.UTF8))
                Using writer
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        .WriteStartElement("ConsultarNfseFaixaEnvio")
                        If Not String.IsNullOrWhiteSpace([nameSpace]) Then
                            .WriteAttributeString("xmlns", [nameSpace])
                        End If

                        ' Identificação Prestador
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                        .WriteEndElement()

                        'Faixa de NFS-es 
                        .WriteStartElement("Faixa")
                        ' Setting both bounds to the same number restricts the range to a single
                        ' NFS-e, so the first page is enough.
                        .WriteElementString("NumeroNfseInicial", numeroNFSe)
                        .WriteElementString("NumeroNfseFinal", numeroNFSe)
                        .WriteEndElement()

                        ' Pagina
                        .WriteElementString("Pagina", "1")

                        ' Closes the root; the issuer and the range were closed earlier.
                        .WriteEndElement()

                        .WriteEndDocument()
                    End With
                End Using
            Catch ex As Exception
                ' The error is rewrapped with the routine name.
                Throw New Exception(String.Format("{0}Function: GerarXmlConsultaNfseFaixaV200.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Writes a SubstituirNfseEnvio: a cancellation request for the NFS-e numeroNFSe, followed
        ''' by one replacement RPS built from the first note of the list. Other notes in the list
        ''' are ignored. An empty list makes the index access throw, and the Catch reports that
        ''' error. Unlike the lot routines, this one has no removerAliquotaIss option, and the taker
        ''' element is always Tomador.
        ''' </summary>
        Public Shared Sub GerarXmlSubstituicaoV200(listaNotaFiscalServico As List(Of Models.NotaDados), numeroNFSe As Int64, motivoCancelamento As String, codigoMunicipioTomador As String, path As String, [nameSpace] As String, versaoLayout As String, itemListaServicoComPonto As Boolean,
                                                    Optional multiplicaAliquotaPor100 As Boolean = False, Optional encoding As Text.Encoding = Nothing, Optional contemIdRps As Boolean = False,
                                                    Optional somenteInformarPaisExterior As Boolean = False, Optional informarValorIss As Boolean = True, Optional enviaInscricaoEstadual As Boolean = False,
                                                    Optional enviaInscricaoEstadualIsento As Boolean = False, Optional itemListaServicoComPontoInt As Boolean = False, Optional quantidadeCasasDecimaisAliquota As Integer = 2,
                                                    Optional aplicarRegraEnvioAliquota As Boolean = False)
            Dim writer As XmlTextWriter = Nothing

            Try
                writer = New XmlTextWriter(path, If(encoding IsNot Nothing, encoding, System.Text.Encoding.UTF8))
                Using writer
                    ' Inicializar Arquivo
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        .WriteStartElement("SubstituirNfseEnvio")
                        If Not String.IsNullOrWhiteSpace([nameSpace]) Then
                            .WriteAttributeString("xmlns", [nameSpace])
                        End If
                        .WriteStartElement("SubstituicaoNfse")
                        ' The Id prefixes differ: note 500 gives "IdSub500" on SubstituicaoNfse
                        ' and "IdCanc500" on InfPedidoCancelamento, so the two Ids never coincide.
                        .WriteAttributeString("Id", String.Format("IdSub{0}", numeroNFSe))

                        ' Pedido
                        .WriteStartElement("Pedido")
                        ' InfPedidoCancelamento
                        .WriteStartElement("InfPedidoCancelamento")
                        .WriteAttributeString("Id", String.Format("IdCanc{0}", numeroNFSe))

                        ' IdentificacaoNfse
                        .WriteStartElement("IdentificacaoNfse")
                        ' Numero da NFS-e
                        .WriteElementString("Numero", numeroNFSe)
                        ' Cnpj Prestador
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        'InscricaoMunicipal
                        If Not String.IsNullOrWhiteSpace(Funcoes.dadosEmpresa.IM) Then
                            ' A blank municipal registration is left out of the cancellation's
                            ' IdentificacaoNfse.
                            .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                        End If

                        ' The municipality prefers the caller's codigoMunicipioTomador and falls
                        ' back to the company's IBGE code when that is blank.
                        .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(codigoMunicipioTomador), codigoMunicipioTomador, Funcoes.dadosEmpresa.IBGE))
                        ' Fim IdentificacaoNfse
                        .WriteEndElement()

                        ' Codigo para cancelar a NFS-e 
                        .WriteElementString("CodigoCancelamento", motivoCancelamento) ' 9 – Erro na Emissão

                        ' # Fim InfPedidoCancelamento
                        .WriteEndElement()

                        ' # Fim Pedido
                        .WriteEndElement()

                        'Inicio Rps
                        Dim nota = New Models.NotaDados
                        ' Only the first note is used; the NotaDados created on the previous line
                        ' is replaced at once.
                        nota = listaNotaFiscalServico(0)

                        ' Aplica Regras de envio antes de enviar
                        Dim enviarAliquotaIss As Boolean = True

                        If aplicarRegraEnvioAliquota Then
                            ' As in the 2.00 lot routine, the rate rule runs only when
                            ' aplicarRegraEnvioAliquota is set.
                            enviarAliquotaIss = PadraoAbrasf.InformarAliquotaISS(nota)
                        End If


                        .WriteStartElement("Rps") ' Inicio Nota

                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        ' The RPS Ids follow the lot pattern: "Id" plus number and series, with an
                        ' optional inner "Id" plus number.
                        .WriteAttributeString("Id", String.Format("Id{0}{1}", nota.NumeroRps, nota.SerieRps))

                        '# RPS
                        .WriteStartElement("Rps")
                        If contemIdRps Then _
                            .WriteAttributeString("Id", String.Format("Id{0}", nota.NumeroRps))

                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", nota.NumeroRps)
                        .WriteElementString("Serie", nota.SerieRps)
                        .WriteElementString("Tipo", Funcoes.dadosConfigurador.TipoRps)
                        .WriteEndElement()

                        .WriteElementString("DataEmissao", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))
                        ' The replacement RPS is always sent as active.
                        .WriteElementString("Status", StatusNota.Ativa)
                        .WriteEndElement()
                        '#

                        .WriteElementString("Competencia", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))

                        '## Servico
                        .WriteStartElement("Servico")

                        .WriteStartElement("Valores")
                        ' Values and retentions follow the 2.00 rules: invariant two-decimal text,
                        ' with retentions zeroed when their Deduz flag is off.
                        .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducoes", "0.00")
                        .WriteElementString("ValorPis", (If(nota.DeduzPIS, nota.ValorPIS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCofins", (If(nota.DeduzCOFINS, nota.ValorCOFINS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorInss", (If(nota.DeduzINSS, nota.ValorINSS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIr", (If(nota.DeduzIR, nota.ValorIR, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCsll", (If(nota.DeduzCSLL, nota.ValorCSLL, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))

                        If informarValorIss Then _
                            .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))

                        ' With no removal flag here, only the rule result and the scaling choice
                        ' decide the Aliquota element.
                        If enviarAliquotaIss Then
                            If multiplicaAliquotaPor100 Then
                                .WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString(String.Format("F{0}", quantidadeCasasDecimaisAliquota), CultureInfo.InvariantCulture))
                            Else
                                .WriteElementString("Aliquota", nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                            End If
                        End If

                        .WriteElementString("DescontoIncondicionado", "0.00")
                        .WriteElementString("DescontoCondicionado", "0.00")
                        .WriteEndElement()

#Region " #Informações Sobre o Serviço "

                        ' IssRetido and ResponsavelRetencao follow the note's DeduzISS flag, as in
                        ' the lot routines.
                        .WriteElementString("IssRetido", If(nota.DeduzISS, IssRetido.Sim, IssRetido.Nao))  '2 = Nao / 1 = sim 

                        If nota.DeduzISS Then
                            .WriteElementString("ResponsavelRetencao", "1")
                        End If

                        ' The service item is reshaped exactly as in the lot routines, including
                        ' the integer variant.
                        Dim itemListaServicoNota As String = nota.ItemListaServico
                        If itemListaServicoComPonto Then
                            itemListaServicoNota = itemListaServicoNota.Insert(2, ".")

                            If nota.ItemListaServico.StartsWith("0") AndAlso itemListaServicoComPontoInt Then
                                itemListaServicoNota = CInt(nota.ItemListaServico).ToString().Insert(1, ".")
                            End If
                        End If
                        .WriteElementString("ItemListaServico", itemListaServicoNota)

                        If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then _
                            .WriteElementString("CodigoCnae", nota.CodigoCnae)

                        If Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) Then _
                            .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)

                        ' The description uses the 2.04 flag pattern (True, False, True) with a
                        ' fixed 2000-character limit.
                        .WriteElementString("Discriminacao", Left(Funcoes.RetornaTextoNota(nota, True, False, True), 2000))

                        ' The service municipality here is always IbgeClienteDadosGerais. The lot
                        ' routines check IbgePrestacaoServico first.
                        .WriteElementString("CodigoMunicipio", nota.IbgeClienteDadosGerais)

                        If (somenteInformarPaisExterior AndAlso nota.ClienteNaturezaOperacao = "4") OrElse Not somenteInformarPaisExterior Then _
                            .WriteElementString("CodigoPais", "1058")
                        .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)

                        ' The incidence municipality is added for natures 1, 6 and 7, the same
                        ' rule as in ObterIbgeIncidencia.
                        If nota.ClienteNaturezaOperacao.Equals("1") OrElse nota.ClienteNaturezaOperacao.Equals("6") OrElse
                            nota.ClienteNaturezaOperacao.Equals("7") Then 'Tributação é do munícipio, fora do munícipio ou exigibilidade suspensa por decisão judicial
                            Dim ibge As String = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeNotaFiscal)
                            .WriteElementString("MunicipioIncidencia", ibge)
                        End If

                        .WriteEndElement() ' ## Fim Servico
#End Region

                        ' The per-RPS issuer block is identical to the lot routines.
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")

                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)

                        .WriteEndElement() ' ## Fim Cpfcnpj

                        If Not String.IsNullOrWhiteSpace(Funcoes.dadosEmpresa.IM) Then _
                            .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)

                        .WriteEndElement() ' ## Fim Prestador

                        ' Inicio Tomador
                        .WriteStartElement("Tomador")

                        .WriteStartElement("IdentificacaoTomador")

                        .WriteStartElement("CpfCnpj")

                        ' Same marker-based choice between Cnpj and Cpf as in the 2.0 lot
                        ' routines.
                        .WriteElementString(If(nota.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))

                        ' Fim Cpfcnpj
                        .WriteEndElement()

                        If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then
                            .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                        End If

                        If enviaInscricaoEstadual Then
                            ' The exempt state registration rule is the same as in the lot
                            ' routines.
                            If enviaInscricaoEstadualIsento OrElse Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoEstadual.Replace("ISENTO", "")) Then _
                                .WriteElementString("InscricaoEstadual", Left(nota.ClienteInscricaoEstadual, 30))
                        End If

                        ' # Fim Identificacao do Tomador
                        .WriteEndElement()

                        ' The name is truncated and then cleaned, as in the lot routines.
                        .WriteElementString("RazaoSocial", Funcoes.removerCaracteresEspeciais(Left(nota.ClienteRazao, 150)))

                        ' Inicio do Endereco
                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", Funcoes.removerCaracteresEspeciais(Left(nota.Endereco, 125)))

                        ' The street number follows the configured send mode.
                        If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("Numero", Left(nota.EnderecoNumero.ToString(), 10))
                        End If

                        If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then
                            .WriteElementString("Complemento", Funcoes.removerCaracteresEspeciais(Left(nota.ComplementoEndereco, 60)))
                        End If

                        .WriteElementString("Bairro", Funcoes.removerCaracteresEspeciais(Left(nota.Bairro, 60)))
                        'Ibge de cadastro (prestacao de servicos apontada era passada no envio do RPSs)
                        .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                        .WriteElementString("Uf", nota.Estado)
                        .WriteElementString("Cep", nota.Cep)

                        ' fim Endereco
                        .WriteEndElement()

                        If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse
                           Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then

                            '	'##### Contato
                            .WriteStartElement("Contato")

                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then
                                .WriteElementString("Telefone", nota.ClienteTelefone)
                            End If

                            'Quando existir mais de um e-mail cadastrado é enviado apenas o primeiro
                            If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                ' Only the first e-mail address, up to 80 characters.
                                .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital.Split(";").First, 80))
                            End If

                            ' '##### Fim Contato
                            .WriteEndElement()

                        End If
                        .WriteEndElement()

                        ' The regime check here uses IsNullOrWhiteSpace, so a regime of spaces is
                        ' also skipped. The lot routines use IsNullOrEmpty.
                        If Not String.IsNullOrWhiteSpace(Funcoes.dadosConfigurador.RegimeTributacao) AndAlso Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then _
                            .WriteElementString("RegimeEspecialTributacao", Funcoes.dadosConfigurador.RegimeTributacao.ToString())


                        .WriteElementString("OptanteSimplesNacional", If(Funcoes.dadosEmpresa.OptanteSimples, SimplesNacional.Sim, SimplesNacional.Nao))
                        .WriteElementString("IncentivoFiscal", If(Funcoes.dadosConfigurador.IncentivoCulturalFiscal, IcentivadorCultural.Sim, IcentivadorCultural.Nao))

                        ' Closes InfDeclaracaoPrestacaoServico and then Rps.
                        .WriteEndElement()

                        .WriteEndElement()

                        ' This closes SubstituicaoNfse. The root SubstituirNfseEnvio is left to
                        ' the writer's Close, which ends any elements still open.
                        .WriteFullEndElement()
                    End With
                End Using

            Catch ex As Exception
                ' The error is rewrapped with the routine name.
                Throw New Exception(String.Format("{0}Function: GerarXmlSubstituicaoV200.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Interprets a 2.0 response file for the given service and returns a DataTable whose
        ''' columns depend on the branch taken. A SOAP fault, validation messages without CompNfse,
        ''' or a service-specific success shape each build a different set of columns. Database and
        ''' shared-state updates go through Funcoes. Exceptions are shown in a message box rather
        ''' than thrown, so the caller always gets a table back, possibly one with columns but no
        ''' rows.
        ''' </summary>
        Public Shared Function ProcessarRespostasV200(servico As Enumeradores.Servicos, arquivoResposta As String,
                                                      Optional numeroRps As String = "", Optional serieRps As String = "",
                                                      Optional numeroNfse As String = "", Optional buscaIdInfNfse As Boolean = False) As DataTable

            Dim tabela = New DataTable()
            Dim ds As New DataSet
            Dim dr As DataRow = Nothing
            Dim msgErro As String

            Try
                Using ds
                    ' ReadXml infers one DataTable per element that has children, named after the
                    ' element, so each later check for a table by name asks whether that element
                    ' occurred in the response.
                    ds.ReadXml(arquivoResposta)

                    'Falha Schema
                    If (ds.Tables.Contains("faultstring")) Then

                        msgErro = String.Empty

                        If (Not tabela.Columns.Contains("NumeroLote")) Then _
                            tabela.Columns.Add("NumeroLote", GetType(String))

                        If (Not tabela.Columns.Contains("Situacao")) Then _
                            tabela.Columns.Add("Situacao", GetType(String))

                        If (Not tabela.Columns.Contains("Codigo")) Then _
                            tabela.Columns.Add("Codigo", GetType(String))

                        If (Not tabela.Columns.Contains("Mensagem")) Then _
                            tabela.Columns.Add("Mensagem", GetType(String))

                        If (Not tabela.Columns.Contains("Correcao")) Then _
                            tabela.Columns.Add("Correcao", GetType(String))

                        ' The Codigo column always takes row 0 of the Fault table, even when
                        ' several fault strings exist.
                        For i = 0 To ds.Tables("faultString").Rows.Count - 1
                            Dim msgRetorno As String = ServiceNFSe.Util.Funcoes.retornarCampoXml(ds, "faultString", i, "faultString_Text", False)

                            dr = tabela.NewRow

                            ' The lot number shown is the global Funcoes.vNUMEROLOTE, not a value
                            ' read from the response.
                            dr("NumeroLote") = Funcoes.vNUMEROLOTE
                            dr("Situacao") = "Processado com Erro"
                            dr("Codigo") = Funcoes.retornarCampoXml(ds, "Fault", 0, "faultcode", False)
                            dr("Mensagem") = msgRetorno
                            ' A hint about the digital certificate is added when the message
                            ' mentions CERTIFICADO in any letter case, since ToUpper normalises it
                            ' first.
                            dr("Correcao") = If(msgRetorno.ToUpper.Contains("CERTIFICADO"), "Verifique se o certificado digital vinculado é o correto.", "")

                            tabela.Rows.Add(dr)

                            msgErro = msgErro & msgRetorno

                        Next i

                    Else

                        'Verificar se erros de validação
                        If (ds.Tables.Contains("MensagemRetorno") AndAlso Not ds.Tables.Contains("CompNfse")) Then

                            ' This branch runs only when messages came back without any CompNfse.
                            ' A response that carries both messages and notes goes to the success
                            ' branches.
                            Dim codigoRetorno As String = ""
                            Dim mensagem As String = ""
                            Dim correcao As String = ""
                            Dim msgRetorno As String = ""

                            If (Not tabela.Columns.Contains("NumeroLote")) Then _
                                tabela.Columns.Add("NumeroLote", GetType(String))

                            If (Not tabela.Columns.Contains("Situacao")) Then _
                                tabela.Columns.Add("Situacao", GetType(String))

                            If (Not tabela.Columns.Contains("Codigo")) Then _
                                tabela.Columns.Add("Codigo", GetType(String))

                            If (Not tabela.Columns.Contains("Mensagem")) Then _
                                tabela.Columns.Add("Mensagem", GetType(String))

                            If (Not tabela.Columns.Contains("Correcao")) Then _
                                tabela.Columns.Add("Correcao", GetType(String))

                            ' Each MensagemRetorno row becomes one table row. The three fields are
                            ' read only if their columns exist, otherwise they keep earlier
                            ' values.
                            For i = 0 To ds.Tables("MensagemRetorno").Rows.Count - 1

                                If ds.Tables("MensagemRetorno").Columns.Contains("Codigo") Then _
                                    codigoRetorno = Funcoes.retornarCampoXml(ds, "MensagemRetorno", i, "Codigo", False)

                                If ds.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then _
                                    mensagem = Funcoes.retornarCampoXml(ds, "MensagemRetorno", i, "Mensagem", False)

                                If ds.Tables("MensagemRetorno").Columns.Contains("Correcao") Then _
                                    correcao = Funcoes.retornarCampoXml(ds, "MensagemRetorno", i, "Correcao", False)

                                ' Builds one summary string from all messages. For example, code
                                ' "E10", message "X" and no correction give "E10: X-;". A second
                                ' message is appended directly after the semicolon.
                                msgRetorno = msgRetorno & (If(String.IsNullOrEmpty(codigoRetorno), "", codigoRetorno & ": ")) & (If(String.IsNullOrEmpty(mensagem), "", mensagem & "-")) & (If(String.IsNullOrEmpty(correcao), ";", correcao & ";"))

                                dr = tabela.NewRow

                                dr("NumeroLote") = Funcoes.vNUMEROLOTE
                                dr("Situacao") = "Processado com Erro"
                                dr("Codigo") = codigoRetorno
                                dr("Mensagem") = mensagem
                                dr("Correcao") = correcao

                                tabela.Rows.Add(dr)

                            Next i

                            ' codigoRetorno holds the last message's code after the loop, so only
                            ' the final message decides whether the note is marked cancelled
                            ' locally on code E79.
                            If (servico.Equals(Enumeradores.Servicos.CancelarNfse)) Then
                                If codigoRetorno.Equals("E79") Then
                                    Funcoes.AtualizarRpsCancelado(Date.Now, numeroRps, numeroNfse, "", "")
                                End If
                            End If


                            ' Every service except cancellation records the failed state and the
                            ' message summary. The final Boolean is False only for
                            ' ConsultarSituacao.
                            If servico <> Enumeradores.Servicos.CancelarNfse Then
                                Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "Processado com Erro", msgRetorno, servico <> Enumeradores.Servicos.ConsultarSituacao)
                            End If
                        Else

#Region " ####### ENVIO DE LOTE ASSINCRONO ####################################################################################### "

                            ' The asynchronous send returns only a protocol and a reception time.
                            ' The protocol is kept in Funcoes.vPROTOCOLO for a later lot consult.
                            If servico = Enumeradores.Servicos.EnviarLoteRps Then

                                Dim DataRecebimento As String = ""

                                If (Not tabela.Columns.Contains("NumeroLote")) Then _
                                    tabela.Columns.Add("NumeroLote", GetType(String))

                                If (Not tabela.Columns.Contains("Situacao")) Then _
                                    tabela.Columns.Add("Situacao", GetType(String))

                                If (Not tabela.Columns.Contains("Protocolo")) Then _
                                    tabela.Columns.Add("Protocolo", GetType(String))

                                If (Not tabela.Columns.Contains("DataRecebimento")) Then _
                                    tabela.Columns.Add("DataRecebimento", GetType(String))

                                Funcoes.vPROTOCOLO = Funcoes.retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "Protocolo", False)

                                ' The 'T' separating date and time in the returned timestamp
                                ' becomes a space, for display only.
                                DataRecebimento = Funcoes.retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "DataRecebimento", False).Replace("T", " ")

                                dr = tabela.NewRow
                                dr("NumeroLote") = Funcoes.vNUMEROLOTE
                                dr("Situacao") = "Enviado"
                                dr("Protocolo") = Funcoes.vPROTOCOLO
                                dr("DataRecebimento") = DataRecebimento

                                tabela.Rows.Add(dr)

                                ' The lot is recorded as sent with the new protocol and an empty
                                ' message; the final flag is False.
                                Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "Enviado", String.Empty, False)

#End Region

#Region " ####### ENVIO DE LOTE SINCRONO #################################################################################################################################### "

                            ElseIf servico = Enumeradores.Servicos.ConsultarNfsePorRps OrElse
                                   servico = Enumeradores.Servicos.EnviarLoteRpsSincrono OrElse
                                   servico = Enumeradores.Servicos.ConsultarLoteRps OrElse
                                   servico = Enumeradores.Servicos.ConsultarNfse OrElse
                                   servico = Enumeradores.Servicos.ConsultarNfseFaixa OrElse
                                   servico = Enumeradores.Servicos.GerarNfse Then

                                ' These services all answer with CompNfse blocks, so they share
                                ' one set of display columns for the generated notes.
                                If (Not tabela.Columns.Contains("Lote")) Then _
                                    tabela.Columns.Add("Lote", GetType(String))

                                If (Not tabela.Columns.Contains("Situacao")) Then _
                                    tabela.Columns.Add("Situacao", GetType(String))

                                If (Not tabela.Columns.Contains("NFS-e")) Then _
                                    tabela.Columns.Add("NFS-e", GetType(String))

                                If (Not tabela.Columns.Contains("Autenticidade")) Then _
                                    tabela.Columns.Add("Autenticidade", GetType(String))

                                If (Not tabela.Columns.Contains("Série")) Then _
                                    tabela.Columns.Add("Série", GetType(String))

                                If (Not tabela.Columns.Contains("RPS")) Then _
                                    tabela.Columns.Add("RPS", GetType(String))

                                If (Not tabela.Columns.Contains("Emissão")) Then _
                                    tabela.Columns.Add("Emissão", GetType(String))

                                If (Not tabela.Columns.Contains("ValorISS")) Then _
                                    tabela.Columns.Add("ValorISS", GetType(String))

                                If (Not tabela.Columns.Contains("URL NFS-e")) Then _
                                    tabela.Columns.Add("URL NFS-e", GetType(String))

                                ' A synchronous send also returns a protocol, which replaces the
                                ' global one before the notes are processed.
                                If servico = Enumeradores.Servicos.EnviarLoteRpsSincrono Then
                                    Funcoes.vPROTOCOLO = Funcoes.retornarCampoXml(ds, "EnviarLoteRpsSincronoResposta", 0, "Protocolo", False)
                                End If

                                ' Without CompNfse the response shape is unexpected. The exception
                                ' thrown is caught below, shown to the user, and the table is
                                ' returned without rows.
                                If ds.Tables.Contains("CompNfse") Then

                                    For j As Integer = 0 To ds.Tables("CompNfse").Rows.Count - 1

                                        dr = tabela.NewRow

                                        dr("Lote") = Funcoes.vNUMEROLOTE
                                        dr("Situacao") = "NFS-e Gerada"
                                        ' Rows are paired across the InfNfse, IdentificacaoRps and
                                        ' ValoresNfse tables by the same index j, so each CompNfse
                                        ' is expected to add exactly one row to each of them, in
                                        ' the same order.
                                        dr("NFS-e") = Funcoes.retornarCampoXml(ds, "InfNfse", j, "Numero", False)
                                        dr("Autenticidade") = Funcoes.retornarCampoXml(ds, "InfNfse", j, "CodigoVerificacao", False)
                                        dr("RPS") = Funcoes.retornarCampoXml(ds, "IdentificacaoRps", j, "Numero", False)

                                        Dim serieRetorno As String = Funcoes.retornarCampoXml(ds, "IdentificacaoRps", j, "Serie", False)

                                        ' When the response has no series, the global
                                        ' Funcoes.vSERIE is used instead.
                                        If String.IsNullOrWhiteSpace(serieRetorno) Then
                                            serieRetorno = Funcoes.vSERIE
                                        End If

                                        dr("Série") = serieRetorno
                                        dr("Emissão") = Funcoes.retornarCampoXml(ds, "InfNfse", j, "DataEmissao", False).Replace("T", " ")
                                        dr("ValorISS") = Funcoes.retornarCampoXml(ds, "ValoresNfse", j, "ValorIss", False)
                                        dr("URL NFS-e") = String.Empty

                                        ' The configured URL is a template. With {NFSE}=77 and
                                        ' {CV}=AB, the text "v?n={NFSE}&c={CV}" becomes
                                        ' "v?n=77&c=AB". {CNPJ}, {IM} and {IBGE} are replaced from
                                        ' the company data.
                                        If Not String.IsNullOrWhiteSpace(Funcoes.dadosConfigurador.UrlAutenticidade) Then

                                            Dim tmp_URL = Funcoes.dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", Funcoes.dadosEmpresa.CNPJ).Replace("{NFSE}", dr("NFS-e")).Replace("{CV}", dr("Autenticidade")).Replace("{IM}", Funcoes.dadosEmpresa.IM).Replace("{IBGE}", Funcoes.dadosEmpresa.IBGE)

                                            ' {ID} is filled only on request, from the Id column
                                            ' of the same InfNfse row.
                                            If buscaIdInfNfse Then
                                                Dim nfseId As String = Funcoes.retornarCampoXml(ds, "InfNfse", j, "Id", False)
                                                tmp_URL = tmp_URL.Replace("{ID}", nfseId)
                                            End If

                                            dr("URL NFS-e") = tmp_URL
                                        Else
                                            ' Without a template, the link is whatever follows the
                                            ' first "http" in OutrasInformacoes. The text "see
                                            ' httpX" yields "httpX", and text without "http"
                                            ' yields an empty link.
                                            Dim outrasInfNfse As String = Funcoes.retornarCampoXml(ds, "InfNfse", j, "OutrasInformacoes", False)
                                            dr("URL NFS-e") = If(outrasInfNfse.Contains("http"), outrasInfNfse.Substring(outrasInfNfse.IndexOf("http")), String.Empty)
                                        End If

                                        tabela.Rows.Add(dr)

                                    Next j


                                Else
                                    Throw New Exception("Retorno inesperado!")

                                End If

                                ' Each generated note is written back to its RPS record, and a
                                ' service-order event is registered for it when
                                ' VerificaRPSgeradaOS reports a match.
                                If tabela.Rows.Count > 0 Then
                                    For Each r As Object In tabela.Rows

                                        Dim dataEmissao As Date = Date.Now

                                        ' An emission date that cannot be parsed falls back to the
                                        ' current moment, so the update never receives an empty
                                        ' date.
                                        If Not Date.TryParse(r("Emissão"), dataEmissao) Then dataEmissao = Date.Now

                                        ' The competence is the month and year joined by a hyphen,
                                        ' in "MM-yyyy" form.
                                        Dim competencia As String = dataEmissao.ToString("MM-yyyy")

                                        ' The whole response file is compressed again for every
                                        ' row. The bytes and their decompressed text are both
                                        ' passed to UPDATE_RPS.
                                        Dim xmlOriginal As Byte() = CompactarArquivoXML(arquivoResposta)
                                        Dim xmlOriginalDescompactado As String = DescompactarString(xmlOriginal)

                                        ' The RPS number falls back to the numeroRps argument when
                                        ' the response omits it. The series works the other way
                                        ' round: the serieRps argument wins over the series in the
                                        ' response.
                                        Funcoes.UPDATE_RPS(
                                            r("NFS-e"),
                                            r("Autenticidade"),
                                            r("URL NFS-e"),
                                            dataEmissao,
                                            competencia,
                                            If(String.IsNullOrWhiteSpace(r("RPS")), numeroRps, r("RPS")),
                                            If(String.IsNullOrWhiteSpace(serieRps), r("Série"), serieRps),
                                            Funcoes.vNUMEROLOTE,
                                            "", xmlOriginalDescompactado, xmlOriginal)

                                        ' The same grp_EmailPrefeitura variable is handed to
                                        ' VerificaRPSgeradaOS and then to
                                        ' RegistraEventoEmissaoNFSeOS.
                                        Dim grp_EmailPrefeitura As String = String.Empty

                                        Dim rpsLinha As String = If(String.IsNullOrWhiteSpace(r("RPS")), numeroRps, CStr(r("RPS")))

                                        If Funcoes.VerificaRPSgeradaOS(rpsLinha, Funcoes.vSERIE, grp_EmailPrefeitura) Then
                                            Funcoes.RegistraEventoEmissaoNFSeOS(r("NFS-e"), Funcoes.vSERIE, rpsLinha, grp_EmailPrefeitura)
                                        End If
                                    Next

                                    ' The lot is recorded as generated once all rows are done. The
                                    ' final flag is False only for a synchronous send.
                                    Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "NFS-e Gerada", String.Empty, servico <> Enumeradores.Servicos.EnviarLoteRpsSincrono)

                                End If

#End Region

#Region " CancelarNfse "

                            ElseIf servico = Enumeradores.Servicos.CancelarNfse Then

                                ' A Confirmacao table means the cancellation was accepted. The
                                ' local current time is used as the cancellation time; the 1.00
                                ' reader parses the server's time instead.
                                If (ds.Tables.Contains("Confirmacao")) Then

                                    Dim DataHoraCancelamento As Date = Date.Now

                                    If (Not tabela.Columns.Contains("NumeroLote")) Then _
                                        tabela.Columns.Add("NumeroLote", GetType(String))

                                    If (Not tabela.Columns.Contains("NumeroRPS")) Then _
                                        tabela.Columns.Add("NumeroRPS", GetType(String))

                                    If (Not tabela.Columns.Contains("NumeroNFSe")) Then _
                                        tabela.Columns.Add("NumeroNFSe", GetType(String))

                                    If (Not tabela.Columns.Contains("DataHoraCancelamento")) Then _
                                        tabela.Columns.Add("DataHoraCancelamento", GetType(String))

                                    dr = tabela.NewRow

                                    dr("NumeroLote") = Funcoes.vNUMEROLOTE
                                    dr("NumeroRPS") = numeroRps
                                    dr("NumeroNFSe") = numeroNfse
                                    dr("DataHoraCancelamento") = DataHoraCancelamento

                                    tabela.Rows.Add(dr)

                                    ' The local RPS record is marked cancelled with the same
                                    ' timestamp that the table shows.
                                    Funcoes.AtualizarRpsCancelado(DataHoraCancelamento, numeroRps, numeroNfse, "", "")

                                ElseIf (ds.Tables.Contains("Fault")) Then

                                    ' A SOAP fault during cancellation yields a single-column
                                    ' table holding the fault string.
                                    If (Not tabela.Columns.Contains("Retorno")) Then _
                                        tabela.Columns.Add("Retorno", GetType(String))

                                    dr = tabela.NewRow

                                    dr("Retorno") = Funcoes.retornarCampoXml(ds, "Fault", 0, "faultstring", False)

                                    tabela.Rows.Add(dr)

                                Else
                                    ' Any other cancellation response is treated as unexpected,
                                    ' and the outer Catch reports it.
                                    Throw New Exception("Retorno inesperado!")

                                End If

#End Region

#Region " SUBSTITUICAO "
                                ' Substituição
                            ElseIf servico = Enumeradores.Servicos.SubstituirNfse Then
                                ' The cancellation part is recorded when either the cancellation
                                ' response or the substituted-note element is present.
                                If ds.Tables.Contains("CancelarNfseResposta") Or ds.Tables.Contains("NfseSubstituida") Then

                                    If (Not tabela.Columns.Contains("NumeroLote")) Then _
                                        tabela.Columns.Add("NumeroLote", GetType(String))

                                    If (Not tabela.Columns.Contains("NumeroRPS")) Then _
                                        tabela.Columns.Add("NumeroRPS", GetType(String))

                                    If (Not tabela.Columns.Contains("NumeroNFSe")) Then _
                                        tabela.Columns.Add("NumeroNFSe", GetType(String))

                                    If (Not tabela.Columns.Contains("DataHoraCancelamento")) Then _
                                        tabela.Columns.Add("DataHoraCancelamento", GetType(String))

                                    Dim emissaoCancel As String = String.Empty
                                    Dim numLoteCancel As String = String.Empty

                                    Using commLote As New SqlCommand
                                        ' Finds the lot that the substituted note belongs to: the
                                        ' most recent RPS row for that NFS-e, RPS and company, by
                                        ' NFS-e emission date.
                                        commLote.CommandText = "SELECT TOP 1 NumeroLote FROM RPS WHERE NumeroNFSe=@NumeroNfse AND NumeroRPS=@NumeroRps AND CodEmpresa=@CodEmpresa ORDER BY DataEmissaoNFSe DESC"
                                        commLote.Connection = Funcoes.strConn1
                                        commLote.Parameters.AddWithValue("@NumeroNfse", numeroNfse)
                                        commLote.Parameters.AddWithValue("@NumeroRps", numeroRps)
                                        commLote.Parameters.AddWithValue("@CodEmpresa", Val(Funcoes.vCODEMPRESA))

                                        ' With no matching row ExecuteScalar yields Nothing, and
                                        ' Convert.ToString turns that into an empty string instead
                                        ' of failing.
                                        numLoteCancel = Convert.ToString(commLote.ExecuteScalar())
                                    End Using

                                    ' The cancellation time comes from the response when present.
                                    ' Otherwise Date.Now is assigned to this String variable,
                                    ' which formats it with the current culture.
                                    If ds.Tables.Contains("CancelarNfseResposta") Then
                                        emissaoCancel = Funcoes.retornarCampoXml(ds, "CancelarNfseResposta", 0, "DataHora", False).Replace("T", " ")
                                    Else
                                        emissaoCancel = Date.Now
                                    End If

                                    dr = tabela.NewRow

                                    dr("NumeroLote") = numLoteCancel
                                    dr("NumeroRPS") = numeroRps
                                    dr("NumeroNFSe") = numeroNfse
                                    dr("DataHoraCancelamento") = emissaoCancel

                                    tabela.Rows.Add(dr)

                                    Funcoes.AtualizarRpsCancelado(emissaoCancel, numeroRps, numeroNfse, String.Empty, numLoteCancel)
                                End If

                                ' These substitution columns are added after the cancellation row
                                ' may already exist. That row therefore has blank substitution
                                ' fields, and the substitution row below has blank cancellation
                                ' fields.
                                If (Not tabela.Columns.Contains("Numero Lote")) Then _
                                    tabela.Columns.Add("Numero Lote", GetType(String))

                                If (Not tabela.Columns.Contains("NFS-e Substituída")) Then _
                                    tabela.Columns.Add("NFS-e Substituída", GetType(String))

                                If (Not tabela.Columns.Contains("Emissão NFS-e Substituída")) Then _
                                    tabela.Columns.Add("Emissão NFS-e Substituída", GetType(String))

                                If (Not tabela.Columns.Contains("Valor Nota Substituída")) Then _
                                    tabela.Columns.Add("Valor Nota Substituída", GetType(String))

                                If (Not tabela.Columns.Contains("NFS-e Substituidora")) Then _
                                    tabela.Columns.Add("NFS-e Substituidora", GetType(String))

                                If (Not tabela.Columns.Contains("Emissão NFS-e Substituidora")) Then _
                                    tabela.Columns.Add("Emissão NFS-e Substituidora", GetType(String))

                                If (Not tabela.Columns.Contains("Valor Nota Substituidora")) Then _
                                    tabela.Columns.Add("Valor Nota Substituidora", GetType(String))

                                If (Not tabela.Columns.Contains("Autenticidade Substituidora")) Then _
                                    tabela.Columns.Add("Autenticidade Substituidora", GetType(String))

                                If (Not tabela.Columns.Contains("Numero RPS")) Then _
                                    tabela.Columns.Add("Numero RPS", GetType(String))

                                If (Not tabela.Columns.Contains("Tomador")) Then _
                                    tabela.Columns.Add("Tomador", GetType(String))

                                If (Not tabela.Columns.Contains("Valor ISS")) Then _
                                    tabela.Columns.Add("Valor ISS", GetType(String))

                                If (Not tabela.Columns.Contains("URL NFS-e")) Then _
                                    tabela.Columns.Add("URL NFS-e", GetType(String))


                                ' Row index 0 of InfNfse and Valores is taken as the substituted
                                ' note and index 1 as the replacement. The results depend on the
                                ' order of these elements in the response.
                                Dim numSubstituida As String = Funcoes.retornarCampoXml(ds, "InfNfse", 0, "Numero", False)
                                Dim emissaoSubstituida As String = Funcoes.retornarCampoXml(ds, "InfNfse", 0, "DataEmissao", False)
                                Dim valorSubstituida As String = Funcoes.retornarCampoXml(ds, "Valores", 0, "ValorServicos", False)
                                Dim numeroSubstituidora As String = Funcoes.retornarCampoXml(ds, "InfNfse", 1, "Numero", False)
                                Dim emissaoSubstituidora As String = Funcoes.retornarCampoXml(ds, "InfNfse", 1, "DataEmissao", False)
                                Dim valorSubstituidora As String = Funcoes.retornarCampoXml(ds, "Valores", 1, "ValorServicos", False)
                                Dim autenticidadeSubstituidora As String = Funcoes.retornarCampoXml(ds, "InfNfse", 1, "CodigoVerificacao", False)
                                Dim tomador As String = Funcoes.retornarCampoXml(ds, "TomadorServico", 1, "RazaoSocial", False)
                                Dim valorIss As String = Funcoes.retornarCampoXml(ds, "Valores", 1, "ValorIss", False)
                                Dim numeroRpsSubstituidora As String = Funcoes.retornarCampoXml(ds, "IdentificacaoRps", 1, "Numero", False)

                                dr = tabela.NewRow
                                dr("Numero Lote") = Funcoes.vNUMEROLOTE
                                dr("NFS-e Substituída") = numSubstituida
                                dr("Emissão NFS-e Substituída") = emissaoSubstituida
                                dr("Valor Nota Substituída") = valorSubstituida
                                dr("NFS-e Substituidora") = numeroSubstituidora
                                dr("Emissão NFS-e Substituidora") = emissaoSubstituidora
                                dr("Valor Nota Substituidora") = valorSubstituidora
                                dr("Autenticidade Substituidora") = autenticidadeSubstituidora
                                dr("Numero RPS") = numeroRpsSubstituidora
                                dr("Tomador") = tomador
                                dr("Valor ISS") = valorIss
                                dr("URL NFS-e") = String.Empty

                                ' In this branch the template fills only {CNPJ}, {NFSE}, {CV} and
                                ' {IM}; {IBGE} and {ID} stay as literal text.
                                If Not String.IsNullOrWhiteSpace(Funcoes.dadosConfigurador.UrlAutenticidade) Then
                                    dr("URL NFS-e") = Funcoes.dadosConfigurador.UrlAutenticidade.Replace(
                                            "{CNPJ}", Funcoes.dadosEmpresa.CNPJ).Replace(
                                            "{NFSE}", dr("NFS-e Substituidora")).Replace(
                                            "{CV}", dr("Autenticidade Substituidora")).Replace(
                                            "{IM}", Funcoes.dadosEmpresa.IM)

                                End If

                                tabela.Rows.Add(dr)

                                ' The filter text is built by concatenation, with single quotes
                                ' doubled in the series and NFS-e number so they stay inside the
                                ' SQL literals.
                                Dim lote_NFSE_Substituida As String = Funcoes.pesquisa(
                                                            "NumeroLote", "RPS",
                                                            "CodEmpresa=" & Funcoes.vCODEMPRESA & " AND SerieRPS='" & Replace(Funcoes.vSERIE, "'", "''") & "' AND NumeroNFSe='" & Replace(numSubstituida, "'", "''") & "'")

                                ' Atualizar numero da NFSE substitituida em EnviosLoteRPS
                                Using comm As New SqlCommand
                                    ' Two statements run in one batch. The first notes on the
                                    ' substituted note's lot, if its status is "NFS-e Gerada",
                                    ' that it contains substituted notes. The second stores the
                                    ' replacement number on the substituted note's RPS row.
                                    comm.CommandText = "UPDATE EnviosLoteRPS SET MensagemErro=@MensagemErro WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa AND Status=@Status; UPDATE RPS SET NFSeSubstituta=@NfseSubstituta WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa AND SerieRPS=@SerieRPS AND NumeroNFSe=@NumeroNfse;"
                                    comm.Connection = Funcoes.strConn1
                                    comm.Parameters.AddWithValue("@MensagemErro", "Existe(m) NFS-e(s) Substituída(s) neste lote.")
                                    comm.Parameters.AddWithValue("@NumeroLote", lote_NFSE_Substituida)
                                    comm.Parameters.AddWithValue("@CodEmpresa", Val(Funcoes.vCODEMPRESA))
                                    comm.Parameters.AddWithValue("@SerieRPS", Funcoes.vSERIE)
                                    comm.Parameters.AddWithValue("@Status", "NFS-e Gerada")
                                    comm.Parameters.AddWithValue("@NfseSubstituta", numeroSubstituidora)
                                    comm.Parameters.AddWithValue("@NumeroNfse", numSubstituida)

                                    comm.ExecuteNonQuery()
                                End Using

                                Dim dataEmissao As Date = Date.Now

                                ' The replacement's emission date is parsed from the table text,
                                ' with the current time as the fallback.
                                If Not Date.TryParse(dr("Emissão NFS-e Substituidora"), dataEmissao) Then dataEmissao = Date.Now

                                Dim competencia As String = dataEmissao.ToString("MM-yyyy")

                                ' This UPDATE_RPS call passes seven arguments: no lot number and
                                ' no response XML are stored for the replacement, unlike in the
                                ' consult branch.
                                Funcoes.UPDATE_RPS(dr("NFS-e Substituidora"), dr("Autenticidade Substituidora"),
                                    dr("URL NFS-e"), dataEmissao, competencia,
                                    dr("Numero RPS"), If(String.IsNullOrWhiteSpace(serieRps), Funcoes.vSERIE, serieRps))

                                ' The current lot is recorded as generated, with the substituted
                                ' number as its message and an empty protocol.
                                Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, emissaoSubstituidora, "", "NFS-e Gerada", String.Format("NFS-e Substituída: {0}", numSubstituida), False)

#End Region

                            End If

                        End If

                    End If
                End Using

            Catch ex As Exception
                ' Errors are reported to the user in a message box that includes the numeric
                ' service value, and the table built so far is returned.
                MsgBox(Funcoes.GetExceptionInfo(ex, "ProcessarRespostasV200. Serviço: " & CInt(servico)), MsgBoxStyle.Information, "Atenção")
            End Try

            Return tabela
        End Function

        ''' <summary>
        ''' Interprets a 1.00 response file. Error detection is stricter than in 2.0: a message list
        ''' table is required, plus MensagemRetorno with both Codigo and Mensagem columns, and SOAP
        ''' faults get no special branch. It also supports ConsultarSituacao, can strip hyphens from
        ''' verification codes, and reports exceptions by message box instead of throwing.
        ''' </summary>
        Public Shared Function ProcessarRespostaV100(servico As Enumeradores.Servicos, arquivoResposta As String,
                    Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "",
                    Optional removeHifenCodigoVerificacao As Boolean = False) As DataTable

            Dim tabela As New DataTable()

            Try
                Using ds As New DataSet

                    Dim dr As DataRow = Nothing

                    ds.ReadXml(arquivoResposta)

                    ' Only when both the list wrapper and full message columns exist is the
                    ' response treated as an error; otherwise it falls through to the per-service
                    ' branches.
                    If (ds.Tables.Contains("ListaMensagemRetornoLote") OrElse
                        ds.Tables.Contains("ListaMensagemRetorno")) AndAlso
                       ds.Tables.Contains("MensagemRetorno") AndAlso ds.Tables("MensagemRetorno").Columns.Contains("Codigo") AndAlso ds.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then

                        Dim codigoRetorno As String = String.Empty
                        Dim mensagem As String = String.Empty
                        Dim correcao As String = String.Empty
                        Dim msgRetorno As String = String.Empty

                        If (Not tabela.Columns.Contains("NumeroLote")) Then _
                            tabela.Columns.Add("NumeroLote", GetType(String))

                        If (Not tabela.Columns.Contains("Situacao")) Then _
                            tabela.Columns.Add("Situacao", GetType(String))

                        If (Not tabela.Columns.Contains("Codigo")) Then _
                            tabela.Columns.Add("Codigo", GetType(String))

                        If (Not tabela.Columns.Contains("Mensagem")) Then _
                            tabela.Columns.Add("Mensagem", GetType(String))

                        If (Not tabela.Columns.Contains("Correcao")) Then _
                            tabela.Columns.Add("Correcao", GetType(String))

                        For i = 0 To ds.Tables("MensagemRetorno").Rows.Count - 1

                            If ds.Tables("MensagemRetorno").Columns.Contains("Codigo") Then _
                                codigoRetorno = Funcoes.retornarCampoXml(ds, "MensagemRetorno", i, "Codigo", False)

                            If ds.Tables("MensagemRetorno").Columns.Contains("Mensagem") Then _
                                mensagem = Funcoes.retornarCampoXml(ds, "MensagemRetorno", i, "Mensagem", False)

                            If ds.Tables("MensagemRetorno").Columns.Contains("Correcao") Then _
                                correcao = Funcoes.retornarCampoXml(ds, "MensagemRetorno", i, "Correcao", False)

                            ' IsNullOrWhiteSpace is used here, so blank fields are left out of the
                            ' summary; the 2.0 reader uses IsNullOrEmpty.
                            msgRetorno = msgRetorno & (If(String.IsNullOrWhiteSpace(codigoRetorno), "", codigoRetorno & ": ")) & (If(String.IsNullOrWhiteSpace(mensagem), "", mensagem & "-")) & (If(String.IsNullOrWhiteSpace(correcao), ";", correcao & ";"))

                            dr = tabela.NewRow

                            dr("NumeroLote") = Funcoes.vNUMEROLOTE
                            dr("Situacao") = "Processado com Erro"
                            dr("Codigo") = codigoRetorno
                            dr("Mensagem") = mensagem
                            dr("Correcao") = correcao

                            tabela.Rows.Add(dr)

                        Next i

                        If servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                            ' Besides E79, code L999 counts as cancelled when the summary says the
                            ' current situation is already "Cancelada". Both checks use the last
                            ' message's code.
                            If codigoRetorno.Equals("E79") OrElse (codigoRetorno.Equals("L999") AndAlso msgRetorno.Contains("Situação atual Cancelada")) Then
                                Funcoes.AtualizarRpsCancelado(Date.Now, numeroRps, numeroNfse, "", "")
                            End If
                        End If

                        ' The failed state is recorded for every service except cancellation; the
                        ' final flag is False only for ConsultarSituacao.
                        If servico <> Enumeradores.Servicos.CancelarNfse Then
                            Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "Processado com Erro", msgRetorno, servico <> Enumeradores.Servicos.ConsultarSituacao)
                        End If

                    Else
                        If servico = Enumeradores.Servicos.EnviarLoteRps Then
                            ' The 1.00 reception time is the local clock, not a value read from
                            ' the response.
                            Dim DataRecebimento As DateTime

                            DataRecebimento = Date.Now

                            If (Not tabela.Columns.Contains("NumeroLote")) Then _
                                tabela.Columns.Add("NumeroLote", GetType(String))

                            If (Not tabela.Columns.Contains("Situacao")) Then _
                                tabela.Columns.Add("Situacao", GetType(String))

                            If (Not tabela.Columns.Contains("Protocolo")) Then _
                                tabela.Columns.Add("Protocolo", GetType(String))

                            If (Not tabela.Columns.Contains("DataRecebimento")) Then _
                                tabela.Columns.Add("DataRecebimento", GetType(String))

                            Funcoes.vPROTOCOLO = Funcoes.retornarCampoXml(ds, "EnviarLoteRpsResposta", 0, "Protocolo", False)

                            dr = tabela.NewRow
                            dr("NumeroLote") = Funcoes.vNUMEROLOTE
                            dr("Situacao") = "Enviado"
                            dr("Protocolo") = Funcoes.vPROTOCOLO
                            ' The reception time is shown as day/month/year with a 24-hour time.
                            dr("DataRecebimento") = DataRecebimento.ToString("dd/MM/yyyy HH:mm:ss")

                            tabela.Rows.Add(dr)

                            Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, DataRecebimento, Funcoes.vPROTOCOLO, "Enviado", String.Empty, False)

                        ElseIf servico = Enumeradores.Servicos.ConsultarSituacao Then
                            If (Not tabela.Columns.Contains("NumeroLote")) Then _
                                tabela.Columns.Add("NumeroLote", GetType(String))

                            If (Not tabela.Columns.Contains("Situacao")) Then _
                                tabela.Columns.Add("Situacao", GetType(String))

                            ' The numeric lot situation is replaced by its label: "4" becomes
                            ' "NFS-e Gerada". Any other value passes through unchanged.
                            Dim situacao As String = Funcoes.retornarCampoXml(ds, "ConsultarSituacaoLoteRpsResposta", 0, "Situacao", False)
                            If (situacao = "1") Then situacao = "Não Recebido"
                            If (situacao = "2") Then situacao = "Não Processado"
                            If (situacao = "3") Then situacao = "Processado com Erro"
                            If (situacao = "4") Then situacao = "NFS-e Gerada"

                            dr = tabela.NewRow
                            dr("NumeroLote") = Funcoes.vNUMEROLOTE
                            dr("Situacao") = situacao

                            tabela.Rows.Add(dr)

                            ' The mapped label, not the raw code, is stored as the lot status.
                            Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, situacao, String.Empty, False)

                        ElseIf servico = Enumeradores.Servicos.ConsultarLoteRps OrElse
                        servico = Enumeradores.Servicos.ConsultarNfsePorRps OrElse
                        servico = Enumeradores.Servicos.ConsultarNfse Then

                            ' These consults need CompNfse; without it an unexpected-response
                            ' exception is raised and reported by the Catch.
                            If ds.Tables.Contains("CompNfse") Then


                                If (Not tabela.Columns.Contains("Lote")) Then _
                                    tabela.Columns.Add("Lote", GetType(String))

                                If (Not tabela.Columns.Contains("NFS-e")) Then _
                                    tabela.Columns.Add("NFS-e", GetType(String))

                                If (Not tabela.Columns.Contains("Autenticidade")) Then _
                                    tabela.Columns.Add("Autenticidade", GetType(String))

                                If (Not tabela.Columns.Contains("Série")) Then _
                                    tabela.Columns.Add("Série", GetType(String))

                                If (Not tabela.Columns.Contains("RPS")) Then _
                                    tabela.Columns.Add("RPS", GetType(String))

                                If (Not tabela.Columns.Contains("Emissão")) Then _
                                    tabela.Columns.Add("Emissão", GetType(String))


                                If (Not tabela.Columns.Contains("ValorISS")) Then _
                                    tabela.Columns.Add("ValorISS", GetType(String))

                                If (Not tabela.Columns.Contains("URL NFS-e")) Then _
                                    tabela.Columns.Add("URL NFS-e", GetType(String))

                                ' Rows are paired by index j across the InfNfse, IdentificacaoRps
                                ' and Valores tables. This reader takes ValorIss from Valores,
                                ' while the 2.0 reader uses ValoresNfse.
                                For j As Integer = 0 To ds.Tables("CompNfse").Rows.Count - 1

                                    dr = tabela.NewRow

                                    dr("Lote") = Funcoes.vNUMEROLOTE

                                    dr("NFS-e") = Funcoes.retornarCampoXml(ds, "InfNfse", j, "Numero", False)
                                    dr("Autenticidade") = Funcoes.retornarCampoXml(ds, "InfNfse", j, "CodigoVerificacao", False)
                                    dr("RPS") = Funcoes.retornarCampoXml(ds, "IdentificacaoRps", j, "Numero", False)
                                    dr("Série") = Funcoes.retornarCampoXml(ds, "IdentificacaoRps", j, "Serie", False)
                                    dr("Emissão") = Funcoes.retornarCampoXml(ds, "InfNfse", j, "DataEmissao", False).Replace("T", " ")
                                    dr("ValorISS") = Funcoes.retornarCampoXml(ds, "Valores", j, "ValorIss", False)

                                    ' The hyphens are removed before the URL is built, so "AB-CD"
                                    ' is both shown and used in the link as "ABCD".
                                    If removeHifenCodigoVerificacao Then _
                                        dr("Autenticidade") = dr("Autenticidade").Replace("-", "")

                                    dr("URL NFS-e") = String.Empty

                                    If Not String.IsNullOrWhiteSpace(Funcoes.dadosConfigurador.UrlAutenticidade) Then
                                        ' The template fills only {CNPJ}, {NFSE}, {CV} and {IM}
                                        ' here.
                                        dr("URL NFS-e") = Funcoes.dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", Funcoes.dadosEmpresa.CNPJ).Replace("{NFSE}", dr("NFS-e")).Replace("{CV}", dr("Autenticidade")).Replace("{IM}", Funcoes.dadosEmpresa.IM)
                                    End If

                                    tabela.Rows.Add(dr)

                                Next j

                                If tabela.Rows.Count > 0 Then

                                    For Each r As Object In tabela.Rows

                                        Dim dataEmissao As Date = Date.Now

                                        ' An unparseable emission date falls back to the current
                                        ' time, as in the 2.0 reader.
                                        If Not Date.TryParse(r("Emissão"), dataEmissao) Then dataEmissao = Date.Now

                                        Dim competencia As String = dataEmissao.ToString("MM-yyyy")

                                        ' No XML archive is passed here, and the RPS number comes
                                        ' straight from the response, with no fallback to
                                        ' numeroRps.
                                        Funcoes.UPDATE_RPS(r("NFS-e"), r("Autenticidade"), r("URL NFS-e"), dataEmissao, competencia, r("RPS"), If(String.IsNullOrWhiteSpace(serieRps), r("Série"), serieRps))

                                        Dim grp_EmailPrefeitura As String = String.Empty

                                        If Funcoes.VerificaRPSgeradaOS(r("RPS"), Funcoes.vSERIE, grp_EmailPrefeitura) Then
                                            Funcoes.RegistraEventoEmissaoNFSeOS(r("NFS-e"), Funcoes.vSERIE, r("RPS"), grp_EmailPrefeitura)
                                        End If
                                    Next

                                    ' The final flag is always True for these consults.
                                    Funcoes.UPDATE_EnviosLoteRps(Funcoes.vNUMEROLOTE, Date.Now, Funcoes.vPROTOCOLO, "NFS-e Gerada", String.Empty, True)

                                End If
                            Else
                                Throw New Exception("Retorno inesperado!")

                            End If

                        ElseIf servico = Enumeradores.Servicos.CancelarNfse Then

                            If ds.Tables.Contains("Confirmacao") Then

                                ' The cancellation time is read from DataHora, or from
                                ' DataHoraCancelamento when DataHora is blank. If neither parses,
                                ' the local current time is used.
                                Dim dataHoraRetorno As String = Funcoes.retornarCampoXml(ds, "Confirmacao", 0, "DataHora", False)

                                If String.IsNullOrWhiteSpace(dataHoraRetorno) Then
                                    dataHoraRetorno = Funcoes.retornarCampoXml(ds, "Confirmacao", 0, "DataHoraCancelamento", False)
                                End If

                                Dim DataHoraCancelamento As Date

                                If Not Date.TryParse(dataHoraRetorno, DataHoraCancelamento) Then
                                    DataHoraCancelamento = Date.Now
                                End If

                                If (Not tabela.Columns.Contains("NumeroLote")) Then _
                                    tabela.Columns.Add("NumeroLote", GetType(String))

                                If (Not tabela.Columns.Contains("NumeroRPS")) Then _
                                    tabela.Columns.Add("NumeroRPS", GetType(String))

                                If (Not tabela.Columns.Contains("NumeroNFSe")) Then _
                                    tabela.Columns.Add("NumeroNFSe", GetType(String))

                                If (Not tabela.Columns.Contains("DataHoraCancelamento")) Then _
                                    tabela.Columns.Add("DataHoraCancelamento", GetType(String))

                                dr = tabela.NewRow

                                dr("NumeroLote") = Funcoes.vNUMEROLOTE
                                dr("NumeroRPS") = numeroRps
                                dr("NumeroNFSe") = numeroNfse
                                ' The table shows the time without separators, for example 143005
                                ' after the date.
                                dr("DataHoraCancelamento") = DataHoraCancelamento.ToString("dd/MM/yyyy HHmmss")

                                tabela.Rows.Add(dr)

                                Funcoes.AtualizarRpsCancelado(DataHoraCancelamento, numeroRps, numeroNfse, "", "")

                            End If

                        End If

                    End If

                End Using

            Catch ex As Exception
                ' The error is shown to the user, and the partly built table is still returned.
                MsgBox(Funcoes.GetExceptionInfo(ex, "ProcessarRespostaV100. Serviço" & CInt(servico)), MsgBoxStyle.Information, "Atenção")
            End Try

            Return tabela

        End Function

        ''' <summary>
        ''' Codes and labels for the 1.00 NaturezaOperacao: seven entries, "0" to "6". The same code
        ''' means something else in 2.00, where "4" is Imune here but Exportação there.
        ''' </summary>
        Public Shared Function ListaNaturezaOperacaoPadraoAbrasfv100() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {
                 {"0", "0 - Nenhum"},
                 {"1", "1 - Tributação no município"},
                 {"2", "2 - Tributação fora do município"},
                 {"3", "3 - Isenção"},
                 {"4", "4 - Imune"},
                 {"5", "5 - Exigibilidade suspensa por decisão judicial"},
                 {"6", "6 - Exigibilidade suspensa por procedimento administrativo"}}
        End Function

        ''' <summary>
        ''' Codes and labels for the 2.00 ExigibilidadeISS: eight entries, "0" to "7". The lot
        ''' generators write the stored code unchanged, and the 1/6/7 and 3/4/5 checks in this class
        ''' use these meanings.
        ''' </summary>
        Public Shared Function ListaNaturezaOperacaoPadraoAbrasfv200() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {
                    {"0", "0 - Nenhum"},
                    {"1", "1 - Exigível"},
                    {"2", "2 - Não Incidência"},
                    {"3", "3 - Isenção"},
                    {"4", "4 - Exportação"},
                    {"5", "5 - Imunidade"},
                    {"6", "6 - Exigibilidade Suspensa por Decisão Judicial"},
                    {"7", "7 - Exigibilidade Suspensa por Processo Administrativo"}}
        End Function

        ''' <summary>
        ''' The regime codes. The generators skip RegimeEspecialTributacao for "0", and the ISS
        ''' rules below treat "1", "2", "3" and "6" alike.
        ''' </summary>
        Public Shared Function ListaRegimeTributacaoPadraoAbrasf() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {
                    {"0", "0 - Nenhum"},
                    {"1", "1 - Microempresa municipal"},
                    {"2", "2 - Estimativa"},
                    {"3", "3 - Sociedade de profissionais"},
                    {"4", "4 - Cooperativa"},
                    {"5", "5 - Microempresário Individual (MEI)"},
                    {"6", "6 - Microempresário e Empresa de Pequeno Porte (ME EPP)"}}
        End Function

        ''' <summary>
        ''' The RPS type codes written into every IdentificacaoRps Tipo element through
        ''' dadosConfigurador.TipoRps.
        ''' </summary>
        Public Shared Function ListaTipoRPS() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {
                    {"1", "1 - RPS"},
                    {"2", "2 - Nota Fiscal Conjugada (Mista)"},
                    {"3", "3 - Cupom"}}
        End Function

        Public Shared Function ObterIbgeIncidencia(nota As Models.NotaDados) As String

            'Natureza da Operação: Tributação no município, Tributação fora do município, Exigibilidade Suspensa por decisão judicial ou Exigibilidade Suspensa por Procedimento Administrativo (seleciona 1,2,6 ou 7)
            'Regime Especial de Tributação : Não está sendo preenchido
            'Optante Simples (B) : Não 
            'Observação: O ISS NÃO é retido pelo tomador do serviço

            'Cobrar ISS quando
            ' Cliente: Natureza da Operação = Tributação no município, Tributação fora do município, Exigibilidade Suspensa por decisão judicial ou Exigibilidade Suspensa por Procedimento Administrativo (seleciona 1,2,6 ou 7)
            ' IBGE Tomador = Prefeitura
            ' Prefeitura: Regime Especial de Tributação = Não está sendo preenchido e Natureza Operação = Não Optante

            Dim ibgeIncidencia As String = String.Empty

            ' Only natures "1", "6" and "7" get an incidence municipality; any other nature
            ' returns an empty string. Example: nature "6" with no IbgeIncidenciaIss returns
            ' IbgeNotaFiscal.
            If nota.ClienteNaturezaOperacao.Equals("1") OrElse nota.ClienteNaturezaOperacao.Equals("6") OrElse nota.ClienteNaturezaOperacao.Equals("7") Then
                ibgeIncidencia = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeNotaFiscal)
            End If

            Return ibgeIncidencia
        End Function

        ''' <summary>
        ''' Decides whether ValorIss should be sent. It returns True for nature "1" with a local or
        ''' empty incidence and regime 1, 2, 3 or 6, for nature "1" with another incidence
        ''' municipality, and for natures 2 to 5. All remaining cases return OptanteSimples And Not
        ''' DeduzISS. Example: nature "1", local incidence, regime "0", Simples issuer, ISS retained
        ''' gives False.
        ''' </summary>
        Public Shared Function InformarValorIss(nota As Models.NotaDados) As Boolean
            Dim ibgeIncidencia As String = ObterIbgeIncidencia(nota)

            If Not (nota.ClienteNaturezaOperacao.Equals("1") AndAlso (ibgeIncidencia.Equals(Funcoes.dadosEmpresa.IBGE) OrElse String.IsNullOrWhiteSpace(ibgeIncidencia)) AndAlso
                                                                     (Funcoes.dadosConfigurador.RegimeTributacao.Equals("1") OrElse
                                                                      Funcoes.dadosConfigurador.RegimeTributacao.Equals("2") OrElse
                                                                      Funcoes.dadosConfigurador.RegimeTributacao.Equals("3") OrElse
                                                                      Funcoes.dadosConfigurador.RegimeTributacao.Equals("6"))) Then

                ' Reached only when the first test failed. A nature "1" note with a foreign
                ' incidence municipality skips the remaining checks and returns True.
                If Not (nota.ClienteNaturezaOperacao.Equals("1") AndAlso Not (String.IsNullOrWhiteSpace(ibgeIncidencia) OrElse ibgeIncidencia.Equals(Funcoes.dadosEmpresa.IBGE))) Then
                    If Not nota.ClienteNaturezaOperacao.Equals("3") AndAlso Not nota.ClienteNaturezaOperacao.Equals("4") AndAlso Not nota.ClienteNaturezaOperacao.Equals("5") AndAlso Not nota.ClienteNaturezaOperacao.Equals("2") Then
                        Return Funcoes.dadosEmpresa.OptanteSimples AndAlso Not nota.DeduzISS
                    End If
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' True for natures "3", "4" and "5", which the 2.00 list labels Isenção, Exportação and
        ''' Imunidade.
        ''' </summary>
        Public Shared Function InformarAliquotaZerada(nota As Models.NotaDados) As Boolean
            Return nota.ClienteNaturezaOperacao.Equals("3") OrElse nota.ClienteNaturezaOperacao.Equals("4") OrElse nota.ClienteNaturezaOperacao.Equals("5")
        End Function

        ''' <summary>
        ''' Decides whether Aliquota is sent when the per-note rule is enabled. A foreign incidence
        ''' municipality, a Simples issuer retaining ISS, or a nature of 3, 4 or 5 all return True.
        ''' Otherwise the regime must be 1, 2, 3 or 6. Example: nature "1", local incidence,
        ''' non-Simples issuer, regime "0" gives False, so Aliquota is omitted.
        ''' </summary>
        Public Shared Function InformarAliquotaISS(nota As Models.NotaDados) As Boolean
            Dim ibgeIncidencia As String = ObterIbgeIncidencia(nota)

            If String.IsNullOrWhiteSpace(ibgeIncidencia) OrElse ibgeIncidencia.Equals(Funcoes.dadosEmpresa.IBGE) Then
                If Not (Funcoes.dadosEmpresa.OptanteSimples AndAlso nota.DeduzISS) Then
                    If Not InformarAliquotaZerada(nota) Then
                        Return Funcoes.dadosConfigurador.RegimeTributacao.Equals("1") OrElse
                               Funcoes.dadosConfigurador.RegimeTributacao.Equals("2") OrElse
                               Funcoes.dadosConfigurador.RegimeTributacao.Equals("3") OrElse
                               Funcoes.dadosConfigurador.RegimeTributacao.Equals("6")
                    End If
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Builds the cabecalho fragment, putting the same version in the attribute and in
        ''' versaoDados. Passing "2.02" yields versao="2.02" and
        ''' &lt;versaoDados&gt;2.02&lt;/versaoDados&gt;.
        ''' </summary>
        Public Shared Function RetornarCabecalho(versao As String) As String
            Dim xmlCab As String = "<cabecalho versao=""{0}"" " &
                                   "xmlns=""http://www.abrasf.org.br/nfse.xsd"">" &
                                   "<versaoDados>{1}</versaoDados>" &
                                   "</cabecalho>"

            Return String.Format(xmlCab, versao, versao)
        End Function

        ''' <summary>
        ''' Writes a 1.00 lot for the global lot number Funcoes.vNUMEROLOTE, always in UTF8, under
        ''' the ABRASF namespace plus the xsi and xsd prefixes. Compared with 2.0, nature, regime
        ''' and flags sit inside InfRps, Valores also carries IssRetido, ValorIssRetido, BaseCalculo
        ''' and ValorLiquidoNfse, and no text is truncated or stripped of special characters.
        ''' </summary>
        Public Shared Sub GerarXmlEnvioLoteRpsV100(listaNota As List(Of ServiceNFSe.Models.NotaDados), path As String)

            Dim writer As XmlTextWriter = Nothing

            Try
                Using writer

                    ' The Using above received writer while it was still Nothing, so closing this
                    ' writer is left to the Finally block.
                    writer = New XmlTextWriter(path, Text.Encoding.UTF8)

                    ' Inicializar Arquivo
                    With writer

                        .Formatting = Formatting.Indented

                        .WriteStartDocument()
                        'startDocument
                        .WriteStartElement("EnviarLoteRpsEnvio", "http://www.abrasf.org.br/nfse.xsd")
                        .WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                        .WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                        'LoteRps
                        .WriteStartElement("LoteRps")

                        .WriteAttributeString("Id", String.Format("Id{0}LOTE", Funcoes.vNUMEROLOTE))

                        ' The lot Id and NumeroLote come from the global lot number, not from a
                        ' parameter.
                        .WriteElementString("NumeroLote", Funcoes.vNUMEROLOTE)
                        ' In 1.00 the issuer CNPJ is a direct child of LoteRps, with no CpfCnpj
                        ' wrapper.
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                        .WriteElementString("QuantidadeRps", listaNota.Count)

                        '# ListaRps
                        .WriteStartElement("ListaRps")

                        For Each notaFiscal As Models.NotaDados In listaNota

                            ''Rps (Inicio Nota)
                            .WriteStartElement("Rps")
                            ''## InfRps 
                            .WriteStartElement("InfRps")
                            ' The InfRps Id follows the same "Id" + number + series pattern as in
                            ' 2.0.
                            .WriteAttributeString("Id", String.Format("Id{0}{1}", notaFiscal.NumeroRps, notaFiscal.SerieRps))
                            '### Identificacao Rps
                            .WriteStartElement("IdentificacaoRps")
                            .WriteElementString("Numero", notaFiscal.NumeroRps)
                            .WriteElementString("Serie", notaFiscal.SerieRps)
                            .WriteElementString("Tipo", Funcoes.dadosConfigurador.TipoRps)
                            .WriteEndElement()
                            ' Fim Identificação Rps
                            .WriteElementString("DataEmissao", notaFiscal.DataEmissao)
                            ' NaturezaOperacao is the stored code, read with the 1.00 meanings.
                            ' The regime element that follows is skipped only for "0".
                            .WriteElementString("NaturezaOperacao", notaFiscal.ClienteNaturezaOperacao)
                            ''Regime Especial de Tributação 
                            If Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then _
                                .WriteElementString("RegimeEspecialTributacao", Funcoes.dadosConfigurador.RegimeTributacao)
                            'OptanteSimplesNacional Nao = 2 / Sim = 1
                            .WriteElementString("OptanteSimplesNacional", If(Funcoes.dadosEmpresa.OptanteSimples, "1", "2"))
                            'IncentivadorCultural  Nao = 2 / Sim = 1
                            .WriteElementString("IncentivadorCultural", If(Funcoes.dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

                            '### Status 1 - normal / 2 - Cancelada
                            .WriteElementString("Status", notaFiscal.Status)

                            '## Servico
                            .WriteStartElement("Servico")
                            .WriteStartElement("Valores")
                            .WriteElementString("ValorServicos", notaFiscal.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorDeducoes", "0.00")
                            .WriteElementString("ValorPis", (If(notaFiscal.DeduzPIS, notaFiscal.ValorPIS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCofins", (If(notaFiscal.DeduzCOFINS, notaFiscal.ValorCOFINS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorInss", (If(notaFiscal.DeduzINSS, notaFiscal.ValorINSS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorIr", (If(notaFiscal.DeduzIR, notaFiscal.ValorIR, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorCsll", (If(notaFiscal.DeduzCSLL, notaFiscal.ValorCSLL, 0D)).ToString("F2", CultureInfo.InvariantCulture))

                            ' In 1.00 the retention flag sits inside Valores and uses the same 1/2
                            ' coding.
                            .WriteElementString("IssRetido", If(notaFiscal.DeduzISS, "1", "2")) '1 = Sim / 2 = não 
                            .WriteElementString("ValorIss", notaFiscal.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                            ' The retained ISS equals ValorISS when retained and zero otherwise: a
                            ' ValorISS of 50 with DeduzISS True writes "50.00" both times.
                            .WriteElementString("ValorIssRetido", (If(notaFiscal.DeduzISS, notaFiscal.ValorISS, 0D)).ToString("F2", CultureInfo.InvariantCulture))

                            .WriteElementString("OutrasRetencoes", notaFiscal.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("BaseCalculo", notaFiscal.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                            ' The rate is always the unscaled value with four decimals: 0.05
                            ' becomes "0.0500".
                            .WriteElementString("Aliquota", notaFiscal.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorLiquidoNfse", notaFiscal.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("DescontoIncondicionado", "0.00")
                            .WriteElementString("DescontoCondicionado", "0.00")
                            '###### Fim Valores
                            .WriteEndElement()
                            '###### Informações Sobre o Serviço #######################################################################################

                            '###### Item da lista de serviço Abrasf

                            .WriteElementString("ItemListaServico", notaFiscal.ItemListaServico)

                            If Not String.IsNullOrWhiteSpace(notaFiscal.CodigoCnae) Then _
                                .WriteElementString("CodigoCnae", notaFiscal.CodigoCnae)

                            If Not String.IsNullOrWhiteSpace(notaFiscal.CodigoTributacaoMunicipio) Then _
                                .WriteElementString("CodigoTributacaoMunicipio", notaFiscal.CodigoTributacaoMunicipio)


                            ' The full description is sent with no length limit.
                            .WriteElementString("Discriminacao", Funcoes.RetornaTextoNota(notaFiscal, True, True, True))
                            'Codigo Municipio de Prestação de Serviço
                            If Not String.IsNullOrWhiteSpace(notaFiscal.IbgePrestacaoServico) Then
                                .WriteElementString("CodigoMunicipio", notaFiscal.IbgePrestacaoServico)
                            Else
                                .WriteElementString("CodigoMunicipio", notaFiscal.IbgeClienteDadosGerais)
                            End If
                            '##### Fim Servico
                            .WriteEndElement()
                            '##### Prestador
                            .WriteStartElement("Prestador")
                            .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                            .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                            '#### Fim Prestador
                            .WriteEndElement()


                            ' Inicio Tomador
                            .WriteStartElement("Tomador")

                            .WriteStartElement("IdentificacaoTomador")

                            .WriteStartElement("CpfCnpj")
                            ' Cpf is checked first. A value containing neither marker writes no
                            ' child at all, which leaves CpfCnpj empty.
                            If notaFiscal.CnpjCpf.Contains("Cpf") Then
                                .WriteElementString("Cpf", notaFiscal.CnpjCpf.Replace("Cpf", String.Empty))
                            ElseIf notaFiscal.CnpjCpf.Contains("Cnpj") Then
                                .WriteElementString("Cnpj", notaFiscal.CnpjCpf.Replace("Cnpj", String.Empty))
                            End If
                            ' Fim Cpfcnpj
                            .WriteEndElement()
                            '##

                            If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteInscricaoMunicipal) Then _
                                .WriteElementString("InscricaoMunicipal", notaFiscal.ClienteInscricaoMunicipal)

                            ' Fim IdentificacaoTomador
                            .WriteEndElement()

                            ' The name and address fields are sent raw: no truncation and no
                            ' removal of special characters.
                            .WriteElementString("RazaoSocial", notaFiscal.ClienteRazao)

                            ' Inicio do Endereco
                            .WriteStartElement("Endereco")
                            .WriteElementString("Endereco", notaFiscal.Endereco)

                            If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                                .WriteElementString("Numero", notaFiscal.EnderecoNumero)
                            End If

                            If Not String.IsNullOrWhiteSpace(notaFiscal.ComplementoEndereco) Then
                                .WriteElementString("Complemento", notaFiscal.ComplementoEndereco)
                            End If

                            .WriteElementString("Bairro", notaFiscal.Bairro)
                            'Ibge de cadastro (prestacao de servicos apontada era passada no envio do RPSs)
                            .WriteElementString("CodigoMunicipio", notaFiscal.IbgeNotaFiscal)
                            .WriteElementString("Uf", notaFiscal.Estado)

                            .WriteElementString("Cep", notaFiscal.Cep)
                            ' fim Endereco
                            .WriteEndElement()
                            ' Inicio Contato
                            If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(notaFiscal.ClienteEmailNotaDigital) Then
                                .WriteStartElement("Contato")

                                If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteTelefone) Then _
                                    .WriteElementString("Telefone", notaFiscal.ClienteTelefone)

                                ' The whole e-mail field is sent, including any ';'-separated
                                ' extra addresses.
                                If Not String.IsNullOrWhiteSpace(notaFiscal.ClienteEmailNotaDigital) Then _
                                    .WriteElementString("Email", notaFiscal.ClienteEmailNotaDigital)

                                ' Fim Contato
                                .WriteEndElement()
                            End If

                            'Fim Tomador
                            .WriteEndElement()

                            ' Fim InfRps
                            .WriteEndElement()

                            ' End Rps
                            .WriteEndElement()

                        Next
                        'Fim listaRPS
                        .WriteEndElement()
                        ' Fim LoteRps
                        .WriteEndElement()
                        'Fim EnvioLoteRps
                        .WriteFullEndElement()
                    End With
                End Using

            Catch ex As Exception
                ' The error is rewrapped with the routine name.
                Throw New Exception(String.Format("{0}Function: GerarXmlEnvioLoteRpsV100.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Writes a 1.00 ConsultarLoteRpsEnvio with no namespace. The issuer CNPJ and registration
        ''' are followed by the protocol.
        ''' </summary>
        Public Shared Sub GerarXmlConsultaLoteRpsV100(path As String, protocolo As String)

            Dim writer As XmlTextWriter = Nothing

            Try
                Using writer
                    writer = New XmlTextWriter(path, Text.Encoding.UTF8)

                    writer.Formatting = Formatting.Indented

                    With writer
                        .WriteStartDocument()

                        .WriteStartElement("ConsultarLoteRpsEnvio")
                        .WriteStartElement("Prestador")
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                        .WriteEndElement()
                        .WriteElementString("Protocolo", protocolo)
                        ' Closes the root explicitly, since this routine does not call
                        ' WriteEndDocument.
                        .WriteEndElement()
                    End With
                End Using

            Catch ex As Exception
                Throw New Exception(String.Format("{0}Function: GerarXmlConsultaLoteRpsV100.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Writes a 1.00 ConsultarNfseRpsEnvio: RPS identification with the configured type, then
        ''' the issuer CNPJ and registration without a CpfCnpj wrapper.
        ''' </summary>
        Public Shared Sub GerarXmlConsultaNfsePorRpsV100(path As String, numeroRps As String, serieRps As String)

            Dim writer As XmlTextWriter = Nothing

            Try
                Using writer
                    writer = New XmlTextWriter(path, Text.Encoding.UTF8)

                    writer.Formatting = Formatting.Indented

                    With writer
                        .WriteStartDocument()

                        .WriteStartElement("ConsultarNfseRpsEnvio")

                        '# IdentificacaoRps
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", numeroRps)
                        .WriteElementString("Serie", serieRps)
                        .WriteElementString("Tipo", Funcoes.dadosConfigurador.TipoRps)
                        '# Fim IdentificacaoRps
                        .WriteEndElement()

                        '# Prestador
                        .WriteStartElement("Prestador")

                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)

                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                        '# Fim prestador
                        .WriteEndElement()

                        '# Fim ConsultarNfseRpsEnvio
                        .WriteEndElement()

                    End With
                End Using

            Catch ex As Exception
                ' The error is rewrapped with the routine name.
                Throw New Exception(String.Format("{0}Function: GerarXmlConsultaNfsePorRpsV100.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Writes a 1.00 CancelarNfseEnvio. It has no Id attribute and no CpfCnpj wrapper; the note
        ''' number, issuer identification and company IBGE are followed by the cancellation code.
        ''' </summary>
        Public Shared Sub GerarXmlCancelamentoNfseV100(path As String, numeroNfse As String, motivoCancelamento As String)

            Dim writer As XmlTextWriter = Nothing

            Try
                Using writer
                    writer = New XmlTextWriter(path, Text.Encoding.UTF8)

                    writer.Formatting = Formatting.Indented

                    With writer
                        .WriteStartDocument()

                        .WriteStartElement("CancelarNfseEnvio")
                        ' Pedido
                        .WriteStartElement("Pedido")
                        ' InfPedidoCancelamento
                        .WriteStartElement("InfPedidoCancelamento")
                        ' IdentificacaoNfse
                        .WriteStartElement("IdentificacaoNfse")
                        ' Numero da NFS-e
                        .WriteElementString("Numero", numeroNfse)
                        ' Cnpj Prestador
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)

                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)

                        .WriteElementString("CodigoMunicipio", Funcoes.dadosEmpresa.IBGE)
                        ' Fim IdentificacaoNfse
                        .WriteEndElement()


                        ' Codigo para cancelar a NFS-e 
                        .WriteElementString("CodigoCancelamento", motivoCancelamento) ' 9 – Erro na Emissão
                        '' # Fim InfPedidoCancelamento
                        .WriteEndElement()
                        '' # Fim Pedido
                        .WriteEndElement()

                        ' Closes the root after Pedido; there is no WriteEndDocument here either.
                        .WriteEndElement()

                    End With
                End Using

            Catch ex As Exception
                Throw New Exception(String.Format("{0}Function: GerarXmlCancelamentoNfseV100.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Writes a GerarNfseEnvio for a single note, always in UTF8, with the ABRASF namespace
        ''' declared on both the root and Rps. Several things differ from the lot routines:
        ''' retentions are sent regardless of the Deduz flags, optional codes, Complemento and
        ''' Contato are always written even when empty, IncentivoFiscal is fixed at "2", and the
        ''' regime is written even when it is "0".
        ''' </summary>
        Public Shared Sub GerarXmlGerarNfseV200(nota As Models.NotaDados, path As String)

            Dim writer As XmlTextWriter = Nothing

            Try
                Using writer
                    writer = New XmlTextWriter(path, Text.Encoding.UTF8)

                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()

                        .WriteStartElement("GerarNfseEnvio")
                        .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")

                        .WriteStartElement("Rps")
                        .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        .WriteAttributeString("Id", String.Format("Id{0}{1}", nota.NumeroRps, nota.SerieRps))
                        .WriteStartElement("Rps")
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", nota.NumeroRps)
                        .WriteElementString("Serie", nota.SerieRps)
                        .WriteElementString("Tipo", Funcoes.dadosConfigurador.TipoRps)
                        .WriteEndElement()
                        ' A single formatted date string serves as both DataEmissao and
                        ' Competencia.
                        Dim competencia As String = CDate(nota.DataEmissao).ToString("yyyy-MM-dd")
                        .WriteElementString("DataEmissao", competencia)
                        .WriteElementString("Status", "1") 'StatusNota.Ativa
                        .WriteEndElement()

                        .WriteElementString("Competencia", competencia)

                        .WriteStartElement("Servico")
                        .WriteStartElement("Valores")
                        .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducoes", "0.00")
                        ' Each retention value is written as stored, with no Deduz check, unlike
                        ' the lot routines.
                        .WriteElementString("ValorPis", nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCofins", nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorInss", nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIr", nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCsll", nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                        ' The rate is always scaled by 100 with two decimals: 0.05 becomes "5.00".
                        .WriteElementString("Aliquota", (nota.AliquotaISS * 100D).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("DescontoIncondicionado", 0D.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("DescontoCondicionado", 0D.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteEndElement()

                        .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2")) '2 = Nao / 1 = sim 

                        If nota.DeduzISS Then
                            .WriteElementString("ResponsavelRetencao", "1")
                        End If

                        .WriteElementString("ItemListaServico", nota.ItemListaServico)
                        .WriteElementString("CodigoCnae", nota.CodigoCnae)
                        .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)

                        ' The description is DiscriminacaoServico as stored, not the text built by
                        ' RetornaTextoNota.
                        .WriteElementString("Discriminacao", nota.DiscriminacaoServico)

                        ' The service municipality falls back to IbgeNotaFiscal, not to the
                        ' customer's general-data code as in the lot routines.
                        .WriteElementString("CodigoMunicipio", If(String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgeNotaFiscal, nota.IbgePrestacaoServico))
                        .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                        ' MunicipioIncidencia depends only on IbgeIncidenciaIss being filled,
                        ' whatever the note's nature.
                        If Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss) Then
                            .WriteElementString("MunicipioIncidencia", nota.IbgeIncidenciaIss)
                        End If
                        .WriteEndElement()

                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", Funcoes.dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", Funcoes.dadosEmpresa.IM)
                        .WriteEndElement()

                        .WriteStartElement("Tomador")
                        .WriteStartElement("IdentificacaoTomador")
                        .WriteStartElement("CpfCnpj")
                        ' The test is reversed compared with the lot routines: a value with
                        ' neither marker becomes Cnpj here.
                        .WriteElementString(If(nota.CnpjCpf.Contains("Cpf"), "Cpf", "Cnpj"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteEndElement()
                        If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then _
                            .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                        .WriteEndElement()

                        .WriteElementString("RazaoSocial", nota.ClienteRazao)

                        ' Inicio do Endereco
                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", nota.Endereco)
                        If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then _
                            .WriteElementString("Numero", nota.EnderecoNumero)
                        .WriteElementString("Complemento", nota.ComplementoEndereco)
                        .WriteElementString("Bairro", nota.Bairro)
                        'Ibge de cadastro (prestacao de servicos apontada era passada no envio do RPSs)
                        .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                        .WriteElementString("Uf", nota.Estado)

                        .WriteElementString("Cep", nota.Cep)

                        .WriteEndElement()
                        .WriteStartElement("Contato")
                        .WriteElementString("Telefone", nota.ClienteTelefone)
                        .WriteElementString("Email", nota.ClienteEmailNotaDigital)

                        .WriteEndElement()
                        .WriteEndElement()

                        ' The regime is written unconditionally, so "0" or an empty value is sent
                        ' as it is.
                        .WriteElementString("RegimeEspecialTributacao", Funcoes.dadosConfigurador.RegimeTributacao)
                        .WriteElementString("OptanteSimplesNacional", If(Funcoes.dadosEmpresa.OptanteSimples, "1", "2"))
                        ' IncentivoFiscal is always "2", whatever the configuration says.
                        .WriteElementString("IncentivoFiscal", "2")
                        .WriteEndElement()
                        .WriteEndElement()

                        ' Closes the root after InfDeclaracaoPrestacaoServico and Rps.
                        .WriteEndElement()
                    End With
                End Using

            Catch ex As Exception
                ' This routine builds its error text with Funcoes.GetExceptionInfo instead of the
                ' Message/Source format used by the others.
                Throw New Exception(Funcoes.GetExceptionInfo(ex, "GerarXmlGerarNfseV200"))
            Finally
                If writer IsNot Nothing Then _
                    writer.Close()
            End Try

        End Sub
#End Region

    End Class

End Namespace
