Imports System.Security.Cryptography.X509Certificates
Imports ServiceNFSe.Models
Imports ServiceNFSe.Util
Imports ServiceNFSe.Util.Funcoes

Namespace Integracoes
    ''' <summary>
    ''' SIL Tecnologia: ABRASF 1.00, or 2.03 with a synchronous batch when the company's layout
    ''' version says so. The transmit call hands back the reply's error messages.
    ''' </summary>
    Public Class SilTecnologia
        Inherits AbrasfWs(Of SilTecnologia)

        ''' <summary>Layout 2.03 when the company's layout version (ParametrosNFSe.VersaoLayout) says so.</summary>
        Public Shared Function UtilizaVersao203() As Boolean
            ' A missing configuration gives False, so the provider falls back to 1.00. The test is
            ' an exact text match, so a value such as "2.3" or "2.03 " also selects 1.00.
            Return dadosConfigurador IsNot Nothing AndAlso dadosConfigurador.VersaoLayout = "2.03"
        End Function

        ''' <summary>
        ''' The setting is read again on each call, so the version always follows the current
        ''' configuration.
        ''' </summary>
        Protected Overrides Function VersaoAtual() As String
            Return If(UtilizaVersao203(), "2.03", "1.00")
        End Function

        ''' <summary>
        ''' The synchronous batch comes only with layout 2.03. Under 1.00 the batch stays
        ''' asynchronous.
        ''' </summary>
        Protected Overrides Function Sincrono() As Boolean
            Return UtilizaVersao203()
        End Function

        ''' <summary>mensagem receives the reply's Mensagem texts, or why nothing came back.</summary>
        Public Shared Shadows Function TransmitirServicos(servico As Enumeradores.Servicos, path As String, certificado As X509Certificate2, ByRef mensagem As String, protocolo As String, numeroLote As String) As Boolean
            ' When the base transmission fails, mensagem is overwritten with the fixed text and no
            ' reply file is opened.
            If Not AbrasfWs(Of SilTecnologia).TransmitirServicos(servico, path, certificado, False) Then
                mensagem = "Não houve resposta do web service."
                Return False
            End If
            Dim xml As New Xml.XmlDocument
            ' The reply is expected under PATH_Respostas with the request file's own name, so the
            ' base transmission must already have saved it there.
            xml.Load(PATH_Respostas & IO.Path.GetFileName(path))
            ' Every Mensagem element is joined with "; ", so two messages "A" and "B" give "A; B".
            ' A reply with none leaves mensagem empty and still returns True.
            mensagem = String.Join("; ", RespostaNfse.Elementos(xml, "Mensagem").Cast(Of Xml.XmlNode).Select(Function(x) x.InnerText))
            Return True
        End Function

        ''' <summary>"Consultar Atividades" (layout 1.00): the provider's activities the city has (ConsultarAtividadesEnvio with the Prestador block of the 1.00 queries), as a table.</summary>
        Public Shared Function ConsultarAtividades() As DataTable
            Dim path As String = Gerar(Enumeradores.Servicos.ConsultarAtividades, vNUMEROLOTE, 0, vSERIE, vCODEMPRESA, "",
                                       Sub(p)
                                           ' This Using closes the writer before Gerar goes on, so
                                           ' the file is complete before it is transmitted.
                                           ' UTF8Encoding(False) writes no byte-order mark.
                                           Using writer As New Xml.XmlTextWriter(p, New Text.UTF8Encoding(False))
                                               writer.WriteStartElement("ConsultarAtividadesEnvio")
                                               writer.WriteStartElement("Prestador")
                                               writer.WriteElementString("Cnpj", dadosEmpresa.CNPJ)
                                               writer.WriteElementString("InscricaoMunicipal", dadosEmpresa.IM)
                                               writer.WriteEndElement()
                                               writer.WriteEndElement()
                                           End Using
                                       End Sub)
            ' AndAlso skips the transmission when Gerar returned an empty path, and Registros then
            ' gets False.
            Return RespostaNfse.Registros(path, path <> "" AndAlso AbrasfWs(Of SilTecnologia).TransmitirServicos(Enumeradores.Servicos.ConsultarAtividades, path))
        End Function

        Protected Overrides Function NomeOperacao(servico As Enumeradores.Servicos) As String
            Return If(servico = Enumeradores.Servicos.ConsultarAtividades, "ConsultarAtividades", MyBase.NomeOperacao(servico))
        End Function

        Public Shared Shadows Function ProcessarRespostas(servico As Enumeradores.Servicos, arquivoResposta As String, mensagem As String, serieRps As String, numeroNfse As String, numeroRps As String) As DataTable
            ' Under 2.03 a batch send's reply is read as a synchronous batch's reply. mensagem is
            ' not passed on, and the RPS number goes before the series in the base call.
            If servico = Enumeradores.Servicos.EnviarLoteRps AndAlso UtilizaVersao203() Then servico = Enumeradores.Servicos.EnviarLoteRpsSincrono
            Return AbrasfWs(Of SilTecnologia).ProcessarRespostas(servico, arquivoResposta, numeroRps, serieRps, numeroNfse)
        End Function
    End Class
End Namespace
