''' <summary>
''' Holds a Models.Boleto list in one property, which starts as Nothing.
''' </summary>
Public Class ListaBoletos
  Public Property Boletos As List(Of Models.Boleto)
End Class
