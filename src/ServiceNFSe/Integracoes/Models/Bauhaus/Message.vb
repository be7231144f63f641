Imports System.Collections.Generic
Imports System.Web.Script.Serialization

Namespace Models.Bauhaus

    ''' <summary>
    ''' <para>Descrição: retorno padrão com mensagem de erro de serviço.</para> 
    ''' </summary>
    Public Class Message

        ''' <summary>
        ''' Tipo da mensagem: Information, Warning, Error e Fatal.
        ''' </summary>
        Public Property Kind As String

        ''' <summary>
        ''' Código da mensagem de erro.
        ''' </summary>
        Public Property Code As String

        ''' <summary>
        ''' Descrição da mensagem de erro.
        ''' </summary>
        Public Property axf As String

        ''' <summary>
        ''' Descrição detalhada da mensagem de erro.
        ''' </summary>
        Public Property Detail As String

        ''' <summary>
        ''' Descrição técnica da mensagem de erro.
        ''' </summary>
        Public Property MessageDev As String

        ''' <summary>
        ''' Descrição técnica detalhada da mensagem de erro.
        ''' </summary>
        Public Property DetailDev As String

        ''' <summary>
        ''' Detalhamento de erros (vários erros quando existentes)
        ''' </summary>
        Public Property DetailError As List(Of String)

    End Class


End Namespace
