Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SATURNO_PontesLacerda_P

    ''' <summary>
    ''' Reply of the Saturno service of Pontes Lacerda for one note: its number, or a message.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:=""),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
    Partial Public Class Nota

        ''' <summary>
        ''' The note number, kept as text exactly as read from the reply. It stays Nothing when the
        ''' &lt;numero&gt; element is absent.
        ''' </summary>
        Private numeroField As String

        ''' <summary>
        ''' The service's message text. It stays Nothing when the reply has no &lt;mensagem&gt;
        ''' element.
        ''' </summary>
        Private mensagemField As String

        '''<remarks/>
        Public Property numero() As String
            Get
                Return Me.numeroField
            End Get
            Set
                ' There are no checks: the XmlSerializer sets the value through this setter while
                ' it reads the element.
                Me.numeroField = value
            End Set
        End Property

        '''<remarks/>
        Public Property mensagem() As String
            Get
                Return Me.mensagemField
            End Get
            Set
                ' The message is stored as read; telling success from rejection is left to whoever
                ' reads numero and mensagem.
                Me.mensagemField = value
            End Set
        End Property

    End Class

End Namespace
