' Client proxy for a SOAP web service over HTTP, exposing three RPC-style operations:
' get_last_version, log_connection and log_error. Each operation comes as a blocking call plus a
' Begin/End pair for asynchronous use. All of them go through the base class's Invoke, BeginInvoke
' and EndInvoke, passing the operation name and an argument array. Results come back as an object
' array whose first element is cast to String. The endpoint is fixed in the constructor and can be
' changed through Url before any call.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ws_server
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, and the binding attribute
    ''' ties the class to the named service binding and namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="vprog_webserviceBinding", [Namespace]:="http://www.service-host.example/ws/")>  _
    Public Class vprog_webservice
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' Every call is sent to this endpoint; assigning Url after construction redirects
            ' later calls.
            Me.Url = "http://www.service-host.example/ws/webservice.php"
        End Sub
        
        ''' <summary>
        ''' The attribute supplies the SOAPAction and empty request and response namespaces, so the
        ''' message elements are sent unqualified.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.service-host.example/ws/webservice.php/get_last_version", RequestNamespace:="", ResponseNamespace:="")>  _
        Public Function get_last_version() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' The empty argument array sends a request with no parameters; a SOAP fault returned
            ' by the server surfaces as an exception from Invoke.
            Dim results() As Object = Me.Invoke("get_last_version", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts the call without blocking; the callback runs on completion, and the IAsyncResult
        ''' must be passed to Endget_last_version to obtain the string.
        ''' </summary>
        Public Function Beginget_last_version(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("get_last_version", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Endget_last_version(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke waits if the call has not yet finished and rethrows any error raised
            ' during it.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.service-host.example/ws/webservice.php/log_connection", RequestNamespace:="", ResponseNamespace:="")>  _
        Public Function log_connection() As <System.Xml.Serialization.SoapElementAttribute("return")> String
            Dim results() As Object = Me.Invoke("log_connection", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function Beginlog_connection(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("log_connection", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Endlog_connection(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://www.service-host.example/ws/webservice.php/log_error", RequestNamespace:="", ResponseNamespace:="")>  _
        Public Function log_error(ByVal txt As String) As <System.Xml.Serialization.SoapElementAttribute("return")> String
            ' txt is sent as the operation's only parameter.
            Dim results() As Object = Me.Invoke("log_error", New Object() {txt})
            Return CType(results(0),String)
        End Function
        
        Public Function Beginlog_error(ByVal txt As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("log_error", New Object() {txt}, callback, asyncState)
        End Function
        
        Public Function Endlog_error(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
