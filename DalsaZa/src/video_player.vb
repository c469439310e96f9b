Imports DomotixTools
Imports ZalviVo

Partial Public Class video

    ''' <summary>
    ''' Plays a film with the current player from e_start milliseconds (its stored progress); a film
    ''' marked seen starts again from the beginning. Its title and cover become the current ones.
    ''' </summary>
    Private Sub launch_video(ByVal e_path As String, ByVal e_start As Integer)
        MyBase.play(Nothing, Nothing)
        Me.current_video_path = e_path
        Me.raise_event("before_video_start", e_path)
        If Not Me.obj_sources.current_source.open(e_path) OrElse Not Me.obj_sources.current_source.play() Then
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("video", "unable_to_play", e_path))
            Exit Sub
        End If
        If e_start > 0 And e_start <> cls_video_lib.k_seen Then Me.obj_sources.current_source.MoveToTime(e_start)
        Me.is_dvd.value = Me.obj_sources.current_source.is_dvd

        Dim l_info As cls_movie_tags = Me.video_lib.get_video_info(e_path)
        If IsNothing(l_info) Then
            Me.current_title.value = IO.Path.GetFileNameWithoutExtension(e_path)
            Me.current_cover.value = Nothing
        Else
            Me.current_title.value = l_info.title
            Me.current_cover.value = l_info.image
        End If
        Me.raise_event("after_video_start", e_path)
    End Sub

    ''' <summary>
    ''' Plays the DVD in the drive: by the player's own DVD reading, else its VIDEO_TS folder as a
    ''' film.
    ''' </summary>
    Public Sub play_dvd(ByVal e_param As Object, ByVal e_param2 As Object)
        MyBase.play(Nothing, Nothing)
        If Me.obj_sources.current_source.play_dvd() Then
            Me.current_video_path = ""
            Me.is_dvd.value = True
        Else
            launch_video(cls_cd_drive.cd_drive_letter & "VIDEO_TS\VIDEO_TS.IFO", 0)
        End If
    End Sub

End Class
