' Builds a pipe-delimited RPS batch text file from a list of invoices, writes it to the batch-send
' path for the current lot, and returns that path, or an empty string when generation fails. One
' "10" header record is written from the first and last invoices and the configuration, then each
' invoice gets one "20" record followed by zero or more "30" records for withheld taxes. A "90"
' footer closes the file with the invoice count and the totals gathered in the loop. The whole
' text is built in memory and written in one call at the end.
Imports System.IO

Namespace Integracoes

    Public Class Conam

        Public Shared Function GerarArquivo(lista As List(Of Models.NotaDados)) As String
            ' The path is derived from the send-lot service and the current lot number, invoice
            ' range, series and company held in Util.Funcoes, so those must be set before this is
            ' called.
            Dim pasta As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, "", False)

            ' An empty list raises here, before the Try, so the handler below does not catch it.
            Dim nota As Models.NotaDados = lista.Item(0)

            Dim qtdRegistrosImposto As Integer = 0

            Dim vlrImpostoTotal As Decimal = 0

            ' OpenOrCreate reuses an existing file at this path; its old content is dealt with
            ' just before writing.
            Dim stream As New FileStream(pasta, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)

            Dim sw_Arquivo As New StreamWriter(stream)

            Dim conteudo As String = String.Empty

            'variaveis totalizadores.
            Dim vlrTotServ As Decimal = 0
            Dim vlrTotImpISS As Decimal = 0
            Dim vlrTotRet_imp As Decimal = 0

            Try

                'criação do header.
                conteudo += "10" & "|"
                conteudo += Util.Funcoes.dadosEmpresa.CNPJ.PadLeft(14, "0"c) & "|"
                ' The header's period runs from the first invoice's issue date to the last one's,
                ' so the list is expected in issue order; only the first ten characters of
                ' DataEmissao are parsed.
                conteudo += Format(CDate(Left(nota.DataEmissao, 10)), "dd/MM/yyyy") & "|"

                nota = lista.Item(lista.Count - 1)
                conteudo += Format(CDate(Left(nota.DataEmissao, 10)), "dd/MM/yyyy") & "|"

                nota = lista.Item(0)
                conteudo += Util.Funcoes.dadosConfigurador.NaturezaOperacao & "|"

                ' Operation nature "4" adds the Simples Nacional adhesion date and rate; other
                ' natures write two empty fields so the header keeps the same number of columns.
                If Util.Funcoes.dadosConfigurador.NaturezaOperacao = "4" Then

                    conteudo += If(Util.Funcoes.dadosConfigurador.DataAdesaoSimplesNacional <> Nothing, Util.Funcoes.dadosConfigurador.DataAdesaoSimplesNacional.ToString("dd/MM/yyyy"), String.Empty) & "|"
                    ' When no configured rate is set, the invoice's ISS rate is scaled by 100,
                    ' e.g. 0.05 becomes 5 written with two decimals.
                    conteudo += If(Util.Funcoes.dadosConfigurador.AliquotaSimplesNacional <> Nothing, Util.Funcoes.dadosConfigurador.AliquotaSimplesNacional.ToString("F2", Util.Funcoes.CultureInfoBr), (nota.AliquotaISS * 100.0).ToString("F2", Util.Funcoes.CultureInfoBr)) & "|"

                Else
                    conteudo += "||"
                End If

                conteudo += "2.00" & "|"

                conteudo += vbNewLine

                For i As Integer = 0 To lista.Count - 1

                    nota = New Models.NotaDados

                    nota = lista.Item(i)

                    conteudo += "20" & "|"

                    conteudo += "RPS" & "|"

                    conteudo += nota.NumeroRps & "|"
                    conteudo += nota.SerieRps & "|"

                    conteudo += Format(CDate(Left(nota.DataEmissao, 10)), "dd/MM/yyyy") & "|"

                    ' The same DeduzISS flag also decides below whether the ISS value goes in the
                    ' withheld column or the due column.
                    conteudo += If(nota.DeduzISS, "SIM|", "NAO|")

                    ' The service item code is split into its first and last two characters, e.g.
                    ' "1401" becomes "14.01".
                    conteudo += Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2) & "|"

                    Dim listaDescricao As String = ""

                    ' The tax-transparency text is kept apart and appended after the service
                    ' description when the record is written.
                    If nota.usaTransparenciaImpostos = "1" Then

                        If nota.tipoIndiceUtilizado = "0" Then

                            ' Index type "0" reads the tax percentage from entity 227 for the
                            ' current company. It is read in dot form with the invariant culture,
                            ' e.g. "12.5" is formatted as "12,50".
                            Dim percentual As String = Util.Funcoes.pesquisa("Descreve", "dadosEntidades", "CodEntidade='227' AND Codigo='" & CStr(Val(Util.Funcoes.vCODEMPRESA)) & "'")
                            percentual = Format(Decimal.Parse(percentual.Replace(",", "."), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture), "0.00")

                            listaDescricao = " Valor aproximado dos tributos R$ " & nota.percentualPadrao.ToString() & " (" & percentual & "%) - Lei N. 12.741/2012"

                        Else
                            ' A ready IBPT text takes priority; otherwise one is built from the
                            ' service value and the IBPT percentage.
                            If nota.textoIbpt <> String.Empty Then

                                listaDescricao = nota.textoIbpt

                            Else
                                listaDescricao = " Valor aproximado dos tributos R$ " + nota.percentualServico.ToString() + " (" & nota.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT"

                            End If
                        End If

                    End If

                    ' Item lines are appended to the invoice's own DiscriminacaoServico, so the
                    ' NotaDados objects in the caller's list are changed.
                    If Util.Funcoes.dadosConfigurador.SeparaServicos Then
                        If nota.Operacao.Contains("OS") Then

                            Dim itemOS As New Models.ItemOS

                            For j As Integer = 0 To nota.ListaItensOS.Count - 1

                                itemOS = nota.ListaItensOS.Item(j)

                                nota.DiscriminacaoServico += "Descricao: " & itemOS.Descricao & ". Quantidade: " & itemOS.Quantidade & ". Valor Unitario: " & itemOS.ValorUnitario.ToString() & ". Valor Total: " & itemOS.ValorTotal.ToString() & vbNewLine

                            Next

                        ElseIf (nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso")) Then

                            Dim itemServicoAdicional As New Models.ItemServicosAdicionais

                            For k As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1

                                itemServicoAdicional = nota.ListaItensServicosAdicionais.Item(k)

                                nota.DiscriminacaoServico += "Descricao: " & itemServicoAdicional.Descricao & ". Quantidade: " & itemServicoAdicional.Quantidade & ". Valor Unitario: " & itemServicoAdicional.ValorUnitario.ToString() & vbNewLine

                            Next

                        End If
                    End If

                    ' When services are separated each item line already ends in a line break, so
                    ' the due date needs no leading break there.
                    If Util.Funcoes.dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then

                        If Util.Funcoes.dadosConfigurador.SeparaServicos Then
                            nota.DiscriminacaoServico &= "VENCIMENTO: " & nota.DataVencimento

                        Else
                            nota.DiscriminacaoServico &= vbNewLine & "VENCIMENTO: " & nota.DataVencimento

                        End If

                    End If

                    ' The description plus transparency text is cut to its first 4000 characters.
                    conteudo += Left(nota.DiscriminacaoServico & listaDescricao, 4000) & "|"

                    conteudo += nota.ValorServicos.ToString("F2", Util.Funcoes.CultureInfoBr) & "|"

                    ' The service value is added to the footer total through its formatted string.
                    vlrTotServ += nota.ValorServicos.ToString("F2", Util.Funcoes.CultureInfoBr)

                    ' A zero deduction and an empty field follow, then the service value is
                    ' repeated as the calculation base.
                    conteudo += "0,00|"
                    conteudo += "|"

                    conteudo += nota.ValorServicos.ToString("F2", Util.Funcoes.CultureInfoBr) & "|"

                    conteudo += Format((CDec(nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",") & "|"

                    ' The ISS value is checked in its two-decimal invariant form, and zeros are
                    ' appended when the fractional part has fewer than two digits.
                    Dim arrVlrIss As String() = nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Split(".")

                    If arrVlrIss.Length > 1 Then
                        If arrVlrIss(1).Length = 1 Then
                            nota.ValorISS = nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & "0"
                        End If
                    Else
                        nota.ValorISS = nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture) & "00"
                    End If

                    ' With ISS withheld, zero goes in the due column and the value in the withheld
                    ' column, feeding vlrTotRet_imp; otherwise the columns swap and vlrTotImpISS
                    ' is fed.
                    If nota.DeduzISS = True Then

                        conteudo += "0,00|"

                        conteudo += Format((CDec(nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",") & "|"

                        vlrTotRet_imp += Format((CDec(nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",")

                    Else

                        conteudo += Format((CDec(nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",") & "|"

                        conteudo += "0,00|"

                        vlrTotImpISS += Format((CDec(nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture)) / 100), "0.00").Replace(".", ",")

                    End If

                    ' CnpjCpf carries a "Cpf" or "Cnpj" prefix; it is removed and the digits
                    ' left-padded, e.g. "Cpf123" becomes "00000000123".
                    If nota.CnpjCpf.Contains("Cpf") Then

                        conteudo += nota.CnpjCpf.Replace("Cpf", "").PadLeft(11, "0"c) & "|"
                    Else

                        conteudo += nota.CnpjCpf.Replace("Cnpj", "").PadLeft(14, "0"c) & "|"
                    End If

                    conteudo += nota.ClienteRazao & "|"

                    conteudo += "|"

                    conteudo += nota.Endereco & "|"

                    ' With NaoEnviar the number field is sent empty, so the column count stays the
                    ' same.
                    If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        conteudo += nota.EnderecoNumero & "|"
                    Else
                        conteudo += "|"
                    End If

                    If nota.ComplementoEndereco <> String.Empty Then
                        conteudo += nota.ComplementoEndereco & "|"
                    Else
                        conteudo += "|"
                    End If

                    conteudo += nota.Bairro & "|"

                    conteudo += nota.Cidade & "|"

                    conteudo += nota.Estado & "|"

                    conteudo += nota.Cep & "|"

                    ' The phone keeps its last ten characters and is right-padded with zeros, e.g.
                    ' "12345678" becomes "1234567800".
                    conteudo += Right(nota.ClienteTelefone, 10).PadRight(10, "0"c) & "|"

                    ' The taker's municipal registration is only sent for CNPJ takers; CPF takers
                    ' get an empty field.
                    If nota.CnpjCpf.Contains("Cnpj") Then

                        conteudo += nota.ClienteInscricaoMunicipal & "|"

                    Else
                        conteudo += "|"
                    End If

                    conteudo += "|"

                    conteudo += nota.ClienteEndereco & "|"

                    ' The taker's address number follows the same FormaEnvioNumeroEndereco rule as
                    ' the provider's, keeping the column count fixed.
                    If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        conteudo += nota.ClienteEnderecoNumero & "|"
                    Else
                        conteudo += "|"
                    End If

                    If nota.ClienteComplementoEndereco <> String.Empty Then

                        conteudo += nota.ClienteComplementoEndereco & "|"

                    Else

                        conteudo += "|"
                    End If

                    conteudo += nota.ClienteBairro & "|"

                    conteudo += nota.ClienteCidade & "|"

                    conteudo += nota.ClienteEstado & "|"

                    conteudo += nota.ClienteCEP & "|"

                    If nota.ClienteEmailNotaDigital <> String.Empty Then
                        conteudo += nota.ClienteEmailNotaDigital & "|"
                    Else
                        conteudo += "|"
                    End If

                    ' Two trailing empty fields end the invoice record before its line break.
                    conteudo += "|"
                    conteudo += "|"

                    conteudo += vbNewLine

                    ' The count before this invoice lets each tax block below add a line break
                    ' only between this invoice's own tax records, e.g. IR and PIS give
                    ' "30|IR|...|", a break, then "30|PIS|...|".
                    Dim qtdRegistrosImpostoAntes As Integer = qtdRegistrosImposto

                    ' Each withheld tax adds a 30 record on its own line after the invoice
                    ' record: tax name, rate and value.
                    If nota.DeduzIR Then
                        conteudo += "30|"
                        conteudo += "IR|"
                        ' Each tax rate is written from its four-decimal invariant form converted
                        ' with CDec and divided by 100.
                        conteudo += Format(CDec(nota.AliquotaIRRF.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(".", ",") & "|"
                        conteudo += nota.ValorIR.ToString("F2", Util.Funcoes.CultureInfoBr) & "|"

                        ' vlrImpostoTotal sums every withheld federal tax of every invoice and is
                        ' written as the footer's last field.
                        vlrImpostoTotal += nota.ValorIR.ToString("F2", Util.Funcoes.CultureInfoBr)

                        ' qtdRegistrosImposto counts tax records across the whole file, and the
                        ' footer writes this total.
                        qtdRegistrosImposto += 1
                    End If

                    If nota.DeduzPIS Then
                        If qtdRegistrosImposto > qtdRegistrosImpostoAntes Then conteudo += vbNewLine
                        conteudo += "30|"
                        conteudo += "PIS|"
                        conteudo += Format(CDec(nota.AliquotaPIS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(".", ",") & "|"
                        conteudo += nota.ValorPIS.ToString("F2", Util.Funcoes.CultureInfoBr) & "|"

                        vlrImpostoTotal += nota.ValorPIS.ToString("F2", Util.Funcoes.CultureInfoBr)

                        qtdRegistrosImposto += 1
                    End If

                    If nota.DeduzCOFINS Then
                        If qtdRegistrosImposto > qtdRegistrosImpostoAntes Then conteudo += vbNewLine
                        conteudo += "30|"
                        conteudo += "COFINS|"
                        conteudo += Format(CDec(nota.AliquotaCOFINS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(".", ",") & "|"
                        conteudo += nota.ValorCOFINS.ToString("F2", Util.Funcoes.CultureInfoBr) & "|"

                        vlrImpostoTotal += nota.ValorCOFINS.ToString("F2", Util.Funcoes.CultureInfoBr)

                        qtdRegistrosImposto += 1
                    End If

                    If nota.DeduzCSLL Then
                        If qtdRegistrosImposto > qtdRegistrosImpostoAntes Then conteudo += vbNewLine
                        conteudo += "30|"
                        conteudo += "CSLL|"
                        conteudo += Format(CDec(nota.AliquotaCSLL.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(".", ",") & "|"
                        conteudo += nota.ValorCSLL.ToString("F2", Util.Funcoes.CultureInfoBr) & "|"

                        vlrImpostoTotal += nota.ValorCSLL.ToString("F2", Util.Funcoes.CultureInfoBr)

                        qtdRegistrosImposto += 1
                    End If

                    If nota.DeduzINSS Then
                        If qtdRegistrosImposto > qtdRegistrosImpostoAntes Then conteudo += vbNewLine
                        conteudo += "30|"
                        conteudo += "INSS|"
                        conteudo += Format(CDec(nota.AliquotaINSS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(".", ",") & "|"
                        conteudo += nota.ValorINSS.ToString("F2", Util.Funcoes.CultureInfoBr) & "|"

                        vlrImpostoTotal += nota.ValorINSS.ToString("F2", Util.Funcoes.CultureInfoBr)

                        qtdRegistrosImposto += 1
                    End If

                    ' The line break ends the last tax record of this invoice, if it has any.
                    If qtdRegistrosImposto > qtdRegistrosImpostoAntes Then
                        conteudo += vbNewLine
                    End If

                Next

                'rodape.
                conteudo += 90 & "|"
                ' The footer's second field is the number of "20" records, one per invoice in the
                ' list.
                conteudo += lista.Count & "|"
                conteudo += Format(vlrTotServ, "0.00").Replace(".", ",") & "|"

                ' Whichever branch runs, the ISS due total is written with two decimals and a
                ' comma separator.
                Dim arrVlrTotImpISS = vlrTotImpISS.ToString().Split(",")

                If arrVlrTotImpISS.Length > 1 Then
                    If arrVlrTotImpISS(1) = "00" Then
                        conteudo += Format(vlrTotImpISS, "0.00").Replace(".", ",") & "|"
                    Else
                        conteudo += Format(vlrTotImpISS, "0.00").Replace(".", ",") & "|"
                    End If
                Else
                    conteudo += Format(vlrTotImpISS, "0.00").Replace(".", ",") & "|"
                End If

                ' A fixed zero precedes the withheld ISS total, the count of "30" records and the
                ' withheld-tax total.
                conteudo += "0,00|"
                conteudo += Format(vlrTotRet_imp, "0.00").Replace(".", ",") & "|"
                conteudo += qtdRegistrosImposto & "|"
                conteudo += Format(vlrImpostoTotal, "0.00").Replace(".", ",") & "|"

                ' The position is rewound and the length set to the content's character count
                ' before writing, since an existing file is reused.
                stream.Position = 0
                stream.SetLength(conteudo.Length)

                sw_Arquivo.Write(conteudo)
                sw_Arquivo.Flush()
                sw_Arquivo.Close()

                stream.Close()

            Catch ex As Exception
                ' On any failure the stream is closed, the SQL transaction is ended, the returned
                ' path is cleared and the error is shown in a message box.
                stream.Close()
                Util.Funcoes.finalizarSqlTransaction()

                pasta = String.Empty
                MsgBox(ex.Message & vbNewLine & "Método: gerarArquivo.", MsgBoxStyle.Critical, "Informação")

            End Try
            ' Returns the written file's path on success and an empty string after a caught error.
            Return pasta
        End Function

    End Class

End Namespace
