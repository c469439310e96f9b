' Embeds an external Media Player Classic process in this control instead of decoding video
' itself. open launches the executable with the file, waits, finds its window by title and
' reparents it under this control. ajust_mpc keeps that window positioned, and the resize, move,
' parent and visibility handlers all call it. Commands reach MPC as keystrokes through
' send_key_to_mpc, which briefly gives it the foreground and then returns the foreground to the
' main Domotix window. The time properties read the shared MpcInfoWrapper values only after open
' has set mpc_is_open, and close_mpc clears that flag and asks the MPC window to close.
Imports DomotixTools
Imports ZalviVo
Imports MimeTec

Namespace LansaVan


    Public Class cls_video_player_mpc
   
        Inherits cls_video_player_base

        Private pref As cls_pref
        Private mpc_path As String
        ''' <summary>
        ''' Window of the launched MPC, found by title in open; every positioning, keystroke, hook
        ''' and close call targets it.
        ''' </summary>
        Private mpc_handle As IntPtr
        Private mpc_is_open As Boolean = False
        Private obj_mpc As MpcInfoWrapper
        ''' <summary>
        ''' Main application window, looked up once by its title; send_key_to_mpc hands the
        ''' foreground back to it after each keystroke.
        ''' </summary>
        Private domotix_handle As IntPtr
        ''' <summary>
        ''' ajust_mpc flips this between -1 and 1 on every call, so successive calls alternate the
        ''' hosted window between 19 and 21 pixels larger than this control.
        ''' </summary>
        Private coef As Int32 = -1
        Private t As Threading.Thread
        ''' <summary>
        ''' Parent whose Move event is subscribed, kept so that handler can be removed when the
        ''' parent changes.
        ''' </summary>
        Private mpc_parent As Control


        Public Overrides ReadOnly Property CurrentTime() As Long
            Get
                ' Until open completes, the getter falls through and returns 0, the default for
                ' Long; an elapsed value of 12 is reported as 12000.
                If mpc_is_open Then
                    Return MpcInfoWrapper.elapsed * 1000
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property TotalTime() As Long
            Get
                If mpc_is_open Then
                    Return MpcInfoWrapper.Total * 1000
                End If
            End Get
        End Property

        Public Sub New()
            Me.BackColor = Drawing.Color.Black
            domotix_handle = cls_api.FindWindow(Nothing, "Domotix")

            Dim s_pref_file As String = Application.StartupPath & "\pref\pref_mpc.xml"

            pref = New cls_pref(s_pref_file)
            pref.add_parameter("mpc_path", "C:\Program Files\Media Player Classic\", _
                                           cls_pref.enum_parameter_type.[string], _
                                           "dossier de mpc", _
                                           "dossier de mpc", True)
            pref.save()

            ' The executable name is appended to the stored folder with no separator added, so the
            ' default folder, ending in a backslash, gives C:\Program Files\Media Player
            ' Classic\mplayerc.exe.
            mpc_path = pref.get_param("mpc_path") & "mplayerc.exe"

            open_mpc()

        End Sub


        ''' <summary>
        ''' In SendKeys notation ^ is Ctrl and + is Shift; the Ctrl arrows serve the normal steps
        ''' and the Shift arrows the big ones.
        ''' </summary>
        Public Overrides Sub backward()
            send_key_to_mpc("^{LEFT}")
        End Sub

        Public Overrides Sub bigbackward()
            send_key_to_mpc("+{LEFT}")
        End Sub

        Public Overrides Sub bigforward()
            send_key_to_mpc("+{RIGHT}")
        End Sub

        Public Overrides Sub forward()
            send_key_to_mpc("^{RIGHT}")
        End Sub

        Public Overrides Sub MoveToPurcent(ByVal e_purcent As Byte)

        End Sub

        Public Overrides Sub MoveToTime(ByVal Milliseconds As Long)

        End Sub

        Public Overrides Sub configure()
            ' The confirmation shows the current executable path; declining leaves the setting
            ' untouched.
            If Not cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation("video", _
                                "confirm_change_mpc_path", New String() {mpc_path})) Then
                Exit Sub
            End If

            Dim s_path As String = cls_binder.dialog_manager.show_directory_selector( _
                                        cls_translation.get_translation("video", _
                                            "select_mpc_path"))

            If s_path <> "" Then
                pref.set_param("mpc_path", s_path)
                pref.save()

                ' Rebuilt as in the constructor, so the new folder applies from the next open; an
                ' MPC already running is not affected.
                mpc_path = pref.get_param("mpc_path") & "mplayerc.exe"

            End If

        End Sub

        Public Overrides Function Close() As Boolean
      
        End Function

        Public Overrides Function open(ByVal e_path As String) As Boolean

            Close()

            is_dvd = False

            ' Nothing is launched when the executable is missing; the user is told which path was
            ' tried.
            If Not System.IO.File.Exists(mpc_path) Then
                cls_binder.dialog_manager.show_info(cls_translation.get_translation("video", _
                            "unable_to_find_mpc", New String() {mpc_path}))
                Return False
            End If  
            
            ' Quoting keeps spaces intact: C:\v\a b.avi gives the arguments /play "C:\v\a b.avi"
            ' /minimized.
            Dim s_cmd As String = """" & mpc_path & """ " & " /play """ & e_path & """ /minimized"

            Shell(s_cmd, AppWinStyle.MinimizedNoFocus, False, -1)

            ' The title is built from the file name alone, e.g. "a b.avi - Media Player Classic",
            ' and the lookup needs MPC to show exactly that title.
            Dim s_window_name As String = System.IO.Path.GetFileName(e_path) & " - Media Player Classic"

            'on attend que la fenetre s'ouvre
            Threading.Thread.Sleep(4000)

            mpc_handle = cls_api.FindWindow(Nothing, s_window_name)

            ' As a child window of this control, MPC is clipped to it, and MoveWindow coordinates
            ' become relative to this control.
            cls_api.SetParent(mpc_handle, Me.Handle)

            ajust_mpc()
            ' send_key_to_mpc unhooks this window around each keystroke and hooks it again
            ' afterwards.
            cls_keyboard_remote.hook_external_application(mpc_handle)

            obj_mpc = New MpcInfoWrapper
            ' Set last, so the time properties only read the wrapper once the window is in place.
            mpc_is_open = True

            Return True
        End Function

        Public Overrides Function pause() As Boolean
            'On broadcast le message dans le clavier si besoin
            send_key_to_mpc(" ")
            ' The same key is sent in both states, so the reported state is just flipped from the
            ' last one raised.
            If playing_state = enum_play_state.pause Then
                raise_evt_playing_state_change(enum_play_state.playing)
            Else
                raise_evt_playing_state_change(enum_play_state.pause)
            End If

        End Function

        Public Overrides Function play() As Boolean
        
            ' No keystroke is sent; the event only reports playback that open already started
            ' through /play.
            raise_evt_playing_state_change(enum_play_state.playing)
            Return True
        End Function

        Public Overrides Function [stop]() As Boolean
         
            ' stop closes the MPC window entirely, so another open is needed to play again.
            close_mpc()

        End Function

        Private Function open_mpc() As Boolean
            Return True

        End Function

        Private Function close_mpc() As Boolean

            Try
                obj_mpc = Nothing
                mpc_is_open = False
              
                ' &H10 is WM_CLOSE. The flags are cleared before it, so the time properties stop
                ' reading the wrapper even if the call throws; any exception is discarded.
                cls_api.SendMessage(mpc_handle, &H10, 0, 0)
              
            Catch ex As Exception


            End Try
            
        End Function

        Private Sub ajust_mpc()

            If IsNothing(Me) Then
                Exit Sub
            End If

            If IsNothing(Me.Parent) Then
                Exit Sub
            End If

            ' Example: a 640x360 control with coef -1 gives a 659x379 window; the next call, with
            ' coef 1, gives 661x381.
            Dim i_height As Int32 = Me.Height + coef + 20
            Dim i_width As Int32 = Me.Width + coef + 20

            ' Negative offsets push the oversized window up and left: parent Top 100 and control
            ' Top 50 give -160, or -200 under a bordered form.
            Dim i_top As Int32 = -(((DirectCast(Me.Parent, Control)).Top + Me.Top) + 10)

            Dim i_left As Int32 = -((DirectCast(Me.Parent, Control)).Left + Me.Left + 10)

            If TypeOf Me.Parent Is Form Then
                With DirectCast(Me.Parent, Form)
                    If .FormBorderStyle <> Windows.Forms.FormBorderStyle.None Then
                        i_top = i_top - 40
                    End If
                End With
            End If


            cls_api.MoveWindow(mpc_handle, i_left, _
                    i_top, i_width, i_height, False)

            coef = -coef

        End Sub

        Private Sub ctrl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
            ajust_mpc()
        End Sub

        Private Sub ctrl_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ParentChanged

            ' Unsubscribing first stops a former parent's moves from still repositioning the
            ' window.
            If Not IsNothing(mpc_parent) Then
                RemoveHandler mpc_parent.Move, AddressOf ctrl_Move
            End If
            mpc_parent = Me.Parent

            If Not IsNothing(Me.Parent) Then

                ' The offsets depend on the parent's position, so the parent's moves must trigger
                ' ajust_mpc as well.
                AddHandler Me.Parent.Move, AddressOf ctrl_Move

                ajust_mpc()
            End If

        End Sub

        Private Sub ctrl_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
            ajust_mpc()
        End Sub

        Private Sub ctrl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
            If Me.Visible Then
                'si un fois la fenetre affichée, elle ne
                ' prend pas les bonnes dimensions, on relance
                ' la methode ajustant les dimensions dans un
                ' nouveau thread ( cela laisse le temps a la
                ' fenetre de s afficher )
                Dim t As New Threading.Thread(AddressOf launch_thread)

                t.Start()
            End If
        End Sub

        Private Sub launch_thread()
            Threading.Thread.Sleep(200)
            ajust_mpc()
        End Sub

        Private Sub send_key_to_mpc(ByVal e_key As String)
            'on unhook le clavier de mpc afin de ne pas avoir la source de
            ' remote qui diffuse les touches a mpc lorsqu il le recoit
            cls_keyboard_remote.unhook_external_application(mpc_handle)
            ' The remote's setting is saved and restored rather than simply turned back on, so a
            ' remote that was disabled stays disabled.
            Dim b_remote As Boolean = cls_keyboard_remote.enable_keyboard_event
            cls_keyboard_remote.enable_keyboard_event = False
            Me.BringToFront()
            ' SendKeys goes to the foreground window; the 100 ms pause lets the switch take
            ' effect, and the 300 ms pause lets MPC handle the key before focus moves away.
            cls_api.SetForegroundWindow(mpc_handle)
            Threading.Thread.Sleep(100)
            SendKeys.SendWait(e_key)
            Threading.Thread.Sleep(300)
            cls_keyboard_remote.enable_keyboard_event = b_remote
            'on rehooke mpc
            cls_keyboard_remote.hook_external_application(mpc_handle)

            'on remet le focus dans domotix
            cls_api.SetForegroundWindow(domotix_handle)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Disposing the control, as the source manager does when switching players, also
            ' closes the external MPC window.
            close_mpc()
            MyBase.Dispose(disposing)
        End Sub

    End Class


End Namespace
