' Writes a fixed-width text file of RPS records: a type 1 header line, one type 2 line per note
' and a type 9 trailer with the count and total. Numeric fields are padded with zeros on the left,
' and text fields are padded with spaces on the right and cut with Left. FormataValor turns
' decimal text into digit strings. The whole content is built in memory, passed through
' Funcoes.CodificarText_Em_ISO88591 and written over the file in one step. The path is returned,
' or an empty string after an error message.
Imports System.IO
Imports System.Globalization
Imports ServiceNFSe.ClassesDeDados
Imports ServiceNFSe.ClassesDoSistema
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes
Imports Enumeradores

Namespace Integracoes
Public Class Columbia

    Public Shared Function GerarArquivo(lista As List(Of NotaDados)) As String

        ' vNOTAi 15 and vNOTAf 20 give a name of the form NFE<yyMMdd>_000015_000020.TXT.
        Dim NomeDoArquivo As String = "NFE" &
                                        Date.Now.ToString("yyMMdd") & "_" &
                                        Val(Funcoes.vNOTAi).ToString.PadLeft(6, "0") & "_" &
                                        Val(Funcoes.vNOTAf).ToString.PadLeft(6, "0").ToString & ".TXT"
        Dim path As String = Funcoes.PATH_EnviosLoteRps & NomeDoArquivo
        Dim arquivo As FileStream = Nothing
        Dim sw As StreamWriter = Nothing

        Dim conteudo As String = String.Empty
        Dim nota As NotaDados = Nothing

        Try
            ' The total is kept as text with two decimals and no separator, and is zero-padded to 15
            ' in the trailer.
            Dim vrServicos As String = FormataValor(lista.Sum(Function(soma) Convert.ToDecimal(soma.ValorServicos)).ToString("F2", Globalization.CultureInfo.InvariantCulture), 15)
            arquivo = New FileStream(path, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            sw = New StreamWriter(arquivo)

            nota = New NotaDados

            'REGISTRO 'HEADER'
            conteudo = "1"
            conteudo &= "001" 'COMP_VERSAO
            conteudo &= Funcoes.dadosEmpresa.IM.PadLeft(10, "0")
            conteudo &= Date.Now.ToString("yyyyMMdd")
            conteudo &= Funcoes.dadosEmpresa.CNPJ & vbNewLine

           

            'REGISTRO DE DADOS
            For i As Integer = 0 To lista.Count - 1
                nota = lista.Item(i)

                ' Each field's width comes from its padding. PadLeft never truncates, so a number
                ' that is too long widens its field and shifts the rest of the line.
                conteudo &= "2"
                conteudo &= "RPS  "
                conteudo &= nota.SerieRps.PadLeft(5, "0")
                conteudo &= nota.NumeroRps.PadLeft(12, "0")
                conteudo &= Convert.ToDateTime(nota.DataEmissao).ToString("yyyyMMdd")
                conteudo &= "T"
                conteudo &= FormataValor(nota.ValorServicos.ToString("F2", Globalization.CultureInfo.InvariantCulture), 15)
                conteudo &= FormataValor("0", 15)
                conteudo &= nota.ItemListaServico.PadLeft(5, "0")
                ' The rate is kept as a fraction: 0.05 becomes "5.00" percent, then "0500".
                conteudo &= FormataValor((nota.AliquotaISS * 100).ToString("F2", Globalization.CultureInfo.InvariantCulture), 4)
                conteudo &= If(nota.DeduzISS, "1", "2")
                ' The Cpf/Cnpj marker is removed and the digits are padded to 14, so an 11-digit
                ' CPF gets three leading zeros. ISENTO as municipal registration becomes twelve
                ' zeros.
                conteudo &= nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "").PadLeft(14, "0")
                conteudo &= nota.IdCNAE.PadLeft(8, "0")
                conteudo &= nota.ClienteInscricaoMunicipal.Replace("ISENTO", "").PadLeft(12, "0")
                conteudo &= Left(nota.ClienteRazao.PadRight(75, " "), 75)
                conteudo &= "Rua"
                conteudo &= Left(nota.ClienteEndereco.PadRight(50, " "), 50)
                ' When NaoEnviar is set, this 10-character field is sent blank.
                If Funcoes.dadosConfigurador.FormaEnvioNumeroEndereco <> FormaEnvioNumeroEndereco.NaoEnviar Then
                    conteudo &= Left(nota.ClienteEnderecoNumero.PadRight(10, " "), 10)
                Else
                    conteudo &= "".PadRight(10, " ")
                End If


                conteudo &= Left(nota.ClienteComplementoEndereco.PadRight(30, " "), 30)
                conteudo &= Left(nota.ClienteBairro.PadRight(30, " "), 30)
                conteudo &= Left(nota.ClienteCidade.PadRight(50, " "), 50)
                conteudo &= nota.ClienteEstado
                conteudo &= nota.ClienteCEP.PadLeft(8, "0")
                ' Only the first of several ;-separated e-mail addresses is sent.
                conteudo &= Left(nota.ClienteEmailNotaDigital.Split(";").First.PadRight(75, " "), 75)
                ' Line breaks inside the description become | so the record stays on one line,
                ' which then ends with CR LF.
                conteudo &= Left(nota.DiscriminacaoServico.Trim.Replace(vbCr, "|").Replace(vbLf, "|"), 1054) & vbCrLf

                
            Next

            'REGISTRO DE TRAILLER
            conteudo &= "9"
            ' The trailer count is three digits, and more than 999 notes widens it. It is followed
            ' by the total and a zero amount, each 15 digits.
            conteudo &= lista.Count.ToString.PadLeft(3, "0") 'qtd de registro
            conteudo &= vrServicos.PadLeft(15, "0")
            conteudo &= "0".PadLeft(15, "0")

            conteudo = Funcoes.CodificarText_Em_ISO88591(conteudo)

            ' OpenOrCreate keeps an existing file's bytes. The position is therefore reset and the
            ' length set to the content's character count, so a longer earlier file leaves no
            ' tail.
            arquivo.Position = 0
            arquivo.SetLength(conteudo.Length)
            sw.Write(conteudo)
            sw.Flush()
            sw.Close()
            arquivo.Close()
        Catch ex As Exception
            MsgBox(Funcoes.GetExceptionInfo(ex, "gerarArquivo"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        Finally
            ' On success both streams are already closed and closing them again has no effect; on
            ' error this releases the file.
            If sw IsNot Nothing Then sw.Close()
            If arquivo IsNot Nothing Then arquivo.Close()
        End Try
        Return path
    End Function

    ''' <summary>
    ''' Removes commas and dots, then pads with zeros on the left: "1234.50" becomes
    ''' "000000000123450" for width 15.
    ''' </summary>
    Private Shared Function FormataValor(valor As String, tamanho As Integer) As String
        Return valor.Replace(",", "").Replace(".", "").PadLeft(tamanho, "0")
    End Function

End Class
End Namespace
