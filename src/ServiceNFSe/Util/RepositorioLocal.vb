Imports System.IO
Imports iTextSharp.text.pdf
Imports Inside.Service.Arquivos.Domain.Dtos.Requests
Imports Inside.Service.Arquivos.Domain.Interfaces.Repositorios

Namespace Util
    ''' <summary>
    ''' The local side of the bucket mode: the folder where files read from the bucket are written
    ''' to be opened (the user's temp folder, ServiceNFSe\Bucket), reading local files, and the
    ''' password-protected copy of a PDF.
    ''' </summary>
    Public Class RepositorioLocal
        Implements IRepositorioLocal

        ''' <summary>
        ''' Writes the bytes under the local folder, keeping the file's folders in the bucket
        ''' ("Relatórios/Empresa1/Nota1.pdf"), and returns the full path.
        ''' </summary>
        Public Function SalvarArquivo(arquivo As Byte(), nomeArquivo As String) As String Implements IRepositorioLocal.SalvarArquivo
            Dim caminho As String = Path.Combine(Path.GetTempPath(), "ServiceNFSe", "Bucket", nomeArquivo.Replace("/"c, Path.DirectorySeparatorChar).TrimStart(Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(caminho))
            File.WriteAllBytes(caminho, arquivo)
            Return caminho
        End Function

        Public Function AbrirArquivo(directoryFolder As String) As Byte() Implements IRepositorioLocal.AbrirArquivo
            Return File.ReadAllBytes(directoryFolder)
        End Function

        ''' <summary>
        ''' Writes "name_protegido.pdf" beside the PDF, opened only with the password (128-bit
        ''' encryption, printing allowed), and returns its path.
        ''' </summary>
        Public Function CriptografarPdf(request As CriptografarPdfRequest) As String Implements IRepositorioLocal.CriptografarPdf
            Dim caminho As String = Path.Combine(Path.GetDirectoryName(request.DiretorioArquivo), $"{Path.GetFileNameWithoutExtension(request.DiretorioArquivo)}_protegido.pdf")
            Dim leitor As New PdfReader(request.DiretorioArquivo)
            Try
                Using saida As New FileStream(caminho, FileMode.Create, FileAccess.Write)
                    PdfEncryptor.Encrypt(leitor, saida, True, request.Senha, request.Senha, PdfWriter.AllowPrinting)
                End Using
            Finally
                leitor.Close()
            End Try
            Return caminho
        End Function

    End Class
End Namespace
