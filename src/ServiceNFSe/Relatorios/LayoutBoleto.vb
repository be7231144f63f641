Imports System.IO
Imports QRCoder

Namespace Relatorios
    ''' <summary>
    ''' Writes one boleto as PDF in the DevExpress layout of its type (Envelope, Publicidade, Fatura, Fatura2).
    ''' Individual, Carnê and Aceite have no layout here (their PDFs come from
    ''' Boleto.GeraImpressaoBoletoInside).
    ''' </summary>
    Public Class LayoutBoleto

        ''' <summary>
        ''' Writes the boleto to caminhoArquivo. A PIX EMV text, when there is one, is shown as its
        ''' QR code and as copy-and-paste text. Nothing is written for a type without layout.
        ''' </summary>
        Public Sub GerarBoleto(caminhoArquivo As String, boleto As Models.Boleto, tipoBoleto As Enumeradores.TipoBoleto, ByRef infoEnvio As Controladores.Emails.InfoEnvioEmail, agrupado As Boolean, pixEmv As String)

            Dim relatorio As DevExpress.XtraReports.UI.XtraReport
            Select Case tipoBoleto
                Case Enumeradores.TipoBoleto.Envelope
                    relatorio = New LayoutBoletoEnvelope
                Case Enumeradores.TipoBoleto.Publicidade
                    relatorio = New LayoutBoletoPublicidade
                Case Enumeradores.TipoBoleto.Fatura
                    relatorio = New LayoutBoletoFatura
                Case Enumeradores.TipoBoleto.Fatura2
                    relatorio = New LayoutBoletoFatura2
                Case Else
                    Exit Sub
            End Select

            If Not String.IsNullOrWhiteSpace(pixEmv) Then
                boleto.pixEmv = True
                boleto.PixCopiaCola = pixEmv
                Using gerador As New QRCodeGenerator
                    boleto.QRCode = Image.FromStream(New MemoryStream(New PngByteQRCode(gerador.CreateQrCode(pixEmv, QRCodeGenerator.ECCLevel.M)).GetGraphic(10)))
                End Using
            End If

            ' The layouts read [pixEmv] through their calculated field of that name, which has no
            ' expression of its own: it is given the boleto's value here.
            For Each campo As DevExpress.XtraReports.UI.CalculatedField In relatorio.CalculatedFields
                If campo.Name = "pixEmv" Then campo.Expression = boleto.pixEmv.ToString()
            Next

            Using relatorio
                relatorio.DataSource = New List(Of Models.Boleto) From {boleto}
                relatorio.CreateDocument()
                relatorio.ExportToPdf(caminhoArquivo)
            End Using

        End Sub

    End Class
End Namespace
