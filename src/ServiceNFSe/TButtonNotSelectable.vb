''' <summary>
''' Button whose constructor clears Selectable, so clicking or Tab does not focus it.
''' </summary>
Public Class TButtonNotSelectable : Inherits Button

    Public Sub New()
        MyBase.SetStyle(ControlStyles.Selectable, False)
    End Sub

End Class
