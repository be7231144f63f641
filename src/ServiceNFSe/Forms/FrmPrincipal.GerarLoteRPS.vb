Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography.X509Certificates

Imports Inside.Integradocs
Imports Inside.Integradocs.Models

Imports [Select].HtmlToPdf

Imports ServiceNFSe.Integracoes
Imports ServiceNFSe.Models
Imports ServiceNFSe.SATURNO_PontesLacerda_P
Imports ServiceNFSe.Util

Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports DevExpress.XtraBars
Imports DevExpress.DataAccess.Browsing.Design
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports DevExpress.Data.PivotGrid.Filtering
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames
Imports DevExpress.XtraRichEdit.Settings.Behavior

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits Form

    ''' <summary>
    ''' Builds, signs, validates and, for most providers, sends RPS batches for the chosen company,
    ''' following the branch for the configured provider. With vRPSi empty, the batches are cut from
    ''' the rows of listaDados and the user confirms how many there are. With vRPSi set, one batch
    ''' is forced and no prompt is shown. True comes only from the explicit Return True statements;
    ''' the value returned at the end is never set to True here.
    ''' </summary>
    Private Function GerarLoteRPS(Optional vRPSi As String = "", Optional vRPSf As String = "") As Boolean

        ' Runs before any validation, so it executes even when the checks below cancel the run.
        Funcoes.gravarLogErrosProcessos("", System.Reflection.MethodBase.GetCurrentMethod.Name)

        ' Only ever written as False inside this method: at the LINHARES missing-file exit and at
        ' the schema failure of the file-only branch. Each other outcome either leaves through an
        ' explicit Return or reaches the final Return with this initial False still in place.
        Dim vRetorno As Boolean = False
        ' Filled only in lot mode, with the NumeroRPS and SerieRPS of every RPS in the selected
        ' lot, in ascending order. The name given to the constructor is just the table's label.
        ' The batch range used later in lot mode does not come from this table but from dMin and
        ' dMax over the same lot.
        Dim dtConsulta As New DataTable("RPSLoteComErro")
        ' Keeps only the file name, without the folder, of the latest generated file. It is
        ' overwritten on each batch. The file-only branches show it in their success message, so
        ' after the loop it names the last file produced.
        Dim CaminhoCompletoXML As String = String.Empty
        ' The full path returned by whichever generator ran for the current batch. Every branch
        ' checks it with File.Exists before using it. The send copy, the reply path and
        ' CaminhoCompletoXML are all derived from its file name, so a generator returning an empty
        ' string stops the batch at that check.
        Dim vArquivoGerado As String = String.Empty

        ' Despite its name, this holds every note listed for the current batch, not only notes
        ' with errors. Each branch replaces it with a new list at the start of a batch. It is what
        ' the generators, the signer's note count and several response parsers receive.
        Dim NotasComErro As List(Of NotaDados) = Nothing
        ' Starts as Nothing on every run. The certificate checks, the signer and most senders all
        ' receive this same variable. In the SAO_PAULO_WS path it reaches
        ' RetornaNumeroRpsExistePrefeitura before PossuiCertificado is called for that batch.
        Dim objCertificado As X509Certificate2 = Nothing

        ' QtdeConsultas is the number of extra queries made while a lot stays unprocessed. Zero
        ' turns those retry loops off. It is read for the current vCODEMPRESA before the company
        ' check below runs.
        vQtdeConsultas = NZ(pesquisa("QtdeConsultas", "ParametrosNFSe", "CodEmpresa=" & vCODEMPRESA), 0)
        ' The protocol and lot number are cleared so values from an earlier run do not appear in
        ' this run's messages or queries.
        vPROTOCOLO = String.Empty : vNUMEROLOTE = String.Empty

        ' Everything from the checks down to Sair runs inside this Try. An exception from any
        ' provider's generator, signer, sender or parser therefore ends the whole run in the Catch
        ' below, not just the current batch.
        Try
            ' These checks run before any file, database or network work, so returning False here
            ' leaves nothing to undo.
            If String.IsNullOrWhiteSpace(cbxEmpresas.Text) Then
                MsgBox("Informe a Empresa!", MsgBoxStyle.Critical, "Informação")
                ' Focus plus DroppedDown opens the company list in place, so the user can choose a
                ' company right after closing the message. Nothing else has been changed yet, so
                ' returning False here needs no clean-up.
                cbxEmpresas.Focus()
                cbxEmpresas.DroppedDown = True
                Return False
            End If

            ' One of the three filter buttons must be checked. Later steps read only rdbPorData
            ' and rdbPorLoteRPS to decide how notes are selected. When neither of those two is
            ' checked, the RPS-number path is used throughout.
            If Not rdbPorData.Checked AndAlso Not rdbPorRPS.Checked AndAlso Not rdbPorLoteRPS.Checked Then
                MsgBox("Selecione um dos filtros: Por Data, Por Lote de RPS ou Por Lotes com Erro!", MsgBoxStyle.Critical, "Informação")
                Return False
            End If

            ' With SomenteEnviarLoteQuandoNaoHouverPendencias on, any pending or failed lot of the
            ' company blocks a new send. With it off, AndAlso skips
            ' VerificarExistenciaLotesPendentes entirely.
            If dadosConfigurador.SomenteEnviarLoteQuandoNaoHouverPendencias AndAlso VerificarExistenciaLotesPendentes(vCODEMPRESA) Then
                MsgBox(String.Format("Existem lotes pendentes de processamento ou com erro.{0}Antes de enviar um novo lote é necessário que não haja nenhum lote pendente.", vbNewLine), MsgBoxStyle.Information, "Informação")
                Return False
            End If

            ' Every branch loops from 0 To vQtdeLotes - 1, so the value set below is the number of
            ' batches. A value of 0 would run no batch at all and fall straight through to Sair.
            Dim vQtdeLotes As Integer = 0
            Dim vNumNotaI As String = String.Empty
            Dim vNumNotaF As String = String.Empty
            ' The series box's text, trimmed and upper-cased. Outside lot mode this series goes to
            ' listarNotas for every batch. In lot mode the loops replace it with vSERIE before
            ' listing notes.
            Dim vSerieLote As String = txtSerie.Text.Trim.ToUpper
            ' Stays empty outside lot mode. listarNotas and several response parsers receive it,
            ' so outside lot mode they are always given an empty lot number.
            Dim vNumLote As String = String.Empty

            ' vQtdeLotes stays 0 when vRPSi is given outside lot mode. It is set to 1 below,
            ' before any loop runs.
            If Not rdbPorLoteRPS.Checked Then
                If String.IsNullOrWhiteSpace(vRPSi) Then
                    ' Ceiling division of the listed rows by the batch size. With 23 rows and
                    ' vMAXQtdRPSLote = 10, 23 / 10 = 2.3 is above its truncation 2, so 3 batches
                    ' are made. With 20 rows the quotient equals its truncation and 2 batches are
                    ' made. vMAXQtdRPSLote must be at least 1: zero makes the quotient infinite,
                    ' and CInt then throws OverflowException, which lands in the Catch at the end.
                    If listaDados.Items.Count > CInt(vMAXQtdRPSLote) Then
                        If listaDados.Items.Count / CInt(vMAXQtdRPSLote) > Math.Truncate(listaDados.Items.Count / CInt(vMAXQtdRPSLote)) Then
                            ' Math.Truncate returns a Double, so the sum is converted implicitly
                            ' when stored in the Integer vQtdeLotes. The value is already whole,
                            ' so nothing is rounded. With 45 rows and a batch size of 20: 45 / 20
                            ' = 2.25, its truncation is 2, and adding 1 gives 3 batches of 20, 20
                            ' and 5 rows.
                            vQtdeLotes = (Math.Truncate(listaDados.Items.Count / CInt(vMAXQtdRPSLote))) + 1
                        Else
                            ' Exact multiples land here. With 40 rows and a batch size of 20, 40 /
                            ' 20 = 2.0 equals its truncation, so 2 full batches of 20 rows are
                            ' made and no extra partial batch is added.
                            vQtdeLotes = CInt(Math.Truncate(listaDados.Items.Count / CInt(vMAXQtdRPSLote)))
                        End If
                    Else
                        ' A list no larger than one batch always gives a single batch, even when
                        ' the list is empty. The batch loops then read listaDados.Items(0), which
                        ' throws on an empty list and ends in the Catch.
                        vQtdeLotes = 1
                    End If
                End If
            ElseIf rdbPorLoteRPS.Checked Then
                ' Lot mode works on exactly one lot: the first selected row, whose column 1 holds
                ' the lot number. vNumLote is later passed to listarNotas and to several response
                ' parsers.
                If listaDados.SelectedItems.Count > 0 Then
                    vNumLote = listaDados.SelectedItems(0).SubItems(1).Text
                    ' Parameters keep the lot number, company and environment out of the SQL text.
                    ' RPSProducao is compared with the text form of
                    ' dadosConfigurador.AmbienteProducao, so only rows stored with that same text
                    ' for the current environment are read.
                    Dim StrSql As String = " SELECT NumeroRPS, SerieRPS FROM RPS WHERE NumeroLote = @NumeroLote AND CodEmpresa=@CodEmpresa AND RPSProducao = @RPSProducao ORDER BY NumeroRPS ASC "
                    ' strConn1 is used as it is and is never opened here. The connection must
                    ' therefore already be open. Otherwise ExecuteReader throws
                    ' InvalidOperationException and the run ends in the Catch before any prompt is
                    ' shown.
                    Dim cmd1 As New SqlCommand(StrSql, strConn1)
                    cmd1.Parameters.AddWithValue("@NumeroLote", vNumLote)
                    cmd1.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                    cmd1.Parameters.AddWithValue("@RPSProducao", dadosConfigurador.AmbienteProducao.ToString)
                    ' Load reads every returned row of the reader into dtConsulta. An empty result
                    ' is not treated as an error here: the lot still counts as one batch, and an
                    ' empty note list later stops the run.
                    dtConsulta.Load(cmd1.ExecuteReader)
                    ' Lot mode always resends exactly one lot as a single batch, however many RPS
                    ' it holds, because the whole lot is listed by its own number and not cut by
                    ' vMAXQtdRPSLote.
                    vQtdeLotes = 1
                Else
                    ' Nothing has been disabled or written yet at this point, so returning False
                    ' leaves the form as it was apart from the message.
                    MsgBox("Selecione o Lote na lista!", MsgBoxStyle.Critical, "Informação")
                    Return False
                End If
            End If

            ' An empty vRPSi means an interactive run and asks for confirmation. Any other
            ' non-blank value is a retransmission that skips the prompt and forces one batch. A
            ' vRPSi made only of blanks matches neither test, so dRetorno stays No and the method
            ' goes straight to Sair and returns without sending anything.
            Dim dRetorno As MsgBoxResult = MsgBoxResult.No
            If vRPSi = "" Then
                ' The singular text is the default. With vQtdeLotes = 3, the next line replaces it
                ' and the prompt reads "Serão gerados 3 Lotes RPS. Confirma ?".
                Dim vMsgQtdeLotes As String = "Será gerado 1 Lote RPS. Confirma ?"
                ' vQtdeLotes is at least 1 on every path that reaches this prompt, since both the
                ' row-count path and lot mode set it. Only the singular or the plural text can be
                ' shown, never a count of zero.
                If vQtdeLotes > 1 Then vMsgQtdeLotes = "Serão gerados " & vQtdeLotes.ToString & " Lotes RPS. Confirma ?"
                ' Answering No leaves dRetorno at No, so no batch runs. Control falls through to
                ' Sair, which restores the cursor and button, and the method then returns the
                ' unchanged False.
                dRetorno = MsgBox(vMsgQtdeLotes, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirmação")
            ElseIf Not String.IsNullOrWhiteSpace(vRPSi) Then
                vQtdeLotes = 1
                ' Val drops leading zeros for display, so "000123" is shown as 123.
                lbMensagem.Text = "Aguarde, retransmitindo o(s) RPS(s):  (" & Val(vRPSi).ToString & " à " & Val(vRPSf).ToString & ")..."
                lbMensagem.ForeColor = Color.Red()
                Me.Refresh()

                dRetorno = MsgBoxResult.Yes
            End If

            If dRetorno = MsgBoxResult.Yes Then
                ' The button stays disabled through all batches. Sair and most cancel paths enable
                ' it again.
                btnGerarLote.Enabled = False

                ' A single list instance is created per run and handed to every listarNotas call.
                ' All batches of this run, in every provider branch, share that same object.
                Dim CodigosTributacaoNFSe As New List(Of CodigosTributacaoNFSe)

                ' This provider's routine builds each batch file itself. The form supplies the
                ' company, series and RPS range and checks that the returned path exists.
                If vPrestadora = Enumeradores.Prestadora.LINHARES Then
                    Try
                        ' Creates the copy folder when it is missing, so the MOVE command that
                        ' follows has a destination for the old files.
                        If Not Directory.Exists(PATH_Copias) Then Directory.CreateDirectory(PATH_Copias)
                        ' Earlier files in PATH_EnviosLoteRps are moved to PATH_Copias through cmd
                        ' MOVE, so PATH_EnviosLoteRps must end with a path separator for "*.*" to
                        ' form a pattern. Shell is called with Wait = False and returns at once.
                        ' The one-second sleep gives the move time to run but does not guarantee
                        ' it has finished. Errors in this step are ignored.
                        Shell("CMD.EXE /C MOVE """ & PATH_EnviosLoteRps & "*.*"" """ & PATH_Copias & """", AppWinStyle.Hide, False, -1)
                        Threading.Thread.Sleep(1000)
                    Catch ex As Exception

                    End Try

                    ' This loop has no lot-mode case. Even with the lot filter on, the range is
                    ' read from column 2 of the listaDados rows, exactly as in the other filters.
                    For i As Integer = 0 To vQtdeLotes - 1
                        If vRPSi <> "" Then
                            ' A retransmission takes the range verbatim from the arguments. With
                            ' vRPSi given, vQtdeLotes is 1, so this assignment happens exactly
                            ' once.
                            vNumNotaI = vRPSi
                        Else
                            ' Batch i covers rows i * size to (i + 1) * size - 1, and the last
                            ' batch ends at the last row. With 23 rows and a size of 10, batch 2
                            ' spans rows 20 to 22. Column 2 of each row holds the RPS number.
                            vNumNotaI = listaDados.Items(i * CInt(vMAXQtdRPSLote)).SubItems(2).Text
                        End If

                        If vRPSf <> "" Then
                            vNumNotaF = vRPSf
                        Else
                            ' Every batch except the last ends one row before the next multiple of
                            ' the batch size. With a size of 10, batch 0 ends at row 9 and batch 1
                            ' at row 19.
                            If i <> vQtdeLotes - 1 Then
                                '**** Acessa ultimo item da lista
                                vNumNotaF = listaDados.Items(((i + 1) * CInt(vMAXQtdRPSLote)) - 1).SubItems(2).Text
                            Else
                                ' The last batch always ends on the last listed row, so a short
                                ' final batch is covered without computing its size. With 23 rows
                                ' the last batch ends at row 22.
                                vNumNotaF = listaDados.Items(listaDados.Items.Count - 1).SubItems(2).Text
                            End If
                        End If

                        ' The range is shown through Val, so leading zeros and any text after the
                        ' leading digits are dropped, but only from the message. "0012A" is shown
                        ' as 12, while vNumNotaI and vNumNotaF keep their original text for the
                        ' generator.
                        lbMensagem.Text = "Aguarde, gerando lote RPS:   (" & Val(vNumNotaI).ToString & " à " & Val(vNumNotaF).ToString & ") ..."
                        lbMensagem.Refresh()

                        btnGerarLote.Enabled = False

                        ' vNOTAi and vNOTAf are fields, not locals. They hold the current batch's
                        ' range as text, and each branch sets them before its generator runs.
                        vNOTAi = vNumNotaI.ToString
                        vNOTAf = vNumNotaF.ToString
                        ' Cleared for each batch only in this branch. The other branches clear
                        ' vNUMEROLOTE once, at the start of the run.
                        vNUMEROLOTE = ""

                        ' Success is judged only by whether the returned path exists. File.Exists
                        ' returns False for an empty string, so an empty result stops the
                        ' remaining batches.
                        vArquivoGerado = Integracoes.Linhares.EnviarLoteRpsEnvio(vCODEMPRESA, vSerieLote, vNumNotaI, vNumNotaF, "")

                        If Not File.Exists(vArquivoGerado) Then
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.Refresh()
                            ' The button stays disabled for now. After Exit For the list is
                            ' cleared and Sair enables the button again.
                            btnGerarLote.Enabled = False
                            btnPesquisar.Focus()
                            vRetorno = False
                            Exit For
                        End If

                        'gerado sucesso
                        CaminhoCompletoXML = Path.GetFileName(vArquivoGerado)

                        ' File.Exists has already passed, so the path cannot be blank. This block
                        ' runs for every batch whose file was produced.
                        If Not String.IsNullOrWhiteSpace(vArquivoGerado) Then
                            ' Hiding the validation box and sending it behind the other controls
                            ' brings the message label and the list back into view.
                            txtValidacao.Visible = False
                            txtValidacao.SendToBack()
                            lbMensagem.Text = "Arquivo gerado com sucesso:  " & vArquivoGerado
                            lbMensagem.ForeColor = Color.Blue
                            Me.Refresh()

                            ' confirmarSqlTransaction runs once for each batch whose file was
                            ' produced, before the next batch starts.
                            confirmarSqlTransaction()
                        End If
                    Next

                    ' The list is cleared after the loop, whether every batch ran or the loop
                    ' stopped early.
                    listaDados.Items.Clear()

                ElseIf vPrestadora = ServiceNFSe.Util.Enumeradores.Prestadora.ELOTECH Then

                    ' WSProxy.jar, client.properties, config.bat and enviar.bat must all be in
                    ' ELOTECH_pathEmpresa before anything is generated. Otherwise the run is
                    ' cancelled and the search is re-run to refresh the list.
                    If Not File.Exists(ELOTECH_pathEmpresa & "WSProxy.jar") Or
                   Not File.Exists(ELOTECH_pathEmpresa & "client.properties") Or
                   Not File.Exists(ELOTECH_pathEmpresa & "config.bat") Or
                   Not File.Exists(ELOTECH_pathEmpresa & "enviar.bat") Or
                   Not File.Exists(ELOTECH_pathEmpresa & "enviar.bat") Then
                        MsgBox("O processo foi cancelado. Não foram encontrados no diretório '" & ELOTECH_pathEmpresa & "' um ou mais dos seguintes arquivos:" & vbNewLine &
                               " - WSProxy.jar" & vbNewLine &
                               " - client.properties" & vbNewLine &
                               " - config.bat" & vbNewLine &
                               " - enviar.bat" & vbNewLine &
                               " - sits.bat", MsgBoxStyle.Critical, "Erro")
                        lbMensagem.Text = "Processo Cancelado!"
                        lbMensagem.ForeColor = Color.Red
                        listaDados.SelectedItems.Clear()
                        Me.Refresh()

                        btnGerarLote.Enabled = True
                        ' PerformClick runs the search button's Click handler at once, so the list
                        ' is rebuilt from the current filters before False is returned.
                        btnPesquisar.PerformClick()
                        btnPesquisar.Focus()
                        Return False
                    End If

                    ' Files left in PATH_EnviosLoteRps are moved to PATH_Copias. File.Move throws
                    ' when a file of the same name already exists there, and the file is then
                    ' deleted instead, so the folder is emptied either way. An exception from the
                    ' delete itself goes to the outer Catch.
                    Dim vArquivos() As String = Directory.GetFiles(PATH_EnviosLoteRps)

                    ' Directory.GetFiles lists files only, not subfolders, so any folder inside
                    ' PATH_EnviosLoteRps is neither moved nor deleted. An empty folder skips the
                    ' loop.
                    If vArquivos.Length > 0 Then
                        For idx As Integer = 0 To vArquivos.Length - 1
                            Try
                                ' The existence test covers a file that disappears between the
                                ' listing and the move. Such a file is simply skipped.
                                If File.Exists(vArquivos(idx)) Then
                                    ' The destination is built by plain concatenation, so
                                    ' PATH_Copias must end with a path separator for the file to
                                    ' land inside that folder rather than beside it.
                                    File.Move(vArquivos(idx), PATH_Copias & Path.GetFileName(vArquivos(idx)))
                                End If
                            Catch
                                File.Delete(vArquivos(idx))
                            End Try
                        Next
                    End If

                    ' Each batch is regenerated, sent synchronously and its reply shown. The first
                    ' failure, or a reply of "Processado com Erro", ends the loop, and batches
                    ' already sent stay sent.
                    For i As Integer = 0 To vQtdeLotes - 1
                        NotasComErro = New List(Of NotaDados)

                        If Not rdbPorLoteRPS.Checked Then
                            If vRPSi <> "" Then
                                vNumNotaI = vRPSi
                            Else
                                ' Batch i starts at row i times the batch size. With a size of 10,
                                ' batch 0 starts at row 0, batch 1 at row 10 and batch 2 at row
                                ' 20. Column 2 of that row holds the first RPS number of the
                                ' batch.
                                vNumNotaI = listaDados.Items(i * CInt(vMAXQtdRPSLote)).SubItems(2).Text
                            End If

                            If vRPSf <> "" Then
                                vNumNotaF = vRPSf
                            Else
                                If i <> vQtdeLotes - 1 Then
                                    '**** Acessa ultimo item da lista
                                    vNumNotaF = listaDados.Items(((i + 1) * CInt(vMAXQtdRPSLote)) - 1).SubItems(2).Text
                                Else
                                    vNumNotaF = listaDados.Items(listaDados.Items.Count - 1).SubItems(2).Text
                                End If
                            End If
                        ElseIf rdbPorLoteRPS.Checked Then
                            ' In lot mode the range runs from the lowest to the highest RPS number
                            ' stored for the selected lot. Val turns the lot text into a number,
                            ' so the filter always holds a numeric literal; text with no leading
                            ' digits becomes 0.
                            vNumNotaI = dMin("NumeroRps", "RPS", "CodEmpresa=" & Val(vCODEMPRESA) & " AND NumeroLote=" & Val(listaDados.SelectedItems(0).SubItems(1).Text))
                            vNumNotaF = dMax("NumeroRps", "RPS", "CodEmpresa=" & Val(vCODEMPRESA) & " AND NumeroLote=" & Val(listaDados.SelectedItems(0).SubItems(1).Text))
                            ' In lot mode the series comes from vSERIE, not from the series box
                            ' read at the start of the run.
                            vSerieLote = vSERIE
                        End If

                        vNOTAi = vNumNotaI.ToString
                        vNOTAf = vNumNotaF.ToString

                        lbMensagem.Text = "Aguarde, gerando lote (RPS " & Val(vNumNotaI).ToString & " à " & Val(vNumNotaF).ToString & ")..."
                        lbMensagem.ForeColor = Color.Red
                        Me.Refresh()

                        btnGerarLote.Enabled = False

                        ' These sleeps run on the UI thread and freeze the form. Me.Refresh
                        ' repaints synchronously, which is why it follows each label change
                        ' instead of waiting for the message loop.
                        System.Threading.Thread.Sleep(3000)
                        Me.Refresh()

                        ' These are declared inside the loop, so each batch starts with empty
                        ' dates and paths and a new XmlDocument.
                        Dim vDataI As String = ""
                        Dim vDataF As String = ""
                        Dim vXmlDoc As New XmlDocument
                        Dim vXMLInicial As String = ""
                        Dim vCaminhoXMLenvio As String = ""
                        Dim vCaminhoXMLResposta As String = ""

                        ' vDataI and vDataF carry either a dd/MM/yyyy date range or an RPS number
                        ' range into listarNotas. Only a date filter with five or fewer listed
                        ' rows passes the picker dates. Every other case passes the batch's first
                        ' and last RPS numbers, and so does any batch size of 1 below.
                        If rdbPorData.Checked Then
                            If listaDados.Items.Count > 5 Then
                                ' Example: with 8 rows listed under the date filter and a batch
                                ' running from RPS 101 to 110, vDataI becomes "101" and vDataF
                                ' "110", the same values the RPS filter would pass.
                                vDataI = vNumNotaI.ToString
                                vDataF = vNumNotaF.ToString
                            Else
                                ' In a .NET custom format the slash stands for the current
                                ' culture's date separator. The text therefore contains slashes
                                ' only where the culture uses them as separator, and listarNotas
                                ' receives it in that form.
                                vDataI = CDate(DataInicialDateTimePicker.Value).ToString("dd/MM/yyyy")
                                vDataF = CDate(DataFinalDateTimePicker.Value).ToString("dd/MM/yyyy")
                            End If
                        Else
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                        End If

                        If vMAXQtdRPSLote = 1 Then
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                        End If

                        ' The empty lot number and the four False flags select the plain listing.
                        ' Lot mode elsewhere passes vNumLote with True as the first flag.
                        NotasComErro = NotaDados.listarNotas(vCODEMPRESA, vSerieLote, vDataI, vDataF, CodigosTributacaoNFSe, "", False, False, False, False)

                        ' An empty note list stops the loop without an error message. Batches sent
                        ' before it are kept.
                        If NotasComErro.Count = 0 Then
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            btnGerarLote.Enabled = True
                            btnGerarLote.Focus()
                            Me.Refresh()
                            Exit For
                        End If

                        'gera o XML de envio
                        vArquivoGerado = Integracoes.Elotech.GerarXml(NotasComErro)

                        ' The send copy and the expected reply share the generated file's name,
                        ' under PATH_EnviosLoteRps and PATH_Respostas respectively.
                        vCaminhoXMLenvio = PATH_EnviosLoteRps & Path.GetFileName(vArquivoGerado)
                        Dim vCopia As String = ELOTECH_pathEnviado & Path.GetFileName(vArquivoGerado)
                        vCaminhoXMLResposta = PATH_Respostas & Path.GetFileName(vArquivoGerado)

                        ' A missing file calls finalizarSqlTransaction, re-runs the search and
                        ' returns False at once, skipping Sair.
                        If Not File.Exists(vArquivoGerado) Then
                            finalizarSqlTransaction()
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            listaDados.SelectedItems.Clear()
                            Me.Refresh()

                            btnGerarLote.Enabled = True
                            btnPesquisar.PerformClick()
                            btnPesquisar.Focus()
                            Return False
                        End If

                        CaminhoCompletoXML = Path.GetFileName(vArquivoGerado)

                        ' The file is read, its text taken as one string and parsed again from
                        ' that string. vXmlDoc then holds the same content when it is saved to the
                        ' send path.
                        vXmlDoc.Load(vArquivoGerado)
                        vXMLInicial = vXmlDoc.OuterXml

                        vXmlDoc.LoadXml(vXMLInicial)

                        ' The document is written as UTF-8 without a byte-order mark. A failed
                        ' write is passed on to the outer handler, and nothing is sent.
                        Try
                            Using writer As TextWriter = New StreamWriter(vCaminhoXMLenvio, False, New UTF8Encoding(False))
                                vXmlDoc.Save(writer)
                            End Using
                        Catch
                            Throw
                        End Try

                        txtValidacao.Visible = False
                        txtValidacao.SendToBack()

                        lbMensagem.Text = "Aguarde, enviando o lote " & vNUMEROLOTE & " (RPS " & Val(vNumNotaI).ToString & " à " & Val(vNumNotaF).ToString & ")..."
                        lbMensagem.ForeColor = Color.Red
                        Me.Refresh()

                        Dim vEnvio As Boolean

                        ' Only the synchronous service is used, so no protocol, situation or lot
                        ' query follows in this branch.
                        vEnvio = Integracoes.Elotech.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLenvio)

                        ' A failed send calls finalizarSqlTransaction and a successful one calls
                        ' confirmarSqlTransaction, both before the reply is read. A rejected reply
                        ' below therefore calls finalizarSqlTransaction after the confirmation has
                        ' already run.
                        If Not vEnvio Then
                            finalizarSqlTransaction()

                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            Me.Refresh()

                            Exit For
                        Else
                            confirmarSqlTransaction()

                            lbMensagem.Text = "Lote enviado! Aguarde, processando resposta da prefeitura..."
                            lbMensagem.ForeColor = Color.Red
                            Me.Refresh()

                            ' One-second pause before the reply file is read.
                            System.Threading.Thread.Sleep(1000)

                            Dim dtRetorno As New DataTable

                            ' The reply is read from vCaminhoXMLResposta, the file named after the
                            ' sent batch under PATH_Respostas. The three empty strings fill the
                            ' parser's trailing parameters.
                            dtRetorno = Integracoes.Elotech.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")

                            ' An empty table skips the error test entirely. The grid then shows
                            ' the empty view, and the batch still counts as concluded.
                            If dtRetorno.Rows.Count > 0 Then
                                ' Only the first row's Situacao decides. The exact text
                                ' "Processado com Erro" stops the loop and leaves the reply in the
                                ' grid.
                                If dtRetorno.Columns.Contains("Situacao") AndAlso dtRetorno.Rows(0)("Situacao") = "Processado com Erro" Then
                                    finalizarSqlTransaction()

                                    ' Rows(0)("NumeroLote") throws when the reply has no
                                    ' NumeroLote column. That exception ends the whole run in the
                                    ' Catch instead of showing this message.
                                    lbMensagem.Text = "Processo Cancelado! O lote RPS Nº " & dtRetorno.Rows(0)("NumeroLote") & " contém erros."
                                    lbMensagem.ForeColor = Color.Red

                                    gridResposta.DataSource = dtRetorno.DefaultView
                                    Me.Refresh()
                                    Exit For
                                End If
                            End If

                            ' A successful reply is shown as well, and the loop goes on to the
                            ' next batch.
                            gridResposta.DataSource = dtRetorno.DefaultView

                            ' Shown after each accepted batch. The next batch overwrites it with
                            ' its own progress message, so it stays visible only after the last
                            ' one.
                            lbMensagem.Text = "Processo Concluído!"
                            lbMensagem.ForeColor = Color.Red
                            Me.Refresh()
                        End If
                    Next

                ElseIf vPrestadora = Enumeradores.Prestadora.QUATRO_R OrElse vPrestadora = Enumeradores.Prestadora.ABACO OrElse vPrestadora = Enumeradores.Prestadora.ABASE OrElse
                       vPrestadora = Enumeradores.Prestadora.AGILI OrElse vPrestadora = Enumeradores.Prestadora.BETHA OrElse vPrestadora = Enumeradores.Prestadora.BH_WS OrElse
                       vPrestadora = Enumeradores.Prestadora.CENTI OrElse vPrestadora = Enumeradores.Prestadora.CONAM_WS OrElse vPrestadora = Enumeradores.Prestadora.COPLAN OrElse
                       vPrestadora = Enumeradores.Prestadora.COPLAN_V203 OrElse vPrestadora = Enumeradores.Prestadora.DB_SELLER OrElse vPrestadora = Enumeradores.Prestadora.DSF OrElse
                       vPrestadora = Enumeradores.Prestadora.DSF_NEW OrElse vPrestadora = Enumeradores.Prestadora.EL_ISSONLINE OrElse vPrestadora = Enumeradores.Prestadora.EQUIPLANO OrElse
                       vPrestadora = Enumeradores.Prestadora.ELOTECH_WS OrElse vPrestadora = Enumeradores.Prestadora.RIO_BRANCO OrElse vPrestadora = Enumeradores.Prestadora.WEBFISCO OrElse
                       vPrestadora = Enumeradores.Prestadora.FISSLEX OrElse vPrestadora = Enumeradores.Prestadora.GINFES OrElse vPrestadora = Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS OrElse
                       vPrestadora = Enumeradores.Prestadora.GNOTA OrElse vPrestadora = Enumeradores.Prestadora.GIAP OrElse vPrestadora = Enumeradores.Prestadora.GEFISCO_WS OrElse
                       vPrestadora = Enumeradores.Prestadora.ASPEC OrElse vPrestadora = Enumeradores.Prestadora.BARUERI_WS OrElse vPrestadora = Enumeradores.Prestadora.GEMMAP OrElse vPrestadora = Enumeradores.Prestadora.LENCOIS_PAULISTA OrElse
                       vPrestadora = Enumeradores.Prestadora.GOIANIA OrElse vPrestadora = Enumeradores.Prestadora.GOV_DIGITAL OrElse vPrestadora = Enumeradores.Prestadora.SEPRORGS OrElse
                       vPrestadora = Enumeradores.Prestadora.EL OrElse vPrestadora = Enumeradores.Prestadora.VILAVELHA_WS OrElse vPrestadora = Enumeradores.Prestadora.INFISC OrElse
                       vPrestadora = Enumeradores.Prestadora.PORTAL_FACIL OrElse vPrestadora = Enumeradores.Prestadora.CURITIBA OrElse vPrestadora = Enumeradores.Prestadora.ISS_ELETRONICO OrElse
                       vPrestadora = Enumeradores.Prestadora.ISSNET OrElse vPrestadora = Enumeradores.Prestadora.ISSONLINE OrElse vPrestadora = Enumeradores.Prestadora.ISSWEB_WS OrElse
                       vPrestadora = Enumeradores.Prestadora.JOAO_PESSOA OrElse vPrestadora = Enumeradores.Prestadora.LEXSOM OrElse vPrestadora = Enumeradores.Prestadora.LONDRINA OrElse
                       vPrestadora = Enumeradores.Prestadora.METROPOLIS_WEB OrElse vPrestadora = Enumeradores.Prestadora.NEA OrElse vPrestadora = Enumeradores.Prestadora.PORTO_ALEGRE OrElse
                       vPrestadora = Enumeradores.Prestadora.PRONIM_WS OrElse vPrestadora = Enumeradores.Prestadora.PUBLICA OrElse vPrestadora = Enumeradores.Prestadora.RESENDE OrElse
                       vPrestadora = Enumeradores.Prestadora.RIO_DE_JANEIRO OrElse vPrestadora = Enumeradores.Prestadora.SAATRI OrElse vPrestadora = Enumeradores.Prestadora.SALVADOR OrElse
                       vPrestadora = Enumeradores.Prestadora.SAO_PAULO_WS OrElse vPrestadora = Enumeradores.Prestadora.SEMFAZ_ONLINE OrElse vPrestadora = Enumeradores.Prestadora.SIMPLISS OrElse
                       vPrestadora = Enumeradores.Prestadora.SOFTPLAN OrElse vPrestadora = Enumeradores.Prestadora.SIAPPA OrElse vPrestadora = Enumeradores.Prestadora.SPEEDGOV OrElse
                       vPrestadora = Enumeradores.Prestadora.SYSTEM OrElse vPrestadora = Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.THEMA OrElse
                       vPrestadora = Enumeradores.Prestadora.TINUS OrElse vPrestadora = Enumeradores.Prestadora.TIPLAN OrElse vPrestadora = Enumeradores.Prestadora.VITORIA_WS OrElse
                       vPrestadora = Enumeradores.Prestadora.WEBISS_WS OrElse vPrestadora = Enumeradores.Prestadora.WEB_GOVERNO OrElse vPrestadora = Enumeradores.Prestadora.MODERNIZACAO_PUBLICA OrElse
                       vPrestadora = Enumeradores.Prestadora.SIGEP OrElse vPrestadora = Enumeradores.Prestadora.SEMUT_WS OrElse vPrestadora = Enumeradores.Prestadora.SMARAPD OrElse
                       vPrestadora = Enumeradores.Prestadora.RLZ_INFORMATICA OrElse vPrestadora = Enumeradores.Prestadora.RECIFE OrElse vPrestadora = Enumeradores.Prestadora.NFSD OrElse
                       vPrestadora = Enumeradores.Prestadora.SUPERNOVA OrElse vPrestadora = Enumeradores.Prestadora.SIAPSISTEMAS OrElse vPrestadora = Enumeradores.Prestadora.SIAPNET_WS OrElse
                       vPrestadora = Enumeradores.Prestadora.INFISC_NEW OrElse vPrestadora = Enumeradores.Prestadora.DIGIFRED OrElse vPrestadora = Enumeradores.Prestadora.SIGCORP_ABRASF OrElse
                       vPrestadora = Enumeradores.Prestadora.SIGCORP OrElse vPrestadora = Enumeradores.Prestadora.BAUHAUS OrElse vPrestadora = Enumeradores.Prestadora.BELSAVIK_INFORMATICA OrElse
                       vPrestadora = Enumeradores.Prestadora.ETHERIUMTECH OrElse vPrestadora = Enumeradores.Prestadora.MGA OrElse vPrestadora = Enumeradores.Prestadora.ACESSOR_PUBLICO OrElse
                       vPrestadora = Enumeradores.Prestadora.ISSINTEL_WS OrElse vPrestadora = Enumeradores.Prestadora.GOVERNA OrElse vPrestadora = Enumeradores.Prestadora.OBARATEC OrElse
                       vPrestadora = Enumeradores.Prestadora.INFOGOV OrElse vPrestadora = Enumeradores.Prestadora.ERECEITA OrElse vPrestadora = Enumeradores.Prestadora.DSF_ABRASF OrElse
                       vPrestadora = Enumeradores.Prestadora.FINTEL OrElse vPrestadora = Enumeradores.Prestadora.MEMORY OrElse vPrestadora = Enumeradores.Prestadora.JANELA_UNICA OrElse
                       vPrestadora = Enumeradores.Prestadora.PREFEITURA_RAPIDA OrElse vPrestadora = Enumeradores.Prestadora.ISANETO OrElse vPrestadora = Enumeradores.Prestadora.SIMPLISS_ABRASF OrElse
                       vPrestadora = Enumeradores.Prestadora.PORTAL_TRIBUTARIO OrElse vPrestadora = Enumeradores.Prestadora.SINTESE OrElse vPrestadora = Enumeradores.Prestadora.SIL_TECNOLOGIA_V204 OrElse
                       vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF OrElse vPrestadora = Enumeradores.Prestadora.FISCO OrElse vPrestadora = Enumeradores.Prestadora.EL_NFSE OrElse
                       vPrestadora = Enumeradores.Prestadora.IPM OrElse vPrestadora = Enumeradores.Prestadora.ATENDE_NET OrElse vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS OrElse
                       vPrestadora = Enumeradores.Prestadora.EISSNFE OrElse vPrestadora = Enumeradores.Prestadora.IIBRASIL OrElse vPrestadora = Enumeradores.Prestadora.MEGASOFT OrElse vPrestadora = Enumeradores.Prestadora.SINSOFT OrElse
                       vPrestadora = Enumeradores.Prestadora.E_NOTAFISCAL_WS OrElse vPrestadora = Enumeradores.Prestadora.LIBRE OrElse vPrestadora = Enumeradores.Prestadora.GESTAO_ISS OrElse
                       vPrestadora = Enumeradores.Prestadora.SIG_ISS_WEB_WS OrElse vPrestadora = Enumeradores.Prestadora.PRIMAX OrElse vPrestadora = Enumeradores.Prestadora.UDIGITAL OrElse
                       vPrestadora = Enumeradores.Prestadora.TCHE_INFORMATICA OrElse vPrestadora = Enumeradores.Prestadora.GISSONLINE OrElse vPrestadora = Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL Then
                    ' Main path for providers with a web service. For each batch: list the notes,
                    ' build the provider's file, sign it when a certificate is used, save it,
                    ' validate it against the XSD, send it and read the reply. Where the provider
                    ' answers asynchronously, the lot's situation and then the lot itself are
                    ' queried.
                    For i As Integer = 0 To vQtdeLotes - 1

                        ' A fresh list for each batch. In lot mode with no selected row,
                        ' listarNotas is skipped below, and this empty list is what the count
                        ' check then sees.
                        NotasComErro = New List(Of NotaDados)

                        If Not rdbPorLoteRPS.Checked Then
                            ' This branch tests with IsNullOrWhiteSpace, where the other branches
                            ' compare with the empty string. A blank-only vRPSi never gets past
                            ' the prompt, so both tests choose the same path here.
                            If Not String.IsNullOrWhiteSpace(vRPSi) Then
                                vNumNotaI = vRPSi
                            Else
                                ' With a batch size of 50, batch 1 starts at row 50. Column 2 of
                                ' that row holds its RPS number as text, which is passed on
                                ' unchanged.
                                vNumNotaI = listaDados.Items(i * CInt(vMAXQtdRPSLote)).SubItems(2).Text
                            End If

                            If Not String.IsNullOrWhiteSpace(vRPSf) Then
                                vNumNotaF = vRPSf
                            Else
                                If i <> vQtdeLotes - 1 Then
                                    '**** Acessa ultimo item da lista
                                    vNumNotaF = listaDados.Items(((i + 1) * CInt(vMAXQtdRPSLote)) - 1).SubItems(2).Text
                                Else
                                    vNumNotaF = listaDados.Items(listaDados.Items.Count - 1).SubItems(2).Text
                                End If
                            End If
                        ElseIf rdbPorLoteRPS.Checked Then
                            ' dMin and dMax give the lowest and highest RPS number stored for the
                            ' selected lot and this company. The range therefore spans the whole
                            ' lot: a lot holding RPS 40, 41 and 45 gives 40 to 45.
                            vNumNotaI = dMin("NumeroRps", "RPS", "CodEmpresa=" & Val(vCODEMPRESA) & " AND NumeroLote=" & Val(listaDados.SelectedItems(0).SubItems(1).Text))
                            vNumNotaF = dMax("NumeroRps", "RPS", "CodEmpresa=" & Val(vCODEMPRESA) & " AND NumeroLote=" & Val(listaDados.SelectedItems(0).SubItems(1).Text))
                            vSerieLote = vSERIE
                        End If

                        ' These fields outlive the batch. Later in this branch vNOTAi is handed to
                        ' several response parsers, and the ERECEITA and DSF_ABRASF generators
                        ' receive both values.
                        vNOTAi = vNumNotaI.ToString
                        vNOTAf = vNumNotaF.ToString

                        lbMensagem.Text = "Aguarde, gerando lote (RPS " & Val(vNumNotaI).ToString & " à " & Val(vNumNotaF).ToString & ")..."
                        lbMensagem.ForeColor = Color.Red
                        btnGerarLote.Enabled = False

                        Me.Refresh()

                        Dim vDataI As String = String.Empty
                        Dim vDataF As String = String.Empty

                        If rdbPorData.Checked Then
                            If listaDados.Items.Count > 5 Then
                                vDataI = vNumNotaI.ToString
                                vDataF = vNumNotaF.ToString
                            Else
                                vDataI = CDate(DataInicialDateTimePicker.Value).ToString("dd/MM/yyyy")
                                vDataF = CDate(DataFinalDateTimePicker.Value).ToString("dd/MM/yyyy")
                            End If
                        Else
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                        End If

                        ' GOIANIA and SAATRI always select notes by RPS number, whatever filter is
                        ' chosen.
                        If vMAXQtdRPSLote = 1 Or vPrestadora = Enumeradores.Prestadora.GOIANIA Or vPrestadora = Enumeradores.Prestadora.SAATRI Then
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                        End If

                        ' In lot mode the notes come from the selected lot, passed as vNumLote
                        ' with the lot flag set to True. If the selection is gone, only a message
                        ' is shown, and the empty list then stops the run at the count check
                        ' below.
                        If rdbPorLoteRPS.Checked Then
                            If listaDados.SelectedItems.Count > 0 Then
                                NotasComErro = NotaDados.listarNotas(vCODEMPRESA, vSerieLote, vDataI, vDataF, CodigosTributacaoNFSe, vNumLote, True, False, False, False)
                            Else
                                MsgBox("Selecione um lote na lista!", MsgBoxStyle.Critical, "Informação")
                            End If
                        Else
                            NotasComErro = NotaDados.listarNotas(vCODEMPRESA, vSerieLote, vDataI, vDataF, CodigosTributacaoNFSe, "", False, False, False, False)
                        End If

                        If vPrestadora.Equals(Enumeradores.Prestadora.SAO_PAULO_WS) Then
                            ' Before anything is built, RPS numbers already registered with the
                            ' city are offered two ways out. Yes links each existing NFSe to its
                            ' RPS and ends the whole run with True. No leads to a second prompt
                            ' about replacing them: No there cancels, and Yes carries on to build
                            ' and send the batch. Both prompts default to No, so pressing Enter
                            ' never links or replaces.
                            Dim notasComRpsJaEnviados As List(Of DadosNFSe) = SaoPauloWs.RetornaNumeroRpsExistePrefeitura(NotasComErro, objCertificado)
                            ' Any is True as soon as one listed note is already registered. An
                            ' empty result skips both prompts and the batch is built as usual.
                            If notasComRpsJaEnviados.Any Then
                                Dim resposta As MsgBoxResult = MsgBox(String.Format("Os RPS's: {0}{1}{2}Já estão na prefeitura, deseja FAZER O VÍNCULO com as respectivas NFSe´s?",
                                                                                    String.Join(", ", notasComRpsJaEnviados.Select(Function(x) x.NumeroRps.ToString)),
                                                                                    vbNewLine,
                                                                                    vbNewLine),
                                                                      MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question,
                                                                      "Atenção")

                                If resposta = MsgBoxResult.Yes Then
                                    ' finalizarSqlTransaction runs before any link is written. The
                                    ' links that follow are then made one item at a time, in the
                                    ' order the query returned them.
                                    finalizarSqlTransaction()
                                    For Each item In notasComRpsJaEnviados
                                        ' The send id for each link is the current
                                        ' MAX(CodEnvioLoteRPS) plus one, read again for every
                                        ' item. With 41 as the highest id, the first link gets 42.
                                        VincularNFSEComRPS(NZ(pesquisa("MAX(CodEnvioLoteRPS)", "EnviosLoteRPS", ""), 0) + 1, item.NumeroRps, item.NumeroLote, item.SerieRps, item.NumeroNFSe, item.CodigoVerificacao, item.DataEmissaoNFSe, item.Competencia, item.IssRetido, item.ValorIss, item.UrlNFSe, item.PathXmlNfse)
                                    Next

                                    lbMensagem.Text = "Vínculo das NFSe´s com RPS´s realizado com sucesso!"
                                    lbMensagem.ForeColor = Color.Blue
                                    btnGerarLote.Enabled = True
                                    btnGerarLote.Focus()
                                    Me.Cursor = Cursors.Default
                                    ' The list is emptied after linking, so the linked RPS are no
                                    ' longer shown. The user has to search again to see what
                                    ' remains.
                                    listaDados.Items.Clear()
                                    Me.Refresh()

                                    Return True
                                Else
                                    Dim resposta2 As MsgBoxResult = MsgBox(String.Format("Os RPS's: {0}{1}{2}Já estão na prefeitura, deseja SUBSTITUÍ-LOS?",
                                                                                         String.Join(", ", notasComRpsJaEnviados.Select(Function(x) x.NumeroRps.ToString)),
                                                                                         vbNewLine,
                                                                                         vbNewLine),
                                                                           MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question,
                                                                           "Atenção")

                                    If resposta2 = MsgBoxResult.No Then
                                        lbMensagem.Text = "Processo Cancelado!"
                                        lbMensagem.ForeColor = Color.Red
                                        btnGerarLote.Enabled = True
                                        btnGerarLote.Focus()
                                        Me.Cursor = Cursors.Default
                                        Me.Refresh()
                                        ' Returns before this batch's file is built, so nothing of
                                        ' this batch is sent. Any earlier batch of the run has
                                        ' already been sent and stays that way.
                                        Return False
                                    End If
                                End If
                            End If
                        End If

                        Dim vXmlDoc As New XmlDocument
                        Dim vXMLInicial As String = String.Empty
                        Dim vCaminhoXMLenvio As String = String.Empty
                        ' The send path used by the save, the schema check and the transmit step
                        ' of this branch. It is set only after the generator has run.
                        Dim CaminhoXMLenvio As String = String.Empty
                        Dim vCaminhoXMLResposta As String = String.Empty
                        Dim vCaminhoSchema As String = String.Empty
                        Dim vArquivoSchema As String = String.Empty

                        ' In this branch an empty note list returns False at once, instead of only
                        ' leaving the loop.
                        If NotasComErro.Count = 0 Then
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            btnGerarLote.Enabled = True
                            btnGerarLote.Focus()
                            Me.Cursor = Cursors.Default
                            Me.Refresh()
                            ' Returning here skips Sair. The cursor and the button have already
                            ' been reset by the lines above, so the form is left usable.
                            Return False
                        End If

                        ' Each case returns the path of the file it generated. A few generators
                        ' also take switches from the form (ISS rate, ISS value, monitoring
                        ' address) or the lot globals, which must already hold the values for this
                        ' batch.
                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.QUATRO_R
                                vArquivoGerado = Integracoes.QuatroR.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ABACO
                                ' The two empty strings fill the generator's extra parameters.
                                ' ABACO, DB_SELLER, GINFES, SAO_JOSE_DOS_PINHAIS, WEBISS_WS and
                                ' ISSINTEL_WS are all given the same empty pair here.
                                vArquivoGerado = Integracoes.Abaco.GerarXml(NotasComErro, "", "")
                            Case Enumeradores.Prestadora.ABASE
                                vArquivoGerado = Integracoes.Abase.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ASPEC
                                vArquivoGerado = Integracoes.Aspec.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.BARUERI_WS
                                vArquivoGerado = Integracoes.BarueriWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.AGILI
                                vArquivoGerado = Integracoes.Agili.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.BETHA
                                vArquivoGerado = Integracoes.Betha.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.LIBRE
                                vArquivoGerado = Integracoes.Libre.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.BH_WS
                                vArquivoGerado = Integracoes.BhWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.CENTI
                                vArquivoGerado = Integracoes.Centi.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.CONAM_WS
                                ' The monitoring check box sets a switch of the ConamWs file. No
                                ' other step of this method reads that box.
                                vArquivoGerado = Integracoes.ConamWs.GerarXml(NotasComErro, ChkMonitoramentoPrestadoNoEnderecoPrestador.Checked)
                            Case Enumeradores.Prestadora.COPLAN
                                ' COPLAN picks the V202 generator when CoplanV202 reports that
                                ' layout. The transmit and response steps repeat the same test, so
                                ' the file, the service and the parser stay on the same layout.
                                If Integracoes.CoplanV202.UtilizaLayoutV202() Then
                                    vArquivoGerado = Integracoes.CoplanV202.GerarXml(NotasComErro)
                                Else
                                    vArquivoGerado = Integracoes.Coplan.GerarXml(NotasComErro)
                                End If
                            Case Enumeradores.Prestadora.COPLAN_V203
                                vArquivoGerado = Integracoes.CoplanV203.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.DB_SELLER
                                vArquivoGerado = Integracoes.DbSeller.GerarXml(NotasComErro, "", "")
                            Case Enumeradores.Prestadora.DSF
                                vArquivoGerado = Integracoes.Dsf.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.DSF_NEW
                                vArquivoGerado = Integracoes.DsfNew.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.EL_ISSONLINE
                                vArquivoGerado = Integracoes.ElIssOnline.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.EQUIPLANO
                                vArquivoGerado = Integracoes.Equiplano.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ELOTECH_WS
                                vArquivoGerado = Integracoes.ElotechWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.RIO_BRANCO
                                vArquivoGerado = Integracoes.RioBranco.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.WEBFISCO
                                vArquivoGerado = Integracoes.WebFisco.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.FISSLEX
                                vArquivoGerado = Integracoes.Fisslex.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.GIAP
                                vArquivoGerado = Integracoes.Giap.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.GINFES
                                vArquivoGerado = Integracoes.Ginfes.GerarXml(NotasComErro, "", "")
                            Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                                vArquivoGerado = Integracoes.SaoJoseDosPinhais.GerarXml(NotasComErro, "", "")
                            Case Enumeradores.Prestadora.GNOTA
                                vArquivoGerado = Integracoes.Gnota.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.GEFISCO_WS
                                vArquivoGerado = Integracoes.GefiscoWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.GEMMAP
                                vArquivoGerado = Integracoes.Gemmap.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.GOIANIA
                                vArquivoGerado = Integracoes.Goiania.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.GOV_DIGITAL
                                ' chkInformarAliquotaISS is passed to GOV_DIGITAL, PRONIM_WS,
                                ' DIGIFRED, JOAO_PESSOA, UDIGITAL and PADRAO_NFSE_NACIONAL. The
                                ' other generators do not receive it here.
                                vArquivoGerado = Integracoes.GovDigital.GerarXml(NotasComErro, chkInformarAliquotaISS.Checked)
                            Case Enumeradores.Prestadora.SEPRORGS
                                vArquivoGerado = Integracoes.SeproRgs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.EL
                                vArquivoGerado = Integracoes.El.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.VILAVELHA_WS
                                vArquivoGerado = Integracoes.VilaVelhaWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.INFISC
                                vArquivoGerado = Integracoes.Infisc.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ISSNET
                                vArquivoGerado = Integracoes.IssNet.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ISS_ELETRONICO
                                vArquivoGerado = Integracoes.IssEletronico.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.CURITIBA
                                vArquivoGerado = Integracoes.Curitiba.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ISSONLINE
                                vArquivoGerado = Integracoes.IssOnline.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ISSWEB_WS
                                vArquivoGerado = Integracoes.IssWebWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.JOAO_PESSOA
                                ' JOAO_PESSOA takes the ISS value box before the ISS rate box.
                                ' UDIGITAL, further down, takes the same two boxes in the opposite
                                ' order, rate first.
                                vArquivoGerado = Integracoes.JoaoPessoa.GerarXml(NotasComErro, ChkInformarValorISS.Checked, chkInformarAliquotaISS.Checked)
                            Case Enumeradores.Prestadora.LEXSOM
                                vArquivoGerado = Integracoes.Lexsom.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.LENCOIS_PAULISTA
                                vArquivoGerado = Integracoes.LencoisPaulista.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.METROPOLIS_WEB
                                vArquivoGerado = Integracoes.MetropolisWeb.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.NEA
                                vArquivoGerado = Integracoes.Nea.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.NFSD
                                vArquivoGerado = Integracoes.NFSd.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.PORTAL_FACIL
                                vArquivoGerado = Integracoes.PortalFacilWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.PORTO_ALEGRE
                                vArquivoGerado = Integracoes.PortoAlegre.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.PRONIM_WS
                                vArquivoGerado = Integracoes.PronimWs.GerarXml(NotasComErro, chkInformarAliquotaISS.Checked)
                            Case Enumeradores.Prestadora.PUBLICA
                                vArquivoGerado = Integracoes.Publica.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.RESENDE
                                vArquivoGerado = Integracoes.Resende.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                                vArquivoGerado = Integracoes.RioDeJaneiro.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SAATRI
                                vArquivoGerado = Integracoes.Saatri.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SALVADOR
                                vArquivoGerado = Integracoes.Salvador.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SAO_PAULO_WS
                                ' PossuiCertificado is called with objCertificado before GerarXml
                                ' receives that same variable.
                                Dim existeCertificado As Boolean = PossuiCertificado(objCertificado)
                                vArquivoGerado = Integracoes.SaoPauloWs.GerarXml(NotasComErro, objCertificado)
                            Case Enumeradores.Prestadora.SEMFAZ_ONLINE
                                vArquivoGerado = Integracoes.SemfazOnline.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SIAPPA
                                vArquivoGerado = Integracoes.Siappa.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SIAPSISTEMAS
                                vArquivoGerado = Integracoes.SiapSistemas.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SIGEP
                                vArquivoGerado = Integracoes.Sigep.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SIMPLISS
                                vArquivoGerado = Integracoes.SimplIss.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SOFTPLAN
                                ' SOFTPLAN's file comes from EnvioRps rather than from a GerarXml
                                ' method, but its return value is used the same way, as the
                                ' generated path.
                                vArquivoGerado = Integracoes.Softplan.EnvioRps(NotasComErro)
                            Case Enumeradores.Prestadora.SPEEDGOV
                                vArquivoGerado = Integracoes.SpeedGov.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SUPERNOVA
                                vArquivoGerado = Integracoes.Supernova.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SYSTEM
                                vArquivoGerado = Integracoes.SystemWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.TECNOS
                                vArquivoGerado = Integracoes.Tecnos.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.THEMA
                                vArquivoGerado = Integracoes.Thema.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.TINUS
                                ' TINUS takes False and two empty strings after the notes.
                                vArquivoGerado = Integracoes.Tinus.GerarXml(NotasComErro, False, "", "")
                            Case Enumeradores.Prestadora.TIPLAN
                                ' Cast(Of NotaDados).ToList builds a new List with the batch's
                                ' notes, so Tiplan receives a separate list object rather than
                                ' NotasComErro itself.
                                vArquivoGerado = Integracoes.Tiplan.GerarXml(NotasComErro.Cast(Of NotaDados).ToList)
                            Case Enumeradores.Prestadora.VITORIA_WS
                                vArquivoGerado = Integracoes.VitoriaWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.WEB_GOVERNO
                                vArquivoGerado = Integracoes.WebGoverno.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                                vArquivoGerado = Integracoes.ModernizacaoPublica.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.WEBISS_WS
                                vArquivoGerado = Integracoes.WebIssWs.GerarXml(NotasComErro, "", "")
                            Case Enumeradores.Prestadora.SEMUT_WS
                                vArquivoGerado = Integracoes.SemutWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.RECIFE
                                vArquivoGerado = Integracoes.Recife.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SMARAPD
                                vArquivoGerado = Integracoes.SmaraPd.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.RLZ_INFORMATICA
                                vArquivoGerado = Integracoes.RlzInformatica.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SIAPNET_WS
                                vArquivoGerado = Integracoes.SiapNetWS.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.INFISC_NEW
                                vArquivoGerado = Integracoes.InfiscNew.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.DIGIFRED
                                vArquivoGerado = Integracoes.Digifred.GerarXml(NotasComErro, chkInformarAliquotaISS.Checked)
                            Case Enumeradores.Prestadora.SIGCORP_ABRASF
                                vArquivoGerado = Integracoes.SigCorpAbrasf.GerarXml(NotasComErro)
                            ' SIGCORP and LONDRINA share one generator. Their transmit and
                            ' response cases are shared the same way.
                            Case Enumeradores.Prestadora.SIGCORP, Enumeradores.Prestadora.LONDRINA
                                vArquivoGerado = Integracoes.Sigcorp.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.BAUHAUS
                                vArquivoGerado = Integracoes.Bauhaus.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.BELSAVIK_INFORMATICA
                                vArquivoGerado = Integracoes.BelsavikInformatica.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ETHERIUMTECH
                                vArquivoGerado = Integracoes.Etheriumtech.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.MGA
                                vArquivoGerado = Integracoes.Mga.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ACESSOR_PUBLICO
                                vArquivoGerado = Integracoes.AcessorPublico.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ISSINTEL_WS
                                vArquivoGerado = Integracoes.IssIntelWs.GerarXml(NotasComErro, "", "")
                            Case Enumeradores.Prestadora.GOVERNA
                                vArquivoGerado = Integracoes.Governa.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.OBARATEC
                                vArquivoGerado = Integracoes.Obaratec.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.INFOGOV
                                vArquivoGerado = Integracoes.Infogov.GerarXML(NotasComErro)
                            Case Enumeradores.Prestadora.ERECEITA
                                ' ERECEITA reads the lot number, the range, the series and the
                                ' company from the shared fields, in the order lot, first RPS,
                                ' last RPS, series, company. DSF_ABRASF below takes the same kind
                                ' of values in a different order.
                                vArquivoGerado = ServiceNFSe.Integracoes.EReceita.GerarXml(NotasComErro, vNUMEROLOTE, vNOTAi, vNOTAf, vSERIE, vCODEMPRESA)
                            Case Enumeradores.Prestadora.DSF_ABRASF
                                ' DSF_ABRASF takes company, lot, series, first RPS and last RPS,
                                ' in that order, unlike ERECEITA above. A change to either
                                ' signature must keep its own order.
                                vArquivoGerado = ServiceNFSe.Integracoes.DsfAbrasf.GerarXml(NotasComErro, vCODEMPRESA, vNUMEROLOTE, vSERIE, vNOTAi, vNOTAf)
                            Case Enumeradores.Prestadora.FINTEL
                                vArquivoGerado = Integracoes.Fintel.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.MEMORY
                                vArquivoGerado = Integracoes.Memory.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.JANELA_UNICA
                                vArquivoGerado = Integracoes.JanelaUnica.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.PREFEITURA_RAPIDA
                                vArquivoGerado = Integracoes.PrefeituraRapida.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ISANETO
                                vArquivoGerado = Integracoes.Isaneto.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SIMPLISS_ABRASF
                                vArquivoGerado = Integracoes.SimplissAbrasf.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO
                                vArquivoGerado = Integracoes.PortalTributario.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SINTESE
                                vArquivoGerado = Integracoes.Sintese.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204
                                vArquivoGerado = Integracoes.SilTecnologiaV204.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF
                                vArquivoGerado = Integracoes.IpmSistemasAbrasf.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.IPM
                                ' IPM gets only the first listed note, NotasComErro(0), not the
                                ' whole list. Its response step also reads the first note. The
                                ' list is known to be non-empty here because an empty list already
                                ' returned above.
                                vArquivoGerado = Integracoes.Ipm.GerarXml(NotasComErro(0))
                            Case Enumeradores.Prestadora.ATENDE_NET
                                vArquivoGerado = Integracoes.AtendeNet.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS
                                vArquivoGerado = Integracoes.IpmSistemas.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.EISSNFE
                                vArquivoGerado = Integracoes.EIssNfe.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.IIBRASIL
                                vArquivoGerado = Integracoes.IIBrasil.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.MEGASOFT
                                vArquivoGerado = Integracoes.Megasoft.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SINSOFT
                                vArquivoGerado = Integracoes.Sinsoft.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.FISCO
                                vArquivoGerado = Integracoes.Fisco.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.EL_NFSE
                                vArquivoGerado = Integracoes.ElNfse.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.E_NOTAFISCAL_WS
                                vArquivoGerado = Integracoes.ENotaFiscalWs.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.GESTAO_ISS
                                vArquivoGerado = Integracoes.GestaoIss.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.PRIMAX
                                vArquivoGerado = Integracoes.Primax.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.UDIGITAL
                                vArquivoGerado = Integracoes.Udigital.GerarXml(NotasComErro, chkInformarAliquotaISS.Checked, ChkInformarValorISS.Checked)
                            Case Enumeradores.Prestadora.TCHE_INFORMATICA
                                vArquivoGerado = Integracoes.TcheInformatica.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.GISSONLINE
                                vArquivoGerado = Integracoes.GissOnline.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                                ' The file is generated only when VerificarCertificado returns
                                ' True. Besides SAO_PAULO_WS, this is the only generator here that
                                ' is given the certificate.
                                If VerificarCertificado(objCertificado, btnGerarLote) Then vArquivoGerado = Integracoes.PadraoNFSeNacional.GerarXml(NotasComErro, objCertificado, chkInformarAliquotaISS.Checked)
                        End Select

                        ' For municipalities reported by MunicipiosAjustadosBucket, the generated
                        ' file is used in place. For the others it is written into
                        ' PATH_EnviosLoteRps under the same name. The reply path is always
                        ' PATH_Respostas plus that name, and the schema comes from the configured
                        ' XSD name.
                        CaminhoXMLenvio = If(MunicipiosAjustadosBucket(), vArquivoGerado, PATH_EnviosLoteRps & Path.GetFileName(vArquivoGerado))
                        vCaminhoXMLResposta = PATH_Respostas & Path.GetFileName(vArquivoGerado)
                        ' PATH_Schemas and XSD are joined by plain concatenation, so the folder
                        ' must end with a separator. The same XSD name is used for every batch of
                        ' the run.
                        vArquivoSchema = PATH_Schemas & XSD
                        Dim vXSDType As String = XSD

                        ' A missing file stops the whole run with False, not only this batch, and
                        ' skips Sair.
                        If Not File.Exists(vArquivoGerado) Then
                            finalizarSqlTransaction()

                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            listaDados.SelectedItems.Clear()
                            Me.Refresh()

                            btnGerarLote.Enabled = True
                            btnPesquisar.PerformClick()
                            btnPesquisar.Focus()
                            Return False
                        End If

                        CaminhoCompletoXML = Path.GetFileName(vArquivoGerado)

                        ' A certificate check that fails stops the loop. Batches sent before it
                        ' are kept.
                        If vUsaCertificado Then
                            If Not VerificarCertificado(objCertificado, btnGerarLote) Then
                                Exit For
                            End If
                            ' WEBISS_WS on its non-V202 layout is loaded as generated, without
                            ' signing, even when a certificate is in use. All other providers have
                            ' existing signatures removed first and are then signed, with the note
                            ' count passed to Assinar.
                            If vPrestadora = Enumeradores.Prestadora.WEBISS_WS And Not WebIssWs.UtilizaLayoutV202() Then
                                vXmlDoc.Load(vArquivoGerado)
                                vXMLInicial = vXmlDoc.OuterXml
                            Else
                                vXmlDoc.Load(vArquivoGerado)
                                ' RemoverAssinaturas runs on the loaded text before Assinar.
                                ' Assinar then receives the provider, the service name and the
                                ' note count, for example 12 for a batch of 12 notes.
                                vXMLInicial = Assinatura.Assinar(Assinatura.RemoverAssinaturas(vXmlDoc.OuterXml), objCertificado, vPrestadora, "EnviarLoteRps", NotasComErro.Count)
                            End If

                        Else
                            ' Without a certificate, the generated text is used unsigned and goes
                            ' straight to the save step.
                            vXmlDoc.Load(vArquivoGerado)
                            vXMLInicial = vXmlDoc.OuterXml
                        End If

                        Select Case vPrestadora
                            'Para estas prefeituras(ISS), o XML não deve ser formatado, apenas removida a declaração e salvo no HD
                            Case Enumeradores.Prestadora.ABACO,
                             Enumeradores.Prestadora.COPLAN,
                             Enumeradores.Prestadora.COPLAN_V203,
                             Enumeradores.Prestadora.ISSONLINE,
                             Enumeradores.Prestadora.ISSWEB_WS,
                             Enumeradores.Prestadora.NEA,
                             Enumeradores.Prestadora.VITORIA_WS,
                             Enumeradores.Prestadora.WEBISS_WS
                                ' These providers get the text exactly as produced, not the
                                ' reformatting of Case Else. It is written with StreamWriter's
                                ' default UTF-8 encoding, which has no byte-order mark. Any
                                ' existing file is deleted first. A write error calls
                                ' finalizarSqlTransaction, shows the exception text and stops the
                                ' loop.
                                Try
                                    If File.Exists(CaminhoXMLenvio) Then
                                        File.Delete(CaminhoXMLenvio)
                                    End If
                                    Dim objArquivo As New StreamWriter(CaminhoXMLenvio)
                                    If vPrestadora = Enumeradores.Prestadora.ABACO Or vPrestadora = Enumeradores.Prestadora.ISSWEB_WS Then
                                        ' Only this exact declaration is removed: lower-case utf-8
                                        ' in double quotes. Any other spelling of the declaration
                                        ' stays in the file.
                                        vXMLInicial = vXMLInicial.Replace("<?xml version=""1.0"" encoding=""utf-8""?>", "")
                                        objArquivo.Write(vXMLInicial)
                                    ElseIf vPrestadora = Enumeradores.Prestadora.ISSONLINE Then
                                        ' Self-closed COMPLEMENTO and OBSERVACAO are expanded into
                                        ' start and end tags. Every other empty element keeps the
                                        ' short form.
                                        vXMLInicial = vXMLInicial.Replace("<COMPLEMENTO/>", "<COMPLEMENTO></COMPLEMENTO>")
                                        vXMLInicial = vXMLInicial.Replace("<OBSERVACAO/>", "<OBSERVACAO></OBSERVACAO>")
                                        objArquivo.Write(vXMLInicial)
                                    Else
                                        objArquivo.Write(vXMLInicial)
                                    End If
                                    ' Flush then Close writes out whatever is buffered and
                                    ' releases the file before the schema check reads it back.
                                    objArquivo.Flush()
                                    objArquivo.Close()

                                Catch ex As Exception
                                    ' A write failure calls finalizarSqlTransaction and stops the
                                    ' loop. The exception text is shown only after the screen has
                                    ' been updated with the cancel message.
                                    finalizarSqlTransaction()

                                    lbMensagem.Text = "Processo Cancelado!"
                                    lbMensagem.ForeColor = Color.Red
                                    btnGerarLote.Enabled = True
                                    btnGerarLote.Focus()
                                    Me.Refresh()
                                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Erro")
                                    Exit For
                                End Try
                            Case Else 'Qualquer outra prefeitura, formata e salva o XML no HD
                                ' The text, signed or not, is parsed again so that Save can
                                ' reformat it into the send path.
                                vXmlDoc.LoadXml(vXMLInicial)

                                Try
                                    ' XmlDocument.Save through a TextWriter uses the writer's
                                    ' UTF-8 encoding without a byte-order mark. Because
                                    ' PreserveWhitespace is left False, it writes the document
                                    ' indented, so the file on disk differs in layout from
                                    ' vXMLInicial. A failed write is passed on to the outer
                                    ' handler, and nothing is sent.
                                    Using writer As TextWriter = New StreamWriter(CaminhoXMLenvio, False, New UTF8Encoding(False))
                                        vXmlDoc.Save(writer)
                                    End Using
                                Catch
                                    Throw
                                End Try

                        End Select

                        ' Schema validation runs on the file as written. A failure stops the loop
                        ' before this batch is sent; earlier batches are already sent.
                        If Not VerificarSchemas(CaminhoXMLenvio, vArquivoSchema, btnGerarLote) Then
                            Exit For
                        End If

                        ' The schema check passed, so the validation box is hidden again before
                        ' the send begins.
                        txtValidacao.Visible = False
                        txtValidacao.SendToBack()

                        ' Stays False for a provider with no Case in the Select below.
                        Dim vTransmitirServico As Boolean = False
                        ' A reply that ATENDE_NET cannot read as XML comes back here, for its
                        ' response step to show (IPM takes the same argument).
                        Dim vMsgErro As String = String.Empty
                        ' vPROTOCOLO is cleared before each send. The checks after the reply treat
                        ' an empty value as "no protocol for this batch", so a protocol from a
                        ' previous batch cannot be taken for this one.
                        vPROTOCOLO = String.Empty

                        lbMensagem.Text = "Aguarde, enviando o lote " & vNUMEROLOTE & " (RPS " & Val(vNumNotaI).ToString & " à " & Val(vNumNotaF).ToString & ")..."
                        lbMensagem.ForeColor = Color.Red
                        Me.Refresh()

                        ' The service chosen for a provider here must match the one handed to its
                        ' ProcessarRespostas in the response Select below, because the reply is
                        ' parsed for that service. Several providers switch between the
                        ' synchronous and asynchronous service by the same test in both places:
                        ' Agili with layout V100 and one note, Betha layout 202, CoplanV202,
                        ' IssNet synchronous send, Pronim V2 or later, Tiplan 203, WebIss V202,
                        ' and El for BARREIRAS.
                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.QUATRO_R
                                vTransmitirServico = ServiceNFSe.Integracoes.QuatroR.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.ABACO
                                ' ABACO's send result is then checked for MANAUS. For other ABACO
                                ' cities, a False result is left to the common check after this
                                ' Select.
                                vTransmitirServico = ServiceNFSe.Integracoes.Abaco.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)

                                ' For MANAUS a failed send is followed by confirmarSqlTransaction
                                ' and a lookup of each RPS on its own. One failed lookup returns
                                ' False and leaves the remaining RPS unchecked. Otherwise the run
                                ' ends with True, and any later batches are not sent. One row of
                                ' listaDados is removed per RPS so the count label follows the
                                ' progress.
                                If Not vTransmitirServico AndAlso dadosEmpresa.Cidade.Equals("MANAUS") Then
                                    confirmarSqlTransaction()

                                    ' Each note of the batch is looked up in turn, in list order.
                                    ' The first failed lookup ends the run, so later notes are not
                                    ' queried.
                                    For Each nota As NotaDados In NotasComErro
                                        ' Each RPS is looked up by number, together with the lot
                                        ' and series fields and the certificate. The two empty
                                        ' strings fill the remaining parameters.
                                        Dim consultou As Boolean = ConsultarNfsePorRps(nota.NumeroRps, vNUMEROLOTE, vSERIE, objCertificado, "", "")

                                        If Not consultou Then
                                            lbMensagem.Text = "Processo Cancelado. Não foi possível obter o retorno da prefeitura!"
                                            lbMensagem.ForeColor = Color.Red
                                            ' This return comes after confirmarSqlTransaction has
                                            ' already run for the batch. finalizarSqlTransaction
                                            ' is not called on this path.
                                            Return False
                                        End If

                                        If listaDados.Items.Count <> 0 Then
                                            ' RemoveAt(0) on an empty list throws
                                            ' ArgumentOutOfRangeException. The count check avoids
                                            ' that when the batch has more notes than rows
                                            ' remaining in the list.
                                            listaDados.Items.RemoveAt(0)
                                        End If

                                        ' Example: with 5 rows listed before this RPS, one is
                                        ' removed and the label reads "4 RPS's listados.".
                                        lbRegistros.Text = listaDados.Items.Count.ToString & " RPS's listados."

                                        Me.Refresh()
                                    Next

                                    lbMensagem.Text = "Processo Concluído!"
                                    lbMensagem.ForeColor = Color.Blue
                                    Return True
                                End If
                            Case Enumeradores.Prestadora.ABASE
                                vTransmitirServico = ServiceNFSe.Integracoes.Abase.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.ASPEC
                                ' ASPEC sends with GerarNfse. Its response case passes vNOTAi to
                                ' the parser.
                                vTransmitirServico = Integracoes.Aspec.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.BARUERI_WS
                                vTransmitirServico = Integracoes.BarueriWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.AGILI
                                ' A V100 layout with exactly one note is issued directly with
                                ' GerarNfse. The same test selects GerarNfse again when the reply
                                ' is processed.
                                If Agili.UtilizaLayoutV100 AndAlso NotasComErro.Count = 1 Then
                                    vTransmitirServico = Agili.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio)
                                Else
                                    vTransmitirServico = Agili.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio)
                                End If
                            Case Enumeradores.Prestadora.BETHA
                                If Integracoes.Betha.UtilizaLayout202 Then
                                    vTransmitirServico = Integracoes.Betha.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, True)
                                Else
                                    vTransmitirServico = Integracoes.Betha.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, True)
                                End If
                            Case Enumeradores.Prestadora.BH_WS
                                vTransmitirServico = Integracoes.BhWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.LIBRE
                                vTransmitirServico = Libre.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.CENTI
                                vTransmitirServico = Integracoes.Centi.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.CONAM_WS
                                ' The trailing 0 is an extra argument of ConamWs. Its response
                                ' case also passes zeros, as 0L values.
                                vTransmitirServico = Integracoes.ConamWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, 0)
                            Case Enumeradores.Prestadora.COPLAN
                                If CoplanV202.UtilizaLayoutV202 Then
                                    vTransmitirServico = CoplanV202.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                                Else
                                    vTransmitirServico = Coplan.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                                End If
                            Case Enumeradores.Prestadora.COPLAN_V203
                                vTransmitirServico = CoplanV203.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.DB_SELLER
                                vTransmitirServico = ServiceNFSe.Integracoes.DbSeller.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW
                                ' DSF and DSF_NEW have separate generators but share Dsf's
                                ' transmit and response calls.
                                vTransmitirServico = Integracoes.Dsf.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.EQUIPLANO
                                vTransmitirServico = Integracoes.Equiplano.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.ELOTECH_WS
                                vTransmitirServico = Integracoes.ElotechWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.RIO_BRANCO
                                vTransmitirServico = Integracoes.RioBranco.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.WEBFISCO
                                ' Several providers, such as AGILI, WEBFISCO, GIAP, GEFISCO_WS,
                                ' GEMMAP, ISS_ELETRONICO, SAATRI, SIAPPA, MEMORY, SINSOFT and
                                ' PRIMAX, are called without a certificate argument.
                                vTransmitirServico = Integracoes.WebFisco.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.FISSLEX
                                ' FISSLEX gets Nothing as a fourth argument, after the
                                ' certificate.
                                vTransmitirServico = Integracoes.Fisslex.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, Nothing)
                            Case Enumeradores.Prestadora.GINFES
                                vTransmitirServico = Integracoes.Ginfes.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                                vTransmitirServico = Integracoes.SaoJoseDosPinhais.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.GNOTA
                                vTransmitirServico = Integracoes.Gnota.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.GIAP
                                vTransmitirServico = Integracoes.Giap.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.GEFISCO_WS
                                vTransmitirServico = Integracoes.GefiscoWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.GEMMAP
                                vTransmitirServico = Integracoes.Gemmap.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.GOIANIA
                                ' GOIANIA is issued with GerarNfse, and the same service is handed
                                ' to its parser below.
                                vTransmitirServico = Integracoes.Goiania.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.GOV_DIGITAL
                                vTransmitirServico = Integracoes.GovDigital.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.SEPRORGS
                                vTransmitirServico = Integracoes.SeproRgs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.EL
                                ' BARREIRAS uses the asynchronous service and every other El city
                                ' the synchronous one. The response step repeats the same city
                                ' test.
                                vTransmitirServico = Integracoes.El.TransmitirServicos(If(dadosEmpresa.Cidade.Equals("BARREIRAS"), Enumeradores.Servicos.EnviarLoteRps, Enumeradores.Servicos.EnviarLoteRpsSincrono), CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.VILAVELHA_WS
                                vTransmitirServico = Integracoes.VilaVelhaWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.INFISC
                                vTransmitirServico = Integracoes.Infisc.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.PORTAL_FACIL
                                vTransmitirServico = Integracoes.PortalFacilWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.ISSNET
                                vTransmitirServico = Integracoes.IssNet.TransmitirServicos(If(Integracoes.IssNet.UltilizaEnvioSincrono, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.EnviarLoteRps), CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.ISS_ELETRONICO
                                vTransmitirServico = Integracoes.IssEletronico.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.CURITIBA
                                vTransmitirServico = Integracoes.Curitiba.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.ISSONLINE
                                ' ISSONLINE, and SIMPLISS further down, pass Nothing where other
                                ' providers pass the certificate.
                                vTransmitirServico = Integracoes.IssOnline.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, Nothing)
                            Case Enumeradores.Prestadora.ISSWEB_WS
                                ' ISSWEB_WS gets the certificate only when vUsaCertificado is
                                ' True, and Nothing otherwise.
                                vTransmitirServico = IssWebWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, If(vUsaCertificado = True, objCertificado, Nothing))
                            Case Enumeradores.Prestadora.JOAO_PESSOA
                                vTransmitirServico = JoaoPessoa.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.LEXSOM
                                vTransmitirServico = Lexsom.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.LENCOIS_PAULISTA
                                vTransmitirServico = Integracoes.LencoisPaulista.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.METROPOLIS_WEB
                                vTransmitirServico = MetropolisWeb.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.NEA
                                vTransmitirServico = Integracoes.Nea.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.NFSD
                                vTransmitirServico = Integracoes.NFSd.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.PORTO_ALEGRE
                                vTransmitirServico = ServiceNFSe.Integracoes.PortoAlegre.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.PRONIM_WS
                                vTransmitirServico = Integracoes.PronimWs.TransmitirServicos(If(Integracoes.PronimWs.UtilizaLayoutV2Superior, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.EnviarLoteRps), CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.PUBLICA
                                vTransmitirServico = Integracoes.Publica.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.RESENDE
                                vTransmitirServico = Integracoes.Resende.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                                vTransmitirServico = Integracoes.RioDeJaneiro.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SAATRI
                                vTransmitirServico = Integracoes.Saatri.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.SALVADOR
                                vTransmitirServico = Integracoes.Salvador.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SAO_PAULO_WS
                                vTransmitirServico = Integracoes.SaoPauloWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SEMFAZ_ONLINE
                                vTransmitirServico = Integracoes.SemfazOnline.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SIAPPA
                                vTransmitirServico = Integracoes.Siappa.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.SIAPSISTEMAS
                                vTransmitirServico = Integracoes.SiapSistemas.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.SIGEP
                                vTransmitirServico = Integracoes.Sigep.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SIMPLISS
                                vTransmitirServico = Integracoes.SimplIss.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, Nothing)
                            Case Enumeradores.Prestadora.SOFTPLAN
                                ' SOFTPLAN takes three trailing empty strings after the
                                ' certificate.
                                vTransmitirServico = Integracoes.Softplan.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, "", "", "")
                            Case Enumeradores.Prestadora.SPEEDGOV
                                vTransmitirServico = Integracoes.SpeedGov.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.SUPERNOVA
                                vTransmitirServico = Integracoes.Supernova.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.SYSTEM
                                vTransmitirServico = Integracoes.SystemWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.TECNOS
                                vTransmitirServico = Integracoes.Tecnos.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.THEMA
                                vTransmitirServico = Integracoes.Thema.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.TINUS
                                vTransmitirServico = Integracoes.Tinus.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.TIPLAN
                                vTransmitirServico = Integracoes.Tiplan.TransmitirServicos(If(Integracoes.Tiplan.UtilizaLayout203, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.EnviarLoteRps), CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.VITORIA_WS
                                vTransmitirServico = Integracoes.VitoriaWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.WEB_GOVERNO
                                vTransmitirServico = Integracoes.WebGoverno.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                                vTransmitirServico = Integracoes.ModernizacaoPublica.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.WEBISS_WS
                                vTransmitirServico = Integracoes.WebIssWs.TransmitirServicos(If(Integracoes.WebIssWs.UtilizaLayoutV202, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.EnviarLoteRps), CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SEMUT_WS
                                vTransmitirServico = Integracoes.SemutWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.RECIFE
                                vTransmitirServico = Recife.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SMARAPD
                                vTransmitirServico = Integracoes.SmaraPd.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.RLZ_INFORMATICA
                                vTransmitirServico = Integracoes.RlzInformatica.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.SIAPNET_WS
                                vTransmitirServico = Integracoes.SiapNetWS.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.INFISC_NEW
                                vTransmitirServico = Integracoes.InfiscNew.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.DIGIFRED
                                vTransmitirServico = Digifred.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SIGCORP_ABRASF
                                vTransmitirServico = Integracoes.SigCorpAbrasf.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SIGCORP, Enumeradores.Prestadora.LONDRINA
                                vTransmitirServico = Integracoes.Sigcorp.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.BAUHAUS
                                vTransmitirServico = Integracoes.Bauhaus.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, "", "")
                            Case Enumeradores.Prestadora.BELSAVIK_INFORMATICA
                                vTransmitirServico = Integracoes.BelsavikInformatica.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.ETHERIUMTECH
                                vTransmitirServico = Integracoes.Etheriumtech.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.MGA
                                vTransmitirServico = Integracoes.Mga.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.ACESSOR_PUBLICO
                                vTransmitirServico = Integracoes.AcessorPublico.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.ISSINTEL_WS
                                vTransmitirServico = Integracoes.IssIntelWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.GOVERNA
                                vTransmitirServico = Integracoes.Governa.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.OBARATEC
                                vTransmitirServico = Integracoes.Obaratec.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.INFOGOV
                                vTransmitirServico = Integracoes.Infogov.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.ERECEITA
                                vTransmitirServico = ServiceNFSe.Integracoes.EReceita.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.DSF_ABRASF
                                ' DsfAbrasf's method is TransmitirServico, in the singular, as are
                                ' those of PREFEITURA_RAPIDA and MEGASOFT.
                                vTransmitirServico = ServiceNFSe.Integracoes.DsfAbrasf.TransmitirServico(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.FINTEL
                                vTransmitirServico = Integracoes.Fintel.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.MEMORY
                                vTransmitirServico = Integracoes.Memory.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.JANELA_UNICA
                                vTransmitirServico = Integracoes.JanelaUnica.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.PREFEITURA_RAPIDA
                                ' PREFEITURA_RAPIDA takes only the send path, with no service or
                                ' certificate.
                                vTransmitirServico = Integracoes.PrefeituraRapida.TransmitirServico(CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.ISANETO
                                vTransmitirServico = Integracoes.Isaneto.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SIMPLISS_ABRASF
                                vTransmitirServico = Integracoes.SimplissAbrasf.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO
                                vTransmitirServico = Integracoes.PortalTributario.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SINTESE
                                vTransmitirServico = Integracoes.Sintese.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204
                                vTransmitirServico = Integracoes.SilTecnologiaV204.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF
                                vTransmitirServico = Integracoes.IpmSistemasAbrasf.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.IPM
                                ' vMsgErro is passed to IPM here and then to its response parser,
                                ' so the same variable carries over from the send to the reply
                                ' step.
                                vTransmitirServico = Integracoes.Ipm.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio, vMsgErro)
                            Case Enumeradores.Prestadora.ATENDE_NET
                                vTransmitirServico = Integracoes.AtendeNet.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, vMsgErro)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS
                                ' IPM_SISTEMAS is called with the path and certificate only, with
                                ' no service. Its parser below is given EnviarLoteRpsSincrono.
                                vTransmitirServico = Integracoes.IpmSistemas.TransmitirServicos(CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.EISSNFE
                                vTransmitirServico = Integracoes.EIssNfe.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.IIBRASIL
                                vTransmitirServico = Integracoes.IIBrasil.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.MEGASOFT
                                vTransmitirServico = Integracoes.Megasoft.TransmitirServico(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.SINSOFT
                                vTransmitirServico = Integracoes.Sinsoft.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.FISCO
                                vTransmitirServico = Integracoes.Fisco.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.EL_NFSE
                                vTransmitirServico = Integracoes.ElNfse.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.E_NOTAFISCAL_WS
                                vTransmitirServico = Integracoes.ENotaFiscalWs.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.GESTAO_ISS
                                vTransmitirServico = Integracoes.GestaoIss.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado, True)
                            Case Enumeradores.Prestadora.PRIMAX
                                vTransmitirServico = Integracoes.Primax.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio)
                            Case Enumeradores.Prestadora.UDIGITAL
                                vTransmitirServico = Integracoes.Udigital.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.TCHE_INFORMATICA
                                vTransmitirServico = Integracoes.TcheInformatica.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsSincrono, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.GISSONLINE
                                vTransmitirServico = Integracoes.GissOnline.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, CaminhoXMLenvio, objCertificado)
                            Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                                ' PADRAO_NFSE_NACIONAL sends with GerarNfse, and its parser reads
                                ' the reply for GerarNfse too.
                                vTransmitirServico = Integracoes.PadraoNFSeNacional.TransmitirServicos(Enumeradores.Servicos.GerarNfse, CaminhoXMLenvio, objCertificado)
                        End Select
                        ' EL_ISSONLINE is left out of this check because the transmit Select above
                        ' has no Case for it, so vTransmitirServico is still False at this point.
                        ' Its batch is sent in the response Select below, where
                        ' ElIssOnline.TransmitirServicos returns the reply table. Without this
                        ' exclusion every EL_ISSONLINE batch would be cancelled here.
                        If vPrestadora <> Enumeradores.Prestadora.EL_ISSONLINE Then
                            If Not vTransmitirServico Then
                                ' A failed send calls finalizarSqlTransaction and stops all
                                ' remaining batches. Batches sent before it stay as they were.
                                finalizarSqlTransaction()

                                lbMensagem.Text = "Processo Cancelado! Não foi possível enviar o lote!"
                                lbMensagem.ForeColor = Color.Red
                                Me.Refresh()

                                Exit For
                            Else
                                ' confirmarSqlTransaction runs as soon as the send succeeds,
                                ' before the reply is known. The two-second pause comes before the
                                ' reply is read.
                                confirmarSqlTransaction()

                                lbMensagem.Text = "Lote Enviado! Aguarde, processando resposta da prefeitura..."
                                lbMensagem.ForeColor = Color.Red
                                Me.Refresh()

                                System.Threading.Thread.Sleep(2000)
                            End If
                        End If

                        ' A provider with no Case below keeps this empty table.
                        Dim dtRetorno As New DataTable

                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.QUATRO_R
                                ' QUATRO_R's parser is given EnviarLoteRpsSincrono, the same
                                ' service its send used above.
                                dtRetorno = Integracoes.QuatroR.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.ABACO
                                dtRetorno = Integracoes.Abaco.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.ABASE
                                dtRetorno = Integracoes.Abase.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.ASPEC
                                ' The batch's first RPS, vNOTAi, is passed to the ASPEC parser
                                ' together with the reply path.
                                dtRetorno = Integracoes.Aspec.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, vNOTAi)
                            Case Enumeradores.Prestadora.BARUERI_WS
                                dtRetorno = Integracoes.BarueriWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta)
                            Case Enumeradores.Prestadora.AGILI
                                If Integracoes.Agili.UtilizaLayoutV100 AndAlso NotasComErro.Count = 1 Then
                                    dtRetorno = Integracoes.Agili.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, "", "", "")
                                Else
                                    dtRetorno = Integracoes.Agili.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                                End If
                            Case Enumeradores.Prestadora.BETHA
                                If Integracoes.Betha.UtilizaLayout202 Then
                                    dtRetorno = Integracoes.Betha.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                                Else
                                    dtRetorno = Integracoes.Betha.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                                End If
                            Case Enumeradores.Prestadora.BH_WS
                                dtRetorno = Integracoes.BhWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.LIBRE
                                dtRetorno = Libre.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.CENTI
                                dtRetorno = Integracoes.Centi.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.CONAM_WS
                                dtRetorno = Integracoes.ConamWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", 0L, 0L)
                            Case Enumeradores.Prestadora.COPLAN
                                If CoplanV202.UtilizaLayoutV202 Then
                                    dtRetorno = CoplanV202.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                                Else
                                    dtRetorno = Coplan.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                                End If
                            Case Enumeradores.Prestadora.COPLAN_V203
                                dtRetorno = CoplanV203.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.DB_SELLER
                                dtRetorno = ServiceNFSe.Integracoes.DbSeller.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.DSF, Enumeradores.Prestadora.DSF_NEW
                                dtRetorno = Integracoes.Dsf.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", 0, "")
                            Case Enumeradores.Prestadora.EL_ISSONLINE
                                ' For EL_ISSONLINE this call is where the batch is actually sent.
                                ' It returns the reply table directly, and no separate response
                                ' file is read.
                                dtRetorno = Integracoes.ElIssOnline.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRpsEnvio, CaminhoXMLenvio, Nothing, "")
                            Case Enumeradores.Prestadora.EQUIPLANO
                                ' EQUIPLANO's parser takes two trailing empty strings instead of
                                ' three.
                                dtRetorno = Integracoes.Equiplano.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "")
                            Case Enumeradores.Prestadora.ELOTECH_WS
                                dtRetorno = Integracoes.ElotechWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.RIO_BRANCO
                                dtRetorno = Integracoes.RioBranco.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.WEBFISCO
                                dtRetorno = ServiceNFSe.Integracoes.WebFisco.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.FISSLEX
                                ' These four cities use ProcessarRespostas1, which takes the service as
                                ' its numeric code (the Servicos value) rather than as the enum.
                                If dadosEmpresa.Cidade = "SINOP" OrElse dadosEmpresa.Cidade = "SAPEZAL" OrElse dadosEmpresa.Cidade = "LUCAS DO RIO VERDE" OrElse dadosEmpresa.Cidade = "MOGI MIRIM" Then
                                    dtRetorno = Integracoes.Fisslex.ProcessarRespostas1(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                                Else
                                    dtRetorno = Integracoes.Fisslex.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "")
                                End If
                            Case Enumeradores.Prestadora.GINFES
                                ' GINFES, SAO_PAULO_WS, RECIFE and GISSONLINE read their reply
                                ' from PATHTEMP_Resposta instead of the per-batch path under
                                ' PATH_Respostas.
                                dtRetorno = Integracoes.Ginfes.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, PATHTEMP_Resposta, vNumLote, "", "", "")
                            Case Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS
                                dtRetorno = Integracoes.SaoJoseDosPinhais.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta)
                            Case Enumeradores.Prestadora.GNOTA
                                ' vNumLote is empty outside lot mode. GNOTA, GEFISCO_WS, INFISC,
                                ' PORTAL_FACIL and the other parsers given vNumLote therefore see
                                ' the selected lot only when the lot filter is on.
                                dtRetorno = Integracoes.Gnota.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vNumLote, "", "")
                            Case Enumeradores.Prestadora.GIAP
                                dtRetorno = Integracoes.Giap.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "")
                            Case Enumeradores.Prestadora.GEFISCO_WS
                                dtRetorno = Integracoes.GefiscoWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vNumLote, "", "")
                            Case Enumeradores.Prestadora.GEMMAP
                                dtRetorno = Integracoes.Gemmap.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta)
                            Case Enumeradores.Prestadora.GOIANIA
                                dtRetorno = Integracoes.Goiania.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, "", "", "", "")
                            Case Enumeradores.Prestadora.GOV_DIGITAL
                                dtRetorno = Integracoes.GovDigital.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SEPRORGS
                                dtRetorno = Integracoes.SeproRgs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.EL
                                dtRetorno = Integracoes.El.ProcessarRespostas(If(dadosEmpresa.Cidade.Equals("BARREIRAS"), Enumeradores.Servicos.EnviarLoteRps, Enumeradores.Servicos.EnviarLoteRpsSincrono), vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.VILAVELHA_WS
                                dtRetorno = Integracoes.VilaVelhaWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.INFISC
                                ' INFISC passes the lot number followed by two zeros.
                                dtRetorno = Integracoes.Infisc.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vNumLote, 0, 0)
                            Case Enumeradores.Prestadora.PORTAL_FACIL
                                dtRetorno = Integracoes.PortalFacilWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, vNumLote, "", "")
                            Case Enumeradores.Prestadora.ISSNET
                                dtRetorno = Integracoes.IssNet.ProcessarRespostas(If(Integracoes.IssNet.UltilizaEnvioSincrono, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.EnviarLoteRps), vCaminhoXMLResposta, 0, 0)
                            Case Enumeradores.Prestadora.ISS_ELETRONICO
                                dtRetorno = Integracoes.IssEletronico.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, vNOTAi, "", "")
                            Case Enumeradores.Prestadora.CURITIBA
                                dtRetorno = Integracoes.Curitiba.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vNumLote, "", "")
                            Case Enumeradores.Prestadora.ISSONLINE
                                dtRetorno = Integracoes.IssOnline.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta)
                            Case Enumeradores.Prestadora.ISSWEB_WS
                                dtRetorno = IssWebWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.JOAO_PESSOA
                                dtRetorno = JoaoPessoa.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", 0, 0)
                            Case Enumeradores.Prestadora.LEXSOM
                                dtRetorno = Lexsom.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", 0, 0)
                            Case Enumeradores.Prestadora.LENCOIS_PAULISTA
                                dtRetorno = Integracoes.LencoisPaulista.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, vNOTAi)
                            Case Enumeradores.Prestadora.METROPOLIS_WEB
                                dtRetorno = MetropolisWeb.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", 0, "0")
                            Case Enumeradores.Prestadora.NEA
                                dtRetorno = Integracoes.Nea.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "")
                            Case Enumeradores.Prestadora.NFSD
                                ' NFSd, SIAPSISTEMAS, SIGEP, SUPERNOVA, TECNOS and SMARAPD are all
                                ' given an empty string and then vSERIE after the reply path.
                                dtRetorno = Integracoes.NFSd.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, String.Empty, vSERIE, "")
                            Case Enumeradores.Prestadora.PORTO_ALEGRE
                                dtRetorno = Integracoes.PortoAlegre.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", 0, "")
                            Case Enumeradores.Prestadora.PRONIM_WS
                                dtRetorno = Integracoes.PronimWs.ProcessarRespostas(If(Integracoes.PronimWs.UtilizaLayoutV2Superior, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.EnviarLoteRps), vCaminhoXMLResposta, vNumLote, "", "")
                            Case Enumeradores.Prestadora.PUBLICA
                                dtRetorno = Integracoes.Publica.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vNumLote, "", "")
                            Case Enumeradores.Prestadora.RESENDE
                                dtRetorno = Integracoes.Resende.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vNumLote, "", "")
                            Case Enumeradores.Prestadora.RIO_DE_JANEIRO
                                dtRetorno = Integracoes.RioDeJaneiro.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vNumLote, "", "")
                            Case Enumeradores.Prestadora.SAATRI
                                dtRetorno = Integracoes.Saatri.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SALVADOR
                                dtRetorno = Integracoes.Salvador.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", 0, 0)
                            Case Enumeradores.Prestadora.SAO_PAULO_WS
                                dtRetorno = Integracoes.SaoPauloWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, PATHTEMP_Resposta, "", 0, 0)
                            Case Enumeradores.Prestadora.SEMFAZ_ONLINE
                                dtRetorno = Integracoes.SemfazOnline.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta)
                            Case Enumeradores.Prestadora.SIAPPA
                                ' SIAPPA, and the shared SIGCORP and LONDRINA case, pass vSERIE
                                ' followed by two zeros.
                                dtRetorno = Integracoes.Siappa.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, vSERIE, 0, 0)
                            Case Enumeradores.Prestadora.SIAPSISTEMAS
                                dtRetorno = Integracoes.SiapSistemas.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, String.Empty, vSERIE, "")
                            Case Enumeradores.Prestadora.SIGEP
                                dtRetorno = Integracoes.Sigep.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, String.Empty, vSERIE, "")
                            Case Enumeradores.Prestadora.SIMPLISS
                                dtRetorno = Integracoes.SimplIss.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", 0, 0)
                            Case Enumeradores.Prestadora.SOFTPLAN
                                dtRetorno = Integracoes.Softplan.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SPEEDGOV
                                dtRetorno = Integracoes.SpeedGov.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SYSTEM
                                ' SYSTEM's parser receives the first RPS and the series.
                                dtRetorno = SystemWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vNOTAi, vSERIE, "")
                            Case Enumeradores.Prestadora.SUPERNOVA
                                dtRetorno = Integracoes.Supernova.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, String.Empty, vSERIE, "")
                            Case Enumeradores.Prestadora.THEMA
                                dtRetorno = Integracoes.Thema.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vNumLote, "", "")
                            Case Enumeradores.Prestadora.TECNOS
                                dtRetorno = Tecnos.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, String.Empty, vSERIE, "")
                            Case Enumeradores.Prestadora.TINUS
                                dtRetorno = Integracoes.Tinus.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.TIPLAN
                                dtRetorno = Integracoes.Tiplan.ProcessarRespostas(If(Integracoes.Tiplan.UtilizaLayout203, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.EnviarLoteRps), vCaminhoXMLResposta, "", 0, "0")
                            Case Enumeradores.Prestadora.VITORIA_WS
                                dtRetorno = Integracoes.VitoriaWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.WEB_GOVERNO
                                dtRetorno = Integracoes.WebGoverno.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.MODERNIZACAO_PUBLICA
                                dtRetorno = Integracoes.ModernizacaoPublica.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.WEBISS_WS
                                dtRetorno = Integracoes.WebIssWs.ProcessarRespostas(If(Integracoes.WebIssWs.UtilizaLayoutV202, Enumeradores.Servicos.EnviarLoteRpsSincrono, Enumeradores.Servicos.EnviarLoteRps), vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SEMUT_WS
                                dtRetorno = Integracoes.SemutWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.RECIFE
                                dtRetorno = Integracoes.Recife.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, PATHTEMP_Resposta, "", "", "")
                            Case Enumeradores.Prestadora.SMARAPD
                                dtRetorno = Integracoes.SmaraPd.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, String.Empty, vSERIE, "")
                            Case Enumeradores.Prestadora.RLZ_INFORMATICA
                                dtRetorno = Integracoes.RlzInformatica.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, vNOTAi, vSERIE, "", "", "")
                            Case Enumeradores.Prestadora.SIAPNET_WS
                                dtRetorno = Integracoes.SiapNetWS.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.INFISC_NEW
                                dtRetorno = Integracoes.InfiscNew.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.DIGIFRED
                                dtRetorno = Integracoes.Digifred.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SIGCORP_ABRASF
                                dtRetorno = Integracoes.SigCorpAbrasf.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SIGCORP, Enumeradores.Prestadora.LONDRINA
                                dtRetorno = Integracoes.Sigcorp.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, vSERIE, 0, 0)
                            Case Enumeradores.Prestadora.BAUHAUS
                                dtRetorno = Integracoes.Bauhaus.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", vSERIE, "")
                            Case Enumeradores.Prestadora.BELSAVIK_INFORMATICA
                                dtRetorno = Integracoes.BelsavikInformatica.ProcessarResposta(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, vNOTAi, "", "")
                            Case Enumeradores.Prestadora.ETHERIUMTECH
                                dtRetorno = Integracoes.Etheriumtech.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.MGA
                                dtRetorno = Integracoes.Mga.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "")
                            Case Enumeradores.Prestadora.ACESSOR_PUBLICO
                                dtRetorno = Integracoes.AcessorPublico.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "")
                            Case Enumeradores.Prestadora.ISSINTEL_WS
                                dtRetorno = Integracoes.IssIntelWs.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.GOVERNA
                                ' CLng requires vNOTAi to be numeric. A non-numeric RPS number
                                ' throws and ends in the Catch.
                                dtRetorno = Integracoes.Governa.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, CLng(vNOTAi))
                            Case Enumeradores.Prestadora.OBARATEC
                                dtRetorno = Integracoes.Obaratec.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, String.Empty, String.Empty)
                            Case Enumeradores.Prestadora.INFOGOV
                                dtRetorno = Integracoes.Infogov.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "")
                            Case Enumeradores.Prestadora.ERECEITA
                                ' ERECEITA's parser gets vNUMEROLOTE, the same field its generator
                                ' read.
                                dtRetorno = Integracoes.EReceita.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, vNUMEROLOTE, "", "")
                            Case Enumeradores.Prestadora.DSF_ABRASF
                                dtRetorno = Integracoes.DsfAbrasf.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.FINTEL
                                dtRetorno = Integracoes.Fintel.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.MEMORY
                                dtRetorno = Integracoes.Memory.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.JANELA_UNICA
                                dtRetorno = Integracoes.JanelaUnica.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.PREFEITURA_RAPIDA
                                dtRetorno = Integracoes.PrefeituraRapida.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "")
                            Case Enumeradores.Prestadora.ISANETO
                                dtRetorno = Integracoes.Isaneto.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SIMPLISS_ABRASF
                                dtRetorno = Integracoes.SimplissAbrasf.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.PORTAL_TRIBUTARIO
                                dtRetorno = Integracoes.PortalTributario.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SINTESE
                                dtRetorno = Integracoes.Sintese.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SIL_TECNOLOGIA_V204
                                dtRetorno = Integracoes.SilTecnologiaV204.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF
                                dtRetorno = Integracoes.IpmSistemasAbrasf.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, vNOTAi, "", "")
                            Case Enumeradores.Prestadora.IPM
                                ' IPM's parser receives the vMsgErro variable passed to the send,
                                ' the series, the first RPS and the local TOM code of the first
                                ' note.
                                dtRetorno = Integracoes.Ipm.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, vMsgErro, vSERIE, vNOTAi, RetornaCodTomLocalPrestacao(NotasComErro(0)))
                            Case Enumeradores.Prestadora.ATENDE_NET
                                ' The RPS keeps the local TOM code its XML was sent with.
                                Dim situacaoTributaria As String = String.Empty, tributaMunicipioPrestador As String = String.Empty, codTomLocalPrestacao As String = String.Empty
                                Integracoes.AtendeNet.ObtemInformacoesTributarias(NotasComErro(0), situacaoTributaria, tributaMunicipioPrestador, codTomLocalPrestacao)
                                dtRetorno = Integracoes.AtendeNet.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vMsgErro, codTomLocalPrestacao)
                            Case Enumeradores.Prestadora.IPM_SISTEMAS
                                ' IPM_SISTEMAS also takes the local TOM code of the first note.
                                ' Like IPM and ATENDE_NET it reads NotasComErro(0), which exists
                                ' because an empty list already returned above.
                                dtRetorno = Integracoes.IpmSistemas.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, vNOTAi, vSERIE, "", RetornaCodTomLocalPrestacao(NotasComErro(0)))
                            Case Enumeradores.Prestadora.EISSNFE
                                dtRetorno = Integracoes.EIssNfe.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.IIBRASIL
                                dtRetorno = Integracoes.IIBrasil.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.MEGASOFT
                                dtRetorno = Integracoes.Megasoft.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.SINSOFT
                                dtRetorno = Integracoes.Sinsoft.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.FISCO
                                dtRetorno = Integracoes.Fisco.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.EL_NFSE
                                dtRetorno = Integracoes.ElNfse.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.E_NOTAFISCAL_WS
                                dtRetorno = Integracoes.ENotaFiscalWs.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.GESTAO_ISS
                                dtRetorno = Integracoes.GestaoIss.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.PRIMAX
                                dtRetorno = Integracoes.Primax.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.UDIGITAL
                                dtRetorno = Integracoes.Udigital.ProcessarResposta(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "")
                            Case Enumeradores.Prestadora.TCHE_INFORMATICA
                                dtRetorno = Integracoes.TcheInformatica.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRpsSincrono, vCaminhoXMLResposta, "", "", "", "")
                            Case Enumeradores.Prestadora.GISSONLINE
                                dtRetorno = Integracoes.GissOnline.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, PATHTEMP_Resposta, "", "", "", "")
                            Case Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                                ' Only the reply path is passed here, with no lot, series or RPS
                                ' values.
                                dtRetorno = Integracoes.PadraoNFSeNacional.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta)
                        End Select

                        ' For EL_ISSONLINE and GOVERNA any reply row counts as a result, and the
                        ' flow jumps to ProximoLote_1 without the second grid assignment. An empty
                        ' reply stops the loop.
                        If vPrestadora = Enumeradores.Prestadora.EL_ISSONLINE OrElse vPrestadora = Enumeradores.Prestadora.GOVERNA Then
                            If dtRetorno.Rows.Count > 0 Then
                                gridResposta.DataSource = dtRetorno.DefaultView
                                Me.Refresh()
                                ' GoTo jumps forward within the same loop body, so this batch
                                ' continues at the shared protocol handling.
                                GoTo ProximoLote_1
                            Else
                                ' An empty reply table stops all remaining batches.
                                ' finalizarSqlTransaction is not called on this path.
                                lbMensagem.Text = "Problemas ao enviar o lote " & vNUMEROLOTE & "!"
                                lbMensagem.ForeColor = Color.Red
                                Me.Refresh()
                                Exit For
                            End If
                        End If

                        ' These providers issue the NFSe per RPS, so the reply is final. For all
                        ' of them except GOIANIA and SIGCORP (whose errors have no such column), a
                        ' Mensagem column in the grid stops the loop.
                        ' TECNOS then goes on to the protocol handling at ProximoLote_1. The
                        ' others wait two seconds and move to the next batch, skipping every
                        ' situation and lot query.
                        If vPrestadora = Enumeradores.Prestadora.GOIANIA OrElse vPrestadora = Enumeradores.Prestadora.SAATRI OrElse vPrestadora = Enumeradores.Prestadora.SIAPPA OrElse vPrestadora = Enumeradores.Prestadora.LONDRINA OrElse vPrestadora = Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.SYSTEM OrElse vPrestadora = Enumeradores.Prestadora.ISSWEB_WS OrElse vPrestadora = Enumeradores.Prestadora.IPM OrElse vPrestadora = Enumeradores.Prestadora.ATENDE_NET OrElse vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS OrElse
                           vPrestadora = Enumeradores.Prestadora.SIGCORP OrElse vPrestadora = Enumeradores.Prestadora.BAUHAUS OrElse vPrestadora = Enumeradores.Prestadora.BELSAVIK_INFORMATICA Then
                            ' The reply is shown before the Mensagem test, because that test reads
                            ' the grid's columns, not dtRetorno's.
                            gridResposta.DataSource = dtRetorno.DefaultView
                            Me.Refresh()

                            If vPrestadora = Enumeradores.Prestadora.SAATRI OrElse vPrestadora = Enumeradores.Prestadora.SIAPPA OrElse vPrestadora = Enumeradores.Prestadora.LONDRINA OrElse vPrestadora = Enumeradores.Prestadora.TECNOS OrElse vPrestadora = Enumeradores.Prestadora.SYSTEM OrElse vPrestadora = Enumeradores.Prestadora.ISSWEB_WS OrElse vPrestadora = Enumeradores.Prestadora.IPM OrElse vPrestadora = Enumeradores.Prestadora.ATENDE_NET OrElse vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS OrElse
                               vPrestadora = Enumeradores.Prestadora.BAUHAUS OrElse vPrestadora = Enumeradores.Prestadora.BELSAVIK_INFORMATICA Then
                                ' The test is on the column, not on any row's content: a Mensagem
                                ' column in the reply stops the loop, whatever its rows contain.
                                If gridResposta.Columns.Contains("Mensagem") Then
                                    Dim vEnviaLoteContinuamente As Boolean = dadosConfigurador.PrestadoraEnviaLoteContinuamente

                                    lbMensagem.Text = "Processo Cancelado!"
                                    lbMensagem.ForeColor = Color.Red
                                    Me.Refresh()

                                    Exit For
                                End If
                            End If

                            If vPrestadora = Enumeradores.Prestadora.TECNOS Then
                                GoTo ProximoLote_1
                            End If

                            System.Threading.Thread.Sleep(2000)
                            Continue For
                        End If

                        ' Each provider that reaches this line has its reply shown here. The code
                        ' from ProximoLote_1 on reads the grid, not dtRetorno.
                        gridResposta.DataSource = dtRetorno.DefaultView
                        Me.Refresh()

' Target of the EL_ISSONLINE, GOVERNA and TECNOS jumps as well as the normal path. Everything
' below reads gridResposta, so the grid must already show this batch's reply.
ProximoLote_1:
                        ' A provider that passes both this pause and the one after the send spends
                        ' 4 seconds per batch in them, so 5 batches add 20 seconds.
                        System.Threading.Thread.Sleep(2000)

                        ' PRIMAX reads Situacao from the first grid row, so the grid must have
                        ' that column and at least one row. On "NFS-e Gerada" only the first RPS
                        ' of the batch is queried by number.
                        If vPrestadora = Enumeradores.Prestadora.PRIMAX Then
                            If gridResposta.Item("Situacao", 0).Value.ToString = "NFS-e Gerada" Then
                                ' The Boolean result of this query is not checked, and Nothing is
                                ' passed as the certificate. Processing continues either way.
                                ConsultarNfsePorRps(NotasComErro(0).NumeroRps, vNUMEROLOTE, vSERIE, Nothing, "", "")
                            End If
                        End If

                        ' An empty vPROTOCOLO is expected for the listed providers, whose send is
                        ' answered directly, so the Then part is empty on purpose and processing
                        ' continues. For any other provider neither the situation query nor the
                        ' lot query can run without it. The loop stops unless the provider sends
                        ' lots continuously.
                        If String.IsNullOrWhiteSpace(vPROTOCOLO) Then
                            If vPrestadora = Enumeradores.Prestadora.COPLAN OrElse vPrestadora = Enumeradores.Prestadora.COPLAN_V203 OrElse vPrestadora = Enumeradores.Prestadora.EQUIPLANO OrElse vPrestadora = Enumeradores.Prestadora.INFISC OrElse vPrestadora = Enumeradores.Prestadora.EL OrElse vPrestadora = Enumeradores.Prestadora.VILAVELHA_WS OrElse vPrestadora = Enumeradores.Prestadora.GOV_DIGITAL OrElse vPrestadora = Enumeradores.Prestadora.QUATRO_R OrElse vPrestadora = Enumeradores.Prestadora.AGILI OrElse Integracoes.Agili.UtilizaLayoutV100 OrElse vPrestadora = Enumeradores.Prestadora.ISS_ELETRONICO OrElse vPrestadora = Enumeradores.Prestadora.ISSWEB_WS OrElse vPrestadora = Enumeradores.Prestadora.SAO_PAULO_WS OrElse vPrestadora = Enumeradores.Prestadora.SOFTPLAN OrElse vPrestadora = Enumeradores.Prestadora.SEMFAZ_ONLINE OrElse vPrestadora = Enumeradores.Prestadora.SIGEP OrElse vPrestadora = Enumeradores.Prestadora.GOIANIA OrElse vPrestadora = Enumeradores.Prestadora.SMARAPD OrElse vPrestadora = Enumeradores.Prestadora.RLZ_INFORMATICA OrElse vPrestadora = Enumeradores.Prestadora.SYSTEM OrElse vPrestadora = Enumeradores.Prestadora.SIAPNET_WS OrElse vPrestadora = Enumeradores.Prestadora.GOVERNA OrElse vPrestadora = Enumeradores.Prestadora.MGA OrElse vPrestadora = Enumeradores.Prestadora.INFISC OrElse vPrestadora = Enumeradores.Prestadora.ASPEC OrElse vPrestadora = Enumeradores.Prestadora.GEMMAP OrElse vPrestadora = Enumeradores.Prestadora.LENCOIS_PAULISTA OrElse vPrestadora = Enumeradores.Prestadora.WEBFISCO Then
                            Else
                                lbMensagem.Text = "Não é possível consultar sem Protocolo. Processo Cancelado!"
                                lbMensagem.ForeColor = Color.Red
                                Me.Refresh()

                                ' With continuous sending on, the missing protocol only changes
                                ' the message, and this batch's processing goes on below.
                                If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                    Exit For
                                End If
                            End If
                        End If

                        ' These flags are reset for every batch.
                        Dim possuiColunaSituacao As Boolean = False
                        Dim possuiColunaMensagem As Boolean = False
                        Dim erro_enviar_rps As Boolean = False

                        If Not String.IsNullOrWhiteSpace(vPROTOCOLO) Then
                            ' VB gives AndAlso higher precedence than OrElse, so each "provider
                            ' AndAlso Not flag" pair is a single term. BETHA, ISSNET, PRONIM_WS,
                            ' SIMPLISS, TIPLAN and WEBISS_WS take this situation query only when
                            ' their named layout or synchronous flag is off. The listed providers
                            ' need the situation query before the lot itself can be read.
                            If vPrestadora = Enumeradores.Prestadora.ABACO OrElse vPrestadora = Enumeradores.Prestadora.BETHA AndAlso Not Integracoes.Betha.UtilizaLayout202() OrElse vPrestadora = Enumeradores.Prestadora.BH_WS OrElse vPrestadora = Enumeradores.Prestadora.CONAM_WS OrElse vPrestadora = Enumeradores.Prestadora.DB_SELLER OrElse vPrestadora = Enumeradores.Prestadora.EL_ISSONLINE OrElse vPrestadora = Enumeradores.Prestadora.EQUIPLANO OrElse vPrestadora = Enumeradores.Prestadora.FISSLEX OrElse vPrestadora = Enumeradores.Prestadora.GINFES OrElse vPrestadora = Enumeradores.Prestadora.SAO_JOSE_DOS_PINHAIS OrElse vPrestadora = Enumeradores.Prestadora.ISSNET AndAlso Not Integracoes.IssNet.UltilizaEnvioSincrono OrElse vPrestadora = Enumeradores.Prestadora.CURITIBA OrElse vPrestadora = Enumeradores.Prestadora.LEXSOM OrElse vPrestadora = Enumeradores.Prestadora.METROPOLIS_WEB OrElse vPrestadora = Enumeradores.Prestadora.PORTO_ALEGRE OrElse vPrestadora = Enumeradores.Prestadora.PRONIM_WS AndAlso Not Integracoes.PronimWs.UtilizaLayoutV2Superior OrElse vPrestadora = Enumeradores.Prestadora.PUBLICA OrElse vPrestadora = Enumeradores.Prestadora.RECIFE OrElse vPrestadora = Enumeradores.Prestadora.RESENDE OrElse vPrestadora = Enumeradores.Prestadora.RIO_DE_JANEIRO OrElse vPrestadora = Enumeradores.Prestadora.SALVADOR OrElse vPrestadora = Enumeradores.Prestadora.SIMPLISS AndAlso Not Integracoes.SimplIss.UtilizaLayoutV203 OrElse vPrestadora = Enumeradores.Prestadora.SPEEDGOV OrElse vPrestadora = Enumeradores.Prestadora.THEMA OrElse vPrestadora = Enumeradores.Prestadora.TINUS OrElse vPrestadora = Enumeradores.Prestadora.TIPLAN AndAlso Not Integracoes.Tiplan.UtilizaLayout203 OrElse vPrestadora = Enumeradores.Prestadora.WEBISS_WS AndAlso Not Integracoes.WebIssWs.UtilizaLayoutV202 OrElse vPrestadora = Enumeradores.Prestadora.SEMUT_WS Then
                                lbMensagem.Text = "Aguarde, consultando a situação do lote " & vNUMEROLOTE & "..."
                                lbMensagem.ForeColor = Color.Red
                                Me.Refresh()
                                ' A five-second wait precedes the first situation query. WEBISS_WS
                                ' gets a further five seconds before the grid is read.
                                Threading.Thread.Sleep(5000)

                                ' A failed situation query stops the loop only when lots are not
                                ' sent continuously. Otherwise the code below still reads whatever
                                ' the grid holds.
                                If Not ConsultarSituacaoLoteRps(vPROTOCOLO, vNUMEROLOTE, objCertificado) Then
                                    lbMensagem.Text = "Processo Cancelado!"
                                    lbMensagem.ForeColor = Color.Blue
                                    Me.Refresh()

                                    If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then Exit For
                                End If

                                If vPrestadora = Enumeradores.Prestadora.WEBISS_WS Then
                                    System.Threading.Thread.Sleep(5000)
                                End If

                                ' Read after the situation query, from whatever the grid now
                                ' holds.
                                possuiColunaSituacao = gridResposta.Columns.Contains("Situacao")
                                possuiColunaMensagem = gridResposta.Columns.Contains("Mensagem")

                                ' For GINFES, the reply code E517 in the first row sets
                                ' erro_enviar_rps. The full lot query at Fallback_0 still runs,
                                ' and the loop then moves on to the next batch instead of
                                ' stopping.
                                If possuiColunaMensagem AndAlso (vPrestadora = Enumeradores.Prestadora.GINFES AndAlso gridResposta.Item("Codigo", 0).Value.ToString = "E517") Then
                                    erro_enviar_rps = True
                                End If

                                ' Polling runs only when continuous sending is off. If the first
                                ' row reads "Não Processado", the lot is queried again up to
                                ' vQtdeConsultas times, 10 seconds apart. The retries stop early
                                ' when a query fails or the situation changes. With vQtdeConsultas
                                ' = 3 the wait is about 30 seconds plus request time. With
                                ' vQtdeConsultas = 0 no retry is made and the loop over batches
                                ' stops.
                                If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                    If possuiColunaSituacao Then
                                        ' Both conditions must hold: the first row must read
                                        ' exactly "Não Processado", case-sensitive unlike the
                                        ' upper-case test below, and vQtdeConsultas must be above
                                        ' zero. With vQtdeConsultas = 0 this test fails, neither
                                        ' ElseIf matches "Não Processado", and the flow reaches
                                        ' Fallback_0 with no retry.
                                        If gridResposta.Item("Situacao", 0).Value.ToString = "Não Processado" AndAlso vQtdeConsultas > 0 Then
                                            ' The label counts from 1: with vQtdeConsultas = 2 it
                                            ' shows "Tentativa: 1" and then "Tentativa: 2", each
                                            ' after its own 10-second sleep.
                                            For tentativa As Integer = 0 To vQtdeConsultas - 1
                                                lbMensagem.Text = "Aguarde, consultando a situação do lote Não Processado... (Tentativa: " & tentativa + 1 & ")"
                                                lbMensagem.ForeColor = Color.Red
                                                Me.Refresh()
                                                Threading.Thread.Sleep(10000)

                                                Dim consultouSituacao As Boolean = ConsultarSituacaoLoteRps(vPROTOCOLO, vNUMEROLOTE, objCertificado)

                                                If Not consultouSituacao Then
                                                    Exit For
                                                End If

                                                If Not gridResposta.Columns.Contains("Situacao") OrElse gridResposta.Item("Situacao", 0).Value.ToString <> "Não Processado" Then
                                                    Exit For
                                                End If
                                            Next

                                            ' After the retries, a situation that changed goes on
                                            ' to the full lot query. A lot still "Não Processado"
                                            ' stops all remaining batches.
                                            If gridResposta.Item("Situacao", 0).Value.ToString <> "Não Processado" Then
                                                GoTo Fallback_0
                                            Else
                                                Exit For
                                            End If
                                        ElseIf gridResposta.Item("Situacao", 0).EditedFormattedValue.ToString.ToUpper.Equals("PROCESSADO COM ERRO") Then
                                            ' The EditedFormattedValue text is compared in upper
                                            ' case, so any capitalisation of "processado com erro"
                                            ' stops the loop.
                                            Exit For
                                        ElseIf erro_enviar_rps AndAlso dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                            Continue For
                                        End If
                                    End If
                                End If
                            End If
                        End If

' Also reached by falling through from the situation query and by the GoTo after the retries.
Fallback_0:
                        ' The full lot query runs only when a protocol exists and the provider is
                        ' not in the list of providers whose send reply already carries the
                        ' result. Four cases are let back in: SIGCORP_ABRASF when the grid has a
                        ' Situacao column and layout 204 is off, ETHERIUMTECH when the grid has a
                        ' Situacao column, ISSNET for every city outside the seven named, and
                        ' INFISC always.
                        If Not String.IsNullOrWhiteSpace(vPROTOCOLO) AndAlso
                           (Not (New Enumeradores.Prestadora() {Enumeradores.Prestadora.ISS_ELETRONICO,
                                    Enumeradores.Prestadora.SEMFAZ_ONLINE,
                                    Enumeradores.Prestadora.ISSWEB_WS,
                                    Enumeradores.Prestadora.EL,
                                    Enumeradores.Prestadora.GOV_DIGITAL,
                                    Enumeradores.Prestadora.SYSTEM,
                                    Enumeradores.Prestadora.QUATRO_R,
                                    Enumeradores.Prestadora.SAO_PAULO_WS,
                                    Enumeradores.Prestadora.MODERNIZACAO_PUBLICA,
                                    Enumeradores.Prestadora.ELOTECH_WS,
                                    Enumeradores.Prestadora.RIO_BRANCO,
                                    Enumeradores.Prestadora.SIGEP,
                                    Enumeradores.Prestadora.SMARAPD,
                                    Enumeradores.Prestadora.TINUS,
                                    Enumeradores.Prestadora.ERECEITA,
                                    Enumeradores.Prestadora.DIGIFRED,
                                    Enumeradores.Prestadora.SIAPSISTEMAS,
                                    Enumeradores.Prestadora.PORTAL_TRIBUTARIO,
                                    Enumeradores.Prestadora.EL_NFSE,
                                    Enumeradores.Prestadora.SINTESE,
                                    Enumeradores.Prestadora.SIL_TECNOLOGIA_V204,
                                    Enumeradores.Prestadora.SIGCORP_ABRASF,
                                    Enumeradores.Prestadora.IPM_SISTEMAS_ABRASF,
                                    Enumeradores.Prestadora.IIBRASIL,
                                    Enumeradores.Prestadora.MEGASOFT,
                                    Enumeradores.Prestadora.SINSOFT,
                                    Enumeradores.Prestadora.ISSNET,
                                    Enumeradores.Prestadora.COPLAN_V203,
                                    Enumeradores.Prestadora.UDIGITAL,
                                    Enumeradores.Prestadora.TCHE_INFORMATICA,
                                    Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL
                                }).Contains(vPrestadora) OrElse
                            vPrestadora.Equals(Enumeradores.Prestadora.AGILI) AndAlso Integracoes.Agili.UtilizaLayoutV100 AndAlso vPrestadora.Equals(Enumeradores.Prestadora.RLZ_INFORMATICA) AndAlso dadosEmpresa.Cidade.Equals("CACERES") AndAlso vPrestadora.Equals(Enumeradores.Prestadora.COPLAN) AndAlso dadosEmpresa.Cidade.Equals("GUARANTA DO NORTE") AndAlso vPrestadora.Equals(Enumeradores.Prestadora.BETHA) AndAlso Not Integracoes.Betha.UtilizaLayout202 AndAlso vPrestadora.Equals(Enumeradores.Prestadora.TIPLAN) AndAlso Not Integracoes.Tiplan.UtilizaLayout203 OrElse
                            vPrestadora.Equals(Enumeradores.Prestadora.SIGCORP_ABRASF) AndAlso gridResposta.Columns.Contains("Situacao") AndAlso Not Integracoes.SigCorpAbrasf.UtilizaLayout204 OrElse
                            vPrestadora.Equals(Enumeradores.Prestadora.ETHERIUMTECH) AndAlso gridResposta.Columns.Contains("Situacao") OrElse
                            vPrestadora.Equals(Enumeradores.Prestadora.ISSNET) AndAlso Not (New String() {"BRASILIA", "MACAPA", "DUQUE DE CAXIAS", "CRUZ ALTA", "ITAUNA", "APARECIDA DE GOIANIA", "RIBEIRAO PRETO"}).Contains(dadosEmpresa.Cidade) OrElse
                            vPrestadora = Enumeradores.Prestadora.INFISC) Then

                            lbMensagem.Text = "Aguarde, consultando o lote " & vNUMEROLOTE & "..."
                            lbMensagem.ForeColor = Color.Red
                            Me.Refresh()
                            Threading.Thread.Sleep(2000)

                            ' The loop stops when the lot query fails, or when the reply has a
                            ' Mensagem column from any provider except GINFES. With continuous
                            ' sending on, it goes on instead.
                            If Not ConsultarLoteRps(vPROTOCOLO, vNUMEROLOTE, objCertificado, NotasComErro(0).NumeroRps) OrElse ((gridResposta.Columns.Contains("Mensagem") AndAlso vPrestadora <> Enumeradores.Prestadora.GINFES)) Then
                                If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then Exit For
                            End If

                            ' Read again from the lot query's reply, replacing what the situation
                            ' query left.
                            possuiColunaSituacao = gridResposta.Columns.Contains("Situacao")
                            possuiColunaMensagem = gridResposta.Columns.Contains("Mensagem")

                            If possuiColunaMensagem Then
                                ' This check sets erro_enviar_rps from the lot query's reply. A
                                ' flag already set after the situation query also survives to the
                                ' test at the end of this block.
                                If vPrestadora = Enumeradores.Prestadora.GINFES AndAlso gridResposta.Item("Codigo", 0).Value.ToString = "E517" Then
                                    erro_enviar_rps = True
                                End If
                            Else
                                ' This branch runs only when there is no Mensagem column, so the
                                ' test reduces to the Situacao column. With continuous sending
                                ' off, Unidade "474" stops on "Processado com Erro" and Unidade
                                ' "818" stops on any Situacao reply. Other units go on to the next
                                ' batch.
                                If possuiColunaSituacao Or possuiColunaMensagem Then
                                    If dadosEmpresa.Unidade = "474" Then
                                        If gridResposta.Item("Situacao", 0).Value.ToString = "Processado com Erro" AndAlso Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                            Exit For
                                        End If
                                    ElseIf dadosEmpresa.Unidade = "818" Then
                                        If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                            Exit For
                                        End If
                                    End If
                                ElseIf vPrestadora = Enumeradores.Prestadora.DSF Or vPrestadora = Enumeradores.Prestadora.DSF_NEW Then
                                    ' DSF and DSF_NEW for Unidade "732" query the lot again, up to
                                    ' vQtdeConsultas times and 10 seconds apart, while the first
                                    ' row's MensagemErro/Alerta contains "lote nao processado".
                                    ' The match ignores case. With continuous sending on, the
                                    ' retries always run to their limit.
                                    If dadosEmpresa.Unidade = "732" Then
                                        ' The column test uses AndAlso, so the first-row text is
                                        ' read only when the MensagemErro/Alerta column exists.
                                        ' The trailing And still evaluates vQtdeConsultas > 0 in
                                        ' every case.
                                        If gridResposta.Columns.Contains("MensagemErro/Alerta") AndAlso gridResposta.Item("MensagemErro/Alerta", 0).Value.ToString.ToLower.Contains("lote nao processado") And vQtdeConsultas > 0 Then
                                            For tentativa As Integer = 0 To vQtdeConsultas - 1
                                                lbMensagem.Text = "Aguarde, consultando a situação do lote Não Processado... (Tentativa: " & tentativa + 1 & ")"
                                                lbMensagem.ForeColor = Color.Red
                                                Me.Refresh()
                                                Threading.Thread.Sleep(10000)

                                                ' The retries pass an empty string where the first
                                                ' lot query passed the batch's first RPS number.
                                                Dim consultouLote As Boolean = ConsultarLoteRps(vPROTOCOLO, vNUMEROLOTE, objCertificado, "")

                                                If consultouLote Then
                                                    If gridResposta.Columns.Contains("MensagemErro/Alerta") Then
                                                        If Not gridResposta.Item("MensagemErro/Alerta", 0).Value.ToString.ToLower.Contains("lote nao processado") AndAlso Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                                            Exit For
                                                        End If
                                                    Else
                                                        If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                                            Exit For
                                                        End If
                                                    End If
                                                Else
                                                    If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then Exit For
                                                End If
                                            Next
                                        End If
                                    ElseIf dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                        ' Other DSF units move to the next batch at once when lots
                                        ' are sent continuously.
                                        Continue For
                                    End If
                                End If
                            End If

                            ' A batch flagged with erro_enviar_rps moves on to the next batch.
                            ' This is the only place the flag is acted on.
                            If erro_enviar_rps Then Continue For
                        ElseIf (New Enumeradores.Prestadora() {Enumeradores.Prestadora.QUATRO_R,
                                Enumeradores.Prestadora.COPLAN,
                                Enumeradores.Prestadora.COPLAN_V203}).Contains(vPrestadora) Then
                            ' QUATRO_R, COPLAN and COPLAN_V203 can answer without a protocol, so
                            ' their Situacao decides. "Processado com Erro" stops the loop unless
                            ' lots are sent continuously, in which case the next batch follows.
                            possuiColunaSituacao = gridResposta.Columns.Contains("Situacao")
                            If possuiColunaSituacao Then
                                If gridResposta.Item("Situacao", 0).Value.ToString = "Processado com Erro" Then
                                    If dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                        Continue For
                                    Else
                                        Exit For
                                    End If
                                ElseIf gridResposta.Item("Situacao", 0).Value.ToString = "NFS-e Gerada" AndAlso dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                    Continue For
                                End If
                            ElseIf dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                Continue For
                            End If
                        Else
                            ' Reached when the full lot query was not made and the provider is not
                            ' QUATRO_R, COPLAN or COPLAN_V203. The batch counts as done and the
                            ' loop moves on.
                            lbMensagem.Text = "Processo Concluído!"
                            lbMensagem.ForeColor = Color.Blue
                            Me.Refresh()
                        End If
                    Next

                    lbMensagem.Text = "Processo Concluído!"
                    lbMensagem.ForeColor = Color.Blue

                ElseIf vPrestadora = Enumeradores.Prestadora.SIL_TECNOLOGIA OrElse vPrestadora = Enumeradores.Prestadora.SATURNO Then
                    ' SATURNO and SIL_TECNOLOGIA build, sign (with a note count of 0), save,
                    ' validate and send each batch, each with its own reply handling. GoTo Sair
                    ' ends the run from inside the loop and skips the remaining batches.
                    For i As Integer = 0 To vQtdeLotes - 1

                        NotasComErro = New List(Of NotaDados)

                        If Not rdbPorLoteRPS.Checked Then
                            If vRPSi <> "" Then
                                vNumNotaI = vRPSi
                            Else
                                vNumNotaI = listaDados.Items(i * CInt(vMAXQtdRPSLote)).SubItems(2).Text
                            End If

                            If vRPSf <> "" Then
                                vNumNotaF = vRPSf
                            Else
                                If i <> vQtdeLotes - 1 Then
                                    '**** Acessa ultimo item da lista
                                    vNumNotaF = listaDados.Items(((i + 1) * CInt(vMAXQtdRPSLote)) - 1).SubItems(2).Text
                                Else
                                    vNumNotaF = listaDados.Items(listaDados.Items.Count - 1).SubItems(2).Text
                                End If
                            End If
                        ElseIf rdbPorLoteRPS.Checked Then
                            vNumNotaI = dMin("NumeroRps", "RPS", "CodEmpresa=" & Val(vCODEMPRESA) & " AND NumeroLote=" & Val(listaDados.SelectedItems(0).SubItems(1).Text))
                            vNumNotaF = dMax("NumeroRps", "RPS", "CodEmpresa=" & Val(vCODEMPRESA) & " AND NumeroLote=" & Val(listaDados.SelectedItems(0).SubItems(1).Text))
                            vSerieLote = vSERIE
                        End If

                        vNOTAi = vNumNotaI.ToString
                        vNOTAf = vNumNotaF.ToString

                        lbMensagem.Text = "Aguarde, enviando RPS " & Val(vNumNotaI).ToString & " à " & Val(vNumNotaF).ToString & " ..."
                        lbMensagem.ForeColor = Color.Red : Me.Refresh()
                        btnGerarLote.Enabled = False

                        ' With 4 batches, these three-second pauses alone add 12 seconds on the UI
                        ' thread before any request is made.
                        System.Threading.Thread.Sleep(3000)

                        Me.Refresh()

                        Dim vDataI As String = ""
                        Dim vDataF As String = ""

                        If rdbPorData.Checked Then
                            If listaDados.Items.Count > 5 Then

                                vDataI = vNumNotaI.ToString
                                vDataF = vNumNotaF.ToString

                            Else
                                vDataI = CDate(DataInicialDateTimePicker.Value).ToString("dd/MM/yyyy")
                                vDataF = CDate(DataFinalDateTimePicker.Value).ToString("dd/MM/yyyy")
                            End If
                        Else
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                        End If

                        ' With one RPS per batch, the range is forced to RPS numbers, and vNOTAi
                        ' and vNOTAf are set again to the same values.
                        If vMAXQtdRPSLote = 1 Then
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                            vNOTAi = vNumNotaI.ToString
                            vNOTAf = vNumNotaF.ToString
                        End If

                        If rdbPorLoteRPS.Checked Then
                            If listaDados.SelectedItems.Count > 0 Then
                                NotasComErro = NotaDados.listarNotas(vCODEMPRESA, vSerieLote, vDataI, vDataF, CodigosTributacaoNFSe, vNumLote, True, False, False, False)
                            Else
                                MsgBox("Selecione um lote na lista!", MsgBoxStyle.Critical, "Informação")
                            End If
                        Else
                            NotasComErro = NotaDados.listarNotas(vCODEMPRESA, vSerieLote, vDataI, vDataF, CodigosTributacaoNFSe, "", False, False, False, False)
                        End If

                        Dim vXmlDoc As New XmlDocument
                        Dim vXMLassinado As String = ""
                        Dim vCaminhoXMLenvio As String = ""
                        Dim vCaminhoXMLResposta As String = ""
                        Dim vCaminhoSchema As String = ""

                        ' An empty list only leaves the loop here, whereas the web-service branch
                        ' returns False in the same situation.
                        If NotasComErro.Count = 0 Then
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            btnGerarLote.Enabled = True
                            btnGerarLote.Focus()
                            Me.Refresh()
                            Exit For
                        End If

                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.SATURNO
                                ' Only SATURNO and SIL_TECNOLOGIA reach this Select, so one of the
                                ' two cases always sets vArquivoGerado.
                                vArquivoGerado = Integracoes.Saturno.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SIL_TECNOLOGIA
                                vArquivoGerado = Integracoes.SilTecnologia.GerarXml(NotasComErro)
                        End Select

                        vCaminhoXMLenvio = PATH_EnviosLoteRps & Path.GetFileName(vArquivoGerado)
                        vCaminhoXMLResposta = PATH_Respostas & Path.GetFileName(vArquivoGerado)
                        vCaminhoSchema = PATH_Schemas & XSD
                        Dim vXSDType As String = XSD

                        ' As in the web-service branch, a missing file calls
                        ' finalizarSqlTransaction, re-runs the search and returns False, skipping
                        ' Sair.
                        If Not File.Exists(vArquivoGerado) Then
                            finalizarSqlTransaction()

                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            listaDados.SelectedItems.Clear()
                            Me.Refresh()

                            btnGerarLote.Enabled = True
                            btnPesquisar.PerformClick()
                            btnPesquisar.Focus()
                            Return False
                        End If

                        CaminhoCompletoXML = Path.GetFileName(vArquivoGerado)

                        ' When a certificate is in use, a failed check stops the loop before
                        ' signing. Batches already sent in this run stay sent.
                        If vUsaCertificado Then
                            If Not VerificarCertificado(objCertificado, btnGerarLote) Then
                                Exit For
                            End If
                            vXmlDoc.Load(vArquivoGerado)
                            vXMLassinado = Assinatura.Assinar(Assinatura.RemoverAssinaturas(vXmlDoc.OuterXml), objCertificado, vPrestadora, "EnviarLoteRps", 0)
                        Else
                            vXmlDoc.Load(vArquivoGerado)
                            vXMLassinado = vXmlDoc.OuterXml
                        End If

                        ' Case Else is the only case, so every provider here is reformatted and
                        ' saved as UTF-8 without a byte-order mark.
                        Select Case vPrestadora
                            Case Else 'Qualquer outra prefeitura, formata e salva o XML no HD
                                vXmlDoc.LoadXml(vXMLassinado)
                                Try
                                    Using writer As TextWriter = New StreamWriter(vCaminhoXMLenvio, False, New UTF8Encoding(False))
                                        vXmlDoc.Save(writer)
                                    End Using
                                Catch
                                    Throw
                                End Try

                        End Select

                        ' A schema failure leaves the loop before this batch is sent.
                        If Not VerificarSchemas(vCaminhoXMLenvio, vCaminhoSchema, btnGerarLote) Then
                            Exit For
                        End If

                        txtValidacao.Visible = False
                        txtValidacao.SendToBack()

                        Dim vTransmitirServicos As Boolean
                        Dim vermsgerro As String = ""
                        Dim dtRetorno As New DataTable
                        Dim ds As New DataSet

                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.SATURNO
                                ' SATURNO is issued with GerarNfse. After a three-second pause,
                                ' the reply is read from PATH_Respostas under the sent file's
                                ' name.
                                vTransmitirServicos = Integracoes.Saturno.TransmitirServicos(Enumeradores.Servicos.GerarNfse, vCaminhoXMLenvio)
                                If vTransmitirServicos Then
                                    confirmarSqlTransaction()

                                    lbMensagem.Text = "Lote Enviado! Aguarde, processando resposta da prefeitura..."
                                    lbMensagem.ForeColor = Color.Red
                                    Me.Refresh()
                                    Threading.Thread.Sleep(3000)
                                    ' This path matches the one set before the Select, since the
                                    ' send file was named after the generated file.
                                    vCaminhoXMLResposta = PATH_Respostas & Path.GetFileName(vCaminhoXMLenvio)

                                    Dim dsRetorno As New DataSet

                                    ' Unlike the other parsers here, Saturno's returns a DataSet.
                                    ' The Nota table inside it is what reaches the grid.
                                    dsRetorno = Integracoes.Saturno.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, vSERIE, 0, 0)

                                    ' Only a reply that was parsed into a Nota table is examined
                                    ' further. Otherwise the batch counts as done and the loop
                                    ' goes on.
                                    If dsRetorno.Tables.Contains("Nota") Then
                                        Dim oDoc As New XmlDocument
                                        ' The reply file is read a second time here to build the
                                        ' typed Nota object.
                                        oDoc.Load(vCaminhoXMLResposta)

                                        ' The new instance is used only for its type. The next
                                        ' line replaces it with the object built from the reply.
                                        Dim notaSaturno As New ServiceNFSe.SATURNO_PontesLacerda_P.Nota

                                        ' The document's LastChild is taken as the root element. A
                                        ' comment or processing instruction after the root would
                                        ' be taken instead.
                                        notaSaturno = TransformarStringXML_Em_OBJ(oDoc.LastChild.OuterXml, notaSaturno.GetType())

                                        ' A reply with a message and no number stops the run,
                                        ' unless lots are sent continuously.
                                        If Not String.IsNullOrWhiteSpace(notaSaturno.mensagem) AndAlso notaSaturno.numero Is Nothing AndAlso Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                            ' The grid gets the Nota table before the run ends, so
                                            ' the rejected reply stays visible after GoTo Sair.
                                            gridResposta.DataSource = dsRetorno.Tables("Nota").DefaultView
                                            lbMensagem.Text = "Processo Cancelado!"
                                            lbMensagem.ForeColor = Color.Red
                                            Me.Refresh()
                                            GoTo Sair
                                        Else
                                            gridResposta.DataSource = dsRetorno.Tables("Nota").DefaultView
                                            lbMensagem.Text = "Processo Concluído!"
                                            lbMensagem.ForeColor = Color.Red

                                            Me.Refresh()
                                        End If
                                    End If
                                Else
                                    ' A failed send calls finalizarSqlTransaction and leaves
                                    ' through Sair, so no later batch is sent.
                                    finalizarSqlTransaction()

                                    lbMensagem.Text = "Processo Cancelado!"
                                    lbMensagem.ForeColor = Color.Red
                                    btnGerarLote.Enabled = True
                                    Me.Refresh()
                                    GoTo Sair
                                End If

                            Case Enumeradores.Prestadora.SIL_TECNOLOGIA

                                ' vermsgerro is read after the response step as the provider's
                                ' error text. A non-empty value, or a reply grid with both
                                ' Situacao and Mensagem columns, marks the batch as processed with
                                ' errors.
                                vTransmitirServicos = Integracoes.SilTecnologia.TransmitirServicos(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLenvio, objCertificado, vermsgerro, "", "")
                                If vTransmitirServicos Then
                                    confirmarSqlTransaction()

                                    lbMensagem.Text = "Lote Enviado! Aguarde, processando resposta da prefeitura..."
                                    lbMensagem.ForeColor = Color.Red
                                    Me.Refresh()

                                    Dim dsRetorno As New DataTable

                                    dsRetorno = Integracoes.SilTecnologia.ProcessarRespostas(Enumeradores.Servicos.EnviarLoteRps, vCaminhoXMLResposta, vermsgerro, "", "", "")
                                    gridResposta.DataSource = dsRetorno.DefaultView

                                    Me.Refresh()

                                    ' Example: a reply grid with both Situacao and Mensagem
                                    ' columns marks the batch as failed even when vermsgerro is
                                    ' empty, while a grid with only Situacao does not.
                                    If Not String.IsNullOrWhiteSpace(vermsgerro) OrElse (gridResposta.Columns.Contains("Situacao") AndAlso gridResposta.Columns.Contains("Mensagem")) Then
                                        lbMensagem.Text = "Lote processado com erro. Verifique!"
                                        lbMensagem.ForeColor = Color.Red
                                        Me.Refresh()

                                        If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                            ' With continuous sending off, this return ends the
                                            ' run, and no later batch is sent.
                                            Return False
                                        End If
                                    End If

                                    ' The lot is queried only when there is a protocol, no error
                                    ' text, and the provider is not on version 203.
                                    If Not String.IsNullOrWhiteSpace(vPROTOCOLO) AndAlso String.IsNullOrWhiteSpace(vermsgerro) AndAlso Not Integracoes.SilTecnologia.UtilizaVersao203 Then

                                        lbMensagem.Text = "Aguarde, consultando o lote " & vNUMEROLOTE & "..."
                                        lbMensagem.ForeColor = Color.Red
                                        Me.Refresh()
                                        Threading.Thread.Sleep(3000)
                                        ' DoEvents processes the window messages queued during the
                                        ' sleep, so the form repaints and any queued input is
                                        ' handled at this point.
                                        Application.DoEvents()

                                        ' The protocol and lot number left by the send are used to
                                        ' query the processed lot, with False as the last
                                        ' argument.
                                        If ConsultarLotesRPSProcessados(vPROTOCOLO, vNUMEROLOTE, objCertificado, False) Then
                                            Application.DoEvents()

                                            lbMensagem.Text = "Processo Concluído!"
                                            lbMensagem.ForeColor = Color.Blue
                                            Me.Refresh()

                                            ' In lot mode the lot list is reloaded for the picker
                                            ' dates, so it reflects the query just made.
                                            If rdbPorLoteRPS.Checked Then
                                                CarregarConsultas(vCODEMPRESA, listaDados, "Consultar Lote Rps", txtSerie.Text.Trim, CDate(DataInicialDateTimePicker.Value).ToString("dd/MM/yyyy"), CDate(DataFinalDateTimePicker.Value).ToString("dd/MM/yyyy"), "", "", True, False)
                                            End If
                                        Else
                                            lbMensagem.Text = "Não foi possível consultar o lote. Processo Cancelado!"
                                            lbMensagem.ForeColor = Color.Red
                                            Me.Refresh()

                                            ' A failed lot query ends the run with False only when
                                            ' lots are not sent continuously. Otherwise the next
                                            ' batch follows.
                                            If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                                Return False
                                            End If
                                        End If
                                    End If
                                Else
                                    ' A failed send calls finalizarSqlTransaction and leaves
                                    ' through Sair, so no later batch of the run is sent.
                                    finalizarSqlTransaction()

                                    lbMensagem.Text = "Não foi possível enviar o lote. Processado Cancelado!"
                                    lbMensagem.ForeColor = Color.Red
                                    btnGerarLote.Enabled = True
                                    Me.Refresh()
                                    GoTo Sair
                                End If
                        End Select
                    Next
                ElseIf vPrestadora = Enumeradores.Prestadora.ACTCON OrElse vPrestadora = Enumeradores.Prestadora.ALEGRETE OrElse vPrestadora = Enumeradores.Prestadora.BHISSDIGITAL OrElse vPrestadora = Enumeradores.Prestadora.CAMPOS_DO_JORDAO OrElse vPrestadora = Enumeradores.Prestadora.DIGITAL_ISS OrElse vPrestadora = Enumeradores.Prestadora.DSF_XML OrElse vPrestadora = Enumeradores.Prestadora.ERECHIM OrElse vPrestadora = Enumeradores.Prestadora.INFISC_XML OrElse vPrestadora = Enumeradores.Prestadora.ISSINTEL_XML OrElse vPrestadora = Enumeradores.Prestadora.DMSE OrElse vPrestadora = Enumeradores.Prestadora.PRONIM OrElse vPrestadora = Enumeradores.Prestadora.SEMUT OrElse vPrestadora = Enumeradores.Prestadora.VITORIA_XML OrElse vPrestadora = Enumeradores.Prestadora.VVISS_WS OrElse vPrestadora = Enumeradores.Prestadora.TINUS_XML OrElse vPrestadora = Enumeradores.Prestadora.WEBISS OrElse vPrestadora = Enumeradores.Prestadora.SIGISSWEB OrElse vPrestadora = Enumeradores.Prestadora.SOLUCAO_PUBLICA Then

                    ' These providers only get a file. It is built, signed when required,
                    ' validated and confirmed, and its path is shown. Nothing is sent and no reply
                    ' is read.
                    Dim vCaminhoXMLenvio As String = ""
                    Dim vCaminhoSchema As String = ""


                    Dim vXmlDoc As New XmlDocument
                    Dim vXMLInicial As String = ""
                    Dim vXMLassinado As String = ""

                    For i As Integer = 0 To vQtdeLotes - 1

                        NotasComErro = New List(Of NotaDados)

                        ' The range comes from vRPSi and vRPSf when they are given, otherwise from
                        ' listaDados. The RPS numbers go straight to listarNotas, with no date
                        ' variant.
                        If Not String.IsNullOrWhiteSpace(vRPSi) Then
                            vNumNotaI = vRPSi
                        Else
                            vNumNotaI = listaDados.Items(i * CInt(vMAXQtdRPSLote)).SubItems(2).Text
                        End If

                        If Not String.IsNullOrWhiteSpace(vRPSf) Then
                            vNumNotaF = vRPSf
                        Else
                            If i <> vQtdeLotes - 1 Then
                                '**** Acessa ultimo item da lista
                                vNumNotaF = listaDados.Items(((i + 1) * CInt(vMAXQtdRPSLote)) - 1).SubItems(2).Text
                            Else
                                vNumNotaF = listaDados.Items(listaDados.Items.Count - 1).SubItems(2).Text
                            End If
                        End If

                        vNOTAi = vNumNotaI.ToString
                        vNOTAf = vNumNotaF.ToString

                        lbMensagem.Text = "Aguarde, gerando lote RPS (" & Val(vNumNotaI).ToString & " à " & Val(vNumNotaF).ToString & ")..."
                        lbMensagem.ForeColor = Color.Red()

                        btnGerarLote.Enabled = False

                        Me.Refresh()

                        NotasComErro = NotaDados.listarNotas(vCODEMPRESA, vSerieLote, vNumNotaI, vNumNotaF, CodigosTributacaoNFSe, "", False, False, False, False)

                        If NotasComErro.Count = 0 Then
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            btnGerarLote.Enabled = True
                            btnGerarLote.Focus()
                            Me.Refresh()
                            Exit For
                        End If

                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.ACTCON
                                vArquivoGerado = Integracoes.Actcon.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ALEGRETE
                                vArquivoGerado = Integracoes.Alegrete.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.BHISSDIGITAL
                                vArquivoGerado = Integracoes.BhIssDigital.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.CAMPOS_DO_JORDAO
                                vArquivoGerado = Integracoes.CamposDoJordao.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.DIGITAL_ISS
                                vArquivoGerado = Integracoes.GovernoDigitalIss.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.DSF_XML
                                vArquivoGerado = Integracoes.DsfXml.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ERECHIM
                                vArquivoGerado = Integracoes.Erechim.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.INFISC_XML
                                vArquivoGerado = Integracoes.InfiscXml.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.ISSINTEL_XML
                                vArquivoGerado = Integracoes.IssIntelXml.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.DMSE
                                vArquivoGerado = Integracoes.PalmasTo.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.PRONIM
                                vArquivoGerado = Integracoes.Pronim.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SEMUT
                                vArquivoGerado = Integracoes.Semut.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.VITORIA_XML
                                vArquivoGerado = Integracoes.VitoriaXml.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.VVISS_WS
                                vArquivoGerado = Integracoes.VvIssXml.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.WEBISS
                                vArquivoGerado = Integracoes.WebIss.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.TINUS_XML
                                vArquivoGerado = Integracoes.TinusXml.GerarXml(NotasComErro, "", "")
                            Case Enumeradores.Prestadora.SIGISSWEB
                                vArquivoGerado = Integracoes.SigIssWeb.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SOLUCAO_PUBLICA
                                vArquivoGerado = Integracoes.SolucaoPublica.GerarXml(NotasComErro)
                        End Select

                        ' The generated file is itself the file validated. No copy into
                        ' PATH_EnviosLoteRps is made.
                        vCaminhoXMLenvio = vArquivoGerado
                        vCaminhoSchema = PATH_Schemas & XSD

                        Dim vXSDType As String = XSD

                        ' Unlike the web-service branch, this exit neither calls
                        ' finalizarSqlTransaction nor re-runs the search.
                        If Not File.Exists(vArquivoGerado) Then
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            listaDados.SelectedItems.Clear()
                            Me.Refresh()
                            btnGerarLote.Enabled = True
                            btnPesquisar.Focus()
                            Return False
                        End If

                        CaminhoCompletoXML = Path.GetFileName(vArquivoGerado)

                        If vUsaCertificado Then
                            ' Text files are never signed or rewritten; only XML output goes
                            ' through signing.
                            If Not vArquivoGerado.EndsWith(".txt") Then
                                If Not VerificarCertificado(objCertificado, btnGerarLote) Then
                                    Exit For
                                End If

                                Dim vXmlDoc2 As New XmlDocument
                                vXmlDoc2.Load(vArquivoGerado)
                                vXMLInicial = vXmlDoc2.OuterXml

                                If vPrestadora = Enumeradores.Prestadora.INFISC_XML Then
                                    ' INFISC_XML signs the whole document. PRONIM and WEBISS use
                                    ' the provider-aware Assinar with a note count of 0.
                                    ' SOLUCAO_PUBLICA signs each InfRps only.
                                    vXMLassinado = Assinatura.AssinarXML(vXMLInicial, objCertificado, "")
                                ElseIf vPrestadora = Enumeradores.Prestadora.PRONIM Then
                                    vXMLassinado = Assinatura.Assinar(vXMLInicial, objCertificado, vPrestadora, "EnviarLoteRps", 0)
                                ElseIf vPrestadora = Enumeradores.Prestadora.WEBISS Then
                                    vXMLassinado = Assinatura.Assinar(vXMLInicial, objCertificado, vPrestadora, "EnviarLoteRps", 0)
                                ElseIf vPrestadora = Enumeradores.Prestadora.SOLUCAO_PUBLICA Then
                                    vXMLassinado = Assinatura.AssinarXMLPorElemento(vXMLInicial, objCertificado, "InfRps", False)
                                Else
                                    ' Every other provider signs each InfRps first and then
                                    ' LoteRps. In that order the lot signature covers the RPS
                                    ' signatures inside it. In the reverse order, Signature
                                    ' elements would be inserted into a LoteRps that is already
                                    ' signed.
                                    vXMLassinado = Assinatura.AssinarXMLPorElemento(vXMLInicial, objCertificado, "InfRps", False)
                                    vXMLassinado = Assinatura.AssinarXMLPorElemento(vXMLassinado, objCertificado, "LoteRps", False)
                                End If

                                ' This is a plain text test for "Signature" anywhere in the
                                ' result. Any element or text containing that word passes.
                                If Not vXMLassinado.Contains("Signature") Then
                                    ' This check sits on the certificate path only, so runs
                                    ' without a certificate are never stopped by it.
                                    finalizarSqlTransaction()
                                    lbMensagem.Text = "O XML não contém assinatura. Processo Cancelado!"
                                    lbMensagem.ForeColor = Color.Red
                                    btnGerarLote.Enabled = True
                                    btnGerarLote.Focus()
                                    Me.Refresh()
                                    Return False
                                Else
                                    ' SEMUT, BHISSDIGITAL and WEBISS get the signed text written
                                    ' unchanged, with StreamWriter's default UTF-8 encoding
                                    ' without a byte-order mark. The others are reloaded and
                                    ' re-serialized by XmlDocument.
                                    If vPrestadora = Enumeradores.Prestadora.SEMUT OrElse
                                       vPrestadora = Enumeradores.Prestadora.BHISSDIGITAL OrElse
                                       vPrestadora = Enumeradores.Prestadora.WEBISS Then
                                        Try
                                            ' A file that cannot be deleted cancels the run and
                                            ' shows the exception details.
                                            If File.Exists(vCaminhoXMLenvio) Then
                                                File.Delete(vCaminhoXMLenvio)
                                            End If
                                        Catch ex As Exception
                                            finalizarSqlTransaction()
                                            lbMensagem.Text = "Processo Cancelado!"
                                            lbMensagem.ForeColor = Color.Red
                                            Me.Refresh()

                                            btnGerarLote.Enabled = True
                                            btnGerarLote.Focus()
                                            MsgBox(GetExceptionInfo(ex, "Erro ao excluir arquivo. GerarLoteRPS"), MsgBoxStyle.Critical, "Erro")
                                            Exit For
                                        End Try
                                        Dim objArquivo As New StreamWriter(vCaminhoXMLenvio)
                                        objArquivo.Write(vXMLassinado)
                                        objArquivo.Flush()
                                        objArquivo.Close()
                                        objArquivo.Dispose()
                                    Else
                                        ' A new XmlDocument replaces the shared one before the
                                        ' signed text is parsed, so nothing from an earlier batch
                                        ' remains in it.
                                        vXmlDoc = New XmlDocument
                                        vXmlDoc.LoadXml(vXMLassinado)
                                        Try
                                            Using writer As TextWriter = New StreamWriter(vCaminhoXMLenvio, False, New UTF8Encoding(False))
                                                vXmlDoc.Save(writer)
                                            End Using
                                        Catch
                                            Throw
                                        End Try
                                    End If
                                End If
                            End If
                        End If

                        ' A schema failure ends the loop before confirmarSqlTransaction, so only
                        ' batches that passed validation are confirmed.
                        If Not VerificarSchemas(vCaminhoXMLenvio, vCaminhoSchema, btnGerarLote) Then
                            vRetorno = False
                            Me.Refresh()

                            Exit For
                        End If

                        confirmarSqlTransaction()

                        txtValidacao.Visible = False
                        txtValidacao.SendToBack()

                        ' The message shows only the file name, not the folder it was written to.
                        lbMensagem.Text = "Arquivo gerado com sucesso:   " & CaminhoCompletoXML
                        lbMensagem.ForeColor = Color.Blue : Me.Refresh()

                        If vPrestadora = Enumeradores.Prestadora.ERECHIM Then
                            ' ERECHIM shows one less than UltimoNumeroLoteDisponivel returns: 58
                            ' gives 57.
                            txtUltimoLote.Text = UltimoNumeroLoteDisponivel(Val(vCODEMPRESA)) - 1
                        End If
                    Next
                ElseIf vPrestadora = ServiceNFSe.Util.Enumeradores.Prestadora.D2TI Then
                    ' D2TI builds, validates, sends with GerarNfse and shows the reply for each
                    ' batch. A certificate is checked when one is in use, but the file is not
                    ' signed here.
                    Dim vCaminhoXMLenvio As String = ""
                    Dim vCaminhoXMLResposta As String = ""
                    Dim vCaminhoSchema As String = ""

                    Dim vXmlDoc As New XmlDocument

                    For i As Integer = 0 To vQtdeLotes - 1

                        NotasComErro = New List(Of NotaDados)

                        ' Like the file-only branches, D2TI has no lot-mode case. The range always
                        ' comes from the arguments or from listaDados column 2.
                        If vRPSi <> "" Then
                            vNumNotaI = vRPSi
                        Else
                            vNumNotaI = listaDados.Items(i * CInt(vMAXQtdRPSLote)).SubItems(2).Text
                        End If

                        If vRPSf <> "" Then
                            vNumNotaF = vRPSf
                        Else
                            If i <> vQtdeLotes - 1 Then
                                '**** Acessa ultimo item da lista
                                vNumNotaF = listaDados.Items(((i + 1) * CInt(vMAXQtdRPSLote)) - 1).SubItems(2).Text
                            Else
                                vNumNotaF = listaDados.Items(listaDados.Items.Count - 1).SubItems(2).Text
                            End If
                        End If

                        vNOTAi = vNumNotaI.ToString
                        vNOTAf = vNumNotaF.ToString

                        lbMensagem.Text = "Aguarde, gerando o lote RPS (" & Val(vNumNotaI).ToString & " à " & Val(vNumNotaF).ToString & ")..."
                        lbMensagem.ForeColor = Color.Red()

                        btnGerarLote.Enabled = False

                        Me.Refresh()

                        Dim vDataI As String = ""
                        Dim vDataF As String = ""

                        If rdbPorData.Checked Then
                            If listaDados.Items.Count > 5 Then

                                vDataI = vNumNotaI.ToString
                                vDataF = vNumNotaF.ToString

                            Else
                                vDataI = CDate(DataInicialDateTimePicker.Value).ToString("dd/MM/yyyy")
                                vDataF = CDate(DataFinalDateTimePicker.Value).ToString("dd/MM/yyyy")
                            End If
                        Else
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                        End If

                        If vMAXQtdRPSLote = 1 Then
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                        End If

                        NotasComErro = NotaDados.listarNotas(vCODEMPRESA, vSerieLote, vDataI, vDataF, CodigosTributacaoNFSe, "", False, False, False, False)

                        If NotasComErro.Count = 0 Then
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            btnGerarLote.Enabled = True
                            btnGerarLote.Focus()
                            Me.Refresh()
                            Exit For
                        End If

                        Dim dtRetorno As DataTable

                        Select Case vPrestadora
                            ' D2TI is the only case, so the paths and vArquivoGerado are always
                            ' set here. The send path is the generated file itself.
                            Case Enumeradores.Prestadora.D2TI
                                vArquivoGerado = Integracoes.D2ti.GerarXml(NotasComErro)
                                vCaminhoXMLenvio = vArquivoGerado
                                vCaminhoXMLResposta = PATH_Respostas & Path.GetFileName(vArquivoGerado)
                                vCaminhoSchema = PATH_Schemas & XSD
                                Dim vXSDType As String = XSD
                        End Select

                        ' This exit does not call finalizarSqlTransaction, unlike the web-service
                        ' branch.
                        If Not File.Exists(vArquivoGerado) Then
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            listaDados.SelectedItems.Clear()
                            Me.Refresh()
                            btnGerarLote.Enabled = True
                            btnPesquisar.Focus()
                            Return False
                        End If

                        CaminhoCompletoXML = Path.GetFileName(vArquivoGerado)

                        If vUsaCertificado Then
                            If Not VerificarCertificado(objCertificado, btnGerarLote) Then
                                Exit For
                            End If
                        End If

                        vXmlDoc = New XmlDocument
                        ' The generated file is loaded and saved back to the same path before
                        ' validation, reformatted as UTF-8 without a byte-order mark.
                        vXmlDoc.Load(vArquivoGerado)

                        Try
                            Using writer As TextWriter = New StreamWriter(vCaminhoXMLenvio, False, New UTF8Encoding(False))
                                vXmlDoc.Save(writer)
                            End Using
                        Catch
                            Throw
                        End Try

                        If Not VerificarSchemas(vCaminhoXMLenvio, vCaminhoSchema, btnGerarLote) Then
                            Exit For
                        End If

                        lbMensagem.Text = "Aguarde, enviando o lote " & vNUMEROLOTE & " - RPS " & Val(vNumNotaI).ToString & " a " & Val(vNumNotaF).ToString & "..."
                        lbMensagem.ForeColor = Color.Red()
                        Me.Refresh()

                        dtRetorno = New DataTable
                        Dim ds As New DataSet

                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.D2TI
                                ' D2TI sends with GerarNfse, and its parser reads the reply for
                                ' that same service.
                                If Not Integracoes.D2ti.TransmitirServicos(Enumeradores.Servicos.GerarNfse, vCaminhoXMLenvio, objCertificado) Then
                                    finalizarSqlTransaction()

                                    lbMensagem.Text = "Processo Cancelado! Não foi possível enviar o lote!"
                                    lbMensagem.ForeColor = Color.Red
                                    Me.Refresh()

                                    Exit For
                                Else
                                    confirmarSqlTransaction()

                                    lbMensagem.Text = "Lote Enviado! Aguarde, processando resposta da prefeitura..."
                                    lbMensagem.ForeColor = Color.Red
                                    Me.Refresh()

                                    dtRetorno = ServiceNFSe.Integracoes.D2ti.ProcessarRespostas(Enumeradores.Servicos.GerarNfse, vCaminhoXMLResposta, "", "", "")

                                    ' The reply is shown in the grid before its columns are
                                    ' tested.
                                    gridResposta.DataSource = dtRetorno.DefaultView

                                    Dim possuiColunaSituacao As Boolean = gridResposta.Columns.Contains("Situacao")
                                    Dim possuiColunaMensagem As Boolean = gridResposta.Columns.Contains("Mensagem")

                                    ' With continuous sending off, any reply with a Situacao or
                                    ' Mensagem column ends the run after this batch.
                                    If Not dadosConfigurador.PrestadoraEnviaLoteContinuamente Then
                                        If possuiColunaMensagem OrElse possuiColunaSituacao Then
                                            lbMensagem.Text = "Processo Concluído!"
                                            lbMensagem.ForeColor = Color.Red
                                            Me.Refresh()

                                            Exit For
                                        End If
                                    End If
                                End If
                        End Select

                    Next

                    lbMensagem.Text = "Processo Concluído!"
                    lbMensagem.ForeColor = Color.Blue
                    Me.Refresh()
                ElseIf vPrestadora = Enumeradores.Prestadora.NFSE_NACIONAL OrElse vPrestadora = Enumeradores.Prestadora.SAO_PAULO_SP OrElse vPrestadora = Enumeradores.Prestadora.GISS OrElse vPrestadora = Enumeradores.Prestadora.ISS OrElse vPrestadora = Enumeradores.Prestadora.ISSWEB OrElse vPrestadora = Enumeradores.Prestadora.ISSINTEL OrElse vPrestadora = Enumeradores.Prestadora.DEMMS OrElse vPrestadora = Enumeradores.Prestadora.DEISS OrElse vPrestadora = Enumeradores.Prestadora.SIAT OrElse vPrestadora = Enumeradores.Prestadora.AWATAR OrElse vPrestadora = Enumeradores.Prestadora.CONAM OrElse vPrestadora = Enumeradores.Prestadora.RLZ OrElse vPrestadora = Enumeradores.Prestadora.GEFISCO OrElse vPrestadora = Enumeradores.Prestadora.MODERNA OrElse vPrestadora = Enumeradores.Prestadora.COLUMBIA OrElse vPrestadora = Enumeradores.Prestadora.DATAPUBLIC OrElse vPrestadora = Enumeradores.Prestadora.PUBLICA_XML OrElse vPrestadora = Enumeradores.Prestadora.SIAPNET OrElse vPrestadora = Enumeradores.Prestadora.DIRETRIZ_XML OrElse vPrestadora = Enumeradores.Prestadora.SIGISS OrElse vPrestadora = Enumeradores.Prestadora.TRIBUTUS OrElse vPrestadora = Enumeradores.Prestadora.BARUERI OrElse vPrestadora = Enumeradores.Prestadora.OSASCO Then

                    ' These providers get one file per batch, text or XML. It is neither signed,
                    ' validated nor sent here, and the batch is confirmed as soon as the file
                    ' exists.
                    For i As Integer = 0 To vQtdeLotes - 1

                        NotasComErro = New List(Of NotaDados)

                        If vRPSi <> "" Then
                            vNumNotaI = vRPSi
                        Else
                            vNumNotaI = listaDados.Items(i * CInt(vMAXQtdRPSLote)).SubItems(2).Text
                        End If

                        If vRPSf <> "" Then
                            vNumNotaF = vRPSf
                        Else
                            If i <> vQtdeLotes - 1 Then
                                '**** Acessa ultimo item da lista
                                vNumNotaF = listaDados.Items(((i + 1) * CInt(vMAXQtdRPSLote)) - 1).SubItems(2).Text
                            Else
                                vNumNotaF = listaDados.Items(listaDados.Items.Count - 1).SubItems(2).Text
                            End If
                        End If

                        vNOTAi = vNumNotaI.ToString
                        vNOTAf = vNumNotaF.ToString

                        lbMensagem.Text = "Aguarde, gerando lote (RPS " & Val(vNumNotaI).ToString & " a " & Val(vNumNotaF).ToString & ")..."
                        lbMensagem.ForeColor = Color.Red()
                        btnGerarLote.Enabled = False
                        Me.Refresh()

                        Dim vDataI As String = ""
                        Dim vDataF As String = ""

                        If rdbPorData.Checked Then
                            If listaDados.Items.Count > 5 Then

                                vDataI = vNumNotaI.ToString
                                vDataF = vNumNotaF.ToString

                            Else
                                vDataI = CDate(DataInicialDateTimePicker.Value).ToString("dd/MM/yyyy")
                                vDataF = CDate(DataFinalDateTimePicker.Value).ToString("dd/MM/yyyy")
                            End If
                        Else
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                        End If

                        If vMAXQtdRPSLote = 1 Then
                            vDataI = vNumNotaI.ToString
                            vDataF = vNumNotaF.ToString
                        End If

                        NotasComErro = NotaDados.listarNotas(vCODEMPRESA, vSerieLote, vDataI, vDataF, CodigosTributacaoNFSe, "", False, False, False, False)

                        If NotasComErro.Count = 0 Then
                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            btnGerarLote.Enabled = True
                            btnGerarLote.Focus()
                            Me.Refresh()
                            Exit For
                        End If

                        Select Case vPrestadora
                            Case Enumeradores.Prestadora.DEMMS
                                ' The GerarArquivo methods return a path just as the GerarXml
                                ' methods do. The File.Exists check below treats them all alike,
                                ' whether the file is text or XML.
                                vArquivoGerado = Integracoes.Demms.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.DEISS
                                vArquivoGerado = Integracoes.DeIss.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.GISS
                                vArquivoGerado = Integracoes.Giss.GerarArquivo(NotasComErro, "", "")
                            Case Enumeradores.Prestadora.ISS
                                vArquivoGerado = Integracoes.Iss.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.ISSINTEL
                                vArquivoGerado = Integracoes.IssIntel.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.ISSWEB
                                vArquivoGerado = Integracoes.IssWeb.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.NFSE_NACIONAL
                                vArquivoGerado = Integracoes.NfseNacional.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.SIAT
                                vArquivoGerado = Integracoes.Siat.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.SAO_PAULO_SP
                                vArquivoGerado = Integracoes.SaoPauloRps.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.AWATAR
                                vArquivoGerado = Integracoes.Awatar.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.CONAM
                                vArquivoGerado = Integracoes.Conam.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.COLUMBIA
                                vArquivoGerado = Integracoes.Columbia.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.DATAPUBLIC
                                vArquivoGerado = Integracoes.DataPublic.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.PUBLICA_XML
                                vArquivoGerado = Integracoes.PublicaXml.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.SIAPNET
                                ' SIAPNET builds its file with MontarXml. The path it returns is
                                ' used like any other.
                                vArquivoGerado = Integracoes.SiapNet.MontarXml(NotasComErro)
                            Case Enumeradores.Prestadora.DIRETRIZ_XML
                                vArquivoGerado = Integracoes.DiretrizXml.GerarXml(NotasComErro)
                            Case Enumeradores.Prestadora.MODERNA
                                vArquivoGerado = Integracoes.PrefeituraModerna.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.RLZ
                                vArquivoGerado = Integracoes.Rlz.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.GEFISCO
                                vArquivoGerado = Integracoes.Gefisco.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.SIGISS
                                vArquivoGerado = Integracoes.SigIss.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.BARUERI
                                vArquivoGerado = Integracoes.Barueri.GerarArquivo(NotasComErro)
                            Case Enumeradores.Prestadora.OSASCO
                                ' The listed notes are not passed here. The CSV is built from the
                                ' series and the RPS range, and the note list only has to be
                                ' non-empty for this line to be reached.
                                vArquivoGerado = Integracoes.Osasco.GerarArquivoCsv(vSerieLote, vNumNotaI, vNumNotaF)
                            Case Enumeradores.Prestadora.TRIBUTUS
                                vArquivoGerado = Integracoes.Tributus.GerarArquivo(NotasComErro)
                        End Select

                        ' A missing file calls finalizarSqlTransaction and returns False, without
                        ' re-running the search.
                        If Not File.Exists(vArquivoGerado) Then
                            finalizarSqlTransaction()

                            lbMensagem.Text = "Processo Cancelado!"
                            lbMensagem.ForeColor = Color.Red
                            listaDados.SelectedItems.Clear()
                            Me.Refresh()
                            btnGerarLote.Enabled = True
                            btnPesquisar.Focus()
                            Return False
                        End If

                        CaminhoCompletoXML = Path.GetFileName(vArquivoGerado)

                        confirmarSqlTransaction()

                        txtValidacao.Visible = False
                        txtValidacao.SendToBack()

                        ' Each batch overwrites the message, so after the loop it names the last
                        ' file produced.
                        lbMensagem.Text = "Arquivo gerado com sucesso:   " & CaminhoCompletoXML
                        lbMensagem.ForeColor = Color.Blue : Me.Refresh()
                    Next
                End If
            End If

' Reached at the normal end of every branch and by GoTo Sair. Return statements inside the Try
' skip it, so those paths leave the cursor and the button as they last set them.
Sair:
            ' The cursor is set back to the default. Several earlier exits that return from inside
            ' the Try do the same themselves, because they skip this label.
            Me.Cursor = Cursors.Default
            btnGerarLote.Enabled = True
            Me.Refresh()

        Catch ex As Exception
            ' Any exception calls finalizarSqlTransaction and returns False, including one raised
            ' after confirmarSqlTransaction has already run for earlier batches. Sair is skipped,
            ' so the button keeps whatever state it had.
            finalizarSqlTransaction()

            ' The exception is shown with the "GerarLoteRPS" tag passed to GetExceptionInfo, and
            ' the label is then set to the cancel message.
            MsgBox(GetExceptionInfo(ex, "GerarLoteRPS"), MsgBoxStyle.Critical, "Informação")
            lbMensagem.Text = "Processo Cancelado!"
            lbMensagem.ForeColor = Color.Red
            Me.Refresh()
            Return False
        End Try

        Return vRetorno
    End Function
End Class
End Namespace
