' Client proxy for a SOAP lot query. The caller passes remessa and cabecalho strings and gets the
' service's string reply. mConsultaLoteRPS waits for the reply. mConsultaLoteRPSAsync returns at
' once and later raises mConsultaLoteRPSCompleted, whose args give the reply through Result or
' rethrow the failure. The endpoint comes from application settings in the constructor. The
' shadowed Url and UseDefaultCredentials properties cooperate through one flag, so that default
' credentials given to a local endpoint are removed when the URL is pointed elsewhere.
Namespace TECNOS_Ivoti_ConsultarLoteRpsH
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ConsultaLoteRPSSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ConsultaLoteRPS
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first async call and reused afterwards; it sends each completion to
        ''' OnmConsultaLoteRPSOperationCompleted.
        ''' </summary>
        Private mConsultaLoteRPSOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Set True when the caller assigns credentials or the starting URL is not local. Only
        ''' while it is False does the Url setter clear default credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.ServiceNFSe_TECNOS_Ivoti_ConsultarLoteRpsH_ConsultaLoteRPS
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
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
                ' Records that the caller made the choice, so the Url setter stops adjusting it.
                ' The constructor clears the flag after calling this.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event mConsultaLoteRPSCompleted As mConsultaLoteRPSCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mConsultaLoteRPS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mConsultaLoteRPS(ByVal remessa As String, ByVal cabecalho As String) As String
            ' Blocks until the reply arrives. The arguments go out in this order, and element 0 of
            ' the result array is the reply string.
            Dim results() As Object = Me.Invoke("mConsultaLoteRPS", New Object() {remessa, cabecalho})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mConsultaLoteRPSAsync(ByVal remessa As String, ByVal cabecalho As String)
            ' Same call without a userState, so it cannot be cancelled individually.
            Me.mConsultaLoteRPSAsync(remessa, cabecalho, Nothing)
        End Sub
        
        Public Overloads Sub mConsultaLoteRPSAsync(ByVal remessa As String, ByVal cabecalho As String, ByVal userState As Object)
            If (Me.mConsultaLoteRPSOperationCompleted Is Nothing) Then
                Me.mConsultaLoteRPSOperationCompleted = AddressOf Me.OnmConsultaLoteRPSOperationCompleted
            End If
            ' Returns immediately. The userState is echoed back in the completion event and is
            ' what CancelAsync matches on.
            Me.InvokeAsync("mConsultaLoteRPS", New Object() {remessa, cabecalho}, Me.mConsultaLoteRPSOperationCompleted, userState)
        End Sub
        
        Private Sub OnmConsultaLoteRPSOperationCompleted(ByVal arg As Object)
            ' Without subscribers, the completion is silently dropped.
            If (Not (Me.mConsultaLoteRPSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Wraps the outcome in typed event args for handlers.
                RaiseEvent mConsultaLoteRPSCompleted(Me, New mConsultaLoteRPSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending call started with this userState.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal serviceUrl As String) As Boolean
            ' Null or empty input yields False without building a Uri.
            If ((serviceUrl Is Nothing)  _
                        OrElse (serviceUrl Is String.Empty)) Then
                Return false
            End If
            ' Throws UriFormatException if the URL is relative or malformed.
            Dim wsUri As System.Uri = New System.Uri(serviceUrl)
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
        
        ''' <summary>
        ''' The reply values of the async call; the string reply is at index 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Rethrows the call's error, or throws if it was cancelled, before the reply is
                ' read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for mConsultaLoteRPSCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub mConsultaLoteRPSCompletedEventHandler(ByVal sender As Object, ByVal e As mConsultaLoteRPSCompletedEventArgs)
End Namespace
