' Wraps the Bass audio engine to play one stream at a time, from local files, CD tracks, remote
' playlists, mms addresses and internet radio, and reports its state through events. play first
' calls stop, then hands the path to open, which picks a decoder from the extension (or the "mms:"
' prefix) and writes the new handle into strm through its ByRef argument, then starts playback and
' a half-second timer. Each timer tick raises evt_info_has_change and raises
' evt_audio_song_has_ended once the position reaches the length. For radio, tags come from the URL
' and a sync callback keeps tagInfo current. get_file_tags reads another file's tags through a
' second handle, strm_tag, which it frees before returning; open still writes is_radio and
' file_extension, which stop also reads.
Imports Un4seen.Bass
Imports Un4seen.Bass.AddOn.Wma
Imports Un4seen.Bass.AddOn.Cd
Imports Un4seen.Bass.AddOn.Flac
Imports Un4seen.Bass.AddOn.Ape
Imports Un4seen.Bass.AddOn.Alac
Imports Un4seen.Bass.AddOn.Aac
Imports Un4seen.Bass.AddOn.Mpc
Imports System.Xml
Imports System.Runtime.InteropServices
Imports DomotixTools
Imports Un4seen.Bass.AddOn.Tags

''' <summary>
''' cette classe est un wrapper au moteur audio Bass
''' </summary>
''' <remarks></remarks>
Public Class cls_audio_player
    Implements IDisposable

    ''' <summary>
    ''' Handle used by every playback, seek, time and tag method; the constructor seeds it with the
    ''' given id and open replaces it when play passes it ByRef.
    ''' </summary>
    Public strm As Integer 'Handle du stream
    ''' <summary>
    ''' Second handle so get_file_tags can inspect another file without touching the stream in strm;
    ''' it is opened and freed within that one call.
    ''' </summary>
    Private strm_tag As Integer  'handle utilisé seulement pour lire les tag
    Private RetVal As Integer = 0

    ''' <summary>
    ''' Instance field, so it is still False when the constructor tests it and BASS_Init runs for
    ''' each new instance.
    ''' </summary>
    Private is_inited As Boolean 'déjà init

    Public BassLibrary As Bass
    Private tim As System.Threading.Timer
    ''' <summary>
    ''' The callback for tim, which play creates; System.Threading.Timer runs it on a thread-pool
    ''' thread, so the events raised from tim_Tick arrive off the caller's thread.
    ''' </summary>
    Private timerDelegate As New System.Threading.TimerCallback(AddressOf tim_Tick)
    ''' <summary>
    ''' Kept in a field so the delegate handed to Bass stays referenced while the native library may
    ''' still call it; a delegate held only in a local could be collected.
    ''' </summary>
    Private mySync As SYNCPROC

    ''' <summary>
    ''' Tags of the current radio stream: cleared by each play, rebuilt from the URL for radio and
    ''' updated in place by MetaSync.
    ''' </summary>
    Public tagInfo As TAG_INFO
    ''' <summary>
    ''' Passed as the download callback to BASS_StreamCreateURL for http streams.
    ''' </summary>
    Private myStreamCreateURL As DOWNLOADPROC  'Déclaration de la fonction de retour  

    'Format de fichier actuel
    Private is_radio As Boolean = False 'vrai si c'est une radio
    ''' <summary>
    ''' Lower-case text after the last dot, or "mms"; stop reads it to know whether a CD drive must
    ''' be released.
    ''' </summary>
    Private file_extension As String 'extension du fichier audio

    'pour la boucle audio
    Public Event evt_audio_song_has_ended()

    Public Enum enum_play_state
        playing
        stopped
        pause
        unknown
    End Enum

    Public Event evt_playing_state_change(ByVal e_state As enum_play_state)
    Public Event evt_info_has_change()
    ''' <summary>
    ''' Carries Nothing when play clears the previous song's tags.
    ''' </summary>
    Public Event evt_meta_data_change(ByVal e_info As cls_tag)

    ''' <summary>
    ''' new, appeler le constructeur avec l'id du stream
    ''' </summary>
    ''' <param name="e_streamid"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal e_streamid As Short)
        strm = e_streamid

        If Me.is_inited = False Then
            ' Sets up the Bass output at 44100 Hz before any stream is created.
            Bass.BASS_Init(1, 44100, BASSInit.BASS_DEVICE_DEFAULT, 0, Nothing)
        End If
        Me.is_inited = True

        RaiseEvent evt_playing_state_change(Me.get_play_state)
    End Sub

