' Writes an RPS batch as a fixed-width text file with four lines per note: a "1" line carrying the
' company's municipal registration, a "2" line with the note's values and taxes, a "3"
' service-item line and a "4" line with the customer's data. GerarArquivo builds all the content
' in one string and writes it in a single step at the end. It returns the file path, or, on any
' exception, closes the file, calls finalizarSqlTransaction, shows the error and returns an empty
' string. Nature-of-operation codes are rewritten on the caller's note objects, so the change
' remains after the call.
Imports System.IO
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
    Public Class Awatar
        Public Shared Function GerarArquivo(lista As List(Of NotaDados)) As String
            Dim path As String = RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)
            ' OpenOrCreate keeps the contents of an existing file, which is why the stream length
            ' is set explicitly before writing.
            Dim fs As System.IO.FileStream = New System.IO.FileStream(path, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
            Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(fs)
            Dim arquivo = ""

            Try
                For i As Integer = 0 To lista.Count - 1

                    ' Natures 5, 6, 7 and 8 are first mapped in place to 1, 2, 3 and 4; because
                    ' every target is between 1 and 4, no code is remapped twice by the later
                    ' checks.
                    With lista(i)

                        'Tratamento feito para a prefeitura, que não utiliza a natureza de operação = 5,6,7,8
                        If .ClienteNaturezaOperacao = "5" Then
                            .ClienteNaturezaOperacao = "1"
                        End If


                        If .ClienteNaturezaOperacao = "6" Then
                            .ClienteNaturezaOperacao = "2"
                        End If

                        If .ClienteNaturezaOperacao = "7" Then
                            .ClienteNaturezaOperacao = "3"
                        End If

                        If .ClienteNaturezaOperacao = "8" Then
                            .ClienteNaturezaOperacao = "4"
                        End If

                        'INICIO DO TRAILLER
                        arquivo += "1"
                        arquivo += "001"
                        ' The registration is cut to 14 characters and left-padded with zeros,
                        ' e.g. "12345" becomes "00000000012345".
                        arquivo += Left(dadosEmpresa.IM, 14).PadLeft(14, "0")
                        arquivo += vbNewLine
                        'FIM DO TRAILLER

                        'INICIO DO HEADER
                        arquivo += "2"
                        ' The RPS number is cut to 12 characters and left-padded with zeros; the
                        ' "3" and "4" lines repeat it the same way.
                        arquivo += Left(.NumeroRps, 12).PadLeft(12, "0")
                        ' The date field holds the current date as yyyyMMdd, not the note's
                        ' DataEmissao.
                        arquivo += Format(CDate(Left(Date.Now.ToString(), 10)), "yyyyMMdd")
                        arquivo += .ClienteNaturezaOperacao
                        ' Amounts drop the decimal point and are zero-padded to 15 digits with two
                        ' implied decimals, e.g. 123.45 becomes "000000000012345".
                        arquivo += .ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                        arquivo += Left(.ItemListaServico, 2) & "." & Right(.ItemListaServico, 2)

                        ' Natures 1 and 2, including notes mapped from 5 and 6, send the rate
                        ' "0000"; the other natures send AliquotaISS divided by 100, formatted
                        ' "00.00" with any comma removed.
                        If .ClienteNaturezaOperacao = "1" OrElse .ClienteNaturezaOperacao = "2" Then
                            arquivo += "0000"
                        Else
                            arquivo += Format((CDec(.AliquotaISS.ToString("F4", Globalization.CultureInfo.InvariantCulture)) / 100), "00.00").Replace(",", "")
                        End If
                        ' Each tax amount is filled only when withheld, otherwise fifteen zeros,
                        ' in the order ISS, IR, PIS, COFINS, CSLL, INSS.
                        arquivo += If(.DeduzISS = True, .ValorISS.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").Replace(".", "").PadLeft(15, "0"), "".PadLeft(15, "0"))
                        arquivo += If(.DeduzIR = True, .ValorIR.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"), "".PadLeft(15, "0"))
                        arquivo += If(.DeduzPIS = True, .ValorPIS.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"), "".PadLeft(15, "0"))
                        arquivo += If(.DeduzCOFINS = True, .ValorCOFINS.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"), "".PadLeft(15, "0"))
                        arquivo += If(.DeduzCSLL = True, .ValorCSLL.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"), "".PadLeft(15, "0"))
                        arquivo += If(.DeduzINSS = True, .ValorINSS.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0"), "".PadLeft(15, "0"))

                        ' Strips the "Cpf" or "Cnpj" marker and pads the remaining digits with
                        ' spaces on the right to 14 characters.
                        arquivo += .CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").PadRight(14, " ")
                        arquivo += "        "

                        ''versão 2.05 -> Em atendimento ao art. 19 da Lei Federal nº 12.741, a nota deve conter o percentual aproximado de tributos retidos, no intuito de dar transparência à arrecadação de impostos e conscientizar o consumidor sobre a carga tributária que incide nos produtos e serviços que consome.

                        If .usaTransparenciaImpostos = "1" Then
                            If .tipoIndiceUtilizado = "0" Then
                                arquivo += ("Valor aproximado dos tributos: R$ " & .percentualPadrao.ToString()).PadRight(255, " ")
                            Else
                                If Not .textoIbpt = String.Empty Then
                                    arquivo += .textoIbpt.PadRight(255, " ")
                                Else
                                    arquivo += ("Valor aproximado dos tributos: R$ " & .percentualServico.ToString() & " Fonte IBPT").PadRight(255, " ")
                                End If
                            End If
                        Else
                            arquivo += "".PadRight(255, " ")
                        End If

                        'Valor Parcial das Deduções
                        arquivo += "".PadLeft(15, "0")
                        arquivo += "001"
                        arquivo += "".PadRight(14, "0")
                        ' The ISS rate is repeated here only for Simples Nacional companies;
                        ' others send "0000".
                        arquivo += If(dadosEmpresa.OptanteSimples = True, Format((CDec(.AliquotaISS.ToString("F4", Globalization.CultureInfo.InvariantCulture)) / 100), "00.00").Replace(",", ""), "0000")
                        arquivo += "00001"
                        arquivo += dadosConfigurador.TipoRps
                        arquivo += .Status
                        arquivo += vbNewLine
                        'FIM DO HEADER

                        'INICIO ITENS DE SERVIÇOS (CADA ITEM DE SERVIÇO É UMA LINHA)
                        arquivo += "3"
                        arquivo += Left(.NumeroRps, 12).PadLeft(12, "0")
                        ' Each note is sent as a single service item with a fixed quantity field,
                        ' and its unit price is the note's whole ValorServicos.
                        arquivo += "000000000010000"
                        arquivo += "   UN"
                        arquivo += Left(.DiscriminacaoServico, 255).PadRight(255, " ")
                        ' The unit price uses 13 digits without a decimal point, followed by two
                        ' zeros for the unconditional discount.
                        arquivo += .ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture).Replace(".", "").Replace(".", "").PadLeft(13, "0") 'Valor Unitario
                        arquivo += "00" 'Desconto Incondicionado
                        'Versão 2.04 Deduções baseadas em itens de PO/OS
                        arquivo += "".PadLeft(15, "0")
                        arquivo += vbNewLine
                        'FIM ITENS DE SERVIÇOS

                        'INICIO TOMADOR DE SERVIÇOS
                        arquivo += "4"
                        arquivo += .CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").PadRight(14, " ")
                        arquivo += Left(.NumeroRps, 12).PadLeft(12, "0")
                        ' Customer text fields are right-padded with spaces, and those wrapped in
                        ' Left are also cut to their field width.
                        arquivo += Left(.ClienteRazao, 50).PadRight(50, " ")
                        arquivo += .ClienteInscricaoMunicipal.PadRight(20, " ")
                        arquivo += .ClienteInscricaoEstadual.PadRight(20, " ")
                        arquivo += Left(.Endereco, 50).PadRight(50, " ")
                        arquivo += .Cidade.PadRight(50, " ")
                        arquivo += .Estado.PadRight(2, " ")
                        arquivo += .Cep.PadRight(10, " ")
                        arquivo += Left(.ClienteEmailNotaDigital, 50).PadRight(50, " ")
                        arquivo += Left(.Bairro, 50).PadRight(50, " ")
                        ' Only the last ten characters of the phone are kept.
                        arquivo += Right(.ClienteTelefone, 10).PadRight(10, " ")
                        'FIM TOMADOR DE SERVIÇOS
                        arquivo += vbNewLine
                    End With
                Next

                ' Rewinds and cuts the file to the length of the new text, so the tail of a longer
                ' earlier file is removed before writing.
                fs.Position = 0
                fs.SetLength(arquivo.Length)
                sw.Write(arquivo)
                sw.Flush()
                sw.Close()
                fs.Close()

            Catch ex As Exception
                ' Only the FileStream is closed here; the path is cleared so the caller receives
                ' an empty string.
                fs.Close()
                finalizarSqlTransaction()
                path = String.Empty
                MsgBox(ex.Message + vbNewLine + "Método: gerarArquivo.", MsgBoxStyle.Critical, "Informação")
            End Try

            Return path
        End Function
    End Class
End Namespace
