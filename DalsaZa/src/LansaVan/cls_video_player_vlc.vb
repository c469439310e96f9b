' Plays video through a DomotixVlc wrapper that draws into this control and loads VLC from the vlc
' folder under the application directory. open only clears the playlist and adds one target
' derived from the path: a DVD folder, a .dvdmtx redirect, an ISO image or a plain file, so play
' must follow it. Seeks are given to the wrapper in seconds, and the time properties report
' milliseconds. The end of playback is detected by polling on the base class timer.
Imports DomotixTools
Imports ZalviVo

Namespace LansaVan

    Public Class cls_video_player_vlc
        Inherits cls_video_player_base

        Private obj_vlc As DomotixVlc.cls_vlc

        Public Sub New()
            Me.BackColor = Drawing.Color.Black
            obj_vlc = New DomotixVlc.cls_vlc
            obj_vlc.VlcInstallDir = Application.StartupPath & "\vlc"

            obj_vlc.VideoOutput = Me
            obj_vlc.Initialize()
            ' Each tick of the base class timer runs check_end, which turns VLC's lost position
            ' into the end events.
            AddHandler tim.Tick, AddressOf check_end

        End Sub

        ''' <summary>
        ''' VLC gives no position once the film has played to its end: the end is told once. A film
        ''' VLC could not read has no length: it stops without an end.
        ''' </summary>
        Private Sub check_end(ByVal sender As Object, ByVal e As EventArgs)
            If playing_state = enum_play_state.playing AndAlso obj_vlc.PositionGet < 0 Then
                ' The state changes to stopped before OnEnd, so later ticks fail the playing test
                ' and the end is not raised again.
                raise_evt_playing_state_change(enum_play_state.stopped)
                If obj_vlc.LengthGet > 0 Then raise_OnEnd(Me, EventArgs.Empty)
            End If
        End Sub

        Public Overrides ReadOnly Property CurrentTime() As Long
            Get
                ' Scaled by 1000 into milliseconds, matching MoveToTime, which divides by 1000
                ' before calling TimeSet.
                Return obj_vlc.TimeGet * 1000
            End Get
        End Property
        Public Overrides ReadOnly Property TotalTime() As Long
            Get
                Return obj_vlc.LengthGet * 1000
            End Get
        End Property

        Public Overrides Function open(ByVal e_file_path As String) As Boolean
            ' Stopping and clearing first leaves the new target as the only playlist entry.
            obj_vlc.Stop()
            obj_vlc.PlaylistClear()

            Dim s_media_direcory As String = System.IO.Path.GetDirectoryName(e_file_path)

            Dim s_file_to_open As String

            If e_file_path.ToLower.EndsWith(".dvdmtx") Then
                is_dvd = True
                Try
                    Dim obj_stream As New System.IO.StreamReader(e_file_path, System.Text.Encoding.Default)
                    Dim s_content As String = obj_stream.ReadToEnd
                    If s_content <> "" Then
                        s_media_direcory &= s_content
                    End If

                    s_file_to_open = "dvd://" & s_media_direcory
                Catch ex As Exception
                    cls_log.log(cls_log.enum_log_criticity.error, _
                            "Impossible de jouer le fichier " & e_file_path & ": " & ex.Message)
                    ' After a read error an empty target is still handed to AddTarget, whose
                    ' answer decides the result.
                    s_file_to_open = ""
                End Try
            Else
                If s_media_direcory.EndsWith("VIDEO_TS\") Then
                    s_media_direcory = s_media_direcory.Replace("VIDEO_TS\", "")
                End If

                ' An .ifo opens the folder holding it as a DVD, and an .iso is passed whole but
                ' still flagged as a DVD; these extension tests ignore case.
                If e_file_path.ToLower.EndsWith(".ifo") Then
                    is_dvd = True
                    s_file_to_open = "dvd://" & s_media_direcory
                ElseIf e_file_path.ToLower.EndsWith(".iso") Then
                    is_dvd = True
                    s_file_to_open = e_file_path
                Else
                    is_dvd = False
                    s_file_to_open = e_file_path
                End If
            End If

            Dim eError As DomotixVlc.cls_vlc.Error = obj_vlc.AddTarget(s_file_to_open)
            ' True only when VLC accepted the target; nothing plays yet.
            Return (eError = DomotixVlc.cls_vlc.Error.NoErr)


        End Function

        Public Overrides Function Close() As Boolean

            obj_vlc.Stop()
            ' The result reflects only the playlist clear; the stopped state is raised either way.
            Dim eError As DomotixVlc.cls_vlc.Error = obj_vlc.PlaylistClear()
            raise_evt_playing_state_change(enum_play_state.stopped)
            Return eError = DomotixVlc.cls_vlc.Error.NoErr
        End Function

        Public Overrides Function play() As Boolean
            Dim eError As DomotixVlc.cls_vlc.Error
            Try
                eError = obj_vlc.Play()
                ' A refused Play reports stopped, and an exception returns False without raising
                ' any state.
                If eError = DomotixVlc.cls_vlc.Error.NoErr Then
                    raise_evt_playing_state_change(enum_play_state.playing)
                Else
                    raise_evt_playing_state_change(enum_play_state.stopped)
                End If
                If eError = DomotixVlc.cls_vlc.Error.NoErr Then
                    raise_evt_playing_state_change(enum_play_state.playing)
                End If

                Return eError = DomotixVlc.cls_vlc.Error.NoErr
            Catch ex As Exception

                Return False
            End Try

        End Function

        Public Overrides Function pause() As Boolean
            ' VLC's Pause toggles, and so does the state told.
            obj_vlc.Pause()
            If playing_state = enum_play_state.pause Then
                raise_evt_playing_state_change(enum_play_state.playing)
            Else
                raise_evt_playing_state_change(enum_play_state.pause)
            End If
        End Function

        Public Overrides Function [stop]() As Boolean
            ' Acts while playing or paused; when stopped nothing is sent to VLC and no event is
            ' raised. The end is told first, while the position can still be read.
            If playing_state <> enum_play_state.stopped Then
                raise_OnEnd(Me, EventArgs.Empty)
                obj_vlc.Stop()
                obj_vlc.PlaylistClear()
                raise_evt_playing_state_change(enum_play_state.stopped)
            End If
        End Function

        Public Overrides Sub backward()
            ' Signed offsets, here 30 seconds back, go with True, while the absolute seeks below
            ' pass False.
            obj_vlc.TimeSet(-30, True)
        End Sub

        Public Overrides Sub forward()
            obj_vlc.TimeSet(30, True)
        End Sub

        Public Overrides Sub bigbackward()
            ' A tenth of the length: a 5400-second film jumps 540 seconds.
            obj_vlc.TimeSet(-CInt(obj_vlc.LengthGet / 10.0), True)
        End Sub

        Public Overrides Sub bigforward()
            obj_vlc.TimeSet(CInt(obj_vlc.LengthGet / 10.0), True)
        End Sub

        Public Overrides Sub MoveToPurcent(ByVal e_purcent As Byte)
            ' Example: a length of 5400 and 25 percent give 1350 seconds; the Byte accepts up to
            ' 255, past the film's length.
            obj_vlc.TimeSet(obj_vlc.LengthGet / 100.0 * e_purcent, False)
        End Sub

        Public Overrides Sub MoveToTime(ByVal e_position As Long)
            ' The caller is held for 500 ms; then 90000 ms becomes a seek to 90 seconds.
            Threading.Thread.Sleep(500)
            obj_vlc.TimeSet(e_position / 1000.0, False)
        End Sub

        Public Overrides Sub configure()
            ' This player has no settings, so the user is only told so.
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("video", "video_player_no_config"))
        End Sub


    End Class

End Namespace
