Namespace Integracoes
    ''' <summary>Gov Digital: ABRASF 2.00, synchronous lot, NFS-e range query.</summary>
    Public Class GovDigital
        Inherits AbrasfWs(Of GovDigital)

        Public Sub New()
            MyBase.New("2.00", True)
        End Sub
    End Class
End Namespace
