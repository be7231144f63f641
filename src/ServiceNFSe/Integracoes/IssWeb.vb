' Builds a fixed-width text batch file of RPS records from a list of notes and returns its path,
' or an empty string if writing fails. The first pass writes one "11" customer record per note.
' The second pass writes, for each note, a "31" record (RPS identifiers, retentions and rates)
' followed at once by a "33" record (service description, value and ISS rate). Batch number, note
' range, series and company code come from values that are not parameters, as do dadosEmpresa and
' dadosConfigurador. Every field is cut with Left and padded, so each record keeps its width.
Imports System.IO
Imports ServiceNFSe.Util.Funcoes
Imports ServiceNFSe.Models

Namespace Integracoes
    Public Class IssWeb
        ''' <summary>
        ''' An empty list still creates the file and returns its path. The result is assigned to the
        ''' function name first, so the Catch block can replace it with "" to signal failure to the
        ''' caller.
        ''' </summary>
        Shared Function GerarArquivo(lista As List(Of NotaDados)) As String
            GerarArquivo = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
            Dim nota As NotaDados = Nothing
            ' Append is False, so an existing file at the path is overwritten; Encoding.Default
            ' writes in the system's ANSI code page. The writer is created before Try, so an error
            ' opening the file is not handled by the Catch below.
            Dim sw As StreamWriter = New StreamWriter(GerarArquivo, False, System.Text.Encoding.Default)
            Dim Linha As String = ""
            Try


                ' All "11" records must come before any "31"/"33" record, which is why the list is
                ' walked twice instead of once.
                For i As Integer = 0 To lista.Count - 1
                    nota = lista(i)
                    Linha = ""

                    'TIPO DO REGISTRO 1
                    Linha += "11"
                    'RAZAO SOCIAL (60 POSICOES) LEFT
                    Linha += Left(removerCaracteresEspeciais(nota.ClienteRazao), 60).PadRight(60, " ")
                    'ENDEREÇO 70 POSIÇÕES
                    Linha += Left(nota.Endereco, 70).PadRight(70, " ")
                    ' The 10-position address number is written only when the configuration sends
                    ' it. When it is not sent, the 10 positions are blank.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        ' Longer numbers are cut to 10 characters and shorter ones padded with
                        ' spaces, so the field width stays fixed in both branches.
                        Linha += Left(nota.EnderecoNumero, 10).PadRight(10, " ")
                    Else
                        Linha += Space(10)
                    End If

                    'COMPLEMENTO ENDEREÇO 40 POSIÇÕES
                    If nota.ComplementoEndereco <> String.Empty Then
                        Linha += Left(nota.ComplementoEndereco, 40).PadRight(40, " ")
                    Else
                        Linha += Space(40)
                    End If
                    'BAIRRO 50 POSIÇÕES
                    Linha += Left(nota.Bairro, 50).PadRight(50, " ")
                    'CIDADE 50 POSIÇÕES
                    Linha += Left(nota.Cidade, 50).PadRight(50, " ")
                    'UF 2 POSIÇÕES
                    Linha += nota.Estado
                    'CEP 9 POSIÇÕES
                    If nota.Cep.Length = 8 Then
                        ' An 8-digit CEP such as "01310100" becomes "01310-100", and the formatted
                        ' value is stored back into the note object in the list. A 9-character
                        ' value is taken as already hyphenated; any other length writes the
                        ' "00000-000" placeholder.
                        nota.Cep = Mid(nota.Cep, 1, 5) + "-" + Mid(nota.Cep, 6, 3)
                        Linha += nota.Cep
                    ElseIf nota.Cep.Length = 9 Then
                        Linha += nota.Cep
                    Else
                        Linha += "00000-000"

                    End If
                    'CNPJ/CPF FORMATADO PASSAR CPF 0 CNPJ PASSAR CNPJ
                    Linha += nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", "").PadLeft(14, "0")
                    'INSCRICAO ESTADUAL SE NÃO FOR PESSOA FÍSICA
                    If nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", "").Length > 11 Then
                        ' The "Cnpj"/"Cpf" labels are stripped before measuring, so more than 11
                        ' characters is treated as a CNPJ and gets the state registration; an
                        ' 11-digit CPF always gets 20 blanks here, just as it gets left zero
                        ' padding to 14 in the document field above.
                        If nota.ClienteInscricaoEstadual <> String.Empty Then
                            Linha += Left(nota.ClienteInscricaoEstadual, 20).PadRight(20, " ")
                        Else
                            Linha += Space(20)

                        End If
                    Else
                        Linha += Space(20)

                    End If
                    'INSCRICAO MUNICIPAL 25 POSIÇÕES
                    If nota.ClienteInscricaoMunicipal <> String.Empty Then
                        Linha += Left(nota.ClienteInscricaoMunicipal, 25).PadRight(25, " ")
                    Else
                        Linha += Space(25)

                    End If
                    'E-MAIL 80 POSIÇÕES
                    If nota.ClienteEmailNotaDigital <> String.Empty Then
                        Linha += Left(nota.ClienteEmailNotaDigital, 80).PadRight(80, " ")
                    Else
                        Linha += Space(80)

                    End If
                    'TELEFONE (15)
                    If nota.ClienteTelefone <> String.Empty Then
                        If nota.ClienteTelefone.Length = 10 Then
                            ' A 10-digit phone such as "1133334444" becomes "(011) 3333-4444",
                            ' exactly 15 characters. The note is mutated, and any other length
                            ' gives 15 blanks.
                            nota.ClienteTelefone = "(" + "0" + Mid(nota.ClienteTelefone, 1, 2) + ") " + Mid(nota.ClienteTelefone, 3, 4) + "-" + Mid(nota.ClienteTelefone, 7, 4)
                            Linha += nota.ClienteTelefone
                        Else
                            Linha += Space(15)

                        End If
                    Else
                        Linha += Space(15)

                    End If
                    If nota.ClienteFax <> String.Empty Then
                        If nota.ClienteFax.Length = 10 Then
                            ' Same 10-digit rule as the phone: the formatted fax fills the 15
                            ' positions, other lengths leave them blank.
                            nota.ClienteFax = "(" + "0" + Mid(nota.ClienteFax, 1, 2) + ") " + Mid(nota.ClienteFax, 3, 4) + "-" + Mid(nota.ClienteFax, 7, 4)
                            Linha += nota.ClienteFax
                        Else
                            Linha += Space(15)

                        End If
                    Else
                        Linha += Space(15)

                    End If
                    ' When every field fits its width and UF has two characters, this filler
                    ' brings the "11" record to 598 characters, the same length as the "31" and
                    ' "33" records.
                    Linha += Space(136)

                    Linha += vbNewLine
                    sw.Write(Linha)

                Next
                'START TIPO 3 Dados Identificadores do RPS e Caracteristicas.
                For j As Integer = 0 To lista.Count - 1
                    nota = lista(j)
                    ' Each note's "31" record is written and immediately followed by its "33"
                    ' record, so the two always appear as an adjacent pair.
                    Linha = ""
                    'TIPO DO REGISTRO 2
                    Linha = "31"
                    'NUMERO DO RPS 8 POSIÇÕES
                    Linha += nota.NumeroRps.PadLeft(8, "0")
                    'CPF OU CNPJ DA EMPRESA SENDO PASSADO 11 CPF CASO CNPJ FRENTE DEVE SER PASSADO ZEROS( ID DO MUNICÍPIO)
                    'CNPJ EMPRESA 14 POSIÇÕES
                    Linha += dadosEmpresa.CNPJ.PadLeft(14, "0")
                    'CNPJ/CPF DO TOMADOR QUE PODE SER CNPJ OU CPF SE CPF FRENTE SER PASSADO ZEROS
                    Linha += nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", "").PadLeft(14, "0")
                    'DATA DE EMISSÃO PADRÃO FORMATO YYYYMMDD
                    Linha += Format(CDate(Left(nota.DataEmissao, 10)), "yyyyMMdd")
                    'VALOR DO SERVIÇO 12 POSIÇÕES
                    Linha += nota.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(12, "0")
                    'VALOR DEDUÇÃO 12 POSIÇÕES
                    Linha += "0".PadLeft(12, "0")
                    'DEDUZ ISS suporte(NÃO TRABALHA)
                    If nota.DeduzISS = True Then
                        Linha += "S"
                    Else
                        Linha += "N"
                    End If
                    'DEDUZ PIS
                    If nota.DeduzPIS = True Then
                        Linha += "S"
                    Else
                        Linha += "N"
                    End If
                    'DEDUZ COFINS
                    If nota.DeduzCOFINS = True Then
                        Linha += "S"
                    Else
                        Linha += "N"
                    End If
                    'DEDUZ CSLL
                    If nota.DeduzCSLL = True Then
                        Linha += "S"
                    Else
                        Linha += "N"

                    End If
                    'DEDUZ INSS
                    If nota.DeduzINSS = True Then
                        Linha += "S"
                    Else
                        Linha += "N"

                    End If
                    'ALIQUOTA INSS 4 POSIÇÕES
                    If nota.DeduzINSS = True Then
                        ' Rates are fractions multiplied by 100 and formatted with the current
                        ' culture, and the comma is then removed. For example, with a
                        ' comma-decimal culture 0.11 gives 11, then "11,00", then "1100".
                        Linha += (Format(nota.AliquotaINSS * 100, "0.00")).Replace(",", "").PadLeft(4, "0")
                    Else
                        Linha += "0000"
                    End If
                    'DEDUZ OUTRAS RETENÇÕES suporte(NÃO TRABALHA)
                    Linha += "N"


                    'VALOR OUTRAS RETENÇÕES suporte(NÃO TRABALHA)
                    Linha += "000000000000"
                    'DEDUZ IR Inserido agora
                    If nota.DeduzIR = True Then
                        Linha += "S"
                    Else
                        Linha += "N"
                    End If
                    'ALIQUOTA IR Inserido agora
                    If nota.DeduzIR = True Then
                        ' The IRRF rate is rounded to four decimals through an invariant-culture
                        ' round trip before scaling, for example 0.015 to 1.5, then "1,50", then
                        ' "0150".
                        Linha += (Format((Decimal.Parse(nota.AliquotaIRRF.ToString("F4", Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture) * 100D), "0.00")).Replace(",", "").PadLeft(4, "0")
                    Else
                        Linha += "0000"
                    End If

                    'OBSERVAÇÃO
                    Linha += ("REFERENTE AO RPS: " + nota.NumeroRps + " SERIE: " + nota.SerieRps).ToString.PadRight(120, " ")
                    'ENVIO DE NOTA DIGIAL DO TOMADOR
                    If nota.ClienteEmailNotaDigital <> String.Empty Then
                        ' This uses the same e-mail test as the "11" record, so the digital-note
                        ' flag is "S" exactly when an e-mail address was written there.
                        Linha += "S"
                    Else
                        Linha += "N"
                    End If
                    'SERIE DE RPS 10 POSIÇÕES
                    Linha += nota.SerieRps.PadRight(10, " ")
                    'NATUREZA OPERAÇÃO 1 POSIÇÃO

                    Dim NATUREZA_OPERACAO As String = ""
                    ' Code "1" maps to S and "2" to N. Codes "3" and "4" map to S only when the
                    ' note's city matches the company's city, ignoring case. Any other non-empty
                    ' code leaves NATUREZA_OPERACAO empty, and nothing is written for this
                    ' position.
                    If nota.ClienteNaturezaOperacao <> String.Empty And nota.ClienteNaturezaOperacao <> "0" Then
                        Select Case nota.ClienteNaturezaOperacao
                            Case "1"
                                NATUREZA_OPERACAO = "S"
                            Case "2"
                                NATUREZA_OPERACAO = "N"
                            Case "3", "4"
                                If nota.Cidade.ToUpper = dadosEmpresa.Cidade.ToUpper Then
                                    NATUREZA_OPERACAO = "S"
                                Else
                                    NATUREZA_OPERACAO = "N"
                                End If
                        End Select
                    Else
                        ' With no code or "0", only the note's city is uppercased before comparing
                        ' it with the company's city as stored.
                        If nota.Cidade.ToUpper = dadosEmpresa.Cidade Then
                            NATUREZA_OPERACAO = "S"
                        Else
                            NATUREZA_OPERACAO = "N"
                        End If
                    End If

                    Linha += NATUREZA_OPERACAO

                    '15. A base de cálculo ISS (SO PROCESSAR QUANDO PIS, COFINS E CSLL TIVEREM SI
                    If nota.DeduzPIS And nota.DeduzCOFINS And nota.DeduzCSLL Then
                        ' The ISS base is filled only when PIS, COFINS and CSLL are all retained.
                        ' The value is printed with two invariant decimals and the point is
                        ' dropped, so 1234.5 becomes "1234.50", then "123450", then
                        ' "000000123450".
                        Linha += nota.BaseISS.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(12, "0")
                    Else
                        Linha += "000000000000"
                    End If
                    '16, 17, 18 PIS, Cofins e CSLL 4 POSIÇÕES
                    If nota.DeduzPIS Then
                        ' PIS, COFINS and CSLL use the same percent scheme as INSS, for example
                        ' 0.0065 to 0.65, then "0,65", then "065", then "0065"; a rate that is not
                        ' retained writes "0000".
                        Linha += (Format(nota.AliquotaPIS * 100, "0.00")).Replace(",", "").PadLeft(4, "0")
                    Else
                        Linha += "0000"
                    End If
                    If nota.DeduzCOFINS Then
                        Linha += (Format(nota.AliquotaCOFINS * 100, "0.00")).Replace(",", "").PadLeft(4, "0")
                    Else
                        Linha += "0000"
                    End If

                    If nota.DeduzCSLL Then
                        Linha += (Format(nota.AliquotaCSLL * 100, "0.00")).Replace(",", "").PadLeft(4, "0")
                    Else
                        Linha += "0000"
                    End If
                    '19. Valor de CREDITO 12 posições
                    Linha += "000000000000"


                    '20 . VALOR ISS RETIDO(12 POSIÇÕES)

                    Linha += "000000000000"
                    ' When the note fields fit their widths, this filler completes the "31" record
                    ' at 598 characters.
                    Linha += Space(321)
                    Linha += vbNewLine
                    sw.Write(Linha)
                    ' The "33" record starts from an empty line so it does not carry over any text
                    ' from the "31" record.
                    Linha = ""
                    '(33) TIPO DO REGISTRO
                    Linha += "33"
                    '2. NÚMERO DO RPS (8 POSIÇÕES)
                    Linha += nota.NumeroRps.PadLeft(8, "0")

                    '3. TIPO DE SERVIÇO (2 POSIÇÕES)
                    Linha += "01"

                    '4. DISCRIMINAÇÃO DO SERVIÇO (512 POSIÇÕES)
                    Linha += If(nota.DiscriminacaoServico.Length < 512, (nota.DiscriminacaoServico.ToUpper.PadRight(512, " ")), Left(nota.DiscriminacaoServico.ToUpper, 512))

                    '5. VALOR DO SERVIÇO
                    Linha += (nota.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture)).Replace(".", "").PadLeft(12, "0")
                    '6. ALÍQUOTA ISS
                    Linha += (Format(nota.AliquotaISS * 100, "0.00")).Replace(",", "").PadLeft(4, "0")
                    '7. CÓDIGO DE SERVIÇO MUNICIPAL 01.02
                    Linha += (Left(nota.ItemListaServico, 2) & "." & Right(nota.ItemListaServico, 2)).PadRight(10, " ")

                    ' The uppercased description is always exactly 512 characters, padded or cut.
                    ' ItemListaServico "0102" or "01.02" both become "01.02", padded to 10, and
                    ' the 48 blanks bring the record to 598 characters.
                    Linha += Space(48)
                    Linha += vbNewLine

                    sw.Write(Linha)

                Next
                ' The writer is closed here only on the success path; the Catch block closes it
                ' separately.
                sw.Flush()
                sw.Close()


            Catch ex As Exception
                ' On any error the SQL transaction helper is called and the writer closed. The
                ' partly written file is left on disk, but the caller receives "" instead of its
                ' path. The modal message box blocks until the user dismisses it.
                finalizarSqlTransaction()
                If sw IsNot Nothing Then sw.Close()
                GerarArquivo = ""
                MsgBox("Erro: " & Err.Number & vbCrLf & ex.Message, vbCritical + vbOKOnly, "Informação")
            End Try

        End Function


    End Class
End Namespace
