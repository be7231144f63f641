' Builds and transmits the ISS service-invoice (NFS-e) requests for this integration as XML files
' on disk, then reads the replies. GerarXml drives MontarXml twice: once for the whole RPS lot,
' then once per note into a temporary file that GravarXmlRps stores. The query and cancellation
' builders each write one small request file and return its path. TransmitirServicos then wraps a
' generated file in a SOAP envelope, posts it and saves the reply under the responses folder, and
' ProcessarResposta parses that reply. Company and configuration data come from the shared
' dadosEmpresa and dadosConfigurador objects, and the lot number comes from vNUMEROLOTE.
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml

Namespace Integracoes
    Public Class IssIntelWs

        ''' <summary>
        ''' Writes the full EnviarLoteRpsEnvio document for listaNotas to path and returns whether
        ''' the file exists after the writer is closed. It changes each note's DiscriminacaoServico
        ''' in place (item lines, due date, tax text, character cleanup), so calling it twice on the
        ''' same notes would add the same text again.
        ''' </summary>
        Private Shared Function MontarXml(ByVal listaNotas As List(Of NotaDados), ByVal path As String) As Boolean
            Dim vXmlWriter As New XmlTextWriter(path, System.Text.Encoding.UTF8)
            Try
            vXmlWriter.Formatting = Formatting.Indented
            vXmlWriter.WriteStartDocument()
            vXmlWriter.WriteStartElement("EnviarLoteRpsEnvio")
            vXmlWriter.WriteStartElement("LoteRps")
            ' The lot Id is "Id" followed by the lot number; for lot 15 it is "Id15".
            vXmlWriter.WriteAttributeString("Id", String.Format("Id{0}", vNUMEROLOTE))
            vXmlWriter.WriteElementString("NumeroLote", vNUMEROLOTE)
            vXmlWriter.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
            vXmlWriter.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
            vXmlWriter.WriteElementString("QuantidadeRps", listaNotas.Count.ToString())
            vXmlWriter.WriteStartElement("ListaRps")

            For Each nota As NotaDados In listaNotas
                vXmlWriter.WriteStartElement("Rps")
                vXmlWriter.WriteStartElement("InfRps")
                ' The RPS Id joins number and series; RPS 123, series "A" gives "Id123A".
                vXmlWriter.WriteAttributeString("Id", String.Format("Id{0}{1}", nota.NumeroRps, nota.SerieRps))
                vXmlWriter.WriteStartElement("IdentificacaoRps")
                vXmlWriter.WriteElementString("Numero", nota.NumeroRps)
                vXmlWriter.WriteElementString("Serie", nota.SerieRps)
                vXmlWriter.WriteElementString("Tipo", dadosConfigurador.TipoRps)
                vXmlWriter.WriteEndElement()
                ' The emission date is parsed with CDate, which follows the current culture, and
                ' is then written in ISO form without a time zone, e.g. 2024-03-05T14:30:00.
                vXmlWriter.WriteElementString("DataEmissao", CDate(nota.DataEmissao).ToString("yyyy-MM-ddTHH:mm:ss"))
                vXmlWriter.WriteElementString("NaturezaOperacao", nota.ClienteNaturezaOperacao)
                vXmlWriter.WriteElementString("RegimeEspecialTributacao", dadosConfigurador.RegimeTributacao)
                ' The flag maps to "1" for yes and "2" for no, and so does the cultural incentive
                ' flag on the next line.
                vXmlWriter.WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                vXmlWriter.WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                vXmlWriter.WriteElementString("Status", nota.Status)

                If Not String.IsNullOrEmpty(nota.rpsSubstituido) Then
                    vXmlWriter.WriteStartElement("RpsSubstituido")
                    vXmlWriter.WriteElementString("Numero", nota.rpsSubstituido)
                    vXmlWriter.WriteElementString("Serie", nota.rpsSerieSubstituido)
                    vXmlWriter.WriteElementString("Tipo", dadosConfigurador.TipoRps)
                    vXmlWriter.WriteEndElement()
                End If

                vXmlWriter.WriteStartElement("Servico")
                vXmlWriter.WriteStartElement("Valores")
                ' All money values use two decimals and the invariant culture, so the decimal
                ' point is always "." whatever the machine locale.
                vXmlWriter.WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                vXmlWriter.WriteElementString("ValorDeducoes", "0.00")
                ' Each federal withholding is sent only when its Deduz flag is set; otherwise it
                ' is sent as "0.00".
                vXmlWriter.WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                vXmlWriter.WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                vXmlWriter.WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                vXmlWriter.WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                vXmlWriter.WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                vXmlWriter.WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))
                ' ValorIss is always sent. ValorIssRetido repeats it only when the ISS is
                ' withheld, which also sets IssRetido to "1".
                vXmlWriter.WriteElementString("ValorIss", nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                vXmlWriter.WriteElementString("ValorIssRetido", If(nota.DeduzISS, nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture), "0.00"))
                vXmlWriter.WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture))
                ' The calculation base equals the service value because deductions and both
                ' discounts are always sent as zero.
                vXmlWriter.WriteElementString("BaseCalculo", nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                ' The rate is written with six decimals for the listed cities and four otherwise;
                ' 0.05 becomes "0.050000" or "0.0500".
                If Utiliza6CasasDecimais() Then
                    vXmlWriter.WriteElementString("Aliquota", nota.AliquotaISS.ToString("F6", CultureInfo.InvariantCulture))
                Else
                    vXmlWriter.WriteElementString("Aliquota", nota.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture))
                End If
                vXmlWriter.WriteElementString("ValorLiquidoNfse", nota.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture))
                vXmlWriter.WriteElementString("DescontoIncondicionado", "0.00")
                vXmlWriter.WriteElementString("DescontoCondicionado", "0.00")
                vXmlWriter.WriteEndElement()

                Dim itemlistaservico As String = nota.ItemListaServico
                ' The service item code gets a dot after two digits, e.g. "1401" becomes "14.01".
                itemlistaservico = itemlistaservico.Insert(2, ".")

                ' A code with a leading zero loses that zero before the dot is placed: "0107"
                ' becomes 107 and then "1.07", replacing the value built above.
                If nota.ItemListaServico.StartsWith("0") Then
                    itemlistaservico = CInt(nota.ItemListaServico).ToString().Insert(1, ".")
                End If

                vXmlWriter.WriteElementString("ItemListaServico", itemlistaservico)

                If Not String.IsNullOrWhiteSpace(nota.CodigoCnae) Then
                    vXmlWriter.WriteElementString("CodigoCnae", nota.CodigoCnae)
                End If

                If Not String.IsNullOrWhiteSpace(nota.CodigoTributacaoMunicipio) Then
                    vXmlWriter.WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)
                End If

                ' With SeparaServicos on, the description is rebuilt from the item lists and any
                ' text it held before is dropped. OS operations list every item with its total.
                If dadosConfigurador.SeparaServicos Then

                    If nota.Operacao.Contains("OS") Then
                        nota.DiscriminacaoServico = String.Empty

                        Dim itemOS As New ItemOS

                        For index As Integer = 0 To nota.ListaItensOS.Count - 1
                            itemOS = nota.ListaItensOS.Item(index)
                            nota.DiscriminacaoServico += itemOS.Descricao & " - R$: " & Format(itemOS.ValorTotal, "0.00") & vbNewLine
                        Next

                    ElseIf nota.Operacao.Contains("FatLote") OrElse nota.Operacao.Contains("FatAvulso") Then
                        nota.DiscriminacaoServico = String.Empty

                        Dim itemServicosAdicionais As New ItemServicosAdicionais

                        ' For FatLote and FatAvulso, a single item is written with its description
                        ' only. With two or more items, each line also shows its unit value.
                        For idx As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                            itemServicosAdicionais = nota.ListaItensServicosAdicionais.Item(idx)
                            If nota.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                nota.DiscriminacaoServico += itemServicosAdicionais.Descricao & vbNewLine
                            Else
                                nota.DiscriminacaoServico += itemServicosAdicionais.Descricao & " - R$: " & Format(itemServicosAdicionais.ValorUnitario, "0.00") & vbNewLine
                            End If
                        Next

                    End If

                End If

                ' When items were listed, each line already ends with a newline, so the due date
                ' is added directly. Otherwise a newline is put before it.
                If dadosConfigurador.ExibeVencimentoNota AndAlso nota.DataVencimento <> String.Empty Then
                    If dadosConfigurador.SeparaServicos Then
                        nota.DiscriminacaoServico += "VENCIMENTO: " & nota.DataVencimento
                    Else
                        nota.DiscriminacaoServico += vbNewLine & "VENCIMENTO: " & nota.DataVencimento
                    End If
                End If

                'Tratamento tributo aproximado
                If nota.usaTransparenciaImpostos = "1" Then
                    ' Index type "0" reads the company's tax percentage from the entity table,
                    ' entity code 227 and the company code. It accepts either "," or "." as the
                    ' decimal mark and formats it with two decimals, e.g. "12,5" becomes 12.50.
                    If nota.tipoIndiceUtilizado = "0" Then
                        Dim percentualTributoAproximado As String = pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' And Codigo='" & Val(vCODEMPRESA) & "'")
                        percentualTributoAproximado = Format(Decimal.Parse(percentualTributoAproximado.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture), "0.00")

                        Dim strTributoAprox As String = " Valor aproximado dos tributos R$ " & nota.percentualPadrao.ToString() & " (" & percentualTributoAproximado & "%) - Lei N. 12.741/2012"
                        nota.DiscriminacaoServico += strTributoAprox
                    Else
                        ' For any other index type, a ready-made IBPT text is used when present;
                        ' otherwise the sentence is built from the service value and the IBPT
                        ' percentage.
                        If nota.textoIbpt <> String.Empty Then
                            Dim texto As String = nota.textoIbpt
                            nota.DiscriminacaoServico += texto
                        Else
                            Dim strTributoAprox As String = " Valor aproximado dos tributos R$ " & nota.percentualServico.ToString() & " (" & nota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"
                            nota.DiscriminacaoServico += strTributoAprox
                        End If
                    End If
                End If

                'Tratamento para erro de caracteres especiais
                nota.DiscriminacaoServico = RemoveAcentos(removerCaracteresEspeciais(nota.DiscriminacaoServico))
                ' Special characters and accents are removed before writing, so the stored note
                ' keeps the cleaned text.
                vXmlWriter.WriteElementString("Discriminacao", nota.DiscriminacaoServico)

                ' Municipality of the service: the explicit service IBGE code wins. Without it,
                ' natureza "1" uses the company's own IBGE code; any other natureza uses the ISS
                ' incidence code, or the client's code when that is blank.
                If Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico) Then
                    vXmlWriter.WriteElementString("CodigoMunicipio", nota.IbgePrestacaoServico)
                Else
                    Dim codigoMunicipio As String = String.Empty
                    If Not nota.ClienteNaturezaOperacao.Equals("1") Then
                        If Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss) Then
                            codigoMunicipio = nota.IbgeIncidenciaIss
                        Else
                            codigoMunicipio = nota.IbgeClienteDadosGerais
                        End If
                    Else
                        codigoMunicipio = dadosEmpresa.IBGE
                    End If
                    vXmlWriter.WriteElementString("CodigoMunicipio", codigoMunicipio)
                End If

                ' Closes Servico.
                vXmlWriter.WriteEndElement()

                'Prestador
                vXmlWriter.WriteStartElement("Prestador")
                vXmlWriter.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                If Not String.IsNullOrWhiteSpace(dadosEmpresa.IM) Then
                    vXmlWriter.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                End If
                vXmlWriter.WriteEndElement()

                'Tomador
                vXmlWriter.WriteStartElement("Tomador")
                vXmlWriter.WriteStartElement("IdentificacaoTomador")
                vXmlWriter.WriteStartElement("CpfCnpj")
                ' CnpjCpf carries a "Cpf" or "Cnpj" marker that is stripped before writing, e.g.
                ' "Cpf12345678900" becomes Cpf 12345678900. If it has neither marker, CpfCnpj is
                ' left empty.
                If nota.CnpjCpf.Contains("Cpf") Then
                    vXmlWriter.WriteElementString("Cpf", nota.CnpjCpf.Replace("Cpf", ""))
                ElseIf nota.CnpjCpf.Contains("Cnpj") Then
                    vXmlWriter.WriteElementString("Cnpj", nota.CnpjCpf.Replace("Cnpj", ""))
                End If
                vXmlWriter.WriteEndElement()
                vXmlWriter.WriteEndElement()
                vXmlWriter.WriteElementString("RazaoSocial", nota.ClienteRazao)
                vXmlWriter.WriteStartElement("Endereco")
                vXmlWriter.WriteElementString("Endereco", nota.Endereco)
                ' The street number is omitted only when the configuration says NaoEnviar.
                If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    vXmlWriter.WriteElementString("Numero", nota.EnderecoNumero)
                End If
                If Not String.IsNullOrWhiteSpace(nota.ComplementoEndereco) Then
                    vXmlWriter.WriteElementString("Complemento", nota.ComplementoEndereco)
                End If
                vXmlWriter.WriteElementString("Bairro", nota.Bairro)
                vXmlWriter.WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                vXmlWriter.WriteElementString("Uf", nota.Estado)
                If Not String.IsNullOrWhiteSpace(nota.Cep) Then
                    vXmlWriter.WriteElementString("Cep", nota.Cep)
                End If
                vXmlWriter.WriteEndElement()
                ' Closes Tomador, then InfRps, then Rps, in that order.
                vXmlWriter.WriteEndElement()
                vXmlWriter.WriteEndElement()
                vXmlWriter.WriteEndElement()
            Next

            ' Closes ListaRps and LoteRps. The root gets a full end tag.
            vXmlWriter.WriteEndElement()
            vXmlWriter.WriteEndElement()
            vXmlWriter.WriteFullEndElement()
            Finally
                ' Closing in Finally releases the file handle even when a write throws. The
                ' exception still reaches the caller.
                vXmlWriter.Close()
            End Try
            vXmlWriter = Nothing

            Return File.Exists(path)

        End Function

        ''' <summary>
        ''' Returns the path of the lot file, or an empty string when the file is not written or any
        ''' step fails. Passing both rpsSubstituido and numeroRps selects the substitution path
        ''' instead of the lot path.
        ''' </summary>
        Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados), Optional ByVal rpsSubstituido As String = "", Optional numeroRps As String = "") As String
            Dim path As String = String.Empty

            If Not String.IsNullOrWhiteSpace(rpsSubstituido) AndAlso Not String.IsNullOrWhiteSpace(numeroRps) Then
                path = RetornaPathPorServico(Enumeradores.Servicos.SubstituirNfse, False, 0, rpsSubstituido, numeroRps, vSERIE, vCODEMPRESA, "", False)
            Else
                path = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
            End If

            Try

                ' Descriptions as received, so that each per-note pass starts from the same text.
                Dim descricoesOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)

                ' A missing lot file stops the method before any per-note file is written.
                If Not MontarXml(listaNotas, path) Then
                    Return String.Empty
                End If

                listaNotas.ForEach(
                    Sub(x As NotaDados)
                        ' Each note is also written alone to a temporary file in the startup
                        ' folder, named by RPS number and series, so GravarXmlRps can store that
                        ' RPS's XML.
                        Dim tempPath As String = String.Format("{0}\TempIssIntelWs{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                        ' The same NotaDados objects go through MontarXml a second time, so their
                        ' Discriminacao is first put back to the text held before the first pass.
                        x.DiscriminacaoServico = descricoesOriginais(listaNotas.IndexOf(x))
                        ' The returned flag is ignored here. After this pass the notes hold the
                        ' modified description from the per-note file.
                        MontarXml(New List(Of NotaDados) From {x}, tempPath)
                        GravarXmlRps(tempPath, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                        ' The temporary file is removed once stored. If storing throws, the catch
                        ' below handles it.
                        File.Delete(tempPath)
                    End Sub)

            Catch ex As Exception
                ' On failure the SQL transaction is finished and the error is shown in a message
                ' box. The empty path tells the caller that nothing usable was produced.
                path = String.Empty
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Information, "Atenção")
            End Try

            Return path
        End Function

        ''' <summary>
        ''' Writes a lot status query by protocol. The file name encodes lot, protocol and company
        ''' padded to four digits, with "_H" for the test environment. Lot 15, protocol ABC, company
        ''' 27 in production gives ConsultarLoteRps15_PABC_E0027.xml.
        ''' </summary>
        Public Shared Function ConsultarLoteRps(ByVal protocolo As String, ByVal numeroLote As String, ByVal codigoEmpresa As String) As String
            Dim path = PATH_Consultas & String.Format("ConsultarLoteRps{0}_P{1}_E{2}{3}", numeroLote, protocolo, codigoEmpresa.PadLeft(4, "0"), If(dadosConfigurador.AmbienteProducao, ".xml", "_H.xml"))
            Dim _xmlWriter As New XmlTextWriter(path, System.Text.Encoding.UTF8)
            _xmlWriter.Formatting = Formatting.Indented
            _xmlWriter.WriteStartDocument()
            _xmlWriter.WriteStartElement("ConsultarLoteRpsEnvio")
            _xmlWriter.WriteElementString("Protocolo", protocolo)
            _xmlWriter.WriteStartElement("Prestador")
            _xmlWriter.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
            _xmlWriter.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
            _xmlWriter.WriteEndElement()
            _xmlWriter.WriteFullEndElement()
            _xmlWriter.Close()
            Return path
        End Function

        ''' <summary>
        ''' Writes a query for the NFS-e generated from one RPS, naming the file by lot, RPS number,
        ''' series and padded company code.
        ''' </summary>
        Public Shared Function ConsultarNfsePorRps(ByVal codigoEmpresa As String, ByVal numeroRps As String, ByVal serie As String, numeroLote As String) As String

            Dim path = PATH_Consultas & String.Format("ConsultarNfseRps_L{0}_Rps{1}_{2}_E{3}{4}", numeroLote, numeroRps, serie, codigoEmpresa.PadLeft(4, "0"), If(dadosConfigurador.AmbienteProducao, ".xml", "_H.xml"))
            Dim _xmlWriter As New XmlTextWriter(path, System.Text.Encoding.UTF8)
            _xmlWriter.Formatting = Formatting.Indented
            _xmlWriter.WriteStartDocument()
            _xmlWriter.WriteStartElement("ConsultarNfseRpsEnvio")
            _xmlWriter.WriteStartElement("Prestador")
            _xmlWriter.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
            _xmlWriter.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
            _xmlWriter.WriteEndElement()
            _xmlWriter.WriteStartElement("IdentificacaoRps")
            _xmlWriter.WriteElementString("Tipo", dadosConfigurador.TipoRps)
            _xmlWriter.WriteElementString("Serie", serie)
            _xmlWriter.WriteElementString("Numero", numeroRps)
            _xmlWriter.WriteEndElement()
            ' Closes the root ConsultarNfseRpsEnvio.
            _xmlWriter.WriteEndElement()
            _xmlWriter.Close()
            Return path
        End Function

        ''' <summary>
        ''' Writes a cancellation request for one NFS-e, identified by the company's municipality,
        ''' registration and CNPJ plus the note number, and returns the file path in the
        ''' cancellations folder.
        ''' </summary>
        Public Shared Function CancelarNfse(ByVal numeroNfse As String, ByVal codigoCancelamento As String, ByVal codigoEmpresa As String) As String
            Dim path = PATH_Cancelamentos & String.Format("CancelarNfse{0}_E{1}{2}", numeroNfse, codigoEmpresa.PadLeft(4, "0"), If(dadosConfigurador.AmbienteProducao, ".xml", "_H.xml"))
            Dim _xmlWriter As New XmlTextWriter(path, System.Text.Encoding.UTF8)
            _xmlWriter.Formatting = Formatting.Indented
            _xmlWriter.WriteStartDocument()
            _xmlWriter.WriteStartElement("CancelarNfseEnvio")
            _xmlWriter.WriteStartElement("Pedido")
            _xmlWriter.WriteStartElement("InfPedidoCancelamento")
            _xmlWriter.WriteStartElement("IdentificacaoNfse")
            _xmlWriter.WriteElementString("CodigoMunicipio", dadosEmpresa.IBGE)
            _xmlWriter.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
            _xmlWriter.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
            _xmlWriter.WriteElementString("Numero", numeroNfse)
            _xmlWriter.WriteEndElement()
            _xmlWriter.WriteElementString("CodigoCancelamento", codigoCancelamento)
            _xmlWriter.WriteEndElement()
            _xmlWriter.WriteEndElement()
            _xmlWriter.WriteEndElement()
            _xmlWriter.Close()
            Return path
        End Function

        ''' <summary>
        ''' Sends a generated request file and saves the reply under the responses folder with the
        ''' same file name. It returns True when that reply file exists. A failed request, or an
        ''' exception with no reply text, returns False.
        ''' </summary>
        Public Shared Function TransmitirServicos(ByVal servico As Enumeradores.Servicos, ByVal arquivoGerado As String, ByVal certificado As X509Certificate2) As Boolean

            Dim xmlRetorno As String = String.Empty
            Dim RespostaWebServiceArquivo As String = PATH_Respostas & Path.GetFileName(arquivoGerado)

            Try

                ' The web service operation name comes from the service type and is used as the
                ' body element.
                Dim tipoChamadaWs As String = PadraoAbrasf.ObtemNomeMetodoWebServiceV100(servico)

                Dim doc As New XmlDocument()
                doc.Load(arquivoGerado)

                ' The request file's XML declaration is removed before embedding, since a
                ' declaration cannot sit inside the envelope. The Replace only matches this exact
                ' declaration text.
                Dim soapEnv As String = String.Format("<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:api=""https://eunapolis-ba.issintegra.com.br/webservices/abrasf/api"">" & vbCrLf &
                               "                               <soap:Header/>" & vbCrLf &
                               "                               <soap:Body>" & vbCrLf &
                               "                                  <api:{0}>" & vbCr &
                               "                                    {1}" & vbCr &
                               "                                  </api:{2}>" & vbCrLf &
                               "                               </soap:Body>" & vbCrLf &
                               "                            </soap:Envelope>", tipoChamadaWs, doc.OuterXml.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", String.Empty), tipoChamadaWs)

                ' The endpoint is the configured web service address with "wsdl" replaced by
                ' "api".
                Dim urlWs As String = dadosConfigurador.UrlWebService.Replace("wsdl", "api")

                If RequisicaoWebServiceRestSharp(servico, tipoChamadaWs, urlWs, soapEnv, xmlRetorno, certificado, False, Nothing, True, False, False, False, Nothing, "") Then

                    ' The reply is normalized before loading, so the saved file is what
                    ' ProcessarResposta reads.
                    xmlRetorno = NormalizaXml(xmlRetorno, True, False)

                    doc.LoadXml(xmlRetorno)
                    doc.Save(RespostaWebServiceArquivo)

                    Return File.Exists(RespostaWebServiceArquivo)
                End If

            Catch ex As Exception

                ' If a reply arrived but could not be handled, it is stored in the standard
                ' error-message layout and True is returned, so the caller still processes a
                ' response file.
                If Not String.IsNullOrWhiteSpace(xmlRetorno) Then
                    GravarRetornoWsXmlPadrao(servico, xmlRetorno, RespostaWebServiceArquivo, "MensagemRetorno", "Mensagem", "ListaMensagemRetorno")
                    Return True
                Else
                    finalizarSqlTransaction()
                    MsgBox(GetExceptionInfo(ex, "TransmitirServicos"), MsgBoxStyle.Information, "Atenção")
                End If

            End Try

            Return False

        End Function

        ''' <summary>
        ''' Delegates to the shared response parser, also asking it to read the LinkPdf field inside
        ''' InfNfse.
        ''' </summary>
        Public Shared Function ProcessarResposta(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable

            Dim camposAdicionais As New Tuple(Of String, String)("InfNfse", "LinkPdf")

            Return ProcessarRespostaCompleta(servico, arquivoResposta, numeroRps, serieRps, numeroNfse, True, False, camposAdicionais)

        End Function

        ''' <summary>
        ''' True only when the company city exactly matches an entry in the list. The comparison is
        ''' case-sensitive, so other spellings give False.
        ''' </summary>
        Private Shared Function Utiliza6CasasDecimais() As Boolean

            Dim prefeituras As String() = {"XINGUARA"}

            Return prefeituras.Contains(dadosEmpresa.Cidade)

        End Function

    End Class
End Namespace
