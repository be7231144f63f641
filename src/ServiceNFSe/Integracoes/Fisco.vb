Namespace Integracoes
    ''' <summary>Fisco: ABRASF 2.03.</summary>
    Public Class Fisco
        Inherits AbrasfWs(Of Fisco)

        ''' <summary>
        ''' Same base as Fintel, but with version 2.03 and False where Fintel passes True.
        ''' </summary>
        Public Sub New()
            MyBase.New("2.03", False)
        End Sub
    End Class
End Namespace
