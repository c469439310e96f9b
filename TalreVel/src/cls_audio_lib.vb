Imports ZalviVo
Imports DomotixTools

''' <summary>
''' The music library: each indexed audio file with its tags, browsed by genre (genre, then artist),
''' by artist (artist, then album) or by a search, and drawn at random for generated playlists. The
''' rows are kept in pref_directory\lorvelor_audio.xml (ds_audio_lib).
''' </summary>
Public Class cls_audio_lib
    Implements IDisposable

    Public Enum enum_view_type
        Genre
        Artiste
        Recherche
        Playlist
    End Enum

    ''' <summary>
    ''' Which view the explorer asks for; the same path reads as a genre, an artist or a search.
    ''' </summary>
    Public Shared current_view As enum_view_type = enum_view_type.Genre

    ''' <summary>
    ''' The library the Shared members read: the last one opened.
    ''' </summary>
    Private Shared obj_instance As cls_audio_lib
    Private Const k_random_count As Integer = 50
    Private Shared obj_random As New Random

    Private ds As New ds_audio_lib
    Private xml_path As String
    Private audio_player As WellaVik.cls_audio_player

    Public Event evt_data_changed()

    Public Sub New(ByVal e_pref_directory As String, ByRef e_audio_player As WellaVik.cls_audio_player)
        xml_path = e_pref_directory & "lorvelor_audio.xml"
        audio_player = e_audio_player
        If IO.File.Exists(xml_path) Then
            Try
                ds.ReadXml(xml_path)
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Music: impossible de lire la bibliothèque audio: " & ex.Message)
            End Try
        End If
        obj_instance = Me
    End Sub

    ''' <summary>
    ''' Adds a file with its tags, or reads them again for a file already there, and saves the rows:
    ''' the indexer does not offer a file again once its folder is scanned.
    ''' </summary>
    Public Sub insert_audio(ByVal e_path As String)
        Dim l_tag As New cls_mp3tag
        l_tag.init(audio_player, e_path)
        SyncLock ds
            Dim l_row As DataRow = ds.tbl_audio.Rows.Find(e_path)
            If IsNothing(l_row) Then
                l_row = ds.tbl_audio.NewRow
                l_row("au_path") = e_path
                ds.tbl_audio.Rows.Add(l_row)
            End If
            l_row("au_title") = l_tag.title
            l_row("au_artist") = l_tag.artist
            l_row("au_album") = l_tag.album
            l_row("au_genre") = l_tag.genre
            l_row("au_duration") = l_tag.duration
            save()
        End SyncLock
        RaiseEvent evt_data_changed()
    End Sub

    Private Sub save()
        ds.AcceptChanges()
        ds.WriteXml(xml_path)
    End Sub

    ''' <summary>
    ''' Empties the library; False when none is open.
    ''' </summary>
    Public Shared Function empty_db() As Boolean
        If IsNothing(obj_instance) Then Return False
        SyncLock obj_instance.ds
            obj_instance.ds.tbl_audio.Clear()
            obj_instance.save()
        End SyncLock
        obj_instance.raise_data_changed()
        Return True
    End Function

    Private Sub raise_data_changed()
        RaiseEvent evt_data_changed()
    End Sub

