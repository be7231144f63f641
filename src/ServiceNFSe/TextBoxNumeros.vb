' Numeric-only text box that, with the mask on, keeps its text as a right-aligned run of digits
' padded with leading zeros. KeyPress rejects non-digits and digits beyond the configured count.
' TextChanged rebuilds the padded text after every edit, and KeyDown keeps the caret at the end so
' new digits shift in from the right. Click or focus selects everything and tints the box, and
' Leave restores the white background.
Imports System.ComponentModel

''' <summary>
''' TextBox Numero
''' </summary>
Public Class TextBoxNumeros
    Inherits TextBox

#Region "Atributos"

    ''' <summary>
    ''' Width the text is padded to, and the most significant digits KeyPress accepts; left at zero,
    ''' TextChanged still pads to one character.
    ''' </summary>
    Private qtdMaxNumeros As Integer
    Private utilizaMascara As Boolean = True

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Quantidade Maxima de Numeros permitidos
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    <Category("_Qtd de Números"), Description("Quantidade Máxima de Números")>
    Public Property QuantidadeDeNúmeros() As Integer
        Get
            Return qtdMaxNumeros
        End Get
        Set(ByVal Value As Integer)
            qtdMaxNumeros = Value
        End Set
    End Property

    ''' <summary>
    ''' Utilizar Máscara com Zero a Esquerda.
    ''' </summary>
    ''' <value>Booleano</value>
    ''' <returns>Booleano</returns>
    <Category("_Com Máscara"), Description("Utiliza Zeros a Esquerda ao Digitar")>
    Public Property UtilizarMáscara() As Boolean
        Get
            Return utilizaMascara
        End Get
        Set(ByVal Value As Boolean)
            utilizaMascara = Value
        End Set
    End Property

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Evento para aplicar máscara nos valores.
    ''' </summary>
    Private Sub TextBoxValor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged

        Try
            If utilizaMascara = False Then
                Exit Sub
            End If

            Dim v As String = Trim(Me.Text)
            Dim i As Integer = qtdMaxNumeros

            ' Empty text or text with anything but digits becomes zero, so clearing the box shows all zeros.
            If v = "" OrElse v Like "*[!0-9]*" Then v = "0"

            If Len(v) < i Then
                v = StrDup(i - Len(v), "0") & v
            End If

            ' Stripping then re-padding keeps exactly i characters when the value fits: with i =
            ' 5, typing 3 after 00012 gives 000123, which becomes 123 and then 00123. Longer
            ' values are not cut.
            v = v.TrimStart("0"c).PadLeft(Math.Max(i, 1), "0"c)

            ' Setting Text raises TextChanged again, and this comparison stops that second pass
            ' from repeating.
            If Me.Text <> v Then
                Me.Text = v
            End If
            Me.SelectionStart = Len(v)
            Me.TextAlign = HorizontalAlignment.Right

        Catch ex As Exception
            MsgBox(String.Format("Ocorreu um erro: {0}", ex.Message), MsgBoxStyle.Critical, "Erro")
        End Try

    End Sub

    ''' <summary>
    ''' Evento click ou GotFocus
    ''' </summary>
    Private Sub TextBoxValor_ClickEGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, Me.GotFocus

        If utilizaMascara = True Then

            If Trim(Me.Text) = "" Then
                Me.Text = Me.Text.PadLeft(qtdMaxNumeros, "0"c)
            End If

            If IsNumeric(Me.Text) Then
                If Val(Me.Text) = 0 Then
                    Me.Text = Me.Text.PadLeft(qtdMaxNumeros, "0"c)
                End If
            End If
        End If

        Me.BackColor = Color.LightCyan
        Me.TextAlign = HorizontalAlignment.Right
        ' Selecting everything lets the next digit replace the text, because KeyPress accepts a
        ' digit when the selection covers the whole text.
        Me.SelectAll()
    End Sub

    ''' <summary>
    ''' Evento KeyDown
    ''' </summary>
    Private Sub TextBoxValor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If utilizaMascara = True Then
            ' End, Home and the arrow keys are swallowed so the caret stays at the end, where
            ' TextChanged put it.
            If e.KeyCode >= Windows.Forms.Keys.End And e.KeyCode <= Windows.Forms.Keys.Down And e.KeyCode <> Windows.Forms.Keys.Delete Then
                e.Handled = True
            End If

            If e.KeyCode = Windows.Forms.Keys.Delete Then
                ' Delete is turned into Backspace, which removes the digit before the caret at the
                ' end.
                SendKeys.Send(vbBack)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Evento keypress
    ''' </summary>
    Private Sub TextBoxValor_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        If Char.IsNumber(e.KeyChar) = False And e.KeyChar <> vbBack Then
            e.Handled = True
        End If


        If Char.IsNumber(e.KeyChar) = True Then
            ' Significant digits are counted through Val. With a limit of 5, 00123 accepts another
            ' digit but 12345 does not, unless the whole text is selected.
            If Trim(Val(Me.Text).ToString).Length >= qtdMaxNumeros And Me.SelectionLength <> Trim(Me.Text).Length Then
                e.Handled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Evento Leave
    ''' </summary>
    Private Sub TextBoxValor_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        If utilizaMascara = False Then
            ' Without the mask TextChanged does not normalise the text, so non-numeric content is
            ' reset to 0 on exit.
            If Not IsNumeric(Me.Text) Then
                Me.Text = "0"
            End If
        End If

        Me.BackColor = Color.White
    End Sub


#End Region

End Class
