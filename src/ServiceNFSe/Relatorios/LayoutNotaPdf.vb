#Region "Imports"

Imports System.IO

Imports iTextSharp.text
Imports iTextSharp.text.pdf

Imports DevExpress.XtraReports.UI

Imports ServiceNFSe.Util

#End Region

Namespace Relatorios
''' <summary>
''' LayoutNotaPdf is used through its Shared members and keeps no instance state.
''' GerarRelatorioRpsPendente and RelatorioRpsConvertidoNfse each run one SQL query on the shared
''' Funcoes.strConn1 connection. Each writes one A4 page per result row with iTextSharp into the
''' Reports folder under the startup path, and reports a failure in a message box instead of
''' throwing it. TansparenciaTributaria returns the rule code that the pending report reads to fill
''' its approximate-tax column.
''' </summary>
Public Class LayoutNotaPdf

#Region "RPS PENDENTE"
    ''' <summary>
    ''' Builds one A4 page per service note in the range that has a positive ISS base and, when some
    ''' RPS already exist, is not among them. numeroRpsLote, producao and porLote are only passed on
    ''' to the fallback. The environment used for the exclusion comes from
    ''' dadosConfigurador.AmbienteProducao. The PDF is written here but not opened.
    ''' </summary>
    Public Shared Sub GerarRelatorioRpsPendente(numeroRpsLote As Integer, serieRps As String, codEmpresa As Integer, producao As Boolean, Optional porLote As Boolean = False, Optional dataRpsInicial As String = "", Optional dataRpsFinal As String = "")

        ' FileStream does not create folders, so the Reports folder must already exist under the
        ' startup path.
        Dim localAppInicio As String = Application.StartupPath + "\Reports"
        ' Stays empty until the query returns rows. It is then built from the range bounds, the
        ' company code and the environment suffix, and passed to the FileStream that receives the
        ' PDF.
        Dim localArquivoPdf As String = ""

        ' Stays Nothing until rows exist and the Document is created, so the Catch can tell
        ' whether there is an open document to close.
        Dim doc As Document = Nothing
        ' filtro is appended to the main SELECT and ends with the ORDER BY tail. filtroSQL repeats
        ' the same range, positive-base, company and series conditions for the COUNT query, which
        ' needs no ordering.
        Dim filtro As String = ""
        Dim filtroSQL As String = ""
        ' Assembled once from filtro below, then possibly rewritten by the Replace that inserts
        ' the RPS exclusion, before it becomes the command text.
        Dim strSQL As String = ""

        ' The Try covers filter building, both queries, file creation and every page. Any
        ' exception, including a bad date or a failed tax lookup, ends the whole report in the
        ' Catch.
        Try

            '-+- FILTRO DAS NOTAS POR: PERÍODO DE EMISSÃO / N. DO RPS -+-'
            If IsDate(dataRpsInicial) Then

                ' Whole days: the start is moved to midnight and the end to 23:59:59, so notes
                ' issued at any time on the final day count. Only the start is checked with
                ' IsDate. A final date that cannot be converted throws and ends in the Catch.
                dataRpsInicial = Format(CDate(dataRpsInicial), "yyyy/MM/dd 00:00:00")
                ' In a .NET custom format, "/" and ":" stand for the current culture's date and
                ' time separators. The bound sent to SQL, and later the file name, therefore
                ' follows the machine's regional settings.
                dataRpsFinal = Format(CDate(dataRpsFinal), "yyyy/MM/dd 23:59:59")

                ' The clause must end with "ORDER BY NumeroNota" because that tail is replaced
                ' further down. The series goes in as @SerieRps, bound on the command below.
                filtro = " DataEmissão>='" & dataRpsInicial & "' AND DataEmissão<='" & dataRpsFinal & "' AND ISNULL(NFS.BaseISS,0) > 0 AND  NFS.Empresa=" & Val(codEmpresa) & " AND NFS.Série=@SerieRps ORDER BY NumeroNota"
                ' Same conditions as filtro, but without ORDER BY, for the COUNT query.
                filtroSQL = " ISNULL(NFS.BaseISS,0) > 0 AND  DataEmissão>='" & dataRpsInicial & "' AND DataEmissão<='" & dataRpsFinal & "' AND NFS.Série='" & Replace(serieRps, "'", "''") & "' AND NFS.Empresa=" & codEmpresa

            Else

                ' Val keeps the leading number and gives 0 for text that starts with none, e.g.
                ' "120abc" becomes 120. The results go back into the String variables, which the
                ' file name and the fallback call read later.
                dataRpsInicial = Val(dataRpsInicial)
                ' An empty end bound becomes "0". With start "1" and end "", the filter keeps only
                ' note number 0, so both bounds must be supplied for a number range.
                dataRpsFinal = Val(dataRpsFinal)

                ' With bounds "1" and "50" this yields NúmeroNota>=1 AND NúmeroNota<=50 plus the
                ' base, company and series conditions. NumeroNota in the ORDER BY is the alias the
                ' SELECT defines through CAST, which SQL Server accepts in ORDER BY.
                filtro = " NúmeroNota>=" & dataRpsInicial & " AND NúmeroNota<=" & dataRpsFinal & " AND ISNULL(NFS.BaseISS,0) > 0 AND  NFS.Empresa=" & Val(codEmpresa) & " AND NFS.Série=@SerieRps ORDER BY NumeroNota"
                ' Same numeric range as filtro, but with the series written inline for the COUNT
                ' query, which runs through the helper with no command parameters.
                filtroSQL = " ISNULL(NFS.BaseISS,0) > 0 AND  NúmeroNota>=" & dataRpsInicial & " AND NúmeroNota<=" & dataRpsFinal & " AND NFS.Série='" & Replace(serieRps, "'", "''") & "' AND NFS.Empresa=" & codEmpresa

            End If
            '-+- FILTRO DAS NOTAS POR: PERÍODO DE EMISSÃO / N. DO RPS -+-'

            '-+- LAYOUT ESPELHO RPS NFSE -+-'
            strSQL = "SELECT NFS.Empresa, NFS.Cliente, " &
                     "NFS.DataEmissão, NFS.NomeCliente, NFS.CGCCPF, " &
                     "NFS.Inscrição, CAST(NFS.NúmeroNota AS Numeric(18,0)) AS NumeroNota, " &
                     "NFS.Série, NFS.ValorNF, NFS.BaseISS, NFS.CodTipoServiço, " &
                     "ISNULL(CLI.InscriçãoMunicipal, '') AS InscMunicipal, " &
                     "CLI.CodOcupação AS Ocupacao, CLI.CGCCPF AS CGCCPFcli, " &
                     "CLI.GeraCréditoICMS AS GeraCredito, CLI.Endereço AS EnderecoCli, " &
                     "CLI.Bairro AS BairroCli, CLI.Cidade AS CidadeCli, CLI.Estado As EstadoCli, " &
                     "CLI.CEP AS CEPCli, CLI.TpISS, CLI.Fone1, CLI.Observações AS ObservacoesCli, " &
                     "CLI.textoNF1 AS PTXT1, CLI.textoNF2 AS PTXT2, CLI.textoNF3 AS PTXT3, " &
                     "CLI.textoNF4 AS PTXT4, CLI.textoNF5 AS PTXT5, CLI.textoNF6 AS PTXT6, " &
                     "CLI.textoNF7 AS PTXT7, CLI.textoNF8 AS PTXT8, CLI.textoNF9 AS PTXT9, " &
                     "CLI.textoNF10 AS PTXT10, " &
                     "ISNULL(OSS.Descrição, " &
                     "ISNULL(NFS.TextoNF1 + ' ', '') + " &
                     "ISNULL(NFS.TextoNF2 + ' ', '') + " &
                     "ISNULL(NFS.TextoNF3 + ' ', '') + " &
                     "ISNULL(NFS.TextoNF4 + ' ', '') + " &
                     "ISNULL(NFS.TextoNF5 + ' ', '') + " &
                     "ISNULL(NFS.TextoNF6 + ' ', '') + " &
                     "ISNULL(NFS.TextoNF7 + ' ', '') + " &
                     "ISNULL(NFS.TextoNF8 + ' ', '') + " &
                     "ISNULL(NFS.TextoNF9 + ' ', '') + " &
                     "ISNULL(NFS.TextoNF10 + ' ', '')) AS DescreveServicos, " &
                     "ISNULL(OSS.Unitário, NFS.BaseISS) AS ValorUnitarioBaseISS, " &
                     "ISNULL(OSS.Total, NFS.BaseISS) AS ValorBaseISS, " &
                     "ISNULL(OSS.Unitário, NFS.ValorNF) AS ValorUnitario, " &
                     "ISNULL(OSS.Total, NFS.ValorNF) AS ValorTotal, " &
                     "ISNULL(OSS.Quantidade, 1) AS Quantidade, " &
                     "* " &
                     "FROM NotasFiscaisSaída AS NFS " &
                     "INNER JOIN Clientes AS CLI ON " &
                     "NFS.Cliente=CLI.CodCliente " &
                     "LEFT OUTER JOIN OSs AS OS ON " &
                     "OS.NFServiços=NFS.NúmeroNota AND " &
                     "OS.SérieServiços=NFS.Série AND " &
                     "OS.Empresa=NFS.Empresa " &
                     "LEFT OUTER JOIN OSServiços AS OSS ON " &
                     "OS.Planílha=OSS.Planílha " &
                     "WHERE " & filtro

            ' Counts notes in the range that already have an RPS row for the current environment.
            ' filtroSQL is used here because it carries no ORDER BY. It also writes the series
            ' inline with single quotes doubled, since this query goes through the helper without
            ' the @SerieRps parameter.
            Dim rpsComLote As DataRowCollection = Funcoes.NZ(Funcoes.retornarResultadoSELECT("SELECT COUNT(*) AS Registros FROM RPS AS R " &
                                                    "INNER JOIN NotasFiscaisSaída AS NFS ON " &
                                                    "R.NumeroRPS=NFS.NúmeroNota AND " &
                                                    "NFS.Série=R.SerieRPS AND " &
                                                    "ISNULL(NFS.BaseISS,0) > 0 " &
                                                    "WHERE R.RPSProducao='" & Funcoes.dadosConfigurador.AmbienteProducao.ToString & "' AND" & filtroSQL), Nothing)

            ' The NOT IN exclusion is added only when at least one such RPS exists. A Nothing
            ' result from the count leaves the query as it is, so every note in the range is
            ' listed.
            If rpsComLote IsNot Nothing AndAlso rpsComLote(0)("Registros") > 0 Then
                ' The subquery is correlated to the outer NFS row. It returns that note's own
                ' number only when an RPS row matches its number, series, this company and the
                ' current environment, and NOT IN then drops the note. Unlike the COUNT above,
                ' this test also checks RPS.CodEmpresa.
                Dim filtroExcluiRps As String = " AND NFS.NúmeroNota NOT IN (SELECT TOP 1 NumeroRPS FROM RPS " &
                       "WHERE NumeroRPS=NFS.NúmeroNota AND SerieRPS=NFS.Série AND RPS.CodEmpresa=" & codEmpresa & " " &
                       "AND RPS.RPSProducao='" & Funcoes.dadosConfigurador.AmbienteProducao.ToString & "') " &
                       "ORDER BY NumeroNota"

                ' The replaced text must be the exact "ORDER BY NumeroNota" tail that both filters
                ' end with. The inserted clause drops notes that already have an RPS row for this
                ' company and environment, then puts the ORDER BY back at the end. If the filter's
                ' tail ever changes, this Replace finds nothing and the exclusion is silently
                ' skipped.
                strSQL = strSQL.Replace("ORDER BY NumeroNota", filtroExcluiRps)
            End If

            ' The Using disposes the command once the table is loaded and all pages are written,
            ' or when an exception leaves the block.
            Using Comm As New SqlClient.SqlCommand

                ' From here on strSQL is final: either the plain range query or the one with the
                ' RPS exclusion spliced in before its ORDER BY.
                Comm.CommandText = strSQL
                ' The shared connection is not opened here, so it must already be open before
                ' ExecuteReader runs.
                Comm.Connection = Funcoes.strConn1
                ' CommandTimeout is measured in seconds.
                Comm.CommandTimeout = 10000
                ' A null series becomes "", because a parameter whose value is Nothing is not sent
                ' to the server, and the query would then fail for lack of @SerieRps.
                Comm.Parameters.AddWithValue("@SerieRps", If(serieRps, ""))

                ' The table holds every row of the range in memory, and the page loop below reads
                ' from it rather than from the reader.
                Using Dt As New DataTable

                    ' Load consumes the reader's result set into Dt, so the loop below iterates a
                    ' finished table.
                    Dt.Load(Comm.ExecuteReader)

                    ' A PDF is built here only when rows exist. An empty result hands the same
                    ' range to LayoutEspelhoNotaPadrao.GerarRelatorioRps in the Else branch, and
                    ' that call alone decides what the user sees then.
                    If Dt.Rows.Count > 0 Then

                        '-+- NOME ARQUIVO PDF -+-'
                        If IsDate(dataRpsInicial) Then
                            ' The _H suffix marks files built outside the production environment.
                            localArquivoPdf = localAppInicio + "\RelRPS_Di" & Replace(Left(dataRpsInicial, 10), "/", "") & "_Df" & Replace(Left(dataRpsFinal, 10), "/", "") & "_E" & codEmpresa.ToString & If(Funcoes.dadosConfigurador.AmbienteProducao = False, "_H.pdf", ".pdf")
                        Else
                            ' Both bounds are zero-padded to ten characters, e.g. 123 becomes
                            ' 0000000123.
                            localArquivoPdf = localAppInicio + "\RelRPS_" & dataRpsInicial.PadLeft(10, "0"c) & "_" & dataRpsFinal.PadLeft(10, "0"c) & "_E" & codEmpresa.ToString & If(Funcoes.dadosConfigurador.AmbienteProducao = False, "_H.pdf", ".pdf")
                        End If
                        '-+- NOME ARQUIVO PDF -+-'

                        '-->+- FUNÇÕES ITEXTSHARP -+-<--'
                        doc = New Document(iTextSharp.text.PageSize.A4, 10, 10, 10, 10)
                        ' FileMode.Create overwrites any earlier file with the same name. If a
                        ' viewer still holds that file, this throws and the Catch takes over.
                        Dim escritor = iTextSharp.text.pdf.PdfWriter.GetInstance(doc, New FileStream(localArquivoPdf, FileMode.Create))

                        '-+- ESTILO FONTES -+-'
                        Dim fntTit As Font = FontFactory.GetFont("Verdana", 10, Font.BOLD, BaseColor.BLACK)
                        ' fntNor, 8-point normal black, carries the provider, customer and rate
                        ' texts and the service description.
                        Dim fntNor As Font = FontFactory.GetFont("Verdana", 8, Font.NORMAL, BaseColor.BLACK)
                        ' 8-point bold black is used for section headings, column headings, values
                        ' and the customer e-mail.
                        Dim fntNegrito As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLACK)
                        ' Same face, size, style and colour as fntNegrito.
                        Dim fntBold As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLACK)
                        ' The blue bold font marks the RPS number and issue date line under the
                        ' title.
                        Dim fntNegritoVt As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLUE)
                        ' The red bold font appears in the empty spacer cells of the header and in
                        ' the closing notice that the RPS has no fiscal value.
                        Dim fntBoldVm As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.RED)
                        '-+- ESTILO FONTES -+-'

                        '-+- PÁGINA INICIAL -+-'
                        doc.Open()
                        ' The opening view is the top of page 1 at 100% zoom.
                        Dim dst As PdfDestination = New PdfDestination(PdfDestination.XYZ, 0, doc.PageSize.Height, 1.0F)
                        ' GotoLocalPage builds a jump to page 1 at the destination above, using
                        ' the writer that owns the document.
                        Dim pag As PdfAction = PdfAction.GotoLocalPage(1, dst, escritor)
                        ' Setting this as the open action makes a viewer show the top of the first
                        ' page at 100% when the file is opened.
                        escritor.SetOpenAction(pag)
                        '-+- PÁGINA INICIAL -+-'
                        '-->+- FUNÇÕES ITEXTSHARP -+-<--'

                        '-+- MONTAR ESPELHO RPS DADOS NOTAS -+-'
                        For Each row As Object In Dt.Rows

                            '-+- VALIDAR VALOR APROXIMADO TRIBUTOS -+-'
                            Dim retorno As String = ""
                            ' Filled only when the rule code from TansparenciaTributaria starts
                            ' with "10" or "11". Otherwise it stays "" and the tax column cell is
                            ' blank.
                            Dim valorAproximadoTributos As String = ""
                            Dim ibpt As New Models.Ibpt

                            ' The tax base is BaseISS when the company adds the financial
                            ' surcharge to the ISS base, otherwise ValorNF. The same choice is
                            ' repeated wherever the value is read again below.
                            retorno = TansparenciaTributaria(Funcoes.dadosEmpresa.Unidade, CStr(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("BaseISS"), row("ValorNF"))))

                            ' An empty code leaves valorAproximadoTributos as "".
                            If retorno.Length <> 0 Then
                                ' Only two prefixes are handled. "10" applies the percentage
                                ' carried in the string itself, and "11" asks Models.Ibpt by
                                ' service code. Any other prefix leaves valorAproximadoTributos empty and the tax
                                ' cell blank.
                                If Mid(retorno, 1, 1) = "1" And Mid(retorno, 2, 1) = "0" Then
                                    ' The characters from the third onward are a percentage
                                    ' applied to the base. "." becomes "," before CDbl, which
                                    ' reads the text in the current culture. Example: a percentage
                                    ' of 13,45 on a base of 200,00 gives 26,90.
                                    valorAproximadoTributos = (CDbl(Mid(retorno, 3, retorno.Length).Replace(".", ",")) / 100 * CDbl(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("BaseISS"), row("ValorNF")).ToString.Replace(".", ","))).ToString("#,##0.00")
                                ElseIf Mid(retorno, 1, 1) = "1" And Mid(retorno, 2, 1) = "1" Then
                                    ' The service code comes from the note's CodTipoServiço, or
                                    ' from ParametrosNFSe for the company when that is blank. CInt
                                    ' throws on a non-numeric code, and that ends the whole report
                                    ' in the Catch.
                                    Dim codigoServico As Integer = CInt(CStr(If(Funcoes.NZ(Trim(row("CodTipoServiço").ToString), "") <> String.Empty, row("CodTipoServiço").ToString.Trim, Funcoes.pesquisa("CodItemListaServico", "ParametrosNFSe", "CodEmpresa=" & codEmpresa))))
                                    ' CDec converts the chosen column. A DBNull there throws and
                                    ' ends the report in the Catch.
                                    Dim valorServico As Decimal = CDec(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("BaseISS"), row("ValorNF")))
                                    ' Both rates start empty and go into ObtemDescricao together
                                    ' with the service code and value.
                                    Dim aliquotaIbptMunicipal As String = ""
                                    ' Only ValorLiquido of the returned object is read below, and
                                    ' neither rate string is read later in this method.
                                    Dim aliquotaIbptNacional As String = ""
                                    ' ValorLiquido of the IBPT result is the figure shown,
                                    ' formatted with two decimals and group separators.
                                    valorAproximadoTributos = Models.Ibpt.ObtemDescricao(codigoServico, valorServico, aliquotaIbptMunicipal, aliquotaIbptNacional, True).ValorLiquido.ToString("#,##0.00")
                                End If
                            End If
                            '-+- VALIDAR VALOR APROXIMADO TRIBUTOS -+-'

                            '-->+- MONTAR CABEÇALHO -+-<--'
                            Dim tabHead As New PdfPTable(1)
                            ' The same variable is reassigned for every cell on the page. Each
                            ' block creates a new cell and sets its alignment, padding and border
                            ' before adding it to a table.
                            Dim cellHead As New PdfPCell

                            ' A4 is 595 points wide. Minus the 10-point left and right margins,
                            ' that leaves the 575 locked here. With LockedWidth set,
                            ' WidthPercentage has no effect.
                            tabHead.TotalWidth = 575.0F
                            ' Kept alongside LockedWidth, which makes TotalWidth the width that
                            ' counts.
                            tabHead.WidthPercentage = 100
                            ' LockedWidth makes every table on the page exactly 575 points wide,
                            ' so the columns of the different tables line up.
                            tabHead.LockedWidth = True
                            ' 1 centers the table between the margins.
                            tabHead.HorizontalAlignment = 1

                            ' Two blank lines serve as top spacing.
                            cellHead = New PdfPCell(New Paragraph(vbCrLf & vbCrLf))
                            ' The spacer is centered, but it holds only line breaks, so only its
                            ' height shows.
                            cellHead.HorizontalAlignment = 1
                            ' Border 0 leaves the spacer without lines.
                            cellHead.Border = 0
                            ' The single-column table takes each cell as a full-width row.
                            tabHead.AddCell(cellHead)

                            ' The 10-point bold title is the largest text on the page.
                            cellHead = New PdfPCell(New Phrase("RECIBO PROVISÓRIO DE SERVIÇOS - RPS", fntTit))
                            ' Centered title.
                            cellHead.HorizontalAlignment = 1
                            ' Ten points of padding separate the title from the RPS number line.
                            cellHead.PaddingBottom = 10
                            ' No border.
                            cellHead.Border = 0
                            tabHead.AddCell(cellHead)

                            ' NumeroNota is the CAST to Numeric(18,0), so ToString prints the
                            ' number with no decimal part. The issue date keeps only day, month
                            ' and year.
                            cellHead = New PdfPCell(New Phrase("Número RPS:   " & row("NumeroNota").ToString & "  |  Data Emissão:   " & Format(row("DataEmissão"), "dd/MM/yyyy"), fntNegritoVt))
                            ' Left-aligned in this report. The converted-NFS-e report centers the
                            ' same line.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Third row of the heading table.
                            tabHead.AddCell(cellHead)

                            ' An empty phrase gives a thin blank row between the number line and
                            ' the divider.
                            cellHead = New PdfPCell(New Phrase("", fntBoldVm))
                            ' Alignment does not matter for an empty cell.
                            cellHead.HorizontalAlignment = 0
                            ' No border on this spacer.
                            cellHead.Border = 0
                            ' Fourth row.
                            tabHead.AddCell(cellHead)

                            ' Alignment 0, 1 and 2 mean left, center and right. Border 0 is none,
                            ' 1 is top and 2 is bottom. This empty cell with a bottom border draws
                            ' a divider line.
                            cellHead = New PdfPCell(New Phrase("", fntBoldVm))
                            ' Alignment does not matter for the empty divider cell.
                            cellHead.HorizontalAlignment = 0
                            ' The bottom border of this otherwise empty cell is the divider drawn
                            ' across the full 575 points.
                            cellHead.Border = 2
                            ' Fifth row.
                            tabHead.AddCell(cellHead)

                            ' Heading of the provider block, centered in bold.
                            cellHead = New PdfPCell(New Phrase("PRESTADOR DE SERVIÇOS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' No border.
                            cellHead.Border = 0
                            ' Last row of the first heading table.
                            tabHead.AddCell(cellHead)

                            ' Writes the title, number line, divider and provider heading to the
                            ' current page before the two-column provider table starts.
                            doc.Add(tabHead)
                            '-+- MONTAR CABEÇALHO -+-'

                            '-+- MONTAR CABEÇALHO CONT. -+-'
                            Dim tabHeadEmpresa As New PdfPTable(2)
                            ' The 2.4 : 1.5 ratio splits the 575 points into about 354 and 221.
                            Dim ColsWidthsEmpresa As Single() = {2.4F, 1.5F}

                            ' Same 575-point locked width as the heading table.
                            tabHeadEmpresa.TotalWidth = 575.0F
                            ' Has no effect while LockedWidth is set.
                            tabHeadEmpresa.WidthPercentage = 100
                            ' Fixes the total width so the 2.4 : 1.5 split is taken from 575
                            ' points.
                            tabHeadEmpresa.LockedWidth = True
                            ' Centered.
                            tabHeadEmpresa.HorizontalAlignment = 1
                            ' SetWidths takes relative weights. Only their ratio matters, not
                            ' their sum.
                            tabHeadEmpresa.SetWidths(ColsWidthsEmpresa)

                            ' Provider data in this report comes from Funcoes.dadosEmpresa, not
                            ' from the query row.
                            cellHead = New PdfPCell(New Phrase("Nome/Razão Social: " & Funcoes.dadosEmpresa.RazaoSocial, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Ten points above the name separate it from the provider heading.
                            cellHead.PaddingTop = 10
                            ' No border.
                            cellHead.Border = 0
                            ' First column of the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' iTextSharp writes only complete rows. This empty second cell
                            ' completes the two-column row so the name line is printed.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Matches the left cell's top padding so both cells start at the same
                            ' height.
                            cellHead.PaddingTop = 10
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes this single row now, before the rows are cleared for the next
                            ' pair.
                            doc.Add(tabHeadEmpresa)
                            ' doc.Add writes the table's current rows. Clearing them afterward
                            ' lets the same two-column layout be reused for the next pair of
                            ' cells.
                            tabHeadEmpresa.Rows.Clear()

                            ' The CNPJ comes from the company settings loaded in
                            ' Funcoes.dadosEmpresa.
                            cellHead = New PdfPCell(New Phrase("CNPJ: " & Funcoes.dadosEmpresa.CNPJ, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' The municipal registration shares the row with the CNPJ in the right
                            ' column.
                            cellHead = New PdfPCell(New Phrase("Inscrição Municipal: " & Funcoes.dadosEmpresa.IM, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the CNPJ and registration row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table for the address pair.
                            tabHeadEmpresa.Rows.Clear()

                            ' Address from the company settings, printed as stored.
                            cellHead = New PdfPCell(New Phrase("Endereço: " & Funcoes.dadosEmpresa.Endereco, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' District in the right column.
                            cellHead = New PdfPCell(New Phrase("Bairro: " & Funcoes.dadosEmpresa.Bairro, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the address row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table for the postal code and phone pair.
                            tabHeadEmpresa.Rows.Clear()

                            ' Postal code from the company settings.
                            cellHead = New PdfPCell(New Phrase("CEP: " & Funcoes.dadosEmpresa.CEP, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Phone number in the right column.
                            cellHead = New PdfPCell(New Phrase("Telefone: " & Funcoes.dadosEmpresa.Telefone, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the postal code and phone row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table for the last provider row.
                            tabHeadEmpresa.Rows.Clear()

                            ' The city closes the provider block. Its bottom border and 15 points
                            ' of padding draw the line under the block.
                            cellHead = New PdfPCell(New Phrase("Município: " & Funcoes.dadosEmpresa.Cidade, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Fifteen points between the text and the closing line.
                            cellHead.PaddingBottom = 15
                            ' Border 2 draws the bottom line.
                            cellHead.Border = 2
                            ' Left column of the closing row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' The state cell carries the same bottom border and padding, so the
                            ' closing line runs under both columns.
                            cellHead = New PdfPCell(New Phrase("UF: " & Funcoes.dadosEmpresa.Estado, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Same padding as the city cell, so the line is level.
                            cellHead.PaddingBottom = 15
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the closing row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the closing provider row.
                            doc.Add(tabHeadEmpresa)
                            ' Leaves the two-column table empty and ready for the customer block.
                            tabHeadEmpresa.Rows.Clear()

                            ' tabHead is reused for the customer heading. Its old rows are already
                            ' on the page.
                            tabHead.Rows.Clear()

                            ' Empty cell whose 20-point top padding spaces the customer heading
                            ' away from the provider block.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Twenty points of space.
                            cellHead.PaddingTop = 20
                            ' No border.
                            cellHead.Border = 0
                            ' First row of the reused heading table.
                            tabHead.AddCell(cellHead)

                            ' Heading of the customer block.
                            cellHead = New PdfPCell(New Phrase("TOMADOR DE SERVIÇOS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Border 1 draws a line above the heading, separating the customer
                            ' block from the spacing above.
                            cellHead.Border = 1
                            ' Second row.
                            tabHead.AddCell(cellHead)

                            ' Writes the spacer and the customer heading.
                            doc.Add(tabHead)
                            '-+- MONTAR CABEÇALHO CONT. -+-'

                            '-+- DADOS CLIENTE TOMADOR -+-'
                            cellHead = New PdfPCell(New Phrase("Nome/Razão Social:   " & row("NomeCliente").ToString.ToUpper.Trim, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Ten points below the customer heading.
                            cellHead.PaddingTop = 10
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Empty second cell so iTextSharp has a complete row to write.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Matches the name cell's padding.
                            cellHead.PaddingTop = 10
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the name row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table for the next pair.
                            tabHeadEmpresa.Rows.Clear()

                            ' CGCCPFcli is the Clientes column, not the note's own CGCCPF, and it
                            ' is printed as stored, without upper-casing.
                            cellHead = New PdfPCell(New Phrase("CPF/CNPJ:  " & row("CGCCPFcli").ToString, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Empty right cell to complete the row.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the CPF/CNPJ row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' Customer address from the Clientes alias EnderecoCli, upper-cased
                            ' and trimmed. No house number is appended here.
                            cellHead = New PdfPCell(New Phrase("Endereço:  " & row("EnderecoCli").ToString.ToUpper.Trim, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' District from the Clientes alias BairroCli.
                            cellHead = New PdfPCell(New Phrase("Bairro:  " & row("BairroCli").ToString.ToUpper.Trim, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the address row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' Postal code from the Clientes alias CEPCli.
                            cellHead = New PdfPCell(New Phrase("CEP:  " & row("CEPCli").ToString.ToUpper.Trim, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' First phone field of the customer.
                            cellHead = New PdfPCell(New Phrase("Telefone:  " & row("Fone1").ToString.ToUpper.Trim, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the postal code and phone row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' Email, Operação, Planílha, the TextoNF fields and the tax rates are
                            ' not in the explicit column list. They reach the row through the "*"
                            ' in the SELECT.
                            cellHead = New PdfPCell(New Phrase("E-mail:  " & row("Email").ToString.ToLower.Trim, fntNegrito))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' The e-mail, lower-cased, fills the left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Empty right cell completes the e-mail row.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the e-mail row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table for the closing customer row.
                            tabHeadEmpresa.Rows.Clear()

                            ' The city closes the customer block with a bottom line, as in the
                            ' provider block.
                            cellHead = New PdfPCell(New Phrase("Município:  " & row("CidadeCli").ToString.ToUpper.Trim, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Fifteen points above the closing line.
                            cellHead.PaddingBottom = 15
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' The state cell has only 5 points of bottom padding. The row takes
                            ' the height of its tallest cell, so both borders still sit level with
                            ' the city's.
                            cellHead = New PdfPCell(New Phrase("Estado:  " & row("EstadoCli").ToString.ToUpper.Trim, fntNor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' The city cell's 15 points set the row height.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the closing row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' This last add is not followed by a Clear, because tabHeadEmpresa is
                            ' replaced by a new one-column table before its next use.
                            doc.Add(tabHeadEmpresa)
                            '-+- DADOS CLIENTE TOMADOR -+-'

                            '-+- DISCRIMINAÇÃO DOS SERVIÇOS -+-'
                            tabHead.Rows.Clear()

                            ' Empty cell with 5 points of top padding, used as spacing above the
                            ' divider.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points of space.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' First row.
                            tabHead.AddCell(cellHead)

                            ' Empty cell whose bottom border draws the divider above the services
                            ' heading.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points between spacer and line.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Second row.
                            tabHead.AddCell(cellHead)

                            ' Writes the spacer and divider.
                            doc.Add(tabHead)
                            ' Clears both rows so the heading goes out as its own table.
                            tabHead.Rows.Clear()

                            ' Centered heading of the services section.
                            cellHead = New PdfPCell(New Phrase("DISCRIMINAÇÃO DOS SERVIÇOS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points below the divider.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Only row of this pass.
                            tabHead.AddCell(cellHead)

                            ' Writes the services heading.
                            doc.Add(tabHead)
                            '-+- DISCRIMINAÇÃO DOS SERVIÇOS -+-'

                            '-+- INFORMAÇÕES DO(S) SERVIÇO(S) PRESTADO(S) -+-'
                            Dim tabServicos As New PdfPTable(5)
                            ' The widths add up to 3.8 parts of 575 points: about 303 for the
                            ' description, 60.5 for each of the three middle columns and 91 for
                            ' the tax column.
                            Dim ColWidthServicos As Single() = {2.0F, 0.4F, 0.4F, 0.4F, 0.6F}

                            ' Same 575-point width as every other table on the page.
                            tabServicos.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabServicos.WidthPercentage = 100
                            ' Locks the width so the five relative widths share 575 points.
                            tabServicos.LockedWidth = True
                            ' Centered.
                            tabServicos.HorizontalAlignment = 1
                            ' Applies the 2 : 0.4 : 0.4 : 0.4 : 0.6 ratio.
                            tabServicos.SetWidths(ColWidthServicos)

                            ' Column heading. Left-aligned, like the description below it.
                            cellHead = New PdfPCell(New Phrase("Descrição", fntNegrito))
                            ' Left.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' First heading cell.
                            tabServicos.AddCell(cellHead)

                            ' Numeric headings are right-aligned (2), matching the figures under
                            ' them.
                            cellHead = New PdfPCell(New Phrase("Quantidade", fntNegrito))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' No border.
                            cellHead.Border = 0
                            ' Second heading cell.
                            tabServicos.AddCell(cellHead)

                            ' Unit value heading.
                            cellHead = New PdfPCell(New Phrase("Valor Unitário", fntNegrito))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' No border.
                            cellHead.Border = 0
                            ' Third heading cell.
                            tabServicos.AddCell(cellHead)

                            ' Total value heading.
                            cellHead = New PdfPCell(New Phrase("Valor Total", fntNegrito))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' No border.
                            cellHead.Border = 0
                            ' Fourth heading cell.
                            tabServicos.AddCell(cellHead)

                            ' Fifth heading, over the value computed from the rule code at the
                            ' start of the row.
                            cellHead = New PdfPCell(New Phrase("Valor Aprox. dos Tributos Unit.", fntNegrito))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the heading row.
                            tabServicos.AddCell(cellHead)

                            ' This is the sum of additional services for the note's Planílha. It
                            ' decides both which description text is used and whether that sum is
                            ' subtracted from the values below.
                            Dim valorServicosAdicionais = Funcoes.CalcularValorServicosAdicionais(row("Planílha"))

                            ' Two consecutive spaces in the description become a line break.
                            ' DescreveServicos adds a space after every TextoNF piece, so a piece
                            ' that itself ends in a space starts a new line.
                            If row("Operação").ToString.Trim.Contains("OS") Then
                                ' For work-order notes, the description is DescreveServicos: the
                                ' OSServiços description when the join found one, otherwise the
                                ' ten TextoNF fields joined with spaces.
                                cellHead = New PdfPCell(New Phrase(row("DescreveServicos").ToString.ToUpper.Trim.Replace("  ", vbCrLf), fntNor))
                                ' Left-aligned.
                                cellHead.HorizontalAlignment = 0
                                ' The bottom border closes the services row.
                                cellHead.Border = 2
                                ' First cell of the values row.
                                tabServicos.AddCell(cellHead)
                            ElseIf row("Operação").ToString.Trim.Contains("FatLote") Or row("Operação").ToString.Trim.Contains("FatAvulso") Then
                                If valorServicosAdicionais > 0 Then
                                    ' With additional services present, the ten TextoNF fields are
                                    ' shown one per line instead of DescreveServicos.
                                    cellHead = New PdfPCell(New Phrase(row("TextoNF1").ToString.ToUpper.Trim & vbCrLf & row("TextoNF2").ToString.ToUpper.Trim & vbCrLf & row("TextoNF3").ToString.ToUpper.Trim & vbCrLf & row("TextoNF4").ToString.ToUpper.Trim & vbCrLf & row("TextoNF5").ToString.ToUpper.Trim & vbCrLf & row("TextoNF6").ToString.ToUpper.Trim & vbCrLf & row("TextoNF7").ToString.ToUpper.Trim & vbCrLf & row("TextoNF8").ToString.ToUpper.Trim & vbCrLf & row("TextoNF9").ToString.ToUpper.Trim & vbCrLf & row("TextoNF10").ToString.ToUpper.Trim, fntNor))
                                    ' Left-aligned.
                                    cellHead.HorizontalAlignment = 0
                                    ' Bottom border.
                                    cellHead.Border = 2
                                    ' First cell of the values row.
                                    tabServicos.AddCell(cellHead)
                                Else
                                    ' Without additional services, the joined DescreveServicos
                                    ' text is used as is, with no line-break substitution.
                                    cellHead = New PdfPCell(New Phrase(row("DescreveServicos").ToString.ToUpper.Trim, fntNor))
                                    ' Left-aligned.
                                    cellHead.HorizontalAlignment = 0
                                    ' Bottom border.
                                    cellHead.Border = 2
                                    ' First cell of the values row.
                                    tabServicos.AddCell(cellHead)
                                End If
                            End If

                            ' Quantidade is the OSServiços quantity, or 1 when the left join found
                            ' no service row, written as the database returns it.
                            cellHead = New PdfPCell(New Phrase(row("Quantidade").ToString, fntNegrito))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Second cell.
                            tabServicos.AddCell(cellHead)

                            ' Additional services are taken off the unit value and off the total.
                            ' Example: a unit of 500,00 with 120,00 of additional services shows
                            ' 380,00.
                            If valorServicosAdicionais > 0 Then
                                ' The flag chooses between the BaseISS-derived and ValorNF-derived
                                ' columns, then the additional services are subtracted. The result
                                ' is formatted with two decimals in the current culture.
                                cellHead = New PdfPCell(New Phrase(Format(CDec(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("ValorUnitarioBaseISS"), row("ValorUnitario"))) - valorServicosAdicionais, "0.00"), fntNegrito))
                                ' Right.
                                cellHead.HorizontalAlignment = 2
                                ' Bottom border.
                                cellHead.Border = 2
                                ' Third cell.
                                tabServicos.AddCell(cellHead)

                                ' Same subtraction on the line total. With a 500,00 total and
                                ' 120,00 of additional services the cell shows 380,00.
                                cellHead = New PdfPCell(New Phrase(Format(CDec(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("ValorBaseISS"), row("ValorTotal"))) - valorServicosAdicionais, "0.00"), fntNegrito))
                                ' Right.
                                cellHead.HorizontalAlignment = 2
                                ' A bottom padding of 200 on one cell sets the height of the whole
                                ' row, giving the services area a fixed tall block.
                                cellHead.PaddingBottom = 200
                                ' Bottom border.
                                cellHead.Border = 2
                                ' Fourth cell.
                                tabServicos.AddCell(cellHead)
                            Else
                                ' Without additional services, the chosen unit column is formatted
                                ' directly, with no CDec and no subtraction.
                                cellHead = New PdfPCell(New Phrase(Format(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("ValorUnitarioBaseISS"), row("ValorUnitario")), "0.00"), fntNegrito))
                                ' Right.
                                cellHead.HorizontalAlignment = 2
                                ' Bottom border.
                                cellHead.Border = 2
                                ' Third cell.
                                tabServicos.AddCell(cellHead)

                                ' Chosen total column, formatted with two decimals. Its 200-point
                                ' padding gives the row the same tall block as in the other
                                ' branch.
                                cellHead = New PdfPCell(New Phrase(Format(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("ValorBaseISS"), row("ValorTotal")), "0.00"), fntNegrito))
                                ' Right.
                                cellHead.HorizontalAlignment = 2
                                ' Sets the height of the services row.
                                cellHead.PaddingBottom = 200
                                ' Bottom border.
                                cellHead.Border = 2
                                ' Fourth cell.
                                tabServicos.AddCell(cellHead)
                            End If

                            ' valorAproximadoTributos is the text computed at the start of the row. It is blank
                            ' when no tax rule applied.
                            cellHead = New PdfPCell(New Phrase(valorAproximadoTributos, fntNegrito))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' Same padding as the total cell, so the fifth column is as tall as
                            ' the row.
                            cellHead.PaddingBottom = 200
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the five-column values row.
                            tabServicos.AddCell(cellHead)

                            ' Writes the services heading and values rows.
                            doc.Add(tabServicos)
                            '-+- INFORMAÇÕES DO(S) SERVIÇO(S) PRESTADO(S) -+-'


                            '-+- DADOS DO SERVIÇO PRESTADO -+-'
                            Dim tipoServicoCodigo As String = If(row("CodTipoServiço").ToString() <> String.Empty, row("CodTipoServiço").ToString.Trim(), Funcoes.dadosConfigurador.ItemListaServico)
                            ' The description of the chosen service code is looked up in
                            ' TipoServiços, and NZ turns a missing one into "". The code is
                            ' embedded quoted in the lookup condition.
                            Dim tipoServicoDescricao As String = Funcoes.NZ(Funcoes.pesquisa("Descrição", "TipoServiços", "Código='" & tipoServicoCodigo & "'"), "")
                            ' The municipal taxation code is looked up per company and service
                            ' item. It is "" when none is found.
                            Dim cnae As String = Funcoes.NZ(Funcoes.pesquisa("CodigoTributacaoMunicipio", "CodigosTributacaoNFSe", $"CodEmpresa = '{codEmpresa}' AND ItemListaServico = '{tipoServicoCodigo}'"), "")

                            ' A new one-column table replaces the two-column one for the service
                            ' classification block.
                            tabHeadEmpresa = New PdfPTable(1)

                            ' 575-point locked width, like the rest of the page.
                            tabHeadEmpresa.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabHeadEmpresa.WidthPercentage = 100
                            ' Locks the width.
                            tabHeadEmpresa.LockedWidth = True
                            ' Centered.
                            tabHeadEmpresa.HorizontalAlignment = 1

                            ' Label line of the classification block.
                            cellHead = New PdfPCell(New Phrase("Classificação do serviço (LEI 116/2003)", fntNor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above the label.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' First row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' A four-digit code is shown as two pairs, e.g. 1401 becomes 14.01.
                            cellHead = New PdfPCell(New Phrase(Left(tipoServicoCodigo, 2) & "." & Right(tipoServicoCodigo, 2) & " - " & tipoServicoDescricao, fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above the code.
                            cellHead.PaddingTop = 5
                            ' Five points before the line under it.
                            cellHead.PaddingBottom = 5
                            ' A bottom border separates the classification from the CNAE label.
                            cellHead.Border = 2
                            ' Second row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Label for the code found in CodigosTributacaoNFSe.
                            cellHead = New PdfPCell(New Phrase("Classficação Nacional de Atividades Econômicas (CNAE)", fntNor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Third row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' The municipal taxation code, or a blank line when the lookup found
                            ' none.
                            cellHead = New PdfPCell(New Phrase(cnae, fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' Five points below.
                            cellHead.PaddingBottom = 5
                            ' Bottom border closing the block.
                            cellHead.Border = 2
                            ' Fourth row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the classification block.
                            doc.Add(tabHeadEmpresa)
                            '-+- DADOS DO SERVIÇO PRESTADO -+-'

                            '-+- INFORMAÇÃO IR ISS -+-'
                            Dim tabIrIss As New PdfPTable(5)
                            ' Five equal weights give each withheld-tax column 115 of the 575
                            ' points.
                            Dim colsWidthIssRF As Single() = {1.0F, 1.0F, 1.0F, 1.0F, 1.0F}

                            ' Locked 575-point width.
                            tabIrIss.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabIrIss.WidthPercentage = 100
                            ' Locks the width.
                            tabIrIss.LockedWidth = True
                            ' Centered.
                            tabIrIss.HorizontalAlignment = 1
                            ' Applies the equal split.
                            tabIrIss.SetWidths(colsWidthIssRF)

                            ' Format followed by CDec rounds the base to two decimals. Both steps
                            ' use the current culture, so the round trip is consistent.
                            Dim totalServicos As Decimal = CDec(Format(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("ValorBaseISS"), row("ValorTotal")), "0.00"))
                            ' Rates are stored as percentages. Dividing by 100 and keeping four
                            ' decimals turns them into factors, e.g. 0,65 becomes 0,0065. The IRPF
                            ' column feeds the IRRF cell.
                            Dim vrValorPIS As Decimal = CDec(Format(Funcoes.NZ(row("PIS"), 0) / 100, "0.0000"))
                            ' NZ turns a null rate into 0, which skips the calculation below and
                            ' shows the zero text. A rate of 3 becomes the factor 0,0300.
                            Dim vrValorCOFINS As Decimal = CDec(Format(Funcoes.NZ(row("COFINS"), 0) / 100, "0.0000"))
                            ' Same conversion for INSS. For example, 11 becomes 0,1100.
                            Dim vrValorINSS As Decimal = CDec(Format(Funcoes.NZ(row("INSS"), 0) / 100, "0.0000"))
                            ' A stored 1,5 becomes 0,0150.
                            Dim vrValorIRPJ As Decimal = CDec(Format(Funcoes.NZ(row("IRPF"), 0) / 100, "0.0000"))
                            ' A stored 1 becomes 0,0100.
                            Dim vrValorCSLL As Decimal = CDec(Format(Funcoes.NZ(row("CSLL"), 0) / 100, "0.0000"))
                            ' The ISS rate has no column in the withheld row. It is shown in the
                            ' last table and added to the total deductions.
                            Dim vrValorISS As Decimal = CDec(Format(Funcoes.NZ(row("ISS"), 0) / 100, "0.0000"))

                            ' Starts at 0 so a zero rate prints the fixed "0,00" text.
                            Dim vrTotalPIS As Decimal = 0
                            ' The total is computed only for a nonzero rate: base times factor at
                            ' four decimals, then rounded to two. The factor is turned back into a
                            ' percentage for display. Example: 1000,00 × 0,0065 = 6,5000, shown as
                            ' 6,50, with the rate shown as 0,65.
                            If vrValorPIS <> 0 Then
                                ' The total is computed while the rate is still a factor. Scaling
                                ' the rate back first would make the total 100 times too large.
                                vrTotalPIS = CDec(Format(totalServicos * vrValorPIS, "0.0000"))
                                ' Returns the factor to a percentage for the label, so 0,0065
                                ' becomes 0,65.
                                vrValorPIS = CDec(Format(vrValorPIS * 100, "0.00"))
                                ' Rounds the four-decimal product to cents.
                                vrTotalPIS = CDec(Format(vrTotalPIS, "0.00"))
                            End If

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalCOFINS As Decimal = 0
                            ' Runs only for a nonzero COFINS rate.
                            If vrValorCOFINS <> 0 Then
                                ' For example, 1000,00 × 0,0300 gives 30,0000.
                                vrTotalCOFINS = CDec(Format(totalServicos * vrValorCOFINS, "0.0000"))
                                ' The label shows 3,00.
                                vrValorCOFINS = CDec(Format(vrValorCOFINS * 100, "0.00"))
                                ' The amount shows 30,00.
                                vrTotalCOFINS = CDec(Format(vrTotalCOFINS, "0.00"))
                            End If

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalINSS As Decimal = 0
                            ' Runs only for a nonzero INSS rate.
                            If vrValorINSS <> 0 Then
                                ' For example, 1000,00 × 0,1100 gives 110,0000.
                                vrTotalINSS = CDec(Format(totalServicos * vrValorINSS, "0.0000"))
                                ' The label shows 11,00.
                                vrValorINSS = CDec(Format(vrValorINSS * 100, "0.00"))
                                ' The amount shows 110,00.
                                vrTotalINSS = CDec(Format(vrTotalINSS, "0.00"))
                            End If

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalIRPJ As Decimal = 0
                            ' Runs only for a nonzero rate in the IRPF column.
                            If vrValorIRPJ <> 0 Then
                                ' For example, 1000,00 × 0,0150 gives 15,0000.
                                vrTotalIRPJ = CDec(Format(totalServicos * vrValorIRPJ, "0.0000"))
                                ' The label shows 1,50.
                                vrValorIRPJ = CDec(Format(vrValorIRPJ * 100, "0.00"))
                                ' The amount shows 15,00.
                                vrTotalIRPJ = CDec(Format(vrTotalIRPJ, "0.00"))
                            End If

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalCSLL As Decimal = 0
                            ' Runs only for a nonzero CSLL rate.
                            If vrValorCSLL <> 0 Then
                                ' For example, 1000,00 × 0,0100 gives 10,0000.
                                vrTotalCSLL = CDec(Format(totalServicos * vrValorCSLL, "0.0000"))
                                ' The label shows 1,00.
                                vrValorCSLL = CDec(Format(vrValorCSLL * 100, "0.00"))
                                ' The amount shows 10,00.
                                vrTotalCSLL = CDec(Format(vrTotalCSLL, "0.00"))
                            End If

                            ' Starts at 0, which leads to the "R$ 0,00" and "0,00%" texts in the
                            ' last table.
                            Dim vrTotalISS As Decimal = 0
                            ' Runs only for a nonzero ISS rate.
                            If vrValorISS <> 0 Then
                                ' For example, 200,00 × 0,0500 gives 10,0000.
                                vrTotalISS = CDec(Format(totalServicos * vrValorISS, "0.0000"))
                                ' The rate is shown as 5,00 in the ISS rate cell.
                                vrValorISS = CDec(Format(vrValorISS * 100, "0.00"))
                                ' The ISS value cell shows 10,00.
                                vrTotalISS = CDec(Format(vrTotalISS, "0.00"))
                            End If

                            ' A zero rate shows the fixed text "0,0%". Otherwise the decimal is
                            ' written in the current culture.
                            cellHead = New PdfPCell(New Phrase("PIS (" & If(vrValorPIS <> 0, vrValorPIS & "%)", "0,0%)"), fntNor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points of space above the labels.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' First label.
                            tabIrIss.AddCell(cellHead)

                            ' COFINS label, with its percentage or the zero text.
                            cellHead = New PdfPCell(New Phrase("COFINS (" & If(vrValorCOFINS <> 0, vrValorCOFINS & "%)", "0,0%)"), fntNor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Second label.
                            tabIrIss.AddCell(cellHead)

                            ' INSS label.
                            cellHead = New PdfPCell(New Phrase("INSS (" & If(vrValorINSS <> 0, vrValorINSS & "%)", "0,0%)"), fntNor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Third label.
                            tabIrIss.AddCell(cellHead)

                            ' The IRRF label shows the rate read from the IRPF column.
                            cellHead = New PdfPCell(New Phrase("IRRF (" & If(vrValorIRPJ <> 0, vrValorIRPJ & "%)", "0,0%)"), fntNor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Fourth label.
                            tabIrIss.AddCell(cellHead)

                            ' CSLL label. With it the five columns of the label row are filled.
                            cellHead = New PdfPCell(New Phrase("CSLL (" & If(vrValorCSLL <> 0, vrValorCSLL & "%)", "0,0%)"), fntNor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Fifth label, completing the first row.
                            tabIrIss.AddCell(cellHead)

                            ' Amounts are joined to the text as decimals in the current culture. A
                            ' zero amount shows the literal "0,00".
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalPIS <> 0, vrTotalPIS, "0,00"), fntNegrito))
                            ' Centered under its label.
                            cellHead.HorizontalAlignment = 1
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Amount under PIS.
                            tabIrIss.AddCell(cellHead)

                            ' COFINS amount, or "0,00".
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalCOFINS <> 0, vrTotalCOFINS, "0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Amount under COFINS.
                            tabIrIss.AddCell(cellHead)

                            ' INSS amount, or "0,00".
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalINSS <> 0, vrTotalINSS, "0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Amount under INSS.
                            tabIrIss.AddCell(cellHead)

                            ' Amount for the IRRF column, from the IRPF rate.
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalIRPJ <> 0, vrTotalIRPJ, "0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Amount under IRRF.
                            tabIrIss.AddCell(cellHead)

                            ' CSLL amount, or "0,00".
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalCSLL <> 0, vrTotalCSLL, "0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' The extra 10 points of padding make the row taller, leaving space
                            ' before the total line.
                            cellHead.PaddingBottom = 10
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the amounts row.
                            tabIrIss.AddCell(cellHead)

                            ' Writes the labels and amounts.
                            doc.Add(tabIrIss)
                            '-+- INFORMAÇÃO IR ISS -+-'

                            '-+- TOTAL RPS -+-'
                            tabHead.Rows.Clear()

                            ' The total shown is the base already rounded to two decimals.
                            cellHead = New PdfPCell(New Phrase("VALOR TOTAL DO RPS =          R$ " & totalServicos, fntTit))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above the total.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' First row.
                            tabHead.AddCell(cellHead)

                            ' Empty cell whose bottom border underlines the total.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above the line.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Second row.
                            tabHead.AddCell(cellHead)

                            ' Writes the total and its underline.
                            doc.Add(tabHead)
                            '-+- TOTAL RPS -+-'

                            '-+- OUTRAS INFORMAÇÕES -+-'
                            Dim tabIrf As New PdfPTable(4)
                            ' Four equal weights give each column about 144 of the 575 points.
                            Dim colsWidthIss As Single() = {1.0F, 1.0F, 1.0F, 1.0F}

                            ' Locked width.
                            tabIrf.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabIrf.WidthPercentage = 100
                            ' Locks the width.
                            tabIrf.LockedWidth = True
                            ' Centered.
                            tabIrf.HorizontalAlignment = 1
                            ' Applies the equal split.
                            tabIrf.SetWidths(colsWidthIss)

                            ' First heading, over the sum of every computed tax amount.
                            cellHead = New PdfPCell(New Phrase("Vl. Total Deduções", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' First heading cell.
                            tabIrf.AddCell(cellHead)

                            ' Heading over the rounded base.
                            cellHead = New PdfPCell(New Phrase("Base de Cálculo", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Second heading cell.
                            tabIrf.AddCell(cellHead)

                            ' Heading over the ISS percentage.
                            cellHead = New PdfPCell(New Phrase("Alíquota ISS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Third heading cell.
                            tabIrf.AddCell(cellHead)

                            ' Heading over the ISS amount.
                            cellHead = New PdfPCell(New Phrase("Valor do ISS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the heading row.
                            tabIrf.AddCell(cellHead)

                            ' This total also includes ISS, even though ISS has no column in the
                            ' withheld-tax row above.
                            Dim totalRetencoes As Decimal = CDec(Format(vrTotalPIS + vrTotalCOFINS + vrTotalINSS + vrTotalIRPJ + vrTotalCSLL + vrTotalISS, "0.00"))

                            ' Parsing a two-decimal text keeps two decimal places in the Decimal,
                            ' so ToString prints 6,50 rather than 6,5.
                            cellHead = New PdfPCell(New Phrase("R$ " & totalRetencoes.ToString, fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points below.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' First value.
                            tabIrf.AddCell(cellHead)

                            ' The same two-decimal base used for every tax amount above.
                            cellHead = New PdfPCell(New Phrase("R$ " & totalServicos.ToString, fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points below.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Second value.
                            tabIrf.AddCell(cellHead)

                            ' A rate of 5 prints as 5,00%. A zero rate prints "0,00%" here, while
                            ' the withheld labels use "0,0%".
                            cellHead = New PdfPCell(New Phrase(If(vrValorISS <> 0, vrValorISS & "%", "0,00%"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points below.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Third value.
                            tabIrf.AddCell(cellHead)

                            ' ISS amount with the R$ prefix, or "R$ 0,00" when the rate is zero.
                            cellHead = New PdfPCell(New Phrase(If(vrTotalISS <> 0, "R$ " & vrTotalISS, "R$ 0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points below.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the values row.
                            tabIrf.AddCell(cellHead)

                            ' Writes the deductions, base and ISS table.
                            doc.Add(tabIrf)

                            ' A fresh one-column table carries only the closing notice.
                            tabHeadEmpresa = New PdfPTable(1)

                            ' Locked width.
                            tabHeadEmpresa.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabHeadEmpresa.WidthPercentage = 100
                            ' Locks the width.
                            tabHeadEmpresa.LockedWidth = True
                            ' Centered.
                            tabHeadEmpresa.HorizontalAlignment = 1

                            ' Every page of this report carries this notice.
                            cellHead = New PdfPCell(New Phrase("ESTE DOCUMENTO NÃO POSSUI VALOR FISCAL. RPS AINDA NÃO ENVIADO PARA A PREFEITURA. SOMENTE PARA VISUALIZAÇÃO.", fntBoldVm))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Twenty points above separate the notice from the ISS table.
                            cellHead.PaddingTop = 20
                            ' No border.
                            cellHead.Border = 0
                            ' Only row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the notice. The page break after it makes the next note start
                            ' on a new page.
                            doc.Add(tabHeadEmpresa)
                            '-+- OUTRAS INFORMAÇÕES -+-'

                            doc.NewPage()

                        Next
                        '-+- MONTAR ESPELHO RPS DADOS NOTAS -+-'

                        doc.Close()

                    Else

                        ' With no rows, the work passes to the standard layout with the same
                        ' arguments. The bounds have already been rewritten above into the
                        ' formatted date or the Val number, so the fallback gets that normalized
                        ' text, not what the caller sent.
                        LayoutEspelhoNotaPadrao.GerarRelatorioRps(numeroRpsLote, serieRps, codEmpresa, producao, porLote, dataRpsInicial, dataRpsFinal)

                    End If

                End Using

            End Using
            '-+- LAYOUT ESPELHO RPS NFSE -+-'

        Catch ex As Exception
            ' Closing the document on error releases the file. The PDF keeps only the pages
            ' finished before the failure.
            If doc IsNot Nothing Then doc.Close()
            ' The message names the method, so the user can tell which report failed. The
            ' exception is not rethrown, and the caller sees a normal return.
            MsgBox(ex.Message & vbCrLf & "Método: " & "gerarRelatorioRpsPendente", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Erro")
        End Try

    End Sub
#End Region

#Region "RPS CONVERTIDO NFSE"
    ''' <summary>
    ''' Builds one page per RPS already recorded for the company and environment, in the date or
    ''' RPS-number range, and opens the PDF when done. An empty result shows a message and writes no
    ''' file. producao is compared in its text form, True or False.
    ''' </summary>
    Public Shared Sub RelatorioRpsConvertidoNfse(serieRps As String, codEmpresa As Integer, producao As Boolean, emitirRpsCancelado As Boolean, Optional porLote As Boolean = False, Optional dataRpsInicial As String = "", Optional dataRpsFinal As String = "")

        ' Also serves as a flag: the empty-result branch clears it, and the final check opens the
        ' PDF only while it is non-empty.
        Dim localAppInicio As String = Application.StartupPath + "\Reports"
        ' Set only when rows exist. It is the path passed to Process.Start at the end.
        Dim localArquivoPdf As String = ""
        ' Nothing until rows exist, so the Catch closes only a document that was created and is
        ' still open.
        Dim doc As Document = Nothing
        ' Holds only the range and status conditions. Series, environment and company are added
        ' directly in the command text.
        Dim filtro As String = ""

        ' Covers filter building, the query, the pages and the final open. Failures end in the
        ' Catch.
        Try

            ' The command is created first because the filter strings are built inside its Using
            ' block.
            Using Comm As New SqlClient.SqlCommand

                '-+- FILTRO DAS NOTAS POR: PERÍODO DE EMISSÃO / N. DO RPS -+-'
                If IsDate(dataRpsInicial) Then

                    ' Same whole-day bounds as the pending report: midnight at the start and
                    ' 23:59:59 at the end.
                    dataRpsInicial = Format(CDate(dataRpsInicial), "yyyy/MM/dd 00:00:00")
                    ' The end bound gets 23:59:59, so notes issued late on the last day are
                    ' included.
                    dataRpsFinal = Format(CDate(dataRpsFinal), "yyyy/MM/dd 23:59:59")

                    ' When cancelled RPS are requested, no status condition is added, so RPS and
                    ' notes of any status in the range are listed.
                    If emitirRpsCancelado = True Then
                        ' Only the emission period limits the rows here. The header later shows
                        ' Ativa or Cancelada per row.
                        filtro = " NFS.DataEmissão>='" & dataRpsInicial & "' AND NFS.DataEmissão<='" & dataRpsFinal & "' "
                    Else
                        ' Without cancelled ones, both the RPS and the note must have status 'A'.
                        filtro = " NFS.DataEmissão>='" & dataRpsInicial & "' AND NFS.DataEmissão<='" & dataRpsFinal & "' AND R.StatusRps='A' AND NFS.Status='A' "
                    End If

                Else

                    ' Val turns non-numeric text into 0. The result goes back into the String
                    ' variable used by the filter and the file name.
                    dataRpsInicial = Val(dataRpsInicial)
                    ' An empty end bound becomes "0", so a number range needs both bounds.
                    dataRpsFinal = Val(dataRpsFinal)

                    ' Same choice as for dates, applied to the RPS number range.
                    If emitirRpsCancelado = True Then
                        ' Filters on R.NumeroRPS, the recorded RPS number, rather than on the note
                        ' number.
                        filtro = " R.NumeroRPS>=" & dataRpsInicial & " AND R.NumeroRPS<=" & dataRpsFinal & " "
                    Else
                        ' Adds the active-status conditions on both the RPS and the note.
                        filtro = " R.NumeroRPS>=" & dataRpsInicial & " AND R.NumeroRPS<=" & dataRpsFinal & " AND R.StatusRps='A' AND NFS.Status='A' "
                    End If

                End If
                '-+- FILTRO DAS NOTAS POR: PERÍODO DE EMISSÃO / N. DO RPS -+-'

                '-+- LAYOUT ESPELHO RPS NFSE -+-'
                Comm.CommandText = "SELECT Emp.RazãoSocial, Emp.CGC, Emp.Endereço AS EnderecoEmp, Emp.Uf AS EstadoEmp, " &
                                   "Emp.Município AS CidadeEmp, Emp.CEP AS CEPEmp, Emp.Bairro AS BairroEmp, " &
                                   "Emp.Telefone AS FoneEmp, Emp.Unidade as unidade, Emp.InscriçãoMunicipal as IM, " &
                                   "Cli.EmailNotaDigital, Cli.CodCliente, NFS.Operação, NFS.NúmeroNota, NFS.Série, " &
                                   "NFS.DataEmissão, NFS.NomeCliente, NFS.CGCCPF, NFS.Endereço, NFS.Estado, " &
                                   "NFS.Bairro, NFS.Cidade, NFS.CEP, NFS.Número, NFS.Fone, " &
                                   "ISNULL(Cli.Email, ISNULL(Cli.EmailNotaDigital, '')) AS Email, " &
                                   "NFS.BaseISS,NFS.BaseOutros,NFS.ISS, NFS.VISS, NFS.DISS, " &
                                   "NFS.PIS, NFS.VPIS, NFS.DPIS, NFS.COFINS, NFS.VCOFINS, NFS.DCOFINS, " &
                                   "NFS.CSLL, NFS.VCSLL, NFS.DCSLL, NFS.INSS, NFS.VINSS, NFS.DINSS, " &
                                   "NFS.IRPF, NFS.VIRPF, NFS.DIRPF, NFS.OUTROS, NFS.VOUTROS, NFS.ValorNF AS TotalNota, " &
                                   "NFS.ValorNota AS TotalLiquido, NFS.Planílha, NFS.TextoNF1, NFS.TextoNF2, NFS.TextoNF3, " &
                                   "NFS.TextoNF4, NFS.TextoNF5, NFS.TextoNF6, NFS.TextoNF7, NFS.TextoNF8, NFS.TextoNF9, " &
                                   "NFS.TextoNF10, R.NumeroRPS, R.NumeroNFSe, R.SerieRPS, R.CodigoVerificacao, R.NumeroNFSe, " &
                                   "R.DataEmissaoNFSe, R.NumeroLote, R.StatusRps, R.XmlNfse, R.UrlNFSe " &
                                   "FROM NotasFiscaisSaída AS NFS " &
                                   "INNER JOIN RPS AS R ON " &
                                   "R.NumeroRPS=NFS.NúmeroNota AND " &
                                   "R.SerieRPS=NFS.Série AND " &
                                   "R.CodEmpresa=NFS.Empresa AND " &
                                   "NFS.Série=R.SerieRPS " &
                                  "INNER JOIN Empresas AS Emp ON " &
                                   "NFS.Empresa=Emp.CodEmpresa " &
                                  "INNER JOIN Clientes AS Cli ON " &
                                   "Cli.CodCliente=NFS.Cliente " &
                                   "WHERE " & filtro & " AND" & " NFS.Série=R.SerieRps " &
                                   "AND R.RPSProducao='" & producao & "' " &
                                   "AND R.CodEmpresa=" & codEmpresa & " ORDER BY CAST(NFS.NúmeroNota AS Numeric(18, 0));"

                ' The connection is not opened here, so it must already be open before
                ' ExecuteReader runs. The command has no timeout override, so the provider default
                ' applies.
                Comm.Connection = Funcoes.strConn1

                ' The table holds every matching RPS before any page is built.
                Using Dt As New DataTable

                    ' Load consumes the reader's result set into Dt.
                    Dt.Load(Comm.ExecuteReader)

                    ' Rows present build and later open the PDF. No rows shows a message and
                    ' writes nothing.
                    If Dt.Rows.Count > 0 Then

                        '-+- ESTILO FONTES -+-'
                        Dim fntTit As Font = FontFactory.GetFont("Verdana", 10, Font.BOLD, BaseColor.BLACK)
                        ' The service lines use this 7-point font. fntCor at 8 points is used for
                        ' the provider, customer and rate texts.
                        Dim fntNor As Font = FontFactory.GetFont("Verdana", 7, Font.NORMAL, BaseColor.BLACK)
                        ' fntCor is the 8-point normal face for provider, customer and rate
                        ' labels.
                        Dim fntCor As Font = FontFactory.GetFont("Verdana", 8, Font.NORMAL, BaseColor.BLACK)
                        ' Bold 8-point, used for headings, values and the RPS number line.
                        Dim fntNegrito As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLACK)
                        ' Same face, size, style and colour as fntNegrito.
                        Dim fntBold As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLACK)
                        ' The blue bold font marks the NFS-e number line.
                        Dim fntNegritoVt As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.BLUE)
                        ' The red bold font is used in the empty spacer cells of the header.
                        Dim fntBoldVm As Font = FontFactory.GetFont("Verdana", 8, Font.BOLD, BaseColor.RED)
                        ' The 11-point bold font is used only for the closing observation.
                        Dim fntTituloDescritivo As Font = FontFactory.GetFont("Verdana", 11, Font.BOLD, BaseColor.BLACK)
                        '-+- ESTILO FONTES -+-'

                        '-+- NOME ARQUIVO PDF -+-'
                        If IsDate(dataRpsInicial) Then
                            ' Dates are written as ddMMyyyy in the file name.
                            localArquivoPdf = localAppInicio + "\RelRPS_" & Format(CDate(dataRpsInicial), "ddMMyyyy") & "_" & Format(CDate(dataRpsFinal), "ddMMyyyy") & ".pdf"
                        Else
                            ' RPS numbers are zero-padded to six characters, e.g. 45 becomes
                            ' 000045.
                            localArquivoPdf = localAppInicio + "\RelRPS_" & dataRpsInicial.PadLeft(6, "0"c) & "_" & dataRpsFinal.PadLeft(6, "0"c) & ".pdf"
                        End If
                        '-+- NOME ARQUIVO PDF -+-'

                        '-->+- FUNÇÕES ITEXTSHARP -+-<--'
                        doc = New Document(iTextSharp.text.PageSize.A4, 10, 10, 10, 10)
                        ' FileMode.Create replaces an earlier file of the same name. The name
                        ' carries neither company nor environment, so a later run over the same
                        ' range replaces it.
                        Dim escritor = iTextSharp.text.pdf.PdfWriter.GetInstance(doc, New FileStream(localArquivoPdf, FileMode.Create))

                        '-+- PÁGINA INICIAL -+-'
                        doc.Open()
                        ' Destination at the top edge of the page, at 100% zoom.
                        Dim dst As PdfDestination = New PdfDestination(PdfDestination.XYZ, 0, doc.PageSize.Height, 1.0F)
                        ' Jump to page 1 at that destination.
                        Dim pag As PdfAction = PdfAction.GotoLocalPage(1, dst, escritor)
                        ' The viewer opens at the top of the first page.
                        escritor.SetOpenAction(pag)
                        '-+- PÁGINA INICIAL -+-'
                        '-->+- FUNÇÕES ITEXTSHARP -+-<--'

                        '-+- MONTAR ESPELHO RPS DADOS NOTAS -+-'
                        For Each row As Object In Dt.Rows

                            '-+- MONTAR CABEÇALHO -+-'
                            Dim tabHead As New PdfPTable(1)
                            ' Reassigned for every cell on the page.
                            Dim cellHead As New PdfPCell

                            ' Same locked 575-point width as in the pending report.
                            tabHead.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabHead.WidthPercentage = 100
                            ' Locks the width.
                            tabHead.LockedWidth = True
                            ' Centered.
                            tabHead.HorizontalAlignment = 1

                            ' Two blank lines of top spacing.
                            cellHead = New PdfPCell(New Paragraph(vbCrLf & vbCrLf))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' No border.
                            cellHead.Border = 0
                            ' First row.
                            tabHead.AddCell(cellHead)

                            ' The same title as in the pending report.
                            cellHead = New PdfPCell(New Phrase("RECIBO PROVISÓRIO DE SERVIÇOS - RPS", fntTit))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Ten points below the title.
                            cellHead.PaddingBottom = 10
                            ' No border.
                            cellHead.Border = 0
                            ' Second row.
                            tabHead.AddCell(cellHead)

                            ' Status "A" shows Ativa. Any other status shows Cancelada.
                            cellHead = New PdfPCell(New Phrase("Número RPS:   " & row("NumeroRPS").ToString & " | Data Emissão:   " & Format(row("DataEmissão"), "dd/MM/yyyy") & " | Status: " & If(row("StatusRps") = "A", "Ativa", "Cancelada"), fntNegrito))
                            ' Centered, unlike the left-aligned number line of the pending report.
                            cellHead.HorizontalAlignment = 1
                            ' No border.
                            cellHead.Border = 0
                            ' Third row.
                            tabHead.AddCell(cellHead)

                            ' The NFS-e line is drawn only when the RPS already has an NFS-e
                            ' number.
                            If Not row("NumeroNFSe").Equals(DBNull.Value) Then
                                ' Shows the NFS-e number, its own issue date and the verification
                                ' code in blue, under the RPS line.
                                cellHead = New PdfPCell(New Phrase("Número NFS-e:   " & row("NumeroNFSe").ToString & " | Data Emissão:   " & Format(row("DataEmissaoNFSe"), "dd/MM/yyyy") & " | Código Verificação:   " & row("CodigoVerificacao").ToString.Trim, fntNegritoVt))
                                ' Centered.
                                cellHead.HorizontalAlignment = 1
                                ' No border.
                                cellHead.Border = 0
                                ' Optional row, present only for RPS with an NFS-e number.
                                tabHead.AddCell(cellHead)
                            End If

                            ' Empty spacer row.
                            cellHead = New PdfPCell(New Phrase("", fntBoldVm))
                            ' Alignment does not matter for an empty cell.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Spacer row.
                            tabHead.AddCell(cellHead)

                            ' Empty cell whose bottom border is the divider under the number
                            ' lines.
                            cellHead = New PdfPCell(New Phrase("", fntBoldVm))
                            ' Alignment does not matter.
                            cellHead.HorizontalAlignment = 0
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Divider row.
                            tabHead.AddCell(cellHead)

                            ' Provider heading.
                            cellHead = New PdfPCell(New Phrase("PRESTADOR DE SERVIÇOS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' No border.
                            cellHead.Border = 0
                            ' Last heading row.
                            tabHead.AddCell(cellHead)

                            ' Writes the heading table.
                            doc.Add(tabHead)
                            '-+- MONTAR CABEÇALHO -+-'

                            '-+- MONTAR CABEÇALHO CONT. -+-'
                            Dim tabHeadEmpresa As New PdfPTable(2)
                            ' Same 2.4 : 1.5 split as in the pending report.
                            Dim colsWidthsEmpresa As Single() = {2.4F, 1.5F}

                            ' Locked width.
                            tabHeadEmpresa.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabHeadEmpresa.WidthPercentage = 100
                            ' Locks the width.
                            tabHeadEmpresa.LockedWidth = True
                            ' Centered.
                            tabHeadEmpresa.HorizontalAlignment = 1
                            ' Applies the split.
                            tabHeadEmpresa.SetWidths(colsWidthsEmpresa)

                            ' Provider data here comes from the Empresas row of the query, while
                            ' the pending report takes it from Funcoes.dadosEmpresa.
                            cellHead = New PdfPCell(New Phrase("Nome/Razão Social: " & row("RazãoSocial").ToString.Trim.ToUpper, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Ten points under the provider heading.
                            cellHead.PaddingTop = 10
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Empty second cell so iTextSharp writes the row.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Same padding as the name cell.
                            cellHead.PaddingTop = 10
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the name row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' The CNPJ comes from Empresas.CGC. The right column stays empty here,
                            ' while the pending report shows the municipal registration there.
                            cellHead = New PdfPCell(New Phrase("CNPJ: " & row("CGC").ToString.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Empty right cell.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the CNPJ row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' Company address from the query, upper-cased and trimmed.
                            cellHead = New PdfPCell(New Phrase("Endereço: " & row("EnderecoEmp").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Company district.
                            cellHead = New PdfPCell(New Phrase("Bairro: " & row("BairroEmp").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the address row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' Company postal code.
                            cellHead = New PdfPCell(New Phrase("CEP: " & row("CEPEmp").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Company phone from Empresas.Telefone.
                            cellHead = New PdfPCell(New Phrase("Telefone: " & row("FoneEmp").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the postal code and phone row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' The company city closes the provider block with a bottom line.
                            cellHead = New PdfPCell(New Phrase("Município: " & row("CidadeEmp").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Fifteen points above the line.
                            cellHead.PaddingBottom = 15
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Company state, from the Uf column.
                            cellHead = New PdfPCell(New Phrase("UF: " & row("EstadoEmp").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Same padding, so the line is level.
                            cellHead.PaddingBottom = 15
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the closing row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the closing provider row.
                            doc.Add(tabHeadEmpresa)

                            ' Empties the two-column table for the customer block.
                            tabHeadEmpresa.Rows.Clear()

                            ' Empties the heading table for the customer heading.
                            tabHead.Rows.Clear()

                            ' Twenty points of space before the customer heading.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Twenty points.
                            cellHead.PaddingTop = 20
                            ' No border.
                            cellHead.Border = 0
                            ' Spacer row.
                            tabHead.AddCell(cellHead)

                            ' Customer heading, with a line above it.
                            cellHead = New PdfPCell(New Phrase("TOMADOR DE SERVIÇOS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Top border.
                            cellHead.Border = 1
                            ' Second row.
                            tabHead.AddCell(cellHead)

                            ' Writes the customer heading.
                            doc.Add(tabHead)
                            '-+- MONTAR CABEÇALHO CONT. -+-'

                            '-+- DADOS CLIENTE TOMADOR -+-'
                            cellHead = New PdfPCell(New Phrase("Nome/Razão Social:   " & row("NomeCliente").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Ten points under the customer heading.
                            cellHead.PaddingTop = 10
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Empty right cell.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Matches the name cell's padding.
                            cellHead.PaddingTop = 10
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the name row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' CPF/CNPJ stored on the note itself, while the pending report reads
                            ' the customer record's value.
                            cellHead = New PdfPCell(New Phrase("CPF/CNPJ:  " & row("CGCCPF").ToString, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Empty right cell.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the CPF/CNPJ row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' The note's own address with its house number after a comma. For
                            ' example, "RUA A" and "10" print as "RUA A, 10".
                            cellHead = New PdfPCell(New Phrase("Endereço:  " & row("Endereço").ToString.ToUpper.Trim & ", " & row("Número").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' District stored on the note.
                            cellHead = New PdfPCell(New Phrase("Bairro: " & row("Bairro").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the address row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' Postal code stored on the note.
                            cellHead = New PdfPCell(New Phrase("CEP:  " & row("CEP").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Phone stored on the note.
                            cellHead = New PdfPCell(New Phrase("Telefone: " & row("Fone").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the postal code and phone row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' The query gives Cli.Email, falling back to EmailNotaDigital and then
                            ' to "", so the cell never shows a null.
                            cellHead = New PdfPCell(New Phrase("E-mail:  " & row("Email").ToString.ToLower.Trim, fntNegrito))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Empty right cell.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' Completes the row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the e-mail row.
                            doc.Add(tabHeadEmpresa)
                            ' Empties the table.
                            tabHeadEmpresa.Rows.Clear()

                            ' City stored on the note, closing the customer block.
                            cellHead = New PdfPCell(New Phrase("Município:  " & row("Cidade").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Fifteen points above the line.
                            cellHead.PaddingBottom = 15
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Left column.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' The state has less padding. The taller city cell sets the row
                            ' height.
                            cellHead = New PdfPCell(New Phrase("Estado: " & row("Estado").ToString.ToUpper.Trim, fntCor))
                            ' Left-aligned.
                            cellHead.HorizontalAlignment = 0
                            ' Five points.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the closing row.
                            tabHeadEmpresa.AddCell(cellHead)

                            ' Writes the closing customer row.
                            doc.Add(tabHeadEmpresa)
                            '-+- DADOS CLIENTE TOMADOR -+-'

                            '-+- DISCRIMINAÇÃO DOS SERVIÇOS -+-'
                            tabHead.Rows.Clear()
                            doc.Add(tabHead)
                            tabHead.Rows.Clear()
                            ' Services heading.
                            cellHead = New PdfPCell(New Phrase("DISCRIMINAÇÃO DOS SERVIÇOS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Only row.
                            tabHead.AddCell(cellHead)

                            ' Writes the services heading.
                            doc.Add(tabHead)
                            '-+- DISCRIMINAÇÃO DOS SERVIÇOS -+-'

                            '-+- INFORMAÇÕES DO(S) SERVIÇO(S) PRESTADO(S) -+-'
                            Dim tabServicos As New PdfPTable(4)
                            ' The widths add up to 3.2 parts of 575 points: about 359 for the
                            ' description and 72 for each numeric column.
                            Dim ColWidthServicos As Single() = {2.0F, 0.4F, 0.4F, 0.4F}

                            ' Locked width.
                            tabServicos.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabServicos.WidthPercentage = 100
                            ' Locks the width.
                            tabServicos.LockedWidth = True
                            ' Centered.
                            tabServicos.HorizontalAlignment = 1
                            ' Applies the four-column ratio.
                            tabServicos.SetWidths(ColWidthServicos)

                            ' Description heading, left-aligned like the item texts.
                            cellHead = New PdfPCell(New Phrase("Descrição", fntNegrito))
                            ' Left.
                            cellHead.HorizontalAlignment = 0
                            ' No border.
                            cellHead.Border = 0
                            ' First heading cell.
                            tabServicos.AddCell(cellHead)

                            ' Numeric headings are right-aligned.
                            cellHead = New PdfPCell(New Phrase("Quantidade", fntNegrito))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' No border.
                            cellHead.Border = 0
                            ' Second heading cell.
                            tabServicos.AddCell(cellHead)

                            ' Unit value heading.
                            cellHead = New PdfPCell(New Phrase("Valor Unitário", fntNegrito))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' No border.
                            cellHead.Border = 0
                            ' Third heading cell.
                            tabServicos.AddCell(cellHead)

                            ' Total heading, completing the row.
                            cellHead = New PdfPCell(New Phrase("Valor Total", fntNegrito))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' No border.
                            cellHead.Border = 0
                            ' Fourth heading cell.
                            tabServicos.AddCell(cellHead)

                            ' Set only in the FatLote/FatAvulso branch. It is the note value left
                            ' after the additional services.
                            Dim totalMateriais As Decimal = 0

                            ' A note whose Operação contains "OS" lists each service item of its
                            ' linked work order.
                            If row("Operação").ToString.Contains("OS") Then
                                ' The company filter uses the session value Funcoes.vCODEMPRESA,
                                ' not the codEmpresa argument. When nothing matches, the second
                                ' lookup tries the link through PlaService. If that fails too,
                                ' planilhaId stays 0 and the items query runs for Planílha=0.
                                Dim planilhaId As Integer = Funcoes.NZ(Funcoes.pesquisa("Planílha", "OSs", "NFServiços=" & Val(row("NúmeroNota")) & " AND " & "SérieServiços='" & row("Série").ToString() & "' AND " & "Empresa=" & Val(Funcoes.vCODEMPRESA)), 0)

                                ' Runs only when the company-based lookup returned nothing.
                                If planilhaId = 0 Then
                                    ' The fallback matches the note number and series plus
                                    ' PlaService equal to the note's Planílha, with no company
                                    ' condition.
                                    planilhaId = Funcoes.NZ(Funcoes.pesquisa("Planílha", "OSs", "NFServiços=" & Val(row("NúmeroNota")) & " AND " & "SérieServiços='" & row("Série").ToString() & "' AND " & "PlaService=" & Val(row("Planílha"))), 0)
                                End If

                                ' Every service line of the work order found above, with no
                                ' ordering clause.
                                Dim dataOsServicos = Funcoes.retornarResultadoSELECT("SELECT Descrição, Quantidade, Unitário, Total FROM OSServiços WHERE Planílha=" & planilhaId)

                                ' Each item adds four cells, which make exactly one row of the
                                ' four-column table.
                                For Each linha As DataRow In dataOsServicos

                                    ' RemoveAcentos is applied to the upper-cased, trimmed
                                    ' description before printing.
                                    cellHead = New PdfPCell(New Phrase(Funcoes.RemoveAcentos(linha("Descrição").ToString.Trim.ToUpper), fntNor))
                                    ' Left-aligned.
                                    cellHead.HorizontalAlignment = 0
                                    ' No border. Item rows have no lines.
                                    cellHead.Border = 0
                                    ' Description cell.
                                    tabServicos.AddCell(cellHead)

                                    ' Quantity, unit value and total are shown with two decimals.
                                    ' CDec throws on a null value.
                                    cellHead = New PdfPCell(New Phrase(Format(CDec(linha("Quantidade")), "0.00"), fntNor))
                                    ' Right.
                                    cellHead.HorizontalAlignment = 2
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Quantity cell, with two decimals, so 1 prints as 1,00.
                                    tabServicos.AddCell(cellHead)

                                    ' Unit value of the item, two decimals.
                                    cellHead = New PdfPCell(New Phrase(Format(CDec(linha("Unitário")), "0.00"), fntNor))
                                    ' Right.
                                    cellHead.HorizontalAlignment = 2
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Unit cell.
                                    tabServicos.AddCell(cellHead)

                                    ' Item total, two decimals.
                                    cellHead = New PdfPCell(New Phrase(Format(CDec(linha("Total")), "0.00"), fntNor))
                                    ' Right.
                                    cellHead.HorizontalAlignment = 2
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Total cell, completing the item row.
                                    tabServicos.AddCell(cellHead)

                                Next

                            ElseIf row("Operação").ToString.Contains("FatLote") Or row("Operação").ToString.Contains("FatAvulso") Then

                                ' Materials are the note value minus its additional services.
                                ' Example: a 1500,00 note with 300,00 of additional services gives
                                ' one 1200,00 line plus one line per service. At 0 or below, the
                                ' whole value goes on a single line.
                                totalMateriais = CDec(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("BaseISS"), row("TotalNota"))) - Funcoes.CalcularValorServicosAdicionais(row("Planílha"))

                                ' Only a positive remainder splits the note into a materials line
                                ' plus the additional-service lines.
                                If totalMateriais > 0 Then

                                    ' Fetched before the lines are written. Each returned row
                                    ' supplies CodServiço and ValorServiço.
                                    Dim servicosAdicionais = Funcoes.ObterServicosAdicionaisNota(row("Planílha"))

                                    ' The TextoNF fields are joined here with no separator, unlike
                                    ' the pending report, which puts each one on its own line.
                                    cellHead = New PdfPCell(New Phrase(row("TextoNF1").ToString.Trim.ToUpper & row("TextoNF2").ToString.Trim.ToUpper & row("TextoNF3").ToString.Trim.ToUpper & row("TextoNF4").ToString.Trim.ToUpper & row("TextoNF5").ToString.Trim.ToUpper & row("TextoNF6").ToString.Trim.ToUpper & row("TextoNF7").ToString.Trim.ToUpper & row("TextoNF8").ToString.Trim.ToUpper & row("TextoNF9").ToString.Trim.ToUpper & row("TextoNF10").ToString.Trim.ToUpper, fntNor))
                                    ' Left-aligned.
                                    cellHead.HorizontalAlignment = 0
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Materials description cell.
                                    tabServicos.AddCell(cellHead)

                                    ' The materials line always shows quantity 1.
                                    cellHead = New PdfPCell(New Phrase("1", fntNor))
                                    ' Right.
                                    cellHead.HorizontalAlignment = 2
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Quantity cell.
                                    tabServicos.AddCell(cellHead)

                                    ' With quantity 1, the unit value equals the materials total.
                                    cellHead = New PdfPCell(New Phrase(Format(totalMateriais, "0.00"), fntNor))
                                    ' Right.
                                    cellHead.HorizontalAlignment = 2
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Unit cell.
                                    tabServicos.AddCell(cellHead)

                                    ' Materials total, the same figure again.
                                    cellHead = New PdfPCell(New Phrase(Format(totalMateriais, "0.00"), fntNor))
                                    ' Right.
                                    cellHead.HorizontalAlignment = 2
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Total cell, completing the materials row.
                                    tabServicos.AddCell(cellHead)

                                    For Each linha As DataRow In servicosAdicionais
                                        ' Each service's description is looked up by CodInterno,
                                        ' with accents and special characters removed.
                                        cellHead = New PdfPCell(New Phrase(Funcoes.removerCaracteresEspeciais(Funcoes.RemoveAcentos(CStr(Funcoes.pesquisa("Descrição", "ServiçosAdicionais", "CodInterno=" & linha("CodServiço"))))).Trim.ToUpper, fntNor))
                                        ' Left-aligned.
                                        cellHead.HorizontalAlignment = 0
                                        ' No border.
                                        cellHead.Border = 0
                                        ' Description cell of the additional service.
                                        tabServicos.AddCell(cellHead)

                                        ' Each additional service is listed with quantity 1.
                                        cellHead = New PdfPCell(New Phrase("1", fntNor))
                                        ' Right.
                                        cellHead.HorizontalAlignment = 2
                                        ' No border.
                                        cellHead.Border = 0
                                        ' Quantity cell.
                                        tabServicos.AddCell(cellHead)

                                        ' The service value is formatted directly from the row
                                        ' object with two decimals.
                                        cellHead = New PdfPCell(New Phrase(Format(linha("ValorServiço"), "0.00"), fntNor))
                                        ' Right.
                                        cellHead.HorizontalAlignment = 2
                                        ' No border.
                                        cellHead.Border = 0
                                        ' Unit cell.
                                        tabServicos.AddCell(cellHead)

                                        ' The same value repeated as the line total.
                                        cellHead = New PdfPCell(New Phrase(Format(linha("ValorServiço"), "0.00"), fntNor))
                                        ' Right.
                                        cellHead.HorizontalAlignment = 2
                                        ' No border.
                                        cellHead.Border = 0
                                        ' Total cell, completing the service row.
                                        tabServicos.AddCell(cellHead)
                                    Next
                                Else

                                    ' With nothing left after the additional services, the joined
                                    ' TextoNF text is the only line.
                                    cellHead = New PdfPCell(New Phrase(row("TextoNF1").ToString.Trim.ToUpper & row("TextoNF2").ToString.Trim.ToUpper & row("TextoNF3").ToString.Trim.ToUpper & row("TextoNF4").ToString.Trim.ToUpper & row("TextoNF5").ToString.Trim.ToUpper & row("TextoNF6").ToString.Trim.ToUpper & row("TextoNF7").ToString.Trim.ToUpper & row("TextoNF8").ToString.Trim.ToUpper & row("TextoNF9").ToString.Trim.ToUpper & row("TextoNF10").ToString.Trim.ToUpper, fntNor))
                                    ' Left-aligned.
                                    cellHead.HorizontalAlignment = 0
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Description cell.
                                    tabServicos.AddCell(cellHead)

                                    ' Quantity 1.
                                    cellHead = New PdfPCell(New Phrase("1", fntNor))
                                    ' Right.
                                    cellHead.HorizontalAlignment = 2
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Quantity cell.
                                    tabServicos.AddCell(cellHead)

                                    ' The whole value, BaseISS or the note total by the flag,
                                    ' without subtraction.
                                    cellHead = New PdfPCell(New Phrase(Format(CDec(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("BaseISS"), row("TotalNota"))), "0.00"), fntNor))
                                    ' Right.
                                    cellHead.HorizontalAlignment = 2
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Unit cell.
                                    tabServicos.AddCell(cellHead)

                                    ' The same value as the line total.
                                    cellHead = New PdfPCell(New Phrase(Format(CDec(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS = True, row("BaseISS"), row("TotalNota"))), "0.00"), fntNor))
                                    ' Right.
                                    cellHead.HorizontalAlignment = 2
                                    ' No border.
                                    cellHead.Border = 0
                                    ' Total cell, completing the single row.
                                    tabServicos.AddCell(cellHead)
                                End If

                            End If


                            ' In this closing row, the 300-point padding reserves a blank block
                            ' under the items, and the bottom borders close the table.
                            cellHead = New PdfPCell(New Phrase("", fntNor))
                            ' The 300 points below sit under the last item line whatever branch
                            ' filled the table.
                            cellHead.PaddingBottom = 300
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' Bottom border.
                            cellHead.Border = 2
                            ' First closing cell.
                            tabServicos.AddCell(cellHead)

                            ' Empty cell of the closing row.
                            cellHead = New PdfPCell(New Phrase("", fntCor))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Second closing cell.
                            tabServicos.AddCell(cellHead)

                            ' Empty cell of the closing row.
                            cellHead = New PdfPCell(New Phrase("", fntCor))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Third closing cell.
                            tabServicos.AddCell(cellHead)

                            ' Fourth empty cell, completing the row so it is written.
                            cellHead = New PdfPCell(New Phrase("", fntCor))
                            ' Right.
                            cellHead.HorizontalAlignment = 2
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the closing row.
                            tabServicos.AddCell(cellHead)

                            ' Writes the services heading, item rows and closing row.
                            doc.Add(tabServicos)
                            '-+- INFORMAÇÕES DO(S) SERVIÇO(S) PRESTADO(S) -+-'


                            '-+- INFORMAÇÃO IR ISS -+-'
                            Dim tabIrIss As New PdfPTable(5)
                            ' Five equal columns of 115 points.
                            Dim colsWidthIssRF As Single() = {1.0F, 1.0F, 1.0F, 1.0F, 1.0F}

                            ' Locked width.
                            tabIrIss.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabIrIss.WidthPercentage = 100
                            ' Locks the width.
                            tabIrIss.LockedWidth = True
                            ' Centered.
                            tabIrIss.HorizontalAlignment = 1
                            ' Applies the equal split.
                            tabIrIss.SetWidths(colsWidthIssRF)

                            ' Here the base is always BaseISS, whatever
                            ' AdicionaAcrescimoFinanceiroBaseISS says. The pending report instead
                            ' picks ValorBaseISS or ValorTotal by that flag.
                            Dim totalServicos As Decimal = CDec(Format(row("BaseISS"), "0.00"))
                            ' The same percent-to-factor conversion as in the pending report. A
                            ' null rate becomes 0.
                            Dim vrValorPIS As Decimal = CDec(Format(Funcoes.NZ(row("PIS"), 0) / 100, "0.0000"))
                            ' COFINS factor.
                            Dim vrValorCOFINS As Decimal = CDec(Format(Funcoes.NZ(row("COFINS"), 0) / 100, "0.0000"))
                            ' INSS factor.
                            Dim vrValorINSS As Decimal = CDec(Format(Funcoes.NZ(row("INSS"), 0) / 100, "0.0000"))
                            ' The IRPF column feeds the IRRF cell here as well.
                            Dim vrValorIRPJ As Decimal = CDec(Format(Funcoes.NZ(row("IRPF"), 0) / 100, "0.0000"))
                            ' CSLL factor.
                            Dim vrValorCSLL As Decimal = CDec(Format(Funcoes.NZ(row("CSLL"), 0) / 100, "0.0000"))
                            ' ISS factor, shown only in the last table and added to the
                            ' deductions.
                            Dim vrValorISS As Decimal = CDec(Format(Funcoes.NZ(row("ISS"), 0) / 100, "0.0000"))

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalPIS As Decimal = 0
                            ' Runs only for a nonzero PIS rate.
                            If vrValorPIS <> 0 Then
                                ' The product is taken while the rate is still a factor. For
                                ' example, 1000,00 × 0,0065 gives 6,5000.
                                vrTotalPIS = CDec(Format(totalServicos * vrValorPIS, "0.0000"))
                                ' The label shows 0,65.
                                vrValorPIS = CDec(Format(vrValorPIS * 100, "0.00"))
                                ' The amount shows 6,50.
                                vrTotalPIS = CDec(Format(vrTotalPIS, "0.00"))
                            End If

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalCOFINS As Decimal = 0
                            ' Runs only for a nonzero COFINS rate.
                            If vrValorCOFINS <> 0 Then
                                ' For example, 500,00 × 0,0300 gives 15,0000.
                                vrTotalCOFINS = CDec(Format(totalServicos * vrValorCOFINS, "0.0000"))
                                ' The label shows 3,00.
                                vrValorCOFINS = CDec(Format(vrValorCOFINS * 100, "0.00"))
                                ' The amount shows 15,00.
                                vrTotalCOFINS = CDec(Format(vrTotalCOFINS, "0.00"))
                            End If

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalINSS As Decimal = 0
                            ' Runs only for a nonzero INSS rate.
                            If vrValorINSS <> 0 Then
                                ' For example, 500,00 × 0,1100 gives 55,0000.
                                vrTotalINSS = CDec(Format(totalServicos * vrValorINSS, "0.0000"))
                                ' The label shows 11,00.
                                vrValorINSS = CDec(Format(vrValorINSS * 100, "0.00"))
                                ' The amount shows 55,00.
                                vrTotalINSS = CDec(Format(vrTotalINSS, "0.00"))
                            End If

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalIRPJ As Decimal = 0
                            ' Runs only for a nonzero IRPF rate.
                            If vrValorIRPJ <> 0 Then
                                ' For example, 500,00 × 0,0150 gives 7,5000.
                                vrTotalIRPJ = CDec(Format(totalServicos * vrValorIRPJ, "0.0000"))
                                ' The label shows 1,50.
                                vrValorIRPJ = CDec(Format(vrValorIRPJ * 100, "0.00"))
                                ' The amount shows 7,50.
                                vrTotalIRPJ = CDec(Format(vrTotalIRPJ, "0.00"))
                            End If

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalCSLL As Decimal = 0
                            ' Runs only for a nonzero CSLL rate.
                            If vrValorCSLL <> 0 Then
                                ' For example, 500,00 × 0,0100 gives 5,0000.
                                vrTotalCSLL = CDec(Format(totalServicos * vrValorCSLL, "0.0000"))
                                ' The label shows 1,00.
                                vrValorCSLL = CDec(Format(vrValorCSLL * 100, "0.00"))
                                ' The amount shows 5,00.
                                vrTotalCSLL = CDec(Format(vrTotalCSLL, "0.00"))
                            End If

                            ' Starts at 0 for the zero-rate case.
                            Dim vrTotalISS As Decimal = 0
                            ' Runs only for a nonzero ISS rate.
                            If vrValorISS <> 0 Then
                                ' For example, 500,00 × 0,0465 gives 23,2500.
                                vrTotalISS = CDec(Format(totalServicos * vrValorISS, "0.0000"))
                                ' The ISS rate cell shows 4,65.
                                vrValorISS = CDec(Format(vrValorISS * 100, "0.00"))
                                ' The ISS value cell shows 23,25.
                                vrTotalISS = CDec(Format(vrTotalISS, "0.00"))
                            End If

                            ' PIS label with the percentage or "0,0%", in the 8-point normal font.
                            cellHead = New PdfPCell(New Phrase("PIS (" & If(vrValorPIS <> 0, vrValorPIS & "%)", "0,0%)"), fntCor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' First label.
                            tabIrIss.AddCell(cellHead)

                            ' COFINS label.
                            cellHead = New PdfPCell(New Phrase("COFINS (" & If(vrValorCOFINS <> 0, vrValorCOFINS & "%)", "0,0%)"), fntCor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Second label.
                            tabIrIss.AddCell(cellHead)

                            ' INSS label.
                            cellHead = New PdfPCell(New Phrase("INSS (" & If(vrValorINSS <> 0, vrValorINSS & "%)", "0,0%)"), fntCor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Third label.
                            tabIrIss.AddCell(cellHead)

                            ' IRRF label, from the IRPF rate.
                            cellHead = New PdfPCell(New Phrase("IRRF (" & If(vrValorIRPJ <> 0, vrValorIRPJ & "%)", "0,0%)"), fntCor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Fourth label.
                            tabIrIss.AddCell(cellHead)

                            ' CSLL label, completing the label row.
                            cellHead = New PdfPCell(New Phrase("CSLL (" & If(vrValorCSLL <> 0, vrValorCSLL & "%)", "0,0%)"), fntCor))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Fifth label.
                            tabIrIss.AddCell(cellHead)

                            ' PIS amount, or "0,00".
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalPIS <> 0, vrTotalPIS, "0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Bottom border.
                            cellHead.Border = 2
                            ' First amount.
                            tabIrIss.AddCell(cellHead)

                            ' COFINS amount.
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalCOFINS <> 0, vrTotalCOFINS, "0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Second amount.
                            tabIrIss.AddCell(cellHead)

                            ' INSS amount.
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalINSS <> 0, vrTotalINSS, "0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Third amount.
                            tabIrIss.AddCell(cellHead)

                            ' IRRF amount.
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalIRPJ <> 0, vrTotalIRPJ, "0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Fourth amount.
                            tabIrIss.AddCell(cellHead)

                            ' CSLL amount.
                            cellHead = New PdfPCell(New Phrase("R$ " & If(vrTotalCSLL <> 0, vrTotalCSLL, "0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Ten points of padding make the row taller before the total.
                            cellHead.PaddingBottom = 10
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the amounts row.
                            tabIrIss.AddCell(cellHead)

                            ' Writes the withheld-tax table.
                            doc.Add(tabIrIss)
                            '-+- INFORMAÇÃO IR ISS -+-'

                            '-+- TOTAL RPS -+-'
                            tabHead.Rows.Clear()

                            ' The total shown is the two-decimal BaseISS used for the tax amounts.
                            cellHead = New PdfPCell(New Phrase("VALOR TOTAL DA NFS-e     =     R$ " & totalServicos, fntTit))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' First row.
                            tabHead.AddCell(cellHead)

                            ' Empty cell whose bottom border underlines the total.
                            cellHead = New PdfPCell(New Phrase(""))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above the line.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Second row.
                            tabHead.AddCell(cellHead)

                            ' Writes the total and its underline.
                            doc.Add(tabHead)
                            '-+- TOTAL RPS -+-'

                            '-+- OUTRAS INFORMAÇÕES -+-'
                            Dim tabIrf As New PdfPTable(4)
                            ' Four equal columns of about 144 points.
                            Dim colsWidthIss As Single() = {1.0F, 1.0F, 1.0F, 1.0F}

                            ' Locked width.
                            tabIrf.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabIrf.WidthPercentage = 100
                            ' Locks the width.
                            tabIrf.LockedWidth = True
                            ' Centered.
                            tabIrf.HorizontalAlignment = 1
                            ' Applies the split.
                            tabIrf.SetWidths(colsWidthIss)

                            ' Heading over the summed tax amounts.
                            cellHead = New PdfPCell(New Phrase("Vl. Total Deduções", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' First heading.
                            tabIrf.AddCell(cellHead)

                            ' Heading over the base.
                            cellHead = New PdfPCell(New Phrase("Base de Cálculo", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Second heading.
                            tabIrf.AddCell(cellHead)

                            ' Heading over the ISS percentage.
                            cellHead = New PdfPCell(New Phrase("Alíquota ISS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Third heading.
                            tabIrf.AddCell(cellHead)

                            ' Heading over the ISS amount.
                            cellHead = New PdfPCell(New Phrase("Valor do ISS", fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above.
                            cellHead.PaddingTop = 5
                            ' No border.
                            cellHead.Border = 0
                            ' Fourth heading.
                            tabIrf.AddCell(cellHead)

                            ' All six amounts, ISS included, summed and held at two decimals. With
                            ' the examples above: 6,50 + 15,00 + 55,00 + 7,50 + 5,00 + 23,25 =
                            ' 112,25.
                            Dim totalRetencoes As Decimal = CDec(Format(vrTotalPIS + vrTotalCOFINS + vrTotalINSS + vrTotalIRPJ + vrTotalCSLL + vrTotalISS, "0.00"))

                            ' Printed with two decimals because of the Format round trip.
                            cellHead = New PdfPCell(New Phrase("R$ " & totalRetencoes.ToString, fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points below.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' First value.
                            tabIrf.AddCell(cellHead)

                            ' The base again, as on the total line.
                            cellHead = New PdfPCell(New Phrase("R$ " & totalServicos.ToString, fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points below.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Second value.
                            tabIrf.AddCell(cellHead)

                            ' ISS percentage, or "0,00%".
                            cellHead = New PdfPCell(New Phrase(If(vrValorISS <> 0, vrValorISS & "%", "0,00%"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points below.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Third value.
                            tabIrf.AddCell(cellHead)

                            ' ISS amount, or "R$ 0,00".
                            cellHead = New PdfPCell(New Phrase(If(vrTotalISS <> 0, "R$ " & vrTotalISS, "R$ 0,00"), fntNegrito))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points below.
                            cellHead.PaddingBottom = 5
                            ' Bottom border.
                            cellHead.Border = 2
                            ' Completes the values row.
                            tabIrf.AddCell(cellHead)

                            ' Writes the deductions, base and ISS table.
                            doc.Add(tabIrf)

                            ' Single-column table for the closing observation.
                            Dim tabMens As New PdfPTable(1)
                            ' One full-width column.
                            Dim colsWidMens As Single() = {1.0F}

                            ' Locked width.
                            tabMens.TotalWidth = 575.0F
                            ' Overridden by the locked width.
                            tabMens.WidthPercentage = 100
                            ' Locks the width.
                            tabMens.LockedWidth = True
                            ' Centered.
                            tabMens.HorizontalAlignment = 1
                            ' Applies the single width.
                            tabMens.SetWidths(colsWidMens)

                            ' The observation in the 11-point bold font, stating that the page is
                            ' not a fiscal document.
                            cellHead = New PdfPCell(New Phrase("Obs. Este espelho não corresponde a um documento fiscal. A NFS-e pode ser consultada junto ao site da prefeitura.", fntTituloDescritivo))
                            ' Centered.
                            cellHead.HorizontalAlignment = 1
                            ' Five points above the closing line.
                            cellHead.PaddingBottom = 5
                            ' A bottom border ends the page content.
                            cellHead.Border = 2
                            ' Only row.
                            tabMens.AddCell(cellHead)

                            ' Writes the observation as the last element of the page.
                            doc.Add(tabMens)
                            '-+- OUTRAS INFORMAÇÕES -+-'

                            tabIrf.Rows.Clear()
                            ' Both tables are declared inside the loop, so the next row starts
                            ' with new ones anyway.
                            tabHead.Rows.Clear()

                            ' Each RPS starts a fresh page. iTextSharp ignores NewPage on an empty
                            ' page, so no blank page follows the last one.
                            doc.NewPage()

                        Next
                        '-+- MONTAR ESPELHO RPS DADOS NOTAS -+-'

                        doc.Close()

                    Else

                        ' Clearing the folder path marks the empty case, so the check after the
                        ' Using blocks skips opening a file that was never written.
                        localAppInicio = ""
                        ' Shown only when the query returned no rows. No file is created, and the
                        ' open step is skipped.
                        MsgBox("Nenhum resultado encontrado!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Informação")

                    End If

                End Using

            End Using

            ' The file is opened only when rows were found.
            If localAppInicio <> String.Empty Then
                ' Process.Start with a file path opens it in the program associated with PDF
                ' files.
                System.Diagnostics.Process.Start(localArquivoPdf)
            End If
            '-+- LAYOUT ESPELHO RPS NFSE -+-'

        Catch ex As Exception

            ' Every running process named AcroRd32 is ended, not only one showing this report,
            ' before the error message appears.
            Dim findAdobe() As Process = Process.GetProcessesByName("AcroRd32")
            ' The array is captured once, so processes started afterwards are not included.
            For i = 0 To findAdobe.Length - 1
                ' Kill ends each captured process without asking it to close.
                findAdobe(i).Kill()
            Next

            ' Releases the file; a close that fails (no page yet) must not hide the message.
            If doc IsNot Nothing AndAlso doc.IsOpen() Then
                ' The inner Try keeps a failure of Close from replacing the original error.
                Try
                    ' Close finishes the writer and releases the file handle.
                    doc.Close()
                Catch
                End Try
            End If

            ' GetExceptionInfo formats the exception together with the method name for the message
            ' box. The error is not rethrown.
            MsgBox(Funcoes.GetExceptionInfo(ex, "relatorioRpsConvertidoNfse"), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Erro")

        End Try

    End Sub
#End Region

#Region "Classificação do serviço via TABELA"
    ''' <summary>
    ''' Returns the trimmed Codigo from DadosEntidades for entity 225 and the given unit, taken from
    ''' the first row. No row, a null value or any error gives "". The caller reads the first two
    ''' characters of this code as a rule prefix.
    ''' </summary>
    Public Shared Function TansparenciaTributaria(empresa As String, vlServico As String) As String
        ' Stays "" when no row is found, so the caller skips both tax rules.
        Dim retorno As String = ""

        ' Any failure in the query or in reading the row is caught below and turned into "".
        Try

            ' The Using disposes the command after the reader is closed.
            Using Comm As New SqlClient.SqlCommand
                ' The entity code is the fixed value 225. Only the unit comes from the argument,
                ' bound as @Unidade.
                Comm.CommandText = "SELECT " & "Codigo" & " FROM DadosEntidades WHERE CodEntidade=225 AND Unidade=@Unidade"
                ' A null unit is sent as "", so the parameter always carries a value.
                Comm.Parameters.AddWithValue("@Unidade", If(empresa, ""))
                ' Uses the shared connection, which must already be open.
                Comm.Connection = Funcoes.strConn1
                ' The reader is closed by its Using before the command is disposed.
                Using Dr As SqlClient.SqlDataReader = Comm.ExecuteReader()
                    ' No row leaves retorno at "".
                    If Dr.HasRows Then
                        ' Only the first row is read.
                        Dr.Read()

                        ' A DBNull code gives "". Otherwise the trimmed text is returned, for
                        ' example " 10 " becomes "10".
                        retorno = If(Dr("Codigo") Is DBNull.Value, "", Dr("Codigo").ToString.Trim())

                    End If
                End Using
            End Using

        Catch ex As Exception

            ' Any error gives "", so the caller simply leaves the tax cell blank.
            Return ""

        End Try

        ' Returns the code read from the first row, or "" when there was none.
        Return retorno

    End Function
#End Region

End Class
End Namespace
