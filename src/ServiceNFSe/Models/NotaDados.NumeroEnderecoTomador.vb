' Normalises the invoice taker's street number: integers are returned without formatting, while
' zero or non-numeric text follows a configured rule.
Namespace Models
Partial Public Class NotaDados

    Private Shared Function ObtemNumeroEnderecoTomador(numeroEndereco As String) As String
        Dim endereco As Integer = 0
        Integer.TryParse(numeroEndereco, endereco)
        ' Reached for "0" or unparsable text such as "12A"; a value like "007" skips this branch
        ' and returns "7".
        If endereco = 0 Then
            Select Case Util.dadosConfigurador.FormaEnvioNumeroEndereco
                Case Enumeradores.FormaEnvioNumeroEndereco.EnviarVazia
                    Return ""
                Case Enumeradores.FormaEnvioNumeroEndereco.EnviarSN
                    Return "SN"
                Case Enumeradores.FormaEnvioNumeroEndereco.EnviarOriginal
                    Return numeroEndereco
            End Select
        End If
        Return endereco.ToString
    End Function

End Class
End Namespace
