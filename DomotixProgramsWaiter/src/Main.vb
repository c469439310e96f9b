' Polls until no top-level window titled as the first argument exists, then launches the command
' given as the second argument.
Imports System.Windows.Forms

Module main

    Dim window_name As IntPtr
    Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As IntPtr

    Public Sub Main(ByVal CmdArgs() As String)
        Dim domotixpath As String
        Dim window_handle As IntPtr
        Dim windowname As String

        If CmdArgs.Length > 0 Then
            windowname = CmdArgs(0)
        End If
        ' A missing argument leaves the String as Nothing, which compares equal to "" here.
        If windowname = "" Then
            MsgBox("Impossible d'identifier le nom de la fenetre")
            Exit Sub
        End If
        If CmdArgs.Length > 1 Then
            domotixpath = CmdArgs(1)
        End If
        If domotixpath = "" Then
            MsgBox("Impossible d'identifier le chemin de domotix")
            Exit Sub
        End If
        ' A null class name makes FindWindow match by window title only.
        window_handle = FindWindow(vbNullString, windowname)


        ' Rechecks every second; if the window is already absent, the loop is skipped and the
        ' launch happens at once.
        While Not window_handle.Equals(IntPtr.Zero)
            window_handle = FindWindow(vbNullString, windowname)
            Application.DoEvents()
            Threading.Thread.Sleep(1000)
        End While
        Shell(domotixpath)
    End Sub

End Module
