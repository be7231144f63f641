' Declares the client-side WCF service contract for an NFS-e web service: a single interface whose
' ten operations each appear twice, as a blocking member and a Task-returning member that carry
' identical Action and ReplyAction strings. WCF pairs the two members of each pair into one
' operation, so a caller may use either form. Each member sends one request object and yields the
' matching *Response1 object. The interface holds no state and needs no order of calls. Every
' blocking member switches the operation to XmlSerializer and declares the same ten response types
' as known types, so the serializer is told about all of them on every operation.
Option Strict Off
Option Explicit On

Imports System
Imports System.CodeDom.Compiler
Imports System.ServiceModel
Imports System.Threading.Tasks
Imports System.Web.Services
Imports System.Xml.Serialization

Namespace EL_CachoeiroItapemirim_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://nfse.abrasf.org.br", ConfigurationName:="EL_CachoeiroItapemirim_P.nfse")>  _
    Public Interface nfse
        
        ''' <summary>
        ''' Action is the SOAP action sent with the request, and ReplyAction names the reply. The
        ''' reply action has an extra nfse path segment that the request action lacks, so neither
        ''' string can be built from the other. XmlSerializerFormat with SupportFaults makes
        ''' XmlSerializer handle the message body and SOAP fault details. The ServiceKnownType block
        ''' lists the *Response types, not the CancelarNfseResponse1 returned here, and the block is
        ''' identical on all ten blocking members.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Task-returning twin of CancelarNfse. Because the Action is identical, WCF treats it as
        ''' the same operation rather than a second one. Exceptions from the call surface only when
        ''' the Task is awaited or its Result is read.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse")>  _
        Function CancelarNfseAsync(ByVal request As CancelarNfseRequest) As System.Threading.Tasks.Task(Of CancelarNfseResponse1)
        
        ''' <summary>
        ''' The request goes out under the action ending in ConsultarNfseServicoPrestado, while the
        ''' reply is named under the /nfse/ path. Action strings are compared as exact text, so even
        ''' a change in letter case yields a different action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Async twin of ConsultarNfseServicoPrestado. It carries only the OperationContract pair,
        ''' and WCF joins it to the blocking member through the matching Action, so both forms reach
        ''' the same remote operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse")>  _
        Function ConsultarNfseServicoPrestadoAsync(ByVal request As ConsultarNfseServicoPrestadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoPrestadoResponse1)
        
        ''' <summary>
        ''' With XmlSerializer in effect, the XML body written for ConsultarNfseServicoTomadoRequest
        ''' is built from that class's public fields and properties and any Xml* attributes on them.
        ''' Renaming a member of that class can therefore change what goes on the wire.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Task form of ConsultarNfseServicoTomado. It takes the same request instance as the
        ''' blocking member and resolves to ConsultarNfseServicoTomadoResponse1.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse")>  _
        Function ConsultarNfseServicoTomadoAsync(ByVal request As ConsultarNfseServicoTomadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoTomadoResponse1)
        
        ''' <summary>
        ''' ConsultarNfsePorFaixa uses the same attribute set as the operations above. The order of
        ''' the ServiceKnownType entries has no effect; the serializer only needs each type to be
        ''' present.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Async member for ConsultarNfsePorFaixa. Its Task(Of ConsultarNfsePorFaixaResponse1)
        ''' yields the same kind of object that the blocking call returns.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse")>  _
        Function ConsultarNfsePorFaixaAsync(ByVal request As ConsultarNfsePorFaixaRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorFaixaResponse1)
        
        ''' <summary>
        ''' The known-type block is repeated on ConsultarNfsePorRps because a ServiceKnownType
        ''' attribute placed on a method covers only that method's operation. One operation does not
        ''' inherit another operation's list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Task-returning pair of ConsultarNfsePorRps. A caller can choose either form on each call
        ''' without any extra setup.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse")>  _
        Function ConsultarNfsePorRpsAsync(ByVal request As ConsultarNfsePorRpsRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorRpsResponse1)
        
        ''' <summary>
        ''' RecepcionarLoteRps and RecepcionarLoteRpsSincrono further down are separate operations,
        ''' each with its own action, request type and response type. Their message types are not
        ''' interchangeable.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Async form of RecepcionarLoteRps. It lets a caller send a batch and continue other work
        ''' until the reply arrives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse")>  _
        Function RecepcionarLoteRpsAsync(ByVal request As RecepcionarLoteRpsRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsResponse1)
        
        ''' <summary>
        ''' GerarNfse has its own request type and its own GerarNfseResponse1 reply. Its
        ''' GerarNfseResponse appears among the ten shared known types, as every operation's
        ''' response type does.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Task-returning counterpart of GerarNfse. It has no CancellationToken parameter, so a
        ''' stalled call ends only through the binding's send or receive timeout.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse")>  _
        Function GerarNfseAsync(ByVal request As GerarNfseRequest) As System.Threading.Tasks.Task(Of GerarNfseResponse1)
        
        ''' <summary>
        ''' SubstituirNfse comes first in the known-type list only by position. Apart from its
        ''' Action and its message types, it is set up exactly like CancelarNfse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Async form of SubstituirNfse. As with every pair here, the pairing rests on the shared
        ''' Action string, so changing the Action on only one member of the pair breaks the pairing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse")>  _
        Function SubstituirNfseAsync(ByVal request As SubstituirNfseRequest) As System.Threading.Tasks.Task(Of SubstituirNfseResponse1)
        
        ''' <summary>
        ''' RecepcionarLoteRpsSincrono has an action string ending in Sincrono. Its reply type is
        ''' RecepcionarLoteRpsSincronoResponse1, which is distinct from the
        ''' RecepcionarLoteRpsResponse1 returned by RecepcionarLoteRps.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Task form of RecepcionarLoteRpsSincrono. The Task completes once the reply message for
        ''' this call has been received and deserialized.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse")>  _
        Function RecepcionarLoteRpsSincronoAsync(ByVal request As RecepcionarLoteRpsSincronoRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsSincronoResponse1)
        
        ''' <summary>
        ''' ConsultarLoteRps is the last blocking member. Like the others, it returns a *Response1
        ''' type, while its entry in the known-type list is ConsultarLoteRpsResponse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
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
        ''' Task form of ConsultarLoteRps. It closes a contract of twenty members: ten blocking and
        ''' ten Task-returning, one pair per action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse")>  _
        Function ConsultarLoteRpsAsync(ByVal request As ConsultarLoteRpsRequest) As System.Threading.Tasks.Task(Of ConsultarLoteRpsResponse1)
    End Interface
End Namespace
