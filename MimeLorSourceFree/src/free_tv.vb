''' <summary>
''' Models a playlist of RTSP TV channels and plays or records them through cls_vlc objects inside a
''' MimeLor TV source. cls_free_tv keeps a local copy of the m3u playlist: it downloads the file
''' only when it is missing or when asked to, then parses it into cls_free_channel entries. free_tv
''' turns those entries into col_tv_channel items, using each channel's url as its code. It shows a
''' channel on a player bound to the source control's panel. Recordings run on a second, lazily
''' created cls_vlc, so viewing and recording use separate instances.
''' </summary>
Public Class cls_free_channel
    Public url As String
    Public index As Integer
    Public name As String
    Public img As Drawing.Image
    Sub New(ByVal e_name As String, ByVal e_url As String, ByVal e_index As Integer)
        url = e_url
        name = e_name
        index = e_index
    End Sub
    Sub New()
    End Sub
End Class
Public Class cls_free_tv
    Public m3u_url As String = "http://mafreebox.freebox.fr/freeboxtv/playlist.m3u"
    Public t_channels As ArrayList
    Private freetv_path As String
    Sub New(ByVal e_freetv_path As String)
        freetv_path = e_freetv_path
    End Sub
    Public Sub load_channel_list()
        ' The playlist file acts as a cache: if it already exists it is reparsed without
        ' downloading, and a refresh happens only through download_data, for example from
        ' configure.
        If Not IO.File.Exists(freetv_path & "\playlist.m3u") Then
            If Not Me.download_data() Then
                Exit Sub
            End If
        End If
        ' t_channels is replaced only after the file is known to exist; if the download fails, the
        ' previous list, or Nothing, stays in place.
        t_channels = New ArrayList
        Dim line As String
        Dim channel As cls_free_channel
        Dim stream_reader As IO.StreamReader
        stream_reader = New IO.StreamReader(freetv_path & "\playlist.m3u")
        Try
        Do
            line = stream_reader.ReadLine()
            ' ReadLine returns Nothing at end of file, which also ends the loop below.
            If Not IsNothing(line) Then
                If line.StartsWith("#EXTINF") Then
                    channel = New cls_free_channel
                    ' The name is everything after the first "-", trimmed; for "#EXTINF:0,2 -
                    ' Canal 2" this gives "Canal 2".
                    channel.name = line.Substring(line.IndexOf("-") + 1).Trim(" "c)
                    ' The index is taken from just after the first comma, up to and including the
                    ' first space; in the same example the comma is at 9 and the space at 11, so
                    ' Substring(10, 2) is "2 ", and CInt gives 2.
                    channel.index = CInt(line.Substring(line.IndexOf(",") + 1, line.IndexOf(" ") - line.IndexOf(",")))
                End If
                ' A stream line completes the channel created by the latest #EXTINF line; only
                ' channels that get an rtsp line are added.
                If line.StartsWith("rtsp") Then
                    channel.url = line
                    t_channels.Add(channel)
                End If
            End If
        Loop While Not line Is Nothing
        Finally
        stream_reader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Linear search that returns the first channel whose url matches exactly, or Nothing;
    ''' t_channels must already be loaded.
    ''' </summary>
    Public Function get_channel_from_url(ByVal e_channel_url As String) As cls_free_channel
        Dim i As Integer
        For i = 0 To t_channels.Count - 1
            If DirectCast(t_channels(i), cls_free_channel).url = e_channel_url Then
                Return DirectCast(t_channels(i), cls_free_channel)
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Creates the folder if needed and removes any old playlist before downloading. If that delete
    ''' fails, it returns False and leaves the old file as it was.
    ''' </summary>
    Public Function download_data() As Boolean
        ZalviVo.cls_binder.dialog_manager.show_wait(DomotixTools.cls_translation.get_translation("tv", "connecting_to_freebox"))
        If Not IO.Directory.Exists(freetv_path) Then
            IO.Directory.CreateDirectory(freetv_path)
        End If
        Dim path As String = freetv_path & "\playlist.m3u"
        If IO.File.Exists(path) Then
            Try
                IO.File.Delete(path)
            Catch ex As Exception
                ZalviVo.cls_binder.dialog_manager.close_wait()
                Return False
            End Try
        End If
        If Not DomotixTools.cls_http.instance().download_file(Me.m3u_url, path) Then
            ZalviVo.cls_binder.dialog_manager.close_wait()
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("tv", "unable_to_get_freebox_channels"))
            Return False
        Else
            Return True
        End If
    End Function
