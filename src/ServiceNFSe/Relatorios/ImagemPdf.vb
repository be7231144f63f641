Imports System.Drawing.Imaging
Imports System.IO

Namespace Relatorios
    ''' <summary>
    ''' The iTextSharp port in use reads no System.Drawing.Image: an image goes in as its bytes,
    ''' saved in the format the layout asks for.
    ''' </summary>
    Friend Module ImagemPdf
        Function ImagemNoFormato(imagem As System.Drawing.Image, formato As ImageFormat) As Byte()
            Using fluxo As New MemoryStream
                imagem.Save(fluxo, formato)
                Return fluxo.ToArray()
            End Using
        End Function
    End Module
End Namespace
