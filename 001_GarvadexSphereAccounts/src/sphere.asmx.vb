' Client proxy that calls a remote SOAP web service for account operations: probing access,
' checking an account file, setting a password, creating an account and changing an account's
' blocked, jailed and level state. Each operation has a blocking form that calls Invoke and casts
' the first returned element. It also has an Async pair that hands the same argument array to
' InvokeAsync with a completion callback, and that callback wraps the outcome in a per-operation
' event-args object and raises the matching Completed event. The endpoint URL comes from
' application settings. The Url and UseDefaultCredentials properties share a flag that decides
' whether default credentials are dropped when the URL moves off a localhost address.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' Binding for every operation below. Invoke and InvokeAsync find each operation's SOAP metadata by
''' the method-name string they are given, so that string must match the name of the attributed
''' method, and the argument array must follow that method's parameter order.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/sphere/Service1")>  _
Public Class Service1
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' One cached completion callback per operation, created on the first async call of that
    ''' operation and reused for every later one.
    ''' </summary>
    Private TestAccessOperationCompleted As System.Threading.SendOrPostCallback
    
    Private AccountFileExistOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SetPasswordOperationCompleted As System.Threading.SendOrPostCallback
    
    Private CreateAccountOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SetAccountStateOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' True once a caller assigns UseDefaultCredentials, or when the constructor found a non-local
    ''' URL. While it stays false, moving Url from a local address to a non-local one switches
    ''' default credentials off again.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    Public Sub New()
        MyBase.New
        Me.Url = Global.Garvadex.SphereAccounts.My.MySettings.Default.Garvadex_SphereAccounts_Service1
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            ' Setting the shadowed property marks the choice as explicit, so the next line must
            ' come after it to clear the flag again. The credentials are then treated as an
            ' automatic default that a later Url change may undo.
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
            ' Drops default credentials only when they were turned on automatically for a local
            ' address and the new address is not local. E.g. a settings URL on host localhost,
            ' port 8080, gets default credentials; later assigning a URL on another host, or on
            ' localhost port 80, turns them off. After any explicit UseDefaultCredentials
            ' assignment the setter leaves them as set.
            If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                MyBase.UseDefaultCredentials = false
            End If
            ' Stored after the check, because the check compares the old base URL against the
            ' incoming value.
            MyBase.Url = value
        End Set
    End Property
    
    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set
            MyBase.UseDefaultCredentials = value
            ' Recording the explicit choice stops the Url setter from overriding it later.
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    ''' <summary>
    ''' Raised only from the private completion callbacks, which test the event's implicit backing
    ''' field, such as TestAccessCompletedEvent, for Nothing before building event args.
    ''' </summary>
    Public Event TestAccessCompleted As TestAccessCompletedEventHandler
    
    Public Event AccountFileExistCompleted As AccountFileExistCompletedEventHandler
    
    Public Event SetPasswordCompleted As SetPasswordCompletedEventHandler
    
    Public Event CreateAccountCompleted As CreateAccountCompletedEventHandler
    
    Public Event SetAccountStateCompleted As SetAccountStateCompletedEventHandler
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sphere/Service1/TestAccess", RequestNamespace:="http://tempuri.org/sphere/Service1", ResponseNamespace:="http://tempuri.org/sphere/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function TestAccess() As Boolean
        ' An empty argument array sends a request with no parameters. Invoke returns the decoded
        ' response values, and element 0 holds the Boolean return.
        Dim results() As Object = Me.Invoke("TestAccess", New Object(-1) {})
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub TestAccessAsync()
        Me.TestAccessAsync(Nothing)
    End Sub
    
    Public Overloads Sub TestAccessAsync(ByVal userState As Object)
        ' The delegate is built once and reused, so repeated async calls share one callback
        ' instance.
        If (Me.TestAccessOperationCompleted Is Nothing) Then
            Me.TestAccessOperationCompleted = AddressOf Me.OnTestAccessOperationCompleted
        End If
        ' Returns at once. The callback later receives an InvokeCompletedEventArgs carrying
        ' results, error, cancellation and the userState passed here.
        Me.InvokeAsync("TestAccess", New Object(-1) {}, Me.TestAccessOperationCompleted, userState)
    End Sub
    
    Private Sub OnTestAccessOperationCompleted(ByVal arg As Object)
        ' With no handler attached, the outcome, including any error, is discarded without notice.
        If (Not (Me.TestAccessCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The handler reads the outcome through the Result property, which throws instead of
            ' returning if Error is set or the call was cancelled.
            RaiseEvent TestAccessCompleted(Me, New TestAccessCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sphere/Service1/AccountFileExist", RequestNamespace:="http://tempuri.org/sphere/Service1", ResponseNamespace:="http://tempuri.org/sphere/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function AccountFileExist() As Boolean
        ' Same pattern as TestAccess: no parameters, with the Boolean read from the first result
        ' element.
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
        ' login and md5pass are sent in this order under this method's parameter names; the
        ' md5pass value is passed exactly as given, with no transformation here.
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
        ' No return value, so the result array is ignored; a fault reported by the service
        ' surfaces as an exception thrown from Invoke.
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
            ' With no result to expose, plain AsyncCompletedEventArgs carries only error,
            ' cancellation and user state, which is why CreateAccountCompletedEventHandler takes
            ' that base type.
            RaiseEvent CreateAccountCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/sphere/Service1/SetAccountState", RequestNamespace:="http://tempuri.org/sphere/Service1", ResponseNamespace:="http://tempuri.org/sphere/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SetAccountState(ByVal login As String, ByVal isblocked As Boolean, ByVal isjailed As Boolean, ByVal plevel As Integer) As Boolean
        ' The four values are boxed into the array in declared order. Element 0 of the response is
        ' cast back to Boolean as in the other Boolean operations.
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
    ''' Cancels the pending async call that was started with the same userState object. Its
    ''' completion then reports Cancelled, so reading Result on that event throws.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
    
    ''' <summary>
    ''' Treats a URL as local only when its host is localhost, compared without regard to case, and
    ''' its port is 1024 or above. Nothing or an empty string gives False before any parsing.
    ''' </summary>
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        ' A relative or malformed string makes the Uri constructor throw UriFormatException, which
        ' then propagates out of the constructor or the Url setter.
        Dim wsUri As System.Uri = New System.Uri(url)
        ' E.g. port 8080 on LOCALHOST gives True. Port 80 on localhost, or any port on another
        ' host name, including a loopback IP literal, gives False.
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

''' <summary>
''' Event data for TestAccess completion, holding the raw result array handed over by the completion
''' callback.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class TestAccessCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The array from InvokeCompletedEventArgs.Results; element 0 is the service's Boolean return.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Boolean
        Get
            ' Throws when the call failed or was cancelled, so element 0 is only read after a
            ' successful call.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Same shape as TestAccessCompletedEventArgs, carrying the Boolean result of AccountFileExist.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class AccountFileExistCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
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
''' Same shape as TestAccessCompletedEventArgs, carrying the Boolean result of SetPassword.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SetPasswordCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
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
''' Same shape as TestAccessCompletedEventArgs, carrying the Boolean result of SetAccountState.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SetAccountStateCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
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
''' Handler signature for TestAccessCompleted; sender is the Service1 instance that raised the
''' event.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
Public Delegate Sub TestAccessCompletedEventHandler(ByVal sender As Object, ByVal e As TestAccessCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
Public Delegate Sub AccountFileExistCompletedEventHandler(ByVal sender As Object, ByVal e As AccountFileExistCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
Public Delegate Sub SetPasswordCompletedEventHandler(ByVal sender As Object, ByVal e As SetPasswordCompletedEventArgs)

''' <summary>
''' Takes the base AsyncCompletedEventArgs because CreateAccount returns no value to wrap.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
Public Delegate Sub CreateAccountCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
Public Delegate Sub SetAccountStateCompletedEventHandler(ByVal sender As Object, ByVal e As SetAccountStateCompletedEventArgs)
