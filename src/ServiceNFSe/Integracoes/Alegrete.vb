' Builds an ABRASF-style EnviarLoteRpsEnvio XML for a batch of RPS notes and saves it to a path
' chosen for the send-lot service. GerarXml picks the path, deletes any earlier file and calls
' MontarXml once for the whole batch. It then calls MontarXml again for each note on its own,
' writing a temporary file that is passed to Funcoes.GravarXmlRps and then deleted. Both methods
' read shared values (vNUMEROLOTE, dadosEmpresa, dadosConfigurador) set elsewhere, and MontarXml
' rewrites each note's DiscriminacaoServico, so the per-note pass sees text already changed by the
' batch pass. On failure each method calls finalizarSqlTransaction and shows a message box.
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports System.Xml

Namespace Integracoes
    Public Class Alegrete
        ''' <summary>
        ''' Writes one XML document to path for the given notes and returns True, or returns False
        ''' after showing the error; the writer is closed in both cases, so a failure can leave a
        ''' partially written file behind.
        ''' </summary>
        Private Shared Function MontarXml(listaNotas As List(Of NotaDados), path As String) As Boolean
            Dim writer As XmlTextWriter

            writer = New XmlTextWriter(path, System.Text.Encoding.UTF8)
            writer.Formatting = Formatting.Indented

            Try
                writer.WriteStartDocument()

                writer.WriteStartElement("EnviarLoteRpsEnvio")
                writer.WriteAttributeString("xmlns", "http://www.abrasf.org.br/ABRASF/arquivos/nfse.xsd")

                writer.WriteStartElement("LoteRps")
                writer.WriteAttributeString("id", CInt(vNUMEROLOTE))
                writer.WriteElementString("NumeroLote", vNUMEROLOTE)
                writer.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                writer.WriteElementString("InscricaoMunicipal", Left(dadosEmpresa.IM, 15))
                ' QuantidadeRps is taken from the same list that the loop below writes, so it
                ' matches the number of Rps elements in ListaRps.
                writer.WriteElementString("QuantidadeRps", listaNotas.Count.ToString)

                writer.WriteStartElement("ListaRps")
                For Each nota As NotaDados In listaNotas
                    With writer
                        .WriteStartElement("Rps")

                        .WriteStartElement("InfRps")
                        .WriteAttributeString("id", "rps:" & nota.NumeroRps)

                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", nota.NumeroRps)
                        .WriteElementString("Serie", nota.SerieRps)
                        .WriteElementString("Tipo", dadosConfigurador.TipoRps)
                        .WriteEndElement()

                        .WriteElementString("DataEmissao", nota.DataEmissao)
                        .WriteElementString("NaturezaOperacao", nota.ClienteNaturezaOperacao)
                        ' Boolean flags become the codes "1" for yes and "2" for no;
                        ' IncentivadorCultural and IssRetido follow the same convention.
                        .WriteElementString("OptanteSimplesNacional", If(dadosEmpresa.OptanteSimples, "1", "2"))
                        .WriteElementString("IncentivadorCultural", If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                        .WriteElementString("Status", nota.Status)

                        .WriteStartElement("Servico")

                        .WriteStartElement("Valores")
                        ' Amounts use two decimals with the invariant culture, so the separator is
                        ' a dot whatever the machine's regional settings, e.g. 1234.5 is written
                        ' as "1234.50"; Aliquota below uses four decimals.
                        .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducoes", "0.00")
                        ' Each federal tax carries its amount only when its Deduz flag marks it as
                        ' withheld; otherwise "0.00" is sent.
                        .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))
                        .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                        ' ValorIss above carries the tax amount in every case, while
                        ' ValorIssRetido repeats it only when ISS is withheld.
                        If nota.DeduzISS Then
                            .WriteElementString("ValorIssRetido", nota.ValorISS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                        Else
                            .WriteElementString("ValorIssRetido", "0.00")
                        End If
                        .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("BaseCalculo", nota.BaseISS.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("Aliquota", nota.AliquotaISS.ToString("F4", Globalization.CultureInfo.InvariantCulture))
                        ' The net value uses ValorLiquido only when ISS is withheld; otherwise it
                        ' is ValorServicos less the federal taxes that were withheld.
                        If nota.DeduzISS Then
                            .WriteElementString("ValorLiquidoNfse", nota.ValorLiquido.ToString("F2", Globalization.CultureInfo.InvariantCulture))
                        Else
                            ' Example: ValorServicos 1000.00 with PIS 6.50 withheld and no other
                            ' tax withheld gives 1000.00 - 6.50 = "993.50".
                            .WriteElementString("ValorLiquidoNfse", (nota.ValorServicos - If(nota.DeduzPIS, nota.ValorPIS, 0) - If(nota.DeduzCOFINS, nota.ValorCOFINS, 0) - If(nota.DeduzINSS, nota.ValorINSS, 0) - If(nota.DeduzIR, nota.ValorIR, 0) - If(nota.DeduzCSLL, nota.ValorCSLL, 0)).ToString("F2", Globalization.CultureInfo.InvariantCulture))
                        End If
                        .WriteElementString("DescontoIncondicionado", "0.00")
                        .WriteElementString("DescontoCondicionado", "0.00")
                        .WriteEndElement()

                        ' Joins the first two and last two characters of ItemListaServico with a
                        ' dot, e.g. "0105" becomes "01.05"; any middle characters of a longer code
                        ' are dropped.
                        .WriteElementString("ItemListaServico", Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2))
                        ' The municipal tax code is also sent as CodigoCnae, and both elements are
                        ' left out when it is empty.
                        If nota.CodigoTributacaoMunicipio <> String.Empty Then
                            .WriteElementString("CodigoCnae", nota.CodigoTributacaoMunicipio)
                            .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)
                        End If


                        ' With separated services the description is rebuilt from the note's item
                        ' list, each item ending with the "#BR#" marker; otherwise the existing
                        ' description is kept unchanged.
                        If dadosConfigurador.SeparaServicos Then 'Monta discriminação de acordo com tipo de nota
                            If nota.Operacao.Contains("OS") Then
                                nota.DiscriminacaoServico = ""
                                Dim itemOS As New ItemOS
                                For i As Integer = 0 To nota.ListaItensOS.Count - 1
                                    itemOS = nota.ListaItensOS.Item(i)
                                    ' Each OS item adds its description and total with two
                                    ' decimals in the machine's number format, e.g. "Revisao - R$:
                                    ' 150,00#BR#".
                                    nota.DiscriminacaoServico += itemOS.Descricao & " - R$: " & Format(itemOS.ValorTotal, "0.00") & "#BR#"
                                Next
                            ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                                nota.DiscriminacaoServico = ""
                                Dim itemAdicional As New ItemServicosAdicionais
                                For i As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                    itemAdicional = nota.ListaItensServicosAdicionais.Item(i)
                                    ' With a single additional item only its description is used;
                                    ' with two or more, each one gets its unit price appended.
                                    If nota.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                        nota.DiscriminacaoServico += itemAdicional.Descricao & "#BR#"
                                    Else
                                        nota.DiscriminacaoServico += itemAdicional.Descricao & " - R$: " & Format(itemAdicional.ValorUnitario, "0.00") & "#BR#"
                                    End If
                                Next
                            End If
                        End If

                        ' The EndsWith check stops the due date from being appended a second time
                        ' when MontarXml runs again on the same note object, as in GerarXml's
                        ' per-note pass.
                        If dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty AndAlso Not nota.DiscriminacaoServico.EndsWith("Vencimento: " & nota.DataVencimento) Then
                            ' In separated mode the last item already ends with "#BR#", so no
                            ' separator is added before the due date.
                            If dadosConfigurador.SeparaServicos Then
                                nota.DiscriminacaoServico += "Vencimento: " & nota.DataVencimento
                            Else
                                nota.DiscriminacaoServico += "#BR#" & "Vencimento: " & nota.DataVencimento
                            End If
                        End If
                        ' Drops a trailing "#BR#" (four characters), e.g. "A - R$: 10,00#BR#"
                        ' becomes "A - R$: 10,00".
                        nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith("#BR#"), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 4), nota.DiscriminacaoServico)

                        ' Special characters are removed and the result is cut to 2000 characters
                        ' only after all the edits above.
                        .WriteElementString("Discriminacao", Left(removerCaracteresEspeciais(nota.DiscriminacaoServico), 2000))
                        ' The service municipality uses the place-of-service IBGE code and falls
                        ' back to the note's own code when that one is blank.
                        .WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeNotaFiscal))
                        .WriteEndElement() 'item servico

                        .WriteStartElement("Prestador")
                        .WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                        ' Here the municipal registration is written only when present, whereas
                        ' the LoteRps header writes it in every case.
                        If dadosEmpresa.IM <> String.Empty Then
                            .WriteElementString("InscricaoMunicipal", Left(dadosEmpresa.IM, 15))
                        End If
                        .WriteEndElement()

                        .WriteStartElement("Tomador")

                        .WriteStartElement("IdentificacaoTomador")
                        .WriteStartElement("CpfCnpj")
                        ' CnpjCpf holds a "Cpf" or "Cnpj" marker together with the digits; the
                        ' last 11 characters are taken for a CPF and the last 14 for a CNPJ.
                        If nota.CnpjCpf.Contains("Cpf") Then
                            .WriteElementString("Cpf", Right(nota.CnpjCpf, 11))
                        Else
                            .WriteElementString("Cnpj", Right(nota.CnpjCpf, 14))
                        End If
                        .WriteEndElement() 'CpfCnpj

                        .WriteEndElement() 'IdentificacaoTomador

                        .WriteElementString("RazaoSocial", Left(nota.ClienteRazao, 115))

                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", Left(nota.Endereco, 125))

                        ' The street number is left out only when the configuration says
                        ' NaoEnviar.
                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("Numero", Left(nota.EnderecoNumero, 10))
                        End If

                        If nota.ComplementoEndereco <> String.Empty Then
                            .WriteElementString("Complemento", Left(nota.ComplementoEndereco, 60))
                        End If

                        .WriteElementString("Bairro", Left(nota.Bairro, 60))
                        .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                        .WriteElementString("Uf", nota.Estado)
                        .WriteElementString("Cep", nota.Cep)
                        .WriteEndElement() 'endereço

                        ' Contato is written only when a phone or an e-mail exists, and each child
                        ' element only when its own value is non-empty.
                        If nota.ClienteTelefone <> String.Empty Or nota.ClienteEmailNotaDigital <> String.Empty Then
                            .WriteStartElement("Contato")
                            If nota.ClienteTelefone <> String.Empty Then
                                .WriteElementString("Telefone", nota.ClienteTelefone)
                            End If
                            If nota.ClienteEmailNotaDigital <> String.Empty Then
                                .WriteElementString("Email", Left(nota.ClienteEmailNotaDigital, 80))
                            End If
                            .WriteEndElement()
                        End If

                        .WriteEndElement() 'tomador

                        .WriteEndElement() 'Inf rps
                        .WriteEndElement() 'rps
                    End With
                Next
                ' Only ListaRps is closed explicitly; LoteRps and the root stay open and are ended
                ' by writer.Close, which closes any open elements and releases the file.
                writer.WriteFullEndElement() 'ListaRps
                writer.Close()

            Catch ex As Exception
                writer.Close()
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Returns the path of the batch XML, or an empty string when MontarXml fails or any later
        ''' step throws.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of NotaDados)) As String
            Dim path As String
            ' The path comes from the shared lot number, note range, series and company values for
            ' the EnviarLoteRps service.
            path = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

            Try
                If IO.File.Exists(path) Then
                    IO.File.Delete(path)
                End If

                ' MontarXml has already shown the error and finished the transaction, so only the
                ' empty string is returned here.
                If Not MontarXml(listaNotas, path) Then
                    Return String.Empty
                End If

                listaNotas.ForEach(
                    Sub(x)
                        ' Each note gets its own temporary file in the application folder, named
                        ' by RPS number and series, e.g. RPS 15 series "A" gives
                        ' TempAlegrete15_A.xml.
                        Dim pathPorRps As String = String.Format("{0}\TempAlegrete{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                        MontarXml(New List(Of NotaDados) From {x}, pathPorRps)
                        ' Stores the single-note XML under company, lot, RPS number and series
                        ' before the temporary file is removed.
                        Funcoes.GravarXmlRps(pathPorRps, dadosEmpresa.CodEmpresa, vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                        IO.File.Delete(pathPorRps)
                    End Sub
                 )

            Catch ex As Exception
                ' An exception from the per-note pass also clears the returned path, even though
                ' the batch file was already written.
                path = String.Empty
                finalizarSqlTransaction()
                MsgBox(GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            End Try
            Return path
        End Function
    End Class
End Namespace
