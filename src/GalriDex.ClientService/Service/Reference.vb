' Wraps a remote service in a client class offering four string-returning operations, each in
' three forms: a blocking call, a Begin/End pair, and an Async method that reports through an
' event. On the Async path, InvokeAsync receives a Begin delegate, an argument array, an End
' delegate and a completion callback. The End delegate boxes the reply into a one-element array,
' and the callback copies it into an operation-specific event-args object whose Result reads
' element 0. Every form goes through the same channel, so endpoint and binding choices made at
' construction apply to all of them.
Option Strict On
Option Explicit On


Namespace Service
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class LoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the array produced by the End step; on success it has one element, the reply
        ''' string.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Error, cancellation flag and user state go to AsyncCompletedEventArgs, and the Result
        ''' getter relies on that base state.
        ''' </summary>
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws before the array is read: InvalidOperationException if the call was
                ' cancelled, or TargetInvocationException wrapping Error if it failed. A handler
                ' must therefore check Error and Cancelled first or catch here.
                Me.RaiseExceptionIfNecessary
                ' Option Strict forbids the implicit narrowing, so the boxed reply is cast back;
                ' index 0 matches the single slot filled by OnEndLogin.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class GetTenantsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Same shape as the login args; index 0 here is the slot filled by
                ' OnEndGetTenants.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class GetAppsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Reads the string stored by OnEndGetApps; inside a GetAppsCompleted handler after
                ' an error, this throws instead of returning.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class gotoUrlCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' ExService reads this only after checking that e.Error is Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class ClientServiceClient
        Inherits System.ServiceModel.ClientBase(Of GalriDex.ClientService.Service.IClientService)
        Implements GalriDex.ClientService.Service.IClientService
        
        ''' <summary>
        ''' Each operation keeps three delegates. Begin unpacks the argument array, End packs the
        ''' reply, and the completion callback raises the event; the Async methods create them on
        ''' first use and reuse them on later calls.
        ''' </summary>
        Private onBeginLoginDelegate As BeginOperationDelegate
        
        Private onEndLoginDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' InvokeAsync posts this through the synchronization context captured when the call
        ''' starts. LoginCompleted handlers therefore normally run on the thread that called
        ''' LoginAsync when that thread has one, such as a UI thread.
        ''' </summary>
        Private onLoginCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetTenantsDelegate As BeginOperationDelegate
        
        Private onEndGetTenantsDelegate As EndOperationDelegate
        
        Private onGetTenantsCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetAppsDelegate As BeginOperationDelegate
        
        Private onEndGetAppsDelegate As EndOperationDelegate
        
        Private onGetAppsCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBegingotoUrlDelegate As BeginOperationDelegate
        
        Private onEndgotoUrlDelegate As EndOperationDelegate
        
        Private ongotoUrlCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Takes binding and address from the application configuration; ExService then replaces
        ''' the address through Endpoint.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The other constructors either pick a named configuration endpoint, optionally overriding
        ''' its address, or take binding and address directly with no configuration lookup.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Raised only by the completion callbacks below, and only when at least one handler is
        ''' attached at that moment.
        ''' </summary>
        Public Event LoginCompleted As System.EventHandler(Of LoginCompletedEventArgs)
        
        Public Event GetTenantsCompleted As System.EventHandler(Of GetTenantsCompletedEventArgs)
        
        Public Event GetAppsCompleted As System.EventHandler(Of GetAppsCompletedEventArgs)
        
        Public Event gotoUrlCompleted As System.EventHandler(Of gotoUrlCompletedEventArgs)
        
        ''' <summary>
        ''' Blocks until the reply arrives; MyBase.Channel carries the call, with no extra handling
        ''' of arguments or reply.
        ''' </summary>
        Public Function Login(ByVal userName As String, ByVal PWD As String) As String Implements IClientService.Login
            Return MyBase.Channel.Login(userName, PWD)
        End Function
        
        ''' <summary>
        ''' Begin/End pair in the asynchronous programming model. The IAsyncResult must be passed to
        ''' EndLogin, which returns the reply or rethrows the remote failure.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginLogin(ByVal userName As String, ByVal PWD As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements IClientService.BeginLogin
            Return MyBase.Channel.BeginLogin(userName, PWD, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EditorBrowsableState.Advanced hides these members from default editor listings; they
        ''' stay public because the interface requires them.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndLogin(ByVal result As System.IAsyncResult) As String Implements IClientService.EndLogin
            Return MyBase.Channel.EndLogin(result)
        End Function
        
        ''' <summary>
        ''' Called by InvokeAsync with the array built in LoginAsync; positions 0 and 1 must keep
        ''' that array's order, or user name and password swap.
        ''' </summary>
        Private Function OnBeginLogin(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim userName As String = CType(inValues(0),String)
            Dim PWD As String = CType(inValues(1),String)
            Return Me.BeginLogin(userName, PWD, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the single reply in an Object array because InvokeAsync carries results that way;
        ''' LoginCompletedEventArgs.Result later reads element 0 back.
        ''' </summary>
        Private Function OnEndLogin(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndLogin(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' state is the InvokeAsyncCompletedEventArgs built by the base class; reply, error,
        ''' cancellation and user state are copied into the typed args so handlers need no cast.
        ''' </summary>
        Private Sub OnLoginCompleted(ByVal state As Object)
            ' LoginCompletedEvent is the backing delegate Visual Basic creates for the
            ' LoginCompleted event; testing it skips building args when nobody listens.
            If (Not (Me.LoginCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of GalriDex.ClientService.Service.IClientService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of GalriDex.ClientService.Service.IClientService).InvokeAsyncCompletedEventArgs)
                RaiseEvent LoginCompleted(Me, New LoginCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes Nothing as user state, so handlers see UserState as Nothing.
        ''' </summary>
        Public Overloads Sub LoginAsync(ByVal userName As String, ByVal PWD As String)
            Me.LoginAsync(userName, PWD, Nothing)
        End Sub
        
        Public Overloads Sub LoginAsync(ByVal userName As String, ByVal PWD As String, ByVal userState As Object)
            ' The three delegates are created once and cached; these checks make repeat calls
            ' reuse them instead of allocating new ones.
            If (Me.onBeginLoginDelegate Is Nothing) Then
                Me.onBeginLoginDelegate = AddressOf Me.OnBeginLogin
            End If
            If (Me.onEndLoginDelegate Is Nothing) Then
                Me.onEndLoginDelegate = AddressOf Me.OnEndLogin
            End If
            If (Me.onLoginCompletedDelegate Is Nothing) Then
                Me.onLoginCompletedDelegate = AddressOf Me.OnLoginCompleted
            End If
            ' Returns once the Begin step has started; the End step and the completion callback
            ' run when the reply arrives. userState comes back unchanged in the event args.
            MyBase.InvokeAsync(Me.onBeginLoginDelegate, New Object() {userName, PWD}, Me.onEndLoginDelegate, Me.onLoginCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same call pattern as Login, with the same two string arguments; only the remote
        ''' operation and the event differ.
        ''' </summary>
        Public Function GetTenants(ByVal userName As String, ByVal PWD As String) As String Implements IClientService.GetTenants
            Return MyBase.Channel.GetTenants(userName, PWD)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetTenants(ByVal userName As String, ByVal PWD As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements IClientService.BeginGetTenants
            Return MyBase.Channel.BeginGetTenants(userName, PWD, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetTenants(ByVal result As System.IAsyncResult) As String Implements IClientService.EndGetTenants
            Return MyBase.Channel.EndGetTenants(result)
        End Function
        
        ''' <summary>
        ''' Order matches the array in GetTenantsAsync: user name first, then password.
        ''' </summary>
        Private Function OnBeginGetTenants(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim userName As String = CType(inValues(0),String)
            Dim PWD As String = CType(inValues(1),String)
            Return Me.BeginGetTenants(userName, PWD, callback, asyncState)
        End Function
        
        Private Function OnEndGetTenants(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetTenants(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Turns the base class's completion state into GetTenantsCompletedEventArgs, skipping the
        ''' work when no handler is attached.
        ''' </summary>
        Private Sub OnGetTenantsCompleted(ByVal state As Object)
            If (Not (Me.GetTenantsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of GalriDex.ClientService.Service.IClientService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of GalriDex.ClientService.Service.IClientService).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetTenantsCompleted(Me, New GetTenantsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetTenantsAsync(ByVal userName As String, ByVal PWD As String)
            Me.GetTenantsAsync(userName, PWD, Nothing)
        End Sub
        
        Public Overloads Sub GetTenantsAsync(ByVal userName As String, ByVal PWD As String, ByVal userState As Object)
            If (Me.onBeginGetTenantsDelegate Is Nothing) Then
                Me.onBeginGetTenantsDelegate = AddressOf Me.OnBeginGetTenants
            End If
            If (Me.onEndGetTenantsDelegate Is Nothing) Then
                Me.onEndGetTenantsDelegate = AddressOf Me.OnEndGetTenants
            End If
            If (Me.onGetTenantsCompletedDelegate Is Nothing) Then
                Me.onGetTenantsCompletedDelegate = AddressOf Me.OnGetTenantsCompleted
            End If
            ' userState travels with the call and returns in
            ' GetTenantsCompletedEventArgs.UserState, so one handler can tell concurrent calls
            ' apart.
            MyBase.InvokeAsync(Me.onBeginGetTenantsDelegate, New Object() {userName, PWD}, Me.onEndGetTenantsDelegate, Me.onGetTenantsCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Takes a Date instead of credentials and passes it to the channel as is; the reply is a
        ''' string like the other operations.
        ''' </summary>
        Public Function GetApps(ByVal updateTime As Date) As String Implements IClientService.GetApps
            Return MyBase.Channel.GetApps(updateTime)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginGetApps(ByVal updateTime As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements IClientService.BeginGetApps
            Return MyBase.Channel.BeginGetApps(updateTime, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndGetApps(ByVal result As System.IAsyncResult) As String Implements IClientService.EndGetApps
            Return MyBase.Channel.EndGetApps(result)
        End Function
        
        ''' <summary>
        ''' The array holds one boxed Date; CType unboxes it, and a value of any other type would
        ''' throw InvalidCastException here.
        ''' </summary>
        Private Function OnBeginGetApps(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim updateTime As Date = CType(inValues(0),Date)
            Return Me.BeginGetApps(updateTime, callback, asyncState)
        End Function
        
        Private Function OnEndGetApps(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndGetApps(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetAppsCompleted(ByVal state As Object)
            If (Not (Me.GetAppsCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of GalriDex.ClientService.Service.IClientService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of GalriDex.ClientService.Service.IClientService).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetAppsCompleted(Me, New GetAppsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetAppsAsync(ByVal updateTime As Date)
            Me.GetAppsAsync(updateTime, Nothing)
        End Sub
        
        Public Overloads Sub GetAppsAsync(ByVal updateTime As Date, ByVal userState As Object)
            If (Me.onBeginGetAppsDelegate Is Nothing) Then
                Me.onBeginGetAppsDelegate = AddressOf Me.OnBeginGetApps
            End If
            If (Me.onEndGetAppsDelegate Is Nothing) Then
                Me.onEndGetAppsDelegate = AddressOf Me.OnEndGetApps
            End If
            If (Me.onGetAppsCompletedDelegate Is Nothing) Then
                Me.onGetAppsCompletedDelegate = AddressOf Me.OnGetAppsCompleted
            End If
            ' The Date is boxed into a one-element array, and OnBeginGetApps reads it back from
            ' index 0.
            MyBase.InvokeAsync(Me.onBeginGetAppsDelegate, New Object() {updateTime}, Me.onEndGetAppsDelegate, Me.onGetAppsCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Sends user name, password and a target url, and returns the server's reply; ExService
        ''' opens a reply that begins with /UseCookie appended to NorreLix_Url.
        ''' </summary>
        Public Function gotoUrl(ByVal userName As String, ByVal PWD As String, ByVal url As String) As String Implements IClientService.gotoUrl
            Return MyBase.Channel.gotoUrl(userName, PWD, url)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BegingotoUrl(ByVal userName As String, ByVal PWD As String, ByVal url As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements IClientService.BegingotoUrl
            Return MyBase.Channel.BegingotoUrl(userName, PWD, url, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndgotoUrl(ByVal result As System.IAsyncResult) As String Implements IClientService.EndgotoUrl
            Return MyBase.Channel.EndgotoUrl(result)
        End Function
        
        ''' <summary>
        ''' Unpacks three strings in the order gotoUrlAsync packed them: user name, password, url.
        ''' </summary>
        Private Function OnBegingotoUrl(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim userName As String = CType(inValues(0),String)
            Dim PWD As String = CType(inValues(1),String)
            Dim url As String = CType(inValues(2),String)
            Return Me.BegingotoUrl(userName, PWD, url, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The reply becomes the element 0 that gotoUrlCompletedEventArgs.Result hands to
        ''' ExService's handler.
        ''' </summary>
        Private Function OnEndgotoUrl(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = Me.EndgotoUrl(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' ExService attaches its handler before calling gotoUrlAsync, so this check finds it and
        ''' the event fires.
        ''' </summary>
        Private Sub OngotoUrlCompleted(ByVal state As Object)
            If (Not (Me.gotoUrlCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of GalriDex.ClientService.Service.IClientService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of GalriDex.ClientService.Service.IClientService).InvokeAsyncCompletedEventArgs)
                RaiseEvent gotoUrlCompleted(Me, New gotoUrlCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub gotoUrlAsync(ByVal userName As String, ByVal PWD As String, ByVal url As String)
            Me.gotoUrlAsync(userName, PWD, url, Nothing)
        End Sub
        
        ''' <summary>
        ''' ExecgotoUrl calls this once on each new ExService, so the delegate cache is filled on
        ''' that first call.
        ''' </summary>
        Public Overloads Sub gotoUrlAsync(ByVal userName As String, ByVal PWD As String, ByVal url As String, ByVal userState As Object)
            If (Me.onBegingotoUrlDelegate Is Nothing) Then
                Me.onBegingotoUrlDelegate = AddressOf Me.OnBegingotoUrl
            End If
            If (Me.onEndgotoUrlDelegate Is Nothing) Then
                Me.onEndgotoUrlDelegate = AddressOf Me.OnEndgotoUrl
            End If
            If (Me.ongotoUrlCompletedDelegate Is Nothing) Then
                Me.ongotoUrlCompletedDelegate = AddressOf Me.OngotoUrlCompleted
            End If
            ' url is the third element, after the credentials; OnBegingotoUrl depends on this
            ' order.
            MyBase.InvokeAsync(Me.onBegingotoUrlDelegate, New Object() {userName, PWD, url}, Me.onEndgotoUrlDelegate, Me.ongotoUrlCompletedDelegate, userState)
        End Sub
    End Class
End Namespace
