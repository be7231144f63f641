' Writes a fixed-width text file of RPS records for a batch of notes and returns its path. The
' file has a header line, then one detail line per list item, then a trailer. The header's date
' range comes from the first and last items' DataEmissao. Each detail line is built in _Linha by
' appending fields in a fixed order with padding or truncation, then written, and _Linha is reset.
' The trailer carries the count of detail lines and the running sum of non-zero ISS bases. On any
' exception inside the Try, the writer is closed, a message box is shown and an empty string is
' returned in place of the path.
Imports System.Globalization
Imports ServiceNFSe.Util

Namespace Integracoes
    Public Class SaoPauloRps
        Public Shared Function GerarArquivo(ByVal lista As List(Of Models.NotaDados)) As String

            ' The output path is resolved from module-level batch, note range, series and company
            ' values; the StreamWriter opened on it creates or overwrites that file, and, like
            ' lista(0) below, it runs before the Try, so failures here reach the caller rather
            ' than the message box.
            Dim _Arquivo As String = funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, CStr(vCODEMPRESA), "", False)
            Dim _DadosNF As Models.NotaDados = Nothing
            Dim _Linha As String = ""
            _DadosNF = New Models.NotaDados
            ' An empty list throws here, outside the Try.
            _DadosNF = lista(0)
            Dim Arquivo As New System.IO.StreamWriter(_Arquivo)

            '------------------------------------------------
            '------------------------------------------------
            ''''''''''''''HEADER
            _Linha = "1"
            _Linha += "002"
            ' The municipal registration is cut to 8 characters and then zero-padded, so "12345"
            ' becomes "00012345".
            _Linha += Left(funcoes.dadosEmpresa.IM, 8).PadLeft(8, "0")
            ' Taking the first 10 characters and removing dashes turns a dash-separated
            ' year-month-day prefix into 8 digits.
            _Linha += Left(_DadosNF.DataEmissao, 10).Replace("-", "")

            ' The end of the header's range is read from the last item, so the range is only
            ' meaningful when the list is in emission order.
            _DadosNF = lista(lista.Count - 1)
            _Linha += Left(_DadosNF.DataEmissao, 10).Replace("-", "")

            Arquivo.WriteLine(_Linha)

            Dim RPSValor As Decimal = 0.0

            Dim codInterno As Integer = 0

            ' ctrlinha counts written detail lines and ctrSomatorioValor sums the two-decimal ISS
            ' bases; both end up in the trailer.
            Dim ctrlinha As Integer = 0
            Dim ctrSomatorioValor As Decimal = 0.0
            ''''''''''''''''''''''''''''''ROPS
            Dim valorTotalNota As Decimal = 0.0
            Try
                _Linha = ""
                For irps As Integer = 0 To lista.Count - 1
                    _DadosNF = lista(irps)

                    ' The base is rounded to two decimals before the zero check and the sum, so
                    ' the trailer total matches the rounded bases.
                    If CDec(CDec(_DadosNF.BaseISS).ToString("F2", CultureInfoBr)) <> 0 Then
                        ctrSomatorioValor += Format(CDec(CDec(_DadosNF.BaseISS).ToString("F2", CultureInfoBr)), "0.00")
                    End If

                    ' A detail record starts with type "6", the 5-character "RPS  " tag, the
                    ' series space-padded to 5 and the number zero-padded to 12, so "123" becomes
                    ' "000000000123".
                    _Linha += "6"
                    _Linha += "RPS  "
                    _Linha += _DadosNF.SerieRps.PadRight(5, " ")
                    _Linha += _DadosNF.NumeroRps.PadLeft(12, "0")
                    _Linha += Left(_DadosNF.DataEmissao, 10).Replace("-", "")
                    codInterno = 0
                    ' The internal code is searched by Planílha first and by PlaService only when
                    ' that gives 0; a non-zero result later decides the service code for unit 367
                    ' and for the default branch.
                    codInterno = NZ(pesquisa("CodInterno", "OSs", "Planílha=" & _DadosNF.Planilha), 0)
                    If codInterno = 0 Then
                        codInterno = NZ(pesquisa("CodInterno", "OSs", "PlaService=" & _DadosNF.Planilha), 0)
                    End If


                    ' For unit 530 the nature is overwritten on the list item itself, based on
                    ' item code and operation, before the letter below is chosen.
                    If dadosEmpresa.Unidade = "530" Then
                        If _DadosNF.ItemListaServico = "7498" And _DadosNF.Operacao.Contains("FatLote") Then
                            _DadosNF.ClienteNaturezaOperacao = "2"
                        ElseIf _DadosNF.ItemListaServico = "7478" And _DadosNF.Operacao.Contains("OS") Then
                            _DadosNF.ClienteNaturezaOperacao = "1"
                        End If
                    End If

                    ' A Status of "2" writes "C" in place of the nature letter.
                    If _DadosNF.Status = "2" Then
                        _Linha += "C"
                    Else


                        ' Empty or "0" picks "T" when the company and note cities match and "F"
                        ' otherwise; any value outside "0" to "4" appends nothing, which shifts
                        ' every later field one position left.
                        Select Case _DadosNF.ClienteNaturezaOperacao
                            Case "", "0"
                                If dadosEmpresa.Cidade = _DadosNF.Cidade Then
                                    _Linha += "T"
                                Else
                                    _Linha += "F"
                                End If
                            Case "1"
                                _Linha += "T"
                            Case "2"
                                _Linha += "F"
                            Case "3"
                                _Linha += "I"
                            Case "4"
                                _Linha += "J"

                        End Select
                    End If


                    'BASE
                    _Linha += _DadosNF.BaseISS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")

                    ' RPSValor is reset to 0 for every note, so the value field is always fifteen
                    ' zeros and valorTotalNota stays 0.
                    RPSValor = 0
                    valorTotalNota += RPSValor

                    'VALOR----------------------------------------------------------------------
                    _Linha += Format(RPSValor, "0.00").ToString.Replace(",", "").PadLeft(15, "0")

                    ' For unit 591 a company code other than "0001" or "0002" appends no service
                    ' code, shifting the rest of the line.
                    If dadosEmpresa.Unidade = "367" Then
                        If codInterno <> 0 Then
                            _Linha += "07498"
                        Else
                            If _DadosNF.ItemListaServico = String.Empty Then
                                _Linha += "07870"

                            Else
                                _Linha += _DadosNF.ItemListaServico.PadLeft(5, "0")
                            End If
                        End If
                    ElseIf dadosEmpresa.Unidade = "591" Then
                        If vCODEMPRESA = "0001" Then
                            _Linha += "07870"
                        ElseIf vCODEMPRESA = "0002" Then
                            _Linha += "07285"
                        End If
                    Else
                        If _DadosNF.ItemListaServico = String.Empty Then
                            If codInterno <> 0 Then
                                _Linha += "07285"
                            Else
                                If _DadosNF.DeduzISS Then
                                    _Linha += "07870"
                                Else
                                    _Linha += "07498"
                                End If
                            End If


                        Else
                            _Linha += _DadosNF.ItemListaServico.PadLeft(5, "0")

                        End If
                    End If




                    'ALIQUOTA
                    _Linha += Format(CDec(_DadosNF.AliquotaISS.ToString("F4", CultureInfoBr) * 100), "0.00").Replace(",", "").PadLeft(4, "0")

                    'RETENCAO
                    If _DadosNF.DeduzISS Then
                        ' "1" marks the ISS as retained when DeduzISS is set, "2" otherwise.
                        _Linha += "1"
                    Else
                        _Linha += "2"
                    End If


                    ' CnpjCpf carries a "Cpf" or "Cnpj" tag; the tag picks the document type and
                    ' is stripped before padding, so "Cpf12345678901" becomes "00012345678901".
                    If _DadosNF.CnpjCpf.Contains("Cpf") Then
                        _Linha += "1"
                    Else
                        _Linha += "2"
                    End If
                    'CNPJCPF
                    If _DadosNF.CnpjCpf.Contains("Cpf") Then
                        _Linha += _DadosNF.CnpjCpf.Replace("Cpf", "").PadLeft(14, "0")
                    Else
                        _Linha += _DadosNF.CnpjCpf.Replace("Cnpj", "").PadLeft(14, "0")
                    End If

                    'IM
                    If _DadosNF.Estado = "SP" And _DadosNF.Cidade = "SAO PAULO" Then
                        ' The customer's municipal registration is sent only for São Paulo city in
                        ' SP; any other customer gets 8 zeros.
                        _Linha += Left(_DadosNF.ClienteInscricaoMunicipal, 8).PadLeft(8, "0")
                    Else
                        _Linha += "".PadLeft(8, "0")
                    End If

                    'IE
                    If _DadosNF.ClienteInscricaoEstadual = "ISENTO" Then
                        ' An "ISENTO" state registration is sent as 12 zeros instead of the word.
                        _Linha += "".PadLeft(12, "0")
                    Else
                        _Linha += Left(_DadosNF.ClienteInscricaoEstadual, 12).PadLeft(12, "0")
                    End If


                    'RAZÃO SOCIAL
                    _Linha += Left(If(_DadosNF.ClienteRazao <> String.Empty, _DadosNF.ClienteRazao, "CONSUMIDOR"), 75).PadRight(75, " ")
                    ' Three spaces follow the 75-character name before the 50-character address.
                    _Linha += Space(3)
                    _Linha += Left(_DadosNF.Endereco, 50).PadRight(50, " ")
                    ' When the configuration says not to send the address number, the field is
                    ' filled with 10 spaces so later fields keep their positions.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        _Linha += Left(_DadosNF.EnderecoNumero, 10).PadRight(10, " ")
                    Else
                        _Linha += Space(10)
                    End If

                    ' Thirty spaces keep the neighbourhood at its fixed position after the number
                    ' field.
                    _Linha += Space(30)
                    _Linha += Left(_DadosNF.Bairro, 30).PadRight(30, " ")
                    ' Accents and special characters are removed before the city is cut to 50
                    ' characters.
                    _Linha += Left(RemoveAcentos(removerCaracteresEspeciais(_DadosNF.Cidade)), 50).PadRight(50, " ")
                    ' State and CEP are appended without truncation, so the layout relies on a
                    ' 2-letter state and a CEP of at most 8 digits.
                    _Linha += _DadosNF.Estado
                    _Linha += _DadosNF.Cep.PadLeft(8, "0")
                    'EMAIL

                    _Linha += Left(_DadosNF.ClienteEmailNotaDigital.Split(";").First, 75).PadRight(75, " ")
                    'outrs deducoes pis / pasep
                    If _DadosNF.DeduzPIS Then
                        ' The value is formatted with a dot and two decimals, then the dot is
                        ' dropped to give cents, so 123.4 becomes "12340" padded to 15.
                        _Linha += _DadosNF.ValorPIS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                    Else
                        ' Taxes that are not deducted are sent as 15 zeros to keep the width.
                        _Linha += "000000000000000"
                    End If

                    'cofins
                    If _DadosNF.DeduzCOFINS Then
                        _Linha += _DadosNF.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                    Else
                        _Linha += "000000000000000"
                    End If
                    'inss
                    If _DadosNF.DeduzINSS Then
                        _Linha += _DadosNF.ValorINSS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                    Else
                        _Linha += "000000000000000"
                    End If

                    'ir
                    If _DadosNF.DeduzIR Then
                        _Linha += _DadosNF.ValorIR.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                    Else
                        _Linha += "000000000000000"
                    End If

                    'csll
                    If _DadosNF.DeduzCSLL Then
                        _Linha += _DadosNF.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                    Else
                        _Linha += "000000000000000"
                    End If


                    'outras deducoes
                    _Linha += "000000000000000"
                    'recepcionado
                    _Linha += "00000"
                    ' Ten spaces, then the two 12-digit zero blocks, keep the following fields
                    ' aligned.
                    _Linha += Space(10)
                    'ccm origemdo servico
                    _Linha += "000000000000"
                    'ccm executante
                    _Linha += "000000000000"
                    'municipio incidencia
                    If _DadosNF.ClienteNaturezaOperacao <> "1" Then
                        ' The incidence city code is taken from IbgeIncidenciaIss when present.
                        ' Otherwise it comes from the customer's code when that differs from the
                        ' company's, then from the note's code when that differs. Otherwise it is
                        ' 7 zeros.
                        If Not String.IsNullOrWhiteSpace(_DadosNF.IbgeIncidenciaIss) Then
                            _Linha += _DadosNF.IbgeIncidenciaIss
                        Else
                            If dadosEmpresa.IBGE <> _DadosNF.IbgeClienteDadosGerais Then
                                _Linha += _DadosNF.IbgeClienteDadosGerais
                            Else
                                If dadosEmpresa.IBGE <> _DadosNF.IbgeNotaFiscal Then
                                    _Linha += _DadosNF.IbgeNotaFiscal
                                Else
                                    _Linha += "0000000"
                                End If
                            End If
                        End If
                    Else
                        ' Nature "1" always sends 7 zeros as the incidence city code.
                        _Linha += "0000000"
                    End If

                    'numero do pedido / osc
                    _Linha += "0000000000"
                    'codigo da construcao
                    _Linha += Space(10)
                    'referenciado da prefeitura
                    _Linha += "000000000000000"
                    'numero da encomenda
                    _Linha += Space(175)

                    ' The due date is appended after the description only when it is non-empty.
                    Dim var_Vencimento = If(String.IsNullOrEmpty(_DadosNF.DataVencimento), "", " | Vencimento: " & _DadosNF.DataVencimento)

                    ' OS or FatAvulso operations with item 7498 or 7285 never carry the due-date
                    ' suffix.
                    If (_DadosNF.Operacao.Contains("OS") Or _DadosNF.Operacao.Contains("FatAvulso")) And (_DadosNF.ItemListaServico = "7498" Or _DadosNF.ItemListaServico = "7285") Then
                        var_Vencimento = String.Empty
                    End If


                    If _DadosNF.usaTransparenciaImpostos = "1" Then
                        If _DadosNF.tipoIndiceUtilizado = "0" Then
                            ' The fixed percentage is read from DadosEntidades under entity 227
                            ' for the company, and its dot is turned into a comma before being
                            ' parsed and formatted to two decimals.
                            Dim percentual As String = pesquisa("Descreve", "DadosEntidades", "CodEntidade='227' AND Codigo='" & Val(vCODEMPRESA) & "'")
                            percentual = Format(CDec(percentual.Replace(".", ",")), "0.00")
                            _Linha += Left(_DadosNF.DiscriminacaoServico.Replace(vbCrLf, ""), 2000) & " | O valor aproximado dos tributos incidente sobre o preco deste servico e de R$ " & _DadosNF.percentualPadrao.ToString & " (" & percentual & "%) - Lei N. 12.741/2012" & var_Vencimento
                        Else
                            ' Mid keeps only the first five characters of percentualServico, so
                            ' "123.456" is written as "123.4".
                            _Linha += Left(_DadosNF.DiscriminacaoServico.Replace(vbCrLf, ""), 2000) & " | O valor aproximado dos tributos incidente sobre o preco deste servico e de R$ " & Mid(_DadosNF.percentualServico.ToString, 1, 5) & " (" & _DadosNF.percentualIbpt & "%) - Lei N. 12.741/2012 - Fonte IBPT" & var_Vencimento
                        End If
                    Else
                        ' Without tax transparency the description is not truncated to 2000
                        ' characters.
                        _Linha += _DadosNF.DiscriminacaoServico.Replace(vbCrLf, "") & var_Vencimento
                    End If
                    'outras informaces


                    Arquivo.WriteLine(_Linha)
                    ' Clearing _Linha before the next note keeps records from concatenating; the
                    ' counter feeds the trailer's line count.
                    _Linha = ""
                    ctrlinha += 1
                Next

                '    '------------------------------------------------
                '    '------------------------------------------------
                ''''''''''''''TRAILER
                _Linha += "9"
                ' The trailer's count is 7 digits, so 42 lines become "0000042".
                _Linha += Format(ctrlinha, "0000000")
                ' The comma is removed from the formatted sum to give cents, so a culture that
                ' formats 1234.5 as "1234,50" yields "123450" padded to 15.
                _Linha += Format(ctrSomatorioValor, "0.00").ToString.Replace(",", "").PadLeft(15, "0")
                _Linha += "000000000000000"
                ' Write rather than WriteLine leaves the file without a newline after the trailer.
                Arquivo.Write(_Linha)

                Arquivo.Flush()
                Arquivo.Close()

            Catch ex As Exception
                ' On failure, finalizarSqlTransaction is called before the file is closed.
                finalizarSqlTransaction()
                If Arquivo IsNot Nothing Then
                    Arquivo.Close()
                End If
                ' An empty path tells the caller that no valid file was produced.
                _Arquivo = ""
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Informação")
            End Try

            Return _Arquivo
        End Function

    End Class
End Namespace
