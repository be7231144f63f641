Imports System.Net.Http
Imports Newtonsoft.Json.Linq

Namespace Util.OAuth
''' <summary>
''' Tokens returned by the identity endpoint.
''' </summary>
Public Class TokenOAuth
    Public Property AccessToken As String
    Public Property RefreshToken As String
End Class

''' <summary>
''' Renews the Microsoft e-mail OAuth tokens. The token endpoint, client id and scope come from
''' the [OAuth] section of Config.ini (UrlToken, ClientId, Scope).
''' </summary>
Public Class LoginOAuth

    ''' <summary>
    ''' Posts a form-encoded refresh_token grant to the configured endpoint and returns the new
    ''' tokens. It throws if UrlToken is blank or if the endpoint answers with a non-success status.
    ''' Every call builds and disposes its own HttpClient.
    ''' </summary>
    Public Shared Async Function RefreshMicrosoftToken(refreshToken As String) As Task(Of TokenOAuth)
        Dim urlToken As String = Funcoes.LerConfigIni("OAuth", "UrlToken")
        ' This is checked before any request, so a blank setting fails with this message rather
        ' than with an error from HttpClient.
        If String.IsNullOrWhiteSpace(urlToken) Then Throw New Exception("O endereço do token OAuth ([OAuth] UrlToken do Config.ini) não foi configurado.")
        Dim campos As New Dictionary(Of String, String) From {
            {"grant_type", "refresh_token"},
            {"refresh_token", refreshToken},
            {"client_id", Funcoes.LerConfigIni("OAuth", "ClientId")},
            {"scope", Funcoes.LerConfigIni("OAuth", "Scope", "https://outlook.office.com/SMTP.Send offline_access")}}
        Using cliente As New HttpClient()
            Using resposta As HttpResponseMessage = Await cliente.PostAsync(urlToken, New FormUrlEncodedContent(campos))
                Dim conteudo As String = Await resposta.Content.ReadAsStringAsync()
                ' The body is read before the status check so that the exception carries both the
                ' status code and the endpoint's reply.
                If Not resposta.IsSuccessStatusCode Then Throw New Exception($"Falha ao renovar o token OAuth ({CInt(resposta.StatusCode)}): {conteudo}")
                Dim json As JObject = JObject.Parse(conteudo)
                ' A missing access_token gives Nothing here. When no refresh_token comes back, the
                ' token that was sent is kept, so the caller can store the result as it is for the
                ' next renewal.
                Return New TokenOAuth With {
                    .AccessToken = json.Value(Of String)("access_token"),
                    .RefreshToken = If(json.Value(Of String)("refresh_token"), refreshToken)}
            End Using
        End Using
    End Function

End Class
End Namespace
