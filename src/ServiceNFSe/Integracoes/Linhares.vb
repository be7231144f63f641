' Builds a fixed-width text file of service invoice records (RPS) for one company, series and note
' range, and registers the batch in the EnviosLoteRps and RPS tables. Notes already present in RPS
' for the same environment are left out of the query. Each remaining note yields four records, and
' the set is framed by one header and one trailer, all numbered by a running eight-digit sequence.
' Reads go through strConn1, while the batch and RPS inserts run in vTRANSACAO on strConn2, so a
' validation failure rolls them back, deletes the file and returns an empty string. On success the
' text is written in ISO-8859-1, atualizaNumeroLote is called and the file path is returned.
Imports System.Data.SqlClient
Imports System.IO
Imports ServiceNFSe.Util
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Funcoes
Imports ServiceNFSe.Util.NFSe
Imports ServiceNFSe.Models.ViewModels
Imports ServiceNFSe.Util.BancoDeDados
Imports ServiceNFSe.Util.Criptografia
Imports ServiceNFSe.Util.Parametros

Namespace Integracoes
''' <summary>
''' Linhares holds a single shared function with no instance state; it works through values defined
''' outside the class, such as strConn1, strConn2, vTRANSACAO, vCODEMPRESA, dadosConfigurador and
''' dadosEmpresa.
''' </summary>
Public Class Linhares
    ''' <summary>
    ''' Função para [GerarTXTNotasFiscais] 
    ''' </summary>
    ''' <param name="codEmpresa"></param>
    ''' <param name="serie"></param>
    ''' <param name="notaInicial"></param>
    ''' <param name="notaFinal"></param>
    ''' <returns></returns>
    Public Shared Function EnviarLoteRpsEnvio(codEmpresa As Integer, serie As String, notaInicial As String, notaFinal As String, Optional numeroLoteComErro As String = "") As String

        ' Holds the output path and is the return value; the Catch resets it to an empty string,
        ' and the early exits return "" directly, so callers get an empty string whenever no file
        ' was produced.
        Dim STR_CAMINHO_TXT As String = ""

        Dim vCGC As String = ""
        Dim vInscMun As String = ""
        Dim vCodCidade As String = ""
        Dim vCidade As String = ""
        Dim vEstado As String = ""

        Dim STR_SQL_LOTE As String = ""

        Dim vCodItemListaServico As String = ""
        Dim vNaturezaDeOperacao As String = ""
        Dim vRegimeEspecialTributacao As String = ""
        Dim vNomeFantasia As String = ""
        Dim vComplementoEndereco As String = ""
        Dim vEmail As String = ""
        Dim vAliquota As String = ""
        Dim vValorServico As String = ""
        Dim vVlrPISRetido As String = ""
        Dim vVlrCOFINSRetido As String = ""
        Dim vVlrCSLLRetido As String = ""
        Dim vVlrINSSRetido As String = ""
        Dim vVlrIRRFRetido As String = ""
        Dim vVlrIssRetido As String = ""
        Dim vISSRetidoNota As String = ""
        Dim vPISRetidoCliente As String = ""
        Dim vIRRFRetidoCliente As String = ""
        Dim vCSLLRetidoCliente As String = ""
        Dim vINSSRetidoCliente As String = ""
        Dim vCOFINSRetidoCliente As String = ""
        Dim vBaseDosCalculos As String = ""
        Dim vTpISS As String = ""
        Dim vCodigoItemListaServico As String = ""   ''*

        Dim CodigoTributacaoMunicipio As String = ""

        Dim vCodCidadeTom As String = ""
        Dim vRazaoSocialTom As String = ""
        Dim vDescricaoServico As String = ""
        Dim vObservacao As String = ""
        Dim vNumeroNota As String = ""
        Dim vSerieNota As String = ""
        Dim vSituacao As String = ""
        Dim vCPFCNPJTom As String = ""
        Dim vLogradouroTom As String = ""
        Dim vBairroTom As String = ""
        Dim vUFTom As String = ""
        Dim vCidadeTom As String = ""
        Dim vCepTom As String = ""

        Dim vSimples As Boolean
        Dim vSimplesFederal As Boolean
        Dim vCNAE As String = ""

        Dim NumeroEndereco As String = ""

        Dim NumeroLoteAux As Integer = 0

        ' The lot number is taken before any write; it names the text file and is stored in
        ' EnviosLoteRps and in every RPS row, and atualizaNumeroLote receives it only after the
        ' file is complete.
        NumeroLoteAux = UltimoNumeroLoteDisponivel(codEmpresa)
        ' The envio key is the current maximum CodEnvioLoteRPS plus one, read before the
        ' transaction opens; a highest key of 41 gives 42, used for the EnviosLoteRps row and
        ' every RPS row of this run.
        Dim CodigoSeqEnvio As Integer = NZ(pesquisa("MAX(CodEnvioLoteRPS)", "EnviosLoteRPS", ""), 0) + 1
        Dim whereRps As String = ""

        ' Val drops leading zeros and stops at the first non-numeric character, so "000150"
        ' becomes "150", "12a3" becomes "12" and "abc" becomes "0"; the numbers then go unquoted
        ' into the SQL text.
        notaInicial = Val(notaInicial).ToString()
        notaFinal = Val(notaFinal).ToString()
        ' Single quotes are doubled because the series is placed inside quoted SQL literals here,
        ' in the exclusion subquery and in the header period query.
        serie = serie.Trim().Replace("'", "''")

        ' Selects notes of the company and series in the inclusive range with a positive ISS base,
        ' joined to their client; the trailing * returns every column of both tables, which is
        ' where later lookups by name such as Status, VISS, TextoNF1 or Fantasia come from.
        STR_SQL_LOTE = String.Format("SELECT NFS.Empresa, 
                              NFS.Cliente, 
                              NFS.DataEmissão, 
                              NFS.NomeCliente, 
                              NFS.CGCCPF, 
                              NFS.Inscrição, 
                              CAST(NFS.NúmeroNota As Numeric(18,0)) As NúmeroNota, 
                              NFS.Série, 
                              NFS.ValorNF, 
                              NFS.BaseISS, /*AR243327*/
                              ISNULL(CLI.InscriçãoMunicipal, '') AS InscMunicipal,
                              CLI.CGCCPF AS CGCCPFcli, 
                              CLI.Endereço AS EndereçoCli, 
                              CLI.Bairro AS BairroCli, 
                              CLI.Cidade AS CidadeCli, 
                              CLI.Estado AS EstadoCli, 
                              CLI.CEP AS CEPCli, 
                              CLI.TpISS,
                              NFS.CodTipoServiço, 
                              * 
                       FROM NotasFiscaisSaída AS NFS 
                       INNER JOIN  Clientes AS CLI ON NFS.Cliente = CLI.CodCliente 
                       WHERE NFS.NúmeroNota >= {0}
                         AND NFS.NúmeroNota <= {1}
                         AND Isnull(NFS.BaseISS,0) > 0 
                          AND NFS.Empresa = {2}
                         AND NFS.Série = '{3}'
                       ORDER BY NFS.NúmeroNota", notaInicial, notaFinal, Val(codEmpresa), serie)

        '*** EXCLUI NOTAS QUE JA FORAM EXTRAIDAS ***
        '*******************************************
        whereRps = String.Format("SELECT CAST(NFS.NúmeroNota AS Numeric(18,0)) AS NúmeroNota 
                               From NOTASFISCAISSAÍDA AS NFS 
                               INNER JOIN CLIENTES AS CLI ON NFS.Cliente = CLI.CodCliente 
                               WHERE Isnull(NFS.BaseISS,0) > 0  
                                 AND NFS.NúmeroNota >= {0}
                                 AND NFS.NúmeroNota <= {1}
                                 AND NFS.Série = '{2}' 
                                 AND NFS.Empresa = {3}", notaInicial, notaFinal, serie, codEmpresa)

        ' whereRps repeats the note filter as a subquery; this count asks how many of those note
        ' numbers are already stored in RPS for the current environment (True or False as text)
        ' under vCODEMPRESA, the shared company code rather than the codEmpresa argument.
        Dim vSql As String = String.Format("SELECT Count(*) as QtdReg 
                                            FROM RPS 
                                           WHERE NumeroRPS IN ({0}) 
                                             AND RPSProducao = '{1}' 
                                             AND CodEmpresa = {2}", whereRps, dadosConfigurador.AmbienteProducao.ToString(), vCODEMPRESA)

        Dim CheckQtdRPSCadastrada As DataRowCollection = DirectCast(NZ(retornarResultadoSELECT(vSql), Nothing), DataRowCollection)

        ' Only when at least one note was already extracted is the main query narrowed; otherwise
        ' it runs unchanged.
        If CheckQtdRPSCadastrada IsNot Nothing AndAlso CheckQtdRPSCadastrada(0)("QtdReg") > 0 Then
            vSql = String.Format("SELECT NumeroRPS 
                                      FROM RPS
                                      WHERE NumeroRPS IN ({0}) 
                                        AND RPSProducao = '{1}'
                                        AND CodEmpresa = {2}", whereRps, dadosConfigurador.AmbienteProducao.ToString(), vCODEMPRESA)

            ' The NOT IN filter is spliced in by replacing the exact text "ORDER BY
            ' NFS.NúmeroNota", so that text in STR_SQL_LOTE has to stay identical for the
            ' exclusion to apply. Example: notes 100 to 105 with 101 and 102 already in RPS leave
            ' 100, 103, 104 and 105.
            STR_SQL_LOTE = STR_SQL_LOTE.Replace("ORDER BY NFS.NúmeroNota", String.Format("  AND NFS.NúmeroNota NOT IN ({0}) ORDER BY NFS.NúmeroNota ", vSql))
        End If

        vNUMEROLOTE = NumeroLoteAux
        Dim cmdRpsLote As New SqlCommand
        Dim cmdPesEmp As New SqlCommand
        Dim cmdPesNumSEQENVIO As New SqlCommand
        Dim cmdRecVerdi As New SqlCommand

        Dim rst As New DataTable
        Dim rstEmpresa As New DataTable
        Dim STR_SQL As String = ""
        Dim fs As FileStream = Nothing
        Dim arq As StreamWriter = Nothing

        ' Any exception from here closes the file streams, calls finalizarSqlTransaction, clears
        ' the path and shows the error; the Finally disposes the tables and commands on every
        ' path, the early Return statements included.
        Try
            Dim STR_SQL1_LOTE As String = String.Format("Select CGC, 
                                                   InscriçãoMunicipal, 
                                                   Simples,                                                     
                                                   CNAE, 
                                                   SimplesFederal, 
                                                   Município, 
                                                   UF 
                                            From Empresas 
                                            Where CodEmpresa = {0}", codEmpresa)
            cmdPesEmp = New SqlCommand(STR_SQL1_LOTE, strConn1)
            rstEmpresa.Load(cmdPesEmp.ExecuteReader)


            ' With several Empresas rows the last one wins; with none, CGC, municipal registration
            ' and city stay empty, and those empty values flow into the file name, the header and
            ' the provider city code.
            For Each linha In rstEmpresa.Rows
                vCGC = LimpaCaracteres(linha("CGC").ToString)
                ' Cut to 26 characters, the width of the municipal registration field in the
                ' header record.
                vInscMun = Left(LimpaCaracteres(NZ(linha("InscriçãoMunicipal"), "")), 26)
                vCidade = Trim(linha("Município").ToString)
                vEstado = Trim(linha("Uf").ToString)
                vSimples = NZ(linha("Simples"), 0)
                vSimplesFederal = NZ(linha("SimplesFederal"), 0)
                vCNAE = LimpaCaracteres(NZ(linha("CNAE"), ""))
            Next

            ' The name is "envio_" followed by the cleaned CGC and the lot number with no
            ' separator; CGC digits 12345678000190 and lot 57 give envio_1234567800019057.txt. A
            ' leftover file with that name is deleted first.
            Dim nomeArquivoTxt As String = "envio_" & vCGC & NumeroLoteAux & ".txt"
            STR_CAMINHO_TXT = PATH_EnviosLoteRps & nomeArquivoTxt

            If File.Exists(STR_CAMINHO_TXT) Then File.Delete(STR_CAMINHO_TXT)

            ' Provider city code, compared later with the client's city code to decide local
            ' versus outside-city taxation, and written in record 2 for every type other than "2".
            vCodCidade = Municipio.ObtemCodigoIbge(vCidade, vEstado)

            ' Company defaults: the service item used when a note has no CodTipoServiço, the
            ' operation nature used when a client has no TpISS, and the regime code written into
            ' the header.
            vCodItemListaServico = NZ(pesquisa("CodItemListaServico", "ParametrosNFSe", "CodEmpresa=" & Val(codEmpresa)), "")
            vNaturezaDeOperacao = NZ(pesquisa("NaturezaOperacao", "ParametrosNFSe", "CodEmpresa=" & Val(codEmpresa)), "")
            vRegimeEspecialTributacao = NZ(pesquisa("RegimeTributacao", "ParametrosNFSe", "CodEmpresa=" & Val(codEmpresa)), "")

            'NUMERO ENVIO
            BancoDeDados.NovaConexao(DadosConfigIni.ObtemConexaoBancoMySettings(), 2)
            ' The transaction on the second connection covers the EnviosLoteRps insert and every
            ' RPS insert; the validation exits call Rollback on it, while the no-rows exit and the
            ' Catch call finalizarSqlTransaction.
            vTRANSACAO = strConn2.BeginTransaction(IsolationLevel.ReadUncommitted)

            ' The envio row stores the environment as the text of AmbienteProducao and the current
            ' local time; it is inserted before the notes are read, so even a run with no notes
            ' writes it inside the transaction.
            Dim strSqlRPS As String = "INSERT INTO EnviosLoteRps (CodEnvioLoteRPS, NumeroLote, CodEmpresa, LoteProducao, DataRecebimento) " &
                                      "VALUES (" & CodigoSeqEnvio & "," & NumeroLoteAux & "," & codEmpresa & ",'" & dadosConfigurador.AmbienteProducao.ToString() & "', '" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "')"

            cmdPesNumSEQENVIO = New SqlCommand(strSqlRPS, strConn2, vTRANSACAO)
            cmdPesNumSEQENVIO.ExecuteNonQuery()

            cmdRpsLote = New SqlCommand(STR_SQL_LOTE, strConn1)
            rst.Load(cmdRpsLote.ExecuteReader)

            ' CStr makes the count text and VB compares it numerically with 0, so this branch runs
            ' only when the query returned no rows.
            If CStr(rst.Rows.Count) = 0 Then
                finalizarSqlTransaction()
                MsgBox("Nenhum resultado encontrado!", MsgBoxStyle.Critical, "Informação")
                Return ""
            End If

            ' The file is opened only after at least one note was found; OpenOrCreate keeps any
            ' existing bytes, which the final SetLength deals with.
            fs = New FileStream(STR_CAMINHO_TXT, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            arq = New StreamWriter(fs, System.Text.Encoding.GetEncoding("ISO-8859-1"))

            Dim juncao As String = ""
            ' Numbers every line from 1. The header takes 1, each note takes four values (records
            ' 2, 3, 4 and 5) and the trailer the last, so three notes end with trailer number
            ' 00000014.
            Dim sequencial As Integer = 1

            For Each Linha As DataRow In rst.Rows

                vNumeroNota = Linha("NúmeroNota")
                vSerieNota = Linha("Série").ToString.Trim

                ' Only status "A" stays active; any other status, blank included, is written as
                ' cancelled.
                vSituacao = If(Trim(Linha("Status").ToString) = "A", "A", "C")
                Dim vDataPrestServicos As String = String.Concat(Format(Linha("DataEmissão"), "yyyy-MM-dd"), "T00:00:00")

                Dim vInscMunTom As String = Left(LimpaCaracteres(NZ(Trim(Linha("InscMunicipal").ToString), "")), 8)
                ' After LimpaCaracteres, a document of exactly 11 characters is tagged "Cpf" and
                ' anything else "Cnpj"; record 3 turns the tag into document type 1 or 2 and
                ' strips it.
                vCPFCNPJTom = If(LimpaCaracteres(Trim(Linha("CGCCPFcli")).ToString).Length = 11, "Cpf" & LimpaCaracteres(Trim(Linha("CGCCPFcli").ToString)), "Cnpj" & LimpaCaracteres(Trim(Linha("CGCCPFcli"))))
                ' Taken from BaseISS when AdicionaAcrescimoFinanceiroBaseISS is on, otherwise from
                ' ValorNF, as "0.00" text in the current culture; 1234.5 gives "1234,50" with a
                ' comma separator.
                vValorServico = Format(NZ(If(dadosEmpresa.AdicionaAcrescimoFinanceiroBaseISS, Linha("BaseISS"), Linha("ValorNF")), 0), "0.00")
                vVlrPISRetido = Format(NZ(Linha("VPIS"), 0), "0.00")
                vVlrCOFINSRetido = Format(NZ(Linha("VCOFINS"), 0), "0.00")
                vVlrINSSRetido = Format(NZ(Linha("VINSS"), 0), "0.00")
                vVlrIRRFRetido = Format(NZ(Linha("VIRPF"), 0), "0.00")
                vVlrCSLLRetido = Format(NZ(Linha("VCSLL"), 0), "0.00")
                vVlrIssRetido = Format(NZ(Linha("VISS"), 0), "0.00")
                ' Rate times 100 in four digits: a rate of 5 gives "0500" and 2.5 gives "0250". A
                ' zero rate stops the batch further down unless the note is cancelled or of type 3
                ' or 4.
                vAliquota = Format(NZ(Linha("ISS"), 0) * 100, "0000")
                vRazaoSocialTom = Left(RemoveAcentos(Linha("Nome").ToString.Trim), 50)
                vNomeFantasia = Left(RemoveAcentos(Linha("Fantasia").ToString.Trim), 50)
                ' A D* column set to True marks that tax as retained ("R"); the PIS, COFINS, INSS,
                ' IRRF and CSLL amounts reach record 2 only when their flag is "R", otherwise
                ' zeros are written.
                vISSRetidoNota = If(Linha("DISS") = True, "R", "N")
                vPISRetidoCliente = If(Linha("DPIS") = True, "R", "N")
                vCSLLRetidoCliente = If(Linha("DCSLL") = True, "R", "N")
                vCOFINSRetidoCliente = If(Linha("DCOFINS") = True, "R", "N")
                vINSSRetidoCliente = If(Linha("DINSS") = True, "R", "N")
                vIRRFRetidoCliente = If(Linha("DIRPF") = True, "R", "N")
                vBaseDosCalculos = Format(NZ(Linha("BaseISS"), 0), "0.00")
                vTpISS = NZ(Trim(Linha("TpISS").ToString), "")
                vCodigoItemListaServico = NZ(Trim(Linha("CodTipoServiço").ToString), "")    '''' *****
                ' Looked up by company and the note's item code, or by the company default item
                ' when the note has none.
                CodigoTributacaoMunicipio = NZ(pesquisa("CodigoTributacaoMunicipio", "CodigosTributacaoNFSe", $"CodEmpresa = '{codEmpresa}' AND ItemListaServico = '{If(vCodigoItemListaServico <> String.Empty, vCodigoItemListaServico, vCodItemListaServico)}'"), "").ToString.Trim()
                Dim codigoTributacao As String() = CodigoTributacaoMunicipio.Split("-")

                ' A code made of exactly two hyphen-separated parts keeps only the first, so
                ' "0701-01" becomes "0701"; codes without a hyphen or with two or more hyphens
                ' stay whole.
                If codigoTributacao.Length = 2 Then
                    CodigoTributacaoMunicipio = codigoTributacao(0).ToString()
                End If

                Dim xvVlrIssRetido = Format(NZ(Linha("VISS"), 0), "0.00")
                Dim vBaseDosCalc1 = Format(NZ(Linha("BaseISS"), 0), "0.00")
                ' Expected ISS is the rate divided by 100, rounded to four decimals, times the
                ' base: rate 5 and base 1000.00 give 0.05 × 1000 = 50.
                Dim vISSNaNota As Double = CDbl(Format(NZ(Linha("ISS"), 0) / 100, "0.0000")) * CDbl(vBaseDosCalc1)

                ' When the note's stored ISS is below the expected value, the expected value
                ' replaces it; with VISS 0 and the example above, record 2 carries 50,00, written
                ' as 000000000005000.
                If (xvVlrIssRetido < vISSNaNota) Then
                    vVlrIssRetido = Format(vISSNaNota, "0.00").ToString
                End If


                ' The ten text lines are joined with single spaces, trimmed and cut to 255
                ' characters, the description width in record 5.
                vDescricaoServico = Left(Trim(Linha("TextoNF1").ToString & " " & Linha("TextoNF2").ToString & " " & Linha("TextoNF3").ToString & " " & Linha("TextoNF4").ToString & " " & Linha("TextoNF5").ToString & " " & Linha("TextoNF6").ToString & " " & Linha("TextoNF7").ToString & " " & Linha("TextoNF8").ToString & " " & Linha("TextoNF9").ToString & " " & Linha("TextoNF10").ToString), 255)

                ' A blank description stops the whole batch. The file is closed and deleted, the
                ' transaction is rolled back and the message names the client and note, so no
                ' partial file is returned.
                If vDescricaoServico.Trim = "" Then
                    arq.Close()
                    fs.Close()

                    ' The one-second pause comes before the delete, and any error from the delete
                    ' is ignored.
                    System.Threading.Thread.Sleep(1000)
                    Try : File.Delete(STR_CAMINHO_TXT) : Catch ex As Exception : End Try
                    vTRANSACAO.Rollback()

                    MsgBox("Descrição do Serviço na Nota Está Em Branco: " & vbCrLf & vbCrLf & "Verifique Configurador Geral -> Faturamento em Lote, ou Cadastro de Cliente -> Faturamento em Lote (Personalizar Corpo da Nota)) " & vbCrLf & vbCrLf & "Cliente: " & Linha("CodCliente").tostring.padleft(6, "0") & vbCrLf & "Referente Nota: " & vNumeroNota.PadLeft(6, "0"), vbCritical, "Erro")
                    Return ""
                Else
                    vDescricaoServico = RemoveAcentos(vDescricaoServico)
                End If

                ' The RPS number, padded to six digits, and the series are appended before the cut
                ' to 255, so a long observation pushes this suffix out. Note 123 of series 1 ends
                ' with "  RPS: 000123 SERIE: 1".
                vObservacao = Left(Trim(Linha("Observ1").ToString & " " & Linha("Observ2").ToString & " " & Linha("Observ3").ToString & " " & Linha("Observ4").ToString & " " & Linha("Observ5").ToString) & "  RPS: " & vNumeroNota.PadLeft(6, "0") & " SERIE: " & vSerieNota, 255)
                vObservacao = RemoveAcentos(vObservacao)
                vComplementoEndereco = Left(RemoveAcentos(NZ(Trim(Linha("ComplEndereço").ToString), "")), 20)
                Dim tamanhoFoneTom As Integer = Left(If(NZ(Linha("Fone1"), "") = "", LimpaCaracteres(NZ(Linha("Fone2"), "")), LimpaCaracteres(NZ(Linha("Fone1"), ""))), 11).Length

                vEmail = Left(If(NZ(Trim(Linha("EmailNotaDigital").ToString), "") = "", Trim(Linha("Email").ToString), NZ(Trim(Linha("EmailNotaDigital").ToString), "")), 80)
                vEmail = RemoveAcentos(vEmail)
                Dim mailAddresses = vEmail.Split(";"c)
                If mailAddresses.Any(Function(x) IsValidEmail(x)) Then
                    vEmail = Replace(vEmail, ",", "")
                Else
                    vEmail = ""
                End If

                'MONTA VALOR APROXIMADO DO IMPOSTO
                Dim AliquotaServico_TOTALTRIBUTOS As String = ""
                Dim VALOR_TOTALTRIBUTOS As String = ""
                Dim AliquotaServico_NAOTRIBUTADOS As String = ""
                Dim AliquotaServico_SIMPLES As String = ""
                Dim total_trib As String = ""

                Dim oIbpt As New Models.Ibpt
                ' Converting the item code, or the company default when it is empty, to Integer
                ' throws when it is empty or not numeric. The batch then ends in the Catch below,
                ' which returns an empty path.
                Dim codigoServico As Integer = If(vCodigoItemListaServico <> "", vCodigoItemListaServico, vCodItemListaServico)
                Dim valorServicos As Decimal = vBaseDosCalc1
                Dim aliquotaIbptMunicipal As String = ""
                Dim aliquotaIbptNacional As String = ""

                ' Receives the item code and the ISS base; only ValorLiquido of the result is read
                ' below, and only when the note carries its own item code.
                oIbpt = Models.Ibpt.ObtemDescricao(codigoServico, valorServicos, aliquotaIbptMunicipal, aliquotaIbptNacional, True)
                ' Returns a flag string: its first character decides whether a tax estimate is
                ' added to the description, and its second chooses between the configured
                ' percentage and the IBPT value.
                AliquotaServico_TOTALTRIBUTOS = tansparenciaTributaria(dadosEmpresa.Unidade, vBaseDosCalc1)

                ' Entity 227, per company, is read as a percentage of the ISS base.
                VALOR_TOTALTRIBUTOS = pesquisa("Descreve", "dadosEntidades", "CodEntidade = '227' AND Codigo = '" & codEmpresa & "'")
                Dim VLR_AP_TRIB As Decimal
                ' The estimate is built only when the flag string is non-empty and not all zeros;
                ' otherwise both flags stay empty and record 5 carries the plain description.
                If AliquotaServico_TOTALTRIBUTOS.Length <> 0 And AliquotaServico_TOTALTRIBUTOS.Replace("0", "").Length <> 0 Then
                    AliquotaServico_NAOTRIBUTADOS = Mid(AliquotaServico_TOTALTRIBUTOS, 1, 1) 'PASSA SE OS TRIBUTOS SÃO RETIDOS OU NAO 1=S  2=N
                    AliquotaServico_SIMPLES = Mid(AliquotaServico_TOTALTRIBUTOS, 2, 1) 'PASSA SE O SERVIÇO VAI TER O SIMPLES NACIONAL 1=S  2=N

                    VALOR_TOTALTRIBUTOS = VALOR_TOTALTRIBUTOS.Replace(".", ",")
                    If VALOR_TOTALTRIBUTOS <> "" Then
                        ' Dots become commas before CDbl, matching the comma separator used
                        ' throughout; 13.45 on a base of 1000.00 gives 134.50, formatted "134,50".
                        VALOR_TOTALTRIBUTOS = (CDbl(VALOR_TOTALTRIBUTOS) / 100 * CDbl(vBaseDosCalc1.Replace(".", ","))).ToString("#,##0.00")
                    Else
                        VALOR_TOTALTRIBUTOS = "0,00"
                    End If

                    If vCodigoItemListaServico <> "" Then
                        VLR_AP_TRIB = oIbpt.ValorLiquido
                        total_trib = VLR_AP_TRIB.ToString("#,##0.00")
                    End If
                    ' The IBPT figure is used unless it is zero or was never computed, in which
                    ' case the configured percentage result takes its place.
                    If total_trib = "0,00" Or total_trib = "" Then
                        total_trib = VALOR_TOTALTRIBUTOS
                    End If
                End If

                Dim vSqlRem As String
                Dim cmdRemTom As SqlCommand

                ' Copies the tomador data sent in the file back onto the note row, matched by
                ' number, series and company; it runs on strConn1 outside the transaction, so a
                ' later rollback does not undo it.
                vSqlRem = " UPDATE NotasFiscaisSaída " &
                            "SET CGCCPF=@CGCCPF, " &
                                "NomeCliente=@NomeCliente, " &
                                "Fone=@Fone,  " &
                                "Inscrição=@Inscrição, " &
                                "Endereço=@Endereço, " &
                                "Número=@Número, " &
                                "Bairro=@Bairro, " &
                                "Cidade=@Cidade,  " &
                                " Estado=@Estado, " &
                                "CEP=@CEP " &
                            " WHERE NúmeroNota=@NúmeroNota " &
                              "AND Série=@Série " &
                              "AND Empresa=@Empresa "

                cmdRemTom = New SqlCommand(vSqlRem, strConn1)
                cmdRemTom.Parameters.Add("@NúmeroNota", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@Série", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@Empresa", SqlDbType.Int)
                cmdRemTom.Parameters.Add("@CGCCPF", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@NomeCliente", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@Fone", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@Inscrição", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@Endereço", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@Número", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@Bairro", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@Cidade", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@Estado", SqlDbType.NVarChar)
                cmdRemTom.Parameters.Add("@CEP", SqlDbType.NVarChar)

                cmdRemTom.Parameters("@NúmeroNota").Value = Linha("NúmeroNota")
                cmdRemTom.Parameters("@Série").Value = Linha("Série")
                cmdRemTom.Parameters("@Empresa").Value = Linha("Empresa")
                cmdRemTom.Parameters("@CGCCPF").Value = Linha("CGCCPFcli")
                cmdRemTom.Parameters("@NomeCliente").Value = Linha("Nome")
                cmdRemTom.Parameters("@Fone").Value = If(NZ(Linha("Fone1"), "") = "", NZ(Linha("Fone2"), ""), NZ(Linha("Fone1"), ""))
                cmdRemTom.Parameters("@Inscrição").Value = Linha("InscriçãoEstadual")
                Dim strEndereco As String = NZ(Linha("EndereçoNF"), "")
                ' When the note has its own address (EndereçoNF not blank), every address part
                ' comes from the note's NF columns; otherwise each comes from the client columns
                ' returned by the join.
                cmdRemTom.Parameters("@Endereço").Value = If(strEndereco.Trim = "", Linha("EndereçoCli"), Linha("EndereçoNF"))

                vLogradouroTom = Left(RemoveAcentos(If(strEndereco.Trim = "", Linha("EndereçoCli").ToString.Trim, Linha("EndereçoNF").ToString.Trim)), 50)

                cmdRemTom.Parameters("@Número").Value = If(strEndereco.Trim = "", Linha("NumCasa").ToString.Trim, Linha("NumCasaNF").ToString.Trim)

                Dim numeroEndTom As Integer = 0
                Dim inumero As String = Left(If(strEndereco.Trim = "", Linha("NumCasa").ToString.Trim, Linha("NumCasaNF").ToString.Trim), 10)
                Dim result As Boolean = Integer.TryParse(inumero, numeroEndTom)

                ' Only the first ten characters are parsed. A non-numeric value such as "12A"
                ' leaves 0, as does a real 0, and FormaEnvioNumeroEndereco then picks "SN", an
                ' empty value or "0"; "0012" is sent as "12".
                If numeroEndTom = 0 Then
                    Select Case dadosConfigurador.FormaEnvioNumeroEndereco
                        Case Enumeradores.FormaEnvioNumeroEndereco.EnviarSN : NumeroEndereco = "SN"
                        Case Enumeradores.FormaEnvioNumeroEndereco.EnviarVazia : NumeroEndereco = ""
                        Case Enumeradores.FormaEnvioNumeroEndereco.EnviarZero : NumeroEndereco = "0"
                    End Select
                Else
                    NumeroEndereco = numeroEndTom.ToString
                End If

                cmdRemTom.Parameters("@Bairro").Value = If(strEndereco.Trim = "", Linha("BairroCli"), Linha("BairroNF"))
                vBairroTom = Left(RemoveAcentos(If(strEndereco.Trim = "", Linha("BairroCli").ToString.Trim, Linha("BairroNF").ToString.Trim)), 30)

                cmdRemTom.Parameters("@Cidade").Value = If(strEndereco.Trim = "", Linha("CidadeCli"), Linha("CidadeNF"))
                vCidadeTom = Left(If(strEndereco.Trim = "", Linha("CidadeCli").ToString.Trim, Linha("CidadeNF").ToString.Trim), 50)

                cmdRemTom.Parameters("@Estado").Value = If(strEndereco.Trim = "", Linha("EstadoCli"), Linha("EstadoNF"))
                vUFTom = Left(If(strEndereco.Trim = "", Linha("EstadoCli").ToString.Trim, Linha("EstadoNF").ToString.Trim), 2)

                ' This choice and the CEP below test the untrimmed address, so an address of only
                ' spaces takes CEPNF while the other fields fall back to the client.
                cmdRemTom.Parameters("@CEP").Value = If(strEndereco = "", Linha("CEPCli"), Linha("CEPNF"))

                vCepTom = Left(LimpaCaracteres(If(strEndereco = "", Linha("CEPCli").ToString.Trim, Linha("CEPNF").ToString.Trim)), 8)

                ' The note row is rewritten only in production; in the other environment the file
                ' is built from the same values without touching NotasFiscaisSaída.
                If dadosConfigurador.AmbienteProducao Then
                    cmdRemTom.ExecuteNonQuery()
                End If

                ' With a note-specific address, the complement read earlier from ComplEndereço is
                ' dropped.
                If strEndereco <> "" Then
                    vComplementoEndereco = ""
                End If

                cmdRemTom = Nothing

                ' Tomador city code from the trimmed city and state, compared with the provider
                ' code next.
                vCodCidadeTom = ServiceNFSe.Models.Municipio.ObtemCodigoIbge(vCidadeTom, vUFTom)

                ' The effective type is TpISS or, when blank, the company operation nature. A type
                ' "2" whose tomador is in the provider's city becomes "1", so it is written as "T"
                ' and "M" and uses the provider city; blank TpISS, nature "2" and equal cities
                ' give vTpISS "1".
                If CStr(If(vTpISS <> "", vTpISS, vNaturezaDeOperacao)) = "2" And vCodCidadeTom = vCodCidade Then
                    vTpISS = "1"
                End If

                ' The header is written once, ahead of the first note's records.
                If rst.Rows.IndexOf(Linha) = 0 Then

                    juncao = juncao & "1" 'identificador do registro
                    juncao = juncao & "107" 'codigo da mensagem da [transação]

                    juncao = juncao & Left(vInscMun, 26).PadRight(26, " ")
                    juncao = juncao & "2" 'codigo da ocorrencia 1=substituição de lote ja enviado com erro 2=novo lote
                    'cpf ou cnpj do prestador com 14 casas
                    juncao = juncao & vCGC.Trim.PadRight(14, "0")
                    ' The regime code is written without padding, so the header reaches 399
                    ' characters only when that code has one character: 1+3+26+1+14+1, then 8+8+5
                    ' for the dates and count, 324 blanks and the 8-digit sequence.
                    juncao = juncao & vRegimeEspecialTributacao

                    ' The period uses the same range, company and series but not the RPS
                    ' exclusion, so notes already extracted can still set the earliest and latest
                    ' dates.
                    Dim strsql As String = " SELECT MIN(DataEmissão) As Periodo FROM NotasFiscaisSaída " &
                    " WHERE NúmeroNota >=" & notaInicial & " " &
                      "AND NúmeroNota <=" & notaFinal & " " &
                      "AND ISNULL(BaseISS,0)>0 " &
                      "AND Empresa =" & Val(codEmpresa) & " " &
                      "AND Série ='" & serie & "' "
                    Dim drL As DataRowCollection = retornarResultadoSELECT(strsql)

                    'PERIODO INICIAL REFERENTE AO LOTE
                    juncao = juncao & Format(drL(0).Item("Periodo"), "yyyyMMdd")
                    drL = retornarResultadoSELECT(strsql.Replace("MIN(DataEmissão)", "MAX(DataEmissão)"))

                    'PERIODO FINAL REFERENTE AO LOTE
                    juncao = juncao & Format(drL(0).Item("Periodo"), "yyyyMMdd")
                    'QUANTIDA DE NOTAS REFERENTE AO LOTE
                    juncao = juncao & rst.Rows.Count.ToString.PadLeft(5, "0")

                    juncao = juncao + replicString(" ", 324)
                    juncao = juncao + (sequencial).ToString.PadLeft(8, "0") + vbCrLf
                    sequencial += 1
                End If
                ' Record 2 adds 1+20+14+1+1+8, the city code, 15+15, five 15-digit retentions, 15
                ' for ISS, then 1, 20, 15, 183 and the sequence; with a seven-character city code
                ' and one situation letter this is 399 characters.
                juncao = juncao & "2" ' identificador do registro
                juncao = juncao & vNumeroNota.PadLeft(20, "0")
                juncao = juncao & Format(Linha("DataEmissão"), "yyyyMMddHHmmss")
                juncao = juncao & vISSRetidoNota ' campo 8

                If vSituacao = "C" Then
                    juncao = juncao & "C" 'A=ativa C=cancelada F=foira da cidade I= isenta  J= imunidade   T=tomada de terceiro
                Else
                    ' For active notes the letter follows the effective type: "2" with a tomador
                    ' outside the city gives F, "3" gives I, "4" gives J, "1" gives T; any other
                    ' value writes no letter.
                    If CStr(If(vTpISS <> "", vTpISS, vNaturezaDeOperacao)) = "2" And vCodCidadeTom <> vCodCidade Then
                        juncao = juncao & "F"
                    ElseIf CStr(If(vTpISS <> "", vTpISS, vNaturezaDeOperacao)) = "3" Then
                        juncao = juncao & "I"
                    ElseIf CStr(If(vTpISS <> "", vTpISS, vNaturezaDeOperacao)) = "4" Then
                        juncao = juncao & "J"
                    ElseIf CStr(If(vTpISS <> "", vTpISS, vNaturezaDeOperacao)) = "1" Then
                        juncao = juncao & "T"
                    End If
                End If

                ' This stop runs after the note's first fields were appended but, like the
                ' blank-description stop, discards the file and rolls back, so nothing of the
                ' batch survives.
                If CDbl(vAliquota) = 0 And CStr(If(vTpISS <> "", vTpISS, vNaturezaDeOperacao)) <> "3" And CStr(If(vTpISS <> "", vTpISS, vNaturezaDeOperacao)) <> "4" And vSituacao <> "C" Then

                    arq.Close()
                    fs.Close()
                    ' Aguarda 1 segundos para excluir o arquivo txt
                    System.Threading.Thread.Sleep(1000)
                    Try : File.Delete(STR_CAMINHO_TXT) : Catch ex As Exception : End Try

                    vTRANSACAO.Rollback()

                    MsgBox("Alíquota do ISS ZERADA: " & vbCrLf & vbCrLf & "Cliente: " & Linha("CodCliente").tostring.padleft(6, "0") & vbCrLf & "Referente Nota: " & vNumeroNota.PadLeft(6, "0"), vbCritical, "Erro")
                    Return ""
                End If

                If vSituacao = "C" Then
                    ' Cancelled notes carry an eight-digit date; active ones get eight blanks,
                    ' keeping the record width.
                    juncao = juncao & Format(NZ(Linha("CancelamentoData"), Date.Now), "yyyyMMdd")
                Else
                    juncao = juncao + replicString(" ", 8)
                End If

                ' Type "2" notes name the tomador's city, every other type the provider's.
                If CStr(If(vTpISS <> "", vTpISS, vNaturezaDeOperacao)) = "2" Then
                    juncao = juncao & vCodCidadeTom
                Else
                    juncao = juncao & vCodCidade
                End If

                If vSituacao = "C" Then
                    ' Cancelled notes send zero for the service value and for the ISS while
                    ' keeping the field widths.
                    juncao = juncao & "0".PadLeft(15, "0")
                Else
                    ' Removing the comma turns "1234,50" into "123450", an amount in cents padded
                    ' to 15 digits.
                    juncao = juncao & vValorServico.Replace(",", "").PadLeft(15, "0")
                End If

                juncao = juncao & "0".PadLeft(15, "0") ' 10

                If vPISRetidoCliente = "R" Then
                    juncao = juncao & (vVlrPISRetido).Replace(",", "").PadLeft(15, "0")
                Else
                    juncao = juncao & "0".PadLeft(15, "0")
                End If

                If vCOFINSRetidoCliente = "R" Then
                    juncao = juncao & (vVlrCOFINSRetido).Replace(",", "").PadLeft(15, "0")
                Else
                    juncao = juncao & "0".PadLeft(15, "0")
                End If

                If vINSSRetidoCliente = "R" Then
                    juncao = juncao & (vVlrINSSRetido).Replace(",", "").PadLeft(15, "0")
                Else
                    juncao = juncao & "0".PadLeft(15, "0")
                End If

                If vIRRFRetidoCliente = "R" Then
                    juncao = juncao & (vVlrIRRFRetido).Replace(",", "").PadLeft(15, "0")
                Else
                    juncao = juncao & "0".PadLeft(15, "0")
                End If

                If vCSLLRetidoCliente = "R" Then
                    juncao = juncao & (vVlrCSLLRetido).Replace(",", "").PadLeft(15, "0")
                Else
                    juncao = juncao & "0".PadLeft(15, "0")
                End If

                If vSituacao = "C" Then
                    juncao = juncao & "0".PadLeft(15, "0")
                Else
                    juncao = juncao & (vVlrIssRetido).Replace(",", "").PadLeft(15, "0") '15
                End If

                ' With TpISS set, "1" gives M and anything else F; without it, the company nature
                ' decides the same way, so a type "2" note turned into "1" for the same city
                ' becomes M.
                If vTpISS <> String.Empty Then
                    juncao = juncao & If(vTpISS = "1", "M", "F")
                Else
                    juncao = juncao & If(vNaturezaDeOperacao = "1", "M", "F")
                End If

                juncao = juncao & "0".PadLeft(20, "0")  ' 17 código do convênio
                juncao = juncao & "0".PadLeft(15, "0") ' 18 valor da dedução para construção civel ou acrescimo  legislação especifica
                juncao = juncao & "".PadLeft(183, " ") ' 19 preencher com  brancos
                juncao = juncao & (sequencial).ToString.PadLeft(8, "0") + vbCrLf

                sequencial += 1

                'DADOS DO TOMADOR DE SERVIÇOS
                juncao = juncao & "3" ' identificador do registro
                juncao = juncao & vNumeroNota.PadLeft(20, "0")
                ' The tag is always Cpf or Cnpj, so exactly one branch matches and the type field
                ' is one character.
                If vCPFCNPJTom.Contains("Cpf") Then
                    juncao = juncao & "1"  ' TIPO DE DOCUMENTO 1=CPF 2=CNPJ  ' campo 4
                ElseIf vCPFCNPJTom.Contains("Cnpj") Then
                    juncao = juncao & "2"  ' TIPO DE DOCUMENTO 1=CPF 2=CNPJ  ' campo 4
                End If
                ' The digits are padded to 14 with blanks, so a CPF takes 11 digits and three
                ' spaces.
                juncao = juncao & vCPFCNPJTom.Replace("Cnpj", "").Replace("Cpf", "").PadRight(14, " ") ' cpf ou cnpj do tomador
                juncao = juncao & Left(vRazaoSocialTom, 50).PadRight(50, " ")  ' razao social ou nome completo  ' campo 6
                juncao = juncao & Left(vNomeFantasia, 50).PadRight(50, " ") ' Nome Fantasia
                juncao = juncao & "".PadRight(3, " ")
                juncao = juncao & Left(vLogradouroTom, 50).PadRight(50, " ")  'ENDEREÇO

                ' With NaoEnviar the ten-character number field is filled with blanks, so record 3
                ' keeps its 399 characters.
                If dadosConfigurador.FormaEnvioNumeroEndereco <> Enumeradores.FormaEnvioNumeroEndereco.NaoEnviar Then
                    juncao = juncao & Left(NumeroEndereco, 10).PadRight(10, " ")   ' campo 8
                Else
                    juncao = juncao & "".PadRight(10, " ")   ' campo 8
                End If

                juncao = juncao & Left(vComplementoEndereco, 20).PadRight(20, " ")
                juncao = juncao & Left(vBairroTom, 30).PadRight(30, " ")
                juncao = juncao & Left(vCidadeTom, 50).PadRight(50, " ")
                juncao = juncao & Left(vUFTom, 2).PadRight(2, " ")
                juncao = juncao & Left(vCepTom, 8).PadRight(8, " ")

                ' Rebuilt for this record with a 60-character cut; kept only when at least one
                ' semicolon-separated part passes IsValidEmail, with commas removed, otherwise the
                ' field goes blank.
                vEmail = Left(If(NZ(Trim(Linha("EmailNotaDigital").ToString), "") = "", Trim(Linha("Email").ToString), NZ(Trim(Linha("EmailNotaDigital").ToString), "")), 60)
                vEmail = RemoveAcentos(vEmail)
                Dim mailAddresses2 = vEmail.Split(";"c)
                If mailAddresses2.Any(Function(x) IsValidEmail(x)) Then
                    vEmail = Replace(vEmail, ",", "")
                Else
                    vEmail = ""
                End If
                juncao = juncao & vEmail.PadRight(60, " ")
                juncao = juncao & "".PadRight(20, " ")
                juncao = juncao & "".PadRight(2, " ")
                juncao = juncao & (sequencial).ToString.PadLeft(8, "0") + vbCrLf
                sequencial += 1

                ' Record 4 is 1+20+255+115+8 = 399 characters and carries the observation built
                ' above.
                juncao = juncao & "4" ' identificador do registro
                juncao = juncao & vNumeroNota.PadLeft(20, "0")
                juncao = juncao & Left(vObservacao, 255).PadRight(255, " ")
                juncao = juncao & "".PadRight(115, " ")
                juncao = juncao & (sequencial).ToString.PadLeft(8, "0") + vbCrLf
                sequencial += 1

                ' Record 5 is 1+20+4+20+15+15+4+20+8+255+20+9+8 = 399 characters when the item
                ' code has four characters and the description text fits in 255.
                juncao = juncao & "5" 'identificador do registro
                juncao = juncao & vNumeroNota.PadLeft(20, "0")
                ' The item code is right-padded with zeros to four characters, so "701" becomes
                ' "7010"; PadRight does not cut, so a longer code widens the record.
                juncao = juncao & If(vCodigoItemListaServico <> "", vCodigoItemListaServico, vCodItemListaServico).PadRight(4, "0")
                juncao = juncao & CodigoTributacaoMunicipio.PadRight(20, " ")
                juncao = juncao & vValorServico.Replace(",", "").PadLeft(15, "0")
                juncao = juncao & "0".PadLeft(15, "0")
                juncao = juncao & vAliquota.Replace(",", "").PadLeft(4, "0")
                juncao = juncao & "".PadRight(20, " ")
                juncao = juncao & "100".PadLeft(8, "0")

                ' The estimate is appended only when the first flag is "1"; a second flag of "0"
                ' appends the configured value, any other the IBPT value with "Fonte IBPT".
                ' PadRight only pads, so a long description plus this text lengthens the record.
                If AliquotaServico_NAOTRIBUTADOS = "1" Then

                    If AliquotaServico_SIMPLES = "0" Then
                        juncao = juncao & (vDescricaoServico & "  Valor aproximado dos tributos: R$ " & VALOR_TOTALTRIBUTOS.ToString).PadRight(255, " ")
                    Else
                        juncao = juncao & (vDescricaoServico & "  Valor aproximado dos tributos: R$ " & total_trib.ToString & " Fonte IBPT").PadRight(255, " ")
                    End If
                Else
                    juncao = juncao & vDescricaoServico.PadRight(255, " ")
                End If
                juncao = juncao & "".PadRight(20, " ")
                juncao = juncao & "".PadRight(9, " ")
                juncao = juncao & (sequencial).ToString.PadLeft(8, "0") + vbCrLf
                sequencial += 1


                ' RPS keeps a cancellation date only for status "C"; other non-"A" statuses,
                ' written as cancelled in the file, get NULL here.
                Dim cancelamentoData As String = "NULL"
                If Trim(Linha("Status").ToString) = "C" Then
                    cancelamentoData = " '" & Format(NZ(Linha("CancelamentoData"), CDate("1900-01-01")), "yyyy-MM-dd HH:mm:ss") & "' "
                End If

                ' One RPS row per note inside the transaction, keyed by envio, lot, environment
                ' and vCODEMPRESA; these rows are what the RPS check at the start reads to skip
                ' notes on later runs.
                STR_SQL = String.Format("INSERT INTO RPS (CodEnvioLoteRPS, NumeroRps, SerieRps, NumeroLote, StatusRps, RPSProducao, CodEmpresa, DataCancelamento) 
                                     VALUES ({0}, 
                                             {1}, 
                                             '{2}', 
                                             {3}, 
                                             '{4}', 
                                             '{5}', 
                                             {6}, 
                                             {7})", CodigoSeqEnvio, Val(vNumeroNota), vSerieNota.Replace("'", "''"), NumeroLoteAux, Trim(Linha("Status").ToString).Replace("'", "''"), dadosConfigurador.AmbienteProducao.ToString(), vCODEMPRESA, cancelamentoData)

                cmdRecVerdi = New SqlCommand(STR_SQL, strConn2, vTRANSACAO)
                cmdRecVerdi.ExecuteNonQuery()

            Next

            'Termo Final 
            juncao = juncao & "6"
            ' The trailer is "6", 390 blanks and the last sequence, 399 characters, with no line
            ' break after it.
            juncao = juncao & "".PadRight(390, " ")
            juncao = juncao & (sequencial).ToString.PadLeft(8, "0")

            ' The whole text passes through CodificarText_Em_ISO88591 before the ISO-8859-1 writer
            ' receives it.
            juncao = CodificarText_Em_ISO88591(juncao)

            fs.Position = 0
            ' SetLength cuts off any longer content left in the file. The writer then writes
            ' one byte per character.
            fs.SetLength(juncao.Length)
            arq.Write(juncao)
            arq.Flush()
            arq.Close()
            fs.Close()
            ' Reached only after the file is flushed and closed; no early exit or exception gets
            ' here.
            atualizaNumeroLote(Val(vCODEMPRESA), NumeroLoteAux)

        Catch ex As Exception
            ' The Nothing checks cover failures raised before the streams were created.
            If arq IsNot Nothing Then arq.Close()
            If fs IsNot Nothing Then fs.Close()
            finalizarSqlTransaction()
            STR_CAMINHO_TXT = ""
            MsgBox(GetExceptionInfo(ex, "EnviarLoteRpsEnvio"), vbCritical, "Erro")
        Finally
            ' Every command was created at its declaration, so none is Nothing here, even when the
            ' run stopped before reassigning it.
            rst.Dispose()
            rstEmpresa.Dispose()
            cmdRpsLote.Dispose()
            cmdPesEmp.Dispose()
            cmdPesNumSEQENVIO.Dispose()
            cmdRecVerdi.Dispose()
            rst = Nothing
            rstEmpresa = Nothing
            cmdRpsLote = Nothing
            cmdPesEmp = Nothing
            cmdPesNumSEQENVIO = Nothing
            cmdRecVerdi = Nothing

        End Try
        ' The full path on success, an empty string after an exception.
        Return STR_CAMINHO_TXT
    End Function

End Class
End Namespace
