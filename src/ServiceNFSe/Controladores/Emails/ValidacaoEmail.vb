' Decides whether a service-note email may be sent, and records the outcome in an InfoEnvioEmail.
' The caller builds the object, sets the public fields, then calls ValidarEmail. ValidarEmail
' checks the recipient addresses only when sending was requested. It then checks for a missing
' boleto. Each step follows a configured action that may ask the user, and the second step can
' overwrite the first step's result and message.
Imports ServiceNFSe.Util
Imports ServiceNFSe.Models

Namespace Controladores.Emails
  Public Class ValidacaoEmail
    Public NumeroRps As String = String.Empty
    Public MensagemClienteErro As String = String.Empty
    Public PlanilhaNota As Integer = 0
    Public EmailTomador As String = String.Empty
    ''' <summary>
    ''' Paths of boleto files already gathered; the missing-boleto check in ValidarEmail runs only
    ''' while this is empty.
    ''' </summary>
    Public DiretorioBoletos As New List(Of String)

    ''' <summary>
    ''' ValidarEmail converts this with CInt, so it must hold a number whenever the boleto check is
    ''' reached.
    ''' </summary>
    Public CodigoEmpresa As String = String.Empty
    Public SerieNota As String = String.Empty

    ''' <summary>
    ''' Becomes True only when invalid addresses were accepted, by configuration or by the user.
    ''' </summary>
    Public PermiteEnviarEmailInvalido As Boolean = False

    ''' <summary>
    ''' Defaults to False, and then ValidarEmail skips every address check.
    ''' </summary>
    Public EnviarEmail As Boolean

    Public Sub New(numeroRps As String, codCliente As String, nomeCliente As String, planilhaNota As Integer)
      Me.NumeroRps = numeroRps
      Me.PlanilhaNota = planilhaNota
      ' Prefix for prompts; the name is trimmed, uppercased and cut to 50 characters.
      Me.MensagemClienteErro = String.Format("RPS: {0} Cliente: {1} - {2}", numeroRps, codCliente, Mid(nomeCliente.Trim.ToUpper, 1, 50))
    End Sub

    ''' <summary>
    ''' Returns True when sending may go on; infoEnvio keeps the type and text of the last warning
    ''' or error set.
    ''' </summary>
    Public Function ValidarEmail(ByVal layoutBoleto As Enumeradores.TipoBoleto, infoEnvio As InfoEnvioEmail) As Boolean
      Dim permiteEnviarEmail As Boolean = True
      If Me.EnviarEmail Then
        Dim listaEmailsTomador As New List(Of String)
        Dim listaEmailInvalido As New List(Of String)
        listaEmailsTomador.AddRange(Me.EmailTomador.Split(";"c))

        If Not listaEmailsTomador.Any(Function(x) x <> "") Then
          infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
          infoEnvio.Mensagem = "Cliente não possui email cadastrado."
          permiteEnviarEmail = False
        Else
          listaEmailInvalido.AddRange(listaEmailsTomador.Where(Function(x) Not Util.Funcoes.IsValidEmail(x)))

          If listaEmailInvalido.Any Then
            Dim mensagem As String = String.Format("Cliente possui emails inválidos. ({0})", String.Join(",", listaEmailInvalido))
            Try
              ' Any unlisted action, or an exception while reading or acting on it, blocks
              ' sending.
              Select Case dadosConfigurador.AcaoEnvioEmailEnderecoInvalido
                Case Enumeradores.AcaoEnvioEmailEnderecoInvalido.EnviarEmail
                  infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Alerta
                  infoEnvio.Mensagem = String.Format("Foram identificados problemas nos seguintes endereços de e-mail ""{0}"", porém eles foram enviados seguindo a parâmetrização do sistema.", String.Join(",", listaEmailInvalido))
                  permiteEnviarEmail = True
                  Me.PermiteEnviarEmailInvalido = True
                Case Enumeradores.AcaoEnvioEmailEnderecoInvalido.Perguntar
                  ' The prompt's default button is No.
                  permiteEnviarEmail = MsgBox(String.Format("{0}{1}{2}{3}Deseja tentar enviar o e-mail?", Me.MensagemClienteErro, vbNewLine, mensagem, vbNewLine), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Atenção") = MsgBoxResult.Yes
                  If permiteEnviarEmail Then
                    infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Alerta
                    infoEnvio.Mensagem = String.Format("Foram identificados problemas nos seguintes endereços de e-mail ""{0}"", porém eles foram enviados com autorização do usuário.", String.Join(",", listaEmailInvalido))

                    Me.PermiteEnviarEmailInvalido = True
                  End If

                Case Else
                  permiteEnviarEmail = False
              End Select
            Catch ex As Exception
              permiteEnviarEmail = False
            End Try

            ' Every refusal ends here, with the error type and the list of invalid addresses.
            If Not permiteEnviarEmail Then
              infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
              infoEnvio.Mensagem = mensagem
            End If
          End If
        End If
      End If

      ' Runs even when EnviarEmail is False. It needs a boleto layout, no collected boleto file,
      ' and VerificaBoletoExistente returning True.
      If layoutBoleto <> Enumeradores.TipoBoleto.SemBoleto AndAlso Me.DiretorioBoletos.Count = 0 AndAlso Models.Boleto.VerificaBoletoExistente(CInt(Me.CodigoEmpresa), Me.PlanilhaNota) Then
        If Boleto.VerificarDuplicataAgrupadas(CInt(Me.CodigoEmpresa), CInt(Me.CodigoEmpresa), Me.NumeroRps, Me.SerieNota) Then
          infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Alerta
          infoEnvio.Mensagem = "O boleto possui faturas agrupadas."
        End If

        Select Case dadosConfigurador.AcaoEnvioEmailBoletoNaoGerado
          Case Enumeradores.AcaoEnvioEmailBoletoNaoGerado.Ignorar
            ' Keeps the current decision and info type, and replaces only the message when sending
            ' is still allowed.
            If permiteEnviarEmail Then
              infoEnvio.Mensagem = "O Boleto não gerado."
              permiteEnviarEmail = True
            End If
          Case Enumeradores.AcaoEnvioEmailBoletoNaoGerado.Perguntar
            infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Alerta
            ' Turns each "|" in the current message into a new bulleted line, so "A|B" becomes " -
            ' A", a line break, then " - B".
            Dim mensagemBoleto As String = String.Format(" - {0}", infoEnvio.Mensagem.Replace("|", String.Format("{0} - ", vbCrLf)))
            ' The answer replaces the earlier decision, so Yes allows sending even after the
            ' address checks refused it.
            permiteEnviarEmail = MsgBox(String.Format("{0}{1}{2}O boleto não foi gerado pelo(s) seguinte(s) motivo(s):{3}{4}{5}{6}Deseja continuar?", Me.MensagemClienteErro, vbNewLine, vbNewLine, vbNewLine, mensagemBoleto, vbNewLine, vbNewLine), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Atenção") = MsgBoxResult.Yes
            If permiteEnviarEmail Then
              infoEnvio.Mensagem = "O Boleto não foi gerado e processo continuou com autorização do do usuário."
            End If

          Case Enumeradores.AcaoEnvioEmailBoletoNaoGerado.ImpedirProcesso
            infoEnvio.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro
            infoEnvio.Mensagem = "O Boleto não foi gerado e processo não continuou conforme parametrização."
            permiteEnviarEmail = False
        End Select
      End If

      ' Enum values that neither Select Case handles leave the earlier decision unchanged.
      Return permiteEnviarEmail
    End Function


  End Class


End Namespace
