' Builds a fixed-width text batch of service invoices in the SIGISSWEB layout and writes it to the
' batch sending folder. GerarXml derives the file name from shared batch, note-range, series and
' company values in Funcoes, then hands the list to MontarTxt. MontarTxt writes a header line, a
' type-1 company record, one type-2 record per note and a closing type-9 count record.
' retornaNomeCnpjPrefeitura supplies the municipality fields for the header. On any failure the
' shared SQL transaction is ended, a message box is shown, and GerarXml returns an empty string
' instead of the path.
Imports ServiceNFSe.Util

Namespace Integracoes
Public Class SigIssWeb
    Public Shared Function GerarXml(ByVal listaNotas As List(Of Models.NotaDados)) As String
        ' Val turns each number into plain digits; the note range is zero-padded to ten. For
        ' example, batch 5, notes 12 to 15, series A, company 3 outside production gives
        ' EnviarLoteRps5_Ri0000000012_Rf0000000015_A_E3_H.txt.
        Dim nomeArq As String = "EnviarLoteRps" & Val(Funcoes.vNUMEROLOTE).ToString & "_Ri" & Val(Funcoes.vNOTAi).ToString.PadLeft(10, "0"c) & "_Rf" & Val(Funcoes.vNOTAf).ToString.PadLeft(10, "0"c) & "_" & Funcoes.vSERIE & "_E" & Val(Funcoes.vCODEMPRESA).ToString & If(Funcoes.dadosConfigurador.AmbienteProducao, ".txt", "_H.txt")
        Dim pathFec As String = Funcoes.PATH_EnviosLoteRps & nomeArq
        Try
            If IO.File.Exists(pathFec) Then IO.File.Delete(pathFec)

            ' MontarTxt shows its own message before returning False, so only the empty return is
            ' needed here; callers treat an empty result as failure.
            If Not MontarTxt(listaNotas, pathFec) Then
                Return String.Empty
            End If
        Catch ex As Exception
            ' Clearing the path makes the exception case also return an empty string.
            pathFec = String.Empty
            Funcoes.finalizarSqlTransaction()
            MsgBox(Funcoes.GetExceptionInfo(ex, "GerarXml"), MsgBoxStyle.Critical, "Erro")
        End Try

        Return pathFec
    End Function

    Private Shared Function MontarTxt(ByVal listaNotas As List(Of Models.NotaDados), path As String) As Boolean
        Try
            Dim cabecalho As String = String.Empty
            'INDICADOR D AMBIENTE
            cabecalho = If(Funcoes.dadosConfigurador.AmbienteProducao, "0", "X")
            cabecalho &= "SIGISSWEB "
            ' Only a known city returns data. For any other city the 48 name and 14 CNPJ positions
            ' are not written, so the rest of the header starts 62 positions earlier.
            Dim dadosPrefeitura = retornaNomeCnpjPrefeitura(Funcoes.dadosEmpresa.Cidade)
            If dadosPrefeitura IsNot Nothing Then
                ' The map holds one pair: Key is the CNPJ and Value is the municipality name.
                Dim firstDado = dadosPrefeitura.FirstOrDefault
                cabecalho &= Funcoes.FormatarTexto(firstDado.Value, 48, " ", True) 'NOME DO MUNICIPIO
                cabecalho &= Funcoes.FormatarTexto(firstDado.Key, 14, " ", True) 'CNPJ DO MUNICIPIO
            End If
            ' The date goes in twice: first as day, month and year (8 characters), then as month
            ' and year (6 characters).
            cabecalho &= Now.ToString("ddMMyyyy")
            cabecalho &= Now.ToString("MMyyyy")
            cabecalho &= "Service NFSE   "
            cabecalho &= "20"
            ' PadLeft yields 43 spaces followed by 0, a 44-character tail.
            cabecalho &= "0".PadLeft(44, Chr(32))
            'REGISTRO 01
            Dim registro1 As String = String.Empty
            registro1 = "1"
            registro1 &= Funcoes.FormatarTexto(Funcoes.dadosEmpresa.CNPJ, 14, " ", True)
            ' Gives 84 spaces then the digit 1.
            registro1 &= "1".PadLeft(85, Chr(32))


            'REGISTRO 02
            Dim registro2 As String = String.Empty
            For Each item In listaNotas
                registro2 &= "2"
                registro2 &= Funcoes.FormatarTexto(item.SerieRps, 3, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.NumeroRps, 10, " ", True)
                ' The code is rewritten on the caller's own objects. For example, 102 becomes 1.02
                ' and 0102 becomes 01.02.
                If item.ItemListaServico.Length = 3 Then 'Modelo de gravação: 01.02
                    item.ItemListaServico = Left(item.ItemListaServico, 1) & "." & Right(item.ItemListaServico, 2)
                Else
                    item.ItemListaServico = Left(item.ItemListaServico, 2) & "." & Right(item.ItemListaServico, 2)
                End If
                registro2 &= Funcoes.FormatarTexto(item.ItemListaServico, 6, " ", True)
                registro2 &= CDate(item.DataEmissao).ToString("ddMMyyyy")
                registro2 &= "N"

                ' Upper-casing lets a lowercase marker match. Text containing CPF is sent as type
                ' F with the marker removed; anything else is type J with CNPJ removed. For
                ' example, cpf12345678901 gives F and 12345678901.
                item.CnpjCpf = item.CnpjCpf.ToUpper
                If item.CnpjCpf.Contains("CPF") Then
                    registro2 &= "F "
                    item.CnpjCpf = item.CnpjCpf.Replace("CPF", String.Empty)
                Else
                    registro2 &= "J "
                    item.CnpjCpf = item.CnpjCpf.Replace("CNPJ", String.Empty)
                End If

                registro2 &= Funcoes.FormatarTexto(item.CnpjCpf, 14, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.ClienteRazao, 100, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.ClienteInscricaoMunicipal, 15, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.ClienteInscricaoEstadual, 15, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.Endereco, 60, " ", True)
                ' When the number is not sent, the field is filled with 10 spaces so later fields
                ' keep their positions.
                If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    registro2 &= Funcoes.FormatarTexto(item.EnderecoNumero, 10, " ", True)
                Else
                    registro2 &= Space(10)
                End If
                registro2 &= Funcoes.FormatarTexto(item.ComplementoEndereco, 40, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.Cep, 8, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.Bairro, 100, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.Cidade, 100, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.Estado, 2, " ", True)
                registro2 &= Funcoes.FormatarTexto("Brasil", 50, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.ClienteTelefone, 30, " ", True)
                registro2 &= Funcoes.FormatarTexto(item.ClienteEmailNotaDigital, 120, " ", True)
                ' The services value fills both the first and the third 14-wide amount, with a
                ' fixed zero between them.
                registro2 &= Funcoes.formatarValor(item.ValorServicos, 14, 2)
                registro2 &= Funcoes.formatarValor(0, 14, 2)
                registro2 &= Funcoes.formatarValor(item.ValorServicos, 14, 2)
                ' Rates are multiplied by 100 before formatting, so 0.05 is passed as 5 with width
                ' 5 and 2 decimals. The PIS, COFINS, CSLL, IR and INSS rates below follow the same
                ' pattern.
                registro2 &= Funcoes.formatarValor(item.AliquotaISS * 100, 5, 2)
                registro2 &= Funcoes.formatarValor(item.ValorISS, 14, 2)
                registro2 &= Funcoes.formatarValor(item.BasePIS, 14, 2)
                registro2 &= Funcoes.formatarValor(item.AliquotaPIS * 100, 5, 2)
                registro2 &= Funcoes.formatarValor(item.ValorPIS, 14, 2)
                registro2 &= Funcoes.formatarValor(item.BaseCOFINS, 14, 2)
                registro2 &= Funcoes.formatarValor(item.AliquotaCOFINS * 100, 5, 2)
                registro2 &= Funcoes.formatarValor(item.ValorCOFINS, 14, 2)
                registro2 &= Funcoes.formatarValor(item.BaseCSLL, 14, 2)
                registro2 &= Funcoes.formatarValor(item.AliquotaCSLL * 100, 5, 2)
                registro2 &= Funcoes.formatarValor(item.ValorCSLL, 14, 2)
                registro2 &= Funcoes.formatarValor(item.BaseIR, 14, 2)
                registro2 &= Funcoes.formatarValor(item.AliquotaIRRF * 100, 5, 2)
                registro2 &= Funcoes.formatarValor(item.ValorIR, 14, 2)
                registro2 &= Funcoes.formatarValor(item.BaseINSS, 14, 2)
                registro2 &= Funcoes.formatarValor(item.AliquotaINSS * 100, 5, 2)
                registro2 &= Funcoes.formatarValor(item.ValorINSS, 14, 2)
                ' Regime and nature of operation are appended without a width, so their length
                ' decides where every later field starts.
                registro2 &= Funcoes.dadosConfigurador.RegimeTributacao 'REGIME DE TRIBUTACAO
                registro2 &= item.ClienteNaturezaOperacao 'NATUREZA DA OPERACAO
                registro2 &= "N"
                registro2 &= Funcoes.FormatarTexto(item.FormaPgto, 40, " ", True) 'CONDICAO DE PAGAMENTO
                registro2 &= "2" 'Não gerar desdobramento
                registro2 &= Funcoes.FormatarTexto(item.DiscriminacaoServico, 2000, " ", True)
                ' Each type-2 record already ends in a line break, which is why none is added
                ' after registro2 when the file is assembled.
                registro2 &= vbNewLine
            Next

            'REGISTRO 09
            Dim registro9 As String = String.Empty
            registro9 = "9"
            ' The count is the number of notes in the list, so an empty list yields no type-2
            ' lines and a count of 0.
            registro9 &= Funcoes.FormatarTexto(CStr(listaNotas.Count), 6, " ", True)

            Dim conteudoArquivo As String = String.Empty
            conteudoArquivo = cabecalho & vbNewLine
            conteudoArquivo &= registro1 & vbNewLine
            conteudoArquivo &= registro2
            ' The type-9 record has no trailing line break, so the file ends right after it.
            conteudoArquivo &= registro9

            IO.File.WriteAllText(path, conteudoArquivo)
        Catch ex As Exception
            ' Failure is reported with an information-style message and False, leaving GerarXml to
            ' return an empty path.
            Funcoes.finalizarSqlTransaction()
            MsgBox(Funcoes.GetExceptionInfo(ex, "MontarTxt"), MsgBoxStyle.Information, "Problema")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The choice is made on the company's city. SUMARE yields a one-entry map from CNPJ to name;
    ''' every other city returns Nothing, which MontarTxt checks before using the map.
    ''' </summary>
    Private Shared Function retornaNomeCnpjPrefeitura(cidade As String) As Dictionary(Of String, String)
        'CNPJ / NOME
        Select Case Funcoes.dadosEmpresa.Cidade
            Case "SUMARE"
                Return New Dictionary(Of String, String) From {
                    {"45787660000100", "Prefeitura do Município de Sumaré"}
                }
            Case Else
                Return Nothing
        End Select
    End Function

End Class
End Namespace
