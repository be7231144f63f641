Namespace Integracoes
    ''' <summary>Thema: the ABRASF 1.00 service Resende speaks, with the same calls.</summary>
    Public Class Thema
        Inherits Resende
    End Class
End Namespace
