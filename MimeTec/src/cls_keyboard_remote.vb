' Turns key presses into remote actions through two hooks. init loads modifier-plus-key shortcuts
' from keyboard_shortcuts.xml and installs a keyboard hook on the current thread. It also installs
' a low-level hook that acts only while the foreground window is none or one added with
' hook_external_application. Both hooks pass virtual-key codes to IsHooked, which tracks a recent
' modifier, looks up the shortcut and raises the mapped action. A matched key is swallowed. finish
' removes both hooks.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports DomotixTools

Public Class cls_keyboard_remote
    Inherits cls_remote_base
#Region "declarations"

    Public KeyboardHandle As Integer

    ''' <summary>
    ''' Maps keys such as "ctrl_65" to action names; it is filled only by load_shortcuts.
    ''' </summary>
    Private h_shortcuts As Hashtable

    <MarshalAs(UnmanagedType.FunctionPtr)> _
    Private callback As DomotixTools.cls_api.KeyboardHookDelegate
    Private modifier As cls_enum_modifier_key.enum_modifier_key = cls_enum_modifier_key.enum_modifier_key.none
    Private modifier_timestamp As Long
    Private last_code As Integer = -1

#End Region

#Region "KeyBoard"
    ''' <summary>
    ''' Returns True if key should be hooked
    ''' </summary>
    Public Function IsHooked(ByVal e_code As Integer) As Boolean
        ' A code equal to the previous one is ignored once and the memory is cleared. A run A, A,
        ' A is therefore handled, skipped, handled.
        If Me.last_code = e_code Then
            Me.last_code = -1
            Return False
        Else
            Me.last_code = e_code
        End If
        If enable_keyboard_event = False Then Return False
        ' A modifier counts only for 300 ms after it was pressed; later keys use none.
        If (Environment.TickCount - modifier_timestamp >= 300) Then modifier = cls_enum_modifier_key.enum_modifier_key.none
        ' Codes 16 to 18 are the three modifiers matched below. They only record the modifier and
        ' its time and are never swallowed.
        If e_code >= 16 And e_code <= 18 Then ''modifers keys
            Select Case e_code
                Case Keys.Menu
                    modifier = cls_enum_modifier_key.enum_modifier_key.alt
                Case Keys.ControlKey
                    modifier = cls_enum_modifier_key.enum_modifier_key.ctrl
                Case Keys.ShiftKey
                    modifier = cls_enum_modifier_key.enum_modifier_key.shift
                Case Else
                    modifier = cls_enum_modifier_key.enum_modifier_key.none
            End Select
            modifier_timestamp = Environment.TickCount

        Else
            ' Built the same way as in load_shortcuts: Ctrl followed by key 65 within 300 ms gives
            ' "ctrl_65", and a plain 65 gives "none_65".
            Dim shortcut_key As String = modifier.ToString & "_" & e_code
            Try
                If h_shortcuts.ContainsKey(shortcut_key) Then
                    ' The stored name must be an enum_action_commands member; an unknown name
                    ' throws and is reported with its key. On a match the modifier is kept, so
                    ' another key within the 300 ms still uses it.
                    Dim e_cmd As enum_action_commands = CType(System.Enum.Parse(GetType(enum_action_commands), h_shortcuts.Item(shortcut_key).ToString), Byte)
                    Me.launch_evt_action_received(e_cmd)
                    Return True
                End If
            Catch ex As Exception
                MsgBox("Raccourci inconnu: " & shortcut_key & " / " & h_shortcuts.Item(shortcut_key).ToString)
            End Try

            modifier = cls_enum_modifier_key.enum_modifier_key.none
        End If
        Return False
    End Function

    Private Sub HookedState(ByVal Text As String)
    End Sub

    ''' <summary>
    ''' Returning 1 keeps the key from reaching the application; any other key is passed down the
    ''' hook chain.
    ''' </summary>
    Private Function KeyboardCallback(ByVal Code As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
        If (Code = cls_api.HC_ACTION) Then
            If IsHooked(wParam) Then
                Return 1
            End If
        End If
        'Call the next hook                  
        Return cls_api.CallNextHookEx(KeyboardHandle, Code, wParam, lParam)
    End Function

    Private Sub HookKeyboard()
        ' The delegate is kept in a field so it is not garbage-collected while native code holds
        ' the hook pointer.
        callback = AddressOf KeyboardCallback
        KeyboardHandle = cls_api.SetWindowsHookEx(cls_api.WH_KEYBOARD, callback, IntPtr.Zero, AppDomain.GetCurrentThreadId())
        CheckHooked()
    End Sub

    Private Sub CheckHooked()
        If Hooked() Then
        End If
    End Sub

    Private Function Hooked() As Boolean
        Return (Not (KeyboardHandle = 0))
    End Function

    Private Sub UnhookKeyboard()
        If Hooked() Then
            cls_api.UnhookWindowsHookEx(KeyboardHandle)
        End If
    End Sub

    Public Overrides Sub configure()
        MsgBox("Aucun élément n'est à configurer pour l'utilisation au clavier")
    End Sub

    Public Overrides Sub finish()
        Me.UnhookKeyboard()
        stop_external_application_keyboard_hook()
    End Sub

    ''' <summary>
    ''' Shortcuts are loaded first, because IsHooked reads h_shortcuts on the first key.
    ''' </summary>
    Public Overrides Sub init()
        Me.load_shortcuts()
        Me.HookKeyboard()
        Me.start_external_application_keyboard_hook()
    End Sub

#End Region

#Region "External keyboard hook"
    Public Shared enable_keyboard_event As Boolean = True
    ''' <summary>
    ''' Window handles for which the low-level hook acts. Each handle is its own key and value, and
    ''' adding or removing one twice has no further effect.
    ''' </summary>
    Private Shared t_handles As New Hashtable
    Public Shared Sub hook_external_application(ByVal e_handle As IntPtr)
        If Not t_handles.ContainsKey(e_handle) Then
            t_handles.Add(e_handle, e_handle)
        End If
    End Sub
    Public Shared Sub unhook_external_application(ByVal e_handle As IntPtr)
        If t_handles.ContainsKey(e_handle) Then
            t_handles.Remove(e_handle)
        End If
    End Sub

#Region "active window keyboard hook"

    <MarshalAs(UnmanagedType.FunctionPtr)> _
    Private ExternalApplicationcallback As DomotixTools.cls_api.KeyboardHookDelegate
    Private ExternalApplicationKeyboardHandle As Integer

    Private Sub start_external_application_keyboard_hook()
        ExternalApplicationcallback = New DomotixTools.cls_api.KeyboardHookDelegate(AddressOf ExternalApplicationKeyboardCallback)
        ExternalApplicationKeyboardHandle = DomotixTools.cls_api.SetWindowsHookEx(DomotixTools.cls_api.WH_KEYBOARD_LL, _
                                                              ExternalApplicationcallback, _
                                                              Runtime.InteropServices.Marshal.GetHINSTANCE( _
                                                              System.Reflection.Assembly.GetExecutingAssembly().GetModules()(0)), _
                                                              0)

    End Sub

    Public Sub stop_external_application_keyboard_hook()
        DomotixTools.cls_api.UnhookWindowsHookEx(ExternalApplicationKeyboardHandle)
    End Sub


    ''' <summary>
    ''' lParam is read by reference as an Integer, so it holds the first field of the low-level hook
    ''' data, the virtual-key code, which is what IsHooked expects.
    ''' </summary>
    Private Function ExternalApplicationKeyboardCallback(ByVal Code As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
        Try

            Dim ahwnd As IntPtr = DomotixTools.cls_api.GetForegroundWindow
            ' Taken together, the two tests act only when there is no foreground window or when it
            ' is in t_handles. With t_handles empty and a foreground window present, keys go
            ' straight to the next hook.
            If ahwnd.ToString = IntPtr.Zero.ToString Or t_handles.Count > 0 Then
                If ahwnd.ToString = IntPtr.Zero.ToString Or t_handles.ContainsKey(ahwnd) Then
                    If Code = cls_api.HC_ACTION Then
                        If IsHooked(lParam) Then
                            Return 1
                        End If
                    End If
                End If
            End If
            Return DomotixTools.cls_api.CallNextHookEx(ExternalApplicationKeyboardHandle, Code, wParam, lParam)
        Catch ex As Exception

        End Try
    End Function
    Public Overrides Function enable_keyboard_control() As Boolean
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Each child of the root element needs modifier, key and dmtx_remote attributes, and a
    ''' repeated modifier/key pair makes Hashtable.Add throw. Without the file the table stays empty
    ''' and no key is swallowed.
    ''' </summary>
    Private Sub load_shortcuts()
        'init shortcuts list
        h_shortcuts = New Hashtable

        'loads shortcuts
        Dim config_file As String = Application.StartupPath & "\keyboard_shortcuts.xml"
        If System.IO.File.Exists(config_file) Then
            Dim doc As Xml.XmlDocument = New Xml.XmlDocument()
            doc.Load(config_file)
            Dim node As XmlNode
            For Each node In doc.DocumentElement.ChildNodes
                Dim shortcut_key As String = node.Attributes("modifier").Value & "_" & node.Attributes("key").Value
                Dim dmtx_cmd As String = node.Attributes("dmtx_remote").Value
                h_shortcuts.Add(shortcut_key, dmtx_cmd)
            Next
            doc = Nothing
        End If

    End Sub

#End Region
End Class
