' Builds a fixed-width RPS batch text file from a list of notes and returns its path, or an empty
' string on failure. GerarArquivo writes one RPS1 header and then, for each note, an RPS2 record
' and its RPS3 service lines, plus an RPS4 line when the note's Status is "2". It ends with an
' RPS9 trailer. A single counter gives every line its sequence number, so the order in which
' records are written decides their numbers. Layout choices come from the shared dadosConfigurador
' and dadosEmpresa values, and the file name comes from the lot and note values held in Funcoes.
Imports System.IO
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Namespace Integracoes

    Public Class Siat

        Public Shared Function GerarArquivo(ByVal lista As List(Of NotaDados)) As String
            Dim ArquivoTxt As String
            ArquivoTxt = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
            Dim nota As NotaDados = Nothing
            ' Contador numbers every record in the file, starting at 1 for the header. Each later
            ' line increments it before writing, so the first RPS2 gets 000002.
            Dim Contador As Integer = 1
            Dim Notas As Integer = 0
            Dim Servicos As Integer = 0
            Dim Linha As String = ""

            ' This StreamWriter constructor creates or overwrites the file. The header below is
            ' written before the Try, so a failure at this point is not handled by the Catch.
            Dim Arquivo As StreamWriter = New StreamWriter(ArquivoTxt)
            Linha = "RPS1"
            Linha &= Format(Contador, "000000")
            ' Fixed width: the IM value is cut to 15 characters and right-padded with spaces, so
            ' the field always takes 15 columns.
            Linha &= Left(dadosEmpresa.IM, 15).PadRight(15, " ")
            Linha &= dadosConfigurador.VersaoLayout 'versao do layout da SPlusNFes (em teste ainda dia 18-04/2011)
            Arquivo.WriteLine(Linha)
            Try
                Linha = ""
                For i As Integer = 0 To lista.Count - 1
                    Dim sFraseTransparencia As String = ""
                    nota = lista.Item(i)
                    Notas = Notas + 1
                    Contador = Contador + 1
                    ' The transparency phrase is only used in the single combined RPS3 line
                    ' written when SeparaServicos is off.
                    If nota.usaTransparenciaImpostos = "1" Then
                        If nota.tipoIndiceUtilizado = "0" Then
                            sFraseTransparencia = "Valor aproximado dos tributos: R$ " & nota.percentualPadrao.ToString
                        Else
                            sFraseTransparencia = "Valor aproximado dos tributos: R$ " & nota.percentualServico.ToString & " Fonte IBPT"
                        End If
                    End If

                    'Inicio do Registro de Item

                    Linha &= "RPS2"
                    Linha &= Format(Contador, "000000")
                    Linha &= dadosConfigurador.VersaoLayout 'versao do layout da SPlusNFes (em teste ainda dia 18-04/2011)
                    Linha &= "0".PadLeft(10, "0")
                    ' Val keeps the leading numeric part, so an RPS number of "00123" becomes 123,
                    ' which is written as 0000000123.
                    Linha &= Val(nota.NumeroRps).ToString.PadLeft(10, "0")
                    Linha &= "0".PadLeft(10, "0")
                    ' The municipality and state where the service was provided are preferred,
                    ' with the client's city and state as the fallback. The client address fields
                    ' further down always use the client values.
                    Dim Cidade As String = If(Not String.IsNullOrWhiteSpace(nota.MunicipioPrestacao), nota.MunicipioPrestacao, nota.Cidade)
                    Linha &= Left(Cidade, 50).PadRight(50, " ")
                    Dim Estado As String = If(Not String.IsNullOrWhiteSpace(nota.EstadoPrestacao), nota.EstadoPrestacao, nota.Estado)
                    Linha &= Left(Estado, 2).PadRight(2, " ")
                    Linha &= "0".PadLeft(10, "0")
                    ' Month and year are read by converting DataEmissao to a date. The date field
                    ' that follows comes from the raw string: hyphens are removed and the first 8
                    ' characters kept, so yyyy-MM-dd becomes yyyyMMdd.
                    Linha &= CDate(nota.DataEmissao).Month.ToString.PadLeft(2, "0")
                    Linha &= CDate(nota.DataEmissao).Year.ToString.PadLeft(4, "0")
                    Linha &= Left(nota.DataEmissao.Replace("-", ""), 8)
                    Linha &= If(dadosConfigurador.VersaoLayout = "5", nota.ClienteNaturezaOperacao, Left(nota.ClienteNaturezaOperacao, 1).PadLeft(0, "0"))
                    Linha &= Left(removerCaracteresEspeciais(nota.ClienteRazao).Replace(".", "").Replace("/", " ").Replace("\", " "), 100).PadRight(100, " ")
                    ' Removes the literal "Cnpj" and "Cpf" markers so that only the document
                    ' digits stay in the 20-column field.
                    Linha &= nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", "").PadRight(20, " ")
                    Linha &= Left(nota.ClienteInscricaoEstadual, 20).PadRight(20, " ")
                    Linha &= Left(nota.ClienteInscricaoMunicipal, 20).PadRight(20, " ")
                    nota.Endereco = Left(RemoveAcentos(removerCaracteresEspeciais(nota.Endereco)), 100)
                    ' When the setting is NaoEnviar, the 100-column address field is left out of
                    ' the record entirely instead of being filled with blanks.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        Linha &= Left(If(Not String.IsNullOrWhiteSpace(nota.EnderecoNumero), nota.Endereco & " " & nota.EnderecoNumero, nota.Endereco), 100).ToString.PadRight(100, " ")
                    End If
                    Linha &= Left(nota.Bairro, 60).ToString.PadRight(60, " ")
                    Linha &= Left(nota.Cidade, 60).ToString.PadRight(60, " ")
                    Linha &= Left(nota.Estado, 2).PadRight(2, " ")
                    Linha &= Left(nota.Cep, 8).PadLeft(8, "0")
                    Linha &= Left(nota.ClienteEmailNotaDigital, 150).PadRight(150, " ")
                    Linha &= "0000000000000000"
                    Linha &= "0000000000000000"
                    ' For the listed units, the service code is "5" followed by ItemListaServico.
                    ' All other units send CodigoTributacaoMunicipio. Both are left-padded with
                    ' zeros to 10 characters.
                    If dadosEmpresa.Unidade = "410" Or dadosEmpresa.Unidade = "136" Or dadosEmpresa.Unidade = "386" Or dadosEmpresa.Unidade = "1866" Or dadosEmpresa.Unidade = "1896" Then 'Criciúma-136-386
                        Linha &= ("5" & nota.ItemListaServico).PadLeft(10, "0")
                    Else
                        Linha &= nota.CodigoTributacaoMunicipio.PadLeft(10, "0")
                    End If
                    ' Scales the rate in place on the note object, so the list item keeps the
                    ' scaled value. For example, 0.05 becomes 5, which F2 renders as 5.00 and the
                    ' next line writes as 00500.
                    nota.AliquotaISS = nota.AliquotaISS * 100

                    Linha &= nota.AliquotaISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(5, "0")
                    Linha &= If(nota.DeduzISS, "S", "N")
                    ' Amounts use implied cents. 1234.5 formats invariantly as 1234.50, loses the
                    ' point and is zero-padded to 0000000000123450.
                    Linha &= nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(16, "0")
                    Linha &= nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(16, "0")
                    Linha &= nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(16, "0")
                    Linha &= nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(16, "0")
                    Linha &= nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(16, "0")
                    ' Only units 547 and 136 send the service observations. Every other unit gets
                    ' 500 spaces so the record width stays the same.
                    If dadosEmpresa.Unidade = "547" OrElse dadosEmpresa.Unidade = "136" Then
                        Linha &= Left(nota.ObservacoesServico, 500).PadRight(500, " ")
                    Else
                        Linha &= Space(500)
                    End If

                    Arquivo.WriteLine(Linha)

                    ' With SeparaServicos on, one RPS3 is written per item, taken from the OS list
                    ' or the additional-services list depending on Operacao. If Operacao matches
                    ' neither, the note gets no RPS3 line.
                    If dadosConfigurador.SeparaServicos Then
                        If nota.Operacao.Contains("OS") Then
                            For Each itemServico As ItemOS In nota.ListaItensOS
                                Linha = ""
                                Servicos = Servicos + 1
                                Contador = Contador + 1
                                Linha &= "RPS3"
                                Linha &= Format(Contador, "000000")
                                ' Servicos numbers the items within one note and is reset after
                                ' each note. Past 99 items the "00" format produces three digits.
                                Linha &= Format(Servicos, "00")
                                Linha &= Left(Funcoes.RemoveAcentos(removerCaracteresEspeciais(itemServico.Descricao.Replace("/", " "))), 100).PadRight(100, " ")
                                Linha &= itemServico.Quantidade.ToString.PadLeft(7, "0")
                                ' This Format follows the current culture. Removing both comma and
                                ' period gives implied cents whichever decimal separator that
                                ' culture uses.
                                Linha &= Format(itemServico.ValorUnitario, "0.00").ToString.Replace(",", "").Replace(".", "").PadLeft(16, "0")

                                Arquivo.WriteLine(Linha)
                            Next
                        ElseIf nota.Operacao.Contains("FatLote") OrElse nota.Operacao.Contains("FatAvulso") Then
                            For Each itemServico As ItemServicosAdicionais In nota.ListaItensServicosAdicionais
                                Linha = ""
                                Servicos = Servicos + 1
                                Contador = Contador + 1
                                Linha &= "RPS3"
                                Linha &= Format(Contador, "000000")
                                Linha &= Format(Servicos, "00")
                                Linha &= Left(Funcoes.RemoveAcentos(removerCaracteresEspeciais(itemServico.Descricao.Replace("/", " "))), 100).PadRight(100, " ")
                                Linha &= itemServico.Quantidade.ToString.PadLeft(7, "0")
                                Linha &= Format(itemServico.ValorUnitario, "0.00").ToString.Replace(",", "").Replace(".", "").PadLeft(16, "0")

                                Arquivo.WriteLine(Linha)
                            Next
                        End If
                        Servicos = 0
                    Else
                        ' Without separation, a single RPS3 combines the discrimination text and
                        ' the transparency phrase, cut to 100 characters. It uses a fixed quantity
                        ' of 1 and BaseISS as the value.
                        Linha = ""
                        Servicos = Servicos + 1
                        Contador = Contador + 1
                        Linha &= "RPS3"
                        Linha &= Format(Contador, "000000")
                        Linha &= Format(Servicos, "00")
                        Linha &= Left(Funcoes.RemoveAcentos(removerCaracteresEspeciais(nota.DiscriminacaoServico.Replace("/", " "))) & " " & sFraseTransparencia, 100).ToString.PadRight(100, " ")
                        Linha &= "0000001"
                        Linha &= nota.BaseISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(16, "0")
                        Arquivo.WriteLine(Linha)
                        Linha = ""
                        Servicos = 0
                    End If
                    Linha = ""
                    ' Cancelled notes (Status "2") get an RPS4 line with the emission date in
                    ' yyyyMMdd form and the reason padded to 250 characters.
                    If nota.Status = "2" Then
                        Contador = Contador + 1
                        Linha &= "RPS4"
                        Linha &= Format(Contador, "000000")
                        Linha &= Left(nota.DataEmissao, 10).Replace("-", "")
                        Linha &= Left(nota.MotivoCancelamento, 250).PadRight(250, " ")
                        Arquivo.WriteLine(Linha)
                        Linha = ""
                    End If


                Next i

                ' The trailer's counter includes the trailer itself. Two notes with one RPS3 each
                ' and no cancellations give RPS9000006000002. Write is used instead of WriteLine,
                ' so the file ends without a line break.
                Contador = Contador + 1
                Linha &= "RPS9"
                Linha &= Format(Contador, "000000")
                Linha &= Format(Notas, "000000")

                Arquivo.Write(Linha)

                Arquivo.Flush()
                Arquivo.Close()

            Catch ex As Exception
                ' On any error inside the loop, the SQL transaction is finalized, the writer is
                ' closed and the returned path is cleared. The caller can detect the failure from
                ' the empty return value, and the user also sees a message box.
                Funcoes.finalizarSqlTransaction()
                If Arquivo IsNot Nothing Then
                    Arquivo.Close()
                End If
                ArquivoTxt = ""
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Informação")
            End Try

            Return ArquivoTxt

        End Function

    End Class

End Namespace
