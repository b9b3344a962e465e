' A SOAP client for a remote web service with eleven operations: sign-in, ticket checks, logout, a
' secure item list, client version and update queries, messages, player feedback, and polls. Each
' operation is offered four ways: a blocking call through Invoke, a Begin/End pair on the
' IAsyncResult pattern, and a pair of event-based ...Async overloads. Those overloads complete
' through a SendOrPostCallback field, created on first use, that reaches a private handler, which
' raises the matching ...Completed event. Replies arrive as an object array: index 0 holds the
' return value and later indexes hold the ByRef outputs in declared order. Six of the ten
' operations after Authenticate take a Ticket string, which Authenticate itself returns as an
' output. The constructor and the shadowed Url and UseDefaultCredentials properties share one flag
' that decides whether default credentials stay on when the endpoint changes.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace VELMENO
    
    ''' <summary>
    ''' WebServiceBinding ties every SOAP method below to the named binding and namespace.
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them.
    ''' DesignerCategory("code") makes the IDE open the class in code view rather than a designer
    ''' surface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="VELMENOSoap", [Namespace]:="http://VELMENO.Pelletix.net/VELMENO/VELMENO")>  _
    Public Class VELMENO
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these delegate fields is Nothing until the first event-based call of its
        ''' operation creates it. After that the same delegate is reused for every later call of
        ''' that operation, so one instance serves all of them.
        ''' </summary>
        Private AuthenticateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsAuthenticatedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LogoutOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SecureListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetClientVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetClientUpdatesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetMessagesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetFeedbackPlayersListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ProvidePlayerFeedbackOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetPollsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SavePollVoteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True once the caller sets UseDefaultCredentials through this class, or when the
        ''' constructor finds a non-local endpoint. The Url setter reads it and clears default
        ''' credentials only while it is False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigned through the shadowed Url property, so the setter's credential check runs
            ' here too. Callers reassign Url afterwards to reach a different server.
            Me.Url = "http://localhost/velmeno/velmeno.asmx"
            ' With no port in the URL, System.Uri reports port 80 for http. Port 80 is below 1024,
            ' so IsLocalFileSystemWebService returns False for this default address and the Else
            ' branch runs.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' For a local high-port endpoint, default credentials are switched on, but the
                ' flag is left False. That way a later move to a non-local Url turns them back off
                ' automatically.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Marking the setting as explicit here means the Url setter will never clear
                ' default credentials on its own for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base member only when the object is typed as VELMENO. Code that sets Url
        ''' through a SoapHttpClientProtocol reference skips the credential handling below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, not the shadowed one, so the flag stays
                    ' False and later Url changes are still checked.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base Url is updated only after the check, because the condition has to read
                ' the old value.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Setting this through a VELMENO reference also marks the choice as explicit. From then
        ''' on, changing Url no longer touches the credential setting.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' The events are raised only for calls started through the ...Async methods, and only when
        ''' a handler is attached. Begin/End and blocking calls never raise them.
        ''' </summary>
        Public Event AuthenticateCompleted As AuthenticateCompletedEventHandler
        
        Public Event IsAuthenticatedCompleted As IsAuthenticatedCompletedEventHandler
        
        Public Event LogoutCompleted As LogoutCompletedEventHandler
        
        Public Event SecureListCompleted As SecureListCompletedEventHandler
        
        Public Event GetClientVersionCompleted As GetClientVersionCompletedEventHandler
        
        Public Event GetClientUpdatesCompleted As GetClientUpdatesCompletedEventHandler
        
        Public Event GetMessagesCompleted As GetMessagesCompletedEventHandler
        
        Public Event GetFeedbackPlayersListCompleted As GetFeedbackPlayersListCompletedEventHandler
        
        Public Event ProvidePlayerFeedbackCompleted As ProvidePlayerFeedbackCompletedEventHandler
        
        Public Event GetPollsCompleted As GetPollsCompletedEventHandler
        
        Public Event SavePollVoteCompleted As SavePollVoteCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal with the wrapped style means the inputs travel as child elements of one
        ''' element named after the operation in the request namespace. The reply is unwrapped the
        ''' same way. The first argument is the SOAPAction sent with the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/Authenticate", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Authenticate(ByVal Callsign As String, ByVal Password As String, ByVal Key As String, ByVal GUID As String, ByVal Machine As String, ByVal Passkey As String, ByRef ActualCallsign As String, ByRef GeneratedPassword As String, ByRef Ticket As String) As Integer
            ' Invoke looks up this method's SOAP metadata by name and serializes the array by
            ' position. The array must therefore list only the six ByVal inputs, in signature
            ' order; the three ByRef values are outputs and are not sent. A SOAP fault or
            ' transport failure surfaces as an exception from this call.
            Dim results() As Object = Me.Invoke("Authenticate", New Object() {Callsign, Password, Key, GUID, Machine, Passkey})
            ' Outputs follow the return value in the results array in declared order: index 1 is
            ' ActualCallsign, 2 is GeneratedPassword, 3 is Ticket.
            ActualCallsign = CType(results(1),String)
            GeneratedPassword = CType(results(2),String)
            Ticket = CType(results(3),String)
            ' The integer status is passed through unchanged; no value is interpreted here.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Starts the request without blocking. The callback fires when it finishes, and the
        ''' returned IAsyncResult must be handed to EndAuthenticate to obtain the outputs or the
        ''' error.
        ''' </summary>
        Public Function BeginAuthenticate(ByVal Callsign As String, ByVal Password As String, ByVal Key As String, ByVal GUID As String, ByVal Machine As String, ByVal Passkey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Authenticate", New Object() {Callsign, Password, Key, GUID, Machine, Passkey}, callback, asyncState)
        End Function
        
        Public Function EndAuthenticate(ByVal asyncResult As System.IAsyncResult, ByRef ActualCallsign As String, ByRef GeneratedPassword As String, ByRef Ticket As String) As Integer
            ' EndInvoke waits if the call is still running, and rethrows any fault that occurred.
            ' The results array has the same layout as in the blocking version, so the same
            ' indexes apply.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ActualCallsign = CType(results(1),String)
            GeneratedPassword = CType(results(2),String)
            Ticket = CType(results(3),String)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as the userState.
        ''' </summary>
        Public Overloads Sub AuthenticateAsync(ByVal Callsign As String, ByVal Password As String, ByVal Key As String, ByVal GUID As String, ByVal Machine As String, ByVal Passkey As String)
            Me.AuthenticateAsync(Callsign, Password, Key, GUID, Machine, Passkey, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState travels unchanged to the Completed event and is the key CancelAsync uses
        ''' to cancel this call. Concurrent pending calls need distinct userState objects.
        ''' </summary>
        Public Overloads Sub AuthenticateAsync(ByVal Callsign As String, ByVal Password As String, ByVal Key As String, ByVal GUID As String, ByVal Machine As String, ByVal Passkey As String, ByVal userState As Object)
            ' The delegate is created lazily and cached in its field, so repeated calls share one
            ' instance.
            If (Me.AuthenticateOperationCompleted Is Nothing) Then
                Me.AuthenticateOperationCompleted = AddressOf Me.OnAuthenticateOperationCompleted
            End If
            ' InvokeAsync returns at once. On completion it posts OnAuthenticateOperationCompleted
            ' through the synchronization context captured when the call started, so handlers run
            ' on that context, for example a UI thread.
            Me.InvokeAsync("Authenticate", New Object() {Callsign, Password, Key, GUID, Machine, Passkey}, Me.AuthenticateOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the base class's InvokeCompletedEventArgs as a plain Object.
        ''' AuthenticateCompletedEvent is the backing field Visual Basic declares for the event; it
        ''' is Nothing when no handler is attached, and then the result is dropped.
        ''' </summary>
        Private Sub OnAuthenticateOperationCompleted(ByVal arg As Object)
            If (Not (Me.AuthenticateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed along as they are. Results
                ' keeps the same index layout as the blocking call.
                RaiseEvent AuthenticateCompleted(Me, New AuthenticateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends only the ticket and returns the server's integer status, with no other outputs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/IsAuthenticated", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsAuthenticated(ByVal Ticket As String) As Integer
            ' One-element input array; results(0) is the only value read.
            Dim results() As Object = Me.Invoke("IsAuthenticated", New Object() {Ticket})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginIsAuthenticated(ByVal Ticket As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("IsAuthenticated", New Object() {Ticket}, callback, asyncState)
        End Function
        
        Public Function EndIsAuthenticated(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub IsAuthenticatedAsync(ByVal Ticket As String)
            Me.IsAuthenticatedAsync(Ticket, Nothing)
        End Sub
        
        Public Overloads Sub IsAuthenticatedAsync(ByVal Ticket As String, ByVal userState As Object)
            If (Me.IsAuthenticatedOperationCompleted Is Nothing) Then
                Me.IsAuthenticatedOperationCompleted = AddressOf Me.OnIsAuthenticatedOperationCompleted
            End If
            Me.InvokeAsync("IsAuthenticated", New Object() {Ticket}, Me.IsAuthenticatedOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsAuthenticatedOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsAuthenticatedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsAuthenticatedCompleted(Me, New IsAuthenticatedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as IsAuthenticated: the ticket goes in and an integer status comes back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/Logout", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Logout(ByVal Ticket As String) As Integer
            Dim results() As Object = Me.Invoke("Logout", New Object() {Ticket})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginLogout(ByVal Ticket As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Logout", New Object() {Ticket}, callback, asyncState)
        End Function
        
        Public Function EndLogout(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub LogoutAsync(ByVal Ticket As String)
            Me.LogoutAsync(Ticket, Nothing)
        End Sub
        
        Public Overloads Sub LogoutAsync(ByVal Ticket As String, ByVal userState As Object)
            If (Me.LogoutOperationCompleted Is Nothing) Then
                Me.LogoutOperationCompleted = AddressOf Me.OnLogoutOperationCompleted
            End If
            Me.InvokeAsync("Logout", New Object() {Ticket}, Me.LogoutOperationCompleted, userState)
        End Sub
        
        Private Sub OnLogoutOperationCompleted(ByVal arg As Object)
            If (Not (Me.LogoutCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LogoutCompleted(Me, New LogoutCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' No inputs; the single ByRef parameter is an output filled from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/SecureList", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SecureList(ByRef SecureItems As String) As Integer
            ' New Object(-1) {} builds a zero-length array, since -1 is the upper bound. Invoke
            ' therefore sends an empty request element.
            Dim results() As Object = Me.Invoke("SecureList", New Object(-1) {})
            ' Index 1 holds SecureItems; index 0 is the status returned below.
            SecureItems = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginSecureList(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SecureList", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndSecureList(ByVal asyncResult As System.IAsyncResult, ByRef SecureItems As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            SecureItems = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub SecureListAsync()
            Me.SecureListAsync(Nothing)
        End Sub
        
        Public Overloads Sub SecureListAsync(ByVal userState As Object)
            If (Me.SecureListOperationCompleted Is Nothing) Then
                Me.SecureListOperationCompleted = AddressOf Me.OnSecureListOperationCompleted
            End If
            Me.InvokeAsync("SecureList", New Object(-1) {}, Me.SecureListOperationCompleted, userState)
        End Sub
        
        Private Sub OnSecureListOperationCompleted(ByVal arg As Object)
            If (Not (Me.SecureListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SecureListCompleted(Me, New SecureListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no inputs and returns a single integer taken from results(0).
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/GetClientVersion", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetClientVersion() As Integer
            Dim results() As Object = Me.Invoke("GetClientVersion", New Object(-1) {})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetClientVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetClientVersion", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGetClientVersion(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetClientVersionAsync()
            Me.GetClientVersionAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetClientVersionAsync(ByVal userState As Object)
            If (Me.GetClientVersionOperationCompleted Is Nothing) Then
                Me.GetClientVersionOperationCompleted = AddressOf Me.OnGetClientVersionOperationCompleted
            End If
            Me.InvokeAsync("GetClientVersion", New Object(-1) {}, Me.GetClientVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetClientVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetClientVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetClientVersionCompleted(Me, New GetClientVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns the string directly as the function result rather than through a ByRef output,
        ''' so results has one element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/GetClientUpdates", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetClientUpdates() As String
            Dim results() As Object = Me.Invoke("GetClientUpdates", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetClientUpdates(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetClientUpdates", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGetClientUpdates(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetClientUpdatesAsync()
            Me.GetClientUpdatesAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetClientUpdatesAsync(ByVal userState As Object)
            If (Me.GetClientUpdatesOperationCompleted Is Nothing) Then
                Me.GetClientUpdatesOperationCompleted = AddressOf Me.OnGetClientUpdatesOperationCompleted
            End If
            Me.InvokeAsync("GetClientUpdates", New Object(-1) {}, Me.GetClientUpdatesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetClientUpdatesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetClientUpdatesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetClientUpdatesCompleted(Me, New GetClientUpdatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The ticket goes in, and the Messages string comes back at index 1 beside the integer
        ''' status at index 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/GetMessages", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMessages(ByVal Ticket As String, ByRef Messages As String) As Integer
            Dim results() As Object = Me.Invoke("GetMessages", New Object() {Ticket})
            Messages = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetMessages(ByVal Ticket As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetMessages", New Object() {Ticket}, callback, asyncState)
        End Function
        
        Public Function EndGetMessages(ByVal asyncResult As System.IAsyncResult, ByRef Messages As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Messages = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState, like the other short overloads.
        ''' </summary>
        Public Overloads Sub GetMessagesAsync(ByVal Ticket As String)
            Me.GetMessagesAsync(Ticket, Nothing)
        End Sub
        
        Public Overloads Sub GetMessagesAsync(ByVal Ticket As String, ByVal userState As Object)
            If (Me.GetMessagesOperationCompleted Is Nothing) Then
                Me.GetMessagesOperationCompleted = AddressOf Me.OnGetMessagesOperationCompleted
            End If
            Me.InvokeAsync("GetMessages", New Object() {Ticket}, Me.GetMessagesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetMessagesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMessagesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMessagesCompleted(Me, New GetMessagesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Parameterless call whose only result is the returned string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/GetFeedbackPlayersList", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFeedbackPlayersList() As String
            Dim results() As Object = Me.Invoke("GetFeedbackPlayersList", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetFeedbackPlayersList(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetFeedbackPlayersList", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGetFeedbackPlayersList(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetFeedbackPlayersListAsync()
            Me.GetFeedbackPlayersListAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetFeedbackPlayersListAsync(ByVal userState As Object)
            If (Me.GetFeedbackPlayersListOperationCompleted Is Nothing) Then
                Me.GetFeedbackPlayersListOperationCompleted = AddressOf Me.OnGetFeedbackPlayersListOperationCompleted
            End If
            Me.InvokeAsync("GetFeedbackPlayersList", New Object(-1) {}, Me.GetFeedbackPlayersListOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetFeedbackPlayersListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetFeedbackPlayersListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetFeedbackPlayersListCompleted(Me, New GetFeedbackPlayersListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A Sub whose Invoke result is discarded; the reply carries no values. The call still
        ''' blocks until the server answers and still throws on a fault.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/ProvidePlayerFeedback", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ProvidePlayerFeedback(ByVal Ticket As String, ByVal Callsign As String, ByVal Feedback As String)
            Me.Invoke("ProvidePlayerFeedback", New Object() {Ticket, Callsign, Feedback})
        End Sub
        
        Public Function BeginProvidePlayerFeedback(ByVal Ticket As String, ByVal Callsign As String, ByVal Feedback As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ProvidePlayerFeedback", New Object() {Ticket, Callsign, Feedback}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Has no outputs, but calling it is still needed to complete the call and observe any
        ''' exception raised during it.
        ''' </summary>
        Public Sub EndProvidePlayerFeedback(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub ProvidePlayerFeedbackAsync(ByVal Ticket As String, ByVal Callsign As String, ByVal Feedback As String)
            Me.ProvidePlayerFeedbackAsync(Ticket, Callsign, Feedback, Nothing)
        End Sub
        
        Public Overloads Sub ProvidePlayerFeedbackAsync(ByVal Ticket As String, ByVal Callsign As String, ByVal Feedback As String, ByVal userState As Object)
            If (Me.ProvidePlayerFeedbackOperationCompleted Is Nothing) Then
                Me.ProvidePlayerFeedbackOperationCompleted = AddressOf Me.OnProvidePlayerFeedbackOperationCompleted
            End If
            Me.InvokeAsync("ProvidePlayerFeedback", New Object() {Ticket, Callsign, Feedback}, Me.ProvidePlayerFeedbackOperationCompleted, userState)
        End Sub
        
        Private Sub OnProvidePlayerFeedbackOperationCompleted(ByVal arg As Object)
            If (Not (Me.ProvidePlayerFeedbackCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A plain AsyncCompletedEventArgs is used because this operation has no results to
                ' expose, only the error, cancel flag and userState.
                RaiseEvent ProvidePlayerFeedbackCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern as GetMessages: the ticket goes in, and Polls comes back at index 1 with
        ''' the status at index 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/GetPolls", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPolls(ByVal Ticket As String, ByRef Polls As String) As Integer
            Dim results() As Object = Me.Invoke("GetPolls", New Object() {Ticket})
            Polls = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetPolls(ByVal Ticket As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetPolls", New Object() {Ticket}, callback, asyncState)
        End Function
        
        Public Function EndGetPolls(ByVal asyncResult As System.IAsyncResult, ByRef Polls As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Polls = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetPollsAsync(ByVal Ticket As String)
            Me.GetPollsAsync(Ticket, Nothing)
        End Sub
        
        Public Overloads Sub GetPollsAsync(ByVal Ticket As String, ByVal userState As Object)
            If (Me.GetPollsOperationCompleted Is Nothing) Then
                Me.GetPollsOperationCompleted = AddressOf Me.OnGetPollsOperationCompleted
            End If
            Me.InvokeAsync("GetPolls", New Object() {Ticket}, Me.GetPollsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetPollsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetPollsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPollsCompleted(Me, New GetPollsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Three inputs and no reply values; like ProvidePlayerFeedback, errors surface only as
        ''' exceptions.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://VELMENO.Pelletix.net/VELMENO/VELMENO/SavePollVote", RequestNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", ResponseNamespace:="http://VELMENO.Pelletix.net/VELMENO/VELMENO", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SavePollVote(ByVal Ticket As String, ByVal PollID As String, ByVal PollVote As String)
            Me.Invoke("SavePollVote", New Object() {Ticket, PollID, PollVote})
        End Sub
        
        Public Function BeginSavePollVote(ByVal Ticket As String, ByVal PollID As String, ByVal PollVote As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SavePollVote", New Object() {Ticket, PollID, PollVote}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must still be called so that a failed vote raises its exception rather than passing
        ''' unseen.
        ''' </summary>
        Public Sub EndSavePollVote(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub SavePollVoteAsync(ByVal Ticket As String, ByVal PollID As String, ByVal PollVote As String)
            Me.SavePollVoteAsync(Ticket, PollID, PollVote, Nothing)
        End Sub
        
        Public Overloads Sub SavePollVoteAsync(ByVal Ticket As String, ByVal PollID As String, ByVal PollVote As String, ByVal userState As Object)
            If (Me.SavePollVoteOperationCompleted Is Nothing) Then
                Me.SavePollVoteOperationCompleted = AddressOf Me.OnSavePollVoteOperationCompleted
            End If
            Me.InvokeAsync("SavePollVote", New Object() {Ticket, PollID, PollVote}, Me.SavePollVoteOperationCompleted, userState)
        End Sub
        
        Private Sub OnSavePollVoteOperationCompleted(ByVal arg As Object)
            If (Not (Me.SavePollVoteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No result object, so only the error, cancel flag and userState reach handlers.
                RaiseEvent SavePollVoteCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class. It cancels the pending ...Async call started with the same
        ''' userState, whose Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for a URL whose host is "localhost" in any letter case and whose port
        ''' is 1024 or higher. A Nothing URL returns False before any parsing.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' System.Uri throws UriFormatException for a relative or malformed string, so the Url
            ' setter and the constructor can throw here.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
