' Builds two semicolon-delimited, fixed-width text files from a list of notes and writes them to
' the batch folder: an "RC" file with one line per note carrying taxes, withholding codes and
' observations, and an "RD" file with one line per note carrying service details. Both file names
' are the company CNPJ with a prefix, and any existing file of that name is deleted first. The RC
' file is written and closed before the RD file is opened, and the same stream variables are
' reused for both. The function returns the RD path, or an empty string after an error has been
' shown in a message box.
Namespace Integracoes
Public Class Gefisco

    Public Shared Function GerarArquivo(ByVal lista As List(Of ServiceNFSe.Models.NotaDados)) As String
        Dim pathFinal As String = ""
        Dim path As String = ""
        Dim ArquivoSalvar As String = ""
        Dim DadosSalvar As String = ""
        ArquivoSalvar = "RC" & ServiceNFSe.Util.Funcoes.dadosEmpresa.CNPJ & ".txt"
        path = ServiceNFSe.Util.Funcoes.PATH_EnviosLoteRps & ArquivoSalvar
        ' Deleting first means the OpenOrCreate stream below always starts from an empty file, so
        ' nothing from an earlier run remains.
        If System.IO.File.Exists(path) Then
            System.IO.File.Delete(path)
        End If
        Dim fs As System.IO.FileStream = Nothing
        Dim sw As System.IO.StreamWriter = Nothing
        Dim LinhaAtual As String = ""
        Dim nota As ServiceNFSe.Models.NotaDados = Nothing
        Try
            fs = New System.IO.FileStream(path, System.IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
            sw = New System.IO.StreamWriter(fs)
            nota = New ServiceNFSe.Models.NotaDados
            Dim vSomaValor = CStr(lista.Sum(Function(soma) CDec(soma.ValorServicos)))
            Dim vSomaISS = CStr(lista.Sum(Function(soma) CDec(soma.ValorISS)))
            Dim vSomaBC = CStr(lista.Sum(Function(soma) CDec(soma.BaseISS)))
            For i As Integer = 0 To lista.Count - 1
                nota = lista(i)

                ' Withholding is only treated as deducted when the company's ISS type is "T" and
                ' the note itself deducts ISS.
                Dim DeduzISS As Boolean = If(ServiceNFSe.Util.Funcoes.dadosEmpresa.TipoISS = "T" And nota.DeduzISS = True, True, False)
                LinhaAtual &= ServiceNFSe.Util.Funcoes.dadosEmpresa.CNPJ.PadRight(20, " ") & ";"
                LinhaAtual &= nota.NumeroRps.PadLeft(8, "0") & ";"
                LinhaAtual &= "NE" & ";" 'Tipo RPS
                LinhaAtual &= Format(DateTime.Now, "dd/MM/yyyy") & ";"

                LinhaAtual &= "N" & ";" 'DOC DEDUCAO
                LinhaAtual &= "N" & ";" 'SERVICO PRESTADO POR TERCEIRO
                ' The branches are tested in order and the first match wins. A deducted note taxed
                ' in another municipality gets "P", and one taxed in the company's own
                ' municipality gets "T". Only after those does Simples Nacional ("S") apply, and
                ' then the client's operation nature.
                If DeduzISS = True And Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss) And nota.IbgeIncidenciaIss <> ServiceNFSe.Util.Funcoes.dadosEmpresa.IBGE Then
                    LinhaAtual &= "P" & ";" 'RETENCAO
                ElseIf DeduzISS = True And nota.IbgeIncidenciaIss = ServiceNFSe.Util.Funcoes.dadosEmpresa.IBGE Then
                    LinhaAtual &= "T" & ";" 'TOMADO
                ElseIf ServiceNFSe.Util.Funcoes.dadosEmpresa.OptanteSimples = True Then
                    LinhaAtual &= "S" & ";" 'SIMPLES NACIONAL
                ElseIf nota.DeduzISS = True And nota.ClienteNaturezaOperacao = "1" Then 'Retido
                    LinhaAtual &= "R" & ";"
                ElseIf nota.DeduzISS = False And nota.ClienteNaturezaOperacao = "2" Then 'Diferente Retido
                    LinhaAtual &= "P" & ";" 'RETENCAO
                Else
                    LinhaAtual &= "N" & ";" 'NORMAL
                End If

                ' Money fields are written as cents without a separator. For example, 1234.5 gives
                ' "1234.50", then "123450", then "0000123450". PadLeft never truncates, so values
                ' longer than ten digits widen the field.
                LinhaAtual &= nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).
                    Replace(",", "").Replace(".", "").PadLeft(10, "0") & ";"
                LinhaAtual &= nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).
                    Replace(",", "").Replace(".", "").PadLeft(10, "0") & ";"
                LinhaAtual &= nota.BaseISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).
                    Replace(",", "").Replace(".", "").PadLeft(10, "0") & ";"
                ' The accountant CPF is looked up again for every note, using the company code
                ' converted with Val.
                LinhaAtual &= (ServiceNFSe.Util.Funcoes.LimpaCaracteres(ServiceNFSe.Util.Funcoes.pesquisa("ContadorCPF", "Empresas", "CodEmpresa=" & Val(ServiceNFSe.Util.Funcoes.vCODEMPRESA))).ToString).PadRight(20, " ") & ";"
                ' Removes the "Cpf" and "Cnpj" tokens so that only the document number remains
                ' before padding.
                LinhaAtual &= nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").PadRight(20, " ") & ";"
                LinhaAtual &= Left(nota.ClienteRazao, 60).PadRight(60, " ") & ";"
                ' Falls back to the client's city when no ISS municipality is set. "/BRASIL" is
                ' added before the 70-character cut, so a long name loses the suffix.
                LinhaAtual &= Left(If(String.IsNullOrWhiteSpace(nota.MunicipioIss) = False, nota.MunicipioIss, nota.Cidade) & "/BRASIL", 70).PadRight(70, " ") & ";"
                LinhaAtual &= Left(nota.ClienteEmailNotaDigital, 50).PadRight(50, " ") & ";"
                ' Every line repeats the total number of notes. For example, 3 gives "03", while
                ' 120 stays "120" because padding does not truncate.
                LinhaAtual &= lista.Count.ToString.PadLeft(2, "0") & ";"
                ' For example, a rate of 1.5 gives "1.5000", then "15000", then "00015000".
                LinhaAtual &= nota.AliquotaIRRF.ToString("F4", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(8, "0") & ";"
                LinhaAtual &= nota.ValorIR.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(10, "0") & ";"
                ' When the tax is not deducted, the If yields 0, so the field becomes
                ' "0000000000".
                LinhaAtual &= If(nota.DeduzPIS = True, nota.ValorPIS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), 0).ToString.Replace(".", "").PadLeft(10, "0") & ";"
                LinhaAtual &= If(nota.DeduzCOFINS = True, nota.ValorCOFINS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), 0).ToString.Replace(".", "").PadLeft(10, "0") & ";"
                LinhaAtual &= If(nota.DeduzINSS = True, nota.ValorINSS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), 0).ToString.Replace(".", "").PadLeft(10, "0") & ";"
                LinhaAtual &= If(nota.DeduzCSLL = True, nota.ValorCSLL.ToString("F2", System.Globalization.CultureInfo.InvariantCulture), 0).ToString.Replace(".", "").PadLeft(10, "0") & ";"

                ' The observation text is padded or cut to exactly 600 characters so that the six
                ' 100-character slices below never run past its end. This also overwrites the
                ' note's own field.
                nota.ObservacoesServico = (Left(nota.ObservacoesServico.PadRight(600, " "), 600))
                LinhaAtual &= nota.ObservacoesServico.Substring(0, 100) & ";"
                LinhaAtual &= nota.ObservacoesServico.Substring(100, 100) & ";"
                LinhaAtual &= nota.ObservacoesServico.Substring(200, 100) & ";"
                LinhaAtual &= nota.ObservacoesServico.Substring(300, 100) & ";"
                LinhaAtual &= nota.ObservacoesServico.Substring(400, 100) & ";"
                LinhaAtual &= nota.ObservacoesServico.Substring(500, 100) & ";"
                LinhaAtual &= nota.Estado & ";" 'UF
                LinhaAtual &= Space(1) & ";" 'FORMA TRIBUTACAO
                ' Each note ends its line with vbNewLine, so the whole file is built in memory and
                ' written in one call.
                LinhaAtual &= vbNewLine
            Next

            ' Resets the stream to the start and sizes it to the text length before the single
            ' write. The writer then flushes and closes, and this must happen before the second
            ' file reuses these variables.
            fs.Position = 0
            fs.SetLength(LinhaAtual.Length)
            sw.Write(LinhaAtual)
            sw.Flush()
            sw.Close()
            fs.Close()

            ' The RD file follows the same delete-then-create steps, and its path is the value the
            ' function returns.
            DadosSalvar = "RD" & ServiceNFSe.Util.Funcoes.dadosEmpresa.CNPJ & ".txt"
            pathFinal = ServiceNFSe.Util.Funcoes.PATH_EnviosLoteRps & DadosSalvar
            If System.IO.File.Exists(pathFinal) Then
                System.IO.File.Delete(pathFinal)
            End If
            fs = New System.IO.FileStream(pathFinal, System.IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
            sw = New System.IO.StreamWriter(fs)

            LinhaAtual = String.Empty
            For i As Integer = 0 To lista.Count - 1
                nota = lista(i)
                LinhaAtual &= ServiceNFSe.Util.Funcoes.dadosEmpresa.CNPJ.PadRight(20, " ") & ";" 'Celula A
                LinhaAtual &= nota.NumeroRps.PadLeft(8, "0") & ";" 'Celula B
                LinhaAtual &= "NE" & ";" 'Tipo RPS
                ' Unlike the RC file, which stamps today's date, this line uses the note's own
                ' issue date and requires it to convert with CDate.
                LinhaAtual &= Format(CDate(nota.DataEmissao), "dd/MM/yyyy") & ";" 'Celula D
                LinhaAtual &= "01" & ";" 'Celula E ' Serviço executado dentro do munícipio
                LinhaAtual &= nota.ItemListaServico.PadLeft(6, "0") & ";" 'Celula F
                LinhaAtual &= nota.CodigoTributacaoMunicipio.PadLeft(9, "0") & ";" 'Celula G
                LinhaAtual &= nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(10, "0") & ";" 'Celula H
                LinhaAtual &= Left(nota.DiscriminacaoServico, 50).PadRight(50, " ") & ";" 'Celula I
                ' The ISS rate keeps four decimals in six digits. For example, 2 gives "2.0000",
                ' then "20000", then "020000".
                LinhaAtual &= nota.AliquotaISS.ToString("F4", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(6, "0") & ";" 'Celula J
                LinhaAtual &= nota.ValorISS.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(10, "0") & ";" 'Celula K
                ' The service value is written a second time as the last column.
                LinhaAtual &= nota.ValorServicos.ToString("F2", System.Globalization.CultureInfo.InvariantCulture).Replace(".", "").PadLeft(10, "0") & ";" 'Celula L

                LinhaAtual &= vbNewLine
            Next

            fs.Position = 0
            fs.SetLength(LinhaAtual.Length)
            sw.Write(LinhaAtual)
            sw.Flush()
            sw.Close()
            fs.Close()
        Catch ex As Exception
            If sw IsNot Nothing Then sw.Dispose()
            If fs IsNot Nothing Then fs.Dispose()
            MsgBox(ServiceNFSe.Util.Funcoes.GetExceptionInfo(ex, "gerarArquivo"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        End Try
        Return pathFinal
    End Function
End Class
End Namespace
