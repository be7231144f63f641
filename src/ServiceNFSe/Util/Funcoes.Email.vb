' Sends NFS-e notification emails and general emails with attachments, relying on module-level
' state such as vCODEMPRESA, vNOMEUsuario and dadosConfigurador. EncaminharEmailNfse reads the
' customer address and the issuing company's data from the database, fills an HTML template with
' them and the verification links, passes the text to EnviarEmail and, on success, marks the RPS
' row as emailed. EnviarEmail loads the current user's sending settings from Senhas and picks one
' of three routes: the mail-server routine, the EASendMail library or System.Net.Mail.
' TestarEnvioEmail reuses EnviarEmail for a test message, and ClassItemDoCbx pairs a description
' with a code for list controls.
Option Explicit On

Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Mail
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors
Imports Inside.Service.Arquivos
Imports Inside.Service.Commons
Imports Inside.Service.Commons.Util
Imports iTextSharp.text.pdf
Imports MessagingToolkit.QRCode.Codec
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util.Enumeradores
Imports ServiceNFSe.WebSiteFESS.Util.Constantes
Imports System.Web.HttpUtility

Namespace Util
Partial Module Funcoes

#Region "Email"
''' <summary>
''' Returns True only when the email was sent and the RPS row was updated; every failure, including
''' exceptions thrown by EnviarEmail, ends in False, with a message box only when mostrarMensagens
''' is True.
''' </summary>
Public Async Function EncaminharEmailNfse(vCodCliente As String, vNFSE As String, vNumRPS As String, vSerieRPS As String, vCodVerificacao As String, mostrarMensagens As Boolean) As Task(Of Boolean)
        ' When no customer code is given, it is looked up from the outgoing invoice with this RPS
        ' number, series and company, with single quotes in the series doubled for the SQL
        ' literal.
        If String.IsNullOrWhiteSpace(vCodCliente) Then vCodCliente = NZ(pesquisa("Cliente", "NotasFiscaisSaída", "NúmeroNota=" & CLng(vNumRPS) & " AND Série='" & If(vSerieRPS, "").Replace("'", "''") & "' AND Empresa=" & vCODEMPRESA), "")
        ' All five identifiers are required, because each one feeds the lookups, the template or
        ' the final UPDATE.
        If String.IsNullOrWhiteSpace(vCodCliente) OrElse String.IsNullOrWhiteSpace(vNFSE) OrElse String.IsNullOrWhiteSpace(vNumRPS) OrElse String.IsNullOrWhiteSpace(vSerieRPS) OrElse String.IsNullOrWhiteSpace(vCodVerificacao) Then Return False

        'Carrega os dados de Email do Cliente e da Empresa Prestadora de Serviço
        Dim strCodAutenticidade, strRazao, strCNPJ, strLinkVerificacaoAutenticidade, strLinkAutenticidade, strEmailCliente As String
        strLinkVerificacaoAutenticidade = New String("")
        strRazao = New String("")
        strCNPJ = New String("")
        strCodAutenticidade = New String("")
        strLinkAutenticidade = New String("")
        strEmailCliente = New String("")
        Dim strInscricaoMunicipal As New String("")

        Dim strSql As String = " SELECT EmailNotaDigital, Email FROM Clientes WHERE CodCliente = " & CLng(vCodCliente)
        For Each dr As Object In retornarResultadoSELECT(strSql)
            ' EmailNotaDigital is preferred and Email is the fallback, cut to 80 characters; if
            ' several rows came back, the last one wins.
            strEmailCliente = Left(If(String.IsNullOrWhiteSpace(dr("EmailNotaDigital").ToString()), Trim(dr("Email").ToString()), dr("EmailNotaDigital").ToString()), 80)
        Next
        strSql = $"SELECT RazãoSocial, 
                            CGC, 
                            InscriçãoMunicipal 
                     FROM Empresas 
                     WHERE CodEmpresa = {vCODEMPRESA}"
        ' Company name, municipal registration and CNPJ for the current vCODEMPRESA fill the
        ' template placeholders below.
        For Each dr As Object In retornarResultadoSELECT(strSql)
            strRazao = Trim(dr("RazãoSocial").ToString)
            strInscricaoMunicipal = Trim(dr("InscriçãoMunicipal").ToString)
            strCNPJ = Trim(dr("CGC").ToString)
        Next

        If String.IsNullOrWhiteSpace(strEmailCliente) Then
            If mostrarMensagens = True Then MsgBox("Cliente " & vCodCliente & " sem e-mail cadastrado. Verifique!", vbCritical, "Informação")
            Return False
        End If

        ' The note-specific link comes from RetornarURLAutenticidadeNFSe. Each listed Prestadora
        ' then sets its portal address, and for SIL_TECNOLOGIA the note link is replaced by the
        ' verification code itself. Any other provider leaves the portal link empty.
        strLinkAutenticidade = RetornarURLAutenticidadeNFSe(vCodVerificacao, vNFSE, vNumRPS, vSerieRPS)
        If vPrestadora = Prestadora.CURITIBA Then
            strLinkVerificacaoAutenticidade = "https://isscuritiba.curitiba.pr.gov.br/portalnfse/autenticidade.aspx"
        ElseIf vPrestadora = Prestadora.GOIANIA Then
            strLinkVerificacaoAutenticidade = "http://www2.goiania.go.gov.br/sistemas/snfse/asp/snfse00210f0.asp"
        ElseIf vPrestadora = Prestadora.SIL_TECNOLOGIA Then
            strLinkVerificacaoAutenticidade = "http://201.54.7.2:9090/tbw/loginWeb.jsp?execobj=NFENotaFiscalBuscarDireto"
            strLinkAutenticidade = vCodVerificacao
        ElseIf vPrestadora = Prestadora.FINTEL Then
            strLinkVerificacaoAutenticidade = "https://maringa.fintel.com.br/VerificarAutenticidade"
        End If

        Dim strMsg As String
        ' The template is read from Dependencias\EmailNFSe.html under the application folder, and
        ' the file share flags allow concurrent readers and writers.
        Using file As New FileStream(Application.StartupPath & "\Dependencias\EmailNFSe.html", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite), sr As New StreamReader(file)
            strMsg = sr.ReadToEnd()
        End Using

        ' The NFS-e number is left-padded with zeros to six digits, so "123" becomes "000123".
        strMsg = strMsg.Replace("[NFSE]", vNFSE.PadLeft(6, "0"c))
        strMsg = strMsg.Replace("[RAZAO]", strRazao)
        strMsg = strMsg.Replace("[IM]", strInscricaoMunicipal)
        strMsg = strMsg.Replace("[CNPJ]", strCNPJ)
        ' LINKPORTAL and LINKNFSE are plain tokens without brackets, so any other occurrence of
        ' those words in the template is replaced as well.
        strMsg = strMsg.Replace("LINKPORTAL", strLinkVerificacaoAutenticidade)
        strMsg = strMsg.Replace("LINKNFSE", strLinkAutenticidade)

        Try
            If Await EnviarEmail(strEmailCliente, "Envio de NFS-e", strMsg, New List(Of String), vCodCliente, dadosConfigurador.UtilizarRotinaEmailService) Then
                If mostrarMensagens = True Then MsgBox("Email Enviado com Sucesso !", vbInformation, "Informação")
                ' The row is matched by RPS number, series, company and the configured
                ' environment, which is written as the Boolean's text form ("True"/"False") to
                ' match the RPSProducao column.
                Dim sqlStr = $"UPDATE RPS 
                                                 SET EmailEnviado = 'True' 
                                              WHERE NumeroRps = @NumeroRps
                                                AND SerieRps = @SerieRps 
                                                AND SerieRps = @SerieRps 
                                                AND CodEmpresa = {vCODEMPRESA} 
                                                AND RPSProducao = '{dadosConfigurador.AmbienteProducao.ToString()}' "
                Dim Cmd As New SqlClient.SqlCommand(sqlStr, strConn1)
                Cmd.Parameters.AddWithValue("@NumeroRps", CLng(vNumRPS))
                Cmd.Parameters.AddWithValue("@SerieRps", vSerieRPS)
                Cmd.ExecuteNonQuery()
                Return True
            Else
                If mostrarMensagens = True Then MsgBox("Não Foi Possível Enviar o Email da Nota!" & vbCrLf & "NFS-e: " & vNFSE, vbCritical, "Informação")
            End If
        Catch ex As Exception
            If mostrarMensagens = True Then MsgBox("Não Foi Possível Enviar o Email da Nota!" & vbCrLf & "NFS-e: " & vNFSE, vbCritical, "Informação")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Envia os emails com anexos.
    ''' </summary>
    Public Async Function EnviarEmail(emailDestinatario As String, assunto As String, mensagem As String, arquivos As List(Of String), cliente As String, Optional ByVal usarRotinaEmailService As Boolean = False) As Task(Of Boolean)
        ' Settings come from the logged-in user; without a sender address nothing can be sent, so
        ' the method throws before building any message.
        Dim senhasEnvio As Models.Senhas = Models.Senhas.RetornaSenhas(vNOMEUsuario)
        If String.IsNullOrWhiteSpace(senhasEnvio.Email) Then Throw New Exception($"Não há um email configurado para o Usuário: {vNOMEUsuario}!")
        ' With a display name configured, the sender becomes a quoted name followed by the address
        ' in angle brackets, and the same string is used as From on every route.
        If Not String.IsNullOrWhiteSpace(senhasEnvio.EmailNomeExibicao) Then senhasEnvio.Email = $" ""{senhasEnvio.EmailNomeExibicao}"" <{senhasEnvio.Email}>"
        Dim destinatarios = New List(Of String)
        Dim copiasCco = New List(Of String)
        If Not String.IsNullOrWhiteSpace(emailDestinatario) Then
            ' The recipient list is split on ";" and blank entries are dropped. The first address
            ' becomes the main recipient and the rest go to Bcc, so "a;b; ;c" sends To a and Bcc b
            ' and c.
            destinatarios.AddRange(emailDestinatario.Split(";"c))
            destinatarios.RemoveAll(Function(x) String.IsNullOrWhiteSpace(x))
            If destinatarios.Count > 1 Then
                copiasCco.AddRange(destinatarios)
                copiasCco.RemoveAt(0)
            End If
        End If
        ' First throws when no usable address remains, which also happens when emailDestinatario
        ' is empty.
        Dim destinatario As String = destinatarios.First
        Dim copiasCc = New List(Of String)
        If Not String.IsNullOrWhiteSpace(senhasEnvio.EmailCopias) Then
            copiasCc.AddRange(senhasEnvio.EmailCopias.Split(";"c))
            copiasCc.RemoveAll(Function(x) String.IsNullOrWhiteSpace(x))
        End If
        ' In mail-server mode the raw recipient string is handed over untouched. Cc addresses are
        ' the configured copies with trailing ";" and spaces removed, plus the sender when
        ' EnviaCopiaEmail approves, so "x; y; " becomes "x; y;sender".
        If dadosConfigurador.UsaServidorEmail Then
            Dim enderecosCopia As String = senhasEnvio.EmailCopias.TrimEnd(";"c, " "c)
            If EnviaCopiaEmail(senhasEnvio.CopiaEmail) Then
                If Not String.IsNullOrWhiteSpace(enderecosCopia) Then enderecosCopia &= ";"
                enderecosCopia &= senhasEnvio.Email
            End If
            enderecosCopia = Trim(enderecosCopia)

            Return EnviarEmailServidor(Trim(emailDestinatario), assunto, mensagem, senhasEnvio.Email, cliente, senhasEnvio.ConfirmaEmail, enderecosCopia, arquivos)
        Else
            If usarRotinaEmailService Then
                If String.IsNullOrWhiteSpace(emailDestinatario) Then Throw New Exception("E-mail do cliente não foi encontrado.")

                ' EASendMail route: the SMTP host comes from the user's settings and the message
                ' is created with the licence code constant.
                Dim servidor = New EASendMail.SmtpServer(senhasEnvio.EmailSmtp)
                Dim email = New EASendMail.SmtpMail(EASENDMAIL_LICENSECODE)

                email.Charset = "utf-8"
                email.From = New EASendMail.MailAddress(senhasEnvio.Email)
                email.To = destinatario
                If copiasCc IsNot Nothing Then For Each eCc In copiasCc : email.Cc.Add(New EASendMail.MailAddress(eCc)) : Next
                If copiasCco.Count >= 1 Then For Each eCco In copiasCco : email.Bcc.Add(eCco) : Next
                ' When EnviaCopiaEmail allows it, the sender also receives a Cc copy.
                If EnviaCopiaEmail(senhasEnvio.CopiaEmail) Then email.Cc.Add(senhasEnvio.Email)
                email.Subject = assunto
                email.HtmlBody = mensagem

                email.ReadReceipt = True
                For Each arquivo In arquivos
                    email.AddAttachment(arquivo)
                Next
                ' The final read-receipt flag comes from ConfirmaEmail and replaces the True set
                ' before the attachments.
                email.ReadReceipt = senhasEnvio.ConfirmaEmail

                servidor.Port = senhasEnvio.PortaEmail
                servidor.User = senhasEnvio.EmailUsuario

                ' Stored OAuth tokens are fetched by user name, with quotes doubled, and an empty
                ' result is treated like no row.
                Dim valorBancoDadosJson = NZ(retornarResultadoSELECT($"select AccesTokenUser, RefreshTokenUser from SenhasEmailOAuth WHERE Usuario ='{If(senhasEnvio.Usuario, "").Replace("'", "''")}'"), Nothing)

                If senhasEnvio.EmailAutenticado Then
                    ' With token generation enabled and a stored row present, the refresh token is
                    ' exchanged for a new token, which is saved through AtualizarDadosEmailBanco
                    ' before its access token is used as the XOAUTH2 password. Otherwise the
                    ' decrypted password is used with automatic auth selection. Without
                    ' EmailAutenticado no password is set.
                    If CBool(senhasEnvio.GerarEmailToken) AndAlso valorBancoDadosJson IsNot Nothing AndAlso valorBancoDadosJson.Count > 0 Then

                        Dim token = valorBancoDadosJson(0).item("AccesTokenUser")
                        Dim refreshToken = valorBancoDadosJson(0).item("RefreshTokenUser").ToString
                        Dim result = Await OAuth.LoginOAuth.RefreshMicrosoftToken(refreshToken)

                        AtualizarDadosEmailBanco(result, senhasEnvio.Usuario)

                        servidor.Password = result.AccessToken.ToString
                        servidor.AuthType = EASendMail.SmtpAuthType.AuthXOAUTH2

                    Else
                        servidor.Password = senhasEnvio.EmailSenhaDescriptografado
                        servidor.AuthType = EASendMail.SmtpAuthType.AuthAuto
                    End If
                End If

                ' SSL setting: 1 means direct SSL, 2 means STARTTLS, and any other value means an
                ' unencrypted connection.
                Select Case senhasEnvio.SSL
                    Case 1 : servidor.ConnectType = EASendMail.SmtpConnectType.ConnectDirectSSL
                    Case 2 : servidor.ConnectType = EASendMail.SmtpConnectType.ConnectSTARTTLS
                    Case Else : servidor.ConnectType = EASendMail.SmtpConnectType.ConnectNormal
                End Select

                Dim client As New EASendMail.SmtpClient()

                Try
                    client.SendMail(servidor, email)
                Catch ex As Exception
                    ' Library errors are rethrown with a Portuguese prefix so callers can show a
                    ' single message.
                    Throw New Exception($"O seguinte erro ocorreu ao tentar enviar o e-mail:{vbCrLf}{ex.Message}")
                End Try

            Else
                If String.IsNullOrWhiteSpace(emailDestinatario) Then Throw New Exception("E-mail do cliente não foi encontrado.")

                ' System.Net.Mail route: the message and the SMTP client are disposed by Using
                ' once sending finishes, which also releases the attachment files.
                Using mensagemEmail As New MailMessage()
                    mensagemEmail.From = New MailAddress(senhasEnvio.Email)

                    mensagemEmail.To.Add(New MailAddress(destinatario))

                    If copiasCc IsNot Nothing Then
                        For Each eCc In copiasCc
                            mensagemEmail.CC.Add(New MailAddress(eCc))
                        Next
                    End If
                    If copiasCco.Count >= 1 Then For Each eCco In copiasCco : mensagemEmail.Bcc.Add(eCco) : Next

                    If EnviaCopiaEmail(senhasEnvio.CopiaEmail) Then mensagemEmail.CC.Add(senhasEnvio.Email)

                    mensagemEmail.Subject = assunto
                    mensagemEmail.Body = mensagem
                    mensagemEmail.Priority = MailPriority.Normal
                    mensagemEmail.IsBodyHtml = True
                    For Each arquivo In arquivos
                        mensagemEmail.Attachments.Add(New Attachment(arquivo, "application/octet-stream"))
                    Next
                    ' The read confirmation is requested through the Disposition-Notification-To
                    ' header, pointing back to the sender.
                    If senhasEnvio.ConfirmaEmail Then mensagemEmail.Headers.Add("Disposition-Notification-To", senhasEnvio.Email)

                    Using clienteSmtp As New SmtpClient()
                        clienteSmtp.Host = senhasEnvio.EmailSmtp
                        ' Port 465 is replaced by 587 and every other port is kept as it is.
                        clienteSmtp.Port = If(senhasEnvio.PortaEmail = 465, 587, senhasEnvio.PortaEmail)
                        clienteSmtp.EnableSsl = senhasEnvio.SSL > 0 OrElse True
                        If senhasEnvio.EmailAutenticado Then
                            Dim autenticacao As NetworkCredential = New NetworkCredential(senhasEnvio.EmailUsuario, senhasEnvio.EmailSenhaDescriptografado)
                            clienteSmtp.UseDefaultCredentials = False
                            clienteSmtp.Credentials = autenticacao
                        Else
                            clienteSmtp.UseDefaultCredentials = False
                        End If
                        ' The timeout is in milliseconds, so 200000 allows 200 seconds for the
                        ' send.
                        clienteSmtp.Timeout = 200000
                        clienteSmtp.Send(mensagemEmail)
                    End Using
                End Using

            End If
        End If
        ' Reached by both library routes after a send that did not throw, so failures reach the
        ' caller as exceptions, not as False.
        Return True
    End Function

    ''' <summary>
    ''' The mail-server mode is rejected up front. Otherwise a fixed test message is sent to the
    ''' user's own sender address with customer "0" and no attachments, and any exception goes back
    ''' to the caller.
    ''' </summary>
    Public Async Function TestarEnvioEmail(usaServidorEmail As Boolean, usarRotinaEmailService As Boolean) As Task(Of Boolean)
        Try
            If usaServidorEmail Then Throw New Exception("O Teste para o processo do servidor de e-mail não disponível pelo Service NFS-e.")
            Dim senhasEnvio As Models.Senhas = Models.Senhas.RetornaSenhas(vNOMEUsuario)
            Dim assunto As String = $"Teste de Configurações"
            Dim mensagem As String = $"Caso a mensagem tenha sido recebida, o servidor de email está configurado corretamente."
            Dim arquivos As New List(Of String)
            Return Await EnviarEmail(senhasEnvio.Email, assunto, mensagem, arquivos, "0", usarRotinaEmailService)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Module

''' <summary>
''' Item for list or combo controls that keeps a description and a code. ToString returns the
''' description, so controls that show ToString display the text while the code stays available
''' through codigoItem.
''' </summary>
Public Class ClassItemDoCbx
    Private descreve As String
    Private codigoCbx As String
    Sub New(ByVal Descricao As String, ByVal Codigo As String)
        descreve = Descricao
        codigoCbx = Codigo
    End Sub
    Public ReadOnly Property descreveItem As String
        Get
            Return descreve
        End Get
    End Property
    Public ReadOnly Property codigoItem As String
        Get
            Return codigoCbx
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return descreve
    End Function
End Class

End Namespace
