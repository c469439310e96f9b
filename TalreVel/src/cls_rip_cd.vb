' Rips every track of an audio CD to MP3 files named from CDDB data or from user input. rip opens
' the drive, asks through dialogs for names, a destination folder and a bitrate, then locks the
' drive. For each track it streams audio through WriteWaveData into a WAV file held in m_writer
' and runs the LAME shell encoder on that file. It waits for the encoder by pumping UI messages
' and tags the MP3 when CDDB data exists. Progress text goes out through evt_progress_change, and
' is_running and end_folder expose the state to callers.
Imports System.IO
Imports Ripper
Imports Yeti.MMedia
Imports ZalviVo
Imports DomotixTools

Public Class cls_rip_cd
    ''' <summary>
    ''' Shared by rip and the WriteWaveData callback: rip sets a fresh writer before each ReadTrack,
    ''' so the callback writes into the current track's file.
    ''' </summary>
    Private m_writer As Yeti.MMedia.WaveWriter
    Private Class cda
        Public num As Short
        Public size As Int64

        Public Sub New(ByVal e_num As Short, ByVal e_size As Int64)

            num = e_num
            size = e_size

        End Sub
    End Class

    Public cd_path As String
    Public lame_path As String
    ''' <summary>
    ''' Set to the album folder only after every track has finished; it keeps its previous value if
    ''' the rip stops early.
    ''' </summary>
    Public end_folder As String = ""
    ''' <summary>
    ''' True only while the drive is locked and tracks are being processed; the inner Finally resets
    ''' it.
    ''' </summary>
    Public is_running As Boolean = False
    

    Public Event evt_progress_change(ByVal e_msg As String)

    Public Sub rip(ByVal e_folder As String, ByRef e_obj_cddb As cls_cddb)

        Dim l_encoder As LameShell = New LameShell(lame_path)
        Dim l_message As String
        Dim l_artist_name As String
        Dim l_album_title As String
        Dim l_album_path As String
        Dim l_file_name_wav As String
        Dim l_file_name_mp3 As String
        Dim l_file_stream As Stream
        Dim l_wave_format As WaveLib.WaveFormat
        Dim l_cdr As New CDDrive
        Dim l_index As Integer
        Dim l_track_name As String
        Dim l_res As Boolean
        Dim l_bitrate As Integer
        Dim l_bitrates As ArrayList
        Dim l_has_cddb As Boolean

        ' If Open fails there is nothing to release, so this exit happens before the Try whose
        ' Finally closes the drive.
        If Not l_cdr.Open(cd_path) Then

            cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "unable_to_read_cd"))
            Exit Sub

        End If

        Try

        l_cdr.Refresh()

        ' An Exit Sub inside the Try still runs the outer Finally, so the drive is closed on every
        ' early return.
        If e_obj_cddb.track_nb <= 0 Then

            cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "no_track_to_rip"))
            Exit Sub

        End If

        ' Without a CDDB result, the artist and album are typed on the on-screen keyboard and
        ' tracks are named "track N". A cancelled or empty entry stops the rip.
        l_has_cddb = Not IsNothing(e_obj_cddb.queryResult)

        If Not l_has_cddb Then

            cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "no_cddb_information_available"))
            l_artist_name = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("music", "fill_artist_name"), "")

            If IsNothing(l_artist_name) OrElse l_artist_name = "" Then

                cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "error_artist_name_required_rip_stopped"))
                Exit Sub

            End If

            l_album_title = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("music", "fill_album_title"), "")

            If IsNothing(l_album_title) OrElse l_album_title = "" Then

                cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "error_album_title_required_rip_stopped"))
                Exit Sub

            End If

        Else

            cls_binder.dialog_manager.close_wait()

            l_message = cls_translation.get_translation("music", "confirm_cddb_information", e_obj_cddb.cdEntry.Title(), e_obj_cddb.cdEntry.Artist())

            If Not cls_binder.dialog_manager.show_yes_no(l_message) Then

                Exit Sub

            End If

            l_album_title = e_obj_cddb.cdEntry.Title
            l_artist_name = e_obj_cddb.cdEntry.Artist

        End If

        l_album_path = cls_binder.dialog_manager.show_directory_selector(cls_translation.get_translation("music", "destination_folder"))

        If IsNothing(l_album_path) OrElse l_album_path = "" Then

            cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "error_destination_directory_required"))
            Exit Sub

        End If

        l_bitrates = New ArrayList()
        l_bitrates.Add("112")
        l_bitrates.Add("128")
        l_bitrates.Add("192")
        l_bitrates.Add("320")

        ' A negative index skips the whole rip. Otherwise the chosen string, for example "192",
        ' becomes the -b option passed to LAME.
        l_index = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("music", "select_bitrate"), l_bitrates)

        If l_index > -1 Then

            l_bitrate = CInt(l_bitrates(l_index))
            ' The inner Try runs only after LockCD succeeds, so the UnLockCD in its Finally always
            ' pairs with a successful lock.
            l_res = l_cdr.LockCD()

            If Not l_res Then

                cls_binder.dialog_manager.show_info("Error !")
                Exit Sub

            End If

            is_running = True
            Try
            RaiseEvent evt_progress_change(cls_translation.get_translation("music", "preparing_rip"))
            ' The folder is destination\Artist - Album\, with characters that are invalid in file
            ' names replaced by underscores. CreateDirectory does nothing if the folder already
            ' exists.
            l_album_path = l_album_path & "\" & to_file_name(l_artist_name) & " - " & to_file_name(l_album_title) & "\"
            IO.Directory.CreateDirectory(l_album_path)

            For l_track As Integer = 1 To e_obj_cddb.track_nb

                ' Audio CD format: 44.1 kHz, 16-bit, stereo.
                l_wave_format = New WaveLib.WaveFormat(44100, 16, 2)
                ' e_folder is concatenated directly with the track number, for example e_folder &
                ' "3.wav", so it must already end in a separator.
                l_file_name_wav = e_folder & CStr(l_track) & ".wav"
                l_file_stream = New FileStream(l_file_name_wav, FileMode.Create, FileAccess.Write)
                m_writer = New WaveWriter(l_file_stream, l_wave_format)

                Try
                    ' ReadTrack delivers each chunk to WriteWaveData. A result of zero or less
                    ' only shows a message, and encoding still runs on whatever was written.
                    If l_cdr.ReadTrack(l_track, _
                        New CdDataReadEventHandler(AddressOf WriteWaveData), Nothing) <= 0 Then
                        cls_binder.dialog_manager.show_info(cls_translation.get_translation("music", "error_track_cant_be_rip", l_track.ToString))
                    End If
                Finally
                    ' The writer and stream are closed before the encoder opens the WAV, including
                    ' when ReadTrack throws.
                    m_writer.Close()
                    l_file_stream.Close()
                End Try

                If Not l_has_cddb Then

                    l_track_name = cls_translation.get_translation("music", "track") & " " & CStr(l_track)

                Else

                    ' CDDB tracks are zero-based, while l_track starts at 1.
                    l_track_name = e_obj_cddb.cdEntry.Tracks(l_track - 1).Title()

                End If

                l_file_name_mp3 = l_album_path & to_file_name(l_artist_name) & " - " & to_file_name(l_track_name) & ".mp3"
                l_encoder.InFile = l_file_name_wav
                l_encoder.OutFile = l_file_name_mp3
                l_encoder.Options = "-b " & l_bitrate
                l_encoder.Start()

                ' Loops on the encoder's running flag while DoEvents keeps the UI responsive. The
                ' next track's WAV is written only after this returns.
                While l_encoder._isRunning
                    System.Windows.Forms.Application.DoEvents()
                End While

                If l_has_cddb Then

                    Try

                        ' Tagging failures are swallowed, so a bad tag does not stop the remaining
                        ' tracks.
                        cls_mp3_writer.write_mp3tag(l_file_name_mp3, _
                            e_obj_cddb.cdEntry.Artist(), _
                            e_obj_cddb.cdEntry.Tracks(l_track - 1).Title(), _
                            e_obj_cddb.cdEntry.Title(), _
                            e_obj_cddb.cdEntry.Year(), _
                            "", _
                            cls_mp3tag.get_genre_id(e_obj_cddb.cdEntry.Genre()), _
                            CByte(l_track))

                    Catch l_err As Exception

                    End Try

                End If

                ' Example: track 3 of 12 gives CInt(0.25 * 100) = 25%.
                RaiseEvent evt_progress_change(cls_translation.get_translation("music", "progress") & _
                    CInt((l_track / e_obj_cddb.track_nb) * 100) & "%")

            Next

            end_folder = l_album_path
            RaiseEvent evt_progress_change(cls_translation.get_translation("music", "cd_rip_successfully"))
            Finally
            l_cdr.UnLockCD()
            is_running = False
            End Try

        End If

        Finally
        l_cdr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Replaces each character listed by Path.GetInvalidFileNameChars with an underscore and keeps
    ''' the length. Nothing gives an empty name. Example: "AC/DC" becomes "AC_DC".
    ''' </summary>
    Private Shared Function to_file_name(ByVal e_name As String) As String

        If IsNothing(e_name) Then Return ""

        Dim l_chars As Char() = e_name.ToCharArray()
        Dim l_invalid As Char() = Path.GetInvalidFileNameChars()

        For l_i As Integer = 0 To l_chars.Length - 1
            If Array.IndexOf(l_invalid, l_chars(l_i)) >= 0 Then l_chars(l_i) = "_"c
        Next

        Return New String(l_chars)

    End Function

    ''' <summary>
    ''' Callback for ReadTrack that writes ea.DataSize bytes of the chunk to the current track's
    ''' writer. Data is ignored while no writer has been created.
    ''' </summary>
    Public Sub WriteWaveData(ByVal sender As Object, ByVal ea As DataReadEventArgs)

        If Not IsNothing(m_writer) Then
            m_writer.Write(ea.Data, 0, CInt(ea.DataSize))
        End If
    End Sub

End Class
