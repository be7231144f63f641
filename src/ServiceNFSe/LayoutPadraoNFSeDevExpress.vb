Partial Public Class LayoutPadraoNFSeDevExpress

    'Required by the Printing Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
