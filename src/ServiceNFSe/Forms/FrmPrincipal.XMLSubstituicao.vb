' Imports an XML file for a substitute NFS-e into the database. The file named in txtArquivo is
' parsed in one of two provider layouts to get the replaced note number and the new note's number,
' verification code, emission date, service value and taker name. The database is then checked
' before anything is written: the replaced NFS-e must exist, must have no active substitute, its
' RPS must be active and its outgoing invoice must no longer have status 'A'. Called with
' processar False, the method only adds a preview row to listaDados. Called with processar True,
' it writes a new batch row and a new RPS row, uses up a batch number, and links the replaced RPS
' to its substitute. The form's key, click and menu handlers sit alongside.
Imports ServiceNFSe.Classes
Imports ServiceNFSe.Util
Imports ServiceNFSe.SQL
Imports System.Security.Cryptography.Pkcs
Imports System.IO
Imports ServiceNFSe.Util.Enumeradores
Imports System.Net.Http
Imports System.Reflection
Imports ServiceNFSe.Relatorios

Namespace Forms
Partial Public Class FrmPrincipal
    Inherits System.Windows.Forms.Form

#Region "Métodos"

#Region "Métodos - XML"

    ''' <summary>
    ''' Looks up the NFS-e number of the active RPS with this number and series for the current
    ''' company. strConn1 must already be open. The result passes through NZ with 0, and 0 is also
    ''' what the caller gets when no row matches.
    ''' </summary>
    Private Function RecuperarNotaSubstituidaBancoDados(numeroRPS As Integer, serieRPS As String) As Integer

        Dim NumeroNotaSubstituida = 0
        'VERIFICA O BANCO DE DADOS PARA VER SE E NOTA...
        Using cmd As New SqlClient.SqlCommand("", strConn1)

            cmd.CommandText = "SELECT rps.NumeroNFSe 
                                    FROM rps 
                                    WHERE rps.StatusRps = 'A'
                                      AND rps.CodEmpresa = @CodEmpresa
                                      AND rps.NumeroRPS = @NumeroRPS
                                      AND rps.SerieRPS = @SerieRPS"
            cmd.Parameters.AddWithValue("@CodEmpresa", dadosEmpresa.CodEmpresa)
            cmd.Parameters.AddWithValue("@NumeroRPS", numeroRPS)
            cmd.Parameters.AddWithValue("@SerieRPS", serieRPS)
            cmd.CommandTimeout = 60
            Using ds = cmd.ExecuteReader

                ' Only the first matching row is read.
                If ds.HasRows Then
                    ds.Read()

                    NumeroNotaSubstituida = NZ(ds("NumeroNFSe"), 0)

                End If

            End Using

        End Using

        ' The caller turns this into text, so a miss becomes "0", and the substitution lookup then
        ' searches for NFS-e number "0".
        Return NumeroNotaSubstituida
    End Function

    ''' <summary>
    ''' Leitura do Arquivo XML de Substituição
    ''' </summary>
    Private Sub lerXMLsubstituicao(processar As Boolean)

        ' processar False validates and previews; processar True validates again and then writes.
        ' The same file is therefore read twice, once in each mode.
        gravarLogErrosProcessos("lerXMLsubstituicao", MethodBase.GetCurrentMethod().Name)

        ' Every field starts empty. If the provider falls in neither branch below, the database
        ' lookup runs with an empty replaced number and the import stops with the not-found
        ' message.
        Dim NumeroNfse As String = New String("")
        Dim NfseSubstituida As String = New String("")
        Dim CodVerificacao As String = New String("")
        Dim DataEmissao As String = New String("")
        Dim ValorNota As String = New String("")
        Dim RazaoSocial As String = New String("")
        Dim UrlAutenticidadeXML As String = New String("")
        Dim NumeroLote As String = New String("")
        Dim NumeroRPS As String = New String("")
        Dim NumeroNfseBanco As String = New String("")
        Dim DataEmissaoBanco As String = New String("")
        Dim ValorNotaBanco As String = New String("")
        Dim Planilha As String = New String("")
        Dim NomeCliente As String = New String("")
        ' Declared outside the Try so the Finally block can still close a reader that an exception
        ' left open.
        Dim ds As SqlClient.SqlDataReader = Nothing


        Try

            Using Xml As New DataSet

                ' ISSNET is listed in both conditions, so it always takes this first branch.
                If vPrestadora = Prestadora.GINFES OrElse vPrestadora = Prestadora.GNOTA OrElse vPrestadora = Prestadora.ISSNET OrElse vPrestadora = Prestadora.SAO_JOSE_DOS_PINHAIS Then

                    Dim doc As New System.Xml.XmlDocument()
                    Dim conteudoXml As String = ""
                    doc.Load(txtArquivo.Text.Trim)

                    ' XmlDocument.Load drops insignificant whitespace by default. OuterXml is
                    ' therefore a single run of tags, which lets the adjacent-tag patterns below
                    ' match even when the file was indented.
                    conteudoXml = doc.OuterXml

                    ' The rewritten XML goes to a temporary file, because ReadXml below reads it
                    ' back from disk rather than from the string. The chosen file is left as is.
                    Dim arquivoTemporario As String = Path.GetTempFileName()
                    ' GetTempFileName creates an empty file, which is removed before the writer
                    ' creates it again.
                    If File.Exists(arquivoTemporario) = True Then
                        File.Delete(arquivoTemporario)
                    End If

                    Dim objWr As New StreamWriter(arquivoTemporario)

                    ' An address element nested in an element of the same name is renamed to Rua,
                    ' in its opening and closing tags. This keeps DataSet schema inference from
                    ' seeing an Endereco table nested in itself. For example,
                    ' <ns3:Endereco><ns3:Endereco>X</ns3:Endereco><ns3:Numero>10 becomes
                    ' <ns3:Endereco><ns3:Rua>X</ns3:Rua><ns3:Numero>10. The third pattern covers
                    ' an empty Numero element.
                    If conteudoXml.Contains("<ns3:Endereco><ns3:Endereco>") Then conteudoXml = conteudoXml.Replace("<ns3:Endereco><ns3:Endereco>", "<ns3:Endereco><ns3:Rua>")
                    If conteudoXml.Contains("</ns3:Endereco><ns3:Numero>") Then conteudoXml = conteudoXml.Replace("</ns3:Endereco><ns3:Numero>", "</ns3:Rua><ns3:Numero>")
                    If conteudoXml.Contains("</ns3:Endereco><ns3:Numero/>") Then conteudoXml = conteudoXml.Replace("</ns3:Endereco><ns3:Numero/>", "</ns3:Rua><ns3:Numero/>")

                    ' Same renaming for layouts that use the tc prefix.
                    If conteudoXml.Contains("<tc:Endereco><tc:Endereco>") Then conteudoXml = conteudoXml.Replace("<tc:Endereco><tc:Endereco>", "<tc:Endereco><tc:Rua>")
                    If conteudoXml.Contains("</tc:Endereco><tc:Numero>") Then conteudoXml = conteudoXml.Replace("</tc:Endereco><tc:Numero>", "</tc:Rua><tc:Numero>")
                    If conteudoXml.Contains("</tc:Endereco><tc:Numero/>") Then conteudoXml = conteudoXml.Replace("</tc:Endereco><tc:Numero/>", "</tc:Rua><tc:Numero/>")

                    objWr.Write(conteudoXml)
                    objWr.Flush()
                    objWr.Close()

                    Try
                        ' The Finally block deletes the temporary file even when ReadXml throws,
                        ' and the exception still reaches the outer Catch.
                        Xml.ReadXml(arquivoTemporario)
                    Finally
                        File.Delete(arquivoTemporario)
                    End Try


                    'REALIZAR LEITURA DO XML DE SUBSTITUIÇÃO
                    NfseSubstituida = Funcoes.retornarCampoXml(Xml, "NfseSubstituida", 0, "Numero", False)
                    ' Both note numbers sit in a column called Numero, told apart only by the
                    ' table name: NfseSubstituida for the replaced note and IdentificacaoNfse for
                    ' the new one.
                    NumeroNfse = Funcoes.retornarCampoXml(Xml, "IdentificacaoNfse", 0, "Numero", False)
                    CodVerificacao = Funcoes.retornarCampoXml(Xml, "IdentificacaoNfse", 0, "CodigoVerificacao", False)
                    DataEmissao = Funcoes.retornarCampoXml(Xml, "Nfse", 0, "DataEmissao", False)
                    ValorNota = Funcoes.retornarCampoXml(Xml, "Valores", 0, "ValorServicos", False)
                    RazaoSocial = Funcoes.retornarCampoXml(Xml, "TomadorServico", 0, "RazaoSocial", False)

                ElseIf (vPrestadora = Prestadora.PORTO_ALEGRE) OrElse ((vPrestadora = Prestadora.PRONIM_WS) OrElse (vPrestadora = Prestadora.BH_WS) OrElse (vPrestadora = Prestadora.ERECHIM) OrElse (vPrestadora = Prestadora.ISSNET) OrElse (vPrestadora = Prestadora.ABACO) OrElse (vPrestadora = Prestadora.JOAO_PESSOA) OrElse (vPrestadora = Prestadora.BHISSDIGITAL)) Then

                    ' This layout is read straight from the chosen file, with no tag rewriting.
                    Xml.ReadXml(txtArquivo.Text.Trim)

                    'REALIZAR LEITURA DO XML DE SUBSTITUIÇÃO
                    If dadosEmpresa.Cidade = "MANAUS" Then
                        ' For this one city, the replaced number is not read from the XML. It is
                        ' found by looking up the RPS number and series from IdentificacaoRps. A
                        ' blank number makes Long.Parse throw, a value beyond Integer range makes
                        ' CInt overflow, and both end in the outer Catch.
                        NfseSubstituida = RecuperarNotaSubstituidaBancoDados(CInt(Long.Parse(Funcoes.retornarCampoXml(Xml, "IdentificacaoRps", 0, "Numero", False))), Funcoes.retornarCampoXml(Xml, "IdentificacaoRps", 0, "Serie", False)).ToString
                    Else
                        ' Everywhere else the replaced number is the NfseSubstituida column of the
                        ' InfNfse table.
                        NfseSubstituida = Funcoes.retornarCampoXml(Xml, "InfNfse", 0, "NfseSubstituida", False)
                    End If

                    NumeroNfse = Funcoes.retornarCampoXml(Xml, "InfNfse", 0, "Numero", False)
                    CodVerificacao = Funcoes.retornarCampoXml(Xml, "InfNfse", 0, "CodigoVerificacao", False)
                    DataEmissao = Funcoes.retornarCampoXml(Xml, "InfNfse", 0, "DataEmissao", False)
                    ValorNota = Funcoes.retornarCampoXml(Xml, "Valores", 0, "ValorServicos", False)

                    Dim NomeTagTomador = "TomadorServico"

                    ' These two providers name the taker table Tomador rather than TomadorServico.
                    If vPrestadora = Prestadora.ERECHIM OrElse vPrestadora = Prestadora.JOAO_PESSOA Then
                        NomeTagTomador = "Tomador"
                    End If

                    RazaoSocial = Funcoes.retornarCampoXml(Xml, NomeTagTomador, 0, "RazaoSocial", False)

                    ' The first provider group never reaches this point, so its
                    ' UrlAutenticidadeXML stays empty.
                    If vPrestadora = Prestadora.PRONIM_WS And Integracoes.PronimWs.ObtemUrlAutenticidadeAtravesRequisicao Then
                        UrlAutenticidadeXML = Integracoes.PronimWs.ObtemUrlAutenticidade(NumeroNfse, CodVerificacao)
                    Else
                        ' Placeholders in the configured template are replaced by the note's
                        ' values. A template "v={CV};n={NFSE}" with code ABC and note 15 gives
                        ' "v=ABC;n=15". A blank template gives an empty URL.
                        UrlAutenticidadeXML = If(Not String.IsNullOrWhiteSpace(dadosConfigurador.UrlAutenticidade), dadosConfigurador.UrlAutenticidade.Replace("{CV}", CodVerificacao).Replace("{CNPJ}", dadosEmpresa.CNPJ).Replace("{IM}", dadosEmpresa.IM).Replace("{NFSE}", NumeroNfse), String.Empty)
                    End If

                End If

            End Using

            ' An empty avisoConsulta means every check has passed. The first non-empty value stops
            ' the import.
            Dim avisoConsulta As String = String.Empty

            Using cmd As New SqlClient.SqlCommand()


                ' Joins the replaced note's RPS to its outgoing invoice on number, series and
                ' company. NumeroNFSeSubstituta is filled only when an active RPS carries the
                ' number recorded in NFSeSubstituta, so a blank value means no active substitute
                ' exists.
                cmd.CommandText = "SELECT r.*, 
                                              nfs.NomeCliente, 
                                              nfs.Empresa, 
	                                          nfs.Planílha, 
	                                          nfs.NúmeroNota, 
	                                          nfs.Série, 
	                                          nfs.DataEmissão, 
	                                          nfs.Cidade, 
	                                          nfs.ValorNF, 
	                                          nfs.Status,
	                                          nfs.PlaSubstituta, 
	                                          nfs.PlaSubstituída,
	                                          (SELECT nfsSubstituta.NúmeroNota
	                                           FROM NotasFiscaisSaída nfsSubstituta 
                                               WHERE nfsSubstituta.Planílha = nfs.PlaSubstituta 
                                                 AND nfsSubstituta.Status = 'A') AS NumeroNotaSubstituta,	   	   
	                                          (SELECT rpsSubstituta.NumeroNFSe
	                                           FROM RPS rpsSubstituta
                                               WHERE rpsSubstituta.NumeroNFSe = r.NFSeSubstituta
                                                 AND rpsSubstituta.StatusRps = 'A'
                                                 AND rpsSubstituta.CodEmpresa = r.CodEmpresa) AS NumeroNFSeSubstituta
                                       FROM RPS r
                                       INNER JOIN NotasFiscaisSaída nfs ON r.NumeroRPS  = nfs.NúmeroNota 
                                                                       AND r.SerieRPS   = nfs.Série 
                                                                       AND r.CodEmpresa = nfs.Empresa
                                       WHERE r.NumeroNFSe = @NumeroNfse
                                         AND r.CodEmpresa = @CodEmpresa 
                                         AND r.SerieRPS   = @SerieRPS;"
                cmd.Connection = strConn1
                cmd.Parameters.AddWithValue("@NumeroNfse", NfseSubstituida)
                cmd.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                cmd.Parameters.AddWithValue("@SerieRPS", vSERIE)
                ' Assigned to the outer ds so the Finally block closes it if a later step throws.
                ds = cmd.ExecuteReader
                If ds.HasRows Then

                    ds.Read()

                    ' The checks run in order and the first match wins. The question is asked only
                    ' in preview. During processing this case falls through to the status checks,
                    ' because NumeroNFSeSubstituta is blank. The default button is No, so pressing
                    ' Enter cancels.
                    If (Not String.IsNullOrWhiteSpace(ds("NFSeSubstituta").ToString()) AndAlso String.IsNullOrWhiteSpace(ds("NumeroNFSeSubstituta").ToString())) And processar = False Then
                        'EXISTE NFSE SUBSTITUTA COM STATUS CANCELADO.
                        If MsgBox(String.Format("A NFS-e número '{0}' já foi substituída pela NFS-e número '{1}', porém não foi encontrado registro da nota substituta.{2} Deseja continuar?", ds("NumeroNFSe"), ds("NFSeSubstituta"), vbNewLine), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then
                            avisoConsulta = String.Format("Não foi encontrado o registro NFS-e substituta número '{0}'.", ds("NFSeSubstituta"))
                        End If

                    ElseIf Not String.IsNullOrWhiteSpace(ds("NumeroNFSeSubstituta").ToString()) Then
                        'EXISTE RPS SUBSTITUTO COM STATUS ATIVO
                        avisoConsulta = String.Format("A NFS-e número '{0}' já foi subistituida pela NFS-e número {1}'.", ds("NumeroNFSe"), ds("NumeroNFSeSubstituta"))

                    ElseIf Not ds("StatusRps").ToString().Equals("A") Then
                        'O RPS NÃO ESTÁ ATIVO
                        avisoConsulta = String.Format("O RPS número '{0}' não está ativo.'", ds("NumeroRPS"))

                    ElseIf ds("Status").ToString().Equals("A") Then
                        'A RPS DEVE ESTAR CANCELADA NO SERVICE.
                        avisoConsulta = String.Format("A nota número '{0}' deve estar cancelada no Service.'", ds("NumeroRPS"))
                    End If

                    ' Values are copied only when no check failed.
                    If String.IsNullOrWhiteSpace(avisoConsulta) Then
                        NumeroLote = ds("NumeroLote").ToString
                        NumeroRPS = ds("NumeroRPS").ToString
                        NumeroNfseBanco = ds("NumeroNFSe").ToString
                        DataEmissaoBanco = ds("DataEmissaoNFSe").ToString
                        ' PlaSubstituta points to the invoice sheet of the substitute note. An
                        ' empty value sends the import to the closing message instead of writing
                        ' anything.
                        Planilha = ds("PlaSubstituta").ToString
                        NomeCliente = ds("NomeCliente").ToString
                        ' CDec parses the stored value in the current culture, and Format gives
                        ' exactly two decimals, for example 1500 becomes 1500,00 in a comma
                        ' culture.
                        ValorNotaBanco = Format(CDec(ds("ValorNF").ToString), "0.00")
                    End If
                Else
                    ' Reached when no RPS with this NFS-e number, company and series joins to an
                    ' invoice.
                    avisoConsulta = String.Format("Não foi encontrada a NFS-e substituída de Número '{0}'.", NfseSubstituida)
                End If
                ' Closed before the next command, because an open reader keeps strConn1 busy.
                ds.Close()
            End Using

            ' Any warning clears the chosen file and leaves without writing.
            If Not String.IsNullOrWhiteSpace(avisoConsulta) Then
                MsgBox(avisoConsulta & vbNewLine & "Importação Cancelada, verifique!", MsgBoxStyle.Information, "Atenção")
                txtArquivo.Text = ""
                Exit Sub
            End If

            If Not String.IsNullOrWhiteSpace(Planilha) Then
                Dim PlanilhaExcel As String = New String("")
                Dim NumeroNota As String = New String("")
                Dim SerieRPS As String = New String("")
                Dim DataEmissaoRPS As String = New String("")
                Dim CidadeRPS As String = New String("")
                Dim EstadoRPS As String = New String("")
                Dim ValorNotaExiste As String = New String("")

                Using cmd As New SqlClient.SqlCommand()

                    ' Fetches the substitute invoice: same company and series, the sheet found
                    ' above, and any status except cancelled.
                    cmd.CommandText = "SELECT Planílha, NúmeroNota, Série, DataEmissão, Cidade, Estado, ValorNF, PlaSubstituta, PlaSubstituída FROM NotasFiscaisSaída WHERE Empresa=@CodEmpresa AND Série=@SerieRps AND Planílha=@Planilha AND Status <> 'C';"
                    cmd.Connection = strConn1
                    cmd.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                    cmd.Parameters.AddWithValue("@SerieRps", vSERIE)
                    cmd.Parameters.AddWithValue("@Planilha", Planilha)
                    ds = cmd.ExecuteReader
                    ' With no row, every field stays empty, and the value check below then
                    ' compares against empty text.
                    If ds.HasRows Then
                        ds.Read()
                        PlanilhaExcel = ds("Planílha").ToString
                        NumeroNota = ds("NúmeroNota").ToString
                        SerieRPS = ds("Série").ToString
                        DataEmissaoRPS = ds("DataEmissão").ToString
                        CidadeRPS = ds("Cidade").ToString
                        EstadoRPS = ds("Estado").ToString
                        ValorNotaExiste = Format(CDec(ds("ValorNF").ToString), "0.00")
                    End If
                    ' Closed here so the following commands can use the same connection.
                    ds.Close()
                End Using

                ' This compares text. The stored value is formatted "0.00" in the current
                ' culture, and the XML value, read with a dot as decimal separator, is formatted
                ' the same way. For example, 1500 stored and "1500", "1500.0" or "1500.00" in the
                ' XML all give the same text. An XML value that does not parse only has its dot
                ' swapped for a comma.
                Dim valorXml As Decimal
                ' AllowDecimalPoint alone rejects a sign or a thousands separator. "1,500.00"
                ' fails to parse and is compared as "1,500,00".
                If Not ValorNotaExiste.Equals(If(Decimal.TryParse(ValorNota, System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, valorXml), Format(valorXml, "0.00"), ValorNota.Replace(".", ","))) Then
                    avisoConsulta = String.Format("O valor R${0} da RPS Substituta {1} não confere com o valor R${2} informado no xml!", ValorNotaExiste, NumeroNota, ValorNota.Replace(".", ","))
                End If


                If Not String.IsNullOrWhiteSpace(avisoConsulta) Then
                    MsgBox(avisoConsulta & vbNewLine & "Importação Cancelada, verifique!", MsgBoxStyle.Information, "Atenção")
                    txtArquivo.Text = ""
                    Exit Sub
                End If

                ' Preview row: the new note, taker and XML value, with the replaced number, stored
                ' customer and stored value as a subitem. Refresh paints it straight away.
                If Not processar Then
                    listaDados.Items.Add(NumeroNfse & " / " & RazaoSocial & " / R$ " & ValorNota.Replace(".", ",")).SubItems.Add(NfseSubstituida & " / " & NomeCliente & " / R$ " & ValorNotaBanco.Replace(".", ","))
                    Me.Refresh()
                End If

                ' Order matters. The batch number is taken first, then the batch row and the RPS
                ' row that use it are stored, the number is passed to atualizaNumeroLote, and the
                ' old rows are linked last.
                If processar Then

                    'Pesquisar e o numero do LOTE
                    Dim vNumeroLote As String = UltimoNumeroLoteDisponivel(vCODEMPRESA)

                    ' The next send code is the table's highest plus one. NZ with 0 makes an empty
                    ' table start at 1, and a highest value of 41 gives 42.
                    Dim vCodEnvioLoteRPS As String = NZ(pesquisa("MAX(CodEnvioLoteRPS)", "EnviosLoteRPS", ""), 0) + 1

                    Using cmdLote As New SqlClient.SqlCommand()
                        cmdLote.CommandText = "INSERT INTO EnviosLoteRps (NumeroLote, DataRecebimento, CodEmpresa, Status, MensagemErro, LoteProducao, NomeUsuario, CodEnvioLoteRPS) VALUES (@NumeroLote, @DataRecebimento, @CodEmpresa, @Status, @MensagemErro, @Ambiente, @Usuario, @CodEnvioLoteRPS);"
                        cmdLote.Connection = strConn1
                        cmdLote.Parameters.AddWithValue("@NumeroLote", vNumeroLote)
                        cmdLote.Parameters.AddWithValue("@DataRecebimento", Now)
                        cmdLote.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                        cmdLote.Parameters.AddWithValue("@Status", "NFS-e Gerada")
                        ' For this one city, the batch message also names the RPS of the replaced
                        ' note.
                        Dim referenteRps As String = If(dadosEmpresa.Cidade = "MANAUS", $"; Referente ao RPS {NumeroRPS} ", String.Empty)
                        cmdLote.Parameters.AddWithValue("@MensagemErro", "NFS-e Substituída: " & NfseSubstituida & referenteRps)
                        cmdLote.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                        cmdLote.Parameters.AddWithValue("@Usuario", vNOMEUsuario)
                        cmdLote.Parameters.AddWithValue("@CodEnvioLoteRPS", vCodEnvioLoteRPS)
                        cmdLote.ExecuteNonQuery()
                    End Using

                    Using cmdRps As New SqlClient.SqlCommand()
                        cmdRps.CommandText = "INSERT INTO RPS (CodEnvioLoteRPS, NumeroRps, SerieRps, NumeroLote, NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, DataCompetencia, StatusRps, RPSProducao, CodEmpresa, NFSeSubstituida, UrlNfse) VALUES (@CodEnvioLoteRPS, @NumeroRPS, @SerieRPS, @NumeroLote, @NumeroNfse, @CodigoVerificacao, @DataEmissaoNfse, @Competencia, @StatusRPS, @RPSProducao, @CodEmpresa, @NfseSubstituida, @UrlNfse);"
                        cmdRps.Connection = strConn1
                        cmdRps.Parameters.AddWithValue("@CodEnvioLoteRPS", vCodEnvioLoteRPS)
                        ' Number and series come from the substitute invoice in the database, not
                        ' from the XML.
                        cmdRps.Parameters.AddWithValue("@NumeroRPS", NumeroNota)
                        cmdRps.Parameters.AddWithValue("@SerieRPS", SerieRPS)
                        cmdRps.Parameters.AddWithValue("@NumeroLote", vNumeroLote)
                        cmdRps.Parameters.AddWithValue("@NumeroNfse", NumeroNfse)
                        cmdRps.Parameters.AddWithValue("@CodigoVerificacao", CodVerificacao)
                        cmdRps.Parameters.AddWithValue("@DataEmissaoNfse", DataEmissao)
                        ' The competence is the emission month as MM-yyyy. CDate parses
                        ' DataEmissao in the current culture, and text it cannot read throws into
                        ' the outer Catch.
                        cmdRps.Parameters.AddWithValue("@Competencia", CDate(DataEmissao).ToString("MM-yyyy"))
                        cmdRps.Parameters.AddWithValue("@StatusRPS", "A")
                        cmdRps.Parameters.AddWithValue("@RPSProducao", dadosConfigurador.AmbienteProducao)
                        cmdRps.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                        cmdRps.Parameters.AddWithValue("@NfseSubstituida", NfseSubstituida)
                        cmdRps.Parameters.AddWithValue("@UrlNfse", UrlAutenticidadeXML)
                        cmdRps.ExecuteNonQuery()
                    End Using

                    atualizaNumeroLote(vCODEMPRESA, vNumeroLote)

                    Using cmdUpdate As New SqlClient.SqlCommand()
                        ' Two statements. The first sets a message on the replaced note's original
                        ' batch, which is NumeroLote from the database, not the new batch. The
                        ' second stores the new number in NFSeSubstituta on the replaced RPS. The
                        ' check near the top reads that link, so importing the same file again
                        ' stops with the already-substituted message.
                        cmdUpdate.CommandText = "UPDATE EnviosLoteRPS SET MensagemErro=@MensagemErro WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa AND Status=@Status; UPDATE RPS SET NFSeSubstituta=@NfseSubstituta WHERE NumeroLote=@NumeroLote AND CodEmpresa=@CodEmpresa AND SerieRPS=@SerieRPS AND StatusRps=@StatusRps AND NumeroNFSe=@NumeroNfse;"
                        cmdUpdate.Connection = strConn1
                        cmdUpdate.Parameters.AddWithValue("@MensagemErro", "Existe(m) NFS-e(s) Substituída(s) neste lote.")
                        cmdUpdate.Parameters.AddWithValue("@NumeroLote", NumeroLote)
                        cmdUpdate.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                        cmdUpdate.Parameters.AddWithValue("@SerieRPS", vSERIE)
                        cmdUpdate.Parameters.AddWithValue("@Status", "NFS-e Gerada")
                        cmdUpdate.Parameters.AddWithValue("@NfseSubstituta", NumeroNfse)
                        cmdUpdate.Parameters.AddWithValue("@StatusRps", "A")
                        cmdUpdate.Parameters.AddWithValue("@NumeroNfse", NfseSubstituida)
                        cmdUpdate.ExecuteNonQuery()
                    End Using

                End If

            Else
                ' Reached when the replaced note is valid but no substitute invoice sheet is
                ' recorded for it.
                MsgBox(String.Format("Não foi possível encontrar os dados da Nota Substituta, favor verificar se foi realizado a Busca da nota {0} para substituição", NumeroRPS), MsgBoxStyle.Information, "Atenção")
            End If

        Catch ex As Exception
            ' Every exception, including parse failures and overflow from the XML fields, ends
            ' here as a message. Rows already inserted stay as they are.
            MsgBox(GetExceptionInfo(ex, "lerXMLsubstituicao"), MsgBoxStyle.Information, "Atenção")
        Finally

            ' With ds still Nothing, Not of a null Boolean gives Nothing, which If treats as
            ' False, so Close is skipped.
            If Not ds?.IsClosed Then
                ds.Close()
            End If
        End Try

    End Sub

#End Region

#Region "Métodos - Outros"

    ''' <summary>
    ''' Somente a Abaco possui o Webservice com suporte a consulta de situação da nota
    ''' </summary>
    Private Function PrestadoraConsultaSituacao(prestadoraAtual As Prestadora) As Boolean

        ' True only for the one provider compared here.
        Return prestadoraAtual.Equals(Prestadora.ABACO)

    End Function

#End Region

#End Region

#Region "Componentes"

    Private Sub cbxEmpresas_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs)
        ' Marking every key handled leaves selection from the list as the only way to change the
        ' value.
        e.Handled = True
    End Sub

    Private Sub cbxEmpresaConsulta_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = True
    End Sub

    Private Sub txtNumeroNota_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs)
        ' Lets through digits and backspace only. Char.IsNumber also accepts non-ASCII numeric
        ' characters, and pasted text does not pass through KeyPress.
        If Not Char.IsNumber(e.KeyChar) And e.KeyChar <> vbBack Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the list of whichever of the two combos has focus when the click arrives.
    ''' </summary>
    Private Sub cbxEmpresas_Click(sender As Object, e As EventArgs)
        If cbxEmpresas.Focused Then
            cbxEmpresas.DroppedDown = True
        End If
        If cbxServicos.Focused Then
            cbxServicos.DroppedDown = True
        End If
    End Sub

#End Region

#Region "Menus"

    Private Sub mnuLocalizarLote_Click(sender As Object, e As EventArgs) Handles mnuLocalizarLote.Click
        novoForm(FrmLocalizarLote, Nothing)
    End Sub

    Private Sub mnuImprimirRPS_Click(sender As Object, e As EventArgs) Handles mnuImprimirRPS.Click

        If listaDados.SelectedItems.Count > 0 Then
            ' The second column of the first selected row must hold text that CInt can read as a
            ' number. The selection is cleared after the report is produced.
            LayoutEspelhoNotaPadrao.GerarRelatorioRps(CInt(listaDados.SelectedItems(0).SubItems(1).Text), "RPS", vCODEMPRESA, dadosConfigurador.AmbienteProducao, True, "", "")
            listaDados.SelectedItems.Clear()
        Else
            MsgBox("Selecione um Lote na Lista.", MsgBoxStyle.Information, "Informação")
        End If
    End Sub


#End Region

End Class
End Namespace
