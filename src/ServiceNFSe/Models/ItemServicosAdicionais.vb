' Plain data holder for one additional service line item. It carries the description, quantity,
' unit, total, gross and monthly values, discount, CNAE and service code, and the class itself
' computes and checks none of them.
Namespace Models

    Public Class ItemServicosAdicionais
        Public Property ServicoAdicional As Boolean
        Public Property Descricao As String
        Public Property Quantidade As Decimal
        Public Property ValorUnitario As Decimal
        Public Property ValorTotal As Decimal
        Public Property Desconto As Decimal
        Public Property ValorMensal As Decimal
        Public Property CNAE As String
        Public Property ValorBruto As Decimal
        Public Property CodServico As String
    End Class

End Namespace
