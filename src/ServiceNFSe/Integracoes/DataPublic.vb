Imports System.Globalization
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Namespace Integracoes
''' <summary>
''' Fixed-width layout: one header record (type 1), then records 2 to 5 for each receipt, each
''' ending in CRLF. Widths count characters, and PadLeft/PadRight never cut, so a value longer than
''' its field shifts every later field.
''' </summary>
Public Class DataPublic
    Public Shared Function GerarArquivo(ByVal lista As List(Of NotaDados)) As String
        ' Same name pattern as the pipe-delimited file, with the separator added here.
        Dim arquivo = PATH_EnviosLoteRps & "\" & "NFE" & Date.Now.ToString("yyMMdd") & "_" & Val(vNOTAi).ToString().PadLeft(6, "0"c) & "_" & Val(vNOTAf).ToString().PadLeft(6, "0"c).ToString & ".TXT"
        Try
            Using fs As New System.IO.FileStream(arquivo, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
                Using sw = New System.IO.StreamWriter(fs)
                    Dim conteudoArquivo As String = String.Empty
                    AdicionaCabecalho(conteudoArquivo)

                    For Each nota As NotaDados In lista
                        AdicionaDetalheRps(conteudoArquivo, nota)
                        AdicionaDetalheTomadorServico(conteudoArquivo, nota)
                        AdicionaDetalheServico(conteudoArquivo, nota)
                        AdicionaDetalheDiscriminacaoServico(conteudoArquivo, nota)
                    Next

                    ' Rewind and cut so no bytes from an older, longer file remain.
                    fs.Position = 0
                    fs.SetLength(conteudoArquivo.Length)
                    sw.Write(conteudoArquivo)
                    sw.Flush()
                    sw.Close()
                    fs.Close()
                End Using
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, ex.TargetSite.Name), MsgBoxStyle.Critical, "Falha")
            Return String.Empty
        End Try
        Return arquivo
    End Function

    ''' <summary>
    ''' Header is 37 characters: 1 + 4 + 10 + 6 + 8 + 8.
    ''' </summary>
    Private Shared Sub AdicionaCabecalho(ByRef conteudoArquivo As String)
        conteudoArquivo += "1" ' Tipo: 1 char
        conteudoArquivo += "0004" 'Versao Layout: 4 char
        conteudoArquivo += dadosEmpresa.IM.Trim.PadLeft(10, CChar("0")) 'Inscricao municipal: 10 char
        ' A batch number "37" becomes 000037.
        conteudoArquivo += vNUMEROLOTE.PadLeft(6, CChar("0")) 'Numero de lote: 6 char
        conteudoArquivo += Date.Now.Date.ToString("ddMMyyyy") 'Data de geracao: 8 char
        conteudoArquivo += Date.Now.Date.ToString("ddMMyyyy") 'Data de transmissao: 8 char
        conteudoArquivo += vbCrLf
    End Sub

    ''' <summary>
    ''' RPS record is 26 characters, and the emission date is the day the file is built.
    ''' </summary>
    Private Shared Sub AdicionaDetalheRps(ByRef conteudoArquivo As String, nota As NotaDados)
        conteudoArquivo += "2" 'Tipo: 1 char
        conteudoArquivo += "RPS  " 'Tipo: 05 char
        conteudoArquivo += nota.NumeroRps.PadLeft(12, CChar("0")) 'Numero do RPS: 12 char
        conteudoArquivo += Date.Now.Date.ToString("ddMMyyyy") 'Data de emissao: 8 char
        conteudoArquivo += vbCrLf
    End Sub

    ''' <summary>
    ''' Record is 415 characters, or 405 when the address number is not sent.
    ''' </summary>
    Private Shared Sub AdicionaDetalheTomadorServico(ByRef conteudoArquivo As String, nota As NotaDados)
        conteudoArquivo += "3" 'Tipo: 1 char
        conteudoArquivo += nota.CnpjCpf.Replace("Cnpj", "").Replace("Cpf", "").PadRight(14, CChar(" ")) 'Cnpj/Cpf: 14 char
        conteudoArquivo += Left(removerCaracteresEspeciais(nota.ClienteRazao).PadRight(80, CChar(" ")), 80) 'Razao: 80 char
        ' An ISENTO registration becomes all zeros: 10 here and 20 for the state one.
        conteudoArquivo += nota.ClienteInscricaoMunicipal.Replace("ISENTO", "").PadLeft(10, CChar("0")) 'Inscricao municipal: 10 char
        conteudoArquivo += nota.ClienteInscricaoEstadual.Replace("ISENTO", "").PadLeft(20, CChar("0")) 'Inscricao estadual: 20 char
        conteudoArquivo += nota.ClienteEmailNotaDigital.PadRight(60, CChar(" ")) 'Email: 60 char
        conteudoArquivo += nota.ClienteTelefone.PadRight(15, CChar(" ")) 'Telefone: 15 char
        conteudoArquivo += Left(nota.ClienteEndereco.PadRight(60, CChar(" ")), 60) 'Endereco: 60 char
        ' With NaoEnviar the 10-character number field is sent blank.
        If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
            conteudoArquivo += nota.ClienteEnderecoNumero.PadRight(10, CChar(" ")) 'Numero: 10 char
        Else
            conteudoArquivo += "".PadRight(10, CChar(" ")) 'Numero: 10 char
        End If
        conteudoArquivo += Left(nota.ClienteComplementoEndereco.PadRight(45, CChar(" ")), 45) 'Complemento: 45 char
        conteudoArquivo += Left(nota.ClienteBairro.PadRight(50, CChar(" ")), 50) 'Bairro: 50 char
        conteudoArquivo += Left(nota.ClienteCidade.PadRight(40, CChar(" ")), 40) 'Cidade: 40 char
        ' Added as is, so it must be exactly two characters.
        conteudoArquivo += nota.ClienteEstado 'UF: 02 char
        conteudoArquivo += Left(nota.ClienteCEP.PadLeft(8, CChar("0")), 8) 'Cep: 8 char
        conteudoArquivo += vbCrLf
    End Sub

    ''' <summary>
    ''' Record is 133 characters; values carry two implied decimals.
    ''' </summary>
    Private Shared Sub AdicionaDetalheServico(ByRef conteudoArquivo As String, nota As NotaDados)
        conteudoArquivo += "4" 'Tipo: 1 char
        conteudoArquivo += Left(nota.CodigoTributacaoMunicipio.PadLeft(7, CChar("0")), 7) 'Codigo tributacao municipal: 7 char
        conteudoArquivo += nota.ClienteEstado 'UF: 2 char
        ' A blank or whitespace-only incidence code falls back to IbgeClienteDadosGerais.
        conteudoArquivo += Left((If(Not String.IsNullOrWhiteSpace(nota.IbgeIncidenciaIss), nota.IbgeIncidenciaIss, nota.IbgeClienteDadosGerais)).ToString.PadLeft(7, CChar("0")), 7) 'Codigo IBGE municipio: 7 char
        ' R when DeduzISS is set, A otherwise.
        conteudoArquivo += If(nota.DeduzISS, "R", "A") 'Tributavel:  1 char NOTA 28/09 09:35
        conteudoArquivo += dadosConfigurador.RegimeTributacao 'Regime tributario: 1 char 
        conteudoArquivo += FormataValor(nota.ValorLiquido.ToString("F2", CultureInfo.InvariantCulture), 11) 'Valor servicos: 11 char
        conteudoArquivo += FormataValor("0.00", 11) 'Valor deducao: 11 char
        conteudoArquivo += FormataValor(nota.BaseISS.ToString("F2", CultureInfo.InvariantCulture), 11) 'Base de calculo: 11 char
        ' The rate is a fraction, so 0.05 gives 5 and is sent as 0500; 2.5% is sent as 0250.
        conteudoArquivo += FormataValor((nota.AliquotaISS * 100).ToString, 4) 'Aliquota: 4 char
        conteudoArquivo += FormataValor(nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture), 11) 'Valor ISS : 11 char
        conteudoArquivo += FormataValor(nota.ValorCOFINS.ToString("F2", CultureInfo.InvariantCulture), 11) 'Valor COFINS: 11 char
        conteudoArquivo += FormataValor(nota.ValorCSLL.ToString("F2", CultureInfo.InvariantCulture), 11) 'Valor CSLL: 11 char
        conteudoArquivo += FormataValor(nota.ValorINSS.ToString("F2", CultureInfo.InvariantCulture), 11) 'Valor INSS: 11 char
        conteudoArquivo += FormataValor(nota.ValorIR.ToString("F2", CultureInfo.InvariantCulture), 11) 'Valor IR: 11 char
        conteudoArquivo += FormataValor(nota.ValorPIS.ToString("F2", CultureInfo.InvariantCulture), 11) 'Valor PIS: 11 char
        conteudoArquivo += FormataValor("0.00", 11) 'Valor outras reten: 11 char
        conteudoArquivo += vbCrLf
    End Sub

    ''' <summary>
    ''' With SeparaServicos each item becomes its own 80-character line, and only the first line
    ''' carries the 5. An Operacao containing none of OS, FatLote or FatAvulso leaves the record as
    ''' just 5.
    ''' </summary>
    Private Shared Sub AdicionaDetalheDiscriminacaoServico(ByRef conteudoArquivo As String, nota As NotaDados)
        conteudoArquivo += "5" 'Tipo: 1 char
        If dadosConfigurador.SeparaServicos Then
            If nota.Operacao.Contains("OS") Then
                conteudoArquivo += String.Join(vbCrLf, nota.ListaItensOS.Select(Function(x) Left(x.Descricao.PadRight(80, CChar(" ")), 80)))
            ElseIf nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso") Then
                conteudoArquivo += String.Join(vbCrLf, nota.ListaItensServicosAdicionais.Select(Function(x) Left(x.Descricao.PadRight(80, CChar(" ")), 80)))
            End If
        Else
            conteudoArquivo += Left(nota.DiscriminacaoServico.PadRight(80, CChar(" ")), 80) 'Discriminacao: 80 char
        End If
        conteudoArquivo += vbCrLf
    End Sub

    ''' <summary>
    ''' 1234.5 gives "1234.50", then 1234.50, then 00000123450. The text is read in dot form with
    ''' the invariant culture, whatever the current culture.
    ''' </summary>
    Private Shared Function FormataValor(ByVal valor As String, tamanhoCampo As UInt32) As String
        Return Decimal.Parse(valor.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture).ToString("F2", CultureInfo.InvariantCulture).Replace(".", "").PadLeft(CInt(tamanhoCampo), CChar("0"))
    End Function
End Class
End Namespace
