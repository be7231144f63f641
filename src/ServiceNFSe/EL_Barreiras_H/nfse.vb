' Declares the client-side WCF service contract for an NFS-e SOAP service in the ABRASF namespace.
' A channel factory or client proxy built on it turns each method call into a SOAP message. Each
' of the ten remote operations appears twice: a blocking method that carries the serializer and
' known-type attributes, and a Task-returning twin with the same Action that WCF treats as the
' same operation. A call serializes its request object into an envelope tagged with the
' operation's Action, and the reply is deserialized into the paired response type. The interface
' keeps no state, so any order between calls is set by the remote service, not here.
Option Strict On
Option Explicit On

Imports System
Imports System.ServiceModel


Namespace EL_Barreiras_H
    
    ''' <summary>
    ''' The contract Namespace becomes the XML namespace of the contract's messages. An endpoint's
    ''' contract setting in the application configuration must equal ConfigurationName, so renaming
    ''' either value breaks the link to the service or to the configured endpoint. GeneratedCode
    ''' marks the type as tool output for analyzers and other tooling.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://nfse.abrasf.org.br", ConfigurationName:="EL_Barreiras_H.nfse")>  _
    Public Interface nfse
        
        ''' <summary>
        ''' Blocking form of CancelarNfse. Action is the SOAP action header sent with the request,
        ''' and ReplyAction is the action expected on the answer; the reply action adds the contract
        ''' name as a path segment plus a Response suffix, so the two strings are not mirror images.
        ''' XmlSerializerFormat makes XmlSerializer, rather than DataContractSerializer, write and
        ''' read the message bodies. SupportFaults extends that serializer to fault details. The ten
        ''' ServiceKnownType entries let the serializer recognise every response type this contract
        ''' can return.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function CancelarNfse(ByVal request As CancelarNfseRequest) As CancelarNfseResponse1
        
        ''' <summary>
        ''' Task-based twin of CancelarNfse. It has the same method name plus the Async suffix and
        ''' the same Action, so WCF merges both into one operation, and the format and known-type
        ''' attributes on the blocking method also apply here. The Task completes with the parsed
        ''' response, or faults with the communication or fault exception when it is awaited.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse")>  _
        Function CancelarNfseAsync(ByVal request As CancelarNfseRequest) As System.Threading.Tasks.Task(Of CancelarNfseResponse1)
        
        ''' <summary>
        ''' Blocking form of ConsultarLoteRps. Its known-type list is the same ten response types as
        ''' on every other blocking operation in this contract, checked one by one. A response type
        ''' added to one list but not to the others would deserialize under some operations and fail
        ''' under the rest.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function ConsultarLoteRps(ByVal request As ConsultarLoteRpsRequest) As ConsultarLoteRpsResponse1
        
        ''' <summary>
        ''' Async twin of ConsultarLoteRps. Its Action and ReplyAction must stay equal to the
        ''' blocking method's values. Otherwise WCF no longer sees the two methods as one operation
        ''' and rejects the contract when the contract description is loaded.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse")>  _
        Function ConsultarLoteRpsAsync(ByVal request As ConsultarLoteRpsRequest) As System.Threading.Tasks.Task(Of ConsultarLoteRpsResponse1)
        
        ''' <summary>
        ''' Blocking form of SubstituirNfse. The request is sent under its own Action, and the reply
        ''' is read as SubstituirNfseResponse1. With XmlSerializer in use, the XML attributes on the
        ''' request and response types set the element names and namespaces on the wire, not any
        ''' data-contract attributes.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function SubstituirNfse(ByVal request As SubstituirNfseRequest) As SubstituirNfseResponse1
        
        ''' <summary>
        ''' Async twin of SubstituirNfse. It sends the identical message; the only difference is
        ''' that the caller gets a Task instead of blocking the thread until the reply arrives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse")>  _
        Function SubstituirNfseAsync(ByVal request As SubstituirNfseRequest) As System.Threading.Tasks.Task(Of SubstituirNfseResponse1)
        
        ''' <summary>
        ''' Blocking form of GerarNfse. It follows the same pattern as the other operations: one
        ''' Action in, one ReplyAction back, and XmlSerializer with fault support across the same
        ''' ten known response types.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function GerarNfse(ByVal request As GerarNfseRequest) As GerarNfseResponse1
        
        ''' <summary>
        ''' Async twin of GerarNfse. It carries no format attribute of its own and relies on being
        ''' paired with the blocking method above.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse")>  _
        Function GerarNfseAsync(ByVal request As GerarNfseRequest) As System.Threading.Tasks.Task(Of GerarNfseResponse1)
        
        ''' <summary>
        ''' Blocking form of ConsultarNfseServicoPrestado. Its request and reply types are named
        ''' separately from the ConsultarNfseServicoTomado pair, so the two queries cannot share
        ''' message objects even though their attribute lists match.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function ConsultarNfseServicoPrestado(ByVal request As ConsultarNfseServicoPrestadoRequest) As ConsultarNfseServicoPrestadoResponse1
        
        ''' <summary>
        ''' Async twin of ConsultarNfseServicoPrestado. Its Action matches the blocking method, so
        ''' both variants reach the same remote operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse")>  _
        Function ConsultarNfseServicoPrestadoAsync(ByVal request As ConsultarNfseServicoPrestadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoPrestadoResponse1)
        
        ''' <summary>
        ''' Blocking form of ConsultarNfseServicoTomado. Its attributes mirror the other blocking
        ''' operations; only the Action, ReplyAction and the request and response types differ.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function ConsultarNfseServicoTomado(ByVal request As ConsultarNfseServicoTomadoRequest) As ConsultarNfseServicoTomadoResponse1
        
        ''' <summary>
        ''' Async twin of ConsultarNfseServicoTomado. Awaiting it surfaces the same faults the
        ''' blocking call would throw.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse")>  _
        Function ConsultarNfseServicoTomadoAsync(ByVal request As ConsultarNfseServicoTomadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoTomadoResponse1)
        
        ''' <summary>
        ''' Blocking form of ConsultarNfsePorFaixa. The reply is matched under its own ReplyAction
        ''' and deserialized into ConsultarNfsePorFaixaResponse1. The plain
        ''' ConsultarNfsePorFaixaResponse type is also in the known-type list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function ConsultarNfsePorFaixa(ByVal request As ConsultarNfsePorFaixaRequest) As ConsultarNfsePorFaixaResponse1
        
        ''' <summary>
        ''' Async twin of ConsultarNfsePorFaixa. It takes the same request type and completes with
        ''' the same response type as the blocking form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse")>  _
        Function ConsultarNfsePorFaixaAsync(ByVal request As ConsultarNfsePorFaixaRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorFaixaResponse1)
        
        ''' <summary>
        ''' Blocking form of ConsultarNfsePorRps. Like every blocking method here, it uses
        ''' XmlSerializer with SupportFaults, so fault details declared for this operation are read
        ''' with the same serializer as normal replies.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function ConsultarNfsePorRps(ByVal request As ConsultarNfsePorRpsRequest) As ConsultarNfsePorRpsResponse1
        
        ''' <summary>
        ''' Async twin of ConsultarNfsePorRps. It is paired with the blocking method through the
        ''' shared name stem and Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse")>  _
        Function ConsultarNfsePorRpsAsync(ByVal request As ConsultarNfsePorRpsRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorRpsResponse1)
        
        ''' <summary>
        ''' Blocking form of RecepcionarLoteRps. Its Action and ReplyAction differ from those of
        ''' RecepcionarLoteRpsSincrono, so the two are separate remote operations even though their
        ''' request and response names share a stem.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function RecepcionarLoteRps(ByVal request As RecepcionarLoteRpsRequest) As RecepcionarLoteRpsResponse1
        
        ''' <summary>
        ''' Async twin of RecepcionarLoteRps. It sends under the RecepcionarLoteRps Action, not the
        ''' Sincrono one.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse")>  _
        Function RecepcionarLoteRpsAsync(ByVal request As RecepcionarLoteRpsRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsResponse1)
        
        ''' <summary>
        ''' Blocking form of RecepcionarLoteRpsSincrono. "Sincrono" is part of the remote
        ''' operation's name and Action, and has nothing to do with whether the .NET call blocks.
        ''' The blocking or Task-based choice is made only by picking this method or its Async twin.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse))>  _
        Function RecepcionarLoteRpsSincrono(ByVal request As RecepcionarLoteRpsSincronoRequest) As RecepcionarLoteRpsSincronoResponse1
        
        ''' <summary>
        ''' Async twin of RecepcionarLoteRpsSincrono. The method name ends in SincronoAsync, and WCF
        ''' pairs it with the method above by stripping only the Async suffix.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse")>  _
        Function RecepcionarLoteRpsSincronoAsync(ByVal request As RecepcionarLoteRpsSincronoRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsSincronoResponse1)
    End Interface
    
End Namespace
