Imports System.IO
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' Elotech through the WSProxy.jar client the company keeps in ELOTECH_pathEmpresa: the
    ''' requests and replies are ElotechWs'; only the send goes through the client's enviar.bat
    ''' (operation, request, reply file), which signs and posts it.
    ''' </summary>
    Public Class Elotech
        Inherits ElotechWs

        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, pathArquivo As String) As Boolean
            Dim pathRetorno As String = PATH_Respostas & Path.GetFileName(pathArquivo)
            Try
                If File.Exists(pathRetorno) Then File.Delete(pathRetorno)
                File.Copy(pathArquivo, ELOTECH_pathEnviado & Path.GetFileName(pathArquivo), True)
                Dim inicio As New ProcessStartInfo(ELOTECH_pathEmpresa & "enviar.bat", $"{PadraoAbrasf.ObtemNomeMetodoWebServiceV200(servico)} ""{pathArquivo}"" ""{pathRetorno}""") With {
                    .WorkingDirectory = ELOTECH_pathEmpresa.Replace("\"c, Path.DirectorySeparatorChar), .UseShellExecute = False, .CreateNoWindow = True}
                Using processo As Process = Process.Start(inicio)
                    If Not processo.WaitForExit(dadosConfigurador.Timeout) Then processo.Kill()
                End Using
                If Not File.Exists(pathRetorno) Then Throw New Exception($"O WSProxy não gravou a resposta (veja {ELOTECH_pathLogs}).")
                Return True
            Catch ex As Exception
                MsgBox(GetExceptionInfo(ex, "TransmitirServicos Elotech. Serviço: " & CInt(servico)), MsgBoxStyle.Information, "Atenção")
                Return False
            End Try
        End Function
    End Class
End Namespace
