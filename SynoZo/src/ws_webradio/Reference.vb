' Acts as a SOAP client for a remote web service operation that takes no arguments and returns a
' string. The operation can be called synchronously through Invoke or asynchronously through
' InvokeAsync. An asynchronous call ends in a private callback that raises a completion event, and
' that event carries the raw results wrapped in the event-args class at the end of the file. The
' endpoint comes from application settings. A private flag links the Url and UseDefaultCredentials
' properties: for a localhost endpoint on a high port, default credentials are switched on
' automatically and are switched off again when the endpoint moves elsewhere.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ws_webradio
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ws_webradioSoap", [Namespace]:="http://www.mylorvelor.fr")>  _
    Public Class ws_webradio
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first asynchronous call and reused for every later one.
        ''' </summary>
        Private get_logo_directoryOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Stays false only when the constructor enabled default credentials on its own because the
        ''' endpoint was local.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter below, not straight to the base
            ' property.
            Me.Url = Global.SynoZo.My.MySettings.Default.SynoZo_ws_webradio_ws_webradio
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Marked explicit so that later Url changes never reset the credentials setting.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are dropped only when all three conditions hold. For
                ' example, going from localhost:8080 to a remote host disables credentials that
                ' were enabled automatically, but not ones the caller chose.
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
                ' Any caller assignment, even false, stops the Url setter from altering
                ' credentials afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event get_logo_directoryCompleted As get_logo_directoryCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.mylorvelor.fr/get_logo_directory", RequestNamespace:="http://www.mylorvelor.fr", ResponseNamespace:="http://www.mylorvelor.fr", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function get_logo_directory() As String
            ' The operation has no parameters, so an empty argument array is sent. The returned
            ' string is the first element of the results.
            Dim results() As Object = Me.Invoke("get_logo_directory", New Object(-1) {})
            Return CType(results(0), String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub get_logo_directoryAsync()
            Me.get_logo_directoryAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub get_logo_directoryAsync(ByVal userState As Object)
            If (Me.get_logo_directoryOperationCompleted Is Nothing) Then
                Me.get_logo_directoryOperationCompleted = AddressOf Me.Onget_logo_directoryOperationCompleted
            End If
            ' The userState value is handed back in the completion event and is the key that
            ' CancelAsync uses.
            Me.InvokeAsync("get_logo_directory", New Object(-1) {}, Me.get_logo_directoryOperationCompleted, userState)
        End Sub
        
        Private Sub Onget_logo_directoryOperationCompleted(ByVal arg As Object)
            ' When no handler is attached, the completion is silently dropped.
            If (Not (Me.get_logo_directoryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent get_logo_directoryCompleted(Me, New get_logo_directoryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A string that is not an absolute URI makes this constructor throw.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' The host match ignores case, so LOCALHOST matches. Ports below 1024, such as 80,
            ' never count as local.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class get_logo_directoryCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array is kept as received and is only read through Result.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws first if the call failed or was cancelled, so results(0) is read only
                ' after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
