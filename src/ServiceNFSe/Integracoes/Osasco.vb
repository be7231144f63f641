' Builds a semicolon-separated batch file of service invoices for Osasco and returns its full
' path, or "" when nothing is found, a zero ISS rate stops the run, or an error occurs. It reads
' the company's CGC and Simples flag first, then the invoices of one series and number range
' joined with their customers. It writes one "H" header line and then one "D" line per invoice.
' The text is built in memory and written to disk once at the end. In production it also copies
' each customer's current data back onto the invoice row. It depends on the shared values
' vCODEMPRESA, strConn1, dadosConfigurador, dadosEmpresa and PATH_EnviosLoteRps.
Imports System.IO
Imports ServiceNFSe.Util.Funcoes
Imports System.Data.SqlClient
Imports System.Data

Namespace Integracoes
Public Class Osasco

    ''' <summary>
    ''' notaInicial and notaFinal are numeric text and bound an inclusive range of NúmeroNota. The
    ''' result is the file path on success and "" otherwise, so callers must check for "" before
    ''' using it.
    ''' </summary>
    Public Shared Function GerarArquivoCsv(serie As String, notaInicial As String, notaFinal As String) As String

        Dim nomeArq As String = ""
        Dim strCGC As String = ""
        Dim strSimples As String = ""
        Dim strCodItemListaServico As String = ""
        Dim strComplServico As String = ""
        Dim strEmailTomador As String = ""
        Dim strNumeroEndereco As String = ""
        Dim strCidadeTomador As String = ""
        Dim strLogradouro As String = ""
        Dim strBairroTomador As String = ""
        Dim strNumeroNota As String = ""
        Dim strDataEmissao As String = ""
        Dim strAliquota As String = ""
        Dim strCpfCnpjTomador As String = ""
        Dim strIssRetido As String = ""
        Dim strNomeTomador As String = ""
        Dim strValorServico As String = ""
        Dim strEstadoTomador As String = ""
        Dim strCEPTomador As String = ""
        Dim strCodTipoServico As String = ""
        Dim strCanceladaOSASCO = ""
        Dim stream As FileStream = Nothing


        'Tratando o número da nota inicial e final
        notaInicial = Val(notaInicial).ToString
        ' Val reads only leading digits, so "0045" becomes "45" and "abc" becomes "0". These
        ' cleaned values go into both the file name and the SQL text.
        notaFinal = Val(notaFinal).ToString
        serie = serie.Trim

        'COMPLETANDO O NOME DO ARQUIVO
        Dim NomeArquivo As String = "LoteRps_Ri" & notaInicial & "_Rf" & notaFinal & "_" & serie & "_E" & Val(vCODEMPRESA).ToString & If(dadosConfigurador.AmbienteProducao = False, ".Teste", "") & ".CSV"
        ' The name is joined to PATH_EnviosLoteRps by plain concatenation. For example, series
        ' "1", notes 10 to 12 and company 3 in test give "LoteRps_Ri10_Rf12_1_E3.Teste.CSV".
        nomeArq = PATH_EnviosLoteRps & NomeArquivo

        ' Any exception below closes the stream, shows the error number and description, and turns
        ' the returned path into "".
        Try

            '============================================================================================
            '=> CONSULTA NO BD OS DADOS DAS EMPRESAS
            Dim SQLParmTributos = "Select CGC, Simples From Empresas Where CodEmpresa = " & vCODEMPRESA
            Dim cmdParm As New SqlCommand(SQLParmTributos, strConn1)                '=> Instância a consulta no Banco
            Dim tabela As New DataTable("Empresas")                                 '=> Cria o objeto que irá receber os dados da consulta acima
            tabela.Load(cmdParm.ExecuteReader())                                    '=> Carrega os dados da consulta no objeto

            '--------------------------------------------------------------------------------------------
            '=> PERCORRER O RESULTADO PARA PODER LER OS CAMPOS
            For Each rowEMP As DataRow In tabela.Rows
                ' If several rows came back the last one wins. With no row, strCGC and strSimples
                ' stay "", so neither the zero-rate check nor the Simples-with-retention branch
                ' can fire.
                strCGC = LimpaCaracteres(rowEMP("CGC").ToString)
                strSimples = If(NZ(rowEMP("Simples"), False), "S", "N")
            Next

            '============================================================================================
            '=> CONSULTA NO BD OS DADOS DOS SERVIÇOS
            strCodItemListaServico = NZ(pesquisa("CodItemListaServico", "ParametrosNFSe", "CodEmpresa=" & Val(vCODEMPRESA)), "")

            ' Selects invoices in the numeric range with a positive BaseISS for this company and
            ' series, ordered by number. The trailing * brings every other column of both tables,
            ' which the loop reads by name (Status, Nome, DISS, ISS, TextoNF1 to TextoNF10, the NF
            ' address columns, and so on). Only the series is passed as a parameter.
            Dim strSQL As String = " SELECT NFS.Empresa, NFS.Cliente, NFS.DataEmissão, NFS.NomeCliente,  NFS.CGCCPF, NFS.Inscrição, CAST(NFS.NúmeroNota AS Numeric(18,0)) AS NúmeroNota,  NFS.Série, NFS.ValorNF," &
                "  NFS.BaseISS, /*AR243327*/ ISNULL(CLI.InscriçãoMunicipal, '') AS InscMunicipal, CLI.CGCCPF AS CGCCPFcli, CLI.Endereço AS EndereçoCli, CLI.Bairro AS BairroCli, " &
                " CLI.Cidade AS CidadeCli, CLI.Estado AS EstadoCli, CLI.CEP AS CEPCli, CLI.TpISS," &
                "  NFS.CodTipoServiço, * FROM NotasFiscaisSaída AS NFS INNER JOIN" &
                "  Clientes AS CLI ON NFS.Cliente = CLI.CodCliente " &
                " WHERE NúmeroNota >=" & notaInicial & " AND NúmeroNota <=" & notaFinal &
                " AND Isnull(NFS.BaseISS,0)>0 AND NFS.Empresa =" & Val(vCODEMPRESA) & " AND NFS.Série =@SerieNota" &
                " ORDER BY NúmeroNota"
            Dim cmd As New SqlCommand(strSQL, strConn1)
            cmd.Parameters.AddWithValue("@SerieNota", serie)

            '=> Cria o objeto que irá receber os dados da consulta acima
            Dim table As New DataTable("NotasFiscaisSaída")

            'CARREGA OS DADOS DA CONSULTA NO OBJETO "table"
            table.Load(cmd.ExecuteReader())

            ' An empty result ends the run before any file is opened.
            If table.Rows.Count = 0 Then
                MsgBox("O Filtro Aplicado não gerou nenhum resultado!      ", MsgBoxStyle.Critical, "Informação")
                Return ""
            End If

            '=======================CRIAÇÃO DO ARQUIVO BASE PARA ENVIO================================
            stream = New FileStream(nomeArq, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            ' OpenOrCreate keeps the bytes of an existing file with the same name. The SetLength
            ' call at the end cuts the file to the new content.
            Dim stwriter As New StreamWriter(stream)
            Dim stArquivoTXT As String = ""

            Dim dataInicial As String = ""
            Dim dataFinal As String = ""
            ' The header dates come from the first and last rows in number order. They match the
            ' earliest and latest emission dates only when dates rise with invoice numbers.
            dataInicial = Format(CDate(table.Rows(0)("DataEmissão")), "dd/MM/yyyy")
            dataFinal = Format(CDate(table.Rows(table.Rows.Count - 1)("DataEmissão")), "dd/MM/yyyy")

            'STRING PARA CABEÇALHO DO ARQUIVO
            stArquivoTXT = "H;"
            stArquivoTXT &= dataInicial & ";"
            stArquivoTXT &= dataFinal & ";" 'data Final
            ' The fourth header field is empty in production and "T" in test. The header ends with
            ' the company CGC and a line break.
            stArquivoTXT &= If(dadosConfigurador.AmbienteProducao, ";", "T;") 'Se tiver uma possição vazia é PROD, se tever um “T” é TESTE
            stArquivoTXT &= strCGC & vbNewLine


            'STRING PARA CORPO
            Dim contNota As Integer = 0
            ' Each row adds exactly one "D" line. contNota is the 1-based sequence written in the
            ' second field.
            For Each row As DataRow In table.Rows
                contNota = contNota + 1

                'Informações da NOTA
                strNumeroNota = row("NúmeroNota")  'NúmeroNota
                ' Only Status "A" gives "N" (not cancelled). Any other value, empty included,
                ' gives "C".
                strCanceladaOSASCO = If(Trim(row("Status").ToString) = "A", "N", "C")
                strDataEmissao = Format(row("DataEmissão"), "dd/MM/yyyy")
                ' Eleven digits mark a CPF and anything else a CNPJ. For example, "123.456.789-09"
                ' becomes "Cpf12345678909". The prefix is stripped later when the value is split
                ' into two columns.
                strCpfCnpjTomador = If(LimpaCaracteres(Trim(row("CGCCPFcli")).ToString).Length = 11, "Cpf" & LimpaCaracteres(Trim(row("CGCCPFcli").ToString)), "Cnpj" & LimpaCaracteres(Trim(row("CGCCPFcli"))))
                ' The configuration picks BaseISS or ValorNF. Formatting to two decimals and then
                ' removing both "," and "." leaves cents with no separator, so 1234.5 becomes
                ' "123450" in either culture.
                strValorServico = Format(NZ(If(dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, row("BaseISS"), row("ValorNF")), "0"), "0.00").ToString.Replace(",", "")
                strValorServico = strValorServico.Replace(".", "")
                ' Semicolons are removed from every free-text field because ";" is the column
                ' separator.
                strNomeTomador = Left(RemoveAcentos(row("Nome").ToString.Trim), 100).Replace(";", "")
                strIssRetido = If(row("DISS") = True, "S", "N")
                ' The rate times 100 in three digits: an ISS of 2.5 gives "250" and 5 gives "500".
                strAliquota = Format(NZ(row("ISS"), 0) * 100, "000")

                ' A non-Simples company with a zero rate aborts the whole batch. The partial file
                ' is closed, and deleting it is attempted with any failure ignored. Updates
                ' already executed for earlier rows in production stay in the database.
                If strSimples = "N" AndAlso strAliquota = 0 Then
                    stwriter.Close()
                    stream.Close()
                    Threading.Thread.Sleep(1000)
                    Try
                        File.Delete(nomeArq)
                    Catch ex As Exception
                    End Try
                    MsgBox("Alíquota do ISS ZERADA!" & vbNewLine & "Cliente:  " & row("CodCliente").ToString.PadLeft(6, "0") & vbNewLine & "Nota Fsical:  " & strNumeroNota.PadLeft(6, "0") & vbNewLine & "Corrija e tente novamente!", MsgBoxStyle.Critical, "Informação")
                    Return ""
                End If

                '=> DEFINE O CÓDIGO DO SERVIÇO
                '=> PRIMEIRO PREFERE O CODIGO DO SERVIÇO CADASTRADO NA NOTA
                strCodTipoServico = NZ(Trim(row("CodTipoServiço").ToString), "")
                '=> SE NÃO TEM DADOS NA TABELA DA NOTA, VAI EM BUSCAR NOS PARÂMETROS
                Dim strCodServico As String = If(strCodTipoServico <> "", strCodTipoServico, strCodItemListaServico).ToString.Trim

                '=> DEFINE LEIAUTE
                Dim strItemListaServico = If(strCodServico.Length = 4, Val(strCodServico.Substring(0, 2)).ToString & "." & strCodServico.Substring(2), strCodServico.Substring(0, 1) & "." & strCodServico.Substring(1))

                ' The service code chosen above, from the invoice first and the parameters second,
                ' becomes a list item. "0107" gives "1.07" and "702" gives "7.02". An empty code
                ' throws in Substring and lands in the general error handler. The ten TextoNF
                ' lines are then joined with "|", skipping blank ones, and cut to 2650 characters.
                Dim strTEXTONF1 As String = row("TextoNF1").ToString.Trim 'TEXTONF1
                Dim strTEXTONF2 As String = row("TextoNF2").ToString.Trim 'TEXTONF2
                Dim strTEXTONF3 As String = row("TextoNF3").ToString.Trim 'TEXTONF3
                Dim strTEXTONF4 As String = row("TextoNF4").ToString.Trim 'TEXTONF4
                Dim strTEXTONF5 As String = row("TextoNF5").ToString.Trim 'TEXTONF5
                Dim strTEXTONF6 As String = row("TextoNF6").ToString.Trim 'TEXTONF6
                Dim strTEXTONF7 As String = row("TextoNF7").ToString.Trim 'TEXTONF7
                Dim strTEXTONF8 As String = row("TextoNF8").ToString.Trim 'TEXTONF8
                Dim strTEXTONF9 As String = row("TextoNF9").ToString.Trim 'TEXTONF9
                Dim strTEXTONF10 As String = row("TextoNF10").ToString.Trim 'TEXTONF10


                'Concatena os TextoNF
                strComplServico = Left(strTEXTONF1 &
                If(strTEXTONF2.Trim <> "", "|" & strTEXTONF2, "") &
                If(strTEXTONF3.Trim <> "", "|" & strTEXTONF3, "") &
                If(strTEXTONF4.Trim <> "", "|" & strTEXTONF4, "") &
                If(strTEXTONF5.Trim <> "", "|" & strTEXTONF5, "") &
                If(strTEXTONF6.Trim <> "", "|" & strTEXTONF6, "") &
                If(strTEXTONF7.Trim <> "", "|" & strTEXTONF7, "") &
                If(strTEXTONF8.Trim <> "", "|" & strTEXTONF8, "") &
                If(strTEXTONF9.Trim <> "", "|" & strTEXTONF9, "") &
                If(strTEXTONF10.Trim <> "", "|" & strTEXTONF10, ""), 2650).Replace(";", "")

                Dim strComplementoEndereco = Left(RemoveAcentos(NZ(Trim(row("ComplEndereço").ToString), "")), 25).Replace(";", "")


                ' EmailNotaDigital is preferred when not blank, otherwise Email is used. The value
                ' is cut to 200 characters before being split on ";".
                strEmailTomador = Left(If(NZ(Trim(row("EmailNotaDigital").ToString), "") = "", Trim(row("Email").ToString), NZ(Trim(row("EmailNotaDigital").ToString), "")), 200)
                strEmailTomador = RemoveAcentos(strEmailTomador)

                ' The e-mail is kept only if at least one part is a valid address. Only the first
                ' valid address is kept so the value fills one column.
                Dim emailsStr() As String = strEmailTomador.Split(";"c)
                If emailsStr.Any(Function(x) IsValidEmail(x)) Then
                    strEmailTomador = emailsStr.First(Function(x) IsValidEmail(x))
                Else
                    strEmailTomador = ""
                End If

                '=> ATUALIZAR TABELA DE VENDAS COM OS DADOS DO CLIENTE
                Dim UpdateSQL = " UPDATE NotasFiscaisSaída " &
                    "SET CGCCPF=@CGCCPF, NomeCliente=@NomeCliente, Fone=@Fone, " &
                    " Inscrição=@Inscrição, Endereço=@Endereço, Número=@Número, Bairro=@Bairro, Cidade=@Cidade,  " &
                    " Estado=@Estado, CEP=@CEP " &
                    " WHERE NúmeroNota=@NúmeroNota AND Série=@Série AND Empresa=@Empresa "
                ' The update key is number, series and company. The values copy the customer's
                ' current data onto the invoice. It runs only in production (see the check further
                ' down).
                Dim command As New SqlCommand(UpdateSQL, strConn1)
                'PARAMETROS
                command.Parameters.Add("@NúmeroNota", SqlDbType.NVarChar)
                command.Parameters.Add("@Série", SqlDbType.NVarChar)
                command.Parameters.Add("@Empresa", SqlDbType.Int)
                command.Parameters.Add("@CGCCPF", SqlDbType.NVarChar)
                command.Parameters.Add("@NomeCliente", SqlDbType.NVarChar)
                command.Parameters.Add("@Fone", SqlDbType.NVarChar)
                command.Parameters.Add("@Inscrição", SqlDbType.NVarChar)
                command.Parameters.Add("@Endereço", SqlDbType.NVarChar)
                command.Parameters.Add("@Número", SqlDbType.NVarChar)
                command.Parameters.Add("@Bairro", SqlDbType.NVarChar)
                command.Parameters.Add("@Cidade", SqlDbType.NVarChar)
                command.Parameters.Add("@Estado", SqlDbType.NVarChar)
                command.Parameters.Add("@CEP", SqlDbType.NVarChar)
                'CHAVE
                command.Parameters("@NúmeroNota").Value = row("NúmeroNota")
                command.Parameters("@Série").Value = row("Série")
                command.Parameters("@Empresa").Value = row("Empresa")
                '/CHAVE
                'VALUES
                command.Parameters("@CGCCPF").Value = row("CGCCPFcli")
                command.Parameters("@NomeCliente").Value = row("Nome")
                ' Fone1 is used unless it is blank, in which case Fone2 is used.
                command.Parameters("@Fone").Value = If(NZ(row("Fone1"), "") = "", NZ(row("Fone2"), ""), NZ(row("Fone1"), ""))
                command.Parameters("@Inscrição").Value = row("InscriçãoEstadual")
                ' A blank EndereçoNF sends every address part (street, number, district, city,
                ' state, CEP) from the customer columns. Otherwise all come from the NF columns,
                ' so the two sources are never mixed.
                Dim strEndereco As String = NZ(row("EndereçoNF"), "")
                command.Parameters("@Endereço").Value = If(strEndereco.Trim = "", row("EndereçoCli"), row("EndereçoNF"))
                strLogradouro = Left(RemoveAcentos(If(strEndereco.Trim = "", row("EndereçoCli").ToString.Trim, row("EndereçoNF").ToString.Trim)), 60).Replace(";", "")
                command.Parameters("@Número").Value = If(strEndereco.Trim = "", row("NumCasa").ToString.Trim, row("NumCasaNF").ToString.Trim)
                ' The house number. Values such as "12A" or "0" do not
                ' parse to a positive number and fall back to the configured form.
                Dim strNumCasa = Left(If(strEndereco.Trim = "", row("NumCasa").ToString.Trim, row("NumCasaNF").ToString.Trim), 10).Replace(";", "")
                Dim nValor As Integer = 0
                Integer.TryParse(strNumCasa, nValor)

                If nValor = 0 Then
                    ' NaoEnviar matches no case. The number column is then sent empty.
                    Select Case dadosConfigurador.FormaEnvioNumeroEndereco

                        Case Enumeradores.FormaEnvioNumeroEndereco.EnviarSN
                            strNumeroEndereco = "S/N"

                        Case Enumeradores.FormaEnvioNumeroEndereco.EnviarVazia
                            strNumeroEndereco = ""

                        Case Enumeradores.FormaEnvioNumeroEndereco.EnviarZero
                            strNumeroEndereco = "0"

                    End Select

                Else
                    ' The parsed value drops leading zeros, so "0012" is written as "12".
                    strNumeroEndereco = nValor.ToString
                End If

                command.Parameters("@Bairro").Value = If(strEndereco.Trim = "", row("BairroCli"), row("BairroNF"))
                ' Districts are cut to 40 characters, cities to 50 and states to 2.
                ' LimpaCaracteres is applied to the CEP.
                strBairroTomador = Left(RemoveAcentos(If(strEndereco.Trim = "", row("BairroCli").ToString.Trim, row("BairroNF").ToString.Trim)), 40).Replace(";", "")
                command.Parameters("@Cidade").Value = If(strEndereco.Trim = "", row("CidadeCli"), row("CidadeNF"))
                strCidadeTomador = Left(RemoveAcentos(If(strEndereco.Trim = "", row("CidadeCli").ToString.Trim, row("CidadeNF").ToString.Trim)), 50).Replace(";", "")
                command.Parameters("@Estado").Value = If(strEndereco.Trim = "", row("EstadoCli"), row("EstadoNF"))
                strEstadoTomador = Left(If(strEndereco.Trim = "", row("EstadoCli").ToString.Trim, row("EstadoNF").ToString.Trim), 2)
                command.Parameters("@CEP").Value = If(strEndereco.Trim = "", row("CEPCli"), row("CEPNF"))
                strCEPTomador = LimpaCaracteres(If(strEndereco.Trim = "", row("CEPCli").ToString.Trim, row("CEPNF").ToString.Trim))

                ' In test the file is still produced, but the invoice table is left untouched.
                If dadosConfigurador.AmbienteProducao Then command.ExecuteNonQuery()
                command = Nothing


                'detalhe
                If contNota > 1 Then
                    ' Line breaks go only between "D" lines, because the header already ends with
                    ' one.
                    stArquivoTXT &= vbNewLine
                End If
                stArquivoTXT &= "D;"
                stArquivoTXT &= contNota.ToString & ";"
                stArquivoTXT &= strNumeroNota & ";"
                stArquivoTXT &= strDataEmissao & ";"
                stArquivoTXT &= strCanceladaOSASCO & ";"
                stArquivoTXT &= strValorServico & ";"
                stArquivoTXT &= strItemListaServico & ";"
                stArquivoTXT &= strIssRetido & ";"
                ' The CPF and CNPJ columns are filled alternately. Mid from position 4 skips "Cpf"
                ' and from position 5 skips "Cnpj", so "Cnpj12345678000199" fills only the CNPJ
                ' column.
                stArquivoTXT &= If(strCpfCnpjTomador.Contains("Cpf"), Mid(strCpfCnpjTomador, 4, 14).Trim, "") & ";"
                stArquivoTXT &= If(strCpfCnpjTomador.Contains("Cpf"), "", Mid(strCpfCnpjTomador, 5, 14).Trim) & ";"
                stArquivoTXT &= strNomeTomador & ";"
                stArquivoTXT &= ";" ' Nome Fantasia
                stArquivoTXT &= strLogradouro & ";"
                ' With NaoEnviar the separator is still written, so the column count of every line
                ' stays the same.
                If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    stArquivoTXT &= strNumeroEndereco & ";"
                Else
                    stArquivoTXT &= ";"
                End If
                ' An always-empty column follows the number.
                stArquivoTXT &= ";"
                stArquivoTXT &= strBairroTomador & ";"
                stArquivoTXT &= strCidadeTomador & ";"
                stArquivoTXT &= strEstadoTomador & ";"
                stArquivoTXT &= strCEPTomador & ";"
                stArquivoTXT &= strEmailTomador & ";"
                ' The invoice number appears a second time in this column.
                stArquivoTXT &= strNumeroNota & ";"
                stArquivoTXT &= strComplServico & ";"
                stArquivoTXT &= "0"
                ' The rate is written only for a Simples company with retained ISS. Both branches
                ' add five separators, keeping every line the same width.
                If strSimples = "S" And strIssRetido = "S" Then
                    stArquivoTXT &= ";" & strAliquota & ";"
                    stArquivoTXT &= ";;;"
                Else
                    stArquivoTXT &= ";;;;;"
                End If

                '------------------------------------------------------------
                'CONCEPÇÃO DO ARQUIVO DE ENVIO
                stArquivoTXT = CodificarText_Em_ISO88591(stArquivoTXT)
            Next 'table

            'GRAVAÇÃO DO ARQUIVO
            stream.Position = 0 ' RESETA A POSICAO, JA PARA O INICIO
            ' Moving to the start and setting the length removes any leftover content from an
            ' older file of the same name before the single write.
            stream.SetLength(stArquivoTXT.Length)
            stwriter.Write(stArquivoTXT)
            stwriter.Flush()
            stwriter.Close()
            stream.Close()

        Catch ex As Exception
            ' The stream is closed only if it was opened. The empty result tells the caller that
            ' no usable file was produced.
            If stream IsNot Nothing Then stream.Close()
            MsgBox("Erro: " & Err.Number & " - " & Err.Description, MsgBoxStyle.Critical, "Erro")
            nomeArq = ""
        End Try

        ' On success this is the full path built from PATH_EnviosLoteRps and the generated name.
        Return nomeArq

    End Function

End Class

End Namespace
