Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Xml
Imports ServiceNFSe.AIDFGoverna
Imports ServiceNFSe.Util
Imports ServiceNFSe.Forms

Namespace Models
Partial Public Class NotaDados

#Region "[ Métodos ]"

    ''' <summary>
    ''' Obter as notas de serviço pendentes de envio
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function listarNotas(codEmpresa As Integer, serie As String, notaDataInicial As String, notaDataFinal As String, ListaCodTributacaoAManter As List(Of CodigosTributacaoNFSe), Optional numeroLoteComErro As String = "", Optional porLoteComErro As Boolean = False, Optional substituirNfse As Boolean = False, Optional loteJaGerado As Boolean = False, Optional statusAtivoECancelado As Boolean = False) As List(Of NotaDados)
        ' sql ends up holding the full note query. sqlP holds the WHERE tail for the normal mode,
        ' which is the date or number range, ISS base, company, series, status and substitution
        ' filters, and it always ends with ORDER BY NumeroNota. restringirPeriodo repeats the same
        ' filters without the ORDER BY so they can be appended to the duplicate-check query.
        Dim sql As String = String.Empty
        Dim sqlP As String = String.Empty
        Dim restringirPeriodo As String = String.Empty
        Dim sqlValida As String = String.Empty
        ' The list that is returned. Every failure path and the validation stop for a new batch
        ' clear it, so callers see either the notes of a usable batch or an empty list, never the
        ' notes processed before the failure.
        Dim listaNotas As New List(Of NotaDados)
        Dim WhereValidaValorBase As String = String.Empty
        Dim WhereSubstituirNota As String = String.Empty
        ' Collects validation messages for all notes of the call and is never reset per note. The
        ' first message stops a new batch inside the loop. Because the list is then not empty, the
        ' batch number is also not saved at the end.
        Dim listaProblemasRPS As New List(Of String)
        ' A copy of the series as it was received. This untrimmed value, not the trimmed serie, is
        ' what gets bound to @Serie in both the duplicate check and the main query.
        Dim serieFiltro As String = serie

        ' Every exception is handled at the bottom of this Try. The handlers end the batch
        ' transaction through finalizarSqlTransaction, empty the list and show a message box.
        ' Nothing propagates, so an empty list is the only sign of failure the caller gets.
        Try

            ' Stays 0 when loteJaGerado is True. It is only read by the header and RPS inserts,
            ' and those run only for a new batch.
            Dim codEnvioLoteRps As Integer = 0

            Dim nLote As Integer = 0
            ' For a new batch, take the next free batch number and the next send id, computed as
            ' MAX(CodEnvioLoteRPS)+1 (a current maximum of 41 gives 42). Both are published in the
            ' shared vCodEnvioLoteRPS and vNUMEROLOTE so every RPS of the run carries the same
            ' pair. If inserting that id hits a unique-key violation, the 2627 handler at the
            ' bottom asks the user to try again.
            If Not loteJaGerado Then
                nLote = ServiceNFSe.Util.Funcoes.UltimoNumeroLoteDisponivel(codEmpresa)
                codEnvioLoteRps = NZ(ServiceNFSe.Util.Funcoes.pesquisa("MAX(CodEnvioLoteRPS)", "EnviosLoteRPS", ""), 0) + 1

                'ID sequencial de envio dos RPS
                vCodEnvioLoteRPS = codEnvioLoteRps

                'Variável rresponsável por armazenar o número de lote atual antes de importar o xml do governa
                vNUMEROLOTE = nLote ' Obtendo o mesmo lote para todos os RPS's
            End If


            ' ISS base filter. With PermiteBaseISSZerada or unit "359" the operator is >=, so a
            ' base of 0.00, or a NULL base through ISNULL, is accepted. Otherwise > leaves such
            ' notes out. The same fragment is spliced into the main WHERE, into the duplicate
            ' check's JOIN and into restringirPeriodo, so all three always agree.
            WhereValidaValorBase = String.Format(" (ISNULL(NFS.BaseISS,0.00){0}0.00) ",
                                                 If(Funcoes.dadosConfigurador.PermiteBaseISSZerada OrElse dadosEmpresa.Unidade.Equals("359"),
                                                    ">=",
                                                    ">"))

            ' Substitution runs pick only notes that point to a replaced sheet (PlaSubstituída
            ' filled). Normal runs pick only notes without one, so a note is never listed by both
            ' kinds of run.
            WhereSubstituirNota = If(substituirNfse, "AND NFS.PlaSubstituída IS NOT NULL ", "AND NFS.PlaSubstituída IS NULL ")

            ' Resending a failed batch. The notes are exactly those whose numbers RPS records
            ' under that batch number for the current environment and company. Date range, ISS
            ' base and status filters are ignored here, but the substitution filter still applies.
            ' The environment flag and vCODEMPRESA are concatenated into the text, while the batch
            ' number and series are bound as parameters.
            If porLoteComErro Then
                sql = "SELECT CLI.CodOcupação AS ocupacao, CLI.InscriçãoMunicipal AS InscMunicipal, CLI.GeraCréditoICMS AS GeraCredito, CLI.TpISS, CLI.CGCCPF AS CGCCPFcli, CLI.Endereço AS EnderecoCli, CLI.Bairro AS BairroCli, CLI.Cidade AS CidadeCli, CLI.Estado AS EstadoCli, CLI.CEP AS CEPCli, CLI.NumCasa, CLI.ComplEndereço, CLI.Observações AS ObservacoesCli, CLI.Email, CLI.EmailNotaDigital, CLI.SubstitutoTributário, CLI.MunicípioPrestação As MunicipioPrestacaoCli, CLI.EstadoPrestação As EstadoPrestacaoCli, CAST(NFS.NúmeroNota AS Numeric(18,0)) AS NumeroNota, NFS.CodTipoServiço, CLI.CodTipoServiço AS CodTipoServiçoCliente, " +
                      "CLI.textoNF1 AS PTXT1, CLI.textoNF2 AS PTXT2, CLI.textoNF3 AS PTXT3, " +
                      "CLI.textoNF4 AS PTXT4, CLI.textoNF5 AS PTXT5, CLI.textoNF6 AS PTXT6, " +
                      "CLI.textoNF7 AS PTXT7, CLI.textoNF8 AS PTXT8, " +
                      "CLI.textoNF9 AS PTXT9, CLI.textoNF10 AS PTXT10, " +
                      "NFS.TextoNF1 AS TXT1, NFS.TextoNF2 AS TXT2, NFS.TextoNF3 AS TXT3, " +
                      "NFS.TextoNF4 AS TXT4, NFS.TextoNF5 AS TXT5, NFS.TextoNF6 AS TXT6, " +
                      "NFS.TextoNF7 AS TXT7, NFS.TextoNF8 AS TXT8, " +
                      "NFS.TextoNF9 AS TXT9, NFS.TextoNF10 AS TXT10, * " +
                      "From NOTASFISCAISSAÍDA AS NFS INNER JOIN CLIENTES AS CLI ON NFS.Cliente = CLI.CodCliente " +
                      "LEFT JOIN FormasPagto AS FP on FP.CodFormaPagto = NFS.FormaPgto " +
                      "WHERE NúmeroNota IN (SELECT NumeroRPS FROM RPS WHERE NumeroLote=@NumeroLoteComErro AND RPSProducao='" & Funcoes.dadosConfigurador.AmbienteProducao.ToString() & "' AND CodEmpresa = " & vCODEMPRESA & ") AND NFS.Empresa=" & codEmpresa & " AND NFS.Série =@Serie " & WhereSubstituirNota & "ORDER BY NumeroNota"
            Else
                ' Always True here, because this Else only runs when porLoteComErro is False.
                If Not porLoteComErro Then

                    '  Efetuar o tratamento conforme se trata de uma consulta baseada em numeroNota (inicial - final) ou intervalo de data
                    If IsDate(notaDataInicial) Then
                        ' Date-range mode. The start is widened to 00:00:00 and the end to
                        ' 23:59:59 of its day, so a range from one date to the same date covers
                        ' the whole day. notaDataFinal is converted with CDate without its own
                        ' IsDate check, so a non-date end value throws and is reported by the
                        ' outer catch.
                        notaDataInicial = Format(CDate(notaDataInicial), "yyyy/MM/dd 00:00:00")
                        notaDataFinal = Format(CDate(notaDataFinal), "yyyy/MM/dd 23:59:59")

                        ' Cancelled notes (Status 'C') join the active ones ('A') when the main
                        ' form's cbListarRpsCancelado is ticked or statusAtivoECancelado is
                        ' passed. The dates are written into the text in quotes and @Serie is the
                        ' only parameter.
                        sqlP = " DataEmissão>='" & notaDataInicial & "' AND DataEmissão<='" & notaDataFinal & "' AND " & WhereValidaValorBase & "AND NFS.Empresa=" & Val(codEmpresa) & " AND NFS.Série=@Serie AND " & If(FrmPrincipal.cbListarRpsCancelado.Checked OrElse statusAtivoECancelado, "(NFS.Status='A' Or NFS.Status='C') ", "NFS.Status='A' ") & WhereSubstituirNota & "ORDER BY NumeroNota"
                        ' Same filters as sqlP, reordered to start with the ISS base condition and
                        ' to end with the company instead of ORDER BY. This lets the string follow
                        ' "WHERE RP.RPSProducao=... AND" in the duplicate-check query.
                        restringirPeriodo = WhereValidaValorBase & "AND DataEmissão>='" & notaDataInicial & "' AND DataEmissão<='" & notaDataFinal & "' AND NFS.Série=@Serie AND " & If(FrmPrincipal.cbListarRpsCancelado.Checked OrElse statusAtivoECancelado, "(NFS.Status='A' Or NFS.Status='C') ", "NFS.Status='A' ") & WhereSubstituirNota & "AND NFS.Empresa=" & codEmpresa
                    Else
                        ' Number-range mode. Val keeps only the leading number, so "120abc"
                        ' becomes 120 and a non-numeric text becomes 0. The results are stored
                        ' back as strings and compared with NúmeroNota unquoted.
                        notaDataInicial = Val(notaDataInicial)
                        notaDataFinal = Val(notaDataFinal)

                        sqlP = " NúmeroNota>=" & notaDataInicial & " AND NúmeroNota<=" & notaDataFinal & " AND " & WhereValidaValorBase & "AND NFS.Empresa=" & Val(codEmpresa) & " AND NFS.Série=@Serie AND " & If(FrmPrincipal.cbListarRpsCancelado.Checked OrElse statusAtivoECancelado, "(NFS.Status='A' Or NFS.Status='C') ", "NFS.Status='A' ") & WhereSubstituirNota & "ORDER BY NumeroNota"
                        restringirPeriodo = WhereValidaValorBase & "AND NúmeroNota>=" & notaDataInicial & " AND NúmeroNota<=" & notaDataFinal & " AND NFS.Série=@Serie AND " & If(FrmPrincipal.cbListarRpsCancelado.Checked OrElse statusAtivoECancelado, "(NFS.Status='A' Or NFS.Status='C') ", "NFS.Status='A' ") & WhereSubstituirNota & "AND NFS.Empresa=" & codEmpresa
                    End If

                End If

                serie = serie.Trim()


                ' Selects the note, its client and its payment form. Client columns get aliases
                ' (EnderecoCli, CidadeCli, PTXT1 to PTXT10 for the client texts) and note texts
                ' get TXT1 to TXT10. The trailing * also exposes every other column of the three
                ' joined tables. Columns the loop reads without an alias, such as Nome, Operação,
                ' VISS or CodPosto, come from that *.
                sql = "SELECT NFS.Empresa, NFS.Cliente, NFS.DataEmissão, NFS.NomeCliente, NFS.CGCCPF, NFS.Inscrição, CAST(NFS.NúmeroNota AS Numeric(18,0)) AS NumeroNota, NFS.Série, NFS.ValorNF, NFS.TotalAcrescimo, NFS.DataMovimento,ISNULL(CLI.InscriçãoMunicipal, '') AS InscMunicipal, CLI.CodOcupação AS ocupacao, CLI.CGCCPF AS CGCCPFcli, CLI.GeraCréditoICMS AS GeraCredito, CLI.Endereço AS EnderecoCli, CLI.Bairro AS BairroCli, CLI.Cidade AS CidadeCli, CLI.Estado AS EstadoCli, CLI.CEP AS CEPCli, CLI.TpISS, CLI.Observações AS ObservacoesCli, CLI.ComplementoNF, CLi.ObsNotaFaturamento1,CLi.ObsNotaFaturamento2,CLI.SubstitutoTributário, CLI.MunicípioPrestação As MunicipioPrestacaoCli, CLI.EstadoPrestação As EstadoPrestacaoCli, NFS.CodTipoServiço, CLI.CodTipoServiço AS CodTipoServiçoCliente, " &
                        "CLI.textoNF1 AS PTXT1, CLI.textoNF2 AS PTXT2, CLI.textoNF3 AS PTXT3, " &
                        "CLI.textoNF4 AS PTXT4, CLI.textoNF5 AS PTXT5, CLI.textoNF6 AS PTXT6, " &
                        "CLI.textoNF7 AS PTXT7, CLI.textoNF8 AS PTXT8, " &
                        "CLI.textoNF9 AS PTXT9, CLI.textoNF10 AS PTXT10, " &
                        "NFS.TextoNF1 AS TXT1, NFS.TextoNF2 AS TXT2, NFS.TextoNF3 AS TXT3, " &
                        "NFS.TextoNF4 AS TXT4, NFS.TextoNF5 AS TXT5, NFS.TextoNF6 AS TXT6, " &
                        "NFS.TextoNF7 AS TXT7, NFS.TextoNF8 AS TXT8, " &
                        "NFS.TextoNF9 AS TXT9, NFS.TextoNF10 AS TXT10, * " &
                      "FROM NotasFiscaisSaída AS NFS INNER JOIN Clientes AS CLI ON NFS.Cliente = CLI.CodCliente " & "LEFT JOIN FormasPagto AS FP on FP.CodFormaPagto = NFS.FormaPgto " &
                        "WHERE " & sqlP

                ' For a new batch, count the RPS rows this environment already holds for notes
                ' matching the same filters. A positive count adds a correlated NOT IN to the main
                ' query, so notes that already have an RPS row for the company and environment are
                ' skipped instead of being inserted a second time.
                If Not loteJaGerado Then

                    'Verificar a existência do RPS já substituído para evitar duplicidade
                    'Não faz sentido seguir com o processo de geração, caso a nota de substituição já tenha sido autorizada
                    Dim registros As Integer = 0
                    ' The ISS base fragment sits in the JOIN's ON clause and appears again inside
                    ' restringirPeriodo. The range values are already part of the text, so @Serie
                    ' is the only parameter bound.
                    Using cmdValida As New SqlCommand("SELECT COUNT(*) AS Registros FROM RPS AS RP " &
                                                      "INNER JOIN NotasFiscaisSaída AS NFS ON RP.NumeroRPS=NFS.NÚMERONOTA AND NFS.Série=RP.SerieRPS AND " & WhereValidaValorBase &
                                                      "WHERE RP.RPSProducao='" & Funcoes.dadosConfigurador.AmbienteProducao.ToString() & "' AND " & restringirPeriodo, strConn1)
                        ' CommandTimeout is in seconds, so 10000 lets the count run for almost
                        ' three hours.
                        cmdValida.CommandTimeout = 10000
                        cmdValida.Parameters.AddWithValue("@Serie", serieFiltro)
                        registros = CInt(NZ(cmdValida.ExecuteScalar(), 0))
                    End Using

                    ' The clause is injected by replacing the literal "ORDER BY NumeroNota" that
                    ' ends sqlP. If that ending text is changed in sqlP, the Replace finds nothing
                    ' and the exclusion no longer reaches the query. The subquery matches number,
                    ' series, company and environment against the outer note.
                    If registros > 0 Then sql = sql.Replace("ORDER BY NumeroNota", " AND NFS.NúmeroNota NOT IN (SELECT TOP 1 NUMERORPS FROM RPS WHERE NumeroRPS=NFS.NúmeroNota AND SerieRPS=NFS.Série AND RPS.CodEmpresa=" & vCODEMPRESA & " AND RPS.RPSProducao='" & Funcoes.dadosConfigurador.AmbienteProducao.ToString() & "') ORDER BY NUMERONOTA")
                End If


            End If

            ' The main query runs on strConn1 outside any transaction. @NumeroLoteComErro is added
            ' only in resend mode because only that query text names it, while @Serie is used by
            ' both texts.
            Using cmd As New SqlCommand
                cmd.CommandText = sql
                cmd.Connection = strConn1
                cmd.CommandTimeout = 10000
                cmd.Parameters.AddWithValue("@Serie", serieFiltro)

                If porLoteComErro Then
                    cmd.Parameters.AddWithValue("@NumeroLoteComErro", numeroLoteComErro)
                End If

                ' Every row is loaded into the DataTable up front. The loop below therefore walks
                ' an in-memory copy while it issues its own lookups, UPDATEs and inserts.
                Using dtbNotas As New DataTable
                    dtbNotas.Load(cmd.ExecuteReader())

                    ' Only when rows were found and this is a new batch: prepare the second
                    ' connection (strConn2) and begin a ReadUncommitted transaction kept in the
                    ' shared vTRANSACAO. The batch header, every RPS insert, the Governa AIDF
                    ' reservation and the resend cleanup all run in it. This method ends it only
                    ' on the problem and exception paths, through finalizarSqlTransaction, and not
                    ' on the success path.
                    If dtbNotas.Rows.Count > 0 AndAlso Not loteJaGerado Then
                        BancoDeDados.NovaConexao(BancoDeDados.DadosConfigIni.ObtemConexaoBancoMySettings(), 2)

                        vTRANSACAO = strConn2.BeginTransaction(IsolationLevel.ReadUncommitted)

                        ' The batch header row is inserted first so the RPS rows added later in
                        ' the same transaction can carry its CodEnvioLoteRPS and NumeroLote. Its
                        ' status starts as "Enviado", and the environment flag goes into
                        ' LoteProducao.
                        Using cmdEnvioLoteRPS As New SqlCommand
                            'Inserir o lote antes de começar
                            cmdEnvioLoteRPS.CommandText = "INSERT INTO EnviosLoteRps (NumeroLote, DataRecebimento, CodEmpresa, Status, LoteProducao, NomeUsuario, CodEnvioLoteRPS) " &
                            "VALUES (@NumeroLote, @DataRecebimento, @CodEmpresa, @Status, @Ambiente, @Usuario, @CodEnvioLoteRPS)"
                            cmdEnvioLoteRPS.Connection = strConn2
                            cmdEnvioLoteRPS.Transaction = vTRANSACAO
                            cmdEnvioLoteRPS.Parameters.AddWithValue("@NumeroLote", nLote)
                            cmdEnvioLoteRPS.Parameters.AddWithValue("@DataRecebimento", Date.Now)
                            cmdEnvioLoteRPS.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                            cmdEnvioLoteRPS.Parameters.AddWithValue("@Status", "Enviado")
                            cmdEnvioLoteRPS.Parameters.AddWithValue("@Ambiente", Funcoes.dadosConfigurador.AmbienteProducao)
                            cmdEnvioLoteRPS.Parameters.AddWithValue("@Usuario", vNOMEUsuario)
                            cmdEnvioLoteRPS.Parameters.AddWithValue("@CodEnvioLoteRPS", codEnvioLoteRps)
                            cmdEnvioLoteRPS.ExecuteNonQuery()
                        End Using
                    End If

                    'Carrega as propriedades os dados das notas
                    For Each nota In dtbNotas.Rows
                        ' One NotaDados per row. Text fields are trimmed, upper-cased and stripped
                        ' of accents and special characters as they are copied, and the
                        ' validations near the end of the loop read these cleaned values.
                        Dim notaLoteRps As New NotaDados

                        notaLoteRps.CodCliente = nota("Cliente")
                        notaLoteRps.ClienteRazao = removerCaracteresEspeciais(RemoveAcentos(nota("Nome").ToString.Trim.ToUpper))
                        notaLoteRps.ClienteFantasia = removerCaracteresEspeciais(RemoveAcentos(nota("Fantasia").ToString.Trim.ToUpper))
                        ' "ISENTO" is removed from the municipal registration. LimpaCaracteres is
                        ' applied to the main value, and the punctuated form is kept separately.
                        ' SIGCORP_ABRASF and ETHERIUMTECH send that punctuated form as the main
                        ' value.
                        notaLoteRps.ClienteInscricaoMunicipal = LimpaCaracteres(NZ(nota("InscMunicipal").ToString.Trim.ToUpper.Replace("ISENTO", ""), ""))
                        notaLoteRps.ClienteInscricaoMunicipalPontuado = NZ(nota("InscMunicipal").ToString.Trim.ToUpper.Replace("ISENTO", ""), "")
                        If (vPrestadora = Enumeradores.Prestadora.SIGCORP_ABRASF OrElse vPrestadora = Enumeradores.Prestadora.ETHERIUMTECH) Then
                            notaLoteRps.ClienteInscricaoMunicipal = notaLoteRps.ClienteInscricaoMunicipalPontuado
                        End If
                        notaLoteRps.ClienteInscricaoEstadual = LimpaCaracteres(NZ(nota("Inscrição").ToString.Trim, ""))
                        ' The note's TipoISS wins when it is filled, then the client's TpISS, then
                        ' the configured NaturezaOperacao. The RPS insert repeats this last
                        ' fallback when it binds @TipoIssNFSe.
                        notaLoteRps.ClienteNaturezaOperacao = If(Not String.IsNullOrWhiteSpace(NZ(nota("TipoISS").ToString.Trim, String.Empty)), nota("TipoISS").ToString.Trim(), nota("TpISS").ToString.Trim())
                        If String.IsNullOrWhiteSpace(notaLoteRps.ClienteNaturezaOperacao) Then notaLoteRps.ClienteNaturezaOperacao = dadosConfigurador.NaturezaOperacao
                        ' A NULL flag counts as False, because CBool would fail on DBNull.
                        notaLoteRps.SubstitutoTributario = If(nota("SubstitutoTributário") IsNot DBNull.Value, CBool(nota("SubstitutoTributário")), False)
                        ' The activity text is the Descreve of DadosEntidades entity 6, keyed by
                        ' the client's occupation code. It is cleaned of accents and special
                        ' characters and then lower-cased.
                        notaLoteRps.ClienteAtividade = RemoveAcentos(removerCaracteresEspeciais(CStr(NZ(pesquisa("Descreve", "DadosEntidades", "CodEntidade=6 And CodInterno=" & NZ(nota("ocupacao").ToString.Trim, "")), "")))).ToLower
                        notaLoteRps.ClienteEndereco = removerCaracteresEspeciais(RemoveAcentos(nota("EnderecoCli").ToString.Trim.ToUpper)).ToUpper
                        Dim numeroEnderecoTomador = removerCaracteresEspeciais(LimpaCaracteres(nota("NumCasa").ToString.Trim))

                        ' The street number goes through ObtemNumeroEnderecoTomador after
                        ' punctuation and special characters are stripped. The note-address number
                        ' below reuses the same routine.
                        notaLoteRps.ClienteEnderecoNumero = ObtemNumeroEnderecoTomador(numeroEnderecoTomador)

                        notaLoteRps.ClienteBairro = removerCaracteresEspeciais(RemoveAcentos(nota("BairroCli").ToString.Trim.ToUpper))
                        notaLoteRps.ClienteCEP = nota("CEPCli").ToString.Trim
                        notaLoteRps.ClienteCidade = RemoveAcentos(nota("CidadeCli").ToString.Trim.ToUpper)
                        notaLoteRps.ClienteEstado = nota("EstadoCli").ToString.Trim.ToUpper
                        notaLoteRps.ClienteComplementoEndereco = removerCaracteresEspeciais(RemoveAcentos(NZ(nota("ComplEndereço").ToString.Trim.ToUpper, "")))

                        ' Fone1 is preferred and Fone2 is used when Fone1 is empty. The length
                        ' test runs before LimpaCaracteres is applied further down, so punctuation
                        ' counts: "3333-4444" (9 characters) is dropped, while "(11)3333-4444" is
                        ' kept.
                        notaLoteRps.ClienteTelefone = If(NZ(nota("Fone1").ToString.Trim, "") = String.Empty, NZ(nota("Fone2").ToString.Trim, ""), NZ(nota("Fone1").ToString.Trim, ""))
                        notaLoteRps.ClienteTelefone2 = NZ(nota("Fone2").ToString.Trim, "")

                        If notaLoteRps.ClienteTelefone.Length < 10 Then
                            notaLoteRps.ClienteTelefone = ""
                        End If

                        ' Same rule for the fax: a value shorter than 10 characters before
                        ' cleaning is treated as missing.
                        notaLoteRps.ClienteFax = NZ(nota("Fax").ToString.Trim, "")

                        If notaLoteRps.ClienteFax.Length < 10 Then
                            notaLoteRps.ClienteFax = ""
                        End If

                        ' EmailNotaDigital is preferred, with the plain Email column when it is
                        ' blank. The text is then split on ';', and blank entries and exact
                        ' repeats are dropped. For example "a@x;;a@x;b@x" yields a@x and b@x.
                        ' Spaces and case count, so " a@x" and "a@x" are both kept.
                        Dim emailNotaDigital As String = nota("EmailNotaDigital").ToString()

                        If String.IsNullOrWhiteSpace(emailNotaDigital) Then
                            emailNotaDigital = nota("Email").ToString()
                        End If

                        Dim listEmailNotaDigital As New List(Of String)

                        For Each email In emailNotaDigital.Split(";"c)
                            If Not listEmailNotaDigital.Contains(email) AndAlso Not String.IsNullOrWhiteSpace(email) Then
                                listEmailNotaDigital.Add(email)
                            End If
                        Next

                        ' NaoEnviar clears the address. EnviarPrimeiroConfigurado takes the first
                        ' one and leaves the field unchanged when there is none.
                        ' EnviarTodosConfigurados joins all of them and trims the outer
                        ' separators, so a@x and b@x become "a@x;b@x". Any other setting leaves
                        ' the field untouched.
                        Select Case dadosConfigurador.FormaEnvioTagEmail
                            Case Enumeradores.FormaEnvioTagEmail.NaoEnviar
                                notaLoteRps.ClienteEmailNotaDigital = String.Empty
                            Case Enumeradores.FormaEnvioTagEmail.EnviarPrimeiroConfigurado
                                If listEmailNotaDigital.Count > 0 Then
                                    notaLoteRps.ClienteEmailNotaDigital = listEmailNotaDigital(0)
                                End If
                            Case Enumeradores.FormaEnvioTagEmail.EnviarTodosConfigurados
                                For Each email In listEmailNotaDigital
                                    notaLoteRps.ClienteEmailNotaDigital += $"{email};"
                                Next

                                notaLoteRps.ClienteEmailNotaDigital = notaLoteRps.ClienteEmailNotaDigital.Trim(" "c, ";"c)
                        End Select

                        ' For SIAPPA, a new RegistroBlocoSIAPPA is loaded with the company's
                        ' current block settings for every note. Its values are copied into the
                        ' note, and the same values are passed to VincularRegistroBlocoSIAPPANoRPS
                        ' after the RPS insert.
                        If vPrestadora = Enumeradores.Prestadora.SIAPPA Then
                            Dim registroBlocoSIAPPA As New RegistroBlocoSIAPPA()
                            registroBlocoSIAPPA.CarregarConfiguracoesSIAPPA_Emissao(vCODEMPRESA)

                            notaLoteRps.SIAPPA_bloco = registroBlocoSIAPPA.Bloco
                            notaLoteRps.SIAPPA_sequenciaRegistro = registroBlocoSIAPPA.SequenciaRegistro
                            notaLoteRps.SIAPPA_verificador = registroBlocoSIAPPA.CodigoValidacao
                            notaLoteRps.SIAPPA_numeroNfse = registroBlocoSIAPPA.NumeroNfse
                            notaLoteRps.SIAPPA_especie = registroBlocoSIAPPA.CodigoEspecie
                            notaLoteRps.SIAPPA_atividade = registroBlocoSIAPPA.AtividadeNfse
                            notaLoteRps.SIAPPA_anoApuracao = registroBlocoSIAPPA.AnoApuracao
                            notaLoteRps.SIAPPA_mesApuracao = registroBlocoSIAPPA.MesApuracao
                        End If

                        notaLoteRps.ClienteObservacoes = removerCaracteresEspeciais(RemoveAcentos(nota("ObservacoesCli").ToString.Trim)).ToUpper

                        ' The note's own address (EndereçoNF and the other NF columns) overrides
                        ' the client's. When EndereçoNF is empty, number, district, city, state,
                        ' CEP and complement all fall back to the client values, so the address
                        ' always comes as a whole from one source.
                        notaLoteRps.Endereco = removerCaracteresEspeciais(RemoveAcentos(nota("EndereçoNF").ToString.Trim)).ToUpper

                        Dim numeroEnderecoNota As String = If(String.IsNullOrWhiteSpace(notaLoteRps.Endereco),
                                                              notaLoteRps.ClienteEnderecoNumero,
                                                              removerCaracteresEspeciais(LimpaCaracteres(nota("NumCasaNF").ToString.Trim)))

                        ' The note number passes through ObtemNumeroEnderecoTomador in both cases,
                        ' whether it came from the client number or from NumCasaNF.
                        notaLoteRps.EnderecoNumero = ObtemNumeroEnderecoTomador(numeroEnderecoNota)

                        notaLoteRps.Bairro = removerCaracteresEspeciais(RemoveAcentos(If(notaLoteRps.Endereco = String.Empty, notaLoteRps.ClienteBairro, nota("BairroNF").ToString.Trim.ToUpper)))
                        notaLoteRps.Cidade = If(notaLoteRps.Endereco = String.Empty, notaLoteRps.ClienteCidade, nota("CidadeNF").ToString.Trim.ToUpper)
                        notaLoteRps.Estado = If(notaLoteRps.Endereco = String.Empty, notaLoteRps.ClienteEstado, nota("EstadoNF").ToString.Trim.ToUpper)
                        notaLoteRps.Cep = If(notaLoteRps.Endereco = String.Empty, notaLoteRps.ClienteCEP, nota("CEPNF").ToString.Trim)

                        notaLoteRps.ComplementoEndereco = If(String.IsNullOrWhiteSpace(notaLoteRps.Endereco), notaLoteRps.ClienteComplementoEndereco, removerCaracteresEspeciais(RemoveAcentos(nota("ComplementoNF").ToString.Trim)))

                        ' Operação selects how the item list is built further down. Text
                        ' containing "OS" takes the service-order items. "FatLote" or "FatAvulso"
                        ' takes the additional-services items. Any other note gets no item list
                        ' unless its unit is "425".
                        notaLoteRps.Operacao = nota("Operação").ToString.Trim
                        notaLoteRps.NumeroRps = nota("NúmeroNota").ToString.Trim
                        notaLoteRps.SerieRps = nota("Série").ToString.Trim
                        ' The sheet number (Planílha) is the key used later for receivables,
                        ' service orders, additional services, bonuses and duplicates of this
                        ' note.
                        notaLoteRps.Planilha = nota("Planílha").ToString.Trim

                        notaLoteRps.plaSubstituta = NZ(nota("PlaSubstituta"), "")
                        notaLoteRps.plaSubstituida = NZ(nota("PlaSubstituída"), "")

                        'verifica se possui planilha substituída
                        'carrega RPS a ser canceladoi
                        If Not String.IsNullOrWhiteSpace(notaLoteRps.plaSubstituida) Then

                            ' When the note replaces another sheet, the cancelled note (Status
                            ' 'C') of that sheet is read together with its RPS row. Only the first
                            ' row is used, and it fills the replaced RPS number and series, the
                            ' NFS-e number and its issue date. The command runs on strConn2 inside
                            ' vTRANSACAO.
                            Using cmdNm1 As New SqlCommand
                                cmdNm1.CommandText = "SELECT nfs.Empresa, 
                                                                             nfs.Planílha, 
                                                                             nfs.NúmeroNota, 
                                                                             nfs.Série, 
                                                                             r.CodEmpresa, 
                                                                             r.NumeroRps, 
                                                                             r.SerieRps, 
                                                                             r.NumeroNfse,
                                                                             r.DataEmissaoNFSe
                                                                      FROM NotasFiscaisSaída nfs 
                                                                      INNER JOIN  RPS r ON r.CodEmpresa = nfs.Empresa
                                                                                       AND r.NumeroRps  = nfs.NúmeroNota
                                                                                       AND r.SerieRps   = nfs.Série 
                                                                      WHERE nfs.Status   = 'C' 
                                                                        AND nfs.Planílha = @PlaSubstituida;"
                                cmdNm1.Connection = strConn2
                                cmdNm1.Transaction = vTRANSACAO
                                cmdNm1.Parameters.AddWithValue("@PlaSubstituida", notaLoteRps.plaSubstituida)

                                ' The reader is not in a Using block, so the Finally closes it.
                                ' Closing matters because the connection then runs further
                                ' commands.
                                Dim readerNmSub As SqlDataReader = Nothing

                                Try
                                    readerNmSub = cmdNm1.ExecuteReader()

                                    If readerNmSub.HasRows Then
                                        readerNmSub.Read()
                                        notaLoteRps.rpsSubstituido = readerNmSub("NúmeroNota").ToString
                                        notaLoteRps.rpsSerieSubstituido = readerNmSub("Série").ToString
                                        notaLoteRps.nfseSubstituida = readerNmSub("NumeroNfse").ToString
                                        ' The time part is fixed at 00:00:00. A NULL date becomes
                                        ' DateTime.MinValue, which is sent as
                                        ' "0001-01-01T00:00:00".
                                        notaLoteRps.nfseSubstituidaDataEmissao = CDate(NZ(readerNmSub("DataEmissaoNFSe"), Date.MinValue)).ToString("yyyy-MM-ddT00:00:00")
                                    End If

                                Finally
                                    If readerNmSub IsNot Nothing Then readerNmSub.Close()
                                End Try
                            End Using

                        End If


                        ' "A" maps to "1" and every other status, cancelled included, maps to "2".
                        ' Later checks compare against these strings, and the RPS insert maps them
                        ' back to "A" and "C".
                        notaLoteRps.Status = If(nota("Status").ToString.Trim = "A", "1", "2")

                        'Com UtilizarDataEmissaoRpsAtual vai a data e hora atuais em vez da data da nota: o cancelamento é recusado
                        'quando a data é menor que a da prestação, o que acontece com uma nota enviada com atraso.
                        notaLoteRps.DataEmissao = If(Not dadosConfigurador.UtilizarDataEmissaoRpsAtual,
                                          Format(NZ(nota("DataEmissão"), Date.MinValue), "yyyy-MM-dd") & "T00:00:00",
                                          Date.Now.ToString("yyyy-MM-ddTHH:mm:ss"))


                        ' A NULL movement date becomes "0001-01-01T00:00:00", since MinValue is
                        ' formatted like any other date.
                        notaLoteRps.DataMovimento = Format(NZ(nota("DataMovimento"), Date.MinValue), "yyyy-MM-dd") & "T00:00:00"

                        ' The document is tagged by its length after LimpaCaracteres. Exactly 11
                        ' characters gives "Cpf" plus the digits, anything else "Cnpj" plus the
                        ' digits: "12345678901" becomes "Cpf12345678901". The validation below
                        ' strips the tag again and requires 14 digits for a CNPJ, so a 13-digit
                        ' value or an empty document is reported there.
                        notaLoteRps.CnpjCpf = If(LimpaCaracteres(nota("CGCCPFcli").ToString.Trim).Length = 11, "Cpf" & LimpaCaracteres(nota("CGCCPFcli").ToString.Trim), "Cnpj" & LimpaCaracteres(nota("CGCCPFcli").ToString.Trim))
                        notaLoteRps.ClienteGeraCreditoICMS = NZ(nota("GeraCredito").ToString(), "False").ToString()

                        ' With AdicionaAcrescimoFinanceiroBaseISS the service value is the ISS
                        ' base, otherwise the note total ValorNF. It is formatted to two decimals
                        ' and passed through TrocaVirgula before invariant parsing, so it is
                        ' rounded to cents here: 150.456 becomes 150.46.
                        If dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS Then
                            notaLoteRps.ValorServicos = Convert.ToDouble(TrocaVirgula(Format(NZ(nota("BaseIss"), 0), "0.00")), CultureInfo.InvariantCulture)
                        Else
                            notaLoteRps.ValorServicos = Convert.ToDouble(TrocaVirgula(Format(NZ(nota("ValorNF"), 0), "0.00")), CultureInfo.InvariantCulture)
                        End If

                        ' Starts as the service value. For DSF and DSF_NEW with SeparaServicos,
                        ' the service-order branch resets it to 0 and rebuilds it as the sum of
                        ' the rounded item totals.
                        notaLoteRps.ValorServicosDSF = notaLoteRps.ValorServicos.ToString(CultureInfoBr)

                        notaLoteRps.ValorPIS = Convert.ToDouble(NZ(nota("VPIS"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.ValorCOFINS = Convert.ToDouble(NZ(nota("VCOFINS"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.ValorINSS = Convert.ToDouble(NZ(nota("VINSS"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.ValorIR = Convert.ToDouble(NZ(nota("VIRPF"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.ValorCSLL = Convert.ToDouble(NZ(nota("VCSLL"), 0), CultureInfo.InvariantCulture)

                        notaLoteRps.VISS = NZ(nota("VISS"), 0)

                        ' VISS keeps the raw ISS value. Its comma is replaced by a dot before
                        ' invariant parsing, so "12,50" reads as 12.5.
                        notaLoteRps.ValorISS = Convert.ToDouble(notaLoteRps.VISS.Replace(",", "."), CultureInfo.InvariantCulture)
                        notaLoteRps.VISS = NZ(nota("VISS"), 0)
                        ' The D* flags mark which retained taxes are deducted. They drive
                        ' ValorLiquido, ValorDescontosImpostos and ValorTotalRetencoes below.
                        ' Convert.ToBoolean throws on a NULL flag, and the outer catch turns that
                        ' into an empty result.
                        notaLoteRps.DeduzISS = Convert.ToBoolean(nota("DISS"), CultureInfo.InvariantCulture)
                        notaLoteRps.DeduzPIS = Convert.ToBoolean(nota("DPIS"), CultureInfo.InvariantCulture)
                        notaLoteRps.DeduzCOFINS = Convert.ToBoolean(nota("DCOFINS"), CultureInfo.InvariantCulture)
                        notaLoteRps.DeduzCSLL = Convert.ToBoolean(nota("DCSLL"), CultureInfo.InvariantCulture)
                        notaLoteRps.DeduzINSS = Convert.ToBoolean(nota("DINSS"), CultureInfo.InvariantCulture)
                        notaLoteRps.DeduzIR = Convert.ToBoolean(nota("DIRPF"), CultureInfo.InvariantCulture)

                        notaLoteRps.BaseCalculo = Convert.ToDouble(NZ(nota("BaseCálculo"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.BaseISS = Convert.ToDouble(NZ(nota("BaseISS"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.BaseINSS = Convert.ToDouble(NZ(nota("BINSS"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.BasePIS = Convert.ToDouble(NZ(nota("BPIS"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.BaseCOFINS = Convert.ToDouble(NZ(nota("BCOFINS"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.BaseCSLL = Convert.ToDouble(NZ(nota("BCSLL"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.BaseIR = Convert.ToDouble(NZ(nota("BIRPF"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.TotalAcrescimo = Convert.ToDouble(NZ(nota("TotalAcrescimo"), 0), CultureInfo.InvariantCulture)


                        ' Rates are stored as percentages and kept here as fractions, so ISS 5
                        ' becomes 0.05. An ISS rate of exactly 0 is flagged during validation
                        ' unless AliquotaISSZerada is set.
                        notaLoteRps.AliquotaISS = Convert.ToDouble(CDec(NZ(nota("ISS"), 0) / 100), CultureInfo.InvariantCulture)
                        notaLoteRps.AliquotaPIS = Convert.ToDouble(CDec(NZ(nota("PIS"), 0) / 100), CultureInfo.InvariantCulture)
                        notaLoteRps.AliquotaCOFINS = Convert.ToDouble(CDec(NZ(nota("COFINS"), 0) / 100), CultureInfo.InvariantCulture)
                        notaLoteRps.AliquotaCSLL = Convert.ToDouble(CDec(NZ(nota("CSLL"), 0) / 100), CultureInfo.InvariantCulture)
                        notaLoteRps.AliquotaINSS = Convert.ToDouble(CDec(NZ(nota("INSS"), 0) / 100), CultureInfo.InvariantCulture)
                        notaLoteRps.AliquotaIRRF = Convert.ToDouble(CDec(NZ(nota("IRPF"), 0) / 100), CultureInfo.InvariantCulture)
                        notaLoteRps.CFOP = nota("CFOP").ToString.Trim
                        ' FormaPgto is the note's payment code. FormaPagto is the description from
                        ' the LEFT JOIN on FormasPagto, so it is empty when no payment form
                        ' matches.
                        notaLoteRps.FormaPgto = NZ(nota("FormaPgto").ToString, String.Empty).ToString.Trim
                        notaLoteRps.FormaPgtoDescricao = NZ(nota("FormaPagto").ToString, String.Empty).ToString
                        notaLoteRps.CodigoCEI = nota("CodigoCEI").ToString.Trim
                        ' The service item starts from the note. SOFTPLAN falls back to the
                        ' client's item first. Then any note whose operation does not contain "OS"
                        ' falls back to the configured default. OS notes may stay empty here,
                        ' because the service-order branch can take the item from the first
                        ' charged order item.
                        notaLoteRps.ItemListaServico = NZ(Trim(nota("CodTipoServiço").ToString), String.Empty)

                        'Para SOFTPLAN usamos o ITEM LISTA SERVICO do cliente
                        If vPrestadora = Enumeradores.Prestadora.SOFTPLAN Then
                            notaLoteRps.ItemListaServico = If(String.IsNullOrWhiteSpace(notaLoteRps.ItemListaServico), NZ(Trim(nota("CodTipoServiçoCliente").ToString), String.Empty), notaLoteRps.ItemListaServico)
                        End If

                        notaLoteRps.ItemListaServico = If(String.IsNullOrWhiteSpace(notaLoteRps.ItemListaServico) AndAlso Not notaLoteRps.Operacao.Contains("OS"), dadosConfigurador.ItemListaServico, notaLoteRps.ItemListaServico)
                        ' The item's description is looked up in TipoServiços by code, and stays
                        ' empty when the item is empty or unknown.
                        notaLoteRps.DescricaoCodServico = NZ(pesquisa("Descrição", "TipoServiços", "Código='" & notaLoteRps.ItemListaServico & "'"), "")
                        notaLoteRps.BaseOutrasRetencoes = Convert.ToDouble(NZ(nota("BOUTROS"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.ValorOutrasRetencoes = Convert.ToDouble(NZ(nota("VOUTROS"), 0), CultureInfo.InvariantCulture)
                        notaLoteRps.AliquotaOutrasRetencoes = Convert.ToDouble(CDec(NZ(nota("OUTROS"), 0)) / 100, CultureInfo.InvariantCulture)

                        'em castro o valor líquido é calculado assim, sem a base, pois a nota vem com base negativa
                        notaLoteRps.ValorLiquido = Convert.ToDouble(TrocaVirgula(Format(notaLoteRps.BaseISS - (Val(If(notaLoteRps.DeduzPIS, notaLoteRps.ValorPIS, 0)) +
                                                           Val(If(notaLoteRps.DeduzCOFINS, notaLoteRps.ValorCOFINS, 0)) +
                                                           Val(If(notaLoteRps.DeduzINSS, notaLoteRps.ValorINSS, 0)) +
                                                           Val(If(notaLoteRps.DeduzIR, notaLoteRps.ValorIR, 0)) +
                                                           Val(If(notaLoteRps.DeduzCSLL, notaLoteRps.ValorCSLL, 0)) +
                                                           Val(If(notaLoteRps.DeduzISS, notaLoteRps.ValorISS, 0)) +
                                                           notaLoteRps.ValorOutrasRetencoes), "0.00")), CultureInfo.InvariantCulture)


                        ' Both locals default to NaoSeAplica and are replaced, together with the
                        ' municipal, CNAE and NBS codes, by the first tax code registered for the
                        ' company and service item, when there is one.
                        notaLoteRps.LocalTributacaoServico = Enumeradores.TipoLocalTributacaoServico.NaoSeAplica
                        notaLoteRps.LocalPrestacaoServico = Enumeradores.TipoLocalPrestacaoServico.NaoSeAplica

                        Dim codigoTributacao = CodigosTributacaoNFSe.ListarCodigosTributacao(codEmpresa, notaLoteRps.ItemListaServico).FirstOrDefault()

                        If codigoTributacao IsNot Nothing Then
                            notaLoteRps.CodigoTributacaoMunicipio = codigoTributacao.CodigoTributacaoMunicipio
                            notaLoteRps.CodigoCnae = codigoTributacao.Cnae
                            notaLoteRps.CodigoNomencBrasServicos = codigoTributacao.Nbs
                            notaLoteRps.LocalTributacaoServico = codigoTributacao.LocalTributacaoServico
                            notaLoteRps.LocalPrestacaoServico = codigoTributacao.LocalPrestacaoServico
                            notaLoteRps.ItemListaServicoPersonalizado = codigoTributacao.ItemListaServicoPersonalizado
                            notaLoteRps.CodigoTributacaoMunicipioPadraoNacional = codigoTributacao.CodigoTributacaoMunicipioPadraoNacional
                            notaLoteRps.EnviaCodigoObra = codigoTributacao.EnviaCodigoObra

                        End If
                        ' Read from DadosEntidades entity 160 for the company's unit, with False
                        ' as the fallback when nothing is found.
                        notaLoteRps.SeparaRecibo = NZ(pesquisa("Codigo", "DadosEntidades", "CodEntidade=160 AND Unidade=" & dadosEmpresa.Unidade).ToString.Trim, False) 'alterado o campo de Que = 160 para CodEntidade = 160

                        notaLoteRps.Locacao = NZ(nota("Locação"), 0)

                        ' Same deduction sum as in the net value but without the other retentions.
                        ' With PIS 6.50 and ISS 50 deducted it is 56.50.
                        notaLoteRps.ValorDescontosImpostos = If(notaLoteRps.DeduzPIS, notaLoteRps.ValorPIS, 0) +
                        If(notaLoteRps.DeduzCOFINS, notaLoteRps.ValorCOFINS, 0) +
                        If(notaLoteRps.DeduzINSS, notaLoteRps.ValorINSS, 0) +
                        If(notaLoteRps.DeduzIR, notaLoteRps.ValorIR, 0) +
                        If(notaLoteRps.DeduzCSLL, notaLoteRps.ValorCSLL, 0) +
                        If(notaLoteRps.DeduzISS, notaLoteRps.ValorISS, 0)

                        ' The earliest due date of the sheet is taken from ContasReceber, then
                        ' from ContasReceberAgrupadas, and shown as dd/MM/yyyy. It stays empty
                        ' when neither table has one.
                        notaLoteRps.DataVencimento = dMin("Vencimento", "ContasReceber", "Planílha=" & notaLoteRps.Planilha)
                        If String.IsNullOrWhiteSpace(notaLoteRps.DataVencimento) Then notaLoteRps.DataVencimento = dMin("Vencimento", "ContasReceberAgrupadas", "Planílha=" & notaLoteRps.Planilha)
                        If Not String.IsNullOrWhiteSpace(notaLoteRps.DataVencimento) Then notaLoteRps.DataVencimento = Format(CDate(notaLoteRps.DataVencimento), "dd/MM/yyyy")

                        ' Sum of the deducted PIS, COFINS, CSLL, INSS and IR. Unlike
                        ' ValorDescontosImpostos it never includes ISS. PIS 6.50 and IR 15
                        ' deducted give 21.50.
                        If notaLoteRps.DeduzPIS Then
                            notaLoteRps.ValorTotalRetencoes = notaLoteRps.ValorPIS
                        Else
                            notaLoteRps.ValorTotalRetencoes = 0D
                        End If

                        If notaLoteRps.DeduzCOFINS Then
                            notaLoteRps.ValorTotalRetencoes += notaLoteRps.ValorCOFINS
                        End If

                        If notaLoteRps.DeduzCSLL Then
                            notaLoteRps.ValorTotalRetencoes += notaLoteRps.ValorCSLL
                        End If

                        If notaLoteRps.DeduzINSS Then
                            notaLoteRps.ValorTotalRetencoes += notaLoteRps.ValorINSS
                        End If

                        If notaLoteRps.DeduzIR Then
                            notaLoteRps.ValorTotalRetencoes += notaLoteRps.ValorIR
                        End If

                        notaLoteRps.ValorDesconto = Convert.ToDouble(NZ(nota("ValorDesconto"), 0), CultureInfo.InvariantCulture)
                        ' Gross value adds the discount back to the service value: 900 of service
                        ' with 100 of discount gives 1000.
                        notaLoteRps.ValorBruto = notaLoteRps.ValorServicos + notaLoteRps.ValorDesconto

                        If dadosConfigurador.QuebrarLinhasDiscriminacaoServicos Then
                            notaLoteRps.DiscriminacaoServico = RemoveAcentos(
                                                                removerCaracteresEspeciais(nota("TXT1").ToString.Trim & vbNewLine & nota("TXT2").ToString.Trim & vbNewLine & nota("TXT3").ToString.Trim & vbNewLine & nota("TXT4").ToString.Trim & vbNewLine & nota("TXT5").ToString.Trim & vbNewLine & nota("TXT6").ToString.Trim & vbNewLine & nota("TXT7").ToString.Trim & vbNewLine & nota("TXT8").ToString.Trim & vbNewLine & nota("TXT9").ToString.Trim & vbNewLine & nota("TXT10").ToString.Trim)).ToUpper
                        Else
                            notaLoteRps.DiscriminacaoServico = RemoveAcentos(
                                                                removerCaracteresEspeciais(nota("TXT1").ToString.Trim & " " & nota("TXT2").ToString.Trim & " " & nota("TXT3").ToString.Trim & " " & nota("TXT4").ToString.Trim & " " & nota("TXT5").ToString.Trim & " " & nota("TXT6").ToString.Trim & " " & nota("TXT7").ToString.Trim & " " & nota("TXT8").ToString.Trim & " " & nota("TXT9").ToString.Trim & " " & nota("TXT10").ToString.Trim)).ToUpper
                        End If

                        ' The company's unit is looked up again for every note. It is compared
                        ' with a fixed set of six unit codes both here and in the
                        ' additional-services branch.
                        Dim unidadeEmpresa As String = pesquisa("Unidade", "Empresas", "CodEmpresa=" & vCODEMPRESA).ToString


                        ' For those units with SeparaServicosAgrupados, and outside FatAvulso and
                        ' OS operations, the lines are only trimmed and upper-cased, while the
                        ' other branch also strips accents and special characters. Both branches
                        ' always produce exactly ten entries, because the description building
                        ' below indexes 0 to 9.
                        If dadosConfigurador.SeparaServicosAgrupados AndAlso Not notaLoteRps.Operacao.Contains("FatAvulso") AndAlso Not notaLoteRps.Operacao.Contains("OS") AndAlso
                            (unidadeEmpresa = "1149" Or unidadeEmpresa = "1259" Or unidadeEmpresa = "1328" Or unidadeEmpresa = "1356" Or unidadeEmpresa = "1407" Or unidadeEmpresa = "1533") Then
                            notaLoteRps.ListaServicos = New List(Of String)
                            notaLoteRps.ListaServicos.Add(nota("TXT1").ToString.Trim.ToUpper)
                            notaLoteRps.ListaServicos.Add(nota("TXT2").ToString.Trim.ToUpper)
                            notaLoteRps.ListaServicos.Add(nota("TXT3").ToString.Trim.ToUpper)
                            notaLoteRps.ListaServicos.Add(nota("TXT4").ToString.Trim.ToUpper)
                            notaLoteRps.ListaServicos.Add(nota("TXT5").ToString.Trim.ToUpper)
                            notaLoteRps.ListaServicos.Add(nota("TXT6").ToString.Trim.ToUpper)
                            notaLoteRps.ListaServicos.Add(nota("TXT7").ToString.Trim.ToUpper)
                            notaLoteRps.ListaServicos.Add(nota("TXT8").ToString.Trim.ToUpper)
                            notaLoteRps.ListaServicos.Add(nota("TXT9").ToString.Trim.ToUpper)
                            notaLoteRps.ListaServicos.Add(nota("TXT10").ToString.Trim.ToUpper)
                        Else
                            notaLoteRps.ListaServicos = New List(Of String)
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT1").ToString.Trim.ToUpper)))
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT2").ToString.Trim.ToUpper)))
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT3").ToString.Trim.ToUpper)))
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT4").ToString.Trim.ToUpper)))
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT5").ToString.Trim.ToUpper)))
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT6").ToString.Trim.ToUpper)))
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT7").ToString.Trim.ToUpper)))
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT8").ToString.Trim.ToUpper)))
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT9").ToString.Trim.ToUpper)))
                            notaLoteRps.ListaServicos.Add(RemoveAcentos(removerCaracteresEspeciais(nota("TXT10").ToString.Trim.ToUpper)))
                        End If


                        ' Five note observation lines are cleaned and upper-cased.
                        ' ListaObservacoesServicos below holds the same five lines without
                        ' upper-casing.
                        notaLoteRps.ListaObservacoesNota = New List(Of String)
                        notaLoteRps.ListaObservacoesNota.Add(RemoveAcentos(removerCaracteresEspeciais(nota("Observ1").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaObservacoesNota.Add(RemoveAcentos(removerCaracteresEspeciais(nota("Observ2").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaObservacoesNota.Add(RemoveAcentos(removerCaracteresEspeciais(nota("Observ3").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaObservacoesNota.Add(RemoveAcentos(removerCaracteresEspeciais(nota("Observ4").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaObservacoesNota.Add(RemoveAcentos(removerCaracteresEspeciais(nota("Observ5").ToString.Trim.ToUpper)))

                        notaLoteRps.ListaTextoPersonalizado = New List(Of String)
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT1").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT2").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT3").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT4").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT5").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT6").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT7").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT8").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT9").ToString.Trim.ToUpper)))
                        notaLoteRps.ListaTextoPersonalizado.Add(RemoveAcentos(removerCaracteresEspeciais(nota("PTXT10").ToString.Trim.ToUpper)))

                        notaLoteRps.UsaTextoPersonalizado = NZ(nota("NotaPersonalizada"), False)

                        ' The five observations are joined with spaces first and then cleaned and
                        ' upper-cased as one string.
                        notaLoteRps.ObservacoesServico = nota("Observ1").ToString.Trim & " " & nota("Observ2").ToString.Trim & " " & nota("Observ3").ToString.Trim & " " & nota("Observ4").ToString.Trim & " " & nota("Observ5").ToString.Trim
                        notaLoteRps.ObservacoesServico = RemoveAcentos(removerCaracteresEspeciais(notaLoteRps.ObservacoesServico)).Trim.ToUpper

                        notaLoteRps.ListaObservacoesServicos = New List(Of String)
                        notaLoteRps.ListaObservacoesServicos.Add(removerCaracteresEspeciais(RemoveAcentos(nota("Observ1").ToString.Trim)))
                        notaLoteRps.ListaObservacoesServicos.Add(removerCaracteresEspeciais(RemoveAcentos(nota("Observ2").ToString.Trim)))
                        notaLoteRps.ListaObservacoesServicos.Add(removerCaracteresEspeciais(RemoveAcentos(nota("Observ3").ToString.Trim)))
                        notaLoteRps.ListaObservacoesServicos.Add(removerCaracteresEspeciais(RemoveAcentos(nota("Observ4").ToString.Trim)))
                        notaLoteRps.ListaObservacoesServicos.Add(removerCaracteresEspeciais(RemoveAcentos(nota("Observ5").ToString.Trim)))

                        ' The two billing notes are joined with a space, so two empty values still
                        ' give a single space.
                        notaLoteRps.ObsNotaFaturamento = removerCaracteresEspeciais(RemoveAcentos(NZ(nota("ObsNotaFaturamento1"), "").ToString.Trim)) & " " & removerCaracteresEspeciais(RemoveAcentos(NZ(nota("ObsNotaFaturamento2"), "").ToString.Trim))
                        notaLoteRps.Planilha = nota("Planílha")
                        notaLoteRps.MotivoCancelamento = nota("MotivoCancelamento").ToString.Trim.ToUpper

                        ' Service-order notes of any unit other than "425" take their items from
                        ' the charged lines of OSServiços. Notes whose operation contains
                        ' "FatLote" or "FatAvulso", and every note of unit "425", take the
                        ' additional-services branch below. Any other note gets neither item list.
                        If notaLoteRps.Operacao.Contains("OS") And dadosEmpresa.Unidade <> "425" 'unidade de Maricá
                            ' Under UtilizaBuscaNumeroOS, entity 131 for the unit decides how
                            ' NumeroOS is found. "0" reads OSs.Ordem by note number, series and
                            ' sheet, and "-1" calls BuscaNumeroOs. Any other value, or any
                            ' exception in these lookups, leaves NumeroOS as it was.
                            If UtilizaBuscaNumeroOS() Then
                                Try
                                    Dim utilizarBuscaNumeroOS As String = NZ(pesquisa("Codigo", "DadosEntidades", $"CodEntidade = 131 And Unidade = {dadosEmpresa.Unidade}"), "").ToString.Trim()
                                    If utilizarBuscaNumeroOS = "0" Then
                                        'Não obtém o número da ordem de serviço de forma automática
                                        notaLoteRps.NumeroOS = NZ(pesquisa("Ordem", "OSs", "NFServiços=" & CStr(Val(notaLoteRps.NumeroRps)) & " AND SérieServiços='" & notaLoteRps.SerieRps & "' AND PlaService=" & Val(notaLoteRps.Planilha)), 0)
                                    ElseIf utilizarBuscaNumeroOS = "-1" Then
                                        'Busca o número da ordem de serviço utilizando o número da nota fiscal de serviços
                                        notaLoteRps.NumeroOS = BuscaNumeroOs(notaLoteRps.NumeroRps, notaLoteRps.SerieRps)
                                    End If
                                Catch
                                End Try
                            End If

                            ' ART and work code come from the order matching note number, series,
                            ' company and the NumeroOS found above. With no NumeroOS, Val gives 0
                            ' and the filter uses Ordem=0.
                            notaLoteRps.Art = NZ(pesquisa("ART", "OSs", String.Format("NFServiços={0} AND SérieServiços='{1}' AND Empresa={2} AND Ordem={3}", Val(notaLoteRps.NumeroRps), notaLoteRps.SerieRps, Val(vCODEMPRESA), Val(notaLoteRps.NumeroOS))), String.Empty)
                            notaLoteRps.CodigoObra = NZ(pesquisa("CodigoObra", "OSs", String.Format("NFServiços={0} AND SérieServiços='{1}' AND Empresa={2} AND Ordem={3}", Val(notaLoteRps.NumeroRps), notaLoteRps.SerieRps, Val(vCODEMPRESA), Val(notaLoteRps.NumeroOS))), String.Empty)

                            ' For DSF and DSF_NEW with SeparaServicos, the DSF service value is
                            ' rebuilt below from the item totals, so it starts from zero here.
                            If (vPrestadora = Enumeradores.Prestadora.DSF Or vPrestadora = Enumeradores.Prestadora.DSF_NEW) And dadosConfigurador.SeparaServicos Then
                                notaLoteRps.ValorServicosDSF = 0
                            End If

                            ' The order's sheet is searched by note number, series and company.
                            ' When that gives 0, it is searched by note number, series and a
                            ' PlaService equal to the note's sheet. Only lines with CobraCliente=1
                            ' are then read from that sheet.
                            Dim planilhaOS As Integer = NZ(pesquisa("Planílha", "OSs", "NFServiços=" & CStr(Val(notaLoteRps.NumeroRps)) & " AND SérieServiços='" & notaLoteRps.SerieRps & "' AND Empresa=" & (Val(vCODEMPRESA))), 0)
                            If planilhaOS = 0 Then planilhaOS = NZ(pesquisa("Planílha", "OSs", "NFServiços=" & CStr(Val(notaLoteRps.NumeroRps)) & " AND SérieServiços='" & notaLoteRps.SerieRps & "' AND PlaService=" & Val(notaLoteRps.Planilha)), 0)

                            Dim itensOS As DataRowCollection = Funcoes.retornarResultadoSELECT("SELECT CodServiço, Descrição, Quantidade, Unitário, Total, TotalBruto FROM OSServiços WHERE Planílha=" & planilhaOS & " AND CobraCliente=1")

                            notaLoteRps.ListaItensOS = New List(Of ItemOS)

                            'recuperando tipo de serviço Os Serviço olhando para o primeiro item da OS
                            If String.IsNullOrWhiteSpace(notaLoteRps.ItemListaServico) Then

                                ' When the service item is still empty, the first charged order
                                ' line decides it. Its service's CodTipoServiço is used, or the
                                ' configured default when that is empty, and the tax codes are
                                ' read again for that item. Local tributação, local prestação and
                                ' EnviaCodigoObra keep their earlier values in this path.
                                Dim drOsServico As DataRow = Nothing

                                If itensOS.Count > 0 Then

                                    drOsServico = itensOS(0)

                                    Dim itemListaServico As String = pesquisa("CodTipoServiço", "Serviços", "CodServiço=" & drOsServico("CodServiço")).ToString

                                    If String.IsNullOrWhiteSpace(itemListaServico) Then
                                        itemListaServico = dadosConfigurador.ItemListaServico
                                    End If

                                    notaLoteRps.ItemListaServico = itemListaServico

                                    Dim codigoTributacaoOS = CodigosTributacaoNFSe.ListarCodigosTributacao(codEmpresa, notaLoteRps.ItemListaServico).FirstOrDefault()

                                    If codigoTributacaoOS IsNot Nothing Then
                                        notaLoteRps.CodigoTributacaoMunicipio = codigoTributacaoOS.CodigoTributacaoMunicipio
                                        notaLoteRps.CodigoCnae = codigoTributacaoOS.Cnae
                                        notaLoteRps.CodigoNomencBrasServicos = codigoTributacaoOS.Nbs
                                        notaLoteRps.ItemListaServicoPersonalizado = codigoTributacaoOS.ItemListaServicoPersonalizado
                                        notaLoteRps.CodigoTributacaoMunicipioPadraoNacional = codigoTributacaoOS.CodigoTributacaoMunicipioPadraoNacional
                                    End If
                                End If

                            End If

                            ' For DSF and DSF_NEW with SeparaServicos, each total is rounded to
                            ' cents and added to ValorServicosDSF, so lines of 100.004 and 50.5
                            ' give 150.50. Otherwise the raw decimals are kept. A line is listed
                            ' only when ValidaItem returns False for its total, while the DSF sum
                            ' includes every line.
                            For Each row As DataRow In itensOS
                                Dim item As New ItemOS

                                item.Descricao = RemoveAcentos(row("Descrição").ToString().Trim().ToUpper())
                                item.Quantidade = CDec(row("Quantidade"))

                                If vPrestadora = Enumeradores.Prestadora.DSF OrElse vPrestadora = Enumeradores.Prestadora.DSF_NEW Then
                                    If dadosConfigurador.SeparaServicos Then
                                        item.ValorUnitario = Format(row("Unitário"), "0.00")
                                        item.ValorTotal = Math.Round(CDbl(row("Total")), 2)
                                        item.ValorBruto = CDec(row("TotalBruto"))
                                        notaLoteRps.ValorServicosDSF += CDbl(item.ValorTotal)
                                    Else
                                        item.ValorUnitario = CDec(row("Unitário"))
                                        item.ValorTotal = CDec(row("Total"))
                                        item.ValorBruto = CDec(row("TotalBruto"))
                                    End If
                                Else
                                    item.ValorUnitario = CDec(row("Unitário"))
                                    item.ValorTotal = CDec(row("Total"))
                                    item.ValorBruto = CDec(row("TotalBruto"))
                                End If

                                If Not ValidaItem(item.ValorTotal) Then
                                    notaLoteRps.ValorServicosDSF = Math.Round(notaLoteRps.ValorServicosDSF, 2)
                                    notaLoteRps.ListaItensOS.Add(item)
                                End If
                            Next

                        ElseIf (notaLoteRps.Operacao.Contains("FatLote") Or notaLoteRps.Operacao.Contains("FatAvulso") Or dadosEmpresa.Unidade = "425") Then

                            ' Starts at 0 and is set only for SOFTPLAN, to the sum of
                            ' ClientesBonificações.ValorDespesa tied to this sheet. A positive
                            ' value triggers the proportional adjustment of the additional items
                            ' further down.
                            Dim ValorDespesasRecebakvosDoClienteOutraPlanilha As Decimal = 0

                            ' When the tax code asks for the work code, ART and work code come
                            ' from the client record instead of a service order.
                            If notaLoteRps.EnviaCodigoObra Then
                                notaLoteRps.Art = NZ(pesquisa("NumART", "Clientes", String.Format("CodCLiente={0}", Val(notaLoteRps.CodCliente))), String.Empty)
                                notaLoteRps.CodigoObra = NZ(pesquisa("CodObra", "Clientes", String.Format("CodCLiente={0}", Val(notaLoteRps.CodCliente))), String.Empty)
                            End If

                            ' This is the value left for the main line after the sheet's
                            ' additional services. DSF starts from ValorServicosDSF and the other
                            ' providers start from ValorServicos. SOFTPLAN also adds the bonus
                            ' expenses and rounds to cents: 500 of service, 120 of additional
                            ' services and 30 of expenses give 410.
                            If vPrestadora = Enumeradores.Prestadora.DSF OrElse vPrestadora = Enumeradores.Prestadora.DSF_NEW Then
                                notaLoteRps.ValorMonitoramentoMenosServicosAdicionais = notaLoteRps.ValorServicosDSF - CalcularValorServicosAdicionais(notaLoteRps.Planilha)
                            ElseIf vPrestadora = Enumeradores.Prestadora.SOFTPLAN Then
                                ValorDespesasRecebakvosDoClienteOutraPlanilha = NZ(dSum("ValorDespesa", "ClientesBonificações", $"PlanílhaNota = {notaLoteRps.Planilha}"), 0D)
                                notaLoteRps.ValorMonitoramentoMenosServicosAdicionais = Math.Round(notaLoteRps.ValorServicos - CalcularValorServicosAdicionais(notaLoteRps.Planilha) + ValorDespesasRecebakvosDoClienteOutraPlanilha, 2)
                            Else
                                notaLoteRps.ValorMonitoramentoMenosServicosAdicionais = notaLoteRps.ValorServicos - CalcularValorServicosAdicionais(notaLoteRps.Planilha)
                            End If

                            Dim itemServicosAdicionais As New ItemServicosAdicionais()

                            notaLoteRps.ListaItensServicosAdicionais = New List(Of ItemServicosAdicionais)

                            Dim servicosAdicionais As DataRowCollection = Nothing

                            ' A remainder of zero or more gives the item list: an optional main
                            ' line plus one item per additional service. A negative remainder,
                            ' meaning the additional services exceed the note value, goes to the
                            ' Else, and the whole note becomes one item with its full value.
                            If notaLoteRps.ValorMonitoramentoMenosServicosAdicionais >= 0 Then

                                ' For the grouped units, each non-empty line is followed by "', '"
                                ' and each empty one by a space. Lines A and B followed by eight
                                ' empty ones give "A', 'B', '" plus eight spaces.
                                ' ObterServicosAdicionaisNotaSeparado receives that text. In this
                                ' path the description only serves as that argument, and no main
                                ' line is added.
                                If (dadosConfigurador.SeparaServicosAgrupados AndAlso (unidadeEmpresa = "1149" Or unidadeEmpresa = "1259" Or unidadeEmpresa = "1328" Or unidadeEmpresa = "1356" Or unidadeEmpresa = "1407" Or unidadeEmpresa = "1533")) Then
                                    If Not notaLoteRps.Operacao.Contains("FatAvulso") Then
                                        itemServicosAdicionais.Descricao = If(notaLoteRps.ListaServicos(0).ToString = "", notaLoteRps.ListaServicos(0).ToString & " ", notaLoteRps.ListaServicos(0).ToString & "', '") &
                                                                    If(notaLoteRps.ListaServicos(1).ToString = "", notaLoteRps.ListaServicos(1).ToString & " ", notaLoteRps.ListaServicos(1).ToString & "', '") &
                                                                    If(notaLoteRps.ListaServicos(2).ToString = "", notaLoteRps.ListaServicos(2).ToString & " ", notaLoteRps.ListaServicos(2).ToString & "', '") &
                                                                    If(notaLoteRps.ListaServicos(3).ToString = "", notaLoteRps.ListaServicos(3).ToString & " ", notaLoteRps.ListaServicos(3).ToString & "', '") &
                                                                    If(notaLoteRps.ListaServicos(4).ToString = "", notaLoteRps.ListaServicos(4).ToString & " ", notaLoteRps.ListaServicos(4).ToString & "', '") &
                                                                    If(notaLoteRps.ListaServicos(5).ToString = "", notaLoteRps.ListaServicos(5).ToString & " ", notaLoteRps.ListaServicos(5).ToString & "', '") &
                                                                    If(notaLoteRps.ListaServicos(6).ToString = "", notaLoteRps.ListaServicos(6).ToString & " ", notaLoteRps.ListaServicos(6).ToString & "', '") &
                                                                    If(notaLoteRps.ListaServicos(7).ToString = "", notaLoteRps.ListaServicos(7).ToString & " ", notaLoteRps.ListaServicos(7).ToString & "', '") &
                                                                    If(notaLoteRps.ListaServicos(8).ToString = "", notaLoteRps.ListaServicos(8).ToString & " ", notaLoteRps.ListaServicos(8).ToString & "', '") &
                                                                    If(notaLoteRps.ListaServicos(9).ToString = "", notaLoteRps.ListaServicos(9).ToString & " ", notaLoteRps.ListaServicos(9).ToString & "', '")

                                        servicosAdicionais = Funcoes.ObterServicosAdicionaisNotaSeparado(notaLoteRps.Planilha, itemServicosAdicionais.Descricao)
                                    Else
                                        ' FatAvulso notes of the grouped units read their
                                        ' additional services through
                                        ' ObterServicosAdicionaisFatAvuslo. The description built
                                        ' here is not added to the list either.
                                        servicosAdicionais = Funcoes.ObterServicosAdicionaisFatAvuslo(notaLoteRps.Planilha)
                                        itemServicosAdicionais.Descricao = RemoveAcentos(notaLoteRps.ListaServicos(0).ToString & " " & notaLoteRps.ListaServicos(1).ToString & " " & notaLoteRps.ListaServicos(2).ToString & " " & notaLoteRps.ListaServicos(3).ToString & " " & notaLoteRps.ListaServicos(4).ToString & " " & notaLoteRps.ListaServicos(5).ToString & " " & notaLoteRps.ListaServicos(6).ToString & " " & notaLoteRps.ListaServicos(7).ToString & " " & notaLoteRps.ListaServicos(8).ToString & " " & notaLoteRps.ListaServicos(9).ToString)

                                    End If

                                Else
                                    ' For the other units, a main line is added only when the
                                    ' remainder is strictly positive. A remainder of exactly 0
                                    ' lists just the additional services. The main line's gross
                                    ' value adds the note discount back, so a remainder of 380
                                    ' with a discount of 20 gives 400.
                                    servicosAdicionais = ObterServicosAdicionaisNota(notaLoteRps.Planilha)

                                    If notaLoteRps.ValorMonitoramentoMenosServicosAdicionais > 0 Then
                                        itemServicosAdicionais.Descricao = RemoveAcentos(notaLoteRps.ListaServicos(0).ToString & " " & notaLoteRps.ListaServicos(1).ToString & " " & notaLoteRps.ListaServicos(2).ToString & " " & notaLoteRps.ListaServicos(3).ToString & " " & notaLoteRps.ListaServicos(4).ToString & " " & notaLoteRps.ListaServicos(5).ToString & " " & notaLoteRps.ListaServicos(6).ToString & " " & notaLoteRps.ListaServicos(7).ToString & " " & notaLoteRps.ListaServicos(8).ToString & " " & notaLoteRps.ListaServicos(9).ToString)
                                        itemServicosAdicionais.ServicoAdicional = False
                                        itemServicosAdicionais.Quantidade = 1
                                        itemServicosAdicionais.ValorUnitario = notaLoteRps.ValorMonitoramentoMenosServicosAdicionais
                                        itemServicosAdicionais.ValorTotal = notaLoteRps.ValorMonitoramentoMenosServicosAdicionais
                                        itemServicosAdicionais.ValorBruto = CDec(itemServicosAdicionais.ValorTotal + notaLoteRps.ValorDesconto)

                                        If Not ValidaItem(itemServicosAdicionais.ValorTotal) Then
                                            notaLoteRps.ListaItensServicosAdicionais.Add(itemServicosAdicionais)
                                        End If
                                    End If
                                End If

                                ' Every path of the zero-or-more branch assigns servicosAdicionais
                                ' before this loop. Each row starts a fresh item, so values never
                                ' carry over from the main line.
                                For Each row As DataRow In servicosAdicionais
                                    itemServicosAdicionais = New ItemServicosAdicionais()
                                    itemServicosAdicionais.Descricao = String.Empty

                                    'DESCRIÇÃO DO ITEM DE SERVIÇOS ADICIONAIS
                                    'A descrição pode ser digitada em campo texto.
                                    'Geralmente utiliza-se pra casos individuais onde a descrição é muido mais detalhada do que apenas a descrição do item de Serviços [ServiçosAdicionais.CampoDescrição]
                                    If dadosConfigurador.UtilizaCampoTextoNotaFiscalServicosAdicionais Then _
                                        itemServicosAdicionais.Descricao = removerCaracteresEspeciais(RemoveAcentos(CStr(pesquisa("Texto", "ServiçosTextos", $"CodServiço = '{row("CodServiço")}' AND Empresa = {vCODEMPRESA}")))).Trim().ToUpper()

                                    ' Caso a chamada acima não localize nenhuma descrição anterior, a mesma é obtida baseada na tabela de Serviços Adicionais
                                    If String.IsNullOrWhiteSpace(itemServicosAdicionais.Descricao) Then _
                                        itemServicosAdicionais.Descricao = removerCaracteresEspeciais(RemoveAcentos(CStr(pesquisa("Descrição", "ServiçosAdicionais", "CodInterno=" & row("CodServiço"))))).Trim().ToUpper()

                                    ' Quantity and values come from the client's
                                    ' ClientesServiçosAdicionais rows. With several rows for the
                                    ' same service the last one wins, and with none the item keeps
                                    ' its defaults. Total is the monthly value plus DescontoTotal,
                                    ' and unit price is total divided by quantity: 300 and 30 over
                                    ' a quantity of 3 give 330 and 110. A zero quantity makes the
                                    ' division throw.
                                    If dadosConfigurador.UtilizaQuantidadeServicosAdicionaisCliente Then

                                        Dim rowsCliente As DataRowCollection = Funcoes.retornarResultadoSELECT(String.Format("Select * From ClientesServiçosAdicionais Where CodCliente = {0} AND CodServiço = {1}", nota("CodCliente"), row("CodServiço")))

                                        For Each rowCliente As DataRow In rowsCliente

                                            itemServicosAdicionais.ServicoAdicional = True
                                            itemServicosAdicionais.Quantidade = NZ(rowCliente("Quantidade"), 1)
                                            itemServicosAdicionais.ValorMensal = NZ(rowCliente("ValorServiço"), 0)
                                            itemServicosAdicionais.Desconto = NZ(rowCliente("DescontoTotal"), 0)
                                            itemServicosAdicionais.ValorTotal = itemServicosAdicionais.ValorMensal + itemServicosAdicionais.Desconto
                                            itemServicosAdicionais.ValorUnitario = itemServicosAdicionais.ValorTotal / itemServicosAdicionais.Quantidade

                                        Next

                                    Else
                                        ' Without client quantities each service counts once at
                                        ' its ValorServiço, with no discount. CodServico is filled
                                        ' only in this path.
                                        itemServicosAdicionais.ServicoAdicional = True
                                        itemServicosAdicionais.Quantidade = 1
                                        itemServicosAdicionais.ValorUnitario = row("ValorServiço")
                                        itemServicosAdicionais.ValorTotal = row("ValorServiço")
                                        itemServicosAdicionais.Desconto = 0
                                        itemServicosAdicionais.ValorMensal = row("ValorServiço")
                                        itemServicosAdicionais.CodServico = row("CodServiço")
                                    End If

                                    ' The service's CNAE is kept on the item. For MODERNA, each
                                    ' non-empty CNAE replaces the note's CNAE, so the last such
                                    ' service in the list determines it.
                                    itemServicosAdicionais.CNAE = pesquisa("CNAE", "ServiçosAdicionais", "CodInterno=" & row("CodServiço")).Trim.ToUpper()

                                    'recupera CNAE cadastrado para o serviço adicional que será utilizado como Código tributação na nota fiscal
                                    If vPrestadora = Enumeradores.Prestadora.MODERNA AndAlso Not String.IsNullOrWhiteSpace(itemServicosAdicionais.CNAE) Then
                                        notaLoteRps.CodigoCnae = itemServicosAdicionais.CNAE
                                    End If

                                    If Not ValidaItem(itemServicosAdicionais.ValorTotal) Then
                                        notaLoteRps.ListaItensServicosAdicionais.Add(itemServicosAdicionais)
                                    End If
                                Next

                                ' SOFTPLAN only. The bonus expenses were added to the main line
                                ' above and are now taken from the additional items in proportion
                                ' to each item's total, with each share rounded to cents. With
                                ' items of 200 and 100 and expenses of 30, the shares are 20 and
                                ' 10. The largest item is tracked, and the first one wins a tie.
                                If vPrestadora = Enumeradores.Prestadora.SOFTPLAN AndAlso notaLoteRps.ListaItensServicosAdicionais.Count > 0 AndAlso ValorDespesasRecebakvosDoClienteOutraPlanilha > 0 Then
                                    'valor total que deve deduzir dos servicos adicioinais
                                    Dim vlrTotalServicosAdicionais As Decimal = notaLoteRps.ListaItensServicosAdicionais.Sum(Function(x) x.ValorTotal)

                                    Dim maiorValorServicosAdicionais As Decimal = notaLoteRps.ListaItensServicosAdicionais(0).ValorTotal
                                    Dim itemDeMaiorValor As Integer = 0

                                    'Encontra o item de maior valor
                                    Dim totalPercentual As Decimal = 0D
                                    For j = 0 To notaLoteRps.ListaItensServicosAdicionais.Count - 1

                                        Dim itemServico As ItemServicosAdicionais = notaLoteRps.ListaItensServicosAdicionais(j)

                                        If itemServico.ValorTotal > maiorValorServicosAdicionais Then
                                            maiorValorServicosAdicionais = itemServico.ValorTotal
                                            itemDeMaiorValor = j
                                        End If

                                        ' Share is the item's percentage of the additional total
                                        ' applied to the expenses: 200 * 100 / 300 gives 66.67%,
                                        ' and of 30 that is 20.00 after rounding.
                                        Dim percentualServico = Math.Round((((itemServico.ValorTotal * 100) / vlrTotalServicosAdicionais) * ValorDespesasRecebakvosDoClienteOutraPlanilha) / 100, 2)

                                        ' With client quantities, the share comes out of the
                                        ' monthly value, and total and unit are recomputed from
                                        ' it. Otherwise it comes out of the total, and unit and
                                        ' monthly value are set equal to the new total.
                                        If dadosConfigurador.UtilizaQuantidadeServicosAdicionaisCliente Then
                                            itemServico.ValorMensal -= percentualServico
                                            itemServico.ValorTotal = itemServico.ValorMensal + itemServico.Desconto
                                            itemServico.ValorUnitario = itemServico.ValorTotal / itemServico.Quantidade
                                        Else
                                            itemServico.ValorTotal -= percentualServico
                                            itemServico.ValorUnitario = itemServico.ValorTotal
                                            itemServico.ValorMensal = itemServico.ValorTotal
                                        End If

                                        totalPercentual += percentualServico


                                        notaLoteRps.ListaItensServicosAdicionais(j) = itemServico

                                    Next

                                    ' When the rounded shares do not add up to the expenses, the
                                    ' difference (expenses minus the sum of shares) is applied
                                    ' with += to the largest item, and its other values are
                                    ' recomputed the same way as in the loop.
                                    If ValorDespesasRecebakvosDoClienteOutraPlanilha <> totalPercentual Then

                                        Dim servicoMaiorValor As ItemServicosAdicionais = notaLoteRps.ListaItensServicosAdicionais(itemDeMaiorValor)

                                        If dadosConfigurador.UtilizaQuantidadeServicosAdicionaisCliente Then

                                            servicoMaiorValor.ValorMensal += (ValorDespesasRecebakvosDoClienteOutraPlanilha - totalPercentual)
                                            servicoMaiorValor.ValorTotal = servicoMaiorValor.ValorMensal + servicoMaiorValor.Desconto
                                            servicoMaiorValor.ValorUnitario = servicoMaiorValor.ValorTotal / servicoMaiorValor.Quantidade

                                        Else

                                            servicoMaiorValor.ValorTotal += (ValorDespesasRecebakvosDoClienteOutraPlanilha - totalPercentual)
                                            servicoMaiorValor.ValorUnitario = servicoMaiorValor.ValorTotal
                                            servicoMaiorValor.ValorMensal = servicoMaiorValor.ValorTotal

                                        End If

                                        notaLoteRps.ListaItensServicosAdicionais(itemDeMaiorValor) = servicoMaiorValor

                                    End If

                                End If

                            Else
                                ' A negative remainder gives a single line with the full service
                                ' value and the whole description. DSF and DSF_NEW use
                                ' ValorServicosDSF as the unit price, while the total stays
                                ' ValorServicos.
                                itemServicosAdicionais = New ItemServicosAdicionais()
                                itemServicosAdicionais.ServicoAdicional = False
                                itemServicosAdicionais.Descricao = notaLoteRps.DiscriminacaoServico
                                itemServicosAdicionais.Quantidade = 1
                                itemServicosAdicionais.ValorUnitario = notaLoteRps.ValorServicos

                                If (vPrestadora = Enumeradores.Prestadora.DSF OrElse vPrestadora = Enumeradores.Prestadora.DSF_NEW) Then
                                    itemServicosAdicionais.ValorUnitario = notaLoteRps.ValorServicosDSF
                                End If

                                itemServicosAdicionais.ValorTotal = notaLoteRps.ValorServicos
                                itemServicosAdicionais.ValorBruto = CDec(notaLoteRps.ValorServicos + notaLoteRps.ValorDesconto)

                                If Not ValidaItem(itemServicosAdicionais.ValorTotal) Then
                                    notaLoteRps.ListaItensServicosAdicionais.Add(itemServicosAdicionais)
                                End If
                            End If
                        End If

                        ' With more than one tax code for the item, a choice already kept in
                        ' ListaCodTributacaoAManter (matched on the note's current code and item)
                        ' is reused. Otherwise FrmSelecaoCNAE asks the user, and the answer can be
                        ' appended to that list so later notes with the same item are not asked
                        ' again. The list belongs to the caller, so those additions outlive this
                        ' call.
                        If Not String.IsNullOrWhiteSpace(notaLoteRps.ItemListaServico) Then
                            Dim listaCodigoTributacao As List(Of CodigosTributacaoNFSe) = CodigosTributacaoNFSe.ListarCodigosTributacao(codEmpresa, notaLoteRps.ItemListaServico)
                            If listaCodigoTributacao.Count > 1 Then
                                Dim codigoTributacaoMantido As CodigosTributacaoNFSe = ListaCodTributacaoAManter.FirstOrDefault(Function(x) x.CodigoTributacaoMunicipio = notaLoteRps.CodigoTributacaoMunicipio AndAlso
                                                                                                                        x.ItemListaServico = notaLoteRps.ItemListaServico)
                                If codigoTributacaoMantido IsNot Nothing Then
                                    notaLoteRps.CodigoTributacaoMunicipio = codigoTributacaoMantido.CodigoTributacaoMunicipio
                                    notaLoteRps.CodigoCnae = codigoTributacaoMantido.Cnae
                                    notaLoteRps.CodigoNomencBrasServicos = codigoTributacaoMantido.Nbs
                                    notaLoteRps.LocalTributacaoServico = codigoTributacaoMantido.LocalTributacaoServico
                                    notaLoteRps.LocalPrestacaoServico = codigoTributacaoMantido.LocalPrestacaoServico
                                    notaLoteRps.ItemListaServicoPersonalizado = codigoTributacaoMantido.ItemListaServicoPersonalizado
                                    notaLoteRps.CodigoTributacaoMunicipioPadraoNacional = codigoTributacaoMantido.CodigoTributacaoMunicipioPadraoNacional
                                    notaLoteRps.EnviaCodigoObra = codigoTributacaoMantido.EnviaCodigoObra
                                Else
                                    ' The dialog is modal and pauses the batch. If all three
                                    ' returned fields are empty the note keeps the first
                                    ' registered code. The national standard code and
                                    ' EnviaCodigoObra are not taken from the dialog.
                                    Using FrmSelecaoCNAE As New Forms.FrmSelecaoCNAE
                                        With FrmSelecaoCNAE
                                            .Servico = notaLoteRps.ItemListaServico
                                            .RPS = notaLoteRps.NumeroRps
                                            .Cliente = notaLoteRps.ClienteRazao
                                            .ShowDialog()

                                            If Not String.IsNullOrWhiteSpace(.CodigoTributacaoMunicipio) OrElse
                                       Not String.IsNullOrWhiteSpace(.CNAE) OrElse
                                       Not String.IsNullOrWhiteSpace(.NBS) Then

                                                notaLoteRps.CodigoTributacaoMunicipio = .CodigoTributacaoMunicipio
                                                notaLoteRps.CodigoCnae = .CNAE
                                                notaLoteRps.CodigoNomencBrasServicos = .NBS
                                                notaLoteRps.LocalTributacaoServico = .LocalTributacaoServico
                                                notaLoteRps.LocalPrestacaoServico = .LocalPrestacaoServico
                                                notaLoteRps.ItemListaServicoPersonalizado = .ItemListaServicoPersonalizado

                                                If .ManterCodTributarioDemaisRpsMesmoServico Then
                                                    Dim codTributacaoNota As New CodigosTributacaoNFSe
                                                    codTributacaoNota.Nbs = .NBS
                                                    codTributacaoNota.Cnae = .CNAE
                                                    codTributacaoNota.CodigoTributacaoMunicipio = .CodigoTributacaoMunicipio
                                                    codTributacaoNota.ItemListaServico = notaLoteRps.ItemListaServico
                                                    codTributacaoNota.LocalTributacaoServico = .LocalTributacaoServico
                                                    codTributacaoNota.LocalPrestacaoServico = .LocalPrestacaoServico
                                                    codTributacaoNota.ItemListaServicoPersonalizado = .ItemListaServicoPersonalizado
                                                    ListaCodTributacaoAManter.Add(codTributacaoNota)
                                                End If
                                            End If
                                        End With
                                    End Using
                                End If

                            ElseIf String.IsNullOrWhiteSpace(notaLoteRps.CodigoCnae) AndAlso listaCodigoTributacao.Count = 0 AndAlso Not String.IsNullOrWhiteSpace(dadosEmpresa.CNAE) Then

                                ' When no code is registered and the company has a CNAE, a code is
                                ' created from that CNAE, used as both CNAE and municipal tax
                                ' code. It is saved and read back, so the note carries the stored
                                ' row.
                                Dim codTributacaoNota As New CodigosTributacaoNFSe
                                codTributacaoNota.ItemListaServico = notaLoteRps.ItemListaServico
                                codTributacaoNota.CodigoTributacaoMunicipio = dadosEmpresa.CNAE
                                codTributacaoNota.Cnae = dadosEmpresa.CNAE
                                codTributacaoNota.Nbs = String.Empty
                                codTributacaoNota.LocalTributacaoServico = Enumeradores.TipoLocalTributacaoServico.NaoSeAplica
                                codTributacaoNota.LocalPrestacaoServico = Enumeradores.TipoLocalPrestacaoServico.NaoSeAplica
                                codTributacaoNota.CodEmpresa = vCODEMPRESA
                                codTributacaoNota.ItemListaServicoPersonalizado = String.Empty
                                codTributacaoNota.CodigoTributacaoMunicipioPadraoNacional = String.Empty
                                codTributacaoNota.EnviaCodigoObra = False
                                listaCodigoTributacao.Add(codTributacaoNota)

                                CodigosTributacaoNFSe.GravarCodigosTributacao(listaCodigoTributacao)

                                codigoTributacao = CodigosTributacaoNFSe.ListarCodigosTributacao(codEmpresa, notaLoteRps.ItemListaServico).FirstOrDefault()

                                If codigoTributacao IsNot Nothing Then
                                    notaLoteRps.CodigoTributacaoMunicipio = codigoTributacao.CodigoTributacaoMunicipio
                                    notaLoteRps.CodigoCnae = codigoTributacao.Cnae
                                    notaLoteRps.CodigoNomencBrasServicos = codigoTributacao.Nbs
                                    notaLoteRps.LocalTributacaoServico = codigoTributacao.LocalTributacaoServico
                                    notaLoteRps.LocalPrestacaoServico = codigoTributacao.LocalPrestacaoServico
                                    notaLoteRps.ItemListaServicoPersonalizado = codigoTributacao.ItemListaServicoPersonalizado
                                    notaLoteRps.CodigoTributacaoMunicipioPadraoNacional = codigoTributacao.CodigoTributacaoMunicipioPadraoNacional
                                    notaLoteRps.EnviaCodigoObra = codigoTributacao.EnviaCodigoObra
                                End If
                            End If
                        End If

                        ' In production and for a new batch, the stored note is overwritten with
                        ' the client data being sent. That means the note address when present and
                        ' the client address otherwise, plus the phone after the length rule, with
                        ' NULL when it is empty. This UPDATE runs on strConn1 without the batch
                        ' transaction.
                        If dadosConfigurador.AmbienteProducao AndAlso Not loteJaGerado Then
                            Using cmdAtualizaCliente As New SqlCommand
                                cmdAtualizaCliente.CommandText = "UPDATE NotasFiscaisSaída SET CGCCPF=@CGCCPF, NomeCliente=@NomeCliente, Fone=@Fone, Inscrição=@Inscricao, " &
                              "Endereço=@Endereco, Número=@Numero, Bairro=@Bairro, Cidade=@Cidade, Estado=@Estado, CEP=@CEP WHERE NúmeroNota=@NumeroNota AND Série=@Serie AND Empresa=@CodEmpresa"
                                cmdAtualizaCliente.Connection = strConn1
                                cmdAtualizaCliente.Parameters.AddWithValue("@NumeroNota", nota("NúmeroNota").ToString.Trim)
                                cmdAtualizaCliente.Parameters.AddWithValue("@Serie", nota("Série").ToString.Trim)
                                cmdAtualizaCliente.Parameters.AddWithValue("@CodEmpresa", nota("Empresa").ToString.Trim)
                                cmdAtualizaCliente.Parameters.AddWithValue("@CGCCPF", nota("CGCCPFcli").ToString.Trim)
                                cmdAtualizaCliente.Parameters.AddWithValue("@NomeCliente", nota("Nome"))
                                cmdAtualizaCliente.Parameters.AddWithValue("@Fone", If(notaLoteRps.ClienteTelefone = String.Empty, DBNull.Value, notaLoteRps.ClienteTelefone))
                                cmdAtualizaCliente.Parameters.AddWithValue("@Inscricao", nota("InscriçãoEstadual").ToString.Trim)
                                cmdAtualizaCliente.Parameters.AddWithValue("@Endereco", If(notaLoteRps.Endereco = String.Empty, notaLoteRps.ClienteEndereco, notaLoteRps.Endereco))
                                cmdAtualizaCliente.Parameters.AddWithValue("@Numero", If(notaLoteRps.EnderecoNumero = String.Empty, notaLoteRps.ClienteEnderecoNumero, notaLoteRps.EnderecoNumero))
                                cmdAtualizaCliente.Parameters.AddWithValue("@Bairro", If(notaLoteRps.Bairro = String.Empty, notaLoteRps.ClienteBairro, notaLoteRps.Bairro))
                                cmdAtualizaCliente.Parameters.AddWithValue("@Cidade", If(notaLoteRps.Cidade = String.Empty, notaLoteRps.ClienteCidade, notaLoteRps.Cidade))
                                cmdAtualizaCliente.Parameters.AddWithValue("@Estado", If(notaLoteRps.Estado = String.Empty, notaLoteRps.ClienteEstado, notaLoteRps.Estado))
                                cmdAtualizaCliente.Parameters.AddWithValue("@CEP", If(notaLoteRps.Cep = String.Empty, notaLoteRps.ClienteCEP, notaLoteRps.Cep))
                                cmdAtualizaCliente.ExecuteNonQuery()
                            End Using

                            ' Still inside the production branch, the client complement is cleared
                            ' whenever the note has its own address, except for
                            ' BELSAVIK_INFORMATICA. Outside production the complement is left as
                            ' it is.
                            If notaLoteRps.Endereco <> String.Empty AndAlso vPrestadora <> Enumeradores.Prestadora.BELSAVIK_INFORMATICA Then

                                notaLoteRps.ClienteComplementoEndereco = ""
                            End If

                        End If

                        ' LimpaCaracteres is applied only after the UPDATE above, so the stored
                        ' note receives these values before cleaning, while the RPS sends the
                        ' cleaned ones.
                        notaLoteRps.ClienteCEP = LimpaCaracteres(notaLoteRps.ClienteCEP)
                        notaLoteRps.ClienteTelefone = LimpaCaracteres(notaLoteRps.ClienteTelefone)
                        notaLoteRps.ClienteTelefone2 = LimpaCaracteres(notaLoteRps.ClienteTelefone2)
                        notaLoteRps.ClienteFax = LimpaCaracteres(notaLoteRps.ClienteFax)
                        notaLoteRps.Cep = LimpaCaracteres(notaLoteRps.Cep)

                        notaLoteRps.Endereco = If(notaLoteRps.Endereco = String.Empty, notaLoteRps.ClienteEndereco, notaLoteRps.Endereco)

                        ' The incidence municipality prefers the note's
                        ' MunicípioIncidênciaISS/EstadoIncidênciaISS pair, else
                        ' MunicípioISS/EstadoISS. City and state are chosen by the same test, so
                        ' the pair stays consistent. Municipio.ObtemCodigoIbge returns an empty
                        ' string when either value is blank or no name matches.
                        notaLoteRps.MunicipioIss = RemoveAcentos(If(Not String.IsNullOrEmpty(NZ(nota("MunicípioIncidênciaISS"), String.Empty)), nota("MunicípioIncidênciaISS").ToString, nota("MunicípioISS").ToString)).ToUpper
                        notaLoteRps.EstadoIss = If(Not String.IsNullOrEmpty(NZ(nota("MunicípioIncidênciaISS"), String.Empty)), nota("EstadoIncidênciaISS").ToString, nota("EstadoISS").ToString)
                        notaLoteRps.IbgeIncidenciaIss = Municipio.ObtemCodigoIbge(notaLoteRps.MunicipioIss, notaLoteRps.EstadoIss)

                        ' The service-location pair prefers the note's MunicípioPrestação and
                        ' EstadoPrestação and falls back to the client's prestação columns.
                        notaLoteRps.MunicipioPrestacao = RemoveAcentos(If(Not String.IsNullOrEmpty(NZ(nota("MunicípioPrestação"), String.Empty)), nota("MunicípioPrestação").ToString, nota("MunicipioPrestacaoCli").ToString)).ToUpper
                        notaLoteRps.EstadoPrestacao = If(Not String.IsNullOrEmpty(NZ(nota("MunicípioPrestação"), String.Empty)), nota("EstadoPrestação").ToString, nota("EstadoPrestacaoCli").ToString)
                        notaLoteRps.IbgePrestacaoServico = Municipio.ObtemCodigoIbge(notaLoteRps.MunicipioPrestacao, notaLoteRps.EstadoPrestacao)
                        ' ObtemCodigoTOM returns empty unless it gets a 7-character IBGE code, so
                        ' a town whose IBGE code was not found also has no TOM code.
                        If vPrestadora = Enumeradores.Prestadora.ATENDE_NET OrElse vPrestadora = Enumeradores.Prestadora.IPM OrElse vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS Then
                            notaLoteRps.CodTomPrestacaoServico = Municipio.ObtemCodigoTOM(notaLoteRps.IbgePrestacaoServico)
                        End If

                        ' IbgeNotaFiscal follows the address actually sent (the note's or the
                        ' client's), while IbgeClienteDadosGerais always follows the client
                        ' record. The validation requires both unless the client is foreign.
                        notaLoteRps.IbgeNotaFiscal = Municipio.ObtemCodigoIbge(notaLoteRps.Cidade, notaLoteRps.Estado)
                        notaLoteRps.IbgeClienteDadosGerais = Municipio.ObtemCodigoIbge(notaLoteRps.ClienteCidade, notaLoteRps.ClienteEstado)

                        ' For ATENDE_NET, the "fora" TOM code comes from the ISS incidence town,
                        ' or from the note's town when the incidence IBGE code is empty.
                        If vPrestadora = Enumeradores.Prestadora.ATENDE_NET Then
                            notaLoteRps.ClienteCodigoTom = Municipio.ObtemCodigoTOM(notaLoteRps.IbgeNotaFiscal)
                            notaLoteRps.ClienteCodigoTomFora = If(String.IsNullOrWhiteSpace(notaLoteRps.IbgeIncidenciaIss), Municipio.ObtemCodigoTOM(notaLoteRps.IbgeNotaFiscal), Municipio.ObtemCodigoTOM(notaLoteRps.IbgeIncidenciaIss))

                        ElseIf vPrestadora = Enumeradores.Prestadora.IPM OrElse vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS Then
                            notaLoteRps.CodTomClienteDadosGerais = Municipio.ObtemCodigoTOM(notaLoteRps.IbgeClienteDadosGerais)
                            notaLoteRps.CodTomIncidenciaIss = Municipio.ObtemCodigoTOM(notaLoteRps.IbgeIncidenciaIss)
                            notaLoteRps.CodTomNotaFiscal = Municipio.ObtemCodigoTOM(notaLoteRps.IbgeNotaFiscal)
                        End If

                        ' The DSF providers take SIAFI codes the same way: the note's town, the
                        ' incidence town (falling back to the note's town), and the service
                        ' location when its IBGE code was found.
                        If vPrestadora = Enumeradores.Prestadora.DSF OrElse vPrestadora = Enumeradores.Prestadora.DSF_NEW OrElse vPrestadora = Enumeradores.Prestadora.DSF_XML Then
                            notaLoteRps.ClienteCodigoSIAFI = Municipio.ObtemCodigoSIAFI(notaLoteRps.IbgeNotaFiscal)
                            notaLoteRps.ClienteCodigoSIAFIFora = If(Not String.IsNullOrWhiteSpace(notaLoteRps.IbgeIncidenciaIss), Municipio.ObtemCodigoSIAFI(notaLoteRps.IbgeIncidenciaIss), Municipio.ObtemCodigoSIAFI(notaLoteRps.IbgeNotaFiscal))
                            If Not String.IsNullOrWhiteSpace(notaLoteRps.IbgePrestacaoServico) Then
                                notaLoteRps.PrestacaoServicoSIAFI = Municipio.ObtemCodigoSIAFI(notaLoteRps.IbgePrestacaoServico)
                            End If
                        End If

                        ' Declared without a type so it can hold either a formatted string or
                        ' DBNull. Cancelled notes get their cancellation date, or 1900-01-01
                        ' 00:00:00 when none is stored, and active notes bind NULL to
                        ' @DataCancelamento.
                        Dim cancelamentoData = Nothing
                        If notaLoteRps.Status = "2" Then
                            If nota("CancelamentoData") Is DBNull.Value Then
                                cancelamentoData = Format(CDate("1900/01/01"), "yyyy-MM-dd HH:mm:ss")
                            Else
                                cancelamentoData = Format(nota("CancelamentoData"), "yyyy-MM-dd HH:mm:ss")
                            End If
                            notaLoteRps.DataCancelamento = cancelamentoData
                        Else
                            cancelamentoData = DBNull.Value
                        End If


                        Dim msgLogCliente As String = $"{vbNewLine}Verifique cadastro do Cliente:{vbNewLine}{notaLoteRps.ClienteRazao}"
                        Dim msgLogEmpresa As String = $"{vbNewLine}Verifique cadastro empresa {dadosEmpresa.CodEmpresa.PadLeft(4, "0")}"
                        Dim msgMunicipioEstado As String = $"{vbNewLine}Municipio: {notaLoteRps.Cidade}{vbNewLine}Estado: {notaLoteRps.Estado}"
                        Dim msgMunicipioEstadoCliente As String = $"{vbNewLine}Municipio: {notaLoteRps.ClienteCidade}{vbNewLine}Estado: {notaLoteRps.ClienteEstado}"
                        Dim msgMunicipioEstadoEmpresa As String = $"{vbNewLine}Municipio: {dadosEmpresa.Cidade}{vbNewLine}Estado: {dadosEmpresa.Estado}"
                        Dim msgCodigoTOMNaoEncontrado As String = "- Código TOM não encontrado!"
                        Dim msgCodigoIBGENaoEncontrado As String = "- Código IBGE não encontrado!"

                        ' From here each failing rule appends a message and the note is still
                        ' completed. The check after these rules stops a new batch at the first
                        ' note that has any message, and shows all of them together.
                        If Not dadosConfigurador.AliquotaISSZerada AndAlso notaLoteRps.AliquotaISS = 0 Then
                            listaProblemasRPS.Add("- Alíquota do ISS zerada.")
                        End If

                        ' The Cpf/Cnpj tag added earlier is stripped again before the length
                        ' check. A CNPJ must have 14 digits, so a 13-digit value tagged "Cnpj" is
                        ' reported with the value shown.
                        Dim documentoCpf As Boolean = notaLoteRps.CnpjCpf.Contains("Cpf")
                        Dim documentoTomador As String = If(documentoCpf, notaLoteRps.CnpjCpf.Replace("Cpf", String.Empty), notaLoteRps.CnpjCpf.Replace("Cnpj", String.Empty))

                        If String.IsNullOrWhiteSpace(documentoTomador) Then

                            listaProblemasRPS.Add($"- Documento inválido!{msgLogCliente}")

                        Else
                            If documentoCpf Then

                                If Not documentoTomador.Length = 11 Then
                                    listaProblemasRPS.Add($"- CPF inválido!{msgLogCliente}{vbNewLine}CPF Informado:{documentoTomador}")
                                End If

                            ElseIf Not documentoTomador.Length = 14 Then

                                listaProblemasRPS.Add($"- CNPJ inválido!{msgLogCliente}{vbNewLine}CNPJ Informado: {documentoTomador}")

                            End If
                        End If

                        If String.IsNullOrWhiteSpace(notaLoteRps.Bairro) Then
                            listaProblemasRPS.Add($"- Bairro não informado!{msgLogCliente}")
                        End If

                        ' The CEP must be exactly 8 characters after cleaning and not "00000000".
                        ' "12345678" passes, while "1234567" and an empty CEP are reported.
                        If String.IsNullOrWhiteSpace(notaLoteRps.Cep) OrElse
                            Not notaLoteRps.Cep.Length = 8 OrElse
                            notaLoteRps.Cep = "00000000" Then
                            listaProblemasRPS.Add($"- CEP inválido!{msgLogCliente}{vbNewLine}CEP informado: {notaLoteRps.Cep}")
                        End If

                        If String.IsNullOrWhiteSpace(notaLoteRps.DiscriminacaoServico) Then

                            listaProblemasRPS.Add($"- Discriminação do serviço está em branco!{msgLogCliente}")

                        End If

                        ' The IBGE check is skipped when TomadorExterior reports the client as
                        ' foreign. Otherwise it fails when either the client-record code or the
                        ' sent-address code was not found.
                        If Not TomadorExterior(notaLoteRps.CodCliente) Then

                            If String.IsNullOrWhiteSpace(notaLoteRps.IbgeClienteDadosGerais) OrElse String.IsNullOrWhiteSpace(notaLoteRps.IbgeNotaFiscal) Then
                                Dim desc As String = $"- Código IBGE do Tomador/Cliente ({notaLoteRps.CodCliente}) não encontrado!"
                                Dim possiveisCausas As String = $"{vbNewLine}Possíveis causas:" & vbNewLine &
                                        $"- Nome do Município/Estado incorreto no cadastro do Tomador/Cliente;{vbNewLine}" &
                                        $"- Nome do Município/Estado diferente da tabela de IBGE do Service;{vbNewLine}" &
                                        $"- Pais incorreto informado no cadastro do Tomador/Cliente do exterior;{vbNewLine}" &
                                        $"- Tabela de IBGE do Service desatualizada;"

                                Dim msgProblema As String = $"{desc}{vbNewLine}{possiveisCausas}"

                                listaProblemasRPS.Add($"{msgProblema}")

                            End If

                        End If

                        ' The company's IBGE code is checked for every note, so a missing code
                        ' stops the batch at the first note.
                        If String.IsNullOrWhiteSpace(dadosEmpresa.IBGE) Then
                            listaProblemasRPS.Add($"{msgCodigoIBGENaoEncontrado}{msgLogEmpresa}{msgMunicipioEstadoEmpresa}")
                        End If

                        ' For ATENDE_NET the company's TOM is checked first, and the client's only
                        ' when the company's is present, so at most one TOM message is added per
                        ' note. For IPM, the client message appears only when all three client TOM
                        ' codes are empty.
                        If vPrestadora = Enumeradores.Prestadora.ATENDE_NET Then
                            If String.IsNullOrWhiteSpace(dadosEmpresa.CodigoTOM) Then
                                listaProblemasRPS.Add($"{msgCodigoTOMNaoEncontrado}{msgLogEmpresa}{msgMunicipioEstadoEmpresa}")
                            ElseIf String.IsNullOrWhiteSpace(notaLoteRps.ClienteCodigoTom) Then
                                listaProblemasRPS.Add($"{msgCodigoTOMNaoEncontrado}{msgLogCliente}{msgMunicipioEstado}")
                            End If
                        ElseIf vPrestadora = Enumeradores.Prestadora.IPM OrElse vPrestadora = Enumeradores.Prestadora.IPM_SISTEMAS Then
                            If String.IsNullOrWhiteSpace(notaLoteRps.CodTomClienteDadosGerais) AndAlso
                               String.IsNullOrWhiteSpace(notaLoteRps.CodTomIncidenciaIss) AndAlso
                               String.IsNullOrWhiteSpace(notaLoteRps.CodTomNotaFiscal) Then
                                listaProblemasRPS.Add($"{msgCodigoTOMNaoEncontrado}{msgLogCliente}")

                            ElseIf String.IsNullOrWhiteSpace(dadosEmpresa.CodigoTOM) Then
                                listaProblemasRPS.Add($"{msgCodigoTOMNaoEncontrado}{msgLogEmpresa}{msgMunicipioEstadoEmpresa}")
                            End If
                        End If


                        Dim msgLogCliente2 = $"- Não permitido o envio de Rps com status: C - Cancelado.{vbNewLine}" &
                                             $"Cliente: {notaLoteRps.ClienteRazao}."

                        If vPrestadora = Enumeradores.Prestadora.BHISSDIGITAL OrElse
                            vPrestadora = Enumeradores.Prestadora.ISSWEB OrElse
                            vPrestadora = Enumeradores.Prestadora.SOFTPLAN OrElse
                            vPrestadora = Enumeradores.Prestadora.SAATRI OrElse
                            vPrestadora = Enumeradores.Prestadora.ISSWEB_WS OrElse
                            vPrestadora = Enumeradores.Prestadora.DIGITAL_ISS OrElse
                            vPrestadora = Enumeradores.Prestadora.VITORIA_WS OrElse
                            vPrestadora = Enumeradores.Prestadora.BARUERI OrElse
                            vPrestadora = Enumeradores.Prestadora.GOIANIA Then

                            If notaLoteRps.Status = "2" Then
                                'Para estes provedores o RPS cancelado (Status 2) não é enviado: ele entra na lista de problemas do lote.
                                listaProblemasRPS.Add(msgLogCliente2)
                            End If

                        ElseIf vPrestadora = Enumeradores.Prestadora.BETHA AndAlso
                             dadosEmpresa.Cidade = "CHAPECO" AndAlso
                             dadosEmpresa.Estado = "SC" AndAlso
                             notaLoteRps.Status = "2" Then
                            ' BETHA refuses cancelled notes only when the company's city and state
                            ' are exactly "CHAPECO" and "SC".
                            listaProblemasRPS.Add(msgLogCliente2)
                        End If

                        ' AGILI requires the company CNAE, so a missing one stops the batch at the
                        ' first note.
                        If vPrestadora = Enumeradores.Prestadora.AGILI AndAlso String.IsNullOrWhiteSpace(dadosEmpresa.CNAE) Then
                            listaProblemasRPS.Add($"- CNAE da empresa não informado!{msgLogEmpresa}")
                        End If

                        If vPrestadora = Enumeradores.Prestadora.GOIANIA Then
                            'zerando códigos de localidades para que seja enviado os dados usados pela goiania
                            notaLoteRps.IbgeNotaFiscal = ""
                            notaLoteRps.IbgeClienteDadosGerais = ""
                            notaLoteRps.IbgeIncidenciaIss = ""

                            ' The rename changes the note's own city, so the shorter name is also
                            ' what later steps and the sent RPS use.
                            If notaLoteRps.Cidade = "BOM JESUS DE GOIAS" AndAlso notaLoteRps.Estado = "GO" Then
                                notaLoteRps.Cidade = "BOM JESUS"
                            End If

                            ' ObtemCodigoIbge gives the 7-digit code and ObtemCodigoGOIANIA maps
                            ' it to the provider's code. When the name is not found both return
                            ' empty. The validations above already ran against the IBGE codes,
                            ' before this replacement.
                            notaLoteRps.IbgeNotaFiscal = Municipio.ObtemCodigoGOIANIA(Municipio.ObtemCodigoIbge(notaLoteRps.Cidade, notaLoteRps.Estado))
                            notaLoteRps.IbgeClienteDadosGerais = Municipio.ObtemCodigoGOIANIA(Municipio.ObtemCodigoIbge(notaLoteRps.ClienteCidade, notaLoteRps.ClienteEstado))
                            If Not String.IsNullOrEmpty(notaLoteRps.MunicipioIss) Then
                                notaLoteRps.IbgeIncidenciaIss = Municipio.ObtemCodigoGOIANIA(Municipio.ObtemCodigoIbge(notaLoteRps.MunicipioIss, notaLoteRps.EstadoIss))
                            End If
                        End If

                        ' For a new batch, the first note with messages ends the transaction,
                        ' clears the list, shows every message for that note and leaves the loop.
                        ' Because the message list is not empty, the batch number is not saved at
                        ' the end either.
                        If listaProblemasRPS.Count > 0 AndAlso Not loteJaGerado Then
                            Funcoes.finalizarSqlTransaction()
                            listaNotas.Clear()

                            MsgBox($"Problemas encontrados no RPS {notaLoteRps.NumeroRps}(Série: {notaLoteRps.SerieRps}):" &
                                   $"{vbNewLine}{String.Join($"{vbNewLine}{vbNewLine}", listaProblemasRPS)}",
                                   MsgBoxStyle.Information,
                                   "Atenção")

                            Exit For
                        End If

                        'Inserir o RPS para ser enviado
                        If Not loteJaGerado Then
                            ' Each accepted note becomes an RPS row in the batch transaction,
                            ' linked to the header by CodEnvioLoteRPS and NumeroLote. Status "1"
                            ' is stored as "A" and anything else as "C", and Val drops leading
                            ' zeros from the number.
                            Using cmdBloco As New SqlCommand
                                cmdBloco.CommandText = "INSERT INTO RPS (CodEnvioLoteRPS, NumeroRps, SerieRps, NumeroLote, StatusRps, RPSProducao, CodEmpresa, DataCancelamento, TipoIssNFSe, RegimeEspecial, OptanteSimples, CodigoTributacaoMunicipio, ItemListaServico, CnaeServico, NumeroRpsPref) " &
                                        "VALUES (@CodEnvioLoteRPS, @NumeroRps, @SerieRps, @NumeroLote, @StatusRps, @RPSProducao, @CodEmpresa, @DataCancelamento, @TipoIssNFSe, @RegimeEspecial, @OptanteSimples, @CodigoTributacaoMunicipio, @ItemListaServico, @CnaeServico, @NumeroRpsPref)"
                                cmdBloco.Connection = strConn2
                                cmdBloco.Transaction = vTRANSACAO
                                cmdBloco.Parameters.AddWithValue("@CodEnvioLoteRPS", codEnvioLoteRps)
                                cmdBloco.Parameters.AddWithValue("@NumeroRPS", Val(notaLoteRps.NumeroRps))
                                cmdBloco.Parameters.AddWithValue("@SerieRPS", notaLoteRps.SerieRps)
                                cmdBloco.Parameters.AddWithValue("@NumeroLote", nLote)
                                cmdBloco.Parameters.AddWithValue("@StatusRPS", If(notaLoteRps.Status = "1", "A", "C"))
                                cmdBloco.Parameters.AddWithValue("@RPSProducao", Funcoes.dadosConfigurador.AmbienteProducao)
                                cmdBloco.Parameters.AddWithValue("@CodEmpresa", codEmpresa)
                                cmdBloco.Parameters.AddWithValue("@DataCancelamento", cancelamentoData)
                                cmdBloco.Parameters.AddWithValue("@TipoIssNFSe", If(String.IsNullOrWhiteSpace(notaLoteRps.ClienteNaturezaOperacao), dadosConfigurador.NaturezaOperacao, notaLoteRps.ClienteNaturezaOperacao))
                                cmdBloco.Parameters.AddWithValue("@RegimeEspecial", Funcoes.dadosConfigurador.RegimeTributacao)
                                cmdBloco.Parameters.AddWithValue("@OptanteSimples", dadosEmpresa.OptanteSimples)
                                cmdBloco.Parameters.AddWithValue("@CodigoTributacaoMunicipio", notaLoteRps.CodigoTributacaoMunicipio)
                                cmdBloco.Parameters.AddWithValue("@ItemListaServico", notaLoteRps.ItemListaServico)
                                cmdBloco.Parameters.AddWithValue("@CnaeServico", notaLoteRps.CodigoCnae)

                                ' For GOVERNA, a free AIDF number is fetched and marked as used
                                ' inside the same transaction before the insert. With none left
                                ' the loop stops after the message, so this note is neither
                                ' inserted nor listed. Notes inserted before it stay in the
                                ' transaction, and the batch number is still saved because no
                                ' problem message was recorded.
                                If vPrestadora = Enumeradores.Prestadora.GOVERNA Then
                                    notaLoteRps.AIDFGoverna = RetornaAIDFGovernaNaoUtilizado(vCODEMPRESA, strConn2, vTRANSACAO)

                                    If notaLoteRps.AIDFGoverna Is Nothing Then
                                        MsgBox("Não há mais RPS's disponíveis para envio através da prestadora governa, favor importar AIDF!", MsgBoxStyle.Information, "Atenção")

                                        Exit For
                                    Else
                                        ModificaUtilizadoAidfGoverna(notaLoteRps.AIDFGoverna.NumeroRpsPref, True, notaLoteRps.AIDFGoverna.CodEmpresa, strConn2, vTRANSACAO)
                                    End If
                                End If

                                ' Only GOVERNA notes carry a prefecture RPS number. Every other
                                ' provider stores NULL.
                                cmdBloco.Parameters.AddWithValue("@NumeroRpsPref", If(notaLoteRps.AIDFGoverna IsNot Nothing, notaLoteRps.AIDFGoverna.NumeroRpsPref, DBNull.Value))
                                cmdBloco.ExecuteNonQuery()
                            End Using

                            ' Runs for every note of a new batch, whatever the provider. For
                            ' providers other than SIAPPA, the SIAPPA fields passed are the ones
                            ' never set above.
                            RegistroBlocoSIAPPA.VincularRegistroBlocoSIAPPANoRPS(codEmpresa, notaLoteRps.NumeroRps, notaLoteRps.SerieRps, notaLoteRps.SIAPPA_bloco, notaLoteRps.SIAPPA_sequenciaRegistro, notaLoteRps.SIAPPA_verificador)
                        End If

                        Dim transparenciaTributaria As String = String.Empty
                        Dim dadosIbpt As Ibpt = New Ibpt()

                        ' tansparenciaTributaria returns a settings string for the unit and base.
                        ' When it is non-empty and not made only of zeros, its first character
                        ' sets usaTransparenciaImpostos and its second tipoIndiceUtilizado, so
                        ' "12" gives "1" and "2".
                        transparenciaTributaria = tansparenciaTributaria(dadosEmpresa.Unidade, notaLoteRps.BaseISS)

                        ' Entity 227 keyed by the company code holds a default percentage, which
                        ' becomes an amount on the ISS base. "12.5" turns into "12,5", and on a
                        ' base of 1000 gives 125, shown as "125,00" under a comma-decimal culture.
                        ' Without transparency, the raw lookup text stays in the field.
                        notaLoteRps.percentualPadrao = pesquisa("Descreve", "dadosEntidades", "CodEntidade = '227' AND Codigo = '" & codEmpresa & "'")
                        If transparenciaTributaria.Length <> 0 _
                         AndAlso transparenciaTributaria.Replace("0", "").Length <> 0 Then

                            notaLoteRps.usaTransparenciaImpostos = Mid(transparenciaTributaria, 1, 1)
                            notaLoteRps.tipoIndiceUtilizado = Mid(transparenciaTributaria, 2, 1)
                            notaLoteRps.percentualPadrao = notaLoteRps.percentualPadrao.Replace(".", ",")
                            If Not String.IsNullOrWhiteSpace(notaLoteRps.percentualPadrao) Then
                                notaLoteRps.percentualPadrao = (CDbl(notaLoteRps.percentualPadrao) / 100 * notaLoteRps.BaseISS).ToString("#,##0.00")
                            Else
                                notaLoteRps.percentualPadrao = "0,00"
                            End If

                            If Not String.IsNullOrWhiteSpace(notaLoteRps.ItemListaServico) Then

                                ' SOFTPLAN and SAO_PAULO_WS look up IBPT by the NBS code when one
                                ' is set. Every other case uses the service item. The net amount
                                ' and the national rate are formatted with two decimals.
                                If {Enumeradores.Prestadora.SOFTPLAN, Enumeradores.Prestadora.SAO_PAULO_WS}.Contains(vPrestadora) AndAlso
                                    Not String.IsNullOrWhiteSpace(notaLoteRps.CodigoNomencBrasServicos) Then

                                    dadosIbpt = Ibpt.ObtemDescricao(notaLoteRps.CodigoNomencBrasServicos, notaLoteRps.BaseISS,
                                                notaLoteRps.AliquotaIbptMunicipal, notaLoteRps.AliquotaIbptNacional, True)

                                Else

                                    dadosIbpt = Ibpt.ObtemDescricao(notaLoteRps.ItemListaServico, notaLoteRps.BaseISS,
                                                        notaLoteRps.AliquotaIbptMunicipal, notaLoteRps.AliquotaIbptNacional, True)

                                End If

                                notaLoteRps.percentualServico = dadosIbpt.ValorLiquido.ToString("#,##0.00")
                                notaLoteRps.percentualIbpt = dadosIbpt.AliquotaNacional.ToString("#,##0.00")

                            End If
                            ' An IBPT result of "0,00", or no lookup at all, falls back to the
                            ' default percentage amount. The literal "0,00" matches only under a
                            ' comma-decimal culture.
                            If notaLoteRps.percentualServico = "0,00" OrElse String.IsNullOrWhiteSpace(notaLoteRps.percentualServico) Then
                                notaLoteRps.percentualServico = notaLoteRps.percentualPadrao
                            End If

                        End If
                        ' The detailed-transparency flag is read from ParametrosNFSe again for
                        ' each note. The detailed text uses the NBS code when present, else the
                        ' item, and is based on ValorServicos rather than the ISS base.
                        vTransparenciaDetalhada = NZ(pesquisa("TransparenciaDetalhada", "ParametrosNFSe", "CodEmpresa=" & vCODEMPRESA), False)

                        If vTransparenciaDetalhada Then
                            notaLoteRps.textoIbpt = Funcoes.CarregarIBPTdetalhado(If(Not String.IsNullOrWhiteSpace(notaLoteRps.CodigoNomencBrasServicos), notaLoteRps.CodigoNomencBrasServicos, notaLoteRps.ItemListaServico), notaLoteRps.ValorServicos,
                                                    notaLoteRps.AliquotaIbptMunicipal, notaLoteRps.AliquotaIbptNacional)
                        End If

                        ' BaseISS is zeroed only after the net value, the transparency amount and
                        ' the IBPT values were computed from it. Moving this step earlier would
                        ' change all of those.
                        If dadosConfigurador.ZerarBaseIss Then
                            notaLoteRps.BaseISS = 0
                        End If

                        'unidade Castro
                        notaLoteRps.ValorTotalNotasDeducaoISS = 0
                        ' The DSF providers list the supplier invoices linked through OSDeduções
                        ' to the order of this note. Each one is deducted by value as a material
                        ' expense, and the totals add up: deductions of 120.25 and 80 give 200.25.
                        If vPrestadora = Enumeradores.Prestadora.DSF OrElse vPrestadora = Enumeradores.Prestadora.DSF_NEW OrElse vPrestadora = Enumeradores.Prestadora.DSF_XML Then
                            notaLoteRps.ListaNotasDeducaoISS = New List(Of NotaDeducaoISS)
                            Dim dtbDeducoesCodigoObra As DataRowCollection = retornarResultadoSELECT($"SELECT Fornecedor.CGCCPF,
	                                                                                               NotasFiscaisEntrada.NotaFiscal,
	                                                                                               NotasFiscaisEntrada.ValorNota,        
	                                                                                               OSDeduções.ValorDedução
                                                                                            FROM OSs 
                                                                                            INNER JOIN OSDeduções on OSDeduções.PlanílhaOS = OSs.Planílha 
                                                                                            INNER JOIN NotasFiscaisEntrada on NotasFiscaisEntrada.Planilha = OSDeduções.PlanílhaNota
                                                                                            INNER JOIN Clientes Fornecedor on Fornecedor.CodCliente = NotasFiscaisEntrada.CodFornecedor
                                                                                            WHERE OSs.Empresa={Val(vCODEMPRESA)}
                                                                                              AND OSs.NFServiços={Val(notaLoteRps.NumeroRps)} 
                                                                                              AND OSs.SérieServiços='{notaLoteRps.SerieRps}'")
                            For Each rowDedISS As DataRow In dtbDeducoesCodigoObra
                                Dim notaDedISS As New NotaDeducaoISS
                                notaDedISS.DeducaoPor = Enumeradores.DeduzirPor.Valor
                                notaDedISS.TipoDeducao = Enumeradores.TipoNotaDeducao.DespesasMateriais
                                notaDedISS.CPFCNPJReferencia = LimpaCaracteres(NZ(rowDedISS("CGCCPF"), String.Empty).ToString.Trim)
                                notaDedISS.NumeroNFReferencia = NZ(rowDedISS("NotaFiscal"), 0)
                                notaDedISS.ValorTotalReferencia = Math.Round(CDec(NZ(rowDedISS("ValorNota"), 0)), 2)
                                notaDedISS.PercentualDeduzir = 0
                                notaDedISS.ValorDeduzir = Math.Round(CDec(NZ(rowDedISS("ValorDedução"), 0)), 2)
                                notaLoteRps.ValorTotalNotasDeducaoISS += notaDedISS.ValorDeduzir
                                notaLoteRps.ListaNotasDeducaoISS.Add(notaDedISS)
                            Next
                        End If

                        ' When any of the three settings is on, up to ten unpaid receivables of
                        ' the sheet are listed as duplicates, earliest due date first.
                        If dadosConfigurador.InfiscEnviaTagCobranca OrElse dadosConfigurador.ExibirDuplicatasDiscriminacaoServicos OrElse dadosConfigurador.EnviarFormaPagamento Then
                            notaLoteRps.ListaDuplicatas = New List(Of Duplicatas)
                            Dim dtbDuplicatas As DataRowCollection = retornarResultadoSELECT($"SELECT TOP(10) Letra, Vencimento, ValorDuplicata 
                                                                         FROM ContasReceber AS CR
                                                                         WHERE CR.Empresa = {Val(vCODEMPRESA)}
                                                                           AND CR.Planílha = {Val(notaLoteRps.Planilha)}
                                                                           AND CR.Pago = 0
                                                                           ORDER BY Vencimento Asc")
                            For Each rowDup As DataRow In dtbDuplicatas
                                Dim duplicata As New Duplicatas
                                duplicata.Numero = rowDup("Letra")
                                duplicata.Vencimento = rowDup("Vencimento")
                                duplicata.Valor = rowDup("ValorDuplicata")
                                notaLoteRps.ListaDuplicatas.Add(duplicata)
                            Next
                        End If

                        ' When the note names a service post and a client, the matching
                        ' ClientesPostos row (post, client and company) fills a separate set of
                        ' post fields. Each NF column overrides its base column when not blank,
                        ' and with several rows the last one wins.
                        notaLoteRps.CodPostoServico = nota("CodPosto").ToString()
                        Dim clienteId As String = nota("Cliente").ToString()

                        If Not String.IsNullOrWhiteSpace(notaLoteRps.CodPostoServico) AndAlso Not String.IsNullOrWhiteSpace(clienteId) Then
                            'Obter os dados cadastrados para o Posto de Serviço
                            Dim query As String = "SELECT MunicípioPrestação, EstadoPrestação, 
                                                	   MunicípioISS, EstadoISS, CEP, Endereço, NumCasa, Bairro, ComplEndereço, Cidade, Estado, Fone1, Fone2, Email, 
                                                	   EndereçoNF, NumCasaNF, BairroNF, ComplementoNF, CidadeNF, EstadoNF, CEPNF, EmailNotaDigital
                                                FROM ClientesPostos
                                                WHERE CodInterno = @CodPosto
                                                  AND CodCliente = @CodCliente
                                                  AND Empresa = @CodEmpresa"

                            Using cmdPosto As New SqlCommand(query, strConn1)
                                cmdPosto.Parameters.AddWithValue("@CodPosto", notaLoteRps.CodPostoServico)
                                cmdPosto.Parameters.AddWithValue("@CodCliente", clienteId)
                                cmdPosto.Parameters.AddWithValue("@CodEmpresa", dadosEmpresa.CodEmpresa)

                                Dim cliReader As SqlDataReader = Nothing
                                Try

                                    cliReader = cmdPosto.ExecuteReader

                                    If cliReader.HasRows Then
                                        While cliReader.Read()
                                            notaLoteRps.PostoServicoClienteCidadePrestacao = cliReader("MunicípioPrestação").ToString()
                                            notaLoteRps.PostoServicoClienteEstadoPrestacao = cliReader("EstadoPrestação").ToString()
                                            notaLoteRps.PostoServicoClienteCidadeIncidencia = cliReader("MunicípioISS").ToString()
                                            notaLoteRps.PostoServicoClienteEstadoIncidencia = cliReader("EstadoISS").ToString()

                                            Dim cepNf As String = cliReader("CEPNF").ToString()
                                            notaLoteRps.PostoServicoClienteCEP = LimpaCaracteres(If(String.IsNullOrWhiteSpace(cepNf), cliReader("CEP").ToString(), cepNf))

                                            Dim enderecoNf As String = cliReader("EndereçoNF").ToString()
                                            notaLoteRps.PostoServicoClienteEndereco = If(String.IsNullOrWhiteSpace(enderecoNf), cliReader("Endereço").ToString(), enderecoNf)

                                            Dim numCasa As String = cliReader("NumCasaNF").ToString()
                                            notaLoteRps.PostoServicoClienteNumCasa = If(String.IsNullOrWhiteSpace(numCasa), cliReader("NumCasa").ToString(), numCasa)

                                            Dim bairro As String = cliReader("BairroNF").ToString()
                                            notaLoteRps.PostoServicoClienteBairro = If(String.IsNullOrWhiteSpace(bairro), cliReader("Bairro").ToString(), bairro)

                                            Dim complEndereco As String = cliReader("ComplementoNF").ToString()
                                            notaLoteRps.PostoServicoClienteComplementoEndereco = If(String.IsNullOrWhiteSpace(complEndereco), cliReader("ComplEndereço").ToString(), complEndereco)

                                            Dim email As String = cliReader("EmailNotaDigital").ToString()
                                            notaLoteRps.PostoServicoClienteEmail = If(String.IsNullOrWhiteSpace(email), cliReader("Email").ToString(), email)

                                            Dim fone As String = cliReader("Fone1").ToString()
                                            notaLoteRps.PostoServicoClienteTelefone = LimpaCaracteres(If(String.IsNullOrWhiteSpace(fone), cliReader("Fone2").ToString(), fone))

                                            Dim cidadeNf As String = cliReader("CidadeNF").ToString()
                                            notaLoteRps.PostoServicoClienteCidade = If(String.IsNullOrWhiteSpace(cidadeNf), cliReader("Cidade").ToString(), cidadeNf)

                                            Dim estadoNf As String = cliReader("EstadoNF").ToString()
                                            notaLoteRps.PostoServicoClienteEstado = If(String.IsNullOrWhiteSpace(estadoNf), cliReader("Estado").ToString(), estadoNf)

                                        End While
                                    End If

                                Catch ex As Exception
                                    Throw ex
                                Finally
                                    If cliReader IsNot Nothing Then cliReader.Close()
                                End Try

                            End Using

                            ' Each post IBGE code is looked up only when both its city and state
                            ' are filled, and stays unset otherwise.
                            If Not String.IsNullOrWhiteSpace(notaLoteRps.PostoServicoClienteCidadePrestacao) AndAlso Not String.IsNullOrWhiteSpace(notaLoteRps.PostoServicoClienteEstadoPrestacao) Then
                                notaLoteRps.PostoServicoClienteIBGEPrestacao = Municipio.ObtemCodigoIbge(notaLoteRps.PostoServicoClienteCidadePrestacao, notaLoteRps.PostoServicoClienteEstadoPrestacao)
                            End If

                            If Not String.IsNullOrWhiteSpace(notaLoteRps.PostoServicoClienteCidadeIncidencia) AndAlso Not String.IsNullOrWhiteSpace(notaLoteRps.PostoServicoClienteEstadoIncidencia) Then
                                notaLoteRps.PostoServicoClienteIBGEIncidencia = Municipio.ObtemCodigoIbge(notaLoteRps.PostoServicoClienteCidadeIncidencia, notaLoteRps.PostoServicoClienteEstadoIncidencia)
                            End If

                            If Not String.IsNullOrWhiteSpace(notaLoteRps.PostoServicoClienteCidade) AndAlso Not String.IsNullOrWhiteSpace(notaLoteRps.PostoServicoClienteEstado) Then
                                notaLoteRps.PostoServicoClienteIBGE = Municipio.ObtemCodigoIbge(notaLoteRps.PostoServicoClienteCidade, notaLoteRps.PostoServicoClienteEstado)
                            End If

                        End If

                        ' Only notes that passed validation, and for GOVERNA got an AIDF number,
                        ' reach the list.
                        listaNotas.Add(notaLoteRps)
                    Next

                End Using
            End Using


            'caso tenha pelo menos um RPS com problema o número do lote será atualizado apenas no final
            If listaProblemasRPS.Count = 0 AndAlso Not loteJaGerado Then
                ' In resend mode the old batch's RPS and EnviosLoteRPS rows are deleted inside the
                ' batch transaction. This depends on numeroLoteComErro being filled, not on
                ' porLoteComErro. After it, the new batch number is saved. The block also runs
                ' when no notes were found.
                If Not String.IsNullOrWhiteSpace(numeroLoteComErro) Then
                    Using cmdDelRPS As New SqlCommand
                        cmdDelRPS.CommandText = "DELETE FROM RPS WHERE NumeroLote=@NumeroLote AND RPSProducao=@Ambiente AND CodEmpresa=@CodEmpresa; DELETE FROM EnviosLoteRPS WHERE NumeroLote=@NumeroLote AND LoteProducao=@Ambiente AND CodEmpresa=@CodEmpresa;"
                        cmdDelRPS.Connection = strConn2
                        cmdDelRPS.CommandTimeout = 10000
                        cmdDelRPS.Transaction = vTRANSACAO
                        cmdDelRPS.Parameters.AddWithValue("@NumeroLote", numeroLoteComErro)
                        cmdDelRPS.Parameters.AddWithValue("@Ambiente", Funcoes.dadosConfigurador.AmbienteProducao)
                        cmdDelRPS.Parameters.AddWithValue("@CodEmpresa", vCODEMPRESA)
                        cmdDelRPS.ExecuteNonQuery()
                    End Using
                End If

                'Atualizar a tabela de configurações para salvar o último lote gerado
                Funcoes.atualizaNumeroLote(Val(vCODEMPRESA), nLote)
            End If

            ' Normal exit. Any validation stop for a new batch has already emptied the list.
            Return listaNotas
        Catch sqlEx As SqlException
            ' Both handlers end the transaction and empty the list before showing their message,
            ' so a batch that failed part-way is never returned.
            Funcoes.finalizarSqlTransaction()
            listaNotas.Clear()
            'Numero 2627 é unique key (duplicado)
            If sqlEx.Number = 2627 Then
                MsgBox($"Não foi possível recuperar a chave para geração do lote.{vbNewLine}Tente novamente.", MsgBoxStyle.Information, "Atenção")
            Else
                MsgBox(Funcoes.GetExceptionInfo(sqlEx, "listarNotas"), MsgBoxStyle.Information, "Atenção")
            End If
        Catch ex As Exception
            ' Any other failure, such as a NULL deduct flag, a bad date or a zero quantity, ends
            ' here in the same way.
            Funcoes.finalizarSqlTransaction()
            listaNotas.Clear()
            MsgBox(Funcoes.GetExceptionInfo(ex, "listarNotas"), MsgBoxStyle.Information, "Atenção")
        End Try

        ' Reached only after one of the handlers. The success path returns inside the Try.
        Return listaNotas
    End Function

#End Region

End Class
End Namespace
