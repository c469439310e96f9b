' Chooses the active player implementation and persists that choice in a preference file, with the
' DirectX player as the default. set_source disposes the previous player, builds the new one and
' relays its events through this manager's own events. Listeners therefore subscribe once here and
' keep receiving events across player changes. get_source_list offers the codes that set_source
' recognises, each with a display name.
Imports DomotixTools

Namespace LansaVan


    Public Class cls_video_source

        ''' <summary>
        ''' Code handed to set_source; name is only display text.
        ''' </summary>
        Public code As String
        Public name As String

        Public Sub New(ByVal e_code As String, ByVal e_name As String)
            code = e_code
            name = e_name
        End Sub

        ''' <summary>
        ''' List controls show the name while the selected object still carries its code.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return name
        End Function
    End Class


    Public Class cls_video_source_manager

        Private pref As cls_pref

        Public Event evt_on_end()
        Public Event evt_playing_state_change(ByVal e_state As cls_video_player_base.enum_play_state)
        Public Event evt_playing_progress_info(ByVal e_progress_purcent As Integer,
                                                ByVal e_elapsed_time As String,
                                                ByVal e_total_time As String,
                                                ByVal e_remaining_time As String)

        Private _current_source As cls_video_player_base

        Public ReadOnly Property current_source() As cls_video_player_base
            Get
                Return _current_source
            End Get
        End Property

        Public current_source_type As String

        Public Sub New()
            Dim s_pref_file As String = Application.StartupPath & "\pref\pref_video_player.xml"

            pref = New cls_pref(s_pref_file)
            pref.add_parameter("video_source", "dx", _
                                           cls_pref.enum_parameter_type.[string], _
                                           "lecteur video a utiliser", _
                                           "lecteur video a utiliser", True)


            pref.save()

            ' Building the manager immediately creates the player saved last time.
            set_source(pref.get_param("video_source"))

        End Sub

        Public Sub set_source(ByVal e_src As cls_video_source)
            set_source(e_src.code)
        End Sub

        Public Sub set_source(ByVal e_src As String)

            ' Handlers are detached before disposal, so the discarded player can no longer reach
            ' this manager's listeners.
            If Not IsNothing(_current_source) Then
                RemoveHandler _current_source.OnEnd, AddressOf onend
                RemoveHandler _current_source.evt_playing_state_change, AddressOf handler_evt_playing_state_change
                RemoveHandler _current_source.evt_playing_progress_info, AddressOf handler_evt_playing_progress_info
                _current_source.Dispose()
                _current_source = Nothing
            End If

            Select Case e_src
                Case "vlc"
                    _current_source = New cls_video_player_vlc

                Case "mpc"
                    _current_source = New cls_video_player_mpc

                ' Any unrecognised code creates the DirectX player, yet the code itself is stored
                ' below: "abc" gives a DirectX player with "abc" saved.
                Case Else
                    _current_source = New cls_video_player_dx


            End Select


            current_source_type = e_src
            pref.set_param("video_source", e_src)
            pref.save()

            ' Attached once per created player, pairing each RemoveHandler above.
            AddHandler _current_source.OnEnd, AddressOf onend
            AddHandler _current_source.evt_playing_state_change, AddressOf handler_evt_playing_state_change
            AddHandler _current_source.evt_playing_progress_info, AddressOf handler_evt_playing_progress_info

        End Sub

        Public Function get_source_list() As ArrayList
            Dim al_return As New ArrayList
      
            ' These codes must match the strings in set_source's Select Case.
            al_return.Add(New cls_video_source("dx", "Lecteur DirectX"))
            al_return.Add(New cls_video_source("vlc", "Video Lan (VLC)"))
            al_return.Add(New cls_video_source("mpc", "Media Player Classic"))
            Return al_return

        End Function

        ''' <summary>
        ''' The sender and arguments are dropped, so listeners need no reference to the player.
        ''' </summary>
        Private Sub onend(ByVal sender As Object, ByVal e As System.EventArgs)
            RaiseEvent evt_on_end()
        End Sub

        Public Sub handler_evt_playing_state_change(ByVal e_state As cls_video_player_base.enum_play_state)
            RaiseEvent evt_playing_state_change(e_state)
        End Sub

        Public Sub handler_evt_playing_progress_info(ByVal e_progress_purcent As Integer,
                                             ByVal e_elapsed_time As String,
                                             ByVal e_total_time As String,
                                             ByVal e_remaining_time As String)

            RaiseEvent evt_playing_progress_info(e_progress_purcent, e_elapsed_time, e_total_time, e_remaining_time)
        End Sub

    End Class
End Namespace
