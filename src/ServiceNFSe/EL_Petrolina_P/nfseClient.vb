' Lets the program call the NFS-e web service behind the nfse contract through WCF, with ten
' operations that each come in a blocking and a Task-based form. For each operation, a public
' wrapper takes the bare body object and packs it into the matching Request message. It then calls
' back into this same object through the nfse interface, which lands in the
' EditorBrowsable-Advanced member that hands the message to ClientBase's Channel. Blocking
' wrappers unwrap the reply body and return it as Object, while async wrappers return the Task of
' the whole Response1 message. The only shared state is the channel held by ClientBase, and the
' constructor used decides it.
Option Strict On
Option Explicit On

Imports System.ServiceModel

Namespace EL_Petrolina_P
    
    ''' <summary>
    ''' Deriving from ClientBase(Of nfse) gives the class a lazily created channel plus Open, Close
    ''' and Abort. Implementing nfse lets an instance be passed wherever the contract type is
    ''' expected. DebuggerStepThrough makes Step Into pass over all of these members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class nfseClient
        Inherits System.ServiceModel.ClientBase(Of ServiceNFSe.EL_Petrolina_P.nfse)
        Implements ServiceNFSe.EL_Petrolina_P.nfse
        
        ''' <summary>
        ''' Takes binding and address from the application configuration entry for the nfse
        ''' contract. Construction throws if the configuration declares no endpoint for the
        ''' contract, or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the configured endpoint whose name equals endpointConfigurationName, which is
        ''' how to choose among several endpoints declared for the same contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the named configuration entry, but the given string replaces its address, so one
        ''' entry can target different hosts. The string is turned into an EndpointAddress and must
        ''' therefore be a valid absolute URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the EndpointAddress can carry an identity and address
        ''' headers along with the URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely from code and reads no configuration file, so the binding
        ''' passed in must already hold every security and message setting the service requires.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Explicit implementation of the contract operation; EditorBrowsable Advanced hides it
        ''' from default IntelliSense lists. Every call for this operation, the blocking wrapper
        ''' included, reaches the network only through here. The prefixed name keeps it apart from
        ''' the public wrapper that follows.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarNfseServicoPrestado(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoRequest) As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarNfseServicoPrestado
            ' Reading Channel opens the channel on first use. A fault or communication failure
            ' from the service comes back as an exception here, and no member of this class
            ' catches it.
            Return MyBase.Channel.ConsultarNfseServicoPrestado(request)
        End Function
        
        ''' <summary>
        ''' Convenience entry that spares callers from building the message contract. The result is
        ''' typed As Object, so under Option Strict a caller needs CType to the expected body type
        ''' before using its members.
        ''' </summary>
        Public Function ConsultarNfseServicoPrestado(ByVal ConsultarNfseServicoPrestado1 As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestado) As Object
            ' A fresh Request is made on every call, so two concurrent calls never share one
            ' message object.
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoRequest()
            inValue.ConsultarNfseServicoPrestado = ConsultarNfseServicoPrestado1
            ' The CType(Me, nfse) cast routes the call to the explicit implementation above.
            ' Calling ConsultarNfseServicoPrestado(inValue) on Me without it would bind to this
            ' wrapper's own name, whose parameter is the body type, and Option Strict would reject
            ' passing a Request there.
            Dim retVal As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarNfseServicoPrestado(inValue)
            ' Trace: a caller passes body B, B is wrapped in request R, R goes through the channel
            ' and returns as Response1 M. Only M.ConsultarNfseServicoPrestadoResponse is handed
            ' back, and the outer message is dropped.
            Return retVal.ConsultarNfseServicoPrestadoResponse
        End Function
        
        ''' <summary>
        ''' Task-based form of the explicit implementation. The Task finishes when the reply arrives
        ''' and carries the full Response1 message, or faults with the service or transport error.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarNfseServicoPrestadoAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarNfseServicoPrestadoAsync
            Return MyBase.Channel.ConsultarNfseServicoPrestadoAsync(request)
        End Function
        
        ''' <summary>
        ''' Unlike the blocking wrapper, this one does not unwrap the body: callers read
        ''' ConsultarNfseServicoPrestadoResponse from the awaited Response1 themselves, which keeps
        ''' the result strongly typed.
        ''' </summary>
        Public Function ConsultarNfseServicoPrestadoAsync(ByVal ConsultarNfseServicoPrestado As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestado) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoPrestadoRequest()
            inValue.ConsultarNfseServicoPrestado = ConsultarNfseServicoPrestado
            ' The interface cast resolves to the prefixed Async member for the same reason as in
            ' the blocking wrapper. The Task is returned unawaited, so no continuation runs inside
            ' this class.
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarNfseServicoPrestadoAsync(inValue)
        End Function
        
        ''' <summary>
        ''' Forwards the message unchanged. Whatever the channel returns, or throws, reaches the
        ''' caller with nothing added.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarNfseServicoTomado(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoRequest) As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarNfseServicoTomado
            Return MyBase.Channel.ConsultarNfseServicoTomado(request)
        End Function
        
        ''' <summary>
        ''' Example: ConsultarNfseServicoTomado(B) builds a ConsultarNfseServicoTomadoRequest around
        ''' B, sends it, and returns Response1.ConsultarNfseServicoTomadoResponse boxed as Object.
        ''' </summary>
        Public Function ConsultarNfseServicoTomado(ByVal ConsultarNfseServicoTomado1 As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomado) As Object
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoRequest()
            inValue.ConsultarNfseServicoTomado = ConsultarNfseServicoTomado1
            ' Through the interface again; a direct call on Me would bind to this wrapper's own
            ' name, whose parameter is the body type.
            Dim retVal As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarNfseServicoTomado(inValue)
            Return retVal.ConsultarNfseServicoTomadoResponse
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarNfseServicoTomadoAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarNfseServicoTomadoAsync
            Return MyBase.Channel.ConsultarNfseServicoTomadoAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the whole ConsultarNfseServicoTomadoResponse1, so callers unwrap
        ''' ConsultarNfseServicoTomadoResponse after awaiting, just as with the other async
        ''' wrappers.
        ''' </summary>
        Public Function ConsultarNfseServicoTomadoAsync(ByVal ConsultarNfseServicoTomado As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomado) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarNfseServicoTomadoRequest()
            inValue.ConsultarNfseServicoTomado = ConsultarNfseServicoTomado
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarNfseServicoTomadoAsync(inValue)
        End Function
        
        ''' <summary>
        ''' The RecepcionarLoteRpsSincrono body travels in a single request message. The size of its
        ''' reply is bounded by the binding's MaxReceivedMessageSize, and an oversized reply fails
        ''' as an exception here.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_RecepcionarLoteRpsSincrono(ByVal request As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoRequest) As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.RecepcionarLoteRpsSincrono
            Return MyBase.Channel.RecepcionarLoteRpsSincrono(request)
        End Function
        
        ''' <summary>
        ''' Blocks the calling thread until the service answers or the binding's timeout expires. If
        ''' that thread is a UI thread, the window stops responding for that time.
        ''' </summary>
        Public Function RecepcionarLoteRpsSincrono(ByVal RecepcionarLoteRpsSincrono1 As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincrono) As Object
            Dim inValue As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoRequest = New ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoRequest()
            inValue.RecepcionarLoteRpsSincrono = RecepcionarLoteRpsSincrono1
            Dim retVal As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).RecepcionarLoteRpsSincrono(inValue)
            Return retVal.RecepcionarLoteRpsSincronoResponse
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_RecepcionarLoteRpsSincronoAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.RecepcionarLoteRpsSincronoAsync
            ' No extra work happens before the channel call, so argument errors surface only from
            ' serialization or from the service.
            Return MyBase.Channel.RecepcionarLoteRpsSincronoAsync(request)
        End Function
        
        ''' <summary>
        ''' Non-blocking form of RecepcionarLoteRpsSincrono. The request object is built
        ''' synchronously before the Task is handed back.
        ''' </summary>
        Public Function RecepcionarLoteRpsSincronoAsync(ByVal RecepcionarLoteRpsSincrono As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincrono) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoRequest = New ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsSincronoRequest()
            inValue.RecepcionarLoteRpsSincrono = RecepcionarLoteRpsSincrono
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).RecepcionarLoteRpsSincronoAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_CancelarNfse(ByVal request As ServiceNFSe.EL_Petrolina_P.CancelarNfseRequest) As ServiceNFSe.EL_Petrolina_P.CancelarNfseResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.CancelarNfse
            ' All operations share the one channel held by ClientBase. Once it faults, further
            ' calls on this instance fail, and the client must be aborted and a new one
            ' constructed.
            Return MyBase.Channel.CancelarNfse(request)
        End Function
        
        ''' <summary>
        ''' Wraps the CancelarNfse body in a CancelarNfseRequest. Its reply, CancelarNfseResponse,
        ''' comes back as Object.
        ''' </summary>
        Public Function CancelarNfse(ByVal CancelarNfse1 As ServiceNFSe.EL_Petrolina_P.CancelarNfse) As Object
            Dim inValue As ServiceNFSe.EL_Petrolina_P.CancelarNfseRequest = New ServiceNFSe.EL_Petrolina_P.CancelarNfseRequest()
            inValue.CancelarNfse = CancelarNfse1
            Dim retVal As ServiceNFSe.EL_Petrolina_P.CancelarNfseResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).CancelarNfse(inValue)
            Return retVal.CancelarNfseResponse
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_CancelarNfseAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.CancelarNfseRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.CancelarNfseResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.CancelarNfseAsync
            Return MyBase.Channel.CancelarNfseAsync(request)
        End Function
        
        ''' <summary>
        ''' The CancelarNfse parameter shares its name with the body type; VB resolves the type in
        ''' the signature and the parameter inside the body.
        ''' </summary>
        Public Function CancelarNfseAsync(ByVal CancelarNfse As ServiceNFSe.EL_Petrolina_P.CancelarNfse) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.CancelarNfseResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.CancelarNfseRequest = New ServiceNFSe.EL_Petrolina_P.CancelarNfseRequest()
            inValue.CancelarNfse = CancelarNfse
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).CancelarNfseAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarLoteRps(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsRequest) As ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarLoteRps
            ' Hands the ConsultarLoteRps message straight to the channel.
            Return MyBase.Channel.ConsultarLoteRps(request)
        End Function
        
        ''' <summary>
        ''' Same wrap-call-unwrap sequence: body to ConsultarLoteRpsRequest, through nfse, and
        ''' ConsultarLoteRpsResponse back as Object.
        ''' </summary>
        Public Function ConsultarLoteRps(ByVal ConsultarLoteRps1 As ServiceNFSe.EL_Petrolina_P.ConsultarLoteRps) As Object
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsRequest()
            inValue.ConsultarLoteRps = ConsultarLoteRps1
            Dim retVal As ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarLoteRps(inValue)
            Return retVal.ConsultarLoteRpsResponse
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarLoteRpsAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarLoteRpsAsync
            Return MyBase.Channel.ConsultarLoteRpsAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the Task of ConsultarLoteRpsResponse1 without unwrapping it.
        ''' </summary>
        Public Function ConsultarLoteRpsAsync(ByVal ConsultarLoteRps As ServiceNFSe.EL_Petrolina_P.ConsultarLoteRps) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarLoteRpsRequest()
            inValue.ConsultarLoteRps = ConsultarLoteRps
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarLoteRpsAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarNfsePorFaixa(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaRequest) As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarNfsePorFaixa
            ' Sends ConsultarNfsePorFaixa through the shared channel. Errors propagate to the
            ' caller unchanged.
            Return MyBase.Channel.ConsultarNfsePorFaixa(request)
        End Function
        
        ''' <summary>
        ''' Result is ConsultarNfsePorFaixaResponse as Object. Callers must cast it under Option
        ''' Strict.
        ''' </summary>
        Public Function ConsultarNfsePorFaixa(ByVal ConsultarNfsePorFaixa1 As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixa) As Object
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaRequest()
            inValue.ConsultarNfsePorFaixa = ConsultarNfsePorFaixa1
            Dim retVal As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarNfsePorFaixa(inValue)
            Return retVal.ConsultarNfsePorFaixaResponse
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarNfsePorFaixaAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarNfsePorFaixaAsync
            Return MyBase.Channel.ConsultarNfsePorFaixaAsync(request)
        End Function
        
        ''' <summary>
        ''' Async form; the awaited Response1 holds ConsultarNfsePorFaixaResponse.
        ''' </summary>
        Public Function ConsultarNfsePorFaixaAsync(ByVal ConsultarNfsePorFaixa As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixa) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorFaixaRequest()
            inValue.ConsultarNfsePorFaixa = ConsultarNfsePorFaixa
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarNfsePorFaixaAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarNfsePorRps(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsRequest) As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarNfsePorRps
            ' Channel call for ConsultarNfsePorRps. Like every operation here, it opens the
            ' channel on first use.
            Return MyBase.Channel.ConsultarNfsePorRps(request)
        End Function
        
        ''' <summary>
        ''' Wraps ConsultarNfsePorRps1 and returns only the ConsultarNfsePorRpsResponse member of
        ''' the reply.
        ''' </summary>
        Public Function ConsultarNfsePorRps(ByVal ConsultarNfsePorRps1 As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRps) As Object
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsRequest()
            inValue.ConsultarNfsePorRps = ConsultarNfsePorRps1
            Dim retVal As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarNfsePorRps(inValue)
            Return retVal.ConsultarNfsePorRpsResponse
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_ConsultarNfsePorRpsAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.ConsultarNfsePorRpsAsync
            Return MyBase.Channel.ConsultarNfsePorRpsAsync(request)
        End Function
        
        ''' <summary>
        ''' Task-returning wrapper. Unwrapping is left to the caller.
        ''' </summary>
        Public Function ConsultarNfsePorRpsAsync(ByVal ConsultarNfsePorRps As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRps) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsRequest = New ServiceNFSe.EL_Petrolina_P.ConsultarNfsePorRpsRequest()
            inValue.ConsultarNfsePorRps = ConsultarNfsePorRps
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).ConsultarNfsePorRpsAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_RecepcionarLoteRps(ByVal request As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsRequest) As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.RecepcionarLoteRps
            ' Sends the RecepcionarLoteRps message as given, with no validation in this class.
            Return MyBase.Channel.RecepcionarLoteRps(request)
        End Function
        
        ''' <summary>
        ''' Blocking wrapper for RecepcionarLoteRps. It returns RecepcionarLoteRpsResponse as
        ''' Object, separate from the RecepcionarLoteRpsSincrono members above.
        ''' </summary>
        Public Function RecepcionarLoteRps(ByVal RecepcionarLoteRps1 As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRps) As Object
            Dim inValue As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsRequest = New ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsRequest()
            inValue.RecepcionarLoteRps = RecepcionarLoteRps1
            Dim retVal As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).RecepcionarLoteRps(inValue)
            Return retVal.RecepcionarLoteRpsResponse
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_RecepcionarLoteRpsAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.RecepcionarLoteRpsAsync
            Return MyBase.Channel.RecepcionarLoteRpsAsync(request)
        End Function
        
        ''' <summary>
        ''' Async wrapper for RecepcionarLoteRps. The full RecepcionarLoteRpsResponse1 is returned
        ''' through the Task.
        ''' </summary>
        Public Function RecepcionarLoteRpsAsync(ByVal RecepcionarLoteRps As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRps) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsRequest = New ServiceNFSe.EL_Petrolina_P.RecepcionarLoteRpsRequest()
            inValue.RecepcionarLoteRps = RecepcionarLoteRps
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).RecepcionarLoteRpsAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_GerarNfse(ByVal request As ServiceNFSe.EL_Petrolina_P.GerarNfseRequest) As ServiceNFSe.EL_Petrolina_P.GerarNfseResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.GerarNfse
            ' Channel call for GerarNfse. Every GerarNfse call, blocking or not, funnels through
            ' here or its Async twin.
            Return MyBase.Channel.GerarNfse(request)
        End Function
        
        ''' <summary>
        ''' Builds a GerarNfseRequest around GerarNfse1 and returns the unwrapped GerarNfseResponse
        ''' as Object.
        ''' </summary>
        Public Function GerarNfse(ByVal GerarNfse1 As ServiceNFSe.EL_Petrolina_P.GerarNfse) As Object
            Dim inValue As ServiceNFSe.EL_Petrolina_P.GerarNfseRequest = New ServiceNFSe.EL_Petrolina_P.GerarNfseRequest()
            inValue.GerarNfse = GerarNfse1
            Dim retVal As ServiceNFSe.EL_Petrolina_P.GerarNfseResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).GerarNfse(inValue)
            Return retVal.GerarNfseResponse
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_GerarNfseAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.GerarNfseRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.GerarNfseResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.GerarNfseAsync
            Return MyBase.Channel.GerarNfseAsync(request)
        End Function
        
        ''' <summary>
        ''' Async GerarNfse. The awaited message holds GerarNfseResponse for the caller to extract.
        ''' </summary>
        Public Function GerarNfseAsync(ByVal GerarNfse As ServiceNFSe.EL_Petrolina_P.GerarNfse) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.GerarNfseResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.GerarNfseRequest = New ServiceNFSe.EL_Petrolina_P.GerarNfseRequest()
            inValue.GerarNfse = GerarNfse
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).GerarNfseAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_SubstituirNfse(ByVal request As ServiceNFSe.EL_Petrolina_P.SubstituirNfseRequest) As ServiceNFSe.EL_Petrolina_P.SubstituirNfseResponse1 Implements ServiceNFSe.EL_Petrolina_P.nfse.SubstituirNfse
            ' Passes SubstituirNfseRequest straight to the channel.
            Return MyBase.Channel.SubstituirNfse(request)
        End Function
        
        ''' <summary>
        ''' Wrap, call through nfse, and return SubstituirNfseResponse as Object, as in every
        ''' blocking wrapper here.
        ''' </summary>
        Public Function SubstituirNfse(ByVal SubstituirNfse1 As ServiceNFSe.EL_Petrolina_P.SubstituirNfse) As Object
            Dim inValue As ServiceNFSe.EL_Petrolina_P.SubstituirNfseRequest = New ServiceNFSe.EL_Petrolina_P.SubstituirNfseRequest()
            inValue.SubstituirNfse = SubstituirNfse1
            Dim retVal As ServiceNFSe.EL_Petrolina_P.SubstituirNfseResponse1 = CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).SubstituirNfse(inValue)
            Return retVal.SubstituirNfseResponse
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Petrolina_P_nfse_SubstituirNfseAsync(ByVal request As ServiceNFSe.EL_Petrolina_P.SubstituirNfseRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.SubstituirNfseResponse1) Implements ServiceNFSe.EL_Petrolina_P.nfse.SubstituirNfseAsync
            Return MyBase.Channel.SubstituirNfseAsync(request)
        End Function
        
        ''' <summary>
        ''' Last async wrapper. It returns the Task of SubstituirNfseResponse1 untouched, so callers
        ''' unwrap SubstituirNfseResponse after awaiting.
        ''' </summary>
        Public Function SubstituirNfseAsync(ByVal SubstituirNfse As ServiceNFSe.EL_Petrolina_P.SubstituirNfse) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Petrolina_P.SubstituirNfseResponse1)
            Dim inValue As ServiceNFSe.EL_Petrolina_P.SubstituirNfseRequest = New ServiceNFSe.EL_Petrolina_P.SubstituirNfseRequest()
            inValue.SubstituirNfse = SubstituirNfse
            Return CType(Me,ServiceNFSe.EL_Petrolina_P.nfse).SubstituirNfseAsync(inValue)
        End Function
    End Class
    
End Namespace
