' Builds a one-page A4 PDF for a municipal service invoice (NFS-e) record and writes it to a file
' path, along with the helper lookups that feed it. GerarNotaSynoza lays out one 12-column
' iTextSharp table row by row. Header and provider data come from the shared Funcoes.dadosEmpresa
' and Funcoes.dadosConfigurador objects, and per-note data comes from a NotaDadosRelatorio. It
' calls MunicipioPrestacao for the service municipality and operation type, packed into one
' pipe-separated string, DiscriminacaoServicos for the description text, and
' RegimeEspecialTributacao for the regime label; MunicipioPrestacao in turn uses BuscaSiglaEstado.
' The helpers report errors in message boxes and return partial or empty strings rather than
' throwing.
Imports System.Drawing.Imaging
Imports System.IO
Imports BetterEditBox
Imports Inside.Service.Commons
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Relatorios

    ''' <summary>
    ''' Has only Shared members and no fields of its own. Every method reads the process-wide
    ''' Funcoes.dadosEmpresa and Funcoes.dadosConfigurador, so both must be loaded before any call,
    ''' and the output depends on whichever company is loaded at that moment.
    ''' </summary>
    Public Class LayoutNotaSynoza

        ''' <summary>
        ''' Reads the SYNOZA unit flag from dadosEmpresa on every call.
        ''' </summary>
        Public Shared Function EnviaLayoutSynoza_Garlenor_Selmedor() As Boolean
            Return Funcoes.dadosEmpresa.UnidadeSYNOZA
        End Function

        ''' <summary>
        ''' Writes the PDF for nota to the path diretorio, creating or overwriting the file
        ''' (FileMode.Create). Rows are added to table0 in reading order. Each row's colspans add up
        ''' to 12, so iText completes the row before the next one starts; changing one colspan means
        ''' adjusting its neighbours in the same row. table0 is handed to the document only once
        ''' every row has been built.
        ''' </summary>
        Public Shared Sub GerarNotaSynoza(nota As NotaDadosRelatorio, diretorio As String)
            Dim pdfDoc As Document = Nothing
            ' Four fonts are reused throughout: 11pt bold for the city header, 8pt normal for
            ' labels, 8pt blue for the consult address, and 8pt bold for values, despite the name
            ' tinypFontLeft.
            Dim tinyFont As Font = FontFactory.GetFont("Arial", 11, Font.BOLD, BaseColor.BLACK)
            Dim tinypFont As Font = FontFactory.GetFont("Arial", 8, Font.NORMAL, BaseColor.BLACK)
            Dim tinypFontBlue As Font = FontFactory.GetFont("Arial", 8, Font.NORMAL, BaseColor.BLUE)
            Dim tinypFontLeft As Font = FontFactory.GetFont("Arial", 8, Font.BOLD, BaseColor.BLACK)
            ' A4 with 10-point margins on every side. The 550-point locked table width fits inside
            ' the 575 points left between the side margins.
            pdfDoc = New Document(PageSize.A4, 10.0F, 10.0F, 10.0F, 10.0F)
            Using fs As FileStream = New FileStream(diretorio, FileMode.Create)
            Dim pdfWrit As PdfWriter = PdfWriter.GetInstance(pdfDoc, fs)
            ' The writer is attached to the stream on the previous line. Open must come before the
            ' open action and any content are added.
            pdfDoc.Open()
            Dim page1 As Integer = 1
            ' Makes viewers open at page 1, scrolled to the top (y equals the page height), at
            ' 100% zoom.
            Dim pos As PdfDestination = New PdfDestination(PdfDestination.XYZ, 0, pdfDoc.PageSize.Height, 1.0F)
            Dim gotoPage As PdfAction = PdfAction.GotoLocalPage(page1, pos, pdfWrit)
            pdfWrit.SetOpenAction(gotoPage)
            ' The twelve grid columns; every cell below sets a colspan, so each row is built from
            ' this grid.
            Dim table0 As PdfPTable = New PdfPTable(12)
            table0.TotalWidth = 550.0F
            table0.LockedWidth = True
            table0.WidthPercentage = 100
            ' tlogo, cell0 and paragrafo are reused variables. tlogo first holds the city-hall
            ' logo and later the company logo; cell0 and paragrafo are rebuilt for every block.
            Dim tlogo As Image = Nothing
            Dim cell0 As PdfPCell = New PdfPCell()
            Dim paragrafo As Paragraph = New Paragraph()
            ' Picks the city-hall logo format, scale and title by the company's city. Every branch
            ' passes the same LogoPrefeitura setting and changes only the image format (PNG or
            ' JPEG) and the ScalePercent, so the image fits the two-column cell. Only the GRAVATAI
            ' test strips accents, so accented and plain spellings both match there; the other
            ' cities need the exact uppercase spelling. If no city matches, tlogo stays Nothing
            ' and the title paragraph stays empty.
            If Funcoes.dadosEmpresa.Cidade = "PORTO ALEGRE" Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoPrefeitura, ImageFormat.Png))
                tlogo.ScalePercent(30)
                ' In iText, alignment 1 is centred, 0 is left and 2 is right; the same numeric
                ' codes recur for the paragraphs below.
                tlogo.Alignment = 1
                paragrafo.Add(New Phrase("PREFEITURA DE PORTO ALEGRE" & vbLf, tinyFont))
                paragrafo.Add(New Phrase("SECRETARIA DA FAZENDA", tinyFont))
                paragrafo.Alignment = 1
            ElseIf Funcoes.dadosEmpresa.Cidade = "CANOAS" Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoPrefeitura, ImageFormat.Png))
                tlogo.ScalePercent(30)
                tlogo.Alignment = 1
                paragrafo.Add(New Phrase("PREFEITURA DE CANOAS" & vbLf, tinyFont))
                paragrafo.Add(New Phrase("SECRETARIA DA FAZENDA", tinyFont))
                paragrafo.Alignment = 1
            ElseIf Funcoes.dadosEmpresa.Cidade = "CAXIAS DO SUL" Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoPrefeitura, ImageFormat.Jpeg))
                tlogo.ScalePercent(19)
                tlogo.Alignment = 1
                paragrafo.Add(New Phrase("PREFEITURA DE CAXIAS DO SUL" & vbLf, tinyFont))
                paragrafo.Add(New Phrase("SECRETARIA DA FAZENDA", tinyFont))
                paragrafo.Alignment = 1
            ElseIf Funcoes.dadosEmpresa.Cidade = "XANGRI-LA" Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoPrefeitura, ImageFormat.Jpeg))
                tlogo.ScalePercent(65)
                tlogo.Alignment = 1
                paragrafo.Add(New Phrase("PREFEITURA DE XANGRI-LA" & vbLf, tinyFont))
                paragrafo.Add(New Phrase("SECRETARIA DA FAZENDA", tinyFont))
                paragrafo.Alignment = 1
            ElseIf Funcoes.dadosEmpresa.Cidade = "ITAJAI" Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoPrefeitura, ImageFormat.Png))
                tlogo.ScalePercent(28)
                tlogo.Alignment = 1
                paragrafo.Add(New Phrase("PREFEITURA DE ITAJAÍ" & vbLf, tinyFont))
                paragrafo.Add(New Phrase("SECRETARIA DA FAZENDA", tinyFont))
                paragrafo.Alignment = 1
            ElseIf Funcoes.dadosEmpresa.Cidade = "NOVO HAMBURGO" Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoPrefeitura, ImageFormat.Jpeg))
                tlogo.ScalePercent(31)
                tlogo.Alignment = 1
                paragrafo.Add(New Phrase("PREFEITURA DE NOVO HAMBURGO" & vbLf, tinyFont))
                paragrafo.Add(New Phrase("SECRETARIA DA FAZENDA", tinyFont))
                paragrafo.Alignment = 1
            ElseIf Funcoes.dadosEmpresa.Cidade = "PAROBE" Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoPrefeitura, ImageFormat.Jpeg))
                tlogo.ScalePercent(47)
                tlogo.Alignment = 1
                paragrafo.Add(New Phrase("PREFEITURA DE PAROBE" & vbLf, tinyFont))
                paragrafo.Add(New Phrase("SECRETARIA DA FAZENDA", tinyFont))
                paragrafo.Alignment = 1
            ElseIf Funcoes.RemoveAcentos(Funcoes.dadosEmpresa.Cidade) = "GRAVATAI" Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoPrefeitura, ImageFormat.Jpeg))
                tlogo.ScalePercent(47)
                tlogo.Alignment = 1
                paragrafo.Add(New Phrase("PREFEITURA DE GRAVATAÍ" & vbLf, tinyFont))
                paragrafo.Add(New Phrase("SECRETARIA DA FAZENDA", tinyFont))
                paragrafo.Alignment = 1
            End If

            ' First row: the logo spans 2 columns and the title 7, leaving 3 for the nested
            ' number/date/code table, for a total of 12.
            cell0.BorderWidth = 1
            cell0.AddElement(tlogo)
            cell0.Colspan = 2
            table0.AddCell(cell0)

            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.AddElement(paragrafo)
            cell0.Colspan = 7
            table0.AddCell(cell0)

            ' A one-column table placed inside a single cell, so the note number, emission date
            ' and verification code stack vertically beside the title.
            Dim tableinf As PdfPTable = New PdfPTable(1)
            tableinf.WidthPercentage = 100.0F
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            ' MinimumHeight 27 keeps every label/value box the same height, even when the value is
            ' empty.
            cell0.MinimumHeight = 27
            paragrafo = New Paragraph(New Phrase("Número da Nota", tinypFont))
            ' SetLeading takes a fixed part plus a multiple of the font size. At 8pt the label
            ' gets 0.5 + 1×8 = 8.5 points and the value gets 0 + 1.5×8 = 12 points, which places
            ' the value just under its label. This pairing repeats for every label/value box.
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            ' NZ is given an empty-string fallback for the note number, and the same pattern is
            ' used for every nota value printed below.
            paragrafo = New Paragraph(New Phrase(Funcoes.NZ(nota.NumeroNFSe, "").ToString(), tinypFontLeft))
            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            tableinf.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.MinimumHeight = 27
            paragrafo = New Paragraph(New Phrase("Data e Hora de Emissão", tinypFont))
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase(Funcoes.NZ(nota.DataEmissaoNFSe, "").ToString(), tinypFontLeft))
            paragrafo.SetLeading(0F, 1.5F)
            ' Alignment 2 right-aligns the value inside its box.
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableinf.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.MinimumHeight = 27
            paragrafo = New Paragraph(New Phrase("Código de Verificação", tinypFont))
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase(Funcoes.NZ(nota.CodigoVerificacao, "").ToString(), tinypFontLeft))
            paragrafo.SetLeading(0F, 1.5F)
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableinf.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 3
            ' Padding 0 lets the nested table's borders meet the outer cell border without a gap.
            cell0.Padding = 0
            cell0.AddElement(tableinf)
            table0.AddCell(cell0)
            ' Second row: RPS number (2 columns), substituted note (3), service municipality (5)
            ' and service date (2), for a total of 12.
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.MinimumHeight = 27
            cell0.Colspan = 2
            paragrafo = New Paragraph(New Phrase("Número Do RPS", tinypFont))
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)

            ' For a Caxias do Sul company the RPS value is left blank; every other city prints
            ' nota.NumeroRPS.
            If Funcoes.dadosEmpresa.Cidade = "CAXIAS DO SUL" Then
                paragrafo = New Paragraph(New Phrase(
                    "",
                    tinypFontLeft))
            Else
                paragrafo = New Paragraph(New Phrase(
                    Funcoes.NZ(nota.NumeroRPS, "").ToString(), tinypFontLeft))
            End If

            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.MinimumHeight = 27
            cell0.Colspan = 3
            paragrafo = New Paragraph(New Phrase("Número da NFSe substituída", tinypFont))
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase(Funcoes.NZ(nota.NFSeSubstituida, "").ToString(), tinypFontLeft))
            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.MinimumHeight = 27
            cell0.Colspan = 5
            paragrafo = New Paragraph(New Phrase("Município da prestação Do serviço", tinypFont))
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)


            ' MunicipioPrestacao returns 'municipality|operation type', for example '4312345 -
            ' NAME/RS|1 - description'. Element 0 is printed here; element 1 feeds the 'Natureza
            ' da Operação' block further down. If the helper fails and returns an empty string,
            ' the split gives a single empty element, which is why element 1 is read behind a
            ' length check.
            Dim dados = LayoutNotaSynoza.MunicipioPrestacao(nota).Split("|"c)

            paragrafo = New Paragraph(New Phrase(dados(0).ToString(), tinypFontLeft))
            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.MinimumHeight = 27
            cell0.Colspan = 2
            paragrafo = New Paragraph(New Phrase("Data Do serviço", tinypFont))
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            ' The service date printed is the NFS-e emission date, reduced to day/month/year.
            paragrafo = New Paragraph(New Phrase(Format(nota.DataEmissaoNFSe, "dd/MM/yyyy"), tinypFontLeft))
            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)

            ' Chooses the company logo scale. In VB, And binds tighter than Or, so this condition
            ' reads as three unit/company pairs: 634 with company 4, 691 with 8, or 692 with 24.
            ' Those pairs get the smallest scale, 7.5%. The other listed units get 11%, and
            ' everything else gets 19%. Every branch adds a 3-column cell, which matches the
            ' 9-column provider block that follows.
            If Funcoes.dadosEmpresa.Unidade = "634" And Val(Funcoes.vCODEMPRESA) = 4 Or Funcoes.dadosEmpresa.Unidade = "691" And Val(Funcoes.vCODEMPRESA) = 8 Or Funcoes.dadosEmpresa.Unidade = "692" And Val(Funcoes.vCODEMPRESA) = 24 Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoEmpresa, ImageFormat.Jpeg))
                tlogo.ScalePercent(7.5F)
                tlogo.Alignment = 1
                cell0 = New PdfPCell()
                cell0.BorderWidth = 1
                cell0.Colspan = 3
                cell0.AddElement(tlogo)
                table0.AddCell(cell0)
            ElseIf Funcoes.dadosEmpresa.Unidade = "634" Or Funcoes.dadosEmpresa.Unidade = "691" Or Funcoes.dadosEmpresa.Unidade = "692" Or Funcoes.dadosEmpresa.Unidade = "693" Or Funcoes.dadosEmpresa.Unidade = "694" Or Funcoes.dadosEmpresa.Unidade = "755" Then
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoEmpresa, ImageFormat.Jpeg))
                tlogo.ScalePercent(11)
                tlogo.Alignment = 1
                cell0 = New PdfPCell()
                cell0.BorderWidth = 1
                cell0.Colspan = 3
                cell0.AddElement(tlogo)
                table0.AddCell(cell0)
            Else
                tlogo = Image.GetInstance(ImagemNoFormato(Funcoes.dadosConfigurador.LogoEmpresa, ImageFormat.Jpeg))
                tlogo.ScalePercent(19)
                tlogo.Alignment = 1
                cell0 = New PdfPCell()
                cell0.BorderWidth = 1
                cell0.Colspan = 3
                cell0.AddElement(tlogo)
                table0.AddCell(cell0)
            End If

            ' Provider block, filled from the loaded company data rather than from nota.
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 9
            cell0.PaddingBottom = 8
            paragrafo = New Paragraph(New Phrase("PRESTADOR DE SERVIÇOS", New Font(Font.HELVETICA, 9, Font.BOLD, BaseColor.BLACK)))
            paragrafo.Alignment = 1
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add((New Phrase("Nome/Razão Social: ", tinypFont)))
            paragrafo.Add(New Phrase(Funcoes.NZ(Funcoes.dadosEmpresa.RazaoSocial, "").ToString().Trim().ToUpper(), tinypFontLeft))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add(New Phrase("CPF/CNPJ:   ", tinypFont))
            ' PadRight fills the CNPJ with spaces so the municipal registration label is pushed to
            ' the right. With a proportional font this only approximates a column, so the pad
            ' widths here (78, 30, 25, 17) are layout spacing, not field lengths.
            paragrafo.Add(New Phrase(Funcoes.NZ(Funcoes.dadosEmpresa.CNPJ, "").ToString().Trim().PadRight(78, " "c), tinypFontLeft))
            paragrafo.Add(New Phrase("Inscrição Municipal: ", tinypFont))
            paragrafo.Add(New Phrase(Funcoes.NZ(Funcoes.dadosEmpresa.IM, "").ToString().Trim(), tinypFontLeft))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add(New Phrase("Endereço:  ", tinypFont))
            paragrafo.Add(New Phrase(Funcoes.NZ(Funcoes.dadosEmpresa.Endereco, "").ToString().Trim().ToUpper() + " - " + Funcoes.NZ(Funcoes.dadosEmpresa.Bairro, "").ToString().Trim().ToUpper() + " - CEP " + Funcoes.NZ(Funcoes.dadosEmpresa.CEP, "").ToString().Trim().ToUpper(), tinypFontLeft))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            ' 'Complemento' prints only its label; this line adds no complement value.
            paragrafo.Add(New Phrase("Complemento: ".PadRight(30, " "c), tinypFont))
            paragrafo.Add(New Phrase("Telefone: ", tinypFont))
            paragrafo.Add(New Phrase(Funcoes.NZ(Funcoes.dadosEmpresa.Telefone, "").ToString().Trim().PadRight(25, " "c), tinypFontLeft))
            paragrafo.Add(New Phrase("E-mail:  ", tinypFont))
            ' Left cuts the e-mail to at most 50 characters; shorter values are printed unchanged.
            paragrafo.Add(New Phrase(Left(Funcoes.NZ(Funcoes.dadosEmpresa.Email, "").ToString().Trim(), 50), tinypFontLeft))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add(New Phrase("Município: ", tinypFont))

            ' _cidade is the company city, accent-free, trimmed and uppercase. It is reused for
            ' the tax-regime label and for choosing the consult address, so those comparisons use
            ' plain spellings such as GRAVATAI.
            Dim _cidade = Funcoes.RemoveAcentos(Funcoes.NZ(Funcoes.dadosEmpresa.Cidade, "").ToString().Trim().ToUpper())
            Dim _UF = Funcoes.NZ(Funcoes.dadosEmpresa.Estado, "").ToString().Trim().ToUpper()
            Dim _codIBGE = Municipio.ObtemCodigoIbge(_cidade, _UF)

            ' Pads the 'code - city/UF' text to at least 50 characters, then caps it at 80. A
            ' 20-character value gains 30 spaces; a 95-character value is cut to 80.
            paragrafo.Add(New Phrase(Left((_codIBGE + " - " + _cidade + "/" + _UF).PadRight(50, " "c), 80), tinypFontLeft))
            paragrafo.Add(New Phrase("UF: ", tinypFont))
            paragrafo.Add(New Phrase(_UF.PadRight(17, " "c), tinypFontLeft))
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)
            ' Customer block, spanning all 12 columns and filled from nota.
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 12
            cell0.PaddingBottom = 8
            paragrafo = New Paragraph(New Phrase("TOMADOR DE SERVIÇOS", New Font(Font.HELVETICA, 9, Font.BOLD, BaseColor.BLACK)))
            paragrafo.Alignment = 1
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add(New Phrase("Nome/Razão Social: ", tinypFont))
            paragrafo.Add(New Phrase(Funcoes.NZ(nota.ClienteRazaoSocial, "").ToString().Trim().ToUpper(), tinypFontLeft))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add(New Phrase("CPF/CNPJ:  ", tinypFont))
            ' The pad widths here (142, and 161 below) are much larger than in the provider block
            ' because this cell spans 12 columns instead of 9.
            paragrafo.Add(New Phrase(Funcoes.NZ(nota.NotaCGCCPF, "").ToString().Trim().PadRight(142, " "c), tinypFontLeft))
            paragrafo.Add(New Phrase("Inscrição Municipal: ", tinypFont))
            paragrafo.Add(New Phrase(Funcoes.NZ(nota.ClienteInscricaoMunicipal, "").ToString().Trim(), tinypFontLeft))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add(New Phrase("Endereço:  ", tinypFont))
            paragrafo.Add(New Phrase(Funcoes.NZ(nota.NotaEndereco, "").ToString().Trim().ToUpper() + ", " + Funcoes.NZ(nota.NotaEnderecoLogradouroNumero, "").ToString().Trim().ToUpper() + " - " + Funcoes.NZ(nota.NotaBairro, "").ToString().Trim().ToUpper() + " - CEP: " + Funcoes.NZ(nota.NotaCEP, "").ToString().Trim().ToUpper(), tinypFontLeft))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add(New Phrase("Complemento ".PadRight(161, " "c), tinypFont))
            paragrafo.Add(New Phrase("Telefone ", tinypFont))
            paragrafo.Add(New Phrase(Funcoes.NZ(nota.NotaTelefone, "").ToString().Trim(), tinypFontLeft))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add(New Phrase("Município: ", tinypFont))

            ' The customer city is only trimmed and uppercased; its accents are kept when it is
            ' passed to the IBGE lookup.
            Dim cidade = Funcoes.NZ(nota.NotaCidade, "").ToString().Trim().ToUpper()
            Dim estado = Funcoes.NZ(nota.NotaEstado, "").ToString().Trim().ToUpper()
            Dim codIBGE = Municipio.ObtemCodigoIbge(cidade, estado)

            paragrafo.Add(New Phrase(Left((codIBGE + " - " + cidade + "/" + estado).PadRight(50, " "c), 80), tinypFontLeft))
            paragrafo.Add(New Phrase("UF: ", tinypFont))
            paragrafo.Add(New Phrase(estado.PadRight(17, " "c), tinypFontLeft))
            paragrafo.Add(New Phrase("E-mail: ", tinypFont))
            paragrafo.Add(New Phrase(Left(Funcoes.NZ(nota.ClienteEmailNotaDigital, "").ToString().Trim(), 50), tinypFontLeft))
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)
            ' The description block has a 200-point minimum height, so a short text still leaves a
            ' fixed area. Its content comes from DiscriminacaoServicos.
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.MinimumHeight = 200
            cell0.Colspan = 12
            paragrafo = New Paragraph(New Phrase("DISCRIMINAÇÃO DOS SERVIÇOS", New Font(Font.HELVETICA, 9, Font.BOLD, BaseColor.BLACK)))
            paragrafo.Alignment = 1
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph()
            paragrafo.Add(New Phrase(DiscriminacaoServicos(nota), tinypFont))
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.MinimumHeight = 50
            cell0.Colspan = 12
            ' The service item code comes from the note, with the configurator's default item
            ' given to NZ as the fallback. The code drives two lookups: its description in
            ' TipoServiços, and the municipal tax code in CodigosTributacaoNFSe for the current
            ' company. Single quotes are doubled so the code can sit inside a quoted SQL literal.
            Dim codServico As String = Funcoes.NZ(nota.ItemListaServico, Funcoes.dadosConfigurador.ItemListaServico.ToString().Trim())
            Dim DescrServico As String = Funcoes.NZ(Funcoes.pesquisa("Descrição", "TipoServiços", "Código='" + codServico.Replace("'", "''") + "'"), "")
            Dim codtributacao As String = Funcoes.NZ(Funcoes.pesquisa("CodigoTributacaoMunicipio", "CodigosTributacaoNFSe", String.Format("CodEmpresa = '{0}' AND ItemListaServico = '{1}'", Funcoes.dadosEmpresa.CodEmpresa, codServico.Replace("'", "''"))), "")
            Dim descrcodTribut As String() = codtributacao.Split("-"c)
            ' A tax code stored as 'code-description' with exactly one hyphen is cut to its code
            ' part. Values with no hyphen, or with several, are printed as stored.
            If descrcodTribut.Length = 2 Then codtributacao = descrcodTribut(0).ToString()
            paragrafo = New Paragraph()
            paragrafo.Add((New Phrase("Código do Serviço: ", tinypFont)))
            ' Prints the first two and last two characters of the item code joined by a dot, so
            ' '1401' becomes '14.01'. The municipal code and the description follow.
            paragrafo.Add(New Phrase(Left(codServico, 2) + "." + Right(codServico, 2) + " / " + codtributacao + " - " + DescrServico, tinypFontLeft))
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 12
            paragrafo = New Paragraph(New Phrase("TRIBUTOS FEDERAIS", New Font(Font.HELVETICA, 9, Font.BOLD, BaseColor.BLACK)))
            paragrafo.Alignment = 1
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)

            ' Each amount is rounded by passing it through a formatted string: money to 2
            ' decimals, rates to 4. The PIS, COFINS, INSS, IR and CSLL percentages are divided by
            ' 100 into fractions; the ISS rate is used as stored, without that division.
            Dim ValorServicos = CDec(Format(nota.ValorBaseISS, "0.00"))
            Dim ValorTotalNota = CDec(Format(nota.ValorTotalNota, "0.00"))
            Dim PercentualPIS = CDec(Format(Funcoes.NZ(nota.PercentualPIS, 0) / 100, "0.0000"))
            Dim PercentualCOFIS = CDec(Format(Funcoes.NZ(nota.PercentualCOFINS, 0) / 100, "0.0000"))
            Dim PercentualINSS = CDec(Format(Funcoes.NZ(nota.PercentualINSS, 0) / 100, "0.0000"))
            Dim PercentualIRPS = CDec(Format(Funcoes.NZ(nota.PercentualIRPF, 0) / 100, "0.0000"))
            Dim PercentualCSLL = CDec(Format(Funcoes.NZ(nota.PercentualCSLL, 0) / 100, "0.0000"))
            Dim PercentualISS = CDec(Format(Funcoes.NZ(nota.PercentualISS, 0), "0.0000"))
            ' Retentions are calculated on ValorBaseISS but subtracted from ValorLiquido, which
            ' starts from the note total. The two starting points differ whenever the ISS base is
            ' not the full total.
            Dim TotalRetencoesFederais As Decimal = CDec(Format(0, "0.00"))
            Dim ValorLiquido As Decimal = CDec(Format(Funcoes.NZ(nota.ValorTotalNota, 0), "0.00"))

            ' Nothing assigned to a Decimal is 0, so a tax whose Deduz flag is off stays 0. When
            ' the flag is set, amount = base × fraction, rounded to 4 and then 2 decimals, and the
            ' fraction is turned back into a percent for the label. Example: base 1000.00 with
            ' PercentualPIS 0.65 gives fraction 0.0065, amount 6.5000 then 6.50, and label rate
            ' 0.65. The 6.50 is added to the federal total and taken off the net value. COFINS,
            ' INSS, IR and CSLL repeat the same steps.
            Dim PISValor As Decimal = Nothing
            If nota.DeduzPIS Then
                PISValor = CDec(Format(ValorServicos * PercentualPIS, "0.0000"))
                PercentualPIS = CDec(Format(PercentualPIS * 100, "0.00"))
                PISValor = CDec(Format(PISValor, "0.00"))
                TotalRetencoesFederais = TotalRetencoesFederais + PISValor
                ValorLiquido = ValorLiquido - PISValor
            End If

            Dim COFINSValor As Decimal = Nothing
            If nota.DeduzCOFINS Then
                COFINSValor = CDec(Format(ValorServicos * PercentualCOFIS, "0.0000"))
                PercentualCOFIS = CDec(Format(PercentualCOFIS * 100, "0.00"))
                COFINSValor = CDec(Format(COFINSValor, "0.00"))
                TotalRetencoesFederais = TotalRetencoesFederais + COFINSValor
                ValorLiquido = ValorLiquido - COFINSValor
            End If

            Dim INSSValor As Decimal = Nothing
            If nota.DeduzINSS Then
                INSSValor = CDec(Format(ValorServicos * PercentualINSS, "0.0000"))
                PercentualINSS = CDec(Format(PercentualINSS * 100, "0.00"))
                INSSValor = CDec(Format(INSSValor, "0.00"))
                TotalRetencoesFederais = TotalRetencoesFederais + INSSValor
                ValorLiquido = ValorLiquido - INSSValor
            End If

            Dim IRPSValor As Decimal = Nothing
            If nota.DeduzIRPF Then
                IRPSValor = CDec(Format(ValorServicos * PercentualIRPS, "0.0000"))
                PercentualIRPS = CDec(Format(PercentualIRPS * 100, "0.00"))
                IRPSValor = CDec(Format(IRPSValor, "0.00"))
                TotalRetencoesFederais = TotalRetencoesFederais + IRPSValor
                ValorLiquido = ValorLiquido - IRPSValor
            End If

            Dim CSLLValor As Decimal = Nothing
            If nota.DeduzCSLL Then
                CSLLValor = CDec(Format(ValorServicos * PercentualCSLL, "0.0000"))
                PercentualCSLL = CDec(Format(PercentualCSLL * 100, "0.00"))
                CSLLValor = CDec(Format(CSLLValor, "0.00"))
                TotalRetencoesFederais = TotalRetencoesFederais + CSLLValor
                ValorLiquido = ValorLiquido - CSLLValor
            End If

            ' ISS is calculated whenever its rate is non-zero, whatever DeduzISS says, and the
            ' ISSQN box always shows it. DeduzISS only decides whether ISS is subtracted from the
            ' net value. ISS is never added to TotalRetencoesFederais.
            Dim ISSValor As Decimal = Nothing
            If PercentualISS <> 0D Then
                ISSValor = CDec(Format(ValorServicos * PercentualISS, "0.0000"))
                PercentualISS = CDec(Format(PercentualISS * 100, "0.00"))
                ISSValor = CDec(Format(ISSValor, "0.00"))
                If nota.DeduzISS Then
                    ValorLiquido = ValorLiquido - ISSValor
                End If
            End If

            ' A five-cell strip, one cell per federal tax, locked to the same 550 points as
            ' table0. It is placed in a padding-free 12-column host cell so it fills the row
            ' exactly.
            Dim tableFed As PdfPTable = New PdfPTable(5)
            tableFed.TotalWidth = 550.0F
            tableFed.LockedWidth = True
            tableFed.WidthPercentage = 100
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            ' The label needs a percent in both cases. When the tax was deducted, PercentualPIS
            ' was already multiplied by 100 above; otherwise it is still a fraction and is
            ' multiplied here. A zero rate prints the fixed text '0,0%)'. The amount below shows
            ' the value only when the tax was deducted, and '0,00' otherwise.
            paragrafo = New Paragraph(New Phrase("PIS (" + If(PercentualPIS <> 0D, If(nota.DeduzPIS, PercentualPIS, CDec(Format(PercentualPIS * 100, "0.00"))) & "%)", "0,0%)"), tinypFont))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            ' ToString("C") follows the current culture. Removing 'R$ ' and adding it back by hand
            ' only works when the culture prefixes amounts with exactly 'R$ '. Every money value
            ' in this method uses the same pattern.
            paragrafo = New Paragraph(New Phrase("R$ " + If(nota.DeduzPIS, PISValor.ToString("C").Replace("R$ ", ""), "0,00"), tinypFontLeft))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            tableFed.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            paragrafo = New Paragraph(New Phrase("COFINS (" + If(PercentualCOFIS <> 0D, If(nota.DeduzCOFINS, PercentualCOFIS, CDec(Format(PercentualCOFIS * 100, "0.00"))) & "%)", "0,0%)"), tinypFont))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase("R$ " + If(nota.DeduzCOFINS, COFINSValor.ToString("C").Replace("R$ ", ""), "0,00"), tinypFontLeft))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            tableFed.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            paragrafo = New Paragraph(New Phrase("IR (" + If(PercentualIRPS <> 0D, If(nota.DeduzIRPF, PercentualIRPS, CDec(Format(PercentualIRPS * 100, "0.00"))) & "%)", "0,0%)"), tinypFont))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase("R$ " + If(nota.DeduzIRPF, IRPSValor.ToString("C").Replace("R$ ", ""), "0,00"), tinypFontLeft))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            tableFed.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            paragrafo = New Paragraph(New Phrase("INSS (" + If(PercentualINSS <> 0D, If(nota.DeduzINSS, PercentualINSS, CDec(Format(PercentualINSS * 100, "0.00"))) & "%)", "0,0%)"), tinypFont))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase("R$ " + If(nota.DeduzINSS, INSSValor.ToString("C").Replace("R$ ", ""), "0,00"), tinypFontLeft))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            tableFed.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            paragrafo = New Paragraph(New Phrase("CSLL (" + If(PercentualCSLL <> 0D, If(nota.DeduzCSLL, PercentualCSLL, CDec(Format(PercentualCSLL * 100, "0.00"))) & "%)", "0,0%)"), tinypFont))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase("R$ " + If(nota.DeduzCSLL, CSLLValor.ToString("C").Replace("R$ ", ""), "0,00"), tinypFontLeft))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0F, 1.5F)
            cell0.AddElement(paragrafo)
            tableFed.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 12
            cell0.Padding = 0
            cell0.AddElement(tableFed)
            table0.AddCell(cell0)
            ' Two-column label/value sub-table with widths in the ratio 2.4 to 1.5. The same array
            ' is reused for the ISSQN box so both boxes line up.
            Dim tableDetalhamento As PdfPTable = New PdfPTable(2)
            Dim arrWidth = New Single() {2.4F, 1.5F}
            tableDetalhamento.WidthPercentage = 100.0F
            tableDetalhamento.SetWidths(arrWidth)
            ' Inner cells use Border 0, so only the host cell's border is drawn.
            cell0 = New PdfPCell()
            cell0.Border = 0
            cell0.Colspan = 2
            paragrafo = New Paragraph(New Phrase("Detalhamento de Valores - Prestador dos Serviços", tinypFontLeft))
            paragrafo.Alignment = 1
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("Valor dos Serviços", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)

            ' 'Valor dos Serviços' shows the note total (ValorTotalNota), not ValorBaseISS, which
            ' the tax amounts were calculated on.
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase(ValorTotalNota.ToString("C").Replace("R$ ", ""), tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            ' Both discounts and 'Outras Retenções' are always printed as 0,00; no field of nota
            ' feeds them.
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("(-) Desconto Incondicionado", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("0,00", tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("(-) Desconto Condicionado", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("0,00", tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("(-) Retenções Federais", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            ' The sum of the federal amounts deducted above; it is 0 when no Deduz flag is set.
            paragrafo = New Paragraph(New Phrase(TotalRetencoesFederais.ToString("C").Replace("R$ ", ""), tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("(-) Outras Retenções", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("0,00", tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            cell0.PaddingBottom = 5
            paragrafo = New Paragraph(New Phrase("(-) ISS Retido", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            cell0.PaddingBottom = 5
            ' Shows the ISS amount only when DeduzISS is set, matching when it was subtracted from
            ' ValorLiquido.
            paragrafo = New Paragraph(New Phrase(If(nota.DeduzISS, ISSValor.ToString("C").Replace("R$ ", ""), "0,00"), tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            cell0.PaddingTop = 5
            paragrafo = New Paragraph(New Phrase("(=) Valor Líquido", tinypFontLeft))
            paragrafo.Alignment = 0
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            cell0.BorderWidth = 1
            cell0.PaddingTop = 5
            ' Net value = total − deducted federal taxes − ISS, if ISS is deducted. Example: total
            ' and base 1000.00, with only PIS at 0.65 deducted, gives 1000.00 − 6.50 = 993.50.
            paragrafo = New Paragraph(New Phrase(ValorLiquido.ToString("C").Replace("R$ ", ""), tinypFontLeft))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            tableDetalhamento.AddCell(cell0)
            ' This row holds the values box (5 columns), the other-information block (3) and the
            ' ISSQN box (4), for a total of 12.
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 5
            cell0.Padding = 0
            cell0.AddElement(tableDetalhamento)
            table0.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 3
            cell0.PaddingBottom = 5
            paragrafo = New Paragraph(New Phrase("Outras Informações", tinypFontLeft))
            paragrafo.Alignment = 1
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase("Natureza da Operação", tinypFont))
            paragrafo.Alignment = 1
            cell0.AddElement(paragrafo)
            ' The second part of MunicipioPrestacao's result, the operation type with its
            ' description. It is empty when the split produced only one element.
            paragrafo = New Paragraph(New Phrase(If(dados.Length > 1, dados(1).ToString(), ""), tinypFont))
            paragrafo.Alignment = 1
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase("  "))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase("Regime Especial de Tributação", tinypFont))
            paragrafo.Alignment = 1
            cell0.AddElement(paragrafo)
            ' Uses the accent-free company city, so the Caxias do Sul regime table is chosen by
            ' its plain uppercase spelling.
            paragrafo = New Paragraph(New Phrase(RegimeEspecialTributacao(_cidade, Funcoes.dadosConfigurador.RegimeTributacao), tinypFont))
            paragrafo.Alignment = 1
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase("  ", tinypFont))
            cell0.AddElement(paragrafo)
            ' The spaces inside the literals line up 'Sim'/'Não' roughly in a column. The values
            ' are booleans from the company and configurator data.
            paragrafo = New Paragraph(New Phrase("Opção Simples Nacional             " + If(Funcoes.dadosEmpresa.OptanteSimples, "Sim", "Não"), tinypFont))
            cell0.AddElement(paragrafo)
            paragrafo = New Paragraph(New Phrase("Incentivador Cultural                   " + If(Funcoes.dadosConfigurador.IncentivoCulturalFiscal, "Sim", "Não"), tinypFont))
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)
            ' ISSQN box: the calculation base is the note total, and the deduction and discount
            ' lines are printed as 0,00.
            Dim tableCalculoISSQN As PdfPTable = New PdfPTable(2)
            tableCalculoISSQN.WidthPercentage = 100.0F
            tableCalculoISSQN.SetWidths(arrWidth)
            cell0 = New PdfPCell()
            cell0.Border = 0
            cell0.Colspan = 2
            paragrafo = New Paragraph(New Phrase("Cálculo Do ISSQN devido no Município", tinypFontLeft))
            paragrafo.Alignment = 1
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("Valor dos Serviços", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase(ValorTotalNota.ToString("C").Replace("R$ ", ""), tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("(-) Deduções permitidas em", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("0,00", tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("(-) Desconto Incondicionado", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("0,00", tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("(=) Base de Cálculo", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase(ValorTotalNota.ToString("C").Replace("R$ ", ""), tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            paragrafo = New Paragraph(New Phrase("(x) Alíquota (%)", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            ' This If returns Object. A non-zero rate (already multiplied by 100 above) prints as
            ' the Decimal's own text, and zero prints the literal '0,00'.
            paragrafo = New Paragraph(New Phrase(If(PercentualISS <> 0D, PercentualISS, "0,00"), tinypFont))
            paragrafo.Alignment = 2
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            cell0.PaddingBottom = 5
            paragrafo = New Paragraph(New Phrase("ISS a reter", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            cell0.PaddingBottom = 5
            ' Tells the reader whether the ISS shown below was withheld; the value line itself
            ' does not depend on it.
            paragrafo = New Paragraph(New Phrase(If(nota.DeduzISS, "Sim", "Não"), tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            cell0.PaddingTop = 5
            paragrafo = New Paragraph(New Phrase("(=) Valor ISS", tinypFontLeft))
            paragrafo.Alignment = 0
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.Border = 0
            ' The ISS value is printed whenever it was calculated, whether or not it was withheld.
            paragrafo = New Paragraph(New Phrase(If(ISSValor <> 0D, ISSValor.ToString("C").Replace("R$ ", ""), "0,00"), tinypFontLeft))
            paragrafo.Alignment = 2
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            tableCalculoISSQN.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 4
            cell0.Padding = 0
            cell0.AddElement(tableCalculoISSQN)
            table0.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 12
            cell0.PaddingBottom = 5
            ' Full-width total line. Here ToString("C") keeps the culture's currency symbol
            ' instead of stripping it.
            paragrafo = New Paragraph(New Phrase("VALOR TOTAL DA NOTA = " + ValorTotalNota.ToString("C"), New Font(Font.HELVETICA, 9, Font.BOLD, BaseColor.BLACK)))
            paragrafo.Alignment = 1
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            table0.AddCell(cell0)
            cell0 = New PdfPCell()
            cell0.BorderWidth = 1
            cell0.Colspan = 12
            cell0.MinimumHeight = 50
            paragrafo = New Paragraph(New Phrase("OUTRAS INFORMAÇÕES", New Font(Font.HELVETICA, 9, Font.BOLD, BaseColor.BLACK)))
            paragrafo.Alignment = 1
            paragrafo.SetLeading(0.5F, 1)
            cell0.AddElement(paragrafo)
            ' A fixed disclaimer, followed by a city-specific consult address in blue.
            paragrafo = New Paragraph(New Phrase("OBS.: Esta nota não corresponde ao documento fiscal original. A NFS-e pode ser consultada junto ao site da prefeitura: ", tinypFont))
            paragrafo.Alignment = 0
            cell0.AddElement(paragrafo)

            ' Chooses the address by the accent-free company city. Most cities get a fixed
            ' address; GRAVATAI prints nota.UrlNFSe, the note's own address. XANGRI-LA has a
            ' header logo but no case here, so it gets only the disclaimer.
            Select Case _cidade
                Case "PORTO ALEGRE"
                    paragrafo = New Paragraph(New Phrase("https://nfe.portoalegre.rs.gov.br/nfse/pages/consultaNFS-e_cidadao.jsf", tinypFontBlue))
                    paragrafo.Alignment = 0
                    cell0.AddElement(paragrafo)

                Case "CANOAS"
                    paragrafo = New Paragraph(New Phrase("https://www.e-nfs.com.br/e-nfs_canoas/index.jsp", tinypFontBlue))
                    paragrafo.Alignment = 0
                    cell0.AddElement(paragrafo)

                Case "CAXIAS DO SUL"
                    paragrafo = New Paragraph(New Phrase("https://nfse.caxias.rs.gov.br/portal/consulta.jspx?nf=0", tinypFontBlue))
                    paragrafo.Alignment = 0
                    cell0.AddElement(paragrafo)

                Case "ITAJAI"
                    paragrafo = New Paragraph(New Phrase("http://nfse.itajai.sc.gov.br/nfse/jsp/nfs/nfp/externo/consulta.jsp", tinypFontBlue))
                    paragrafo.Alignment = 0
                    cell0.AddElement(paragrafo)

                Case "NOVO HAMBURGO"
                    paragrafo = New Paragraph(New Phrase("http://free.notaeletronica.com.br/novohamburgo/NotaDigital/VerificaAutenticidade.aspx", tinypFontBlue))
                    paragrafo.Alignment = 0
                    cell0.AddElement(paragrafo)

                Case "PAROBE"
                    paragrafo = New Paragraph(New Phrase("https://nfse.parobe.rs.gov.br/portal/consulta.jspx?nf=0", tinypFontBlue))
                    paragrafo.Alignment = 0
                    cell0.AddElement(paragrafo)

                Case "GRAVATAI"
                    paragrafo = New Paragraph(New Phrase(nota.UrlNFSe, tinypFontBlue))
                    paragrafo.Alignment = 0
                    cell0.AddElement(paragrafo)

            End Select

            ' table0 is added once, after all rows exist. Close then finishes the PDF while the
            ' FileStream from the Using block is still open.
            table0.AddCell(cell0)
            pdfDoc.Add(table0)
            pdfDoc.Close()
            End Using

        End Sub

        ''' <summary>
        ''' Maps a two-digit IBGE state code to its UF abbreviation, for example '43' to 'RS'. The
        ''' String parameter is compared with Integer cases, so VB converts it to a number.
        ''' Non-numeric input, including an empty string, throws during that conversion inside Try;
        ''' a message box shows the error and the function returns an empty string. An unknown
        ''' numeric code reaches Case Else.
        ''' </summary>
        Public Shared Function BuscaSiglaEstado(codEstado As String) As String
            Dim siglaEstado As String = ""
            Try
                Select Case codEstado
                    Case 11                             'Rondônia
                        siglaEstado = "RO"
                    Case 12                             'Acre
                        siglaEstado = "AC"
                    Case 13                             'Amazonas
                        siglaEstado = "AM"
                    Case 14                             'Roraima
                        siglaEstado = "RR"
                    Case 15                             'Pará
                        siglaEstado = "PA"
                    Case 16                             'Amapá
                        siglaEstado = "AP"
                    Case 17                             'Tocantins
                        ' Returned in mixed case as 'To'; the callers in this class apply ToUpper,
                        ' which gives 'TO'.
                        siglaEstado = "To"
                    Case 21                             'Maranhão
                        siglaEstado = "MA"
                    Case 22                             'Piauí
                        siglaEstado = "PI"
                    Case 23                             'Ceará
                        siglaEstado = "CE"
                    Case 24                             'Rio Grande do Norte
                        siglaEstado = "RN"
                    Case 25                             'Paraíba
                        siglaEstado = "PB"
                    Case 26                             'Pernambuco
                        siglaEstado = "PE"
                    Case 27                             'Alagoas
                        siglaEstado = "AL"
                    Case 28                             'Sergipe
                        siglaEstado = "SE"
                    Case 29                             'Bahia
                        siglaEstado = "BA"
                    Case 31                             'Minas Gerais
                        siglaEstado = "MG"
                    Case 32                             'Espírito Santo
                        siglaEstado = "ES"
                    Case 33                             'Rio de Janeiro
                        siglaEstado = "RJ"
                    Case 35                             'São Paulo
                        siglaEstado = "SP"
                    Case 41                             'Paraná
                        siglaEstado = "PR"
                    Case 42                             'Santa Catarina
                        siglaEstado = "SC"
                    Case 43                             'Rio Grande do Sul
                        siglaEstado = "RS"
                    Case 50                             'Mato Grosso do Sul
                        siglaEstado = "MS"
                    Case 51                             'Mato Grosso
                        siglaEstado = "MT"
                    Case 52                             'Goiás
                        siglaEstado = "GO"
                    Case 53                             'Distrito Federal
                        siglaEstado = "DF"
                    Case Else
                        ' The Integer 0 is converted to the String '0' on assignment, so unknown
                        ' numeric codes return '0'.
                        siglaEstado = 0
                End Select
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Informação")
            End Try
            Return siglaEstado
        End Function

        ''' <summary>
        ''' Turns a regime code into 'code - label'. Caxias do Sul, matched on its accent-free
        ''' uppercase name, uses its own table of codes 1 to 3; every other city uses the table of
        ''' codes 0 to 6. A code outside the chosen table returns an empty string, so the PDF shows
        ''' a blank regime line.
        ''' </summary>
        Public Shared Function RegimeEspecialTributacao(ByVal cidade As String, ByVal regimeEspecial As String) As String
            Dim tributacao As String = ""

            If cidade = "CAXIAS DO SUL" Then
                Select Case regimeEspecial
                    Case "1" : tributacao = "1 - Simples Nacional"
                    Case "2" : tributacao = "2 - SIMEI"
                    Case "3" : tributacao = "3 - Normal"
                End Select
            Else
                Select Case regimeEspecial
                    Case "0" : tributacao = "0 - Nenhum"
                    Case "1" : tributacao = "1 - Microempresa municipal"
                    Case "2" : tributacao = "2 - Estimativa"
                    Case "3" : tributacao = "3 - Sociedade de profissionais"
                    Case "4" : tributacao = "4 - Cooperativa"
                    Case "5" : tributacao = "5 - Microempresário Individual (MEI)"
                    Case "6" : tributacao = "6 - Microempresário e Empresa de Pequeno Porte (Me EPP)"

                End Select
            End If

            Return tributacao
        End Function

        ''' <summary>
        ''' Returns two parts joined by '|': the service municipality as 'IBGE code - NAME/UF', then
        ''' the operation type as 'code - description'. Example: type '2' for a Caxias do Sul
        ''' company, with a customer whose code is 4312345, gives '4312345 - NAME/RS|2 -
        ''' description'. The municipality part is empty for company cities not handled below and
        ''' for type codes a branch does not cover. On any exception a message box is shown and the
        ''' text built so far is returned, which can be empty.
        ''' </summary>
        Public Shared Function MunicipioPrestacao(ByVal nota As NotaDadosRelatorio) As String
            Dim codIBGE As String = ""
            Dim codIBGECliente As String = ""
            Dim Estado As String = ""
            Dim Cidade As String = ""
            Dim CidadeCliente As String = ""
            Dim EstadoCliente As String = ""
            Dim StrMunicipio As String = ""

            Try
                ' Operation type precedence: the note's NotaTipoISS first, then the customer's
                ' ClienteTipoISS, then the configurator's NaturezaOperacao. VB treats Nothing as
                ' equal to String.Empty, so a missing customer value also reaches the last
                ' fallback.
                Dim _tipoIss As String = If(Funcoes.NZ(nota.NotaTipoISS, "") <> String.Empty,
                                            nota.NotaTipoISS,
                                            nota.ClienteTipoISS)
                If _tipoIss = String.Empty Then : _tipoIss = Funcoes.dadosConfigurador.NaturezaOperacao
                End If
                CidadeCliente = Funcoes.RemoveAcentos(nota.ClienteCidade.Trim().ToUpper())
                EstadoCliente = nota.ClienteEstado.Trim().ToUpper()
                ' When the note has no delivery address, the delivery city and state fall back to
                ' the customer's; otherwise the note's own city and state are used. codIBGE
                ' follows that choice, while codIBGECliente always comes from the customer.
                Dim endNota = Funcoes.RemoveAcentos(nota.NotaEndereco.Trim()).ToUpper()
                Cidade = If(endNota = String.Empty, CidadeCliente, Funcoes.RemoveAcentos(nota.NotaCidade.Trim().ToUpper()))
                Estado = If(endNota = String.Empty, EstadoCliente, nota.NotaEstado.Trim().ToUpper())
                codIBGE = Municipio.ObtemCodigoIbge(Cidade, Estado)
                codIBGECliente = Municipio.ObtemCodigoIbge(CidadeCliente, EstadoCliente)

                ' These branches compare the company city as stored, not an accent-free copy, so
                ' it must match the literals exactly.
                If Funcoes.dadosEmpresa.Cidade = "PORTO ALEGRE" Then
                    ' Type 1 for a SYNOZA unit prints the company's own municipality.
                    If Funcoes.dadosEmpresa.UnidadeSYNOZA And _tipoIss = "1" Then
                        StrMunicipio = Funcoes.dadosEmpresa.IBGE + " - " + Funcoes.dadosEmpresa.Cidade + "/" + Funcoes.dadosEmpresa.UF.ToUpper
                    Else
                        ' A 7-digit IBGE code splits into 2 state digits and 5 municipality digits
                        ' for the lookup. The UF suffix is taken from the same codIBGE.
                        StrMunicipio = codIBGE & " - " & Funcoes.NZ(Funcoes.pesquisa("NomeMunic", "MunicípiosIBGE", "Uf='" & Left(codIBGE, 2) & "' AND Munic='" & Right(codIBGE, 5) & "'"), "").ToString().ToUpper()
                        StrMunicipio = StrMunicipio & "/" & BuscaSiglaEstado(Left(codIBGE, 2)).ToUpper
                    End If
                ElseIf Funcoes.dadosEmpresa.Cidade = "CANOAS" Then
                    ' Canoas always uses the delivery municipality, whatever the operation type.
                    StrMunicipio = codIBGE & " - " & Funcoes.NZ(Funcoes.pesquisa("NomeMunic", "MunicípiosIBGE", "Uf='" & Left(codIBGE, 2) & "' AND Munic='" & Right(codIBGE, 5) & "'"), "").ToString().ToUpper()
                    StrMunicipio = StrMunicipio & "/" & BuscaSiglaEstado(Left(codIBGE, 2)).ToUpper
                ElseIf Funcoes.dadosEmpresa.Cidade = "CAXIAS DO SUL" Then
                    ' Caxias do Sul: type 1 prints the company's municipality and type 2 the
                    ' customer's. Any other type leaves the municipality part empty.
                    If _tipoIss = "1" Then
                        StrMunicipio = Funcoes.dadosEmpresa.IBGE + " - " + Funcoes.dadosEmpresa.Cidade + "/" + Funcoes.dadosEmpresa.UF.ToUpper
                    ElseIf _tipoIss = "2" Then
                        StrMunicipio = codIBGECliente & " - " & Funcoes.NZ(Funcoes.pesquisa("NomeMunic", "MunicípiosIBGE", "Uf='" & Left(codIBGECliente, 2) & "' AND Munic='" & Right(codIBGECliente, 5) & "'"), "").ToString().ToUpper()
                        StrMunicipio = StrMunicipio & "/" & BuscaSiglaEstado(Left(codIBGECliente, 2)).ToUpper
                    End If

                ElseIf Funcoes.dadosEmpresa.Cidade = "ITAJAI" Then
                    ' Itajaí treats both '1' and '101' as the company's own municipality; every
                    ' other type prints the customer's.
                    If _tipoIss = "1" Or _tipoIss = "101" Then
                        StrMunicipio = Funcoes.dadosEmpresa.IBGE + " - " + Funcoes.dadosEmpresa.Cidade + "/" + Funcoes.dadosEmpresa.UF.ToUpper
                    Else
                        StrMunicipio = codIBGECliente & " - " & Funcoes.NZ(Funcoes.pesquisa("NomeMunic", "MunicípiosIBGE", "Uf='" & Left(codIBGECliente, 2) & "' AND Munic='" & Right(codIBGECliente, 5) & "'"), "").ToString().ToUpper()
                        StrMunicipio = StrMunicipio & "/" & BuscaSiglaEstado(Left(codIBGECliente, 2)).ToUpper
                    End If

                ElseIf Funcoes.dadosEmpresa.Cidade = "NOVO HAMBURGO" Then
                    ' Novo Hamburgo: only type '1' maps to the company. Other types use the
                    ' customer's code, not the delivery one.
                    If _tipoIss = "1" Then
                        StrMunicipio = Funcoes.dadosEmpresa.IBGE + " - " + Funcoes.dadosEmpresa.Cidade + "/" + Funcoes.dadosEmpresa.UF.ToUpper
                    Else
                        StrMunicipio = codIBGECliente & " - " & Funcoes.NZ(Funcoes.pesquisa("NomeMunic", "MunicípiosIBGE", "Uf='" & Left(codIBGECliente, 2) & "' AND Munic='" & Right(codIBGECliente, 5) & "'"), "").ToString().ToUpper()
                        StrMunicipio = StrMunicipio & "/" & BuscaSiglaEstado(Left(codIBGECliente, 2)).ToUpper
                    End If
                End If


                ' Appends the type's description from DadosEntidades entity 221. The code is
                ' placed in the criteria unquoted, as a number. Example: '1' becomes '1 - '
                ' followed by the looked-up text.
                _tipoIss = _tipoIss & " - " & Funcoes.NZ(Funcoes.pesquisa("Descreve", "DadosEntidades", "CodEntidade=221 AND Codigo=" & _tipoIss), "")

                ' The '|' separator is what GerarNotaSynoza splits on; neither part should contain
                ' another '|'.
                StrMunicipio = StrMunicipio & "|" & _tipoIss

            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "MunicipioPrestacao"), MsgBoxStyle.Critical, "Erro")
            End Try
            Return StrMunicipio
        End Function

        ''' <summary>
        ''' Builds the text for the description block. It starts from the ten TextoNF lines, joined,
        ''' accent-free and uppercase. When SeparaServicos is on, that text is replaced by one line
        ''' per service from the service order or billing data. The due date may be appended, and an
        ''' approximate-tax line is always added. Lines are separated by a '#BR#' marker. No return
        ''' type is declared, so the String comes back as Object. On an error a message box is shown
        ''' and the text built so far is returned.
        ''' </summary>
        Public Shared Function DiscriminacaoServicos(ByVal nota As NotaDadosRelatorio)
            Dim strDataVencimento As String = ""
            Dim textoDiscriminacao As String = ""
            Dim ValorServConta As Decimal = 0

            Dim ListaServicosOs As ArrayList = Nothing
            Dim ListaServicosAdicionais As ArrayList = Nothing

            Try
                ' Takes the earliest due date among this spreadsheet's receivables, falling back
                ' to the grouped receivables when the first lookup gives an empty string. The date
                ' is reformatted to dd/MM/yyyy only when one is found.
                strDataVencimento = Funcoes.dMin("Vencimento", "ContasReceber", "Planílha=" & nota.Planilha)
                If strDataVencimento = String.Empty Then
                    strDataVencimento = Funcoes.dMin("Vencimento", "ContasReceberAgrupadas", "Planílha=" & nota.Planilha)
                End If

                If strDataVencimento <> String.Empty Then
                    strDataVencimento = Format(CDate(strDataVencimento), "dd/MM/yyyy")
                End If

                'Trabalhando a string para formar a discriminação
                textoDiscriminacao = Funcoes.RemoveAcentos(nota.TextoNF1.Trim() + " " + nota.TextoNF2.Trim() + " " +
                                          nota.TextoNF3.Trim() + " " + nota.TextoNF4.Trim() + " " + nota.TextoNF5.Trim() + " " +
                                          nota.TextoNF6.Trim() + " " + nota.TextoNF7.Trim() + " " + nota.TextoNF8.Trim() + " " +
                                          nota.TextoNF9.Trim() + " " + nota.TextoNF10.Trim()).ToUpper()

                'Lista de Discriminação
                Dim listaDescricao As New ArrayList
                ' listaDescricao keeps the ten lines separately. Only the FatLote/FatAvulso branch
                ' reads it, to name the contract item.
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF1.Trim().ToUpper()))
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF2.Trim().ToUpper()))
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF3.Trim().ToUpper()))
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF4.Trim().ToUpper()))
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF5.Trim().ToUpper()))
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF6.Trim().ToUpper()))
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF7.Trim().ToUpper()))
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF8.Trim().ToUpper()))
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF9.Trim().ToUpper()))
                listaDescricao.Add(Funcoes.RemoveAcentos(nota.TextoNF10.Trim().ToUpper()))

                'Lista de observações
                Dim listaObserv As New ArrayList
                listaObserv.Add(Funcoes.RemoveAcentos(nota.Observ1.Trim().ToUpper()))
                listaObserv.Add(Funcoes.RemoveAcentos(nota.Observ2.Trim().ToUpper()))
                listaObserv.Add(Funcoes.RemoveAcentos(nota.Observ3.Trim().ToUpper()))
                listaObserv.Add(Funcoes.RemoveAcentos(nota.Observ4.Trim().ToUpper()))
                listaObserv.Add(Funcoes.RemoveAcentos(nota.Observ5.Trim().ToUpper()))

                If nota.NotaPersonalizada = "True" Then
                    Dim listaDadosPersonalizado As New ArrayList
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT1.Trim().ToUpper()))
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT2.Trim().ToUpper()))
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT3.Trim().ToUpper()))
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT4.Trim().ToUpper()))
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT5.Trim().ToUpper()))
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT6.Trim().ToUpper()))
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT7.Trim().ToUpper()))
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT8.Trim().ToUpper()))
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT9.Trim().ToUpper()))
                    listaDadosPersonalizado.Add(Funcoes.RemoveAcentos(nota.PTXT10.Trim().ToUpper()))
                End If


                Dim discriminacaoObserv As String = Funcoes.RemoveAcentos(nota.Observ1.Trim() _
                                                       + " " + nota.Observ2.Trim() _
                                                       + " " + nota.Observ3.Trim() _
                                                       + " " + nota.Observ4.Trim() _
                                                       + " " + nota.Observ5.Trim()).ToUpper()

                'ListaObserver
                Dim listaAuxObserv As New ArrayList
                listaAuxObserv.Add(Funcoes.RemoveAcentos(nota.Observ1.Trim()))
                listaAuxObserv.Add(Funcoes.RemoveAcentos(nota.Observ2.Trim()))
                listaAuxObserv.Add(Funcoes.RemoveAcentos(nota.Observ3.Trim()))
                listaAuxObserv.Add(Funcoes.RemoveAcentos(nota.Observ4.Trim()))
                listaAuxObserv.Add(Funcoes.RemoveAcentos(nota.Observ5.Trim()))


                '-----------------------------Configurando o sistema para SEPARAR_SERVIÇOS--------------------------------------

                'Item de OS---------------------------------------------------------------------------------------------------------
                If nota.Operacao.Contains("OS") Then
                    ' For service-order notes, looks up the order by RPS number, series and
                    ' current company. If none is found, it retries using the note's spreadsheet
                    ' as PlaService. A result of 0 makes the next query filter on Planílha=0.
                    Dim planilhaOS As Integer = Funcoes.NZ(Funcoes.pesquisa("Planílha", "OSs", "NFServiços=" & nota.NumeroRPS & " And SérieServiços='" & nota.SerieRPS.Replace("'", "''") & "' AND Empresa=" & Val(Funcoes.vCODEMPRESA)), 0)
                    If planilhaOS = 0 Then : planilhaOS = Funcoes.NZ(Funcoes.pesquisa("Planílha", "OSs", "NFServiços=" & nota.NumeroRPS & " And SérieServiços='" & nota.SerieRPS.Replace("'", "''") & "' AND PlaService=" & nota.Planilha), 0)
                    End If
                    ' Only services flagged CobraCliente=1 are listed.
                    Dim drAux As DataRowCollection = Funcoes.retornarResultadoSELECT("SELECT Descrição, Quantidade, Unitário, Total FROM OSServiços WHERE Planílha=" & planilhaOS & " AND CobraCliente=1")
                    ' ItemOs is a Structure, so each Add boxes a copy. Reusing one variable across
                    ' iterations still produces distinct list entries.
                    Dim itensOs As New ItemOs
                    ListaServicosOs = New ArrayList
                    For Each row As DataRow In drAux
                        itensOs.Descricao = Funcoes.RemoveAcentos(row("Descrição").ToString.Trim.ToUpper)
                        itensOs.Quantidade = CDec(row("Quantidade"))
                        itensOs.ValorUnitario = CDec(row("Unitário"))
                        itensOs.ValorTotal = CDec(row("Total"))
                        ListaServicosOs.Add(itensOs)
                    Next
                ElseIf (nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso")) Then
                    ' Contract value = note total − sum of the additional services. Example: a
                    ' total of 500.00 with 120.00 of additional services gives 380.00. That amount
                    ' is listed first as one item named from the joined description lines,
                    ' followed by each additional service at its own value.
                    ValorServConta = nota.ValorTotalNota - Funcoes.CalcularValorServicosAdicionais(nota.Planilha)
                    Dim itemAdicional As New ItemServicosAdicionais
                    ListaServicosAdicionais = New ArrayList

                    ' Equivalent to >= 0. A negative remainder means the additional services
                    ' exceed the total, so the whole note becomes one item with the full
                    ' description and the total.
                    If ValorServConta > 0 Or ValorServConta = 0 Then

                        Dim dr As DataRowCollection = Funcoes.ObterServicosAdicionaisNota(nota.Planilha)
                        'Add o valor de servico do contrato diferente de zero
                        If ValorServConta > 0 Then
                            ' Only a positive remainder adds the contract item; at exactly zero,
                            ' only the additional services are listed.
                            itemAdicional.Descricao = Funcoes.RemoveAcentos(
                                                listaDescricao(0).ToString() + " " + listaDescricao(1).ToString() + " " + listaDescricao(2).ToString() + " " +
                                                listaDescricao(3).ToString() + " " + listaDescricao(4).ToString() + " " + listaDescricao(5).ToString() + " " +
                                                listaDescricao(6).ToString() + " " + listaDescricao(7).ToString() + " " + listaDescricao(8).ToString() + " " +
                                                listaDescricao(9).ToString())
                            itemAdicional.Quantidade = 1
                            itemAdicional.ValorUnitario = ValorServConta
                            ListaServicosAdicionais.Add(itemAdicional)
                        End If
                        'Add Serviços adicionais
                        For Each row As DataRow In dr
                            itemAdicional = New ItemServicosAdicionais
                            ' Each additional service's description is looked up in
                            ' ServiçosAdicionais by its code, then stripped of accents and special
                            ' characters.
                            itemAdicional.Descricao = Funcoes.removerCaracteresEspeciais(Funcoes.RemoveAcentos(Funcoes.pesquisa("Descrição", "ServiçosAdicionais", "CodInterno=" & row("CodServiço")))).Trim.ToUpper

                            itemAdicional.Quantidade = 1
                            itemAdicional.ValorUnitario = CDec(row("ValorServiço"))
                            ListaServicosAdicionais.Add(itemAdicional)
                        Next
                    Else
                        itemAdicional = New ItemServicosAdicionais
                        itemAdicional.Descricao = textoDiscriminacao
                        itemAdicional.Quantidade = 1
                        itemAdicional.ValorUnitario = nota.ValorTotalNota
                        ListaServicosAdicionais.Add(itemAdicional)
                    End If
                End If

                ' The conditions here repeat the list-building tests above in the same order, so
                ' the list read in each branch is the one created there.
                If Funcoes.dadosConfigurador.SeparaServicos Then
                    If nota.Operacao.Contains("OS") Then
                        textoDiscriminacao = ""
                        Dim itens As ItemOs = New ItemOs
                        For i As Integer = 0 To ListaServicosOs.Count - 1
                            itens = ListaServicosOs(i)
                            ' Each service-order item becomes 'DESCRIPTION - R$ value' with two
                            ' decimals, followed by a '#BR' marker.
                            textoDiscriminacao += itens.Descricao + " - R$ " + Format(itens.ValorTotal, "0.00") + "#BR"
                        Next
                    ElseIf nota.Operacao.Contains("FatLote") OrElse nota.Operacao.Contains("FatAvulso") Then
                        textoDiscriminacao = ""
                        Dim itens As ItemServicosAdicionais = New ItemServicosAdicionais
                        For i As Integer = 0 To ListaServicosAdicionais.Count - 1
                            itens = ListaServicosAdicionais(i)
                            ' A single billing item is printed without its value. In every path
                            ' above, a lone item's value equals the note total: the full
                            ' remainder, the one additional service when the remainder is zero, or
                            ' the total itself. With two or more items, each line carries its
                            ' value.
                            If ListaServicosAdicionais.Count - 1 = 0 Then
                                textoDiscriminacao += itens.Descricao + "#BR#"
                            Else
                                textoDiscriminacao += itens.Descricao + " - R$ " + Format(itens.ValorUnitario, "0.00") + "#BR#"
                            End If
                        Next
                    End If
                End If

                ' With separation on, the date is appended directly after the markers the item
                ' lines end with; otherwise a '#BR#' marker is inserted first.
                If Funcoes.dadosConfigurador.ExibeVencimentoNota And (strDataVencimento <> String.Empty) Then
                    If Funcoes.dadosConfigurador.SeparaServicos Then
                        textoDiscriminacao += "Vencimento " & strDataVencimento
                    Else
                        textoDiscriminacao += "#BR#Vencimento " & strDataVencimento
                    End If
                End If

                ' Drops one trailing four-character '#BR#' so the text does not end in an empty
                ' line. Example: 'A#BR#B#BR#' becomes 'A#BR#B'.
                textoDiscriminacao = If(textoDiscriminacao.EndsWith("#BR#"), Mid(textoDiscriminacao, 1, textoDiscriminacao.Length - 4), textoDiscriminacao)
                Dim msgTrib As String = ""
                Dim valorTrib As String = ""
                Dim ibptDados As Ibpt = New Ibpt()
                ' The first two characters of the transparency string choose the method. '10'
                ' means the rest of the string is a percentage applied to the total; '11' means an
                ' Ibpt lookup by service item. Example: '1015' on a total of 200.00 gives 15 / 100
                ' × 200 = 30, formatted with two decimals. Any other prefix, or an empty string,
                ' leaves valorTrib empty.
                msgTrib = LayoutNotaPdf.TansparenciaTributaria(Funcoes.dadosEmpresa.Unidade, nota.ValorTotalNota)
                If (msgTrib.Length <> 0) Then
                    If Mid(msgTrib, 1, 1) = "1" And Mid(msgTrib, 2, 1) = "0" Then
                        ' '.' is replaced by ',' before CDbl, so the rate text is parsed as a
                        ' comma-decimal number.
                        valorTrib = (CDbl(Mid(msgTrib, 3, msgTrib.Length).Replace(".", ",")) / 100 * CDec(nota.ValorTotalNota)).ToString("#,##0.00")
                    ElseIf Mid(msgTrib, 1, 1) = "1" And Mid(msgTrib, 2, 1) = "1" Then
                        ' The item code is taken from the note, or from the configurator default
                        ' when the note's is blank, and converted to Integer for
                        ' Ibpt.ObtemDescricao. '1401' becomes 1401, and a non-numeric code throws
                        ' into the Catch.
                        Dim _codTributacao As Integer = If(Funcoes.NZ(Trim(nota.ItemListaServico), "") <> String.Empty,
                                          nota.ItemListaServico.Trim(),
                                          Funcoes.dadosConfigurador.ItemListaServico)
                        Dim ValorTotal As Decimal = nota.ValorTotalNota
                        Dim aliquotaIbptMunicipal As String = ""
                        Dim aliquotaIbptNacional As String = ""
                        ' Only the ValorLiquido of the returned object is printed; the two rate
                        ' strings are passed in empty.
                        valorTrib = Ibpt.ObtemDescricao(_codTributacao, ValorTotal, aliquotaIbptMunicipal, aliquotaIbptNacional, True).ValorLiquido.ToString("#,##0.00")
                    End If
                End If

                ' The tax line is always appended, after a CR/LF rather than a '#BR#' marker. If
                ' valorTrib is empty, the line ends with 'R$ ' and no number.
                textoDiscriminacao += vbCrLf + "Valor aproximado dos tributos: R$ " + valorTrib
            Catch ex As Exception
                MsgBox(Funcoes.GetExceptionInfo(ex, "discriminacaoServicos"), MsgBoxStyle.Critical, "Erro")
            End Try


            Return textoDiscriminacao
        End Function

        ''' <summary>
        ''' One billed line of a service order. The description text reads only Descricao and
        ''' ValorTotal; Quantidade and ValorUnitario are filled from the row as well.
        ''' </summary>
        Public Structure ItemOs
            Dim Descricao As String
            Dim Quantidade As Decimal
            Dim ValorUnitario As Decimal
            Dim ValorTotal As Decimal
        End Structure

        ''' <summary>
        ''' One billing line, either the contract remainder or an additional service. Quantidade is
        ''' always set to 1 where this class fills it, and ValorUnitario holds the line's whole
        ''' value.
        ''' </summary>
        Public Structure ItemServicosAdicionais
            Dim Descricao As String
            Dim Quantidade As Decimal
            Dim ValorUnitario As Decimal
        End Structure

    End Class
End Namespace
