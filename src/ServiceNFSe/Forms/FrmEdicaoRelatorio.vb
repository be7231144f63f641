Imports System.IO
Imports System.Text
Imports DevExpress.XtraReports.UI
Imports ServiceNFSe.Util

Namespace Forms
''' <summary>
''' Edits the layout of a report as its layout XML. "Salvar" loads the edited text into Relatorio
''' (a layout that does not load is refused) and stores it as the company's layout of the report
''' type chosen in the settings (dadosConfigurador.ModeloRelatorio).
''' </summary>
Public Class FrmEdicaoRelatorio
    Inherits Form

    ''' <summary>
    ''' Must be set before the form is shown, because Load reads its layout. Salvar then loads the
    ''' edited layout into this same instance.
    ''' </summary>
    Public Property Relatorio As XtraReport

    Friend WithEvents txtLayout As New TextBox With {.Location = New Point(12, 12), .Size = New Size(760, 500), .Multiline = True,
        .ScrollBars = ScrollBars.Both, .WordWrap = False, .AcceptsReturn = True, .AcceptsTab = True, .Font = New Font(FontFamily.GenericMonospace, 9),
        .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents btnSalvar As New Button With {.Text = "Salvar", .Location = New Point(616, 522), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(697, 522), .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    Public Sub New()
        Text = "Edição do layout do relatório"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(784, 557)
        Controls.AddRange({txtLayout, btnSalvar, btnCancelar})
        ' With CancelButton set, Esc acts like Cancel. The button's DialogResult closes a modal
        ' dialog without storing anything.
        CancelButton = btnCancelar
    End Sub

    Private Sub FrmEdicaoRelatorio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The layout goes to memory and is decoded as UTF-8 for the text box. Salvar encodes the
        ' text back with UTF-8, so both directions use the same encoding.
        Using stream As New MemoryStream()
            Relatorio.SaveLayoutToXml(stream)
            txtLayout.Text = Encoding.UTF8.GetString(stream.ToArray())
        End Using
    End Sub

    Private Sub btnSalvar_Click(sender As Object, e As EventArgs) Handles btnSalvar.Click
        Try
            Using stream As New MemoryStream(Encoding.UTF8.GetBytes(txtLayout.Text))
                Relatorio.LoadLayoutFromXml(stream, True)
            End Using
        Catch ex As Exception
            ' When loading fails, the form stays open and no stored layout changes.
            MsgBox($"O layout não é válido:{vbNewLine}{ex.Message}", vbInformation, "Atenção")
            Exit Sub
        End Try

        ' The bytes stored come from saving Relatorio again, not from the typed text. So what is
        ' kept is the layout as the report read it.
        Dim layout As Byte()
        Using stream As New MemoryStream()
            Relatorio.SaveLayoutToXml(stream)
            layout = stream.ToArray()
        End Using

        Dim configuracao = Funcoes.dadosConfigurador
        ' If ModeloRelatorio matches none of these cases, no field is assigned, but
        ' AtualizarRelatorioDevExpress still runs and the form still closes with OK.
        Select Case configuracao.ModeloRelatorio
            Case Enumeradores.TipoRelatorio.NotaFiscalServico
                configuracao.RelatorioDevExpressArray = layout
            Case Enumeradores.TipoRelatorio.GestaoRisco
                configuracao.RelatorioGestaoRisco = layout
            Case Enumeradores.TipoRelatorio.CriticaOS
                configuracao.RelatorioCriticaOS = layout
        End Select
        configuracao.AtualizarRelatorioDevExpress(configuracao.ModeloRelatorio)
        ' Setting DialogResult closes the modal form and reports OK to the caller.
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
