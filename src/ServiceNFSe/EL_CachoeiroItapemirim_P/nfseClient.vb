Option Strict On
Option Explicit On

Imports System.ServiceModel

Namespace EL_CachoeiroItapemirim_P

    ''' <summary>
    ''' WCF client of the nfse contract. The parameterless constructor reads the one client endpoint
    ''' configured for the contract EL_CachoeiroItapemirim_P.nfse in the program's configuration
    ''' file.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class nfseClient
        Inherits System.ServiceModel.ClientBase(Of ServiceNFSe.EL_CachoeiroItapemirim_P.nfse)
        Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse

        ''' <summary>
        ''' Takes no address or binding from the caller, so every channel setting comes from the
        ''' program's configuration file.
        ''' </summary>
        Public Sub New()
            ' ClientBase looks up the endpoint by contract name at this point. If the
            ' configuration holds no endpoint for the contract, or more than one, construction
            ' throws InvalidOperationException before any operation is called.
            MyBase.New
        End Sub

        ''' <summary>
        ''' Implements nfse.CancelarNfse under a different public name. The Advanced state lets
        ''' editors hide it from completion lists, so callers normally reach it through an
        ''' nfse-typed reference, as the body-level CancelarNfse below does.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_CancelarNfse(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.CancelarNfseRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.CancelarNfseResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.CancelarNfse
            ' Forwards the request unchanged to the channel ClientBase keeps for this instance.
            ' The first operation call opens the client if it is not yet open, and transport or
            ' service faults surface here as exceptions.
            Return MyBase.Channel.CancelarNfse(request)
        End Function

        ''' <summary>
        ''' Task-returning counterpart of the method above, bound to nfse.CancelarNfseAsync. It uses
        ''' the same channel, so both forms talk to the one endpoint chosen at construction.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_CancelarNfseAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.CancelarNfseRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.CancelarNfseResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.CancelarNfseAsync
            ' The Task is handed back without awaiting, so a fault from the service appears only
            ' when the caller awaits the Task or reads its result, not at this call.
            Return MyBase.Channel.CancelarNfseAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see CancelarNfseResponse1).
        ''' </summary>
        Public Function CancelarNfse(ByVal CancelarNfse1 As ServiceNFSe.EL_CachoeiroItapemirim_P.CancelarNfse) As Object
            ' The contract's operation takes a request message object, so the bare body is wrapped
            ' first.
            Dim inValue As ServiceNFSe.EL_CachoeiroItapemirim_P.CancelarNfseRequest = New ServiceNFSe.EL_CachoeiroItapemirim_P.CancelarNfseRequest()
            ' No check is made for Nothing; whatever the caller passes is placed in the request as
            ' is.
            inValue.CancelarNfse = CancelarNfse1
            ' The cast is needed because the class member named CancelarNfse is this body-level
            ' method. Calling through the nfse interface dispatches to
            ' EL_CachoeiroItapemirim_P_nfse_CancelarNfse and so to the channel, instead of
            ' resolving by name on the class.
            Dim retVal As ServiceNFSe.EL_CachoeiroItapemirim_P.CancelarNfseResponse1 = CType(Me,ServiceNFSe.EL_CachoeiroItapemirim_P.nfse).CancelarNfse(inValue)
            ' Only the body inside the reply wrapper is passed back, typed Object, so callers must
            ' cast it to the type they expect.
            Return retVal.CancelarNfseResponse
        End Function

        ''' <summary>
        ''' Interface implementation of nfse.ConsultarLoteRps. Like the cancel operation, it
        ''' exchanges whole request and reply message objects rather than bodies.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarLoteRps(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarLoteRpsRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarLoteRpsResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarLoteRps
            ' Blocks the calling thread until the reply arrives or the channel fails.
            Return MyBase.Channel.ConsultarLoteRps(request)
        End Function

        ''' <summary>
        ''' Awaiting callers get a ConsultarLoteRpsResponse1 wrapper, not the unwrapped body that
        ''' the synchronous helper below returns.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarLoteRpsAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarLoteRpsRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarLoteRpsResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarLoteRpsAsync
            ' Returns the channel's Task directly; no continuation is attached here.
            Return MyBase.Channel.ConsultarLoteRpsAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see ConsultarLoteRpsResponse1).
        ''' </summary>
        Public Function ConsultarLoteRps(ByVal ConsultarLoteRps1 As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarLoteRps) As Object
            ' For example, ConsultarLoteRps(x) builds a request whose ConsultarLoteRps member is
            ' x, sends it through nfse.ConsultarLoteRps, and returns the reply's
            ' ConsultarLoteRpsResponse member.
            Dim inValue As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarLoteRpsRequest = New ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarLoteRpsRequest()
            inValue.ConsultarLoteRps = ConsultarLoteRps1
            ' Going through the interface lands the call on
            ' EL_CachoeiroItapemirim_P_nfse_ConsultarLoteRps and its blocking channel call.
            Dim retVal As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarLoteRpsResponse1 = CType(Me,ServiceNFSe.EL_CachoeiroItapemirim_P.nfse).ConsultarLoteRps(inValue)
            ' Because the result is returned as Object, a wrong cast by the caller fails only at
            ' run time, at the caller's cast.
            Return retVal.ConsultarLoteRpsResponse
        End Function

        ''' <summary>
        ''' nfse.SubstituirNfse is exposed here in request/response form. A caller holding just a
        ''' body builds a SubstituirNfseRequest itself and calls through an nfse reference.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_SubstituirNfse(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.SubstituirNfseRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.SubstituirNfseResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.SubstituirNfse
            ' Passes the wrapper straight to the channel, and the full SubstituirNfseResponse1
            ' wrapper comes back to the caller.
            Return MyBase.Channel.SubstituirNfse(request)
        End Function

        ''' <summary>
        ''' Returns the channel's Task untouched, so timeout behaviour is whatever the channel and
        ''' its binding provide.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_SubstituirNfseAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.SubstituirNfseRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.SubstituirNfseResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.SubstituirNfseAsync
            Return MyBase.Channel.SubstituirNfseAsync(request)
        End Function

        ''' <summary>
        ''' Request/response form of nfse.GerarNfse. The caller fills a GerarNfseRequest itself,
        ''' because nothing in this class wraps a bare body for this operation.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_GerarNfse(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.GerarNfseRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.GerarNfseResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.GerarNfse
            ' Synchronous: the thread waits for the reply for as long as the binding's timeouts
            ' allow.
            Return MyBase.Channel.GerarNfse(request)
        End Function

        ''' <summary>
        ''' Task form of GerarNfse over the same channel. Its result is the GerarNfseResponse1
        ''' wrapper, not a body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_GerarNfseAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.GerarNfseRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.GerarNfseResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.GerarNfseAsync
            Return MyBase.Channel.GerarNfseAsync(request)
        End Function

        ''' <summary>
        ''' Follows the GerarNfse pattern: the ConsultarNfseServicoPrestadoRequest goes to the
        ''' channel as given, and the full wrapper comes back.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarNfseServicoPrestado(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfseServicoPrestadoRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfseServicoPrestadoResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarNfseServicoPrestado
            Return MyBase.Channel.ConsultarNfseServicoPrestado(request)
        End Function

        ''' <summary>
        ''' Async pair of the method above. The returned Task completes with the
        ''' ConsultarNfseServicoPrestadoResponse1 wrapper.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarNfseServicoPrestadoAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfseServicoPrestadoRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfseServicoPrestadoResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarNfseServicoPrestadoAsync
            Return MyBase.Channel.ConsultarNfseServicoPrestadoAsync(request)
        End Function

        ''' <summary>
        ''' Implements nfse.ConsultarNfseServicoTomado by direct forwarding, with no check or
        ''' conversion on the way in or out.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarNfseServicoTomado(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfseServicoTomadoRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfseServicoTomadoResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarNfseServicoTomado
            Return MyBase.Channel.ConsultarNfseServicoTomado(request)
        End Function

        ''' <summary>
        ''' The Task comes from the channel unchanged; callers unwrap the body from
        ''' ConsultarNfseServicoTomadoResponse1 themselves.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarNfseServicoTomadoAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfseServicoTomadoRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfseServicoTomadoResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarNfseServicoTomadoAsync
            Return MyBase.Channel.ConsultarNfseServicoTomadoAsync(request)
        End Function

        ''' <summary>
        ''' Direct forwarding for nfse.ConsultarNfsePorFaixa. The request wrapper must be built and
        ''' filled by the caller.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarNfsePorFaixa(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorFaixaRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorFaixaResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarNfsePorFaixa
            Return MyBase.Channel.ConsultarNfsePorFaixa(request)
        End Function

        ''' <summary>
        ''' Asynchronous form; it shares the channel and endpoint with the blocking call above.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarNfsePorFaixaAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorFaixaRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorFaixaResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarNfsePorFaixaAsync
            Return MyBase.Channel.ConsultarNfsePorFaixaAsync(request)
        End Function

        ''' <summary>
        ''' Paired below with a body-level helper of the same operation name, which is the plainer
        ''' entry point for callers not holding an nfse reference.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarNfsePorRps(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorRpsRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorRpsResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarNfsePorRps
            Return MyBase.Channel.ConsultarNfsePorRps(request)
        End Function

        ''' <summary>
        ''' Returns the channel's Task directly. The body-level helper below has no Task form, so
        ''' async callers work with the wrapper.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_ConsultarNfsePorRpsAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorRpsRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorRpsResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.ConsultarNfsePorRpsAsync
            Return MyBase.Channel.ConsultarNfsePorRpsAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see ConsultarNfsePorRpsResponse1).
        ''' </summary>
        Public Function ConsultarNfsePorRps(ByVal ConsultarNfsePorRps1 As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorRps) As Object
            ' Wraps the body to meet the contract's request message shape; only the
            ' ConsultarNfsePorRps member of the new request is set.
            Dim inValue As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorRpsRequest = New ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorRpsRequest()
            inValue.ConsultarNfsePorRps = ConsultarNfsePorRps1
            ' The interface cast routes this to the channel-forwarding method above rather than
            ' back into this method, which has the same name but a different parameter type.
            Dim retVal As ServiceNFSe.EL_CachoeiroItapemirim_P.ConsultarNfsePorRpsResponse1 = CType(Me,ServiceNFSe.EL_CachoeiroItapemirim_P.nfse).ConsultarNfsePorRps(inValue)
            Return retVal.ConsultarNfsePorRpsResponse
        End Function

        ''' <summary>
        ''' Interface implementation of nfse.RecepcionarLoteRps that passes whole messages to the
        ''' channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_RecepcionarLoteRps(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.RecepcionarLoteRps
            Return MyBase.Channel.RecepcionarLoteRps(request)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_RecepcionarLoteRpsAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.RecepcionarLoteRpsAsync
            ' Async pair; it yields the RecepcionarLoteRpsResponse1 wrapper when the Task
            ' completes.
            Return MyBase.Channel.RecepcionarLoteRpsAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see RecepcionarLoteRpsResponse1).
        ''' </summary>
        Public Function RecepcionarLoteRps(ByVal RecepcionarLoteRps1 As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRps) As Object
            ' Same wrapping as the other body-level helpers: a fresh request object is created on
            ' each call, so nothing is shared between calls.
            Dim inValue As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsRequest = New ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsRequest()
            inValue.RecepcionarLoteRps = RecepcionarLoteRps1
            ' Blocks until the service replies, through
            ' EL_CachoeiroItapemirim_P_nfse_RecepcionarLoteRps.
            Dim retVal As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsResponse1 = CType(Me,ServiceNFSe.EL_CachoeiroItapemirim_P.nfse).RecepcionarLoteRps(inValue)
            Return retVal.RecepcionarLoteRpsResponse
        End Function

        ''' <summary>
        ''' Implements nfse.RecepcionarLoteRpsSincrono, a separate contract operation from
        ''' RecepcionarLoteRps with its own request and reply types.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_RecepcionarLoteRpsSincrono(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincronoRequest) As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincronoResponse1 Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.RecepcionarLoteRpsSincrono
            Return MyBase.Channel.RecepcionarLoteRpsSincrono(request)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_CachoeiroItapemirim_P_nfse_RecepcionarLoteRpsSincronoAsync(ByVal request As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincronoRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincronoResponse1) Implements ServiceNFSe.EL_CachoeiroItapemirim_P.nfse.RecepcionarLoteRpsSincronoAsync
            ' Hands back the channel's Task for RecepcionarLoteRpsSincrono without awaiting it.
            Return MyBase.Channel.RecepcionarLoteRpsSincronoAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see RecepcionarLoteRpsSincronoResponse1).
        ''' </summary>
        Public Function RecepcionarLoteRpsSincrono(ByVal RecepcionarLoteRpsSincrono1 As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincrono) As Object
            ' The body passed in becomes the RecepcionarLoteRpsSincrono member of a new request
            ' wrapper.
            Dim inValue As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincronoRequest = New ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincronoRequest()
            inValue.RecepcionarLoteRpsSincrono = RecepcionarLoteRpsSincrono1
            Dim retVal As ServiceNFSe.EL_CachoeiroItapemirim_P.RecepcionarLoteRpsSincronoResponse1 = CType(Me,ServiceNFSe.EL_CachoeiroItapemirim_P.nfse).RecepcionarLoteRpsSincrono(inValue)
            ' Returns the reply body as Object, like the other body-level helpers; the
            ' RecepcionarLoteRpsSincronoResponse1 wrapper itself is not passed back.
            Return retVal.RecepcionarLoteRpsSincronoResponse
        End Function

    End Class

End Namespace
