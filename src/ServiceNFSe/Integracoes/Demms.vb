' Builds a fixed-width text file of service notes and returns its path, or an empty string on
' failure. A "0" header carries the company's municipal registration and the month and year of the
' first note's issue date. Each note then gets a "1" record with its number, series, date, service
' item, client, document, tax code, amounts, local-city flag and IBGE code. A closing "9" record
' holds the note count and two totals built up in the loop. The output path comes from the shared
' Funcoes values (lot, note range, series, company), so they must be set before the call.
Imports System.Globalization
Imports System.IO
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Integracoes
Public Class Demms
    Public Shared Function GerarArquivo(lista As List(Of NotaDados)) As String
        Dim pathArquivo As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
        Dim Dados As NotaDados = Nothing
        Dim linha As String = ""


        ' lista must hold at least one note, because lista(0) is read before the Try and an empty
        ' list throws to the caller.
        Dados = lista(0)
        Dim file As StreamWriter = New StreamWriter(pathArquivo)


        Dim Valor As New Decimal()
        Dim outrasbases As New Decimal()
        Dim cont As Integer = 0

        Try
        linha = "0"
        linha += Left(Funcoes.dadosEmpresa.IM, 11).PadLeft(11, "0")
        ' The month is padded to two digits and followed by the four-digit year taken from the
        ' first ten characters of DataEmissao.
        linha += Month(CDate(Left(Dados.DataEmissao, 10))).ToString().PadLeft(2, "0") & Year(CDate(Left(Dados.DataEmissao, 10)))
        file.WriteLine(linha)

            linha = ""
            For item As Integer = 0 To lista.Count - 1
                Dados = New NotaDados
                Dados = lista(item)
                cont += 1
                linha = "1"
                linha += Dados.NumeroRps.PadLeft(11, "0")
                linha += "1  "
                linha += Dados.SerieRps.PadRight(3, " ")
                linha += Format(CDate(Left(Dados.DataEmissao, 10)), "ddMMyyyy")
                linha += "001"
                ' The service item is padded to four digits and split with a colon, so "107"
                ' becomes "0107" and then "01:07".
                linha += Left(Dados.ItemListaServico.PadLeft(4, "0"), 2) & ":" & Right(Dados.ItemListaServico.PadLeft(4, "0"), 2)
                linha += Dados.ClienteInscricaoMunicipal.PadLeft(11, "0")
                linha += Left(If(Dados.ClienteRazao <> String.Empty, Dados.ClienteRazao, "CONSUMIDOR"), 55).PadRight(55, " ")
                ' Only the exact markers "Cpf" or "cnpj" are removed before the document is padded
                ' to 14 characters.
                If (Dados.CnpjCpf.Contains("Cpf")) Then
                    Dados.CnpjCpf = Dados.CnpjCpf.Replace("Cpf", "")
                Else
                    Dados.CnpjCpf = Dados.CnpjCpf.Replace("cnpj", "")
                End If

                linha += Dados.CnpjCpf.PadRight(14, " ")
                ' Status "2" takes code 002 first. Otherwise DeduzISS selects 004, and without it
                ' the Simples flag chooses between 013 and 001.
                If Dados.Status = "2" Then
                    linha += "002"
                ElseIf Not Dados.DeduzISS Then
                    If Not Funcoes.dadosEmpresa.OptanteSimples Then
                        linha += "001"
                    Else
                        linha += "013"
                    End If
                Else
                    linha += "004"
                End If

                ' Notes with status "2" write all six amount fields as zeros.
                If (Dados.Status = "2") Then
                    linha += "000000000000"
                    linha += "000000000000"
                    linha += "000000000000"
                    linha += "000000000000"
                    linha += "000000000000"
                    linha += "000000000000"
                Else
                    ' Amounts are written as cents with no separator: 123.4 becomes "123.40", then
                    ' "12340", then "000000012340".
                    linha += Dados.BaseISS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(12, "0")
                    linha += Dados.BaseISS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(12, "0")
                    If Dados.DeduzISS Then
                        ' Valor sums ISS only for deducting notes and becomes the last total in
                        ' the trailer.
                        Valor += CDec(Dados.ValorISS.ToString("F2"))
                        linha += Dados.ValorISS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(12, "0")
                    Else
                        linha += "000000000000"
                    End If
                    ' The rate is scaled by 100 and its comma removed, so 0.05 gives "5,00", then
                    ' "500", padded to 10 digits.
                    linha += Format(Dados.AliquotaISS * 100, "0.00").Replace(",", "").PadLeft(10, "0")
                    linha += Dados.ValorISS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(14, "0")
                    'Calculo Valor Contábil
                    If Not Dados.DeduzISS And Dados.Status = "1" And If(Funcoes.dadosEmpresa.OptanteSimples, "1", "2") = 2 Then
                        outrasbases += CDec(Dados.ValorISS.ToString("F2"))
                        linha += Dados.ValorISS.ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(12, "0")
                    Else
                        linha += "000000000000"
                    End If
                End If


                If Dados.Cidade = Funcoes.dadosEmpresa.Cidade Then
                    linha += "S"
                Else
                    linha += "N"
                End If

                linha += Dados.IbgeNotaFiscal

                ' The final field is the base minus ISS when ISS is deducted, otherwise the base
                ' alone, written as 14 digits.
                If (Dados.Status = "2") Then
                    linha += "00000000000000"
                Else
                    If Dados.DeduzISS Then
                        linha += Format((CDec(Dados.BaseISS.ToString("F2")) - CDec(Dados.ValorISS.ToString("F2"))), "0.00").Replace(",", "").PadLeft(14, "0")
                    Else
                        linha += Format(CDec(Dados.BaseISS.ToString("F2")), "0.00").Replace(",", "").PadLeft(14, "0")
                    End If

                End If
                file.WriteLine(linha)
            Next
            linha = ""

            ' The trailer uses Write rather than WriteLine, so the file ends without a line break.
            linha = "9"
            linha += Format(cont, "0000")
            linha += Format(outrasbases, "0.00").Replace(",", "").PadLeft(12, "0")
            linha += Format(Valor, "0.00").Replace(",", "").PadLeft(12, "0")
            linha += "000000000000"
            linha += "000000000000"
            file.Write(linha)

            file.Flush()
            file.Close()
        Catch ex As Exception
            ' Any error ends the shared SQL transaction, closes the writer and shows a message,
            ' and the partly written file is left on disk.
            Funcoes.finalizarSqlTransaction()
            If file IsNot Nothing Then
                file.Close()
            End If
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Informação")
            Return String.Empty
        End Try

        Return pathArquivo
    End Function
End Class
End Namespace
