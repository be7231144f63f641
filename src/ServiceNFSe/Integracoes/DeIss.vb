' Writes a batch of service notes to a pipe-delimited text file with one CRLF-ended record per
' note, and returns the file's path, or an empty string on failure. GerarArquivo builds all the
' content in memory. FormataValor gives the values comma decimals, and TransformaSigla and
' RemoveTipoLogradouro split the street address into a type code and the rest, both using the
' shared ListaTiposLogradouros table. CodificarText then reduces the text to ASCII before it
' replaces any earlier content of the file.
Imports System.Globalization
Imports System.Text
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Namespace Integracoes
Public Class DeIss
    ''' <summary>
    ''' Keys are the street-type codes written to the file; values are the upper-case, accent-free
    ''' full names looked for, followed by a space, at the start of an address.
    ''' </summary>
    Private Shared ReadOnly ListaTiposLogradouros As New Dictionary(Of String, String)() From {
     {"A", "AREA"},
     {"AC", "ACESSO"},
     {"AD", "ADRO"},
     {"AE", "AREA ESPECIAL"},
     {"AL", "ALAMEDA"},
     {"AT", "ALTO"},
     {"AV", "AVENIDA"},
     {"BC", "BECO"},
     {"BL", "BLOCO"},
     {"BX", "BAIXA"},
     {"C", "CAIS"},
     {"CA", "CAMINHO"},
     {"CH", "CHACARA"},
     {"CJ", "CONJUNTO"},
     {"DT", "DISTRITO"},
     {"EQ", "ENTRE QUADRA"},
     {"ET", "ESTRADA"},
     {"E", "EIXO"},
     {"IA", "ILHA"},
     {"JD", "JARDIM"},
     {"LD", "LADEIRA"},
     {"LG", "LAGO"},
     {"PC", "PRACA"},
     {"PR", "PRAIA"},
     {"Q", "QUADRA"},
     {"R", "RUA"},
     {"RD", "RODOVIA"},
     {"ST", "SETOR"},
     {"TR", "TRECHO"},
     {"TV", "TRAVESSA"},
     {"VD", "VIADUTO"},
     {"VI", "VIA"},
     {"VL", "VILA"}
    }

    Public Shared Function GerarArquivo(ByVal lista As List(Of NotaDados)) As String
        ' Val turns the first and last note numbers into numbers padded to six digits, so
        ' non-numeric text becomes 000000; the folder path is joined to the name with no separator
        ' added.
        Dim arquivo = "NFE" & Date.Now.ToString("yyMMdd") & "_" & Val(vNOTAi).ToString().PadLeft(6, "0"c) & "_" & Val(vNOTAf).ToString().PadLeft(6, "0"c).ToString & ".TXT"
        Dim caminho = PATH_EnviosLoteRps & arquivo
        Dim fs As System.IO.FileStream = Nothing
        Dim sw As System.IO.StreamWriter = Nothing
        Dim conteudoArquivo As String = String.Empty
        Dim nota As NotaDados = Nothing
        Try
            fs = New System.IO.FileStream(caminho, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
            sw = New System.IO.StreamWriter(fs)
            Dim indice = 0
            ' Records are numbered from 1 in list order; an empty list yields an empty file whose
            ' path is still returned.
            For indice = 0 To lista.Count - 1 Step 1
                nota = lista(indice)
                conteudoArquivo += (indice + 1) & "|"
                conteudoArquivo += dadosEmpresa.CNPJ & "|"
                conteudoArquivo += dadosEmpresa.IM & "|"
                conteudoArquivo += nota.NumeroRps & "|"
                conteudoArquivo += Convert.ToDateTime(nota.DataEmissao).ToString("yyyyMMdd") & "|"
                conteudoArquivo += Convert.ToDateTime(nota.DataEmissao).ToString("yyyyMM") & "|"
                conteudoArquivo += nota.ItemListaServico & "|"
                ' Values go out with two decimals and a comma, e.g. 1500 gives 1500.00 and then
                ' 1500,00.
                conteudoArquivo += FormataValor(nota.ValorServicos.ToString("F2", CultureInfo.InvariantCulture)) & "|"
                conteudoArquivo += "0,00|"
                conteudoArquivo += nota.ClienteNaturezaOperacao & "|"
                conteudoArquivo += "|" 'NOTA 25/06 Numero cod RPS
                ' An empty incidence or provision IBGE code falls back to the note's own IBGE
                ' code.
                conteudoArquivo += If(String.IsNullOrEmpty(nota.IbgeIncidenciaIss), nota.IbgeNotaFiscal, nota.IbgeIncidenciaIss) & "|"
                conteudoArquivo += If(String.IsNullOrEmpty(nota.IbgePrestacaoServico), nota.IbgeNotaFiscal, nota.IbgePrestacaoServico) & "|"
                conteudoArquivo += "|" 'NOTA 25/06 Redutor
                conteudoArquivo += If(dadosEmpresa.OptanteSimples, "1", "2") & "|" 'indicador MEI
                conteudoArquivo += If(dadosConfigurador.IncentivoCulturalFiscal, "1", "2") & "|" 'indicador incentivo cultural
                conteudoArquivo += If(nota.DeduzISS, "1", "2") & "|" 'indicador ISS
                ' The tax regime is sent only when OptanteSimples equals "1"; otherwise the field
                ' is empty.
                conteudoArquivo += If(dadosEmpresa.OptanteSimples = "1", dadosConfigurador.RegimeTributacao, "") & "|"
                ' Each federal retention is sent only when its Deduz flag is set; otherwise it
                ' goes out as 0,00.
                conteudoArquivo += FormataValor((If(nota.DeduzINSS, nota.ValorINSS, 0)).ToString("F2", CultureInfo.InvariantCulture)) & "|"
                conteudoArquivo += FormataValor((If(nota.DeduzIR, nota.ValorIR, 0)).ToString("F2", CultureInfo.InvariantCulture)) & "|"
                conteudoArquivo += FormataValor((If(nota.DeduzCSLL, nota.ValorCSLL, 0)).ToString("F2", CultureInfo.InvariantCulture)) & "|"
                conteudoArquivo += FormataValor((If(nota.DeduzCOFINS, nota.ValorCOFINS, 0)).ToString("F2", CultureInfo.InvariantCulture)) & "|"
                conteudoArquivo += FormataValor((If(nota.DeduzPIS, nota.ValorPIS, 0)).ToString("F2", CultureInfo.InvariantCulture)) & "|"
                conteudoArquivo += FormataValor(nota.ValorISS.ToString("F2", CultureInfo.InvariantCulture)) & "|"
                conteudoArquivo += FormataValor(nota.ValorOutrasRetencoes.ToString("F2", CultureInfo.InvariantCulture)) & "|"
                ' The rate is scaled by 100 and keeps ten decimals, so 0.05 gives 5.0000000000 and
                ' then 5,0000000000.
                conteudoArquivo += FormataValor((nota.AliquotaISS * 100).ToString("F10", CultureInfo.InvariantCulture)) & "|"
                conteudoArquivo += "|" 'NOTA 25/06 Valor das deduções
                ' A line break inside the text would end the record, so each CR and each LF
                ' becomes a pipe. The 2000-character cut applies after that. In the observations
                ' each becomes a space, so the record keeps its fields.
                conteudoArquivo += Left(nota.DiscriminacaoServico.Trim().Replace(Chr(13), "|").Replace(Chr(10), "|"), 2000) & "|"
                conteudoArquivo += Left(nota.ObservacoesServico.Replace(Chr(13), " ").Replace(Chr(10), " "), 254) & "|"
                ' Removing the labels keeps the rest of the document value; ISENTO in the
                ' municipal registration becomes an empty field.
                conteudoArquivo += nota.CnpjCpf.Replace("Cpf", "").Replace("Cnpj", "") & "|"
                conteudoArquivo += nota.ClienteInscricaoMunicipal.Replace("ISENTO", "") & "|"
                conteudoArquivo += nota.ClienteRazao & "|"
                ' For "Avenida Brasil", TransformaSigla gives AV and RemoveTipoLogradouro gives
                ' BRASIL, both working on upper-case, accent-free text.
                conteudoArquivo += TransformaSigla(nota.Endereco) & "|"
                conteudoArquivo += RemoveTipoLogradouro(nota.Endereco) & "|"
                conteudoArquivo += nota.EnderecoNumero & "|"
                conteudoArquivo += nota.ComplementoEndereco & "|"
                conteudoArquivo += "BR|"
                conteudoArquivo += nota.Bairro & "|"
                conteudoArquivo += nota.IbgeNotaFiscal & "|"
                conteudoArquivo += nota.Estado & "|"
                conteudoArquivo += "|" 'NOTA 25/06 contato nome
                conteudoArquivo += nota.Cep & "|"
                conteudoArquivo += nota.ClienteEmailNotaDigital & "|"
                conteudoArquivo += nota.ClienteTelefone & "|"
                conteudoArquivo += "|" 'NOTA 25/06 Intermediário CNPJ/CPF
                conteudoArquivo += "|" 'NOTA 25/06 Intermediário nome
                conteudoArquivo += "|" 'NOTA 25/06 Intermediário indicador
                conteudoArquivo += "|" 'NOTA 25/06 Construção civil cod obra
                conteudoArquivo += "|" & vbCrLf 'NOTA 25/06 Construção civil art

            Next
            ' Accents are dropped first, then ASCII encoding turns any other non-ASCII character
            ' into "?", and converting to UTF-8 leaves those bytes unchanged. So "PRAÇA & CIA" is
            ' written as "PRACA E CIA".
            conteudoArquivo = CodificarText(conteudoArquivo)
            ' OpenOrCreate keeps the earlier bytes, so the stream is rewound and cut to the text's
            ' length. After CodificarText every character is ASCII, so under the writer's default
            ' UTF-8 each character takes one byte, and the new text fills the file exactly with
            ' nothing of a longer older file left.
            fs.Position = 0
            fs.SetLength(conteudoArquivo.Length)
            sw.Write(conteudoArquivo)
            sw.Flush()
            sw.Close()
            fs.Close()
        Catch ex As Exception
            ' On any failure a message box is shown and an empty string is returned in place of
            ' the path.
            MsgBox(GetExceptionInfo(ex, "gerarArquivo"), MsgBoxStyle.Critical, "Erro")
            Return String.Empty
        Finally
            ' Finally runs on both paths; closing an already closed writer or stream has no
            ' effect, and after a failure this releases the file.
            If sw IsNot Nothing Then sw.Close()
            If fs IsNot Nothing Then fs.Close()
        End Try
        Return caminho
    End Function

    ''' <summary>
    ''' Only swaps the dot for a comma; callers pass text already formatted in the invariant
    ''' culture.
    ''' </summary>
    Private Shared Function FormataValor(ByVal valor As String) As String
        Return valor.Replace(".", ",")
    End Function

    ''' <summary>
    ''' The result holds only ASCII characters and no ampersand, which is what lets GerarArquivo
    ''' size the file by character count.
    ''' </summary>
    Private Shared Function CodificarText(ByVal texto As String) As String

        Dim utf8 As Encoding = Encoding.GetEncoding("UTF-8")
        Dim ascii As Encoding = System.Text.Encoding.ASCII
        Dim bytes As Byte() = ascii.GetBytes(RemoveAcentos(texto))
        Dim bytesConverted As Byte() = Encoding.Convert(ascii, utf8, bytes)
        Dim newString As String = utf8.GetString(bytesConverted)
        Return newString.Replace("&", "E")
    End Function

    ''' <summary>
    ''' A full table name followed by a space gives its key. Otherwise the prefixes AV, AV., ROD,
    ''' ROD., R and R. map to AV, RO or R, and an address with none of these, such as "PASSAGEM X",
    ''' gives R.
    ''' </summary>
    Private Shared Function TransformaSigla(ByVal logradouro As String) As String
        Dim resultado As String
        Dim enderDeTrabalho = RemoveAcentos(logradouro.ToUpper())
        For Each item In ListaTiposLogradouros
            If enderDeTrabalho.StartsWith(item.Value & " ") Then
                resultado = item.Key
                Return resultado
            End If

        Next
        resultado = "R"
        If enderDeTrabalho.StartsWith("AV ") Then
            resultado = "AV"
        End If
        If enderDeTrabalho.StartsWith("AV. ") Then
            resultado = "AV"
        End If
        If enderDeTrabalho.StartsWith("ROD ") Then
            resultado = "RO"
        End If
        If enderDeTrabalho.StartsWith("ROD. ") Then
            resultado = "RO"
        End If
        If enderDeTrabalho.StartsWith("R ") Then
            resultado = "R"
        End If
        If enderDeTrabalho.StartsWith("R. ") Then
            resultado = "R"
        End If
        Return resultado
    End Function

    ''' <summary>
    ''' A full table name is cut off together with its space, so "TRAVESSA DAS FLORES" gives "DAS
    ''' FLORES". Otherwise the short prefixes are tried one after another on the shortened text, so
    ''' "AV R X" loses both and gives "X"; unmatched text comes back whole, upper-case and without
    ''' accents.
    ''' </summary>
    Private Shared Function RemoveTipoLogradouro(ByVal logradouro As String) As String
        Dim enderDeTrabalho = RemoveAcentos(logradouro.ToUpper())
        For Each item In ListaTiposLogradouros
            If enderDeTrabalho.StartsWith(item.Value & " ") Then
                Return enderDeTrabalho.Substring(item.Value.Length + 1)
            End If
        Next

        If enderDeTrabalho.StartsWith("AV ") Then
            enderDeTrabalho = enderDeTrabalho.Substring(3)
        End If
        If enderDeTrabalho.StartsWith("AV. ") Then
            enderDeTrabalho = enderDeTrabalho.Substring(4)
        End If
        If enderDeTrabalho.StartsWith("ROD ") Then
            enderDeTrabalho = enderDeTrabalho.Substring(4)
        End If
        If enderDeTrabalho.StartsWith("ROD. ") Then
            enderDeTrabalho = enderDeTrabalho.Substring(5)
        End If
        If enderDeTrabalho.StartsWith("R ") Then
            enderDeTrabalho = enderDeTrabalho.Substring(2)
        End If
        If enderDeTrabalho.StartsWith("R. ") Then
            enderDeTrabalho = enderDeTrabalho.Substring(3)
        End If
        Return enderDeTrabalho
    End Function
End Class
End Namespace
