Option Strict On
Option Explicit On

Imports System.ServiceModel

Namespace EL_Barreiras_H

    ''' <summary>
    ''' WCF client of the nfse contract. The parameterless constructor reads the one client endpoint
    ''' configured for the contract EL_Barreiras_H.nfse in the program's configuration file.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class nfseClient
        Inherits System.ServiceModel.ClientBase(Of ServiceNFSe.EL_Barreiras_H.nfse)
        Implements ServiceNFSe.EL_Barreiras_H.nfse

        ''' <summary>
        ''' Calling MyBase.New with no arguments makes ClientBase find the endpoint by contract name
        ''' alone, so construction throws InvalidOperationException before any call if the
        ''' configuration holds no endpoint for the nfse contract or more than one.
        ''' </summary>
        Public Sub New()
            ' No channel is opened here; ClientBase creates and opens it the first time a member
            ' below reads MyBase.Channel, so configuration errors in the binding show up on the
            ' first call, not at construction.
            MyBase.New
        End Sub

        ''' <summary>
        ''' The Advanced editor setting hides this prefixed member from default IntelliSense lists.
        ''' It is the member that answers calls made through the nfse interface, and the unwrapping
        ''' CancelarNfse further down reaches the service through it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_CancelarNfse(ByVal request As ServiceNFSe.EL_Barreiras_H.CancelarNfseRequest) As ServiceNFSe.EL_Barreiras_H.CancelarNfseResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.CancelarNfse
            ' Passes the request message contract to the channel unchanged and returns the reply
            ' contract as received. Service faults come back as FaultException, and transport
            ' failures or timeouts as CommunicationException or TimeoutException; none of them is
            ' caught here.
            Return MyBase.Channel.CancelarNfse(request)
        End Function

        ''' <summary>
        ''' Task-based twin of the member above; it sends the same CancelarNfseRequest contract and
        ''' shares no state with the synchronous path apart from the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_CancelarNfseAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.CancelarNfseRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.CancelarNfseResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.CancelarNfseAsync
            ' The channel's task is returned as produced, so a fault or timeout surfaces when the
            ' caller awaits the task, not when this method returns.
            Return MyBase.Channel.CancelarNfseAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see CancelarNfseResponse1).
        ''' </summary>
        Public Function CancelarNfse(ByVal CancelarNfse1 As ServiceNFSe.EL_Barreiras_H.CancelarNfse) As Object
            ' First of three steps, wrap, send and unwrap: the caller's body object goes into a
            ' fresh request contract, so callers of this helper never build CancelarNfseRequest
            ' themselves.
            Dim inValue As ServiceNFSe.EL_Barreiras_H.CancelarNfseRequest = New ServiceNFSe.EL_Barreiras_H.CancelarNfseRequest()
            ' The argument is stored as given; a Nothing argument is not checked here and goes
            ' into the request as it is.
            inValue.CancelarNfse = CancelarNfse1
            ' Casting Me to nfse makes VB dispatch to the member that declares Implements
            ' nfse.CancelarNfse, which is EL_Barreiras_H_nfse_CancelarNfse above, so this helper
            ' and direct interface callers share one send path.
            Dim retVal As ServiceNFSe.EL_Barreiras_H.CancelarNfseResponse1 = CType(Me,ServiceNFSe.EL_Barreiras_H.nfse).CancelarNfse(inValue)
            ' Only the body member of the reply is returned and the wrapper is dropped; its static
            ' type is Object, so callers must test its runtime type before using it.
            Return retVal.CancelarNfseResponse
        End Function

        ''' <summary>
        ''' Interface implementation for ConsultarLoteRps; the unwrapping ConsultarLoteRps helper
        ''' below sends through this member by way of the nfse cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarLoteRps(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarLoteRpsRequest) As ServiceNFSe.EL_Barreiras_H.ConsultarLoteRpsResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarLoteRps
            Return MyBase.Channel.ConsultarLoteRps(request)
        End Function

        ''' <summary>
        ''' Asynchronous form; it does not go through the unwrapping helper, so an awaiting caller
        ''' receives the ConsultarLoteRpsResponse1 wrapper and reads its body member itself.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarLoteRpsAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarLoteRpsRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.ConsultarLoteRpsResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarLoteRpsAsync
            Return MyBase.Channel.ConsultarLoteRpsAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see ConsultarLoteRpsResponse1).
        ''' </summary>
        Public Function ConsultarLoteRps(ByVal ConsultarLoteRps1 As ServiceNFSe.EL_Barreiras_H.ConsultarLoteRps) As Object
            ' Same wrap, send and unwrap sequence as CancelarNfse, applied to the ConsultarLoteRps
            ' body.
            Dim inValue As ServiceNFSe.EL_Barreiras_H.ConsultarLoteRpsRequest = New ServiceNFSe.EL_Barreiras_H.ConsultarLoteRpsRequest()
            inValue.ConsultarLoteRps = ConsultarLoteRps1
            ' Resolves to EL_Barreiras_H_nfse_ConsultarLoteRps through the interface; an exception
            ' raised there leaves this method with no partial result.
            Dim retVal As ServiceNFSe.EL_Barreiras_H.ConsultarLoteRpsResponse1 = CType(Me,ServiceNFSe.EL_Barreiras_H.nfse).ConsultarLoteRps(inValue)
            ' Returns the reply body as Object; the ConsultarLoteRpsResponse1 instance itself is
            ' not kept.
            Return retVal.ConsultarLoteRpsResponse
        End Function

        ''' <summary>
        ''' This member takes and returns whole message contracts: the caller builds a
        ''' SubstituirNfseRequest with its body set and reads the body out of the returned
        ''' SubstituirNfseResponse1.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_SubstituirNfse(ByVal request As ServiceNFSe.EL_Barreiras_H.SubstituirNfseRequest) As ServiceNFSe.EL_Barreiras_H.SubstituirNfseResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.SubstituirNfse
            Return MyBase.Channel.SubstituirNfse(request)
        End Function

        ''' <summary>
        ''' Awaiting the returned task yields the same SubstituirNfseResponse1 wrapper that the
        ''' synchronous member returns.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_SubstituirNfseAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.SubstituirNfseRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.SubstituirNfseResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.SubstituirNfseAsync
            Return MyBase.Channel.SubstituirNfseAsync(request)
        End Function

        ''' <summary>
        ''' GerarNfse is reached with whole message contracts as well; the caller fills
        ''' GerarNfseRequest and reads the reply body from GerarNfseResponse1.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_GerarNfse(ByVal request As ServiceNFSe.EL_Barreiras_H.GerarNfseRequest) As ServiceNFSe.EL_Barreiras_H.GerarNfseResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.GerarNfse
            Return MyBase.Channel.GerarNfse(request)
        End Function

        ''' <summary>
        ''' Each call starts a separate exchange on the shared channel; nothing here orders two
        ''' outstanding tasks against each other.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_GerarNfseAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.GerarNfseRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.GerarNfseResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.GerarNfseAsync
            Return MyBase.Channel.GerarNfseAsync(request)
        End Function

        ''' <summary>
        ''' Whole-contract entry point for ConsultarNfseServicoPrestado; the request body is set by
        ''' the caller before this call and read from the reply wrapper after it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarNfseServicoPrestado(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarNfseServicoPrestadoRequest) As ServiceNFSe.EL_Barreiras_H.ConsultarNfseServicoPrestadoResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarNfseServicoPrestado
            Return MyBase.Channel.ConsultarNfseServicoPrestado(request)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarNfseServicoPrestadoAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarNfseServicoPrestadoRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.ConsultarNfseServicoPrestadoResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarNfseServicoPrestadoAsync
            Return MyBase.Channel.ConsultarNfseServicoPrestadoAsync(request)
        End Function

        ''' <summary>
        ''' Whole-contract entry point for ConsultarNfseServicoTomado, following the same pattern as
        ''' the other prefixed members.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarNfseServicoTomado(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarNfseServicoTomadoRequest) As ServiceNFSe.EL_Barreiras_H.ConsultarNfseServicoTomadoResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarNfseServicoTomado
            Return MyBase.Channel.ConsultarNfseServicoTomado(request)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarNfseServicoTomadoAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarNfseServicoTomadoRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.ConsultarNfseServicoTomadoResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarNfseServicoTomadoAsync
            Return MyBase.Channel.ConsultarNfseServicoTomadoAsync(request)
        End Function

        ''' <summary>
        ''' Whole-contract entry point for ConsultarNfsePorFaixa; request in, reply wrapper out,
        ''' nothing added or removed on the way.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarNfsePorFaixa(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorFaixaRequest) As ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorFaixaResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarNfsePorFaixa
            Return MyBase.Channel.ConsultarNfsePorFaixa(request)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarNfsePorFaixaAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorFaixaRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorFaixaResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarNfsePorFaixaAsync
            Return MyBase.Channel.ConsultarNfsePorFaixaAsync(request)
        End Function

        ''' <summary>
        ''' Interface implementation used by the ConsultarNfsePorRps helper below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarNfsePorRps(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorRpsRequest) As ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorRpsResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarNfsePorRps
            Return MyBase.Channel.ConsultarNfsePorRps(request)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_ConsultarNfsePorRpsAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorRpsRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorRpsResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.ConsultarNfsePorRpsAsync
            Return MyBase.Channel.ConsultarNfsePorRpsAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see ConsultarNfsePorRpsResponse1).
        ''' </summary>
        Public Function ConsultarNfsePorRps(ByVal ConsultarNfsePorRps1 As ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorRps) As Object
            ' Wraps the caller's ConsultarNfsePorRps body in a new request contract, exactly as
            ' CancelarNfse does for its body.
            Dim inValue As ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorRpsRequest = New ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorRpsRequest()
            inValue.ConsultarNfsePorRps = ConsultarNfsePorRps1
            ' Goes through the interface cast, so it ends in
            ' EL_Barreiras_H_nfse_ConsultarNfsePorRps and then on the channel.
            Dim retVal As ServiceNFSe.EL_Barreiras_H.ConsultarNfsePorRpsResponse1 = CType(Me,ServiceNFSe.EL_Barreiras_H.nfse).ConsultarNfsePorRps(inValue)
            ' Hands back the Object body of the reply and drops the wrapper.
            Return retVal.ConsultarNfsePorRpsResponse
        End Function

        ''' <summary>
        ''' Interface implementation used by the RecepcionarLoteRps helper below; the same sequence
        ''' applies to the Sincrono pair after it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_RecepcionarLoteRps(ByVal request As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsRequest) As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.RecepcionarLoteRps
            Return MyBase.Channel.RecepcionarLoteRps(request)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_RecepcionarLoteRpsAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.RecepcionarLoteRpsAsync
            Return MyBase.Channel.RecepcionarLoteRpsAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see RecepcionarLoteRpsResponse1).
        ''' </summary>
        Public Function RecepcionarLoteRps(ByVal RecepcionarLoteRps1 As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRps) As Object
            ' Builds the request contract around the caller's RecepcionarLoteRps body; one new
            ' request object per call.
            Dim inValue As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsRequest = New ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsRequest()
            inValue.RecepcionarLoteRps = RecepcionarLoteRps1
            ' Dispatches through the nfse interface to EL_Barreiras_H_nfse_RecepcionarLoteRps,
            ' which forwards to the channel.
            Dim retVal As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsResponse1 = CType(Me,ServiceNFSe.EL_Barreiras_H.nfse).RecepcionarLoteRps(inValue)
            ' Returns only the body, typed Object, so the caller decides how to read the reply
            ' content.
            Return retVal.RecepcionarLoteRpsResponse
        End Function

        ''' <summary>
        ''' Separate contract operation from RecepcionarLoteRps, with its own request and reply
        ''' types; the two are not interchangeable.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_RecepcionarLoteRpsSincrono(ByVal request As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsSincronoRequest) As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsSincronoResponse1 Implements ServiceNFSe.EL_Barreiras_H.nfse.RecepcionarLoteRpsSincrono
            Return MyBase.Channel.RecepcionarLoteRpsSincrono(request)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EL_Barreiras_H_nfse_RecepcionarLoteRpsSincronoAsync(ByVal request As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsSincronoRequest) As System.Threading.Tasks.Task(Of ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsSincronoResponse1) Implements ServiceNFSe.EL_Barreiras_H.nfse.RecepcionarLoteRpsSincronoAsync
            Return MyBase.Channel.RecepcionarLoteRpsSincronoAsync(request)
        End Function

        ''' <summary>
        ''' Sends the body and returns the reply body (Object; see RecepcionarLoteRpsSincronoResponse1).
        ''' </summary>
        Public Function RecepcionarLoteRpsSincrono(ByVal RecepcionarLoteRpsSincrono1 As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsSincrono) As Object
            ' Wraps the RecepcionarLoteRpsSincrono body in its request contract; the same wrap,
            ' send and unwrap sequence as the other helpers.
            Dim inValue As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsSincronoRequest = New ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsSincronoRequest()
            inValue.RecepcionarLoteRpsSincrono = RecepcionarLoteRpsSincrono1
            ' Resolved through the interface to EL_Barreiras_H_nfse_RecepcionarLoteRpsSincrono;
            ' exceptions from the channel pass straight through.
            Dim retVal As ServiceNFSe.EL_Barreiras_H.RecepcionarLoteRpsSincronoResponse1 = CType(Me,ServiceNFSe.EL_Barreiras_H.nfse).RecepcionarLoteRpsSincrono(inValue)
            ' Returns the Object body of RecepcionarLoteRpsSincronoResponse1 without inspecting or
            ' converting it.
            Return retVal.RecepcionarLoteRpsSincronoResponse
        End Function

    End Class

End Namespace
