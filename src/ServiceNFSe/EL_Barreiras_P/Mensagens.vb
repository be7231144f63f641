Option Strict On
Option Explicit On


Namespace EL_Barreiras_P

    ''' <summary>
    ''' The two text parts of every ABRASF request: the header (nfseCabecMsg) and the signed data
    ''' (nfseDadosMsg).
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class input

        ''' <summary>
        ''' Backing store for the header text, written first (Order 0) as an element with no
        ''' namespace, even though the input type itself belongs to the ABRASF namespace.
        ''' </summary>
        Private nfseCabecMsgField As String

        ''' <summary>
        ''' Backing store for the data text, written second (Order 1). XmlSerializer writes a String
        ''' as escaped text, so XML placed here travels as characters: "&lt;a/&gt;" goes on the wire
        ''' as "&amp;lt;a/&amp;gt;" and reads back as "&lt;a/&gt;".
        ''' </summary>
        Private nfseDadosMsgField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property nfseCabecMsg() As String
            Get
                ' Returns the stored value unchanged; when it is Nothing, XmlSerializer leaves the
                ' nfseCabecMsg element out rather than writing an empty one.
                Return Me.nfseCabecMsgField
            End Get
            Set
                ' No check is made on the value; an empty string serializes as an empty element,
                ' which differs from the omitted element that Nothing produces.
                Me.nfseCabecMsgField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property nfseDadosMsg() As String
            Get
                ' Returns the data text as set; nothing parses it, so text that is not well-formed
                ' XML still serializes, because here it is only a string.
                Return Me.nfseDadosMsgField
            End Get
            Set
                ' Requests hold this input by reference through the body objects, so changing the
                ' value after building a request changes what that request sends.
                Me.nfseDadosMsgField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class CancelarNfse

        ''' <summary>
        ''' Holds the single child of the CancelarNfse element. It has the same name as the
        ''' CancelarNfseRequest message contract class but is a different thing: an unqualified
        ''' element wrapping one input.
        ''' </summary>
        Private cancelarNfseRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property CancelarNfseRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                ' Stepping into this accessor in the debugger passes over it, because the class
                ' carries DebuggerStepThrough.
                Return Me.cancelarNfseRequestField
            End Get
            Set
                ' Stores the input reference without copying it; Nothing makes XmlSerializer omit
                ' CancelarNfseRequest, leaving the CancelarNfse element empty.
                Me.cancelarNfseRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class CancelarNfseResponse

        ''' <summary>
        ''' The reply text sits in one String element with no namespace; the serializer turns
        ''' escaped markup back into characters, so a caller who needs the XML structure must parse
        ''' this string.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class CancelarNfseRequest

        ''' <summary>
        ''' The one body member of an unwrapped contract: because IsWrapped is False, the
        ''' CancelarNfse element is placed directly under the SOAP Body with no operation wrapper.
        ''' Both attributes give the ABRASF namespace and should stay equal.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public CancelarNfse As ServiceNFSe.EL_Barreiras_P.CancelarNfse

        ''' <summary>
        ''' Leaves CancelarNfse as Nothing; the field must be assigned before the contract is sent.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Convenience constructor that fills the body in one step.
        ''' </summary>
        Public Sub New(ByVal CancelarNfse As ServiceNFSe.EL_Barreiras_P.CancelarNfse)
            MyBase.New
            ' Me.CancelarNfse is the field; the bare name on the right is the parameter, which
            ' shadows it inside this constructor.
            Me.CancelarNfse = CancelarNfse
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class CancelarNfseResponse1

        ''' <summary>
        ''' Typed Object rather than CancelarNfseResponse, so no outputXML string is pulled out
        ''' automatically; code reading this member must handle whatever runtime type the reply
        ''' produced.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public CancelarNfseResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Accepts any object, Nothing included, because the field is untyped; the value is stored
        ''' as given.
        ''' </summary>
        Public Sub New(ByVal CancelarNfseResponse As Object)
            MyBase.New
            Me.CancelarNfseResponse = CancelarNfseResponse
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarLoteRps

        ''' <summary>
        ''' Unqualified element inside the ConsultarLoteRps body; with header "H" and data "D" it
        ''' serializes as ConsultarLoteRpsRequest containing nfseCabecMsg "H" followed by
        ''' nfseDadosMsg "D".
        ''' </summary>
        Private consultarLoteRpsRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property ConsultarLoteRpsRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                ' Returns the held input reference, which is Nothing until a caller assigns one.
                Return Me.consultarLoteRpsRequestField
            End Get
            Set
                ' One input instance may be assigned to several body objects; each serializes
                ' whatever that instance holds at send time.
                Me.consultarLoteRpsRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarLoteRpsResponse

        ''' <summary>
        ''' Single outputXML string element; unlike the body classes this type is not anonymous, so
        ''' it keeps its own type name in the ABRASF namespace.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarLoteRpsRequest

        ''' <summary>
        ''' Being unwrapped, the contract body consists of exactly this ConsultarLoteRps element in
        ''' the ABRASF namespace, placed straight under the SOAP Body at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarLoteRps As ServiceNFSe.EL_Barreiras_P.ConsultarLoteRps

        ''' <summary>
        ''' With this constructor the body stays Nothing; assign ConsultarLoteRps before passing the
        ''' request to the client.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal ConsultarLoteRps As ServiceNFSe.EL_Barreiras_P.ConsultarLoteRps)
            MyBase.New
            ' The Me qualifier sends the assignment to the field; without it the parameter would
            ' be assigned to itself and the field would stay Nothing.
            Me.ConsultarLoteRps = ConsultarLoteRps
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarLoteRpsResponse1

        ''' <summary>
        ''' Reply body typed Object; code that casts it straight to ConsultarLoteRpsResponse fails
        ''' at run time when the value is an XmlNode array.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarLoteRpsResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores any object as the reply body with no type check.
        ''' </summary>
        Public Sub New(ByVal ConsultarLoteRpsResponse As Object)
            MyBase.New
            Me.ConsultarLoteRpsResponse = ConsultarLoteRpsResponse
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class SubstituirNfse

        ''' <summary>
        ''' Worked layout: with header "H" and data "D", the body serializes as SubstituirNfse in
        ''' the ABRASF namespace, containing SubstituirNfseRequest, then nfseCabecMsg "H" and
        ''' nfseDadosMsg "D", the inner three with no namespace.
        ''' </summary>
        Private substituirNfseRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property SubstituirNfseRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                Return Me.substituirNfseRequestField
            End Get
            Set
                ' Assigning Nothing drops the SubstituirNfseRequest element from the next
                ' serialization rather than sending empty strings.
                Me.substituirNfseRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class SubstituirNfseResponse

        ''' <summary>
        ''' Each operation's plain Response class holds this same single outputXML string; the
        ''' classes differ only in their XML type name.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class SubstituirNfseRequest

        ''' <summary>
        ''' The field's type is the anonymous body class, so the element written to the SOAP Body
        ''' takes the field's name, SubstituirNfse, in the ABRASF namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public SubstituirNfse As ServiceNFSe.EL_Barreiras_P.SubstituirNfse

        ''' <summary>
        ''' Body left Nothing; set SubstituirNfse before the request is sent.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal SubstituirNfse As ServiceNFSe.EL_Barreiras_P.SubstituirNfse)
            MyBase.New
            ' The field is assigned the caller's reference, so later edits to that SubstituirNfse
            ' object show up in this request.
            Me.SubstituirNfse = SubstituirNfse
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class SubstituirNfseResponse1

        ''' <summary>
        ''' Object-typed reply body; it is not declared as SubstituirNfseResponse, so its outputXML
        ''' is not exposed through this field.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public SubstituirNfseResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the given reply body unchanged, whatever its runtime type.
        ''' </summary>
        Public Sub New(ByVal SubstituirNfseResponse As Object)
            MyBase.New
            Me.SubstituirNfseResponse = SubstituirNfseResponse
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class GerarNfse

        ''' <summary>
        ''' Unqualified child of the GerarNfse element carrying one input, that is the header string
        ''' followed by the data string.
        ''' </summary>
        Private gerarNfseRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property GerarNfseRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                ' Returns the same input instance that was set, not a copy.
                Return Me.gerarNfseRequestField
            End Get
            Set
                ' A Nothing value serializes GerarNfse with no child element.
                Me.gerarNfseRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class GerarNfseResponse

        ''' <summary>
        ''' The reply content as one string; its escaped markup is restored to characters on reading
        ''' and is not parsed into elements.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GerarNfseRequest

        ''' <summary>
        ''' Body member placed directly under the SOAP Body as GerarNfse, since the contract is not
        ''' wrapped; Order 0 is its position in the body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public GerarNfse As ServiceNFSe.EL_Barreiras_P.GerarNfse

        ''' <summary>
        ''' Leaves GerarNfse as Nothing until it is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal GerarNfse As ServiceNFSe.EL_Barreiras_P.GerarNfse)
            MyBase.New
            ' Shadowed name: Me.GerarNfse is the field and GerarNfse alone is the parameter.
            Me.GerarNfse = GerarNfse
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GerarNfseResponse1

        ''' <summary>
        ''' Untyped reply body; callers test its runtime type before reading anything from it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public GerarNfseResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' The argument is stored as it is, with no conversion into GerarNfseResponse.
        ''' </summary>
        Public Sub New(ByVal GerarNfseResponse As Object)
            MyBase.New
            Me.GerarNfseResponse = GerarNfseResponse
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarNfseServicoPrestado

        ''' <summary>
        ''' Unqualified element inside ConsultarNfseServicoPrestado, holding the input whose two
        ''' strings are written in Order 0 then Order 1.
        ''' </summary>
        Private consultarNfseServicoPrestadoRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property ConsultarNfseServicoPrestadoRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                ' Returns the held input reference, or Nothing if none was assigned.
                Return Me.consultarNfseServicoPrestadoRequestField
            End Get
            Set
                ' Setting Nothing makes the serialized ConsultarNfseServicoPrestado element empty.
                Me.consultarNfseServicoPrestadoRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarNfseServicoPrestadoResponse

        ''' <summary>
        ''' The reply as plain text in an unqualified outputXML element.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarNfseServicoPrestadoRequest

        ''' <summary>
        ''' Sole body member of the unwrapped contract, so the ConsultarNfseServicoPrestado element
        ''' in the ABRASF namespace is the whole SOAP Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarNfseServicoPrestado As ServiceNFSe.EL_Barreiras_P.ConsultarNfseServicoPrestado

        ''' <summary>
        ''' Body starts as Nothing; the caller sets ConsultarNfseServicoPrestado before sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal ConsultarNfseServicoPrestado As ServiceNFSe.EL_Barreiras_P.ConsultarNfseServicoPrestado)
            MyBase.New
            ' Assigns the caller's object by reference to the field, which the parameter name
            ' shadows.
            Me.ConsultarNfseServicoPrestado = ConsultarNfseServicoPrestado
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarNfseServicoPrestadoResponse1

        ''' <summary>
        ''' Object-typed reply body, not ConsultarNfseServicoPrestadoResponse; its runtime type
        ''' decides how it can be read.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarNfseServicoPrestadoResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Any value, Nothing included, is accepted and stored.
        ''' </summary>
        Public Sub New(ByVal ConsultarNfseServicoPrestadoResponse As Object)
            MyBase.New
            Me.ConsultarNfseServicoPrestadoResponse = ConsultarNfseServicoPrestadoResponse
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarNfseServicoTomado

        ''' <summary>
        ''' Unqualified element of the ConsultarNfseServicoTomado body; the name matches the request
        ''' contract class but refers to this inner element holding an input.
        ''' </summary>
        Private consultarNfseServicoTomadoRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property ConsultarNfseServicoTomadoRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                ' Returns the held input reference unchanged.
                Return Me.consultarNfseServicoTomadoRequestField
            End Get
            Set
                ' Assigning a new input replaces the strings sent; assigning Nothing omits the
                ' element.
                Me.consultarNfseServicoTomadoRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarNfseServicoTomadoResponse

        ''' <summary>
        ''' Plain string reply field; it carries text and does not parse it.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarNfseServicoTomadoRequest

        ''' <summary>
        ''' Body member of the unwrapped contract; the ConsultarNfseServicoTomado element sits
        ''' directly under the SOAP Body in the ABRASF namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarNfseServicoTomado As ServiceNFSe.EL_Barreiras_P.ConsultarNfseServicoTomado

        ''' <summary>
        ''' Leaves the body Nothing until the field is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal ConsultarNfseServicoTomado As ServiceNFSe.EL_Barreiras_P.ConsultarNfseServicoTomado)
            MyBase.New
            ' The Me qualifier targets the field; the bare name is the shadowing parameter.
            Me.ConsultarNfseServicoTomado = ConsultarNfseServicoTomado
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarNfseServicoTomadoResponse1

        ''' <summary>
        ''' Reply body typed Object, so nothing is converted to ConsultarNfseServicoTomadoResponse
        ''' for the caller.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarNfseServicoTomadoResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the supplied reply body as given.
        ''' </summary>
        Public Sub New(ByVal ConsultarNfseServicoTomadoResponse As Object)
            MyBase.New
            Me.ConsultarNfseServicoTomadoResponse = ConsultarNfseServicoTomadoResponse
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarNfsePorFaixa

        ''' <summary>
        ''' Unqualified element inside ConsultarNfsePorFaixa wrapping one input; as with every body
        ''' class here, the element name comes from this property.
        ''' </summary>
        Private consultarNfsePorFaixaRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property ConsultarNfsePorFaixaRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                ' Returns the input reference that was assigned, or Nothing.
                Return Me.consultarNfsePorFaixaRequestField
            End Get
            Set
                ' The stored reference is shared with the caller, not copied.
                Me.consultarNfsePorFaixaRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarNfsePorFaixaResponse

        ''' <summary>
        ''' One string holds the whole reply text; its markup is restored to characters on reading,
        ''' not parsed into child elements.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarNfsePorFaixaRequest

        ''' <summary>
        ''' Body member of the unwrapped contract; ConsultarNfsePorFaixa in the ABRASF namespace is
        ''' placed directly under the SOAP Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarNfsePorFaixa As ServiceNFSe.EL_Barreiras_P.ConsultarNfsePorFaixa

        ''' <summary>
        ''' Body stays Nothing until ConsultarNfsePorFaixa is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal ConsultarNfsePorFaixa As ServiceNFSe.EL_Barreiras_P.ConsultarNfsePorFaixa)
            MyBase.New
            ' Me.ConsultarNfsePorFaixa is the field; the parameter with the same name shadows it
            ' here.
            Me.ConsultarNfsePorFaixa = ConsultarNfsePorFaixa
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarNfsePorFaixaResponse1

        ''' <summary>
        ''' Object-typed reply body; reading code must check its runtime type first.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarNfsePorFaixaResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Accepts and stores any object as the reply body.
        ''' </summary>
        Public Sub New(ByVal ConsultarNfsePorFaixaResponse As Object)
            MyBase.New
            Me.ConsultarNfsePorFaixaResponse = ConsultarNfsePorFaixaResponse
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarNfsePorRps

        ''' <summary>
        ''' Unqualified element of the ConsultarNfsePorRps body holding the header and data strings
        ''' through one input.
        ''' </summary>
        Private consultarNfsePorRpsRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property ConsultarNfsePorRpsRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                ' Returns the held input reference unchanged.
                Return Me.consultarNfsePorRpsRequestField
            End Get
            Set
                ' Nothing here drops the ConsultarNfsePorRpsRequest element from the serialized
                ' body.
                Me.consultarNfsePorRpsRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class ConsultarNfsePorRpsResponse

        ''' <summary>
        ''' Reply text as one unqualified string element.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarNfsePorRpsRequest

        ''' <summary>
        ''' The unwrapped contract places this ConsultarNfsePorRps element straight under the SOAP
        ''' Body in the ABRASF namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarNfsePorRps As ServiceNFSe.EL_Barreiras_P.ConsultarNfsePorRps

        ''' <summary>
        ''' Leaves the body Nothing until it is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal ConsultarNfsePorRps As ServiceNFSe.EL_Barreiras_P.ConsultarNfsePorRps)
            MyBase.New
            ' Field assigned from the shadowing parameter; the reference is shared with the
            ' caller.
            Me.ConsultarNfsePorRps = ConsultarNfsePorRps
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ConsultarNfsePorRpsResponse1

        ''' <summary>
        ''' Reply body typed Object; a direct cast to ConsultarNfsePorRpsResponse fails when the
        ''' value is an XmlNode array.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public ConsultarNfsePorRpsResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the given body unchanged.
        ''' </summary>
        Public Sub New(ByVal ConsultarNfsePorRpsResponse As Object)
            MyBase.New
            Me.ConsultarNfsePorRpsResponse = ConsultarNfsePorRpsResponse
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class RecepcionarLoteRps

        ''' <summary>
        ''' Unqualified element inside the RecepcionarLoteRps body; the input it holds supplies the
        ''' two strings, header first.
        ''' </summary>
        Private recepcionarLoteRpsRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property RecepcionarLoteRpsRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                ' Returns the assigned input, or Nothing.
                Return Me.recepcionarLoteRpsRequestField
            End Get
            Set
                ' A Nothing value leaves the RecepcionarLoteRps element empty when serialized.
                Me.recepcionarLoteRpsRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class RecepcionarLoteRpsResponse

        ''' <summary>
        ''' The reply is carried as one string of text.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class RecepcionarLoteRpsRequest

        ''' <summary>
        ''' Sole body member of the unwrapped contract; RecepcionarLoteRps in the ABRASF namespace
        ''' forms the SOAP Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public RecepcionarLoteRps As ServiceNFSe.EL_Barreiras_P.RecepcionarLoteRps

        ''' <summary>
        ''' Body left Nothing; assign RecepcionarLoteRps before sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal RecepcionarLoteRps As ServiceNFSe.EL_Barreiras_P.RecepcionarLoteRps)
            MyBase.New
            ' Assigns the caller's object to the field that the parameter name shadows.
            Me.RecepcionarLoteRps = RecepcionarLoteRps
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class RecepcionarLoteRpsResponse1

        ''' <summary>
        ''' Object-typed reply body, not RecepcionarLoteRpsResponse; the runtime type must be
        ''' checked before use.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public RecepcionarLoteRpsResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores any value as the reply body, Nothing included.
        ''' </summary>
        Public Sub New(ByVal RecepcionarLoteRpsResponse As Object)
            MyBase.New
            Me.RecepcionarLoteRpsResponse = RecepcionarLoteRpsResponse
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class RecepcionarLoteRpsSincrono

        ''' <summary>
        ''' Unqualified element of the RecepcionarLoteRpsSincrono body, a separate element name from
        ''' the one in RecepcionarLoteRps, so the two bodies are not interchangeable.
        ''' </summary>
        Private recepcionarLoteRpsSincronoRequestField As ServiceNFSe.EL_Barreiras_P.input

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property RecepcionarLoteRpsSincronoRequest() As ServiceNFSe.EL_Barreiras_P.input
            Get
                ' Returns the held input reference.
                Return Me.recepcionarLoteRpsSincronoRequestField
            End Get
            Set
                ' Setting Nothing omits the inner element at serialization.
                Me.recepcionarLoteRpsSincronoRequestField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
    Partial Public Class RecepcionarLoteRpsSincronoResponse

        ''' <summary>
        ''' Reply text in one unqualified outputXML element.
        ''' </summary>
        Private outputXMLField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property outputXML() As String
            Get
                Return Me.outputXMLField
            End Get
            Set
                Me.outputXMLField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class RecepcionarLoteRpsSincronoRequest

        ''' <summary>
        ''' Body member of the unwrapped contract, placed as RecepcionarLoteRpsSincrono directly
        ''' under the SOAP Body in the ABRASF namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public RecepcionarLoteRpsSincrono As ServiceNFSe.EL_Barreiras_P.RecepcionarLoteRpsSincrono

        ''' <summary>
        ''' Body remains Nothing until it is set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal RecepcionarLoteRpsSincrono As ServiceNFSe.EL_Barreiras_P.RecepcionarLoteRpsSincrono)
            MyBase.New
            ' Me selects the field; the parameter of the same name supplies the shared reference.
            Me.RecepcionarLoteRpsSincrono = RecepcionarLoteRpsSincrono
        End Sub
    End Class

    ''' <summary>
    ''' The body is typed Object: without an xsi:type the reply element comes back as the array of its
    ''' nodes (System.Xml.XmlNode()).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class RecepcionarLoteRpsSincronoResponse1

        ''' <summary>
        ''' Object-typed reply body; nothing maps it onto RecepcionarLoteRpsSincronoResponse for the
        ''' caller.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://nfse.abrasf.org.br", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://nfse.abrasf.org.br")>  _
        Public RecepcionarLoteRpsSincronoResponse As Object

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the supplied reply body with no type check.
        ''' </summary>
        Public Sub New(ByVal RecepcionarLoteRpsSincronoResponse As Object)
            MyBase.New
            Me.RecepcionarLoteRpsSincronoResponse = RecepcionarLoteRpsSincronoResponse
        End Sub
    End Class

End Namespace
