' Declares the callback signatures for SOAP operation completion, one delegate per operation,
' grouped into a separate namespace for each service endpoint. Each delegate receives the raising
' object as Object and an argument object specific to its operation, so a handler attached through
' it sees the result of one kind of call only. The same delegate name appears in several
' namespaces. Each occurrence is a distinct type, because both its name and its argument type
' resolve inside its own namespace. Nothing here holds state or requires a call order; the
' declarations only fix the shape every handler must match.
Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GEFISCO_Camboriu_P
    
    ''' <summary>
    ''' The System.CodeDom.Compiler attribute only attaches metadata naming a tool and a version
    ''' string. It has no effect on how the delegate binds or is invoked, and code analysis tools
    ''' commonly use it to skip the declaration, so warnings are not reported for it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub CancelarNotaCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNotaCompletedEventArgs)
End Namespace

Namespace GEFISCO_Camboriu_P
    
    ''' <summary>
    ''' Visual Basic merges namespace blocks that share a name, such as the repeated
    ''' GEFISCO_Camboriu_P blocks, into one namespace. Splitting declarations across blocks or
    ''' joining them into one block does not change their identity or their visibility.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultaNotaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultaNotaCompletedEventArgs)
End Namespace

Namespace GEFISCO_Camboriu_P
    
    ''' <summary>
    ''' The sender parameter is typed Object, so a handler that needs the raising instance must cast
    ''' it. DirectCast throws InvalidCastException on a mismatch, while TryCast returns Nothing,
    ''' which the handler must then check before use.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultaNotaporRPSCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultaNotaporRPSCompletedEventArgs)
End Namespace

Namespace GEFISCO_Camboriu_P
    
    ''' <summary>
    ''' Visual Basic relaxed delegate conversion lets AddHandler accept a Sub with no parameters for
    ''' this delegate, which suits a handler that ignores both sender and e. A handler that declares
    ''' parameters must still have types compatible with Object and the operation's argument type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub LeRPSeGravaNotaCompletedEventHandler(ByVal sender As Object, ByVal e As LeRPSeGravaNotaCompletedEventArgs)
End Namespace

Namespace GEFISCO_Camboriu_P
    
    ''' <summary>
    ''' Delegates are multicast. When several handlers are combined, they run in the order they were
    ''' attached, and an exception thrown by one handler stops the later ones from running on that
    ''' invocation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ListarNotasCompletedEventHandler(ByVal sender As Object, ByVal e As ListarNotasCompletedEventArgs)
End Namespace

