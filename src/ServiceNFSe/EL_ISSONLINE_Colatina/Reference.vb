Option Strict Off
Option Explicit On


Namespace EL_ISSONLINE_Colatina
    
    ''' <summary>
    ''' Completion delegates for this city's event-based asynchronous calls. This set covers only
    ''' the batch, invoice, CNAE and service-list calls. A handler written for the session or Aidf
    ''' delegates of the other cities' namespaces has no counterpart here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub CancelarNfseEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' Every args type here resolves inside EL_ISSONLINE_Colatina. So this delegate is a different
    ''' type from the same-named one in EL_ISSONLINE_Castelo, and a handler cannot move between them
    ''' unchanged.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub CancelarNfseMotivoEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseMotivoEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' The handler receives ConsultarCnaeCompletedEventArgs from this namespace. sender is typed as
    ''' Object and needs a cast to be used.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarCnaeCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCnaeCompletedEventArgs)
    
    ''' <summary>
    ''' The args type is ConsultarLoteRpsEnvioCompletedEventArgs. A parameterless Sub can still be
    ''' attached through VB relaxed delegate conversion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarLoteRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' ConsultarNfseEnvio and ConsultarNfseRpsEnvio below are distinct calls, each with its own
    ''' event args type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarNfseEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' A handler can match this signature or drop both parameters. Dropping them loses access to
    ''' the result and to any error the args carry.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarNfseRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseRpsEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' Separate from ConsultarLoteRpsEnvio above, with its own event args type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarSituacaoLoteRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarSituacaoLoteRpsEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' The handler takes ConsultarUltimaRpsCompletedEventArgs as e.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarUltimaRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarUltimaRpsCompletedEventArgs)
    
    ''' <summary>
    ''' Same shape as the ConsultarUltimaRps delegate above, but a distinct delegate type with a
    ''' distinct args type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarUltimoLoteCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarUltimoLoteCompletedEventArgs)
    
    ''' <summary>
    ''' The handler takes EnviarLoteRpsEnvioCompletedEventArgs, resolved in this namespace rather
    ''' than in another city's.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub EnviarLoteRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As EnviarLoteRpsEnvioCompletedEventArgs)
    
    ''' <summary>
    ''' The 116 stays in the name as it stands. Its args type is separate from both
    ''' ListarServicosMunicipais variants that follow.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ListarServicos116MunicipalCompletedEventHandler(ByVal sender As Object, ByVal e As ListarServicos116MunicipalCompletedEventArgs)
    
    ''' <summary>
    ''' It differs from the Prestador variant below only in its args type, which keeps their
    ''' handlers from being swapped.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ListarServicosMunicipaisCompletedEventHandler(ByVal sender As Object, ByVal e As ListarServicosMunicipaisCompletedEventArgs)
    
    ''' <summary>
    ''' The handler takes ListarServicosMunicipaisPrestadorCompletedEventArgs as e.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ListarServicosMunicipaisPrestadorCompletedEventHandler(ByVal sender As Object, ByVal e As ListarServicosMunicipaisPrestadorCompletedEventArgs)
    
    ''' <summary>
    ''' This is the last delegate in this namespace. No fecharConexao, finalizarSessao or Aidf
    ''' completion follows it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ValidarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ValidarLoteRpsCompletedEventArgs)
    
End Namespace
