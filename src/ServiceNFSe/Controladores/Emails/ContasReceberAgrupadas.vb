' Builds, for each grouped receivable (the DuplAgrupada key), the set of documents tied to it:
' service-note spreadsheets, product notes, service notes, rental receipts and the latest issue
' date. ListarPlanilhasContasReceberAgrupadas runs one query sorted by that key and folds its rows
' into groups. It then queries each group again through NotaProduto, NotaDadosRelatorio and
' BuscarPlanilhasReciboLocacao. Both query methods use the shared connection string strConn1 and
' the settings in dadosConfigurador. On any error they show a message box and return whatever they
' have gathered so far.
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util

Namespace Controladores.Emails
    Public Class ContasReceberAgrupadas
        ''' <summary>
        ''' One-based position of the group in the returned list, assigned in the order the grouping
        ''' keys are first read.
        ''' </summary>
        Public Property Sequencia As Integer = 0
        Public Property PlanilhaContasReceber As Integer = 0
        ''' <summary>
        ''' Spreadsheet numbers kept as text. They are joined unquoted into SQL IN lists, so each
        ''' entry must be numeric text.
        ''' </summary>
        Public Property PlanilhasNotasDeServico As New List(Of String)
        Public Property PlanilhasRecibosLocacao As New List(Of String)

        Public Property NotasProduto As New List(Of NotaProduto)
        Public Property NotasProdutoConsumidor As New List(Of NotaProduto)
        Public Property NotasServico As New List(Of NotaDadosRelatorio)
        Public Property RecibosLocacao As New List(Of NotaDadosRelatorio)
        ''' <summary>
        ''' Stays Nothing when ContasReceber has no issue date for the group.
        ''' </summary>
        Public Property DataEmissaoDuplicata As Date = Nothing
        Public Property NumeroDuplicata As String = ""

        ''' <summary>
        ''' filtroSQL is pasted verbatim after the joins inside the CTE, so it must be empty or a
        ''' valid WHERE clause over the aliases CRA, Cli, OSS, NFS and RPS.
        ''' </summary>
        Public Shared Function ListarPlanilhasContasReceberAgrupadas(filtroSQL As String, codEmpresa As Integer, ListarDocumentosCancelados As Boolean) As List(Of ContasReceberAgrupadas)
            Dim lstGrupos As New List(Of ContasReceberAgrupadas)

            Dim nomeEmpresa = Funcoes.pesquisa("Codigo", "DadosEntidades", $"CodEntidade = 131 AND Unidade = {dadosEmpresa.Unidade}").ToString.Trim

            Try
                ' ROW_NUMBER keeps one row per note within each group, choosing the highest
                ' PlaService. For example, if note 50 is reached through OSs with PlaService 10
                ' and 12, only the row with 12 survives.
                Using cmd As New SqlClient.SqlCommand($"WITH CTE_Combined AS (SELECT CRA.Planílha, CRA.DuplAgrupada, CRA.Número, NFS.NúmeroNota, OSS.PlaService,
                                            ROW_NUMBER() OVER (PARTITION BY CRA.DuplAgrupada, NFS.NúmeroNota ORDER BY OSS.PlaService DESC) AS RN
                                            FROM ContasReceberAgrupadas AS CRA
                                            JOIN Clientes AS Cli ON Cli.CodCliente = CRA.Cliente
                                            LEFT JOIN OSs AS OSS ON OSS.Planílha = CRA.Planílha
                                            JOIN NotasFiscaisSaída AS NFS ON NFS.Empresa = CRA.Empresa AND (OSS.PlaService = NFS.Planílha OR NFS.Planílha = CRA.Planílha)
                                            JOIN RPS ON RPS.NumeroRPS = NFS.NúmeroNota AND RPS.CodEmpresa = NFS.Empresa AND RPS.SerieRPS = NFS.Série
                                            {filtroSQL}) SELECT Planílha, DuplAgrupada, Número, NúmeroNota, PlaService FROM CTE_Combined WHERE RN = 1
                                            ORDER BY DuplAgrupada ASC, NúmeroNota ASC", strConn1)
                    ' Allows up to 300 seconds for this query, which is longer than the ADO.NET
                    ' default of 30.
                    cmd.CommandTimeout = 300
                    Dim dr = cmd.ExecuteReader()
                    Try
                        If dr.HasRows Then
                            Dim planilhaAtual As Integer = 0
                            Dim contadorSequencia As Integer = 0

                            While dr.Read()
                                Dim planilhaContasReceber As Integer = CInt(dr("DuplAgrupada"))
                                Dim planilhaNotaServico As String = dr("Planílha").ToString()
                                Dim planilhaServico As String = dr("PlaService").ToString()
                                Dim numeroCtas As Integer = CInt(dr("Número"))

                                ' Grouping works by noticing when the key changes, so it depends
                                ' on the ORDER BY DuplAgrupada. planilhaAtual starts at 0, so the
                                ' first nonzero key opens a group.
                                If planilhaAtual <> planilhaContasReceber Then
                                    contadorSequencia += 1
                                    planilhaAtual = planilhaContasReceber
                                    Dim planilha As New ContasReceberAgrupadas
                                    planilha.PlanilhaContasReceber = planilhaContasReceber
                                    ' Uses the OS service spreadsheet when the row has one, and
                                    ' otherwise the receivable's own spreadsheet.
                                    planilha.PlanilhasNotasDeServico.Add(If(Not String.IsNullOrWhiteSpace(planilhaServico), planilhaServico, planilhaNotaServico))
                                    planilha.Sequencia = contadorSequencia
                                    ' Only the first row of each group sets the duplicate number.
                                    ' The Integer is converted implicitly to the String property.
                                    planilha.NumeroDuplicata = numeroCtas
                                    lstGrupos.Add(planilha)
                                Else
                                    ' The key equals planilhaAtual, so the index found is that of
                                    ' the group opened most recently.
                                    Dim iFind As Integer = lstGrupos.FindIndex(Function(x) x.PlanilhaContasReceber = planilhaContasReceber)
                                    lstGrupos(iFind).PlanilhasNotasDeServico.Add(If(Not String.IsNullOrWhiteSpace(planilhaServico), planilhaServico, planilhaNotaServico))
                                End If
                            End While
                        End If
                    Catch ex As Exception
                        ' Rethrowing sends the error to the outer handler, after the Finally block
                        ' has closed the reader.
                        Throw ex
                    Finally
                        If Not dr.IsClosed Then dr.Close()
                    End Try
                End Using

                ' Runs after the reader is closed. Each group triggers several further queries on
                ' the same connection.
                For Each grupo In lstGrupos
                    With grupo
                        ' The same call is made twice: False fills NotasProduto and True fills
                        ' NotasProdutoConsumidor.
                        .NotasProduto = NotaProduto.ObtemNotasProduto(codEmpresa, .PlanilhaContasReceber, .PlanilhasNotasDeServico, False)
                        .NotasProdutoConsumidor = NotaProduto.ObtemNotasProduto(codEmpresa, .PlanilhaContasReceber, .PlanilhasNotasDeServico, True)

                        Dim filtroSqlEmails As String = String.Empty
                        ' Canceled documents are excluded here. With EmailRps set, only the NFS
                        ' status is checked; otherwise the RPS status must also not be 'C'.
                        If Not ListarDocumentosCancelados Then
                            If dadosConfigurador.EmailRps = True Then
                                filtroSqlEmails = "AND NFS.Status <> 'C'"
                            Else
                                filtroSqlEmails = "AND RPS.StatusRPS <> 'C' AND Nfs.Status <> 'C'"
                            End If
                        End If

                        ' The IN list is never empty, because every group is created with one
                        ' spreadsheet already added.
                        .NotasServico = NotaDadosRelatorio.ListarNotaDadosRelatorio(codEmpresa, $"WHERE NFS.Planílha IN ({String.Join(", ", .PlanilhasNotasDeServico)}) {filtroSqlEmails}")
                        Dim usaPlanilhaVinculada = False
                        ' usaPlanilhaVinculada is passed ByRef. The helper sets it, and it is then
                        ' forwarded to ListarReciboLocacaoAvulso.
                        .PlanilhasRecibosLocacao = BuscarPlanilhasReciboLocacao(codEmpresa, .PlanilhaContasReceber, usaPlanilhaVinculada)
                        If .PlanilhasRecibosLocacao.Count > 0 Then .RecibosLocacao = NotaDadosRelatorio.ListarReciboLocacaoAvulso($"WHERE NFS.Planílha IN ({String.Join(", ", .PlanilhasRecibosLocacao)})", usaPlanilhaVinculada)

                        ' Takes the most recent DataEmissão of the group's receivables. An empty
                        ' result leaves DataEmissaoDuplicata unchanged.
                        Dim ultimaDataEmissao = pesquisa("TOP(1) DataEmissão", "ContasReceber", $"Planílha = {.PlanilhaContasReceber} AND Empresa = {codEmpresa} ORDER BY DataEmissão DESC").ToString
                        If Not String.IsNullOrWhiteSpace(ultimaDataEmissao) Then
                            .DataEmissaoDuplicata = CDate(ultimaDataEmissao)
                        End If
                    End With
                Next
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "ListarPlanilhasContasReceberAgrupadas"), vbInformation, "Atenção")
            End Try

            Return lstGrupos
        End Function

        ''' <summary>
        ''' Returns the spreadsheets of the group's notes that are in the rental series. The ByRef
        ''' flag ends up reporting whether the last row read had a linked RPS spreadsheet.
        ''' </summary>
        Private Shared Function BuscarPlanilhasReciboLocacao(codEmpresa As Integer, planilhaContasReceber As Integer, Optional ByRef usaPlanilhaVinculada As Boolean = False) As List(Of String)
            Dim planilhasRecibosLocacao As New List(Of String)
            Try
                Using cmd As New SqlClient.SqlCommand("SELECT NFS.Planílha , NFS.PlaRPSVinculada
                                              FROM ContasReceberAgrupadas AS CRA 
                                              JOIN NotasFiscaisSaída AS NFS ON NFS.Planílha = CRA.Planílha AND NFS.Empresa = CRA.Empresa
                                             WHERE CRA.Empresa = @CodEmpresa AND 
                                                   CRA.DuplAgrupada = @PlanilhaContasReceber AND
                                                   NFS.Série = @Serie", strConn1)
                    cmd.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                    cmd.Parameters.AddWithValue("@PlanilhaContasReceber", planilhaContasReceber)
                    ' Uses the special rental series when the configurator enables it, and
                    ' otherwise the normal RPS series.
                    cmd.Parameters.AddWithValue("@Serie", If(dadosConfigurador.UsaSerieEspecialNfLocacao, dadosConfigurador.SerieEspecialNfLocacao, dadosConfigurador.SerieRps))
                    Dim dr = cmd.ExecuteReader
                    Try
                        If dr.HasRows Then
                            While dr.Read()
                                Dim planilhaAvulsaNotaLocacao = dr("Planílha").ToString
                                Dim planilhaVinculadaNotaLocacao = dr("PlaRPSVinculada").ToString
                                ' This is overwritten on every row, so only the final row decides
                                ' the value the caller receives.
                                usaPlanilhaVinculada = Not String.IsNullOrWhiteSpace(planilhaVinculadaNotaLocacao)
                                If Not String.IsNullOrWhiteSpace(planilhaAvulsaNotaLocacao) Then planilhasRecibosLocacao.Add(planilhaAvulsaNotaLocacao)
                            End While
                        End If
                    Catch ex As Exception
                        Throw ex
                    Finally
                        If Not dr.IsClosed Then dr.Close()
                    End Try
                End Using
            Catch ex As Exception
                ' After a failure, the list may be partial or empty. An empty list makes the
                ' caller skip loading rental receipts.
                MsgBox(GetExceptionInfo(ex, "BuscarPlanilhasReciboLocacao"), vbInformation, "Atenção")
            End Try
            Return planilhasRecibosLocacao
        End Function
    End Class
End Namespace
