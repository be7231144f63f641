' Writes a fixed-width text file with one line per note in the list, at a path built from shared
' values in Util.Funcoes (lot number, first and last note, series, company code). Every line
' starts with the record type, RPS number, series, number again, issue date, operation code, base
' and service item code. Notes whose CnpjCpf contains "Cpf" end with subtype "1" and a D/F flag;
' the others take subtype "2", an S/N flag and a block of customer name, registrations, address
' and location. On any exception the shared SQL transaction is finalized, the writer closed and a
' message shown, and the path is still returned.
Imports System.IO
Imports System.Globalization
Imports ServiceNFSe.Models

Namespace Integracoes
Public Class Giss
    ''' <summary>
    ''' The optional date parameters are not read in this method.
    ''' </summary>
    Public Shared Function GerarArquivo(lista As List(Of NotaDados), Optional dataInicial As String = "", Optional dataFinal As String = "") As String
        'NOME DO ARQUIVO 
        Dim path_out As String
        ' The path comes from shared module state, so lot, note range, series and company code
        ' must be set before calling.
        path_out = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, Util.Funcoes.vNUMEROLOTE,
                                                      Util.Funcoes.vNOTAi, Util.Funcoes.vNOTAf, Util.Funcoes.vSERIE, CStr(Util.Funcoes.vCODEMPRESA), "", False)
        Dim nota As NotaDados = Nothing
        Dim linha As String = ""
        ' The writer is created outside the Try, so a failure to open the file reaches the caller
        ' instead of the message box.
        Dim sw As New StreamWriter(path_out)

        Try
            linha = ""
            ' An empty list leaves an empty file at the returned path.
            For i As Integer = 0 To lista.Count - 1 Step 1
                nota = New NotaDados
                nota = lista.Item(i)
                linha = ""
                ' Contains is case-sensitive, so only the exact "Cpf" marker selects this branch.
                If nota.CnpjCpf.Contains("Cpf") Then
                    'TIPO DE ARQUIVO
                    linha &= "C"
                    'NUMERO DO DOCUMENTO >NUMERO DO RPS
                    linha &= nota.NumeroRps.PadLeft(10, "0")
                    'SERIE
                    linha &= nota.SerieRps.PadRight(10, " ")
                    'NUMERO DO DOCUMENTO 
                    linha &= nota.NumeroRps.PadLeft(10, "0")
                    'DATA DE ADERENCIA
                    linha &= Format(CDate(Strings.Left(nota.DataEmissao, 10)), "dd/MM/yyyy")
                    'CODIGO DA OPERAÇÃO
                    'IMPUSTO ISS
                    If nota.Status = "1" Then
                        ' Status "1" with ISS above zero after rounding to two places gives "1",
                        ' or "5" when DeduzISS is set. For example, 0.004 rounds to 0,00 and gives
                        ' "4". Any other status gives "2".
                        If CDec(nota.ValorISS.ToString("F2", Util.Funcoes.CultureInfoBr)) > 0 Then
                            If nota.DeduzISS = False Then
                                linha &= "1"
                            Else
                                linha &= "5"
                            End If
                        Else
                            linha &= "4"
                        End If
                    Else
                        linha &= "2"
                    End If
                    'BASE DE CÁLCULO    
                    linha &= nota.BaseISS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(12, "0")
                    'CODIGO DO ITEM SERVIÇO
                    If nota.ItemListaServico = String.Empty Then
                        ' The base written before this drops the decimal point and pads to 12
                        ' digits, so 1234.5 becomes 000000123450. An empty item code keeps the
                        ' ten-character column with spaces.
                        linha &= Strings.Space(10)
                    Else
                        linha &= nota.ItemListaServico.PadLeft(10, " ")
                    End If
                    'SUBTIPO DO DOCUMENTO
                    linha &= "1"
                    'TIPO DE TOMADOR
                    If nota.Cidade = Util.Funcoes.dadosEmpresa.Cidade Then
                        ' "D" when the customer's city equals the company's city, otherwise "F".
                        linha &= "D"
                    Else
                        linha &= "F"
                    End If
                Else
                    'TIPO DE ARQUIVO
                    linha &= "C"
                    'NUMERO DO DOCUMENTO >NUMERO DO RPS
                    linha &= nota.NumeroRps.PadLeft(10, "0")
                    'SERIE
                    linha &= nota.SerieRps.PadRight(10, " ")
                    'NUMERO DO DOCUMENTO 
                    linha &= nota.NumeroRps.PadLeft(10, "0")
                    'DATA DE ADERENCIA
                    linha &= Format(CDate(Strings.Left(nota.DataEmissao, 10)), "dd/MM/yyyy")
                    'CODIGO DA OPERAÇÃO
                    'IMPUSTO ISS
                    If nota.Status = "1" Then
                        If CDec(nota.ValorISS.ToString("F2", Util.Funcoes.CultureInfoBr)) > 0 Then
                            If nota.DeduzISS = False Then
                                linha &= "1"
                            Else
                                linha &= "5"
                            End If
                        Else
                            linha &= "4"
                        End If
                    Else
                        linha &= "2"
                    End If
                    'BASE DE CÁLCULO    
                    linha &= nota.BaseISS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(12, "0")
                    'CODIGO DO ITEM SERVIÇO
                    If nota.ItemListaServico = String.Empty Then
                        linha &= Strings.Space(10)
                    Else
                        linha &= nota.ItemListaServico.PadLeft(10, " ")
                    End If
                    'SUBTIPO DO DOCUMENTO
                    linha &= "2"
                    'TIPO DE TOMADOR
                    If nota.Cidade = Util.Funcoes.dadosEmpresa.Cidade Then
                        ' Same city comparison as the other branch, but flagged "S" or "N".
                        linha &= "S"
                    Else
                        linha &= "N"
                    End If

                    ' The name is cut or padded to exactly 100 characters, with "CONSUMIDOR" used
                    ' when it is empty.
                    If nota.ClienteRazao <> String.Empty Then
                        linha &= Strings.Left(nota.ClienteRazao, 100).PadRight(100, " ")
                    Else
                        linha &= Strings.Left("CONSUMIDOR", 100).PadRight(100, " ")
                    End If

                    linha &= nota.ClienteInscricaoMunicipal.PadLeft(10, "0") ''10
                    linha &= Strings.Space(2)
                    ' Removes the lowercase "cnpj" marker and zero-pads to 14 digits.
                    linha &= nota.CnpjCpf.Replace("cnpj", "").PadLeft(14, "0")
                    'INSCRIÇĀ ESTADUAL

                    If nota.ClienteInscricaoEstadual = String.Empty Or nota.ClienteInscricaoEstadual = "ISENTO" Then
                        ' "S" when the state registration is empty or "ISENTO". The registration
                        ' itself is still written next, so "ISENTO" becomes 000000000ISENTO.
                        linha &= "S"
                    Else
                        linha &= "N"
                    End If

                    linha &= nota.ClienteInscricaoEstadual.PadLeft(15, "0")
                    linha &= nota.Cep.PadLeft(8, "0")

                    ' Takes only the first five characters of the address, without padding.
                    linha &= Strings.Left(nota.Endereco, 5)
                    linha &= Strings.Space(5)
                    'ENDERECO
                    linha &= Strings.Left(nota.Endereco, 50).PadRight(50, " ")
                    linha &= Strings.Space(40)


                    ' The RPS number fills this ten-character column, padded on the right.
                    linha &= Strings.Left(nota.NumeroRps, 10).PadRight(10, " ")

                    linha &= Strings.Left(nota.Bairro, 50).PadRight(50, " ")

                    linha &= Strings.Left(nota.Estado, 2).PadRight(2, " ")

                    linha &= Strings.Left(nota.Cidade, 50).PadRight(50, " ")


                    'LOCAL DA PRESTAÇĀO DO SERVIÇO
                    If nota.Cidade = Util.Funcoes.dadosEmpresa.Cidade Then
                        linha &= "D"
                    Else
                        linha &= "F"
                    End If
                End If
                ' Each note produces exactly one line, in list order.
                sw.WriteLine(linha)

            Next
            sw.Flush()
            ' Closing also releases the file so the caller can read it.
            sw.Close()
        Catch ex As Exception
            ' The error is shown, not rethrown, so the caller gets the path even when the file was
            ' only partly written.
            Util.Funcoes.finalizarSqlTransaction()
            If sw IsNot Nothing Then sw.Close()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Informação")
        End Try

        Return path_out
    End Function

End Class
End Namespace
