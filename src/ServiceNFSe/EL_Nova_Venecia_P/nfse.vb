' Defines the WCF service contract through which the program calls a remote service: ten
' request-reply operations, each declared as a blocking method and as a Task-returning method with
' the same Action. Every method takes one request object and returns one response object. WCF
' dispatches by the Action string in the attribute, so those strings, rather than the method
' names, must match what the remote side expects. Serializer and known-type settings sit on the
' blocking methods only. No implementation is written here; a WCF channel or client proxy built
' from this interface performs the calls.
Namespace EL_Nova_Venecia_P

    ''' <summary>
    ''' ConfigurationName is the name an endpoint's contract setting in the application
    ''' configuration must use for WCF to attach that endpoint to this interface. Renaming the
    ''' interface does not change it, while editing this string breaks the match with existing
    ''' configuration. Every Action and ReplyAction string below starts with the same value given
    ''' here as Namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://nfse.abrasf.org.br", ConfigurationName:="EL_Nova_Venecia_P.nfse")>  _
    Public Interface nfse

        ''' <summary>
        ''' XmlSerializerFormat switches this operation from the default DataContractSerializer to
        ''' XmlSerializer, and SupportFaults:=True makes fault details go through XmlSerializer as
        ''' well. The ServiceKnownType list adds ten Response classes, qualified with
        ''' ServiceNFSe.EL_Nova_Venecia_P, to the types the serializer accepts. The method itself
        ''' returns CancelarNfseResponse1, which is a different type from the CancelarNfseResponse
        ''' named in that list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function CancelarNfse(ByVal request As CancelarNfseRequest) As CancelarNfseResponse1

        ''' <summary>
        ''' WCF matches this Task-returning method to CancelarNfse by operation name and treats the
        ''' pair as one operation. Contract loading throws InvalidOperationException if their Action
        ''' or ReplyAction values differ, so any change to one string has to be made on both
        ''' methods.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/CancelarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/CancelarNfseResponse")>
        Function CancelarNfseAsync(ByVal request As CancelarNfseRequest) As System.Threading.Tasks.Task(Of CancelarNfseResponse1)

        ''' <summary>
        ''' Request and reply actions follow different patterns: the request action is the namespace
        ''' followed by the operation name, while the reply action inserts the contract name and
        ''' appends Response. For this operation, the request ends in ConsultarLoteRps and the reply
        ''' in nfse/ConsultarLoteRpsResponse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function ConsultarLoteRps(ByVal request As ConsultarLoteRpsRequest) As ConsultarLoteRpsResponse1

        ''' <summary>
        ''' The returned task completes with the reply, or faults if the exchange fails, so callers
        ''' observe errors by awaiting it; reading Result instead blocks the calling thread until
        ''' the reply arrives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarLoteRpsResponse")>
        Function ConsultarLoteRpsAsync(ByVal request As ConsultarLoteRpsRequest) As System.Threading.Tasks.Task(Of ConsultarLoteRpsResponse1)

        ''' <summary>
        ''' ConsultarNfseServicoPrestado and ConsultarNfseServicoTomado carry the same serializer
        ''' and known-type settings and differ only in their Action strings and message types, so a
        ''' request prepared for one cannot be passed to the other.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function ConsultarNfseServicoPrestado(ByVal request As ConsultarNfseServicoPrestadoRequest) As ConsultarNfseServicoPrestadoResponse1

        ''' <summary>
        ''' The blocking and Task forms send the same message to the same Action; call only one of
        ''' them per request, since calling both submits the request twice.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoPrestado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoPrestadoResponse")>
        Function ConsultarNfseServicoPrestadoAsync(ByVal request As ConsultarNfseServicoPrestadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoPrestadoResponse1)

        ''' <summary>
        ''' Its own ConsultarNfseServicoTomadoResponse is one of the ten known types, exactly as on
        ''' every other synchronous operation; the list is the same set everywhere in this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function ConsultarNfseServicoTomado(ByVal request As ConsultarNfseServicoTomadoRequest) As ConsultarNfseServicoTomadoResponse1

        ''' <summary>
        ''' Takes the same request type as ConsultarNfseServicoTomado and returns the same response
        ''' type wrapped in a Task, keeping the merged pair consistent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfseServicoTomado", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfseServicoTomadoResponse")>
        Function ConsultarNfseServicoTomadoAsync(ByVal request As ConsultarNfseServicoTomadoRequest) As System.Threading.Tasks.Task(Of ConsultarNfseServicoTomadoResponse1)

        ''' <summary>
        ''' The order of the ServiceKnownType entries has no effect; the serializer treats them as a
        ''' set of additional types it may meet while reading or writing messages.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function ConsultarNfsePorFaixa(ByVal request As ConsultarNfsePorFaixaRequest) As ConsultarNfsePorFaixaResponse1

        ''' <summary>
        ''' Task-based twin of ConsultarNfsePorFaixa; it shares that operation's Action and reply
        ''' action and is dispatched as the same operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorFaixa", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorFaixaResponse")>
        Function ConsultarNfsePorFaixaAsync(ByVal request As ConsultarNfsePorFaixaRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorFaixaResponse1)

        ''' <summary>
        ''' Interface members in Visual Basic are implicitly public and have no body, so any class
        ''' implementing nfse must provide all twenty methods, each Async twin included.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function ConsultarNfsePorRps(ByVal request As ConsultarNfsePorRpsRequest) As ConsultarNfsePorRpsResponse1

        ''' <summary>
        ''' Same Action as ConsultarNfsePorRps; awaiting the task yields
        ''' ConsultarNfsePorRpsResponse1 once the reply arrives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/ConsultarNfsePorRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/ConsultarNfsePorRpsResponse")>
        Function ConsultarNfsePorRpsAsync(ByVal request As ConsultarNfsePorRpsRequest) As System.Threading.Tasks.Task(Of ConsultarNfsePorRpsResponse1)

        ''' <summary>
        ''' RecepcionarLoteRps and RecepcionarLoteRpsSincrono further down are separate operations
        ''' with separate Action strings. The remote service tells them apart by Action alone, and
        ''' their request and response types are not interchangeable.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function RecepcionarLoteRps(ByVal request As RecepcionarLoteRpsRequest) As RecepcionarLoteRpsResponse1

        ''' <summary>
        ''' Both forms of RecepcionarLoteRps share one Action, so switching a caller between them
        ''' changes only how it waits, not what is sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRps", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsResponse")>
        Function RecepcionarLoteRpsAsync(ByVal request As RecepcionarLoteRpsRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsResponse1)

        ''' <summary>
        ''' A SOAP fault returned by the service reaches the caller of this method as a thrown
        ''' exception, with its detail read through XmlSerializer because SupportFaults is set.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function GerarNfse(ByVal request As GerarNfseRequest) As GerarNfseResponse1

        ''' <summary>
        ''' Faults reach callers of this Task form as the task's exception, matching how GerarNfse
        ''' raises them directly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/GerarNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/GerarNfseResponse")>
        Function GerarNfseAsync(ByVal request As GerarNfseRequest) As System.Threading.Tasks.Task(Of GerarNfseResponse1)

        ''' <summary>
        ''' SubstituirNfse has its own Action and message types and shares nothing with CancelarNfse
        ''' or GerarNfse at the contract level, even though the known-type list names all three
        ''' Response classes.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function SubstituirNfse(ByVal request As SubstituirNfseRequest) As SubstituirNfseResponse1

        ''' <summary>
        ''' Awaiting this task yields SubstituirNfseResponse1 once the reply arrives, leaving the
        ''' calling thread free in the meantime.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/SubstituirNfse", ReplyAction:="http://nfse.abrasf.org.br/nfse/SubstituirNfseResponse")>
        Function SubstituirNfseAsync(ByVal request As SubstituirNfseRequest) As System.Threading.Tasks.Task(Of SubstituirNfseResponse1)

        ''' <summary>
        ''' To add an operation like this one, declare both methods with identical Action and
        ''' ReplyAction and, as on the others, put the XmlSerializerFormat and ServiceKnownType
        ''' attributes on the blocking method.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.SubstituirNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoPrestadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.CancelarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.GerarNfseResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfseServicoTomadoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarLoteRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.RecepcionarLoteRpsSincronoResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorRpsResponse)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(ServiceNFSe.EL_Nova_Venecia_P.ConsultarNfsePorFaixaResponse))>
        Function RecepcionarLoteRpsSincrono(ByVal request As RecepcionarLoteRpsSincronoRequest) As RecepcionarLoteRpsSincronoResponse1

        ''' <summary>
        ''' With twenty methods the interface still describes ten operations, since each Async
        ''' method is merged with its blocking twin.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://nfse.abrasf.org.br/RecepcionarLoteRpsSincrono", ReplyAction:="http://nfse.abrasf.org.br/nfse/RecepcionarLoteRpsSincronoResponse")>
        Function RecepcionarLoteRpsSincronoAsync(ByVal request As RecepcionarLoteRpsSincronoRequest) As System.Threading.Tasks.Task(Of RecepcionarLoteRpsSincronoResponse1)

    End Interface

End Namespace
