' Builds ABRASF 2.04 NFS-e request documents, sends a signed request inside a SOAP envelope, and
' turns the returned XML into a DataTable while writing results back to the RPS and EnviosLoteRPS
' records. Each generator writes an XML file to the path given by RetornaPathPorServico and
' returns that path. TransmitirServicos takes the signed version of such a file, posts it, and
' saves the response under PATH_Respostas with the same file name; that is the file
' ProcessarResposta reads. Lot send, cancellation and substitution are written here with
' XmlTextWriter, while the three query requests are handed to PadraoAbrasf. Every member relies on
' global state (dadosEmpresa, dadosConfigurador, vNUMEROLOTE, vSERIE, vPROTOCOLO and others), and
' ProcessarResposta can overwrite vNUMEROLOTE and vPROTOCOLO, so later calls see the values left
' by earlier ones.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Data
Imports System.Xml.Serialization
Imports RestSharp
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports ServiceNFSe.Util
Imports ServiceNFSe.Models
Imports System.Globalization
Imports System.Net.Mail

Namespace Integracoes
''' <summary>
''' Holds only Shared members and no fields of its own. Every call reads company and configurator
''' data from global objects, so those must be filled before any generator or the response processor
''' runs.
''' </summary>
Public Class Udigital

    ''' <summary>
    ''' Gera o XML de envio de lote de RPSs, de acordo com o layout ABRASF 2.04.
    ''' </summary>
    ''' <param name="listaNotas">Lista de notas que farão parte do lote enviado.</param>
    ''' <param name="informarAliquotaISS">Define se a tag Aliquota deve ou não ser informada no XML, mesmo caso ela esteja zerada.</param>
    ''' <param name="informarValorISS">Define se a tag ValorIss deve ou não ser informada no XML, mesmo caso ela esteja zerada.</param>
    Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados), ByVal informarAliquotaISS As Boolean, ByVal informarValorISS As Boolean) As String

        ' The output path comes from the global lot number, RPS range, series and company. It is
        ' computed before the Try, so a failure here is not caught by the handler below and
        ' reaches the caller.
        Dim pathArq As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRpsSincrono, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

        ' Any failure while writing the lot or the per-note copies ends in the Catch, which
        ' returns an empty string. Callers must treat an empty result as "no file", even though
        ' the lot file may already be on disk.
        Try

            ' The full lot is written first, with every note in listaNotas, to the path that is
            ' returned on success.
            MontarXml(listaNotas, pathArq, informarAliquotaISS, informarValorISS)

            'Gerando arquivos separados, com uma única nota, para validação pontual.
            listaNotas.ForEach(Sub(x)
                                   ' Each note is also written as its own one-RPS lot in a
                                   ' temporary file in the application start folder, named from
                                   ' its RPS number and series. For example, RPS 15 with series
                                   ' "A" gives TempUdigital15_A.xml.
                                   Dim pathNota As String = String.Format("{0}\TempUdigital{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                   Udigital.MontarXml(New List(Of NotaDados) From {x}, pathNota, informarAliquotaISS, informarValorISS)

                                   ' The single-note file goes to GravarXmlRps with the company
                                   ' code, the global lot number and the note's RPS number and
                                   ' series, and only then is it deleted. If GravarXmlRps throws,
                                   ' the delete is skipped and the temporary file stays.
                                   GravarXmlRps(pathNota, CInt(dadosEmpresa.CodEmpresa), vNUMEROLOTE, x.NumeroRps, x.SerieRps)

                                   File.Delete(pathNota)
                               End Sub)
        Catch ex As Exception
            ' finalizarSqlTransaction runs before the message, so a failure in any one note's copy
            ' goes through the same SQL transaction handling as a failure of the lot file.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml Udigital"), MsgBoxStyle.Information, "Atenção")
            Return String.Empty
        End Try

        ' Reached only when the lot and every per-note copy were written and passed to
        ' GravarXmlRps.
        Return pathArq

    End Function

    ''' <summary>
    ''' Writes one EnviarLoteRpsSincronoEnvio document for the given notes to path. It is used both
    ''' for the whole lot and for the one-note copies, so both follow the same element order and tax
    ''' rules. Errors are rethrown as a new Exception that carries the function name, message and
    ''' source as text.
    ''' </summary>
    Private Shared Sub MontarXml(ByVal listaNotas As List(Of NotaDados), ByVal path As String, ByVal informarAliquotaISS As Boolean, ByVal informarValorISS As Boolean)
        ' Declared outside the Try so the Finally block can still reach and close the writer if
        ' the constructor or any write fails.
        Dim xml As XmlTextWriter = Nothing

        Try
            ' Encoding.UTF8 makes the writer emit a byte order mark and an encoding="utf-8"
            ' declaration. TransmitirServicos later strips exactly that declaration text from the
            ' signed document.
            xml = New XmlTextWriter(path, Encoding.UTF8)

            Using xml

                With xml

                    .Formatting = Formatting.Indented
                    .WriteStartDocument()

                    'Lote
                    .WriteStartElement("EnviarLoteRpsSincronoEnvio")
                    ' The default namespace is written as a plain attribute, and every element
                    ' below is written without a namespace, so in the output text they all fall
                    ' under the ABRASF namespace declared here. The ns2 prefix for the XML
                    ' signature namespace is declared, but no element written here uses it.
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                    .WriteAttributeString("xmlns:ns2", "http://www.w3.org/2000/09/xmldsig#")

                    .WriteStartElement("LoteRps")
                    ' The lot Id is "Id" plus the global lot number plus "LOTE"; for example, lot
                    ' 42 gives "Id42LOTE". versao is fixed at 2.04, the same version
                    ' TransmitirServicos passes when building the header.
                    .WriteAttributeString("Id", String.Format("Id{0}LOTE", vNUMEROLOTE))
                    .WriteAttributeString("versao", "2.04")
                    .WriteElementString("NumeroLote", vNUMEROLOTE)

                    'Dados prestador
                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement() 'prestador

                    ' The count is converted to text implicitly. It equals the number of Rps
                    ' elements the loop below writes, since every note in the list produces
                    ' exactly one.
                    .WriteElementString("QuantidadeRps", listaNotas.Count)
                    .WriteStartElement("ListaRps")
                    'rps
                    For Each nota As NotaDados In listaNotas

                        .WriteStartElement("Rps")
                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        ' The declaration Id joins the RPS number, the series and the configured
                        ' RPS type with no separator. For example, number 123, series "A" and type
                        ' 1 give "ID_123A1".
                        .WriteAttributeString("Id", String.Format("ID_{0}{1}{2}", nota.NumeroRps, nota.SerieRps, dadosConfigurador.TipoRps))

                        .WriteStartElement("Rps")
                        .WriteAttributeString("Id", String.Format("{0}", nota.NumeroRps))
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", nota.NumeroRps)
                        .WriteElementString("Serie", nota.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement() 'Identificacao_Rps
                        ' DataEmissao goes through CDate and is written as yyyy-MM-dd, so only the
                        ' date part is sent. A value CDate cannot convert throws and aborts the
                        ' whole document.
                        .WriteElementString("DataEmissao", CDate(nota.DataEmissao).ToString("yyyy-MM-dd"))
                        .WriteElementString("Status", 1) '1 - Normal ; 2 - Cancelado
                        .WriteEndElement() 'RPS

                        ' Competencia is always the first day of the emission month: the year and
                        ' month of DataEmissao followed by "-01".
                        .WriteElementString("Competencia", String.Format("{0}-01", CDate(nota.DataEmissao).ToString("yyyy-MM")))

                        .WriteStartElement("Servico")

                        .WriteStartElement("Valores")
                        ' Invariant culture keeps a dot as the decimal separator regardless of the
                        ' machine's locale, so 1234.5 becomes "1234.50" and never "1234,50".
                        ' Deductions are always sent as zero.
                        .WriteElementString("ValorServicos", nota.ValorServicos.ToString("0.00", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducoes", "0.00")

                        ' Each federal retention is sent only when its Deduz flag is set;
                        ' otherwise zero is written even if the note holds a value. For example,
                        ' DeduzPIS False with ValorPIS 6.5 writes "0.00". OutrasRetencoes below
                        ' has no flag and is always sent as stored.
                        .WriteElementString("ValorPis", (If(nota.DeduzPIS, nota.ValorPIS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCofins", (If(nota.DeduzCOFINS, nota.ValorCOFINS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorInss", (If(nota.DeduzINSS, nota.ValorINSS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIr", (If(nota.DeduzIR, nota.ValorIR, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCsll", (If(nota.DeduzCSLL, nota.ValorCSLL, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))

                        ' The ISS incidence municipality falls back to the note's own IBGE code
                        ' when IbgeIncidenciaIss is blank. Comparing it with the company's IBGE
                        ' code decides below whether ValorIss and Aliquota are written, and it is
                        ' also sent as MunicipioIncidencia.
                        Dim municipioIncidenciaISS As String = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeNotaFiscal)

                        '[09-07-2019]
                        If informarValorISS OrElse Not dadosEmpresa.OptanteSimples Then
                            ' AndAlso binds tighter than OrElse. Combined with the outer If, the
                            ' tag is written when informarValorISS is set, or when the company is
                            ' not in the Simples Nacional, the incidence municipality differs from
                            ' the company's, and the ISS is withheld. So a non-Simples company
                            ' withholding ISS in its own municipality sends no ValorIss unless the
                            ' flag forces it.
                            If informarValorISS OrElse Not municipioIncidenciaISS.Equals(dadosEmpresa.IBGE) AndAlso (informarValorISS OrElse nota.DeduzISS) Then
                                ' When ClienteNaturezaOperacao is "3", "4" or "5", the tag is sent
                                ' as "0.00"; any other nature sends ValorISS with two decimals.
                                .WriteElementString("ValorIss", If(New String() {"3", "4", "5"}.Contains(nota.ClienteNaturezaOperacao), "0.00", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture)))
                            End If
                        End If

                        'O ajuste abaixo foi implementado para enviar ou não a tag Aliquota e/ou ValorISS. Início [09-07-2019]
                        'Alterado em [08-04-2022] para corrigir o problema para Simples Nacional. A validação era apenas para dadosEmpresa.OptanteSimples = False, não atendendo aos casos que o imposto está sendo deduzido no Simples Nacional.
                        If informarAliquotaISS OrElse Not municipioIncidenciaISS.Equals(dadosEmpresa.IBGE) And Not dadosEmpresa.OptanteSimples OrElse (dadosEmpresa.OptanteSimples And nota.DeduzISS) Then
                            ' The If above reads as: informarAliquotaISS, or (incidence elsewhere
                            ' And company not in Simples), or (company in Simples And ISS
                            ' withheld), because And binds tighter than OrElse. AliquotaISS is
                            ' held as a fraction and sent as a percentage, so 0.05 becomes "5.00".
                            .WriteElementString("Aliquota", (nota.AliquotaISS * 100.00).ToString("F2", CultureInfo.InvariantCulture))
                        End If

                        ' Both discounts are sent as fixed zeros, like ValorDeducoes above.
                        .WriteElementString("DescontoIncondicionado", "0.00")
                        .WriteElementString("DescontoCondicionado", "0.00")
                        .WriteEndElement() 'Valores

                        ' IssRetido is 1 when the note withholds ISS and 2 otherwise.
                        ' ResponsavelRetencao is written only in the withheld case.
                        .WriteElementString("IssRetido", If(nota.DeduzISS, 1, 2))
                        If nota.DeduzISS Then
                            .WriteElementString("ResponsavelRetencao", "1")
                        End If
                        ' A dot is inserted after the first two characters of the service item, so
                        ' "0107" becomes "01.07". A code shorter than two characters makes Insert
                        ' throw, which aborts the whole lot.
                        .WriteElementString("ItemListaServico", nota.ItemListaServico.Insert(2, "."))

                        ' Optional tag, left out entirely when the note has no municipal taxation
                        ' code.
                        If Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) Then .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)

                        ' The description text from RetornaTextoNota is cut to at most 2000
                        ' characters. The substitution request builds it with a different second
                        ' argument.
                        .WriteElementString("Discriminacao", Left(RetornaTextoNota(nota, True, True, True), 2000))
                        ' The service municipality prefers IbgePrestacaoServico and falls back to
                        ' the client's general IBGE code, which may differ from the incidence
                        ' municipality chosen above.
                        .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))


                        ' The nature code is sent unchanged as ExigibilidadeISS; it is the same
                        ' value that zeroes ValorIss above.
                        .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)

                        'Municipio da Incidencia do ISS
                        .WriteElementString("MunicipioIncidencia", municipioIncidenciaISS)

                        .WriteEndElement() 'Servico

                        'Dados prestador
                        .WriteStartElement("Prestador")
                        ' The provider block is repeated inside each declaration with the same
                        ' CNPJ and municipal registration as the lot-level block.
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement() 'prestador

                        'Dados tomador
                        .WriteStartElement("TomadorServico")
                        .WriteStartElement("IdentificacaoTomador")

                        .WriteStartElement("CpfCnpj")
                        ' CnpjCpf carries a "Cnpj" or "Cpf" marker next to the number. When it
                        ' contains "Cnpj" the element is named Cnpj, otherwise Cpf, and both
                        ' markers are stripped from the value so only the number remains.
                        .WriteElementString(If(nota.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))

                        .WriteEndElement() ' cpfCnpj

                        If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then
                            ' The client's municipal registration is left-padded with zeros to
                            ' eight characters, so "12345" becomes "00012345"; longer values are
                            ' sent as they are. The substitution request sends it unpadded.
                            .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal.PadLeft(8, "0"c))
                        End If
                        .WriteEndElement() 'identificação tomador

                        ' Text fields are cut to their length limit first and only then passed
                        ' through removerCaracteresEspeciais, so the limit applies to the text
                        ' before special characters are removed.
                        .WriteElementString("RazaoSocial", removerCaracteresEspeciais(Left(nota.ClienteRazao, 150)))

                        'DADOS ENDEREÇO
                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", removerCaracteresEspeciais(Left(nota.Endereco, 125))) 'tam 500

                        ' The house number is left out only when the configurator is set to
                        ' NaoEnviar; otherwise it is cut to ten characters.
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", Left(nota.EnderecoNumero.ToString(), 10))

                        If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then
                            .WriteElementString("Complemento", removerCaracteresEspeciais(Left(nota.ComplementoEndereco, 60))) 'tam 100
                        End If
                        .WriteElementString("Bairro", removerCaracteresEspeciais(Left(nota.Bairro, 60))) 'tam 155
                        ' The address municipality and the incidence fallback above both use
                        ' IbgeNotaFiscal.
                        .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                        .WriteElementString("Uf", nota.Estado)
                        .WriteElementString("Cep", nota.Cep)
                        .WriteEndElement() 'endereco

                        ' Contato is opened only when a phone or an e-mail exists, so no empty
                        ' Contato element is written; inside it, each child is still checked on
                        ' its own.
                        If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) OrElse
                            Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                            'contato
                            .WriteStartElement("Contato")

                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then _
                                .WriteElementString("Telefone", nota.ClienteTelefone)

                            ' Only the first entry of a semicolon-separated e-mail list is sent,
                            ' cut to 80 characters; for example, "first;second" sends "first".
                            If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then _
                                .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital.Split(";"c).First, 80))

                            .WriteEndElement()
                        End If

                        .WriteEndElement() 'tomador


                        ' The civil construction block appears only when there is a work code; Art
                        ' inside it is optional.
                        If Not String.IsNullOrWhiteSpace(nota.CodigoObra) Then
                            'CONSTRUÇÃO CIVIL
                            .WriteStartElement("ConstrucaoCivil")
                            .WriteElementString("CodigoObra", nota.CodigoObra)

                            If Not String.IsNullOrWhiteSpace(nota.Art) Then
                                .WriteElementString("Art", nota.Art)
                            End If
                            .WriteEndElement() 'construcao civil
                        End If

                        ' The special taxation regime is left out when configured as 0. The
                        ' substitution request always writes it, including 0.
                        If dadosConfigurador.RegimeTributacao <> 0 Then _
                            .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)

                        .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, 1, 2)) '1 sim 2 não 
                        .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, 1, 2)) '1 sim 2 não
                        .WriteEndElement() 'infDeclaracaoPrestacaoServico
                        .WriteEndElement() 'rps

                    Next
                    .WriteEndElement() 'ListaRps
                    .WriteEndElement() 'lote

                    .WriteEndElement() 'EnviarLoteRpsSincronoEnvio
                    .WriteEndDocument()

                    ' The writer is closed here, again when the Using block disposes it, and once
                    ' more in the Finally block.
                    .Close()

                End With

            End Using


        Catch ex As Exception
            ' The new message starts with a line break and lists function, message and source on
            ' separate lines; GerarXml's handler displays it. The new exception carries only this
            ' text, not the original as InnerException.
            Throw New Exception(String.Format("{0}Function: MontarXml Udigital.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
        Finally
            If xml IsNot Nothing Then xml.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes a ConsultarLoteRps request through the shared ABRASF 2.00 generator, with the ABRASF
    ''' namespace and UTF-8, and returns its path. The path is keyed by the given lot and company
    ''' plus the global series, and the protocolo argument is passed through into the request.
    ''' </summary>
    Public Shared Function ConsultarLoteRps(numeroLote As String, protocolo As String, codEmpresa As Integer) As String

        Dim path = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, String.Empty, String.Empty, vSERIE, codEmpresa, "", False)
        PadraoAbrasf.GerarXmlConsultaLoteRpsV200(path, protocolo, "http://www.abrasf.org.br/nfse.xsd", Encoding.UTF8)

        Return path
    End Function

    ''' <summary>
    ''' The RPS number is passed as both ends of the path's range and, together with its series,
    ''' identifies the single NFS-e to look up.
    ''' </summary>
    Public Shared Function ConsultarNfsePorRps(numeroLote As String, numeroRps As String, serieRps As String, codEmpresa As Integer) As String

        Dim path = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, numeroRps, serieRps, codEmpresa, "", False)
        PadraoAbrasf.GerarXmlConsultaNfsePorRpsV200(path, numeroRps, serieRps, "http://www.abrasf.org.br/nfse.xsd", Encoding.UTF8)

        Return path
    End Function

    ''' <summary>
    ''' Builds a CancelarNfseEnvio request by hand, unlike the queries, and returns its path. The
    ''' path uses the global lot, range and series plus the NFS-e number; codEmpresa is passed as
    ''' text here. Write errors are rethrown wrapped.
    ''' </summary>
    Public Shared Function CancelarNfse(codEmpresa As String, numeroNfse As String, codCancelamento As String) As String

        Dim path = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, codEmpresa, numeroNfse, False)

        Dim xml As XmlTextWriter = Nothing

        Try
            xml = New XmlTextWriter(path, Encoding.UTF8)

            Using xml


                xml.Formatting = Formatting.Indented

                With xml

                    .WriteStartDocument()

                    'Lote
                    .WriteStartElement("CancelarNfseEnvio")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")

                    .WriteStartElement("Pedido")
                    .WriteStartElement("InfPedidoCancelamento")
                    ' For example, NFS-e 250 gives the Id "ID_PEDIDO_CANCELAMENTO_250".
                    .WriteAttributeString("Id", String.Format("ID_PEDIDO_CANCELAMENTO_{0}", numeroNfse))

                    .WriteStartElement("IdentificacaoNfse")
                    .WriteElementString("Numero", numeroNfse)

                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()

                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    ' The NFS-e is identified by its number together with the current company's
                    ' CNPJ, municipal registration and IBGE code.
                    .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                    .WriteEndElement() 'identificacao_nfse

                    ' The cancellation code is written exactly as given.
                    .WriteElementString("CodigoCancelamento", codCancelamento)

                    .WriteEndElement() 'informacoes cancelamento
                    .WriteEndElement() 'pedido

                    ' Only InfPedidoCancelamento and Pedido were closed explicitly;
                    ' WriteEndDocument closes the still-open CancelarNfseEnvio root.
                    .WriteEndDocument()

                End With

            End Using

        Catch ex As Exception
            Throw New Exception(String.Format("{0}Function: GerarXmlCancelamento Udigital.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
        Finally
            If xml IsNot Nothing Then xml.Close()
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Hands a range query to the ABRASF 2.00 generator with numeroNfse only. The path uses the
    ''' global lot, range and series.
    ''' </summary>
    Public Shared Function ConsultarNfseFaixa(codEmpresa As String, numeroNfse As String) As String

        Dim path = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfseFaixa, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, codEmpresa, numeroNfse, False)
        PadraoAbrasf.GerarXmlConsultaNfseFaixaV200(path, numeroNfse, "http://www.abrasf.org.br/nfse.xsd", Encoding.UTF8)

        Return path
    End Function

    ''' <summary>
    ''' Builds a SubstituirNfseEnvio request that holds, inside SubstituicaoNfse, a cancellation
    ''' Pedido for numeroNfse and a full declaration for the replacing RPS. Only listaNotas(0) is
    ''' used, so an empty list throws and is rethrown wrapped. The path range is rpsSubstituido to
    ''' rpsSubstituto, with no lot number.
    ''' </summary>
    Public Shared Function SubstituirNfse(listaNotas As List(Of NotaDados), numeroNfse As String, motivoCancelamento As String, rpsSubstituido As String, rpsSubstituto As String, serieRps As String, codEmpresa As Integer) As String

        Dim path = RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, String.Empty, rpsSubstituido, rpsSubstituto, serieRps, codEmpresa, "", False)

        Dim xml As XmlTextWriter = Nothing

        Try
            xml = New XmlTextWriter(path, Encoding.UTF8)

            Using xml


                With xml

                    .Formatting = Formatting.Indented

                    .WriteStartDocument()

                    'Lote
                    .WriteStartElement("SubstituirNfseEnvio")
                    .WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                    .WriteAttributeString("xmlns:ns2", "http://www.w3.org/2000/09/xmldsig#")

                    .WriteStartElement("SubstituicaoNfse")
                    ' The substitution element uses a fixed Id, unlike the per-number Ids of the
                    ' pedido and the declaration.
                    .WriteAttributeString("Id", "ID_SUBSTITUICAO")

                    '1. Cancelamento da NFS-e a ser substituída
                    .WriteStartElement("Pedido")

                    .WriteStartElement("InfPedidoCancelamento")
                    .WriteAttributeString("Id", String.Format("ID_PEDIDO_CANCELAMENTO_{0}", numeroNfse))

                    .WriteStartElement("IdentificacaoNfse")
                    .WriteElementString("Numero", numeroNfse)

                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()

                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                    .WriteEndElement() 'identificacao_nfse

                    ' The motivoCancelamento argument goes into CodigoCancelamento unchanged.
                    .WriteElementString("CodigoCancelamento", motivoCancelamento)

                    .WriteEndElement() 'informacoes cancelamento
                    .WriteEndElement() 'pedido


                    '2. Dados da nova NFS-e

                    Dim Nota As NotaDados

                    ' Only the first note is used; any further items in the list are ignored.
                    Nota = listaNotas(0)

                    'rps
                    .WriteStartElement("Rps")
                    .WriteStartElement("InfDeclaracaoPrestacaoServico")
                    .WriteAttributeString("Id", String.Format("ID_{0}{1}{2}", Nota.NumeroRps, Nota.SerieRps, dadosConfigurador.TipoRps))

                    .WriteStartElement("Rps")
                    .WriteAttributeString("Id", Nota.NumeroRps)
                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", Nota.NumeroRps)
                    .WriteElementString("Serie", Nota.SerieRps)
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement() 'Identificacao_Rps
                    .WriteElementString("DataEmissao", CDate(Nota.DataEmissao).ToString("yyyy-MM-dd"))
                    .WriteElementString("Status", 1) '1 - Normal ; 2 - Cancelado
                    .WriteEndElement() 'RPS

                    .WriteElementString("Competencia", String.Format("{0}-01", CDate(Nota.DataEmissao).ToString("yyyy-MM")))

                    .WriteStartElement("Servico")

                    .WriteStartElement("Valores")
                    ' "F2" with invariant culture yields the same text as the "0.00" format used
                    ' in the lot send.
                    .WriteElementString("ValorServicos", Nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorDeducoes", "0.00")

                    .WriteElementString("ValorPis", (If(Nota.DeduzPIS, Nota.ValorPIS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorCofins", (If(Nota.DeduzCOFINS, Nota.ValorCOFINS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorInss", (If(Nota.DeduzINSS, Nota.ValorINSS, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorIr", (If(Nota.DeduzIR, Nota.ValorIR, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorCsll", (If(Nota.DeduzCSLL, Nota.ValorCSLL, 0D)).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("OutrasRetencoes", Nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))

                    Dim municipioIncidenciaISS As String = If(Not String.IsNullOrWhiteSpace(Nota.IbgeIncidenciaIss), Nota.IbgeIncidenciaIss, Nota.IbgeNotaFiscal)

                    ' These tags follow a stricter rule than MontarXml and ignore the informar
                    ' flags. Nothing is written unless ISS is withheld; then Aliquota is written
                    ' when the incidence municipality differs or the company is in the Simples
                    ' Nacional, and ValorIss only when the municipality differs. For example, a
                    ' Simples company in the same municipality withholding ISS sends Aliquota
                    ' only.
                    If (Not municipioIncidenciaISS.Equals(dadosEmpresa.IBGE) Or dadosEmpresa.OptanteSimples) And Nota.DeduzISS Then
                        ' Unlike the lot send, no nature code zeroes ValorIss here.
                        If Not municipioIncidenciaISS.Equals(dadosEmpresa.IBGE) Then _
                            .WriteElementString("ValorIss", Nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))

                        .WriteElementString("Aliquota", (Nota.AliquotaISS * 100.00).ToString("F2", CultureInfo.InvariantCulture))
                    End If

                    .WriteElementString("DescontoIncondicionado", "0.00")
                    .WriteElementString("DescontoCondicionado", "0.00")
                    .WriteEndElement() 'Valores

                    .WriteElementString("IssRetido", If(Nota.DeduzISS, 1, 2))
                    If Nota.DeduzISS Then
                        .WriteElementString("ResponsavelRetencao", "1")
                    End If
                    .WriteElementString("ItemListaServico", Nota.ItemListaServico.Insert(2, "."))

                    If Not String.IsNullOrWhiteSpace(Nota.CodigoTributacaoMunicipio) Then
                        .WriteElementString("CodigoTributacaoMunicipio", Nota.CodigoTributacaoMunicipio)
                    End If

                    ' The description passes False as the second RetornaTextoNota argument, where
                    ' the lot send passes True.
                    .WriteElementString("Discriminacao", Left(RetornaTextoNota(Nota, True, False, True), 2000))
                    .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(Nota.IbgePrestacaoServico), Nota.IbgePrestacaoServico, Nota.IbgeClienteDadosGerais))


                    .WriteElementString("ExigibilidadeISS", Nota.ClienteNaturezaOperacao)

                    'Municipio da Incidencia do ISS
                    .WriteElementString("MunicipioIncidencia", municipioIncidenciaISS)

                    .WriteEndElement() 'Servico

                    'Dados prestador
                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")

                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)

                    .WriteEndElement() 'CnpjCpf

                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement() 'prestador

                    'Dados tomador
                    .WriteStartElement("TomadorServico")
                    .WriteStartElement("IdentificacaoTomador")

                    .WriteStartElement("CpfCnpj")

                    .WriteElementString(If(Nota.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), Nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))

                    .WriteEndElement() ' cpfCnpj

                    If Not String.IsNullOrWhiteSpace(Nota.ClienteInscricaoMunicipal) Then
                        ' Sent without the zero padding the lot send applies.
                        .WriteElementString("InscricaoMunicipal", Nota.ClienteInscricaoMunicipal)
                    End If
                    .WriteEndElement() 'identificação tomador

                    .WriteElementString("RazaoSocial", removerCaracteresEspeciais(Left(Nota.ClienteRazao, 150)))

                    'DADOS ENDEREÇO
                    .WriteStartElement("Endereco")
                    .WriteElementString("Endereco", removerCaracteresEspeciais(Left(Nota.Endereco, 125))) 'tam 500

                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", Left(Nota.EnderecoNumero.ToString(), 10))

                    If Not String.IsNullOrWhiteSpace(Nota.ComplementoEndereco) Then
                        .WriteElementString("Complemento", removerCaracteresEspeciais(Left(Nota.ComplementoEndereco, 60))) 'tam 100
                    End If
                    .WriteElementString("Bairro", removerCaracteresEspeciais(Left(Nota.Bairro, 60))) 'tam 155
                    .WriteElementString("CodigoMunicipio", Nota.IbgeNotaFiscal)
                    .WriteElementString("Uf", Nota.Estado)
                    .WriteElementString("Cep", Nota.Cep)
                    .WriteEndElement() 'endereco
                    ' The substitution declaration has no Contato block, so the client's phone and
                    ' e-mail are not sent.
                    .WriteEndElement() 'tomador


                    If Not String.IsNullOrWhiteSpace(Nota.CodigoObra) Then
                        'CONSTRUÇÃO CIVIL
                        .WriteStartElement("ConstrucaoCivil")
                        .WriteElementString("CodigoObra", Nota.CodigoObra)

                        If Not String.IsNullOrWhiteSpace(Nota.Art) Then
                            .WriteElementString("Art", Nota.Art)
                        End If
                        .WriteEndElement() 'construcao civil
                    End If

                    ' Written even when the configured regime is 0.
                    .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao.ToString())

                    .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, 1, 2)) '1 sim 2 não 
                    .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, 1, 2)) '1 sim 2 não
                    .WriteEndElement() 'infDeclaracaoPrestacaoServico
                    .WriteEndElement() 'rps

                    ' WriteFullEndElement writes an explicit closing tag for SubstituicaoNfse
                    ' rather than a self-closing form.
                    .WriteFullEndElement() 'SubstituicaoNfse

                End With

            End Using


        Catch ex As Exception
            Throw New Exception(String.Format("{0}Function: GerarXmlSubstituicao Udigital.{1}Message: {2}{3}Source: {4}", vbNewLine, vbNewLine, ex.Message, vbNewLine, ex.Source))
        Finally
            If xml IsNot Nothing Then xml.Close()
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Sends a signed request file and stores the answer. The document is wrapped in a SOAP 1.1
    ''' envelope with the ABRASF 2.04 header, posted with the client certificate, and the normalized
    ''' response is saved to PATH_Respostas under the request's file name. True also covers a
    ''' response that arrived but could not be loaded and was passed to GravarRetornoWsXmlPadrao.
    ''' False means the request reported failure or nothing was received.
    ''' </summary>
    Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean

        Dim conteudoResposta As String = String.Empty
        Dim docAssinado As New XmlDocument()
        ' PATH_Respostas is concatenated directly with the file name, so it must end with a path
        ' separator. Reusing the request's name pairs each response with its request.
        Dim pathRetorno As String = PATH_Respostas & Path.GetFileName(pathArquivoAssinado)

        ' The SOAP operation name depends on the service. It names the request element and its
        ' closing tag, and it forms the SOAPAction.
        Dim nomeMetodoWebService As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)
        Dim cabecalho As String = PadraoAbrasf.RetornarCabecalho("2.04")

        Try
            docAssinado.Load(pathArquivoAssinado)

            ' The header and the signed XML go in CDATA sections, so they travel as text rather
            ' than as nested elements. The XML declaration is removed first because it may appear
            ' only at the start of a document; the Replace matches only the exact form with double
            ' quotes and lowercase utf-8.
            Dim body = String.Format("<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                                    <Body>
                                        <{0}Request xmlns=""http://nfse.abrasf.org.br"">
                                            <nfseCabecMsg xmlns=""""><![CDATA[{1}]]></nfseCabecMsg>
                                            <nfseDadosMsg xmlns=""""><![CDATA[{2}]]></nfseDadosMsg>
                                        </{3}Request>
                                    </Body>
                                </Envelope>", nomeMetodoWebService,
                                              cabecalho,
                                              docAssinado.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", String.Empty),
                                              nomeMetodoWebService)

            ' Posts to the configured web service URL with a SOAPAction made of the ABRASF base
            ' URI plus the operation name. conteudoResposta is filled by reference, which the
            ' handler below depends on.
            If RequisicaoWebServiceRestSharp(servico,
                                            String.Format("http://nfse.abrasf.org.br/{0}", nomeMetodoWebService),
                                            dadosConfigurador.UrlWebService,
                                            body,
                                           conteudoResposta,
                                           certificado, False, Encoding.UTF8, True, False, False, True, Nothing, "") Then

                ' The response is normalized before parsing. If it is still not well-formed XML,
                ' LoadXml throws and the handler below stores the raw text instead.
                conteudoResposta = NormalizaXml(conteudoResposta, True, False)
                ' The request document object is reused to hold the response; LoadXml replaces its
                ' content.
                docAssinado.LoadXml(conteudoResposta)
                docAssinado.Save(pathRetorno)
                Return True

            End If

        Catch ex As Exception
            ' A response that arrived but could not be parsed or saved goes to
            ' GravarRetornoWsXmlPadrao with the ABRASF message tag names. True is returned so the
            ' caller still processes pathRetorno.
            If Not String.IsNullOrWhiteSpace(conteudoResposta) Then

                GravarRetornoWsXmlPadrao(servico, conteudoResposta, pathRetorno, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                Return True

            Else
                ' Only when no response text exists does the method run the SQL transaction
                ' handling and show the error.
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos Udigital"), MsgBoxStyle.Information, "Atenção")
            End If

        End Try

        ' Reached when the request returns False without throwing, or after an exception that left
        ' no response text.
        Return False

    End Function

    ''' <summary>
    ''' Processa a resposta do envio de RPS 
    ''' </summary>
    Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, pathArquivoResposta As String, Optional numeroRps As String = "", Optional serie As String = "", Optional numeroNFse As String = "") As DataTable

        ' This table is always returned. On an exception it is returned as far as it was filled,
        ' after a message box, and any database updates already made stay in place.
        Dim DadoFinal = New DataTable

        Try

            ' ReadXml infers one table per repeated or nested element name; for example, each
            ' MensagemRetorno becomes a row of a MensagemRetorno table. retornarCampoXml reads a
            ' column from a given row of a named table.
            Using dsXML = New DataSet

                dsXML.ReadXml(pathArquivoResposta)

                ' A response counts as an error when it contains any MensagemRetorno. For
                ' cancellation this test is replaced by the absence of Confirmacao, so a cancel
                ' response carrying both a confirmation and messages counts as success.
                Dim erro = dsXML.Tables.Contains("MensagemRetorno")

                'Impedindo o erro do servico ser avaliado possíveis erros nos dados preenchidos na consulta de cancelamento.
                If servico.Equals(Enumeradores.Servicos.CancelarNfse) Then
                    erro = Not dsXML.Tables.Contains("Confirmacao")
                End If

                ' Columns are created from RetornarColunasDataTable for the service and error
                ' state; the branches below still add any columns they need that are missing.
                CriarColunasDataTable(DadoFinal, RetornarColunasDataTable(servico, erro, False))

                If erro Then

                    Dim Erros As String = String.Empty

                    ' One result row per message, with the lot taken from the global vNUMEROLOTE
                    ' and an empty protocol.
                    For i = 0 To dsXML.Tables("MensagemRetorno").Rows.Count - 1

                        Dim row = DadoFinal.NewRow()

                        row("NumeroLote") = vNUMEROLOTE
                        row("Situacao") = "Processado com erro"
                        row("Protocolo") = ""
                        row("Codigo") = retornarCampoXml(dsXML, "MensagemRetorno", i, "Codigo", False)
                        row("Mensagem") = retornarCampoXml(dsXML, "MensagemRetorno", i, "Mensagem", False)
                        row("Correcao") = retornarCampoXml(dsXML, "MensagemRetorno", i, "Correcao", False)

                        ' Messages accumulate as "Codigo: Mensagem - Correcao;". For example, code
                        ' C1 with message M1 and an empty correction adds "C1: M1 - ;".
                        Erros += $"{row("Codigo")}: {row("Mensagem")} - {row("Correcao")};"

                        ' Erros is cumulative, so once a message containing "E79" appears during a
                        ' cancellation, that row and every later row take this branch. Each one
                        ' calls AtualizarRpsCancelado with the current time and clears Situacao,
                        ' and the lot-status update for the last message is skipped.
                        If servico.Equals(Enumeradores.Servicos.CancelarNfse) AndAlso Erros.Contains("E79") Then

                            AtualizarRpsCancelado(Date.Now, numeroRps, numeroNFse, "", "")

                            'Limpando para que o XML seja importado.
                            row("Situacao") = String.Empty

                        ElseIf i = dsXML.Tables("MensagemRetorno").Rows.Count - 1 Then

                            ' On the last message the joined text is trimmed at both ends only;
                            ' for example, "C1: M1 - ;C2: M2 - ;" becomes "C1: M1 - ;C2: M2".
                            Erros = Erros.Trim(" "c, ":"c, "-"c, ";"c)

                            ' The lot is marked "Processado com erro" once, with all messages in a
                            ' single text.
                            UPDATE_EnviosLoteRps(row("NumeroLote"), Now, row("Protocolo"), row("Situacao"), Erros, False)

                        End If


                        DadoFinal.Rows.Add(row)

                    Next

                ElseIf servico.Equals(Enumeradores.Servicos.EnviarLoteRps) OrElse
                    (servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono) AndAlso
                    Not dsXML.Tables.Contains("InfNfse")) Then

                    ' Handles the asynchronous lot send, and a synchronous send whose response has
                    ' no InfNfse. Only the protocol and the receipt time are recorded.
                    Dim dataRecebimento = ""

                    'protocolo
                    If Not DadoFinal.Columns.Contains("NumeroLote") Then DadoFinal.Columns.Add("NumeroLote", GetType(String))
                    ' Columns are added only when RetornarColunasDataTable did not already create
                    ' them, since adding an existing name would throw.
                    If Not DadoFinal.Columns.Contains("Situacao") Then DadoFinal.Columns.Add("Situacao", GetType(String))
                    If Not DadoFinal.Columns.Contains("Protocolo") Then DadoFinal.Columns.Add("Protocolo", GetType(String))
                    If Not DadoFinal.Columns.Contains("DataRecebimento") Then DadoFinal.Columns.Add("DataRecebimento", GetType(String))

                    ' The protocol is stored in the global vPROTOCOLO, read from the response root
                    ' table that matches the service. The receipt time loses its "T", so
                    ' "yyyy-MM-ddTHH:mm:ss" becomes "yyyy-MM-dd HH:mm:ss".
                    vPROTOCOLO = retornarCampoXml(dsXML, If(servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono), "EnviarLoteRpsSincronoResposta", "EnviarLoteRpsResposta"), 0, "Protocolo", False)
                    dataRecebimento = retornarCampoXml(dsXML, If(servico.Equals(Enumeradores.Servicos.EnviarLoteRpsSincrono), "EnviarLoteRpsSincronoResposta", "EnviarLoteRpsResposta"), 0, "DataRecebimento", False).Replace("T", " ")

                    Dim row = DadoFinal.NewRow
                    row("NumeroLote") = vNUMEROLOTE
                    row("Situacao") = "Enviado"
                    row("Protocolo") = vPROTOCOLO
                    row("DataRecebimento") = dataRecebimento

                    DadoFinal.Rows.Add(row)

                    ' The lot is saved as "Enviado" with the current time and the protocol.
                    UPDATE_EnviosLoteRps(vNUMEROLOTE, Date.Now, vPROTOCOLO, "Enviado", String.Empty, False)

                Else

                    ' Success responses that carry NFS-e or cancellation data.
                    Select Case servico

                        Case Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.ConsultarLoteRps,
                         Enumeradores.Servicos.ConsultarNfsePorRps, Enumeradores.Servicos.ConsultarNfse

                            ' One result row per InfNfse. Rows at the same index in
                            ' IdentificacaoRps and Servico are taken to belong to the same NFS-e.
                            For i = 0 To dsXML.Tables("InfNfse").Rows.Count - 1

                                Dim row = DadoFinal.NewRow
                                Dim DataEmissao As Date = Nothing
                                ' An emission date that fails to parse with the current culture
                                ' falls back to the current time.
                                DataEmissao = If(Date.TryParse(retornarCampoXml(dsXML, "InfNfse", i, "DataEmissao", False), DataEmissao), DataEmissao, Now)

                                If servico = Enumeradores.Servicos.EnviarLoteRpsSincrono Then

                                    ' For a synchronous send, the global lot number and protocol
                                    ' are replaced with the values in the response, on every
                                    ' iteration.
                                    vNUMEROLOTE = retornarCampoXml(dsXML, "EnviarLoteRpsSincronoResposta", 0, "NumeroLote", False)
                                    vPROTOCOLO = retornarCampoXml(dsXML, "EnviarLoteRpsSincronoResposta", 0, "Protocolo", False)

                                End If

                                row("NumeroLote") = vNUMEROLOTE

                                '[18-10-2023] Corrigindo campos que estão sendo retornados no XML preenchidos com tags vazias.
                                Dim numeroRps_tmp As String = retornarCampoXml(dsXML, "IdentificacaoRps", i, "Numero", False)
                                ' A blank RPS number or series in the response falls back to the
                                ' method's optional arguments.
                                row("NumeroRPS") = If(String.IsNullOrWhiteSpace(numeroRps_tmp), numeroRps, numeroRps_tmp)
                                Dim serie_tmp As String = retornarCampoXml(dsXML, "IdentificacaoRps", i, "Serie", False)
                                row("SerieRPS") = If(String.IsNullOrWhiteSpace(serie_tmp), serie, serie_tmp)

                                row("NumeroNFSe") = retornarCampoXml(dsXML, "InfNfse", i, "Numero", False) 'Nfse
                                ' The emission date is stored as dd/MM/yyyy HH:mm:ss and the
                                ' competence as MM/yyyy, both derived from the same parsed date.
                                row("DataEmissaoNFSe") = DataEmissao.ToString("dd/MM/yyyy HH:mm:ss") 'EmissaoNfse
                                row("Competencia") = DataEmissao.ToString("MM/yyyy")
                                row("CodigoVerificacao") = retornarCampoXml(dsXML, "InfNfse", i, "CodigoVerificacao", False) 'CodigoVerificacao

                                '[02-01-2024] grava a url da nota no banco
                                row("URL NFS-e") = dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", dadosEmpresa.CNPJ).Replace("{NFSE}", row("NumeroNFSe")).Replace("{CV}", row("CodigoVerificacao"))
                                ' The URL above fills the {CNPJ}, {NFSE} and {CV} placeholders of
                                ' the configured template. The row is added before the database
                                ' updates, so it is returned even if they fail.
                                DadoFinal.Rows.Add(row)

                                'Atualiza Rps
                                Dim codigoTributacaoMunicipio As String = retornarCampoXml(dsXML, "Servico", i, "CodigoTributacaoMunicipio", False)
                                ' Service fields read at index i are stored on the RPS together
                                ' with the NFS-e data.
                                Dim codigoCNAE As String = retornarCampoXml(dsXML, "Servico", i, "CodigoCnae", False)
                                Dim ExigibilidadeISS As String = retornarCampoXml(dsXML, "Servico", i, "ExigibilidadeISS", False)
                                Dim ItemListaServico As String = retornarCampoXml(dsXML, "Servico", i, "ItemListaServico", False)
                                Dim CodigoMunicipio As String = retornarCampoXml(dsXML, "Servico", i, "CodigoMunicipio", False)

                                'Tratando para inserir no RPS
                                Dim pdf As Byte() = Nothing
                                Dim discriminacao = retornarCampoXml(dsXML, "Servico", i, "Discriminacao", False)
                                ' Nine spaces before a dash collapse to one, and CRLF line breaks
                                ' are removed; for example, "a" + nine spaces + "- b" becomes "a -
                                ' b".
                                discriminacao = discriminacao.Replace("         -", " -").Replace(vbNewLine, "")

                                ' The compressed response file is attached only when the response
                                ' holds exactly one NFS-e; otherwise Nothing is passed.
                                If dsXML.Tables("InfNfse").Rows.Count = 1 Then pdf = ZipUtil.CompactarArquivoXML(pathArquivoResposta)

                                'Update RPS
                                UPDATE_RPS(row("NumeroNFSe"), row("CodigoVerificacao"), row("URL NFS-e"), row("DataEmissaoNFSe"), row("Competencia"), row("NumeroRPS"), row("SerieRPS"), row("NumeroLote"), codigoTributacaoMunicipio, codigoCNAE, ExigibilidadeISS, ItemListaServico, CodigoMunicipio, pdf, discriminacao)

                                '[18/04/2023] - sistema OS
                                Dim hasPathPdf As String = String.Empty
                                ' If VerificaRPSgeradaOS matches the RPS number with the global
                                ' series, RegistraEventoEmissaoNFSeOS is called with the path it
                                ' returned in hasPathPdf.
                                If VerificaRPSgeradaOS(row("NumeroRPS"), vSERIE, hasPathPdf) Then RegistraEventoEmissaoNFSeOS(row("NumeroNFSe"), vSERIE, row("NumeroRPS"), hasPathPdf)

                                If i = dsXML.Tables("InfNfse").Rows.Count - 1 Then

                                    ' The lot status is set to "NFS-e Gerada" once, after the last
                                    ' NFS-e, with the global protocol.
                                    UPDATE_EnviosLoteRps(row("NumeroLote"), Now, vPROTOCOLO, "NFS-e Gerada", String.Empty, False)

                                End If

                            Next

                        ' Cancellation success produces one row built from the Confirmacao data,
                        ' and the RPS is marked cancelled.
                        Case Enumeradores.Servicos.CancelarNfse

                            Dim DataCancelamento As Date = Nothing
                            ' Falls back to the current time when DataHoraCancelamento is missing
                            ' or cannot be parsed.
                            DataCancelamento = If(Date.TryParse(retornarCampoXml(dsXML, "Confirmacao", 0, "DataHoraCancelamento", False), DataCancelamento), DataCancelamento, Now)

                            If Not DadoFinal.Columns.Contains("NumeroNFSe") Then DadoFinal.Columns.Add("NumeroNFSe")
                            If Not DadoFinal.Columns.Contains("NumeroRPS") Then DadoFinal.Columns.Add("NumeroRPS")
                            If Not DadoFinal.Columns.Contains("NumeroLote") Then DadoFinal.Columns.Add("NumeroLote")
                            If Not DadoFinal.Columns.Contains("Status") Then DadoFinal.Columns.Add("Status")
                            If Not DadoFinal.Columns.Contains("DataHoraCancelamento") Then DadoFinal.Columns.Add("DataHoraCancelamento")

                            Dim row = DadoFinal.NewRow
                            ' The NFS-e number comes from the response, while the RPS number is
                            ' the caller's numeroRps.
                            row("NumeroNFSe") = retornarCampoXml(dsXML, "IdentificacaoNfse", 0, "Numero", False)
                            row("NumeroRPS") = numeroRps
                            row("NumeroLote") = vNUMEROLOTE
                            row("Status") = "Sucesso"
                            row("DataCancelamento") = DataCancelamento.ToString("dd/MM/yyyy HH:mm:ss")

                            DadoFinal.Rows.Add(row)

                            'Atualiza RPS
                            AtualizarRpsCancelado(DataCancelamento, numeroRps, row("NumeroNFSe"), "", "")

                        ' The response can hold a cancellation part and two InfNfse entries. Index
                        ' 0 is read as the replaced NFS-e and index 1 as the replacing one, and
                        ' Valores, TomadorServico and IdentificacaoRps are read at the same
                        ' indexes.
                        Case Enumeradores.Servicos.SubstituirNfse ' substituir 

                            'cancelar nota substituída
                            If (dsXML.Tables.Contains("CancelarNfseResposta")) Then ' cancelar nota
                                If Not DadoFinal.Columns.Contains("NumeroLote") Then DadoFinal.Columns.Add("NumeroLote", GetType(String))
                                If Not DadoFinal.Columns.Contains("NumeroRPS") Then DadoFinal.Columns.Add("NumeroRPS", GetType(String))
                                If Not DadoFinal.Columns.Contains("NumeroNFSe") Then DadoFinal.Columns.Add("NumeroNFSe", GetType(String))
                                If Not DadoFinal.Columns.Contains("DataHoraCancelamento") Then DadoFinal.Columns.Add("DataHoraCancelamento", GetType(String))

                                Dim sucesso = retornarCampoXml(dsXML, "CancelarNfseResposta", 0, "Sucesso", False)
                                ' The cancellation time is the DataHora text with "T" replaced by
                                ' a space, and it is passed to AtualizarRpsCancelado as that text.
                                Dim dataRecebimento = retornarCampoXml(dsXML, "CancelarNfseResposta", 0, "DataHora", False).Replace("T", " ")

                                Dim row2 As DataRow = DadoFinal.NewRow
                                row2("NumeroLote") = vNUMEROLOTE
                                row2("NumeroRPS") = numeroRps
                                row2("NumeroNFSe") = numeroNFse
                                row2("DataHoraCancelamento") = dataRecebimento

                                DadoFinal.Rows.Add(row2)

                                'Cancelando nota substituída do RPS
                                AtualizarRpsCancelado(dataRecebimento, numeroRps, numeroNFse, "", "")
                            End If

                            'protocolo
                            If Not DadoFinal.Columns.Contains("Numero Lote") Then DadoFinal.Columns.Add("Numero Lote", GetType(String))
                            If Not DadoFinal.Columns.Contains("NFS-e Substituída") Then DadoFinal.Columns.Add("NFS-e Substituída", GetType(String))
                            If Not DadoFinal.Columns.Contains("Emissão NFS-e Substituída") Then DadoFinal.Columns.Add("Emissão NFS-e Substituída", GetType(String))
                            If Not DadoFinal.Columns.Contains("Valor Nota Substituída") Then DadoFinal.Columns.Add("Valor Nota Substituída", GetType(String))
                            If Not DadoFinal.Columns.Contains("NFS-e Substituidora") Then DadoFinal.Columns.Add("NFS-e Substituidora", GetType(String))
                            If Not DadoFinal.Columns.Contains("Emissão NFS-e Substituidora") Then DadoFinal.Columns.Add("Emissão NFS-e Substituidora", GetType(String))
                            If Not DadoFinal.Columns.Contains("Valor Nota Substituidora") Then DadoFinal.Columns.Add("Valor Nota Substituidora", GetType(String))
                            If Not DadoFinal.Columns.Contains("Autenticidade Substituidora") Then DadoFinal.Columns.Add("Autenticidade Substituidora", GetType(String))
                            If Not DadoFinal.Columns.Contains("Numero RPS") Then DadoFinal.Columns.Add("Numero RPS", GetType(String))
                            If Not DadoFinal.Columns.Contains("Tomador") Then DadoFinal.Columns.Add("Tomador", GetType(String))
                            If Not DadoFinal.Columns.Contains("Valor ISS") Then DadoFinal.Columns.Add("Valor ISS", GetType(String))
                            If Not DadoFinal.Columns.Contains("URL NFS-e") Then DadoFinal.Columns.Add("URL NFS-e", GetType(String))

                            Dim NumeroNFS_e_S As String = retornarCampoXml(dsXML, "InfNfse", 0, "Numero", False)
                            Dim DataEmissaoNFSeS As String = retornarCampoXml(dsXML, "InfNfse", 0, "DataEmissao", False)
                            Dim ValorNotaSubstituida As String = retornarCampoXml(dsXML, "Valores", 0, "ValorServicos", False)

                            Dim NumeroNFS_e_Sr As String = retornarCampoXml(dsXML, "InfNfse", 1, "Numero", False)
                            Dim DataEmissaoNFSeSr As String = retornarCampoXml(dsXML, "InfNfse", 1, "DataEmissao", False)
                            Dim ValorNotaSubstituidora As String = retornarCampoXml(dsXML, "Valores", 1, "ValorServicos", False)

                            Dim AutenticidadeSubstituidora As String = retornarCampoXml(dsXML, "InfNfse", 1, "CodigoVerificacao", False)
                            Dim TomadorServico As String = retornarCampoXml(dsXML, "TomadorServico", 1, "RazaoSocial", False)
                            Dim ValorISS As String = retornarCampoXml(dsXML, "Valores", 1, "ValorIss", False)
                            Dim numeroRpsSubstituidora = retornarCampoXml(dsXML, "IdentificacaoRps", 1, "Numero", False)

                            Dim row As DataRow = DadoFinal.NewRow
                            row("Numero Lote") = vNUMEROLOTE
                            row("NFS-e Substituída") = NumeroNFS_e_S
                            row("Emissão NFS-e Substituída") = DataEmissaoNFSeS
                            row("Valor Nota Substituída") = ValorNotaSubstituida

                            row("NFS-e Substituidora") = NumeroNFS_e_Sr
                            row("Emissão NFS-e Substituidora") = DataEmissaoNFSeSr
                            row("Valor Nota Substituidora") = ValorNotaSubstituidora

                            row("Autenticidade Substituidora") = AutenticidadeSubstituidora
                            row("Numero RPS") = numeroRpsSubstituidora
                            row("Tomador") = TomadorServico
                            row("Valor ISS") = ValorISS

                            '[02-01-2024] grava a url da nota no banco
                            row("URL NFS-e") = dadosConfigurador.UrlAutenticidade.Replace("{CNPJ}", dadosEmpresa.CNPJ).Replace("{NFSE}", NumeroNFS_e_Sr).Replace("{CV}", AutenticidadeSubstituidora)

                            DadoFinal.Rows.Add(row)

                            ' Looks up the lot of the active RPS (status 'A') that held the
                            ' replaced NFS-e. Single quotes in the series and number are doubled
                            ' so they stay inside the SQL literals.
                            Dim NumeroLote As String = pesquisa("NumeroLote",
                                "RPS",
                                $"CodEmpresa={vCODEMPRESA} AND SerieRPS='{Replace(vSERIE, "'", "''")}' AND StatusRps='A' AND NumeroNFSe='{Replace(NumeroNFS_e_S, "'", "''")}'")

                            'Alterado em 21/03/2023
                            'Update EnviosLoteRPS

                            Using Comando As New SqlClient.SqlCommand

                                ' One command runs two statements. The first sets a message on the
                                ' lot's "NFS-e Gerada" row; the second records the replacing NFS-e
                                ' number in NFSeSubstituta of the replaced RPS. Both statements
                                ' share the lot and company parameters.
                                Comando.CommandText = "UPDATE EnviosLoteRPS " &
                                                      "SET MensagemErro=@MensagemErro " &
                                                      "WHERE NumeroLote=@NumeroLote " &
                                                      "AND CodEmpresa=@CodEmpresa " &
                                                      "AND Status=@Status; " &
                                                      "UPDATE RPS " &
                                                      "SET NFSeSubstituta=@NfseSubstituta " &
                                                      "WHERE NumeroLote=@NumeroLote " &
                                                      "AND CodEmpresa=@CodEmpresa " &
                                                      "AND SerieRPS=@SerieRPS " &
                                                      "AND StatusRps=@StatusRps " &
                                                      "AND NumeroNFSe=@NumeroNfse;"

                                Comando.Connection = strConn1
                                Comando.Parameters.AddWithValue("@MensagemErro", "Existe(m) NFS-e(s) Substituída(s) neste lote.")
                                Comando.Parameters.AddWithValue("@NumeroLote", NumeroLote)
                                ' Val turns the global company code into a number for the
                                ' parameter.
                                Comando.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                                Comando.Parameters.AddWithValue("@SerieRPS", vSERIE)
                                Comando.Parameters.AddWithValue("@Status", "NFS-e Gerada")
                                Comando.Parameters.AddWithValue("@NfseSubstituta", NumeroNFS_e_Sr)
                                Comando.Parameters.AddWithValue("@StatusRps", "A")
                                Comando.Parameters.AddWithValue("@NumeroNfse", NumeroNFS_e_S)
                                Comando.ExecuteNonQuery()

                            End Using

                            'Update RPS
                            Dim dataEmissao As Date = Date.Now
                            Date.TryParse(row("Emissão NFS-e Substituidora"), dataEmissao)

                            ' Here the competence uses "MM-yyyy", while the other success branch
                            ' stores "MM/yyyy".
                            Dim competencia As String = dataEmissao.ToString("MM-yyyy")

                            ' The replacing NFS-e data is written to the RPS identified by the
                            ' replacing RPS number and the global series.
                            UPDATE_RPS(row("NFS-e Substituidora"), row("Autenticidade Substituidora"), row("URL NFS-e"), dataEmissao, competencia, row("Numero RPS"), vSERIE)

                            ' The current lot is updated with the replacing emission date text and
                            ' a message naming the replaced NFS-e.
                            UPDATE_EnviosLoteRps(vNUMEROLOTE, DataEmissaoNFSeSr, "", "NFS-e Gerada", $"NFS-e Substituída: {NumeroNFS_e_S}", False)

                    End Select

                End If

            End Using


        Catch ex As Exception
            ' Errors are only shown, not rethrown, so callers receive the table in whatever state
            ' it reached.
            MsgBox(GetExceptionInfo(ex, "ProcessarResposta Udigital"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return DadoFinal

    End Function

End Class
End Namespace
