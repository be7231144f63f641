Namespace Integracoes
    ''' <summary>SimplISS in its ABRASF layout: 2.03, asynchronous batch.</summary>
    Public Class SimplissAbrasf
        Inherits AbrasfV203
    End Class
End Namespace
