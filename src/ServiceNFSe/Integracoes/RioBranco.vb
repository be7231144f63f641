' Builds XML request files for a municipal NFS-e web service in the 2.03 layout, sends a signed
' request inside a SOAP envelope, and turns saved replies into DataTables. Each builder writes a
' file at the path RetornaPathPorServico gives for its service and returns that path. When writing
' fails, it shows a message box and returns an empty string. GerarXml writes the lot file and also
' stores a one-note copy of each RPS through MontarXml and GravarXmlRps. The flow is: build a
' request, pass the signed file's path to TransmitirServicos, then read the saved reply with
' ProcessarRespostas.
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports Inside.Integradocs.Wsdl
Imports ServiceNFSe.Util
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes
Imports System.IO
Imports System.Globalization

Namespace Integracoes
    ''' <summary>
    ''' Every member is Shared and keeps no state of its own; they read dadosEmpresa,
    ''' dadosConfigurador and globals such as the lot number, series and company code, so these must
    ''' describe the issuing company before any call.
    ''' </summary>
    Public Class RioBranco

        ''' <summary>
        ''' Writes the lot request for all notes, then for each note writes a temporary one-note
        ''' file, hands it to GravarXmlRps with the company code, lot number, RPS number and series,
        ''' and deletes it. Returns the lot file's path, or an empty string after a message box if
        ''' anything throws, including the exception MontarXml passes on.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Try
                ' The lot file's path is derived from the global lot number, first and last note,
                ' series and company code, so these must already describe the batch being sent.
                Dim pathPastaDestino = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, CStr(vCODEMPRESA), "", False)
                Call MontarXml(listaNotas, pathPastaDestino)

                listaNotas.ForEach(Sub(x)
                                       ' Temporary name per note, e.g. RPS 15 of series A gives
                                       ' TempRioBranco15_A.xml in the application folder; an
                                       ' exception for one note stops the remaining notes and
                                       ' leaves that note's file in place.
                                       Dim pathXmlIndividual = String.Format("{0}\TempRioBranco{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                       MontarXml(New List(Of NotaDados) From {x}, pathXmlIndividual)
                                       ' CDec on the lot and RPS numbers throws for non-numeric
                                       ' text, which the outer Catch turns into an empty result.
                                       GravarXmlRps(pathXmlIndividual, CInt(dadosEmpresa.CodEmpresa), CDec(vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                                       File.Delete(pathXmlIndividual)
                                   End Sub)

                Return pathPastaDestino
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "RioBranco.GerarXml()"), vbInformation, "Atenção")
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Writes one Rps per item of lista under a single LoteRps. XmlTextWriter emits elements
        ''' strictly in call order, so moving a call moves the element in the file. Returns True
        ''' once written; any exception is passed on to the caller.
        ''' </summary>
        Private Shared Function MontarXml(lista As List(Of NotaDados), path As String) As Boolean
            Try
                Using writer As New XmlTextWriter(path, Encoding.UTF8)
                    With writer
                        .Formatting = Formatting.Indented

                        writer.WriteStartDocument()
                        .WriteStartElement("EnviarLoteRpsSincronoEnvio")
                        .WriteAttributeString("xmlns", "http://nfse.webpublico.com.br/iss/nfse_v2_03.xsd")
                        ' The requester block comes before LoteRps; every request in this class
                        ' uses the same helper, each placing it at its own point in the element
                        ' order.
                        Call AdicionaIdentificacaoRequerenteV203(writer)
                        .WriteStartElement("LoteRps")
                        .WriteAttributeString("versao", "2.03")
                        ' NumeroLote is the same global lot number GerarXml uses to build the
                        ' path, so the file name and its content refer to one lot.
                        .WriteElementString("NumeroLote", vNUMEROLOTE)
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        ' QuantidadeRps equals the number of Rps elements written below, one per
                        ' list item; an empty list yields 0 and an empty ListaRps.
                        .WriteElementString("QuantidadeRps", lista.Count.ToString)

                        .WriteStartElement("ListaRps")
                        ' Each note becomes Rps > InfDeclaracaoPrestacaoServico, whose children
                        ' follow the order written here: inner Rps, Competencia, Servico,
                        ' Prestador, Tomador, then the regime and incentive flags.
                        For Each nota As NotaDados In lista
                            .WriteStartElement("Rps")
                            .WriteStartElement("InfDeclaracaoPrestacaoServico")

                            .WriteStartElement("Rps")
                            .WriteStartElement("IdentificacaoRps")
                            .WriteElementString("Numero", nota.NumeroRps)
                            .WriteElementString("Serie", nota.SerieRps)
                            .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                            .WriteEndElement()
                            'Formatação deve ser yyyy-MM-dd<DataEmissao>2018-02-09</DataEmissao>
                            .WriteElementString("DataEmissao", CType(nota.DataEmissao, Date).ToString("yyyy-MM-dd"))
                            .WriteElementString("Status", "1")
                            .WriteEndElement()

                            ' Competencia reuses the emission date; the CType to Date throws if
                            ' DataEmissao does not hold a date.
                            .WriteElementString("Competencia", CType(nota.DataEmissao, Date).ToString("yyyy-MM-dd"))

                            .WriteStartElement("Servico")
                            .WriteStartElement("Valores")
                            ' Amounts use the invariant culture, so the decimal separator is a dot
                            ' on any machine, e.g. 1234.5 becomes "1234.50".
                            .WriteElementString("ValorServicos", nota.ValorServicos.ToString("0.00", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorDeducoes", "0.00")
                            ' Each federal tax value is sent only when its Deduz flag marks it as
                            ' withheld; otherwise the element carries "0.00" whatever the stored
                            ' amount.
                            .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                            .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("0.00", CultureInfo.InvariantCulture))
                            ' AliquotaISS is held as a fraction and sent as a percentage: 0.05 ×
                            ' 100 gives "5.00".
                            .WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString("0.00", CultureInfo.InvariantCulture))
                            .WriteElementString("DescontoIncondicionado", "0.00")
                            .WriteElementString("DescontoCondicionado", "0.00")
                            .WriteEndElement()


                            ' IssRetido is 1 when ISS is withheld and 2 otherwise;
                            ' ResponsavelRetencao follows, with value 1, only in the withheld
                            ' case.
                            .WriteElementString("IssRetido", If(nota.DeduzISS = True, "1", "2").ToString())
                            If nota.DeduzISS = True Then .WriteElementString("ResponsavelRetencao", "1")

                            ' The text built by RetornaTextoNota is cut to its first 2000
                            ' characters.
                            .WriteElementString("Discriminacao", Left(RetornaTextoNota(nota, True, False, True), 2000))

                            ' The service municipality falls back to the client's general IBGE
                            ' code when the note has none for where the service was provided.
                            .WriteElementString("CodigoMunicipio", If(String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgeClienteDadosGerais, nota.IbgePrestacaoServico))
                            ' The client's nature of operation is sent as is, so it must already
                            ' hold one of the listed codes.
                            .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao) '1 –Exigível | 2 –Não incidência | 3 –Isenção | 4 –Exportação | 5 –Imunidade | 6 – Exigibilidade suspensa por decisão judicial | 7 – Exigibilidade suspensa por procedimento administrativo
                            ' The incidence municipality is the note's own incidence code, or the
                            ' note's IBGE code when that is blank.
                            Dim vMunicipioIncidencia As String = If(String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeNotaFiscal, nota.IbgeIncidenciaIss)
                            ' When the configurator asks to tax rentals in the provider's town and
                            ' the item is "3010", the company's IBGE code replaces the value
                            ' above; any other item keeps it.
                            .WriteElementString("MunicipioIncidencia", If(dadosConfigurador.TributarNotaLocacaoMunicipioPrestador AndAlso nota.ItemListaServico = "3010", dadosEmpresa.IBGE, vMunicipioIncidencia))

                            .WriteStartElement("ListaItensServico")
                            .WriteStartElement("ItemServico")
                            ' The item code goes through CInt, which drops leading zeros ("0107"
                            ' becomes "107") and throws on non-numeric text; SubstituirNfse sends
                            ' the code unchanged.
                            .WriteElementString("ItemListaServico", CStr(CInt(nota.ItemListaServico)))
                            If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then .WriteElementString("CodigoCnae", nota.CodigoCnae)
                            ' Descricao keeps only the first 20 characters of the service
                            ' description.
                            .WriteElementString("Descricao", Left(nota.DiscriminacaoServico, 20))
                            .WriteElementString("Tributavel", "1")
                            ' A single item with quantity 1 is written, so unit value and net
                            ' value both equal ValorServicos.
                            .WriteElementString("Quantidade", "1")
                            .WriteElementString("ValorUnitario", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("ValorLiquido", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteEndElement()
                            .WriteEndElement()
                            ' These three calls close ItemServico, ListaItensServico and Servico
                            ' in that order.
                            .WriteEndElement()  ' Fecha Servico

                            .WriteStartElement("Prestador")
                            .WriteStartElement("CpfCnpj")
                            .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                            .WriteEndElement()
                            ' Here the provider's municipal registration is optional, although
                            ' LoteRps above always writes it.
                            If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                            .WriteEndElement() ' Fecha Prestador

                            .WriteStartElement("Tomador")
                            .WriteStartElement("IdentificacaoTomador")
                            .WriteStartElement("CpfCnpj")
                            ' CnpjCpf carries a "Cnpj" or "Cpf" marker in its text; the marker
                            ' picks the tag and is removed from the value, e.g. "Cnpj123" gives
                            ' <Cnpj>123</Cnpj>, and any value without "Cnpj" goes out as Cpf.
                            .WriteElementString(If(nota.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                            .WriteEndElement()

                            If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                            .WriteEndElement() ' Fecha IdentificacaoTomador
                            .WriteElementString("RazaoSocial", nota.ClienteRazao)
                            .WriteStartElement("Endereco")
                            ' Truncation to 125 happens before removerCaracteresEspeciais, so the
                            ' sent text is shorter than 125 whenever characters are stripped from
                            ' a long address.
                            .WriteElementString("Endereco", removerCaracteresEspeciais(Left(nota.Endereco, 125)))
                            ' Numero is left out only when the configurator says NaoEnviar;
                            ' otherwise up to 10 characters of the number are sent.
                            If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", Left(nota.EnderecoNumero.ToString, 10))
                            If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then .WriteElementString("Complemento", removerCaracteresEspeciais(Left(nota.ComplementoEndereco, 60)))
                            .WriteElementString("Bairro", removerCaracteresEspeciais(Left(nota.Bairro, 60)))
                            ' The address municipality is the note's IBGE code, not the service or
                            ' incidence municipality chosen above.
                            .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                            .WriteElementString("CidadeNome", nota.Cidade)
                            .WriteElementString("Uf", nota.Estado)
                            .WriteElementString("Cep", nota.Cep)
                            .WriteEndElement() 'Fecha Endereco

                            ' Contato is written only if a phone or an email is filled, so no
                            ' empty element is emitted.
                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Or Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                                .WriteStartElement("Contato")
                                If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then .WriteElementString("Telefone", nota.ClienteTelefone)
                                ' Only the first address of a semicolon-separated list is sent,
                                ' cut to 80 characters, e.g. "a@x;b@y" sends "a@x".
                                If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital.Split(";"c).First(), 80))
                                .WriteEndElement() 'Fecha Contato
                            End If
                            ' Because "ISENTO" is removed before the blank check, an exempt client
                            ' sends no state registration, while a real number is sent with up to
                            ' 30 characters.
                            If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoEstadual.Replace("ISENTO", "")) Then .WriteElementString("InscricaoEstadual", Left(nota.ClienteInscricaoEstadual, 30))

                            .WriteEndElement() 'Fecha Tomador

                            ' The special regime element is omitted when the setting is empty or
                            ' "0".
                            If Not String.IsNullOrEmpty(dadosConfigurador.RegimeTributacao) AndAlso Not dadosConfigurador.RegimeTributacao.Equals("0") Then .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)
                            ' IncentivoFiscal is 1 when the configurator enables the cultural
                            ' incentive and 2 otherwise.
                            .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))


                            .WriteEndElement() 'Fecha InfDeclaracao
                            .WriteEndElement() 'Fecha Rps
                        Next

                        .WriteEndElement() 'Fecha ListaRps
                        .WriteEndElement() 'Fecha LoteRps
                        ' Close ends the still-open root element EnviarLoteRpsSincronoEnvio and
                        ' flushes the file before True is returned.
                        writer.Close()
                        Return True
                    End With
                End Using

            Catch ex As Exception
                ' finalizarSqlTransaction runs before the exception is rethrown to the caller,
                ' whose own Catch reports it.
                finalizarSqlTransaction()
                Throw
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Writes a lot status query holding the requester identification and the lot number,
        ''' returning the file path, or an empty string after a message box on failure.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(codEmpresa As Integer, numeroLote As String) As String
            ' The path takes the lot number given here, zeros for the note range, and the global
            ' series.
            Dim path = RetornaPathPorServico(Enumeradores.Servicos.ConsultarLoteRps, False, numeroLote, CStr(0), CStr(0), vSERIE, CStr(codEmpresa), "", False)

            Try
                Using writer As New XmlTextWriter(path, Encoding.UTF8)
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()
                        .WriteStartElement("ConsultarLoteRpsEnvio")
                        .WriteAttributeString("xmlns", "http://nfse.webpublico.com.br/iss/nfse_v2_03.xsd")
                        Call AdicionaIdentificacaoRequerenteV203(writer)

                        .WriteElementString("NumeroLote", numeroLote)

                        .WriteEndElement()
                        ' Close flushes and closes the file before the path is returned; the Using
                        ' then disposes the already closed writer.
                        writer.Close()
                        Return path
                    End With
                End Using

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ConsultarLoteRps"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return String.Empty
        End Function

        ''' <summary>
        ''' Queries the NFS-e of one RPS; unlike the other requests here, IdentificacaoRps is
        ''' written before the requester block, and the file keeps that order.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(codEmpresa As String, numeroRps As String, serie As String, numeroLote As String) As String
            ' The RPS number takes the path's first-note position, and the series comes from the
            ' argument rather than the global.
            Dim path = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfsePorRps, False, numeroLote, numeroRps, CStr(0), serie, codEmpresa, "", False)

            Try
                Using writer As New XmlTextWriter(path, Encoding.UTF8)
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()
                        .WriteStartElement("ConsultarNfseRpsEnvio")
                        .WriteAttributeString("xmlns", "http://nfse.webpublico.com.br/iss/nfse_v2_03.xsd")

                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", numeroRps)
                        .WriteElementString("Serie", serie)
                        ' Tipo comes from the configurator, as in MontarXml, so the RPS is looked
                        ' up with the same type setting used when building the lot.
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()

                        Call AdicionaIdentificacaoRequerenteV203(writer)

                        .WriteEndElement()
                        writer.Close()
                        Return path
                    End With
                End Using

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ConsultarNfseRps"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return String.Empty
        End Function

        ''' <summary>
        ''' Asks for an NFS-e by number through the range query: the start and end of Faixa are both
        ''' numeroNfse, so only that one number is covered, on page 1.
        ''' </summary>
        Public Shared Function ConsultarNfse(codEmpresa As String, dataInicial As String, dataFinal As String, imTomador As String, vCnpjCpf As String, numeroNfse As String) As String
            ' The path is built from the global lot and series plus the NFS-e number.
            Dim path = RetornaPathPorServico(Enumeradores.Servicos.ConsultarNfse, False, vNUMEROLOTE, CStr(0), CStr(0), vSERIE, codEmpresa, numeroNfse, False)

            Try
                Using writer As New XmlTextWriter(path, Encoding.UTF8)
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()
                        .WriteStartElement("ConsultarNfseFaixaEnvio")
                        .WriteAttributeString("xmlns", "http://nfse.webpublico.com.br/iss/nfse_v2_03.xsd")

                        Call AdicionaIdentificacaoRequerenteV203(writer)

                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement()

                        .WriteStartElement("Faixa")
                        .WriteElementString("NumeroNfseInicial", numeroNfse)
                        .WriteElementString("NumeroNfseFinal", numeroNfse)
                        .WriteEndElement()

                        .WriteElementString("Pagina", "1")
                        .WriteEndElement()
                        writer.Close()
                        Return path
                    End With
                End Using

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ConsultarNfse"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return String.Empty
        End Function

        ''' <summary>
        ''' Writes a cancellation request for one NFS-e, identified by number, provider CNPJ,
        ''' municipal registration and company IBGE code, with codigoVerificacao sent as
        ''' ChaveAcesso.
        ''' </summary>
        Public Shared Function CancelarNfse(codigoVerificacao As String, numeroNfse As String, codigoCancelamento As String) As String
            Dim xmlCanc As New XmlDocument
            Dim path = RetornaPathPorServico(Enumeradores.Servicos.CancelarNfse, False, CStr(0), CStr(0), CStr(0), String.Empty, CStr(vCODEMPRESA), numeroNfse, False)
            Try
                Using writer As New XmlTextWriter(path, Encoding.UTF8)
                    With writer
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()
                        ' root is the same writer under another name, so every call below writes
                        ' to the same file.
                        Dim root As XmlTextWriter = writer
                        root.WriteStartElement("CancelarNfseEnvio")
                        root.WriteAttributeString("xmlns", "http://nfse.webpublico.com.br/iss/nfse_v2_03.xsd")

                        Call AdicionaIdentificacaoRequerenteV203(root)

                        root.WriteStartElement("Pedido")
                        root.WriteStartElement("InfPedidoCancelamento")
                        root.WriteStartElement("IdentificacaoNfse")
                        root.WriteElementString("Numero", numeroNfse)
                        root.WriteStartElement("CpfCnpj")
                        root.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        root.WriteEndElement()
                        root.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        root.WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                        root.WriteEndElement()
                        root.WriteElementString("ChaveAcesso", codigoVerificacao) 'Não sei se é 'codigoVerificacao'
                        ' CodigoCancelamento is optional; CInt normalizes it, e.g. "02" becomes
                        ' "2", and non-numeric text throws, which the Catch reports with an empty
                        ' return.
                        If Not String.IsNullOrWhiteSpace(codigoCancelamento) Then root.WriteElementString("CodigoCancelamento", CStr(CInt(codigoCancelamento)))

                        root.WriteEndElement() 'InfPedidoCancelamento
                        root.WriteEndElement() 'Pedido
                        ' The three end calls close the open elements from the innermost outward.
                        root.WriteEndElement() 'CancelarNfseEnvio

                        writer.Close()
                        Return path
                    End With
                End Using

            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "CancelarNfse"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return String.Empty
        End Function

        ''' <summary>
        ''' Writes a replacement request: for each note, a cancellation order for NFS-e nfse plus a
        ''' new RPS that points back to rpsSubstituido. Returns the path, or an empty string after
        ''' closing the writer and showing a message box.
        ''' </summary>
        Public Shared Function SubstituirNfse(lista As List(Of NotaDados), rpsSubstituido As String, nfse As String, numeroRps As String, codigoCancelamento As String) As String
            ' In the path, rpsSubstituido and numeroRps take the first and last note positions.
            Dim path = RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, CStr(0), rpsSubstituido, numeroRps, vSERIE, CStr(vCODEMPRESA), "", False)
            ' The access key is read from the database by the replaced RPS number before any file
            ' is touched.
            Dim codigoVerificacao = ConsultaCodiVerificacao(rpsSubstituido)

            ' Any old file at the same path is removed before the writer creates it.
            If File.Exists(path) Then File.Delete(path)

            ' The writer is created outside Try and without Using, so the Catch below closes it
            ' explicitly.
            Dim writer As New XmlTextWriter(path, Encoding.UTF8)

            Try
                writer.Formatting = Formatting.Indented
                writer.WriteStartDocument()
                With writer
                    .WriteStartElement("SubstituirNfseEnvio")
                    .WriteAttributeString("xmlns", "http://nfse.webpublico.com.br/iss/nfse_v2_03.xsd")
                    AdicionaIdentificacaoRequerenteV203(writer)

                    ' Every note in lista gets its own SubstituicaoNfse, all of them cancelling
                    ' the same nfse and replacing the same rpsSubstituido.
                    For Each nota As NotaDados In lista
                        .WriteStartElement("SubstituicaoNfse")
                        .WriteStartElement("Pedido")
                        .WriteStartElement("InfPedidoCancelamento")
                        .WriteStartElement("IdentificacaoNfse")
                        .WriteElementString("Numero", nfse)
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
                        .WriteEndElement()
                        .WriteElementString("ChaveAcesso", codigoVerificacao)  'Não sei se é 'codigoVerificacao'
                        ' Here the cancellation code is required: CInt on an empty or non-numeric
                        ' value throws and the whole request fails, whereas CancelarNfse treats it
                        ' as optional.
                        .WriteElementString("CodigoCancelamento", CStr(CInt(codigoCancelamento)))
                        .WriteEndElement() 'InfPedidoCancelamento
                        .WriteEndElement() 'Pedido

                        'só vai uma nota mesmo
                        .WriteStartElement("Rps")
                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        .WriteStartElement("Rps")
                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", nota.NumeroRps) 'pode ser uma tag com o numero do RPS também
                        .WriteElementString("Serie", nota.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement() 'IdentificacaoRps
                        .WriteElementString("DataEmissao", CType(nota.DataEmissao, Date).ToString("yyyy-MM-dd"))
                        .WriteElementString("Status", "1")

                        ' RpsSubstituido sits inside the inner Rps after Status and reuses the new
                        ' note's series and the configured type for the old RPS.
                        .WriteStartElement("RpsSubstituido")
                        .WriteElementString("Numero", rpsSubstituido)
                        .WriteElementString("Serie", nota.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement() 'RpsSubstituido
                        .WriteEndElement() 'Rps
                        .WriteElementString("Competencia", CType(nota.DataEmissao, Date).ToString("yyyy-MM-dd"))
                        .WriteStartElement("Servico")
                        .WriteStartElement("Valores")
                        .WriteElementString("ValorServicos", nota.ValorServicos.ToString("0.00", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducoes", "0.00")
                        .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("0.00", CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("0.00", CultureInfo.InvariantCulture))
                        ' This uses the same percentage conversion as MontarXml, so 0.05 gives
                        ' "5.00".
                        .WriteElementString("Aliquota", (nota.AliquotaISS * 100).ToString("0.00", CultureInfo.InvariantCulture))
                        .WriteElementString("DescontoIncondicionado", "0.00")
                        .WriteElementString("DescontoCondicionado", "0.00")
                        .WriteEndElement() '</Valores>
                        .WriteElementString("IssRetido", If(nota.DeduzISS = True, "1", "2").ToString())
                        If nota.DeduzISS = True Then .WriteElementString("ResponsavelRetencao", "1")
                        .WriteElementString("Discriminacao", Left(RetornaTextoNota(nota, True, False, True), 2000))
                        'Município de prestação do serviço Município onde o serviço foi prestado. Utilizar a tabela de: Código de	endereçamento postal do IBGE.
                        .WriteElementString("CodigoMunicipio", If(String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgeClienteDadosGerais, nota.IbgePrestacaoServico))
                        'Exigibilidade do ISS	Exigibilidade do ISS do serviço prestado, conforme tabela Trib. ISS ANEXO III.  1 –Exigível| 2 –Não incidência | 3 –Isenção | 4 –Exportação | 5 –Imunidade | 6 – Exigibilidade suspensa por decisão judicial | 7 – Exigibilidade suspensa por procedimento administrativo
                        .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                        'Município de incidência do ISS – IBGE. Utilizar a tabela de Código de	endereçamento postal do IBGE. Obs.: Para o Item 7, quando operação comprada (ex. Aquisição	de	veículo	usado)	utilizar	o	código	do	município onde	houve	pagamento	do tributo.
                        Dim vMunicipioIncidencia As String = If(String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeNotaFiscal, nota.IbgeIncidenciaIss)
                        .WriteElementString("MunicipioIncidencia", If(dadosConfigurador.TributarNotaLocacaoMunicipioPrestador AndAlso nota.ItemListaServico = "3010", dadosEmpresa.IBGE, vMunicipioIncidencia))
                        .WriteStartElement("ListaItensServico")
                        .WriteStartElement("ItemServico")
                        ' Here the service item code is sent exactly as stored, without the CInt
                        ' step MontarXml applies.
                        .WriteElementString("ItemListaServico", nota.ItemListaServico)
                        If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then .WriteElementString("CodigoCnae", nota.CodigoCnae)
                        .WriteElementString("Descricao", Left(nota.DiscriminacaoServico, 20))
                        .WriteElementString("Tributavel", "1")
                        .WriteElementString("Quantidade", "1")
                        .WriteElementString("ValorUnitario", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("ValorLiquido", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteEndElement() 'ItemServico
                        .WriteEndElement() 'ListaItensServico
                        .WriteEndElement() 'Servico

                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        .WriteEndElement()

                        If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                        .WriteEndElement() ' Fecha Prestador

                        .WriteStartElement("Tomador")
                        .WriteStartElement("IdentificacaoTomador")
                        .WriteStartElement("CpfCnpj")
                        .WriteElementString(If(nota.CnpjCpf.Contains("Cnpj"), "Cnpj", "Cpf"), nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                        .WriteEndElement()
                        If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoMunicipal) Then .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                        .WriteEndElement() ' Fecha IdentificacaoTomador
                        .WriteElementString("RazaoSocial", nota.ClienteRazao)

                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", removerCaracteresEspeciais(Left(nota.Endereco, 125)))
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", Left(nota.EnderecoNumero.ToString, 10))
                        If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then .WriteElementString("Complemento", removerCaracteresEspeciais(Left(nota.ComplementoEndereco, 60)))
                        .WriteElementString("Bairro", removerCaracteresEspeciais(Left(nota.Bairro, 60)))
                        .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                        .WriteElementString("CidadeNome", nota.Cidade)
                        .WriteElementString("Uf", nota.Estado)
                        .WriteElementString("Cep", nota.Cep)
                        .WriteEndElement() 'Fecha Endereco

                        If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Or Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then
                            .WriteStartElement("Contato")
                            If Not String.IsNullOrWhiteSpace(nota.ClienteTelefone) Then .WriteElementString("Telefone", nota.ClienteTelefone)
                            If Not String.IsNullOrWhiteSpace(nota.ClienteEmailNotaDigital) Then .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital.Split(";"c).First(), 80))
                            .WriteEndElement() 'Fecha Contato
                        End If
                        If Not String.IsNullOrWhiteSpace(nota.ClienteInscricaoEstadual.Replace("ISENTO", "")) Then .WriteElementString("InscricaoEstadual", Left(nota.ClienteInscricaoEstadual, 30))

                        .WriteEndElement() 'Fecha Tomador

                        If Not String.IsNullOrEmpty(dadosConfigurador.RegimeTributacao) AndAlso Not dadosConfigurador.RegimeTributacao.Equals("0") Then .WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)
                        .WriteElementString("IncentivoFiscal", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))

                        .WriteEndElement() 'Fecha <InfDeclaracaoPrrestacaoServico>
                        .WriteEndElement() 'Fecha </Rps>
                        .WriteEndElement() 'Fecha SubstituicaoNfse
                    Next

                    ' WriteEndDocument closes the root element, then Close flushes and releases
                    ' the file.
                    .WriteEndDocument()
                    .Close()
                End With

            Catch ex As Exception
                ' writer is assigned before Try, so this releases the file handle after any
                ' failure while writing.
                If writer IsNot Nothing Then
                    writer.Close()
                End If
                MsgBox(GetExceptionInfo(ex, "SubstituirNfse"), MsgBoxStyle.Critical, "Erro")
                Return String.Empty
            End Try

            Return path
        End Function

        ''' <summary>
        ''' Sends a signed request file and saves the service's reply. Returns True only when the
        ''' web call succeeds and the reply parses as XML.
        ''' </summary>
        Public Shared Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivoAssinado As String, certificado As X509Certificate2) As Boolean
            Dim xmldoc As New XmlDocument
            Try
                xmldoc.Load(pathArquivoAssinado)
                ' The signed document is placed inside a SOAP Envelope/Body. Only the exact
                ' declaration text with lowercase utf-8 and double quotes is removed; a
                ' declaration in any other form stays inside the body.
                Dim vEnvelope As String = String.Format("<Envelope xmlns=""http://schemas.xmlsoap.org/soap/envelope/"">
                                    <Body>
                                       {0}
                                    </Body>
                                 </Envelope>", xmldoc.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", String.Empty))
                Dim retorno As String = ""
                ' The call posts to the configured URL with the client certificate, and retorno is
                ' filled by reference with the response body.
                If RequisicaoWebServiceRestSharp(servico, Nothing, dadosConfigurador.UrlWebService, vEnvelope, retorno, certificado, True, Encoding.UTF8, True, True, True, True, Nothing, "") Then
                    ' A reply that is not well-formed XML throws here; the Catch reports it and
                    ' False is returned.
                    xmldoc.LoadXml(retorno)
                    ' The reply is saved in the response folder under the signed request's file
                    ' name, so the request and its reply share a name.
                    xmldoc.Save($"{PATH_Respostas}{Path.GetFileName(pathArquivoAssinado)}")
                    Return True
                End If
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "RioBranco.TransmitirServicos()"), MsgBoxStyle.Information, "Atenção")
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Turns a saved reply into a DataTable. Cancellation replies are read here; every other
        ''' service goes to PadraoAbrasf.ProcessarRespostasV200.
        ''' </summary>
        Public Shared Function ProcessarRespostas(servico As Enumeradores.Servicos,
                                                  arquivoResposta As String,
                                                  Optional numeroRps As String = "",
                                                  Optional serieRps As String = "",
                                                  Optional numeroNfse As String = "") As DataTable

            Dim dsl As DataSet
            Dim dtl As DataTable
            Dim row As DataRow

            Select Case servico
                Case Enumeradores.Servicos.CancelarNfse
                    ' A fresh table and dataset are made per call, so the Contains checks below
                    ' always add all five columns.
                    dtl = New DataTable
                    dsl = New DataSet
                    row = Nothing

                    Try
                        ' ReadXml turns nested reply elements into tables of dsl, which
                        ' retornarCampoXml then reads by table name, row index and column.
                        dsl.ReadXml(arquivoResposta)

                        If Not dtl.Columns.Contains("Numero do Lote") Then dtl.Columns.Add("Numero do Lote", GetType(String))
                        If Not dtl.Columns.Contains("Numero do RPS") Then dtl.Columns.Add("Numero do RPS", GetType(String))
                        If Not dtl.Columns.Contains("Numero da NFSe") Then dtl.Columns.Add("Numero da NFSe", GetType(String))
                        If Not dtl.Columns.Contains("Codigo de cancelamento") Then dtl.Columns.Add("Codigo de cancelamento", GetType(String))
                        If Not dtl.Columns.Contains("Data de cancelamento") Then dtl.Columns.Add("Data de cancelamento", GetType(String))

                        row = dtl.NewRow

                        ' The lot comes from the global and the RPS number from the argument;
                        ' neither is read from the reply.
                        row("Numero do Lote") = vNUMEROLOTE
                        row("Numero do RPS") = numeroRps

                        row("Numero da NFSe") = retornarCampoXml(dsl, "IdentificacaoNfse", 0, "Numero", False)
                        row("Codigo de cancelamento") = retornarCampoXml(dsl, "InfPedidoCancelamento", 0, "CodigoCancelamento", False)
                        ' The reply's DataHora is parsed with CDate and stored as text in
                        ' dd/MM/yyyy HH:mm:ss form.
                        row("Data de cancelamento") = CDate(retornarCampoXml(dsl, "ConfirmacaoCancelamento", 0, "DataHora", False)).ToString("dd/MM/yyyy HH:mm:ss")

                        dtl.Rows.Add(row)

                        ' The RPS is marked cancelled with that date, the RPS number and the NFS-e
                        ' number, after the row has been added.
                        AtualizarRpsCancelado(CDate(row("Data de cancelamento")), numeroRps, CStr(row("Numero da NFSe")), String.Empty, String.Empty)

                    Catch ex As Exception
                        ' On failure the table is still returned with its columns, and with no row
                        ' when the error came before Rows.Add.
                        MsgBox(GetExceptionInfo(ex, "ProcessarRespostas. Serviço: " & CStr(CInt(servico))), MsgBoxStyle.Critical, "Erro")
                    End Try

                    Return dtl

                Case Else
                    ' The final False argument is passed through unchanged to the shared routine.
                    Return PadraoAbrasf.ProcessarRespostasV200(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, False)

            End Select

        End Function

        ''' <summary>
        ''' Writes IdentificacaoRequerente: company CNPJ and municipal registration, the configured
        ''' password after decrypt, and Homologa, which is 1 outside production and 0 in production.
        ''' </summary>
        Private Shared Sub AdicionaIdentificacaoRequerenteV203(ByRef xml As XmlTextWriter)
            With xml
                .WriteStartElement("IdentificacaoRequerente")
                .WriteStartElement("CpfCnpj")
                .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                .WriteEndElement()
                .WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                .WriteElementString("Senha", decrypt(dadosConfigurador.Senha))
                .WriteElementString("Homologa", If(dadosConfigurador.AmbienteProducao = False, "1", "0"))
                .WriteEndElement()
            End With
        End Sub

        ''' <summary>
        ''' Returns the verification code of the current company's RPS of the note number in the
        ''' series vSERIE. It returns the first row when several match and an empty string when none
        ''' do. A NULL code also comes back as an empty string.
        ''' </summary>
        Private Shared Function ConsultaCodiVerificacao(numeronota As String) As String
            ' The command runs on the shared connection strConn1; the Using disposes the command,
            ' not the connection.
            Using sqlCmd As New SqlClient.SqlCommand
                sqlCmd.CommandText = "SELECT RPS.CodigoVerificacao AS COD
                                                FROM NotasFiscaisSaída NFS INNER JOIN 
                                                    RPS ON NFS.NúmeroNota = RPS.NumeroRPS
                                                WHERE NFS.NúmeroNota = @numeroNota
                                                And NFS.Empresa = @empresa
                                                And RPS.CodEmpresa = @empresa And RPS.SerieRPS = @serie"
                ' Nothing arguments are sent as empty strings rather than as NULL parameters.
                sqlCmd.Parameters.AddWithValue("@numeroNota", If(numeronota, String.Empty))
                sqlCmd.Parameters.AddWithValue("@empresa", If(CStr(dadosEmpresa.CodEmpresa), String.Empty))
                sqlCmd.Parameters.AddWithValue("@serie", If(vSERIE, String.Empty))
                sqlCmd.Connection = strConn1
                Dim reader As SqlClient.SqlDataReader = Nothing

                Try
                    reader = sqlCmd.ExecuteReader
                    If reader.HasRows Then
                        reader.Read()
                        Return reader("COD").ToString
                    End If
                Finally
                    ' Finally closes the reader even when the Return above leaves the block.
                    If reader IsNot Nothing Then reader.Close()
                End Try
            End Using

            Return String.Empty
        End Function

    End Class

End Namespace
