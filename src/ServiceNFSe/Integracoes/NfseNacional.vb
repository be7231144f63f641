' Builds a fixed-width text file for a batch of service notes and returns its path. The file has
' one header record tagged "10", one "20" detail record per note in list order, and a closing "90"
' record with the record count and the ISS base total. Company data, configurator settings and the
' batch numbers used for the file path all come from shared state on Funcoes, which must be loaded
' before the call. If writing the details or the closing record fails, an empty string is returned
' instead of the path.
Imports System.IO
Imports ServiceNFSe.Classes
Imports ServiceNFSe.Util
Namespace Integracoes
Public Class NfseNacional

    Public Shared Function GerarArquivo(lista As List(Of Models.NotaDados)) As String

        ' The target path is built from Funcoes' shared batch fields (batch number, first and last
        ' note, series, company), so those must already hold the current batch.
        Dim FILE_NAME As String = Funcoes.RetornaPathPorServico(Enumeradores.Servicos.EnviarLoteRps, True, Funcoes.vNUMEROLOTE, Funcoes.vNOTAi, Funcoes.vNOTAf, Funcoes.vSERIE, Funcoes.vCODEMPRESA, "", False)
        Dim nota As Models.NotaDados = Nothing
        Dim Texto As String = ""
        ' The list must hold at least one note. The first note's date opens the header period and
        ' the last note's date closes it, so the caller's ordering decides the period.
        nota = lista.Item(0)

        ' The writer is opened before the Try, and both the normal path and the Catch close it.
        Dim Arquivo As New StreamWriter(FILE_NAME)
        Texto = "10"
        Texto += "003"
        Texto += "2"
        Texto += Funcoes.dadosEmpresa.CNPJ
        ' The value is cut to 15 characters and then zero-filled on the left, so "12345" becomes
        ' "000000000012345".
        Texto += Left(Funcoes.dadosEmpresa.IM, 15).PadLeft(15, "0")
        ' Takes the first 10 characters of a "yyyy-MM-dd..." value and drops the dashes to give
        ' "yyyyMMdd".
        Texto += Left(nota.DataEmissao, 10).Replace("-", "")
        nota = lista.Item(lista.Count - 1)
        Texto += Left(nota.DataEmissao, 10).Replace("-", "")
        Arquivo.WriteLine(Texto)

        Dim TotServi As Decimal = 0D
        Dim TotalRegistros As Integer = 0
        Try
            Texto = ""
            For i As Integer = 0 To lista.Count - 1
                nota = lista.Item(i)
                'Somatória
                If CDec(nota.BaseISS.ToString("F2")) <> 0D Then
                    ' Each base is rounded to 2 decimals before it is added. Format returns a
                    ' string, which is converted back to Decimal here, so 100.456 adds 100.46.
                    ' Zero bases are skipped.
                    TotServi += Format(CDec(nota.BaseISS.ToString("F2")), "0.00")
                End If

                ' Formatação
                Texto += "20"
                Texto += "0"
                Texto += Left(nota.SerieRps, 5).PadRight(5, " ")
                Texto += Left(nota.NumeroRps, 15).PadLeft(15, "0")
                Texto += Left(nota.DataEmissao, 10).Replace("-", "")
                Texto += nota.Status
                ' CnpjCpf carries a "Cnpj" or "Cpf" tag in front of the digits. The tag selects
                ' the document type (2 or 1), and the next line strips it and zero-fills the
                ' digits to 14.
                Texto += If(nota.CnpjCpf.Contains("Cnpj"), "2", "1")
                Texto += nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", "").PadLeft(14, "0")
                ' The municipal registration is sent for customers in the company's IBGE
                ' municipality, or for nature "2" when the customer's IBGE differs from the
                ' note's. In every other case the field is 15 blanks.
                If Funcoes.dadosEmpresa.IBGE = nota.IbgeClienteDadosGerais Then
                    Texto += Left(nota.ClienteInscricaoMunicipal, 15).PadRight(15, " ")
                ElseIf nota.IbgeClienteDadosGerais <> nota.IbgeNotaFiscal And nota.ClienteNaturezaOperacao = "2" Then
                    Texto += Left(nota.ClienteInscricaoMunicipal, 15).PadRight(15, " ")
                Else
                    Texto += Space(15)
                End If
                If nota.ClienteInscricaoEstadual <> String.Empty Then
                    Texto += Left(nota.ClienteInscricaoEstadual, 15).PadLeft(15, "0")
                Else
                    Texto += "000000000000000"
                End If
                Texto += Left(nota.ClienteRazao, 115).PadRight(115, " ")
                Texto += Space(3)
                Texto += Left(nota.Endereco, 125).PadRight(125, " ")
                ' With NaoEnviar this 10-character field is sent blank.
                If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    Texto += Left(nota.EnderecoNumero, 10).PadRight(10, " ")
                Else
                    Texto += Space(10)
                End If
                Texto += Space(60)
                Texto += Left(nota.Bairro, 72).PadRight(72, " ")
                Texto += Left(nota.Cidade, 50).PadRight(50, " ")
                Texto += nota.Estado
                Texto += nota.Cep.PadLeft(8, "0")
                Texto += Left(nota.ClienteTelefone, 11).PadRight(11, " ")
                Texto += Left(nota.ClienteEmailNotaDigital, 80).PadRight(80, " ")
                Texto += nota.ClienteNaturezaOperacao.PadLeft(2, "0")
                ' For unit "630", nature "2" uses the customer's city and state and nature "1"
                ' uses the company's. Any other nature adds neither field.
                If Funcoes.dadosEmpresa.Unidade = "630" Then
                    If nota.ClienteNaturezaOperacao = "2" Then
                        Texto += Left(nota.ClienteCidade, 50).PadRight(50, " ")
                        Texto += nota.ClienteEstado
                    ElseIf nota.ClienteNaturezaOperacao = "1" Then
                        Texto += Left(Funcoes.dadosEmpresa.Cidade, 50).PadRight(50, " ")
                        Texto += Funcoes.dadosEmpresa.Estado
                    End If
                Else
                    Texto += Left(nota.ClienteCidade, 50).PadRight(50, " ")
                    Texto += nota.ClienteEstado
                End If
                Texto += Funcoes.dadosConfigurador.RegimeTributacao.PadLeft(2, "0")
                Texto += If(Not Funcoes.dadosEmpresa.OptanteSimples, "0", "1")
                Texto += "0"
                ' The note's own service item is used when present, otherwise the configurator
                ' default. Either way it is space-padded to 4.
                Texto += If(nota.ItemListaServico <> String.Empty, nota.ItemListaServico.PadRight(4, " "), Funcoes.dadosConfigurador.ItemListaServico.PadRight(4, " "))
                ' A non-empty company CNAE takes precedence over the note's municipal tax code in
                ' this 20-digit field.
                If Funcoes.dadosEmpresa.CNAE <> String.Empty Then
                    Texto += Left(Funcoes.dadosEmpresa.CNAE, 20).PadLeft(20, "0")
                Else
                    Texto += Left(nota.CodigoTributacaoMunicipio, 20).PadLeft(20, "0")
                End If
                ' The rate is a fraction in pt-BR formatting. For 0.05 the steps are "0.0500" → 5
                ' → "5,00" → "500" → "00500".
                Texto += (Decimal.Parse(nota.AliquotaISS.ToString("F4", Funcoes.CultureInfoBr), Funcoes.CultureInfoBr) * 100).ToString("0.00", Funcoes.CultureInfoBr).Replace(",", "").PadLeft(5, "0")
                ' Amounts have 2 implied decimals. 1234.5 becomes "1234.50", then "123450", then
                ' zero-filled to 15.
                Texto += nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                Texto += "000000000000000"
                Texto += "000000000000000"
                Texto += "000000000000000"
                ' Each withheld tax (COFINS, CSLL, INSS, IR, PIS) is written only when its Deduz
                ' flag is set. Otherwise its field is 15 zeros.
                If nota.DeduzCOFINS Then
                    Texto += nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                Else
                    Texto += "000000000000000"
                End If
                If nota.DeduzCSLL Then
                    Texto += nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                Else
                    Texto += "000000000000000"
                End If
                If nota.DeduzINSS Then
                    Texto += nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                Else
                    Texto += "000000000000000"
                End If
                If nota.DeduzIR Then
                    Texto += nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                Else
                    Texto += "000000000000000"
                End If
                If nota.DeduzPIS Then
                    Texto += nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                Else
                    Texto += "000000000000000"
                End If
                Texto += "000000000000000"
                Texto += nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
                Texto += If(nota.DeduzISS, "1", "0")
                Texto += Left(nota.DataEmissao, 10).Replace("-", "")
                Texto += Space(15)
                Texto += Space(15)
                Texto += Space(5)
                Texto += "000000000000000"
                Texto += Space(30)
                ' A single trailing "#BR#" marker is removed. This changes the note object in the
                ' caller's list. The description is the last field and is not padded, so record
                ' length varies.
                nota.DiscriminacaoServico = If(nota.DiscriminacaoServico.EndsWith("#BR#"), Mid(nota.DiscriminacaoServico, 1, nota.DiscriminacaoServico.Length - 4), nota.DiscriminacaoServico)
                Texto += nota.DiscriminacaoServico
                Arquivo.WriteLine(Texto)
                Texto = ""
                TotalRegistros += 1
            Next

            Texto += "90"
            ' The record count takes 8 digits, zero-filled.
            Texto += Format(TotalRegistros, "00000000")
            Texto += TotServi.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(15, "0")
            Texto += "000000000000000"
            Texto += "000000000000000"
            Texto += "000000000000000"

            ' Write rather than WriteLine leaves no line break after the closing record.
            Arquivo.Write(Texto)
            Arquivo.Flush()
            Arquivo.Close()
        Catch ex As Exception
            ' On failure the shared SQL transaction is finalized and the writer is closed. Any
            ' partially written file stays on disk, and the cleared name tells the caller nothing
            ' was produced.
            Funcoes.finalizarSqlTransaction()
            If Not Arquivo Is Nothing Then
                Arquivo.Close()
            End If
            FILE_NAME = ""
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Informação")
        End Try
        Return FILE_NAME

    End Function

End Class
End Namespace
