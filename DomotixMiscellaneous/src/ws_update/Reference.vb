' SOAP client for the update web service, built on SoapHttpClientProtocol. cls_version_info is the
' XML-serialized record a query returns: version, description, zip download URL, date and release
' type. ws_update offers get_version as a blocking call and as an asynchronous call. The
' asynchronous call reports completion through the get_versionCompleted event, carrying a
' get_versionCompletedEventArgs. The service URL comes from application settings, and default
' credentials are turned on automatically only for a service on localhost.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ws_update
    
    ''' <summary>
    ''' Serializable data record whose properties map to XML elements in the service namespace; the
    ''' update module parses version with System.Version, so it must be in dotted numeric form.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.home-updates.example/")>  _
    Public Class cls_version_info
        
        Private versionField As String
        
        Private descriptionField As String
        
        Private zip_urlField As String
        
        Private dateField As Date
        
        Private typeField As String
        
        Public Property version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
        
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        Public Property zip_url() As String
            Get
                Return Me.zip_urlField
            End Get
            Set
                Me.zip_urlField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The property name is bracketed because Date is a Visual Basic keyword.
        ''' </summary>
        Public Property [date]() As Date
            Get
                Return Me.dateField
            End Get
            Set
                Me.dateField = value
            End Set
        End Property
        
        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Proxy for the service binding; each call is sent as a SOAP request to Url.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ws_updateSoap", [Namespace]:="http://www.home-updates.example/")>  _
    Public Class ws_update
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Private get_versionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials counts as an explicit choice, so that the Url
        ''' setter does not undo it.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' For a localhost URL on port 1024 or above, default credentials are turned on but marked
        ''' as not explicit, so a later switch to a non-local URL turns them off again. For any
        ''' other URL the flag is marked explicit and credentials are left unchanged.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.DomotixMiscellaneous.My.MySettings.Default.DomotixMiscellaneous_ws_update_ws_update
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
                ' Default credentials are dropped only when moving from a local URL to a non-local
                ' one while they are still the automatic setting from the constructor.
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
                ' Any assignment by a caller counts as explicit, so later Url changes leave it
                ' alone.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event get_versionCompleted As get_versionCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.home-updates.example/get_version", RequestNamespace:="http://www.home-updates.example/", ResponseNamespace:="http://www.home-updates.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function get_version(ByVal e_type As String) As cls_version_info
            Dim results() As Object = Me.Invoke("get_version", New Object() {e_type})
            Return CType(results(0),cls_version_info)
        End Function
        
        Public Overloads Sub get_versionAsync(ByVal e_type As String)
            Me.get_versionAsync(e_type, Nothing)
        End Sub
        
        Public Overloads Sub get_versionAsync(ByVal e_type As String, ByVal userState As Object)
            ' The completion callback is created on the first asynchronous call and reused
            ' afterwards; userState lets a caller tell concurrent calls apart when they complete.
            If (Me.get_versionOperationCompleted Is Nothing) Then
                Me.get_versionOperationCompleted = AddressOf Me.Onget_versionOperationCompleted
            End If
            Me.InvokeAsync("get_version", New Object() {e_type}, Me.get_versionOperationCompleted, userState)
        End Sub
        
        Private Sub Onget_versionOperationCompleted(ByVal arg As Object)
            ' The event is raised only when a handler is attached; get_versionCompletedEvent is
            ' the delegate field that Visual Basic creates for the event.
            If (Not (Me.get_versionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent get_versionCompleted(Me, New get_versionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' A URL counts as local only when its host is localhost, compared without regard to case,
        ''' and its port is 1024 or above. Host localhost on port 8080 is local, but on port 80 it
        ''' is not, and a null or empty URL returns False before parsing.
        ''' </summary>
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
    ''' Carries the raw result array together with the error, cancel flag and user state of one
    ''' asynchronous call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class get_versionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As cls_version_info
            Get
                ' The Result getter rethrows the call's error, or throws on cancellation, instead
                ' of returning a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cls_version_info)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Signature that handlers of get_versionCompleted must match.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub get_versionCompletedEventHandler(ByVal sender As Object, ByVal e As get_versionCompletedEventArgs)
    
End Namespace
