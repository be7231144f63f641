Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

Namespace Util
Partial Module Funcoes

    ''' <summary>
    ''' Vincula uma NFS-e emitida fora do sistema ao RPS (nota fiscal) informado: grava um lote
    ''' "NFS-e Gerada" em EnviosLoteRps com a mensagem "NFSE E RPS VINCULADOS VIA ServiceNFSe" e o
    ''' RPS com os dados da NFS-e (e o XML, quando o arquivo existe), no ambiente configurado.
    ''' As duas gravações são uma só transação. Retorna False (com a mensagem) se algo falhar.
    ''' </summary>
    Public Function VincularNFSEComRPS(ByVal codEnvioLoteRps As Integer, ByVal numeroRps As Integer, ByVal numeroLote As Integer,
                                       ByVal serieRps As String, ByVal numeroNfse As String, ByVal codigoVerificacao As String,
                                       ByVal dataEmissaoNfse As Date, ByVal competencia As String, ByVal issRetido As Boolean,
                                       ByVal valorIss As String, ByVal urlNfse As String, ByVal pathXmlNfse As String) As Boolean
        Dim transacao As SqlTransaction = Nothing
        Try
            ' O valor chega como texto do XML ("12.50") ou de um Double na cultura atual ("12,5").
            Dim valorIssNumero As Decimal = 0
            If Not String.IsNullOrWhiteSpace(valorIss) Then
                valorIssNumero = Decimal.Parse(valorIss, NumberStyles.Number, If(valorIss.Contains(","), CultureInfoBr, CultureInfo.InvariantCulture))
            End If
            Dim xmlNfse As String = If(Not String.IsNullOrWhiteSpace(pathXmlNfse) AndAlso File.Exists(pathXmlNfse), File.ReadAllText(pathXmlNfse), Nothing)

            transacao = strConn1.BeginTransaction()

            Using cmdLote As New SqlCommand("INSERT INTO EnviosLoteRps (NumeroLote, DataRecebimento, CodEmpresa, Status, MensagemErro, LoteProducao, NomeUsuario, CodEnvioLoteRPS) VALUES (@NumeroLote, @DataRecebimento, @CodEmpresa, @Status, @MensagemErro, @Ambiente, @Usuario, @CodEnvioLoteRPS);", strConn1, transacao)
                cmdLote.Parameters.AddWithValue("@NumeroLote", numeroLote)
                cmdLote.Parameters.AddWithValue("@DataRecebimento", Now)
                cmdLote.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                cmdLote.Parameters.AddWithValue("@Status", "NFS-e Gerada")
                cmdLote.Parameters.AddWithValue("@MensagemErro", "NFSE E RPS VINCULADOS VIA ServiceNFSe")
                cmdLote.Parameters.AddWithValue("@Ambiente", dadosConfigurador.AmbienteProducao)
                cmdLote.Parameters.AddWithValue("@Usuario", NZ(vNOMEUsuario, String.Empty))
                cmdLote.Parameters.AddWithValue("@CodEnvioLoteRPS", codEnvioLoteRps)
                cmdLote.ExecuteNonQuery()
            End Using

            Using cmdRps As New SqlCommand("INSERT INTO RPS (CodEnvioLoteRPS, NumeroRps, SerieRps, NumeroLote, NumeroNFSe, CodigoVerificacao, DataEmissaoNFSe, DataCompetencia, StatusRps, RPSProducao, CodEmpresa, UrlNfse, IssRetido, ValorIss, XmlNfsePref) VALUES (@CodEnvioLoteRPS, @NumeroRPS, @SerieRPS, @NumeroLote, @NumeroNfse, @CodigoVerificacao, @DataEmissaoNfse, @Competencia, @StatusRPS, @RPSProducao, @CodEmpresa, @UrlNfse, @IssRetido, @ValorIss, @XmlNfsePref);", strConn1, transacao)
                cmdRps.Parameters.AddWithValue("@CodEnvioLoteRPS", codEnvioLoteRps)
                cmdRps.Parameters.AddWithValue("@NumeroRPS", numeroRps)
                cmdRps.Parameters.AddWithValue("@SerieRPS", serieRps.Trim().ToUpper())
                cmdRps.Parameters.AddWithValue("@NumeroLote", numeroLote)
                cmdRps.Parameters.AddWithValue("@NumeroNfse", Val(numeroNfse))
                cmdRps.Parameters.AddWithValue("@CodigoVerificacao", NZ(codigoVerificacao, String.Empty))
                cmdRps.Parameters.AddWithValue("@DataEmissaoNfse", dataEmissaoNfse)
                cmdRps.Parameters.AddWithValue("@Competencia", NZ(competencia, String.Empty))
                cmdRps.Parameters.AddWithValue("@StatusRPS", "A")
                cmdRps.Parameters.AddWithValue("@RPSProducao", dadosConfigurador.AmbienteProducao)
                cmdRps.Parameters.AddWithValue("@CodEmpresa", Val(vCODEMPRESA))
                cmdRps.Parameters.AddWithValue("@UrlNfse", NZ(urlNfse, String.Empty))
                cmdRps.Parameters.AddWithValue("@IssRetido", issRetido)
                cmdRps.Parameters.AddWithValue("@ValorIss", valorIssNumero)
                cmdRps.Parameters.AddWithValue("@XmlNfsePref", If(xmlNfse, CObj(DBNull.Value)))
                cmdRps.ExecuteNonQuery()
            End Using

            transacao.Commit()
            Return True
        Catch ex As Exception
            If transacao IsNot Nothing Then
                Try
                    transacao.Rollback()
                Catch
                End Try
            End If
            MsgBox(GetExceptionInfo(ex, "VincularNFSEComRPS"), MsgBoxStyle.Information, "Atenção")
            Return False
        End Try
    End Function

End Module
End Namespace
