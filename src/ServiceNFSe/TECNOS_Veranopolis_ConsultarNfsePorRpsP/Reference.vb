' Sends two strings to a single remote SOAP operation and returns its string reply. The call can
' block through Invoke, or run asynchronously through InvokeAsync, whose callback creates
' mConsultaNFSePorRPSCompletedEventArgs and raises mConsultaNFSePorRPSCompleted. The endpoint is
' taken from application settings. A flag shared by the Url and UseDefaultCredentials properties
' ensures that default credentials switched on automatically for a localhost endpoint are switched
' off when the endpoint changes to a non-local host.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TECNOS_Veranopolis_ConsultarNfsePorRpsP
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ConsultaNFSePorRPSSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ConsultaNFSePorRPS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for InvokeAsync, created lazily on the first asynchronous call and
        ''' reused thereafter.
        ''' </summary>
        Private mConsultaNFSePorRPSOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Remains false only while credentials were enabled automatically for a local endpoint.
        ''' After a caller assigns UseDefaultCredentials, it is true and Url changes leave
        ''' credentials untouched.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.ServiceNFSe_TECNOS_Veranopolis_ConsultarNfsePorRpsP_ConsultaNFSePorRPS
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The assignment above set the flag to true through the UseDefaultCredentials
                ' setter, so it is cleared to mark the setting as automatic.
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
                ' Example: the current endpoint is localhost on port 8080 with automatic
                ' credentials, and the new value names a remote host. Each test passes, so
                ' credentials are disabled before the address is replaced.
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
        
        Public Event mConsultaNFSePorRPSCompleted As mConsultaNFSePorRPSCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mConsultaNFSePorRPS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mConsultaNFSePorRPS(ByVal remessa As String, ByVal cabecalho As String) As String
            ' Invoke finds this method by name to read its SOAP attribute, so the string must
            ' equal the method name. Server faults are thrown from here.
            Dim results() As Object = Me.Invoke("mConsultaNFSePorRPS", New Object() {remessa, cabecalho})
            ' The first element of the reply array carries the operation's return value.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mConsultaNFSePorRPSAsync(ByVal remessa As String, ByVal cabecalho As String)
            Me.mConsultaNFSePorRPSAsync(remessa, cabecalho, Nothing)
        End Sub
        
        Public Overloads Sub mConsultaNFSePorRPSAsync(ByVal remessa As String, ByVal cabecalho As String, ByVal userState As Object)
            If (Me.mConsultaNFSePorRPSOperationCompleted Is Nothing) Then
                Me.mConsultaNFSePorRPSOperationCompleted = AddressOf Me.OnmConsultaNFSePorRPSOperationCompleted
            End If
            ' The userState is passed back in the event arguments and is what CancelAsync uses to
            ' find this call.
            Me.InvokeAsync("mConsultaNFSePorRPS", New Object() {remessa, cabecalho}, Me.mConsultaNFSePorRPSOperationCompleted, userState)
        End Sub
        
        Private Sub OnmConsultaNFSePorRPSOperationCompleted(ByVal arg As Object)
            ' If nothing is subscribed, the reply is discarded without being read.
            If (Not (Me.mConsultaNFSePorRPSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent mConsultaNFSePorRPSCompleted(Me, New mConsultaNFSePorRPSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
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
            ' A relative or malformed URL throws UriFormatException, so the constructor or the Url
            ' setter fails on it.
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
    Public Class mConsultaNFSePorRPSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws rather than returning if the call failed or was cancelled, so read Error
                ' and Cancelled first when an exception is unwanted.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Signature required of completion event handlers; sender is the proxy instance that made the
    ''' call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub mConsultaNFSePorRPSCompletedEventHandler(ByVal sender As Object, ByVal e As mConsultaNFSePorRPSCompletedEventArgs)
End Namespace
