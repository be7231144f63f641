Imports ServiceNFSe.Util

Namespace Integracoes
    ''' <summary>
    ''' The plain ABRASF profiles several providers share unchanged: a provider that differs from
    ''' one only in the argument order of some calls inherits it and redeclares (Shadows) those.
    ''' This one: ABRASF 1.00, asynchronous batch with situation query.
    ''' </summary>
    Public Class AbrasfV100
        Inherits AbrasfWs(Of AbrasfV100)

        Public Sub New()
            Versao = "1.00"
        End Sub

        ''' <summary>A 1.00 substitution is a batch (RecepcionarLoteRps), so its reply is read as one.</summary>
        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional numeroRps As String = "", Optional serieRps As String = "", Optional numeroNfse As String = "") As DataTable
            If servico = Enumeradores.Servicos.SubstituirNfse Then servico = Enumeradores.Servicos.EnviarLoteRps
            Return AbrasfWs(Of AbrasfV100).ProcessarRespostas(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class

    ''' <summary>ABRASF 1.00 as above, for the callers that pass the RPS series before its number.</summary>
    Public Class AbrasfV100SerieNumero
        Inherits AbrasfV100

        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, Optional serieRps As String = "", Optional numeroRps As String = "", Optional numeroNfse As String = "") As DataTable
            Return AbrasfV100.ProcessarRespostas(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class

    ''' <summary>ABRASF 2.00, synchronous batch.</summary>
    Public Class AbrasfV200Sincrono
        Inherits AbrasfWs(Of AbrasfV200Sincrono)

        Public Sub New()
            Versao = "2.00"
            EnvioSincrono = True
        End Sub
    End Class

    ''' <summary>ABRASF 2.02, synchronous batch.</summary>
    Public Class AbrasfV202Sincrono
        Inherits AbrasfWs(Of AbrasfV202Sincrono)

        Public Sub New()
            Versao = "2.02"
            EnvioSincrono = True
        End Sub
    End Class

    ''' <summary>ABRASF 2.03, asynchronous batch.</summary>
    Public Class AbrasfV203
        Inherits AbrasfWs(Of AbrasfV203)

        Public Sub New()
            Versao = "2.03"
        End Sub
    End Class

    ''' <summary>ABRASF 2.03, synchronous batch.</summary>
    Public Class AbrasfV203Sincrono
        Inherits AbrasfWs(Of AbrasfV203Sincrono)

        Public Sub New()
            Versao = "2.03"
            EnvioSincrono = True
        End Sub
    End Class

    ''' <summary>ABRASF 2.04, synchronous batch.</summary>
    Public Class AbrasfV204Sincrono
        Inherits AbrasfWs(Of AbrasfV204Sincrono)

        Public Sub New()
            Versao = "2.04"
            EnvioSincrono = True
        End Sub
    End Class
End Namespace
