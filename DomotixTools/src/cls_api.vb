Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Windows API calls shared by the parts: windows, keyboard hooks, drives and GDI.
''' </summary>
Public Class cls_api

    Public Const HC_ACTION As Integer = 0
    Public Const WH_KEYBOARD As Integer = 2
    Public Const WH_KEYBOARD_LL As Integer = 13
    Private Const GWL_STYLE As Integer = -16
    Private Const WS_CAPTION As Integer = &HC00000
    Private Const WS_THICKFRAME As Integer = &H40000

    Public Delegate Function KeyboardHookDelegate(ByVal Code As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    Private Delegate Function EnumWindowsProc(ByVal hwnd As IntPtr, ByVal lParam As IntPtr) As Boolean

    <DllImport("user32", EntryPoint:="FindWindowA", CharSet:=CharSet.Ansi)> _
    Private Shared Function FindWindowA(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function
    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Integer
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Boolean
    Public Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    Public Declare Function MoveWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer
    Public Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As KeyboardHookDelegate, ByVal hmod As IntPtr, ByVal dwThreadId As Integer) As Integer
    Public Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As Integer) As Integer
    ' lParam is handed on by reference, so the next hook gets the lParam the hook itself received.
    Public Declare Function CallNextHookEx Lib "user32" (ByVal hHook As Integer, ByVal nCode As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    Private Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean
    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As IntPtr, ByVal lpString As StringBuilder, ByVal cch As Integer) As Integer
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Integer
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal nDrive As String) As Integer
    Public Declare Function WNetGetConnection Lib "mpr" Alias "WNetGetConnectionA" (ByVal lpszLocalName As String, ByVal lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer
    Public Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Boolean

    <DllImport("mscoree.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function GetCORSystemDirectory(ByVal pbuffer As StringBuilder, ByVal cchBuffer As Integer, ByRef dwlength As Integer) As Integer
    End Function

    ''' <summary>
    ''' Window whose class or title is given (Nothing matches any); the names are taken ByRef, as
    ''' callers written for the Declare form pass them.
    ''' </summary>
    Public Shared Function FindWindow(ByRef lpClassName As String, ByRef lpWindowName As String) As IntPtr
        Return FindWindowA(lpClassName, lpWindowName)
    End Function

    ''' <summary>
    ''' Title of the first titled top-level window of a process, "" when it has none yet (what
    ''' Process.MainWindowTitle gives on Windows, and Mono does not).
    ''' </summary>
    Public Shared Function get_main_window_title(ByVal e_process_id As Integer) As String
        Dim r_title As New StringBuilder(256)
        EnumWindows(Function(l_hwnd, l_param)
                        Dim l_id As Integer
                        GetWindowThreadProcessId(l_hwnd, l_id)
                        If l_id = e_process_id Then GetWindowText(l_hwnd, r_title, r_title.Capacity)
                        Return r_title.Length = 0
                    End Function, IntPtr.Zero)
        Return r_title.ToString
    End Function

    ''' <summary>
    ''' Removes the title bar and the sizing border of a window.
    ''' </summary>
    Public Shared Sub hide_window_bar(ByVal e_handle As IntPtr)
        Dim l_style As Integer = GetWindowLong(e_handle, GWL_STYLE)
        SetWindowLong(e_handle, GWL_STYLE, l_style And Not (WS_CAPTION Or WS_THICKFRAME))
    End Sub

End Class
