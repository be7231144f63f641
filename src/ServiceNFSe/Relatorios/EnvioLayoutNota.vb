Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Util

Namespace Relatorios
    ''' <summary>
    ''' Writes the PDF of one note for e-mail, WhatsApp, printing or saving, in the layout the
    ''' company is configured for.
    ''' </summary>
    Public Class EnvioLayoutNota

        ''' <summary>
        ''' Writes the note to caminhoArquivo: the SYNOZA layout for those units; with DevExpress on
        ''' and a layout stored, the layout the user edited; the standard DevExpress mirror when
        ''' chosen; otherwise LayoutEspelhoNotaPadrao, which may instead fetch the city's own file
        ''' and change caminhoArquivo to it. No present layout draws a footer, so desenharRodape
        ''' changes nothing; visualizar opens the written file. pdfNfseEspelho is left as it came:
        ''' no present layout tells whether the city's PDF was obtained.
        ''' </summary>
        Public Shared Sub GerarLayoutNota(ByRef caminhoArquivo As String, nota As Models.NotaDadosRelatorio, certificado As X509Certificate2, desenharRodape As Boolean, visualizar As Boolean, Optional ByRef pdfNfseEspelho As Boolean = False)

            If LayoutNotaSynoza.EnviaLayoutSynoza_Garlenor_Selmedor() Then
                LayoutNotaSynoza.GerarNotaSynoza(nota, caminhoArquivo)
            ElseIf (Funcoes.dadosConfigurador.UtilizarDevExpress AndAlso Funcoes.dadosConfigurador.UtilizaLayoutDevExpressNfse) OrElse Funcoes.dadosConfigurador.UtilizaLayoutEspelhoPadraoDevExpress Then
                Dim relatorio As DevExpress.XtraReports.UI.XtraReport
                If Funcoes.dadosConfigurador.UtilizarDevExpress AndAlso Funcoes.dadosConfigurador.UtilizaLayoutDevExpressNfse Then
                    Dim espelho As New EspelhoNFSeRelatorio
                    espelho.CarregarLayout()
                    relatorio = espelho
                Else
                    relatorio = New LayoutPadraoNFSeDevExpress
                End If
                Using relatorio
                    relatorio.DataSource = New List(Of Models.NotaEspelhoView) From {
                        New Models.NotaEspelhoView(New List(Of Models.NotaDadosRelatorio) From {nota},
                                                   New List(Of Models.Empresa) From {Funcoes.dadosEmpresa},
                                                   New List(Of Models.ConfiguracaoEmpresa) From {Funcoes.dadosConfigurador})
                    }
                    relatorio.CreateDocument()
                    relatorio.ExportToPdf(caminhoArquivo)
                End Using
            Else
                LayoutEspelhoNotaPadrao.GerarRpsViaEmail(nota, caminhoArquivo, certificado)
            End If

            If visualizar AndAlso IO.File.Exists(caminhoArquivo) Then Process.Start(caminhoArquivo)

        End Sub

    End Class
End Namespace
