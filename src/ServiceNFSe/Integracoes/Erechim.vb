' Builds a synchronous RPS batch XML for a list of service notes and writes it to disk: one file
' for the whole batch, plus one temporary file per note. GerarXml resolves the batch path from
' shared Util state and calls MontarXml for the full list. Only if that succeeds does it write
' each note alone, hand each temporary file to Util.GravarXmlRps and delete it. MontarXml reads
' company and configuration data from Util and rewrites each note's DiscriminacaoServico in place,
' so the single-note pass sees text already changed by the batch pass. RetornaMunicipioIncidencia
' picks each note's incidence municipality code.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Integracoes
    Public Class Erechim

        ''' <summary>
        ''' Returns True only when the whole file was written. On any exception it closes the
        ''' writer, ends the shared SQL transaction through Util.finalizarSqlTransaction, shows a
        ''' message box and returns False. Nesting follows the Start/End calls, so each
        ''' WriteEndElement closes the most recently opened element and the calls must stay paired.
        ''' </summary>
        Private Shared Function MontarXml(listaNotas As List(Of Models.NotaDados), path As String) As Boolean
            ' Passing False omits the byte-order mark, so the file begins directly with the XML
            ' declaration.
            Dim encoding As New UTF8Encoding(False)
            ' The writer is created outside the Try, so a failure to open the path is not handled
            ' here and reaches the caller's own Catch.
            Dim objGravarXml As XmlTextWriter = New XmlTextWriter(path, encoding)

            objGravarXml.Formatting = Formatting.Indented

            Try
                objGravarXml.WriteStartDocument()
                ' The root declares the namespace as default; every later element is written
                ' unprefixed and so falls in that namespace.
                objGravarXml.WriteStartElement("EnviarLoteRpsSincronoEnvio", "http://www.abrasf.org.br/nfse.xsd")
                objGravarXml.WriteStartElement("LoteRps")
                ' The batch Id and NumeroLote both come from Util.vNUMEROLOTE; for example, batch
                ' 57 gives Id "Lote_57".
                objGravarXml.WriteAttributeString("Id", "Lote_" & Util.vNUMEROLOTE)
                objGravarXml.WriteElementString("NumeroLote", Util.vNUMEROLOTE)
                objGravarXml.WriteStartElement("CpfCnpj")
                objGravarXml.WriteElementString("Cnpj", Util.dadosEmpresa.CNPJ)
                objGravarXml.WriteEndElement()
                objGravarXml.WriteElementString("InscricaoMunicipal", Util.dadosEmpresa.IM)
                ' This matches the number of Rps elements written below, because each note in the
                ' list yields exactly one.
                objGravarXml.WriteElementString("QuantidadeRps", listaNotas.Count.ToString())
                objGravarXml.WriteStartElement("ListaRps")

                For Each nota As Models.NotaDados In listaNotas

                    With objGravarXml
                        .WriteStartElement("Rps")
                        .WriteStartElement("InfDeclaracaoPrestacaoServico")
                        ' The Id is the RPS number left-padded with zeros to 10 characters: "123"
                        ' becomes "0000000123", and a longer number is written unchanged.
                        .WriteAttributeString("Id", nota.NumeroRps.PadLeft(10, "0"c))

                        ' This inner Rps sits inside InfDeclaracaoPrestacaoServico and is closed
                        ' before Competencia. The outer Rps opened above is closed at the end of
                        ' the note.
                        .WriteStartElement("Rps")

                        .WriteStartElement("IdentificacaoRps")
                        .WriteElementString("Numero", nota.NumeroRps)
                        .WriteElementString("Serie", nota.SerieRps)
                        .WriteElementString("Tipo", Util.dadosConfigurador.TipoRps)
                        .WriteEndElement()

                        ' DataEmissao is a string parsed by CDate under the current culture, and
                        ' only the date part is written. Competencia below reuses the same date.
                        .WriteElementString("DataEmissao", Format(CDate(nota.DataEmissao), "yyyy-MM-dd"))
                        .WriteElementString("Status", nota.Status) '1 - Normal | 2 - Cancelada

                        .WriteEndElement()

                        .WriteElementString("Competencia", Format(CDate(nota.DataEmissao), "yyyy-MM-dd"))
                        .WriteStartElement("Servico")
                        .WriteStartElement("Valores")
                        ' Invariant culture with F2 always gives a dot separator and two decimals;
                        ' for example, 1234.5 becomes "1234.50".
                        .WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("ValorDeducoes", "0.00")
                        ' Each retention is sent only when its Deduz flag is set; otherwise the
                        ' fixed "0.00" is written.
                        .WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                        .WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        .WriteElementString("ValorIss", nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                        ' The rate is divided by 100, shown with two decimals, and any comma is
                        ' swapped for a dot. For example, a parsed rate of 5 yields "0.05".
                        .WriteElementString("Aliquota", Format(CDec(nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", "."))
                        .WriteEndElement()
                        ' "1" marks ISS as withheld and "2" as not withheld; ResponsavelRetencao
                        ' below follows the same flag.
                        .WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))
                        ' Only the first and last two characters of the code are used, joined by a
                        ' dot; for example, "1401" becomes "14.01".
                        .WriteElementString("ItemListaServico", Microsoft.VisualBasic.Left(nota.ItemListaServico, 2) & "." & Microsoft.VisualBasic.Right(nota.ItemListaServico, 2))

                        ' When services are separated, the description is rebuilt from the item
                        ' list, discarding the note's text. An "OS" operation is tested first, so
                        ' an operation string containing both markers takes that branch.
                        If Util.dadosConfigurador.SeparaServicos Then
                            If nota.Operacao.Contains("OS") Then
                                nota.DiscriminacaoServico = ""
                                Dim itemOS As Models.ItemOS = New Models.ItemOS

                                For i As Integer = 0 To nota.ListaItensOS.Count - 1
                                    itemOS = nota.ListaItensOS(i)
                                    ' Each item becomes one line such as "Item - R$: 12.50".
                                    ' Format follows the current culture, so the separator may be
                                    ' a comma.
                                    nota.DiscriminacaoServico &= itemOS.Descricao & " - R$: " & Microsoft.VisualBasic.Format(itemOS.ValorTotal, "0.00") & vbCrLf
                                Next

                            ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                                nota.DiscriminacaoServico = ""

                                Dim itemServicoAdicional = New Models.ItemServicosAdicionais

                                For a As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                    itemServicoAdicional = nota.ListaItensServicosAdicionais(a)

                                    ' The first additional-service item contributes only its
                                    ' description; later items also carry their unit price.
                                    If a = 0 Then
                                        nota.DiscriminacaoServico &= itemServicoAdicional.Descricao & vbCrLf
                                    Else
                                        nota.DiscriminacaoServico &= itemServicoAdicional.Descricao & " - R$: " & Microsoft.VisualBasic.Format(itemServicoAdicional.ValorUnitario, "0.00") & vbCrLf
                                    End If
                                Next

                            End If
                        End If

                        ' With separated services the item text already ends in a line break, so the due
                        ' date is appended directly. Otherwise the separator is added first.
                        If Util.dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty AndAlso Not nota.DiscriminacaoServico.EndsWith("Vencimento: " & nota.DataVencimento) Then
                            ' The enclosing EndsWith check stops the due date being appended twice
                            ' when GerarXml writes the same note object again in its single-note
                            ' pass.
                            If Util.dadosConfigurador.SeparaServicos Then
                                nota.DiscriminacaoServico = nota.DiscriminacaoServico & "Vencimento: " & nota.DataVencimento
                            Else
                                nota.DiscriminacaoServico = nota.DiscriminacaoServico & vbCrLf & "Vencimento: " & nota.DataVencimento
                            End If
                        End If

                        ' Drops a trailing line break left by the last item.
                        nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith(vbCrLf), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 2), nota.DiscriminacaoServico)

                        ' The tax-transparency sentence is added only to the written text, not
                        ' stored back in the note. Because the result is cut to its first 2000
                        ' characters, a long description loses this sentence first.
                        If nota.usaTransparenciaImpostos = "1" Then

                            If nota.tipoIndiceUtilizado = "0" Then
                                .WriteElementString("Discriminacao", Microsoft.VisualBasic.Left(nota.DiscriminacaoServico & " Valor aproximado dos tributos: R$ " & nota.percentualPadrao.ToString(), 2000))
                            Else
                                .WriteElementString("Discriminacao", Microsoft.VisualBasic.Left(nota.DiscriminacaoServico & " Valor aproximado dos tributos: R$ " & nota.percentualServico.ToString() & " Fonte IBPT", 2000))
                            End If
                        Else
                            .WriteElementString("Discriminacao", Microsoft.VisualBasic.Left(nota.DiscriminacaoServico, 2000))
                        End If

                        ' The service municipality is IbgePrestacaoServico when it is not blank.
                        ' Otherwise units "30" and "414" use the client's general-data code and
                        ' all other units use the note's code.
                        If Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico) Then
                            .WriteElementString("CodigoMunicipio", nota.IbgePrestacaoServico)
                        Else
                            If (Util.dadosEmpresa.Unidade = "30") Or (Util.dadosEmpresa.Unidade = "414") Then
                                .WriteElementString("CodigoMunicipio", nota.IbgeClienteDadosGerais)
                            Else
                                .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                            End If
                        End If

                        .WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                        ' RetornaMunicipioIncidencia receives the raw four-character item code,
                        ' not the dotted form written above.
                        .WriteElementString("MunicipioIncidencia", RetornaMunicipioIncidencia(nota.ItemListaServico, nota.IbgeIncidenciaIss, nota.IbgeNotaFiscal))

                        ' ResponsavelRetencao is omitted entirely when ISS is not withheld.
                        If nota.DeduzISS Then
                            .WriteElementString("ResponsavelRetencao", "1")
                        End If

                        .WriteEndElement()
                        .WriteStartElement("Prestador")
                        .WriteStartElement("CpfCnpj")


                        .WriteElementString("Cnpj", Util.dadosEmpresa.CNPJ)
                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", Util.dadosEmpresa.IM)

                        .WriteEndElement()
                        .WriteStartElement("Tomador")
                        .WriteStartElement("IdentificacaoTomador")
                        .WriteStartElement("CpfCnpj")

                        ' CnpjCpf carries its type as text inside the value, for example
                        ' "Cpf12345678901" yields Cpf "12345678901". A value with neither marker
                        ' leaves CpfCnpj empty.
                        If nota.CnpjCpf.Contains("Cpf") Then
                            .WriteElementString("Cpf", nota.CnpjCpf.Replace("Cpf", ""))
                        ElseIf nota.CnpjCpf.Contains("Cnpj") Then
                            .WriteElementString("Cnpj", nota.CnpjCpf.Replace("Cnpj", ""))
                        End If

                        .WriteEndElement()
                        .WriteElementString("InscricaoMunicipal", nota.ClienteInscricaoMunicipal)
                        .WriteEndElement()
                        .WriteElementString("RazaoSocial", nota.ClienteRazao)
                        .WriteStartElement("Endereco")
                        .WriteElementString("Endereco", nota.Endereco)
                        ' Numero is left out when the configuration says not to send the address
                        ' number.
                        If Util.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("Numero", nota.EnderecoNumero)
                        End If
                        .WriteElementString("Complemento", nota.ComplementoEndereco)
                        .WriteElementString("Bairro", nota.Bairro)
                        ' The taker's address uses the note's IBGE code, and the country code is a
                        ' fixed literal.
                        .WriteElementString("CodigoMunicipio", nota.IbgeNotaFiscal)
                        .WriteElementString("Uf", nota.Estado)
                        .WriteElementString("CodigoPais", "1058")
                        .WriteElementString("Cep", nota.Cep)
                        .WriteEndElement()

                        ' Contato is written only when at least one of phone or email is
                        ' non-empty, and each child only when its own value is non-empty.
                        If nota.ClienteTelefone <> String.Empty Or nota.ClienteEmailNotaDigital <> String.Empty Then

                            .WriteStartElement("Contato")

                            If nota.ClienteTelefone <> String.Empty Then
                                .WriteElementString("Telefone", nota.ClienteTelefone)
                            End If

                            If nota.ClienteEmailNotaDigital <> String.Empty Then
                                .WriteElementString("Email", nota.ClienteEmailNotaDigital)
                            End If

                            .WriteEndElement()

                        End If

                        .WriteEndElement()

                        ' RegimeEspecialTributacao is sent only for Simples companies whose
                        ' configured regime is not "0".
                        If Util.dadosEmpresa.OptanteSimples AndAlso Util.dadosConfigurador.RegimeTributacao <> "0" Then
                            .WriteElementString("RegimeEspecialTributacao", Util.dadosConfigurador.RegimeTributacao)
                        End If

                        .WriteElementString("OptanteSimplesNacional", If(Util.dadosEmpresa.OptanteSimples, "1", "2"))
                        .WriteElementString("IncentivoFiscal", If(Util.dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                        ' These two calls close InfDeclaracaoPrestacaoServico and then the outer
                        ' Rps for this note.
                        .WriteEndElement()
                        .WriteEndElement()
                    End With
                Next
                ' This closes ListaRps. Close then ends the still-open LoteRps and root elements,
                ' because the writer closes any open elements when it is closed.
                objGravarXml.WriteFullEndElement()
                objGravarXml.Close()

            Catch ex As Exception
                objGravarXml.Close()
                ' A failed write also ends the shared SQL transaction, so the caller must not
                ' expect it to remain open.
                Util.finalizarSqlTransaction()
                MsgBox(Util.GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Returns the batch file path, or an empty string when the batch write or any per-note
        ''' step fails.
        ''' </summary>
        Public Shared Function GerarXml(listaNotas As List(Of Models.NotaDados)) As String

            Dim path As String

            ' The path depends on Util's current batch number, note range, series and company
            ' code, so those must be set before this call.
            path = Util.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Util.vNUMEROLOTE, Util.vNOTAi, Util.vNOTAf, Util.vSERIE, CStr(Util.vCODEMPRESA), "", False)

            Try
                ' Any file left from an earlier run with the same batch is removed first.
                If File.Exists(path) Then File.Delete(path)

                If Not MontarXml(listaNotas, path) Then
                    Return String.Empty
                End If

                ' Each note is written again alone to a temporary file in the application folder,
                ' such as "TempErechim123_1.xml", stored by GravarXmlRps, then deleted. An
                ' exception here empties the returned path through the Catch.
                listaNotas.ForEach(Sub(x)
                                       Dim pathTemp As String = String.Format("{0}\TempErechim{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                       MontarXml(New List(Of Models.NotaDados) From {x}, pathTemp)
                                       Util.GravarXmlRps(pathTemp, CInt(Util.dadosEmpresa.CodEmpresa), CDec(Util.vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)
                                       File.Delete(pathTemp)
                                   End Sub)

            Catch ex As Exception
                path = String.Empty
                Util.finalizarSqlTransaction()
                MsgBox(Util.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
            End Try

            Return path

        End Function

        ''' <summary>
        ''' Item codes "1406" and "1401" always use the company's own IBGE code. Otherwise
        ''' IbgeIncidenciaIss is used when it is not blank, falling back to the note's code. The
        ''' comparison is exact, so only the undotted code matches.
        ''' </summary>
        Private Shared Function RetornaMunicipioIncidencia(itemListaServico As String, IbgeIncidenciaIss As String, IbgeNotaFiscal As String) As String
            Dim municipioIncidencia As String = String.Empty

            If itemListaServico.Equals("1406") OrElse itemListaServico.Equals("1401") Then
                municipioIncidencia = Util.dadosEmpresa.IBGE
            ElseIf Not String.IsNullOrWhiteSpace(IbgeIncidenciaIss) Then
                municipioIncidencia = IbgeIncidenciaIss
            Else
                municipioIncidencia = IbgeNotaFiscal
            End If

            Return municipioIncidencia
        End Function

    End Class
End Namespace
