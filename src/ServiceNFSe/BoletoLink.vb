''' <summary>
''' Carries a boleto's number, note sheet, duplicata, internal codes, letter and paid flag as plain
''' properties, with no logic.
''' </summary>
Public Class BoletoLink
  Public Property NossoNumero() As String
  Public Property planilhaNotaServico() As String
  Public Property CodDuplicata() As Integer
  Public Property Duplicata() As String
  Public Property CodInternoBoleto() As Integer
  Public Property planilhaCRA() As Integer
  Public Property Letra() As String
  Public Property Pago As Boolean
End Class
