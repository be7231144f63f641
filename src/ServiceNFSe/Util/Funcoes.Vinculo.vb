Imports System.Data.SqlClient
Imports System.IO

Namespace Util
Partial Module Funcoes

    ''' <summary>
    ''' Vincula ao RPS uma NFS-e que a prefeitura já emitiu: grava o envio (EnviosLoteRps, status
    ''' "NFS-e Gerada", marcado como vínculo feito pelo ServiceNFSe) e o RPS com os dados da NFS-e,
    ''' numa transação; o XML da NFS-e, quando informado, fica em PATH_Respostas. False se falhar.
    ''' </summary>
    Public Function VincularNFSEComRPS(ByVal codEnvioLoteRps As Integer, ByVal numeroRps As Integer, ByVal numeroLote As Integer, ByVal serieRps As String,
                                       ByVal numeroNfse As String, ByVal codigoVerificacao As String, ByVal dataEmissao As Date, ByVal competencia As String,
                                       ByVal issRetido As Boolean, ByVal valorIss As String, ByVal urlNfse As String, ByVal pathXmlNfse As String) As Boolean
        ' Declared outside the Try so that the Catch block can reach it; it stays Nothing if
        ' BeginTransaction itself throws, and the null-conditional rollback covers that case.
        Dim transacao As SqlTransaction = Nothing
        Try
            ' Both inserts run on strConn1 inside this one transaction, so a failed RPS insert
            ' also undoes the EnviosLoteRps row; BeginTransaction requires the connection to be
            ' open already.
            transacao = strConn1.BeginTransaction()
            ' The lot row takes the caller's codEnvioLoteRps as its key, plus a fixed status and
            ' message that mark the link; @Ambiente fills the LoteProducao column.
            Using cmdLote As New SqlCommand("INSERT INTO EnviosLoteRps (NumeroLote, DataRecebimento, CodEmpresa, Status, MensagemErro, LoteProducao, NomeUsuario, CodEnvioLoteRPS) " &
                                            "VALUES (@NumeroLote, @DataRecebimento, @CodEmpresa, @Status, @MensagemErro, @Ambiente, @Usuario, @CodEnvioLoteRPS)", strConn1, transacao)
                cmdLote.Parameters.AddWithValue("@NumeroLote", numeroLote)
                cmdLote.Parameters.AddWithValue("@DataRecebimento", Now)
                ' Val reads only a leading number, so a company code that does not start with
                ' digits gives 0.
                cmdLote.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                cmdLote.Parameters.AddWithValue("@Status", "NFS-e Gerada")
                cmdLote.Parameters.AddWithValue("@MensagemErro", "NFSE E RPS VINCULADOS VIA ServiceNFSe")
                cmdLote.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                cmdLote.Parameters.AddWithValue("@Usuario", If(vNOMEUsuario, String.Empty))
                cmdLote.Parameters.AddWithValue("@CodEnvioLoteRPS", codEnvioLoteRps)
                cmdLote.ExecuteNonQuery()
            End Using

            ' The RPS row is tied to the lot row by the same codEnvioLoteRps and lot number;
            ' StatusRps is fixed at 'A' in the SQL text itself.
            Using cmdRps As New SqlCommand("INSERT INTO RPS (CodEnvioLoteRPS, NumeroRps, SerieRps, NumeroLote, NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, DataCompetencia, StatusRps, RPSProducao, CodEmpresa, UrlNfse, IssRetido, ValorIss) " &
                                           "VALUES (@CodEnvioLoteRPS, @NumeroRPS, @SerieRPS, @NumeroLote, @NumeroNfse, @CodigoVerificacao, @DataEmissaoNfse, @Competencia, 'A', @RPSProducao, @CodEmpresa, @UrlNfse, @IssRetido, @ValorIss)", strConn1, transacao)
                cmdRps.Parameters.AddWithValue("@CodEnvioLoteRPS", codEnvioLoteRps)
                cmdRps.Parameters.AddWithValue("@NumeroRPS", numeroRps)
                cmdRps.Parameters.AddWithValue("@SerieRPS", If(serieRps, String.Empty))
                cmdRps.Parameters.AddWithValue("@NumeroLote", numeroLote)
                ' Val keeps only the leading numeric part, so "123" gives 123 and a non-numeric
                ' number gives 0.
                cmdRps.Parameters.AddWithValue("@NumeroNfse", Val(numeroNfse))
                cmdRps.Parameters.AddWithValue("@CodigoVerificacao", If(codigoVerificacao, String.Empty))
                cmdRps.Parameters.AddWithValue("@DataEmissaoNfse", dataEmissao)
                cmdRps.Parameters.AddWithValue("@Competencia", If(competencia, String.Empty))
                cmdRps.Parameters.AddWithValue("@RPSProducao", dadosConfigurador.AmbienteProducao)
                cmdRps.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                cmdRps.Parameters.AddWithValue("@UrlNfse", If(urlNfse, String.Empty))
                cmdRps.Parameters.AddWithValue("@IssRetido", issRetido)
                ' The comma is swapped for a dot because Val only reads a dot as the decimal
                ' point: "12,50" becomes "12.50", then 12.5; Nothing becomes "0".
                cmdRps.Parameters.AddWithValue("@ValorIss", Val(Replace(If(valorIss, "0"), ",", ".")))
                cmdRps.ExecuteNonQuery()
            End Using
            ' The commit comes before the file copy, so if the copy fails the rows stay saved, the
            ' rollback attempt is ignored and the method still returns False.
            transacao.Commit()

            If Not String.IsNullOrWhiteSpace(pathXmlNfse) AndAlso File.Exists(pathXmlNfse) AndAlso Not String.IsNullOrWhiteSpace(PATH_Respostas) Then
                ' Example: NFS-e "123", RPS 45, series "A", company "7" gives
                ' NFSe123_RPS45_A_E7.xml, appended straight to PATH_Respostas, which must end with
                ' a separator; an existing file is overwritten.
                File.Copy(pathXmlNfse, PATH_Respostas & $"NFSe{Val(numeroNfse)}_RPS{numeroRps}_{serieRps}_E{Val(vCODEMPRESA)}.xml", True)
            End If
            Return True
        Catch ex As Exception
            Try
                ' This inner Try stops a failing rollback from hiding the original error that is
                ' shown below.
                transacao?.Rollback()
            Catch
            End Try
            ' The user sees the error here; callers only receive False.
            MsgBox(GetExceptionInfo(ex, "VincularNFSEComRPS"), MsgBoxStyle.Critical, "Erro")
            Return False
        End Try
    End Function

End Module
End Namespace
