Imports System.IO
Imports Amazon.Runtime
Imports Amazon.S3
Imports Amazon.S3.Model
Imports Inside.Service.Arquivos.Domain.Dtos.Requests
Imports Inside.Service.Arquivos.Domain.Dtos.Results
Imports Inside.Service.Arquivos.Domain.Interfaces.ApiDtos
Imports Inside.Service.Arquivos.Domain.Interfaces.Repositorios

Namespace Util
    ''' <summary>
    ''' The bucket of the bucket mode: an S3-compatible storage reached with the request's endpoint,
    ''' keys and region. The endpoint names the bucket as its first path segment (path style), e.g.
    ''' http://127.0.0.1:4569/servicenfse; files are named by their path in the bucket
    ''' ("Relatórios/Empresa1/NFSe/Nota1.pdf").
    ''' </summary>
    Public Class RepositorioApi
        Implements IRepositorioApi

        ''' <summary>
        ''' The file's content as Base64 text.
        ''' </summary>
        Public Async Function ObterArquivoAsync(request As ObterArquivoApiRequest) As Task(Of String) Implements IRepositorioApi.ObterArquivoAsync
            Using cliente = CriarCliente(request)
                Using resposta = Await cliente.GetObjectAsync(NomeBucket(request), request.DiretorioArquivo).ConfigureAwait(False)
                    Using conteudo As New MemoryStream()
                        Await resposta.ResponseStream.CopyToAsync(conteudo).ConfigureAwait(False)
                        Return Convert.ToBase64String(conteudo.ToArray())
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Every file under the folder request.Diretorio (all of the bucket when it is empty).
        ''' </summary>
        Public Async Function BuscarArquivosAsync(request As BuscarArquivoRequest) As Task(Of BuscarArquivoResult) Implements IRepositorioApi.BuscarArquivosAsync
            Dim resultado As New BuscarArquivoResult()
            Dim prefixo As String = If(request.Diretorio, String.Empty).Replace("\"c, "/"c).Trim("/"c)
            Using cliente = CriarCliente(request)
                Dim pedido As New ListObjectsV2Request With {.BucketName = NomeBucket(request), .Prefix = If(prefixo = String.Empty, String.Empty, prefixo & "/")}
                Do
                    Dim resposta = Await cliente.ListObjectsV2Async(pedido).ConfigureAwait(False)
                    For Each objeto In resposta.S3Objects
                        resultado.Arquivos.Add(New BuscarArquivoResult.Arquivo With {.NomeArquivo = objeto.Key, .DataModificacao = objeto.LastModified})
                    Next
                    pedido.ContinuationToken = resposta.NextContinuationToken
                Loop While Not String.IsNullOrEmpty(pedido.ContinuationToken)
            End Using
            Return resultado
        End Function

        ''' <summary>
        ''' Uploads the local file DiretorioArquivo as DiretorioDestino.
        ''' </summary>
        Public Async Function SalvarArquivoAsync(request As SalvarArquivoRequest) As Task(Of Boolean) Implements IRepositorioApi.SalvarArquivoAsync
            Using cliente = CriarCliente(request)
                ' Plain (not chunk-signed) body: S3-compatible storages other than S3 itself keep
                ' a chunk-signed body as it came, signatures included.
                Dim resposta = Await cliente.PutObjectAsync(New PutObjectRequest With {.BucketName = NomeBucket(request), .Key = request.DiretorioDestino, .FilePath = request.DiretorioArquivo, .UseChunkEncoding = False}).ConfigureAwait(False)
                Return resposta.HttpStatusCode = Net.HttpStatusCode.OK
            End Using
        End Function

        Public Async Function RemoverArquivoAsync(request As RemoverArquivoRequest) As Task(Of Boolean) Implements IRepositorioApi.RemoverArquivoAsync
            Using cliente = CriarCliente(request)
                Dim resposta = Await cliente.DeleteObjectAsync(NomeBucket(request), request.DiretorioArquivo).ConfigureAwait(False)
                Return resposta.HttpStatusCode = Net.HttpStatusCode.NoContent OrElse resposta.HttpStatusCode = Net.HttpStatusCode.OK
            End Using
        End Function

        Private Shared Function CriarCliente(request As IApiRequest) As AmazonS3Client
            Dim configuracao As New AmazonS3Config With {
                .ServiceURL = request.Url.GetLeftPart(UriPartial.Authority),
                .ForcePathStyle = True,
                .RequestChecksumCalculation = RequestChecksumCalculation.WHEN_REQUIRED,
                .ResponseChecksumValidation = ResponseChecksumValidation.WHEN_REQUIRED}
            If Not String.IsNullOrWhiteSpace(request.Region) Then configuracao.AuthenticationRegion = request.Region
            Return New AmazonS3Client(New BasicAWSCredentials(request.AccessKey, request.SecretKey), configuracao)
        End Function

        Private Shared Function NomeBucket(request As IApiRequest) As String
            Return request.Url.AbsolutePath.Trim("/"c).Split("/"c)(0)
        End Function

    End Class
End Namespace
