Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ws_skin
    
    ''' <summary>
    ''' SOAP client for the skin catalogue. The endpoint comes from application settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ws_skinSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ws_skin
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Private get_listOperationCompleted As System.Threading.SendOrPostCallback
        
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' A local endpoint gets default credentials automatically. This is recorded as not
        ''' explicit, so a later Url change can withdraw them.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.Lorvelor_ws_skin_ws_skin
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
                ' Moving from an automatically credentialed local URL to a non-local one turns
                ' default credentials off, so they are not sent to the remote host.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, so the explicit flag stays unset.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment here marks the choice as explicit, so later Url changes no longer
        ''' override it.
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
        
        Public Event get_listCompleted As get_listCompletedEventHandler
        
        ''' <summary>
        ''' Blocking call. Network or SOAP faults surface as exceptions, which
        ''' load_skins_from_internet catches and logs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/get_list", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function [get_list]() As cls_skin()
            Dim results() As Object = Me.Invoke("get_list", New Object(-1) {})
            Return CType(results(0),cls_skin())
        End Function
        
        Public Overloads Sub get_listAsync()
            Me.get_listAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' The completion delegate is created once and reused for every asynchronous call.
        ''' </summary>
        Public Overloads Sub get_listAsync(ByVal userState As Object)
            If (Me.get_listOperationCompleted Is Nothing) Then
                Me.get_listOperationCompleted = AddressOf Me.Onget_listOperationCompleted
            End If
            Me.InvokeAsync("get_list", New Object(-1) {}, Me.get_listOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises get_listCompleted only when someone has subscribed. Errors and cancellation
        ''' travel inside the event arguments.
        ''' </summary>
        Private Sub Onget_listOperationCompleted(ByVal arg As Object)
            If (Not (Me.get_listCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent get_listCompleted(Me, New get_listCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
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
    ''' Catalogue entry as received over SOAP. version and date arrive as text, not as numbers or
    ''' dates.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class cls_skin
        
        Private idField As Integer
        
        Private nameField As String
        
        Private img_urlField As String
        
        Private authorField As String
        
        Private versionField As String
        
        Private zip_urlField As String
        
        Private descriptionField As String
        
        Private dateField As String
        
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property img_url() As String
            Get
                Return Me.img_urlField
            End Get
            Set
                Me.img_urlField = value
            End Set
        End Property
        
        Public Property author() As String
            Get
                Return Me.authorField
            End Get
            Set
                Me.authorField = value
            End Set
        End Property
        
        Public Property version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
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
        
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        Public Property [date]() As String
            Get
                Return Me.dateField
            End Get
            Set
                Me.dateField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class get_listCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Rethrows the call's error, or reports cancellation, before reading the results.
        ''' </summary>
        Public ReadOnly Property Result() As cls_skin()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cls_skin())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Signature for get_listCompleted handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub get_listCompletedEventHandler(ByVal sender As Object, ByVal e As get_listCompletedEventArgs)
End Namespace
