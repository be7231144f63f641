Imports System.IO
Imports Inside.Service.Arquivos.Domain.Dtos.Requests
Imports Inside.Service.Arquivos.Domain.Interfaces.ApiDtos

Namespace Util
Partial Module Funcoes

    ' Bucket mode: the company's bucket is named in Config.ini, section [Bucket]:
    '   EndPoint  = address of the S3-compatible storage with the bucket as first path segment
    '               (http://127.0.0.1:4569/servicenfse)
    '   AccessKey, SecretKey, Region
    ' Files keep their path under the program's folder as their name in the bucket
    ' ("Relatórios/Empresa1/NFSe/Nota1.pdf"); files of the configured PDF folder go under "Relatórios".

    ''' <summary>
    ''' A request of the bucket API with the company's endpoint, keys and region.
    ''' </summary>
    Private Function RequisicaoBucket(Of T As {IApiRequest, New})() As T
        Dim requisicao As New T
        requisicao.EndPoint = LerConfigIni("Bucket", "EndPoint")
        requisicao.AccessKey = LerConfigIni("Bucket", "AccessKey")
        requisicao.SecretKey = LerConfigIni("Bucket", "SecretKey")
        requisicao.Region = LerConfigIni("Bucket", "Region")
        Return requisicao
    End Function

    ''' <summary>
    ''' Name in the bucket of a local path: relative to the program's folder, or "Relatórios\..." for
    ''' the configured PDF folder, or the path without its root; with "/" between folders.
    ''' </summary>
    Public Function ChaveArquivoBucket(caminho As String) As String
        Dim completo As String = NormalizarCaminhoBucket(caminho)
        Dim pastaPrograma As String = NormalizarCaminhoBucket(Application.StartupPath) & "/"
        Dim pastaPdf As String = If(dadosConfigurador IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(dadosConfigurador.DiretorioNotasPdf), NormalizarCaminhoBucket(dadosConfigurador.DiretorioNotasPdf) & "/", Nothing)
        If completo.StartsWith(pastaPrograma, StringComparison.OrdinalIgnoreCase) Then Return completo.Substring(pastaPrograma.Length)
        If pastaPdf IsNot Nothing AndAlso completo.StartsWith(pastaPdf, StringComparison.OrdinalIgnoreCase) Then Return "Relatórios/" & completo.Substring(pastaPdf.Length)
        Return completo.Substring(Path.GetPathRoot(completo).Length).TrimStart("/"c)
    End Function

    Private Function NormalizarCaminhoBucket(caminho As String) As String
        Return Path.GetFullPath(caminho).Replace("\"c, "/"c).TrimEnd("/"c)
    End Function

    ''' <summary>
    ''' Uploads the local file arquivo as the bucket file of the path destino.
    ''' </summary>
    Public Sub GravarArquivoBucket(arquivo As String, destino As String)
        Dim requisicao = RequisicaoBucket(Of SalvarArquivoRequest)()
        requisicao.DiretorioArquivo = arquivo
        requisicao.DiretorioDestino = ChaveArquivoBucket(destino)
        If Not New RepositorioApi().SalvarArquivoAsync(requisicao).GetAwaiter().GetResult() Then
            Throw New Exception($"Não foi possível gravar o arquivo {requisicao.DiretorioDestino} no bucket.")
        End If
    End Sub

    ''' <summary>
    ''' Shows the bucket's files under the folder pasta (FrmExplorador); "Abrir" writes the file to
    ''' the local folder of RepositorioLocal and opens it, "Remover" removes it from the bucket.
    ''' </summary>
    Public Sub AbrirFormularioExplorador(pasta As String)
        Try
            Dim requisicao = RequisicaoBucket(Of BuscarArquivoRequest)()
            requisicao.Diretorio = pasta
            Dim resultado = New RepositorioApi().BuscarArquivosAsync(requisicao).GetAwaiter().GetResult()
            Dim arquivos = resultado.Arquivos.Select(Function(x) New Models.BuscarArquivosBucket.Arquivos With {.NomeArquivo = x.NomeArquivo, .DataModificacao = x.DataModificacao}).ToList()
            Using explorador As New Forms.FrmExplorador(pasta, arquivos, AddressOf AbrirArquivoBucket, AddressOf RemoverArquivoBucket)
                explorador.ShowDialog()
            End Using
        Catch ex As Exception
            MsgBox(GetExceptionInfo(ex, "AbrirFormularioExplorador"), MsgBoxStyle.Information, "Atenção")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the bucket file nomeArquivo into the local folder and opens it.
    ''' </summary>
    Public Sub AbrirArquivoBucket(nomeArquivo As String)
        Dim requisicao = RequisicaoBucket(Of ObterArquivoApiRequest)()
        requisicao.DiretorioArquivo = nomeArquivo
        Dim conteudo As String = New RepositorioApi().ObterArquivoAsync(requisicao).GetAwaiter().GetResult()
        Dim caminho As String = New RepositorioLocal().SalvarArquivo(Convert.FromBase64String(conteudo), nomeArquivo)
        Process.Start(caminho)
    End Sub

    Public Sub RemoverArquivoBucket(nomeArquivo As String)
        Dim requisicao = RequisicaoBucket(Of RemoverArquivoRequest)()
        requisicao.DiretorioArquivo = nomeArquivo
        If Not New RepositorioApi().RemoverArquivoAsync(requisicao).GetAwaiter().GetResult() Then
            Throw New Exception($"Não foi possível remover o arquivo {nomeArquivo} do bucket.")
        End If
    End Sub

End Module
End Namespace
