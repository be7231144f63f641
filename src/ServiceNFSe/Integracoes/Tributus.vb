' Builds a semicolon-separated text file of RPS records for NFS-e submission and reads back the
' return file that lists the issued notes. GerarArquivo walks the notes and calls GerarLinhaRps
' for each one, which writes one record and adds that note's amounts to a shared
' TotalizadorArquivo. The file is then written as an identification line, the RPS lines and a
' verification line that carries those totals. ProcessarArquivoRetorno splits each return line on
' semicolons and maps fixed field positions into DadosRetornoNFSe. QuotedStr and ExtractQuotedStr
' are the matching quote-escaping pair used by both directions.
Imports System.IO

Imports ServiceNFSe.Util
Imports System.Globalization

Namespace Integracoes
    Public Class Tributus

        Private Const FORMATOLINHA_IDENTIFICACAO = "I"
        Private Const FORMATOLINHA_RPS = "R"
        Private Const FORMATOLINHA_RPS_SIMPLIFICADO = "C"
        Private Const FORMATOLINHA_VERIFICACAO = "V"

        ''' <summary>
        ''' Zero-based field indexes in a return line after splitting on semicolons; the fields
        ''' between these positions are ignored.
        ''' </summary>
        Private Const ARQUIVO_RETORNO_POSICAO_NUMERO_NFSE = 0
        Private Const ARQUIVO_RETORNO_POSICAO_RPS_SERIE = 2
        Private Const ARQUIVO_RETORNO_POSICAO_RPS_NUMERO = 3
        Private Const ARQUIVO_RETORNO_POSICAO_DATA_EMISSAO_NOTA = 4
        Private Const ARQUIVO_RETORNO_POSICAO_RAZAO_SOCIAL_TOMADOR = 12

        ''' <summary>
        ''' Returns the path of the written file. Every note's DataEmissao must convert with CDate,
        ''' and the shared Funcoes values used for the path and the identification line must already
        ''' be set.
        ''' </summary>
        Public Shared Function GerarArquivo(lista As List(Of Models.NotaDados)) As String
            ' Sentinels, so that the first note replaces both values. With an empty list they stay
            ' at MaxValue and MinValue and are written that way.
            Dim dataMenor As Date = Date.MaxValue
            Dim dataMaior As Date = Date.MinValue

            Dim arquivo As String = String.Empty
            Dim nota As Models.NotaDados = Nothing
            Dim totalizador As TotalizadorArquivo
            ' The structure is a value type, so GerarLinhaRps receives it ByRef; passed by value,
            ' the verification line would show only zeros.
            With totalizador
                .QuantidadeLinhas = 0
                .ValorServicos = 0D
                .ValorISSRetido = 0D
                .ValorDeducoes = 0D
                .ValorCOFINS = 0D
                .ValorCSLL = 0D
                .ValorINSS = 0D
                .ValorIRPJ = 0D
                .ValorPIS = 0D
            End With

            For i = 0 To lista.Count - 1
                nota = lista(i)

                If CDate(nota.DataEmissao) < dataMenor Then
                    dataMenor = CDate(nota.DataEmissao)
                End If

                If CDate(nota.DataEmissao) > dataMaior Then
                    dataMaior = CDate(nota.DataEmissao)
                End If

                ' Adds a newline only between records, so the body has no leading or trailing
                ' blank line.
                If Not String.IsNullOrWhiteSpace(arquivo) Then arquivo &= vbNewLine
                arquivo &= GerarLinhaRps(nota, totalizador)
            Next

            ' The path is built from the lot, first and last note, series and company held in
            ' Funcoes, so two lots with the same values write to the same file.
            Dim pathArquivoGerado As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE,
                                                                             CStr(Funcoes.vCODEMPRESA), "", False)

            Dim ioArquivo As New StreamWriter(pathArquivoGerado)

            Try
                ' Record order is fixed: identification, then all RPS lines, then the verification
                ' line built from the totals gathered in the loop above.
                ioArquivo.WriteLine(GerarLinhaIdentificao(Funcoes.dadosEmpresa.IM, dataMenor, dataMaior))
                ioArquivo.WriteLine(arquivo)
                ioArquivo.WriteLine(GerarLinhaValidacao(totalizador))
                ioArquivo.Flush()

            Finally
                ioArquivo.Close()

            End Try

            Return pathArquivoGerado
        End Function

        ''' <summary>
        ''' Builds one DadosRetornoNFSe per line of the return file. Each line needs at least 13
        ''' fields; a missing field or an unparsable number or date throws after the reader is
        ''' closed.
        ''' </summary>
        Public Shared Function ProcessarArquivoRetorno(pathArquivoRetorno As String) As List(Of DadosRetornoNFSe)
            Dim lista As New List(Of DadosRetornoNFSe)

            Dim campos As List(Of String) = Nothing

            Dim ioArquivo As New StreamReader(pathArquivoRetorno)
            Try
                ' Guards the bottom-tested loop so that an empty file yields an empty list instead
                ' of reading past the end.
                If ioArquivo.EndOfStream = False Then

                    Do
                        campos = ioArquivo.ReadLine.Split(";"c).ToList

                        Dim item As DadosRetornoNFSe
                        item.NumeroNFSE = Integer.Parse(campos(ARQUIVO_RETORNO_POSICAO_NUMERO_NFSE))
                        item.SerieRPS = ExtractQuotedStr(campos(ARQUIVO_RETORNO_POSICAO_RPS_SERIE))
                        item.NumeroRPS = Integer.Parse(campos(ARQUIVO_RETORNO_POSICAO_RPS_NUMERO))
                        ' Date.Parse follows the current culture, so how the date is read depends
                        ' on the machine's regional settings.
                        item.DataEmissaoNFSe = Date.Parse(ExtractQuotedStr(campos(ARQUIVO_RETORNO_POSICAO_DATA_EMISSAO_NOTA)))
                        item.RazaoSocialTomador = ExtractQuotedStr(campos(ARQUIVO_RETORNO_POSICAO_RAZAO_SOCIAL_TOMADOR))

                        lista.Add(item)

                    Loop Until ioArquivo.EndOfStream

                End If

            Finally
                ioArquivo.Close()
                ioArquivo.Dispose()
            End Try

            Return lista
        End Function

        ''' <summary>
        ''' Doubles every double-quote character and wraps the result in quotes, e.g. ab"c becomes
        ''' "ab""c".
        ''' </summary>
        Private Shared Function QuotedStr(texto As String) As String
            Dim novoTexto As String = texto
            ' Walks backwards so each insertion shifts only characters that have already been
            ' visited.
            For i = novoTexto.Length - 1 To 0 Step -1
                If novoTexto(i).Equals(Chr(34)) Then
                    novoTexto = novoTexto.Insert(i, Chr(34))
                End If
            Next

            Return Chr(34) & novoTexto & Chr(34)
        End Function

        ''' <summary>
        ''' Reverses QuotedStr: only text that both starts and ends with a quote is unwrapped and
        ''' has "" collapsed to ". Any other text, including empty text, is returned unchanged.
        ''' </summary>
        Private Shared Function ExtractQuotedStr(texto As String) As String
            Dim novoTexto As String = texto

            Dim tamanho As Integer = novoTexto.Length
            If tamanho > 0 Then

                If novoTexto(0).Equals(CChar(Chr(34))) Then
                    If novoTexto(tamanho - 1).Equals(CChar(Chr(34))) Then
                        novoTexto = novoTexto.Remove(tamanho - 1, 1)
                        novoTexto = novoTexto.Remove(0, 1)
                        ' Scans backwards and, for each quote preceded by another quote, removes
                        ' one of the pair, e.g. ab""c becomes ab"c.
                        For i = novoTexto.Length - 1 To 0 Step -1
                            If novoTexto(i).Equals(CChar(Chr(34))) Then
                                If i > 0 AndAlso novoTexto(i - 1).Equals(CChar(Chr(34))) Then
                                    novoTexto = novoTexto.Remove(i, 1)
                                    ' Skips the remaining quote of the pair so that it is not
                                    ' matched again with a quote in front of it.
                                    i -= 1
                                End If
                            End If
                        Next

                    End If
                End If

            End If

            Return novoTexto
        End Function

        ''' <summary>
        ''' Takes the first three characters in upper case: "Av. Paulista" (AV.) and "Avenida" (AVE)
        ''' give AV, while "Alameda" (ALA) falls back to RUA. The address must have at least three
        ''' characters.
        ''' </summary>
        Private Shared Function RetonarTipoLogradouro(logradouro As String) As String
            Dim tipoLogradouro As String = "RUA"

            Dim logdro As String = logradouro.Substring(0, 3).ToUpper
            If logdro.Contains("AVE") Or logdro.Contains("AV.") Then
                tipoLogradouro = "AV"
            End If

            Return tipoLogradouro
        End Function

#Region " Linha Tipo Identificação "

        ''' <summary>
        ''' Header record: marker, a fixed 001, the provider's municipal registration unquoted, and
        ''' the first and last emission dates quoted.
        ''' </summary>
        Private Shared Function GerarLinhaIdentificao(inscricaoMunicipalPrestador As String, dataInicioPeriodoGeracaoRPS As Date, dataFimPeriodoGeracaoRPS As Date) As String
            Dim linha As New List(Of String)

            linha.Add(QuotedStr(FORMATOLINHA_IDENTIFICACAO))
            linha.Add("001")
            linha.Add(inscricaoMunicipalPrestador)
            ' In a custom format the slash is replaced by the current culture's date separator.
            linha.Add(QuotedStr(dataInicioPeriodoGeracaoRPS.ToString("yyyy/MM/dd")))
            linha.Add(QuotedStr(dataFimPeriodoGeracaoRPS.ToString("yyyy/MM/dd")))

            Return String.Join(";", linha)
        End Function

#End Region

#Region " Linha Tipo RPS "

        ''' <summary>
        ''' Builds one RPS record. Columns are positional, so adding, removing or reordering fields
        ''' changes the layout the receiver parses. The same call adds this note's amounts to
        ''' totalizador.
        ''' </summary>
        Private Shared Function GerarLinhaRps(nota As Models.NotaDados, ByRef totalizador As TotalizadorArquivo) As String
            Dim linha As New List(Of String)

            linha.Add(QuotedStr(FORMATOLINHA_RPS))
            linha.Add("0")
            linha.Add(QuotedStr(nota.SerieRps))
            linha.Add(nota.NumeroRps)
            linha.Add(QuotedStr(CDate(nota.DataEmissao).ToString("yyyy/MM/dd")))
            linha.Add(QuotedStr(nota.ClienteNaturezaOperacao))
            linha.Add(nota.CodigoTributacaoMunicipio)
            ' The rate is stored as a fraction and written as a percentage with a comma decimal,
            ' e.g. 0.05 becomes 5,00.
            linha.Add((nota.AliquotaISS * 100.0).ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))

            Dim tipoInscricaoTomador As String = String.Empty
            Dim documentoTomador As String = String.Empty
            ' The type is chosen by the text "Cpf" inside CnpjCpf; the document is the last 11 or
            ' 14 characters with formatting removed by LimpaCaracteres.
            If nota.CnpjCpf.Contains("Cpf") Then
                tipoInscricaoTomador = "C"
                documentoTomador = Funcoes.LimpaCaracteres(Right(nota.CnpjCpf, 11))
            Else
                tipoInscricaoTomador = "J"
                documentoTomador = Funcoes.LimpaCaracteres(Right(nota.CnpjCpf, 14))
            End If

            Dim inscricaoEstadualTomador As String = String.Empty
            ' A state registration is sent only for companies, and the literal ISENTO is replaced
            ' by an empty quoted field.
            If tipoInscricaoTomador.Equals("J") AndAlso Not nota.ClienteInscricaoEstadual.Equals("ISENTO") Then
                inscricaoEstadualTomador = nota.ClienteInscricaoEstadual
            End If

            linha.Add(QuotedStr(tipoInscricaoTomador))
            linha.Add(documentoTomador)
            ' The client's municipal registration is filled only when the client is in the
            ' provider's city.
            linha.Add(If(Funcoes.dadosEmpresa.Cidade = nota.Cidade, Funcoes.LimpaCaracteres(nota.ClienteInscricaoMunicipal), ""))
            linha.Add(QuotedStr(inscricaoEstadualTomador))
            linha.Add(QuotedStr(Left(nota.ClienteRazao, 120)))
            linha.Add(QuotedStr(RetonarTipoLogradouro(nota.ClienteEndereco)))
            linha.Add(QuotedStr(Left(nota.ClienteEndereco, 100)))

            ' When configured not to send the address number, this column is left out entirely, so
            ' every later field moves one position.
            If (Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar) Then
                linha.Add(QuotedStr(Left(nota.ClienteEnderecoNumero, 10)))
            End If

            linha.Add(QuotedStr(Left(nota.ClienteComplementoEndereco, 75)))
            linha.Add(QuotedStr(Left(nota.ClienteBairro, 75)))
            linha.Add(QuotedStr(Left(nota.ClienteCidade, 50)))
            linha.Add(QuotedStr(Left(nota.ClienteEstado, 2)))
            linha.Add(Funcoes.LimpaCaracteres(nota.ClienteCEP))
            linha.Add(QuotedStr(Left(nota.ClienteEmailNotaDigital, 80)))
            linha.Add(nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(QuotedStr(If(nota.DeduzISS, "S", "N")))
            ' Each withheld tax is written only when its Deduz flag is set, otherwise 0,00. The
            ' same choices are repeated in the totals below.
            linha.Add(If(nota.DeduzISS, nota.ValorISS, 0.0).ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            ' The deductions column is always zero, which matches the ValorDeducoes total that
            ' only ever has zero added.
            linha.Add("0,00")
            linha.Add(If(nota.DeduzCOFINS, nota.ValorCOFINS, 0.0).ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(If(nota.DeduzCSLL, nota.ValorCSLL, 0.0).ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(If(nota.DeduzINSS, nota.ValorINSS, 0.0).ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(If(nota.DeduzIR, nota.ValorIR, 0.0).ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(If(nota.DeduzPIS, nota.ValorPIS, 0.0).ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))

            Dim itens As String = String.Empty

            ' With SeparaServicos, each item description is padded or cut to exactly 80 characters
            ' and items are joined with |. Operations other than OS, FatLote or FatAvulso give an
            ' empty field.
            If Funcoes.dadosConfigurador.SeparaServicos Then
                If nota.Operacao.Contains("OS") Then
                    itens &= String.Join("|", nota.ListaItensOS.Select(Function(x) Left(x.Descricao.PadRight(80, " "c), 80)))
                ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                    itens &= String.Join("|", nota.ListaItensServicosAdicionais.Select(Function(x) Left(x.Descricao.PadRight(80, " "c), 80)))
                End If
            Else
                itens &= Left(nota.DiscriminacaoServico.PadRight(80, " "c), 80)
            End If

            linha.Add(QuotedStr(itens))

            ' Each total mirrors exactly the amount written in its column above, so the
            ' verification line agrees with the sum of the RPS lines.
            totalizador.QuantidadeLinhas += 1
            totalizador.ValorServicos += nota.ValorServicos
            totalizador.ValorISSRetido += If(nota.DeduzISS, nota.ValorISS, 0.0)
            totalizador.ValorDeducoes += 0D
            totalizador.ValorCOFINS += If(nota.DeduzCOFINS, nota.ValorCOFINS, 0.0)
            totalizador.ValorCSLL += If(nota.DeduzCSLL, nota.ValorCSLL, 0.0)
            totalizador.ValorINSS += If(nota.DeduzINSS, nota.ValorINSS, 0.0)
            totalizador.ValorIRPJ += If(nota.DeduzIR, nota.ValorIR, 0.0)
            totalizador.ValorPIS += If(nota.DeduzPIS, nota.ValorPIS, 0.0)

            Return String.Join(";", linha)
        End Function

#End Region

#Region " Linha Tipo Validação "

        ''' <summary>
        ''' Trailer record: marker, RPS count, then the totals in the same order and comma-decimal
        ''' format as the RPS amount columns.
        ''' </summary>
        Private Shared Function GerarLinhaValidacao(totalizador As TotalizadorArquivo) As String
            Dim linha As New List(Of String)

            linha.Add(QuotedStr(FORMATOLINHA_VERIFICACAO))
            linha.Add(totalizador.QuantidadeLinhas.ToString())
            linha.Add(totalizador.ValorServicos.ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(totalizador.ValorISSRetido.ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(totalizador.ValorDeducoes.ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(totalizador.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(totalizador.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(totalizador.ValorINSS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(totalizador.ValorIRPJ.ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))
            linha.Add(totalizador.ValorPIS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", ","))

            Return String.Join(";", linha)
        End Function

#End Region

        ''' <summary>
        ''' One issued note read from the return file, linking the NFS-e number to the RPS series
        ''' and number it came from.
        ''' </summary>
        Public Structure DadosRetornoNFSe
            Public NumeroNFSE As Integer
            Public SerieRPS As String
            Public NumeroRPS As Integer
            Public DataEmissaoNFSe As Date
            Public RazaoSocialTomador As String
        End Structure

        ''' <summary>
        ''' Running count and sums filled by GerarLinhaRps and written by GerarLinhaValidacao.
        ''' </summary>
        Public Structure TotalizadorArquivo
            Public QuantidadeLinhas As Integer
            Public ValorServicos As Decimal
            Public ValorISSRetido As Decimal
            Public ValorDeducoes As Decimal
            Public ValorCOFINS As Decimal
            Public ValorCSLL As Decimal
            Public ValorINSS As Decimal
            Public ValorIRPJ As Decimal
            Public ValorPIS As Decimal

        End Structure

    End Class
End Namespace
