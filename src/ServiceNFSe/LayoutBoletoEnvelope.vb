Partial Public Class LayoutBoletoEnvelope

    ''' <summary>
    ''' Runs InitializeComponent; this constructor does no other setup.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
