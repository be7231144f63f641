Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml

Namespace Util
    ''' <summary>
    ''' Assinatura digital XML (XML-DSig envelopada) dos arquivos enviados às prefeituras, com o
    ''' certificado X509 da empresa: referência "#Id" do elemento assinado (ou "" quando ele não tem
    ''' Id), transformações enveloped-signature e C14N, RSA-SHA1 (ou RSA-SHA256) e o certificado
    ''' em KeyInfo. A assinatura fica logo depois do elemento assinado (dentro dele, quando é a
    ''' raiz).
    ''' </summary>
    Public Class Assinatura


        ''' <summary>
        ''' Assina o XML conforme o serviço: no envio, cada RPS (InfDeclaracaoPrestacaoServico ou
        ''' InfRps) e depois o lote (LoteRps); no cancelamento, o pedido (InfPedidoCancelamento);
        ''' na substituição, o RPS substituto e o pedido (SubstituicaoNfse); nos demais serviços,
        ''' o documento inteiro. No padrão nacional, em qualquer serviço, cada DPS (infDPS).
        ''' </summary>
        Public Shared Function Assinar(ByVal xml As String, ByVal certificado As X509Certificate2, ByVal prestadora As Enumeradores.Prestadora,
                                       ByVal servico As String, ByVal quantidadeNotas As Integer) As String
            Dim documento As XmlDocument = CarregarDocumento(xml)

            If prestadora = Enumeradores.Prestadora.PADRAO_NFSE_NACIONAL Then
                For Each elemento In ElementosPorNome(documento, "infDPS")
                    AssinarElemento(documento, elemento, certificado, False)
                Next
                Return documento.OuterXml
            End If

            Select Case servico
                Case "EnviarLoteRps"
                    Dim elementosRps = ElementosPorNome(documento, "InfDeclaracaoPrestacaoServico")
                    If elementosRps.Count = 0 Then elementosRps = ElementosPorNome(documento, "InfRps")
                    For Each elemento In elementosRps
                        AssinarElemento(documento, elemento, certificado, False)
                    Next
                    For Each elemento In ElementosPorNome(documento, "LoteRps")
                        AssinarElemento(documento, elemento, certificado, False)
                    Next
                Case "CancelarNfse"
                    Dim pedidos = ElementosPorNome(documento, "InfPedidoCancelamento")
                    If pedidos.Count = 0 Then pedidos = ElementosPorNome(documento, "Pedido")
                    For Each elemento In pedidos
                        AssinarElemento(documento, elemento, certificado, False)
                    Next
                Case "SubstituirNfse"
                    For Each elemento In ElementosPorNome(documento, "InfDeclaracaoPrestacaoServico")
                        AssinarElemento(documento, elemento, certificado, False)
                    Next
                    For Each elemento In ElementosPorNome(documento, "SubstituicaoNfse")
                        AssinarElemento(documento, elemento, certificado, False)
                    Next
                Case Else
                    AssinarElemento(documento, documento.DocumentElement, certificado, False)
            End Select

            Return documento.OuterXml
        End Function

        ''' <summary>
        ''' Assina cada elemento com o nome dado (com ou sem prefixo).
        ''' </summary>
        Public Shared Function AssinarXMLPorElemento(ByVal xml As String, ByVal certificado As X509Certificate2, ByVal nomeElemento As String,
                                                     Optional ByVal usarSha256 As Boolean = False) As String
            Dim documento As XmlDocument = CarregarDocumento(xml)
            Dim elementos = ElementosPorNome(documento, nomeElemento)
            If elementos.Count = 0 Then Throw New Exception($"Elemento {nomeElemento} não encontrado no XML a assinar.")
            For Each elemento In elementos
                AssinarElemento(documento, elemento, certificado, usarSha256)
            Next
            Return documento.OuterXml
        End Function

        ''' <summary>
        ''' Assina o documento inteiro (a raiz), ou os elementos com o nome dado.
        ''' </summary>
        Public Shared Function AssinarXML(ByVal xml As String, ByVal certificado As X509Certificate2, ByVal nomeElemento As String) As String
            If Not String.IsNullOrWhiteSpace(nomeElemento) Then Return AssinarXMLPorElemento(xml, certificado, nomeElemento)
            Dim documento As XmlDocument = CarregarDocumento(xml)
            AssinarElemento(documento, documento.DocumentElement, certificado, False)
            Return documento.OuterXml
        End Function

        ''' <summary>
        ''' Retira todas as assinaturas (elementos Signature) do XML.
        ''' </summary>
        Public Shared Function RemoverAssinaturas(ByVal xml As String) As String
            Return RemoverElemento(xml, "Signature")
        End Function

        ''' <summary>
        ''' Retira do XML todos os elementos com o nome local dado. Um texto que não é XML lança a
        ''' exceção do XmlDocument.
        ''' </summary>
        Public Shared Function RemoverElemento(ByVal xml As String, ByVal nomeElemento As String) As String
            Dim documento As XmlDocument = CarregarDocumento(xml)
            Funcoes.RemoveElementoXML(documento, nomeElemento)
            Return documento.OuterXml
        End Function

        Private Shared Function CarregarDocumento(ByVal xml As String) As XmlDocument
            Dim documento As New XmlDocument With {.PreserveWhitespace = False}
            documento.LoadXml(xml)
            Return documento
        End Function

        Private Shared Function ElementosPorNome(ByVal documento As XmlDocument, ByVal nome As String) As List(Of XmlElement)
            Dim nomeLocal As String = If(nome.Contains(":"), nome.Substring(nome.IndexOf(":"c) + 1), nome)
            Dim lista As New List(Of XmlElement)
            For Each no As XmlNode In documento.SelectNodes($"//*[local-name()='{nomeLocal}']")
                lista.Add(DirectCast(no, XmlElement))
            Next
            Return lista
        End Function

        Private Shared Function IdDoElemento(ByVal elemento As XmlElement) As String
            For Each nomeAtributo In {"Id", "id", "ID"}
                If elemento.HasAttribute(nomeAtributo) Then Return elemento.GetAttribute(nomeAtributo)
            Next
            Return String.Empty
        End Function

        Private Shared Sub AssinarElemento(ByVal documento As XmlDocument, ByVal elemento As XmlElement, ByVal certificado As X509Certificate2, ByVal usarSha256 As Boolean)
            If certificado Is Nothing Then Throw New ArgumentNullException(NameOf(certificado), "Certificado digital não informado.")
            Dim chavePrivada As RSA = certificado.GetRSAPrivateKey()
            If chavePrivada Is Nothing Then Throw New CryptographicException("O certificado não tem chave privada RSA.")

            Dim assinador As New SignedXmlComId(documento)
            assinador.SigningKey = chavePrivada
            assinador.SignedInfo.CanonicalizationMethod = SignedXml.XmlDsigC14NTransformUrl
            assinador.SignedInfo.SignatureMethod = If(usarSha256, "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256", SignedXml.XmlDsigRSASHA1Url)

            Dim id As String = IdDoElemento(elemento)
            Dim referencia As New Reference(If(String.IsNullOrEmpty(id), String.Empty, "#" & id))
            referencia.DigestMethod = If(usarSha256, "http://www.w3.org/2001/04/xmlenc#sha256", SignedXml.XmlDsigSHA1Url)
            referencia.AddTransform(New XmlDsigEnvelopedSignatureTransform())
            referencia.AddTransform(New XmlDsigC14NTransform())
            assinador.AddReference(referencia)

            Dim informacaoChave As New KeyInfo()
            informacaoChave.AddClause(New KeyInfoX509Data(certificado))
            assinador.KeyInfo = informacaoChave

            assinador.ComputeSignature()
            Dim assinaturaXml As XmlElement = documento.ImportNode(assinador.GetXml(), True)

            If elemento Is documento.DocumentElement OrElse String.IsNullOrEmpty(id) Then
                elemento.AppendChild(assinaturaXml)
            Else
                elemento.ParentNode.InsertAfter(assinaturaXml, elemento)
            End If
        End Sub

        ''' <summary>
        ''' SignedXml que acha o elemento referenciado por qualquer atributo Id/id/ID.
        ''' </summary>
        Private Class SignedXmlComId
            Inherits SignedXml

            Public Sub New(ByVal documento As XmlDocument)
                MyBase.New(documento)
            End Sub

            Public Overrides Function GetIdElement(ByVal documento As XmlDocument, ByVal idValue As String) As XmlElement
                Dim elemento As XmlElement = MyBase.GetIdElement(documento, idValue)
                If elemento IsNot Nothing Then Return elemento
                Return DirectCast(documento.SelectSingleNode($"//*[@Id='{idValue}' or @id='{idValue}' or @ID='{idValue}']"), XmlElement)
            End Function
        End Class

    End Class
End Namespace
