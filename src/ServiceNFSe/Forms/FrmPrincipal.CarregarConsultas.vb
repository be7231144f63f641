Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

#Region "CARREGA AS CONSULTAS"

    ''' <summary>
    ''' Lista em listaDados os registros da opção escolhida e devolve quantos foram listados.
    ''' Filtro por data (DataInicial/DataFinal, dia final incluído) ou por faixa de números
    ''' (NotaInicial/NotaFinal: RPS, lote ou, com porNfse, NFS-e). As colunas seguem o que cada
    ''' rotina lê de volta:
    ''' - Enviar Lote Rps / Gerar Arquivo para Exportação / Substituir NFS-e (RPS da empresa):
    '''   0 Empresa, 1 Cliente, 2 Número Rps, 3 Valor NF, 4 Série, 5 Dt Emissão, 6 Dt Movimento,
    '''   7 Status, 8 NFS-e, 9 Cód. Cliente, 10 Planílha (na substituição, a da nota substituída);
    ''' - Consultar Lote Rps / Consultar Situação do Lote Rps / Consultar Lotes Gerados (lotes):
    '''   0 Empresa, 1 Lote, 2 Status, 3 Protocolo, 4 Data Envio, 5 RPS Inicial, 6 CodEnvioLoteRPS,
    '''   7 RPS Final, 8 Série, 9 Mensagem;
    ''' - Consultar NFS-e por Rps / Consultar NFS-e / Cancelar NFS-e (RPS enviados):
    '''   0 Empresa, 1 Número Rps, 2 Competência, 3 Cliente, 4 Valor NF, 5 Lote, 6 Série, 7 NFS-e,
    '''   8 Dt Emissão NFS-e e, conforme a opção, de 9 a 18 os dados de cada rotina (CNPJ do
    '''   prestador, código de verificação, inscrição municipal, município, UF, IBGE, série).
    ''' </summary>
    Private Function CarregarConsultas(ByVal CodEmpresa As String, ByVal Lista As ListView, ByVal TipoServico As String, Optional ByVal Serie As String = "",
                                       Optional ByVal DataInicial As String = "", Optional ByVal DataFinal As String = "",
                                       Optional ByVal NotaInicial As String = "", Optional ByVal NotaFinal As String = "",
                                       Optional ByVal exibirMensagemConferencia As Boolean = True, Optional ByVal porNfse As Boolean = False) As Integer
        ' Logs the method name through the shared error/process log before any work, so the call
        ' is recorded even when the query fails later.
        Funcoes.gravarLogErrosProcessos("", System.Reflection.MethodBase.GetCurrentMethod.Name)

        Dim iTotalRegistro As Integer = 0
        ' The mode depends only on DataInicial: any non-blank start date selects the date filter,
        ' and the note-number range is then ignored entirely.
        Dim porData As Boolean = Not String.IsNullOrWhiteSpace(DataInicial)
        ' With ">" a note whose BaseISS is null or 0.00 is left out, because ISNULL turns null
        ' into 0.00 and 0.00 > 0.00 is false; with ">=" that same note is listed.
        Dim filtroBaseISS As String = String.Format(" (ISNULL(NFS.BaseISS,0.00){0}0.00) ", If((Funcoes.dadosConfigurador.PermiteBaseISSZerada = True OrElse Funcoes.dadosEmpresa.Unidade = "359"), ">=", ">"))
        ' Cancelled notes ('C') join the active ones only when the checkbox is ticked; this filter
        ' is applied in the send branch only, not in substitution.
        Dim filtroStatus As String = If(cbListarRpsCancelado.Checked, "(NFS.Status='A' OR NFS.Status='C')", "NFS.Status='A'")
        ' Trimmed so a selection with stray spaces still matches the Case labels below; an unknown
        ' text falls to Case Else and returns 0.
        TipoServico = TipoServico.Trim

        Try
            Using oCmd As New SqlCommand
                oCmd.Connection = Funcoes.strConn1
                ' The timeout is in seconds, so large date ranges get a very long allowance before
                ' the reader throws.
                oCmd.CommandTimeout = 10000
                ' Val keeps the leading numeric part, so "0012" becomes 12 and a blank code
                ' becomes 0, which matches no company.
                oCmd.Parameters.AddWithValue("@Empresa", Val(CodEmpresa))
                oCmd.Parameters.AddWithValue("@Serie", Serie.Trim)
                oCmd.Parameters.AddWithValue("@Producao", Funcoes.dadosConfigurador.AmbienteProducao)
                If porData Then
                    ' CDate parses with the current culture, so the date strings must be in the
                    ' format the machine's regional settings expect.
                    oCmd.Parameters.AddWithValue("@DataInicial", CDate(DataInicial).Date)
                    ' The final day is pushed to midnight of the following day and compared with
                    ' "<", so every time on the chosen final day is included.
                    oCmd.Parameters.AddWithValue("@DataFinal", CDate(DataFinal).Date.AddDays(1))
                Else
                    ' Val on a blank box gives 0, so both boxes empty means the range 0 to 0;
                    ' "15x" reads as 15.
                    oCmd.Parameters.AddWithValue("@NumeroInicial", Val(NotaInicial))
                    oCmd.Parameters.AddWithValue("@NumeroFinal", Val(NotaFinal))
                End If

                Dim colunas As String()
                Select Case TipoServico
                    ' Each entry is "Title|width"; Dt Movimento gets width 0, which hides it,
                    ' unless the configurator uses the movement date for emission.
                    Case "Enviar Lote Rps", "Gerar Arquivo para Exportação", "Gerar Nota", "Substituir NFS-e"
                        colunas = {"Empresa|60", "Cliente|352", "Número Rps|85", "Valor NF|60", "Série|50", "Dt Emissão|80", "Dt Movimento|" & If(Funcoes.dadosConfigurador.UtilizaDataMovimentoParaEmissao, "90", "0"),
                                   "Status|0", "NFS-e|0", "Cód. Cliente|0", "Planílha|0"}
                        ' Substitution lists active notes that carry PlaSubstituída and skips the
                        ' RPS-existence check; the normal send lists only notes with no RPS row
                        ' yet in the current environment, production or homologation.
                        Dim substituir As Boolean = (TipoServico = "Substituir NFS-e")
                        ' A substituição lista as notas ativas que substituem uma nota cancelada;
                        ' o envio, as notas que ainda não têm RPS no ambiente.
                        oCmd.CommandText = "SELECT NFS.Empresa, NFS.Cliente, NFS.DataEmissão, NFS.DataMovimento, NFS.Série, CAST(NFS.NúmeroNota AS Numeric(18,0)) AS NúmeroNota, NFS.ValorNF, NFS.TotalAcrescimo, NFS.Status, NFS.Planílha, NFS.PlaSubstituída, CLI.Nome AS NomeCliente" &
                                           " FROM NotasFiscaisSaída AS NFS INNER JOIN Clientes AS CLI ON NFS.Cliente=CLI.CodCliente" &
                                           " WHERE NFS.Empresa=@Empresa AND NFS.Série=@Serie AND " & filtroBaseISS & " AND " &
                                           If(porData, "NFS.DataEmissão>=@DataInicial AND NFS.DataEmissão<@DataFinal", "CAST(NFS.NúmeroNota AS Numeric(18,0)) BETWEEN @NumeroInicial AND @NumeroFinal") &
                                           If(substituir,
                                              " AND NFS.Status='A' AND NFS.PlaSubstituída IS NOT NULL",
                                              " AND " & filtroStatus & " AND NFS.PlaSubstituída IS NULL" &
                                              " AND NOT EXISTS (SELECT 1 FROM RPS WHERE RPS.NumeroRPS=NFS.NúmeroNota AND RPS.SerieRPS=NFS.Série AND RPS.CodEmpresa=NFS.Empresa AND RPS.RPSProducao=@Producao)") &
                                           " ORDER BY NúmeroNota"
                        ' Como em CarregarConsultaNotasNaoListadas: avisa que os RPS já transmitidos no filtro ficam fora.
                        If exibirMensagemConferencia AndAlso Not substituir Then
                            ' Counts RPS already recorded in this environment for the same
                            ' company, series and range, ignoring the status and ISS-base filters,
                            ' so the warning can appear even when those filters would have hidden
                            ' the notes anyway.
                            Using cmdConferencia As New SqlCommand("SELECT COUNT(*) FROM RPS INNER JOIN NotasFiscaisSaída AS NFS ON RPS.NumeroRPS=NFS.NúmeroNota AND RPS.SerieRPS=NFS.Série AND RPS.CodEmpresa=NFS.Empresa" &
                                                                   " WHERE RPS.RPSProducao=@Producao AND NFS.Empresa=@Empresa AND NFS.Série=@Serie AND " &
                                                                   If(porData, "NFS.DataEmissão>=@DataInicial AND NFS.DataEmissão<@DataFinal", "CAST(NFS.NúmeroNota AS Numeric(18,0)) BETWEEN @NumeroInicial AND @NumeroFinal"), Funcoes.strConn1)
                                ' Values are copied one by one because a SqlParameter cannot
                                ' belong to two commands at once; adding oCmd's objects directly
                                ' would throw.
                                For Each parametro As SqlParameter In oCmd.Parameters
                                    cmdConferencia.Parameters.AddWithValue(parametro.ParameterName, parametro.Value)
                                Next
                                ' The count only drives the information box; the listing query
                                ' already excludes those RPS by itself.
                                If CInt(cmdConferencia.ExecuteScalar) > 0 Then
                                    MsgBox("Neste filtro contém RPS's já transmitidos ao WeBService!" & vbNewLine & "Serão listados somente RPS's ainda não transmitidos.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Informação")
                                End If
                            End Using
                        End If
                        ' Columns are rebuilt before the reader runs, so if the query throws the
                        ' list is left empty with the new headers.
                        PrepararColunas(Lista, colunas)
                        Using oDr As SqlDataReader = oCmd.ExecuteReader
                            While oDr.Read
                                ' Company code is zero-padded to four digits, e.g. 7 becomes
                                ' "0007"; client code to seven, e.g. 123 gives "0000123 - name".
                                With Lista.Items.Add(Format(oDr("Empresa"), "0000"))
                                    .SubItems.Add(oDr("Cliente").ToString.PadLeft(7, "0"c) & " - " & oDr("NomeCliente").ToString)
                                    .SubItems.Add(oDr("NúmeroNota").ToString)
                                    ' When the company adds the financial surcharge to the ISS
                                    ' base, the Valor NF column shows TotalAcrescimo instead of
                                    ' ValorNF.
                                    .SubItems.Add(Format(If(Funcoes.dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, oDr("TotalAcrescimo"), oDr("ValorNF")), "0.00"))
                                    .SubItems.Add(oDr("Série").ToString)
                                    .SubItems.Add(Format(oDr("DataEmissão"), "dd/MM/yyyy"))
                                    .SubItems.Add(If(IsDBNull(oDr("DataMovimento")), "", Format(oDr("DataMovimento"), "dd/MM/yyyy")))
                                    .SubItems.Add(oDr("Status").ToString)
                                    ' Empty placeholder that keeps Cód. Cliente and Planílha at
                                    ' indexes 9 and 10 for the routines that read this list back.
                                    .SubItems.Add("")
                                    .SubItems.Add(oDr("Cliente").ToString)
                                    ' For substitution the column holds the replaced note's sheet,
                                    ' not the note's own.
                                    .SubItems.Add(If(substituir, oDr("PlaSubstituída"), oDr("Planílha")).ToString)
                                    ' Only reachable when cancelled notes were included via the
                                    ' checkbox, since substitution lists status 'A' only.
                                    If oDr("Status").ToString = "C" Then .ForeColor = Color.Red
                                End With
                                iTotalRegistro += 1
                            End While
                        End Using

                    ' Lot listing: the date filter applies to DataRecebimento and the number range
                    ' to NumeroLote, never to RPS numbers.
                    Case "Consultar Lote Rps", "Consultar Situação do Lote Rps", "Consultar Lotes Gerados"
                        colunas = {"Empresa|60", "Lote|70", "Status|200", "Protocolo|150", "Data Envio|120", "RPS Inicial|80", "Cód. Envio|0", "RPS Final|80", "Série|50", "Mensagem|400"}
                        ' First and last RPS and the series come from subqueries over the lot's
                        ' RPS rows; a lot with no RPS rows yields nulls, shown as empty text.
                        oCmd.CommandText = "SELECT E.CodEmpresa, E.NumeroLote, E.Status, E.Protocolo, E.DataRecebimento, E.CodEnvioLoteRPS, E.MensagemErro," &
                                           " (SELECT MIN(R.NumeroRPS) FROM RPS R WHERE R.CodEnvioLoteRPS=E.CodEnvioLoteRPS) AS RPSInicial," &
                                           " (SELECT MAX(R.NumeroRPS) FROM RPS R WHERE R.CodEnvioLoteRPS=E.CodEnvioLoteRPS) AS RPSFinal," &
                                           " (SELECT MAX(R.SerieRPS) FROM RPS R WHERE R.CodEnvioLoteRPS=E.CodEnvioLoteRPS) AS SerieRPS" &
                                           " FROM EnviosLoteRPS E WHERE E.CodEmpresa=@Empresa AND E.LoteProducao=@Producao AND " &
                                           If(porData, "E.DataRecebimento>=@DataInicial AND E.DataRecebimento<@DataFinal", "E.NumeroLote BETWEEN @NumeroInicial AND @NumeroFinal") &
                                           If(String.IsNullOrWhiteSpace(Serie), "", " AND EXISTS (SELECT 1 FROM RPS R WHERE R.CodEnvioLoteRPS=E.CodEnvioLoteRPS AND R.SerieRPS=@Serie)") &
                                           " ORDER BY E.NumeroLote"
                        ' Unlike the other branches, the series filter here is added only when a
                        ' series was typed, so a blank series lists lots of every series.
                        PrepararColunas(Lista, colunas)
                        Using oDr As SqlDataReader = oCmd.ExecuteReader
                            While oDr.Read
                                With Lista.Items.Add(Format(oDr("CodEmpresa"), "0000"))
                                    .SubItems.Add(oDr("NumeroLote").ToString)
                                    .SubItems.Add(oDr("Status").ToString)
                                    .SubItems.Add(oDr("Protocolo").ToString)
                                    .SubItems.Add(If(IsDBNull(oDr("DataRecebimento")), "", Format(oDr("DataRecebimento"), "dd/MM/yyyy HH:mm")))
                                    .SubItems.Add(oDr("RPSInicial").ToString)
                                    .SubItems.Add(oDr("CodEnvioLoteRPS").ToString)
                                    .SubItems.Add(oDr("RPSFinal").ToString)
                                    .SubItems.Add(oDr("SerieRPS").ToString)
                                    .SubItems.Add(oDr("MensagemErro").ToString)
                                End With
                                iTotalRegistro += 1
                            End While
                        End Using
                        ' Called only when at least one lot was read, so an empty result leaves
                        ' the list untouched after the headers.
                        If iTotalRegistro > 0 Then Funcoes.destacarTextoListView(Lista, True)

                    Case "Consultar NFS-e por Rps", "Consultar NFS-e", "Cancelar NFS-e"
                        ' Colunas de 9 em diante: cada rotina lê as suas (ConsultarNfsePorRps,
                        ' ConsultarNfse e CancelarNFSe).
                        Dim extras As String()
                        ' Extra columns are appended after the nine common ones, so each routine
                        ' finds its data from index 9; Cancelar NFS-e ends at index 18 with its
                        ' ten extras.
                        If TipoServico = "Consultar NFS-e por Rps" Then
                            extras = {"Cód. Verificação|120", "CNPJ Prestador|120", "Inscrição Municipal|100", "Chave de Acesso|0"}
                        ElseIf TipoServico = "Consultar NFS-e" Then
                            extras = {"Cód. Verificação|120", "CPF/CNPJ Tomador|120", "CNPJ Prestador|120", "Série|0"}
                        Else
                            extras = {"CNPJ Prestador|120", "Cód. Verificação|120", "Status|0", "Dt Cancelamento|0", "Município|120", "UF|40", "UF Cliente|0", "Cód. TOM|0", "IBGE|0", "Série Nota|0"}
                        End If
                        ' Column 2 switches meaning: RPS series for cancellation, competence date
                        ' for the two queries; the row values below follow the same switch.
                        colunas = {"Empresa|60", "Número Rps|85", If(TipoServico = "Cancelar NFS-e", "Série Rps|50", "Competência|80"), "Cliente|300", "Valor NF|70", "Lote|60", "Série|50", "NFS-e|80", "Dt Emissão NFS-e|110"}.Concat(extras).ToArray
                        ' Notes are matched by casting NúmeroNota to the numeric RPS number;
                        ' clients use a LEFT JOIN, so an RPS whose client is gone still appears,
                        ' with a blank name.
                        oCmd.CommandText = "SELECT R.CodEmpresa, R.NumeroRPS, R.SerieRPS, R.NumeroLote, R.NumeroNFSe, R.CodigoVerificacao, R.DataEmissaoNFSe, R.DataCompetencia, R.StatusRps, R.DataCancelamento," &
                                           " R.CodTomLocalPrestacao, R.IbgeLocalPrestacao, R.CodigoIdentificacao, NFS.ValorNF, NFS.Série, CLI.Nome AS NomeCliente, CLI.CGCCPF," &
                                           " ISNULL(CLI.MunicípioPrestação, CLI.Cidade) AS MunicipioPrestacao, ISNULL(CLI.EstadoPrestação, CLI.Estado) AS EstadoPrestacao, CLI.Estado" &
                                           " FROM RPS R INNER JOIN NotasFiscaisSaída NFS ON NFS.Empresa=R.CodEmpresa AND CAST(NFS.NúmeroNota AS Numeric(18,0))=R.NumeroRPS AND NFS.Série=R.SerieRPS" &
                                           " LEFT JOIN Clientes CLI ON CLI.CodCliente=NFS.Cliente" &
                                           " WHERE R.CodEmpresa=@Empresa AND R.RPSProducao=@Producao AND R.SerieRPS=@Serie AND " &
                                           If(porData, "NFS.DataEmissão>=@DataInicial AND NFS.DataEmissão<@DataFinal",
                                              If(porNfse, "R.NumeroNFSe BETWEEN @NumeroInicial AND @NumeroFinal", "R.NumeroRPS BETWEEN @NumeroInicial AND @NumeroFinal")) &
                                           If(TipoServico = "Cancelar NFS-e", " AND R.NumeroNFSe IS NOT NULL AND R.DataCancelamento IS NULL AND ISNULL(R.StatusRps,'')<>'C'", "") &
                                           " ORDER BY R.NumeroRPS"
                        ' R.SerieRPS=@Serie is always applied here, so a blank series matches only
                        ' RPS stored with an empty series.
                        PrepararColunas(Lista, colunas)
                        Using oDr As SqlDataReader = oCmd.ExecuteReader
                            While oDr.Read
                                ' A missing emission date means the NFS-e has not been returned
                                ' yet; the column is then blank rather than failing in Format.
                                Dim emissao As String = If(IsDBNull(oDr("DataEmissaoNFSe")), "", Format(oDr("DataEmissaoNFSe"), "dd/MM/yyyy"))
                                With Lista.Items.Add(Format(oDr("CodEmpresa"), "0000"))
                                    .SubItems.Add(oDr("NumeroRPS").ToString)
                                    ' CancelarNFSe reads the RPS series from column 2 (its VMES).
                                    .SubItems.Add(If(TipoServico = "Cancelar NFS-e", oDr("SerieRPS"), oDr("DataCompetencia")).ToString)
                                    .SubItems.Add(oDr("NomeCliente").ToString)
                                    .SubItems.Add(Format(NZ(oDr("ValorNF"), 0), "0.00"))
                                    .SubItems.Add(oDr("NumeroLote").ToString)
                                    .SubItems.Add(oDr("SerieRPS").ToString)
                                    .SubItems.Add(oDr("NumeroNFSe").ToString)
                                    .SubItems.Add(emissao)
                                    If TipoServico = "Consultar NFS-e por Rps" Then
                                        .SubItems.Add(oDr("CodigoVerificacao").ToString)
                                        ' Provider CNPJ and municipal registration come from the
                                        ' loaded company data, identical on every row, not from
                                        ' the query.
                                        .SubItems.Add(Funcoes.dadosEmpresa.CNPJ)
                                        .SubItems.Add(Funcoes.dadosEmpresa.IM)
                                        .SubItems.Add(oDr("CodigoIdentificacao").ToString)
                                    ElseIf TipoServico = "Consultar NFS-e" Then
                                        .SubItems.Add(oDr("CodigoVerificacao").ToString)
                                        .SubItems.Add(oDr("CGCCPF").ToString)
                                        .SubItems.Add(Funcoes.dadosEmpresa.CNPJ)
                                        .SubItems.Add(oDr("Série").ToString)
                                    Else
                                        ' This order (CNPJ, verification code, status, cancel
                                        ' date, municipality, UF, client UF, TOM, IBGE, note
                                        ' series) must match what the cancellation routine reads
                                        ' by index.
                                        .SubItems.Add(Funcoes.dadosEmpresa.CNPJ)
                                        .SubItems.Add(oDr("CodigoVerificacao").ToString)
                                        .SubItems.Add(oDr("StatusRps").ToString)
                                        .SubItems.Add(If(IsDBNull(oDr("DataCancelamento")), "", Format(oDr("DataCancelamento"), "dd/MM/yyyy")))
                                        ' Municipality and state come from the client's
                                        ' service-location fields, falling back to the client's
                                        ' own city and state when those are null.
                                        .SubItems.Add(oDr("MunicipioPrestacao").ToString)
                                        .SubItems.Add(oDr("EstadoPrestacao").ToString)
                                        .SubItems.Add(oDr("Estado").ToString)
                                        .SubItems.Add(oDr("CodTomLocalPrestacao").ToString)
                                        .SubItems.Add(oDr("IbgeLocalPrestacao").ToString)
                                        .SubItems.Add(oDr("Série").ToString)
                                    End If
                                    ' A row is red if either the status says 'C' or a cancellation
                                    ' date exists; for Cancelar NFS-e the query already excludes
                                    ' both cases.
                                    If oDr("StatusRps").ToString = "C" OrElse Not IsDBNull(oDr("DataCancelamento")) Then .ForeColor = Color.Red
                                End With
                                iTotalRegistro += 1
                            End While
                        End Using

                    ' An unrecognised option returns before touching the list, so the previous
                    ' contents stay on screen.
                    Case Else
                        Return 0
                End Select
            End Using

            ' Striping runs only when rows were added; the lot branch above has already done its
            ' own highlighting by this point.
            If iTotalRegistro > 0 Then Funcoes.ZebrarListView(Lista)

        Catch ex As Exception
            ' Any error in query or reading ends here: the user sees the details and gets 0, but
            ' rows already added before the failure stay in the list.
            MsgBox(Funcoes.GetExceptionInfo(ex, "CarregarConsultas"), MsgBoxStyle.Critical, "Erro")
            Return 0
        End Try

        Return iTotalRegistro
    End Function

    ''' <summary>Limpa a lista e cria as colunas "Título|largura" (largura 0 esconde a coluna).</summary>
    Private Sub PrepararColunas(lista As ListView, colunas As String())
        With lista
            ' Clear removes both items and columns, so every call starts from a bare list before
            ' the new headers are added.
            .Clear()
            .GridLines = True
            .FullRowSelect = True
            .View = View.Details
            For Each coluna In colunas
                ' Each entry must be exactly "Title|width"; an entry without a width throws when
                ' partes(1) is read, and a title cannot contain "|".
                Dim partes = coluna.Split("|"c)
                ' Right alignment for titles beginning "Número" or "Valor", or equal to "Lote" or
                ' "NFS-e"; so "Número Nfse" is right-aligned but "RPS Inicial" stays left.
                .Columns.Add(partes(0), CInt(partes(1)), If(partes(0).StartsWith("Número") OrElse partes(0).StartsWith("Valor") OrElse partes(0) = "Lote" OrElse partes(0) = "NFS-e", HorizontalAlignment.Right, HorizontalAlignment.Left))
            Next
            .Refresh()
        End With
    End Sub

    ''' <summary>A lista vazia da abertura: as colunas dos RPS a enviar, sem linhas.</summary>
    Private Sub CarregarListaEmBranco(lista As ListView)
        ' Same six leading headers and widths as the send layout, without its hidden trailing
        ' columns.
        PrepararColunas(lista, {"Empresa|60", "Cliente|352", "Número Rps|85", "Valor NF|60", "Série|50", "Dt Emissão|80"})
    End Sub

    ''' <summary>A lista vazia da importação do arquivo de retorno (arquivo recusado ou cancelado).</summary>
    Private Sub carregarListaRetornoEmBranco()
        ' Always targets listaDados, unlike the other helpers which take the list as a parameter.
        PrepararColunas(listaDados, {"Empresa|60", "Número Rps|100", "Série|60", "Número Nfse|130", "Código Verificação|150", "Dt Emissão Nfs-e|130"})
    End Sub

#End Region

#Region "Serviço escolhido"

    ''' <summary>
    ''' Prepara a tela para a opção escolhida em cbxServicos: filtros que a pesquisa aceita para
    ''' ela, a caixa de importação de arquivo e os botões. Sem opção, tudo fica desligado.
    ''' </summary>
    Private Sub AtivarServicoSelecionado()
        Dim servico As String = cbxServicos.Text.Trim
        ' Any option whose text starts with "Importar" is treated as an import, whatever follows.
        Dim importacao As Boolean = servico.StartsWith("Importar")
        Dim porData, porRps, porLote As Boolean

        ' Options in neither list keep all three flags False, which disables the filter box and
        ' the search button below.
        Select Case servico
            Case "Enviar Lote Rps", "Substituir NFS-e", "Consultar NFS-e por Rps", "Consultar NFS-e", "Cancelar NFS-e", "Gerar Arquivo para Exportação"
                porData = True : porRps = True
            Case "Consultar Lote Rps", "Consultar Situação do Lote Rps", "Consultar Lotes Gerados"
                porData = True : porLote = True
        End Select

        listaDados.Items.Clear()
        gridResposta.DataSource = Nothing
        lbMensagem.Text = ""
        lbRegistros.Text = "0 RPS's listados."
        btnGerarLote.Enabled = False
        btnCancelarNF.Enabled = False
        btnTransmitir.Enabled = False
        gbxUltimoLoteImportado.Visible = False

        gbxFiltros.Enabled = porData OrElse porRps OrElse porLote
        btnPesquisar.Enabled = gbxFiltros.Enabled
        rdbPorData.Enabled = porData
        rdbPorRPS.Enabled = porRps
        rdbPorLoteRPS.Enabled = porLote
        ' Disabled radios are unchecked first; if none is left checked, the date filter becomes
        ' the default, so an enabled filter box always has a choice.
        If Not rdbPorRPS.Enabled Then rdbPorRPS.Checked = False
        If Not rdbPorLoteRPS.Enabled Then rdbPorLoteRPS.Checked = False
        If Not rdbPorData.Enabled Then rdbPorData.Checked = False
        If gbxFiltros.Enabled AndAlso Not (rdbPorData.Checked OrElse rdbPorRPS.Checked OrElse rdbPorLoteRPS.Checked) Then rdbPorData.Checked = True
        ' Must run after the radios are settled, because it enables the date or number fields from
        ' their checked state.
        AtivarFiltro()

        lbSerie.Enabled = gbxFiltros.Enabled
        txtSerie.Enabled = gbxFiltros.Enabled
        ' A blank series box is prefilled with vSERIE; a series already typed is kept when
        ' switching options.
        If txtSerie.Enabled AndAlso String.IsNullOrWhiteSpace(txtSerie.Text) Then txtSerie.Text = vSERIE

        chkInformarAliquotaISS.Enabled = (servico = "Enviar Lote Rps" OrElse servico = "Substituir NFS-e")
        ChkInformarValorISS.Enabled = chkInformarAliquotaISS.Enabled
        ' The XML-update option is offered only for the two NFS-e queries.
        chkAtualizarXML.Enabled = (servico = "Consultar NFS-e por Rps" OrElse servico = "Consultar NFS-e")

        ' As opções de importação usam a caixa do arquivo de retorno no lugar da lista filtrada.
        gbxImportarArquivo.Visible = importacao
        gbxImportarArquivo.Enabled = importacao
        If importacao Then gbxImportarArquivo.BringToFront()
        btnBuscar.Enabled = importacao
        ' Processing and cancelling stay off until a file is chosen, even for import options.
        btnProcessar.Enabled = False
        btnCancelar.Enabled = False
        txtArquivo.Text = ""

        ' Consultas próprias do provedor (sem lista): vão direto pelo botão Consultar.
        If Not String.IsNullOrWhiteSpace(servico) AndAlso Not gbxFiltros.Enabled AndAlso Not importacao Then btnTransmitir.Enabled = True
    End Sub

    ''' <summary>Liga os campos do filtro marcado (datas ou faixa de números) e desliga os outros.</summary>
    Private Sub AtivarFiltro()
        Dim porData As Boolean = rdbPorData.Checked
        ' Any of the three number radios enables the same pair of range boxes; only the date radio
        ' enables the pickers.
        Dim porNumero As Boolean = rdbPorRPS.Checked OrElse rdbPorLoteRPS.Checked OrElse rdbPorNFSE.Checked
        lbDataInicial.Enabled = porData
        lbDataFinal.Enabled = porData
        DataInicialDateTimePicker.Enabled = porData
        DataFinalDateTimePicker.Enabled = porData
        lbNotaInicial.Enabled = porNumero
        lbNotaFinal.Enabled = porNumero
        txtNotaInicial.Enabled = porNumero
        txtNotaFinal.Enabled = porNumero
    End Sub

#End Region

#Region "Certificado e consultas auxiliares"

    ''' <summary>
    ''' Garante um certificado válido para assinar: lê o configurado (ou o escolhido no
    ''' repositório) quando certificado ainda está vazio. Sem certificado, ou vencido quando a
    ''' empresa valida o vencimento, avisa, religa o botão da rotina e devolve False.
    ''' </summary>
    Private Function VerificarCertificado(ByRef certificado As X509Certificate2, botao As Button) As Boolean
        ' Passed ByRef so a certificate loaded here stays in the caller's variable and is not
        ' loaded again on the next call.
        If certificado Is Nothing Then certificado = Certificados.RetornarCertificado()

        Dim mensagem As String = String.Empty
        If certificado Is Nothing Then
            mensagem = "Certificado digital não informado. Processo Cancelado!"
        ElseIf dadosConfigurador.ValidaCertificadoVencido AndAlso certificado.NotAfter < Now Then
            mensagem = String.Format("Certificado digital vencido em {0:dd/MM/yyyy}. Processo Cancelado!", certificado.NotAfter)
        End If

        If mensagem = String.Empty Then Return True

        lbMensagem.Text = mensagem
        lbMensagem.ForeColor = Color.Red
        Me.Cursor = Cursors.Default
        ' The button passed in is enabled again and the cursor restored, so the user can retry
        ' after fixing the certificate.
        botao.Enabled = True
        Me.Refresh()
        Return False
    End Function

    ''' <summary>
    ''' Verdadeiro quando os XML são guardados no bucket: então a requisição é assinada e enviada
    ''' no próprio arquivo gerado, em vez de uma cópia nas pastas locais.
    ''' </summary>
    Private Function MunicipiosAjustadosBucket() As Boolean
        ' Delegates directly to UtilizaBucket, so its result follows that setting unchanged.
        Return UtilizaBucket()
    End Function

    ''' <summary>
    ''' INFISC: o resultado do lote vem na consulta da situação. Consultada com sucesso, a consulta
    ''' do lote termina aqui (True).
    ''' </summary>
    Private Function ConsultarSituacaoLotePendente(protocolo As String, numeroLote As String, certificado As X509Certificate2) As Boolean
        ' On failure it returns False at once and leaves lbMensagem as ConsultarSituacaoLoteRps
        ' set it.
        If Not ConsultarSituacaoLoteRps(protocolo, numeroLote, certificado) Then Return False
        lbMensagem.Text = "Processo Concluído!"
        lbMensagem.ForeColor = Color.Blue
        Me.Refresh()
        Return True
    End Function

    ''' <summary>
    ''' Consulta o lote enviado; enquanto a prefeitura responder que ainda não o processou, torna a
    ''' consultar (até vQtdeConsultas vezes, 3 s entre elas), salvo com consultaUnica.
    ''' </summary>
    Private Function ConsultarLotesRPSProcessados(protocolo As String, numeroLote As String, certificado As X509Certificate2, Optional consultaUnica As Boolean = True) As Boolean
        ' With the default consultaUnica=True the loop never runs, so this is a single query.
        Dim consultou As Boolean = ConsultarLoteRps(protocolo, numeroLote, certificado)
        Dim tentativa As Integer = 0
        ' Repeats while the last query succeeded and the response still looks pending; e.g. with
        ' vQtdeConsultas = 3 there are at most four queries, about 9 s of waiting.
        While consultou AndAlso Not consultaUnica AndAlso tentativa < vQtdeConsultas AndAlso LoteAindaNaoProcessado()
            tentativa += 1
            lbMensagem.Text = "Aguarde, consultando o lote " & numeroLote & "... (Tentativa: " & tentativa & ")"
            lbMensagem.ForeColor = Color.Red
            Me.Refresh()
            ' Sleep blocks the UI thread; DoEvents afterwards lets the window process pending
            ' messages and repaint between attempts.
            Threading.Thread.Sleep(3000)
            Application.DoEvents()
            consultou = ConsultarLoteRps(protocolo, numeroLote, certificado)
        End While
        ' The result reports only whether the last query ran, not whether the lot was processed; a
        ' lot still pending after the last attempt also returns True.
        Return consultou
    End Function

    ''' <summary>
    ''' Reads only the first row of gridResposta, checking Situacao and then Mensagem; the first
    ''' column whose text matches decides.
    ''' </summary>
    Private Function LoteAindaNaoProcessado() As Boolean
        For Each coluna In {"Situacao", "Mensagem"}
            If gridResposta.Columns.Contains(coluna) AndAlso gridResposta.Rows.Count > 0 Then
                Dim texto As String = NZ(gridResposta.Item(coluna, 0).Value, "").ToString.ToUpper
                ' Text is upper-cased and both accented and unaccented spellings are tested, so
                ' "Lote não processado" counts as pending.
                If texto.Contains("NÃO PROCESSADO") OrElse texto.Contains("NAO PROCESSADO") OrElse texto.Contains("AGUARDANDO") OrElse texto.Contains("EM PROCESSAMENTO") Then Return True
            End If
        Next
        ' No matching column, an empty grid or no pending wording all count as processed and stop
        ' the retries.
        Return False
    End Function

#End Region

End Class
End Namespace