Namespace GOIANIA
    
    ''' <summary>
    ''' This is the only delegate the file places in GOIANIA. Its argument type name is looked up
    ''' first in GOIANIA, so moving the delegate to another namespace would bind it to whatever type
    ''' of that name exists there, or fail to compile.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarNfseRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    ''' <summary>
    ''' The Guaxupe_P group declares handlers for cancelling, several query forms, generating, lot
    ''' submission in two forms and substitution. Renaming any of these delegates breaks every
    ''' declaration or AddHandler call that names it, because these types are matched by name, not
    ''' by shape.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub CancelarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    ''' <summary>
    ''' Two delegate types with identical signatures are still not interchangeable. A
    ''' ConsultarLoteRpsCompletedEventHandler instance cannot be assigned to a variable of another
    ''' delegate type without wrapping it, for example New OtherType(AddressOf handler.Invoke).
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    ''' <summary>
    ''' Parameters are ByVal, but the argument object is a reference type. A handler can therefore
    ''' change that object's members, and the change is visible to later handlers in the invocation
    ''' list, yet reassigning e inside one handler affects only that handler's local copy.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfsePorRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    ''' <summary>
    ''' Declaring a delegate type does not specify a thread. A handler runs on whatever thread
    ''' invokes it, so a handler that touches UI elements or shared data must do its own marshalling
    ''' or locking.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GerarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As GerarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub RecepcionarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    ''' <summary>
    ''' RecepcionarLoteRpsSincrono has its own delegate and argument type, separate from
    ''' RecepcionarLoteRps just above it. Code that listens for both operations needs two handlers,
    ''' or one parameterless handler attached through relaxed conversion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Guaxupe_P
    
    ''' <summary>
    ''' Detaching with RemoveHandler succeeds only when the same target object and method are given
    ''' as in AddHandler. A lambda written out again at the removal site is a new delegate, so the
    ''' original must be stored in a variable if it is to be removed later.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub SubstituirNfseCompletedEventHandler(ByVal sender As Object, ByVal e As SubstituirNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_LagoaSanta_H
    
    ''' <summary>
    ''' The LagoaSanta_H group declares delegates for only four operations: range query, two service
    ''' queries and synchronous lot submission. Code written against the larger groups cannot reuse
    ''' names such as CancelarNfseCompletedEventHandler here, because no such type exists in this
    ''' namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_LagoaSanta_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_LagoaSanta_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_LagoaSanta_H
    
    ''' <summary>
    ''' Attaching a handler makes the delegate hold a reference to the handler's target object. For
    ''' as long as the event source keeps that delegate, the target cannot be collected, so
    ''' long-lived sources should have their handlers removed when listeners are disposed.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_LagoaSanta_P
    
    ''' <summary>
    ''' LagoaSanta_P repeats the four delegate names of LagoaSanta_H, but each is bound to the P
    ''' namespace's own argument types. A handler typed for
    ''' LagoaSanta_H.ConsultarNfsePorFaixaCompletedEventArgs therefore does not match this delegate
    ''' unless the two argument types are related.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_LagoaSanta_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_LagoaSanta_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_LagoaSanta_P
    
    ''' <summary>
    ''' Any of these delegates can be invoked directly with Invoke, or through the Visual Basic
    ''' delegate call syntax. A delegate variable that is Nothing throws NullReferenceException when
    ''' called that way, whereas RaiseEvent on a declared event does nothing when no handler is
    ''' attached.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    ''' <summary>
    ''' The Lavras_H group has the same delegate set as Guaxupe_P. For instance,
    ''' Lavras_H.CancelarNfseCompletedEventHandler takes Lavras_H.CancelarNfseCompletedEventArgs, so
    ''' a method written for Guaxupe_P's version is not accepted here unless its parameter types
    ''' fit.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub CancelarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfsePorRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    ''' <summary>
    ''' GetInvocationList on a combined instance returns the individual handlers in attachment
    ''' order. Calling each one inside its own Try block is how a caller keeps one failing handler
    ''' from stopping the others.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub GerarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As GerarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub RecepcionarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_H
    
    ''' <summary>
    ''' Every delegate in this file is Public, so any referencing assembly can declare events or
    ''' variables of these types. Changing a delegate's accessibility or signature therefore affects
    ''' compiled consumers outside this project as well.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub SubstituirNfseCompletedEventHandler(ByVal sender As Object, ByVal e As SubstituirNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    ''' <summary>
    ''' Lavras_P mirrors Lavras_H delegate for delegate, each bound to Lavras_P argument types. Code
    ''' that selects one of the two namespaces at run time must build its handlers against the types
    ''' of the namespace actually chosen.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub CancelarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfsePorRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub GerarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As GerarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub RecepcionarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Lavras_P
    
    ''' <summary>
    ''' Delegate equality compares target and method. Two separately created delegates that point to
    ''' the same instance method compare equal, which is why RemoveHandler works with a fresh
    ''' AddressOf on the same object and method.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub SubstituirNfseCompletedEventHandler(ByVal sender As Object, ByVal e As SubstituirNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    ''' <summary>
    ''' The OuroPreto_H group declares the full set of operation delegates. A lambda attached here
    ''' captures its outer variables by reference, so if the handler reads a loop variable it sees
    ''' that variable's value at invocation time, not at attachment time.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub CancelarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfsePorRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    ''' <summary>
    ''' GerarNfse has its own completion delegate in each group that declares it. A handler meant
    ''' for all of those groups has to be attached through each namespace's own delegate type, or be
    ''' parameterless.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GerarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As GerarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub RecepcionarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub SubstituirNfseCompletedEventHandler(ByVal sender As Object, ByVal e As SubstituirNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    ''' <summary>
    ''' OuroPreto_P pairs with OuroPreto_H name for name. Importing both namespaces into one file
    ''' makes unqualified names such as CancelarNfseCompletedEventHandler ambiguous, so such code
    ''' must qualify them or use import aliases.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub CancelarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfsePorRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GerarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As GerarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub RecepcionarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_OuroPreto_P
    
    ''' <summary>
    ''' Combining a handler with a delegate of a different type through Delegate.Combine throws
    ''' ArgumentException at run time. Only instances of this exact SubstituirNfse type in this
    ''' namespace can be combined with it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub SubstituirNfseCompletedEventHandler(ByVal sender As Object, ByVal e As SubstituirNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    ''' <summary>
    ''' The Paracatu_H group repeats the full operation set. If a handler throws, the exception
    ''' propagates to whatever code invoked the delegate, so the surrounding call site, not the
    ''' delegate, decides whether the failure is caught.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub CancelarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfsePorRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    ''' <summary>
    ''' Because e is a reference type, a handler that must not see later changes should copy the
    ''' values it needs before returning. Another handler later in the list may change the shared
    ''' argument object.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub GerarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As GerarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub RecepcionarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub SubstituirNfseCompletedEventHandler(ByVal sender As Object, ByVal e As SubstituirNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    ''' <summary>
    ''' Paracatu_P mirrors Paracatu_H. Handlers kept in a dictionary keyed by operation name must
    ''' include the namespace in the key, since the same operation name maps to a different delegate
    ''' type in each namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub CancelarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfsePorRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub GerarNfseCompletedEventHandler(ByVal sender As Object, ByVal e As GerarNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub RecepcionarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_Paracatu_P
    
    ''' <summary>
    ''' Attaching the same handler twice adds it twice, so it runs twice per invocation. A single
    ''' RemoveHandler removes only the last matching occurrence.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub SubstituirNfseCompletedEventHandler(ByVal sender As Object, ByVal e As SubstituirNfseCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_PedroLeopoldo_H
    
    ''' <summary>
    ''' The PedroLeopoldo_H group has the same reduced set as LagoaSanta_H: range query, two service
    ''' queries and synchronous lot submission. Cancellation, lot status and generation have no
    ''' completion delegate here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_PedroLeopoldo_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_PedroLeopoldo_H
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_PedroLeopoldo_H
    
    ''' <summary>
    ''' The synchronous lot submission delegate in this group has the same shape as the others,
    ''' sender as Object plus its own argument type. Only the argument type's namespace separates it
    ''' from the same-named delegates elsewhere in this file.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_PedroLeopoldo_P
    
    ''' <summary>
    ''' PedroLeopoldo_P repeats the four PedroLeopoldo_H names with P namespace argument types.
    ''' Pointing code at the other namespace of the pair therefore requires changing both the
    ''' delegate references and the argument type references.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfsePorFaixaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfsePorFaixaCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_PedroLeopoldo_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfseServicoPrestadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoPrestadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_PedroLeopoldo_P
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ConsultarNfseServicoTomadoCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseServicoTomadoCompletedEventArgs)
End Namespace

Namespace GOVDIGITAL_PedroLeopoldo_P
    
    ''' <summary>
    ''' This is the last declaration in the file. Adding an operation to any group means declaring a
    ''' delegate named for that operation in that group's namespace, whose second parameter is the
    ''' matching argument type from the same namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub RecepcionarLoteRpsSincronoCompletedEventHandler(ByVal sender As Object, ByVal e As RecepcionarLoteRpsSincronoCompletedEventArgs)
End Namespace
