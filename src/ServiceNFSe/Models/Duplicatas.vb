' Plain data holder pairing a number with a due date and amount.
Namespace Models
Public Class Duplicatas

    Property Numero As Integer
    Property Vencimento As Date
    Property Valor As Decimal


End Class
End Namespace
