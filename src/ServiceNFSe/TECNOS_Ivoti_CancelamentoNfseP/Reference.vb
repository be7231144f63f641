' Client proxy for the same SOAP cancellation operation, bound to its own endpoint setting.
' mCancelamentoNFSe sends the remessa and cabecalho strings and blocks for a string reply.
' mCancelamentoNFSeAsync sends the same request and later raises mCancelamentoNFSeCompleted, whose
' event args expose that reply through Result. The Url and UseDefaultCredentials properties are
' shadowed so that they share one flag. With that flag, default credentials granted to a localhost
' endpoint of port 1024 or above are withdrawn when the URL changes to a non-local one.
Namespace TECNOS_Ivoti_CancelamentoNfseP
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="CancelamentoNFSeSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class CancelamentoNFSe
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Assigned lazily on the first async call and kept for every later one; it routes the base
        ''' class's completion to OnmCancelamentoNFSeOperationCompleted.
        ''' </summary>
        Private mCancelamentoNFSeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Tells the Url setter whether the credential choice belongs to the caller. While False,
        ''' leaving a local URL clears default credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.ServiceNFSe_TECNOS_Ivoti_CancelamentoNfseP_CancelamentoNFSe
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
                ' Default credentials are cleared only when going from a local URL to a non-local
                ' one while the caller has not set them. MyBase.Url still holds the old value at
                ' this point.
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
                ' From here on, Url changes keep whatever value was set. The constructor resets
                ' the flag after its own call through this setter.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event mCancelamentoNFSeCompleted As mCancelamentoNFSeCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/mCancelamentoNFSe", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function mCancelamentoNFSe(ByVal remessa As String, ByVal cabecalho As String) As String
            ' Synchronous round trip. The first element of the result array is the reply string,
            ' and a SOAP fault surfaces as an exception here.
            Dim results() As Object = Me.Invoke("mCancelamentoNFSe", New Object() {remessa, cabecalho})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub mCancelamentoNFSeAsync(ByVal remessa As String, ByVal cabecalho As String)
            ' Starts the call with Nothing as userState.
            Me.mCancelamentoNFSeAsync(remessa, cabecalho, Nothing)
        End Sub
        
        Public Overloads Sub mCancelamentoNFSeAsync(ByVal remessa As String, ByVal cabecalho As String, ByVal userState As Object)
            If (Me.mCancelamentoNFSeOperationCompleted Is Nothing) Then
                Me.mCancelamentoNFSeOperationCompleted = AddressOf Me.OnmCancelamentoNFSeOperationCompleted
            End If
            ' Does not wait. The userState comes back in the completion event and identifies this
            ' call to CancelAsync.
            Me.InvokeAsync("mCancelamentoNFSe", New Object() {remessa, cabecalho}, Me.mCancelamentoNFSeOperationCompleted, userState)
        End Sub
        
        Private Sub OnmCancelamentoNFSeOperationCompleted(ByVal arg As Object)
            ' Raises the event only when at least one handler is attached; otherwise the outcome
            ' is discarded.
            If (Not (Me.mCancelamentoNFSeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Copies the reply, error, cancel state and userState into the typed event args.
                RaiseEvent mCancelamentoNFSeCompleted(Me, New mCancelamentoNFSeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the outstanding call whose userState matches.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal serviceUrl As String) As Boolean
            ' Returns False for null or empty input, so the Uri constructor never sees it.
            If ((serviceUrl Is Nothing)  _
                        OrElse (serviceUrl Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL throws UriFormatException here.
            Dim wsUri As System.Uri = New System.Uri(serviceUrl)
            ' Both conditions must hold. Without an explicit port, Uri.Port uses the scheme
            ' default, such as 80 or 443, so the URL is not local. The host match is
            ' case-insensitive.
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
    Public Class mCancelamentoNFSeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The reply values from the completed call; index 0 is the string returned.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call ended in error or was cancelled, so check Error and Cancelled
                ' before reading.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler type for mCancelamentoNFSeCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub mCancelamentoNFSeCompletedEventHandler(ByVal sender As Object, ByVal e As mCancelamentoNFSeCompletedEventArgs)
End Namespace
