Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace EL_ISSONLINE_Aracruz

    ''' <summary>
    ''' SOAP client of the EL ISS Online service of Aracruz. A session is opened with
    ''' autenticarContribuinte; the lot, query and cancel operations take the user and return the
    ''' object model below. The caller sets Url from the company's parameters.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="RpsServicePortBinding", [Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class RpsServiceService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint starts as the application setting of this reference; callers that keep the
        ''' address in the company's parameters replace Url before calling.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The endpoint is read from the application settings once, when the instance is built.
            ' Changing the setting later does not affect an instance that already exists. A Url
            ' assigned after construction takes effect, because every Invoke call posts to the
            ' value Url holds at call time.
            Me.Url = Global.ServiceNFSe.My.MySettings.Default.ServiceNFSe_EL_ISSONLINE_Aracruz_RpsServiceService
        End Sub

        ''' <summary>
        ''' Opens a session for the user and returns its code.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function autenticarContribuinte(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg1 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' Invoke finds this method's SOAP attributes by the name string, so the string must
            ' match the VB method name exactly; renaming one without the other breaks the call at
            ' run time. Wrapped style puts arg0 and then arg1 as unqualified child elements under
            ' an element named after the operation in the request namespace. The request is posted
            ' synchronously to Url, and a fault reply is thrown as a SoapException.
            Dim results() As Object = Me.Invoke("autenticarContribuinte", New Object() {arg0, arg1})
            ' results(0) holds the deserialized "return" element. Under Option Strict Off this
            ' CType is a run-time conversion. A reply without that element gives Nothing instead
            ' of raising, so callers should test the code before passing it on.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Closes the session opened by autenticarContribuinte.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub finalizarSessao(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String)
            ' The reply carries no return element, so the array is not read. The call still blocks
            ' until the service answers, and a fault or transport error is still thrown, so a
            ' failed close reaches the caller.
            Dim results() As Object = Me.Invoke("finalizarSessao", New Object() {arg0})
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidarLoteRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg1 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> loteRpsResposta
            ' Each argument is written as element text. Any XML inside a string is escaped rather
            ' than nested as markup: for example "<Lote>" travels as "&lt;Lote&gt;". The service
            ' must unescape it, and no extra escaping is needed on the caller's side.
            Dim results() As Object = Me.Invoke("ValidarLoteRps", New Object() {arg0, arg1})
            ' The reply of a validation and of a send deserialize into the same type, so one
            ' routine can inspect both. A reply without a return element yields Nothing, which
            ' must be checked before reading mensagens or numeroProtocolo.
            Return CType(results(0),loteRpsResposta)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EnviarLoteRpsEnvio(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg1 As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg2 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> loteRpsResposta
            ' Three arguments travel as three sibling elements in the order arg0, arg1, arg2.
            ' Invoke pairs array positions with the method's parameters by index, so the array
            ' order must follow the parameter list if either one changes.
            Dim results() As Object = Me.Invoke("EnviarLoteRpsEnvio", New Object() {arg0, arg1, arg2})
            ' The cast uses the same type as ValidarLoteRps. A send that fails on the service side
            ' still returns normally with its errors in mensagens; only SOAP faults and transport
            ' failures raise here.
            Return CType(results(0),loteRpsResposta)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarSituacaoLoteRpsEnvio(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg1 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> situacaoLoteRps
            ' This operation has the same two-argument shape as the send, so the same
            ' wrapped-element and escaping rules apply to arg0 and arg1.
            Dim results() As Object = Me.Invoke("ConsultarSituacaoLoteRpsEnvio", New Object() {arg0, arg1})
            ' The situation comes back as text in situacaoLoteRps1, and this client does no
            ' mapping to numeric codes. Any comparison against expected values must use the exact
            ' strings the service returns.
            Return CType(results(0),situacaoLoteRps)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarLoteRpsEnvio(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg1 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> nfseResposta
            ' This call differs from the situation query only in its operation name and reply
            ' type. Swapping the two names would post a valid request and fail only when the reply
            ' is cast.
            Dim results() As Object = Me.Invoke("ConsultarLoteRpsEnvio", New Object() {arg0, arg1})
            ' nfseResposta carries an array of notes. One call can therefore return several notes
            ' for a lot, unlike the single-note replies of ConsultarNfseRpsEnvio and
            ' CancelarNfseEnvio.
            Return CType(results(0),nfseResposta)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarNfseRpsEnvio(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg1 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> nfseRpsResposta
            ' A query by RPS posts two wrapped elements, just as the lot queries do. Only the
            ' operation name and the reply type change.
            Dim results() As Object = Me.Invoke("ConsultarNfseRpsEnvio", New Object() {arg0, arg1})
            ' The reply holds at most one note, in nfeRpsNotaFiscal, together with any messages.
            Return CType(results(0),nfseRpsResposta)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CancelarNfseEnvio(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg1 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> nfseRpsResposta
            ' Cancellation shares its request shape with the query by RPS: two unqualified string
            ' elements.
            Dim results() As Object = Me.Invoke("CancelarNfseEnvio", New Object() {arg0, arg1})
            ' A cancel reply is read through the same nfseRpsResposta members as a query, so code
            ' that reads a note after a query also works after a cancel.
            Return CType(results(0),nfseRpsResposta)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCnae(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> cnae()
            ' Only one argument is sent here, as a single wrapped element.
            Dim results() As Object = Me.Invoke("ConsultarCnae", New Object() {arg0})
            ' Each repeated "return" element in the reply becomes one cnae entry. Because cnae
            ' declares no members, any child content is dropped during deserialization, and only
            ' the number of entries is kept.
            Return CType(results(0),cnae())
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListarServicos116Municipal(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> servicoMunic()
            ' Single-argument list query. The reply is an array of servicoMunic built from
            ' repeated "return" elements.
            Dim results() As Object = Me.Invoke("ListarServicos116Municipal", New Object() {arg0})
            ' The array is cast as a whole. Every entry's fields are strings exactly as sent, with
            ' no numeric conversion of aliquota or codigo.
            Return CType(results(0),servicoMunic())
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListarServicosMunicipaisPrestador(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> servicoMunic()
            ' This operation returns the same element type as ListarServicos116Municipal, so one
            ' routine can process either list.
            Dim results() As Object = Me.Invoke("ListarServicosMunicipaisPrestador", New Object() {arg0})
            ' The cast matches ListarServicos116Municipal; only the operation name differs on the
            ' wire.
            Return CType(results(0),servicoMunic())
        End Function

        ''' <summary>
        ''' Number of the last lot sent by the user; wsdl-style out parameters (value and whether it
        ''' was sent).
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ConsultarUltimoLote(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Runtime.InteropServices.OutAttribute()> <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByRef [return] As Integer, <System.Runtime.InteropServices.OutAttribute()> <System.Xml.Serialization.XmlIgnoreAttribute()> ByRef returnSpecified As Boolean)
            ' Only arg0 is sent. Because the reply is bound to the ByRef parameters, Invoke
            ' returns their values in the array in declaration order: first the value, then its
            ' presence flag.
            Dim results() As Object = Me.Invoke("ConsultarUltimoLote", New Object() {arg0})
            ' With Option Strict Off, converting Nothing to Integer yields 0. An absent number
            ' therefore reads as 0 here, not as an error.
            [return] = CType(results(0),Integer)
            ' results(1) is the flag the XmlSerializer sets when the "return" element was present.
            ' A reply carrying 15 gives [return] = 15 and returnSpecified = True. A reply without
            ' the element gives 0 and False, so callers must check returnSpecified before trusting
            ' a 0.
            returnSpecified = CType(results(1),Boolean)
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ConsultarUltimaRps(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Runtime.InteropServices.OutAttribute()> <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByRef [return] As Integer, <System.Runtime.InteropServices.OutAttribute()> <System.Xml.Serialization.XmlIgnoreAttribute()> ByRef returnSpecified As Boolean)
            ' Same out-parameter pattern as ConsultarUltimoLote, with the request carrying arg0
            ' alone.
            Dim results() As Object = Me.Invoke("ConsultarUltimaRps", New Object() {arg0})
            ' An absent number reads as 0 here as well, through the same Nothing-to-Integer
            ' conversion.
            [return] = CType(results(0),Integer)
            ' Check this flag before using the number, for example before adding 1 to a 0 that
            ' only means "not reported".
            returnSpecified = CType(results(1),Boolean)
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function verificarEmpresa(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> empresa
            ' Single-argument query whose reply is a single empresa object.
            Dim results() As Object = Me.Invoke("verificarEmpresa", New Object() {arg0})
            ' Every field of empresa is a string, so flags such as utilizaIntermediario arrive as
            ' text. They must be compared against the service's own values, not converted with
            ' CBool, which throws on text other than "True", "False" or a number.
            Return CType(results(0),empresa)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://rpsservice.elissonline/", ResponseNamespace:="http://rpsservice.elissonline/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function verificarContribuinte(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg0 As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal arg1 As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> nfseContribuinte
            ' Two wrapped arguments, as in the authentication call. The reply is the taxpayer's
            ' registration record.
            Dim results() As Object = Me.Invoke("verificarContribuinte", New Object() {arg0, arg1})
            ' A reply without a return element gives Nothing. Test for it before reading any
            ' address or tax field.
            Return CType(results(0),nfseContribuinte)
        End Function

    End Class

    ''' <summary>
    ''' Answer to a lot sent or validated: protocol and date, or the messages of its errors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class loteRpsResposta

        ''' <summary>
        ''' Holds the raw text of the element. No date parsing happens here, so the format is
        ''' whatever the service sends.
        ''' </summary>
        Private dataRecebimentoField As String

        ''' <summary>
        ''' Each repeated mensagens element becomes one entry; there is no wrapper element around
        ''' them.
        ''' </summary>
        Private mensagensField As String()

        ''' <summary>
        ''' Kept as text, so leading zeros in a protocol survive: "000123" stays "000123", whereas
        ''' storing it as Integer would give 123.
        ''' </summary>
        Private numeroProtocoloField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property dataRecebimento() As String
            Get
                ' Returns Nothing when the element was absent from the reply, and an empty string
                ' when it was present but empty.
                Return Me.dataRecebimentoField
            End Get
            Set
                ' The XmlSerializer fills the object through these setters. Any logic added to a
                ' setter runs during deserialization as well as in user code.
                Me.dataRecebimentoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("mensagens", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property mensagens() As String()
            Get
                ' Returns the stored array itself, so changes a caller makes to its items are seen
                ' by every later reader of this object.
                Return Me.mensagensField
            End Get
            Set
                ' Stores the reference as given; Nothing is accepted.
                Me.mensagensField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property numeroProtocolo() As String
            Get
                ' An empty check on this value alone does not show success: the same object can
                ' carry messages, so read mensagens as well.
                Return Me.numeroProtocoloField
            End Get
            Set
                ' The setter is also used by the serializer, so it must stay public for
                ' deserialization to fill the protocol.
                Me.numeroProtocoloField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Situation of a lot, or the messages of its errors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class situacaoLoteRps

        ''' <summary>
        ''' Repeated mensagens elements map to this array item by item, with no wrapper element, as
        ''' in the other reply types.
        ''' </summary>
        Private mensagensField As String()

        ''' <summary>
        ''' The name carries a 1 suffix, but the XmlElement on its property maps it to the wire
        ''' element "situacaoLoteRps". Renaming the property is safe only if that attribute argument
        ''' is kept.
        ''' </summary>
        Private situacaoLoteRps1Field As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("mensagens", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property mensagens() As String()
            Get
                ' Returns the stored array without copying it.
                Return Me.mensagensField
            End Get
            Set
                ' Stores the array as given; Nothing is accepted.
                Me.mensagensField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("situacaoLoteRps", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property situacaoLoteRps1() As String
            Get
                ' Returns the situation text exactly as received; Nothing means the element was
                ' absent.
                Return Me.situacaoLoteRps1Field
            End Get
            Set
                ' The serializer uses this setter, so validation added here would also run on
                ' every reply.
                Me.situacaoLoteRps1Field = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Notes generated for a lot, or the messages of its errors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class nfseResposta

        ''' <summary>
        ''' Each repeated mensagens element in the reply is one entry of this array.
        ''' </summary>
        Private mensagensField As String()

        ''' <summary>
        ''' Each repeated notasFiscais element becomes one notaFiscal, in document order, so the
        ''' order of the notes is the service's order.
        ''' </summary>
        Private notasFiscaisField As notaFiscal()

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("mensagens", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property mensagens() As String()
            Get
                ' Returns the same array instance the serializer stored.
                Return Me.mensagensField
            End Get
            Set
                ' Stores the reference as given; Nothing is accepted.
                Me.mensagensField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("notasFiscais", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property notasFiscais() As notaFiscal()
            Get
                ' Callers iterating the notes should test for Nothing first, since the setter
                ' accepts it.
                Return Me.notasFiscaisField
            End Get
            Set
                ' The serializer assigns the array built from the repeated elements through this
                ' setter.
                Me.notasFiscaisField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The note of one RPS (query or cancellation), or the messages of its errors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class nfseRpsResposta

        ''' <summary>
        ''' Messages follow the same repeated-element mapping as in the other reply types.
        ''' </summary>
        Private mensagensField As String()

        ''' <summary>
        ''' A single note, not an array; unlike nfseResposta, this reply cannot carry several notes.
        ''' </summary>
        Private nfeRpsNotaFiscalField As notaFiscal

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("mensagens", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property mensagens() As String()
            Get
                ' Returns the stored messages array unchanged.
                Return Me.mensagensField
            End Get
            Set
                ' Stores the array as given; Nothing is accepted.
                Me.mensagensField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property nfeRpsNotaFiscal() As notaFiscal
            Get
                ' The element name on the wire is the property name nfeRpsNotaFiscal itself, so
                ' renaming the property changes which element is read.
                Return Me.nfeRpsNotaFiscalField
            End Get
            Set
                ' The serializer assigns the parsed note here; callers should test for Nothing
                ' before reading its fields.
                Me.nfeRpsNotaFiscalField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One note as the service reports it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class notaFiscal

        ''' <summary>
        ''' Raw text of the processing date; no parsing or culture conversion takes place here.
        ''' </summary>
        Private dataProcessamentoField As String

        ''' <summary>
        ''' Stored as text, like every field of this class.
        ''' </summary>
        Private idNfseCanceladaField As String

        ''' <summary>
        ''' Identifiers here are strings, so they compare as text: ordering without conversion puts
        ''' "10" before "9".
        ''' </summary>
        Private idNotaField As String

        ''' <summary>
        ''' Text field filled from the idRps element. Its property carries no rename, so the wire
        ''' name follows the property name.
        ''' </summary>
        Private idRpsField As String

        ''' <summary>
        ''' The note's own number, kept separate from rpsNumero below; the two are distinct elements
        ''' of the reply.
        ''' </summary>
        Private numeroField As String

        ''' <summary>
        ''' The RPS number as text. Matching it against a local integer needs a conversion that
        ''' tolerates leading zeros and empty values.
        ''' </summary>
        Private rpsNumeroField As String

        ''' <summary>
        ''' The situation as text. Compare it against the exact strings the service sends.
        ''' </summary>
        Private situacaoField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property dataProcessamento() As String
            Get
                ' Nothing when the element was absent, and an empty string when it was present but
                ' empty.
                Return Me.dataProcessamentoField
            End Get
            Set
                ' Setters are used by the XmlSerializer; any logic added runs during
                ' deserialization.
                Me.dataProcessamentoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property idNfseCancelada() As String
            Get
                Return Me.idNfseCanceladaField
            End Get
            Set
                Me.idNfseCanceladaField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property idNota() As String
            Get
                Return Me.idNotaField
            End Get
            Set
                Me.idNotaField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property idRps() As String
            Get
                Return Me.idRpsField
            End Get
            Set
                Me.idRpsField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property numero() As String
            Get
                ' The number exactly as received; trimming or padding is left to the caller.
                Return Me.numeroField
            End Get
            Set
                Me.numeroField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property rpsNumero() As String
            Get
                ' Returns the RPS number text unchanged.
                Return Me.rpsNumeroField
            End Get
            Set
                Me.rpsNumeroField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property situacao() As String
            Get
                ' The situation text unchanged, for the caller to compare.
                Return Me.situacaoField
            End Get
            Set
                Me.situacaoField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One municipal service.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class servicoMunic

        ''' <summary>
        ''' The rate arrives as text, and its numeric value depends on how it is converted. Under a
        ''' culture that uses a comma for decimals, CDec("2,5") gives 2.5, but CDec("2.5") gives 25.
        ''' </summary>
        Private aliquotaField As String

        ''' <summary>
        ''' The service code as text, so any leading zeros or dots in the code are kept.
        ''' </summary>
        Private codigoField As String

        ''' <summary>
        ''' Free text of the service name.
        ''' </summary>
        Private denominacaoField As String

        ''' <summary>
        ''' Stored as text; it must be compared against the service's exact value, not converted
        ''' with CBool.
        ''' </summary>
        Private retencaoField As String

        ''' <summary>
        ''' The type as text, with no mapping to an enumeration here.
        ''' </summary>
        Private tipoServicoField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property aliquota() As String
            Get
                ' Nothing when the element was absent, and an empty string when it was present but
                ' empty.
                Return Me.aliquotaField
            End Get
            Set
                Me.aliquotaField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property codigo() As String
            Get
                ' Returns the code text unchanged.
                Return Me.codigoField
            End Get
            Set
                Me.codigoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property denominacao() As String
            Get
                Return Me.denominacaoField
            End Get
            Set
                Me.denominacaoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property retencao() As String
            Get
                Return Me.retencaoField
            End Get
            Set
                Me.retencaoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property tipoServico() As String
            Get
                ' Returns the type text unchanged.
                Return Me.tipoServicoField
            End Get
            Set
                Me.tipoServicoField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One CNAE entry; the program reads none of its fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class cnae

    End Class

    ''' <summary>
    ''' The city's settings for the company.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class empresa

        ''' <summary>
        ''' Text field filled from the endereco element.
        ''' </summary>
        Private enderecoField As String

        ''' <summary>
        ''' The name is used on the wire as spelled, so correcting the spelling of the property
        ''' would stop it from being filled. The value arrives as text, and CInt("") throws, so
        ''' check for an empty value before converting.
        ''' </summary>
        Private numDiasCoversaoRpsField As String

        ''' <summary>
        ''' A flag kept as text, with no Boolean conversion here.
        ''' </summary>
        Private utilizaIntermediarioField As String

        ''' <summary>
        ''' A flag kept as text, like utilizaIntermediario.
        ''' </summary>
        Private utilizaListaCnaeField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property endereco() As String
            Get
                ' Returns the text as received.
                Return Me.enderecoField
            End Get
            Set
                Me.enderecoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property numDiasCoversaoRps() As String
            Get
                ' Returns the raw text; convert it with a check rather than directly.
                Return Me.numDiasCoversaoRpsField
            End Get
            Set
                Me.numDiasCoversaoRpsField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property utilizaIntermediario() As String
            Get
                ' Compare this flag against the exact text the service sends.
                Return Me.utilizaIntermediarioField
            End Get
            Set
                Me.utilizaIntermediarioField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property utilizaListaCnae() As String
            Get
                ' Compare this flag against the exact text the service sends.
                Return Me.utilizaListaCnaeField
            End Get
            Set
                Me.utilizaListaCnaeField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Registration data of the taxpayer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://rpsservice.elissonline/")>  _
    Partial Public Class nfseContribuinte

        Private bairroField As String

        ''' <summary>
        ''' Kept as text so leading zeros survive; a value such as 01234567 would become 1234567 as
        ''' an Integer.
        ''' </summary>
        Private cepField As String

        Private emailField As String

        ''' <summary>
        ''' Stored separately from siglaEstado; the two are different elements and can differ in
        ''' content.
        ''' </summary>
        Private estadoField As String

        ''' <summary>
        ''' The registration as text. Punctuation or leading zeros, if sent, are kept.
        ''' </summary>
        Private inscMunicField As String

        Private logradouroField As String

        Private municipioField As String

        ''' <summary>
        ''' Tax nature as text, with no mapping to codes here.
        ''' </summary>
        Private naturezaTributacaoField As String

        Private nomeFantasiaField As String

        ''' <summary>
        ''' The address number as text, so values that are not plain digits are kept as sent.
        ''' </summary>
        Private numeroField As String

        ''' <summary>
        ''' A flag as text, to be compared against the service's exact value.
        ''' </summary>
        Private optanteSimplesField As String

        Private razaoSocialField As String

        ''' <summary>
        ''' The regime as text, with no mapping to codes here.
        ''' </summary>
        Private regimeTributacaoField As String

        ''' <summary>
        ''' The state abbreviation, separate from estado above.
        ''' </summary>
        Private siglaEstadoField As String

        Private siteField As String

        ''' <summary>
        ''' The phone number as text, keeping any formatting the service sends.
        ''' </summary>
        Private telefoneField As String

        Private tipoLogradouroField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property bairro() As String
            Get
                ' Nothing when the element was absent, and an empty string when it was present but
                ' empty.
                Return Me.bairroField
            End Get
            Set
                ' The serializer fills each field through these setters.
                Me.bairroField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property cep() As String
            Get
                ' Returns the postal code text unchanged, leading zeros included.
                Return Me.cepField
            End Get
            Set
                Me.cepField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property estado() As String
            Get
                Return Me.estadoField
            End Get
            Set
                Me.estadoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property inscMunic() As String
            Get
                Return Me.inscMunicField
            End Get
            Set
                Me.inscMunicField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property logradouro() As String
            Get
                Return Me.logradouroField
            End Get
            Set
                Me.logradouroField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property municipio() As String
            Get
                Return Me.municipioField
            End Get
            Set
                Me.municipioField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property naturezaTributacao() As String
            Get
                Return Me.naturezaTributacaoField
            End Get
            Set
                Me.naturezaTributacaoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property nomeFantasia() As String
            Get
                Return Me.nomeFantasiaField
            End Get
            Set
                Me.nomeFantasiaField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property numero() As String
            Get
                Return Me.numeroField
            End Get
            Set
                Me.numeroField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property optanteSimples() As String
            Get
                ' Returns the flag text unchanged.
                Return Me.optanteSimplesField
            End Get
            Set
                Me.optanteSimplesField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property razaoSocial() As String
            Get
                Return Me.razaoSocialField
            End Get
            Set
                Me.razaoSocialField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property regimeTributacao() As String
            Get
                Return Me.regimeTributacaoField
            End Get
            Set
                Me.regimeTributacaoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property siglaEstado() As String
            Get
                Return Me.siglaEstadoField
            End Get
            Set
                Me.siglaEstadoField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property site() As String
            Get
                Return Me.siteField
            End Get
            Set
                Me.siteField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property telefone() As String
            Get
                Return Me.telefoneField
            End Get
            Set
                Me.telefoneField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property tipoLogradouro() As String
            Get
                Return Me.tipoLogradouroField
            End Get
            Set
                Me.tipoLogradouroField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CancelarNfseEnvioCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the array reference passed to the constructor, not a copy.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend restricts construction to this assembly.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps the error, the cancel flag and the user state that
            ' RaiseExceptionIfNecessary checks.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As nfseRpsResposta
            Get
                ' This call throws InvalidOperationException if the call was cancelled, or
                ' TargetInvocationException wrapping the error if it failed. Result never hands
                ' back a value from a failed call.
                Me.RaiseExceptionIfNecessary
                ' Index 0 holds the return value; an absent element casts to Nothing.
                Return CType(Me.results(0),nfseRpsResposta)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CancelarNfseMotivoEnvioCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Error, cancel flag and user state go to the base class before the results are
            ' stored.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As nfseRpsResposta
            Get
                ' The check runs on every read of Result, not once, so each read of a failed call
                ' throws again.
                Me.RaiseExceptionIfNecessary
                ' Reads the single note reply at index 0.
                Return CType(Me.results(0),nfseRpsResposta)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarCnaeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array; index 0 is the cnae array.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor stores the completion state that Result checks first.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As cnae()
            Get
                ' Throws before the cast if the call failed or was cancelled.
                Me.RaiseExceptionIfNecessary
                ' Returns the array itself. Each entry carries no data, since cnae has no members.
                Return CType(Me.results(0),cnae())
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarLoteRpsEnvioCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records error, cancellation and user state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As nfseResposta
            Get
                ' Failure is raised here before any result is read.
                Me.RaiseExceptionIfNecessary
                ' Index 0 holds the multi-note reply.
                Return CType(Me.results(0),nfseResposta)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarNfseEnvioCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As nfseResposta
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' The reply type is the multi-note nfseResposta.
                Return CType(Me.results(0),nfseResposta)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarNfseRpsEnvioCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As nfseRpsResposta
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' The reply type is the single-note nfseRpsResposta.
                Return CType(Me.results(0),nfseRpsResposta)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarSituacaoLoteRpsEnvioCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As situacaoLoteRps
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' The situation reply is read from index 0.
                Return CType(Me.results(0),situacaoLoteRps)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarUltimaRpsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array. Index 0 is the number; a presence flag, if any, would follow it.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' Only index 0 is read. With Option Strict Off, Nothing converts to 0, so a 0 here
                ' can also mean the number was absent from the reply.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarUltimoLoteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' Only the number at index 0 is exposed; a missing number reads as 0.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class EnviarLoteRpsEnvioCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As loteRpsResposta
            Get
                ' Throws for a cancelled or failed call before the lot reply is read.
                Me.RaiseExceptionIfNecessary
                ' The same reply type as ValidarLoteRps; errors reported by the service are in
                ' mensagens, not thrown.
                Return CType(Me.results(0),loteRpsResposta)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ListarServicos116MunicipalCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As servicoMunic()
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' Returns the servicoMunic array exactly as deserialized.
                Return CType(Me.results(0),servicoMunic())
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ListarServicosMunicipaisCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As servicoMunic()
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' Returns the servicoMunic array at index 0.
                Return CType(Me.results(0),servicoMunic())
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ListarServicosMunicipaisPrestadorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As servicoMunic()
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' Same element type as the other service lists, so the same loop can process it.
                Return CType(Me.results(0),servicoMunic())
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ValidarLoteRpsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As loteRpsResposta
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' The lot reply at index 0, of the same type as a send.
                Return CType(Me.results(0),loteRpsResposta)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class autenticarContribuinteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws for a cancelled or failed call, so a failed authentication never yields a
                ' session code.
                Me.RaiseExceptionIfNecessary
                ' The session code at index 0; Nothing if the element was absent.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class requisitarAidfCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' A string result at index 0.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class validarAidfCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' A string result at index 0.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class verificarContribuinteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As nfseContribuinte
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' The taxpayer record at index 0; test it for Nothing before use.
                Return CType(Me.results(0),nfseContribuinte)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class verificarEmpresaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array as given.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor records the completion state.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As empresa
            Get
                ' Throws for a cancelled or failed call.
                Me.RaiseExceptionIfNecessary
                ' The empresa record at index 0, all of whose fields are text.
                Return CType(Me.results(0),empresa)
            End Get
        End Property
    End Class

End Namespace
