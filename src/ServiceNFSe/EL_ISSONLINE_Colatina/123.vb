' Declares event-handler delegate types, one per web-service operation, for three separate
' services kept in the namespaces EL_ISSONLINE_Colatina, EL_ISSONLINE_SimoesFilho and
' EL_ISSONLINE_Valenca. A consumer attaches a method with the matching (sender, e) shape to a
' completion event of the same delegate type, then reads the outcome of the finished call from e.
' Delegates with the same name in different namespaces are distinct types. A delegate instance
' built for one namespace therefore cannot be stored in a variable or event typed for another,
' even though the signatures look identical. The Colatina set holds seven signatures, including
' fecharConexao, which the other two namespaces do not declare.
Namespace EL_ISSONLINE_Colatina
    ''' <summary>
    ''' GeneratedCodeAttribute is descriptive metadata naming the producing tool; it changes nothing
    ''' at run time and is the same on every delegate here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub autenticarContribuinteCompletedEventHandler(sender As Object, e As autenticarContribuinteCompletedEventArgs)
    ''' <summary>
    ''' Only fecharConexao and finalizarSessao take the framework's AsyncCompletedEventArgs, which
    ''' exposes Error, Cancelled and UserState but no result, so a handler can learn whether the
    ''' call failed or was cancelled and nothing more.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub fecharConexaoCompletedEventHandler(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
    ''' <summary>
    ''' With no result to read, a handler here should check e.Error and e.Cancelled before treating
    ''' the session as ended.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub finalizarSessaoCompletedEventHandler(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
    ''' <summary>
    ''' The unqualified requisitarAidfCompletedEventArgs is looked up in this namespace first, so it
    ''' binds to Colatina's own event-argument type when one exists there, and the same lookup
    ''' applies to every custom argument type below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub requisitarAidfCompletedEventHandler(sender As Object, e As requisitarAidfCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub validarAidfCompletedEventHandler(sender As Object, e As validarAidfCompletedEventArgs)
    ''' <summary>
    ''' Every delegate here is multicast: several handlers can be attached to one event and they run
    ''' one after another in the order they were added, and an exception thrown by one stops the
    ''' rest from running.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub verificarContribuinteCompletedEventHandler(sender As Object, e As verificarContribuinteCompletedEventArgs)
    ''' <summary>
    ''' sender is typed Object, so a handler that needs the calling client object has to cast it to
    ''' the concrete type itself.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub verificarEmpresaCompletedEventHandler(sender As Object, e As verificarEmpresaCompletedEventArgs)
End Namespace

Namespace EL_ISSONLINE_SimoesFilho
    ''' <summary>
    ''' SimoesFilho declares twenty signatures: fourteen capitalised ones first, then six lowercase
    ''' ones that share their names with Colatina's but are separate types here, with fecharConexao
    ''' absent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub CancelarNfseEnvioCompletedEventHandler(sender As Object, e As CancelarNfseEnvioCompletedEventArgs)
    ''' <summary>
    ''' Unlike CancelarNfseEnvio just above, this signature has its own argument type, so the two
    ''' handlers cannot be swapped between their events even though both take (Object, args).
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub CancelarNfseMotivoEnvioCompletedEventHandler(sender As Object, e As CancelarNfseMotivoEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarCnaeCompletedEventHandler(sender As Object, e As ConsultarCnaeCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarLoteRpsEnvioCompletedEventHandler(sender As Object, e As ConsultarLoteRpsEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarNfseEnvioCompletedEventHandler(sender As Object, e As ConsultarNfseEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarNfseRpsEnvioCompletedEventHandler(sender As Object, e As ConsultarNfseRpsEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarSituacaoLoteRpsEnvioCompletedEventHandler(sender As Object, e As ConsultarSituacaoLoteRpsEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarUltimaRpsCompletedEventHandler(sender As Object, e As ConsultarUltimaRpsCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarUltimoLoteCompletedEventHandler(sender As Object, e As ConsultarUltimoLoteCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub EnviarLoteRpsEnvioCompletedEventHandler(sender As Object, e As EnviarLoteRpsEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ListarServicos116MunicipalCompletedEventHandler(sender As Object, e As ListarServicos116MunicipalCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ListarServicosMunicipaisCompletedEventHandler(sender As Object, e As ListarServicosMunicipaisCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ListarServicosMunicipaisPrestadorCompletedEventHandler(sender As Object, e As ListarServicosMunicipaisPrestadorCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ValidarLoteRpsCompletedEventHandler(sender As Object, e As ValidarLoteRpsCompletedEventArgs)
    ''' <summary>
    ''' From here the lowercase names restart; being in a different namespace,
    ''' autenticarContribuinteCompletedEventHandler does not collide with the Colatina delegate of
    ''' the same name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub autenticarContribuinteCompletedEventHandler(sender As Object, e As autenticarContribuinteCompletedEventArgs)
    ''' <summary>
    ''' As in Colatina, finalizarSessao reports only error, cancellation and user state, with no
    ''' result object.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub finalizarSessaoCompletedEventHandler(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub requisitarAidfCompletedEventHandler(sender As Object, e As requisitarAidfCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub validarAidfCompletedEventHandler(sender As Object, e As validarAidfCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub verificarContribuinteCompletedEventHandler(sender As Object, e As verificarContribuinteCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub verificarEmpresaCompletedEventHandler(sender As Object, e As verificarEmpresaCompletedEventArgs)
End Namespace

Namespace EL_ISSONLINE_Valenca
    ''' <summary>
    ''' Valenca repeats the SimoesFilho list name for name and in the same order, yet every delegate
    ''' and argument type binds within EL_ISSONLINE_Valenca, so changing one namespace's
    ''' declarations leaves the other untouched.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub CancelarNfseEnvioCompletedEventHandler(sender As Object, e As CancelarNfseEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub CancelarNfseMotivoEnvioCompletedEventHandler(sender As Object, e As CancelarNfseMotivoEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarCnaeCompletedEventHandler(sender As Object, e As ConsultarCnaeCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarLoteRpsEnvioCompletedEventHandler(sender As Object, e As ConsultarLoteRpsEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarNfseEnvioCompletedEventHandler(sender As Object, e As ConsultarNfseEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarNfseRpsEnvioCompletedEventHandler(sender As Object, e As ConsultarNfseRpsEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarSituacaoLoteRpsEnvioCompletedEventHandler(sender As Object, e As ConsultarSituacaoLoteRpsEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarUltimaRpsCompletedEventHandler(sender As Object, e As ConsultarUltimaRpsCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ConsultarUltimoLoteCompletedEventHandler(sender As Object, e As ConsultarUltimoLoteCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub EnviarLoteRpsEnvioCompletedEventHandler(sender As Object, e As EnviarLoteRpsEnvioCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ListarServicos116MunicipalCompletedEventHandler(sender As Object, e As ListarServicos116MunicipalCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ListarServicosMunicipaisCompletedEventHandler(sender As Object, e As ListarServicosMunicipaisCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ListarServicosMunicipaisPrestadorCompletedEventHandler(sender As Object, e As ListarServicosMunicipaisPrestadorCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub ValidarLoteRpsCompletedEventHandler(sender As Object, e As ValidarLoteRpsCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub autenticarContribuinteCompletedEventHandler(sender As Object, e As autenticarContribuinteCompletedEventArgs)
    ''' <summary>
    ''' The only Valenca signature with no result type; a handler sees only whether finalizarSessao
    ''' failed or was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub finalizarSessaoCompletedEventHandler(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub requisitarAidfCompletedEventHandler(sender As Object, e As requisitarAidfCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub validarAidfCompletedEventHandler(sender As Object, e As validarAidfCompletedEventArgs)
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub verificarContribuinteCompletedEventHandler(sender As Object, e As verificarContribuinteCompletedEventArgs)
    ''' <summary>
    ''' None of these delegates are shared across namespaces, so a handler type for a new operation
    ''' has to be declared in each namespace whose client raises that event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>
    Public Delegate Sub verificarEmpresaCompletedEventHandler(sender As Object, e As verificarEmpresaCompletedEventArgs)
End Namespace
