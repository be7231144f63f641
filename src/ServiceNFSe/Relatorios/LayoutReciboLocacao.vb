Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports ServiceNFSe.Util

Namespace Relatorios
    ''' <summary>
    ''' The rental receipt (recibo de locação) of a note, as PDF, in the layout chosen in the
    ''' configuration (LayoutReciboLocacao: 1 Nota de Cobrança, 2 Recibo).
    ''' </summary>
    Public Class LayoutReciboLocacao

        ''' <summary>
        ''' Writes the receipt to caminhoPasta (vPastaNFSe when blank) and returns the file's path.
        ''' </summary>
        Public Shared Function GerarLayoutReciboLocacao(nota As Models.NotaDadosRelatorio, caminhoPasta As String) As String

            ' A blank or whitespace-only path falls back to vPastaNFSe, so Nothing is accepted
            ' here.
            Dim pasta As String = If(String.IsNullOrWhiteSpace(caminhoPasta), Funcoes.vPastaNFSe, caminhoPasta)
            ' Directory.CreateDirectory also creates any missing parent folders.
            If Not Directory.Exists(pasta) Then Directory.CreateDirectory(pasta)
            ' The name uses NumeroReciboLocacao, or NumeroNota when that is blank. For example, a
            ' blank receipt number with note 123 gives ReciboLocacao123.pdf. A file of the same
            ' name is overwritten, because it is opened with FileMode.Create.
            Dim caminhoArquivo As String = Path.Combine(pasta, String.Format("ReciboLocacao{0}.pdf", If(String.IsNullOrWhiteSpace(nota.NumeroReciboLocacao), nota.NumeroNota, nota.NumeroReciboLocacao)))

            ' Only the value 2 selects the receipt title; 1, 0 or any other value gives NOTA DE
            ' COBRANÇA.
            Dim titulo As String = If(Funcoes.dadosConfigurador.LayoutReciboLocacao = 2, "RECIBO DE LOCAÇÃO", "NOTA DE COBRANÇA")
            ' A non-blank avulso title replaces whichever title the configuration picked.
            If Not String.IsNullOrWhiteSpace(nota.DescricaoTituloReciboLocacaoAvulso) Then titulo = nota.DescricaoTituloReciboLocacaoAvulso
            Dim fonteTitulo As Font = FontFactory.GetFont("Verdana", 12, Font.BOLD, BaseColor.BLACK)
            Dim fonteCorpo As Font = FontFactory.GetFont("Verdana", 9, Font.NORMAL, BaseColor.BLACK)
            Dim fonteCorpoBold As Font = FontFactory.GetFont("Verdana", 9, Font.BOLD, BaseColor.BLACK)

            ' A4 page with a 30-point margin on every side.
            Using doc As New Document(PageSize.A4, 30.0F, 30.0F, 30.0F, 30.0F)
                PdfWriter.GetInstance(doc, New FileStream(caminhoArquivo, FileMode.Create))
                doc.Open()

                ' Cells fill the table left to right, so the order of the AdicionarCelula calls
                ' below sets the layout.
                Dim tabela As New PdfPTable(2)
                tabela.WidthPercentage = 100
                ' The relative widths 3 and 1 give the left column 75% and the right column 25% of
                ' the table.
                tabela.SetWidths(New Single() {3, 1})
                AdicionarCelula(tabela, New Phrase(Funcoes.dadosEmpresa.RazaoSocial, fonteCorpoBold), Element.ALIGN_LEFT, 1)
                AdicionarCelula(tabela, New Phrase(titulo & vbLf & "Nº " & nota.NumeroReciboLocacao, fonteTitulo), Element.ALIGN_RIGHT, 1)
                AdicionarCelula(tabela, New Phrase(String.Format("{0} - {1} - CEP: {2} - {3}/{4}{5}CNPJ: {6}", Funcoes.dadosEmpresa.Endereco, Funcoes.dadosEmpresa.Bairro, Funcoes.dadosEmpresa.CEP, Funcoes.dadosEmpresa.Cidade, Funcoes.dadosEmpresa.Estado, vbLf, Funcoes.dadosEmpresa.CNPJ), fonteCorpo), Element.ALIGN_LEFT, 2)
                AdicionarCelula(tabela, New Phrase("CLIENTE", fonteCorpoBold), Element.ALIGN_LEFT, 2)
                AdicionarCelula(tabela, New Phrase(String.Format("{0}{1}CPF/CNPJ: {2}{1}{3} - {4} - {5}/{6}", nota.ClienteRazaoSocial, vbLf, nota.NotaCGCCPF, nota.NotaEnderecoLogradouroNumero, nota.NotaBairro, nota.NotaCidade, nota.NotaEstado), fonteCorpo), Element.ALIGN_LEFT, 2)
                ' Blank texts are dropped before joining, so no empty lines appear. For example,
                ' with only the note text and the observation set, the cell holds two lines.
                AdicionarCelula(tabela, New Phrase(String.Join(vbLf, {nota.TextoReciboLocacaoNota, nota.TextoReciboLocacaoCliente, nota.ObservacaoReciboLocacao}.Where(Function(t) Not String.IsNullOrWhiteSpace(t))), fonteCorpo), Element.ALIGN_LEFT, 2)
                AdicionarCelula(tabela, New Phrase("VALOR DA LOCAÇÃO", fonteCorpoBold), Element.ALIGN_LEFT, 1)
                ' The "C" format takes the currency symbol, digit grouping and decimal places from
                ' Funcoes.CultureInfoBr.
                AdicionarCelula(tabela, New Phrase(nota.Locacao.ToString("C", Funcoes.CultureInfoBr), fonteCorpoBold), Element.ALIGN_RIGHT, 1)
                doc.Add(tabela)

                ' The document is closed here so the PDF is complete before the path is returned.
                doc.Close()
            End Using

            ' The path returned is the one actually written, including the fallback folder and
            ' number.
            Return caminhoArquivo

        End Function

        ''' <summary>
        ''' colunas is the cell's column span: 2 fills a whole row, and 1 takes one column. Cells of
        ''' span 1 must come in pairs, because a row is complete only when both columns are filled.
        ''' </summary>
        Private Shared Sub AdicionarCelula(tabela As PdfPTable, frase As Phrase, alinhamento As Integer, colunas As Integer)
            Dim celula As New PdfPCell(frase)
            celula.HorizontalAlignment = alinhamento
            celula.Colspan = colunas
            ' The top and bottom padding set the spacing between the receipt's rows.
            celula.PaddingTop = 4
            celula.PaddingBottom = 6
            tabela.AddCell(celula)
        End Sub

    End Class
End Namespace
