Namespace Integracoes
    ''' <summary>Coplan on ABRASF 2.03: synchronous lot, NFS-e range query and substitution.</summary>
    Public Class CoplanV203
        Inherits AbrasfWs(Of CoplanV203)

        Public Sub New()
            MyBase.New("2.03", True)
        End Sub
    End Class
End Namespace
