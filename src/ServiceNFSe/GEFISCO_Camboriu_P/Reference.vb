Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GEFISCO_Camboriu_P

    ''' <summary>
    ''' SOAP client of the Camboriú service. The caller sets Url from the company's parameters; the
    ''' notes travel as the object model below, serialized by XmlSerializer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="NFSePrefeituraCamboriuSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class NFSePrefeituraCamboriu
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The service description gave no fixed address; every caller sets Url before calling.
        ''' </summary>
        Public Sub New()
            ' Only the base constructor runs, so Url stays unset and Timeout, Credentials and
            ' client certificates keep the SoapHttpClientProtocol defaults. A call made before Url
            ' is assigned fails inside Invoke and never reaches a server.
            MyBase.New
        End Sub

        ''' <summary>
        ''' Sends the RPS of the lot and returns them as notes, with iNota, sCodigoVerificador and
        ''' sRetorno filled by the city.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LeRPSeGravaNota", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LeRPSeGravaNota(ByVal tNotas As Nota(), ByVal sInscricaoMunicipal As String, ByVal sUsuario As String, ByVal sSenha As String) As Nota()
            ' Invoke finds the SOAP method by this name string, so it must match the function
            ' name. The object array must keep the parameter order, because each value is written
            ' as the element named after the parameter in that position: tNotas,
            ' sInscricaoMunicipal, sUsuario, sSenha, inside a LeRPSeGravaNota wrapper. The user
            ' and password travel in the body of every call. A SOAP fault surfaces as
            ' SoapException and a transport failure as WebException, so nothing is returned in
            ' either case.
            Dim results() As Object = Me.Invoke("LeRPSeGravaNota", New Object() {tNotas, sInscricaoMunicipal, sUsuario, sSenha})
            ' results holds the deserialized values of the response wrapper, and the return value
            ' is the only one, at index 0. Under Option Strict Off, CType here is a plain cast, so
            ' a Nothing in results(0) comes back as Nothing rather than an empty array. Callers
            ' must check for Nothing before walking the notes.
            Return CType(results(0),Nota())
        End Function

        ''' <summary>
        ''' Returns the notes generated for the RPS number (iRecibo) of the given date.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultaNotaporRPS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaNotaporRPS(ByVal sInscricaoMunicipal As String, ByVal sUsuario As String, ByVal sSenha As String, ByVal iRecibo As Integer, ByVal sContribuinte As String, ByVal dDataRecibo As Date) As Nota()
            ' iRecibo and dDataRecibo are value types, so both are always written. dDataRecibo
            ' goes out as an xs:dateTime, which means its time of day is sent as well. Its Kind
            ' also matters: Local adds the machine's UTC offset, Utc adds Z, and Unspecified adds
            ' no offset.
            Dim results() As Object = Me.Invoke("ConsultaNotaporRPS", New Object() {sInscricaoMunicipal, sUsuario, sSenha, iRecibo, sContribuinte, dDataRecibo})
            ' The result is cast in the same way as in LeRPSeGravaNota, and the array may hold
            ' several notes for one receipt. Callers index it only after checking it is not
            ' Nothing.
            Return CType(results(0),Nota())
        End Function

        ''' <summary>
        ''' Asks for the cancellation of the notes and returns them with sRetornoCanc filled.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CancelarNota", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CancelarNota(ByVal tNotasCancelamento As CancelamentoNota(), ByVal sInscricaoMunicipal As String, ByVal sUsuario As String, ByVal sSenha As String) As CancelamentoNota()
            ' Each CancelamentoNota is serialized as its own element in the wrapper. Strings left
            ' Nothing are omitted, but iNotaCanc and dDataCancelamento are always written. An
            ' unset date therefore goes out as Date.MinValue (0001-01-01).
            Dim results() As Object = Me.Invoke("CancelarNota", New Object() {tNotasCancelamento, sInscricaoMunicipal, sUsuario, sSenha})
            ' The returned array holds new objects deserialized from the response, not the ones
            ' passed in. sRetornoCanc must therefore be read from these returned items, and the
            ' request objects stay unchanged.
            Return CType(results(0),CancelamentoNota())
        End Function

    End Class

    ''' <summary>
    ''' One note (RPS on the way out, NFS-e on the way back) of the Camboriú service.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class Nota

        ''' <summary>
        ''' No element is written for a Nothing string, so on the way out this field, left Nothing,
        ''' adds nothing to the request. On the way back it holds whatever text the service put in
        ''' the element.
        ''' </summary>
        Private sRetornoField As String

        Private sContribuinteField As String

        ''' <summary>
        ''' This is an Integer with no Specified companion, so XmlSerializer always writes it, and
        ''' an unset receipt number goes out as 0. iRecibo, sContribuinte and dDataRecibo are also
        ''' the parameters of ConsultaNotaporRPS, so a stored note can be queried again from these
        ''' three fields.
        ''' </summary>
        Private iReciboField As Integer

        ''' <summary>
        ''' A Date is always written too. A note built without setting it sends 0001-01-01T00:00:00,
        ''' not an empty element.
        ''' </summary>
        Private dDataReciboField As Date

        ''' <summary>
        ''' iNota starts at 0 on a new request and is sent as 0. The note number assigned by the
        ''' service is found only in the objects LeRPSeGravaNota or ConsultaNotaporRPS return.
        ''' </summary>
        Private iNotaField As Integer

        Private sSerieField As String

        ''' <summary>
        ''' Like dDataRecibo, this is always serialized, and it defaults to Date.MinValue when
        ''' unset.
        ''' </summary>
        Private dDataEmissaoField As Date

        Private sCodigoVerificadorField As String

        Private sSituacaoField As String

        Private sStField As String

        Private sTributacaoField As String

        ''' <summary>
        ''' Decimals are written through the invariant culture, so the separator is always a period
        ''' whatever the machine locale. For example, 1234.5D goes out as 1234.5.
        ''' </summary>
        Private nValorTotalField As Decimal

        ''' <summary>
        ''' Nothing in this class computes nValorIss from nValorBaseCalculo or checks it against
        ''' nValorTotal. Each of the three amounts is sent exactly as assigned.
        ''' </summary>
        Private nValorIssField As Decimal

        Private nValorBaseCalculoField As Decimal

        ''' <summary>
        ''' When tTomador is Nothing the whole tTomador element is omitted. Otherwise it becomes a
        ''' nested element whose children are Tomador's six strings, each omitted when Nothing.
        ''' </summary>
        Private tTomadorField As Tomador

        ''' <summary>
        ''' iLinhas is independent of tItens here: setting one does not change the other. Being an
        ''' Integer, it is always sent, as 0 if unset.
        ''' </summary>
        Private iLinhasField As Integer

        ''' <summary>
        ''' The six tax amounts from here to nCsll are plain Decimals with no Specified flag. Each
        ''' is always written, and any left unset goes out as 0.
        ''' </summary>
        Private nIrAliquotaField As Decimal

        Private nIrValorField As Decimal

        Private nPisPasepField As Decimal

        Private nCofinsField As Decimal

        Private nInssField As Decimal

        Private nCsllField As Decimal

        ''' <summary>
        ''' The XmlArrayItem on tItens turns the array into a tItens wrapper element with one Itens
        ''' child per entry. Because IsNullable is false, Nothing entries are skipped, and a Nothing
        ''' array leaves the wrapper out.
        ''' </summary>
        Private tItensField As Itens()

        ''' <summary>
        ''' Each of the ten observation strings is its own element and is omitted when Nothing. This
        ''' class does not split, join or limit text across them.
        ''' </summary>
        Private sObservacao1Field As String

        Private sObservacao2Field As String

        Private sObservacao3Field As String

        Private sObservacao4Field As String

        Private sObservacao5Field As String

        Private sObservacao6Field As String

        Private sObservacao7Field As String

        Private sObservacao8Field As String

        Private sObservacao9Field As String

        Private sObservacao10Field As String

        '''<remarks/>
        Public Property sRetorno() As String
            Get
                Return Me.sRetornoField
            End Get
            Set
                ' The setters store values without any check. Lengths, formats and ranges are
                ' judged only by the service when the note is sent.
                Me.sRetornoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sContribuinte() As String
            Get
                Return Me.sContribuinteField
            End Get
            Set
                Me.sContribuinteField = value
            End Set
        End Property

        '''<remarks/>
        Public Property iRecibo() As Integer
            Get
                Return Me.iReciboField
            End Get
            Set
                Me.iReciboField = value
            End Set
        End Property

        '''<remarks/>
        Public Property dDataRecibo() As Date
            Get
                Return Me.dDataReciboField
            End Get
            Set
                Me.dDataReciboField = value
            End Set
        End Property

        '''<remarks/>
        Public Property iNota() As Integer
            Get
                Return Me.iNotaField
            End Get
            Set
                Me.iNotaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sSerie() As String
            Get
                Return Me.sSerieField
            End Get
            Set
                Me.sSerieField = value
            End Set
        End Property

        '''<remarks/>
        Public Property dDataEmissao() As Date
            Get
                Return Me.dDataEmissaoField
            End Get
            Set
                Me.dDataEmissaoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sCodigoVerificador() As String
            Get
                Return Me.sCodigoVerificadorField
            End Get
            Set
                Me.sCodigoVerificadorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sSituacao() As String
            Get
                Return Me.sSituacaoField
            End Get
            Set
                Me.sSituacaoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sSt() As String
            Get
                Return Me.sStField
            End Get
            Set
                Me.sStField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sTributacao() As String
            Get
                Return Me.sTributacaoField
            End Get
            Set
                Me.sTributacaoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nValorTotal() As Decimal
            Get
                Return Me.nValorTotalField
            End Get
            Set
                Me.nValorTotalField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nValorIss() As Decimal
            Get
                Return Me.nValorIssField
            End Get
            Set
                Me.nValorIssField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nValorBaseCalculo() As Decimal
            Get
                Return Me.nValorBaseCalculoField
            End Get
            Set
                Me.nValorBaseCalculoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property tTomador() As Tomador
            Get
                Return Me.tTomadorField
            End Get
            Set
                Me.tTomadorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property iLinhas() As Integer
            Get
                Return Me.iLinhasField
            End Get
            Set
                Me.iLinhasField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nIrAliquota() As Decimal
            Get
                Return Me.nIrAliquotaField
            End Get
            Set
                Me.nIrAliquotaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nIrValor() As Decimal
            Get
                Return Me.nIrValorField
            End Get
            Set
                Me.nIrValorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nPisPasep() As Decimal
            Get
                Return Me.nPisPasepField
            End Get
            Set
                Me.nPisPasepField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nCofins() As Decimal
            Get
                Return Me.nCofinsField
            End Get
            Set
                Me.nCofinsField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nInss() As Decimal
            Get
                Return Me.nInssField
            End Get
            Set
                Me.nInssField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nCsll() As Decimal
            Get
                Return Me.nCsllField
            End Get
            Set
                Me.nCsllField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("Itens", IsNullable:=false)>  _
        Public Property tItens() As Itens()
            Get
                ' The getter hands out the stored array itself, not a copy. Changing an item
                ' through it changes what this note will serialize.
                Return Me.tItensField
            End Get
            Set
                Me.tItensField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao1() As String
            Get
                Return Me.sObservacao1Field
            End Get
            Set
                Me.sObservacao1Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao2() As String
            Get
                Return Me.sObservacao2Field
            End Get
            Set
                Me.sObservacao2Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao3() As String
            Get
                Return Me.sObservacao3Field
            End Get
            Set
                Me.sObservacao3Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao4() As String
            Get
                Return Me.sObservacao4Field
            End Get
            Set
                Me.sObservacao4Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao5() As String
            Get
                Return Me.sObservacao5Field
            End Get
            Set
                Me.sObservacao5Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao6() As String
            Get
                Return Me.sObservacao6Field
            End Get
            Set
                Me.sObservacao6Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao7() As String
            Get
                Return Me.sObservacao7Field
            End Get
            Set
                Me.sObservacao7Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao8() As String
            Get
                Return Me.sObservacao8Field
            End Get
            Set
                Me.sObservacao8Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao9() As String
            Get
                Return Me.sObservacao9Field
            End Get
            Set
                Me.sObservacao9Field = value
            End Set
        End Property

        '''<remarks/>
        Public Property sObservacao10() As String
            Get
                Return Me.sObservacao10Field
            End Get
            Set
                Me.sObservacao10Field = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Taker of the service of a note.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class Tomador

        ''' <summary>
        ''' The taxpayer number is a plain string sent exactly as assigned. No digit check or mask
        ''' removal happens here, so punctuation goes out too.
        ''' </summary>
        Private sCPFTomadorField As String

        Private sNomeTomadorField As String

        Private sCidadeTomadorField As String

        Private sEnderecoTomadorField As String

        Private sEmailTomadorField As String

        ''' <summary>
        ''' All six Tomador strings follow the same rule: Nothing omits the element, and an empty
        ''' string writes an empty element.
        ''' </summary>
        Private sUfTomadorField As String

        '''<remarks/>
        Public Property sCPFTomador() As String
            Get
                Return Me.sCPFTomadorField
            End Get
            Set
                Me.sCPFTomadorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sNomeTomador() As String
            Get
                Return Me.sNomeTomadorField
            End Get
            Set
                Me.sNomeTomadorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sCidadeTomador() As String
            Get
                Return Me.sCidadeTomadorField
            End Get
            Set
                Me.sCidadeTomadorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sEnderecoTomador() As String
            Get
                Return Me.sEnderecoTomadorField
            End Get
            Set
                Me.sEnderecoTomadorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sEmailTomador() As String
            Get
                Return Me.sEmailTomadorField
            End Get
            Set
                Me.sEmailTomadorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sUfTomador() As String
            Get
                Return Me.sUfTomadorField
            End Get
            Set
                Me.sUfTomadorField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One service line of a note.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class Itens

        ''' <summary>
        ''' iSequencia is always sent, as 0 if unset. No numbering is assigned in this class, so
        ''' each item carries only the sequence the caller stored.
        ''' </summary>
        Private iSequenciaField As Integer

        Private iServicoField As Integer

        Private sCNAEField As String

        ''' <summary>
        ''' The four amounts of an item are independent fields. With nValorServico 100 and nAliquota
        ''' 5, nValorIss stays whatever was assigned, 0 if nothing was, because no product is
        ''' computed here.
        ''' </summary>
        Private nValorServicoField As Decimal

        Private sDescricaoField As String

        Private nAliquotaField As Decimal

        Private nValorIssField As Decimal

        ''' <summary>
        ''' The item's nValorTotal is not summed into the note's nValorTotal, or the reverse,
        ''' anywhere in these classes.
        ''' </summary>
        Private nValorTotalField As Decimal

        '''<remarks/>
        Public Property iSequencia() As Integer
            Get
                Return Me.iSequenciaField
            End Get
            Set
                Me.iSequenciaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property iServico() As Integer
            Get
                Return Me.iServicoField
            End Get
            Set
                Me.iServicoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sCNAE() As String
            Get
                Return Me.sCNAEField
            End Get
            Set
                Me.sCNAEField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nValorServico() As Decimal
            Get
                Return Me.nValorServicoField
            End Get
            Set
                Me.nValorServicoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sDescricao() As String
            Get
                Return Me.sDescricaoField
            End Get
            Set
                Me.sDescricaoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nAliquota() As Decimal
            Get
                Return Me.nAliquotaField
            End Get
            Set
                Me.nAliquotaField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nValorIss() As Decimal
            Get
                Return Me.nValorIssField
            End Get
            Set
                Me.nValorIssField = value
            End Set
        End Property

        '''<remarks/>
        Public Property nValorTotal() As Decimal
            Get
                Return Me.nValorTotalField
            End Get
            Set
                Me.nValorTotalField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Cancellation request of one note; sRetornoCanc carries the city's answer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class CancelamentoNota

        ''' <summary>
        ''' sRetornoCanc is Nothing on a request and is then omitted. It is meaningful only on the
        ''' objects CancelarNota returns.
        ''' </summary>
        Private sRetornoCancField As String

        Private sContribuinteCancField As String

        ''' <summary>
        ''' iNotaCanc and sSerieCanc together name the note to cancel. iNotaCanc, an Integer, is
        ''' always written, so an unset one sends 0.
        ''' </summary>
        Private iNotaCancField As Integer

        Private sSerieCancField As String

        ''' <summary>
        ''' The cancellation date is always serialized as an xs:dateTime, and it is sent as
        ''' Date.MinValue if it was never set.
        ''' </summary>
        Private dDataCancelamentoField As Date

        Private sMotivoCancField As String

        '''<remarks/>
        Public Property sRetornoCanc() As String
            Get
                Return Me.sRetornoCancField
            End Get
            Set
                Me.sRetornoCancField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sContribuinteCanc() As String
            Get
                Return Me.sContribuinteCancField
            End Get
            Set
                Me.sContribuinteCancField = value
            End Set
        End Property

        '''<remarks/>
        Public Property iNotaCanc() As Integer
            Get
                Return Me.iNotaCancField
            End Get
            Set
                Me.iNotaCancField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sSerieCanc() As String
            Get
                Return Me.sSerieCancField
            End Get
            Set
                Me.sSerieCancField = value
            End Set
        End Property

        '''<remarks/>
        Public Property dDataCancelamento() As Date
            Get
                Return Me.dDataCancelamentoField
            End Get
            Set
                Me.dDataCancelamentoField = value
            End Set
        End Property

        '''<remarks/>
        Public Property sMotivoCanc() As String
            Get
                Return Me.sMotivoCancField
            End Get
            Set
                Me.sMotivoCancField = value
            End Set
        End Property

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CancelarNotaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' This array holds the raw deserialized response values of an asynchronous call. Result
        ''' reads only its first entry.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps the error, the cancelled flag and the user state that Result
            ' checks before touching results.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As CancelamentoNota()
            Get
                ' RaiseExceptionIfNecessary throws a TargetInvocationException wrapping Error when
                ' one is set, or an InvalidOperationException when Cancelled is True. Because it
                ' runs first, results is never indexed for a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                ' The cast passes a Nothing entry through as Nothing, so a successful call can
                ' still yield no array.
                Return CType(Me.results(0),CancelamentoNota())
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultaNotaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' This class follows the same pattern as CancelarNotaCompletedEventArgs but yields Nota
        ''' objects.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Nota()
            Get
                ' Reading Result rethrows the stored failure instead of returning partial data.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Nota())
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultaNotaporRPSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' This array holds the response values for a ConsultaNotaporRPS completion.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Nota()
            Get
                ' A cancelled or failed call throws here before the cast below runs.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Nota())
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class LeRPSeGravaNotaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' This array holds the response values for a LeRPSeGravaNota completion, whose notes carry
        ''' the fields the service filled.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Nota()
            Get
                ' The exception check comes first, so the cast below only runs on a successful
                ' completion.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Nota())
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ListarNotasCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Storage and Result work exactly as in the other completion classes of this namespace.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Nota()
            Get
                ' The error or cancellation check precedes the read of results(0).
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Nota())
            End Get
        End Property
    End Class

End Namespace
