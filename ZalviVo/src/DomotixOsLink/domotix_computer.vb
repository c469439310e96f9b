Imports System.Runtime.InteropServices

Namespace DomotixOsLink
    ''' <summary>
    ''' Built-in module "domotix_computer": turns the computer off or puts it to sleep through the
    ''' Windows API, after enabling the shutdown privilege that both calls need.
    ''' </summary>
    Public Class domotix_computer
        Inherits ZalviVo.DomotixModules.cls_module

        Private Const EWX_SHUTDOWN As Integer = &H1
        Private Const EWX_POWEROFF As Integer = &H8
        Private Const EWX_FORCEIFHUNG As Integer = &H10
        Private Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
        Private Const SE_PRIVILEGE_ENABLED As Integer = &H2

        <StructLayout(LayoutKind.Sequential, Pack:=4)> _
        Private Structure TOKEN_PRIVILEGES
            Public PrivilegeCount As Integer
            Public Luid As Long
            Public Attributes As Integer
        End Structure

        Private Declare Function ExitWindowsEx Lib "user32" (ByVal uFlags As Integer, ByVal dwReason As Integer) As Boolean
        Private Declare Function SetSuspendState Lib "powrprof" (ByVal Hibernate As Boolean, ByVal ForceCritical As Boolean, ByVal DisableWakeEvent As Boolean) As Boolean
        Private Declare Function OpenProcessToken Lib "advapi32" (ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As Integer, ByRef TokenHandle As IntPtr) As Boolean
        Private Declare Function LookupPrivilegeValue Lib "advapi32" Alias "LookupPrivilegeValueA" (ByVal lpSystemName As IntPtr, ByVal lpName As String, ByRef lpLuid As Long) As Boolean
        Private Declare Function AdjustTokenPrivileges Lib "advapi32" (ByVal TokenHandle As IntPtr, ByVal DisableAllPrivileges As Boolean, ByRef NewState As TOKEN_PRIVILEGES, ByVal BufferLength As Integer, ByVal PreviousState As IntPtr, ByVal ReturnLength As IntPtr) As Boolean

        Public Sub New()
            MyBase.New("domotix_computer", "", "")
        End Sub

        Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
            e_methods.add("shutdown_computer", AddressOf shutdown_computer, "Eteindre l'ordinateur", "Aucun")
            e_methods.add("sleep_computer", AddressOf sleep_computer, "Mettre l'ordinateur en veille", "Aucun")
        End Sub

        Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        End Sub

        Public Sub shutdown_computer(ByVal e_param As Object, ByVal e_param2 As Object)
            enable_shutdown_privilege()
            If Not ExitWindowsEx(EWX_SHUTDOWN Or EWX_POWEROFF Or EWX_FORCEIFHUNG, 0) Then
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible d'éteindre l'ordinateur")
            End If
        End Sub

        Public Sub sleep_computer(ByVal e_param As Object, ByVal e_param2 As Object)
            enable_shutdown_privilege()
            If Not SetSuspendState(False, False, False) Then
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de mettre l'ordinateur en veille")
            End If
        End Sub

        Private Sub enable_shutdown_privilege()
            Dim l_token As IntPtr
            Dim l_privileges As New TOKEN_PRIVILEGES
            If OpenProcessToken(Process.GetCurrentProcess.Handle, TOKEN_ADJUST_PRIVILEGES, l_token) AndAlso LookupPrivilegeValue(IntPtr.Zero, "SeShutdownPrivilege", l_privileges.Luid) Then
                l_privileges.PrivilegeCount = 1
                l_privileges.Attributes = SE_PRIVILEGE_ENABLED
                AdjustTokenPrivileges(l_token, False, l_privileges, 0, IntPtr.Zero, IntPtr.Zero)
            End If
        End Sub
    End Class
End Namespace
