Imports System.Data.SqlClient
Imports System.IO
Imports System.Globalization
Imports System.Web
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports System.Security.Cryptography.Xml
Imports System.Linq
Imports RestSharp

Imports NFe_Util_2G


Imports Inside.Service.Commons
Imports Inside.Service
Imports Inside.Service.Arquivos
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html

Imports ServiceNFSe.Util

Imports System.Security.Cryptography.Pkcs
Imports System.Drawing.Imaging
Imports System.Net.Security
Imports Ionic.Zip
Imports Inside.Integradocs

Namespace Relatorios
    ''' <summary>
    ''' Every member is Shared, so the class keeps no instance state of its own. Its methods read
    ''' values that are not declared in it, such as dadosEmpresa, dadosConfigurador, vPrestadora,
    ''' vPastaNFSeBaixaManual, vCODEMPRESA and strConn1. Their contents at call time decide which
    ''' layout, query and branch runs. The PDFs drawn here all use A4 pages with 10-point margins
    ''' and iText tables locked to 575 points wide. The e-mail layout reads one note model, while
    ''' the receipt layout reads SQL rows and prints one page per row.
    ''' </summary>
    Public Class LayoutEspelhoNotaPadrao

#Region "Relatório para ser enviado via anexo de e-mail"
        ''' <summary>
        ''' Builds the attachment for one issued note and leaves in diretorio the path the caller
        ''' should send. That path may be a file downloaded from the city, a file already placed in
        ''' vPastaNFSeBaixaManual, the same path with "pdf" turned into "html", or a PDF drawn here
        ''' from the note data. Any failure is rethrown as a new exception.
        ''' </summary>
        Public Shared Sub GerarRpsViaEmail(nota As Models.NotaDadosRelatorio, ByRef diretorio As String, certificado As X509Certificate2)
            ' All of the work runs inside this block. Any exception, whether from the download, a
            ' database lookup, a file operation or iText, reaches the one handler at the end of
            ' the method.
            Try
                Dim doc As New XmlDocument

                ' This stays empty for every unit except 437 and 328. For those two it names a
                ' folder beside the executable, built from the provider value and the company
                ' code.
                Dim pastaRelatorios As String = ""

                If dadosEmpresa.Unidade = "437" Or dadosEmpresa.Unidade = "328" Then
                    ' Or evaluates both comparisons. Only these two unit codes get the folder, and
                    ' the path is rebuilt on every call.
                    pastaRelatorios = Application.StartupPath & "\XML_" & vPrestadora & "_" & dadosEmpresa.CodEmpresa
                    ' The folder is created only when it is missing, so repeated calls for the
                    ' same unit reuse it.
                    If Not Directory.Exists(pastaRelatorios) Then Directory.CreateDirectory(pastaRelatorios)
                End If

                ' This is declared outside the branches because either PDF-drawing branch assigns
                ' it. When the city file path is simply handed back, no writer is created at all.
                Dim PdfWriter As PdfWriter = Nothing

                'Adicionando fontes
                Dim tituloRelatorio As Font = FontFactory.GetFont("Verdana", 10, Font.BOLD, BaseColor.BLACK)
                Dim labelRelatorio As Font = FontFactory.GetFont("Verdana", 7, Font.NORMAL, BaseColor.BLACK)
                Dim fonteCorpo As Font = FontFactory.GetFont("Verdana", 8, Font.NORMAL, BaseColor.BLACK)
                Dim fonteCorpoBold As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLACK)
                Dim fonteCorpoBold_stricken As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLACK)
                Dim fonteCorpoBoldBlue As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLUE)
                Dim fonteCorpoBoldRed As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.RED)
                Dim bigFont As Font = FontFactory.GetFont("Verdana", 11, Font.BOLD, BaseColor.BLACK)

                'Cria um relatorio e pega os dados no banco e gera o relatório 
                Dim utilizouBaixaManual As Boolean = False
                ' The city's own file is tried only when the note has a URL and the provider is
                ' none of the five listed here. For those five, or with a blank URL, nothing is
                ' downloaded and the layout below is drawn.
                If Not String.IsNullOrWhiteSpace(nota.UrlNFSe) AndAlso
                    vPrestadora <> Enumeradores.Prestadora.SOFTPLAN AndAlso
                    vPrestadora <> Enumeradores.Prestadora.BETHA AndAlso
                    vPrestadora <> Enumeradores.Prestadora.PRONIM_WS AndAlso
                    vPrestadora <> Enumeradores.Prestadora.GINFES AndAlso vPrestadora <> Enumeradores.Prestadora.CURITIBA Then

                    ' LONDRINA and TECNOS reach the download without the PossuiCertificado call.
                    ' Every other provider that gets here goes through it first.
                    If vPrestadora <> Enumeradores.Prestadora.LONDRINA AndAlso
                        vPrestadora <> Enumeradores.Prestadora.TECNOS Then
                        ' Nothing this call returns is kept. If it throws, the download is never
                        ' attempted and the error goes to the handler at the end of the method.
                        PossuiCertificado(certificado)
                    End If

                    ' The target path is split into folder and file name for the download. Only
                    ' the returned Boolean is used: True skips the drawn layout and leads to the
                    ' provider handling at the end of the method.
                    utilizouBaixaManual = Funcoes.BaixarNfse(nota.UrlNFSe,
                                                             Path.GetDirectoryName(diretorio),
                                                             Path.GetFileName(diretorio),
                                                             certificado)
                End If

                'Simpliss
                If Not utilizouBaixaManual And vPrestadora = Enumeradores.Prestadora.SIMPLISS Then
                    ' The three candidate names differ only in the prefix before the trimmed NFS-e
                    ' number, and they are tried in order. For a number stored as " 42 " the first
                    ' candidate is NFSe_42.pdf in the manual download folder. The first file found
                    ' becomes the path handed back to the caller.
                    Dim nomeArquivo As String = Path.Combine(vPastaNFSeBaixaManual, "NFSe_" & nota.NumeroNFSe.Trim & ".pdf")
                    ' NumeroNFSe is trimmed, so it must not be Nothing when this branch runs.
                    If File.Exists(nomeArquivo) Then
                        utilizouBaixaManual = True
                        ' Setting the flag skips the drawn layout. SIMPLISS is in none of the
                        ' provider lists checked at the end, so the method then returns with this
                        ' manual file as the result.
                        diretorio = nomeArquivo
                    Else
                        ' On the usual case-insensitive Windows file system this second name finds
                        ' the same files as the first, so it matters only where case is
                        ' significant.
                        nomeArquivo = Path.Combine(vPastaNFSeBaixaManual, "NFSE_" & nota.NumeroNFSe.Trim & ".pdf")
                        If File.Exists(nomeArquivo) Then
                            utilizouBaixaManual = True
                            diretorio = nomeArquivo
                        Else
                            nomeArquivo = Path.Combine(vPastaNFSeBaixaManual, "NFSe" & nota.NumeroNFSe.Trim & ".pdf")
                            If File.Exists(nomeArquivo) Then
                                utilizouBaixaManual = True
                                diretorio = nomeArquivo
                            End If
                        End If
                    End If
                End If

                ' The layout is drawn only when no city file was obtained. FileMode.Create
                ' replaces any file already at diretorio.
                If Not utilizouBaixaManual Then

                    ' A4 is 595 points wide; with 10-point margins on each side this leaves 575
                    ' points, the width every table below is locked to.
                    Using doc2 As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4, 10.0F, 10.0F, 10.0F, 10.0F)
                        ' The stream is handed straight to the writer and is not kept in a
                        ' variable. It is released when the document is closed, or when the Using
                        ' block disposes the document after an error.
                        PdfWriter = PdfWriter.GetInstance(doc2, New FileStream(diretorio, FileMode.Create))
                        ' Open must come before any Add call, because iText refuses content for a
                        ' document that has not been opened.
                        doc2.Open()

                        ' Makes the PDF open on page 1, scrolled to the top (the page height), at
                        ' 100% zoom.
                        Dim pg1 As PdfDestination = New PdfDestination(PdfDestination.XYZ, 0, doc2.PageSize.Height, 1.0F)
                        ' The action targets page 1 by number, so it has to be built with the
                        ' writer of this same document.
                        Dim action As PdfAction = PdfAction.GotoLocalPage(1, pg1, PdfWriter)
                        PdfWriter.SetOpenAction(action)

                        'Cria a tabela
                        Dim tableGeral As New PdfPTable(1)

                        ' This is only a placeholder. Every use below assigns a fresh cell before
                        ' setting its alignment, border and padding.
                        Dim texto As New PdfPCell

                        ' Carrega a imagem na memoria ou carrega a partir udm arquivo no disco
                        Dim caminhoImagem As String = Application.StartupPath & "\logoempresa.jpg"
                        ' A logoempresa.jpg beside the executable takes precedence over the
                        ' configured logo. The configured image is read as PNG and drawn 80 by 60
                        ' points instead of 60 by 60.
                        If IO.File.Exists(caminhoImagem) Then
                            If Not caminhoImagem.Trim = String.Empty Then
                                ' Image.GetInstance reads the file from disk. An unreadable or
                                ' non-image file throws, and the error ends in the handler at the
                                ' end of the method.
                                Dim logo2D As Image = Image.GetInstance(caminhoImagem)
                                ' Width and height are forced separately, so a logo that is not
                                ' square is stretched to exactly 60 by 60 points.
                                logo2D.ScaleAbsoluteWidth(60)
                                logo2D.ScaleAbsoluteHeight(60)
                                ' The logo is placed absolutely at x 10, y 760, covering roughly y
                                ' 760 to 820 of the 842-point page. It takes no part in the table
                                ' flow, so the tables still start at the top margin.
                                logo2D.SetAbsolutePosition(10, 760)
                                ' The logo is added before any table. Because it is absolutely
                                ' positioned, the order matters only for which element is drawn
                                ' first, not for where the tables begin.
                                doc2.Add(logo2D)
                            End If
                        ElseIf dadosConfigurador.LogoEmpresa IsNot Nothing Then
                            Dim logo2D As Image = Nothing
                            ' The configured logo goes through ImagemNoFormato with the PNG format
                            ' before iText reads it. It is then placed at the same absolute spot
                            ' as the file logo, but 20 points wider.
                            logo2D = Image.GetInstance(ImagemNoFormato(dadosConfigurador.LogoEmpresa, System.Drawing.Imaging.ImageFormat.Png))
                            logo2D.ScaleAbsoluteWidth(80)
                            logo2D.ScaleAbsoluteHeight(60)
                            logo2D.SetAbsolutePosition(10, 760)
                            doc2.Add(logo2D)
                        End If

                        'Insere algumas configurações na tabela
                        tableGeral.TotalWidth = 575.0F
                        tableGeral.WidthPercentage = 100
                        ' With LockedWidth set, iText uses TotalWidth and ignores WidthPercentage.
                        ' Every table here is therefore exactly 575 points wide, whatever
                        ' percentage it carries.
                        tableGeral.LockedWidth = True
                        ' The locked width equals the 575 points between the margins, so centring
                        ' leaves the table flush with both margins.
                        tableGeral.HorizontalAlignment = Element.ALIGN_CENTER
                        'Inicia o cabeçalho

                        '************************************** Aqui começa a escrever o conteúdo***************************************

                        'Linha de Cabeçalho
                        texto = New PdfPCell(New Paragraph(vbNewLine & vbNewLine))
                        ' The blank two-line paragraph is the first row of the header. It leaves
                        ' empty space at the top of the page before the title, in the band where
                        ' the absolutely placed logo is drawn.
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.Border = 0
                        tableGeral.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Espelho da Nota Fiscal de Serviços Eletrônica - NFS-e", tituloRelatorio))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        ' The 10 points of padding under the title separate it from the RPS and
                        ' NFS-e lines that follow.
                        texto.PaddingBottom = 10.0F
                        texto.Border = 0
                        tableGeral.AddCell(texto)

                        ' The RPS number prints as stored on the note. The date uses a day, month
                        ' and four-digit year pattern, and the slash in it is the current
                        ' culture's date separator.
                        texto = New PdfPCell(New Phrase("Número RPS:   " & nota.NumeroRPS & " | Data Emissão:   " & Format(nota.DataEmissao, "dd/MM/yyyy"), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.Border = 0
                        tableGeral.AddCell(texto)

                        ' With EmailRps set, the e-mail copy shows only the RPS line, without the
                        ' NFS-e number, date or verification code.
                        If Not dadosConfigurador.EmailRps Then
                            ' CodigoVerificacao is trimmed, so it must not be Nothing when this
                            ' row is built. NumeroNFSe prints as stored, without trimming.
                            texto = New PdfPCell(New Phrase("Número Nfse:   " & nota.NumeroNFSe & " | Data Emissão:   " & Format(nota.DataEmissaoNFSe, "dd/MM/yyyy") & " | Código Verificação:   " & nota.CodigoVerificacao.Trim, fonteCorpoBoldBlue))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.Border = 0
                            tableGeral.AddCell(texto)
                        End If

                        ' At most one of these city rows is added. "PORTO ALEGRE" and "SANTA
                        ' MARIA" must match Cidade exactly, including case, while SANT'ANA DO
                        ' LIVRAMENTO is compared ignoring case. The third row is chosen by unit
                        ' code and is built from the municipal registration, NFS-e number and
                        ' verification code.
                        If dadosEmpresa.Cidade = "PORTO ALEGRE" Then
                            ' Only an exact, case-sensitive match on Cidade adds this row. It
                            ' shows a fixed portal address and does not use the note's own URL.
                            texto = New PdfPCell(New Phrase("Consulta NFS-e:   https://nfe.portoalegre.rs.gov.br/nfse/pages/consultaNFS-e_cidadao.jsf", fonteCorpoBoldBlue))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.Border = 0
                            tableGeral.AddCell(texto)
                        ElseIf dadosEmpresa.Cidade = "SANTA MARIA" Or
                            dadosEmpresa.Cidade.Equals("SANT'ANA DO LIVRAMENTO", StringComparison.InvariantCultureIgnoreCase) Then
                            ' For these two cities the row shows the note's URL as plain text even
                            ' when it is empty, in which case only the label prints.
                            texto = New PdfPCell(New Phrase("Consulta NFS-e:   " & nota.UrlNFSe, fonteCorpoBoldBlue))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.Border = 0
                            tableGeral.AddCell(texto)
                        ElseIf dadosEmpresa.Unidade = "353" Or dadosEmpresa.Unidade = "366" Or dadosEmpresa.Unidade = "498" Then
                            ' The municipal registration, note number and trimmed verification
                            ' code are joined into the query string without any escaping. They
                            ' therefore reach the address exactly as stored.
                            texto = New PdfPCell(New Phrase("Consulta NFS-e:   http://www2.goiania.go.gov.br/sistemas/snfse/asp/snfse00200w0.asp?inscricao=" & dadosEmpresa.IM & "&nota=" & nota.NumeroNFSe & "&verificador=" & nota.CodigoVerificacao.Trim, fonteCorpoBoldBlue))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.Border = 0
                            tableGeral.AddCell(texto)
                        End If
                        ' This clickable row does not depend on the city rows above, so a note
                        ' with a URL can show both a plain URL row and this link. UrlNFSe must not
                        ' be Nothing here; an empty string skips the row.
                        If Not nota.UrlNFSe.Equals(String.Empty) Then
                            ' SetAnchor turns the chunk into a clickable link to UrlNFSe inside
                            ' the PDF. The visible text repeats the label followed by the same
                            ' address.
                            Dim link As New Chunk("Consulta NFS-e:   " & nota.UrlNFSe, fonteCorpoBoldBlue)
                            link.SetAnchor(nota.UrlNFSe)
                            texto = New PdfPCell(New Phrase(link))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.Border = 0
                            tableGeral.AddCell(texto)
                        End If

                        ' This empty, borderless cell adds a short spacer row below the header
                        ' lines, just before the bordered rule.
                        texto = New PdfPCell(New Phrase("", fonteCorpoBoldRed))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableGeral.AddCell(texto)

                        ' Border holds iText side flags: 0 draws none, 1 the top edge, 2 the
                        ' bottom edge. This empty cell is therefore the horizontal rule under the
                        ' header.
                        texto = New PdfPCell(New Phrase("", fonteCorpoBoldRed))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 2
                        tableGeral.AddCell(texto)

                        ' This heading for the provider block is the last row added to tableGeral
                        ' before the table is written.
                        texto = New PdfPCell(New Phrase("PRESTADOR DE SERVIÇOS", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.Border = 0
                        tableGeral.AddCell(texto)

                        ' Writing the table here puts the whole header above the provider rows.
                        ' tableGeral keeps its rows after being added, until it is explicitly
                        ' cleared.
                        doc2.Add(tableGeral)

                        ' Two columns in a 2.4 : 1.5 ratio split the 575 points into about 354 and
                        ' 221.
                        Dim tableEm As New PdfPTable(2)
                        Dim widthsEm() As Single = New Single() {2.4F, 1.5F}
                        ' The same locked 575-point width is set on the two-column table so its
                        ' edges line up with the header table.
                        tableEm.TotalWidth = 575.0F
                        tableEm.WidthPercentage = 100
                        tableEm.LockedWidth = True
                        tableEm.HorizontalAlignment = Element.ALIGN_CENTER
                        ' SetWidths takes relative weights, and their count must equal the table's
                        ' column count of two. iText rejects an array of any other length.
                        tableEm.SetWidths(widthsEm)

                        'Linha do Nome fantasia RPS
                        texto = New PdfPCell(New Phrase("Nome/Razão Social: " & dadosEmpresa.RazaoSocial.Trim.ToUpper, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        ' Both cells of the row get the same 10-point top padding, so the gap
                        ' under the heading is even across the row.
                        texto.PaddingTop = 10.0F
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        ' The empty second cell completes the two-column row, because iText does
                        ' not print a row that holds only one cell.
                        texto = New PdfPCell(New Phrase(""))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.PaddingTop = 10.0F
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        ' iText writes the table to the page when it is added, so clearing its
                        ' rows afterwards does not affect the output. The same object is then
                        ' refilled for the next line, which makes each line a separate two-column
                        ' table.
                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()

                        'Linha do CNPJ RPS
                        texto = New PdfPCell(New Phrase("CNPJ: " & dadosEmpresa.CNPJ.Trim, fonteCorpo))
                        ' The CNPJ is only trimmed, with no formatting or masking, so it prints
                        ' exactly as stored.
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        texto = New PdfPCell(New Phrase(""))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()

                        'Linha do endereço e complemento RPS
                        texto = New PdfPCell(New Phrase("Endereço: " & dadosEmpresa.Endereco.ToUpper.Trim, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        ' The neighbourhood goes in the narrower right-hand column beside the
                        ' street address. Both values are upper-cased and trimmed, so neither may
                        ' be Nothing.
                        texto = New PdfPCell(New Phrase("Bairro: " & dadosEmpresa.Bairro.ToUpper.Trim, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)
                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()

                        'Linha do CEP e Telefone RPS
                        texto = New PdfPCell(New Phrase("CEP: " & dadosEmpresa.CEP, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Telefone: " & dadosEmpresa.Telefone, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)
                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()

                        'Linha do Município e UF RPS
                        texto = New PdfPCell(New Phrase("Município: " & dadosEmpresa.Cidade.ToUpper.Trim, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        ' The 15-point bottom padding leaves room between the provider data and
                        ' the rule drawn by the bottom border.
                        texto.PaddingBottom = 15.0F
                        ' Both cells of this row carry a bottom border and the same padding, so
                        ' together they draw one unbroken rule under the provider block.
                        texto.Border = 2
                        tableEm.AddCell(texto)

                        texto = New PdfPCell(New Phrase("UF: " & dadosEmpresa.Estado, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.PaddingBottom = 15.0F
                        texto.Border = 2
                        tableEm.AddCell(texto)

                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()
                        ' tableGeral still holds the provider header rows. Clearing it keeps them
                        ' from printing again along with the customer heading.
                        tableGeral.Rows.Clear()

                        'Linha de Cabeçalho
                        texto = New PdfPCell(New Phrase(""))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        ' The 20-point top padding on this empty cell is what separates the
                        ' provider block from the customer heading.
                        texto.PaddingTop = 20.0F
                        texto.Border = 0
                        tableGeral.AddCell(texto)

                        texto = New PdfPCell(New Phrase("TOMADOR DE SERVIÇOS", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        ' Border 1 draws only the top edge, so the customer heading sits directly
                        ' under a rule.
                        texto.Border = 1
                        tableGeral.AddCell(texto)

                        ' This table is written before the customer rows so the heading appears
                        ' above them. The two rows stay in tableGeral until the next clear.
                        doc2.Add(tableGeral)

                        'Linha do Nome fantasia
                        texto = New PdfPCell(New Phrase("Nome/Razão Social:   " & nota.ClienteRazaoSocial.ToUpper.Trim, fonteCorpo))
                        ' The customer name comes from the note and is upper-cased and trimmed, so
                        ' ClienteRazaoSocial must not be Nothing.
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.PaddingTop = 10.0F
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        texto = New PdfPCell(New Phrase(""))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.PaddingTop = 10.0F
                        texto.Border = 0
                        tableEm.AddCell(texto)
                        ' Each customer line reuses tableEm. Adding it and then clearing its rows
                        ' gives a separate two-column table per line, just as in the provider
                        ' block.
                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()

                        'Linha do CNPJ
                        texto = New PdfPCell(New Phrase("CPF/CNPJ:  " & nota.NotaCGCCPF, fonteCorpo))
                        ' The customer's CPF or CNPJ prints untouched, without even the trimming
                        ' applied to the provider's CNPJ.
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        texto = New PdfPCell(New Phrase(""))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)
                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()

                        'Linha do endereço e complemento 
                        texto = New PdfPCell(New Phrase("Endereço:  " & nota.NotaEndereco.ToUpper.Trim & ", " & nota.NotaEnderecoLogradouroNumero.ToUpper.Trim, fonteCorpo))
                        ' The address text just built joins street and number with ", ". An empty
                        ' number still leaves the comma, as in "RUA A, ".
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Bairro: " & nota.NotaBairro.ToUpper.Trim, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)
                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()

                        'Linha do CEP e Telefone RPS
                        texto = New PdfPCell(New Phrase("CEP:  " & nota.NotaCEP.ToUpper.Trim, fonteCorpo))
                        ' Unlike the provider's CEP and telephone, the customer's are upper-cased
                        ' and trimmed, so both note fields must be set.
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Telefone: " & nota.NotaTelefone.ToUpper.Trim, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)
                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()

                        texto = New PdfPCell(New Phrase("E-mail:  " & nota.ClienteEmailNotaDigital.ToLower.Trim, fonteCorpoBold))
                        ' The e-mail is lower-cased, trimmed and printed in bold, so
                        ' ClienteEmailNotaDigital must not be Nothing.
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        texto = New PdfPCell(New Phrase(""))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        tableEm.AddCell(texto)

                        ' The e-mail line is a full-width-looking row made of the address cell
                        ' plus an empty second cell.
                        doc2.Add(tableEm)
                        tableEm.Rows.Clear()

                        'Linha do Município e UF 
                        texto = New PdfPCell(New Phrase("Município:  " & nota.NotaCidade.ToUpper.Trim, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.PaddingBottom = 15.0F
                        texto.Border = 2
                        tableEm.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Estado: " & nota.NotaEstado.ToUpper.Trim, fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        ' A row takes the height of its tallest cell, so this 5-point padding is
                        ' outweighed by the 15 points on the Município cell beside it.
                        texto.PaddingBottom = 5.0F
                        texto.Border = 2
                        tableEm.AddCell(texto)

                        doc2.Add(tableEm)
                        ' tableEm keeps its last customer row here. Any later reuse of it in this
                        ' method would have to clear that row first.
                        tableGeral.Rows.Clear()

                        'Linha de Cabeçalho
                        doc2.Add(tableGeral)
                        tableGeral.Rows.Clear()

                        'Adiciona o cabeçalho
                        texto = New PdfPCell(New Phrase("DISCRIMINAÇÃO DOS SERVIÇOS", fonteCorpoBold))
                        ' The services heading gets 5 points of space above it and no border.
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5.0F
                        texto.Border = 0
                        tableGeral.AddCell(texto)

                        ' This heading row stays in tableGeral after it is written. The clear that
                        ' follows the tax table removes it.
                        doc2.Add(tableGeral)

                        'Adiciona uma tabela auxiliar para os serviços
                        Dim tabServicos As New PdfPTable(4)
                        ' The description column takes 2.0 of 3.2 parts, about 359 points, and
                        ' each numeric column about 72.
                        Dim widthsSerc() As Single = New Single() {2.0F, 0.4F, 0.4F, 0.4F}
                        ' The service table is locked to the same 575 points, so its columns span
                        ' the full usable width.
                        tabServicos.TotalWidth = 575.0F
                        tabServicos.WidthPercentage = 100
                        tabServicos.LockedWidth = True
                        tabServicos.HorizontalAlignment = Element.ALIGN_CENTER
                        ' There are four weights for four columns, and most of the width goes to
                        ' the description.
                        tabServicos.SetWidths(widthsSerc)

                        'Cabeçalho da tabela
                        texto = New PdfPCell(New Phrase("Descrição", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                        texto.Border = 0
                        ' The header row has exactly four cells, so it forms one complete row of
                        ' the table.
                        tabServicos.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Quantidade", fonteCorpoBold))
                        ' The three numeric headers are right-aligned so they line up with the
                        ' right-aligned values beneath them.
                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                        texto.Border = 0
                        tabServicos.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Valor Unitário", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                        texto.Border = 0
                        tabServicos.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Valor Total", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                        texto.Border = 0
                        tabServicos.AddCell(texto)

                        ' This stays 0 on every path except FatLote/FatAvulso with SeparaServicos.
                        ' Whether it is positive picks the filler height further down.
                        Dim valorMonitoramentoMenosServicosAdicionais As Decimal = 0

                        ' With SeparaServicos each service gets its own row. Otherwise all ten
                        ' trimmed text parts are joined with no separator into one row, with
                        ' quantity 1 and the note total as both unit and total value.
                        If (dadosConfigurador.SeparaServicos) Then

                            ' Contains is case-sensitive and matches "OS" anywhere in Operacao.
                            ' The OS sheet is looked up by RPS number, series and company first,
                            ' then by number, series and PlaService. Val turns a non-numeric value
                            ' into 0, and single quotes in the series are doubled for the SQL
                            ' literal.
                            If (nota.Operacao.Contains("OS")) Then

                                Dim cod As Integer = Funcoes.NZ(Funcoes.pesquisa("Planílha", "OSs", "NFServiços=" & Val(nota.NumeroRPS) & " AND SérieServiços='" & nota.SerieRPS.Replace("'", "''") & "' AND Empresa=" & Val(vCODEMPRESA)), 0)

                                ' A result of 0 from the first lookup is treated as no match. The
                                ' second lookup is then tried, keyed on PlaService instead of the
                                ' company.
                                If cod = 0 Then
                                    cod = Funcoes.NZ(Funcoes.pesquisa("Planílha", "OSs", "NFServiços=" & Val(nota.NumeroRPS) & " AND SérieServiços='" & nota.SerieRPS.Replace("'", "''") & "' AND PlaService=" & Val(nota.Planilha)), 0)
                                End If

                                ' cod is an Integer and is inserted as a plain number. When
                                ' neither lookup matched, the query runs with Planílha=0 and lists
                                ' whatever services carry that key.
                                Dim servicos As DataRowCollection = Funcoes.retornarResultadoSELECT("SELECT Descrição, Quantidade, Unitário, Total FROM OSServiços WHERE Planílha=" & cod)

                                ' Each OS service becomes one four-cell row, so the table always
                                ' stays in complete rows. With no services, only the header row
                                ' and the filler row print.
                                For Each Row As DataRow In servicos

                                    ' The description is trimmed, upper-cased and stripped of
                                    ' accents. Trim is called on the column value directly, so
                                    ' Descrição must not be NULL.
                                    texto = New PdfPCell(New Phrase(Funcoes.RemoveAcentos(Row("Descrição").Trim.ToUpper), labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_LEFT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)

                                    ' CDec accepts the stored number, and the pattern keeps two
                                    ' decimal places with the current culture's separator, so 2
                                    ' prints as 2.00 or 2,00.
                                    texto = New PdfPCell(New Phrase(Format(CDec(Row("Quantidade")), "0.00"), labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)

                                    texto = New PdfPCell(New Phrase(Format(CDec(Row("Unitário")), "0.00"), labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)

                                    texto = New PdfPCell(New Phrase(Format(CDec(Row("Total")), "0.00"), labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)
                                Next
                            ElseIf (nota.Operacao.Contains("FatLote") Or nota.Operacao.Contains("FatAvulso")) Then
                                ' The first row gets what remains after the additional services.
                                ' For example, a total of 150.00 with 50.00 of additional services
                                ' shows 100.00 on the main row and 50.00 on the additional one. A
                                ' remainder of zero or less prints the whole total on a single row
                                ' instead.
                                valorMonitoramentoMenosServicosAdicionais = nota.ValorTotalNota - CalcularValorServicosAdicionais(nota.Planilha)
                                If valorMonitoramentoMenosServicosAdicionais > 0 Then
                                    ' AdicionaServicos appends to this same table. It adds the
                                    ' main row carrying the remainder, then one row per additional
                                    ' service.
                                    AdicionaServicos(nota, labelRelatorio, tabServicos, valorMonitoramentoMenosServicosAdicionais)
                                Else
                                    'So temos monitoramento | Não tem Servico adicional
                                    texto = New PdfPCell(New Phrase(nota.TextoNF1.Trim.ToUpper & nota.TextoNF2.Trim.ToUpper & nota.TextoNF3.Trim.ToUpper & nota.TextoNF4.Trim.ToUpper & nota.TextoNF5.Trim.ToUpper & nota.TextoNF6.Trim.ToUpper & nota.TextoNF7.Trim.ToUpper & nota.TextoNF8.Trim.ToUpper & nota.TextoNF9.Trim.ToUpper & nota.TextoNF10.Trim.ToUpper, labelRelatorio))
                                    ' This single row is used when the additional services take up
                                    ' the whole total or more.
                                    texto.HorizontalAlignment = Element.ALIGN_LEFT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)

                                    ' The quantity here is the literal 1, without decimals, unlike
                                    ' the "1,00" printed on the provisional receipt.
                                    texto = New PdfPCell(New Phrase("1", labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)

                                    ' Unit and total both show the note total to two places in the
                                    ' current culture, and with a quantity of 1 they are equal.
                                    texto = New PdfPCell(New Phrase(Format(nota.ValorTotalNota, "0.00"), labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)

                                    texto = New PdfPCell(New Phrase(Format(nota.ValorTotalNota, "0.00"), labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)
                                End If
                            End If
                        Else
                            'Todos servicos em uma linha com a soma total
                            texto = New PdfPCell(New Phrase(nota.TextoNF1.Trim.ToUpper & nota.TextoNF2.Trim.ToUpper & nota.TextoNF3.Trim.ToUpper & nota.TextoNF4.Trim.ToUpper & nota.TextoNF5.Trim.ToUpper & nota.TextoNF6.Trim.ToUpper & nota.TextoNF7.Trim.ToUpper & nota.TextoNF8.Trim.ToUpper & nota.TextoNF9.Trim.ToUpper & nota.TextoNF10.Trim.ToUpper, labelRelatorio))
                            texto.HorizontalAlignment = Element.ALIGN_LEFT
                            texto.Border = 0
                            tabServicos.AddCell(texto)

                            ' In this single-row layout the quantity is always 1, and the two
                            ' amounts repeat the note total whatever the individual services were.
                            texto = New PdfPCell(New Phrase("1", labelRelatorio))
                            texto.HorizontalAlignment = Element.ALIGN_RIGHT
                            texto.Border = 0
                            tabServicos.AddCell(texto)

                            texto = New PdfPCell(New Phrase(Format(nota.ValorTotalNota, "0.00"), labelRelatorio))
                            texto.HorizontalAlignment = Element.ALIGN_RIGHT
                            texto.Border = 0
                            tabServicos.AddCell(texto)

                            texto = New PdfPCell(New Phrase(Format(nota.ValorTotalNota, "0.00"), labelRelatorio))
                            texto.HorizontalAlignment = Element.ALIGN_RIGHT
                            texto.Border = 0
                            tabServicos.AddCell(texto)

                            ' Additional services are listed as text only, with the value inside
                            ' the description and empty numeric cells, so the numeric columns hold
                            ' only the single total row. The name comes from ServiçosTextos and
                            ' falls back to ServiçosAdicionais when it is blank.
                            If dadosConfigurador.DetalhaServicosAdicionais Then

                                ' Each returned row must carry CodServiço, used to look up the
                                ' name, and ValorServiço, which is printed inside the description.
                                Dim servicosAdicionais As DataRowCollection = Funcoes.ObterServicosAdicionaisNota(nota.Planilha)
                                For Each servAdd As DataRow In servicosAdicionais
                                    Dim descricaoServicoAdicional As String = removerCaracteresEspeciais(Funcoes.RemoveAcentos(Funcoes.pesquisa("Texto", "ServiçosTextos", "CodServiço=" & servAdd.Item("CodServiço")))).Trim.ToUpper
                                    If String.IsNullOrWhiteSpace(descricaoServicoAdicional) Then
                                        descricaoServicoAdicional = removerCaracteresEspeciais(Funcoes.RemoveAcentos(Funcoes.pesquisa("Descrição", "ServiçosAdicionais", "CodInterno=" & servAdd.Item("CodServiço")))).Trim.ToUpper
                                    End If
                                    ' Format receives the raw column value. A value of 50 gives
                                    ' "50.00" or "50,00" depending on the culture, and the result
                                    ' ends up inside the description text.
                                    Dim valorServicoAdicional As String = Format(servAdd.Item("ValorServiço"), "0.00")

                                    ' The description and value are joined into one text, for
                                    ' example "MONITORAMENTO - R$: 50,00", which is printed in the
                                    ' description column.
                                    texto = New PdfPCell(New Phrase($"{descricaoServicoAdicional} - R$: {valorServicoAdicional}", labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_LEFT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)

                                    ' Three empty cells fill the numeric columns, so each
                                    ' additional service takes up one complete row.
                                    texto = New PdfPCell(New Phrase("", labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)

                                    texto = New PdfPCell(New Phrase("", labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)

                                    texto = New PdfPCell(New Phrase("", labelRelatorio))
                                    texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                    texto.Border = 0
                                    tabServicos.AddCell(texto)
                                Next
                            End If

                        End If

                        'Adiciona a tabela com o corpo dentro da tabela geral
                        texto = New PdfPCell(New Phrase("", labelRelatorio))
                        ' The filler cell's bottom padding is a fixed height: 365 for OS
                        ' operations, 270 when a main row plus additional services were printed,
                        ' and 340 otherwise. It does not depend on how many service rows were
                        ' added. Its bottom border closes the service block.
                        If nota.Operacao.Contains("OS") Then 'Foi preenchida uma tabela de produtos 
                            texto.PaddingBottom = 365.0F
                        Else
                            texto.PaddingBottom = IIf(valorMonitoramentoMenosServicosAdicionais > 0, 270, 340)
                        End If

                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                        ' All four filler cells carry a bottom border, so together they draw one
                        ' rule across the full table width.
                        texto.Border = 2
                        tabServicos.AddCell(texto)

                        ' The three remaining filler cells are empty. The row's height comes from
                        ' the padded first cell.
                        texto = New PdfPCell(New Phrase("", fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                        texto.Border = 2
                        tabServicos.AddCell(texto)

                        texto = New PdfPCell(New Phrase("", fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                        texto.Border = 2
                        tabServicos.AddCell(texto)

                        texto = New PdfPCell(New Phrase("", fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                        texto.Border = 2
                        tabServicos.AddCell(texto)

                        ' The service table, including its filler row, is written to the page in
                        ' one piece here.
                        doc2.Add(tabServicos)

                        'FIM DA INSERÇÃO DOS SERVIÇOS

                        'INSERÇÃO DOS TRIBUTOS
                        Dim tabTribOficial As New PdfPTable(6)
                        ' Six equal weights split 575 points into columns of about 95.8 points,
                        ' one per tax.
                        Dim widthsTributosO() As Single = New Single() {1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 1.0F}
                        tabTribOficial.TotalWidth = 575.0F
                        tabTribOficial.WidthPercentage = 100
                        tabTribOficial.LockedWidth = True
                        tabTribOficial.HorizontalAlignment = Element.ALIGN_CENTER
                        ' The six weights match the six columns. The first row holds the labels
                        ' and the second holds the amounts.
                        tabTribOficial.SetWidths(widthsTributosO)

                        ' Format returns text, and the assignment parses it back into Decimal with
                        ' the current culture. Each value is therefore rounded to the pattern's
                        ' places: the base to cents, the fractional rates to four decimals.
                        Dim BaseISS As Decimal = Format(nota.ValorBaseISS, "0.00")
                        ' PIS, COFINS, INSS, IRPF and CSLL arrive as percentages and become
                        ' fractions here, so 0.65 becomes 0.0065. A missing value counts as 0.
                        Dim PIS As Decimal = Format(Funcoes.NZ(nota.PercentualPIS, 0) / 100, "0.0000")
                        ' These are the same percentage-to-fraction conversions as for PIS. A
                        ' stored 3.00 becomes 0.0300 and a stored 11.00 becomes 0.1100.
                        Dim COFINS As Decimal = Format(Funcoes.NZ(nota.PercentualCOFINS, 0) / 100, "0.0000")
                        Dim INSS As Decimal = Format(Funcoes.NZ(nota.PercentualINSS, 0) / 100, "0.0000")
                        Dim IRPF As Decimal = Format(Funcoes.NZ(nota.PercentualIRPF, 0) / 100, "0.0000")
                        Dim CSLL As Decimal = Format(Funcoes.NZ(nota.PercentualCSLL, 0) / 100, "0.0000")
                        ' PercentualISS is not divided by 100 as the other rates are, so it must
                        ' already be a fraction. A value of 0.05 gives R$ 50.00 on a base of
                        ' 1000.00 and is shown as 5.00.
                        Dim ISS As Decimal = Format(Funcoes.NZ(nota.PercentualISS, 0), "0.0000")

                        ' The OUTRAS rate is used only for display. The withheld amount comes
                        ' straight from ValorOutrasRetencoes, rounded to cents.
                        Dim PercentOutros As Decimal = Format(Funcoes.NZ(nota.AliquotaOutrasRetencoes, 0), "0.0000")

                        ' This amount is rounded to cents only, and no rate is applied to it, so a
                        ' stored 12.3 becomes 12.30.
                        Dim VOUTROS As Decimal = Format(nota.ValorOutrasRetencoes, "0.00")

                        ' For unit 674 each tax is applied only when its Deduz flag on the note is
                        ' set, whatever the rate. For every other unit it is applied whenever the
                        ' rate is non-zero. Worked example: base 1000.00 and PIS 0.0065 give
                        ' 6.5000, rounded to 6.50, and the rate is turned back into 0.65 for
                        ' display.
                        Dim vlrPIS As Decimal = 0
                        'Caso o valor seja 0 não está configurado.
                        If dadosEmpresa.Unidade = "674" Then
                            If nota.DeduzPIS Then
                                ' The product is kept to four decimals before being rounded to
                                ' cents.
                                vlrPIS = Format(BaseISS * PIS, "0.0000")
                                PIS = Format(PIS * 100, "0.00")
                                ' The amount is rounded to cents only after the four-place product
                                ' is computed. Rounding the product rather than the rate keeps the
                                ' cents accurate.
                                vlrPIS = Format(vlrPIS, "0.00")
                            Else
                                ' With DeduzPIS off, the rate is still turned back into a
                                ' percentage. The PIS label therefore shows the rate while its
                                ' amount stays 0 and prints as 0,00.
                                PIS = Format(PIS * 100, "0.00")
                            End If
                        Else
                            ' Here a zero rate leaves both the rate and the amount at 0. Any
                            ' non-zero rate is charged whether or not DeduzPIS is set.
                            If PIS <> 0 Then
                                vlrPIS = Format(BaseISS * PIS, "0.0000")
                                PIS = Format(PIS * 100, "0.00")
                                vlrPIS = Format(vlrPIS, "0.00")
                            End If
                        End If

                        Dim vlrCOFINS As Decimal = 0
                        'Caso o valor seja 0 não está configurado.
                        If dadosEmpresa.Unidade = "674" Then
                            ' The rule is the same as for PIS, using DeduzCOFINS. A base of
                            ' 1000.00 and a stored 3.00, which is 0.0300 after the division, give
                            ' 30.00 and display as 3.00.
                            If nota.DeduzCOFINS Then
                                vlrCOFINS = Format(BaseISS * COFINS, "0.0000")
                                COFINS = Format(COFINS * 100, "0.00")
                                vlrCOFINS = Format(vlrCOFINS, "0.00")
                            Else
                                ' With the flag off, only the displayed COFINS rate is converted,
                                ' and its amount stays at zero.
                                COFINS = Format(COFINS * 100, "0.00")
                            End If
                        Else
                            If COFINS <> 0 Then
                                vlrCOFINS = Format(BaseISS * COFINS, "0.0000")
                                COFINS = Format(COFINS * 100, "0.00")
                                vlrCOFINS = Format(vlrCOFINS, "0.00")
                            End If
                        End If

                        Dim vlrINSS As Decimal = 0
                        'Caso o valor seja 0 não está configurado.
                        If dadosEmpresa.Unidade = "674" Then
                            ' The rule is the same, using DeduzINSS. A base of 1000.00 at a stored
                            ' 11.00 gives 110.00.
                            If nota.DeduzINSS Then
                                vlrINSS = Format(BaseISS * INSS, "0.0000")
                                INSS = Format(INSS * 100, "0.00")
                                vlrINSS = Format(vlrINSS, "0.00")
                            Else
                                INSS = Format(INSS * 100, "0.00")
                            End If
                        Else
                            If INSS <> 0 Then
                                vlrINSS = Format(BaseISS * INSS, "0.0000")
                                INSS = Format(INSS * 100, "0.00")
                                vlrINSS = Format(vlrINSS, "0.00")
                            End If
                        End If

                        Dim vlrIRPF As Decimal = 0
                        'Caso o valor seja 0 não está configurado.
                        If dadosEmpresa.Unidade = "674" Then
                            ' The rule is the same, using DeduzIRPF. A base of 1000.00 at a stored
                            ' 1.50 gives 15.00.
                            If nota.DeduzIRPF Then
                                vlrIRPF = Format(BaseISS * IRPF, "0.0000")
                                IRPF = Format(IRPF * 100, "0.00")
                                vlrIRPF = Format(vlrIRPF, "0.00")
                            Else
                                IRPF = Format(IRPF * 100, "0.00")
                            End If
                        Else
                            If IRPF <> 0 Then
                                vlrIRPF = Format(BaseISS * IRPF, "0.0000")
                                IRPF = Format(IRPF * 100, "0.00")
                                vlrIRPF = Format(vlrIRPF, "0.00")
                            End If
                        End If

                        Dim vlrCSLL As Decimal = 0
                        'Caso o valor seja 0 não está configurado.
                        If dadosEmpresa.Unidade = "674" Then
                            ' The rule is the same, using DeduzCSLL. A base of 1000.00 at a stored
                            ' 1.00 gives 10.00.
                            If nota.DeduzCSLL Then
                                vlrCSLL = Format(BaseISS * CSLL, "0.0000")
                                CSLL = Format(CSLL * 100, "0.00")
                                vlrCSLL = Format(vlrCSLL, "0.00")
                            Else
                                CSLL = Format(CSLL * 100, "0.00")
                            End If
                        Else
                            If CSLL <> 0 Then
                                vlrCSLL = Format(BaseISS * CSLL, "0.0000")
                                CSLL = Format(CSLL * 100, "0.00")
                                vlrCSLL = Format(vlrCSLL, "0.00")
                            End If
                        End If

                        Dim vlrISS As Decimal = 0
                        If dadosEmpresa.Unidade = "674" Then
                            If nota.DeduzISS Then
                                vlrISS = Format(BaseISS * ISS, "0.0000")
                                ISS = Format(ISS * 100, "0.00")
                                vlrISS = Format(vlrISS, "0.00")
                            Else
                                ' With DeduzISS off for unit 674, the ISS rate still prints but
                                ' vlrISS stays 0. Both ISS value columns then show zero, and the
                                ' ISS is left out of the withheld total.
                                ISS = Format(ISS * 100, "0.00")
                            End If
                        Else
                            ' For every other unit the ISS is computed from the rate alone.
                            ' DeduzISS then affects only the retained-ISS column further down.
                            If ISS <> 0 Then
                                vlrISS = Format(BaseISS * ISS, "0.0000")
                                ISS = Format(ISS * 100, "0.00")
                                vlrISS = Format(vlrISS, "0.00")
                            End If
                        End If

                        ' Zero rates and amounts print fixed pt-BR text such as "0,0%" and "0,00".
                        ' Non-zero values are turned into text with the current culture.
                        texto = New PdfPCell(New Phrase("PIS (" & If(PIS <> 0, PIS & "%)", "0,0%)"), fonteCorpo))
                        ' Each rate was parsed back from two-decimal text, so the Decimal keeps
                        ' two places. A rate of 1.5 therefore prints as 1.50 or 1,50, not 1.5.
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5.0F
                        texto.Border = 0
                        tabTribOficial.AddCell(texto)

                        ' The COFINS label follows the same rule. A zero rate prints the fixed
                        ' "0,0%" text instead of the number.
                        texto = New PdfPCell(New Phrase("COFINS (" & If(COFINS <> 0, COFINS & "%)", "0,0%)"), fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5.0F
                        texto.Border = 0
                        tabTribOficial.AddCell(texto)

                        texto = New PdfPCell(New Phrase("INSS (" & If(INSS <> 0, INSS & "%)", "0,0%)"), fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5.0F
                        texto.Border = 0
                        tabTribOficial.AddCell(texto)

                        ' The IRPF values appear under the label IRRF on the page.
                        texto = New PdfPCell(New Phrase("IRRF (" & If(IRPF <> 0, IRPF & "%)", "0,0%)"), fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5.0F
                        texto.Border = 0
                        tabTribOficial.AddCell(texto)

                        texto = New PdfPCell(New Phrase("CSLL (" & If(CSLL <> 0, CSLL & "%)", "0,0%)"), fonteCorpo))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5.0F
                        texto.Border = 0
                        tabTribOficial.AddCell(texto)

                        ' The OUTRAS rate is shown only when the withheld amount is non-zero, not
                        ' when the rate is.
                        texto = New PdfPCell(New Phrase("OUTRAS (" & If(VOUTROS <> 0, Format(PercentOutros * 100, "0.00") & "%)", "0,0%)"), fonteCorpo))
                        ' All six label cells get 5 points of top padding, so the tax block starts
                        ' slightly below the service table's rule.
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5.0F
                        texto.Border = 0
                        tabTribOficial.AddCell(texto)

                        'Segunda linha dos tributos
                        texto = New PdfPCell(New Phrase("R$ " & If(vlrPIS <> 0, vlrPIS, "0,00"), fonteCorpoBold))
                        ' Every amount cell has a bottom border. Together they close the tax block
                        ' with one rule under the amounts.
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.Border = 2
                        tabTribOficial.AddCell(texto)

                        texto = New PdfPCell(New Phrase("R$ " & If(vlrCOFINS <> 0, vlrCOFINS, "0,00"), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.Border = 2
                        tabTribOficial.AddCell(texto)

                        texto = New PdfPCell(New Phrase("R$ " & If(vlrINSS <> 0, vlrINSS, "0,00"), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.Border = 2
                        tabTribOficial.AddCell(texto)

                        texto = New PdfPCell(New Phrase("R$ " & If(vlrIRPF <> 0, vlrIRPF, "0,00"), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.Border = 2
                        tabTribOficial.AddCell(texto)

                        texto = New PdfPCell(New Phrase("R$ " & If(vlrCSLL <> 0, vlrCSLL, "0,00"), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.Border = 2
                        tabTribOficial.AddCell(texto)

                        texto = New PdfPCell(New Phrase("R$ " & If(VOUTROS <> 0, VOUTROS, "0,00"), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        ' Only the last cell has bottom padding, and that padding sets the height
                        ' of the whole amount row.
                        texto.PaddingBottom = 10
                        texto.Border = 2
                        tabTribOficial.AddCell(texto)


                        ' After this the tax rows are on the page. The same tax variables feed the
                        ' totals and the withheld sum below.
                        doc2.Add(tabTribOficial)
                        ' tableGeral still holds the services heading added before the service
                        ' table. Without this clear, that heading would print again above the
                        ' total.
                        tableGeral.Rows.Clear()

                        'Insere uma tabela contendo os cálculos do Valor Total da NFSe==================================================================
                        'Primeira linha 
                        Dim tabTotais As New PdfPTable(5)
                        Dim widthsTotaisNot() As Single = New Single() {1.0F, 1.0F, 1.0F, 1.0F, 1.0F}

                        ' The headline total is the ISS base, not ValorTotalNota. ValorTotalNota
                        ' appears below as the gross value.
                        texto = New PdfPCell(New Phrase("VALOR TOTAL DA NFS-e     = R$ " & BaseISS, tituloRelatorio))
                        ' BaseISS is joined as Decimal text in the current culture. It has two
                        ' places and no thousands separator, so 1234.5 prints as 1234.50 under a
                        ' culture that uses a decimal point.
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5
                        texto.Border = 0
                        tableGeral.AddCell(texto)

                        ' This empty cell, with a bottom border and 5 points of padding, draws the
                        ' rule under the headline total.
                        texto = New PdfPCell(New Phrase(""))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingBottom = 5.0F
                        texto.Border = 2
                        tableGeral.AddCell(texto)

                        ' tableGeral keeps these two rows after being written. Only unit 674
                        ' clears them further down.
                        doc2.Add(tableGeral)

                        'Segunda linha com os totais
                        Dim tabTotLiq As New PdfPTable(2)
                        Dim widthsTotInc() As Single = New Single() {1.0F, 1.0F}
                        ' Two equal columns of 287.5 points hold the net and gross values side by
                        ' side.
                        tabTotLiq.TotalWidth = 575.0F
                        tabTotLiq.WidthPercentage = 100
                        tabTotLiq.LockedWidth = True
                        tabTotLiq.HorizontalAlignment = Element.ALIGN_CENTER
                        tabTotLiq.SetWidths(widthsTotInc)

                        ' The labels carry top padding and no border, and the values under them
                        ' carry the bottom rule.
                        texto = New PdfPCell(New Phrase("Valor Total Líquido", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5
                        texto.Border = 0
                        tabTotLiq.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Valor Total Bruto", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5
                        texto.Border = 0
                        tabTotLiq.AddCell(texto)


                        ' These two amounts are formatted explicitly as pt-BR currency whatever
                        ' the current culture, so 1234.5 becomes "R$ 1.234,50".
                        texto = New PdfPCell(New Phrase(nota.ValorTotalLiquido.ToString("C", New CultureInfo("pt-BR")), fonteCorpoBold))
                        ' ValorTotalLiquido comes straight from the note. It is not derived from
                        ' the taxes computed above.
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingBottom = 5
                        texto.Border = 2
                        tabTotLiq.AddCell(texto)

                        ' The gross value is ValorTotalNota, which can differ from the ISS base
                        ' shown in the headline total.
                        texto = New PdfPCell(New Phrase(nota.ValorTotalNota.ToString("C", New CultureInfo("pt-BR")), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingBottom = 5
                        texto.Border = 2
                        tabTotLiq.AddCell(texto)

                        doc2.Add(tabTotLiq)

                        Dim tabVlrTribRet As New PdfPTable(5)
                        Dim widthTribRet() As Single = New Single() {1.0F, 1.0F, 1.0F, 1.0F, 1.0F}
                        ' Five equal columns of 115 points, one per heading below.
                        tabVlrTribRet.TotalWidth = 575.0F
                        tabVlrTribRet.WidthPercentage = 100
                        tabVlrTribRet.LockedWidth = True
                        tabVlrTribRet.HorizontalAlignment = Element.ALIGN_CENTER
                        tabVlrTribRet.SetWidths(widthTribRet)

                        ' The five labels and the five values below them form two complete rows of
                        ' this table.
                        texto = New PdfPCell(New Phrase("Vl. Total Deduções", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5
                        texto.Border = 0
                        tabVlrTribRet.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Base de Cálculo", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5
                        texto.Border = 0
                        tabVlrTribRet.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Alíquota ISS", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5
                        texto.Border = 0
                        tabVlrTribRet.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Valor Do ISS", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5
                        texto.Border = 0
                        tabVlrTribRet.AddCell(texto)

                        texto = New PdfPCell(New Phrase("Valor Do ISS Retido", fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingTop = 5
                        texto.Border = 0
                        tabVlrTribRet.AddCell(texto)

                        ' Adds up every computed withholding plus the other retentions. For
                        ' example, PIS 6.50, COFINS 30.00 and ISS 50.00 with nothing else give
                        ' 86.50. ISS is included whenever it was computed, even when DeduzISS is
                        ' off.
                        Dim totalTribRetidos As Decimal = Format(vlrPIS + vlrCOFINS + vlrINSS + vlrIRPF + vlrCSLL + vlrISS + VOUTROS, "0.00")

                        ' This first value cell sits under "Vl. Total Deduções", so that column
                        ' shows the withheld total computed just above.
                        texto = New PdfPCell(New Phrase("R$ " & totalTribRetidos.ToString, fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingBottom = 5
                        texto.Border = 2
                        tabVlrTribRet.AddCell(texto)

                        ' The calculation base is the rounded ISS base, the same figure as the
                        ' headline total.
                        texto = New PdfPCell(New Phrase("R$ " & BaseISS.ToString, fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingBottom = 5
                        texto.Border = 2
                        tabVlrTribRet.AddCell(texto)

                        ' Here the percent sign follows the rate directly, without the parentheses
                        ' used in the tax row.
                        texto = New PdfPCell(New Phrase(If(ISS <> 0, ISS & "%", "0,00%"), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingBottom = 5
                        texto.Border = 2
                        tabVlrTribRet.AddCell(texto)

                        ' This cell shows the computed ISS whatever DeduzISS says. For units other
                        ' than 674, any non-zero rate always gives a value here.
                        texto = New PdfPCell(New Phrase(If(vlrISS <> 0, "R$ " & vlrISS, "R$ 0,00"), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingBottom = 5
                        texto.Border = 2
                        tabVlrTribRet.AddCell(texto)

                        ' "Valor Do ISS" always shows the computed ISS. This retained column shows
                        ' it only when DeduzISS is set and otherwise prints zero.
                        texto = New PdfPCell(New Phrase(If(nota.DeduzISS, If(vlrISS <> 0, "R$ " & vlrISS, "R$ 0,00"), "R$ 0,00"), fonteCorpoBold))
                        texto.HorizontalAlignment = Element.ALIGN_CENTER
                        texto.PaddingBottom = 5
                        texto.Border = 2
                        tabVlrTribRet.AddCell(texto)

                        ' The tax summary is the last shared block. What follows depends on the
                        ' unit code.
                        doc2.Add(tabVlrTribRet)

                        ' For unit 674 the net line subtracts the total withheld from the base,
                        ' for example 1000.00 - 86.50 = 913.50. In VB arithmetic binds tighter
                        ' than &, so the subtraction happens before the text is joined.
                        If dadosEmpresa.Unidade = "674" Then
                            ' tableGeral still holds the headline total and its rule. Without this
                            ' clear, they would print again above the net line.
                            tableGeral.Rows.Clear()
                            texto = New PdfPCell(New Phrase("VALOR LÍQUIDO DA NFS-e     =     R$ " & BaseISS - totalTribRetidos, tituloRelatorio))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.PaddingTop = 5
                            texto.Border = 0
                            tableGeral.AddCell(texto)

                            texto = New PdfPCell(New Phrase(""))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.PaddingBottom = 5.0F
                            texto.Border = 2
                            tableGeral.AddCell(texto)

                            ' Only unit 674 writes this net line. Other units go straight from the
                            ' tax summary to the observation.
                            doc2.Add(tableGeral)
                        End If

                        ' This one-column table holds the closing observation, the last block
                        ' before the document is closed.
                        Dim tabObservacao As New PdfPTable(1)
                        Dim widthsObservacao() As Single = New Single() {1.0F}
                        tabObservacao.TotalWidth = 575.0F
                        tabObservacao.WidthPercentage = 100
                        tabObservacao.LockedWidth = True
                        tabObservacao.HorizontalAlignment = Element.ALIGN_CENTER
                        tabObservacao.SetWidths(widthsObservacao)

                        ' Units 353 and 539 link to a document address built from the verification
                        ' code. Units 519 and 437 use an address built from the verification code,
                        ' NFS-e number and provider CNPJ. Unit 579 gets a fixed portal address,
                        ' and every other unit goes through RetornaUrlNfse.
                        If dadosEmpresa.Unidade = "353" Or
                            dadosEmpresa.Unidade = "539" Then
                            ' The observation uses the 11-point bold font and a bottom border.
                            ' Each branch adds its own cell and writes the table itself.
                            texto = New PdfPCell(New Phrase("Obs. Este espelho não corresponde a um documento fiscal. " &
                                                            "A NFS-e pode ser obtida no link https://www.govdigital.com.br/documento/" & nota.CodigoVerificacao.Trim, bigFont))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.PaddingBottom = 5
                            texto.Border = 2
                            tabObservacao.AddCell(texto)

                            doc2.Add(tabObservacao)
                        ElseIf dadosEmpresa.Unidade = "519" Or
                            dadosEmpresa.Unidade = "437" Then
                            ' The trimmed verification code and NFS-e number and the provider CNPJ
                            ' as stored are placed into the query string without escaping.
                            texto = New PdfPCell(New Phrase("Obs. Este espelho não corresponde a um documento fiscal. " &
                                                             "A NFS-e pode ser obtida no link http://visualizar.ginfes.com.br/report/consultarNota?__report=nfe_ginfes&cdVerificacao=" & nota.CodigoVerificacao.Trim & "&numNota=" & nota.NumeroNFSe.Trim & "&cnpjPrestador=" & dadosEmpresa.CNPJ, bigFont))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.PaddingBottom = 5
                            texto.Border = 2
                            tabObservacao.AddCell(texto)

                            doc2.Add(tabObservacao)
                        ElseIf dadosEmpresa.Unidade = "579" Then
                            ' Unit 579 gets a fixed portal sentence that uses no data from the
                            ' note.
                            texto = New PdfPCell(New Phrase("Obs. Este espelho não corresponde a um documento fiscal. " &
                                                             "A NFS-e pode ser consultada junto ao site da prefeitura através do endereço: " &
                                                             "https://nfe.etransparencia.com.br/sp.jahu/nfe/principal.aspx", bigFont))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.PaddingBottom = 5
                            texto.Border = 2
                            tabObservacao.AddCell(texto)

                            doc2.Add(tabObservacao)
                        Else
                            ' NZ turns missing values into empty strings before the lookup. When
                            ' the lookup returns nothing, the sentence ends with a period instead
                            ' of an address. NaoExibirMensagemEspelhoNfse removes only the "not a
                            ' fiscal document" prefix.
                            Dim urlNfse As String = Funcoes.RetornaUrlNfse(Funcoes.NZ(nota.NumeroNFSe, ""),
                                                                           Funcoes.NZ(nota.CodigoVerificacao, ""),
                                                                           Funcoes.NZ(nota.NumeroRPS, ""),
                                                                           Funcoes.NZ(nota.SerieRPS, ""),
                                                                           Funcoes.NZ(nota.UrlNFSe, ""),
                                                                           "")

                            ' {0} receives the optional warning prefix, and {1} receives either
                            ' the address clause or a full stop. With the prefix off and no
                            ' address, the cell reads only the consultation sentence ending in a
                            ' period.
                            texto = New PdfPCell(New Phrase(String.Format("{0}A NFS-e pode ser consultada junto ao site da prefeitura{1}",
                                                                          If(dadosConfigurador.NaoExibirMensagemEspelhoNfse, String.Empty, "Obs. Este espelho não corresponde a um documento fiscal. "),
                                                                          If(Not String.IsNullOrWhiteSpace(urlNfse), $" através do endereço: {urlNfse}", ".")), bigFont))
                            texto.HorizontalAlignment = Element.ALIGN_CENTER
                            texto.PaddingBottom = 5
                            texto.Border = 2
                            tabObservacao.AddCell(texto)

                            ' Every branch of the observation adds exactly one cell to the
                            ' one-column table before writing it.
                            doc2.Add(tabObservacao)
                        End If

                        ' Closing the document finishes the PDF and closes the stream the writer
                        ' was given. The rows are cleared only after that.
                        doc2.Close()
                        ' Clearing the rows after Close has no effect on the finished file.
                        tabVlrTribRet.Rows.Clear()
                        tableGeral.Rows.Clear()
                    End Using
                ElseIf vPrestadora = Enumeradores.Prestadora.ATENDE_NET OrElse
                    vPrestadora = Enumeradores.Prestadora.IPM OrElse
                    vPrestadora = Enumeradores.Prestadora.ABASE Then
                    ' This is reached only when a city file was obtained. The caller gets the path
                    ' with every "pdf" in it, not only the extension, replaced by "html".
                    diretorio = diretorio.Replace("pdf", "html")
                ElseIf vPrestadora = Enumeradores.Prestadora.SAO_PAULO_WS Or
                    vPrestadora = Enumeradores.Prestadora.RIO_DE_JANEIRO Then

                    ' FileMode.Create rewrites diretorio. Whatever the download left at that path
                    ' is replaced by a new PDF that holds only the image.
                    Using doc3 As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4, 10.0F, 10.0F, 10.0F, 10.0F)
                        PdfWriter = PdfWriter.GetInstance(doc3, New FileStream(diretorio, FileMode.Create))
                        ' As in the drawn layout, the document must be opened before the image can
                        ' be added.
                        doc3.Open()

                        Dim pg1 As PdfDestination = New PdfDestination(PdfDestination.XYZ, 0, doc3.PageSize.Height, 1.0F)
                        Dim action As PdfAction = PdfAction.GotoLocalPage(1, pg1, PdfWriter)
                        PdfWriter.SetOpenAction(action)

                        ' The image path swaps every "pdf" in the path for "png", so a folder name
                        ' containing "pdf" is changed as well.
                        Dim caminhoImagemNfse As String = diretorio.Replace("pdf", "png")
                        If Not caminhoImagemNfse.Trim = String.Empty Then
                            ' GetInstance reads the image from disk. When the image is missing,
                            ' iText throws and the outer handler rethrows the error.
                            Dim imagemNfse As Image = Image.GetInstance(caminhoImagemNfse)
                            ' The image is drawn at 90% of its size and centred.
                            imagemNfse.ScalePercent(90)
                            imagemNfse.Alignment = Image.ALIGN_CENTER
                            ' The scaled image is the only content of this PDF.
                            doc3.Add(imagemNfse)
                        End If

                        ' Closing first finishes the PDF and releases its stream before the image
                        ' file is touched.
                        doc3.Close()

                        ' The image is deleted only after the PDF is closed. A failed delete
                        ' leaves the image in place without failing the method.
                        Try
                            If File.Exists(caminhoImagemNfse) Then
                                File.Delete(caminhoImagemNfse)
                            End If
                        Catch
                        End Try
                    End Using
                End If

            Catch ex As Exception
                ' Callers receive only this message, which names the method and the target path.
                Throw New Exception(Funcoes.GetExceptionInfo(ex, "GerarRpsViaEmail." & vbNewLine & diretorio))
            End Try
        End Sub

        ''' <summary>
        ''' Adds the main row with the remainder after additional services, then one row per
        ''' additional service with quantity 1 and its own value. Unlike the single-row layout, the
        ''' name comes only from ServiçosAdicionais.
        ''' </summary>
        Private Shared Sub AdicionaServicos(nota As Models.NotaDadosRelatorio, fontCorpo As Font, ByRef tabServicos As PdfPTable, valorMonitoramentoMenosServicosAdicionais As Decimal)
            ' Cells are added to the caller's table four per row, so the table stays in complete
            ' rows.
            Dim texto As PdfPCell
            ' The additional services are fetched before any cell is added, and their names are
            ' looked up one by one inside the loop.
            Dim servicosAdicionais As DataRowCollection = Funcoes.ObterServicosAdicionaisNota(nota.Planilha)
            ' The ten text parts are trimmed and joined with no separator between them.
            texto = New PdfPCell(New Phrase(nota.TextoNF1.Trim.ToUpper & nota.TextoNF2.Trim.ToUpper & nota.TextoNF3.Trim.ToUpper & nota.TextoNF4.Trim.ToUpper & nota.TextoNF5.Trim.ToUpper & nota.TextoNF6.Trim.ToUpper & nota.TextoNF7.Trim.ToUpper & nota.TextoNF8.Trim.ToUpper & nota.TextoNF9.Trim.ToUpper & nota.TextoNF10.Trim.ToUpper, fontCorpo))
            texto.HorizontalAlignment = Element.ALIGN_LEFT
            texto.Border = 0
            ' The main text is printed as one run, with no line breaks between the ten parts.
            tabServicos.AddCell(texto)

            ' The main row shows a quantity of 1, with the remainder as both the unit and the
            ' total value.
            texto = New PdfPCell(New Phrase("1", fontCorpo))
            texto.HorizontalAlignment = Element.ALIGN_RIGHT
            texto.Border = 0
            tabServicos.AddCell(texto)

            ' The remainder is formatted to two places in the current culture. The caller reaches
            ' this method only when the remainder is greater than zero.
            texto = New PdfPCell(New Phrase(Format(valorMonitoramentoMenosServicosAdicionais, "0.00"), fontCorpo))
            texto.HorizontalAlignment = Element.ALIGN_RIGHT
            texto.Border = 0
            tabServicos.AddCell(texto)

            texto = New PdfPCell(New Phrase(Format(valorMonitoramentoMenosServicosAdicionais, "0.00"), fontCorpo))
            texto.HorizontalAlignment = Element.ALIGN_RIGHT
            texto.Border = 0
            tabServicos.AddCell(texto)

            ' Each additional-service row repeats the same pattern: the name, a quantity of 1,
            ' then its value twice.
            For Each servAdd As DataRow In servicosAdicionais
                ' The name is looked up in ServiçosAdicionais by CodInterno, has accents and
                ' special characters removed, and is trimmed and upper-cased.
                Dim descricaoServicoAdicional As String =
                    removerCaracteresEspeciais(Funcoes.RemoveAcentos(Funcoes.pesquisa("Descrição", "ServiçosAdicionais",
                                                                                      "CodInterno=" & servAdd.Item("CodServiço")))).Trim.ToUpper

                texto = New PdfPCell(New Phrase(descricaoServicoAdicional, fontCorpo))
                texto.HorizontalAlignment = Element.ALIGN_LEFT
                texto.Border = 0
                tabServicos.AddCell(texto)

                texto = New PdfPCell(New Phrase("1", fontCorpo))
                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                texto.Border = 0
                tabServicos.AddCell(texto)

                ' ValorServiço is formatted from the raw column value, so 50 prints as 50.00 or
                ' 50,00 depending on the culture.
                texto = New PdfPCell(New Phrase(Format(servAdd.Item("ValorServiço"), "0.00"), fontCorpo))
                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                texto.Border = 0
                tabServicos.AddCell(texto)

                texto = New PdfPCell(New Phrase(Format(servAdd.Item("ValorServiço"), "0.00"), fontCorpo))
                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                texto.Border = 0
                tabServicos.AddCell(texto)
            Next

        End Sub
#End Region

        ''' <summary>
        ''' Prints provisional receipts, one page per result row, and then opens the file. The modes
        ''' are checked in this order. A single RPS is printed when porLote is False, numeroRpsLote
        ''' is non-zero and serieRps is not empty. A whole lot is printed when porLote is True;
        ''' numeroRpsLote is then the lot number and the series is not filtered. Otherwise a range
        ''' given by dataRpsInicial and dataRpsFinal is printed, read as dates or as RPS numbers.
        ''' Errors are shown in a message box and not thrown.
        ''' </summary>
        Public Shared Sub GerarRelatorioRps(numeroRpsLote As Integer, serieRps As String, codEmpresa As Integer,
                                            producao As Boolean, Optional porLote As Boolean = False,
                                            Optional dataRpsInicial As String = "", Optional dataRpsFinal As String = "")

            ' The Reports folder beside the executable must already exist; it is not created here.
            Dim strPasta As String = Application.StartupPath & "\Reports"
            ' This stays empty until rows are found. It then receives the file name chosen for the
            ' mode.
            Dim strCaminho As String = ""
            ' This is filled for each page from ParametrosNFSe. When it is empty, the receipt
            ' footer shows no authenticity line.
            Dim MensagemAutenticidade As String = ""
            ' The document is declared outside the Try so the Finally block can close it if an
            ' error leaves it open.
            Dim doc2 As iTextSharp.text.Document = Nothing
            ' The stream is kept outside the Try so the Finally block can release the file even
            ' when drawing fails.
            Dim fsRps As FileStream = Nothing

            Try
                ' Using disposes only the command. The connection assigned further down is neither
                ' opened nor closed here, and it must already be open for ExecuteReader to work.
                Using cm As New SqlCommand
                    ' When no mode matches, CommandText stays empty and ExecuteReader throws,
                    ' which ends in the error message.
                    If Not porLote And numeroRpsLote <> 0 And serieRps <> String.Empty Then

                        ' The single-RPS query does not select R.NumeroRPS, so the receipt header
                        ' prints the numeroRpsLote argument instead. The LEFT JOIN to OSServiços
                        ' yields one row per OS service line, and every result row becomes a page.
                        ' Without an OS, the ISNULL fallbacks use the note's own values and a
                        ' quantity of 1.
                        cm.CommandText = "SELECT Emp.RazãoSocial, Emp.Unidade as Unidade, Emp.CGC, Emp.Endereço AS EnderecoEmp, Emp.Uf AS EstadoEmp, " &
                        "Emp.Município AS CidadeEmp, Emp.CEP AS CEPEmp, Emp.Bairro AS BairroEmp, Emp.Telefone AS FoneEmp, Emp.InscriçãoMunicipal, " &
                        "NFS.Operação, NFS.NúmeroNota, NFS.Série, NFS.DataEmissão, NFS.NomeCliente, NFS.CGCCPF, NFS.Endereço, NFS.Estado, " &
                        "NFS.Bairro, NFS.Cidade, NFS.CEP, NFS.Número, NFS.Fone, ISNULL(Cli.Email, ISNULL(Cli.EmailNotaDigital, '')) AS Email, " &
                        "NFS.BaseISS, NFS.ISS, NFS.VISS, NFS.DISS, NFS.PIS, NFS.VPIS, NFS.COFINS, NFS.VCOFINS, NFS.CSLL, NFS.VCSLL, " &
                        "NFS.INSS, NFS.VINSS, NFS.IRPF, NFS.VIRPF, NFS.ValorNF AS TotalNota, NFS.ValorNota AS TotalLiquido, " &
                        "NFS.Planílha, NFS.TextoNF1, NFS.TextoNF2, NFS.TextoNF3, NFS.TextoNF4, NFS.TextoNF5, NFS.TextoNF6, NFS.TextoNF7, " &
                        "NFS.TextoNF8, NFS.TextoNF9, NFS.TextoNF10, " +
                        "NFS.CodTipoServiço As CodigoServico, " +
                        "OSS.Total AS TotalServico, NFS.OUTROS, NFS.BOUTROS, NFS.VOUTROS, " &
                        "ISNULL(OSS.Descrição, ISNULL(NFS.TextoNF1 + ' ', '') + ISNULL(NFS.TextoNF2+' ','') + ISNULL(NFS.TextoNF3+' ','') + ISNULL(NFS.TextoNF4+' ','') + ISNULL(NFS.TextoNF5+' ','') + ISNULL(NFS.TextoNF6+' ','') + ISNULL(NFS.TextoNF7+' ','') + ISNULL(NFS.TextoNF8+' ','') + ISNULL(NFS.TextoNF9+' ','') + ISNULL(NFS.TextoNF10+' ','')) AS DescreveServicos, " &
                        "NFS.Cliente, " &
                        "ISNULL(OSS.Unitário, NFS.BaseISS) AS ValorUnitarioAcrescimo, " &
                        "ISNULL(OSS.Total, NFS.BaseISS) AS ValorBaseISS, " &
                        "ISNULL(OSS.Unitário, NFS.ValorNF) AS ValorUnitario, " &
                        " ISNULL(OSS.Total, NFS.ValorNF) AS ValorTotal, " &
                        "ISNULL(OSS.Quantidade, 1) AS Quantidade, R.CodigoVerificacao, R.NumeroNFSe, R.DataEmissaoNFSe, R.UrlNFSe " &
                        "FROM NotasFiscaisSaída AS NFS " &
                        "INNER JOIN RPS AS R ON R.NumeroRPS = NFS.NúmeroNota AND R.SerieRPS = NFS.Série AND R.CodEmpresa = NFS.Empresa " &
                        "INNER JOIN Empresas AS Emp ON NFS.Empresa = Emp.CodEmpresa " &
                        "INNER JOIN Clientes AS Cli ON Cli.CodCliente = NFS.Cliente " &
                        "LEFT OUTER JOIN OSs AS OS ON OS.NFServiços = NFS.NúmeroNota AND OS.SérieServiços = NFS.Série AND OS.Empresa = NFS.Empresa " &
                        "LEFT OUTER JOIN OSServiços AS OSS ON OS.Planílha = OSS.Planílha WHERE NFS.NúmeroNota=@NumeroNota AND NFS.Série=@Serie AND " &
                        "R.RPSProducao=@Ambiente AND NFS.Empresa=@CodEmpresa ORDER BY CAST(NFS.NúmeroNota AS Numeric(18,0)) "
                        ' In this mode the number and series filter the note directly. The RPS
                        ' status and lot are not checked.
                        cm.Parameters.AddWithValue("@NumeroNota", numeroRpsLote)
                        cm.Parameters.AddWithValue("@Serie", serieRps)

                    ElseIf porLote Then
                        ' Cancelled RPS (StatusRPS 'C') are left out of a lot.
                        cm.CommandText = "SELECT Emp.RazãoSocial, Emp.Unidade as Unidade, Emp.CGC, Emp.Endereço AS EnderecoEmp, Emp.Uf AS EstadoEmp, " &
                        "Emp.Município AS CidadeEmp, Emp.CEP AS CEPEmp, Emp.Bairro AS BairroEmp, Emp.Telefone AS FoneEmp, Emp.InscriçãoMunicipal, " &
                        "NFS.Operação, NFS.NúmeroNota, NFS.Série, NFS.DataEmissão, NFS.NomeCliente, NFS.CGCCPF, NFS.Endereço, NFS.Estado, " &
                        "NFS.Bairro, NFS.Cidade, NFS.CEP, NFS.Número, NFS.Fone, ISNULL(Cli.Email, ISNULL(Cli.EmailNotaDigital, '')) AS Email, " &
                        "NFS.BaseISS, NFS.ISS, NFS.VISS, NFS.DISS, NFS.PIS, NFS.VPIS, NFS.COFINS, NFS.VCOFINS, NFS.CSLL, NFS.VCSLL, " &
                        "NFS.INSS, NFS.VINSS, NFS.IRPF, NFS.VIRPF, NFS.ValorNF AS TotalNota,NFS.ValorNota AS TotalLiquido, NFS.Planílha, " &
                        "NFS.TextoNF1, NFS.TextoNF2, NFS.TextoNF3, NFS.TextoNF4, NFS.TextoNF5, NFS.TextoNF6, NFS.TextoNF7, NFS.TextoNF8, " &
                        "NFS.TextoNF9, NFS.TextoNF10, " +
                        "NFS.CodTipoServiço As CodigoServico, " +
                        "OSS.Total AS TotalServico, NFS.OUTROS, NFS.BOUTROS, NFS.VOUTROS, " &
                        "ISNULL(OSS.Descrição, ISNULL(NFS.TextoNF1 + ' ', '') + ISNULL(NFS.TextoNF2+' ','') + ISNULL(NFS.TextoNF3+' ','') + ISNULL(NFS.TextoNF4+' ','') + ISNULL(NFS.TextoNF5+' ','') + ISNULL(NFS.TextoNF6+' ','') + ISNULL(NFS.TextoNF7+' ','') + ISNULL(NFS.TextoNF8+' ','') + ISNULL(NFS.TextoNF9+' ','') + ISNULL(NFS.TextoNF10+' ','')) AS DescreveServicos, " &
                        "NFS.Cliente, " &
                        "ISNULL(OSS.Unitário, NFS.BaseISS) AS ValorUnitarioAcrescimo, " &
                        "ISNULL(OSS.Total, NFS.BaseISS) AS ValorBaseISS, " &
                        "ISNULL(OSS.Unitário, NFS.ValorNF) AS ValorUnitario, " &
                        "ISNULL(OSS.Total, NFS.ValorNF) AS ValorTotal, " &
                        "ISNULL(OSS.Quantidade, 1) AS Quantidade, R.NumeroRPS, R.CodigoVerificacao , R.NumeroNFSe, R.DataEmissaoNFSe, R.UrlNFSe " &
                        "FROM NotasFiscaisSaída AS NFS " &
                        "INNER JOIN RPS AS R ON R.NumeroRPS = NFS.NúmeroNota AND R.SerieRPS = NFS.Série AND R.CodEmpresa = NFS.Empresa " &
                        "INNER JOIN Empresas AS Emp ON NFS.Empresa = Emp.CodEmpresa " &
                        "INNER JOIN Clientes AS Cli ON Cli.CodCliente = NFS.Cliente " &
                        "LEFT OUTER JOIN OSs AS OS ON OS.NFServiços = NFS.NúmeroNota AND OS.SérieServiços = NFS.Série AND OS.Empresa = NFS.Empresa " &
                        "LEFT OUTER JOIN OSServiços AS OSS ON OS.Planílha = OSS.Planílha WHERE R.NumeroLote=@NumeroLote AND R.StatusRPS<>'C' AND " &
                        "R.RPSProducao=@Ambiente AND NFS.Empresa=@CodEmpresa ORDER BY CAST(NFS.NúmeroNota AS Numeric(18,0)) "
                        ' Lot mode filters on R.NumeroLote only, with no series parameter, and
                        ' orders the pages by note number.
                        cm.Parameters.AddWithValue("@NumeroLote", numeroRpsLote)

                    ElseIf dataRpsInicial <> String.Empty And dataRpsFinal <> String.Empty Then
                        ' This holds the range condition spliced into the query text, while the
                        ' bound values themselves travel as parameters.
                        Dim WHERE As String = ""
                        ' Only dataRpsInicial decides whether both bounds are dates or numbers.
                        ' Dates cover whole days, from 00:00:00 of the first day to 23:59:59 of
                        ' the last. A value that is not a date must convert with CInt, or the call
                        ' ends in the error message.
                        If IsDate(dataRpsInicial) Then
                            dataRpsInicial = Format(CDate(dataRpsInicial), "yyyy/MM/dd 00:00:00")
                            ' dataRpsFinal must also parse as a date, because CDate is applied to
                            ' it whenever the start value is a date.
                            dataRpsFinal = Format(CDate(dataRpsFinal), "yyyy/MM/dd 23:59:59")
                            WHERE = "NFS.DataEmissão>=@DataInicial AND NFS.DataEmissão<=@DataFinal"
                        Else
                            ' Assigning the Integer back to the String drops spaces and leading
                            ' zeros, so " 0120" becomes "120". The file name later pads it back to
                            ' 000120.
                            dataRpsInicial = CInt(dataRpsInicial)
                            dataRpsFinal = CInt(dataRpsFinal)
                            WHERE = "R.NumeroRPS>=@RPSInicial AND R.NumeroRPS<=@RPSFinal"
                        End If
                        ' The range query returns only RPS in the given series with StatusRps 'A'.
                        cm.CommandText = "SELECT Emp.RazãoSocial, Emp.Unidade as Unidade, Emp.CGC, Emp.Endereço AS EnderecoEmp, Emp.Uf AS EstadoEmp, " &
                        "Emp.Município AS CidadeEmp, Emp.CEP AS CEPEmp, Emp.Bairro AS BairroEmp, Emp.Telefone AS FoneEmp, Emp.InscriçãoMunicipal, " &
                        "NFS.Operação, NFS.NúmeroNota, NFS.Série, NFS.DataEmissão, NFS.NomeCliente, NFS.CGCCPF, NFS.Endereço, NFS.Estado, " &
                        "NFS.Bairro, NFS.Cidade, NFS.CEP, NFS.Número, NFS.Fone, ISNULL(Cli.Email, ISNULL(Cli.EmailNotaDigital, '')) AS Email, " &
                        "NFS.BaseISS, NFS.ISS, NFS.VISS, NFS.DISS, NFS.PIS, NFS.VPIS, NFS.COFINS, NFS.VCOFINS, NFS.CSLL, NFS.VCSLL, " &
                        "NFS.INSS, NFS.VINSS, NFS.IRPF, NFS.VIRPF, NFS.ValorNF AS TotalNota,NFS.ValorNota AS TotalLiquido, NFS.Planílha, " &
                        "NFS.CodTipoServiço As CodigoServico, " +
                        "NFS.TextoNF1, NFS.TextoNF2, NFS.TextoNF3, NFS.TextoNF4, NFS.TextoNF5, NFS.TextoNF6, NFS.TextoNF7, " &
                        "NFS.TextoNF8, NFS.TextoNF9, NFS.TextoNF10, OSS.Total AS TotalServico, NFS.OUTROS, NFS.BOUTROS, NFS.VOUTROS, " &
                        "ISNULL(OSS.Descrição, ISNULL(NFS.TextoNF1 + ' ', '') + ISNULL(NFS.TextoNF2+' ','') + ISNULL(NFS.TextoNF3+' ','') + ISNULL(NFS.TextoNF4+' ','') + ISNULL(NFS.TextoNF5+' ','') + ISNULL(NFS.TextoNF6+' ','') + ISNULL(NFS.TextoNF7+' ','') + ISNULL(NFS.TextoNF8+' ','') + ISNULL(NFS.TextoNF9+' ','') + ISNULL(NFS.TextoNF10+' ','')) AS DescreveServicos, " &
                        "NFS.Cliente, " &
                        "ISNULL(OSS.Unitário, NFS.BaseISS) AS ValorUnitarioAcrescimo, " &
                        "ISNULL(OSS.Total, NFS.BaseISS) AS ValorBaseISS, " &
                        "ISNULL(OSS.Unitário, NFS.ValorNF) AS ValorUnitario, " &
                        "ISNULL(OSS.Total, NFS.ValorNF) AS ValorTotal, " &
                        "ISNULL(OSS.Quantidade, 1) AS Quantidade, R.NumeroRPS, R.CodigoVerificacao , R.NumeroNFSe, R.DataEmissaoNFSe, R.UrlNFSe " &
                        "FROM NotasFiscaisSaída AS NFS " &
                        "INNER JOIN RPS AS R ON R.NumeroRPS = NFS.NúmeroNota AND R.SerieRPS = NFS.Série AND R.CodEmpresa = NFS.Empresa " &
                        "INNER JOIN Empresas AS Emp ON NFS.Empresa = Emp.CodEmpresa " &
                        "INNER JOIN Clientes AS Cli ON Cli.CodCliente = NFS.Cliente " &
                        "LEFT OUTER JOIN OSs AS OS ON OS.NFServiços = NFS.NúmeroNota AND OS.SérieServiços = NFS.Série AND OS.Empresa = NFS.Empresa " &
                        "LEFT OUTER JOIN OSServiços AS OSS ON OS.Planílha = OSS.Planílha WHERE " & WHERE & " AND NFS.Série=@Serie AND " &
                        "R.RPSProducao=@Ambiente AND NFS.Empresa=@CodEmpresa AND R.StatusRps= 'A' ORDER BY CAST(NFS.NúmeroNota AS Numeric(18, 0))"
                        ' The reformatted start date still parses as a date, so this repeats the
                        ' choice made above.
                        If IsDate(dataRpsInicial) Then
                            ' The date bounds are passed as the reformatted strings, not as
                            ' DateTime values.
                            cm.Parameters.AddWithValue("@DataInicial", dataRpsInicial)
                            cm.Parameters.AddWithValue("@DataFinal", dataRpsFinal)
                        Else
                            cm.Parameters.AddWithValue("@RPSInicial", dataRpsInicial)
                            cm.Parameters.AddWithValue("@RPSFinal", dataRpsFinal)
                        End If
                        ' Besides the single-RPS mode, this range mode is the only one that
                        ' filters by series.
                        cm.Parameters.AddWithValue("@Serie", serieRps)
                    End If
                    cm.Connection = strConn1
                    ' Every query filters on the configured environment and on the company, so
                    ' these two parameters are added for all modes.
                    cm.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                    cm.Parameters.AddWithValue("@CodEmpresa", codEmpresa)

                    Using dt As New DataTable
                        ' All rows are loaded into memory before any page is drawn, so the row
                        ' count is known first.
                        dt.Load(cm.ExecuteReader)
                        ' An empty result creates no file at all, and the message-box branch
                        ' handles it.
                        If dt.Rows.Count > 0 Then

                            ' These are the same three conditions as the query choice, in the same
                            ' order, so the file name always matches the mode that produced the
                            ' rows.
                            If Not porLote And numeroRpsLote <> 0 And serieRps <> String.Empty Then
                                ' One RPS numbered 123 gives RelRPS_000123.pdf. PadLeft only pads,
                                ' so numbers longer than six digits keep all their digits. An
                                ' existing file with the same name is replaced when the writer
                                ' opens it.
                                strCaminho = strPasta & "\RelRPS_" & numeroRpsLote.ToString.PadLeft(6, "0") & ".pdf"
                            ElseIf porLote Then
                                ' A lot file is named after its lowest and highest RPS numbers,
                                ' for example RelRPS_000120_000135.pdf. dMin and dMax read every
                                ' RPS of the lot, including cancelled ones that the query leaves
                                ' out.
                                Dim lChaveINI As Integer = Funcoes.dMin("NumeroRPS", "RPS", "NumeroLote=" & numeroRpsLote)
                                Dim lChaveFIN As Integer = Funcoes.dMax("NumeroRPS", "RPS", "NumeroLote=" & numeroRpsLote)
                                ' Both ends are padded to six digits, and an existing file with
                                ' the same name is replaced when it is opened.
                                strCaminho = strPasta & "\RelRPS_" & lChaveINI.ToString.PadLeft(6, "0") & "_" & lChaveFIN.ToString.PadLeft(6, "0") & ".pdf"
                            ElseIf Not porLote And dataRpsInicial <> String.Empty And dataRpsFinal <> String.Empty Then
                                ' IsDate runs on the start value as reformatted during the query
                                ' choice, which still parses as a date.
                                If IsDate(dataRpsInicial) Then
                                    ' A date range uses ddMMyyyy for both ends, for example
                                    ' RelRPS_01032024_31032024.pdf.
                                    strCaminho = strPasta & "\RelRPS_" & Format(CDate(dataRpsInicial), "ddMMyyyy") & "_" & Format(CDate(dataRpsFinal), "ddMMyyyy") & ".pdf"
                                Else
                                    ' A number range uses the normalized numbers padded to six
                                    ' digits. For example, 120 and 135 give
                                    ' RelRPS_000120_000135.pdf.
                                    strCaminho = strPasta & "\RelRPS_" & dataRpsInicial.PadLeft(6, "0") & "_" & dataRpsFinal.PadLeft(6, "0") & ".pdf"
                                End If
                            End If

                            'Criando o documento para impressão
                            doc2 = New iTextSharp.text.Document(iTextSharp.text.PageSize.A4, 10.0F, 10.0F, 10.0F, 10.0F)
                            ' FileMode.Create replaces an existing report with the same name. If
                            ' that file is held open elsewhere, opening it fails and the error
                            ' handler runs.
                            fsRps = New FileStream(strCaminho, FileMode.Create)
                            ' The writer binds the document to the stream here, and the open
                            ' action set below needs this writer.
                            Dim PdfWriter As PdfWriter = PdfWriter.GetInstance(doc2, fsRps)

                            'Adicionando fontes para o documentos
                            Dim tituloRelRps As Font = FontFactory.GetFont("Verdana", 10, Font.BOLD, BaseColor.BLACK)
                            ' These fonts match the e-mail layout except for the labels, which are
                            ' 8 points here instead of 7.
                            Dim labelRelRps As Font = FontFactory.GetFont("Verdana", 8, Font.NORMAL, BaseColor.BLACK)
                            Dim labelRelRpsBold As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLACK)
                            Dim labelRelRpsBold_stricken As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLACK)
                            Dim labelRelRpsBoldBlue As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLUE)
                            Dim labelRelRpsBoldRed As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.RED)

                            ' The document is opened once, before the loop, and every page is
                            ' added to this one open document.
                            doc2.Open()

                            ' The open action shows page 1 at the top at 100% zoom, just as in the
                            ' e-mail layout.
                            Dim pg1 As PdfDestination = New PdfDestination(PdfDestination.XYZ, 0, doc2.PageSize.Height, 1.0F)
                            Dim action As PdfAction = PdfAction.GotoLocalPage(1, pg1, PdfWriter)
                            PdfWriter.SetOpenAction(action)

                            ' Every table below is rebuilt for each row, and the page is ended
                            ' after it.
                            For Each row As Object In dt.Rows
                                Dim Transparencia As String = ""
                                Dim dadosIbpt As New Models.Ibpt
                                Transparencia = Funcoes.tansparenciaTributaria(row("Unidade").ToString,
                                                                               If(dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, row("ValorBaseISS"), row("ValorTotal")))
                                If Transparencia.Length <> 0 Then
                                    Dim AliqST As Double
                                    If Mid(Transparencia, 1, 1) = "1" And Mid(Transparencia, 2, 1) = "0" Then
                                        AliqST = CDbl(Microsoft.VisualBasic.Mid(Transparencia, 3, Transparencia.Length).Replace(".", ",")) / 100
                                        If (dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS) Then
                                            Transparencia = (CDbl(row("ValorBaseISS").ToString.Replace(".", ",")) * AliqST).ToString("#,##0.00")
                                        Else
                                            Transparencia = (CDbl(row("ValorTotal").ToString.Replace(".", ",")) * AliqST).ToString("#,##0.00")
                                        End If
                                    ElseIf Mid(Transparencia, 1, 1) = "1" And Mid(Transparencia, 2, 1) = "1" Then
                                        Dim CODNBS As Integer = CInt(CStr(If(Funcoes.NZ(Trim(row("CodigoServico").ToString), "") <> String.Empty, row("CodigoServico").ToString.Trim, Funcoes.pesquisa("CodItemListaServico", "ParametrosNFSe", "CodEmpresa=" & codEmpresa))))
                                        Dim VlrCalc As Decimal = If(dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, row("ValorBaseISS"), row("ValorTotal"))
                                        Dim aliquotaIbptMunicipal As String = ""
                                        Dim aliquotaIbptNacional As String = ""

                                        Transparencia = Models.Ibpt.ObtemDescricao(CODNBS, VlrCalc, aliquotaIbptMunicipal, aliquotaIbptNacional, True).ValorLiquido.ToString("#,##0.00")
                                    End If
                                End If

                                'Cria a tabela
                                Dim tableGeral As New PdfPTable(1)
                                ' A new header table is built for each result row, so nothing
                                ' carries over between pages except the document itself.
                                Dim texto As New PdfPCell
                                tableGeral.TotalWidth = 575.0F
                                tableGeral.WidthPercentage = 100
                                tableGeral.LockedWidth = True
                                tableGeral.HorizontalAlignment = Element.ALIGN_CENTER


                                'Linha de Cabeçalho
                                texto = New PdfPCell(New Paragraph(vbNewLine & vbNewLine))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.Border = 0
                                tableGeral.AddCell(texto)

                                ' The receipt title replaces the NFS-e mirror title used by the
                                ' e-mail layout.
                                texto = New PdfPCell(New Phrase("RECIBO PROVISÓRIO DE SERVIÇOS - RPS", tituloRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                ' The 10 points of padding under the title separate it from the
                                ' RPS and NFS-e lines.
                                texto.PaddingBottom = 10.0F
                                texto.Border = 0
                                tableGeral.AddCell(texto)

                                'Número Lote | Data Lote
                                If Not porLote And numeroRpsLote <> 0 And serieRps <> String.Empty Then
                                    texto = New PdfPCell(New Phrase("Número RPS:   " & numeroRpsLote.ToString & " | Data Emissão:   " & Format(row("DataEmissão"), "dd/MM/yyyy"), labelRelRpsBoldRed))
                                    texto.HorizontalAlignment = Element.ALIGN_LEFT
                                    texto.Border = 0
                                    tableGeral.AddCell(texto)
                                ElseIf (porLote And dataRpsInicial = String.Empty And dataRpsFinal = String.Empty) Or (Not porLote And dataRpsInicial <> String.Empty And dataRpsFinal <> String.Empty) Then
                                    ' In lot mode this line appears only when both range arguments
                                    ' are empty, so a lot call that also passes dates gets no RPS
                                    ' number line.
                                    texto = New PdfPCell(New Phrase("Número RPS:   " & row("NumeroRPS").ToString & " | Data Emissão:   " & Format(row("DataEmissão"), "dd/MM/yyyy"), labelRelRpsBoldRed))
                                    texto.HorizontalAlignment = Element.ALIGN_LEFT
                                    texto.Border = 0
                                    tableGeral.AddCell(texto)
                                End If

                                Dim numeroNFSe As String = ""
                                ' DataRow looks up column names ignoring case, so
                                ' "DataEmissaoNfse" finds DataEmissaoNFSe. A receipt not yet
                                ' converted gets an empty row here, which keeps the layout the
                                ' same.
                                If Not row("DataEmissaoNfse") Is DBNull.Value Then
                                    numeroNFSe = "Número NFS-e:   " & row("NumeroNFSe").ToString & " | Data Emissão:   " & Format(row("DataEmissaoNFSe"), "dd/MM/yyyy") & " | Código Verificação:   " & row("CodigoVerificacao").ToString.Trim
                                End If

                                texto = New PdfPCell(New Phrase(numeroNFSe, labelRelRpsBoldBlue))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableGeral.AddCell(texto)

                                ' Only Sant'Ana do Livramento, compared ignoring case, gets the
                                ' consultation URL on the receipt.
                                If Not row("UrlNFSe") Is DBNull.Value And
                                row("CidadeEmp").ToString.Equals("SANT'ANA DO LIVRAMENTO", StringComparison.InvariantCultureIgnoreCase) Then

                                    ' For that city the row shows the stored URL as plain text,
                                    ' not as a clickable link.
                                    numeroNFSe = "Consulta NFS-e:   " & row("UrlNFSe")
                                    texto = New PdfPCell(New Phrase(numeroNFSe, labelRelRpsBoldBlue))
                                    texto.HorizontalAlignment = Element.ALIGN_LEFT
                                    texto.Border = 0
                                    tableGeral.AddCell(texto)
                                End If

                                ' This empty, borderless cell is a spacer before the rule, as in
                                ' the e-mail layout.
                                texto = New PdfPCell(New Phrase("", labelRelRpsBoldRed))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableGeral.AddCell(texto)

                                ' This bordered empty cell draws the rule under the receipt
                                ' header.
                                Dim linha As New PdfPCell(New Phrase("", labelRelRpsBoldRed))
                                linha.HorizontalAlignment = Element.ALIGN_LEFT
                                linha.Border = 2
                                tableGeral.AddCell(linha)

                                ' The provider heading is the last row of the header table before
                                ' it is written.
                                texto = New PdfPCell(New Phrase("PRESTADOR DE SERVIÇOS", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.Border = 0
                                tableGeral.AddCell(texto)

                                doc2.Add(tableGeral)

                                Dim tableEm As New PdfPTable(2)
                                Dim widthsEm() As Single = New Single() {2.4F, 1.5F}
                                tableEm.TotalWidth = 575.0F
                                tableEm.WidthPercentage = 100
                                tableEm.LockedWidth = True
                                tableEm.HorizontalAlignment = Element.ALIGN_CENTER
                                ' tableEm is rebuilt for each page with the same 2.4 : 1.5 split
                                ' as the e-mail layout.
                                tableEm.SetWidths(widthsEm)

                                'Linha do Nome fantasia RPS
                                texto = New PdfPCell(New Phrase("Nome/Razão Social: " & row("RazãoSocial").ToString.Trim.ToUpper, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.PaddingTop = 10.0F
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase(""))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.PaddingTop = 10.0F
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                doc2.Add(tableEm)
                                ' As in the e-mail layout, each provider line is written as its
                                ' own two-column table and then cleared.
                                tableEm.Rows.Clear()

                                'Linha do CNPJ e IM RPS
                                texto = New PdfPCell(New Phrase("CNPJ: " & row("CGC").ToString.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                ' The e-mail layout leaves the second column of this line blank,
                                ' while the receipt prints the municipal registration here.
                                texto = New PdfPCell(New Phrase("Inscrição Municipal: " & row("InscriçãoMunicipal").ToString.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)
                                doc2.Add(tableEm)
                                tableEm.Rows.Clear()

                                'Linha do endereço e complemento RPS
                                texto = New PdfPCell(New Phrase("Endereço: " & row("EnderecoEmp").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Bairro: " & row("BairroEmp").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)
                                doc2.Add(tableEm)
                                tableEm.Rows.Clear()

                                'Linha do CEP e Telefone RPS
                                texto = New PdfPCell(New Phrase("CEP: " & row("CEPEmp").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Telefone: " & row("FoneEmp").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)
                                doc2.Add(tableEm)
                                tableEm.Rows.Clear()

                                'Linha do Município e UF RPS
                                texto = New PdfPCell(New Phrase("Município: " & row("CidadeEmp").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.PaddingBottom = 15.0F
                                ' The bottom borders on both cells draw the rule under the
                                ' provider block.
                                texto.Border = 2
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase("UF: " & row("EstadoEmp").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.PaddingBottom = 15.0F
                                texto.Border = 2
                                tableEm.AddCell(texto)

                                doc2.Add(tableEm)
                                tableEm.Rows.Clear()
                                ' tableGeral is cleared so that only the customer heading rows are
                                ' written next.
                                tableGeral.Rows.Clear()

                                'Linha de Cabeçalho
                                texto = New PdfPCell(New Phrase(""))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                ' The 20 points of top padding separate the provider block from
                                ' the customer heading.
                                texto.PaddingTop = 20.0F
                                texto.Border = 0
                                tableGeral.AddCell(texto)

                                texto = New PdfPCell(New Phrase("TOMADOR DE SERVIÇOS", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                ' Border 1 draws the rule above the customer heading.
                                texto.Border = 1
                                tableGeral.AddCell(texto)

                                doc2.Add(tableGeral)

                                'Linha do Nome fantasia
                                texto = New PdfPCell(New Phrase("Nome/Razão Social:   " & row("NomeCliente").ToString.ToUpper.Trim, labelRelRps))
                                ' Customer fields come from the note row, and ToString lets NULL
                                ' columns print as empty text.
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.PaddingTop = 10.0F
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase(""))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.PaddingTop = 10.0F
                                texto.Border = 0
                                tableEm.AddCell(texto)
                                doc2.Add(tableEm)
                                ' Each customer line is again its own two-column table, cleared
                                ' after writing.
                                tableEm.Rows.Clear()

                                'Linha do CNPJ
                                texto = New PdfPCell(New Phrase("CPF/CNPJ:  " & row("CGCCPF").ToString, labelRelRps))
                                ' CPF or CNPJ prints as stored, without trimming.
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase(""))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)
                                doc2.Add(tableEm)
                                tableEm.Rows.Clear()

                                'Linha do endereço e complemento 
                                texto = New PdfPCell(New Phrase("Endereço:  " & row("Endereço").ToString.ToUpper.Trim, labelRelRps))
                                ' Only the street column is printed. The Número column selected by
                                ' the query is not joined here, unlike the e-mail layout, which
                                ' appends the number.
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Bairro: " & row("Bairro").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)
                                doc2.Add(tableEm)
                                tableEm.Rows.Clear()

                                'Linha do CEP e Telefone RPS
                                texto = New PdfPCell(New Phrase("CEP:  " & row("CEP").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Telefone: " & row("Fone").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)
                                doc2.Add(tableEm)
                                tableEm.Rows.Clear()

                                texto = New PdfPCell(New Phrase("E-mail:  " & row("Email").ToString.ToLower.Trim, labelRelRpsBold))
                                ' The e-mail is the customer record's Email, or EmailNotaDigital
                                ' when Email is NULL, as resolved in the query. It is lower-cased
                                ' and trimmed.
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase(""))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                tableEm.AddCell(texto)

                                doc2.Add(tableEm)
                                ' The e-mail row is completed by an empty second cell.
                                tableEm.Rows.Clear()

                                'Linha do Município e UF 
                                texto = New PdfPCell(New Phrase("Município:  " & row("Cidade").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.PaddingBottom = 15.0F
                                ' The bottom borders on this last customer row draw the rule under
                                ' the customer block.
                                texto.Border = 2
                                tableEm.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Estado: " & row("Estado").ToString.ToUpper.Trim, labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.PaddingBottom = 5.0F
                                ' The tallest cell sets the row height, so the 15 points on
                                ' Município still apply to this row.
                                texto.Border = 2
                                tableEm.AddCell(texto)

                                doc2.Add(tableEm)
                                tableGeral.Rows.Clear()

                                'MENSAGEM DE AUTENTICIDADE
                                MensagemAutenticidade = Funcoes.NZ(Funcoes.pesquisa("MensagemAutenticidade", "ParametrosNFSe", "CodEmpresa=" & codEmpresa), "")
                                ' The notice is fixed text. A non-empty authenticity message adds
                                ' a second line with the message, two spaces and the trimmed
                                ' verification code.
                                texto = New PdfPCell(New Phrase("* Este RPS será convertido em Nota Fiscal de Serviço Eletrônica (NFS-e) dentro do prazo estabelecido pela Prefeitura Municipal. " &
                                                 "Após a conversão do RPS em NFS-e será encaminhado no e-mail citado acima o link para a visualização da NFS-e." & vbNewLine &
                                                If(MensagemAutenticidade <> String.Empty, MensagemAutenticidade & "  " & row("CodigoVerificacao").ToString.Trim, ""), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                ' The footer gets 5 points of top padding, and the empty cell that
                                ' follows draws its closing rule.
                                texto.PaddingTop = 5.0F
                                texto.Border = 0
                                tableGeral.AddCell(texto)

                                texto = New PdfPCell(New Phrase(""))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingBottom = 5.0F
                                texto.Border = 2
                                tableGeral.AddCell(texto)

                                ' The notice and its rule are written and then cleared, so
                                ' tableGeral can carry the services heading.
                                doc2.Add(tableGeral)
                                tableGeral.Rows.Clear()


                                'Adiciona o cabeçalho
                                texto = New PdfPCell(New Phrase("DISCRIMINAÇÃO DOS SERVIÇOS", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5.0F
                                texto.Border = 0
                                ' The services heading has no border, and the service table's own
                                ' header row follows it.
                                tableGeral.AddCell(texto)

                                ' The services heading stays in tableGeral until it is cleared
                                ' after the tax table.
                                doc2.Add(tableGeral)

                                'Adiciona uma tabela auxiliar para os serviços
                                Dim tabServicos As New PdfPTable(4)
                                ' The description column takes 2.6 of 3.8 parts, about 393 points,
                                ' and each numeric column about 61.
                                Dim widthsSerc() As Single = New Single() {2.6F, 0.4F, 0.4F, 0.4F}
                                tabServicos.TotalWidth = 575.0F
                                tabServicos.WidthPercentage = 100
                                tabServicos.LockedWidth = True
                                tabServicos.HorizontalAlignment = Element.ALIGN_CENTER
                                ' The layout has the same four columns as the e-mail version, but
                                ' with a wider description column.
                                tabServicos.SetWidths(widthsSerc)

                                'Cabeçalho da tabela
                                texto = New PdfPCell(New Phrase("Descrição", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_LEFT
                                texto.Border = 0
                                ' The four header cells form one complete row.
                                tabServicos.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Quantidade", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                texto.Border = 0
                                tabServicos.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Valor Unitário", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                texto.Border = 0
                                tabServicos.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Valor Total", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                texto.Border = 0
                                tabServicos.AddCell(texto)

                                ' This is reset for each page. It stays 0 unless the FatLote or
                                ' FatAvulso branch computes a remainder, and its sign picks the
                                ' filler height.
                                Dim valorMonitoramentoMenosServicosAdicionais As Decimal = 0
                                ' These scratch values are reused while each service row is
                                ' formatted.
                                Dim ValorTotal2 As Decimal = 0
                                Dim ValorUnitario As Decimal = 0
                                Dim ValorServicoAdicional As Decimal = 0


                                'FAZENDO OS CALCULOS REFERENTE A LINHA DE DESCRIÇÃO DOS CONTEUDOS MONTANDO A TABELA
                                If row("Operação").ToString.Contains("OS") Then
                                    ' Unlike the e-mail layout, the first lookup also filters by
                                    ' Cliente, which is inserted unquoted and so must be numeric.
                                    Dim cod As Integer = Funcoes.NZ(Funcoes.pesquisa("Planílha", "OSs", "NFServiços=" & Val(row("NúmeroNota")) & " AND SérieServiços='" & row("Série").ToString.Replace("'", "''") & "' AND Cliente=" & row("Cliente").ToString & " AND Empresa=" & Val(vCODEMPRESA)), 0)

                                    ' As in the e-mail layout, 0 counts as no match, and the
                                    ' second lookup keyed on PlaService is tried.
                                    If cod = 0 Then
                                        cod = Funcoes.NZ(Funcoes.pesquisa("Planílha", "OSs", "NFServiços=" & Val(row("NúmeroNota")) & " AND SérieServiços='" & row("Série").ToString.Replace("'", "''") & "' AND PlaService=" & Val(row("Planílha"))), 0)
                                    End If
                                    Dim servicosOS As DataRowCollection
                                    ' When neither lookup matched, cod is 0, and the query runs
                                    ' with Planílha=0.
                                    servicosOS = Funcoes.retornarResultadoSELECT("SELECT Descrição, Quantidade, Unitário, Total FROM OSServiços WHERE Planílha=" & cod)
                                    For Each servicoOS As DataRow In servicosOS

                                        ' ToString makes a NULL description print as empty text
                                        ' instead of failing.
                                        texto = New PdfPCell(New Phrase(Funcoes.RemoveAcentos(servicoOS("Descrição").ToString.Trim.ToUpper), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)

                                        ' CDec is applied to the raw value, so Quantidade must not
                                        ' be NULL.
                                        texto = New PdfPCell(New Phrase(Format(CDec(servicoOS("Quantidade")), "0.00"), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)

                                        ' Convert.ToDecimal likewise needs a Unitário that is not
                                        ' NULL.
                                        ValorUnitario = Convert.ToDecimal(servicoOS("Unitário"))
                                        ' ToString("C") uses the current culture. Removing "R$ "
                                        ' leaves only the number under pt-BR; under any other
                                        ' culture the currency symbol stays.
                                        texto = New PdfPCell(New Phrase(ValorUnitario.ToString("C").Replace("R$ ", ""), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)

                                        ValorTotal2 = Convert.ToDecimal(servicoOS("Total"))
                                        texto = New PdfPCell(New Phrase(ValorTotal2.ToString("C").Replace("R$ ", ""), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                        texto.Border = 0
                                        ' Each OS service line again fills exactly four cells.
                                        tabServicos.AddCell(texto)
                                    Next
                                ElseIf (row("Operação").ToString.Contains("FatLote") Or row("Operação").ToString.Contains("FatAvulso")) Then
                                    ' The value compared with the additional services is the ISS
                                    ' base when AdicionaAcrescimoFinanceiroBaseISS is set, and the
                                    ' note total otherwise. The same choice supplies the
                                    ' single-row amount below.
                                    valorMonitoramentoMenosServicosAdicionais = CDec(If(dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, row("BaseISS"), row("TotalNota"))) - Funcoes.CalcularValorServicosAdicionais(row("Planílha"))
                                    ' A positive remainder prints the main text with that
                                    ' remainder, followed by one row per additional service.
                                    If valorMonitoramentoMenosServicosAdicionais > 0 Then
                                        ' Non-empty text parts are printed one per line here,
                                        ' unlike the e-mail layout, which runs them together.
                                        Dim servicosAdicionais As DataRowCollection = Funcoes.ObterServicosAdicionaisNota(row("Planílha"))

                                        ' Each non-empty part is followed by a line break. The
                                        ' parts "A", "" and "B" therefore print A and B on
                                        ' separate lines, with a trailing break.
                                        texto = New PdfPCell(New Phrase(
                                                     If(row("TextoNF1").ToString.Trim.ToUpper <> String.Empty, row("TextoNF1").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF2").ToString.Trim.ToUpper <> String.Empty, row("TextoNF2").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF3").ToString.Trim.ToUpper <> String.Empty, row("TextoNF3").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF4").ToString.Trim.ToUpper <> String.Empty, row("TextoNF4").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF5").ToString.Trim.ToUpper <> String.Empty, row("TextoNF5").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF6").ToString.Trim.ToUpper <> String.Empty, row("TextoNF6").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF7").ToString.Trim.ToUpper <> String.Empty, row("TextoNF7").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF8").ToString.Trim.ToUpper <> String.Empty, row("TextoNF8").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF9").ToString.Trim.ToUpper <> String.Empty, row("TextoNF9").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF10").ToString.Trim.ToUpper <> String.Empty, row("TextoNF10").ToString.Trim.ToUpper & vbCrLf, ""), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                                        texto.Border = 0
                                        ' The multi-line text cell makes this row as tall as the
                                        ' number of parts it holds.
                                        tabServicos.AddCell(texto)

                                        ' The quantity is fixed text with a comma, whatever the
                                        ' current culture.
                                        texto = New PdfPCell(New Phrase("1,00", labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)

                                        ' Here "R$" is removed without the following space, which
                                        ' only adds a leading space in a right-aligned cell.
                                        texto = New PdfPCell(New Phrase(valorMonitoramentoMenosServicosAdicionais.ToString("C").Replace("R$", ""), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)

                                        texto = New PdfPCell(New Phrase(valorMonitoramentoMenosServicosAdicionais.ToString("C").Replace("R$", ""), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)

                                        ' As in AdicionaServicos, the name comes only from
                                        ' ServiçosAdicionais.
                                        For Each servAdd As DataRow In servicosAdicionais
                                            Dim descricaoServicoAdicional As String = removerCaracteresEspeciais(Funcoes.RemoveAcentos(Funcoes.pesquisa("Descrição", "ServiçosAdicionais", "CodInterno=" & servAdd.Item("CodServiço")))).Trim.ToUpper

                                            texto = New PdfPCell(New Phrase(descricaoServicoAdicional, labelRelRps))
                                            texto.HorizontalAlignment = Element.ALIGN_LEFT
                                            texto.Border = 0
                                            tabServicos.AddCell(texto)

                                            texto = New PdfPCell(New Phrase("1,00", labelRelRps))
                                            texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                            texto.Border = 0
                                            tabServicos.AddCell(texto)

                                            ' ValorServiço must hold a number, because
                                            ' Convert.ToDecimal fails on NULL.
                                            ValorServicoAdicional = Convert.ToDecimal(servAdd.Item("ValorServiço"))
                                            texto = New PdfPCell(New Phrase(ValorServicoAdicional.ToString("C").Replace("R$ ", ""), labelRelRps))
                                            texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                            texto.Border = 0
                                            tabServicos.AddCell(texto)

                                            texto = New PdfPCell(New Phrase(ValorServicoAdicional.ToString("C").Replace("R$ ", ""), labelRelRps))
                                            texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                            texto.Border = 0
                                            ' Each additional service fills one complete four-cell
                                            ' row.
                                            tabServicos.AddCell(texto)
                                        Next
                                    Else
                                        'So temos monitoramento | Não tem Servico adicional
                                        texto = New PdfPCell(New Phrase(
                                                     If(row("TextoNF1").ToString.Trim.ToUpper <> String.Empty, row("TextoNF1").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF2").ToString.Trim.ToUpper <> String.Empty, row("TextoNF2").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF3").ToString.Trim.ToUpper <> String.Empty, row("TextoNF3").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF4").ToString.Trim.ToUpper <> String.Empty, row("TextoNF4").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF5").ToString.Trim.ToUpper <> String.Empty, row("TextoNF5").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF6").ToString.Trim.ToUpper <> String.Empty, row("TextoNF6").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF7").ToString.Trim.ToUpper <> String.Empty, row("TextoNF7").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF8").ToString.Trim.ToUpper <> String.Empty, row("TextoNF8").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF9").ToString.Trim.ToUpper <> String.Empty, row("TextoNF9").ToString.Trim.ToUpper & vbCrLf, "") &
                                                     If(row("TextoNF10").ToString.Trim.ToUpper <> String.Empty, row("TextoNF10").ToString.Trim.ToUpper & vbCrLf, ""), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_LEFT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)

                                        texto = New PdfPCell(New Phrase("1,00", labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)

                                        ' With no positive remainder, the whole value fills one
                                        ' row. Whether that value is the base or the total is
                                        ' decided by the same flag.
                                        Dim ValorCompleto As Decimal = Convert.ToDecimal(If(dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, row("BaseISS"), row("TotalNota")))
                                        texto = New PdfPCell(New Phrase(ValorCompleto.ToString("C").Replace("R$ ", ""), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)

                                        texto = New PdfPCell(New Phrase(ValorCompleto.ToString("C").Replace("R$ ", ""), labelRelRps))
                                        texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                        texto.Border = 0
                                        tabServicos.AddCell(texto)
                                    End If
                                End If

                                'Adiciona a tabela com o corpo dentro da tabela geral
                                texto = New PdfPCell(New Phrase("", labelRelRps))
                                If row("Operação").ToString.Contains("OS") Then 'Foi preenchida uma tabela de produtos 
                                    texto.PaddingBottom = 365.0F
                                Else
                                    ' These are the same fixed filler heights as in the e-mail
                                    ' layout, chosen the same way.
                                    texto.PaddingBottom = If(valorMonitoramentoMenosServicosAdicionais > 0, 270, 340)
                                End If

                                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                texto.Border = 2
                                ' The filler row closes the service block with its bottom border,
                                ' as in the e-mail layout.
                                tabServicos.AddCell(texto)

                                texto = New PdfPCell(New Phrase("", labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                texto.Border = 2
                                ' The remaining three filler cells complete the row so the rule
                                ' spans the full width.
                                tabServicos.AddCell(texto)

                                texto = New PdfPCell(New Phrase("", labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                texto.Border = 2
                                tabServicos.AddCell(texto)

                                texto = New PdfPCell(New Phrase("", labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_RIGHT
                                texto.Border = 2
                                tabServicos.AddCell(texto)

                                ' The whole service table is written here in one piece.
                                doc2.Add(tabServicos)

                                'Insere uma tabela contendo os tributos Oficiais da nota
                                Dim tabTribOficial As New PdfPTable(6)
                                Dim widthsTributosO() As Single = New Single() {1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 1.0F}
                                ' There are six equal columns of about 95.8 points, one per tax.
                                tabTribOficial.TotalWidth = 575.0F
                                tabTribOficial.WidthPercentage = 100
                                tabTribOficial.LockedWidth = True
                                tabTribOficial.HorizontalAlignment = Element.ALIGN_CENTER
                                tabTribOficial.SetWidths(widthsTributosO)

                                ' For a row joined to an OS service, ValorBaseISS and ValorTotal
                                ' both hold that one line's total, so the taxes on that page are
                                ' computed on that line only. Without an OS they fall back to the
                                ' note's BaseISS or ValorNF.
                                Dim BaseISS As Decimal = Format(row(If(dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, "ValorBaseISS", "ValorTotal")), "0.00")
                                Dim PIS As Decimal = Format(Funcoes.NZ(row("PIS"), 0) / 100, "0.0000")
                                Dim COFINS As Decimal = Format(Funcoes.NZ(row("COFINS"), 0) / 100, "0.0000")
                                Dim INSS As Decimal = Format(Funcoes.NZ(row("INSS"), 0) / 100, "0.0000")
                                Dim IRPF As Decimal = Format(Funcoes.NZ(row("IRPF"), 0) / 100, "0.0000")
                                Dim CSLL As Decimal = Format(Funcoes.NZ(row("CSLL"), 0) / 100, "0.0000")
                                ' Here ISS is stored as a percentage and divided by 100 like the
                                ' other rates. No Deduz flags and no unit rule apply in this
                                ' report: every non-zero rate is charged.
                                Dim ISS As Decimal = Format(Funcoes.NZ(row("ISS"), 0) / 100, "0.0000")
                                Dim OUTROS As Decimal = Format(Funcoes.NZ(row("OUTROS"), 0) / 100, "0.0000")

                                Dim vlrPIS As Decimal = 0
                                'Caso o valor seja 0 não está configurado.
                                If PIS <> 0 Then
                                    ' A base of 250.00 at a stored 0.65 gives 1.6250, which rounds
                                    ' to 1.63 for the amount.
                                    vlrPIS = Format(BaseISS * PIS, "0.0000")
                                    PIS = Format(PIS * 100, "0.00")
                                    vlrPIS = Format(vlrPIS, "0.00")
                                End If

                                Dim vlrCOFINS As Decimal = 0
                                'Caso o valor seja 0 não está configurado.
                                If COFINS <> 0 Then
                                    vlrCOFINS = Format(BaseISS * COFINS, "0.0000")
                                    COFINS = Format(COFINS * 100, "0.00")
                                    vlrCOFINS = Format(vlrCOFINS, "0.00")
                                End If

                                Dim vlrINSS As Decimal = 0
                                'Caso o valor seja 0 não está configurado.
                                If INSS <> 0 Then
                                    vlrINSS = Format(BaseISS * INSS, "0.0000")
                                    INSS = Format(INSS * 100, "0.00")
                                    vlrINSS = Format(vlrINSS, "0.00")
                                End If

                                Dim vlrIRPF As Decimal = 0
                                'Caso o valor seja 0 não está configurado.
                                If IRPF <> 0 Then
                                    vlrIRPF = Format(BaseISS * IRPF, "0.0000")
                                    IRPF = Format(IRPF * 100, "0.00")
                                    vlrIRPF = Format(vlrIRPF, "0.00")
                                End If

                                Dim vlrCSLL As Decimal = 0
                                'Caso o valor seja 0 não está configurado.
                                If CSLL <> 0 Then
                                    vlrCSLL = Format(BaseISS * CSLL, "0.0000")
                                    CSLL = Format(CSLL * 100, "0.00")
                                    vlrCSLL = Format(vlrCSLL, "0.00")
                                End If

                                Dim vlrISS As Decimal = 0
                                If ISS <> 0 Then
                                    ' A base of 250.00 at a stored ISS of 5.00 gives 0.0500 as a
                                    ' fraction and 12.50 as the amount.
                                    vlrISS = Format(BaseISS * ISS, "0.0000")
                                    ISS = Format(ISS * 100, "0.00")
                                    vlrISS = Format(vlrISS, "0.00")
                                End If

                                ' The other retentions amount is taken from VOUTROS as stored. The
                                ' OUTROS rate is used only for display.
                                Dim VOUTROS As Decimal = Format(Funcoes.NZ(row("VOUTROS"), 0), "0.00")

                                'Primeira linha dos tributos
                                texto = New PdfPCell(New Phrase("PIS (" & If(PIS <> 0, PIS & "%)", "0,0%)"), labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5.0F
                                texto.Border = 0
                                tabTribOficial.AddCell(texto)

                                texto = New PdfPCell(New Phrase("COFINS (" & If(COFINS <> 0, COFINS & "%)", "0,0%)"), labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                ' Zero rates print the fixed "0,0%" text, and non-zero rates use
                                ' the current culture.
                                texto.PaddingTop = 5.0F
                                texto.Border = 0
                                tabTribOficial.AddCell(texto)

                                texto = New PdfPCell(New Phrase("INSS (" & If(INSS <> 0, INSS & "%)", "0,0%)"), labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5.0F
                                texto.Border = 0
                                tabTribOficial.AddCell(texto)

                                texto = New PdfPCell(New Phrase("IRRF (" & If(IRPF <> 0, IRPF & "%)", "0,0%)"), labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5.0F
                                texto.Border = 0
                                tabTribOficial.AddCell(texto)

                                texto = New PdfPCell(New Phrase("CSLL (" & If(CSLL <> 0, CSLL & "%)", "0,0%)"), labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5.0F
                                texto.Border = 0
                                tabTribOficial.AddCell(texto)

                                ' Here the OUTRAS rate is shown whenever the rate itself is
                                ' non-zero, even when the amount is 0. The e-mail layout decides
                                ' this on the amount instead.
                                texto = New PdfPCell(New Phrase("OUTRAS (" & If(OUTROS <> 0, Format(OUTROS * 100, "0.00") & "%)", "0,0%)"), labelRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5.0F
                                texto.Border = 0
                                tabTribOficial.AddCell(texto)

                                'Segunda linha dos tributos
                                texto = New PdfPCell(New Phrase("R$ " & If(vlrPIS <> 0, vlrPIS.ToString("C").Replace("R$ ", ""), "0,00"), labelRelRpsBold))
                                ' Under pt-BR, 1.63 formats as "R$ 1,63". The prefix is removed
                                ' and "R$ " is added back, giving R$ 1,63.
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.Border = 2
                                tabTribOficial.AddCell(texto)

                                texto = New PdfPCell(New Phrase("R$ " & If(vlrCOFINS <> 0, vlrCOFINS.ToString("C").Replace("R$ ", ""), "0,00"), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.Border = 2
                                tabTribOficial.AddCell(texto)

                                texto = New PdfPCell(New Phrase("R$ " & If(vlrINSS <> 0, vlrINSS.ToString("C").Replace("R$ ", ""), "0,00"), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.Border = 2
                                tabTribOficial.AddCell(texto)

                                texto = New PdfPCell(New Phrase("R$ " & If(vlrIRPF <> 0, vlrIRPF.ToString("C").Replace("R$ ", ""), "0,00"), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.Border = 2
                                tabTribOficial.AddCell(texto)

                                texto = New PdfPCell(New Phrase("R$ " & If(vlrCSLL <> 0, vlrCSLL.ToString("C").Replace("R$ ", ""), "0,00"), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.Border = 2
                                tabTribOficial.AddCell(texto)

                                texto = New PdfPCell(New Phrase("R$ " & If(VOUTROS <> 0, VOUTROS.ToString("C").Replace("R$ ", ""), "0,00"), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                ' The padding on the last amount cell sets the height of the
                                ' amount row.
                                texto.PaddingBottom = 10
                                texto.Border = 2
                                tabTribOficial.AddCell(texto)


                                doc2.Add(tabTribOficial)
                                ' tableGeral still holds the services heading. Clearing it lets
                                ' the table carry the total line next.
                                tableGeral.Rows.Clear()

                                'Insere uma tabela contendo os cálculos do Valor Total da NFSe==================================================================
                                'Primeira linha 
                                Dim tabTotais As New PdfPTable(5)
                                Dim widthsTotaisNot() As Single = New Single() {1.0F, 1.0F, 1.0F, 1.0F, 1.0F}

                                ' Currency formatting adds thousands separators, so a base of
                                ' 1234.5 reads R$ 1.234,50 under pt-BR.
                                texto = New PdfPCell(New Phrase("VALOR TOTAL DO RPS = R$ " & BaseISS.ToString("C").Replace("R$ ", ""), tituloRelRps))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5
                                texto.Border = 0
                                tableGeral.AddCell(texto)

                                texto = New PdfPCell(New Phrase(""))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingBottom = 5.0F
                                ' This bordered empty cell draws the rule under the receipt total.
                                texto.Border = 2
                                tableGeral.AddCell(texto)

                                ' The total rows stay in tableGeral until the next page builds a
                                ' fresh table.
                                doc2.Add(tableGeral)

                                'Segunda linha com os totais
                                Dim tabTotLiq As New PdfPTable(4)
                                Dim widthsTotLiq() As Single = New Single() {1.0F, 1.0F, 1.0F, 1.0F}
                                tabTotLiq.TotalWidth = 575.0F
                                tabTotLiq.WidthPercentage = 100
                                tabTotLiq.LockedWidth = True
                                tabTotLiq.HorizontalAlignment = Element.ALIGN_CENTER
                                ' There are four equal columns of about 143.75 points, and the
                                ' receipt has no retained-ISS column.
                                tabTotLiq.SetWidths(widthsTotLiq)

                                texto = New PdfPCell(New Phrase("Vl. Total Deduções", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5
                                texto.Border = 0
                                ' The four labels and the four values below them form two complete
                                ' rows.
                                tabTotLiq.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Base de Cálculo", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5
                                texto.Border = 0
                                tabTotLiq.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Alíquota ISS", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5
                                texto.Border = 0
                                tabTotLiq.AddCell(texto)

                                texto = New PdfPCell(New Phrase("Valor do ISS", labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingTop = 5
                                texto.Border = 0
                                tabTotLiq.AddCell(texto)

                                ' This is the same sum as in the e-mail layout, for example 6.50 +
                                ' 30.00 + 50.00 = 86.50.
                                Dim totalTribRetidos As Decimal = Format(vlrPIS + vlrCOFINS + vlrINSS + vlrIRPF + vlrCSLL + vlrISS + VOUTROS, "0.00")

                                ' As in the e-mail layout, the withheld total sits under "Vl.
                                ' Total Deduções".
                                texto = New PdfPCell(New Phrase("R$ " & totalTribRetidos.ToString("C").Replace("R$ ", ""), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingBottom = 5
                                texto.Border = 2
                                tabTotLiq.AddCell(texto)

                                texto = New PdfPCell(New Phrase("R$ " & BaseISS.ToString("C").Replace("R$ ", ""), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingBottom = 5
                                texto.Border = 2
                                tabTotLiq.AddCell(texto)

                                ' ISS was turned back into a percentage, so a stored 5.00 prints
                                ' as 5.00% or 5,00% depending on the culture.
                                texto = New PdfPCell(New Phrase(If(ISS <> 0, ISS & "%", "0,00%"), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingBottom = 5
                                texto.Border = 2
                                tabTotLiq.AddCell(texto)

                                ' A zero ISS prints the fixed "R$ 0,00" text, and a non-zero ISS
                                ' uses the current culture.
                                texto = New PdfPCell(New Phrase(If(vlrISS <> 0, "R$ " & vlrISS.ToString("C").Replace("R$ ", ""), "R$ 0,00"), labelRelRpsBold))
                                texto.HorizontalAlignment = Element.ALIGN_CENTER
                                texto.PaddingBottom = 5
                                texto.Border = 2
                                tabTotLiq.AddCell(texto)

                                ' This is the last block of the page, and the page break follows.
                                doc2.Add(tabTotLiq)

                                ' iText does not emit an empty page, so the NewPage after the last
                                ' row adds nothing when the document is closed.
                                doc2.NewPage()
                            Next
                            ' Closing writes the PDF and, through the writer, closes the stream.
                            ' The Finally block then finds the document already closed.
                            doc2.Close()
                        Else
                            ' With no rows no file is created, and clearing strPasta keeps the
                            ' viewer from being started.
                            strPasta = ""

                            ' An empty result is reported in a message box and raises no
                            ' exception.
                            MsgBox("Nenhum resultado encontrado!", MsgBoxStyle.Critical, "Informação")
                        End If
                    End Using

                End Using

                ' strPasta is emptied only when nothing was found, so whenever this runs a file
                ' exists at strCaminho.
                If strPasta <> String.Empty Then
                    ' Opens the PDF with the program associated with .pdf files.
                    Process.Start(strCaminho)
                End If

            Catch ex As Exception
                ' On any error, every process named AcroRd32 is ended, whatever file it has open,
                ' before the message appears.
                For Each f As Process In Process.GetProcessesByName("AcroRd32")
                    f.Kill()
                Next
                ' The message shows the exception text and the method name. Nothing is rethrown to
                ' the caller.
                MsgBox(ex.Message & vbNewLine & "Método: gerarRelatorioRPS.", MsgBoxStyle.Critical, "Informação")
            Finally
                ' An error between Open and Close leaves the document open. It is closed here, and
                ' any error from that Close is ignored so the stream can still be released.
                If doc2 IsNot Nothing AndAlso doc2.IsOpen() Then
                    Try
                        doc2.Close()
                    Catch
                    End Try
                End If
                ' The stream variable is set only once rows were found, so when there were no rows
                ' there is nothing to release.
                If fsRps IsNot Nothing Then
                    ' Disposing releases the file handle even when the writer has already closed
                    ' the stream.
                    fsRps.Dispose()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Replaces each character that Windows forbids in file names with "_", so "NF:12/3"
        ''' becomes "NF_12_3".
        ''' </summary>
        Private Shared Function CorrigeNomeArquivo(nomeArquivo As String) As String
            ' The set comes from the platform's list of characters that are invalid in file names,
            ' which includes the path separators.
            Dim invalidchars As Char() = IO.Path.GetInvalidFileNameChars()
            For Each c As Char In invalidchars
                ' Each pass replaces every occurrence of one character. nomeArquivo must not be
                ' Nothing, and an empty name comes back empty.
                nomeArquivo = nomeArquivo.Replace(c, "_")
            Next
            ' The result has the same length as the input, because each replacement swaps one
            ' character for one character.
            Return nomeArquivo
        End Function

        ''' <summary>
        ''' Copies the query file produced by ConsultarNfseFaixaEnvio into PATH_Consultas, transmits
        ''' it, and returns the path of the same file name under PATH_Respostas. Returns "" when no
        ''' query file was produced. A failed transmission throws with a message for the user. The
        ''' response file is not checked for existence here.
        ''' </summary>
        Private Shared Function ConsultarNfsePortalFacil(nfse As String, cpfCnpjTomador As String, notaInicial As String, certificado As X509Certificate2) As String
            Dim nomeArquivoRetorno As String = ""
            Dim nomeArquivoConsulta As String = ""
            Dim nomeArquivoRetorno2 As String = ""

            ' This document is used to read the produced query file and write it out again to the
            ' query folder.
            Dim doc As New XmlDocument
            Dim strXml As String = ""

            cpfCnpjTomador = If(LimpaCaracteres(cpfCnpjTomador).Length = 11,
                                "Cpf" & LimpaCaracteres(cpfCnpjTomador),
                                "Cnpj" & LimpaCaracteres(cpfCnpjTomador))

            ' The returned value is the path of the query XML produced for the company and note.
            ' If no file exists at that path, there is nothing to send.
            nomeArquivoRetorno = Integracoes.PortalFacilWs.ConsultarNfseFaixaEnvio(vCODEMPRESA, nfse)

            If Not File.Exists(nomeArquivoRetorno) Then
                Return ""
            End If

            ' The file is loaded and its markup kept as text. It is then parsed again before being
            ' saved to the query folder.
            doc.Load(nomeArquivoRetorno)
            strXml = doc.OuterXml

            ' Both paths are built by plain concatenation, so PATH_Consultas and PATH_Respostas
            ' must end with a directory separator.
            nomeArquivoConsulta = PATH_Consultas & Path.GetFileName(nomeArquivoRetorno)
            nomeArquivoRetorno2 = PATH_Respostas & Path.GetFileName(nomeArquivoRetorno)
            doc.LoadXml(strXml)

            Try
                ' The file is written as UTF-8 without a byte order mark. A failed write is
                ' passed on to the caller, and nothing is transmitted.
                Using w1 As TextWriter = New StreamWriter(nomeArquivoConsulta, False, New UTF8Encoding(False))
                    doc.Save(w1)
                End Using
            Catch
                ' Throw without an argument keeps the original exception and its stack trace.
                Throw
            End Try

            ' The transmission reports failure through its Boolean result, and a False result
            ' becomes an exception with a message for the user.
            If Not Integracoes.PortalFacilWs.TransmitirServicos(Enumeradores.Servicos.ConsultarNfse, nomeArquivoConsulta, certificado) Then
                Throw New Exception("Não foi possível realizar a consulta. Tente mais tarde ou entre em contato com o suporte!")
            End If

            ' The response path reuses the query file's name, so the caller must check whether
            ' that file exists.
            Return nomeArquivoRetorno2
        End Function

    End Class
End Namespace
