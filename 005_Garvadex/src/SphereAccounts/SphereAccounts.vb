' Wraps a remote SOAP account service in a client proxy, offering five operations (TestAccess,
' AccountFileExist, SetPassword, CreateAccount, SetAccountState), each as a blocking call plus a
' pair of async overloads. A blocking call passes the operation name and an ordered argument array
' to Invoke, then casts the first reply element to Boolean. An async call lazily builds a cached
' callback, hands it to InvokeAsync, and that callback wraps the completion data in a typed
' event-args object and raises the matching Completed event. The constructor reads the service URL
' from application settings. The shadowed Url and UseDefaultCredentials properties share a flag
' that decides whether moving away from a localhost address should switch default credentials back
' off.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SphereAccounts
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/sphere/Service1")>  _
    Partial Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of the five OperationCompleted fields caches the callback delegate for one async
        ''' operation; it is created on the first async call and reused by every later one.
        ''' </summary>
        Private TestAccessOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AccountFileExistOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetPasswordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateAccountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetAccountStateOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once credentials count as chosen, either by a caller through UseDefaultCredentials
        ''' or by the constructor for a non-local URL; while false, the Url setter may undo the
        ''' default credentials the constructor turned on.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The URL comes from application settings. For a localhost URL on port 1024 or higher,
        ''' default credentials are switched on but flagged as implicit, so a later move to another
        ''' address turns them off again. Any other URL marks them explicit, so the Url setter never
        ''' touches them.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.Garvadex_SphereAccounts_Service1
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the address can also reset default credentials.
        ''' </summary>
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
        
        ''' <summary>
        ''' Shadows the base property only so that any assignment, true or false, marks the choice
        ''' as explicit and keeps the Url setter from overriding it.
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
        ''' Each Completed event is raised by the matching On…OperationCompleted callback once its
        ''' async call finishes, and only when at least one handler is attached.
        ''' </summary>
        Public Event TestAccessCompleted As TestAccessCompletedEventHandler
        
        Public Event AccountFileExistCompleted As AccountFileExistCompletedEventHandler
        
        Public Event SetPasswordCompleted As SetPasswordCompletedEventHandler
        
        Public Event CreateAccountCompleted As CreateAccountCompletedEventHandler
        
        Public Event SetAccountStateCompleted As SetAccountStateCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sphere/Service1/TestAccess", RequestNamespace:="http://tempuri.org/sphere/Service1", ResponseNamespace:="http://tempuri.org/sphere/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestAccess() As Boolean
            ' Invoke sends the request and blocks until the reply arrives. The empty array means
            ' the operation takes no arguments, and results(0) holds the returned value.
            Dim results() As Object = Me.Invoke("TestAccess", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub TestAccessAsync()
            ' Passes Nothing as userState, so the completion event cannot tell this call apart
            ' from other pending TestAccess calls.
            Me.TestAccessAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState travels unchanged to the completion event args and is also the key that
        ''' CancelAsync uses to cancel this call.
        ''' </summary>
        Public Overloads Sub TestAccessAsync(ByVal userState As Object)
            If (Me.TestAccessOperationCompleted Is Nothing) Then
                Me.TestAccessOperationCompleted = AddressOf Me.OnTestAccessOperationCompleted
            End If
            Me.InvokeAsync("TestAccess", New Object(-1) {}, Me.TestAccessOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' arg is the InvokeCompletedEventArgs that InvokeAsync hands to the callback; its results,
        ''' error, cancel flag and userState are copied into the typed args that subscribers
        ''' receive.
        ''' </summary>
        Private Sub OnTestAccessOperationCompleted(ByVal arg As Object)
            ' TestAccessCompletedEvent is the hidden backing field that Visual Basic creates for
            ' the event. It is Nothing when nobody has subscribed, in which case the cast and the
            ' raise are skipped.
            If (Not (Me.TestAccessCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TestAccessCompleted(Me, New TestAccessCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sphere/Service1/AccountFileExist", RequestNamespace:="http://tempuri.org/sphere/Service1", ResponseNamespace:="http://tempuri.org/sphere/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AccountFileExist() As Boolean
            Dim results() As Object = Me.Invoke("AccountFileExist", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub AccountFileExistAsync()
            Me.AccountFileExistAsync(Nothing)
        End Sub
        
        Public Overloads Sub AccountFileExistAsync(ByVal userState As Object)
            If (Me.AccountFileExistOperationCompleted Is Nothing) Then
                Me.AccountFileExistOperationCompleted = AddressOf Me.OnAccountFileExistOperationCompleted
            End If
            Me.InvokeAsync("AccountFileExist", New Object(-1) {}, Me.AccountFileExistOperationCompleted, userState)
        End Sub
        
        Private Sub OnAccountFileExistOperationCompleted(ByVal arg As Object)
            If (Not (Me.AccountFileExistCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AccountFileExistCompleted(Me, New AccountFileExistCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sphere/Service1/SetPassword", RequestNamespace:="http://tempuri.org/sphere/Service1", ResponseNamespace:="http://tempuri.org/sphere/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetPassword(ByVal login As String, ByVal md5pass As String) As Boolean
            ' The array order must match the web method's parameter order (login, then md5pass),
            ' because Invoke maps the elements to parameters by position.
            Dim results() As Object = Me.Invoke("SetPassword", New Object() {login, md5pass})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetPasswordAsync(ByVal login As String, ByVal md5pass As String)
            Me.SetPasswordAsync(login, md5pass, Nothing)
        End Sub
        
        Public Overloads Sub SetPasswordAsync(ByVal login As String, ByVal md5pass As String, ByVal userState As Object)
            If (Me.SetPasswordOperationCompleted Is Nothing) Then
                Me.SetPasswordOperationCompleted = AddressOf Me.OnSetPasswordOperationCompleted
            End If
            Me.InvokeAsync("SetPassword", New Object() {login, md5pass}, Me.SetPasswordOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetPasswordOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetPasswordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetPasswordCompleted(Me, New SetPasswordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sphere/Service1/CreateAccount", RequestNamespace:="http://tempuri.org/sphere/Service1", ResponseNamespace:="http://tempuri.org/sphere/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub CreateAccount(ByVal login As String, ByVal md5pass As String, ByVal plevel As Integer)
            ' CreateAccount returns no value, so the result of Invoke is discarded; any fault is
            ' raised as an exception from Invoke.
            Me.Invoke("CreateAccount", New Object() {login, md5pass, plevel})
        End Sub
        
        Public Overloads Sub CreateAccountAsync(ByVal login As String, ByVal md5pass As String, ByVal plevel As Integer)
            Me.CreateAccountAsync(login, md5pass, plevel, Nothing)
        End Sub
        
        Public Overloads Sub CreateAccountAsync(ByVal login As String, ByVal md5pass As String, ByVal plevel As Integer, ByVal userState As Object)
            If (Me.CreateAccountOperationCompleted Is Nothing) Then
                Me.CreateAccountOperationCompleted = AddressOf Me.OnCreateAccountOperationCompleted
            End If
            Me.InvokeAsync("CreateAccount", New Object() {login, md5pass, plevel}, Me.CreateAccountOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateAccountOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateAccountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' With no return value there is nothing to wrap, so the plain
                ' AsyncCompletedEventArgs is used and handlers get only Error, Cancelled and
                ' UserState.
                RaiseEvent CreateAccountCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sphere/Service1/SetAccountState", RequestNamespace:="http://tempuri.org/sphere/Service1", ResponseNamespace:="http://tempuri.org/sphere/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetAccountState(ByVal login As String, ByVal isblocked As Boolean, ByVal isjailed As Boolean, ByVal plevel As Integer) As Boolean
            ' Four arguments in the order login, isblocked, isjailed, plevel; the Boolean reply is
            ' returned as-is.
            Dim results() As Object = Me.Invoke("SetAccountState", New Object() {login, isblocked, isjailed, plevel})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetAccountStateAsync(ByVal login As String, ByVal isblocked As Boolean, ByVal isjailed As Boolean, ByVal plevel As Integer)
            Me.SetAccountStateAsync(login, isblocked, isjailed, plevel, Nothing)
        End Sub
        
        Public Overloads Sub SetAccountStateAsync(ByVal login As String, ByVal isblocked As Boolean, ByVal isjailed As Boolean, ByVal plevel As Integer, ByVal userState As Object)
            If (Me.SetAccountStateOperationCompleted Is Nothing) Then
                Me.SetAccountStateOperationCompleted = AddressOf Me.OnSetAccountStateOperationCompleted
            End If
            Me.InvokeAsync("SetAccountState", New Object() {login, isblocked, isjailed, plevel}, Me.SetAccountStateOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetAccountStateOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetAccountStateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetAccountStateCompleted(Me, New SetAccountStateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes the userState given to an earlier …Async call to the base class, which cancels
        ''' the matching pending call; its Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Handler signature for TestAccessCompleted; e.Result holds the returned Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub TestAccessCompletedEventHandler(ByVal sender As Object, ByVal e As TestAccessCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class TestAccessCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the reply values taken from InvokeCompletedEventArgs; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws if the call failed or was cancelled, so results(0) is read only for a
                ' completed call. When Error is set, the results array may hold no usable value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub AccountFileExistCompletedEventHandler(ByVal sender As Object, ByVal e As AccountFileExistCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class AccountFileExistCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the reply values for AccountFileExist; Result reads element 0 only after the error
        ''' and cancel check.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub SetPasswordCompletedEventHandler(ByVal sender As Object, ByVal e As SetPasswordCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetPasswordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the reply values for SetPassword; Result reads element 0 only after the error and
        ''' cancel check.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Uses the base AsyncCompletedEventArgs because CreateAccount has no return value to expose.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub CreateAccountCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub SetAccountStateCompletedEventHandler(ByVal sender As Object, ByVal e As SetAccountStateCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetAccountStateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the reply values for SetAccountState; Result reads element 0 only after the error
        ''' and cancel check.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
End Namespace
