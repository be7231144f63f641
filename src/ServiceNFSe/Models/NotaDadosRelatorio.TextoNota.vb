' Builds the service-description text printed on a note report and declares two plain data
' holders. RetornarTexto starts from the note's service discrimination and, when the shared
' dadosConfigurador settings separate services, rebuilds it from the item lists. It then appends
' the due-date, transparency and ISS-retention pieces, trims the edges and optionally adds the
' service observations last. NotaEspelhoView groups the note, company and configuration lists.
Imports Newtonsoft.Json
Imports ServiceNFSe.Util.Enumeradores
Imports ServiceNFSe.Util.Funcoes

Namespace Models
Partial Public Class NotaDadosRelatorio

    Private Shared Function RetornarTexto(nota As NotaDadosRelatorio, Optional adicionarObservacoesServico As Boolean = False) As String

        Dim txtDiscriminacaoServico As String = nota.DiscriminacaoServicos
        Dim textoVencimento = RetornarTextoVencimento(nota)

        If dadosConfigurador.SeparaServicos Then
            ' Contains is a substring test, so an operation containing "OS" takes this branch
            ' before the FatLote/FatAvulso test. Either branch discards the original
            ' discrimination text.
            If nota.Operacao.Contains("OS") Then
                txtDiscriminacaoServico = ""
                For Each item As ItemOS In nota.ListaItensOS
                    txtDiscriminacaoServico += item.Descricao & " - R$ " & Format(item.ValorTotal, "0.00") & vbNewLine
                Next
            ElseIf nota.Operacao.Contains("FatLote") OrElse nota.Operacao.Contains("FatAvulso") Then
                txtDiscriminacaoServico = ""
                For Each item As ItemServicosAdicionais In nota.ListaItensServicosAdicionais

                    ' A lone additional item is listed without a price. With two or more items,
                    ' each line gets its unit value with two decimals.
                    If nota.ListaItensServicosAdicionais.Count = 1 Then
                        txtDiscriminacaoServico += item.Descricao & vbNewLine
                    Else
                        txtDiscriminacaoServico += item.Descricao & " - R$: " & Format(item.ValorUnitario, "0.00") & vbNewLine
                    End If

                Next
            End If
        End If

        If dadosConfigurador.ExibeVencimentoNota AndAlso Not String.IsNullOrWhiteSpace(nota.DataVencimento) Then
            ' In separated mode, when the text already ends with a newline, no extra break is added.
            If dadosConfigurador.SeparaServicos AndAlso txtDiscriminacaoServico.EndsWith(vbNewLine) Then
                txtDiscriminacaoServico &= textoVencimento
            Else
                txtDiscriminacaoServico &= vbNewLine & textoVencimento
            End If
        End If

        Dim textoTransparencia As Object = RetornarTextoTransparencia(nota)
        ' Transparency text, when not blank, goes on its own line after the due-date text.
        If Not String.IsNullOrWhiteSpace(textoTransparencia) Then txtDiscriminacaoServico &= vbNewLine & textoTransparencia

        If dadosConfigurador.DetalharRetencaoISSTextoNota AndAlso nota.DeduzISS Then

            Dim retencaoIss = nota.ValorISS.ToString("F2", CultureInfoBr)
            ' PercentualISS is a fraction, so 0.05 × 100 gives 5, shown with four decimals in
            ' CultureInfoBr notation.
            Dim aliquota = (nota.PercentualISS * 100).ToString("F4", CultureInfoBr)
            Dim valorLiquido = nota.ValorLiquido.ToString("F2", CultureInfoBr)

            Dim textoIss = $"Retenção de ISS: R$ {retencaoIss} ({aliquota}%) - Valor líquido da NF: R$ {valorLiquido}{vbNewLine} - Valor do Imposto (ISSQN) foi retido pelo tomador."

            If Not String.IsNullOrWhiteSpace(textoIss) Then
                txtDiscriminacaoServico &= vbNewLine & textoIss
            End If

        End If

        ' The trim removes the leading break left when the discrimination was empty and any
        ' trailing breaks from the item lines. Observations are added after the trim and are
        ' trimmed on their own.
        txtDiscriminacaoServico = txtDiscriminacaoServico.Trim(ControlChars.Cr, ControlChars.Lf, " "c)

        If Not String.IsNullOrWhiteSpace(nota.ObservacoesServico) Then
            ' The default is False, so observations appear only when the caller asks for them.
            If adicionarObservacoesServico Then
                txtDiscriminacaoServico &= $"{vbNewLine}{nota.ObservacoesServico.Trim}"
            End If
        End If

        Return txtDiscriminacaoServico

    End Function

End Class

''' <summary>
''' A data holder for a deduction: its basis and type, the referenced document's CPF/CNPJ, number
''' and total, and the percentage or value to deduct.
''' </summary>
Public Class NotaDeducaoISS
    Property DeducaoPor As DeduzirPor
    Property TipoDeducao As TipoNotaDeducao
    Property CPFCNPJReferencia As String
    Property NumeroNFReferencia As Integer
    Property ValorTotalReferencia As Decimal
    Property PercentualDeduzir As Decimal
    Property ValorDeduzir As Decimal
End Class

Public Class NotaEspelhoView
    Public Property Nota As List(Of NotaDadosRelatorio)
    Public Property Empresa As List(Of Empresa)
    Public Property Configuracao As List(Of ConfiguracaoEmpresa)

    Public Sub New(nota As List(Of NotaDadosRelatorio), empresa As List(Of Empresa), configuracao As List(Of ConfiguracaoEmpresa))
        Me.Nota = nota
        Me.Empresa = empresa
        Me.Configuracao = configuracao
    End Sub

    ''' <summary>
    ''' This constructor leaves all three lists Nothing until they are assigned.
    ''' </summary>
    Public Sub New()
    End Sub
End Class

End Namespace