#Region "action"

    ''' <summary>
    ''' Joue un fichier audio
    ''' </summary>
    ''' <param name="e_file_path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function play(ByVal e_file_path As String) As Boolean


        ' Frees the previous stream and its timer before strm is overwritten; stop also raises a
        ' state change of its own.
        [stop]()

        Dim l_channel_info As BASS_CHANNELINFO = New BASS_CHANNELINFO()

        ' On failure the state event still fires, so listeners see the state Bass reports for the
        ' handle now in strm.
        If Me.open(e_file_path, strm) = False Then
            RaiseEvent evt_playing_state_change(Me.get_play_state)
            Return False
        End If
        Bass.BASS_ChannelGetInfo(strm, l_channel_info)

        ' False means playback continues from the current position instead of restarting.
        If Bass.BASS_ChannelPlay(strm, False) = False Then
            RaiseEvent evt_playing_state_change(Me.get_play_state)
            Return False
        End If

        ' After this the timer starts at once and ticks every 500 ms, driving the progress and
        ' end-of-song events.
        RaiseEvent evt_playing_state_change(Me.get_play_state)
        'lancer le repartiteur sur la seconde
        tim = New System.Threading.Timer(Me.timerDelegate, Nothing, 0, 500)


        ' Listeners first receive Nothing, so the previous song's tags are dropped even when the
        ' new stream has none.
        tagInfo = Nothing
        Me.meta_info_has_change(Me.tagInfo)


        ' Only radio streams get tags here; local files are read through get_current_stream_tags
        ' or get_file_tags.
        If Me.is_radio Then
            tagInfo = New TAG_INFO(e_file_path)
            If BassTags.BASS_TAG_GetFromURL(Me.strm, Me.tagInfo) = True Then
                Me.meta_info_has_change(Me.tagInfo)
                ' MetaSync is bound to metadata changes on the stream, so tagInfo is refreshed
                ' whenever the station sends new titles.
                mySync = New SYNCPROC(AddressOf Me.MetaSync)
                Dim Syncer As Integer = Bass.BASS_ChannelSetSync(Me.strm, BASSSync.BASS_SYNC_META, 0, mySync, 0)
                ' A second sync, of another type, on the same callback.
                Syncer = Bass.BASS_ChannelSetSync(Me.strm, CType(1001, BASSSync), 0, mySync, 0)

                Dim tags() As String

                tags = Bass.BASS_ChannelGetTagsICY(Me.strm)

                If IsNothing(tags) Then
                    tags = Bass.BASS_ChannelGetTagsHTTP(Me.strm)
                End If

                tags = Bass.BASS_ChannelGetTagsMETA(Me.strm)

                If IsNothing(tags) Then
                    tags = Bass.BASS_ChannelGetTagsOGG(Me.strm)
                End If

                If IsNothing(tags) Then
                    tags = Bass.BASS_ChannelGetTagsWMA(Me.strm)
                End If

                If IsNothing(tags) Then
                    tags = Bass.BASS_ChannelGetTagsID3V1(Me.strm)
                End If

                If IsNothing(tags) Then
                    tags = Bass.BASS_ChannelGetTagsID3V2(Me.strm)
                End If

                If IsNothing(tags) Then
                    tags = Bass.BASS_ChannelGetTagsMP4(Me.strm)
                End If

            End If
        End If


        ' True once playback has started, whether or not radio tags could be read.
        Return True
    End Function

    ''' <summary>
    ''' ouvrir le fichier et retourne un stream
    ''' </summary>
    ''' <param name="e_file_path"></param>
    ''' <param name="e_stream"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function open(ByVal e_file_path As String, ByRef e_stream As Integer) As Boolean

        ' Reset first so a radio flag from the previous stream does not carry over to a local
        ' file.
        Me.is_radio = False
        If e_file_path.StartsWith("mms:") Then
            Me.file_extension = "mms"
        Else
            ' Example: "C:\Music\a.Song.MP3" gives "mp3"; a path with no dot gives index -1 + 1 =
            ' 0, so the whole lower-cased path becomes the extension and falls to Case Else.
            Me.file_extension = e_file_path.Substring(e_file_path.LastIndexOf(".") + 1).ToLower   'récupérer l'extension
        End If
        Select Case Me.file_extension
            Case "asx"
                'This file is server to a remote server
                'We need to read the link
                Dim l_asx_text As String = cls_http.instance.get_url(e_file_path)
                ' A lower-case copy so the tag names below match regardless of the case the server
                ' used.
                Dim l_asx_content As String = l_asx_text.ToLower
                ' An empty reply creates no stream and leaves e_stream unchanged.
                If l_asx_content = "" Then 'false
                    Return False
                End If

                ' Escapes ampersands so LoadXml accepts query strings in the addresses.
                l_asx_content = l_asx_content.Replace("&", "&amp;")

                Dim l_real_address As String
                Dim l_xml As New XmlDocument
                ' With no resolver, parsing fetches no external resources.
                l_xml.XmlResolver = Nothing
                Try
                    l_xml.LoadXml(l_asx_content)
                    ' Takes the href of the ref inside the first entry; a missing element throws
                    ' and is handled by the Catch.
                    l_real_address = (l_xml.GetElementsByTagName("entry").Item(0)).Item("ref").Attributes("href").Value
                    ' The tags are found in lower case, but the address keeps its own case, as the
                    ' server reads it: it is taken back from the same place in the text received.
                    l_real_address = l_asx_text.Substring(l_asx_text.ToLower.IndexOf(l_real_address), l_real_address.Length)
                Catch ex As Exception
                    ' Any parse or lookup error ends here: a beep, a state event and False.
                    Beep()
                    RaiseEvent evt_playing_state_change(Me.get_play_state)
                    Return False
                End Try

                l_xml = Nothing
                ' The address is opened as a WMA stream and flagged as radio.
                e_stream = BassWma.BASS_WMA_StreamCreateFile(l_real_address, 0, 0, 0)
                Me.is_radio = True

            Case "pls"
                ' Same fetch as for asx, lower-cased for searching.
                Dim l_text As String = cls_http.instance.get_url(e_file_path)
                Dim l_content As String = l_text.ToLower
                If l_content = "" Then
                    Return False
                Else
                    ' The 6 skips "file1=". For "[playlist]" newline "file1=abc" newline
                    ' "title1=x", start is 17 and "title1=" is at 21, so the length is 21-17=4,
                    ' giving "abc" once the line end before "title1=" (LF or CR LF) is trimmed.
                    Dim l_url_start As Integer = l_content.IndexOf("file1=") + 6
                    ' A reply without "title1=" gives -1, which fails the check below and returns
                    ' False.
                    Dim l_url_to As Integer = l_content.IndexOf("title1=")

                    If l_url_start < l_url_to Then
                        ' Positions found in the lower-case copy are applied to the original text,
                        ' so the URL keeps its case.
                        Dim l_url As String = l_text.Substring(l_url_start, l_url_to - l_url_start).TrimEnd(ControlChars.Cr, ControlChars.Lf)
                        e_stream = BassWma.BASS_WMA_StreamCreateFile(l_url, 0, 0, 0)
                    Else
                        Return False
                    End If
                End If
                Me.is_radio = True
            Case "mms"
                ' The mms address goes to the WMA decoder unchanged.
                e_stream = BassWma.BASS_WMA_StreamCreateFile(e_file_path, 0, 0, 0)
                Me.is_radio = True

            Case "wma"
                e_stream = BassWma.BASS_WMA_StreamCreateFile(e_file_path, 0, 0, BASSStream.BASS_DEFAULT)

            Case "cda"
                ' With AUTOFREE, Bass frees the CD stream itself when playback ends.
                e_stream = BassCd.BASS_CD_StreamCreateFile(e_file_path, BASSStream.BASS_STREAM_AUTOFREE)

            Case "mp3", "ogg", "wav", "aiff"
                ' An http address with one of these extensions is streamed and treated as radio;
                ' otherwise it is a local file.
                If e_file_path.StartsWith("http") Then
                    e_stream = Bass.BASS_StreamCreateURL(e_file_path, 0, BASSStream.BASS_STREAM_STATUS, Me.myStreamCreateURL, 0)
                    Me.is_radio = True
                Else
                    e_stream = Bass.BASS_StreamCreateFile(e_file_path, 0, 0, BASSStream.BASS_DEFAULT)
                End If

            Case "flac"
                e_stream = BassFlac.BASS_FLAC_StreamCreateFile(e_file_path, 0, 0, BASSStream.BASS_DEFAULT)
            Case "ape"
                e_stream = BassApe.BASS_APE_StreamCreateFile(e_file_path, 0, 0, BASSStream.BASS_DEFAULT)
            Case "m4a"
                e_stream = BassAlac.BASS_ALAC_StreamCreateFile(e_file_path, 0, 0, BASSStream.BASS_DEFAULT)
            Case "mp4"
                e_stream = BassAac.BASS_MP4_StreamCreateFile(e_file_path, 0, 0, BASSStream.BASS_DEFAULT)
            Case "mpc"
                e_stream = BassMpc.BASS_MPC_StreamCreateFile(e_file_path, 0, 0, BASSStream.BASS_DEFAULT)

            Case Else
                ' Only the "http:" prefix is accepted here; any other unknown extension returns
                ' False with e_stream unchanged.
                If e_file_path.StartsWith("http:") Then  'supporte-t-il les radio internet ?
                    e_stream = Bass.BASS_StreamCreateURL(e_file_path, 0, BASSStream.BASS_STREAM_STATUS, Me.myStreamCreateURL, 0)
                    Me.is_radio = True
                Else
                    Return False
                End If
        End Select

        ' Reached after any branch that creates a stream, whatever handle the create call
        ' returned; a failed create shows up in play when BASS_ChannelPlay fails.
        Return True
    End Function

    Public Sub [stop]()
        ' Disposing the timer stops further ticks from reporting on a stream about to be freed.
        If IsNothing(Me.tim) = False Then
            Me.tim.Dispose()
        End If

        RetVal = Bass.BASS_ChannelStop(strm)

        ' Frees the decoder; strm still holds the old number until open writes a new one.
        Bass.BASS_StreamFree(strm)
        ' A CD track also holds the drive, which is released here.
        If Me.file_extension = "cda" Then
            'fermeture du lecteur cd
            BassCd.BASS_CD_Release(0)
        End If

        RaiseEvent evt_playing_state_change(Me.get_play_state)
    End Sub

    ''' <summary>
    ''' met le fichier en pause
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pause()

        ' Toggles: playing goes to paused, paused resumes; a stopped stream is left as it is.
        If Bass.BASS_ChannelIsActive(Me.strm) = BASSActive.BASS_ACTIVE_PLAYING Then
            Bass.BASS_ChannelPause(Me.strm)
        ElseIf Bass.BASS_ChannelIsActive(Me.strm) = BASSActive.BASS_ACTIVE_PAUSED Then
            Bass.BASS_ChannelPlay(Me.strm, False)
        End If
        RaiseEvent evt_playing_state_change(Me.get_play_state)
    End Sub

    ''' <summary>
    ''' pourcentage, en byte, à atteindre pour aller en avant ou en arrière
    ''' </summary>
    ''' <param name="e_value"></param>
    ''' <remarks>cette fonction est utilisée pour le "bouton" des controleurs</remarks>
    Public Sub goto_purcent(ByVal e_value As Byte)
        Dim l_length As Long = Bass.BASS_ChannelGetLength(Me.strm) 'longueur totale du fichier
        Dim l_length_sec As Single = Bass.BASS_ChannelBytes2Seconds(Me.strm, l_length) 'on transforme en "seconde" 
        ' Example: a 200 s track with e_value 25 gives 200 / 100 * 25 = 50 s. Nothing clamps the
        ' value, so any Byte from 0 to 255 is used as given.
        Dim l_new_pos_in_sec As Single = (l_length_sec / 100) * e_value 'nouvelle position

        Bass.BASS_ChannelSetPosition(Me.strm, l_new_pos_in_sec)
    End Sub

