Imports System.IO
Imports System.IO.Compression
Imports System.Text

Namespace Util
    ''' <summary>
    ''' Compactação GZip dos XML guardados no banco (RPS.XmlNfsePrefZip).
    ''' </summary>
    Public Class ZipUtil

        ''' <summary>
        ''' Conteúdo do arquivo compactado com GZip.
        ''' </summary>
        Public Shared Function CompactarArquivoXML(ByVal caminhoArquivo As String) As Byte()
            Return Compactar(File.ReadAllBytes(caminhoArquivo))
        End Function

        ''' <summary>
        ''' Texto (UTF-8) compactado com GZip.
        ''' </summary>
        Public Shared Function CompactarString(ByVal texto As String) As Byte()
            Return Compactar(Encoding.UTF8.GetBytes(If(texto, String.Empty)))
        End Function

        ''' <summary>
        ''' Texto UTF-8 dos bytes compactados por CompactarArquivoXML/CompactarString.
        ''' </summary>
        Public Shared Function DescompactarString(ByVal dados As Byte()) As String
            Using entrada As New MemoryStream(dados)
                Using gzip As New GZipStream(entrada, CompressionMode.Decompress)
                    Using leitor As New StreamReader(gzip, Encoding.UTF8, True)
                        Return leitor.ReadToEnd()
                    End Using
                End Using
            End Using
        End Function

        Private Shared Function Compactar(ByVal dados As Byte()) As Byte()
            Using saida As New MemoryStream
                Using gzip As New GZipStream(saida, CompressionMode.Compress)
                    gzip.Write(dados, 0, dados.Length)
                End Using
                Return saida.ToArray()
            End Using
        End Function

    End Class
End Namespace
