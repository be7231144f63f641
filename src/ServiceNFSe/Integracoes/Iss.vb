' Builds a pipe-delimited batch text file from a list of NotaDados and returns its path, or an
' empty string when any step throws. The loop writes one T2 line per note into lsHeader and its T3
' item lines into lsDetalhes, and adds up the batch totals as it goes. After the loop, one RPS
' summary line is written first, then all T2 lines, then all T3 lines. Much of the input comes
' from shared state: the batch identifiers, dadosConfigurador, dadosEmpresa and CultureInfoBr. The
' summary month and year come from whichever note the loop handled last.
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
Public Class Iss

    Public Shared Function GerarArquivo(lista As List(Of NotaDados)) As String

        ' The path is built from the shared batch number, note range, series and company code.
        ' This same string is the return value, and it is blanked if an exception occurs.
        Dim arquivo As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
        Dim nota As NotaDados = Nothing
        Dim txtNota As String = ""
        Dim qtdeNotas As Integer = 0
        Dim vTotalTotal As Decimal = 0
        Dim vTotalISS As Decimal = 0
        Dim vTotalISSRetido As Decimal = 0
        Dim vValorTotal As Decimal = 0

        Dim lsHeader As New ArrayList
        Dim lsDetalhes As New ArrayList

        ' Passing False overwrites any existing file at the path. Encoding.Default writes with the
        ' system's ANSI code page, which is how accented literals such as "Física" and
        ' "Eletrônica" are stored.
        Dim objWriter As New System.IO.StreamWriter(arquivo, False, System.Text.Encoding.Default)

        Try

            For i As Integer = 0 To lista.Count - 1
                nota = New NotaDados
                ' The freshly created NotaDados is replaced at once by the list element. After the
                ' loop, nota still refers to the last element, which the summary line reads.
                nota = lista(i)

                qtdeNotas += 1
                txtNota &= "T2|"
                txtNota &= nota.NumeroRps + "|"
                ' Only the first 10 characters of DataEmissao are parsed as a date, and they are
                ' written as dd/MM/yyyy.
                txtNota &= Format(CDate(Left(nota.DataEmissao, 10)), "dd/MM/yyyy") + "|"
                txtNota &= nota.ClienteRazao + "|"

                ' CnpjCpf carries a "Cpf" or "Cnpj" marker. A person's document goes in the second
                ' document slot, a company's in the first. For example, "Cpf123" becomes
                ' "00000000123".
                If nota.CnpjCpf.Contains("Cpf") Then
                    txtNota &= "Física|"
                    txtNota &= "|"
                    txtNota &= nota.CnpjCpf.Replace("Cpf", "").PadLeft(11, "0"c) + "|"
                Else
                    txtNota &= "Jurídica|"
                    txtNota &= nota.CnpjCpf.Replace("Cnpj", "").PadLeft(14, "0"c) + "|"
                    txtNota &= "|"
                End If

                txtNota &= "|"
                ' The ", " and " - " separators stay even when the number is not sent, so the
                ' result looks like "Rua A,  - Centro".
                txtNota &= nota.Endereco + ", " + If(dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar, nota.EnderecoNumero, "") + " - " + nota.Bairro + "|"
                txtNota &= nota.Cidade + "|"
                txtNota &= nota.Estado + "|"
                txtNota &= nota.Cep.PadLeft(8, "0"c) + "|"
                txtNota &= nota.ClienteEmailNotaDigital + "|"
                Dim qtdeItens As String = ""

                ' The item count written here must equal the number of T3 lines produced for the
                ' same note later. For that reason, these branches mirror the branches of the
                ' detail block exactly.
                If dadosConfigurador.SeparaServicos Then

                    If nota.Operacao.Contains("OS") Then
                        qtdeItens = nota.ListaItensOS.Count & "|"

                    ElseIf (nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso")) And dadosEmpresa.Unidade <> "342" Then
                        qtdeItens = nota.ListaItensServicosAdicionais.Count & "|"

                    Else
                        qtdeItens = "1|"

                    End If

                Else
                    qtdeItens = "1|"

                End If

                ' Only notes with Status "1" carry real amounts and feed the batch totals. Any
                ' other status gets zero amounts but still shows its item count.
                If nota.Status = "1" Then
                    ' The base is rounded to two decimals by the "F2" round-trip and then printed
                    ' in "0.00" form.
                    txtNota &= Format(CDec(nota.BaseISS.ToString("F2", CultureInfoBr)), "0.00") & "|"
                    vTotalTotal += Format(CDec(nota.BaseISS.ToString("F2", CultureInfoBr)), "0.00")

                    If nota.DeduzISS Then
                        txtNota &= Format(CDec(nota.ValorISS.ToString("F2", CultureInfoBr)), "0.00") & "|"
                        vTotalISS += Format(CDec(nota.ValorISS.ToString("F2", CultureInfoBr)), "0.00")

                    Else
                        txtNota &= "0,00|"

                    End If

                    ' Acumular valores de retenções
                    Dim vValorRetencoes = 0D
                    ' The retention sum covers IR, INSS, PIS, COFINS and CSLL, each only when its
                    ' flag is set. ISS is left out here, so this field and vTotalISSRetido exclude
                    ' it.
                    If nota.DeduzIR Then
                        vValorRetencoes += CDec(nota.ValorIR.ToString("F2", CultureInfoBr))
                    End If

                    If nota.DeduzINSS Then
                        vValorRetencoes += CDec(nota.ValorINSS.ToString("F2", CultureInfoBr))
                    End If

                    If nota.DeduzPIS Then
                        vValorRetencoes += CDec(nota.ValorPIS.ToString("F2", CultureInfoBr))
                    End If

                    If nota.DeduzCOFINS Then
                        vValorRetencoes += CDec(nota.ValorCOFINS.ToString("F2", CultureInfoBr))
                    End If

                    If nota.DeduzCSLL Then
                        vValorRetencoes += CDec(nota.ValorCSLL.ToString("F2", CultureInfoBr))
                    End If

                    ' Format returns a string, and assigning it back to the Decimal fixes the sum
                    ' at two decimal places.
                    vValorRetencoes = Format(vValorRetencoes, "0.00")

                    ' Inserir valor total de retenções
                    txtNota &= vValorRetencoes & "|"
                    vTotalISSRetido += vValorRetencoes

                    ' ISS is added only after the retention field has been written, so it lowers
                    ' the net value without appearing in the retention column. For example, base
                    ' 1000, IR 15 and deducted ISS 50 give retentions 15,00 and net 935,00.
                    If nota.DeduzISS Then
                        vValorRetencoes += Format(CDec(nota.ValorISS.ToString("F2", CultureInfoBr)), "0.00")
                    End If

                    vValorRetencoes = Format(vValorRetencoes, "0.00")

                    txtNota &= Format(CDec(nota.BaseISS.ToString("F2", CultureInfoBr)) - vValorRetencoes, "0.00") & "|"
                    vValorTotal += Format(CDec(nota.BaseISS.ToString("F2", CultureInfoBr) - vValorRetencoes), "0.00")
                    ' After the net value come the item count, a fixed zero field and the base
                    ' again.
                    txtNota &= qtdeItens
                    txtNota &= "0,00|"
                    txtNota &= Format(CDec(nota.BaseISS.ToString("F2", CultureInfoBr)), "0.00") & "|"
                Else
                    txtNota &= "0,00|"
                    txtNota &= "0,00|"
                    txtNota &= "0,00|"
                    txtNota &= "0,00|"
                    txtNota &= qtdeItens
                    txtNota &= "0,00|"
                    txtNota &= "0,00|"
                End If

                ' The service observations close the T2 line, which is then queued and the buffer
                ' reset.
                txtNota &= nota.ObservacoesServico + "|"

                lsHeader.Add(txtNota)
                txtNota = ""

                If dadosConfigurador.SeparaServicos Then
                    If nota.Operacao.Contains("OS") Then
                        ' Clearing DiscriminacaoServico changes the caller's list element itself,
                        ' not a copy.
                        nota.DiscriminacaoServico = ""

                        Dim item As New ItemOS
                        For iItens As Integer = 0 To nota.ListaItensOS.Count - 1
                            item = nota.ListaItensOS(iItens)

                            txtNota &= "T3|"
                            txtNota &= nota.NumeroRps & "|"
                            ' The expression always yields iItens + 1, so items are numbered 01,
                            ' 02 and so on.
                            txtNota &= Format(If(iItens = 0, 1, iItens + 1), "00") + "|"
                            txtNota &= item.Quantidade.ToString & "|"
                            txtNota &= "UN|"
                            txtNota &= item.Descricao + "|"

                            If nota.Status = "1" Then
                                txtNota &= Format(item.ValorUnitario, "0.00") & "|"
                                txtNota &= Format(item.ValorTotal, "0.00") & "|"
                            Else
                                txtNota &= "0,00|"
                                txtNota &= "0,00|"
                            End If

                            lsDetalhes.Add(txtNota)

                            txtNota = ""
                        Next
                    ElseIf (nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso")) And dadosEmpresa.Unidade <> "342" Then

                        Dim item As New ItemServicosAdicionais
                        For iItens As Integer = 0 To nota.ListaItensServicosAdicionais.Count - 1
                            item = nota.ListaItensServicosAdicionais(iItens)

                            txtNota &= "T3|"
                            txtNota &= nota.NumeroRps & "|"

                            ' When there is exactly one item, quantity is forced to 01 and the
                            ' total equals the unit value, whatever item.Quantidade holds. With
                            ' more items, the real quantity is used and the total is unit times
                            ' quantity; for example, qty 2 at 10 gives 20,00.
                            If nota.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                txtNota += "01|"
                                txtNota += "01|"
                                txtNota &= "UN|"
                                txtNota &= item.Descricao + "|"

                                If nota.Status = "1" Then
                                    txtNota &= Format(item.ValorUnitario, "0.00") & "|"
                                    txtNota &= Format(item.ValorUnitario, "0.00") & "|"
                                Else
                                    txtNota &= "0,00|"
                                    txtNota &= "0,00|"
                                End If

                            Else
                                txtNota &= Format(If(iItens = 0, 1, iItens + 1), "00") + "|"
                                txtNota &= item.Quantidade.ToString & "|"
                                txtNota &= "UN|"
                                txtNota &= item.Descricao + "|"

                                If nota.Status = "1" Then
                                    txtNota &= Format(item.ValorUnitario, "0.00") & "|"
                                    txtNota &= Format(item.ValorUnitario * item.Quantidade, "0.00") & "|"
                                Else
                                    txtNota &= "0,00|"
                                    txtNota &= "0,00|"
                                End If

                            End If

                            lsDetalhes.Add(txtNota)
                            txtNota = ""
                        Next

                    Else
                        ' Notes that are neither OS nor separable billing get a single T3 line
                        ' built from DiscriminacaoServico, with the base used as both unit value
                        ' and total.
                        txtNota &= "T3|"
                        txtNota &= nota.NumeroRps + "|"
                        txtNota += "01|"
                        txtNota += "01|"
                        txtNota &= "UN|"
                        txtNota &= nota.DiscriminacaoServico + "|"

                        If nota.Status = "1" Then
                            txtNota &= Format(CDec(nota.BaseISS.ToString("F2", CultureInfoBr)), "0.00") & "|"
                            txtNota &= Format(CDec(nota.BaseISS.ToString("F2", CultureInfoBr)), "0.00") & "|"
                        Else
                            txtNota &= "0,00|"
                            txtNota &= "0,00|"
                        End If

                        lsDetalhes.Add(txtNota)
                        txtNota = ""
                    End If
                Else
                    ' With SeparaServicos off, every note gets this same single-line detail,
                    ' matching the "1|" item count written earlier.
                    txtNota &= "T3|"
                    txtNota &= nota.NumeroRps + "|"
                    txtNota += "01|"
                    txtNota += "01|"
                    txtNota &= "UN|"
                    txtNota &= nota.DiscriminacaoServico + "|"

                    If nota.Status = "1" Then
                        txtNota &= Format(CDec(nota.BaseISS.ToString("F2", CultureInfoBr)), "0.00") & "|"
                        txtNota &= Format(CDec(nota.BaseISS.ToString("F2", CultureInfoBr)), "0.00") & "|"
                    Else
                        txtNota &= "0,00|"
                        txtNota &= "0,00|"
                    End If

                    lsDetalhes.Add(txtNota)
                    txtNota = ""
                End If
            Next

            ' The summary line carries the municipal registration, month and year, note count and
            ' the four accumulated totals.
            txtNota = ""
            txtNota += "RPS|"
            txtNota += dadosEmpresa.IM + "|"
            ' If the list is empty, nota is still Nothing here, the call throws, and the Catch
            ' block returns an empty path.
            txtNota += Month((CDate(Left(nota.DataEmissao, 10)))).ToString.PadLeft(2, "0"c) + "|"
            txtNota += Year(CDate(Left(nota.DataEmissao, 10))) & "|"
            txtNota += qtdeNotas.ToString + "|"
            txtNota += Format(vTotalTotal, "0.00") + "|"
            txtNota += Format(vTotalISS, "0.00") + "|"
            txtNota += Format(vTotalISSRetido, "0.00") + "|"
            txtNota += Format(vValorTotal, "0.00") + "|"
            txtNota += "Eletrônica|"

            ' This extra field is added only for VITORIA, which shifts every later field one
            ' position in that city's files.
            If dadosEmpresa.Cidade = "VITORIA" Then txtNota += "5309|"

            txtNota += "0,00|"
            ' The last field repeats the base total.
            txtNota += Format(vTotalTotal, "0.00") + "|"

            ' The summary goes first, then all headers, then all details, so every T3 line appears
            ' after all T2 lines rather than next to its own note.
            objWriter.WriteLine(txtNota)

            For i As Integer = 0 To lsHeader.Count - 1
                objWriter.WriteLine(lsHeader.Item(i))
            Next

            For i As Integer = 0 To lsDetalhes.Count - 1
                objWriter.WriteLine(lsDetalhes.Item(i))
            Next

            objWriter.Flush()
            objWriter.Close()

        Catch ex As Exception

            ' On failure, the shared SQL transaction is finalized, the writer is closed and the
            ' user is alerted. The blank path tells the caller that no file is usable.
            finalizarSqlTransaction()

            If objWriter IsNot Nothing Then
                objWriter.Close()
            End If

            arquivo = ""
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Informação")

        End Try

        ' A non-empty result means the file was fully written and closed.
        Return arquivo

    End Function

End Class
End Namespace
