' Produces ABRASF-style EnviarLoteRpsEnvio XML for a lot of notes, plus one single-RPS XML per
' note that is stored through Util.Funcoes.GravarXmlRps. GerarXml writes the batch file with
' MontarXml. It then restores each note's original description, calls MontarXml on a one-item list
' into a temporary file, stores that file and deletes it. MontarXml assigns to note fields while
' writing, which is why descriptions are captured first. Failures end the SQL transaction, show a
' message and yield False or an empty path.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Integracoes
Public Class BhIssDigital

    ''' <summary>
    ''' Writes one LoteRps containing every note in listaNotas to path, using the shared lot number
    ''' and company data. Returns False after showing a message when writing fails. It assigns to
    ''' the nature of operation and the description of each note as it goes.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of Models.NotaDados), path As String) As Boolean
        Dim xwXml As New XmlTextWriter(path, System.Text.Encoding.UTF8)
        xwXml.Formatting = System.Xml.Formatting.Indented

        Try

            xwXml.WriteStartDocument()
            xwXml.WriteStartElement("EnviarLoteRpsEnvio", "http://www.abrasf.org.br/nfse.xsd")
            xwXml.WriteStartElement("LoteRps")
            ' Lot Id is "Id", the lot number, then "LOTE": lot 15 gives "Id15LOTE".
            xwXml.WriteAttributeString("Id", String.Format("Id{0}LOTE", Util.Funcoes.vNUMEROLOTE))
            xwXml.WriteAttributeString("versao", "1.00")
            xwXml.WriteElementString("NumeroLote", Util.Funcoes.vNUMEROLOTE)
            xwXml.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
            xwXml.WriteElementString("InscricaoMunicipal", Left(Util.Funcoes.dadosEmpresa.IM, 15))
            xwXml.WriteElementString("QuantidadeRps", listaNotas.Count.ToString())
            xwXml.WriteStartElement("ListaRps")

            For Each nota As Models.NotaDados In listaNotas
                With xwXml
                    .WriteStartElement("Rps")
                    .WriteStartElement("InfRps")
                    ' Joins number and series: RPS 120 series A gives "Id120A".
                    .WriteAttributeString("Id", String.Format("Id{0}{1}", nota.NumeroRps, nota.SerieRps))

                    .WriteStartElement("IdentificacaoRps")
                    .WriteElementString("Numero", nota.NumeroRps)
                    .WriteElementString("Serie", nota.SerieRps)
                    .WriteElementString("Tipo", Util.Funcoes.dadosConfigurador.TipoRps)
                    .WriteEndElement()

                    .WriteElementString("DataEmissao", nota.DataEmissao)

                    ' Nature code 4 is written as 5, and the note keeps the new value, which the
                    ' CodigoMunicipio choice below also sees.
                    Select Case nota.ClienteNaturezaOperacao
                        Case "4"
                            nota.ClienteNaturezaOperacao = "5"
                        Case Else

                    End Select

                    .WriteElementString("NaturezaOperacao", nota.ClienteNaturezaOperacao)

                    ' RegimeEspecialTributacao appears only for Simples Nacional companies whose
                    ' configured regime is not "0".
                    If Util.Funcoes.dadosEmpresa.OptanteSimples = True AndAlso Util.Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then
                        .WriteElementString("RegimeEspecialTributacao", Util.Funcoes.dadosConfigurador.RegimeTributacao)
                    End If

                    .WriteElementString("OptanteSimplesNacional", If(Util.Funcoes.dadosEmpresa.OptanteSimples, "1", "2"))
                    .WriteElementString("IncentivadorCultural", If(Util.Funcoes.dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                    .WriteElementString("Status", nota.Status)
                    .WriteStartElement("Servico")
                    .WriteStartElement("Valores")
                    .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("ValorDeducoes", "0.00")
                    ' Each federal retention is written only when its Deduz flag is set, otherwise
                    ' "0.00"; invariant culture keeps a point as the decimal separator.
                    .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))
                    .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))

                    ' ValorIssRetido repeats ValorIss and appears only when ISS is retained.
                    If If(nota.DeduzISS, "1", "2") = "1" Then
                        .WriteElementString("ValorIssRetido", nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    End If

                    .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("Aliquota", nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture))
                    .WriteElementString("DescontoIncondicionado", "0.00")
                    .WriteElementString("DescontoCondicionado", "0.00")
                    .WriteEndElement()

                    ' Places a point between the first two and the last two characters: "1401"
                    ' becomes "14.01".
                    .WriteElementString("ItemListaServico", Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2))
                    .WriteElementString("CodigoTributacaoMunicipio", nota.CodigoTributacaoMunicipio)

                    ' For OS operations with SeparaServicos set, each item is added on its own
                    ' line as "description - R$: value" and ends with a line break.
                    If Util.Funcoes.dadosConfigurador.SeparaServicos = True AndAlso nota.Operacao.Contains("OS") Then
                        nota.DiscriminacaoServico &= vbNewLine
                        Dim item As New Models.ItemOS
                        For i As Integer = 0 To nota.ListaItensOS.Count - 1
                            item = nota.ListaItensOS(i)
                            nota.DiscriminacaoServico &= item.Descricao & " - R$: " & Format(item.ValorTotal, "0.00") & vbNewLine
                        Next
                    End If

                    ' The due date gets its own leading line break only when no item list was
                    ' added, since that list already ends with one.
                    If Util.Funcoes.dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then
                        If Util.Funcoes.dadosConfigurador.SeparaServicos = True AndAlso nota.Operacao.Contains("OS") Then
                            nota.DiscriminacaoServico &= "VENCIMENTO: " & nota.DataVencimento
                        Else
                            nota.DiscriminacaoServico &= vbNewLine & "VENCIMENTO: " & nota.DataVencimento
                        End If
                    End If

                    nota.DiscriminacaoServico &= nota.ObservacoesServico

                    ' One trailing two-character line break is removed before the text is cut to
                    ' 2000 characters.
                    nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith(vbNewLine), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 2), nota.DiscriminacaoServico)
                    .WriteElementString("Discriminacao", Left(nota.DiscriminacaoServico, 2000))

                    ' The service municipality is IbgePrestacaoServico when filled. Otherwise,
                    ' unit 391 with nature 1 uses the company IBGE. Any other case uses
                    ' IbgeIncidenciaIss, or the client's general IBGE code when that is blank.
                    If Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico) Then
                        .WriteElementString("CodigoMunicipio", nota.IbgePrestacaoServico)
                    Else
                        Dim ibge As String = String.Empty

                        If Util.Funcoes.dadosEmpresa.Unidade = "391" AndAlso nota.ClienteNaturezaOperacao = "1" Then
                            ibge = Util.Funcoes.dadosEmpresa.IBGE
                        Else
                            ibge = If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeClienteDadosGerais)
                        End If

                        .WriteElementString("CodigoMunicipio", ibge)
                    End If


                    ' Closes Servico.
                    .WriteEndElement()

                    .WriteStartElement("Prestador")
                    .WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)

                    If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", Left(Util.Funcoes.dadosEmpresa.IM, 15))
                    End If

                    .WriteEndElement()

                    .WriteStartElement("Tomador")
                    .WriteStartElement("IdentificacaoTomador")

                    .WriteStartElement("CpfCnpj")

                    If nota.CnpjCpf.Contains("Cpf") Then
                        ' Right keeps the last 11 or 14 characters, dropping the "Cpf" or "Cnpj"
                        ' marker that precedes the digits.
                        .WriteElementString("Cpf", Right(nota.CnpjCpf, 11))
                    Else
                        .WriteElementString("Cnpj", Right(nota.CnpjCpf, 14))
                    End If

                    .WriteEndElement()

                    If nota.ClienteInscricaoMunicipal <> String.Empty Then
                        .WriteElementString("InscricaoMunicipal", Left(nota.ClienteInscricaoMunicipal, 15))
                    End If

                    ' Closes IdentificacaoTomador after the optional municipal registration.
                    .WriteEndElement()
                    .WriteElementString("RazaoSocial", Left(nota.ClienteRazao, 115))
                    .WriteStartElement("Endereco")
                    .WriteElementString("Endereco", Left(nota.Endereco, 125))
                    If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then .WriteElementString("Numero", Left(nota.EnderecoNumero, 10))
                    If nota.ComplementoEndereco <> String.Empty Then .WriteElementString("Complemento", Left(nota.ComplementoEndereco, 60))
                    .WriteElementString("Bairro", Left(nota.Bairro, 60))
                    .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                    .WriteElementString("Uf", nota.Estado)
                    .WriteElementString("Cep", nota.Cep)

                    .WriteEndElement()

                    ' Contato is written only when a phone or e-mail is present, and each child
                    ' only when its own value is filled.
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

                    ' These three ends close Tomador, InfRps and Rps.
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteFullEndElement()
                End With
            Next

            ' Closing the writer also ends the still-open ListaRps, LoteRps and root element, and
            ' releases the file.
            xwXml.Close()
        Catch ex As Exception
            ' The writer is closed on failure as well, so the file is not left open.
            xwXml.Close()
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the batch XML path, or an empty string when the batch or any per-note step fails.
    ''' </summary>
    Public Shared Function GerarXml(listaNotas As List(Of Models.NotaDados)) As String
        Dim fullPath As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, "", False)

        Try

            ' MontarXml appends items, due date and observations to each description. Resetting
            ' every note to this snapshot before its single-RPS pass keeps those additions from
            ' appearing twice.
            Dim descricoesOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)

            ' When MontarXml returns False it has already shown its message and ended the
            ' transaction.
            If Not MontarXml(listaNotas, fullPath) Then
                Return String.Empty
            End If

            listaNotas.ForEach(Sub(x)
                                   ' The temporary file goes in the application folder, named by
                                   ' number and series: RPS 120 series A gives
                                   ' TempBhIssDigital120_A.xml.
                                   Dim arquivoTemp As String = String.Format("{0}\TempBhIssDigital{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                   x.DiscriminacaoServico = descricoesOriginais(listaNotas.IndexOf(x))
                                   MontarXml(New List(Of Models.NotaDados) From {x}, arquivoTemp)
                                   ' The single-RPS XML is stored against company, lot, number and
                                   ' series, after which the temporary file is deleted.
                                   Util.Funcoes.GravarXmlRps(arquivoTemp, Util.Funcoes.dadosEmpresa.CodEmpresa, Util.Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(arquivoTemp)
                               End Sub)
        Catch ex As Exception

            ' The cleared path tells the caller that the lot XML must not be sent.
            fullPath = String.Empty
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return fullPath
    End Function

End Class
End Namespace
