' Declares the delegate type for handlers of the completed event of the web service's
' get_logo_directory call.
Option Strict On
Option Explicit On

Imports System

Namespace ws_webradio
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")> _
    Public Delegate Sub get_logo_directoryCompletedEventHandler(ByVal sender As Object, ByVal e As get_logo_directoryCompletedEventArgs)
    
End Namespace
