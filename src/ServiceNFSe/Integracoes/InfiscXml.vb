' Writes NFS-e batch XML files (envioLote) from a list of NotaDados. Each note becomes one NFS-e
' element, filled from company data in dadosEmpresa and options in dadosConfigurador. GerarXml is
' the entry point: it resolves the batch path, removes any earlier file, snapshots each note's
' service description and calls MontarXml for the whole batch. It then rebuilds every note alone
' into a temporary file, passes that file to GravarXmlRps and deletes it. MontarXml rewrites
' DiscriminacaoServico on the notes it receives, so the snapshot is put back before each
' single-note run.
Imports System.Globalization
Imports System.Xml
Imports System.Text
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
''' <summary>
''' Has only shared members, so calls keep no state between them apart from the random generator.
''' </summary>
Public Class InfiscXml

    ''' <summary>
    ''' One generator is shared by all calls and notes, so successive cNFS-e values come from one
    ''' sequence rather than from a fresh instance per note.
    ''' </summary>
    Private Shared ReadOnly geradorAleatorio As New Random()

    ''' <summary>
    ''' Writes every note in listaNotas under one envioLote root at path. Returns False after
    ''' closing the writer and showing the error, and True otherwise. It changes
    ''' item.DiscriminacaoServico on the notes passed in, so a second call on the same note starts
    ''' from the text left by the first.
    ''' </summary>
    Private Shared Function MontarXml(ByVal listaNotas As List(Of NotaDados), ByVal path As String) As Boolean
        ' UTF8Encoding(False) writes no byte-order mark. The writer is created outside the Try, so
        ' a failure to open the file reaches the caller's handler instead of this one.
        Dim writer As New Xml.XmlTextWriter(path, New UTF8Encoding(False))
        writer.Formatting = System.Xml.Formatting.Indented

        Try
            writer.WriteStartDocument()

            writer.WriteStartElement("envioLote")
            writer.WriteAttributeString("versao", "1.0")
            writer.WriteElementString("CNPJ", dadosEmpresa.CNPJ)
            ' dhTrans is the time of this call, so the batch file and each later single-note file
            ' carry different values.
            writer.WriteElementString("dhTrans", Format(Date.Now, "yyyy-MM-dd HH:mm:ss"))
            For Each item As NotaDados In listaNotas
                With writer
                    .WriteStartElement("NFS-e")
                    .WriteStartElement("infNFSe")
                    .WriteAttributeString("versao", "1.1")
                    .WriteStartElement("Id")
                    ' Next has an exclusive upper bound, so the code is a nine-digit number from
                    ' 100000000 to 999999998. It is stored as a String through implicit
                    ' conversion.
                    Dim numAleatorio As String = geradorAleatorio.Next(100000000, 999999999)
                    .WriteElementString("cNFS-e", numAleatorio)
                    .WriteElementString("mod", "98")
                    .WriteElementString("serie", "S")
                    .WriteElementString("nNFS-e", item.NumeroRps)
                    ' DataEmissao is parsed with CDate under the current culture and then split
                    ' into a date element and an hour:minute element.
                    .WriteElementString("dEmi", Format(CDate(item.DataEmissao), "yyyy-MM-dd"))
                    .WriteElementString("hEmi", Format(CDate(item.DataEmissao), "HH:mm"))
                    .WriteElementString("tpNF", "1")

                    ' refNF and, further on, IME are always written as empty elements.
                    .WriteElementString("refNF", "")
                    .WriteElementString("tpImp", "1")
                    .WriteElementString("tpEmis", "N")
                    .WriteElementString("canhoto", "1")
                    ' Production environment gives "1", anything else gives "2".
                    .WriteElementString("ambienteEmi", If(dadosConfigurador.AmbienteProducao, "1", "2"))
                    .WriteElementString("formaEmi", "3")
                    .WriteElementString("empreitadaGlobal", "2")
                    .WriteEndElement()

                    .WriteStartElement("prest")
                    .WriteElementString("CNPJ", dadosEmpresa.CNPJ)
                    .WriteElementString("xNome", dadosEmpresa.RazaoSocial)
                    .WriteElementString("IM", dadosEmpresa.IM)
                    If dadosEmpresa.Email <> String.Empty Then
                        .WriteElementString("xEmail", dadosEmpresa.Email)
                    End If
                    .WriteStartElement("end")
                    .WriteElementString("xLgr", dadosEmpresa.Endereco)
                    ' The street number, municipality, state and country of the provider are fixed
                    ' literals, unlike the other provider fields that come from dadosEmpresa.
                    .WriteElementString("nro", "512")
                    .WriteElementString("xBairro", dadosEmpresa.Bairro)
                    .WriteElementString("cMun", "4305108")
                    .WriteElementString("xMun", "CAXIAS DO SUL")
                    .WriteElementString("UF", "RS")
                    .WriteElementString("CEP", dadosEmpresa.CEP)
                    .WriteElementString("cPais", "01058")
                    .WriteElementString("xPais", "BRASIL")
                    .WriteEndElement()

                    .WriteElementString("fone", dadosEmpresa.Telefone)
                    .WriteElementString("IE", dadosEmpresa.IE)
                    .WriteElementString("regimeTrib", dadosConfigurador.RegimeTributacao)
                    .WriteEndElement()

                    .WriteStartElement("TomS")
                    ' CnpjCpf carries a "Cnpj" or "Cpf" marker in front of the digits. The marker
                    ' picks the element and is stripped, so "Cnpj12345678000190" becomes a CNPJ
                    ' element with just the digits.
                    If item.CnpjCpf.Contains("Cnpj") Then
                        .WriteElementString("CNPJ", item.CnpjCpf.Replace("Cnpj", ""))
                    Else
                        .WriteElementString("CPF", item.CnpjCpf.Replace("Cpf", ""))
                    End If
                    .WriteElementString("xNome", item.ClienteRazao)
                    .WriteStartElement("ender")
                    .WriteElementString("xLgr", item.Endereco)
                    ' The recipient street number is left out only when the configured mode is
                    ' NaoEnviar.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        .WriteElementString("nro", item.EnderecoNumero)
                    End If
                    ' The complement is emitted only when ClienteComplementoEndereco is non-empty.
                    If item.ClienteComplementoEndereco <> String.Empty Then
                        .WriteElementString("xCpl", item.ComplementoEndereco)
                    End If
                    .WriteElementString("xBairro", item.Bairro)
                    .WriteElementString("cMun", item.IbgeNotaFiscal)
                    .WriteElementString("xMun", item.Cidade)
                    .WriteElementString("UF", item.Estado)
                    .WriteElementString("CEP", item.Cep)
                    .WriteElementString("cPais", "01058")
                    .WriteElementString("xPais", "BRASIL")
                    .WriteEndElement()
                    ' The e-mail is written even when empty, while IE, IM and both phones below
                    ' are left out when empty.
                    .WriteElementString("xEmail", item.ClienteEmailNotaDigital)
                    If item.ClienteInscricaoEstadual <> String.Empty Then
                        .WriteElementString("IE", item.ClienteInscricaoEstadual)
                    End If
                    If item.ClienteInscricaoMunicipal <> String.Empty Then
                        .WriteElementString("IM", item.ClienteInscricaoMunicipal)
                    End If
                    .WriteElementString("IME", "")
                    If item.ClienteTelefone <> String.Empty Then
                        .WriteElementString("fone", item.ClienteTelefone)
                    End If
                    If item.ClienteTelefone2 <> String.Empty Then
                        .WriteElementString("fone2", item.ClienteTelefone2)
                    End If
                    .WriteEndElement()

                    .WriteStartElement("det")

                    ' With SeparaServicos on, the description is rebuilt from the service items.
                    ' Each entry ends in the "#BR#" marker, and amounts use Format, so the decimal
                    ' separator follows the current culture.
                    If dadosConfigurador.SeparaServicos Then
                        ' For OS notes every item shows its total, e.g. items A at 10 and B at 5.5
                        ' give "A - R$ 10.00#BR#B - R$ 5.50#BR#" under a dot culture.
                        If item.Operacao.Contains("OS") Then

                            item.DiscriminacaoServico = ""
                            Dim itemOS As New ItemOS
                            For i As Integer = 0 To item.ListaItensOS.Count - 1 Step 1
                                itemOS = item.ListaItensOS.Item(i)
                                item.DiscriminacaoServico += itemOS.Descricao + " - R$ " + Format(itemOS.ValorTotal, "0.00") + "#BR#"
                            Next

                        ElseIf item.Operacao.Contains("FatLote") Or item.Operacao.Contains("FatAvulso") Then
                            item.DiscriminacaoServico = ""
                            Dim itemAdicional As New ItemServicosAdicionais
                            For i As Integer = 0 To item.ListaItensServicosAdicionais.Count - 1 Step 1
                                itemAdicional = item.ListaItensServicosAdicionais.Item(i)
                                If item.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                    item.DiscriminacaoServico += itemAdicional.Descricao + "#BR#"
                                Else
                                    item.DiscriminacaoServico += itemAdicional.Descricao + " - R$: " + Format(itemAdicional.ValorUnitario, "0.00") + "#BR#"
                                End If
                            Next

                        End If
                    End If

                    ' When SeparaServicos is on, the rebuilt text already ends in "#BR#", so the
                    ' due date is added without a leading marker. Otherwise the marker is added in
                    ' front so the date starts on its own line.
                    If dadosConfigurador.ExibeVencimentoNota And item.DataVencimento <> String.Empty Then
                        If dadosConfigurador.SeparaServicos Then
                            item.DiscriminacaoServico += "Vencimento: " + item.DataVencimento
                        Else
                            item.DiscriminacaoServico += "#BR#Vencimento: " + item.DataVencimento
                        End If
                    End If


                    ' Drops one trailing four-character "#BR#". Mid is 1-based, so "A#BR#" keeps
                    ' its first Length-4 characters and becomes "A".
                    item.DiscriminacaoServico = If(item.DiscriminacaoServico.EndsWith("#BR#"), Mid(item.DiscriminacaoServico, 1, item.DiscriminacaoServico.Length - 4), item.DiscriminacaoServico)
                    item.DiscriminacaoServico = removerCaracteresEspeciais(item.DiscriminacaoServico)

                    ' The note always goes out as a single item with quantity 1, so vUnit and
                    ' vServ both carry ValorServicos.
                    .WriteElementString("nItem", "1")
                    .WriteStartElement("serv")
                    .WriteElementString("cServ", item.CodigoTributacaoMunicipio)
                    .WriteElementString("cLCServ", item.ItemListaServico)
                    .WriteElementString("xServ", item.DiscriminacaoServico)

                    ' The taxation place is the company IBGE code for nature "1" and the client's
                    ' for "2". Any other value leaves the element out.
                    If item.ClienteNaturezaOperacao = "1" Then
                        .WriteElementString("localTributacao", dadosEmpresa.IBGE)
                    ElseIf item.ClienteNaturezaOperacao = "2" Then
                        .WriteElementString("localTributacao", item.IbgeClienteDadosGerais)
                    End If

                    .WriteElementString("localVerifResServ", "1")
                    .WriteElementString("uTrib", "UN")
                    .WriteElementString("qTrib", "1")

                    ' F2 with the invariant culture always gives a dot and two decimals, e.g.
                    ' 1234.5 gives "1234.50".
                    .WriteElementString("vUnit", item.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("vServ", item.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("vDesc", "0.00")

                    ' ISS goes into serv only when it is not withheld. The withheld case is
                    ' written in the ISSST block after serv instead.
                    If Not item.DeduzISS Then
                        .WriteElementString("vBCISS", item.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                        ' Rates are stored as fractions. Format follows the current culture, so
                        ' the comma is swapped for a dot, e.g. 0.05 gives "5,00" and then "5.00".
                        .WriteElementString("pISS", Format(item.AliquotaISS * 100, "0.00").Replace(",", "."))
                        .WriteElementString("vISS", item.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    End If

                    ' Each retention (INSS, IR, COFINS, CSLL, PIS) adds its base, rate and value
                    ' only when its Deduz flag is set.
                    If item.DeduzINSS Then
                        .WriteElementString("vBCINSS", item.BaseINSS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("pRetINSS", Format(item.AliquotaINSS * 100, "0.00").Replace(",", "."))
                        .WriteElementString("vRetINSS", item.ValorINSS.ToString("F2", CultureInfo.InvariantCulture))
                    End If
                    If item.DeduzIR Then
                        .WriteElementString("vBCRetIR", item.BaseIR.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("pRetIR", Format(item.AliquotaIRRF * 100, "0.00").Replace(",", "."))
                        .WriteElementString("vRetIR", item.ValorIR.ToString("F2", CultureInfo.InvariantCulture))
                    End If

                    If item.DeduzCOFINS Then
                        .WriteElementString("vBCCOFINS", item.BaseCOFINS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("pRetCOFINS", Format(item.AliquotaCOFINS * 100, "0.00").Replace(",", "."))
                        .WriteElementString("vRetCOFINS", item.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture))
                    End If

                    If item.DeduzCSLL Then
                        .WriteElementString("vBCCSLL", item.BaseCSLL.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("pRetCSLL", Format(item.AliquotaCSLL * 100, "0.00").Replace(",", "."))
                        .WriteElementString("vRetCSLL", item.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture))
                    End If

                    If item.DeduzPIS Then
                        .WriteElementString("vBCPISPASEP", item.BasePIS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("pRetPISPASEP", Format(item.AliquotaPIS * 100, "0.00").Replace(",", "."))
                        .WriteElementString("vRetPISPASEP", item.ValorPIS.ToString("F2", CultureInfo.InvariantCulture))
                    End If

                    .WriteEndElement()

                    ' Closes with the det element at 215, so ISSST sits inside det, right after
                    ' serv.
                    If item.DeduzISS Then
                        .WriteStartElement("ISSST")
                        .WriteElementString("vBCST", item.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("pISSST", Format(item.AliquotaISS * 100, "0.00").Replace(",", "."))
                        .WriteElementString("vISSST", item.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteEndElement()
                    End If

                    .WriteEndElement()

                    .WriteStartElement("total")
                    .WriteElementString("vServ", item.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("vDesc", "0.00")
                    .WriteElementString("vtNF", item.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("vtLiq", item.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture))

                    ' Unlike the serv block, Ret always lists all five retention values, writing
                    ' whatever amounts the note holds even when a flag is off.
                    .WriteStartElement("Ret")
                    .WriteElementString("vRetIR", item.ValorIR.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("vRetPISPASEP", item.ValorPIS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("vRetCOFINS", item.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("vRetCSLL", item.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteElementString("vRetINSS", item.ValorINSS.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteEndElement()

                    .WriteElementString("vtLiqFaturas", item.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture))

                    .WriteStartElement("ISS")
                    ' The ISS total uses the plain element names when ISS is not withheld, and the
                    ' ST names when it is.
                    If Not item.DeduzISS Then
                        .WriteElementString("vBCISS", item.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("vISS", item.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    ElseIf item.DeduzISS Then
                        .WriteElementString("vBCSTISS", item.BaseISS.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("vSTISS", item.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                    End If
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteStartElement("faturas")
                    .WriteStartElement("fat")
                    .WriteElementString("nItem", "1")
                    ' A single installment is written, numbered from the RPS number, e.g. RPS 123
                    ' gives "123-01", for the full net value.
                    .WriteElementString("nFat", item.NumeroRps & "-01")
                    ' dVenc is left out for a blank due date. Otherwise the due date is parsed
                    ' with CDate under the current culture.
                    If Not String.IsNullOrWhiteSpace(item.DataVencimento) Then
                        .WriteElementString("dVenc", Format(CDate(item.DataVencimento), "yyyy-MM-dd"))
                    End If
                    .WriteElementString("vFat", item.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture))
                    .WriteEndElement()
                    .WriteEndElement()

                    If item.ClienteNaturezaOperacao = "1" Then
                        .WriteElementString("infAdicLT", dadosEmpresa.IBGE)
                    ElseIf item.ClienteNaturezaOperacao = "2" Then
                        .WriteElementString("infAdicLT", item.IbgeClienteDadosGerais)
                    End If

                    If item.usaTransparenciaImpostos = "1" Then
                        If item.tipoIndiceUtilizado = "0" Then
                            ' The company code goes through Val, so the filter gets its numeric
                            ' value, e.g. "0012" becomes 12.
                            Dim taxaPadrao As String = pesquisa("Descreve", "DadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'")
                            ' The stored rate is read in dot form with the invariant culture.
                            ' For example, "4.5" is shown as "4,50" under a comma culture.
                            taxaPadrao = Format(Decimal.Parse(taxaPadrao.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture), "0.00")
                            .WriteElementString("infAdic", "Valor aproximado dos tributos R$ " & item.percentualPadrao.ToString & " (" & taxaPadrao & "%) - Lei N. 12.741/2012")
                        Else
                            ' Only the first five characters of the service value text are kept,
                            ' e.g. "12.3456" becomes "12.34".
                            .WriteElementString("infAdic", "Valor aproximado dos tributos R$ " & Mid(item.percentualServico.ToString, 1, 5) & " (" & item.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT")
                        End If
                    End If

                    .WriteEndElement()
                    .WriteEndElement()
                End With
            Next
            ' Closes envioLote. Close on the next line finishes the document and releases the
            ' file.
            writer.WriteEndElement()
            writer.Close()
        Catch ex As Exception
            ' Closing here releases the file handle even when writing fails partway.
            writer.Close()
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "MontarXml"), vbInformation, "Informacao")
            ' The error has already been shown, so callers only need to check the False result.
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Returns the batch file path on success, or an empty string when the batch build fails or any
    ''' step throws.
    ''' </summary>
    Public Shared Function GerarXml(ByVal listaNotas As List(Of NotaDados)) As String
        ' The path is derived from the current lot, note range, series and company globals.
        Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, CStr(vCODEMPRESA), "", False)

        Try
            ' Any file left from an earlier run at this path is removed before the new batch is
            ' written.
            If IO.File.Exists(path) Then
                IO.File.Delete(path)
            End If

            ' The list is in the same order as listaNotas, so the index of a note finds its
            ' original text. The snapshot is taken before MontarXml changes the descriptions.
            Dim textosOriginais As List(Of String) = listaNotas.ConvertAll(Function(n) n.DiscriminacaoServico)

            ' MontarXml has already shown its own message, so failure here just returns an empty
            ' path.
            If Not MontarXml(listaNotas, path) Then
                Return String.Empty
            End If

            listaNotas.ForEach(
                Sub(x)
                    ' Each note gets its own temporary file in the application folder, named from
                    ' its number and series, e.g. RPS 15 series 1 gives TempInfiscXml15_1.xml.
                    Dim caminho = $"{Application.StartupPath}\TempInfiscXml{x.NumeroRps}_{x.SerieRps}.xml"
                    ' The note is rebuilt on its own, so the stored XML has its own dhTrans and
                    ' cNFS-e rather than the ones in the batch file. MontarXml also writes back
                    ' into item.DiscriminacaoServico, so this run starts from the text the note had
                    ' before the batch run.
                    x.DiscriminacaoServico = textosOriginais(listaNotas.IndexOf(x))
                    MontarXml(New List(Of NotaDados)({x}), caminho)
                    ' The single-note file is stored through GravarXmlRps under the company, lot,
                    ' RPS number and series. The temporary file is then deleted, so only the batch
                    ' file stays on disk.
                    GravarXmlRps(caminho, CInt(dadosEmpresa.CodEmpresa), CDec(vNUMEROLOTE), CDec(x.NumeroRps), x.SerieRps)

                    IO.File.Delete(caminho)
                End Sub)
        Catch ex As Exception
            ' Clearing path makes the caller see the same empty result as a failed batch build.
            path = String.Empty
            finalizarSqlTransaction()
            MsgBox(GetExceptionInfo(ex, "GerarXml"), vbCritical, "Erro")
        End Try

        Return path

    End Function

End Class
End Namespace
