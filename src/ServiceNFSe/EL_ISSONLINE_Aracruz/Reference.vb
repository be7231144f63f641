' Declares the handler delegates for completion events of calls to an NFS-e web service, one
' delegate per operation. They follow the System.Web.Services event style, in which the handler
' receives the sender and an event-args object for the finished call. The delegates hold no state.
' Nineteen of them take an operation-specific args type, and the one for finalizarSessao takes the
' base AsyncCompletedEventArgs.
Option Strict Off
Option Explicit On


Namespace EL_ISSONLINE_Aracruz
    
    ''' <summary>
    ''' Every delegate here has the same two-parameter shape, sender As Object followed by an args
    ''' object. Any Sub with that signature can be attached with AddHandler or Handles. The args
    ''' type is named as the operation name plus CompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub CancelarNfseEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseEnvioCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub CancelarNfseMotivoEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As CancelarNfseMotivoEnvioCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarCnaeCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCnaeCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarLoteRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarLoteRpsEnvioCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarNfseEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseEnvioCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarNfseRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarNfseRpsEnvioCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarSituacaoLoteRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarSituacaoLoteRpsEnvioCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarUltimaRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarUltimaRpsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ConsultarUltimoLoteCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarUltimoLoteCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub EnviarLoteRpsEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As EnviarLoteRpsEnvioCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ListarServicos116MunicipalCompletedEventHandler(ByVal sender As Object, ByVal e As ListarServicos116MunicipalCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ListarServicosMunicipaisCompletedEventHandler(ByVal sender As Object, ByVal e As ListarServicosMunicipaisCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ListarServicosMunicipaisPrestadorCompletedEventHandler(ByVal sender As Object, ByVal e As ListarServicosMunicipaisPrestadorCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub ValidarLoteRpsCompletedEventHandler(ByVal sender As Object, ByVal e As ValidarLoteRpsCompletedEventArgs)
    
    ''' <summary>
    ''' From autenticarContribuinte onward, six names start with a lowercase letter. VB identifiers
    ''' ignore case, so every name still has to differ from every other one regardless of case, as
    ''' ValidarLoteRps and validarAidf do.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub autenticarContribuinteCompletedEventHandler(ByVal sender As Object, ByVal e As autenticarContribuinteCompletedEventArgs)
    
    ''' <summary>
    ''' finalizarSessao is the only delegate that takes
    ''' System.ComponentModel.AsyncCompletedEventArgs directly. Its handler therefore gets just the
    ''' Error, Cancelled and UserState of the finished call and no result value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub finalizarSessaoCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub requisitarAidfCompletedEventHandler(ByVal sender As Object, ByVal e As requisitarAidfCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub validarAidfCompletedEventHandler(ByVal sender As Object, ByVal e As validarAidfCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub verificarContribuinteCompletedEventHandler(ByVal sender As Object, ByVal e As verificarContribuinteCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub verificarEmpresaCompletedEventHandler(ByVal sender As Object, ByVal e As verificarEmpresaCompletedEventArgs)
    
End Namespace
