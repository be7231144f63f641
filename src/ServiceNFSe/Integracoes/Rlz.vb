' Builds a fixed-width text file for a batch send of service invoices. It writes a header record
' starting with "0" that holds the company data and the current date, then one record starting
' with "1" for each item in the list, then a trailer record starting with "9". All records are
' assembled in one string and then written over the file whose path RetornaPathPorServico returns
' for the batch, invoice range, series and company values. On any exception the function returns
' an empty string instead of the path.
Imports System.IO
Imports System.Data.SqlClient
Imports ServiceNFSe.Util.Funcoes
Imports System.Security.Cryptography
Imports ServiceNFSe.Util
Imports ServiceNFSe.Models

Namespace Integracoes
    Public Class Rlz

        Public Shared Function GerarArquivo(lista As List(Of NotaDados)) As String
            Dim arquivo As String = Util.Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA, "", False)

            Dim item As NotaDados = Nothing
            ' The file is opened with OpenOrCreate, so an existing file is reused; the position
            ' reset and SetLength call before writing cut off any older content.
            Dim fs As FileStream = New FileStream(arquivo, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            Dim stwFiscal As StreamWriter = New StreamWriter(fs)

            Dim conteudo As String = ""

            Try

                ' Header layout: type "0", the fixed sequence "00001", the current year and
                ' two-digit month, then municipal registration, CNPJ, company name, Simples flag,
                ' today's date and fourteen zeros.
                conteudo = "0"
                conteudo = conteudo + "00001"
                conteudo = conteudo + DateTime.Now.Year.ToString()
                conteudo = conteudo + DateTime.Now.Month.ToString().PadLeft(2, "0")

                conteudo = conteudo + Microsoft.VisualBasic.Left(dadosEmpresa.IM, 20).PadLeft(20, " ")
                conteudo = conteudo + Microsoft.VisualBasic.Left(dadosEmpresa.CNPJ, 14).PadLeft(14, "0")
                conteudo = conteudo + Microsoft.VisualBasic.Left(dadosEmpresa.RazaoSocial, 80).PadRight(80, " ")
                conteudo = conteudo + If(DadosEmpresa.OptanteSimples, "S", "N")
                conteudo = conteudo + Format(DateTime.Now, "yyyyMMdd").ToString()

                conteudo = conteudo + "".PadLeft(14, "0")

                ' These 361 spaces bring the header to 510 characters in total.
                conteudo = conteudo + Space(361)
                conteudo = conteudo + vbNewLine

                For i As Integer = 0 To lista.Count - 1

                    item = lista(i)

                    conteudo = conteudo + "1"
                    ' The header holds sequence 1, so the first item gets "00002", the second
                    ' "00003", and so on.
                    conteudo = conteudo + (i + 2).ToString().PadLeft(5, "0")
                    conteudo = conteudo + "N.FISCAL  "
                    conteudo = conteudo + Microsoft.VisualBasic.Left(item.SerieRps, 5).PadRight(5, " ")

                    conteudo = conteudo + Microsoft.VisualBasic.Left(item.NumeroRps, 7).PadLeft(7, "0")

                    conteudo = conteudo + Format(CDate(item.DataEmissao), "yyyyMMdd").ToString()
                    ' The value is written with its two decimals but no separator: 1234.5 becomes
                    ' "1234.50", then "123450", zero-padded to 18 digits.
                    conteudo = conteudo + item.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").Replace(",", "").PadLeft(18, "0")
                    conteudo = conteudo + "0".PadLeft(18, "0")
                    conteudo = conteudo + "E"
                    ' The item's service code is used, or the configured one when it is empty. It
                    ' is written as is, so a detail record is 505 characters plus this code's
                    ' length.
                    conteudo = conteudo + If(item.ItemListaServico <> String.Empty, item.ItemListaServico, dadosConfigurador.ItemListaServico)
                    Dim aliquota As Double = Double.Parse(item.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture) * 100
                    ' The rate is multiplied by 100 and written with two implied decimals in 5
                    ' digits: 0.025 gives 2.5, written "00250".
                    conteudo = conteudo + aliquota.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(5, "0")
                    conteudo = conteudo + Microsoft.VisualBasic.Left(item.ClienteCEP, 8).PadLeft(8, "0")
                    ' The "Cpf" or "Cnpj" prefix is removed and the digits are zero-padded to 14.
                    conteudo = conteudo + item.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").PadLeft(14, "0")
                    conteudo = conteudo + Microsoft.VisualBasic.Left(item.ClienteInscricaoMunicipal, 20).PadLeft(20, " ")
                    conteudo = conteudo + " "
                    conteudo = conteudo + Microsoft.VisualBasic.Left(item.ClienteRazao, 80).PadRight(80, " ")
                    conteudo = conteudo + Microsoft.VisualBasic.Left(item.ClienteFantasia, 40).PadRight(40, " ")
                    conteudo = conteudo + Microsoft.VisualBasic.Left(item.Endereco, 40).PadRight(40, " ")
                    ' When the address number is not sent, its five characters are filled with
                    ' spaces.
                    If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                        conteudo = conteudo + Microsoft.VisualBasic.Left(item.EnderecoNumero, 5).PadLeft(5, "0")
                    Else
                        conteudo = conteudo + Space(5)
                    End If
                    conteudo = conteudo + Space(20)
                    conteudo = conteudo + Microsoft.VisualBasic.Left(item.Bairro, 40).PadRight(40, " ")
                    conteudo = conteudo + Microsoft.VisualBasic.Left(item.Cep, 8).PadLeft(8, "0")
                    conteudo = conteudo + Space(151)
                    conteudo = conteudo + vbNewLine
                Next

                conteudo = conteudo + "9"

                ' The trailer count covers the items only, not the header or the trailer.
                conteudo = conteudo + lista.Count().ToString().PadLeft(5, "0")
                conteudo = conteudo + Space(504)

                ' Rewinding and setting the length before writing makes the new content replace
                ' the file rather than be appended to it.
                fs.Position = 0
                fs.SetLength(conteudo.Length)

                stwFiscal.Write(conteudo)
                stwFiscal.Flush()
                stwFiscal.Close()
                fs.Close()

            Catch ex As Exception
                ' On failure finalizarSqlTransaction is called, the path is blanked, and the error
                ' text is shown in a message box.
                finalizarSqlTransaction()
                arquivo = String.Empty

                MsgBox(GetExceptionInfo(ex, "gerarArquivo"), MsgBoxStyle.Critical, "Informação")

            Finally
                ' The writer and stream are closed here as well, so they are released on the
                ' failure path too.
                stwFiscal.Close()
                fs.Close()
            End Try

            Return arquivo
        End Function
    End Class
End Namespace
