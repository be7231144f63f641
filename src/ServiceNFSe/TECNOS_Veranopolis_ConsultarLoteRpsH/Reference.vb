' Calls one remote SOAP operation that takes two strings and returns a string. The call can block
' through Invoke, or run through InvokeAsync, whose callback wraps the reply in
' mConsultaLoteRPSCompletedEventArgs and raises mConsultaLoteRPSCompleted. The endpoint comes from
' application settings. The Url and UseDefaultCredentials properties share a flag, so default
' credentials turned on automatically for a localhost endpoint are turned off again when the
' endpoint moves to another host.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TECNOS_Veranopolis_ConsultarLoteRpsH
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ConsultaLoteRPSSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ConsultaLoteRPS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback given to InvokeAsync, created on the first asynchronous call and reused by
        ''' every later one.
        ''' </summary>
        Private mConsultaLoteRPSOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were enabled automatically for a local endpoint.
        ''' Any assignment by a caller sets it true, and after that the Url setter leaves
        ''' credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.ServiceNFSe_TECNOS_Veranopolis_ConsultarLoteRpsH_ConsultaLoteRPS
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The UseDefaultCredentials setter just marked the choice as explicit, so the flag
                ' is reset to record that it was automatic.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Example: the endpoint is localhost on port 8080 with credentials enabled
                ' automatically, and the caller assigns a remote host. All three tests hold, so
                ' credentials are switched off before the new address is stored.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event mConsultaLoteRPSCompleted As mConsultaLoteRPSCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mConsultaLoteRPS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mConsultaLoteRPS(ByVal remessa As String, ByVal cabecalho As String) As String
            ' Invoke looks this method up by the given name to read its SOAP attribute, so the
            ' name must match. A fault from the server surfaces here as an exception.
            Dim results() As Object = Me.Invoke("mConsultaLoteRPS", New Object() {remessa, cabecalho})
            ' Element 0 of the reply array holds the operation's return value.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mConsultaLoteRPSAsync(ByVal remessa As String, ByVal cabecalho As String)
            Me.mConsultaLoteRPSAsync(remessa, cabecalho, Nothing)
        End Sub
        
        Public Overloads Sub mConsultaLoteRPSAsync(ByVal remessa As String, ByVal cabecalho As String, ByVal userState As Object)
            If (Me.mConsultaLoteRPSOperationCompleted Is Nothing) Then
                Me.mConsultaLoteRPSOperationCompleted = AddressOf Me.OnmConsultaLoteRPSOperationCompleted
            End If
            ' The userState comes back in the event arguments and identifies this call to
            ' CancelAsync.
            Me.InvokeAsync("mConsultaLoteRPS", New Object() {remessa, cabecalho}, Me.mConsultaLoteRPSOperationCompleted, userState)
        End Sub
        
        Private Sub OnmConsultaLoteRPSOperationCompleted(ByVal arg As Object)
            ' When no handler is attached, the finished reply is dropped unread.
            If (Not (Me.mConsultaLoteRPSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mConsultaLoteRPSCompleted(Me, New mConsultaLoteRPSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL throws UriFormatException here, which makes the
            ' constructor or the Url setter fail.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class mConsultaLoteRPSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws instead of returning when the call failed or was cancelled, so check
                ' Error and Cancelled first to avoid the exception.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handlers of the completion event must match this signature; sender is the proxy that made
    ''' the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub mConsultaLoteRPSCompletedEventHandler(ByVal sender As Object, ByVal e As mConsultaLoteRPSCompletedEventArgs)
End Namespace
