Namespace Integracoes
    ''' <summary>PUBLICA_XML: the batch Publica sends, written as a file for upload on the city's site.</summary>
    Public Class PublicaXml
        Inherits Publica
    End Class
End Namespace
