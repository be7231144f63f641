Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: runs code that opens windows on its own STA thread and answers every message box
''' it shows (with the given result), recording the texts, so a test can read the program's own
''' messages.
''' </summary>
Public Module Janelas

    Public Function Executar(acao As Action, Optional resposta As DialogResult = DialogResult.OK) As List(Of String)
        Dim mensagens As New List(Of String)
        Dim erro As Exception = Nothing
        Dim fio As New Thread(
            Sub()
                Dim relogio As New Windows.Forms.Timer With {.Interval = 50}
                AddHandler relogio.Tick,
                    Sub()
                        For Each caixa In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                            mensagens.Add(CStr(caixa.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(caixa)))
                            caixa.DialogResult = resposta
                        Next
                    End Sub
                relogio.Start()
                Try
                    acao()
                Catch ex As Exception
                    erro = ex
                Finally
                    relogio.Stop()
                End Try
            End Sub)
        fio.SetApartmentState(ApartmentState.STA)
        fio.Start()
        fio.Join()
        If erro IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(erro).Throw()
        Return mensagens
    End Function

End Module
