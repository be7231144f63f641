Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports ServiceNFSe.Models

Namespace Util
Partial Module Funcoes

    ' Key of the reversible cipher of stored passwords and of the release key (encrypt/decrypt).
    Private Const CHAVE_CIFRA As String = "NFSe#Cfg%Chave"

    ''' <summary>
    ''' Ciphers text for storage: every printable ASCII character is shifted inside the range 32-126
    ''' by the key character of its position; other characters stay as they are. decrypt undoes it.
    ''' </summary>
    Public Function encrypt(texto As Object) As String
        Return CifrarTexto(NZ(texto, String.Empty).ToString, 1)
    End Function

    ''' <summary>
    ''' Reverses encrypt; Nothing or DBNull give "".
    ''' </summary>
    Public Function decrypt(texto As Object) As String
        Return CifrarTexto(NZ(texto, String.Empty).ToString, -1)
    End Function

    Private Function CifrarTexto(texto As String, sentido As Integer) As String
        Dim resultado As New StringBuilder(texto.Length)
        For indice = 0 To texto.Length - 1
            Dim codigo As Integer = AscW(texto(indice))
            If codigo >= 32 AndAlso codigo <= 126 Then
                Dim deslocamento As Integer = (AscW(CHAVE_CIFRA(indice Mod CHAVE_CIFRA.Length)) + indice) Mod 95
                codigo = 32 + (((codigo - 32 + sentido * deslocamento) Mod 95) + 95) Mod 95
            End If
            resultado.Append(ChrW(codigo))
        Next
        Return resultado.ToString()
    End Function

    ''' <summary>
    ''' Keeps only letters and digits: "12.345.678/0001-90" gives "12345678000190".
    ''' </summary>
    Public Function LimpaCaracteres(texto As Object) As String
        Return New String(NZ(texto, String.Empty).ToString.Where(Function(c) Char.IsLetterOrDigit(c)).ToArray())
    End Function

    ''' <summary>
    ''' Removes the accents (ç becomes c); Nothing or DBNull give "".
    ''' </summary>
    Public Function RemoveAcentos(texto As Object) As String
        Dim decomposto As String = NZ(texto, String.Empty).ToString.Normalize(NormalizationForm.FormD)
        Return New String(decomposto.Where(Function(c) CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark).ToArray()).Normalize(NormalizationForm.FormC)
    End Function

    ''' <summary>
    ''' Removes the symbols that the XML layouts and file names reject: &amp; &lt; &gt; quotes ´ ` ~ ^ ¨ º ª ° §
    ''' ¹ ² ³ £ ¢ ¬ # $ | { } [ ] and ;. Every other character stays.
    ''' </summary>
    Public Function removerCaracteresEspeciais(texto As Object) As String
        Return Regex.Replace(NZ(texto, String.Empty).ToString, "[&<>""'´`~^¨ºª°§¹²³£¢¬#$|{}\[\];]", String.Empty)
    End Function

    ''' <summary>
    ''' Fixed-width text: cut to tamanho and filled with preenchimento on the right (completarDireita)
    ''' or on the left.
    ''' </summary>
    Public Function FormatarTexto(texto As Object, tamanho As Integer, preenchimento As String, completarDireita As Boolean) As String
        Dim valor As String = Left(NZ(texto, String.Empty).ToString, tamanho)
        Dim caractere As Char = If(String.IsNullOrEmpty(preenchimento), " "c, preenchimento(0))
        Return If(completarDireita, valor.PadRight(tamanho, caractere), valor.PadLeft(tamanho, caractere))
    End Function

    ''' <summary>
    ''' Fixed-width number with implied decimals, zero-filled on the left: (10.5, 14, 2) gives
    ''' "00000000001050".
    ''' </summary>
    Public Function formatarValor(valor As Object, tamanho As Integer, decimais As Integer) As String
        Dim numero As Decimal = Math.Round(Math.Abs(CDec(NZ(valor, 0D))) * CDec(10 ^ decimais), 0)
        Return Right(numero.ToString("0", CultureInfo.InvariantCulture).PadLeft(tamanho, "0"c), tamanho)
    End Function

    ''' <summary>
    ''' Boleto value field: the value's digits (cents included) zero-filled to 10, "105,50" gives
    ''' "0000010550".
    ''' </summary>
    Public Function FormataValor(valor As Object) As String
        Dim numero As Decimal = Decimal.Parse(NZ(valor, "0").ToString, NumberStyles.Number, CultureInfoBr)
        Return Math.Round(numero * 100, 0).ToString("0", CultureInfo.InvariantCulture).PadLeft(10, "0"c)
    End Function

    ''' <summary>
    ''' Swaps the decimal comma for a dot, for parsing with the invariant culture.
    ''' </summary>
    Public Function TrocaVirgula(texto As Object) As String
        Return NZ(texto, String.Empty).ToString.Replace(",", ".")
    End Function

    Public Function replicString(texto As String, quantidade As Integer) As String
        Return String.Concat(Enumerable.Repeat(texto, Math.Max(quantidade, 0)))
    End Function

    ''' <summary>
    ''' Full name of a Brazilian state from its abbreviation; the abbreviation itself when unknown.
    ''' </summary>
    Public Function retornarNomeEstado(uf As String) As String
        Dim estados As New Dictionary(Of String, String) From {
            {"AC", "Acre"}, {"AL", "Alagoas"}, {"AP", "Amapá"}, {"AM", "Amazonas"}, {"BA", "Bahia"}, {"CE", "Ceará"},
            {"DF", "Distrito Federal"}, {"ES", "Espírito Santo"}, {"GO", "Goiás"}, {"MA", "Maranhão"}, {"MT", "Mato Grosso"},
            {"MS", "Mato Grosso do Sul"}, {"MG", "Minas Gerais"}, {"PA", "Pará"}, {"PB", "Paraíba"}, {"PR", "Paraná"},
            {"PE", "Pernambuco"}, {"PI", "Piauí"}, {"RJ", "Rio de Janeiro"}, {"RN", "Rio Grande do Norte"},
            {"RS", "Rio Grande do Sul"}, {"RO", "Rondônia"}, {"RR", "Roraima"}, {"SC", "Santa Catarina"},
            {"SP", "São Paulo"}, {"SE", "Sergipe"}, {"TO", "Tocantins"}}
        Dim sigla As String = If(uf, String.Empty).Trim().ToUpper()
        Return If(estados.ContainsKey(sigla), estados(sigla), sigla)
    End Function

    Public Function IsValidEmail(email As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(email) AndAlso Regex.IsMatch(email.Trim(), "^[^@\s;,]+@[^@\s;,]+\.[^@\s;,]+$")
    End Function

    Public Function IsValidHttpHttpsUrl(url As String) As Boolean
        Dim uri As Uri = Nothing
        Return Uri.TryCreate(If(url, String.Empty).Trim(), UriKind.Absolute, uri) AndAlso (uri.Scheme = Uri.UriSchemeHttp OrElse uri.Scheme = Uri.UriSchemeHttps)
    End Function

    ''' <summary>
    ''' Replaces the characters a file name cannot hold with "_".
    ''' </summary>
    Public Function CorrigeNomeArquivo(nomeArquivo As Object) As String
        Dim nome As String = NZ(nomeArquivo, String.Empty).ToString
        For Each c As Char In Path.GetInvalidFileNameChars()
            nome = nome.Replace(c, "_"c)
        Next
        Return nome
    End Function

    ''' <summary>
    ''' Folder path ending with the directory separator.
    ''' </summary>
    Public Function IncluirDelimitadorDiretorio(diretorio As Object) As String
        Dim pasta As String = NZ(diretorio, String.Empty).ToString
        Return If(pasta.EndsWith("\") OrElse pasta.EndsWith("/"), pasta, pasta & "\")
    End Function

    ''' <summary>
    ''' Image held in the bytes, or Nothing for no bytes or bytes that are not an image.
    ''' </summary>
    Public Function ConverteArrayParaImage(bytes As Object) As Image
        If bytes Is Nothing OrElse IsDBNull(bytes) Then Return Nothing
        Try
            Return Image.FromStream(New MemoryStream(DirectCast(bytes, Byte())))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The image's bytes in PNG form, for a varbinary column.
    ''' </summary>
    Public Function ConverteImagemParaArray(imagem As Image) As Byte()
        Using ms As New MemoryStream()
            Using copia As New Bitmap(imagem)
                copia.Save(ms, Imaging.ImageFormat.Png)
            End Using
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Resizes the image to fit inside tamanho, keeping its proportions.
    ''' </summary>
    Public Function AjustarTamanhoImagem(imagem As Image, tamanho As Size) As Image
        Dim escala As Double = Math.Min(tamanho.Width / imagem.Width, tamanho.Height / imagem.Height)
        Dim largura As Integer = Math.Max(1, CInt(imagem.Width * escala))
        Dim altura As Integer = Math.Max(1, CInt(imagem.Height * escala))
        Dim resultado As New Bitmap(largura, altura)
        Using g As Graphics = Graphics.FromImage(resultado)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(imagem, 0, 0, largura, altura)
        End Using
        Return resultado
    End Function

    ''' <summary>
    ''' True when the folder exists or can be created and a file can be written and deleted in it;
    ''' otherwise a message names the folder and False comes back.
    ''' </summary>
    Public Function TesteEscritaDiretorio(diretorio As String) As Boolean
        Try
            Directory.CreateDirectory(diretorio)
            Dim arquivoTeste As String = Path.Combine(diretorio, $"TesteEscrita_{Guid.NewGuid():N}.tmp")
            File.WriteAllText(arquivoTeste, "teste")
            File.Delete(arquivoTeste)
            Return True
        Catch ex As Exception
            MsgBox($"Sem permissão de escrita no diretório:{vbNewLine}{diretorio}{vbNewLine}{ex.Message}", MsgBoxStyle.Critical, "Atenção")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Service text of the invoice for the providers' XML, in the order of the invoice layout: the
    ''' services (one per line when SeparaServicos), the due date, the approximate-tax text, the
    ''' withheld ISS and, last, the service remarks.
    ''' </summary>
    Public Function RetornaTextoNota(nota As NotaDados, Optional incluirVencimento As Boolean = False, Optional incluirTransparencia As Boolean = False, Optional adicionarObservacoesServico As Boolean = False) As String
        Dim texto As String = If(nota.DiscriminacaoServico, String.Empty)

        If dadosConfigurador.SeparaServicos AndAlso nota.Operacao IsNot Nothing Then
            If nota.Operacao.Contains("OS") AndAlso nota.ListaItensOS IsNot Nothing Then
                texto = String.Concat(nota.ListaItensOS.Select(Function(item) item.Descricao & " - R$ " & Format(item.ValorTotal, "0.00") & vbNewLine))
            ElseIf (nota.Operacao.Contains("FatLote") OrElse nota.Operacao.Contains("FatAvulso")) AndAlso nota.ListaItensServicosAdicionais IsNot Nothing Then
                Dim unico As Boolean = nota.ListaItensServicosAdicionais.Count = 1
                texto = String.Concat(nota.ListaItensServicosAdicionais.Select(Function(item) item.Descricao & If(unico, String.Empty, " - R$: " & Format(item.ValorUnitario, "0.00")) & vbNewLine))
            End If
        End If

        If incluirVencimento AndAlso dadosConfigurador.ExibeVencimentoNota AndAlso Not String.IsNullOrWhiteSpace(nota.DataVencimento) Then
            texto &= If(dadosConfigurador.SeparaServicos, String.Empty, vbNewLine) & RetornarTextoVencimento(nota)
        End If

        If incluirTransparencia Then
            Dim textoTransparencia As String = RetornarTextoTransparencia(nota)
            If Not String.IsNullOrWhiteSpace(textoTransparencia) Then texto &= vbNewLine & textoTransparencia
        End If

        If dadosConfigurador.DetalharRetencaoISSTextoNota AndAlso nota.DeduzISS Then
            texto &= vbNewLine & $"Retenção de ISS: R$ {nota.ValorISS.ToString("F2", CultureInfoBr)} ({(nota.AliquotaISS * 100).ToString("F4", CultureInfoBr)}%) - Valor líquido da NF: R$ {nota.ValorLiquido.ToString("F2", CultureInfoBr)}{vbNewLine} - Valor do Imposto (ISSQN) foi retido pelo tomador."
        End If

        texto = texto.Trim(ControlChars.Cr, ControlChars.Lf, " "c)

        If adicionarObservacoesServico AndAlso Not String.IsNullOrWhiteSpace(nota.ObservacoesServico) Then
            texto &= $"{vbNewLine}{nota.ObservacoesServico.Trim}"
        End If

        Return texto
    End Function

    ''' <summary>
    ''' "Vencimento: dd/MM/yyyy" from the note's due date (kept as written when it is not a date).
    ''' </summary>
    Public Function RetornarTextoVencimento(nota As NotaDados) As String
        Return FormatarTextoVencimento(nota.DataVencimento)
    End Function

    Public Function RetornarTextoVencimento(nota As NotaDadosRelatorio) As String
        Return FormatarTextoVencimento(nota.DataVencimento)
    End Function

    Private Function FormatarTextoVencimento(dataVencimento As String) As String
        If String.IsNullOrWhiteSpace(dataVencimento) Then Return String.Empty
        Return "Vencimento: " & If(IsDate(dataVencimento), CDate(dataVencimento).ToString("dd/MM/yyyy"), dataVencimento.Trim())
    End Function

    ''' <summary>
    ''' Approximate-tax sentence (Lei 12.741/2012) of the note: with index type "0" the fixed
    ''' percentage of entity 227, otherwise the detailed IBPT text or the IBPT value and rate.
    ''' </summary>
    Public Function RetornarTextoTransparencia(nota As NotaDados) As String
        If nota.usaTransparenciaImpostos <> "1" Then Return String.Empty
        If nota.tipoIndiceUtilizado = "0" Then
            Dim percentual As String = NZ(pesquisa("Descreve", "DadosEntidades", "CodEntidade = 227 AND Codigo = @Codigo", New Dictionary(Of String, Object) From {{"@Codigo", Val(vCODEMPRESA).ToString()}}), "0").ToString.Replace(".", ",")
            Return $"Valor aproximado dos tributos R$ {nota.percentualPadrao} ({Format(CDec(Val(percentual.Replace(",", "."))), "0.00")}%) - Lei N. 12.741/2012"
        End If
        If Not String.IsNullOrWhiteSpace(nota.textoIbpt) Then Return nota.textoIbpt
        Return $"Valor aproximado dos tributos R$ {nota.percentualServico} ({nota.percentualIbpt}%) - Lei N. 12.741/2012 - Fonte IBPT"
    End Function

    Public Function RetornarTextoTransparencia(nota As NotaDadosRelatorio) As String
        If String.IsNullOrWhiteSpace(nota.ValorServicosIbpt) Then Return String.Empty
        Return $"Valor aproximado dos tributos R$ {nota.ValorServicosIbpt} ({nota.PercentualIbpt}%) - Lei N. 12.741/2012 - Fonte IBPT"
    End Function

End Module
End Namespace
