Option Strict Off
Option Explicit On


Namespace EL_ISSONLINE_Castelo
    
    ''' <summary>
    ''' Completion delegates for this city's event-based asynchronous calls. The set matches the
    ''' Aracruz namespace name for name, plus fecharConexao. The types are still separate, so a
    ''' handler written for one city's delegate does not bind to the other's.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub CancelarNfseEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' Its args type is separate from CancelarNfseEnvio's above, so a handler typed for the plain
    ''' cancel completion does not fit this signature. Wire each cancel call to its own handler.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub CancelarNfseMotivoEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseMotivoEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' The e type is written unqualified, so it resolves to the ConsultarCnaeCompletedEventArgs
    ''' declared in this namespace, not to a same-named type in another city's namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarCnaeCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCnaeCompletedEventArgs)
    
    ''' <summary>
    ''' A handler can match this signature exactly. It can also omit both parameters, since VB
    ''' relaxed delegate conversion lets AddressOf bind a parameterless Sub.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarLoteRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' sender arrives typed as Object. A handler needs a cast, or late binding under Option Strict
    ''' Off, to reach the calling object's members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' This completion has a different args type from ConsultarNfseEnvio's just above, so one
    ''' handler typed for either cannot serve both.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarNfseRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseRpsEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' Kept apart from ConsultarLoteRpsEnvio's delegate, because each carries its own args type
    ''' even though their names share the LoteRps stem.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarSituacaoLoteRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarSituacaoLoteRpsEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' The handler receives ConsultarUltimaRpsCompletedEventArgs, resolved within this namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarUltimaRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarUltimaRpsCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape as ConsultarUltimaRps above, but the two are distinct delegate types with
    ''' distinct args types.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ConsultarUltimoLoteCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarUltimoLoteCompletedEventArgs)
    
    ''' <summary>
    ''' The handler takes EnviarLoteRpsEnvioCompletedEventArgs as e; sender is untyped like every
    ''' other delegate in this set.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub EnviarLoteRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As EnviarLoteRpsEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' The name keeps the 116 inside it as it stands. Its args type is separate from the two
    ''' ListarServicosMunicipais variants below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ListarServicos116MunicipalCompletedEventHandler(ByVal sender As Object, ByVal e As ListarServicos116MunicipalCompletedEventArgs)
    
    ''' <summary>
    ''' It differs from the Prestador variant on the next delegate only in its args type, which is
    ''' enough to keep their handlers apart.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ListarServicosMunicipaisCompletedEventHandler(ByVal sender As Object, ByVal e As ListarServicosMunicipaisCompletedEventArgs)
    
    ''' <summary>
    ''' Its args type is ListarServicosMunicipaisPrestadorCompletedEventArgs, so it is not
    ''' interchangeable with the ListarServicosMunicipais handler above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ListarServicosMunicipaisPrestadorCompletedEventHandler(ByVal sender As Object, ByVal e As ListarServicosMunicipaisPrestadorCompletedEventArgs)
    
    ''' <summary>
    ''' The handler takes ValidarLoteRpsCompletedEventArgs as e.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub ValidarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ValidarLoteRpsCompletedEventArgs)
    
    ''' <summary>
    ''' VB identifiers are not case-sensitive, so the lowercase first letter changes nothing. A
    ''' reference spelled AutenticarContribuinteCompletedEventHandler still binds to this delegate.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub autenticarContribuinteCompletedEventHandler(ByVal sender As Object, ByVal e As autenticarContribuinteCompletedEventArgs)
    
    ''' <summary>
    ''' fecharConexao returns no data. Like finalizarSessao below, its handler sees only Error,
    ''' Cancelled and UserState, so a failure shows up only in Error.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub fecharConexaoCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' No result type. Check Error and Cancelled on the base AsyncCompletedEventArgs before
    ''' assuming the session ended.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub finalizarSessaoCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Unlike the fecharConexao and finalizarSessao delegates just above, this one carries its own
    ''' typed args rather than the base AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub requisitarAidfCompletedEventHandler(ByVal sender As Object, ByVal e As requisitarAidfCompletedEventArgs)
    
    ''' <summary>
    ''' It pairs by name with requisitarAidf above, but each has its own args type, so their
    ''' handlers are not interchangeable.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub validarAidfCompletedEventHandler(ByVal sender As Object, ByVal e As validarAidfCompletedEventArgs)
    
    ''' <summary>
    ''' The handler takes verificarContribuinteCompletedEventArgs as e.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub verificarContribuinteCompletedEventHandler(ByVal sender As Object, ByVal e As verificarContribuinteCompletedEventArgs)
    
    ''' <summary>
    ''' This is the last delegate in the set. Its args type resolves within EL_ISSONLINE_Castelo
    ''' like all the others here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
    Public Delegate Sub verificarEmpresaCompletedEventHandler(ByVal sender As Object, ByVal e As verificarEmpresaCompletedEventArgs)
    
End Namespace
