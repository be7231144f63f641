' Builds request XML files for a municipal NFS-e web service in the ABRASF 2.04 layout under GISS
' namespaces, sends them in a SOAP envelope, and hands the saved replies to the shared ABRASF
' parser. Each builder gets a path from RetornaPathPorServico and stores it in the shared
' PATH_LocalSistema. It then writes the XML to a temp path from CriaPathTemp and returns that temp
' path. TransmitirServicos takes the path of a signed request file. It reads PATH_LocalSistema as
' the last builder left it and then replaces it with the response path, so a builder has to run
' before each transmission. Company data, configuration and batch numbers come from shared globals
' such as dadosEmpresa, dadosConfigurador and vNUMEROLOTE rather than from parameters.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.NotaFiscal
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
''' <summary>
''' Every member is Shared and the class has no fields; state moves through variables declared
''' outside it, such as PATH_LocalSistema, PATHTEMP_Resposta, dadosEmpresa and dadosConfigurador.
''' </summary>
Public Class GissOnline

    ''' <summary>
    ''' Gera o xml de envio para o webservice da prefeitura
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
        ' Writes one lote file per note, all at the same temp path, and hands each one to
        ' GravarXmlRps; the path returned points at the file written for the last note. It also
        ' sets the shared PATH_LocalSistema, which TransmitirServicos reads afterwards.
        Dim path As String = String.Empty
        ' The lote number, first and last note and series come from the globals vNUMEROLOTE,
        ' vNOTAi, vNOTAf and vSERIE, not from listaNotas, so they must be set before the call.
        PATH_LocalSistema = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA)

        path = CriaPathTemp(PATH_LocalSistema, Enumeradores.Servicos.EnviarLoteRps)

        ' Removes a file left from an earlier run, so that when listaNotas is empty and nothing is
        ' written, no old lote remains at the returned path.
        If File.Exists(path) Then
            File.Delete(path)
        End If

        Try
            ' Each note gets its own one-item list, so MontarXml recreates the file at path on
            ' every pass and GravarXmlRps has to run right after it, before the next note
            ' overwrites the file. With three notes the file is written and handed over three
            ' times, and only the third note is left in it at the end.
            listaNotas.ForEach(Sub(x)
                                   MontarXml(New List(Of NotaDados) From {x}, path)
                                   GravarXmlRps(path, CInt(dadosEmpresa.CodEmpresa), vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                               End Sub)
        Catch ex As Exception
            ' A failure on any note stops the loop, ends the SQL transaction and shows the error.
            ' The path is still returned, so the caller receives it even when the file is missing
            ' or holds an earlier note.
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml GissOnline"), MsgBoxStyle.Information, "Atenção")
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Writes an EnviarLoteRpsEnvio document for the given notes to path. The nesting is
    ''' EnviarLoteRpsEnvio, LoteRps, ListaRps, Rps, InfDeclaracaoPrestacaoServico, with the inner
    ''' Rps, Servico, Prestador and TomadorServico blocks in that order. Each WriteStartElement
    ''' needs its WriteEndElement in matching order, or later elements land under the wrong parent.
    ''' Any error is rethrown as a plain Exception.
    ''' </summary>
    Private Shared Sub MontarXml(ByVal listaNotas As List(Of NotaDados), ByVal path As String)
        Dim writer As XmlTextWriter = Nothing
        Try
            ' XmlTextWriter given a file path creates the file, or truncates an existing one, and
            ' writes UTF-8.
            writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
            Using writer
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("EnviarLoteRpsEnvio")
                    ' Writing xmlns as an ordinary attribute sets the default namespace for the
                    ' root and its unprefixed children.
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/enviar-lote-rps-envio-v2_04.xsd")
                    .WriteStartElement("LoteRps")
                    ' The lote Id puts the lote number between "Id" and "LOTE": lote 15 gives
                    ' "Id15LOTE".
                    .WriteAttributeString("Id", $"Id{ vNUMEROLOTE }LOTE")
                    .WriteAttributeString("versao", "2.04")
                    ' The overload with a namespace argument puts NumeroLote in the tipos
                    ' namespace, which the writer declares on that element itself.
                    .WriteElementString("NumeroLote", "http://www.giss.com.br/tipos-v2_04.xsd", vNUMEROLOTE)
                    .WriteStartElement("Prestador")
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/tipos-v2_04.xsd")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()
                    ' Counts the list passed in; coming from GerarXml that is always one note.
                    .WriteElementString("QuantidadeRps", "http://www.giss.com.br/tipos-v2_04.xsd", listaNotas.Count.ToString)
                    .WriteStartElement("ListaRps")
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/tipos-v2_04.xsd")

                    For Each item In listaNotas
                        .WriteStartElement("Rps")
                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        ' The declaration Id joins number and series: RPS 120 with series A1 gives
                        ' "Id120A1". The inner Rps below uses only the number, giving "Id120".
                        .WriteAttributeString("Id", $"Id{ item.NumeroRps }{ item.SerieRps }")

                        .WriteStartElement("Rps")
                        .WriteAttributeString("Id", $"Id{ item.NumeroRps }")

                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", item.NumeroRps)
                        .WriteElementString("Serie", item.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()
                        ' DataEmissao and Competencia both come from the issue date as yyyy-MM-dd.
                        ' CDate throws on a value it cannot read, and that error goes through the
                        ' Catch below.
                        .WriteElementString("DataEmissao", CDate(item.DataEmissao).ToString("yyyy-MM-dd"))
                        ' The integer 1 is converted implicitly to the text "1"; this builder
                        ' sends every RPS with status normal.
                        .WriteElementString("Status", 1) '1 – Normal' 2 – Cancelado
                        .WriteEndElement()
                        .WriteElementString("Competencia", CDate(item.DataEmissao).ToString("yyyy-MM-dd"))

                        .WriteStartElement("Servico")
                        .WriteStartElement("Valores")
                        ' F2 with the invariant culture always gives two decimals and a point
                        ' separator, whatever the machine locale: 1234.5 becomes "1234.50".
                        .WriteElementString("ValorServicos", item.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducoes", "0.00")
                        ' Each federal tax is sent only when its Deduz flag is set; otherwise
                        ' "0.00" goes out even if the note has a value. ValorPIS 12.3 with
                        ' DeduzPIS False is sent as "0.00".
                        .WriteElementString("ValorPis", If(item.DeduzPIS, item.ValorPIS, 0D).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCofins", If(item.DeduzCOFINS, item.ValorCOFINS, 0D).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorInss", If(item.DeduzINSS, item.ValorINSS, 0D).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIr", If(item.DeduzIR, item.ValorIR, 0D).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorCsll", If(item.DeduzCSLL, item.ValorCSLL, 0D).ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("OutrasRetencoes", item.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))

                        ' ValorIss is left out entirely for companies in the Simples Nacional; the
                        ' "0.00" pattern produces the same text as F2.
                        If Not dadosEmpresa.OptanteSimples Then
                            .WriteElementString("ValorIss", item.ValorISS.ToString("0.00", CultureInfo.InvariantCulture))
                        End If

                        ' Four decimals: 2 becomes "2.0000" and 0.05 becomes "0.0500".
                        .WriteElementString("Aliquota", item.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                        .WriteElementString("DescontoIncondicionado", "0.00")
                        .WriteElementString("DescontoCondicionado", "0.00")
                        .WriteEndElement()
                        ' IssRetido is 1 when ISS is withheld and 2 otherwise. ResponsavelRetencao
                        ' is written only in the withheld case.
                        .WriteElementString("IssRetido", If(item.DeduzISS, 1, 2)) '1 – Sim / 2 – Não
                        If item.DeduzISS Then
                            .WriteElementString("ResponsavelRetencao", "1") '1 – Tomador / 2 – Intermediario
                        End If
                        ' Inserts a dot after the first two characters, so "0107" becomes "01.07"
                        ' and "1401" becomes "14.01". A code shorter than two characters makes
                        ' Insert throw.
                        .WriteElementString("ItemListaServico", item.ItemListaServico.Insert(2, "."))

                        If Not String.IsNullOrWhiteSpace(item.CodigoTributacaoMunicipio) Then
                            .WriteElementString("CodigoTributacaoMunicipio", item.CodigoTributacaoMunicipio)
                        End If

                        ' Left cuts the text to at most 2000 characters; shorter text passes
                        ' unchanged.
                        .WriteElementString("Discriminacao", Left(RetornaTextoNota(item,, True), 2000))
                        ' The service location is the prestação IBGE code when it is filled, and
                        ' otherwise the client's general IBGE code.
                        .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(item.IbgePrestacaoServico), item.IbgePrestacaoServico, item.IbgeClienteDadosGerais))
                        .WriteElementString("CodigoPais", "0076")
                        .WriteElementString("ExigibilidadeISS", item.ClienteNaturezaOperacao)
                        ' MunicipioIncidencia is sent only for ClienteNaturezaOperacao "1", "6" or
                        ' "7". It uses IbgeIncidenciaIss when filled and otherwise IbgeNotaFiscal.
                        ' A value such as "3" leaves the element out. The same value is sent above
                        ' as ExigibilidadeISS.
                        If {"1", "6", "7"}.Contains(item.ClienteNaturezaOperacao) Then
                            Dim ibgeMunicipioIncidencia As String = If(Not String.IsNullOrWhiteSpace(item.IbgeIncidenciaIss), item.IbgeIncidenciaIss, item.IbgeNotaFiscal)
                            .WriteElementString("MunicipioIncidencia", ibgeMunicipioIncidencia)
                        End If
                        .WriteEndElement()
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement()

                        .WriteStartElement("TomadorServico")
                        .WriteStartElement("IdentificacaoTomador")
                        .WriteStartElement("CpfCnpj")
                        ' CnpjCpf carries a type marker inside the text. A value containing "Cnpj"
                        ' produces a Cnpj element and anything else a Cpf element, and both
                        ' markers are removed from the content. "Cnpj" followed by digits
                        ' therefore sends only the digits.
                        .WriteElementString(If(item.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), item.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteEndElement()

                        If Not String.IsNullOrWhiteSpace(item.ClienteInscricaoMunicipal) Then
                            .WriteElementString("InscricaoMunicipal", item.ClienteInscricaoMunicipal)
                        End If

                        ' Written only when EnviarIE is on and something other than "ISENTO"
                        ' remains. "ISENTO" alone or a blank value is skipped; any other value is
                        ' sent as stored, cut to 30 characters. A Nothing value throws at Replace.
                        If dadosConfigurador.EnviarIE AndAlso Not String.IsNullOrWhiteSpace(item.ClienteInscricaoEstadual.Replace("ISENTO", "")) Then .WriteElementString("InscricaoEstadual", Left(item.ClienteInscricaoEstadual, 30))
                        .WriteEndElement()

                        ' Truncation to 150 characters runs before removerCaracteresEspeciais, so
                        ' the limit applies to the text before cleaning; the address fields below
                        ' follow the same order.
                        .WriteElementString("RazaoSocial", removerCaracteresEspeciais(Left(item.ClienteRazao, 150)))

                        .WriteStartElement("Endereco")

                        .WriteElementString("Endereco", removerCaracteresEspeciais(Left(item.Endereco, 125)))
                        ' The street number is written in every FormaEnvioNumeroEndereco mode
                        ' except NaoEnviar, cut to 10 characters.
                        If Not dadosConfigurador.FormaEnvioNumeroEndereco = Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("Numero", Left(item.EnderecoNumero.ToString(), 10))
                        End If

                        If Not String.IsNullOrWhiteSpace(item.ComplementoEndereco) Then .WriteElementString("Complemento", removerCaracteresEspeciais(Left(item.ComplementoEndereco, 60)))

                        .WriteElementString("Bairro", removerCaracteresEspeciais(Left(item.Bairro, 60)))

                        ' The address uses IbgeNotaFiscal, which need not match the
                        ' CodigoMunicipio chosen in Servico.
                        .WriteElementString("CodigoMunicipio", item.IbgeNotaFiscal)
                        .WriteElementString("Uf", item.Estado)
                        .WriteElementString("Cep", item.Cep)
                        .WriteEndElement()

                        ' Contato is opened only when there is a phone or an e-mail, so it is
                        ' never written empty.
                        If Not String.IsNullOrWhiteSpace(item.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(item.ClienteEmailNotaDigital) Then
                            .WriteStartElement("Contato")
                            If Not String.IsNullOrWhiteSpace(item.ClienteTelefone) Then .WriteElementString("Telefone", item.ClienteTelefone)
                            If Not String.IsNullOrWhiteSpace(item.ClienteEmailNotaDigital) Then
                                .WriteElementString("Email", Left(item.ClienteEmailNotaDigital.Split(CChar(";")).First(), 80))
                            End If
                            .WriteEndElement()
                        End If

                        .WriteEndElement()

                        ' ConstrucaoCivil needs both Art and CodigoObra. And evaluates both tests,
                        ' and IsNullOrWhiteSpace accepts Nothing, so either value being Nothing
                        ' just skips the block.
                        If Not String.IsNullOrWhiteSpace(item.Art) And Not String.IsNullOrWhiteSpace(item.CodigoObra) Then
                            .WriteStartElement("ConstrucaoCivil")
                            .WriteElementString("CodigoObra", item.CodigoObra)
                            .WriteElementString("Art", item.Art)
                            .WriteEndElement()
                        End If

                        ' RegimeEspecialTributacao is left out when the setting is empty or "0".
                        If Not String.IsNullOrEmpty(dadosConfigurador.RegimeTributacao) AndAlso dadosConfigurador.RegimeTributacao <> "0" Then
                            .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao.ToString)
                        End If
                        ' Each flag maps to 1 for yes and 2 for no, as in IssRetido.
                        .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, 1, 2))
                        .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, 1, 2))

                        ' Closes InfDeclaracaoPrestacaoServico and then the outer Rps of this
                        ' note.
                        .WriteEndElement()
                        .WriteEndElement()
                    Next

                    .WriteEndElement() ' Fim lista RPS
                    .WriteEndElement() ' Fim LoteRps
                    .WriteEndElement() ' Fim EnviarLoteRpsEnvio
                    .WriteEndDocument()
                End With
            End Using
        Catch ex As Exception

            ' The rethrown text keeps only the message and source, not the inner exception or
            ' stack trace; GerarXml catches it and shows it.
            Throw New Exception($"{vbCrLf}Function: GerarXmlEnvioLoteRpsV200.{vbCrLf}Message: {ex.Message}{vbCrLf}Source: {ex.Source}")

        Finally
            If writer IsNot Nothing Then writer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Gera xml para consultar situação lote
    ''' </summary>
    ''' <param name="numeroLote"></param>
    ''' <param name="protocolo"></param>
    ''' <returns></returns>
    Public Shared Function ConsultarLoteRps(ByVal numeroLote As String, protocolo As String, ByVal codEmpresa As Integer) As String
        ' Writes a ConsultarLoteRpsEnvio request asking for the status of a lote by protocolo and
        ' returns its temp path. numeroLote only shapes the stored path, and PATH_LocalSistema is
        ' overwritten for the next TransmitirServicos call.
        PATH_LocalSistema = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, String.Empty, String.Empty, vSERIE, codEmpresa)
        Dim path As String = CriaPathTemp(PATH_LocalSistema, Enumeradores.Servicos.ConsultarLoteRps)
        Dim writer As XmlTextWriter = Nothing

        Try
            writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
            Using writer
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarLoteRpsEnvio")
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/consultar-lote-rps-envio-v2_04.xsd")
                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    ' The tipos namespace is declared on CpfCnpj, and InscricaoMunicipal gets it
                    ' through the namespaced overload, so Prestador itself stays in the envio
                    ' namespace.
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/tipos-v2_04.xsd")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", "http://www.giss.com.br/tipos-v2_04.xsd", dadosEmpresa.IM)
                    .WriteEndElement()
                    ' Protocolo stays in the root namespace.
                    .WriteElementString("Protocolo", protocolo)
                    .WriteEndElement()
                    .WriteEndDocument()
                End With
            End Using
        Catch ex As Exception
            ' Failures such as an unwritable path reach the caller as a plain Exception; unlike
            ' GerarXml, no message box is shown here.
            Throw New Exception($"{vbCrLf}Function: GerarXmlConsultaLoteRpsV200.{vbCrLf}Message: {ex.Message}{vbCrLf}Source: {ex.Source}")
        Finally
            If writer IsNot Nothing Then writer.Close()
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Gera xml para consultar nota por RPS
    ''' </summary>
    ''' <param name="numeroLote"></param>
    ''' <param name="numeroRps"></param>
    ''' <param name="serieRps"></param>
    ''' <param name="codEmpresa"></param>
    ''' <returns></returns>
    Public Shared Function ConsultarNfsePorRps(ByVal numeroLote As String, ByVal numeroRps As String, ByVal serieRps As String, ByVal codEmpresa As Integer) As String
        ' The same RPS number is passed as both the first and the last note, so the stored path
        ' refers to exactly one RPS.
        PATH_LocalSistema = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, numeroRps, serieRps, codEmpresa)
        Dim path As String = CriaPathTemp(PATH_LocalSistema, Enumeradores.Servicos.ConsultarNfsePorRps)
        Dim writer As XmlTextWriter = Nothing

        Try
            writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
            Using writer
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("ConsultarNfseRpsEnvio")
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/consultar-nfse-rps-envio-v2_04.xsd")
                    ' Number and series come from the parameters, while Tipo is taken from the
                    ' configuration, as in the lote.
                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", "http://www.giss.com.br/tipos-v2_04.xsd", numeroRps)
                    .WriteElementString("Serie", "http://www.giss.com.br/tipos-v2_04.xsd", serieRps)
                    .WriteElementString("Tipo", "http://www.giss.com.br/tipos-v2_04.xsd", dadosConfigurador.TipoRps)
                    .WriteEndElement()
                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/tipos-v2_04.xsd")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", "http://www.giss.com.br/tipos-v2_04.xsd", dadosEmpresa.IM)
                    .WriteEndElement()
                    ' Closes the root after Prestador.
                    .WriteEndElement()
                    .WriteEndDocument()
                End With
            End Using
        Catch ex As Exception
            Throw New Exception($"{vbCrLf}Function: GerarXmlConsultaNfsePorRpsV200.{vbCrLf}Message: {ex.Message}{vbCrLf}Source: {ex.Source}")
        Finally
            If writer IsNot Nothing Then writer.Close()
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Gera XML de cancelamento de nota
    ''' </summary>
    ''' <param name="numeroNfse">Número da nota gerada pela prefeitura que será cancelada</param>
    ''' <param name="codCancelamento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CancelarNfse(ByVal codEmpresa As String, ByVal numeroNfse As String, ByVal codCancelamento As String) As String
        ' The path uses the lote and note globals plus numeroNfse. codEmpresa is a String here,
        ' while the other builders take an Integer.
        PATH_LocalSistema = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, codEmpresa, numeroNfse)
        Dim path As String = CriaPathTemp(PATH_LocalSistema, Enumeradores.Servicos.CancelarNfse)
        Dim writer As XmlTextWriter = Nothing
        Try
            writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
            Using writer
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("CancelarNfseEnvio")
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/cancelar-nfse-envio-v2_04.xsd")
                    .WriteStartElement("Pedido")
                    .WriteStartElement("InfPedidoCancelamento")
                    ' The Id is "Id" followed by the NFS-e number: "123" gives "Id123".
                    .WriteAttributeString("Id", "Id" + numeroNfse)
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/tipos-v2_04.xsd")
                    .WriteStartElement("IdentificacaoNfse")
                    .WriteElementString("Numero", numeroNfse)
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    ' CodigoMunicipio is the company's own IBGE code, not the client's.
                    .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                    .WriteEndElement()
                    ' codCancelamento is written as given, without any check.
                    .WriteElementString("CodigoCancelamento", codCancelamento)
                    .WriteEndElement()
                    ' Closes Pedido; WriteEndDocument then closes the root and any other element
                    ' still open.
                    .WriteEndElement()
                    .WriteEndDocument()
                End With
            End Using
        Catch ex As Exception
            Throw New Exception($"{vbCrLf}Function: GerarXmlCancelamentoNfseV200.{vbCrLf}Message: {ex.Message}{vbCrLf}Source: {ex.Source}")
        Finally
            If writer IsNot Nothing Then writer.Close()
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Gera XML de substituição
    ''' </summary>
    ''' <param name="listaNotas"></param>
    ''' <param name="numeroNfse"></param>
    ''' <param name="motivoCancelamento"></param>
    ''' <param name="rpsSubstituido"></param>
    ''' <param name="rpsSubstituto"></param>
    ''' <param name="serieRps"></param>
    ''' <param name="codEmpresa"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SubstituirNfse(ByVal listaNotas As List(Of NotaDados), ByVal numeroNfse As String, ByVal motivoCancelamento As String, ByVal rpsSubstituido As String, ByVal rpsSubstituto As String, ByVal serieRps As String, ByVal codEmpresa As Integer) As String
        ' Writes a SubstituirNfseEnvio request: a cancellation of numeroNfse followed by a
        ' replacement RPS built from listaNotas. Only the first note is used. An empty list throws
        ' at Item(0) and comes out as the wrapped Exception. The substituted and replacing RPS
        ' numbers only shape the stored path, with an empty lote.
        PATH_LocalSistema = RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, String.Empty, rpsSubstituido, rpsSubstituto, serieRps, codEmpresa)
        Dim path As String = CriaPathTemp(PATH_LocalSistema, Enumeradores.Servicos.SubstituirNfse)
        Dim writer As XmlTextWriter = Nothing
        Try
            writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
            Using writer
                With writer
                    .Formatting = Formatting.Indented
                    .WriteStartDocument()
                    .WriteStartElement("SubstituirNfseEnvio")
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/gerar-nfse-resposta-v2_04.xsd")

                    .WriteStartElement("SubstituicaoNfse")
                    ' With numeroNfse "55" the outer Id is "IdSub55" and the cancellation inside
                    ' gets "IdCanc55", so the two parts carry different Ids.
                    .WriteAttributeString("Id", $"IdSub{ numeroNfse }")

                    .WriteStartElement("Pedido")
                    .WriteStartElement("InfPedidoCancelamento")
                    .WriteAttributeString("Id", $"IdCanc{ numeroNfse }")
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/tipos-v2_04.xsd")

                    .WriteStartElement("IdentificacaoNfse")
                    .WriteElementString("Numero", numeroNfse)
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                    .WriteEndElement()
                    ' motivoCancelamento fills the same CodigoCancelamento element that
                    ' CancelarNfse fills from codCancelamento.
                    .WriteElementString("CodigoCancelamento", motivoCancelamento)

                    ' Closes InfPedidoCancelamento and Pedido, returning to SubstituicaoNfse
                    ' before the Rps block.
                    .WriteEndElement()
                    .WriteEndElement()

                    Dim NotaFiscalDados As New NotaDados
                    NotaFiscalDados = listaNotas.Item(0)

                    .WriteStartElement("Rps")

                    .WriteStartElement("InfDeclaracaoPrestacaoServico")
                    .WriteAttributeString("Id", $"Id{ NotaFiscalDados.NumeroRps }{ NotaFiscalDados.SerieRps }")
                    ' The tipos namespace is declared on InfDeclaracaoPrestacaoServico itself,
                    ' since there is no ListaRps parent here to carry it.
                    .WriteAttributeString("xmlns", "http://www.giss.com.br/tipos-v2_04.xsd")

                    .WriteStartElement("Rps")
                    .WriteAttributeString("Id", $"Id{ NotaFiscalDados.NumeroRps }")

                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", NotaFiscalDados.NumeroRps)
                    .WriteElementString("Serie", NotaFiscalDados.SerieRps)
                    .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    .WriteEndElement()
                    .WriteElementString("DataEmissao", CDate(NotaFiscalDados.DataEmissao).ToString("yyyy-MM-dd"))
                    .WriteElementString("Status", 1) '1 – Normal ' 2 – Cancelado
                    .WriteEndElement()
                    .WriteElementString("Competencia", CDate(NotaFiscalDados.DataEmissao).ToString("yyyy-MM-dd"))

                    .WriteStartElement("Servico")
                    .WriteStartElement("Valores")
                    .WriteElementString("ValorServicos", NotaFiscalDados.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorDeducoes", "0.00")
                    .WriteElementString("ValorPis", If(NotaFiscalDados.DeduzPIS, NotaFiscalDados.ValorPIS, 0D).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorCofins", If(NotaFiscalDados.DeduzCOFINS, NotaFiscalDados.ValorCOFINS, 0D).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorInss", If(NotaFiscalDados.DeduzINSS, NotaFiscalDados.ValorINSS, 0D).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorIr", If(NotaFiscalDados.DeduzIR, NotaFiscalDados.ValorIR, 0D).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("ValorCsll", If(NotaFiscalDados.DeduzCSLL, NotaFiscalDados.ValorCSLL, 0D).ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("OutrasRetencoes", NotaFiscalDados.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                    ' ValorIss is written in every case here, Simples Nacional included, whereas
                    ' MontarXml omits it for those companies.
                    .WriteElementString("ValorIss", NotaFiscalDados.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("Aliquota", NotaFiscalDados.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                    .WriteElementString("DescontoIncondicionado", "0.00")
                    .WriteElementString("DescontoCondicionado", "0.00")

                    .WriteEndElement()

                    .WriteElementString("IssRetido", If(NotaFiscalDados.DeduzISS, 1, 2)) '1 – Sim / 2 – Não
                    If NotaFiscalDados.DeduzISS Then
                        .WriteElementString("ResponsavelRetencao", "1") '1 – Tomador / 2 – Intermediario
                    End If
                    .WriteElementString("ItemListaServico", NotaFiscalDados.ItemListaServico.Insert(2, "."))

                    If Not String.IsNullOrWhiteSpace(NotaFiscalDados.CodigoTributacaoMunicipio) Then
                        .WriteElementString("CodigoTributacaoMunicipio", NotaFiscalDados.CodigoTributacaoMunicipio)
                    End If

                    ' RetornaTextoNota is called without the third argument that MontarXml passes
                    ' as True.
                    .WriteElementString("Discriminacao", Left(RetornaTextoNota(NotaFiscalDados), 2000))
                    ' CodigoMunicipio is always the client's general IBGE code here, with no
                    ' prestação code tried first.
                    .WriteElementString("CodigoMunicipio", NotaFiscalDados.IbgeClienteDadosGerais)
                    .WriteElementString("CodigoPais", "0076")
                    .WriteElementString("ExigibilidadeISS", NotaFiscalDados.ClienteNaturezaOperacao)

                    If {"1", "6", "7"}.Contains(NotaFiscalDados.ClienteNaturezaOperacao) Then
                        Dim ibgeMunicipioIncidencia As String = If(Not String.IsNullOrWhiteSpace(NotaFiscalDados.IbgeIncidenciaIss), NotaFiscalDados.IbgeIncidenciaIss, NotaFiscalDados.IbgeNotaFiscal)
                        .WriteElementString("MunicipioIncidencia", ibgeMunicipioIncidencia)
                    End If

                    .WriteEndElement()

                    .WriteStartElement("Prestador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                    .WriteEndElement()
                    .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                    .WriteEndElement()

                    ' The taker block is named Tomador here, whereas MontarXml writes
                    ' TomadorServico.
                    .WriteStartElement("Tomador")
                    .WriteStartElement("IdentificacaoTomador")
                    .WriteStartElement("CpfCnpj")
                    .WriteElementString(If(NotaFiscalDados.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), NotaFiscalDados.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    .WriteEndElement()

                    If Not String.IsNullOrWhiteSpace(NotaFiscalDados.ClienteInscricaoMunicipal) Then
                        .WriteElementString("InscricaoMunicipal", NotaFiscalDados.ClienteInscricaoMunicipal)
                    End If

                    If dadosConfigurador.EnviarIE AndAlso Not String.IsNullOrWhiteSpace(NotaFiscalDados.ClienteInscricaoEstadual.Replace("ISENTO", "")) Then .WriteElementString("InscricaoEstadual", Left(NotaFiscalDados.ClienteInscricaoEstadual, 30))
                    .WriteEndElement()

                    .WriteElementString("RazaoSocial", removerCaracteresEspeciais(Left(NotaFiscalDados.ClienteRazao, 150)))

                    .WriteStartElement("Endereco")

                    .WriteElementString("Endereco", removerCaracteresEspeciais(Left(NotaFiscalDados.Endereco, 125)))
                    If Not dadosConfigurador.FormaEnvioNumeroEndereco = Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("Numero", Left(NotaFiscalDados.EnderecoNumero.ToString(), 10))
                    End If

                    If Not String.IsNullOrWhiteSpace(NotaFiscalDados.ComplementoEndereco) Then .WriteElementString("Complemento", removerCaracteresEspeciais(Left(NotaFiscalDados.ComplementoEndereco, 60)))

                    .WriteElementString("Bairro", removerCaracteresEspeciais(Left(NotaFiscalDados.Bairro, 60)))

                    .WriteElementString("CodigoMunicipio", NotaFiscalDados.IbgeNotaFiscal)
                    .WriteElementString("Uf", NotaFiscalDados.Estado)
                    .WriteElementString("Cep", NotaFiscalDados.Cep)
                    .WriteEndElement()

                    If Not String.IsNullOrWhiteSpace(NotaFiscalDados.ClienteTelefone) OrElse Not String.IsNullOrWhiteSpace(NotaFiscalDados.ClienteEmailNotaDigital) Then
                        .WriteStartElement("Contato")
                        If Not String.IsNullOrWhiteSpace(NotaFiscalDados.ClienteTelefone) Then .WriteElementString("Telefone", NotaFiscalDados.ClienteTelefone)
                        If Not String.IsNullOrWhiteSpace(NotaFiscalDados.ClienteEmailNotaDigital) Then
                            .WriteElementString("Email", Left(NotaFiscalDados.ClienteEmailNotaDigital.Split(CChar(";")).First(), 80))
                        End If

                        .WriteEndElement()
                    End If

                    .WriteEndElement()

                    ' Left out when the setting is empty, whitespace only, or "0".
                    If Not String.IsNullOrWhiteSpace(dadosConfigurador.RegimeTributacao) AndAlso dadosConfigurador.RegimeTributacao <> "0" Then
                        .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao.ToString)
                    End If
                    .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, 1, 2))
                    .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, 1, 2))
                    ' Closes InfDeclaracaoPrestacaoServico; the next call closes the Rps.
                    .WriteEndElement()

                    .WriteEndElement()
                    ' WriteFullEndElement closes SubstituicaoNfse with an explicit end tag.
                    ' SubstituirNfseEnvio is still open when the writer is disposed.
                    .WriteFullEndElement()

                End With
            End Using
        Catch ex As Exception
            Throw New Exception($"{vbCrLf}Function: GerarXmlSubstituicaoV200.{vbCrLf}Message: {ex.Message}{vbCrLf}Source: {ex.Source}")
        Finally
            If writer IsNot Nothing Then writer.Close()
        End Try

        Return path
    End Function

    ''' <summary>
    ''' Builds the nfseCabecMsg header text. versao fills both the attribute and versaoDados, so
    ''' "2.04" gives versao="2.04" and versaoDados 2.04. The doubled quotes in the string literal
    ''' come out as single quotes.
    ''' </summary>
    Public Shared Function RetornarCabecalho(ByVal versao As String) As String
        Return $"<cabecalho versao=""{versao}"" xmlns=""http://www.giss.com.br/cabecalho-v2_04.xsd""><versaoDados>{versao}</versaoDados></cabecalho>"
    End Function

    ''' <summary>
    ''' Sends a signed request file and stores the service's reply. It first uses PATH_LocalSistema
    ''' as the builder left it, then overwrites it with the response path and sets
    ''' PATHTEMP_Resposta. Returns True when a reply was saved, either a parsed answer or raw error
    ''' text. Returns False when the request fails or no reply text arrived.
    ''' </summary>
    Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal pathArquivoAssinado As String, ByVal certificado As X509Certificate2) As Boolean
        ValidaRegistroArquivo(pathArquivoAssinado, PATH_LocalSistema, False)
        ' The response file keeps the signed file's name under PATH_Respostas, so a signed file
        ' "x.xml" gives PATH_Respostas followed by "x.xml". This has to come after the call above,
        ' which still uses the request path.
        PATH_LocalSistema = $"{PATH_Respostas}{Path.GetFileName(pathArquivoAssinado)}"
        PATHTEMP_Resposta = CriaPathTemp(PATH_LocalSistema, servico, True)

        ' The operation name sets both the request element, named by appending "Request", and the
        ' SOAPAction sent below.
        Dim metodo As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)
        Dim nfseCabecMsg As String = RetornarCabecalho("2.04")
        Dim listaMensagemRetorno As String = String.Empty

        Dim xmlResposta As New XmlDocument

        Dim soapEnvelope As String

        Try
            ' The signed file is loaded from disk so its signed XML goes into the envelope; the
            ' same XmlDocument is reused later for the reply.
            xmlResposta.Load(pathArquivoAssinado)
            ' Header and data are placed as CDATA text inside nfseCabecMsg and nfseDadosMsg, so
            ' they are sent as strings rather than child elements. The empty xmlns keeps those two
            ' elements out of the abrasf namespace. The Replace removes the XML declaration only
            ' when it appears in exactly that form.
            soapEnvelope = $"<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                                    <Body>
                                        <{ metodo }Request xmlns=""http://nfse.abrasf.org.br"">
                                            <nfseCabecMsg xmlns=""""><![CDATA[{ nfseCabecMsg }]]></nfseCabecMsg>
                                            <nfseDadosMsg xmlns=""""><![CDATA[{ xmlResposta.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", String.Empty) }]]></nfseDadosMsg>
                                        </{ metodo }Request>
                                    </Body>
                                </Envelope>"

            ' The endpoint is the configured URL with any "?wsdl" removed. listaMensagemRetorno is
            ' read after this call as the reply text, both here and in the Catch below.
            If RequisicaoWebServiceRestSharp(servico, $"http://nfse.abrasf.org.br/{metodo}", dadosConfigurador.UrlWebService.Replace("?wsdl", String.Empty), soapEnvelope, listaMensagemRetorno, certificado, False, System.Text.Encoding.UTF8) Then
                ' First every doubled quote becomes a single quote, then every URI=" becomes
                ' URI="" again, so an empty URI="" attribute ends the two steps as it started.
                listaMensagemRetorno = listaMensagemRetorno.Replace("""""", """").Replace("URI=""", "URI=""""")
                listaMensagemRetorno = NormalizaXml(listaMensagemRetorno)
                xmlResposta.LoadXml(listaMensagemRetorno)
                ' The parsed reply is saved to the temp response path, and that file and the final
                ' response path are passed to ValidaRegistroArquivo.
                xmlResposta.Save(PATHTEMP_Resposta)
                ValidaRegistroArquivo(PATHTEMP_Resposta, PATH_LocalSistema)

                ' The signed request is deleted only after the reply has been stored, so it stays
                ' on disk when the request or the handling of the reply fails.
                If File.Exists(pathArquivoAssinado) Then File.Delete(pathArquivoAssinado)
                Return True
            End If
        Catch ex As Exception
            ' An exception raised after some reply text arrived, such as text that LoadXml cannot
            ' parse, is treated as a reply. The raw text is written through
            ' GravarRetornoWsXmlPadrao with the MensagemRetorno, Mensagem and ListaMensagemRetorno
            ' tag names, and True is returned just as for a parsed reply.
            If Not String.IsNullOrWhiteSpace(listaMensagemRetorno) Then
                GravarRetornoWsXmlPadrao(servico, listaMensagemRetorno, PATHTEMP_Resposta, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                ValidaRegistroArquivo(PATHTEMP_Resposta, PATH_LocalSistema)

                If File.Exists(pathArquivoAssinado) Then File.Delete(pathArquivoAssinado)
                Return True
            Else
                ' With no reply text, the transaction is ended and the error is shown; the method
                ' then returns False. Errors while loading the signed file also land here.
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos Etheriumtech"), MsgBoxStyle.Information, "Atenção")
            End If
        End Try

        ' Also reached when RequisicaoWebServiceRestSharp returns False without throwing; in that
        ' case nothing is saved and the signed file is kept.
        Return False
    End Function

    Public Shared Function ProcessarRespostas(ByVal servico As Enumeradores.Servicos, ByVal arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "", Optional codigoVerificacao As String = "") As DataTable
        ' Parsing is delegated to PadraoAbrasf.ProcessarRespostasV200 with the service, file, RPS
        ' number, series and NFS-e number; codigoVerificacao is accepted but not passed on.
        Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
    End Function
End Class
End Namespace
