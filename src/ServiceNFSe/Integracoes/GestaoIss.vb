Namespace Integracoes
    ''' <summary>Gestão ISS: ABRASF 2.04, synchronous lot.</summary>
    Public Class GestaoIss
        Inherits AbrasfWs(Of GestaoIss)

        Public Sub New()
            MyBase.New("2.04", True)
        End Sub
    End Class
End Namespace
