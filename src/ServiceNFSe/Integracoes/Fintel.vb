Namespace Integracoes
    ''' <summary>Fintel: ABRASF 2.02, synchronous lot, substitution.</summary>
    Public Class Fintel
        Inherits AbrasfWs(Of Fintel)

        Public Sub New()
            MyBase.New("2.02", True)
        End Sub
    End Class
End Namespace
