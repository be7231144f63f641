Namespace Integracoes
    ''' <summary>GNota: ABRASF 1.00 (situation and period queries).</summary>
    Public Class Gnota
        Inherits AbrasfWs(Of Gnota)

        Public Sub New()
            MyBase.New("1.00", False)
        End Sub
    End Class
End Namespace
