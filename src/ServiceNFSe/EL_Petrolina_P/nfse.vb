Option Strict On
Option Explicit On

Imports System
Imports System.ServiceModel


Namespace EL_Petrolina_P

    ''' <summary>
    ''' Contract of the city's ABRASF service. ConfigurationName is the contract attribute of the
    ''' client endpoint in the application configuration.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://nfse.abrasf.org.br", ConfigurationName:="EL_Petrolina_P.nfse")>  _
    Public Interface nfse

        ''' <summary>
        ''' Blocking call that returns only when the reply or a fault arrives. XmlSerializerFormat
        ''' makes WCF use XmlSerializer instead of DataContractSerializer for the request and reply.
        ''' Because SupportFaults is true, SOAP fault details are also read with XmlSerializer. The
        ''' ten ServiceKnownType entries register every ...Response type of this contract, and each
        ''' synchronous operation below repeats that same list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function CancelarNfse(ByVal request As CancelarNfseRequest) As CancelarNfseResponse1

        ''' <summary>
        ''' Task-based twin of CancelarNfse. WCF pairs a method named XAsync that returns Task(Of T)
        ''' with the synchronous X, so both must stay in the same operation with identical Action
        ''' and ReplyAction strings. A change to either string has to be made on both methods.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse")>  _
        Function CancelarNfseAsync(ByVal request As CancelarNfseRequest) As System.Threading.Tasks.Task(Of CancelarNfseResponse1)

        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function ConsultarLoteRps(ByVal request As ConsultarLoteRpsRequest) As ConsultarLoteRpsResponse1

        ''' <summary>
        ''' Returns a Task that completes with ConsultarLoteRpsResponse1. A SOAP fault or a
        ''' transport error does not come back as a value; it faults the task and is raised as an
        ''' exception where the task is awaited or its Result is read.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse")>  _
        Function ConsultarLoteRpsAsync(ByVal request As ConsultarLoteRpsRequest) As System.Threading.Tasks.Task(Of ConsultarLoteRpsResponse1)

        ''' <summary>
        ''' The declared return type is SubstituirNfseResponse1, while the known-type list names
        ''' SubstituirNfseResponse and its siblings. Both kinds of type are referenced here, so
        ''' renaming or deleting either breaks this contract. If a known type is removed,
        ''' XmlSerializer stops recognizing that type in this operation's messages.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function SubstituirNfse(ByVal request As SubstituirNfseRequest) As SubstituirNfseResponse1

        ''' <summary>
        ''' Async form of SubstituirNfse. It takes the same SubstituirNfseRequest and maps to the
        ''' same SOAP action pair, so either method can be called against one endpoint without any
        ''' change to configuration.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse")>  _
        Function SubstituirNfseAsync(ByVal request As SubstituirNfseRequest) As System.Threading.Tasks.Task(Of SubstituirNfseResponse1)

        ''' <summary>
        ''' This attribute block matches the other synchronous operations; only Action, ReplyAction
        ''' and the request and response types change. Each operation repeats the full
        ''' ServiceKnownType list instead of sharing it. A new response type added to the contract
        ''' therefore needs its own line in every synchronous block.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function GerarNfse(ByVal request As GerarNfseRequest) As GerarNfseResponse1

        ''' <summary>
        ''' Task-returning GerarNfse. It carries only OperationContract, with the same Action and
        ''' ReplyAction as its synchronous partner. Keep those two strings equal to the partner's,
        ''' or WCF will no longer treat the pair as one operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse")>  _
        Function GerarNfseAsync(ByVal request As GerarNfseRequest) As System.Threading.Tasks.Task(Of GerarNfseResponse1)

        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function ConsultarNfseServicoPrestado(ByVal request As ConsultarNfseServicoPrestadoRequest) As ConsultarNfseServicoPrestadoResponse1

        ''' <summary>
        ''' Awaitable form of ConsultarNfseServicoPrestado. The caller's thread is not held while
        ''' the request is in flight; the result arrives as ConsultarNfseServicoPrestadoResponse1
        ''' when the task completes.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse")>  _
        Function ConsultarNfseServicoPrestadoAsync(ByVal request As ConsultarNfseServicoPrestadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoPrestadoResponse1)

        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function ConsultarNfseServicoTomado(ByVal request As ConsultarNfseServicoTomadoRequest) As ConsultarNfseServicoTomadoResponse1

        ''' <summary>
        ''' Async partner of ConsultarNfseServicoTomado. Calls made through this method and through
        ''' the blocking one use the same channel and endpoint, chosen by the ConfigurationName on
        ''' the interface.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse")>  _
        Function ConsultarNfseServicoTomadoAsync(ByVal request As ConsultarNfseServicoTomadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoTomadoResponse1)

        ''' <summary>
        ''' The known-type list includes ConsultarNfsePorFaixaResponse alongside the nine other
        ''' response types, not only the one that belongs to this operation. Removing the unrelated
        ''' entries from this block alone would make it differ from its siblings.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function ConsultarNfsePorFaixa(ByVal request As ConsultarNfsePorFaixaRequest) As ConsultarNfsePorFaixaResponse1

        ''' <summary>
        ''' Task-based ConsultarNfsePorFaixa. Its action strings repeat the synchronous ones
        ''' exactly, including the missing nfse segment on the request Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse")>  _
        Function ConsultarNfsePorFaixaAsync(ByVal request As ConsultarNfsePorFaixaRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorFaixaResponse1)

        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function ConsultarNfsePorRps(ByVal request As ConsultarNfsePorRpsRequest) As ConsultarNfsePorRpsResponse1

        ''' <summary>
        ''' Async partner of ConsultarNfsePorRps. Because it returns Task(Of
        ''' ConsultarNfsePorRpsResponse1), any SOAP fault surfaces as an exception only when the
        ''' task is observed, not when this method is invoked.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse")>  _
        Function ConsultarNfsePorRpsAsync(ByVal request As ConsultarNfsePorRpsRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorRpsResponse1)

        ''' <summary>
        ''' Operation for RecepcionarLoteRpsRequest. Like the others, it is declared with
        ''' XmlSerializerFormat and SupportFaults, so request, reply and fault detail all pass
        ''' through XmlSerializer. That makes XmlElement and XmlType attributes on those types, not
        ''' DataContract attributes, control the wire shape.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function RecepcionarLoteRps(ByVal request As RecepcionarLoteRpsRequest) As RecepcionarLoteRpsResponse1

        ''' <summary>
        ''' Task-returning RecepcionarLoteRps, bound to the same RecepcionarLoteRps Action and
        ''' RecepcionarLoteRpsResponse ReplyAction as the blocking method.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse")>  _
        Function RecepcionarLoteRpsAsync(ByVal request As RecepcionarLoteRpsRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsResponse1)

        ''' <summary>
        ''' A separate operation from RecepcionarLoteRps, with a distinct Action, ReplyAction,
        ''' request type and response type. Calls to one never dispatch to the other, even though
        ''' their known-type lists are identical.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorFaixaResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(RecepcionarLoteRpsSincronoResponse))>  _
        Function RecepcionarLoteRpsSincrono(ByVal request As RecepcionarLoteRpsSincronoRequest) As RecepcionarLoteRpsSincronoResponse1

        ''' <summary>
        ''' Async partner of RecepcionarLoteRpsSincrono and the last pair in the contract. Any
        ''' operation added after it needs both a synchronous method, with the serializer and
        ''' known-type attributes, and a Task method with matching action strings.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse")>  _
        Function RecepcionarLoteRpsSincronoAsync(ByVal request As RecepcionarLoteRpsSincronoRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsSincronoResponse1)

    End Interface
End Namespace