End Class
Public Class free_tv
    Inherits MimeLor.cls_tv_source
    Private obj_free_tv As cls_free_tv
    Private obj_vlc As DomotixVlc.cls_vlc
    Private obj_recorder As DomotixVlc.cls_vlc
    Protected WithEvents ctrl As New MimeLor.uc_source_control
    Protected pref As DomotixTools.cls_pref
    Protected Overrides Function get_inner_list() As MimeLor.col_tv_channel
        ' Reloads from the cached file on every call, so a refresh done in configure shows up the
        ' next time the list is requested.
        obj_free_tv.load_channel_list()
        Dim j As Integer
        Dim list As New MimeLor.col_tv_channel
        If IsNothing(obj_free_tv.t_channels) Then
            Return list
        End If
        Dim tmp_channel As MimeLor.cls_tv_channel
        For j = 0 To obj_free_tv.t_channels.Count - 1
            tmp_channel = New MimeLor.cls_tv_channel
            tmp_channel.name = DirectCast(obj_free_tv.t_channels(j), cls_free_channel).name
            ' The stream url becomes the channel code that show_channel and start_record later use
            ' as the cls_vlc target.
            tmp_channel.code = DirectCast(obj_free_tv.t_channels(j), cls_free_channel).url
            tmp_channel.position = DirectCast(obj_free_tv.t_channels(j), cls_free_channel).index
            list.add(tmp_channel)
        Next
        Return list
    End Function
    Sub New(ByVal e_working_path As String, ByVal e_record_directory As String)
        MyBase.New("FreeTv", e_working_path, e_record_directory)
        pref = New DomotixTools.cls_pref(working_path & "\freetv.xml")
        ' force_port defaults to empty, which means no port option is passed to the player.
        pref.add_parameter("force_port", "", DomotixTools.cls_pref.enum_parameter_type.[string], "Forcer le port de VLC", "", True, "", "Tous")
        ' The "xxxxx" placeholder is replaced with each recording's file path in start_record.
        pref.add_parameter("command_record", ":sout=#transcode{vcodec=mp2v,vb=2000,scale=1,acodec=mpga,ab=384,channels=2}:duplicate{dst=std{access=file,mux=ps,dst=""xxxxx""}}", DomotixTools.cls_pref.enum_parameter_type.[string], "", "", True, "", "Tous")
        pref.save()
        obj_free_tv = New cls_free_tv(working_path)
        obj_vlc = New DomotixVlc.cls_vlc
        ' The output panel is assigned before Initialize is called.
        obj_vlc.VideoOutput = ctrl.Panel1
        obj_vlc.Initialize()
    End Sub
    Public Overrides Sub show_channel(ByVal channel_code As String)
        Try
            ' Stopping and clearing first leaves the new channel as the only playlist target.
            obj_vlc.Stop()
            obj_vlc.PlaylistClear()
            Dim err As DomotixVlc.cls_vlc.Error
            If pref.get_param("force_port") <> "" Then
                ' A forced port is passed as an rtp-client-port option, and the result of
                ' AddTarget is logged.
                err = obj_vlc.AddTarget(channel_code, New String() {":rtp-client-port=" & pref.get_param("force_port")})
                ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.info, "VLC: resultat du forcage de port: " & err.ToString)
            Else
                obj_vlc.AddTarget(channel_code, Nothing)
            End If
            err = obj_vlc.Play()
        Catch ex As Exception
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("tv", "unable_to_show_channel", channel_code) & ControlChars.CrLf & ex.Message)
        End Try
    End Sub
    Public Overrides Sub [stop]()
        obj_vlc.Stop()
    End Sub
    ''' <summary>
    ''' Returns True only after choice 0 has resynchronised the playlist. A port change, a cancel or
    ''' any other choice returns False.
    ''' </summary>
    Public Overrides Function configure() As Boolean
        Dim choix As New ArrayList
        choix.Add(DomotixTools.cls_translation.get_translation("tv", "synchronize_freebox_channels"))
        choix.Add(DomotixTools.cls_translation.get_translation("tv", "force_vlc_port") & pref.get_param("force_port").ToString)
        Dim result As Integer = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("tv", "freebox_options"), choix)
        Select Case result
            Case 0
                obj_free_tv.download_data()
                Return True
            Case 1
                Dim port As String = ZalviVo.cls_binder.dialog_manager.show_keyboard(DomotixTools.cls_translation.get_translation("tv", "vlc_port_to_use"), "")
                ' An empty entry is accepted and clears the forced port; "5000" is stored, while
                ' "abc" is rejected with a message.
                If Not IsNumeric(port) And port <> "" Then
                    ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("tv", "vlc_port_must_be_numeric"))
                Else
                    pref.set_param("force_port", port)
                End If
                Return False
            Case Else
                Return False
        End Select
    End Function
    Public Overrides Sub start_record(ByVal e_record As MimeLor.cls_record)
        Dim t_params(0) As String
        t_params(0) = pref.get_param("command_record")
        ' With a record path of C:\rec\a.mpg, the option ends with dst="C:\rec\a.mpg".
        t_params(0) = t_params(0).Replace("xxxxx", e_record.path)
        Dim ret As DomotixVlc.cls_vlc.Error
        ' The recorder is created once, with no video output, and reused, so a recording does not
        ' interrupt the player bound to the panel.
        If IsNothing(obj_recorder) Then
            obj_recorder = New DomotixVlc.cls_vlc
            obj_recorder.Initialize()
        End If
        ret = obj_recorder.PlaylistClear()
        ret = obj_recorder.AddTarget(e_record.channel_code, t_params)
        ret = obj_recorder.Play()
        MyBase.start_record(e_record)
    End Sub
    Public Overrides Sub stop_record()
        ' Requires start_record to have created obj_recorder first.
        obj_recorder.Stop()
        MyBase.stop_record()
    End Sub
    ''' <summary>
    ''' Fixed capability answers to the base class: True here, and False for
    ''' source_manage_navigation.
    ''' </summary>
    Public Overrides Function manage_background_record() As Boolean
        Return True
    End Function
    Public Overrides Function get_control() As MimeLor.uc_source_control
        Return ctrl
    End Function
    Public Overrides Function source_manage_navigation() As Boolean
        Return False
    End Function
End Class
