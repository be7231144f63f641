Namespace Integracoes
    ''' <summary>Infisc's ABRASF service (2.04, synchronous lot); the older Infisc layout is Infisc.</summary>
    Public Class InfiscNew
        Inherits AbrasfWs(Of InfiscNew)

        Public Sub New()
            MyBase.New("2.04", True)
        End Sub
    End Class
End Namespace
