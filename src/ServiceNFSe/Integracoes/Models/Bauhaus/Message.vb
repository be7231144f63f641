Imports System.Collections.Generic
Imports System.Web.Script.Serialization

Namespace Models.Bauhaus

    ''' <summary>
    ''' <para>Descri??o: retorno padr?o com mensagem de erro de servi?o.</para> 
    ''' </summary>
    Public Class Message

        ''' <summary>
        ''' Tipo da mensagem: Information, Warning, Error e Fatal.
        ''' </summary>
        Public Property Kind As String

        ''' <summary>
        ''' C?digo da mensagem de erro.
        ''' </summary>
        Public Property Code As String

        ''' <summary>
        ''' Descri??o da mensagem de erro.
        ''' </summary>
        Public Property axf As String

        ''' <summary>
        ''' Descri??o detalhada da mensagem de erro.
        ''' </summary>
        Public Property Detail As String

        ''' <summary>
        ''' Descri??o t?cnica da mensagem de erro.
        ''' </summary>
        Public Property MessageDev As String

        ''' <summary>
        ''' Descri??o t?cnica detalhada da mensagem de erro.
        ''' </summary>
        Public Property DetailDev As String

        ''' <summary>
        ''' Detalhamento de erros (v?rios erros quando existentes)
        ''' </summary>
        Public Property DetailError As List(Of String)

    End Class


End Namespace
