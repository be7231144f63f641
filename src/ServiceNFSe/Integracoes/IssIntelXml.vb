' Writes the RPS batch for ISS submission to an XML file. GerarXml gets the output path, removes
' any old file there, and then writes one "nota" element per NotaDados inside a root "importacao"
' element. Cnpjcpf adds punctuation to the tomador document number. Settings in dadosConfigurador
' and dadosEmpresa decide the optional fields, how the service description is built and the
' service location code. On any exception the writer is closed, an empty path is returned,
' finalizarSqlTransaction runs and a message box is shown, so callers treat an empty result as
' failure.
Imports System.Globalization
Imports System.Xml
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    Public Class IssIntelXml
        Public Shared Function GerarXml(lista As List(Of NotaDados)) As String
            ' The path is built from shared batch values (lote number, note range, series,
            ' company), not from the list, so these must describe this batch before the call.
            Dim caminhoArquivoXml As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, False, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE,
                                                                    vCODEMPRESA, "", False)

            If System.IO.File.Exists(caminhoArquivoXml) = True Then
                System.IO.File.Delete(caminhoArquivoXml)
            End If

            Dim XmlGrava As XmlTextWriter = Nothing
            Dim notaTemp As NotaDados = Nothing

            Try
                ' Output is UTF-8 with no indentation or line breaks between elements.
                XmlGrava = New XmlTextWriter(caminhoArquivoXml, System.Text.Encoding.UTF8)
                XmlGrava.Formatting = Formatting.None
                XmlGrava.WriteStartDocument()
                XmlGrava.WriteStartElement("importacao")

                For i As Integer = 0 To lista.Count - 1
                    Dim itemTemp As ItemOS
                    Dim itemServicosTemp As ItemServicosAdicionais

                    notaTemp = lista.Item(i)

                    With XmlGrava
                        .WriteStartElement("nota")
                        .WriteElementString("rps_numero", notaTemp.NumeroRps)
                        ' Keeps only the first 10 characters of the emission text.
                        .WriteElementString("rps_data", Left(notaTemp.DataEmissao, 10))
                        .WriteElementString("tomador_nome", Left(notaTemp.ClienteRazao, 115))
                        ' The literal markers "Cpf" and "Cnpj" are removed (case-sensitive) so
                        ' only the number reaches the mask.
                        .WriteElementString("tomador_cnpjcpf", Cnpjcpf(notaTemp.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "")))

                        ' A Nothing value also compares equal to String.Empty in VB, so both cases
                        ' leave the element out.
                        If notaTemp.ClienteInscricaoMunicipal <> String.Empty Then
                            .WriteElementString("tomador_inscrmunicipal", Left(notaTemp.ClienteInscricaoMunicipal, 15))
                        End If

                        .WriteElementString("tomador_logradouro", Left(notaTemp.Endereco, 100))

                        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                            .WriteElementString("tomador_numero", Left(notaTemp.EnderecoNumero, 10))
                        End If

                        If notaTemp.ComplementoEndereco <> String.Empty Then
                            .WriteElementString("tomador_complemento", Left(notaTemp.ComplementoEndereco, 60))
                        End If

                        .WriteElementString("tomador_bairro", Left(notaTemp.Bairro, 60))
                        ' Eight digits "12345678" become "12345-678"; an already formatted
                        ' "12345-678" gives the same result, because only the outer characters are
                        ' taken.
                        .WriteElementString("tomador_cep", Left(notaTemp.Cep, 5) & "-" & Right(notaTemp.Cep, 3))
                        .WriteElementString("tomador_municipio", notaTemp.ClienteCidade)
                        .WriteElementString("tomador_uf", notaTemp.Estado)

                        If notaTemp.ClienteEmailNotaDigital <> String.Empty Then
                            .WriteElementString("tomador_email", Left(notaTemp.ClienteEmailNotaDigital, 80))
                        End If

                        ' The existing DiscriminacaoServico is replaced by text built from the
                        ' note's items, chosen by which keyword the operation contains.
                        If dadosConfigurador.SeparaServicos = True Then
                            If notaTemp.Operacao.Contains("OS") Then
                                notaTemp.DiscriminacaoServico = ""

                                itemTemp = New ItemOS

                                For j As Integer = 0 To notaTemp.ListaItensOS.Count - 1
                                    itemTemp = notaTemp.ListaItensOS.Item(j)
                                    ' Each OS item adds a line like "Descricao - R$: 12.50";
                                    ' Format uses the current culture, so the decimal separator
                                    ' may be a comma.
                                    notaTemp.DiscriminacaoServico += itemTemp.Descricao + " - R$: " + Format(itemTemp.ValorTotal, "0.00") + vbNewLine

                                Next

                            ElseIf notaTemp.Operacao.Contains("FatLote") Or notaTemp.Operacao.Contains("FatAvulso") Then
                                notaTemp.DiscriminacaoServico = ""

                                itemServicosTemp = New ItemServicosAdicionais

                                For k As Integer = 0 To notaTemp.ListaItensServicosAdicionais.Count - 1
                                    itemServicosTemp = notaTemp.ListaItensServicosAdicionais.Item(k)

                                    ' When there is exactly one additional-service item, only its
                                    ' description is written; with two or more, each line also
                                    ' shows its unit value.
                                    If notaTemp.ListaItensServicosAdicionais.Count - 1 = 0 Then
                                        notaTemp.DiscriminacaoServico += itemServicosTemp.Descricao + vbNewLine
                                    Else
                                        notaTemp.DiscriminacaoServico += itemServicosTemp.Descricao + " - R$: " + Format(itemServicosTemp.ValorUnitario, "0.00") + vbNewLine
                                    End If
                                Next

                            End If

                        End If

                        ' Item lines built above already end in a newline, so the due-date text is
                        ' appended directly; otherwise a newline is added before it.
                        If dadosConfigurador.ExibeVencimentoNota = True And notaTemp.DataVencimento <> String.Empty Then
                            If dadosConfigurador.SeparaServicos = True Then
                                notaTemp.DiscriminacaoServico += "Vencimento: " + notaTemp.DataVencimento
                            Else
                                notaTemp.DiscriminacaoServico += vbNewLine & "Vencimento: " + notaTemp.DataVencimento
                            End If
                        End If


                        ' The text is cut at 400 characters, so a long item list can push the due
                        ' date past the cut.
                        .WriteElementString("discriminacao", Left(notaTemp.DiscriminacaoServico, 400))
                        ' Invariant culture with F2 always gives a period and two decimals, e.g.
                        ' 1234.5 becomes "1234.50".
                        .WriteElementString("valortotal", notaTemp.ValorServicos.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("valordeducoes", "0.00")
                        .WriteElementString("basecalculo", notaTemp.BaseISS.ToString("F2", CultureInfo.InvariantCulture))

                        ' Exactly one of valoriss and issretido carries ValorISS; the other is
                        ' "0.00", depending on whether the ISS is retained.
                        If notaTemp.DeduzISS Then
                            .WriteElementString("valoriss", "0.00")
                            .WriteElementString("issretido", notaTemp.ValorISS.ToString("F2", CultureInfo.InvariantCulture))

                        Else
                            .WriteElementString("valoriss", notaTemp.ValorISS.ToString("F2", CultureInfo.InvariantCulture))
                            .WriteElementString("issretido", "0.00")

                        End If

                        ' The rate is rounded to four decimals, parsed back, divided by 100 and
                        ' written with two decimals, with any comma replaced by a period.
                        .WriteElementString("aliqinss", Format(CDec(notaTemp.AliquotaISS.ToString("F4", CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", "."))
                        .WriteElementString("aliqirrf", Format(CDec(notaTemp.AliquotaIRRF.ToString("F4", CultureInfo.InvariantCulture)) / 100, "0.00").Replace(",", "."))
                        .WriteElementString("deducaoirrf", notaTemp.ValorIR.ToString("F2", CultureInfo.InvariantCulture))
                        .WriteElementString("estado", "N")
                        ' Code "1401" becomes "14.01"; "14.01" also stays "14.01", since only the
                        ' first and last two characters are used.
                        .WriteElementString("codservico", Left(notaTemp.ItemListaServico, 2) & "." & Right(notaTemp.ItemListaServico, 2))

                        ' Matching company and client IBGE codes give "D"; any difference gives
                        ' "F" and adds the client state element below.
                        If dadosEmpresa.IBGE = notaTemp.IbgeClienteDadosGerais Then
                            .WriteElementString("localservico", "D")
                        Else
                            .WriteElementString("localservico", "F")
                        End If


                        If dadosEmpresa.IBGE <> notaTemp.IbgeClienteDadosGerais Then
                            .WriteElementString("localservico_municipio_uf", notaTemp.ClienteEstado)
                        End If

                        .WriteEndElement()

                    End With

                Next

                ' WriteFullEndElement writes an explicit closing tag, so an empty list still gives
                ' "<importacao></importacao>"; Close flushes the file.
                XmlGrava.WriteFullEndElement()
                XmlGrava.Close()

            Catch ex As Exception
                If XmlGrava IsNot Nothing Then
                    XmlGrava.Close()
                End If

                ' The empty path tells the caller that generation failed.
                caminhoArquivoXml = ""
                finalizarSqlTransaction()

                MsgBox(ex.Message & vbNewLine & "Método: GerarXml.", MsgBoxStyle.Critical, "Informação")
            End Try

            Return caminhoArquivoXml
        End Function

        ''' <summary>
        ''' Up to 11 characters is treated as a CPF, so "12345678901" becomes "123.456.789-01".
        ''' Longer input is treated as a CNPJ, so "12345678000195" becomes "12.345.678/0001-95". Mid
        ''' returns empty text past the end, so short input still gets the separators.
        ''' </summary>
        Public Shared Function Cnpjcpf(paramCnpjcpf As String) As String
            Dim retorno As String
            Dim cnpj As String = String.Empty

            If Len(paramCnpjcpf) <= 11 Then
                cnpj = Mid(paramCnpjcpf, 1, 3) & "." &
                        Mid(paramCnpjcpf, 4, 3) & "." &
                        Mid(paramCnpjcpf, 7, 3) & "-" &
                        Mid(paramCnpjcpf, 10, 2)
            Else
                cnpj = Mid(paramCnpjcpf, 1, 2) & "." &
                        Mid(paramCnpjcpf, 3, 3) & "." &
                        Mid(paramCnpjcpf, 6, 3) & "/" &
                        Mid(paramCnpjcpf, 9, 4) & "-" &
                        Mid(paramCnpjcpf, 13, 2)
            End If

            retorno = cnpj

            Return retorno
        End Function
    End Class
End Namespace
