' Lists TV channels from an M3U playlist kept in the working folder, downloading it when it is
' missing, and plays or records those channels through VLC. cls_neuf_tv parses the playlist into
' cls_neuf_channel entries. neuf_tv turns them into the host's channel collection, using each URL
' as the channel code that show_channel and start_record later hand to VLC. Playback uses a VLC
' instance drawn into the control's panel, and recording uses a second instance created on first
' use. A "force_port" preference, editable through configure, adds an RTP client port option to
' playback.
Imports System.Windows.Forms

''' <summary>
''' One playlist entry; index is the position the entry takes in the parsed list.
''' </summary>
Public Class cls_neuf_channel
    Public url As String
    Public index As Integer
    Public name As String
    Public img As System.Drawing.Image

    Public Sub New(ByVal e_name As String, ByVal e_url As String, ByVal e_index As Integer)
        url = e_url
        name = e_name
        index = e_index
    End Sub
    Public Sub New()

    End Sub

End Class

Public Class cls_neuf_tv
    Public m3u_url As String = "http://www.playlist-host.example/tools/tvsurpc.m3u"
    ''' <summary>
    ''' Stays Nothing until a load_channel_list call gets a playlist; each item is a
    ''' cls_neuf_channel.
    ''' </summary>
    Public t_channels As ArrayList
    Dim neuftv_path As String

    Public Sub New(ByVal e_neuf_path As String)
        neuftv_path = e_neuf_path
    End Sub

    ''' <summary>
    ''' Downloads the playlist only when no cached copy exists. If that download fails it returns
    ''' before touching t_channels, so an earlier list, or Nothing, is kept.
    ''' </summary>
    Public Sub load_channel_list()
        If System.IO.File.Exists(neuftv_path & "\playlist.m3u") = False Then
            If Me.download_data = False Then Exit Sub
        End If

        ' Rebuilt from scratch on every call, so reloading never duplicates channels.
        t_channels = New ArrayList

        Dim line As String
        Dim chan As cls_neuf_channel
        Dim file As New System.IO.StreamReader(neuftv_path & "\playlist.m3u")
        Try
        Do
            line = file.ReadLine
            If IsNothing(line) = False Then
                ' An #EXTINF line starts a pending channel named by the text after the first
                ' comma, e.g. "#EXTINF:-1,Channel 2" gives "Channel 2". With no comma, IndexOf
                ' returns -1 and the whole line is used.
                If line.StartsWith("#EXTINF") Then
                    chan = New cls_neuf_channel
                    chan.name = line.Substring(line.IndexOf(",") + 1).Trim(" "c)
                    chan.index = t_channels.Count
                End If
                ' A URL line completes the pending channel. URL lines seen before any #EXTINF are
                ' skipped.
                If line.StartsWith("http") AndAlso IsNothing(chan) = False Then
                    chan.url = line
                    t_channels.Add(chan)
                End If
            End If
        Loop Until line Is Nothing

        Finally
            ' Closes the reader even when parsing throws.
            file.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Linear scan by exact URL; falls through to Nothing when nothing matches. It needs t_channels
    ''' to have been filled by load_channel_list.
    ''' </summary>
    Public Function get_channel_from_url(ByVal e_channel_url As String) As cls_neuf_channel
        For i As Integer = 0 To t_channels.Count - 1
            If CType(t_channels(i), cls_neuf_channel).url = e_channel_url Then
                Return CType(t_channels(i), cls_neuf_channel)
            End If
        Next
    End Function

    ''' <summary>
    ''' Shows a wait dialog and makes sure the folder exists. It then replaces the cached playlist
    ''' and returns False, closing the dialog, if the old file can't be deleted or the download
    ''' fails.
    ''' </summary>
    Public Function download_data() As Boolean
        ZalviVo.cls_binder.dialog_manager.show_wait(DomotixTools.cls_translation.get_translation("tv", "connecting_to_neufbox"))

        If IO.Directory.Exists(neuftv_path) = False Then IO.Directory.CreateDirectory(neuftv_path)

        Dim f_path = neuftv_path & "\playlist.m3u"
        If IO.File.Exists(f_path) Then
            Try
                ' Deleting first means a failed download leaves no file, so the next
                ' load_channel_list tries again.
                IO.File.Delete(f_path)
            Catch ex As Exception
                ZalviVo.cls_binder.dialog_manager.close_wait()
                Return False
            End Try
        End If

        If DomotixTools.cls_http.instance.download_file(Me.m3u_url, f_path) = False Then
            ZalviVo.cls_binder.dialog_manager.close_wait()
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("tv", "error_unable_to_get_neufbox_channel_list"))
            Return False
        End If

        Return True
    End Function
End Class

