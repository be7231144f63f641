Namespace Forms
''' <summary>
''' A wait window shown over its owner while a background worker runs: Iniciar shows it,
''' AtualizarMensagem changes its text (from the worker's progress reports) and Finalizar closes it.
''' </summary>
Public Class FrmEspera
    Inherits Form

    ''' <summary>
    ''' The label is added to Controls before the progress bar, so docking places the bar at the
    ''' bottom first and the label fills what is left; swapping the two Add calls would let the
    ''' label cover the bar.
    ''' </summary>
    Private ReadOnly lbMensagem As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly barraProgresso As New ProgressBar With {.Dock = DockStyle.Bottom, .Style = ProgressBarStyle.Marquee}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ControlBox = False
        ShowInTaskbar = False
        ClientSize = New Size(360, 90)
        Controls.Add(lbMensagem)
        Controls.Add(barraProgresso)
    End Sub

    Public Shared Function Iniciar(owner As Form, mensagem As String, titulo As String) As FrmEspera
        Dim frm As New FrmEspera With {.Text = titulo}
        frm.lbMensagem.Text = mensagem
        If owner IsNot Nothing Then
            ' CenterParent is not applied by a modeless Show, so the window is centred on the
            ' owner's client area by hand, with integer division: for example, an area at Left 100
            ' and Width 800 with a window 376 wide gives 100 + 424 \ 2 = 312.
            frm.StartPosition = FormStartPosition.Manual
            Dim area As Rectangle = owner.RectangleToScreen(owner.ClientRectangle)
            frm.Location = New Point(area.Left + (area.Width - frm.Width) \ 2, area.Top + (area.Height - frm.Height) \ 2)
        End If
        frm.Show(owner)
        ' Paints at once, so the text shows even if the calling thread stays busy before the
        ' message loop runs again.
        frm.Refresh()
        Return frm
    End Function

    Public Sub AtualizarMensagem(mensagem As String)
        ' Calls made after Finalizar are ignored rather than touching a disposed label.
        If IsDisposed Then Exit Sub
        lbMensagem.Text = mensagem
        lbMensagem.Refresh()
    End Sub

    Public Sub Finalizar()
        If Not IsDisposed Then Close()
    End Sub

End Class
End Namespace
