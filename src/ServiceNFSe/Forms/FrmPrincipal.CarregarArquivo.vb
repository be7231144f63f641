' Loads a returned NFS-e file, or for some providers a whole folder of files, into the listaDados
' ListView so each note can be reviewed before processing. One method branches on the provider
' value in vPrestadora, and each branch sets up its own columns, parses its own format and adds
' one row per note. The formats are DataSet-inferred XML, streamed XML, pipe-separated text,
' fixed-width text, or a list returned by a helper. Branches read the path either from the arquivo
' argument or from txtArquivo.Text, and many take the first column and the series from the form
' fields vCODEMPRESA and vSERIE. A shared tail then enables the process and cancel buttons and
' shows the row count, and a single Catch reports any unhandled exception and closes the open
' reader.
Imports System.IO
Imports System.Xml
Imports ServiceNFSe.Util.Funcoes
Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills listaDados from the selected return input. codEmpresa is used only by the SYSTEM and
    ''' INFISC_XML lote lookups; other branches use vCODEMPRESA. arquivo feeds the text-file
    ''' branches, the GOVERNA and SIAT branches and the final File.Exists check, while most XML
    ''' branches read txtArquivo.Text directly. The two can differ, for example in surrounding
    ''' spaces, because many branches trim txtArquivo.Text.
    ''' </summary>
    Private Sub carregarArquivo(ByVal codEmpresa As Integer, ByVal arquivo As String)

        ' Records entry into this method by passing its own name, taken by reflection, with an
        ' empty message.
        gravarLogErrosProcessos("", System.Reflection.MethodBase.GetCurrentMethod().Name)
        ' Starts as Nothing so the outer Catch can tell whether a text branch opened a reader
        ' before failing and close it only then.
        Dim fsArq As System.IO.StreamReader = Nothing
        Dim lsItem As New ListViewItem
        Dim vAux As String = ""
        Dim dt As New DataTable
        ' Most XML branches share this one DataSet. A single branch runs per call, so the tables
        ' it infers come from one input file only, except in the ATENDE_NET and IPM loop, which
        ' replaces it for each file.
        Dim ds As New DataSet

        Try

            ' And binds tighter than Or here, so the "Importar XML de Substituição" test applies
            ' only to ERECHIM and BHISSDIGITAL. The other providers in this condition always take
            ' this branch. ERECHIM and BHISSDIGITAL with any other service fall through to their
            ' own branches further down.
            If vPrestadora = Enumeradores.Prestadora.PORTO_ALEGRE Or vPrestadora = Enumeradores.Prestadora.GINFES Or vPrestadora = Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS Or vPrestadora = Enumeradores.Prestadora.GNOTA Or vPrestadora = Enumeradores.Prestadora.PRONIM_WS Or vPrestadora = Enumeradores.Prestadora.BH_WS Or vPrestadora = Enumeradores.Prestadora.ISSNET Or vPrestadora = Enumeradores.Prestadora.ABACO Or vPrestadora = Enumeradores.Prestadora.JOAO_PESSOA Or vPrestadora = Enumeradores.Prestadora.ERECHIM And cbxServicos.Text = "Importar XML de Substituição" Or vPrestadora = Enumeradores.Prestadora.BHISSDIGITAL And cbxServicos.Text = "Importar XML de Substituição" Then

                With listaDados

                    ' ListView.Clear removes both items and columns, so the list is empty before
                    ' the two-column substitution layout is added.
                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("NFS-e Substituta / Tomador / Valor Serviços", 405, HorizontalAlignment.Center)
                    .Columns.Add("NFS-e Substituída / Tomador / Valor Serviços", 405, HorizontalAlignment.Center)
                    .Refresh()

                End With

                ' The substitution list is filled by lerXMLsubstituicao, not here. This branch
                ' only prepares the two 405-pixel columns it writes into.
                lerXMLsubstituicao(False)

            ElseIf vPrestadora = Enumeradores.Prestadora.ATENDE_NET Or vPrestadora = Enumeradores.Prestadora.IPM Then

                ' ATENDE_NET and IPM read every .xml file in the folder named by txtArquivo.Text,
                ' one note per file, instead of a single file.
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Lote", 50, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 90, HorizontalAlignment.Right)
                    .Columns.Add("Série RPS", 80, HorizontalAlignment.Right)
                    .Columns.Add("Número NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão", 130, HorizontalAlignment.Right)
                    .Columns.Add("Código Verificação", 150, HorizontalAlignment.Right)
                    .Columns.Add("URL NFS-e", 550, HorizontalAlignment.Left)
                    .Refresh()

                End With

                ' Directory.GetFiles throws when txtArquivo.Text is not an existing folder. That
                ' exception goes to the outer Catch, which shows the error and leaves the list
                ' with only its headers.
                Dim arquivos As String()
                Dim xc As Integer
                Dim vNumeroRPS, vSerieRps, vNumeroLote, vNumeroNFSe, vDataEmissao, vCodigoVerificacao As String

                'Aqui é lido os arquivos em um diretório
                arquivos = System.IO.Directory.GetFiles(txtArquivo.Text, "*.xml")

                If arquivos.Length > 0 Then

                    'LEITURA DO XML 
                    For xc = 0 To arquivos.Length - 1

                        ' Each file is read into a fresh DataSet, so row 0 of "retorno" belongs
                        ' to the current file.
                        ds = New DataSet
                        ds.ReadXml(arquivos(xc))

                        ' The full path is split on underscores, so the RPS number and series
                        ' depend on segment positions. For example,
                        ' "C:\ret\rps_0000000123_1_x.xml" splits into "C:\ret\rps", "0000000123",
                        ' "1", "x.xml". An underscore anywhere in the folder path shifts these
                        ' indexes, and a name with fewer than three segments throws.
                        Dim xNomeArquivo() As String = arquivos(xc).ToString.Split("_")

                        ' Val of the last ten characters strips leading zeros: "0000000123"
                        ' becomes 123, stored as the string "123". Non-numeric text gives "0"
                        ' rather than an empty string.
                        vNumeroRPS = Val(Strings.Right(xNomeArquivo(1), 10))
                        vSerieRps = xNomeArquivo(2)

                        ' Looks up NumeroLote in table RPS by RPS number, series and vCODEMPRESA.
                        ' Single quotes in the series are doubled so they stay inside the SQL
                        ' string literal.
                        vNumeroLote = pesquisa("NumeroLote", "RPS", "NumeroRps=" & vNumeroRPS & " AND SerieRps='" & vSerieRps.Replace("'", "''") & "' AND CodEmpresa=" & vCODEMPRESA)

                        ' Each value comes from row 0 of the "retorno" table, since each file
                        ' holds one note.
                        vNumeroNFSe = retornarCampoXml(ds, "retorno", 0, "numero_nfse")
                        ' Date and time are joined with a space, so this value always contains at
                        ' least the space and is never empty.
                        vDataEmissao = retornarCampoXml(ds, "retorno", 0, "data_nfse") & " " & retornarCampoXml(ds, "retorno", 0, "hora_nfse")
                        vCodigoVerificacao = retornarCampoXml(ds, "retorno", 0, "cod_verificador_autenticidade")
                        Dim vUrlNFSe As String = retornarCampoXml(ds, "retorno", 0, "link_nfse")

                        ' A file is listed only when every field, including the looked-up lote,
                        ' has a value. Files whose RPS has no lote row in the database are
                        ' silently left out.
                        If vNumeroRPS <> String.Empty And vSerieRps <> String.Empty And vNumeroLote <> String.Empty And vNumeroNFSe <> String.Empty And vDataEmissao <> String.Empty And vCodigoVerificacao <> String.Empty And vUrlNFSe <> String.Empty Then

                            lsItem = listaDados.Items.Add(vNumeroLote)

                            lsItem.SubItems.Add(vNumeroRPS)
                            lsItem.SubItems.Add(vSerieRps)
                            lsItem.SubItems.Add(vNumeroNFSe)
                            lsItem.SubItems.Add(vDataEmissao)
                            lsItem.SubItems.Add(vCodigoVerificacao)
                            lsItem.SubItems.Add(vUrlNFSe)

                        End If

                        ' The count label is updated and the form repainted after each file so
                        ' progress shows during long folder reads. The shared tail sets the final
                        ' count again.
                        lbRegistros.Text = listaDados.Items.Count.ToString & " RPS's listados."
                        Me.Refresh()

                    Next
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.SYSTEM Then

                ' SYSTEM reads one XML file and lists only notes whose RPS already has a lote
                ' recorded for codEmpresa.
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Lote", 70, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 90, HorizontalAlignment.Right)
                    .Columns.Add("Série", 50, HorizontalAlignment.Right)
                    .Columns.Add("Número NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão", 130, HorizontalAlignment.Right)
                    .Columns.Add("Valor Serviços", 110, HorizontalAlignment.Right)
                    .Columns.Add("Tomador", 300, HorizontalAlignment.Left)
                    .Columns.Add("Código Verificação", 250, HorizontalAlignment.Right)
                    .Columns.Add("Cnpj Prestador", 200, HorizontalAlignment.Right)
                    .Refresh()

                End With

                Dim vNumeroRPS, vDataEmissao, vCodigoVerificacao, vNumeroNFSe As String

                ds.ReadXml(txtArquivo.Text.Trim)
                ' Without an InfNfse table nothing is added, and the list keeps only its new
                ' column headers.
                If ds.Tables.Contains("InfNfse") Then

                    For x As Integer = 0 To ds.Tables("infNFSe").Rows.Count - 1

                        vNumeroNFSe = retornarCampoXml(ds, "infNFSe", x, "Numero").ToString
                        ' CDate accepts the XML date-time text and only the day part is kept, as
                        ' dd/MM/yyyy. A value CDate cannot parse throws into the outer Catch and
                        ' stops the whole load.
                        vDataEmissao = CDate(retornarCampoXml(ds, "infNFSe", x, "DataEmissao")).ToString("dd/MM/yyyy")
                        vCodigoVerificacao = retornarCampoXml(ds, "infNFSe", x, "CodigoVerificacao").ToString
                        ' The RPS number is the Id of InfDeclaracaoPrestacaoServico with every
                        ' "Id" substring removed. For example, "Id000123" becomes "000123", and
                        ' Val turns it into 123 in the lookup below.
                        vNumeroRPS = retornarCampoXml(ds, "InfDeclaracaoPrestacaoServico", x, "Id").ToString.Replace("Id", String.Empty)
                        ' NZ turns a missing lote into an empty string. The row index x is shared
                        ' with the other tables, which assumes each InfNfse row lines up with the
                        ' same row in InfDeclaracaoPrestacaoServico, Tomador and Valores.
                        Dim vNumeroLote As String = NZ(pesquisa("NumeroLote", "RPS", "NumeroRPS=" & Val(vNumeroRPS) & " AND SerieRPS='" & vSERIE & "' AND CodEmpresa=" & Val(codEmpresa)), "").ToString
                        Dim vSerieNota As String = vSERIE
                        Dim vRazaoSocial As String = retornarCampoXml(ds, "Tomador", x, "RazaoSocial").ToString
                        ' The provider CNPJ always comes from row 0 of CpfCnpj, so every listed
                        ' note shows the same value.
                        Dim vCnpjPrestador As String = retornarCampoXml(ds, "CpfCnpj", 0, "Cnpj").ToString
                        Dim vVlServicos As String = retornarCampoXml(ds, "Valores", x, "ValorServicos").ToString

                        ' Notes with no lote found are skipped, so the list shows only RPSs this
                        ' system has sent.
                        If Not String.IsNullOrWhiteSpace(vNumeroLote) Then

                            lsItem = listaDados.Items.Add(vNumeroLote)

                            lsItem.SubItems.Add(vNumeroRPS)
                            lsItem.SubItems.Add(vSerieNota)
                            lsItem.SubItems.Add(vNumeroNFSe)
                            lsItem.SubItems.Add($"{vDataEmissao}")
                            lsItem.SubItems.Add(Format(Convert.ToDouble(vVlServicos.Replace(".", ",")), "C").Replace("R$ ", ""))
                            lsItem.SubItems.Add(vRazaoSocial)
                            lsItem.SubItems.Add(vCodigoVerificacao)
                            lsItem.SubItems.Add(vCnpjPrestador)

                        End If
                    Next

                    Me.Refresh()

                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.INFISC_XML Then

                ' INFISC_XML also needs a lote recorded for each note. Here the RPS number used in
                ' the lookup is the note number itself.
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Lote", 70, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 90, HorizontalAlignment.Right)
                    .Columns.Add("Série", 50, HorizontalAlignment.Right)
                    .Columns.Add("Número NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão", 130, HorizontalAlignment.Right)
                    .Columns.Add("Valor Serviços", 110, HorizontalAlignment.Right)
                    .Columns.Add("Tomador", 300, HorizontalAlignment.Left)
                    .Columns.Add("Código Verificação", 250, HorizontalAlignment.Right)
                    .Refresh()

                End With

                Dim vNumeroRPS, vDataEmissao, vHoraEmissao, vCodigoVerificacao, vNumeroNFSe As String

                ds.ReadXml(txtArquivo.Text.Trim)
                ' The rows are counted in infNFSe, but every field is read from the inferred "Id"
                ' table at the same index, so both must have matching rows.
                If ds.Tables.Contains("infNFSe") Then

                    For x As Integer = 0 To ds.Tables("infNFSe").Rows.Count - 1

                        vNumeroNFSe = retornarCampoXml(ds, "Id", x, "nNFS-e").ToString
                        vDataEmissao = CDate(retornarCampoXml(ds, "Id", x, "dEmi")).ToString("dd/MM/yyyy")
                        ' The time of issue gets ":00" appended for seconds; "14:35" becomes
                        ' "14:35:00" and is shown next to the date.
                        vHoraEmissao = retornarCampoXml(ds, "Id", x, "hEmi").ToString + ":00"
                        vCodigoVerificacao = retornarCampoXml(ds, "Id", x, "refNF").ToString
                        ' nNFS-e fills both the NFS-e number and the RPS number, so the lote
                        ' lookup below searches RPS by the note number.
                        vNumeroRPS = retornarCampoXml(ds, "Id", x, "nNFS-e").ToString
                        Dim vNumeroLote As String = NZ(pesquisa("NumeroLote", "RPS", "NumeroRPS=" & Val(vNumeroRPS) & " AND SerieRPS='" & vSERIE & "' AND CodEmpresa=" & Val(codEmpresa)), "").ToString
                        Dim vSerieNota As String = vSERIE
                        Dim vRazaoSocial As String = retornarCampoXml(ds, "TomS", x, "xNome").ToString
                        Dim vVlServicos As String = retornarCampoXml(ds, "total", x, "vServ").ToString

                        If Not String.IsNullOrWhiteSpace(vNumeroLote) Then

                            lsItem = listaDados.Items.Add(vNumeroLote)

                            lsItem.SubItems.Add(vNumeroRPS)
                            lsItem.SubItems.Add(vSerieNota)
                            lsItem.SubItems.Add(vNumeroNFSe)
                            lsItem.SubItems.Add($"{vDataEmissao} {vHoraEmissao}")
                            lsItem.SubItems.Add(Format(Convert.ToDouble(vVlServicos.Replace(".", ",")), "C").Replace("R$ ", ""))
                            lsItem.SubItems.Add(vRazaoSocial)
                            lsItem.SubItems.Add(vCodigoVerificacao)

                        End If
                    Next

                    Me.Refresh()

                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.DSF_XML Then
                ' DSF_XML is streamed with XmlTextReader instead of a DataSet, reading element
                ' names and their text in document order.
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Número Lote", 110, HorizontalAlignment.Right)
                    .Columns.Add("Data Envio Lote", 110, HorizontalAlignment.Right)
                    .Columns.Add("Número NFS-e", 110, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 110, HorizontalAlignment.Right)
                    .Columns.Add("Série RPS", 110, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão RPS", 110, HorizontalAlignment.Right)
                    .Refresh()

                End With


                Using xmlDoc As New XmlTextReader(txtArquivo.Text.Trim)
                ' With no resolver set, the reader does not fetch external DTDs or entities named
                ' in the file. Ignoring whitespace keeps the text nodes limited to real values.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.WhitespaceHandling = WhitespaceHandling.None
                Dim nomeElemento, valorElemento As String
                Dim Found As Boolean
                Dim vNumeroLote As String = ""
                Dim vDataEnvioLote As String = ""
                Dim vNumeroRPS As String = ""
                Dim vSerieRPS As String = ""
                Dim vDataEmissaoRPS As String = ""
                Dim vNumeroNFSe As String = ""

                ' Found marks that a full RPS has been collected. It is set when DataEmissaoRPS
                ' arrives and cleared once the row is added.
                Found = False
                While xmlDoc.Read()
                    Select Case xmlDoc.NodeType
                        Case XmlNodeType.Element

                            ' Only the latest element name is kept, so each text node is assigned
                            ' to the element that directly encloses it.
                            nomeElemento = xmlDoc.Name
                        Case XmlNodeType.Text
                            valorElemento = xmlDoc.Value.Trim

                            ' The values are collected into variables that persist across records.
                            ' The lote number and send date read once near the top are reused for
                            ' every following RPS, and each RPS must end with DataEmissaoRPS for
                            ' its row to be written.
                            If Not Found Then
                                If nomeElemento = "NumeroLote" Then
                                    vNumeroLote = valorElemento
                                ElseIf nomeElemento = "DataEnvioLote" Then
                                    ' The "T" separator of an XML date-time is replaced by a space
                                    ' so CDate can parse it below.
                                    vDataEnvioLote = valorElemento.Replace("T", " ")
                                ElseIf nomeElemento = "NumeroNFe" Then
                                    vNumeroNFSe = valorElemento
                                ElseIf nomeElemento = "NumeroRPS" Then
                                    vNumeroRPS = valorElemento
                                ElseIf nomeElemento = "SerieRPS" Then
                                    vSerieRPS = valorElemento
                                ElseIf nomeElemento = "DataEmissaoRPS" Then
                                    vDataEmissaoRPS = valorElemento
                                    Found = True
                                End If
                            End If

                            If Found Then

                                ' Both dates must parse with CDate. If DataEnvioLote never appears
                                ' before the first DataEmissaoRPS, CDate gets an empty string,
                                ' throws, and the outer Catch ends the load.
                                lsItem = listaDados.Items.Add(vNumeroLote)
                                lsItem.SubItems.Add(Format(CDate(vDataEnvioLote), "dd/MM/yyyy HH:mm:ss"))
                                lsItem.SubItems.Add(vNumeroNFSe)
                                lsItem.SubItems.Add(vNumeroRPS)
                                lsItem.SubItems.Add(vSerieRPS)
                                lsItem.SubItems.Add(Format(CDate(vDataEmissaoRPS), "dd/MM/yyyy HH:mm:ss"))
                                Found = False
                            End If

                    End Select

                End While
                End Using

                Me.Refresh()

            ElseIf vPrestadora = Enumeradores.Prestadora.ISSWEB Then


                ' ISSWEB is a fixed-width text file read line by line from arquivo.
                fsArq = New StreamReader(arquivo)
                ' An empty file makes ReadLine return Nothing, and TrimEnd then throws, which ends
                ' in the outer Catch. Only the first line is trimmed.
                vAux = fsArq.ReadLine().TrimEnd()
                If vAux <> String.Empty Then
                    Dim x_Empresa As String = ""
                    Dim x_Rps As String = ""
                    Dim x_Serie As String = ""
                    Dim x_NumeroNota As String = ""
                    Dim x_Codigo_verificacao As String = ""
                    Dim x_Dt_Emissao As String = ""


                    With listaDados

                        .Clear()
                        .Columns.Clear()
                        .GridLines = True
                        .FullRowSelect = True
                        .View = View.Details
                        .HeaderStyle = ColumnHeaderStyle.Nonclickable
                        .Columns.Add("N° Lote", 110, HorizontalAlignment.Right)
                        .Columns.Add("Código", 88, HorizontalAlignment.Left)
                        .Columns.Add("CPF/CNPJ Tomador", 130, HorizontalAlignment.Right)
                        .Columns.Add("Número RPS", 120, HorizontalAlignment.Right)
                        .Columns.Add("Série", 115, HorizontalAlignment.Right)
                        .Columns.Add("Número NFSe", 120, HorizontalAlignment.Right)
                        .Columns.Add("Data Emissão NFSe", 130, HorizontalAlignment.Right)
                        .Refresh()

                    End With


                    ' In VB a string compared with Nothing is compared as an empty string. The
                    ' loop therefore stops both at the end of the file and at the first blank
                    ' line, and any records after a blank line are not read.
                    While vAux <> Nothing
                        ' Mid is 1-based and returns shorter or empty text past the end of a line
                        ' instead of throwing. Positions 1-2, 3-16, 17-24, 25-34, 35-42 and 43-50
                        ' give the six fields.
                        x_Empresa = Mid(vAux, 1, 2)
                        x_Rps = Mid(vAux, 3, 14)
                        x_Serie = Mid(vAux, 17, 8)
                        x_NumeroNota = Mid(vAux, 25, 10).Trim
                        x_Codigo_verificacao = Mid(vAux, 35, 8)
                        x_Dt_Emissao = Mid(vAux, 43, 8)

                        ' The item text is the verification code slice, followed by the company,
                        ' RPS, zero-padded series, note number and Val of the date slice. The last
                        ' column is always today's date, not a value from the file.
                        lsItem = listaDados.Items.Add(x_Codigo_verificacao)
                        With lsItem
                            .SubItems.Add(x_Empresa)
                            .SubItems.Add(x_Rps)
                            ' The series is padded to ten characters with zeros; "1" becomes
                            ' "0000000001".
                            .SubItems.Add(x_Serie.ToString.PadLeft(10, "0"))
                            .SubItems.Add(x_NumeroNota)
                            .SubItems.Add(Val(x_Dt_Emissao))
                            .SubItems.Add(Format(Date.Today, "dd/MM/yyyy"))
                        End With
                        vAux = fsArq.ReadLine()
                    End While
                    ' The reader is closed here and again after the If. Closing an already closed
                    ' StreamReader does not throw, so the second call only matters when the first
                    ' line was empty.
                    fsArq.Close()
                    lbMensagem.Text = ""
                    lbMensagem.Refresh()
                    Me.Refresh()
                End If
                fsArq.Close()

            ElseIf vPrestadora = Enumeradores.Prestadora.ISS Then


                ' ISS reads the whole file at once and splits it into records whose fields are
                ' separated by pipes.
                fsArq = New StreamReader(arquivo)
                vAux = fsArq.ReadToEnd().ToString()
                If vAux <> String.Empty Then
                    Dim x_Empresa As String = ""
                    Dim x_Rps As String = ""
                    Dim x_Serie As String = ""
                    Dim x_Codigo_verificacao As String = ""
                    Dim vFile() As String = Nothing


                    With listaDados

                        .Clear()
                        .Columns.Clear()
                        .GridLines = True
                        .FullRowSelect = True
                        .View = View.Details
                        .HeaderStyle = ColumnHeaderStyle.Nonclickable
                        .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                        .Columns.Add("Número Rps", 100, HorizontalAlignment.Right)
                        .Columns.Add("Série", 60, HorizontalAlignment.Left)
                        .Columns.Add("Número Nfse", 130, HorizontalAlignment.Right)
                        .Columns.Add("Código Verificação", 150, HorizontalAlignment.Right)
                        .Columns.Add("Dt Emissão Nfs-e", 130, HorizontalAlignment.Right)
                        .Refresh()

                    End With

                    ' The text is cut at line breaks. Only records whose first field, trimmed, is
                    ' "T2" are listed, and those need at least 24 fields or the index below throws
                    ' into the outer Catch.
                    vFile = vAux.Split(vbCrLf)

                    For u As Integer = 0 To vFile.Length - 1
                        Dim vLinha() As String = vFile(u).Split("|"c)
                        If (vLinha(0).Trim = "T2") Then
                            ' Field 22 goes to x_Empresa and field 21 to the verification code.
                            ' The series always comes from vSERIE, and the date column is today's
                            ' date rather than a value from the file.
                            x_Empresa = vLinha(22).ToString().Trim()
                            x_Serie = vSERIE
                            x_Rps = vLinha(1).ToString().Trim
                            x_Codigo_verificacao = vLinha(21).ToString().Trim()
                            Dim x_lote = vLinha(23).ToString().Trim()

                            ' The item text is the form's company code. The RPS number sits in the
                            ' third subitem and is passed through Val, so leading zeros disappear.
                            lsItem = listaDados.Items.Add(vCODEMPRESA)
                            With lsItem
                                .SubItems.Add(Val(x_Empresa))
                                .SubItems.Add(x_Serie)
                                .SubItems.Add(Val(x_Rps))
                                .SubItems.Add(x_Codigo_verificacao)
                                .SubItems.Add(Format(Date.Today, "dd/MM/yyyy"))
                            End With

                        End If
                    Next

                    fsArq.Close()
                    lbMensagem.Text = ""
                    lbMensagem.Refresh()
                    Me.Refresh()
                End If
                fsArq.Close()

            ElseIf vPrestadora = Enumeradores.Prestadora.DEISS Then


                ' DEISS is also pipe-separated text, but every piece other than a lone line feed
                ' is treated as a record.
                fsArq = New StreamReader(arquivo)
                vAux = fsArq.ReadToEnd().ToString()
                If vAux <> String.Empty Then
                    Dim vEmp As String = ""
                    Dim vCnpjTomador As String = ""
                    Dim x_Rps As String = ""
                    Dim x_Serie As String = ""
                    Dim x_Codigo_verificacao As String = ""
                    Dim x_CodRetorno As String = ""
                    Dim x_DtRetorno As String = ""
                    Dim vFile() As String = Nothing

                    With listaDados

                        .Clear()
                        .Columns.Clear()
                        .GridLines = True
                        .FullRowSelect = True
                        .View = View.Details
                        .HeaderStyle = ColumnHeaderStyle.Nonclickable
                        .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                        .Columns.Add("CPF/CNPJ Tomador", 130, HorizontalAlignment.Right)
                        .Columns.Add("Número Rps", 100, HorizontalAlignment.Right)
                        .Columns.Add("Série", 60, HorizontalAlignment.Left)
                        .Columns.Add("Número Nfse", 130, HorizontalAlignment.Right)
                        .Columns.Add("Código Verificação", 150, HorizontalAlignment.Right)
                        .Columns.Add("Status", 50, HorizontalAlignment.Right)
                        .Columns.Add("Dt Emissão Nfs-e", 130, HorizontalAlignment.Right)
                        .Refresh()

                    End With

                    vFile = vAux.Split(vbCrLf)
                    For u As Integer = 0 To vFile.Length - 1
                        Dim vLinha As String = vFile(u)
                        Dim vLinha2() As String = vLinha.Split("|"c)
                        ' Any piece that is not a lone line feed, even an empty or short one, is
                        ' parsed. Each must have at least 35 pipe fields, or the indexing throws
                        ' into the outer Catch.
                        If Not vLinha.Equals(vbLf) Then
                            vEmp = vLinha2(34).ToString().Trim()
                            x_Rps = vLinha2(22).ToString.Trim
                            vCnpjTomador = vLinha2(3).ToString().Trim()
                            x_Serie = vSERIE
                            x_Codigo_verificacao = vLinha2(5).ToString().Trim()
                            x_CodRetorno = vLinha2(7).ToString().Trim()
                            x_DtRetorno = vLinha2(6).ToString().Trim()
                            ' Field 6 is regrouped from yyyyMMdd, one skipped character, then
                            ' HHmmss into yyyy/MM/dd HH:mm:ss. Characters 1-4, 5-6 and 7-8 form
                            ' the date, and 10-11, 12-13 and 14-15 form the time.
                            x_DtRetorno = Mid(x_DtRetorno, 1, 4) & "/" & Mid(x_DtRetorno, 5, 2) & "/" & Mid(x_DtRetorno, 7, 2) & " " & Mid(x_DtRetorno, 10, 2) & ":" & Mid(x_DtRetorno, 12, 2) & ":" & Mid(x_DtRetorno, 14, 2)
                            lsItem = listaDados.Items.Add(vCODEMPRESA)
                            With lsItem
                                .SubItems.Add(vEmp)
                                .SubItems.Add(Val(vCnpjTomador))
                                .SubItems.Add(x_Serie)
                                .SubItems.Add(Val(x_Codigo_verificacao))
                                .SubItems.Add(x_CodRetorno)
                                ' Field 22 drives the status column: the letter "N" shows "A", and
                                ' any other value shows "C".
                                .SubItems.Add(If(x_Rps = "N", "A", "C"))
                                .SubItems.Add(x_DtRetorno)
                            End With
                        End If
                    Next
                    fsArq.Close()
                    lbMensagem.Text = ""
                    lbMensagem.Refresh()
                    Me.Refresh()

                End If
                fsArq.Close()

            ElseIf vPrestadora = Enumeradores.Prestadora.WEBISS OrElse vPrestadora = Enumeradores.Prestadora.TINUS_XML OrElse vPrestadora = Enumeradores.Prestadora.SOLUCAO_PUBLICA Then

                ' WEBISS, TINUS_XML and SOLUCAO_PUBLICA share one ABRASF-style reading: one row
                ' per InfNfse, with the RPS number and series read from IdentificacaoRps at the
                ' same index.
                Dim xc As Integer

                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable

                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("Número Rps", 100, HorizontalAlignment.Right)
                    .Columns.Add("Série", 60, HorizontalAlignment.Left)
                    .Columns.Add("Número Nfse", 130, HorizontalAlignment.Right)
                    .Columns.Add("Código Verificação", 150, HorizontalAlignment.Right)
                    .Columns.Add("Dt Emissão Nfs-e", 130, HorizontalAlignment.Right)

                    .Refresh()

                End With

                ds.ReadXml(txtArquivo.Text)

                ' Without an InfNfse table the list stays empty under its headers, and the buttons
                ' are still enabled later when the file exists.
                If ds.Tables.Contains("InfNfse") Then

                    For xc = 0 To ds.Tables("InfNfse").Rows.Count - 1

                        lsItem = listaDados.Items.Add(vCODEMPRESA)
                        With lsItem
                            .SubItems.Add(retornarCampoXml(ds, "IdentificacaoRps", xc, "Numero"))

                            Dim vSerie As String = retornarCampoXml(ds, "IdentificacaoRps", xc, "Serie")

                            ' A blank or missing series in the file falls back to the configured
                            ' vSERIE.
                            .SubItems.Add(If(String.IsNullOrWhiteSpace(vSerie), vSERIE, vSerie))

                            .SubItems.Add(retornarCampoXml(ds, "InfNfse", xc, "Numero"))
                            .SubItems.Add(retornarCampoXml(ds, "InfNfse", xc, "CodigoVerificacao"))
                            ' The date must be parseable by CDate and is shown with seconds; a bad
                            ' value stops the whole load in the outer Catch.
                            .SubItems.Add(CDate(retornarCampoXml(ds, "InfNfse", xc, "DataEmissao")).ToString("dd/MM/yyyy HH:mm:ss"))
                        End With

                    Next

                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.BHISSDIGITAL Then
                ' The file is rewritten in place before reading. With formatting disabled the tags
                ' sit next to each other, so the two Replace calls rename an inner <Endereco>
                ' nested directly in another <Endereco> to <Rua>, which keeps the inferred tables
                ' distinct. The saved file no longer has the pair, so a second load finds nothing
                ' to replace.
                XDocument.Parse(XDocument.Load(txtArquivo.Text.Trim).ToString(SaveOptions.DisableFormatting).Replace("<Endereco><Endereco>", "<Endereco><Rua>").Replace("</Endereco><Numero>", "</Rua><Numero>")).Save(txtArquivo.Text.Trim)

                ds.ReadXml(txtArquivo.Text.Trim)

                Dim XC As Integer

                ' The check counts notes without an RPS as InfNfse rows minus IdentificacaoRps
                ' rows. For example, 5 notes and 4 RPS identifications give 1 and cancel the load;
                ' equal counts give 0 and continue.
                Dim nfseSemRps As Integer = (If(ds.Tables.Contains("InfNfse"), ds.Tables("InfNfse").Rows.Count, 0) - If(ds.Tables.Contains("IdentificacaoRps"), ds.Tables("IdentificacaoRps").Rows.Count, 0))

                If nfseSemRps > 0 Then
                    MsgBox($"Arquivo incorreto.{vbCrLf}O retorno '{Path.GetFileName(txtArquivo.Text.Trim)}' contém {nfseSemRps} NFSe(s) sem vínculo com RPS.{vbCrLf}Por favor, verifique!", vbCritical, "Informação")
                    lbMensagem.Text = "Processo Cancelado!"
                    Me.Refresh()
                    ' Exit Sub skips the shared tail, so the buttons and the count label keep
                    ' their previous state.
                    Exit Sub
                End If

                ' This branch does not clear the list or set columns, so rows are appended to
                ' whatever listaDados already holds. Rows are paired by index across
                ' IdentificacaoRps, InfNfse and TomadorServico.
                For XC = 0 To ds.Tables("InfNfse").Rows.Count - 1

                    lsItem = listaDados.Items.Add(vCODEMPRESA)
                    With lsItem
                        .SubItems.Add(ds.Tables("IdentificacaoRps").Rows(XC).Item("Numero"))
                        .SubItems.Add(ds.Tables("IdentificacaoRps").Rows(XC).Item("Serie"))
                        .SubItems.Add(ds.Tables("InfNfse").Rows(XC).Item("Numero"))
                        .SubItems.Add(ds.Tables("InfNfse").Rows(XC).Item("CodigoVerificacao"))
                        ' The XML date-time is shown as text, with "T" replaced by a space and no
                        ' reformatting.
                        .SubItems.Add(ds.Tables("InfNfse").Rows(XC).Item("DataEmissao").ToString.Replace("T", " "))
                        .SubItems.Add(ds.Tables("TomadorServico").Rows(XC).Item("RazaoSocial"))
                    End With

                Next

            ElseIf vPrestadora = Enumeradores.Prestadora.NFSE_NACIONAL Then
                Dim xc As Integer

                ds.ReadXml(txtArquivo.Text.Trim)
                ' The Cabecalho table marks a valid file, but rows are counted in NFe. ChaveNFe
                ' and ChaveRPS are read at the same index, so all three must line up.
                If ds.Tables.Contains("Cabecalho") Then

                    For xc = 0 To ds.Tables("NFe").Rows.Count - 1

                        lsItem = listaDados.Items.Add(vCODEMPRESA)
                        With lsItem

                            .SubItems.Add(ds.Tables("ChaveNFe").Rows(xc).Item("NumeroNFe"))
                            .SubItems.Add(ds.Tables("ChaveNFe").Rows(xc).Item("CodigoVerificacao"))
                            .SubItems.Add(Format(CDate(ds.Tables("NFe").Rows(xc).Item("DataEmissaoNFe")), "dd/MM/yyyy HH:mm:ss"))
                            .SubItems.Add(ds.Tables("ChaveRPS").Rows(xc).Item("SerieRPS"))
                            .SubItems.Add(ds.Tables("ChaveRPS").Rows(xc).Item("NumeroRPS"))

                        End With

                    Next

                Else
                    ' An invalid file resets the screen. Processar is disabled, Buscar enabled,
                    ' the list reloaded empty by carregarListaRetornoEmBranco and the count set to
                    ' zero before leaving, so the shared tail does not re-enable processing.
                    MsgBox("Arquivo Incorreto!", vbCritical, "Erro")
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Color.Red
                    btnProcessar.Enabled = False
                    btnBuscar.Enabled = True
                    carregarListaRetornoEmBranco()
                    btnCancelar.Enabled = True
                    lbRegistros.Text = "0 Rps's listados."
                    Me.Refresh()
                    Exit Sub

                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.SAO_PAULO_WS Then


                ' SAO_PAULO_WS is a fixed-width text file. Only lines that start with "2" after
                ' trimming are detail records.
                fsArq = New StreamReader(arquivo)
                vAux = fsArq.ReadToEnd().ToString()

                Dim lstXml() As String = vAux.Split(vbCrLf)

                If vAux <> String.Empty Then
                    Dim x_Empresa As String = ""
                    Dim x_Rps As String = ""
                    Dim x_Serie As String = ""
                    Dim x_NumeroNota As String = ""
                    Dim x_Codigo_verificacao As String = ""
                    Dim x_Dt_Emissao As String = ""

                    With listaDados

                        .Clear()
                        .Columns.Clear()
                        .GridLines = True
                        .FullRowSelect = True
                        .View = View.Details
                        .HeaderStyle = ColumnHeaderStyle.Nonclickable
                        .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                        .Columns.Add("Número Rps", 100, HorizontalAlignment.Right)
                        .Columns.Add("Série", 60, HorizontalAlignment.Left)
                        .Columns.Add("Número Nfse", 130, HorizontalAlignment.Right)
                        .Columns.Add("Código Verificação", 150, HorizontalAlignment.Right)
                        .Columns.Add("Dt Emissão Nfs-e", 130, HorizontalAlignment.Right)
                        .Columns.Add("CPF/CNPJ Tomador", 100, HorizontalAlignment.Right)
                        .Refresh()

                    End With

                    For i As Integer = 0 To lstXml.Length - 1
                        Dim linhaXml = lstXml(i)
                        If (linhaXml.Trim.StartsWith("2")) Then

                            ' These are 1-based Mid positions: company from 50 (5 chars), RPS from
                            ' 38 (1 char), series from 7 (4 chars), note number from 25 (8 chars)
                            ' and a 14-character value from 11. Lines that are too short yield
                            ' empty fields rather than errors.
                            x_Empresa = Mid(linhaXml, 50, 5).Trim
                            x_Rps = Mid(linhaXml, 38, 1).Trim
                            x_Serie = Mid(linhaXml, 7, 4).Trim
                            x_NumeroNota = Mid(linhaXml, 25, 8).Trim
                            x_Codigo_verificacao = Mid(linhaXml, 11, 14).Trim

                            ' The 14 characters are regrouped as yyyy/MM/dd HH:mm:ss, with
                            ' characters 1-4, 5-6 and 7-8 as the date and 9-10, 11-12 and 13-14 as
                            ' the time.
                            x_Codigo_verificacao = Mid(x_Codigo_verificacao, 1, 4) & "/" & Mid(x_Codigo_verificacao, 5, 2) & "/" & Mid(x_Codigo_verificacao, 7, 2) & " " & Mid(x_Codigo_verificacao, 9, 2) & ":" & Mid(x_Codigo_verificacao, 11, 2) & ":" & Mid(x_Codigo_verificacao, 13, 2)

                            ' The value at position 520 is read only when the line is at least
                            ' that long; otherwise Mid returns an empty string.
                            x_Dt_Emissao = Mid(linhaXml, 520, 14).Trim

                            lsItem = listaDados.Items.Add(vCODEMPRESA)
                            With lsItem

                                .SubItems.Add(Val(x_Empresa))
                                .SubItems.Add(x_Rps)
                                .SubItems.Add(Val(x_Serie))
                                .SubItems.Add(x_NumeroNota)
                                .SubItems.Add(x_Codigo_verificacao)
                                .SubItems.Add(x_Dt_Emissao)
                            End With
                        End If
                    Next

                    fsArq.Close()
                    lbMensagem.Text = ""
                    lbMensagem.Refresh()
                    Me.Refresh()
                End If
                fsArq.Close()

            ElseIf vPrestadora = Enumeradores.Prestadora.BARUERI Then

                ' BARUERI uses the same "2"-prefixed detail lines as SAO_PAULO_WS, but at
                ' different positions, and without the column at position 520.
                fsArq = New StreamReader(arquivo)
                vAux = fsArq.ReadToEnd().ToString()

                Dim lstXml() As String = vAux.Split(vbCrLf)

                If vAux <> String.Empty Then

                    Dim x_Empresa As String = ""
                    Dim x_Rps As String = ""
                    Dim x_Serie As String = ""
                    Dim x_NumeroNota As String = ""
                    Dim x_Codigo_verificacao As String = ""

                    With listaDados

                        .Clear()
                        .Columns.Clear()
                        .GridLines = True
                        .FullRowSelect = True
                        .View = View.Details
                        .HeaderStyle = ColumnHeaderStyle.Nonclickable
                        .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                        .Columns.Add("Número Rps", 100, HorizontalAlignment.Right)
                        .Columns.Add("Série", 60, HorizontalAlignment.Left)
                        .Columns.Add("Número Nfse", 130, HorizontalAlignment.Right)
                        .Columns.Add("Código Verificação", 150, HorizontalAlignment.Right)
                        .Columns.Add("Dt Emissão Nfs-e", 130, HorizontalAlignment.Right)
                        .Refresh()

                    End With

                    For i As Integer = 0 To lstXml.Length - 1
                        Dim linhaXml = lstXml(i)
                        If (linhaXml.Trim.StartsWith("2")) Then
                            ' The positions are 56 (10 chars), 52 (4), 8 (6), 28 (24) and a
                            ' 14-character value from 14 that is regrouped into yyyy/MM/dd
                            ' HH:mm:ss below.
                            x_Empresa = Mid(linhaXml, 56, 10).Trim
                            x_Rps = Mid(linhaXml, 52, 4).Trim
                            x_Serie = Mid(linhaXml, 8, 6).Trim
                            x_NumeroNota = Mid(linhaXml, 28, 24).Trim
                            x_Codigo_verificacao = Mid(linhaXml, 14, 14).Trim

                            x_Codigo_verificacao = Mid(x_Codigo_verificacao, 1, 4) & "/" & Mid(x_Codigo_verificacao, 5, 2) & "/" & Mid(x_Codigo_verificacao, 7, 2) & " " & Mid(x_Codigo_verificacao, 9, 2) & ":" & Mid(x_Codigo_verificacao, 11, 2) & ":" & Mid(x_Codigo_verificacao, 13, 2)

                            lsItem = listaDados.Items.Add(vCODEMPRESA)
                            With lsItem

                                .SubItems.Add(Val(x_Empresa))
                                .SubItems.Add(x_Rps)
                                .SubItems.Add(Val(x_Serie))
                                .SubItems.Add(x_NumeroNota)
                                .SubItems.Add(x_Codigo_verificacao)
                            End With
                        End If
                    Next
                    fsArq.Close()
                    lbMensagem.Text = ""
                    lbMensagem.Refresh()
                    Me.Refresh()
                End If
                fsArq.Close()
            ElseIf vPrestadora = Enumeradores.Prestadora.SIAT Then
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("CodEmpresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("NumeroRps", 100, HorizontalAlignment.Right)
                    .Columns.Add("NumeroNfse", 130, HorizontalAlignment.Right)
                    .Columns.Add("CodigoVerificacao", 150, HorizontalAlignment.Right)
                    .Columns.Add("DataEmissaoNfse", 130, HorizontalAlignment.Right)
                    .Columns.Add("Tomador", 300, HorizontalAlignment.Right)
                    .Columns.Add("URL NFS-e", 300, HorizontalAlignment.Right)
                    .Refresh()

                End With

                ' The comparison ignores case, so ".XML" or ".Xml" files are read as XML too.
                If System.IO.Path.GetExtension(arquivo).Equals(".xml", StringComparison.OrdinalIgnoreCase) Then

                    Using dttSIAT = New DataSet

                        dttSIAT.ReadXml(arquivo)

                        ' Rows are counted in tcNFE, and the values are read at the same index
                        ' from tcInfNFE and tcInfTmd.
                        For i As Integer = 0 To dttSIAT.Tables("tcNFE").Rows.Count - 1
                            lsItem = listaDados.Items.Add(vCODEMPRESA)
                            With lsItem
                                .SubItems.Add(retornarCampoXml(dttSIAT, "tcInfNFE", i, "tsNumRps"))
                                .SubItems.Add(retornarCampoXml(dttSIAT, "tcInfNFE", i, "tsNumNot"))
                                .SubItems.Add(retornarCampoXml(dttSIAT, "tcInfNFE", i, "tsCodVer"))
                                .SubItems.Add(retornarCampoXml(dttSIAT, "tcInfNFE", i, "tsDatEms"))
                                .SubItems.Add(retornarCampoXml(dttSIAT, "tcInfTmd", i, "tsNomTmd"))

                                ' SubItems(0) is the item's own text, so SubItems(2) is the second
                                ' value added, the note number from tsNumNot. The configured URL
                                ' template gets the company's municipal registration in place of
                                ' {IM} and that number in place of {NFSE}.
                                Dim vUrl As String = dadosConfigurador.UrlAutenticidade.Replace("{IM}", dadosEmpresa.IM).Replace("{NFSE}", lsItem.SubItems(2).Text)
                                .SubItems.Add(vUrl)

                            End With

                        Next

                    End Using

                Else

                    fsArq = New StreamReader(arquivo)
                    vAux = fsArq.ReadLine().TrimEnd()

                    If Not String.IsNullOrWhiteSpace(vAux) Then

                        Dim vDadosEmpresa As String = ""
                        Dim vDtEmissao As String = ""
                        Dim vNumeroNota As String = ""
                        Dim vCodigoAutenticidade As String = ""
                        Dim vTomador As String = ""

                        ' As in the other text loops, comparing with Nothing also stops at the
                        ' first blank line.
                        While vAux <> Nothing
                            If vAux.StartsWith("NFE2") Then

                                ' These are 1-based Mid positions: 21-30, 11-20, 42-49, 31-40, and
                                ' 50 to the end of the line.
                                vDadosEmpresa = Mid(vAux, 21, 10).Trim
                                vNumeroNota = Mid(vAux, 11, 10).Trim
                                vCodigoAutenticidade = Mid(vAux, 42, 8).Trim
                                vTomador = Mid(vAux, 31, 10).Trim
                                vDtEmissao = Mid(vAux, 50, 100).Trim

                                lsItem = listaDados.Items.Add(vCODEMPRESA)
                                With lsItem
                                    .SubItems.Add(vDadosEmpresa.ToString.PadLeft(10, "0"))
                                    .SubItems.Add(Val(vNumeroNota))
                                    .SubItems.Add(vTomador)
                                    ' The eight characters from position 42 are read as yyyyMMdd,
                                    ' turned into "yyyy/MM/dd 00:00:00" for CDate, and shown as
                                    ' dd/MM/yyyy HH:mm:ss. Text that is not a date throws into the
                                    ' outer Catch.
                                    .SubItems.Add(Format(CDate(Mid(vCodigoAutenticidade, 1, 4) & "/" & Mid(vCodigoAutenticidade, 5, 2) & "/" & Mid(vCodigoAutenticidade, 7, 2) & " 00:00:00"), "dd/MM/yyyy HH:mm:ss")) 'CodigoAutenticidade
                                    .SubItems.Add(vDtEmissao)

                                    ' The URL here uses the raw trimmed note number, not the Val
                                    ' form shown in the list.
                                    Dim vUrl As String = dadosConfigurador.UrlAutenticidade.Replace("{IM}", dadosEmpresa.IM).Replace("{NFSE}", vNumeroNota)
                                    .SubItems.Add(vUrl)
                                End With

                            End If
                            vAux = fsArq.ReadLine()
                        End While
                        fsArq.Close()
                    End If
                    fsArq.Close()

                End If

                lbMensagem.Text = ""
                lbMensagem.Refresh()
                Me.Refresh()

            ElseIf vPrestadora = Enumeradores.Prestadora.DIGITAL_ISS Then

                ' DIGITAL_ISS neither clears nor rebuilds the columns, so rows are appended under
                ' the current layout.
                Dim xc As Int32
                ds.ReadXml(txtArquivo.Text.Trim)

                For xc = 0 To ds.Tables("nf-e").Rows.Count - 1

                    lsItem = listaDados.Items.Add(vCODEMPRESA)

                    With lsItem

                        ' When correlacao cannot be read as text, for example when the column is
                        ' missing or the value is DBNull, the row just added is removed and the
                        ' note skipped. No error is shown.
                        Try
                            .SubItems.Add(ds.Tables("nf-e").Rows(xc).Item("correlacao"))
                        Catch ex As Exception
                            lsItem.Remove()
                            Continue For
                        End Try

                        ' The series column depends on the company's Unidade: "606" and "326" show
                        ' "RPS", "336" shows vSERIE, and any other value shows "A".
                        If (dadosEmpresa.Unidade = "606" Or dadosEmpresa.Unidade = "326") Then
                            .SubItems.Add("RPS")
                        ElseIf dadosEmpresa.Unidade = "336" Then
                            .SubItems.Add(vSERIE)
                        Else
                            .SubItems.Add("A")
                        End If

                        .SubItems.Add(ds.Tables("nf-e").Rows(xc).Item("numero"))
                        .SubItems.Add(ds.Tables("nf-e").Rows(xc).Item("senha"))
                        .SubItems.Add(ds.Tables("nf-e").Rows(xc).Item("prestacao").ToString)
                        ' The tomador table is read at the same index as nf-e, so each note must
                        ' have a matching tomador row.
                        .SubItems.Add(ds.Tables("tomador").Rows(xc).Item("nome").ToString.ToUpper)


                    End With

                Next

            ElseIf vPrestadora = Enumeradores.Prestadora.SIAPPA Then

                ' The file text has accents and special characters removed in memory before
                ' parsing. Unlike the BHISSDIGITAL rewrite, the file on disk is left unchanged.
                Dim sr As StringReader = New StringReader(removerCaracteresEspeciais(RemoveAcentos(File.ReadAllText(txtArquivo.Text.Trim))))

                ds.ReadXml(sr)

                Dim numeroLote As String = ""
                ' The lote value comes from row 0 of the header table and is repeated on every
                ' detail row.
                numeroLote = retornarCampoXml(ds, "cabecalho", 0, "CabBlocoPreNFSe")

                ' The list is not cleared here. One row is added per RegDetalhe, with each field
                ' trimmed.
                For xc As Integer = 0 To ds.Tables("RegDetalhe").Rows.Count - 1

                    lsItem = listaDados.Items.Add(vCODEMPRESA)
                    With lsItem

                        .SubItems.Add(numeroLote) 'Numero do Lote
                        .SubItems.Add(ds.Tables("RegDetalhe").Rows(xc).Item("PreNFSEDetSeq").ToString.Trim)
                        .SubItems.Add(ds.Tables("RegDetalhe").Rows(xc).Item("PreNFSEDetCodValidacao").ToString.Trim)
                        .SubItems.Add(ds.Tables("RegDetalhe").Rows(xc).Item("PreNFSEDetNFSENumero").ToString.Trim)
                        .SubItems.Add(ds.Tables("RegDetalhe").Rows(xc).Item("PreNFSEDetNFSEEspecie").ToString.Trim)
                        .SubItems.Add(ds.Tables("RegDetalhe").Rows(xc).Item("PreNFSEDetNFSEAtividade").ToString.Trim)
                        .SubItems.Add(ds.Tables("RegDetalhe").Rows(xc).Item("PreNFSEDetNFSEMesPA").ToString.Trim)
                        .SubItems.Add(ds.Tables("RegDetalhe").Rows(xc).Item("PreNFSEDetNFSEAnoPA").ToString.Trim)

                    End With

                Next

            ElseIf vPrestadora = Enumeradores.Prestadora.SAO_PAULO_SP Then


                ' SAO_PAULO_SP is fixed-width text. Lines that start with "2" are details, and the
                ' first line is trimmed and must not be blank.
                fsArq = New StreamReader(arquivo)
                vAux = fsArq.ReadLine().TrimEnd()

                If Not String.IsNullOrWhiteSpace(vAux) Then

                    Dim x_Empresa As String = ""
                    Dim x_Codigo_verificacao As String = ""
                    Dim x_NumeroNota As String = ""
                    Dim x_Dt_Emissao As String = ""
                    Dim x_Rps As String = ""


                    With listaDados

                        .Clear()
                        .Columns.Clear()
                        .GridLines = True
                        .FullRowSelect = True
                        .View = View.Details
                        .HeaderStyle = ColumnHeaderStyle.Nonclickable
                        .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                        .Columns.Add("Número Rps", 100, HorizontalAlignment.Right)
                        .Columns.Add("Série", 60, HorizontalAlignment.Left)
                        .Columns.Add("Número Nfse", 130, HorizontalAlignment.Right)
                        .Columns.Add("Código Verificação", 150, HorizontalAlignment.Right)
                        .Columns.Add("Dt Emissão Nfs-e", 130, HorizontalAlignment.Right)
                        .Refresh()

                    End With

                    While vAux <> Nothing

                        If vAux.StartsWith("2") Then

                            ' These are 1-based Mid positions: 42 (12 chars), 37 (5), 2 (8), 10
                            ' (14) and 24 (8). The value in x_Empresa is zero-padded to ten
                            ' characters when shown.
                            x_Empresa = Mid(vAux, 42, 12).Trim
                            x_Codigo_verificacao = Mid(vAux, 37, 5).Trim
                            x_NumeroNota = Mid(vAux, 2, 8).Trim
                            x_Rps = Mid(vAux, 10, 14).Trim
                            x_Dt_Emissao = Mid(vAux, 24, 8).Trim

                            lsItem = listaDados.Items.Add(vCODEMPRESA)
                            With lsItem
                                .SubItems.Add(x_Empresa.ToString.PadLeft(10, "0"))
                                .SubItems.Add(x_Codigo_verificacao)
                                .SubItems.Add(Val(x_NumeroNota))
                                .SubItems.Add(x_Dt_Emissao)
                                ' The 14 characters in x_Rps are read as yyyyMMddHHmmss, passed to
                                ' CDate as yyyy/MM/dd HH:mm:ss and shown as dd/MM/yyyy HH:mm:ss.
                                ' Text that is not a date throws into the outer Catch.
                                .SubItems.Add(Format(CDate(Mid(x_Rps, 1, 4) & "/" & Mid(x_Rps, 5, 2) & "/" & Mid(x_Rps, 7, 2) & " " & Mid(x_Rps, 9, 2) & ":" & Mid(x_Rps, 11, 2) & ":" & Mid(x_Rps, 13, 2)), "dd/MM/yyyy HH:mm:ss"))

                            End With
                        End If
                        vAux = fsArq.ReadLine()
                    End While
                    fsArq.Close()
                    lbMensagem.Text = ""
                    lbMensagem.Refresh()
                    Me.Refresh()
                End If
                fsArq.Close()

            ElseIf vPrestadora = Enumeradores.Prestadora.ACTCON Then
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("Número NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Dt Emissão Nfs-e", 130, HorizontalAlignment.Right)
                    .Columns.Add("Código Verificação", 130, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Left)
                    .Columns.Add("Dt Emissão RPS", 130, HorizontalAlignment.Left)
                    .Columns.Add("Tomador", 200, HorizontalAlignment.Left)
                    .Refresh()

                End With

                ' Only the parse is guarded here. A file that is not valid XML resets the screen
                ' and leaves, while errors later in the loop reach the outer Catch, which enables
                ' the buttons instead.
                Try
                    ds.ReadXml(txtArquivo.Text.Trim)
                Catch ex As Exception

                    MsgBox("Arquivo Incorreto!", vbCritical, "Erro")
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Color.Red
                    btnProcessar.Enabled = False
                    btnBuscar.Enabled = True
                    carregarListaRetornoEmBranco()
                    btnCancelar.Enabled = True
                    lbRegistros.Text = "0 Rps's listados."
                    Me.Refresh()
                    Exit Sub

                End Try

                ' Each "nota" row carries all the listed fields as its own columns, so no
                ' cross-table pairing is needed.
                If ds.Tables.Contains("nota") Then
                    For i As Integer = 0 To ds.Tables("nota").Rows.Count - 1
                        lsItem = listaDados.Items.Add(vCODEMPRESA)
                        With lsItem
                            .SubItems.Add(ds.Tables("nota").Rows(i).Item("numero"))
                            .SubItems.Add(ds.Tables("nota").Rows(i).Item("data_emissao"))
                            .SubItems.Add(ds.Tables("nota").Rows(i).Item("codigo_verificacao"))
                            .SubItems.Add(ds.Tables("nota").Rows(i).Item("rps_numero"))
                            .SubItems.Add(ds.Tables("nota").Rows(i).Item("rps_data"))
                            .SubItems.Add(ds.Tables("nota").Rows(i).Item("tomador_nome"))
                        End With
                    Next
                    Me.Refresh()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.DIRETRIZ_XML Then
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão NFS-e", 130, HorizontalAlignment.Right)
                    .Columns.Add("Autenticidade", 130, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Left)
                    .Columns.Add("Tomador", 200, HorizontalAlignment.Left)
                    .Refresh()

                End With

                Try
                    ds.ReadXml(txtArquivo.Text.Trim)
                Catch ex As Exception

                    MsgBox("Arquivo Incorreto!", vbCritical, "Erro")
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Color.Red
                    btnProcessar.Enabled = False
                    btnBuscar.Enabled = True
                    carregarListaRetornoEmBranco()
                    btnCancelar.Enabled = True
                    lbRegistros.Text = "0 Rps's listados."
                    Me.Refresh()
                    Exit Sub

                End Try

                ' Rows are counted in CompNfse, and InfNfse, IdentificacaoRps and Tomador are read
                ' at the same index.
                If ds.Tables.Contains("CompNfse") Then
                    For i As Integer = 0 To ds.Tables("CompNfse").Rows.Count - 1
                        lsItem = listaDados.Items.Add(vCODEMPRESA)
                        With lsItem
                            .SubItems.Add(retornarCampoXml(ds, "InfNfse", i, "Numero"))
                            ' The "T" is replaced before CDate, and .Date drops the time, so the
                            ' column shows the date at midnight.
                            .SubItems.Add(CDate(retornarCampoXml(ds, "InfNfse", i, "DataEmissao").Replace("T", " ")).Date)
                            .SubItems.Add(retornarCampoXml(ds, "InfNfse", i, "CodigoVerificacao"))
                            ' A missing RPS number shows as "0" instead of an empty cell.
                            .SubItems.Add(If(Not String.IsNullOrWhiteSpace(retornarCampoXml(ds, "IdentificacaoRps", i, "Numero")), retornarCampoXml(ds, "IdentificacaoRps", i, "Numero"), "0"))
                            .SubItems.Add(retornarCampoXml(ds, "Tomador", i, "RazaoSocial"))
                        End With
                    Next
                    Me.Refresh()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.DATAPUBLIC Then
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão NFS-e", 130, HorizontalAlignment.Right)
                    .Columns.Add("Autenticidade", 130, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Left)
                    .Columns.Add("Tomador", 200, HorizontalAlignment.Left)
                    .Refresh()

                End With

                Try
                    ds.ReadXml(txtArquivo.Text.Trim)
                Catch ex As Exception
                    MsgBox("Arquivo Incorreto!", vbCritical, "Erro")
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Color.Red
                    btnProcessar.Enabled = False
                    btnBuscar.Enabled = True
                    carregarListaRetornoEmBranco()
                    btnCancelar.Enabled = True
                    lbRegistros.Text = "0 Rps's listados."
                    Me.Refresh()
                    Exit Sub
                End Try

                ' The data sits in an inferred table named "Table", with underscore-prefixed
                ' column names.
                If ds.Tables.Contains("Table") Then
                    For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                        lsItem = listaDados.Items.Add(vCODEMPRESA)
                        With lsItem
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_numeronota"))
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_dataemissao"))
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_autenticidade"))
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_rps"))
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_tomador"))
                        End With
                    Next
                    Me.Refresh()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.PUBLICA_XML Then
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão NFS-e", 130, HorizontalAlignment.Right)
                    .Columns.Add("Autenticidade", 130, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Left)
                    .Columns.Add("Tomador", 200, HorizontalAlignment.Left)
                    .Refresh()

                End With

                Dim numero_rps As String

                Try
                    ds.ReadXml(txtArquivo.Text.Trim)
                Catch ex As Exception
                    MsgBox("Arquivo Incorreto!", vbCritical, "Erro")
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Color.Red
                    btnProcessar.Enabled = False
                    btnBuscar.Enabled = True
                    carregarListaRetornoEmBranco()
                    btnCancelar.Enabled = True
                    lbRegistros.Text = "0 Rps's listados."
                    Me.Refresh()
                    Exit Sub
                End Try

                If ds.Tables.Contains("CompNfse") Then

                    For i As Integer = 0 To ds.Tables("CompNfse").Rows.Count - 1

                        numero_rps = retornarCampoXml(ds, "IdentificacaoRps", i, "Numero")

                        ' Notes without an RPS number, or with "0", are skipped. Skipped notes
                        ' still take an index, so the InfNfse and TomadorServico rows stay aligned
                        ' with CompNfse.
                        If Not String.IsNullOrWhiteSpace(numero_rps) AndAlso numero_rps <> "0" Then

                            lsItem = listaDados.Items.Add(vCODEMPRESA)
                            With lsItem
                                .SubItems.Add(retornarCampoXml(ds, "InfNfse", i, "Numero"))
                                .SubItems.Add(retornarCampoXml(ds, "InfNfse", i, "DataEmissao").Replace("T", " "))
                                .SubItems.Add(retornarCampoXml(ds, "InfNfse", i, "CodigoVerificacao"))
                                .SubItems.Add(numero_rps)
                                .SubItems.Add(retornarCampoXml(ds, "TomadorServico", i, "RazaoSocial"))
                            End With

                        End If
                    Next

                    Me.Refresh()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.SIAPNET Then
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão NFS-e", 130, HorizontalAlignment.Right)
                    .Columns.Add("Autenticidade", 130, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Left)
                    .Columns.Add("Tomador", 200, HorizontalAlignment.Left)
                    .Refresh()

                End With

                Try
                    ds.ReadXml(txtArquivo.Text.Trim)
                Catch ex As Exception
                    MsgBox("Arquivo Incorreto!", vbCritical, "Erro")
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Color.Red
                    btnProcessar.Enabled = False
                    btnBuscar.Enabled = True
                    carregarListaRetornoEmBranco()
                    btnCancelar.Enabled = True
                    lbRegistros.Text = "0 Rps's listados."
                    Me.Refresh()
                    Exit Sub
                End Try

                ' Same layout as DATAPUBLIC: one row per "Table" record, with no pairing across
                ' tables.
                If ds.Tables.Contains("Table") Then
                    For i As Integer = 0 To ds.Tables("Table").Rows.Count - 1
                        lsItem = listaDados.Items.Add(vCODEMPRESA)
                        With lsItem
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_numeronota"))
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_dataemissao"))
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_autenticidade"))
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_rps"))
                            .SubItems.Add(ds.Tables("Table").Rows(i).Item("_tomador"))
                        End With
                    Next
                    Me.Refresh()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.MODERNA Then
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão NFS-e", 130, HorizontalAlignment.Right)
                    .Columns.Add("Autenticidade", 130, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Left)
                    .Columns.Add("Tomador", 200, HorizontalAlignment.Left)
                    .Columns.Add("Mensagem Retorno", 200, HorizontalAlignment.Left)
                    .Refresh()

                End With

                Try

                    ' MODERNA reads every .xml and .ret file in a folder. A path that is not a
                    ' folder adds nothing and leaves the buttons for the shared tail.
                    If IO.Directory.Exists(txtArquivo.Text.Trim) Then
                        ' The extension check is case-insensitive through ToLower, and any other
                        ' file type in the folder is ignored.
                        Dim arquivosXml = IO.Directory.GetFiles(txtArquivo.Text.Trim).Where(Function(x) ((IO.Path.GetExtension(x).ToLower.Equals(".xml") Or (IO.Path.GetExtension(x).ToLower.Equals(".ret")))))

                        'LEITURA DO XML 
                        For Each arquivoXml In arquivosXml
                            If (IO.Path.GetExtension(arquivoXml).ToLower.Equals(".ret")) Then
                                Using ofdMODERNA As New StreamReader(arquivoXml)
                                    Dim linhaXml = ofdMODERNA.ReadLine()

                                    ' Reading stops at the first empty line, so any lines after a
                                    ' blank one in a .ret file are not read.
                                    While Not String.IsNullOrEmpty(linhaXml)
                                        ' Substring is 0-based and, unlike Mid, throws when a line
                                        ' is too short. Every .ret line must be longer than 3443
                                        ' characters, or the branch's Catch cancels the whole
                                        ' load.
                                        Dim rps = CInt(linhaXml.Substring(9, 6))

                                        lsItem = listaDados.Items.Add(vCODEMPRESA)
                                        With lsItem
                                            ' Characters 9-14 hold the RPS number, and 0 is shown
                                            ' as an empty cell. Characters 16-34 are taken as text
                                            ' without parsing.
                                            .SubItems.Add(If(rps = 0, String.Empty, rps.ToString)) 'Numero RPS 
                                            .SubItems.Add(linhaXml.Substring(16, 19)) 'Data e hora htransmissão
                                            .SubItems.Add(String.Empty) 'Num NFSe
                                            .SubItems.Add(CInt(linhaXml.Substring(67, 6)).ToString) 'Num Lote
                                            .SubItems.Add(linhaXml.Substring(2834, 75).Trim) 'Site
                                            .SubItems.Add(linhaXml.Substring(3443).Trim) 'Cod Retorno
                                            ' Rows whose trailing return text starts with "ERRO"
                                            ' are coloured red, and all others blue.
                                            If linhaXml.Substring(3443).StartsWith("ERRO") Then
                                                .ForeColor = Color.Red
                                            Else
                                                .ForeColor = Color.Blue
                                            End If
                                        End With

                                        linhaXml = ofdMODERNA.ReadLine()
                                    End While
                                End Using
                            ElseIf (IO.Path.GetExtension(arquivoXml).ToLower.Equals(".xml")) Then
                                ' The row is added before the file is checked. An XML file lacking
                                ' any of the three tables still leaves a row with only the company
                                ' code.
                                lsItem = listaDados.Items.Add(vCODEMPRESA)
                                Using dsMODERNA As New DataSet
                                    dsMODERNA.ReadXml(arquivoXml)
                                    If dsMODERNA.Tables.Contains("InfNfse") AndAlso dsMODERNA.Tables.Contains("IdentificacaoRps") AndAlso dsMODERNA.Tables.Contains("TomadorServico") Then
                                        With dsMODERNA
                                            ' The columns are read by position, 0 for the number,
                                            ' 3 for the date and 1 for the code, so the element
                                            ' order in the file decides which value lands where.
                                            Dim dadosNFSe = .Tables("InfNfse").Rows.Item(0)

                                            lsItem.SubItems.Add(dadosNFSe(0).ToString) 'Num NFSE
                                            lsItem.SubItems.Add(CDate(dadosNFSe(3).ToString).ToString("dd/MM/yyyy")) 'Dt Emissão
                                            lsItem.SubItems.Add(dadosNFSe(1).ToString) 'Autenticidade
                                            dadosNFSe = Nothing

                                            lsItem.SubItems.Add(.Tables("IdentificacaoRps").Rows.Item(0)(0).ToString) 'Num RPS

                                            lsItem.SubItems.Add(.Tables("TomadorServico").Rows.Item(0)(1).ToString) 'Nome Tomador

                                        End With

                                    End If
                                End Using
                            End If
                        Next

                        Me.Refresh()

                        ' The buttons are enabled here because a folder path fails the File.Exists
                        ' check in the shared tail.
                        btnProcessar.Enabled = True
                        btnCancelar.Enabled = True

                        Me.Refresh()
                    End If
                Catch ex As Exception
                    ' Any failure in the folder scan, including a short .ret line or a bad date,
                    ' discards the load and resets the screen the same way as an invalid file.
                    MsgBox("Arquivo Incorreto!", vbCritical, "Erro")
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Color.Red
                    btnProcessar.Enabled = False
                    btnBuscar.Enabled = True
                    carregarListaRetornoEmBranco()
                    btnCancelar.Enabled = True
                    lbRegistros.Text = "0 Rps's listados."
                    Me.Refresh()
                    Exit Sub
                End Try

            ElseIf vPrestadora = Enumeradores.Prestadora.SIL_TECNOLOGIA Then
                With listaDados

                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão NFS-e", 130, HorizontalAlignment.Right)
                    .Columns.Add("Autenticidade", 130, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Left)
                    .Columns.Add("Tomador", 200, HorizontalAlignment.Left)
                    .Refresh()

                End With

                Try
                    ds.ReadXml(txtArquivo.Text.Trim)
                Catch ex As Exception
                    MsgBox("Arquivo Incorreto!", vbCritical, "Erro")
                    lbMensagem.Text = "Processo Cancelado!"
                    lbMensagem.ForeColor = Color.Red
                    btnProcessar.Enabled = False
                    btnBuscar.Enabled = True
                    carregarListaRetornoEmBranco()
                    btnCancelar.Enabled = True
                    lbRegistros.Text = "0 Rps's listados."
                    Me.Refresh()
                    Exit Sub
                End Try

                If ds.Tables.Contains("nfdok") Then
                    ' Rows are counted in nfdok but read from NOTA_FISCAL at the same index, so
                    ' both tables need matching rows.
                    For linhaXmlSIL As Integer = 0 To ds.Tables("nfdok").Rows.Count - 1
                        lsItem = listaDados.Items.Add(vCODEMPRESA)
                        With lsItem
                            .SubItems.Add(ds.Tables("NOTA_FISCAL").Rows(linhaXmlSIL).Item("NumeroNota"))
                            .SubItems.Add(ds.Tables("NOTA_FISCAL").Rows(linhaXmlSIL).Item("DataEmissao"))
                            .SubItems.Add(ds.Tables("NOTA_FISCAL").Rows(linhaXmlSIL).Item("ChaveValidacao"))
                            .SubItems.Add(ds.Tables("NOTA_FISCAL").Rows(linhaXmlSIL).Item("NumeroRps"))
                            .SubItems.Add(ds.Tables("NOTA_FISCAL").Rows(linhaXmlSIL).Item("ClienteNomeRazaoSocial"))
                        End With

                    Next
                    Me.Refresh()
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.TRIBUTUS Then

                ' Parsing is done by the Tributus integration before the list is cleared. If it
                ' throws, the previous rows stay on screen and the outer Catch reports the error.
                Dim lstRetorno = Integracoes.Tributus.ProcessarArquivoRetorno(txtArquivo.Text.Trim)

                With listaDados
                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("NFS-e", 100, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão NFS-e", 130, HorizontalAlignment.Right)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Left)
                    .Columns.Add("Série RPS", 60, HorizontalAlignment.Left)
                    .Columns.Add("Tomador", 200, HorizontalAlignment.Left)
                    .Refresh()
                End With

                ' Each returned object yields one row in the order the helper returns them.
                For Each dados In lstRetorno
                    lsItem = listaDados.Items.Add(vCODEMPRESA)
                    With lsItem
                        .SubItems.Add(dados.NumeroNFSE)
                        .SubItems.Add(dados.DataEmissaoNFSe)
                        .SubItems.Add(dados.NumeroRPS)
                        .SubItems.Add(dados.SerieRPS)
                        .SubItems.Add(dados.RazaoSocialTomador)
                    End With
                Next

                Me.Refresh()

            ElseIf vPrestadora.Equals(Enumeradores.Prestadora.SIGISSWEB) Then
                With listaDados
                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Center)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Center)
                    .Columns.Add("Série RPS", 60, HorizontalAlignment.Center)
                    .Columns.Add("Tomador", 200, HorizontalAlignment.Center)
                    .Columns.Add("NFS-e", 100, HorizontalAlignment.Center)
                    .Columns.Add("Data Emissão NFS-e", 130, HorizontalAlignment.Center)
                    .Columns.Add("Código Verificação", 130, HorizontalAlignment.Center)
                    .Columns.Add("Status NFSe", 100, HorizontalAlignment.Center)
                    .Columns.Add("Data de Cancelamento", 130, HorizontalAlignment.Center)
                    .Columns.Add("Motivo Cancelamento", 200, HorizontalAlignment.Center)
                    .Refresh()
                End With

                ds.ReadXml(txtArquivo.Text.Trim)
                If ds.Tables.Contains("NOTA_FISCAL") Then

                    Dim qtdNfseCanceladas = 0

                    For xc As Integer = 0 To ds.Tables("NOTA_FISCAL").Rows.Count - 1

                        ' NZ turns a missing rps into 0, and notes with RPS 0 are not listed.
                        Dim nRps As Integer = NZ(retornarCampoXml(ds, "NOTA_FISCAL", xc, "rps"), 0)

                        If (nRps <> 0) Then

                            lsItem = listaDados.Items.Add(vCODEMPRESA)

                            ' Only an exact "S" counts as cancelled; any other value, including
                            ' empty, is treated as active.
                            Dim nfseCancelada = (retornarCampoXml(ds, "NOTA_FISCAL", xc, "cancelada") = "S")

                            With lsItem
                                .SubItems.Add(nRps)
                                .SubItems.Add(retornarCampoXml(ds, "NOTA_FISCAL", xc, "serie_rps"))
                                .SubItems.Add(retornarCampoXml(ds, "DESTINATARIO", xc, "razao_social"))
                                .SubItems.Add(retornarCampoXml(ds, "NOTA_FISCAL", xc, "numero_nf"))
                                .SubItems.Add(retornarCampoXml(ds, "NOTA_FISCAL", xc, "data_emissao"))
                                .SubItems.Add(retornarCampoXml(ds, "NOTA_FISCAL", xc, "codigo"))
                                .SubItems.Add(If(nfseCancelada, "C", "A"))
                                If nfseCancelada Then
                                    ' Cancellation details are paired by counting. The first
                                    ' cancelled note listed takes cancelamento row 0 and the
                                    ' second takes row 1. If notes 2 and 3 are cancelled, note 2
                                    ' reads row 0 and note 3 reads row 1. The counter advances
                                    ' only for listed notes.
                                    .SubItems.Add(retornarCampoXml(ds, "cancelamento", qtdNfseCanceladas, "data"))
                                    .SubItems.Add(retornarCampoXml(ds, "cancelamento", qtdNfseCanceladas, "motivo"))
                                    lsItem.ForeColor = Color.Red
                                    qtdNfseCanceladas += 1
                                Else
                                    lsItem.ForeColor = Color.Blue
                                End If
                            End With
                        End If
                    Next

                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.SIAPSISTEMAS OrElse vPrestadora = Enumeradores.Prestadora.ERECHIM Then
                ' ERECHIM reaches this branch only when the selected service is not the
                ' substitution import, which is handled by the first branch.
                With listaDados
                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("Número RPS", 100, HorizontalAlignment.Right)
                    .Columns.Add("Série", 60, HorizontalAlignment.Left)
                    .Columns.Add("Número NFSe", 130, HorizontalAlignment.Right)
                    .Columns.Add("Código Verificação", 150, HorizontalAlignment.Right)
                    .Columns.Add("Data Emissão NFSe", 130, HorizontalAlignment.Right)
                    .Columns.Add("Competência", 130, HorizontalAlignment.Right)
                    .Refresh()
                End With
                ' The same <Endereco> rename as BHISSDIGITAL is saved over the file, here using
                ' the untrimmed txtArquivo.Text path.
                XDocument.Parse(XDocument.Load(txtArquivo.Text).ToString(SaveOptions.DisableFormatting).Replace("<Endereco><Endereco>", "<Endereco><Rua>").Replace("</Endereco><Numero>", "</Rua><Numero>")).Save(txtArquivo.Text)
                ds.ReadXml(txtArquivo.Text)
                If ds.Tables.Contains("InfNfse") Then
                    For xc As Integer = 0 To ds.Tables("InfNfse").Rows.Count - 1
                        Dim numeroRPS As String = retornarCampoXml(ds, "IdentificacaoRps", xc, "Numero")
                        ' Notes with no RPS number, or with "0", are skipped while keeping the
                        ' shared row index.
                        If Not String.IsNullOrWhiteSpace(numeroRPS) AndAlso numeroRPS <> "0" Then
                            lsItem = listaDados.Items.Add(vCODEMPRESA)
                            With lsItem
                                .SubItems.Add(numeroRPS)
                                .SubItems.Add(retornarCampoXml(ds, "IdentificacaoRps", xc, "Serie"))
                                .SubItems.Add(retornarCampoXml(ds, "InfNfse", xc, "Numero"))
                                .SubItems.Add(retornarCampoXml(ds, "InfNfse", xc, "CodigoVerificacao"))
                                .SubItems.Add(retornarCampoXml(ds, "InfNfse", xc, "DataEmissao"))
                                .SubItems.Add(retornarCampoXml(ds, "InfDeclaracaoPrestacaoServico", xc, "Competencia"))
                            End With
                        End If
                    Next
                End If

            ElseIf vPrestadora = Enumeradores.Prestadora.GOVERNA Then
                ' ListView.Clear also removes the columns, so the four columns are rebuilt on an
                ' empty control.
                With listaDados
                    .Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Código da Empresa", 150, HorizontalAlignment.Center)
                    .Columns.Add("Número do RPS", 150, HorizontalAlignment.Center)
                    .Columns.Add("Código de Verificação", 150, HorizontalAlignment.Center)
                    .Columns.Add("Número Sequêncial", 150, HorizontalAlignment.Center)
                    .Refresh()

                    ' The whole file is read into memory and scanned line by line, and reading
                    ' stops at the first blank or whitespace-only line.
                    Using reader As New StringReader(File.ReadAllText(arquivo))
                        Dim linha As String = reader.ReadLine()

                        While Not String.IsNullOrWhiteSpace(linha)
                            ' Lines containing "AIDF1" anywhere are read with 0-based Substring:
                            ' characters 5-10, 11-20 and 21-30. Shorter lines throw into the outer
                            ' Catch.
                            If linha.Contains("AIDF1") Then
                                lsItem = listaDados.Items.Add(vCODEMPRESA)
                                Dim nsq As String = linha.Substring(5, 6)
                                Dim cod_rps As String = linha.Substring(11, 10)
                                Dim cod_verificador_autenticidade As String = linha.Substring(21, 10)

                                With lsItem
                                    .SubItems.Add(cod_rps)
                                    .SubItems.Add(cod_verificador_autenticidade)
                                    .SubItems.Add(nsq)
                                End With
                            End If

                            linha = reader.ReadLine()
                        End While
                    End Using

                End With
            ElseIf vPrestadora.Equals(Enumeradores.Prestadora.GIAP) Then
                With listaDados
                    .Clear()
                    .Columns.Clear()
                    .GridLines = True
                    .FullRowSelect = True
                    .View = View.Details
                    .HeaderStyle = ColumnHeaderStyle.Nonclickable
                    .Columns.Add("Empresa", 60, HorizontalAlignment.Left)
                    .Columns.Add("Número Rps", 100, HorizontalAlignment.Right)
                    .Columns.Add("Série", 60, HorizontalAlignment.Left)
                    .Columns.Add("Número Nfse", 130, HorizontalAlignment.Right)
                    .Columns.Add("Código Verificação", 150, HorizontalAlignment.Right)
                    .Columns.Add("Dt Emissão Nfs-e", 130, HorizontalAlignment.Right)
                    .Refresh()
                End With

                ds.ReadXml(txtArquivo.Text)

                ' Rows are counted in NotaFiscal, and the fields come from NfeCabecario at the
                ' same index. The series always comes from vSERIE.
                If ds.Tables.Contains("NotaFiscal") Then
                    For i = 0 To ds.Tables("NotaFiscal").Rows.Count - 1
                        lsItem = listaDados.Items.Add(vCODEMPRESA)
                        With lsItem
                            .SubItems.Add(retornarCampoXml(ds, "NfeCabecario", i, "numeroRPS"))
                            .SubItems.Add(vSERIE)
                            .SubItems.Add(retornarCampoXml(ds, "NfeCabecario", i, "numeroNota"))
                            .SubItems.Add(retornarCampoXml(ds, "NfeCabecario", i, "codigoAutenticacao"))
                            .SubItems.Add(CDate(retornarCampoXml(ds, "NfeCabecario", i, "dataEmissao")).ToString("dd/MM/yyyy HH:mm:ss"))
                        End With
                    Next
                End If
            End If

            ' A folder path fails File.Exists below, so the ATENDE_NET and IPM folder input
            ' enables the buttons here.
            If (vPrestadora = Enumeradores.Prestadora.ATENDE_NET OrElse vPrestadora = Enumeradores.Prestadora.IPM) AndAlso Directory.Exists(txtArquivo.Text.Trim) Then
                btnProcessar.Enabled = True
                btnCancelar.Enabled = True
                Me.Refresh()
            End If
            ' For single-file inputs, processing is enabled only when arquivo exists on disk; the
            ' list may still be empty.
            If File.Exists(arquivo) Then
                btnProcessar.Enabled = True
                btnCancelar.Enabled = True
            End If
            lbMensagem.Text = ""

            ' The count reflects every row now in the list, including rows appended by branches
            ' that do not clear it.
            lbRegistros.Text = listaDados.Items.Count.ToString & " RPS's listados."
            Me.Refresh()

        Catch ex As Exception


            ' Unlike the invalid-file resets in the branches, this path leaves the process and
            ' cancel buttons enabled and keeps any rows already added.
            lbMensagem.Text = "Processo Cancelado!"
            Me.Refresh()
            btnProcessar.Enabled = True
            btnCancelar.Enabled = True

            ' Only a text branch sets fsArq, so XML failures skip this close.
            If fsArq IsNot Nothing Then
                fsArq.Close()
            End If

            ' The message is built by GetExceptionInfo with this method's name as context.
            MsgBox(GetExceptionInfo(ex, "carregarArquivo"), MsgBoxStyle.Critical, "Erro")

        End Try

    End Sub
End Class
End Namespace
