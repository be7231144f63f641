Namespace Integracoes
    ''' <summary>Metropolis Web: ABRASF 1.00 (situation query).</summary>
    Public Class MetropolisWeb
        Inherits AbrasfWs(Of MetropolisWeb)

        Public Sub New()
            MyBase.New("1.00", False)
        End Sub
    End Class
End Namespace
