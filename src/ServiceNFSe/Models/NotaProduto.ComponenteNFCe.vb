Namespace Models
Partial Public Class NotaProduto

    ''' <summary>
    ''' The NFC-e DANFCe component GerarDanfce configures and calls for every note.
    ''' </summary>
    Private Shared ReadOnly spdNFCe As New NFCeX.NFCeComponent

End Class
End Namespace
