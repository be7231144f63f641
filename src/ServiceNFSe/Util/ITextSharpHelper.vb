Imports iTextSharp.text
Imports iTextSharp.text.pdf

Namespace Util
''' <summary>
''' Fonts and cells shared by the iTextSharp reports.
''' </summary>
Public Class ITextSharpHelper

    Public Shared ReadOnly Property FonteCabecalho As Font
        Get
            Return FontFactory.GetFont(FontFactory.HELVETICA_BOLD, 12, BaseColor.BLACK)
        End Get
    End Property

    Public Shared ReadOnly Property FontePequenaNegrito As Font
        Get
            Return FontFactory.GetFont(FontFactory.HELVETICA_BOLD, 7, BaseColor.BLACK)
        End Get
    End Property

    ''' <summary>
    ''' Cell holding the text as one phrase. tamanhoFonte 0 keeps the font's size, colspan 0 counts
    ''' as 1, borda is a Rectangle border value (0 none).
    ''' </summary>
    Public Shared Function GerarCelulaPdfFrase(texto As String, alinhamentoHorizontal As Integer, entrelinha As Single, paddingTop As Single, paddingBottom As Single, tamanhoFonte As Single, fonte As Font, colspan As Integer, borda As Integer) As PdfPCell
        Dim fonteCelula As New Font(fonte)
        If tamanhoFonte > 0 Then fonteCelula.Size = tamanhoFonte
        Dim celula As New PdfPCell(New Phrase(If(texto, String.Empty), fonteCelula))
        celula.HorizontalAlignment = alinhamentoHorizontal
        celula.SetLeading(0, If(entrelinha > 0, entrelinha, 1))
        celula.PaddingTop = paddingTop
        celula.PaddingBottom = paddingBottom
        celula.Colspan = Math.Max(colspan, 1)
        celula.Border = borda
        Return celula
    End Function

End Class
End Namespace
