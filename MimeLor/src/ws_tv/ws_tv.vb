' Wraps a SOAP web service that returns two strings, a database URL and a channel-logo directory,
' in a client proxy built on SoapHttpClientProtocol. Each operation can be called three ways: a
' blocking call through Invoke, a Begin/End pair over IAsyncResult, or an event-based Async call
' whose completion goes through a private callback that raises a Completed event with a typed args
' object. The endpoint is read from application settings at construction. The Url and
' UseDefaultCredentials properties share a flag, so default credentials switched on automatically
' for a localhost endpoint are switched off again when the URL moves elsewhere.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MimeLor.ws_tv
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ws_tvSoap", [Namespace]:="http://www.mylorvelor.fr/")>  _
    Public Class ws_tv
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' This callback is created on the first get_db_urlAsync call and reused after that. It
        ''' routes completion to Onget_db_urlOperationCompleted.
        ''' </summary>
        Private get_db_urlOperationCompleted As System.Threading.SendOrPostCallback
        
        Private get_channel_logo_directoryOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes true once UseDefaultCredentials is assigned through the property. It stays false
        ''' only when the constructor enabled credentials itself for a localhost endpoint, which
        ''' lets the Url setter undo that automatic choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter below, so the credential check
            ' also runs on this first assignment.
            Me.Url = My.MySettings.Default.MimeLor_ws_tv_ws_tv
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Setting the shadowed property marks the flag true, so the next line must come
                ' after it to record that this choice was automatic. If the two lines were
                ' swapped, the flag would stay true and the Url setter would never reset
                ' credentials.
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
                ' Default credentials are dropped only when all three conditions hold: the current
                ' URL is local, the credentials were never set explicitly, and the new URL is not
                ' local. For example, moving from localhost port 8080 to another host turns them
                ' off, while moving to localhost port 9000 keeps them.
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
                ' Any assignment, even of the current value, counts as explicit and stops the Url
                ' setter from changing credentials later.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event get_db_urlCompleted As get_db_urlCompletedEventHandler
        
        '''<remarks/>
        Public Event get_channel_logo_directoryCompleted As get_channel_logo_directoryCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.mylorvelor.fr/get_db_url", RequestNamespace:="http://www.mylorvelor.fr/", ResponseNamespace:="http://www.mylorvelor.fr/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function get_db_url() As String
            ' The empty Object array is the argument list, because the operation takes no
            ' parameters. The returned string is the first element of the response array.
            Dim results() As Object = Me.Invoke("get_db_url", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function Beginget_db_url(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same call without blocking. The returned IAsyncResult must be passed to
            ' Endget_db_url to read the value.
            Return Me.BeginInvoke("get_db_url", New Object(-1) {}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function Endget_db_url(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke waits for the call if it has not finished and rethrows any error the call
            ' raised.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub get_db_urlAsync()
            Me.get_db_urlAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub get_db_urlAsync(ByVal userState As Object)
            ' The delegate is built once and kept in the field, so repeated calls share it.
            If (Me.get_db_urlOperationCompleted Is Nothing) Then
                Me.get_db_urlOperationCompleted = AddressOf Me.Onget_db_urlOperationCompleted
            End If
            ' userState comes back unchanged in the completed event's args, which lets a caller
            ' tell overlapping calls apart or cancel one through CancelAsync.
            Me.InvokeAsync("get_db_url", New Object(-1) {}, Me.get_db_urlOperationCompleted, userState)
        End Sub
        
        Private Sub Onget_db_urlOperationCompleted(ByVal arg As Object)
            ' get_db_urlCompletedEvent is the backing field Visual Basic creates for the event. It
            ' is Nothing when no handler is attached, and in that case the result is silently
            ' discarded.
            If (Not (Me.get_db_urlCompletedEvent) Is Nothing) Then
                ' InvokeAsync passes an InvokeCompletedEventArgs; its results, error, cancel flag
                ' and user state are copied into the typed event args.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent get_db_urlCompleted(Me, New get_db_urlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.mylorvelor.fr/get_channel_logo_directory", RequestNamespace:="http://www.mylorvelor.fr/", ResponseNamespace:="http://www.mylorvelor.fr/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function get_channel_logo_directory() As String
            Dim results() As Object = Me.Invoke("get_channel_logo_directory", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function Beginget_channel_logo_directory(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("get_channel_logo_directory", New Object(-1) {}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function Endget_channel_logo_directory(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub get_channel_logo_directoryAsync()
            Me.get_channel_logo_directoryAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub get_channel_logo_directoryAsync(ByVal userState As Object)
            If (Me.get_channel_logo_directoryOperationCompleted Is Nothing) Then
                Me.get_channel_logo_directoryOperationCompleted = AddressOf Me.Onget_channel_logo_directoryOperationCompleted
            End If
            Me.InvokeAsync("get_channel_logo_directory", New Object(-1) {}, Me.get_channel_logo_directoryOperationCompleted, userState)
        End Sub
        
        Private Sub Onget_channel_logo_directoryOperationCompleted(ByVal arg As Object)
            ' With no handler attached, no event is raised and the result is discarded.
            If (Not (Me.get_channel_logo_directoryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent get_channel_logo_directoryCompleted(Me, New get_channel_logo_directoryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Passes straight to the base class, using the userState that was given to the
            ' matching Async call.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A null or String.Empty URL counts as not local, so no Uri is built from it.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A malformed or relative string makes the Uri constructor throw, and the exception
            ' reaches whatever code set Url.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub get_db_urlCompletedEventHandler(ByVal sender As Object, ByVal e As get_db_urlCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class get_db_urlCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw response array handed over by the proxy's completion callback; element 0
        ''' is the string.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws instead of returning when the call failed or was cancelled, so a handler
                ' should check Error and Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub get_channel_logo_directoryCompletedEventHandler(ByVal sender As Object, ByVal e As get_channel_logo_directoryCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class get_channel_logo_directoryCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' As in get_db_urlCompletedEventArgs, reading Result after an error or a
                ' cancellation throws rather than returning Nothing.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
