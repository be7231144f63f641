Imports System.IO
Imports DevExpress.XtraReports.UI

Namespace Forms
''' <summary>
''' Preview of a report: ExibirRelatorio writes the report's PDF to a temporary file (ArquivoPdf),
''' and the window opens it in the system's PDF viewer when shown ("Abrir" opens it again).
''' </summary>
Public Class FrmVisualizarRelatorio
    Inherits Form

    ''' <summary>
    ''' Empty until ExibirRelatorio runs; until then AbrirPdf does nothing.
    ''' </summary>
    Public ReadOnly Property ArquivoPdf As String

    Friend WithEvents lbArquivo As New Label With {.Location = New Point(12, 12), .Size = New Size(460, 40)}
    Friend WithEvents btnAbrir As New Button With {.Text = "Abrir", .Location = New Point(316, 60)}
    Friend WithEvents btnFechar As New Button With {.Text = "Fechar", .Location = New Point(397, 60)}

    Public Sub New()
        Text = "Visualização do relatório"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(484, 95)
        Controls.AddRange({lbArquivo, btnAbrir, btnFechar})
    End Sub

    ''' <summary>
    ''' Must run before the form is shown, because Shown opens the file. Each call writes a new
    ''' file, and earlier ones stay in the temp folder.
    ''' </summary>
    Public Sub ExibirRelatorio(relatorio As XtraReport)
        If relatorio Is Nothing Then Throw New ArgumentException("Nenhum relatório para visualizar.")
        ' The "N" format gives 32 hex digits without hyphens, so each export gets its own name.
        _ArquivoPdf = Path.Combine(Path.GetTempPath(), $"Relatorio_{Guid.NewGuid():N}.pdf")
        relatorio.ExportToPdf(_ArquivoPdf)
        lbArquivo.Text = $"Relatório gerado em:{vbNewLine}{_ArquivoPdf}"
    End Sub

    Private Sub AbrirPdf()
        ' Nothing happens if no report was exported yet or the file has been removed.
        If String.IsNullOrEmpty(ArquivoPdf) OrElse Not File.Exists(ArquivoPdf) Then Exit Sub
        Try
            ' Any failure to start the viewer is shown in a message instead of being thrown.
            Process.Start(ArquivoPdf)
        Catch ex As Exception
            MsgBox($"Não foi possível abrir o arquivo {ArquivoPdf}:{vbNewLine}{ex.Message}", vbInformation, "Atenção")
        End Try
    End Sub

    ''' <summary>
    ''' Shown fires once, after the first display, so the PDF opens as soon as the window appears.
    ''' </summary>
    Private Sub FrmVisualizarRelatorio_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        AbrirPdf()
    End Sub

    Private Sub btnAbrir_Click(sender As Object, e As EventArgs) Handles btnAbrir.Click
        AbrirPdf()
    End Sub

    Private Sub btnFechar_Click(sender As Object, e As EventArgs) Handles btnFechar.Click
        Close()
    End Sub

End Class
End Namespace
