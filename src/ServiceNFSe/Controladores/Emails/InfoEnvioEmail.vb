Namespace Controladores.Emails
  ''' <summary>
  ''' Per-document state for one send. Message text builds up across checks and is never replaced
  ''' until LimparMensagem is called.
  ''' </summary>
  Public Class InfoEnvioEmail
    Public Property Selecionado As Boolean = True
    Public Property SequeciaDocumento As Integer = 0
    Public Property NumeroLote As String = String.Empty
    Public Property NumeroNFSe As String = String.Empty
    Public Property NumeroRPS As String = String.Empty
    Public Property SerieRPS As String = String.Empty
    Public Property NumeroReciboLocacao As String = String.Empty
    Public Property CodigoCliente As Integer = 0
    Public Property RazaoSocial As String = String.Empty
    Public Property EnderecosEmail As String = String.Empty
    Public Property EnderecosCC As String = String.Empty
    Public Property EnderecosCCO As String = String.Empty
    Public Property Reenvio As Boolean
    Public Property EnviarXML As Boolean = False
    Public Property EnviarEspelhoNFSe As Boolean = False
    Public Property EnviarBoleto As Boolean = False
    Public Property EnviarReciboLocacao As Boolean = False
    Public Property EnviarDanfe As Boolean = False
    Public Property EnviarDanfce As Boolean = False

    Public Property DataHoraProcesso As Date
    Public Property TipoInformacao As Enumeradores.TipoInfoEnvioEmail
    Public Property Processo As Enumeradores.ProcessoEmailWhatsapp
    Public Property Acao As Enumeradores.AcaoTelaEmail
    Public Property AssuntoEmail As String
    Public Property MensagemEmail As String
    ''' <summary>
    ''' Assigning Nothing to a Date gives Date.MinValue, so this is the "no date" value.
    ''' </summary>
    Public Property DataEmissaoDuplicata As Date = Nothing
    Public Property NumeroDuplicata As String = String.Empty
    Public Property ChaveSigma As String = String.Empty
    Public Property Planilha As String = String.Empty


    Private _mensagem As String = String.Empty
    ''' <summary>
    ''' The setter appends rather than replaces, so reading Mensagem and assigning the result back
    ''' would duplicate the text. Use LimparMensagem to start over.
    ''' </summary>
    Public Property Mensagem As String
      Get
        Return Me._mensagem
      End Get
      Set(value As String)
        ' Values that are Nothing, empty or whitespace are ignored, and CRLF is added only when
        ' text is already present. For example, assigning "a" and then "b" yields "a", CRLF, "b".
        If Not String.IsNullOrWhiteSpace(value) Then Me._mensagem &= If(String.IsNullOrWhiteSpace(Me._mensagem), String.Empty, vbCrLf) & value
      End Set
    End Property

    Private _processoFinalizado As Boolean = False
    Public Property ProcessoFinalizado As Boolean
      Get
        Return Me._processoFinalizado
      End Get
      Set(value As Boolean)
        ' Every assignment stamps the current time, including setting False.
        Me.DataHoraProcesso = DateTime.Now
        Me._processoFinalizado = value
      End Set
    End Property
    ''' <summary>
    ''' The message part can span several lines, because appended texts are joined with CRLF.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return String.Format("{0} - RPS: {1} CLIENTE: {2}: {3}", Me.TipoInformacao, Me.NumeroRPS, Me.RazaoSocial, Me.Mensagem)
    End Function

    Public Sub New()
      ' DataHoraProcesso is cleared after this line because the ProcessoFinalizado setter stamps
      ' the current time.
      Me.ProcessoFinalizado = False
      Me.DataHoraProcesso = Nothing
      Me.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Nenhum
      Me.Processo = Enumeradores.ProcessoEmailWhatsapp.DocumentoNFSe
      Me.Acao = Enumeradores.AcaoTelaEmail.EnviarEmail
      Me.AssuntoEmail = String.Empty
      Me.MensagemEmail = String.Empty
    End Sub

    ''' <summary>
    ''' A blank texto can still change TipoInformacao while adding no text, because the Mensagem
    ''' setter skips blank values.
    ''' </summary>
    Public Sub AdicionarMensagem(tipo As Enumeradores.TipoInfoEnvioEmail, texto As String)
      ' Once Erro is recorded it is kept. Later calls with other types only add text.
      If Not Me.TipoInformacao = Enumeradores.TipoInfoEnvioEmail.Erro Then Me.TipoInformacao = tipo
      Me.Mensagem = texto
    End Sub

    ''' <summary>
    ''' Only the text is cleared. TipoInformacao is left as it was, so an earlier Erro still blocks
    ''' later type changes through AdicionarMensagem.
    ''' </summary>
    Public Sub LimparMensagem()
      Me._mensagem = String.Empty
    End Sub
  End Class
End Namespace
