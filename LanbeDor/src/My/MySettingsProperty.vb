' Exposes the shared MySettings.Default instance as My.Settings; HideModuleName lets callers write
' My.Settings without naming this module, and each read returns that same instance.
Option Strict On
Option Explicit On

Imports System

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleName(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.LanbeDor.My.MySettings
            Get
                Return Global.LanbeDor.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