#Region "Explorer"

    Private Function select_rows(ByVal e_filter As String, ByVal ParamArray e_values() As String) As DataRow()
        For l_index As Integer = 0 To e_values.Length - 1
            e_filter = e_filter.Replace("{" & l_index & "}", "'" & e_values(l_index).Replace("'", "''") & "'")
        Next
        SyncLock ds
            Return ds.tbl_audio.Select(e_filter, "au_artist, au_album, au_title")
        End SyncLock
    End Function

    ''' <summary>
    ''' The distinct non-empty values of a column, sorted, as folders.
    ''' </summary>
    Private Function values_as_folders(ByVal e_rows As DataRow(), ByVal e_column As String, ByVal e_parent As String) As col_explorer_item
        Dim l_values As New SortedList(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        For Each l_row As DataRow In e_rows
            Dim l_value As String = l_row(e_column).ToString
            If l_value <> "" AndAlso Not l_values.ContainsKey(l_value) Then l_values.Add(l_value, l_value)
        Next
        Dim l_folders As New col_explorer_item
        For Each l_value As String In l_values.Keys
            Dim l_item As New cls_explorer_item
            l_item.type = enum_explorer_item_type.folder
            l_item.text = l_value
            l_item.path = e_parent & l_value
            l_folders.add(l_item)
        Next
        Return l_folders
    End Function

    Private Function rows_as_files(ByVal e_rows As DataRow()) As col_explorer_item
        Dim l_files As New col_explorer_item
        For Each l_row As DataRow In e_rows
            Dim l_item As New cls_explorer_item
            l_item.type = enum_explorer_item_type.file
            l_item.text = l_row("au_title").ToString
            l_item.path = l_row("au_path").ToString
            l_item.t_info.Add("list_item_artist", l_row("au_artist").ToString)
            l_item.t_info.Add("list_item_album", l_row("au_album").ToString)
            l_item.t_info.Add("list_item_duration", l_row("au_duration").ToString)
            l_files.add(l_item)
        Next
        Return l_files
    End Function

    ''' <summary>
    ''' The genres or the artists of the library, as the current view asks.
    ''' </summary>
    Public Property root_folders() As col_explorer_item
        Get
            If current_view = enum_view_type.Genre Then Return values_as_folders(select_rows(""), "au_genre", "")
            If current_view = enum_view_type.Artiste Then Return values_as_folders(select_rows(""), "au_artist", "")
            Return New col_explorer_item
        End Get
        Set(ByVal value As col_explorer_item)
        End Set
    End Property

    ''' <summary>
    ''' "Rock" in the genre view lists the artists of that genre; "Artist" in the artist view lists
    ''' the artist's albums.
    ''' </summary>
    Public Function get_folder_list(ByVal e_path As String) As col_explorer_item
        Dim l_parts As String() = e_path.TrimEnd("\"c).Split("\"c)
        If l_parts.Length <> 1 Then Return New col_explorer_item
        If current_view = enum_view_type.Genre Then Return values_as_folders(select_rows("au_genre = {0}", l_parts(0)), "au_artist", l_parts(0) & "\")
        If current_view = enum_view_type.Artiste Then Return values_as_folders(select_rows("au_artist = {0}", l_parts(0)), "au_album", l_parts(0) & "\")
        Return New col_explorer_item
    End Function

    ''' <summary>
    ''' The songs of a genre ("Rock", "Rock\Artist"), of an artist ("Artist", "Artist\Album"), or of
    ''' a search: "new_search" asks for the words to look for in titles, artists and albums.
    ''' </summary>
    Public Function get_file_list(ByVal e_path As String) As col_explorer_item
        Dim l_parts As String() = e_path.TrimEnd("\"c).Split("\"c)
        Select Case current_view
            Case enum_view_type.Genre
                If l_parts.Length = 1 Then Return rows_as_files(select_rows("au_genre = {0}", l_parts(0)))
                Return rows_as_files(select_rows("au_genre = {0} AND au_artist = {1}", l_parts(0), l_parts(1)))
            Case enum_view_type.Artiste
                If l_parts.Length = 1 Then Return rows_as_files(select_rows("au_artist = {0}", l_parts(0)))
                Return rows_as_files(select_rows("au_artist = {0} AND au_album = {1}", l_parts(0), l_parts(1)))
            Case enum_view_type.Recherche
                Dim l_words As String = cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("music", "type_search"), "")
                If IsNothing(l_words) OrElse l_words.Trim = "" Then Return New col_explorer_item
                l_words = "%" & l_words.Trim.Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]") & "%"
                Return rows_as_files(select_rows("au_title LIKE {0} OR au_artist LIKE {0} OR au_album LIKE {0}", l_words))
        End Select
        Return New col_explorer_item
    End Function

    Public Function get_genre_list() As ArrayList
        Dim l_genres As New ArrayList
        For Each l_item As cls_explorer_item In values_as_folders(select_rows(""), "au_genre", "")
            l_genres.Add(l_item.text)
        Next
        Return l_genres
    End Function

#End Region

#Region "Random"

    ''' <summary>
    ''' Up to fifty songs drawn at random, in random order (the list is keyed by a random number).
    ''' </summary>
    Private Shared Function draw(ByVal e_rows As DataRow()) As SortedList
        Dim l_list As New SortedList
        Dim l_rows As New List(Of DataRow)(e_rows)
        While l_rows.Count > 0 AndAlso l_list.Count < k_random_count
            Dim l_index As Integer = obj_random.Next(l_rows.Count)
            Dim l_tag As New cls_mp3tag
            l_tag.path = l_rows(l_index)("au_path").ToString
            l_tag.title = l_rows(l_index)("au_title").ToString
            l_tag.artist = l_rows(l_index)("au_artist").ToString
            l_tag.album = l_rows(l_index)("au_album").ToString
            l_tag.genre = l_rows(l_index)("au_genre").ToString
            l_tag.duration = l_rows(l_index)("au_duration").ToString
            l_list.Add(l_list.Count.ToString("0000") & obj_random.Next(100000).ToString("00000"), l_tag)
            l_rows.RemoveAt(l_index)
        End While
        Return l_list
    End Function

    Public Shared Function get_random_mp3() As SortedList
        If IsNothing(obj_instance) Then Return New SortedList
        Return draw(obj_instance.select_rows(""))
    End Function

    ''' <summary>
    ''' Songs of a folder and its subfolders.
    ''' </summary>
    Public Shared Function get_random_mp3_from_path(ByVal e_path As String) As SortedList
        If IsNothing(obj_instance) Then Return New SortedList
        Dim l_folder As String = e_path.TrimEnd("\"c, "/"c)
        Dim l_rows As New List(Of DataRow)
        For Each l_row As DataRow In obj_instance.select_rows("")
            Dim l_path As String = l_row("au_path").ToString
            If l_path.StartsWith(l_folder & "\") OrElse l_path.StartsWith(l_folder & "/") Then l_rows.Add(l_row)
        Next
        Return draw(l_rows.ToArray)
    End Function

    Public Shared Function get_random_mp3_from_genre(ByVal e_genres As ArrayList) As SortedList
        If IsNothing(obj_instance) OrElse IsNothing(e_genres) Then Return New SortedList
        Dim l_rows As New List(Of DataRow)
        For Each l_row As DataRow In obj_instance.select_rows("")
            If e_genres.Contains(l_row("au_genre").ToString) Then l_rows.Add(l_row)
        Next
        Return draw(l_rows.ToArray)
    End Function

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock ds
            save()
        End SyncLock
    End Sub

End Class
