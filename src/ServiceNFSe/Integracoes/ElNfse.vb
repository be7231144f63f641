Namespace Integracoes
    ''' <summary>EL NFS-e: ABRASF 2.04, synchronous lot.</summary>
    Public Class ElNfse
        Inherits AbrasfWs(Of ElNfse)

        Public Sub New()
            MyBase.New("2.04", True)
        End Sub
    End Class
End Namespace
