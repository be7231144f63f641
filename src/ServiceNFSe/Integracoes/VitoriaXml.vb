' Writes a batch of service invoice records as an ABRASF-style EnviarLoteRpsEnvio XML file and
' returns where it was written. GerarXml gets the batch path from shared values in Util.Funcoes,
' deletes any old file there, copies each note's description, and calls MontarXml for the whole
' list. It then restores each description and calls MontarXml again for each note alone, writing
' to a temp file that GravarXmlRps stores before the file is deleted. MontarXml changes
' DiscriminacaoServico as it writes, so the copy has to be taken first. On error, each method ends
' the SQL transaction and shows a message box.
Imports System.IO
Imports System.Text
Imports System.Xml
Namespace Integracoes
Public Class VitoriaXml
    ''' <summary>
    ''' Writes the XML for listaNotas to path and returns True; if an exception is caught, it closes
    ''' the writer, ends the SQL transaction, shows the error and returns False.
    ''' </summary>
    Private Shared Function MontarXml(listaNotas As List(Of Models.NotaDados), path As String) As Boolean
        ' The writer is created before the Try, so an error opening path is not caught here and
        ' passes to the caller instead.
        Dim w As New XmlTextWriter(path, Encoding.UTF8)
        Try
            With w
                w.Formatting = Formatting.Indented
                w.WriteStartDocument()
                w.WriteStartElement("EnviarLoteRpsEnvio")
                w.WriteAttributeString("xmlns", "http://www.abrasf.org.br/nfse.xsd")
                w.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                w.WriteAttributeString("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
                w.WriteStartElement("LoteRps")
                ' Val turns the batch number into a Double before it is written, so leading zeros
                ' are lost, for example "00012" becomes "12".
                w.WriteAttributeString("Id", Val(Util.Funcoes.vNUMEROLOTE))
                w.WriteAttributeString("versao", "2.01")

                w.WriteElementString("NumeroLote", Val(Util.Funcoes.vNUMEROLOTE))
                w.WriteStartElement("CpfCnpj")
                w.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                w.WriteEndElement()

                w.WriteElementString("InscricaoMunicipal", Util.Funcoes.dadosEmpresa.IM)
                ' Counts the list that was passed in, so the single-note files built by GerarXml
                ' always say "1".
                w.WriteElementString("QuantidadeRps", listaNotas.Count.ToString)

                w.WriteStartElement("ListaRps")

                For Each nota As Models.NotaDados In listaNotas
                    ' The outer Rps holds InfDeclaracaoPrestacaoServico, which holds an inner Rps;
                    ' 47 closes the inner one, 178 closes InfDeclaracaoPrestacaoServico, and 180
                    ' closes the outer Rps.
                    w.WriteStartElement("Rps")

                    w.WriteStartElement("InfDeclaracaoPrestacaoServico")
                    w.WriteStartElement("Rps")

                    w.WriteAttributeString("Id", Val(nota.NumeroRps))
                    w.WriteStartElement("IdentificacaoRps")
                    w.WriteElementString("Numero", nota.NumeroRps)
                    w.WriteElementString("Serie", nota.SerieRps)
                    w.WriteElementString("Tipo", Util.Funcoes.dadosConfigurador.TipoRps)
                    w.WriteEndElement()


                    ' Keeps only the first ten characters of DataEmissao, and Competencia below
                    ' reuses the same value.
                    w.WriteElementString("DataEmissao", Strings.Left(nota.DataEmissao, 10))
                    w.WriteElementString("Status", nota.Status)
                    w.WriteEndElement()
                    w.WriteElementString("Competencia", Strings.Left(nota.DataEmissao, 10))

                    'SERVICO
                    w.WriteStartElement("Servico")
                    w.WriteStartElement("Valores")
                    ' The invariant culture gives a dot as the decimal mark, for example 1234.5
                    ' becomes "1234.50".
                    w.WriteElementString("ValorServicos", nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    w.WriteElementString("ValorDeducoes", "0.00")
                    ' Each withholding value is written only when its Deduz flag is set; otherwise
                    ' it is "0.00".
                    w.WriteElementString("ValorPis", If(nota.DeduzPIS, nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    w.WriteElementString("ValorCofins", If(nota.DeduzCOFINS, nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    w.WriteElementString("ValorInss", If(nota.DeduzINSS, nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    w.WriteElementString("ValorIr", If(nota.DeduzIR, nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    w.WriteElementString("ValorCsll", If(nota.DeduzCSLL, nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), "0.00"))
                    w.WriteElementString("OutrasRetencoes", nota.ValorOutrasRetencoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture))
                    ' ISS is AliquotaISS multiplied straight by the service value; Format follows
                    ' the current culture, so any decimal comma is replaced with a dot.
                    w.WriteElementString("ValorIss", Format((nota.AliquotaISS * Convert.ToDouble(CDec(nota.ValorServicos.ToString("F2", Util.Funcoes.CultureInfoBr)))), "0.00").Replace(",", "."))
                    ' The rate is AliquotaISS divided by 100 with two decimals, for example 5
                    ' becomes "0.05".
                    w.WriteElementString("Aliquota", Format(CDec(nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", "."))
                    w.WriteElementString("DescontoIncondicionado", "0.00")
                    w.WriteElementString("DescontoCondicionado", "0.00")
                    w.WriteEndElement()
                    ' "1" means the ISS is withheld and "2" means it is not; ResponsavelRetencao
                    ' is written only in the withheld case.
                    w.WriteElementString("IssRetido", If(nota.DeduzISS, "1", "2"))

                    If nota.DeduzISS Then
                        w.WriteElementString("ResponsavelRetencao", "1")
                    End If

                    ' The item is built from its first two and last two characters. For example,
                    ' "1401" becomes "14.01", and a 3-character "101" becomes "1.01".
                    w.WriteElementString("ItemListaServico", Strings.Left(nota.ItemListaServico, If(Len(nota.ItemListaServico) = 3, 1, 2)) & "." & Strings.Right(nota.ItemListaServico, 2))
                    w.WriteElementString("CodigoCnae", nota.CodigoTributacaoMunicipio)


                    ' With SeparaServicos on, the description is rebuilt from the note's item
                    ' list, one line per item, each ending in CRLF; any other operation keeps the
                    ' description it already has.
                    If (Util.Funcoes.dadosConfigurador.SeparaServicos) Then
                        If (nota.Operacao.Contains("OS")) Then
                            nota.DiscriminacaoServico = ""
                            Dim itemOS As New Models.ItemOS
                            For itemInicio As Integer = 0 To nota.ListaItensOS.Count - 1
                                itemOS = nota.ListaItensOS.Item(itemInicio)
                                nota.DiscriminacaoServico += itemOS.Descricao & " - R$: " & Format(itemOS.ValorTotal, "0.00") & vbCrLf
                            Next
                        ElseIf (nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso")) Then
                            nota.DiscriminacaoServico = ""
                            Dim ServicoAdicional As New Models.ItemServicosAdicionais
                            For itemAdicional As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                                ServicoAdicional = nota.ListaItensServicosAdicionais.Item(itemAdicional)

                                ' Count - 1 = 0 means there is exactly one additional service, so
                                ' only its description is shown and the price is left out.
                                If (nota.ListaItensServicosAdicionais.Count - 1) = 0 Then
                                    nota.DiscriminacaoServico += ServicoAdicional.Descricao & vbCrLf
                                Else
                                    nota.DiscriminacaoServico += ServicoAdicional.Descricao & " - R$: " & Format(ServicoAdicional.ValorUnitario, "0.00") & vbCrLf
                                End If

                            Next
                        End If
                    End If

                    ' ** VENCIMENTO **
                    If (Util.Funcoes.dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty) Then
                        If Util.Funcoes.dadosConfigurador.SeparaServicos Then
                            nota.DiscriminacaoServico += "VENCIMENTO: " & nota.DataVencimento
                        Else
                            nota.DiscriminacaoServico += vbCrLf & "VENCIMENTO: " & nota.DataVencimento
                        End If
                    End If

                    ' Removes one trailing CRLF, for example "A - R$: 10.00" & vbCrLf becomes "A -
                    ' R$: 10.00"; Mid counts from 1.
                    nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith(vbCrLf), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 2), nota.DiscriminacaoServico)

                    ' With tax transparency on, index type "0" adds percentualPadrao, and any
                    ' other type adds percentualServico plus the source text; the whole text is
                    ' cut to 2000 characters after special characters are removed.
                    If nota.usaTransparenciaImpostos = "1" Then
                        If nota.tipoIndiceUtilizado = "0" Then
                            w.WriteElementString("Discriminacao", Strings.Left(Util.Funcoes.removerCaracteresEspeciais(nota.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & nota.percentualPadrao.ToString(), 2000))
                        Else
                            w.WriteElementString("Discriminacao", Strings.Left(Util.Funcoes.removerCaracteresEspeciais(nota.DiscriminacaoServico) & " Valor aproximado dos tributos: R$ " & nota.percentualServico.ToString() & " Fonte IBPT", 2000))
                        End If
                    Else
                        w.WriteElementString("Discriminacao", Strings.Left(Util.Funcoes.removerCaracteresEspeciais(nota.DiscriminacaoServico), 2000))
                    End If

                    ' Uses the client's IBGE code when the place-of-service code is Nothing, empty
                    ' or only whitespace.
                    w.WriteElementString("CodigoMunicipio", If(Not String.IsNullOrWhiteSpace(nota.IbgePrestacaoServico), nota.IbgePrestacaoServico, nota.IbgeClienteDadosGerais))

                    w.WriteElementString("ExigibilidadeISS", nota.ClienteNaturezaOperacao)
                    ' This fallback covers only Nothing or empty, since in VB Nothing =
                    ' String.Empty is True; a code of only spaces is written as it is.
                    w.WriteElementString("MunicipioIncidencia", If(nota.IbgeIncidenciaIss = String.Empty, nota.IbgeClienteDadosGerais, nota.IbgeIncidenciaIss))

                    ' Closes Servico.
                    w.WriteEndElement()

                    'PRESTADOR
                    w.WriteStartElement("Prestador")
                    w.WriteStartElement("CpfCnpj")
                    w.WriteElementString("Cnpj", Util.Funcoes.dadosEmpresa.CNPJ)
                    w.WriteEndElement()
                    ' The provider's municipal registration is left out when empty and cut to 15
                    ' characters otherwise.
                    If Util.Funcoes.dadosEmpresa.IM <> String.Empty Then w.WriteElementString("InscricaoMunicipal", Strings.Left(Util.Funcoes.dadosEmpresa.IM, 15))
                    w.WriteEndElement()

                    'TOMADOR
                    w.WriteStartElement("Tomador")
                    w.WriteStartElement("IdentificacaoTomador")
                    w.WriteStartElement("CpfCnpj")
                    ' CnpjCpf carries a "Cpf" or "Cnpj" marker that chooses the element; both
                    ' markers are removed from the value, for example "Cpf123" gives Cpf "123".
                    If nota.CnpjCpf.Contains("Cpf") Then
                        w.WriteElementString("Cpf", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    Else
                        w.WriteElementString("Cnpj", nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", ""))
                    End If

                    w.WriteEndElement()
                    If nota.ClienteInscricaoMunicipal <> String.Empty Then w.WriteElementString("InscricaoMunicipal", Strings.Left(nota.ClienteInscricaoMunicipal, 15))
                    ' Closes IdentificacaoTomador; RazaoSocial and Endereco belong directly to
                    ' Tomador.
                    w.WriteEndElement()
                    w.WriteElementString("RazaoSocial", Strings.Left(nota.ClienteRazao, 150))

                    w.WriteStartElement("Endereco")
                    w.WriteElementString("Endereco", Strings.Left(nota.Endereco, 125))
                    ' The street number is written unless the configuration says not to send it.
                    If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        w.WriteElementString("Numero", Strings.Left(nota.EnderecoNumero, 10))
                    End If

                    If nota.ComplementoEndereco <> String.Empty Then w.WriteElementString("Complemento", Strings.Left(nota.ComplementoEndereco, 60))
                    w.WriteElementString("Bairro", Strings.Left(nota.Bairro, 60))
                    ' Outside production, a fixed municipality code replaces the note's IBGE code.
                    w.WriteElementString("CodigoMunicipio", If(Not Util.Funcoes.dadosConfigurador.AmbienteProducao, "3504800", nota.IbgeNotaFiscal))
                    w.WriteElementString("Uf", nota.Estado)
                    w.WriteElementString("Cep", nota.Cep)
                    w.WriteEndElement()

                    ' Contato is written only when there is a phone or an e-mail, and each child
                    ' element only when its own value is not empty.
                    If nota.ClienteTelefone <> String.Empty Or nota.ClienteEmailNotaDigital <> String.Empty Then
                        w.WriteStartElement("Contato")
                        If nota.ClienteTelefone <> String.Empty Then w.WriteElementString("Telefone", nota.ClienteTelefone)
                        If nota.ClienteEmailNotaDigital <> String.Empty Then w.WriteElementString("Email", Strings.Left(nota.ClienteEmailNotaDigital, 80))
                        w.WriteEndElement()
                    End If

                    ' Closes Tomador.
                    w.WriteEndElement()

                    ' A regime of "0" means no special-regime element is written.
                    If Util.Funcoes.dadosConfigurador.RegimeTributacao <> "0" Then w.WriteElementString("RegimeEspecialTributacao", Util.Funcoes.dadosConfigurador.RegimeTributacao)
                    w.WriteElementString("OptanteSimplesNacional", If(Util.Funcoes.dadosEmpresa.OptanteSimples, "1", "2"))
                    w.WriteElementString("IncentivoFiscal", If(Util.Funcoes.dadosConfigurador.IncentivoCulturalFiscal, "1", "2"))
                    w.WriteEndElement()

                    w.WriteEndElement()
                Next
                ' These three calls close ListaRps, LoteRps and, with a full end tag,
                ' EnviarLoteRpsEnvio, in that order.
                w.WriteEndElement()
                w.WriteEndElement()
                w.WriteFullEndElement()
                ' Closing the writer flushes the document and releases the file.
                w.Close()
            End With
        Catch ex As Exception
            ' Closing here releases the file handle, so the partly written file can be deleted or
            ' overwritten later.
            w.Close()
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "MontarXml"), MsgBoxStyle.Information, "Informacao")
            Return False
        End Try
        Return True
    End Function

    Public Shared Function GerarXml(listaNotas As List(Of Models.NotaDados)) As String
        ' The path is made from the shared batch number, note range, series and company code, so
        ' those must be set before this call.
        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, "", False)

        Try
            If File.Exists(path) Then
                File.Delete(path)
            End If

            ' Copies each note's description by list position before MontarXml changes it.
            Dim descricoes As New List(Of String)
            listaNotas.ForEach(Sub(n) descricoes.Add(n.DiscriminacaoServico))

            ' A failed batch write returns an empty string, the same failure signal as the Catch
            ' below.
            If (Not MontarXml(listaNotas, path)) Then
                Return String.Empty
            End If

            ' Each note gets its original description back before it is rebuilt alone; without
            ' this, text such as the due date would be added twice.
            listaNotas.ForEach(Sub(x)
                                   ' The temp file sits in the application startup folder and is
                                   ' named by RPS number and series, so each note in the batch
                                   ' gets its own file.
                                   Dim tempPath As String = String.Format("{0}\TempVitoriaXml{1}_{2}.xml", Application.StartupPath, x.NumeroRps, x.SerieRps)
                                   x.DiscriminacaoServico = descricoes(listaNotas.IndexOf(x))
                                   MontarXml(New List(Of Models.NotaDados) From {x}, tempPath)
                                   ' Stores the single-note XML for this RPS under the current
                                   ' company and batch number before the temp file is deleted.
                                   Util.Funcoes.GravarXmlRps(tempPath, Util.Funcoes.dadosEmpresa.CodEmpresa, Util.Funcoes.vNUMEROLOTE, x.NumeroRps, x.SerieRps)
                                   File.Delete(tempPath)
                               End Sub)

        Catch ex As Exception
            ' An empty return value tells the caller the generation failed, even if the batch file
            ' was already written.
            path = String.Empty
            Util.Funcoes.finalizarSqlTransaction()
            MsgBox(Util.Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return path
    End Function
End Class
End Namespace
