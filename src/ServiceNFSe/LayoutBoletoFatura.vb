Partial Public Class LayoutBoletoFatura

    ''' <summary>
    ''' Runs InitializeComponent; this constructor does no other setup.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
