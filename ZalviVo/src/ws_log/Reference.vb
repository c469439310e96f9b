' SOAP client proxy for a web service with two operations, log and unlog, which take no arguments
' and return nothing. Each operation can be called in three ways: blocking, through a Begin/End
' pair, or through the Async overloads, which raise logCompleted or unlogCompleted when the call
' finishes. The constructor reads the service address from the application settings. The shadowing
' Url and UseDefaultCredentials properties work together: default credentials that were switched
' on automatically for a local address are switched off again when Url moves elsewhere, unless a
' caller has set them.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ws_log
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ws_logSoap", [Namespace]:="http://www.services-host.example/")>  _
    Partial Public Class ws_log
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The completion callbacks are created the first time the Async overloads run and are
        ''' reused afterwards.
        ''' </summary>
        Private logOperationCompleted As System.Threading.SendOrPostCallback
        
        Private unlogOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is False only while UseDefaultCredentials still holds the value the constructor
        ''' chose for a local address.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            Me.Url = Global.ZalviVo.My.MySettings.Default.ZalviVo_ws_log_ws_log
            ' A localhost address on port 1024 or above turns default credentials on. The flag is
            ' reset to False just after, because the UseDefaultCredentials setter marks every
            ' assignment as explicit. Any other address is marked explicit at once, so later Url
            ' changes leave the credentials alone.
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
                ' Credentials are cleared only when Url moves from a local address to a non-local
                ' one and no caller has set them. For example, moving from localhost:8080 to a
                ' remote host clears them, while moving between two local addresses keeps them.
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
                ' Any assignment by a caller, even one that repeats the current value, stops Url
                ' from changing the credentials later.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event logCompleted As logCompletedEventHandler
        
        '''<remarks/>
        Public Event unlogCompleted As unlogCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.services-host.example/log", RequestNamespace:="http://www.services-host.example/", ResponseNamespace:="http://www.services-host.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub log()
            ' Blocks until the reply arrives; the empty array means the request carries no
            ' parameters.
            Me.Invoke("log", New Object(-1) {})
        End Sub
        
        '''<remarks/>
        Public Function Beginlog(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Returns at once; Endlog must be called with the returned result to finish the call
            ' and surface any error.
            Return Me.BeginInvoke("log", New Object(-1) {}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Sub Endlog(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logAsync()
            Me.logAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logAsync(ByVal userState As Object)
            If (Me.logOperationCompleted Is Nothing) Then
                ' The delegate is created once and reused by later calls.
                Me.logOperationCompleted = AddressOf Me.OnlogOperationCompleted
            End If
            ' userState comes back in the completion arguments, so a caller can tell concurrent
            ' calls apart.
            Me.InvokeAsync("log", New Object(-1) {}, Me.logOperationCompleted, userState)
        End Sub
        
        Private Sub OnlogOperationCompleted(ByVal arg As Object)
            ' With no subscribers the result is dropped; otherwise the error, the cancellation
            ' flag and the user state are copied into the raised event.
            If (Not (Me.logCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent logCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.services-host.example/unlog", RequestNamespace:="http://www.services-host.example/", ResponseNamespace:="http://www.services-host.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub unlog()
            ' Same pattern as log, applied to the unlog operation.
            Me.Invoke("unlog", New Object(-1) {})
        End Sub
        
        '''<remarks/>
        Public Function Beginunlog(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("unlog", New Object(-1) {}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Sub Endunlog(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub unlogAsync()
            Me.unlogAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub unlogAsync(ByVal userState As Object)
            If (Me.unlogOperationCompleted Is Nothing) Then
                Me.unlogOperationCompleted = AddressOf Me.OnunlogOperationCompleted
            End If
            Me.InvokeAsync("unlog", New Object(-1) {}, Me.unlogOperationCompleted, userState)
        End Sub
        
        Private Sub OnunlogOperationCompleted(ByVal arg As Object)
            If (Not (Me.unlogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent unlogCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class to cancel a pending Async call that matches userState.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for a non-empty address whose host is localhost, in any letter case,
        ''' and whose port is at least 1024. For example, localhost on port 8080 gives True and the
        ''' same host on port 80 gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A non-empty string that is not an absolute URI makes this constructor throw.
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
    Public Delegate Sub logCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub unlogCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
End Namespace
