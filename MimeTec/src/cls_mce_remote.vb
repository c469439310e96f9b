' init installs a WH_CALLWNDPROC hook on the current thread, registers the message name
' "LorvelorMce", ends running helpers and starts a new hidden one. WndProcHookProc sees each
' message sent to this thread's windows. When a message carries the registered ID, its wparam is
' mapped to an action and raised through launch_evt_action_received. finish removes the hook and
' asks the helper to close. hHook and WinMsgID are Shared, so one hook serves every instance.
Imports System.Runtime.InteropServices
Imports DomotixTools
''' <summary>
''' Receives remote buttons from the helper LorvelorMce.exe as a registered window message and turns
''' them into action commands.
''' </summary>
Public Class cls_mce_remote
    Inherits cls_remote_base
    Private mce_app_path As String
    Private p_mce As Process
#Region "MCE hook"
    Public Delegate Function CallBack(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    ''' <summary>
    ''' Shared so the delegate handed to SetWindowsHookEx stays reachable and is not
    ''' garbage-collected while the hook is installed.
    ''' </summary>
    Private Shared hookproc As CallBack
    <DllImport("User32.dll", EntryPoint:="SetWindowsHookEx", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function SetWindowsHookEx(ByVal idHook As Integer, ByVal HookProc As CallBack, ByVal hInstance As IntPtr, ByVal wParam As Integer) As Integer
    End Function
    <DllImport("User32.dll", EntryPoint:="CallNextHookEx", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function CallNextHookEx(ByVal idHook As Integer, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    End Function
    <DllImport("User32.dll", EntryPoint:="UnhookWindowsHookEx", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function UnhookWindowsHookEx(ByVal idHook As Integer) As Boolean
    End Function
    ' Registers a new window message to avoid conflicts.
    <DllImport("User32.dll", EntryPoint:="RegisterWindowMessage", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function RegisterWindowMessage(ByVal lpString As String) As UInt32
    End Function

    ''' <summary>
    ''' Windows hook type codes; start_hook uses only WH_CALLWNDPROC.
    ''' </summary>
    Public Shared WH_CALLWNDPROC As Integer = 4
    Public Shared WH_CBT As Integer = 5
    Public Shared WH_DEBUG As Integer = 9
    Public Shared WH_FOREGROUNDIDLE As Integer = 11
    Public Shared WH_GETMESSAGE As Integer = 3
    Public Shared WH_JOURNALRECORD As Integer = 0
    Public Shared WH_JOURNALPLAYBACK As Integer = 1
    Public Shared WH_KEYBOARD As Integer = 2
    Public Shared WH_MOUSE As Integer = 7
    Public Shared WH_MSGFILTER As Integer = -1
    Public Shared WH_SHELL As Integer = 10
    Public Shared WH_SYSMSGFILTER As Integer = 6
    Public Shared WH_CALLWNDPROCRET As Integer = 12

    ''' <summary>
    ''' Zero means no hook is installed, and start_hook installs one only while the value is zero.
    ''' </summary>
    Public Shared hHook As Integer = 0

    ''' <summary>
    ''' Digit codes run downward from 31743 for 0 to 31734 for 9, and forward and backward each
    ''' accept two codes. Any other code reaches Case Else, so the function returns the enum's zero
    ''' value.
    ''' </summary>
    Private Shared Function convert_mce_command_to_action_command(ByVal e_mce_command As Integer) As enum_action_commands
        Select Case e_mce_command
            Case 31743
                Return enum_action_commands.remote_btn_0
            Case 31742
                Return enum_action_commands.remote_btn_1
            Case 31741
                Return enum_action_commands.remote_btn_2
            Case 31740
                Return enum_action_commands.remote_btn_3
            Case 31739
                Return enum_action_commands.remote_btn_4
            Case 31738
                Return enum_action_commands.remote_btn_5
            Case 31737
                Return enum_action_commands.remote_btn_6
            Case 31736
                Return enum_action_commands.remote_btn_7
            Case 31735
                Return enum_action_commands.remote_btn_8
            Case 31734
                Return enum_action_commands.remote_btn_9

            Case 31725
                Return enum_action_commands.remote_btn_menu_next
            Case 31724
                Return enum_action_commands.remote_btn_menu_prev

            Case 31727
                Return enum_action_commands.remote_btn_volume_plus
            Case 31726
                Return enum_action_commands.remote_btn_volume_minus
            Case 31729
                Return enum_action_commands.remote_btn_mute
            Case 31728
                Return enum_action_commands.remote_btn_menu
            Case 31713
                Return enum_action_commands.remote_btn_top
            Case 31712
                Return enum_action_commands.remote_btn_bottom
            Case 31711
                Return enum_action_commands.remote_btn_left
            Case 31710
                Return enum_action_commands.remote_btn_right



            Case 31709
                Return enum_action_commands.remote_btn_ok
            Case 31717, 31723 'le 31723 correspond au forward en mode sous ecrans et le 31717 au lilleu normal
                Return enum_action_commands.remote_btn_forward
            Case 31716, 31722
                Return enum_action_commands.remote_btn_backward
            Case 31721
                Return enum_action_commands.remote_btn_play

            Case 31719
                Return enum_action_commands.remote_btn_pause
            Case 31718
                Return enum_action_commands.remote_btn_stop
            Case 31720
                Return enum_action_commands.remote_btn_record

            Case 31708
                Return enum_action_commands.remote_btn_exit
            Case 31730
                Return enum_action_commands.remote_btn_fullscreen
            Case Else
        End Select
    End Function






    Public Sub start_hook()
        If hHook.Equals(0) Then
            hookproc = New CallBack(AddressOf cls_mce_remote.WndProcHookProc)
            hHook = SetWindowsHookEx(WH_CALLWNDPROC, hookproc, IntPtr.Zero, AppDomain.GetCurrentThreadId())
            ' Register with Windows for the message ID
            WinMsgID = RegisterWindowMessage("LorvelorMce").ToString
            If hHook.Equals(0) Then
                MsgBox("Impossible d'initiliser le hook pour la télécommande MCE. Cette télécommande en fonctionnera pas.")
            End If
        End If
    End Sub
    Public Sub stop_hook()
        If Not hHook.Equals(0) Then
            ' hHook is cleared only when unhooking succeeds, so after a failure start_hook will
            ' not install a new hook.
            If UnhookWindowsHookEx(hHook).Equals(False) Then
                MsgBox("Impossible de supprimer le hook pour la télécommande MCE.")
            Else

                hHook = 0
            End If
        End If
    End Sub
    <StructLayout(LayoutKind.Sequential)> _
    Structure MouseHookStruct
        Public pt As Point
        Public hwnd As Integer
        Public wHitTestCode As Integer
        Public dwExtraInfo As Integer
    End Structure


    ''' <summary>
    ''' Follows the layout Windows passes to a WH_CALLWNDPROC hook: lParam, wParam, message, then
    ''' window handle.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
  Public Structure WndProcStruct
        Public lparam As Integer
        Public wparam As Integer
        Public msg As Integer
        Public hwnd As IntPtr
    End Structure
    <StructLayout(LayoutKind.Sequential)> _
    Structure Point
        Public x As Integer
        Public y As Integer
    End Structure

    Private Shared WinMsgID As Integer

    ''' <summary>
    ''' A registered message is consumed: the action is raised and the next hook is not called.
    ''' Every other message is passed on.
    ''' </summary>
    Private Shared Function WndProcHookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        Dim WndProc As New WndProcStruct
        WndProc = CType(Runtime.InteropServices.Marshal.PtrToStructure(lParam, WndProc.GetType), WndProcStruct)
        If WndProc.msg.Equals(WinMsgID) Then
            launch_evt_action_received(convert_mce_command_to_action_command(WndProc.wparam))
        Else
            Return CallNextHookEx(hHook, nCode, wParam, lParam)
        End If
    End Function
#End Region

    Public Overrides Sub configure()
        MsgBox("Aucun paramètre n'est à définir pour la télécommande MCE." & vbCrLf & _
               "Vous pouvez consulter le mode d'emploi de la télécommande MCE dans la rubrique télécommande en cliquant" & _
               " sur le ? en haut à droite")
    End Sub

    ''' <summary>
    ''' The hook is removed before the helper is asked to close, and any error from CloseMainWindow
    ''' is ignored.
    ''' </summary>
    Public Overrides Sub finish()
        stop_hook()
        Try
            p_mce.CloseMainWindow()
        Catch ex As Exception

        End Try
        p_mce = Nothing
    End Sub

    ''' <summary>
    ''' The hook and message ID exist before the helper starts, and kill_mce ends helper copies
    ''' already running by name before the new one starts.
    ''' </summary>
    Public Overrides Sub init()
        Me.name = "Télécommande Microsoft"
        start_hook()
        kill_mce()
        mce_app_path = Application.StartupPath & "\LorvelorMce.exe"
        p_mce = New Process
        p_mce.StartInfo.FileName = mce_app_path
        p_mce.StartInfo.UseShellExecute = False
        p_mce.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        p_mce.Start()
    End Sub

    ''' <summary>
    ''' Reports False, unlike the Hauppauge and keyboard remotes.
    ''' </summary>
    Public Overrides Function enable_keyboard_control() As Boolean
        Return False
    End Function
    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Asks each process with this name to close its main window, then kills it without waiting.
    ''' </summary>
    Public Sub kill_mce()
        Dim p() As Process = Process.GetProcessesByName("LorvelorMCE")
        For Each pr As Process In p
            pr.CloseMainWindow()
            pr.Kill()
        Next
    End Sub

End Class
