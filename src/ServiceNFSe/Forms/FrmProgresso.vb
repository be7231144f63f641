Namespace Global.Inside.Core.Formularios.Forms

    ''' <summary>
    ''' Shows a message (and a progress bar) while a task runs. ExecutarTarefa starts the task,
    ''' keeps the window responsive until it ends and rethrows the task's own exception, so the
    ''' caller's Catch sees the real error.
    ''' </summary>
    Public Class FrmProgresso
        Inherits Form

        Private ReadOnly lblMensagem As New Label With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter}
        Private ReadOnly barraProgresso As New ProgressBar With {.Dock = DockStyle.Bottom, .Style = ProgressBarStyle.Marquee}

        Public Sub New()
            Text = "Aguarde"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            ControlBox = False
            ShowInTaskbar = False
            ClientSize = New Size(360, 70)
            Controls.Add(lblMensagem)
            Controls.Add(barraProgresso)
        End Sub

        Public Sub New(texto As String, valor As Integer, maximo As Integer, estilo As ProgressBarStyle)
            Me.New()
            lblMensagem.Text = texto
            barraProgresso.Maximum = maximo
            barraProgresso.Value = valor
            barraProgresso.Style = estilo
        End Sub

        Public Sub ExecutarTarefa(tarefa As Task, texto As String)
            lblMensagem.Text = texto
            Show()
            Refresh()
            tarefa.Start()
            Try
                While Not tarefa.Wait(50)
                    Application.DoEvents()
                End While
            Catch ex As AggregateException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Finally
                Hide()
            End Try
        End Sub

    End Class

End Namespace
