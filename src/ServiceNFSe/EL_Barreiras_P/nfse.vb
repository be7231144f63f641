' Declares the client-side WCF service contract for a SOAP service with ten operations, each
' offered as a blocking method and a Task-returning method. The blocking and Task forms of an
' operation share one Action and ReplyAction pair, so WCF treats them as one operation and callers
' can use either form. Each call sends one request object and gets back the matching numbered
' response object. Messages are read and written by XmlSerializer, so the XML shape comes from the
' serialization attributes on the request and response classes. Option Strict Off allows late
' binding and implicit narrowing conversions anywhere in this file.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports System.ServiceModel

Namespace EL_Barreiras_P
    
    ''' <summary>
    ''' The contract namespace is written into the SOAP messages, so it must match the service's
    ''' WSDL exactly. ConfigurationName is the string an endpoint's contract setting in the
    ''' application configuration must use. Renaming the interface does not change that key, but
    ''' editing ConfigurationName means updating the configuration too, or the channel factory will
    ''' not find the endpoint.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://nfse.abrasf.org.br", ConfigurationName:="EL_Barreiras_P.nfse")>  _
    Public Interface nfse
        
        ''' <summary>
        ''' XmlSerializerFormat selects XmlSerializer instead of DataContractSerializer for this
        ''' operation's messages. SupportFaults lets it also read and write fault details. The
        ''' ServiceKnownType list registers ten response classes with the serializer, so this
        ''' operation can map any of them, not only its own. These are the unnumbered Response
        ''' classes, while the method returns the numbered Response1 class. The same ten-entry list
        ''' is repeated on every blocking method below. A new response class has to be added to each
        ''' list to be known to all operations.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Uses the same Action and ReplyAction as CancelarNfse, which is how WCF pairs this
        ''' Task-returning method with the blocking one as a single operation. The serializer and
        ''' known-type attributes are not repeated here because the pair shares one description. If
        ''' the two strings drift apart, WCF rejects the contract when it builds the channel.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse")>  _
        Function CancelarNfseAsync(ByVal request As CancelarNfseRequest) As System.Threading.Tasks.Task(Of CancelarNfseResponse1)
        
        ''' <summary>
        ''' The ReplyAction is built from the request Action by inserting the contract segment and
        ''' appending Response. For example, Action ending in ConsultarNfseServicoTomado gives a
        ''' ReplyAction ending in nfse/ConsultarNfseServicoTomadoResponse. A reply whose action
        ''' header differs from this is not matched to the call.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Task form of ConsultarNfseServicoTomado. Awaiting it gives the same
        ''' ConsultarNfseServicoTomadoResponse1 the blocking call returns, and a fault arrives as an
        ''' exception when the task is awaited.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse")>  _
        Function ConsultarNfseServicoTomadoAsync(ByVal request As ConsultarNfseServicoTomadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoTomadoResponse1)
        
        ''' <summary>
        ''' Same serializer setup and ten known types as the other blocking operations. Only the
        ''' Action, the ReplyAction and the ConsultarNfseServicoPrestado request and response
        ''' classes differ.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Awaitable counterpart of ConsultarNfseServicoPrestado. It carries an identical Action so
        ''' both map to one operation. Changing the string on only one of the two methods breaks
        ''' that pairing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse")>  _
        Function ConsultarNfseServicoPrestadoAsync(ByVal request As ConsultarNfseServicoPrestadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoPrestadoResponse1)
        
        ''' <summary>
        ''' Sends a ConsultarLoteRpsRequest under an Action ending in ConsultarLoteRps and expects a
        ''' reply tagged nfse/ConsultarLoteRpsResponse, deserialized into ConsultarLoteRpsResponse1.
        ''' As on every blocking method, the known-type list covers all ten response classes,
        ''' including the one for this operation.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Task-returning ConsultarLoteRps. With WCF it does not block the calling thread while the
        ''' reply is awaited, but the message on the wire is the same as for the blocking form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse")>  _
        Function ConsultarLoteRpsAsync(ByVal request As ConsultarLoteRpsRequest) As System.Threading.Tasks.Task(Of ConsultarLoteRpsResponse1)
        
        ''' <summary>
        ''' Operation for ConsultarNfsePorFaixa requests. Apart from its Action and its message
        ''' classes, it is configured exactly like its neighbours, so serializer changes made
        ''' elsewhere should be mirrored here.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Async partner of ConsultarNfsePorFaixa. It shares the Action, so a proxy class
        ''' implementing this interface must provide both methods even if callers only ever use one.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse")>  _
        Function ConsultarNfsePorFaixaAsync(ByVal request As ConsultarNfsePorFaixaRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorFaixaResponse1)
        
        ''' <summary>
        ''' Handles ConsultarNfsePorRps. The Action ending in ConsultarNfsePorRps selects the
        ''' service-side operation, and the reply must carry nfse/ConsultarNfsePorRpsResponse to be
        ''' accepted as its answer.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Awaitable form of ConsultarNfsePorRps, returning ConsultarNfsePorRpsResponse1 wrapped in
        ''' a Task.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse")>  _
        Function ConsultarNfsePorRpsAsync(ByVal request As ConsultarNfsePorRpsRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorRpsResponse1)
        
        ''' <summary>
        ''' Submits a RecepcionarLoteRpsRequest. It is a distinct operation from
        ''' RecepcionarLoteRpsSincrono further down: the two differ in Action, request class and
        ''' response class, so the same lot cannot be routed to one through the other's method.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Task form of RecepcionarLoteRps, sharing its Action and ReplyAction so WCF treats them
        ''' as one operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse")>  _
        Function RecepcionarLoteRpsAsync(ByVal request As RecepcionarLoteRpsRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsResponse1)
        
        ''' <summary>
        ''' Sends a GerarNfseRequest and receives a GerarNfseResponse1. The attribute set is
        ''' unchanged from the other blocking methods, and SupportFaults still routes any fault
        ''' detail through XmlSerializer.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Async counterpart of GerarNfse. Its Action string must stay identical to the blocking
        ''' method's for WCF to merge the pair.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse")>  _
        Function GerarNfseAsync(ByVal request As GerarNfseRequest) As System.Threading.Tasks.Task(Of GerarNfseResponse1)
        
        ''' <summary>
        ''' SubstituirNfse uses its own Action and reply action. The known-type list names
        ''' SubstituirNfseResponse first, but the order of these attributes does not affect how the
        ''' types are registered.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Awaitable SubstituirNfse, returning the same SubstituirNfseResponse1 type inside a Task.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse")>  _
        Function SubstituirNfseAsync(ByVal request As SubstituirNfseRequest) As System.Threading.Tasks.Task(Of SubstituirNfseResponse1)
        
        ''' <summary>
        ''' Last of the ten blocking operations. Its Action ends in RecepcionarLoteRpsSincrono,
        ''' which keeps it separate from RecepcionarLoteRps even though the names share a prefix.
        ''' Its reply is read into RecepcionarLoteRpsSincronoResponse1.
        ''' </summary>
        <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse"),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultarNfseServicoPrestadoResponse)),  _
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
        ''' Task form of RecepcionarLoteRpsSincrono. Like every Async method here, it has only the
        ''' OperationContract attribute and relies on its blocking partner for the serializer
        ''' settings.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse")>  _
        Function RecepcionarLoteRpsSincronoAsync(ByVal request As RecepcionarLoteRpsSincronoRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsSincronoResponse1)
        
    End Interface
    
End Namespace