Public Class neuf_tv
    Inherits MimeLor.cls_tv_source

    'Neuf object
    Dim obj_neuf_tv As cls_neuf_tv
    'Vlc object
    Dim obj_vlc As DomotixVlc.cls_vlc
    'Recorder
    Dim obj_recorder As DomotixVlc.cls_vlc
    'the source controller
    Protected WithEvents ctrl As MimeLor.uc_source_control = New MimeLor.uc_source_control
    'Preference
    Protected pref As DomotixTools.cls_pref


    ''' <summary>
    ''' Reloads the playlist on each call and maps each entry: the name is kept, the URL becomes the
    ''' code and the index becomes the position.
    ''' </summary>
    Protected Overrides Function get_inner_list() As MimeLor.col_tv_channel
        Me.obj_neuf_tv.load_channel_list()
        Dim t_return As MimeLor.col_tv_channel = New MimeLor.col_tv_channel
        ' Returns an empty collection when no playlist has ever been loaded.
        If IsNothing(Me.obj_neuf_tv.t_channels) Then Return t_return

        Dim chan As MimeLor.cls_tv_channel
        For i = 0 To Me.obj_neuf_tv.t_channels.Count - 1
            chan = New MimeLor.cls_tv_channel
            chan.name = CType(obj_neuf_tv.t_channels(i), cls_neuf_channel).name
            chan.code = CType(obj_neuf_tv.t_channels(i), cls_neuf_channel).url
            chan.position = CType(obj_neuf_tv.t_channels(i), cls_neuf_channel).index
            t_return.add(chan)
        Next

        Return t_return
    End Function


    ''' <summary>
    ''' Preferences are stored in neuftv.xml in the working path, and the playlist is cached in the
    ''' same folder. Playback VLC is bound to the control's panel and initialized once here.
    ''' </summary>
    Public Sub New(ByVal e_working_path As String, ByVal e_record_directory As String)
        MyBase.New("NeufTV", e_working_path, e_record_directory)
        pref = New DomotixTools.cls_pref(Me.working_path & "\neuftv.xml")
        pref.add_parameter("force_port", "", DomotixTools.cls_pref.enum_parameter_type.[string], "Forcer le port de VLC", "", True, "", "Tous")


        'Init the neuftv object
        Me.obj_neuf_tv = New cls_neuf_tv(Me.working_path)

        'Init the vlc control
        Me.obj_vlc = New DomotixVlc.cls_vlc
        Me.obj_vlc.VideoOutput = Me.ctrl.Panel1
        Me.obj_vlc.Initialize()
    End Sub

    ''' <summary>
    ''' Stops and clears the player before queuing the new channel. Any exception is shown to the
    ''' user with its message.
    ''' </summary>
    Public Overrides Sub show_channel(ByVal channel_code As String)
        Try
            Me.obj_vlc.Stop()
            Me.obj_vlc.PlaylistClear()

            Dim err As DomotixVlc.cls_vlc.Error

            ' An empty force_port means no override. Otherwise, for example, "5004" gives the
            ' option ":rtp-client-port=5004".
            If Me.pref.get_param("force_port") <> "" Then
                'Force vlc port
                err = Me.obj_vlc.AddTarget(channel_code, New String() {":rtp-client-port=" & Me.pref.get_param("force_port")})
                ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.debug, "VLC: resultat du forcage de port: " & err.ToString)
            Else
                Me.obj_vlc.AddTarget(channel_code, Nothing)
            End If

            err = Me.obj_vlc.Play
        Catch ex As Exception
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("tv", "unable_to_show_channel", channel_code) & vbCrLf & ex.Message)
        End Try
    End Sub

    Public Overrides Sub [stop]()
        Me.obj_vlc.Stop()
    End Sub

    ''' <summary>
    ''' Choice 0 downloads the playlist again and returns True. Choice 1 edits the forced port and
    ''' returns False, as does any other choice.
    ''' </summary>
    Public Overrides Function configure() As Boolean
        Dim t_items As New ArrayList

        t_items.Add(DomotixTools.cls_translation.get_translation("tv", "synchronize_neufbox_channel_list"))
        t_items.Add(DomotixTools.cls_translation.get_translation("tv", "force_vlc_port") & Me.pref.get_param("force_port").ToString)

        Dim selected As Integer = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("tv", "neufbox_options"), t_items)

        Select Case selected
            Case 0
                Me.obj_neuf_tv.download_data()
                Return True
            Case 1
                Dim port As String = ZalviVo.cls_binder.dialog_manager.show_keyboard(DomotixTools.cls_translation.get_translation("tv", "force_vlc_port"), "")
                ' An empty entry is accepted and clears the forced port; any other non-numeric
                ' entry is rejected.
                If IsNumeric(port) = False And port <> "" Then
                    ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("tv", "vlc_port_must_be_numeric"))
                Else
                    Me.pref.set_param("force_port", port)
                End If
                Return False
        End Select

        Return False
    End Function

    Public Overrides Sub start_record(ByVal e_record As MimeLor.cls_record)
        ' Transcodes to MPEG-2 video at 2000 kb/s and MPEG audio at 384 kb/s stereo, then writes
        ' an MP4 file to the quoted record path.
        Dim t_params As String() = {":sout=#transcode{vcodec=mp2v,vb=2000,scale=1,acodec=mpga,ab=384,channels=2}:duplicate{dst=std{access=file,mux=mp4,dst=""" & e_record.path & """}}"}
        Dim err As DomotixVlc.cls_vlc.Error
        ' The recorder is created on first use and reused, separate from the playback player.
        If IsNothing(Me.obj_recorder) Then
            Me.obj_recorder = New DomotixVlc.cls_vlc
            Me.obj_recorder.Initialize()
        End If
        err = Me.obj_recorder.PlaylistClear
        err = Me.obj_recorder.AddTarget(e_record.channel_code, t_params)
        err = Me.obj_recorder.Play

        MyBase.start_record(e_record)
    End Sub

    Public Overrides Sub stop_record()
        ' Relies on start_record having created the recorder.
        Me.obj_recorder.Stop()
        MyBase.stop_record()
    End Sub

    ''' <summary>
    ''' Tells the host that this source records in the background.
    ''' </summary>
    Public Overrides Function manage_background_record() As Boolean
        Return True
    End Function

    Public Overrides Function get_control() As MimeLor.uc_source_control
        Return Me.ctrl
    End Function

    Public Overrides Function source_manage_navigation() As Boolean
        Return False
    End Function
End Class
