' Holds one service-order line with its description, quantity, and unit, total and gross values.
Namespace Models
    Public Class ItemOS
        Public Property Descricao As String
        Public Property Quantidade As Decimal
        Public Property ValorUnitario As Decimal
        Public Property ValorTotal As Decimal
        Public Property ValorBruto As Decimal
    End Class
End Namespace