#End Region


#Region "info du fichier audio"

    ''' <summary>
    ''' temps écoulé 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function elapsed_time() As String
        Try
            ' The position comes back in bytes and is converted to seconds before formatting.
            Dim l_pos As Long = Bass.BASS_ChannelGetPosition(Me.strm)
            Dim l_pos_sec As Single = Bass.BASS_ChannelBytes2Seconds(Me.strm, l_pos)
            Return (Utils.FixTimespan(l_pos_sec, "MMSS"))
        Catch ex As Exception
            ' Returned only when something in the block throws.
            Return ("--/--")
        End Try
    End Function

    ''' <summary>
    ''' retourne le temps restant
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function remaining_time() As String
        Try
            Dim l_length As Long = Bass.BASS_ChannelGetLength(Me.strm)
            Dim l_pos As Long = Bass.BASS_ChannelGetPosition(Me.strm)
            Dim l_length_sec, l_pos_sec As Single
            l_length_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, l_length)
            l_pos_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, l_pos)

            ' Example: 180 s long at 45 s gives 135 s, shown as minutes and seconds.
            Dim l_remainig_sec As Single = l_length_sec - l_pos_sec

            Return (Utils.FixTimespan(l_remainig_sec, "MMSS"))
        Catch ex As Exception
            Return ("--/--")
        End Try
    End Function

    ''' <summary>
    ''' retourne la durée total, sous format mm/ss
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function total_time() As String
        Try

            Dim l_length As Long = Bass.BASS_ChannelGetLength(Me.strm)
            Dim l_pos As Long = Bass.BASS_ChannelGetPosition(Me.strm)
            Dim l_length_sec, l_pos_sec As Single
            l_length_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, l_length)
            l_pos_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, l_pos)

            Dim l_remainig_sec As Single = l_length_sec - l_pos_sec

            ' Formats the full length only; the position is read but does not affect the result.
            Return (Utils.FixTimespan(l_length_sec, "MMSS"))
        Catch ex As Exception
            Return ("--/--")
        End Try
    End Function

    ''' <summary>
    ''' retourn le pourcentage de lecture sous format byte
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function progress_purcent() As Byte

        Try
            Dim l_length As Long = Bass.BASS_ChannelGetLength(Me.strm)
            Dim l_pos As Long = Bass.BASS_ChannelGetPosition(Me.strm)
            Dim l_length_sec, l_pos_sec As Single
            l_length_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, l_length)
            l_pos_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, l_pos)

            Dim l_remainig_sec As Single = l_length_sec - l_pos_sec
            ' The ratio uses bytes, not seconds: 2,500,000 of 10,000,000 gives 25. A zero length
            ' gives a non-finite value whose conversion to Byte throws, so the Catch returns 0.
            Return (l_pos / l_length * 100)

        Catch ex As Exception
            Return (0)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Step sizes in seconds for the forward and backward methods.
    ''' </summary>
    Private k_small_step As Integer = 5 'avancer/ reculer de 5 sec
    Private k_big_step As Integer = 20 'avancer/ reculer de 20 sec

#Region "forward/rewind"

    Public Sub small_forward()
        'déplacement en avant de 5 secondes
        Dim l_length_sec, l_pos_sec, l_new_pos As Single
        l_length_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, Bass.BASS_ChannelGetLength(Me.strm))
        l_pos_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, Bass.BASS_ChannelGetPosition(Me.strm))

        l_new_pos = l_pos_sec + Me.k_small_step
        ' A jump past the end is skipped: 200 s long at 197 s gives 202, so nothing moves.
        If l_new_pos <= l_length_sec Then
            Bass.BASS_ChannelSetPosition(Me.strm, l_new_pos)
        End If
    End Sub

    Public Sub small_backward()
        'deplacement en arriere de 5 secondes
        Dim l_length_sec, l_pos_sec, l_new_pos As Single
        l_length_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, Bass.BASS_ChannelGetLength(Me.strm))
        l_pos_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, Bass.BASS_ChannelGetPosition(Me.strm))

        l_new_pos = l_pos_sec - Me.k_small_step

        ' A jump below zero lands on 1 s, not 0: at 3 s, 3 - 5 = -2 becomes 1.
        If l_new_pos < 0 Then
            l_new_pos = 1
        End If

        Bass.BASS_ChannelSetPosition(Me.strm, l_new_pos)
    End Sub

    Public Sub big_forward()
        'déplacement en avant de 20 secondes
        Dim l_length_sec, l_pos_sec, l_new_pos As Single
        l_length_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, Bass.BASS_ChannelGetLength(Me.strm))
        l_pos_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, Bass.BASS_ChannelGetPosition(Me.strm))

        l_new_pos = l_pos_sec + Me.k_big_step
        ' Same end check as small_forward, with a 20 s step.
        If l_new_pos <= l_length_sec Then
            Bass.BASS_ChannelSetPosition(Me.strm, l_new_pos)
        End If
    End Sub

    Public Sub big_backward()
        'deplacement en arriere de 20 secondes
        Dim l_length_sec, l_pos_sec, l_new_pos As Single
        l_length_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, Bass.BASS_ChannelGetLength(Me.strm))
        l_pos_sec = Bass.BASS_ChannelBytes2Seconds(Me.strm, Bass.BASS_ChannelGetPosition(Me.strm))

        l_new_pos = l_pos_sec - Me.k_big_step

        ' Same floor of 1 s as small_backward: at 10 s, 10 - 20 = -10 becomes 1.
        If l_new_pos < 0 Then
            l_new_pos = 1
        End If

        Bass.BASS_ChannelSetPosition(Me.strm, l_new_pos)
    End Sub

#End Region


#Region "info"

    Public Function get_play_state() As enum_play_state
        ' Maps the Bass channel activity onto enum_play_state; any other Bass state falls to Case
        ' Else.
        Select Case Bass.BASS_ChannelIsActive(Me.strm)
            Case BASSActive.BASS_ACTIVE_PLAYING
                Return enum_play_state.playing
            Case BASSActive.BASS_ACTIVE_PAUSED
                Return enum_play_state.pause
            Case BASSActive.BASS_ACTIVE_STOPPED
                Return (enum_play_state.stopped)
            Case Else
                Dim l_retour As enum_play_state
                Return l_retour
        End Select
    End Function

#End Region

#Region "tags"
    ''' <summary>
    '''retourne les éléments (Auteur,titre etc...) du stream actuel, Nothing s'il est impossible de lire ces infos
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_current_stream_tags() As cls_tag
        Dim l_tag_info As New TAG_INFO
        Dim l_retour As New cls_tag

        ' Reads tags from the stream now in strm; Nothing is returned when Bass cannot read them.
        If BassTags.BASS_TAG_GetFromFile(strm, l_tag_info) Then

            l_retour = Me.create_tag_from_bass_tag(l_tag_info)

            Return l_retour
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' retourne les tag sur un nouveau stream du fichier demandé
    ''' </summary>
    ''' <param name="e_file"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_file_tags(ByVal e_file As String) As cls_tag
        ' open writes the new handle into strm_tag, so the playing stream in strm is not replaced.
        If Not Me.open(e_file, Me.strm_tag) Then
            Return Nothing
        End If
        Dim l_retour As cls_tag
        Dim l_tag_info As New TAG_INFO
        If BassTags.BASS_TAG_GetFromFile(Me.strm_tag, l_tag_info) Then
            l_retour = Me.create_tag_from_bass_tag(l_tag_info)
        Else
            l_retour = Nothing
        End If

        If Not IsNothing(l_retour) Then
            ' The length is rounded to whole seconds by CInt before being turned into time text.
            l_retour.duration = cls_tools.second_to_time(CInt(Bass.BASS_ChannelBytes2Seconds(Me.strm_tag, Bass.BASS_ChannelGetLength(Me.strm_tag))), False, False)
        End If

        ' The temporary stream is stopped and freed on every path that opened it.
        Bass.BASS_ChannelStop(Me.strm_tag)
        Bass.BASS_StreamFree(Me.strm_tag)

        Return l_retour
    End Function

    Private Sub tim_Tick(ByVal state As Object)
        RaiseEvent evt_info_has_change()

        ' Fires once per play: the timer is disposed before the end event is raised, so later
        ' ticks do not raise it again.
        If Me.progress_purcent >= 100 AndAlso Me.get_play_state = enum_play_state.playing Then
            Me.tim.Dispose()
            RaiseEvent evt_audio_song_has_ended()
        End If
    End Sub


#Region "metadata"

    Private Sub MetaSync(ByVal handle As Integer, _
    ByVal channel As Integer, ByVal data As Integer, _
    ByVal user As Integer)

        ' check update
        If data <> 0 Then
            Dim meta As String = Marshal.PtrToStringAnsi(New IntPtr(data))
        End If


        ' Bass calls this with a pointer to the new metadata; listeners are told only when the
        ' update reports success.
        If tagInfo.UpdateFromMETA(data, False) = True Then
            Me.meta_info_has_change(Me.tagInfo)
        End If
    End Sub

    Private Sub meta_info_has_change(ByVal e_tag As TAG_INFO)
        Dim l_info As cls_tag = Nothing

        ' A Nothing tag is passed on as Nothing, which tells listeners to clear their display.
        If Not IsNothing(e_tag) Then
            l_info = Me.create_tag_from_bass_tag(e_tag)
        End If

        RaiseEvent evt_meta_data_change(l_info)
    End Sub

#End Region

    Private Function create_tag_from_bass_tag(ByVal e_tag As TAG_INFO) As cls_tag
        Dim l_tag As New cls_tag
        Dim l_index As Integer

        ' Removes null padding from the tag fields; only genre is checked for Nothing, so album,
        ' artist and title must be set.
        l_tag.album = e_tag.album.Replace(vbNullChar, "")
        l_tag.artist = e_tag.artist.Replace(vbNullChar, "")

        If IsNothing(e_tag.genre) Then
            e_tag.genre = ""
        End If
        l_tag.genre = e_tag.genre.Replace(vbNullChar, "")

        l_tag.title = e_tag.title.Replace(vbNullChar, "")

        ' Cuts a title that repeats the artist after its start: "Song Artist" with artist "Artist"
        ' gives index 5 and "Song ". An empty artist gives index 0 and leaves the title as it is.
        l_index = l_tag.title.IndexOf(l_tag.artist)
        If l_index > 0 Then
            l_tag.title = l_tag.title.Substring(0, l_index)
        End If

        ' Deletes runs of three or more spaces entirely: "Abc     " becomes "Abc", and "a   b"
        ' becomes "ab".
        l_tag.album = Text.RegularExpressions.Regex.Replace(l_tag.album, " {3,}", "")
        l_tag.artist = Text.RegularExpressions.Regex.Replace(l_tag.artist, " {3,}", "")
        l_tag.title = Text.RegularExpressions.Regex.Replace(l_tag.title, " {3,}", "")

        Try
            ' Exceptions here are ignored, so genre keeps its cleaned text.
            If [Enum].IsDefined(GetType(ID3v1Genre), e_tag.genre) Then
                Dim l_genre As String = [Enum].Parse(GetType(ID3v1Genre), e_tag.genre)
                l_tag.genre = l_genre
            End If
        Catch ex As Exception
        End Try

        Return l_tag
    End Function

#End Region


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Stops and frees the stream, then shuts down the Bass output itself, which every other
        ' instance of this class also uses; errors are swallowed.
        If Not Me.disposedValue Then
            Try
                RetVal = Bass.BASS_ChannelStop(strm)

                Bass.BASS_StreamFree(strm)

                Bass.BASS_Stop()
                Bass.BASS_Free()
            Catch ex As Exception
            End Try
        End If
        ' Set in all cases, so later calls do nothing.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the garbage collector that no finalizer needs to run for this object.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class

''' <summary>
''' Plain holder for tag text; duration is filled only by get_file_tags.
''' </summary>
Public Class cls_tag
    Public artist, album, title, genre, duration As String 'durée au format hh:mm:ss
End Class
