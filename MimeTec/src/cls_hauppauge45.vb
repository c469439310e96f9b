''' <summary>
''' Adapts the Hauppauge remote to cls_remote_base. init creates a FrmHauppauge45 and starts it. The
''' form raises evt_cmd_received with raw driver key codes, and f_evt_cmd_received maps each code
''' through a fixed table and passes the action to launch_evt_action_received. finish stops and
''' disposes the form, so it needs the form that init created.
''' </summary>
Public Class cls_hauppauge45
    Inherits cls_remote_base
    Private WithEvents f As FrmHauppauge45
    Private Shared last_command_time As Long
    Private Shared last_command As Short
    Private Shared min_interval As Integer = 100
    ''' <summary>
    ''' This remote has nothing to set up, so only a message is shown.
    ''' </summary>
    Public Overrides Sub configure()
        MsgBox("Aucune configuration n'est nécessaire pour la télécommande Hauppauge")
    End Sub
    ''' <summary>
    ''' The driver is stopped before Dispose, because IR_Close is given the form's handle and
    ''' Dispose destroys that window.
    ''' </summary>
    Public Overrides Sub finish()
        f.stop()
        f.Dispose()

    End Sub
    ''' <summary>
    ''' start reports an IR_Open failure with a message box instead of throwing, so init completes
    ''' even when the driver cannot open.
    ''' </summary>
    Public Overrides Sub init()
        Me.name = "Hauppauge 45 touches"
        f = New FrmHauppauge45
        f.start()
    End Sub
    ''' <summary>
    ''' Translates a driver key code into an action using a fixed table: 37 gives remote_btn_ok and
    ''' 5 gives remote_btn_5. A code not listed falls out of the Select, so the function returns the
    ''' enum's zero value.
    ''' </summary>
    Private Shared Function convert_hauppauge_command_to_action_command(ByVal e_hauppauge_cmd As Integer) As enum_action_commands
        Select Case e_hauppauge_cmd
            ' Codes 0 to 9 map straight to the digit buttons.
            Case 0
                Return enum_action_commands.remote_btn_0
            Case 1
                Return enum_action_commands.remote_btn_1
            Case 2
                Return enum_action_commands.remote_btn_2
            Case 3
                Return enum_action_commands.remote_btn_3
            Case 4
                Return enum_action_commands.remote_btn_4
            Case 5
                Return enum_action_commands.remote_btn_5
            Case 6
                Return enum_action_commands.remote_btn_6
            Case 7
                Return enum_action_commands.remote_btn_7
            Case 8
                Return enum_action_commands.remote_btn_8
            Case 9
                Return enum_action_commands.remote_btn_9

            Case 32
                Return enum_action_commands.remote_btn_menu_next
            Case 33
                Return enum_action_commands.remote_btn_menu_prev

            Case 16
                Return enum_action_commands.remote_btn_volume_plus
            Case 17
                Return enum_action_commands.remote_btn_volume_minus
            Case 15
                Return enum_action_commands.remote_btn_mute
            Case 13
                Return enum_action_commands.remote_btn_menu
            Case 11
                Return enum_action_commands.remote_btn_pref
            Case 20
                Return enum_action_commands.remote_btn_top
            Case 21
                Return enum_action_commands.remote_btn_bottom
            Case 22
                Return enum_action_commands.remote_btn_left
            Case 23
                Return enum_action_commands.remote_btn_right


            Case 37
                Return enum_action_commands.remote_btn_ok
            Case 52
                Return enum_action_commands.remote_btn_forward
            Case 50
                Return enum_action_commands.remote_btn_backward
            Case 53
                Return enum_action_commands.remote_btn_play

            Case 48
                Return enum_action_commands.remote_btn_pause
            Case 54
                Return enum_action_commands.remote_btn_stop
            Case 55
                Return enum_action_commands.remote_btn_record

            Case 31
                Return enum_action_commands.remote_btn_exit
            Case 18
                Return enum_action_commands.remote_btn_fullscreen
            Case 27
                Return enum_action_commands.remote_btn_help
            Case 59
                Return enum_action_commands.remote_btn_home
            Case 28
                Return enum_action_commands.remote_btn_tv
            Case 24
                Return enum_action_commands.remote_btn_video
            Case 25
                Return enum_action_commands.remote_btn_music
            Case 26
                Return enum_action_commands.remote_btn_pictures
            Case 12
                Return enum_action_commands.remote_btn_radio
            Case 46
                Return enum_action_commands.remote_btn_green_b
            Case 56
                Return enum_action_commands.remote_btn_yellow_c
            Case 41
                Return enum_action_commands.remote_btn_blue_d
            Case 10
                Return enum_action_commands.remote_btn_star
            Case 14
                Return enum_action_commands.remote_btn_sharp

        End Select
    End Function
    ''' <summary>
    ''' Runs when the form raises its event from WndProc, so the action is raised on the thread that
    ''' processes the form's messages.
    ''' </summary>
    Private Sub f_evt_cmd_received(ByVal e_cmd As Integer) Handles f.evt_cmd_received
        launch_evt_action_received(convert_hauppauge_command_to_action_command(e_cmd))
    End Sub

    ''' <summary>
    ''' Reports True, as the keyboard remote does; the MCE remote reports False.
    ''' </summary>
    Public Overrides Function enable_keyboard_control() As Boolean
        Return True
    End Function
End Class
