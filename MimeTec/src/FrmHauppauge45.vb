''' <summary>
''' Hosts the Hauppauge driver from irremote.dll for cls_hauppauge45. start registers this form's
''' window handle with IR_Open. WndProc answers message 275 by reading the key with
''' IR_GetSystemKeyCode and raising evt_cmd_received. stop calls IR_Close on the same handle. Repeat
''' filtering uses Shared fields, so it spans every instance.
''' </summary>
Public Class FrmHauppauge45

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "IR Api"
    Declare Function IR_Open Lib "irremote.dll" (ByVal hwnd As IntPtr, ByVal Msg As Integer, ByVal Verbose As Boolean, ByVal myIRPort As Integer) As Boolean
    Declare Function IR_Close Lib "irremote.dll" (ByVal hwnd As IntPtr, ByVal Msg As Integer) As Boolean
    Declare Function IR_GetSystemKeyCode Lib "irremote.dll" (ByRef piRepeatCount As Integer, ByRef piRemoteCode As Integer, ByRef piKeyCode As Integer) As Boolean
#End Region

    ''' <summary>
    ''' intervalle minimal entre 2 commandes
    ''' </summary>
    Private Shared min_interval As Integer = 100

    Public Event evt_cmd_received(ByVal e_cmd As Integer)
    Private Shared last_command_time As Long
    Private Shared last_command As Integer

    Public Sub start()
        Try


            ' On failure the user is told and the driver is closed with a zero handle; the Catch
            ' keeps any exception from reaching the caller.
            If IR_Open(Me.Handle, 0, False, 0) = False Then
                MsgBox("Impossible d'initialiser la télécommande hauppauge")
                IR_Close(IntPtr.Zero, 0)
            End If
        Catch ex As Exception
            MsgBox("Une erreur est survenue durant l'initialisation du programme de gestion de la télécommande Hauppauge: " & ex.Message)
        End Try
    End Sub
    Public Sub [stop]()
        Try
            IR_Close(Me.Handle, 0)
        Catch ex As Exception
            MsgBox("Une erreur est survenue durant la fermeture du programme de gestion de la télécommande Hauppauge: " & ex.Message)
        End Try
    End Sub
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Dim iKeyCode As Integer
        Dim iRemoteCode As Integer
        Select Case m.Msg.ToString()
            Case "275"
                If (IR_GetSystemKeyCode(200, iRemoteCode, iKeyCode)) Then
                    ' Example: key 12 read twice, 40 ms apart, is dropped because 40 is not over
                    ' 100, while a different key always passes. Masking to 32 bits keeps the
                    ' difference right when TickCount wraps.
                    If last_command <> iKeyCode OrElse ((CLng(Environment.TickCount) - last_command_time) And &HFFFFFFFFL) > min_interval Then
                        RaiseEvent evt_cmd_received(iKeyCode)
                        last_command_time = Environment.TickCount
                        last_command = iKeyCode
                    End If
                    ' Once a key has been read, processing ends here whether or not it was raised;
                    ' other messages and failed reads go to the base WndProc.
                    Exit Sub
                End If
        End Select
        MyBase.WndProc(m)
    End Sub

End Class
