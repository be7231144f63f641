Imports System.IO

Namespace Integracoes
Public Class Barueri

    ''' <summary>
    ''' The lot number, note range, series and company data come from shared Util.Funcoes fields, so
    ''' these must already describe the current lot before the call.
    ''' </summary>
    Public Shared Function GerarArquivo(ByVal lista As List(Of Models.NotaDados)) As String

        Dim path As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, Util.Funcoes.vNUMEROLOTE, Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, Util.Funcoes.vCODEMPRESA, "", False)
        Dim nota As Models.NotaDados = Nothing
        ' The stream is opened outside the Try so the Finally can dispose it; OpenOrCreate keeps
        ' an existing file, which is why its length is reset before writing.
        Dim fs As New FileStream(path, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
        Dim sw As New StreamWriter(fs)
        Dim str As String = ""
        ' Counts every line, header and trailer included, for the type 9 record: two notes where
        ' one retains IR and PIS give 1 + 2 + 2 + 1 = 6.
        Dim qtdRegistros As Integer
        ' Both totals add values already rounded through an F2 string, so the trailer sums exactly
        ' what the individual records show.
        Dim vlrTotalServicos As Double = 0
        Dim vlrTotalDeducoes As Double = 0

        Try

            qtdRegistros = 1

            ' Header: record type 1, the first 7 characters of the municipal registration padded
            ' with spaces, the fixed layout tag, and the lot number zero-padded to 11 digits.
            str &= "1"
            str &= Left(Util.Funcoes.dadosEmpresa.IM, 7).PadRight(7, " ")
            str &= "PMB002"
            str &= Util.Funcoes.vNUMEROLOTE.PadLeft(11, "0")
            str &= vbNewLine

            For i As Integer = 0 To lista.Count - 1
                nota = New Models.NotaDados
                nota = lista.Item(i)

                str &= "2"
                str &= "RPS  "
                str &= nota.SerieRps.PadRight(4, " ")
                str &= "".PadRight(5, " ")
                str &= nota.NumeroRps.PadLeft(10, "0")
                ' Date and time come from the clock when the file is built, not from the note.
                str &= DateTime.Now.ToString("yyyyMMdd")
                str &= DateTime.Now.ToString("HHmmss")
                str &= "E"

                str &= "  "
                str &= "".PadLeft(7, " ")
                str &= "".PadLeft(5, " ")
                str &= "".PadLeft(8, " ")
                str &= "".PadLeft(180, " ")

                ' The tax code is zero-padded to 9, but the nature of operation is appended
                ' without padding, so its length shifts every later position.
                str &= nota.CodigoTributacaoMunicipio.PadLeft(9, "0")
                str &= nota.ClienteNaturezaOperacao

                If nota.CnpjCpf.ToLower.Contains("cnpj") Then
                    Dim prefeitura As Boolean = nota.ClienteRazao.ToLower.Contains("procon") Or
                                                nota.ClienteRazao.ToLower.Contains("prefeitura") Or
                                                nota.ClienteRazao.ToLower.Contains("camara municipal") Or
                                                nota.ClienteRazao.ToLower.Contains("conselho tutelar") Or
                                                nota.ClienteRazao.ToLower.Contains("municipal") Or
                                                nota.ClienteObservacoes.ToLower.Contains("orgao publico municipal")
                End If

                ' For these unit codes the address block is type 1 with every field blank; other
                ' units send type 2 with the client's address, which keeps the same 205-character
                ' width when UF and CEP fit their fields.
                If Util.Funcoes.dadosEmpresa.Unidade = "432" Or
                   Util.Funcoes.dadosEmpresa.Unidade = "433" Or
                   Util.Funcoes.dadosEmpresa.Unidade = "622" Or
                   Util.Funcoes.dadosEmpresa.Unidade = "623" Or
                   Util.Funcoes.dadosEmpresa.Unidade = "394" Or
                   Util.Funcoes.dadosEmpresa.Unidade = "645" Then

                    str &= "1" 'Tipo endereco
                    str &= "".PadRight(75, " ") 'Endereco
                    str &= "".PadRight(9, " ") 'Nro
                    str &= "".PadRight(30, " ") 'Complemento endereco
                    str &= "".PadRight(40, " ") 'Bairro
                    str &= "".PadRight(40, " ") 'Cidade
                    str &= "".PadRight(2, " ") 'UF
                    str &= "".PadRight(8, " ") 'Cep
                Else
                    str &= "2" 'Tipo endereco
                    str &= Left(nota.Endereco.PadRight(75, " "), 75)  'Endereco
                    ' When the number is configured as not sent, this 9-character field is sent
                    ' blank.
                    If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        str &= Left(nota.EnderecoNumero.PadRight(9, " "), 9) 'Nro
                    Else
                        str &= "".PadRight(9, " ") 'Nro
                    End If
                    str &= Left(nota.ComplementoEndereco.PadRight(30, " "), 30) 'Complemento endereco
                    str &= Left(nota.Bairro.PadRight(40, " "), 40) 'Bairro
                    str &= Left(nota.Cidade.PadRight(40, " "), 40) 'Cidade
                    str &= nota.Estado.PadRight(2, " ") 'UF
                    ' The hyphen is removed so "01234-567" becomes "01234567" in the 8-character
                    ' field.
                    str &= nota.Cep.Replace("-", "").PadRight(8, " ") 'Cep
                End If

                str &= "000001"
                ' Money layout: F2 in invariant culture, point removed, zero-padded to 15, so
                ' 1234.5 becomes "1234.50", then "123450", then "000000000123450".
                str &= nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                str &= "     "
                ' When INSS is deducted it is taken out of the retention total: 150.00 total with
                ' 50.00 INSS writes 10000 padded to 15 digits.
                str &= If(nota.DeduzINSS = True, nota.ValorTotalRetencoes - nota.ValorINSS, nota.ValorTotalRetencoes).ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                str &= "2"
                str &= "001"
                str &= "2"
                ' Type 1 for CPF and 2 otherwise; CnpjCpf carries a "Cpf" or "Cnpj" marker that is
                ' stripped before the digits are zero-padded to 14.
                str &= If(nota.CnpjCpf.Contains("Cpf"), "1", "2")
                str &= nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").PadLeft(14, "0")
                str &= Left(nota.ClienteRazao.PadRight(60, " "), 60)
                str &= Left(nota.Endereco.PadRight(75, " "), 75)
                If Util.Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    str &= Left(nota.EnderecoNumero.PadRight(9, " "), 9)
                Else
                    str &= "".PadRight(9, " ")
                End If
                str &= Left(nota.ComplementoEndereco.PadRight(30, " "), 30)
                str &= Left(nota.Bairro.PadRight(40, " "), 40)
                str &= Left(nota.Cidade.PadRight(40, " "), 40)
                str &= nota.Estado.PadRight(2, " ")
                str &= Left(nota.Cep, 8).PadRight(8, " ")
                ' Several addresses separated by semicolons are written with pipes instead, cut or
                ' padded to 152 characters.
                str &= Left(nota.ClienteEmailNotaDigital.Replace(";", "|").PadRight(152, " "), 152)
                str &= "".PadLeft(6, "0")
                str &= "".PadLeft(15, "0")
                str &= "".PadLeft(15, " ")

                ' The following steps append to the note's DiscriminacaoServico in this order: due
                ' date, approximate tax text, retained ISS, then the net value.
                If Util.Funcoes.dadosConfigurador.ExibeVencimentoNota And nota.DataVencimento <> String.Empty Then
                    nota.DiscriminacaoServico &= "VENCIMENTO: " & nota.DataVencimento
                End If

                If nota.usaTransparenciaImpostos = "1" Then
                    If nota.tipoIndiceUtilizado = "0" Then
                        nota.DiscriminacaoServico = nota.DiscriminacaoServico & " Valor aproximado dos tributos: R$ " & nota.percentualPadrao.ToString
                    Else
                        nota.DiscriminacaoServico = nota.DiscriminacaoServico & " Valor aproximado dos tributos: R$ " & nota.percentualServico.ToString & " Fonte IBPT"
                    End If
                End If

                If nota.DeduzISS Then
                    ' The ISS rate is divided by 100 and shown with two decimals and a comma,
                    ' followed by the ISS value in Brazilian format.
                    nota.DiscriminacaoServico = nota.DiscriminacaoServico & " - ISS RETIDO " & Format(CDec(nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture)) / 100, "0.00").Replace(".", ",") & "% - R$ " & nota.ValorISS.ToString("F2", Util.Funcoes.CultureInfoBr)
                End If

                nota.DiscriminacaoServico &= " - Valor Liquido da NFS-e: R$ " & nota.ValorLiquido.ToString("F2", Util.Funcoes.CultureInfoBr)

                ' Line breaks become spaces because the description must stay within one line of
                ' the file.
                nota.DiscriminacaoServico = Util.Funcoes.removerCaracteresEspeciais(nota.DiscriminacaoServico.Replace(vbNewLine, " "))

                'Feita a adaptação conforme o padrão estabelecido para discriminação onde a cada 99 caracteres deve ser colocado um pipe |
                Dim quant As Integer = 0
                ' The loop splits the description into 99-character slices separated by pipes.
                ' Whenever quant reaches 99, the slice starting at inicio is taken and the next
                ' slice begins at pos. When pos reaches the end, the remaining quant characters
                ' are added. A 150-character text gives 99 characters, "|", then 51. A length that
                ' is an exact multiple of 99 ends with a pipe.
                Dim discriminacao As String = ""
                Dim inicio As Integer = 0
                For pos As Integer = 0 To nota.DiscriminacaoServico.Length
                    If quant = 99 Then
                        discriminacao &= nota.DiscriminacaoServico.Substring(inicio, 99) & "|"
                        inicio = pos
                        quant = 1
                    Else
                        If pos = nota.DiscriminacaoServico.Length Then
                            discriminacao &= nota.DiscriminacaoServico.Substring(inicio, quant)
                        End If

                        quant += 1
                    End If
                Next

                ' The field is exactly 1000 characters, pipes included, so longer descriptions are
                ' cut.
                discriminacao = Left(discriminacao, 1000).PadRight(1000, " ")
                str &= discriminacao
                str &= vbNewLine
                qtdRegistros += 1
                'DEDUOES

                If nota.DeduzIR Then
                    ' Each type 3 line holds one retained tax: code 01 IR, 02 PIS, 03 COFINS, 04
                    ' CSLL, with the amount in the 15-digit cents layout. Each line adds one
                    ' record and adds its amount to the deduction total.
                    str &= "3"
                    str &= "01"
                    str &= nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                    str &= vbNewLine

                    qtdRegistros += 1
                    vlrTotalDeducoes += Convert.ToDouble(nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture)
                End If

                If nota.DeduzPIS Then
                    str &= "3"
                    str &= "02"
                    str &= nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                    str &= vbNewLine

                    qtdRegistros += 1
                    vlrTotalDeducoes += Convert.ToDouble(nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture)
                End If

                If nota.DeduzCOFINS Then
                    str &= "3"
                    str &= "03"
                    str &= nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                    str &= vbNewLine

                    qtdRegistros += 1
                    vlrTotalDeducoes += Convert.ToDouble(nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture)
                End If

                If nota.DeduzCSLL Then
                    str &= "3"
                    str &= "04"
                    str &= nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                    str &= vbNewLine

                    qtdRegistros += 1
                    vlrTotalDeducoes += Convert.ToDouble(nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture)
                End If

                vlrTotalServicos += Convert.ToDouble(nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture)

            Next

            ' The trailer counts itself, so one is added before it is written.
            qtdRegistros += 1
            str &= "9"
            str &= qtdRegistros.ToString.PadLeft(7, "0")
            str &= vlrTotalServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
            str &= vlrTotalDeducoes.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
            str &= vbNewLine

            ' Writing starts at offset 0 and the length is set to the new text, so data left by an
            ' earlier, longer file at this path does not remain.
            fs.Position = 0
            fs.SetLength(str.Length)

            sw.Write(str)
            sw.Flush()
            sw.Close()
            fs.Close()

        Catch ex As Exception
            ' The cleared path tells the caller that no usable file was produced.
            Util.Funcoes.finalizarSqlTransaction()
            path = String.Empty
            MsgBox(ex.Message & vbNewLine & "Método: gerarArquivo.", MsgBoxStyle.Critical, "Informação")
        Finally
            ' Disposing in Finally releases the file even when the Try failed before the explicit
            ' Close calls.
            sw.Dispose()
            fs.Dispose()
        End Try

        Return path

    End Function

End Class
End Namespace
