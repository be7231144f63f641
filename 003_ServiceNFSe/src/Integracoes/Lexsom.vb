Namespace Integracoes
    ''' <summary>Lexsom: ABRASF 1.00 (situation and period queries).</summary>
    Public Class Lexsom
        Inherits AbrasfWs(Of Lexsom)

        Public Sub New()
            MyBase.New("1.00", False)
        End Sub
    End Class
End Namespace
