' A SOAP client for an authentication web service with three operations: Ping, GetChallenge, which
' sends a user name and returns a string, and ChallengeResponse, which sends a user name and a
' response string and returns a string plus a Boolean. Each operation has a blocking form that
' goes through Invoke and reads the returned object array, and async forms that go through
' InvokeAsync. On completion, the async forms use a lazily created callback that repackages the
' framework result and raises the matching event. The Url and UseDefaultCredentials properties
' hide the base ones so they can share a flag. That flag records whether credentials were chosen
' explicitly, which decides whether moving off a localhost endpoint turns default credentials off.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace lorsadexAuthentication
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="lorsadexAuthenticationSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class lorsadexAuthentication
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for async Ping. It stays Nothing until the first PingAsync call and
        ''' is reused after that.
        ''' </summary>
        Private PingOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetChallengeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ChallengeResponseOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' While this is False, the Url setter may turn default credentials off. Any assignment
        ''' through the UseDefaultCredentials property sets it True for good.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' The endpoint comes from application settings and is assigned through the shadowing
            ' Url setter, not the base property.
            Me.Url = My.MySettings.Default.velveRex_lorsadexAuthentication_lorsadexAuthentication
            ' A localhost endpoint on a high port gets default credentials. It is still marked as
            ' not explicit, so a later switch to a remote Url can undo it.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint, marking the choice explicit stops the Url setter from
                ' ever changing UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' For example, a proxy constructed against localhost on port 8080 and then pointed
                ' at a remote host meets all three conditions, so default credentials are dropped.
                ' If the caller had set UseDefaultCredentials itself, the flag is True and the
                ' setting is kept.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new address is stored only after the check, because the check reads the old
                ' address through MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Even assigning the current value counts as an explicit choice.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event PingCompleted As PingCompletedEventHandler
        
        '''<remarks/>
        Public Event GetChallengeCompleted As GetChallengeCompletedEventHandler
        
        '''<remarks/>
        Public Event ChallengeResponseCompleted As ChallengeResponseCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Ping", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub Ping()
            ' Ping takes no parameters, so a zero-length array is sent, and the returned results
            ' are ignored.
            Me.Invoke("Ping", New Object(-1) {})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PingAsync()
            Me.PingAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PingAsync(ByVal userState As Object)
            ' The delegate is built once and cached, so repeated async calls do not allocate a new
            ' one.
            If (Me.PingOperationCompleted Is Nothing) Then
                Me.PingOperationCompleted = AddressOf Me.OnPingOperationCompleted
            End If
            ' This returns at once. The outcome arrives later through OnPingOperationCompleted.
            Me.InvokeAsync("Ping", New Object(-1) {}, Me.PingOperationCompleted, userState)
        End Sub
        
        Private Sub OnPingOperationCompleted(ByVal arg As Object)
            ' PingCompletedEvent is the backing field of the PingCompleted event and is Nothing
            ' when no handler is attached, in which case the completion is dropped.
            If (Not (Me.PingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors and cancellation are handed to the handler inside the event args rather
                ' than thrown here.
                RaiseEvent PingCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetChallenge", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetChallenge(ByVal User As String) As String
            ' The single return value is at index 0 of the results array.
            Dim results() As Object = Me.Invoke("GetChallenge", New Object() {User})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetChallengeAsync(ByVal User As String)
            Me.GetChallengeAsync(User, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetChallengeAsync(ByVal User As String, ByVal userState As Object)
            If (Me.GetChallengeOperationCompleted Is Nothing) Then
                Me.GetChallengeOperationCompleted = AddressOf Me.OnGetChallengeOperationCompleted
            End If
            ' userState identifies this call among concurrent ones, and the same object must be
            ' passed to CancelAsync to cancel it.
            Me.InvokeAsync("GetChallenge", New Object() {User}, Me.GetChallengeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetChallengeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetChallengeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole results array is passed along, and
                ' GetChallengeCompletedEventArgs.Result reads index 0 from it.
                RaiseEvent GetChallengeCompleted(Me, New GetChallengeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ChallengeResponse", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ChallengeResponse(ByVal User As String, ByVal TOKEN_Response As String, ByRef TOKEN_OK As Boolean) As String
            ' TOKEN_OK is sent as an input as well. The results hold the return string at index 0
            ' and the returned flag at index 1.
            Dim results() As Object = Me.Invoke("ChallengeResponse", New Object() {User, TOKEN_Response, TOKEN_OK})
            ' The caller's ByRef variable is overwritten with the flag the service sent back.
            TOKEN_OK = CType(results(1),Boolean)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ChallengeResponseAsync(ByVal User As String, ByVal TOKEN_Response As String, ByVal TOKEN_OK As Boolean)
            Me.ChallengeResponseAsync(User, TOKEN_Response, TOKEN_OK, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ChallengeResponseAsync(ByVal User As String, ByVal TOKEN_Response As String, ByVal TOKEN_OK As Boolean, ByVal userState As Object)
            If (Me.ChallengeResponseOperationCompleted Is Nothing) Then
                Me.ChallengeResponseOperationCompleted = AddressOf Me.OnChallengeResponseOperationCompleted
            End If
            ' Here TOKEN_OK is passed by value, so the service's updated flag is available only
            ' through the TOKEN_OK property of the event args.
            Me.InvokeAsync("ChallengeResponse", New Object() {User, TOKEN_Response, TOKEN_OK}, Me.ChallengeResponseOperationCompleted, userState)
        End Sub
        
        Private Sub OnChallengeResponseOperationCompleted(ByVal arg As Object)
            If (Not (Me.ChallengeResponseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array goes through unchanged, and
                ' ChallengeResponseCompletedEventArgs reads both values from it.
                RaiseEvent ChallengeResponseCompleted(Me, New ChallengeResponseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' This cancels the pending async call that was started with the same userState object.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only when the address names localhost on a port of 1024 or above. For
        ''' example, localhost on port 8080 gives True, while localhost on port 80 gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing is caught here before parsing, because the Uri constructor cannot accept it.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address throws at this point instead of returning False.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' The host match ignores case, so LOCALHOST counts, but a numeric loopback address
            ' does not.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub PingCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetChallengeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The array InvokeAsync produced; index 0 holds the challenge string.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' This throws if the call failed or was cancelled, so Result is readable only
                ' after success.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub GetChallengeCompletedEventHandler(ByVal sender As Object, ByVal e As GetChallengeCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ChallengeResponseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The array InvokeAsync produced; index 0 holds the returned string and index 1 the
        ''' TOKEN_OK flag.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' This throws the stored error, or reports cancellation, before any result is
                ' read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        '''<remarks/>
        Public ReadOnly Property TOKEN_OK() As Boolean
            Get
                ' The same check as in Result applies, so a failed call cannot yield a default
                ' False that looks like a real answer.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
    Public Delegate Sub ChallengeResponseCompletedEventHandler(ByVal sender As Object, ByVal e As ChallengeResponseCompletedEventArgs)
End Namespace
