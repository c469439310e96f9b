Imports DomotixTools

''' <summary>
''' The film library: information, cover and progress of each film by path, kept in
''' movie_info.xml in the preferences folder. Its lists follow explore_mode: films of a genre or
''' a year, by progress, found by a search, all, or the last added.
''' </summary>
Public Class cls_video_lib

    Public Enum enum_explore_mode
        genre
        year
        search
        progression
        all
        recent
    End Enum

    ''' <summary>
    ''' The progress stored for a film seen to its end.
    ''' </summary>
    Public Const k_seen As Integer = 99999
    ''' <summary>
    ''' The recent list shows the films last added, newest first.
    ''' </summary>
    Private Const k_recent_count As Integer = 20

    Public explore_mode As enum_explore_mode = enum_explore_mode.all
    Public Event evt_data_changed()

    Private xml_path As String
    Private ds As New ds_movie_info

    ''' <summary>
    ''' e_extensions are the indexed ones; the library holds only what it is given.
    ''' </summary>
    Public Sub New(ByVal e_pref_directory As String, ByVal e_extensions As String)
        xml_path = e_pref_directory & "movie_info.xml"
        If IO.File.Exists(xml_path) Then
            Try
                ds.ReadXml(xml_path)
            Catch ex As Exception
                ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Impossible de lire la base vidéo " & xml_path & ": " & ex.Message)
            End Try
        End If
    End Sub

#Region "films"

    Public Function video_exists_in_db(ByVal e_path As String) As Boolean
        Return Not IsNothing(get_row(e_path))
    End Function

    ''' <summary>
    ''' Nothing for a film the library doesn't hold.
    ''' </summary>
    Public Function get_video_info(ByVal e_path As String) As cls_movie_tags
        SyncLock ds
            Dim l_row As DataRow = get_row(e_path)
            If IsNothing(l_row) Then Return Nothing
            Return to_tags(l_row)
        End SyncLock
    End Function

    ''' <summary>
    ''' Adds the film, or replaces its information; a film already held keeps its progress.
    ''' </summary>
    Public Sub add_video_info(ByVal e_info As cls_movie_tags)
        SyncLock ds
            Dim l_row As DataRow = get_row(e_info.path)
            If IsNothing(l_row) Then
                l_row = ds.tbl_movie.NewRow
                l_row("mov_path") = e_info.path
                l_row("mov_num") = last_num + 1
                ds.tbl_movie.Rows.Add(l_row)
            End If
            l_row("mov_title") = e_info.title
            l_row("mov_synopsis") = e_info.synopsis
            l_row("mov_year") = e_info.year
            l_row("mov_duration") = e_info.duration
            l_row("mov_realisator") = e_info.realisator
            l_row("mov_actors") = e_info.actors
            l_row("mov_category") = e_info.category
            l_row("mov_url") = e_info.url
            l_row("mov_image") = If(IsNothing(e_info.image), DBNull.Value, CObj(cls_image.image_to_byte_array(e_info.image)))
        End SyncLock
        save()
    End Sub

    Public Sub delete_movie_info(ByVal e_path As String)
        SyncLock ds
            Dim l_row As DataRow = get_row(e_path)
            If IsNothing(l_row) Then Exit Sub
            ds.tbl_movie.Rows.Remove(l_row)
        End SyncLock
        save()
    End Sub

    Public Sub empty_db()
        SyncLock ds
            ds.tbl_movie.Rows.Clear()
        End SyncLock
        save()
    End Sub

#End Region

#Region "progress"

    ''' <summary>
    ''' Milliseconds reached, k_seen once seen, 0 for a film never started.
    ''' </summary>
    Public Function get_movie_progress(ByVal e_path As String) As Integer
        SyncLock ds
            Dim l_row As DataRow = get_row(e_path)
            If IsNothing(l_row) Then Return 0
            Return CInt(l_row("mov_progress"))
        End SyncLock
    End Function

    ''' <summary>
    ''' A film played before it was indexed is added, titled from its file name.
    ''' </summary>
    Public Sub store_movie_progress(ByVal e_path As String, ByVal e_progress As Integer)
        If Not video_exists_in_db(e_path) Then
            Dim l_info As New cls_movie_tags
            l_info.path = e_path
            l_info.title = IO.Path.GetFileNameWithoutExtension(e_path)
            add_video_info(l_info)
        End If
        update_field("mov_progress", e_progress, e_path)
    End Sub

#End Region

#Region "edition"

    Public Sub update_movie_title(ByVal e_value As String, ByVal e_path As String)
        update_field("mov_title", e_value, e_path)
    End Sub

    Public Sub update_movie_duration(ByVal e_value As String, ByVal e_path As String)
        update_field("mov_duration", e_value, e_path)
    End Sub

    Public Sub update_movie_category(ByVal e_value As String, ByVal e_path As String)
        update_field("mov_category", e_value, e_path)
    End Sub

    Public Sub update_movie_actors(ByVal e_value As String, ByVal e_path As String)
        update_field("mov_actors", e_value, e_path)
    End Sub

    Public Sub update_movie_director(ByVal e_value As String, ByVal e_path As String)
        update_field("mov_realisator", e_value, e_path)
    End Sub

    ''' <summary>
    ''' The cover from a picture file.
    ''' </summary>
    Public Sub update_movie_cover(ByVal e_file As String, ByVal e_path As String)
        Dim l_image As Image = cls_image.load_image(e_file, False)
        If Not IsNothing(l_image) Then update_movie_cover(l_image, e_path)
    End Sub

    Public Sub update_movie_cover(ByVal e_image As Image, ByVal e_path As String)
        update_field("mov_image", cls_image.image_to_byte_array(e_image), e_path)
    End Sub

#End Region

#Region "lists"

    ''' <summary>
    ''' The genres (genre mode) or the years (year mode) that the films have, as folders.
    ''' </summary>
    Public Property root_folders() As ZalviVo.col_explorer_item
        Get
            Dim l_result As New ZalviVo.col_explorer_item
            Dim l_column As String
            Select Case explore_mode
                Case enum_explore_mode.genre
                    l_column = "mov_category"
                Case enum_explore_mode.year
                    l_column = "mov_year"
                Case Else
                    Return l_result
            End Select
            Dim l_values As New List(Of String)
            SyncLock ds
                For Each l_row As DataRow In ds.tbl_movie.Rows
                    Dim l_value As String = l_row(l_column).ToString
                    If l_value <> "" AndAlso l_value <> "0" AndAlso Not l_values.Contains(l_value) Then l_values.Add(l_value)
                Next
            End SyncLock
            l_values.Sort()
            If explore_mode = enum_explore_mode.year Then l_values.Reverse()
            For Each l_value As String In l_values
                Dim l_item As New ZalviVo.cls_explorer_item
                l_item.type = ZalviVo.enum_explorer_item_type.folder
                l_item.text = l_value
                l_item.path = l_value
                l_result.add(l_item)
            Next
            Return l_result
        End Get
        Set(ByVal value As ZalviVo.col_explorer_item)
        End Set
    End Property

    ''' <summary>
    ''' e_path is the genre, the year or the progress folder (progress_unseen\, progress_partial\,
    ''' progress_seen\); the search asks for its text.
    ''' </summary>
    Public Function get_file_list(ByVal e_path As String) As ZalviVo.col_explorer_item
        Dim l_key As String = If(e_path, "").TrimEnd("\"c)
        Dim l_text As String = ""
        If explore_mode = enum_explore_mode.search Then
            l_text = ZalviVo.cls_binder.dialog_manager.show_keyboard(cls_translation.get_translation("video", "search_text"), "").ToLower
            If l_text = "" Then Return New ZalviVo.col_explorer_item
        End If

        Dim l_films As New List(Of cls_movie_tags)
        SyncLock ds
            For Each l_row As DataRow In ds.tbl_movie.Rows
                Dim l_progress As Integer = CInt(l_row("mov_progress"))
                Dim l_keep As Boolean
                Select Case explore_mode
                    Case enum_explore_mode.genre
                        l_keep = l_row("mov_category").ToString = l_key
                    Case enum_explore_mode.year
                        l_keep = l_row("mov_year").ToString = l_key
                    Case enum_explore_mode.progression
                        l_keep = (l_key = "progress_unseen" And l_progress = 0) Or (l_key = "progress_partial" And l_progress > 0 And l_progress <> k_seen) Or (l_key = "progress_seen" And l_progress = k_seen)
                    Case enum_explore_mode.search
                        l_keep = (l_row("mov_title").ToString & vbLf & l_row("mov_actors").ToString & vbLf & l_row("mov_realisator").ToString).ToLower.Contains(l_text)
                    Case Else
                        l_keep = True
                End Select
                If l_keep Then l_films.Add(to_tags(l_row))
            Next
        End SyncLock
        If explore_mode = enum_explore_mode.recent Then
            l_films.Sort(Function(a, b) b.num.CompareTo(a.num))
            If l_films.Count > k_recent_count Then l_films.RemoveRange(k_recent_count, l_films.Count - k_recent_count)
        Else
            l_films.Sort(Function(a, b) String.Compare(a.title, b.title))
        End If

        Dim l_result As New ZalviVo.col_explorer_item
        For Each l_tags As cls_movie_tags In l_films
            Dim l_item As New ZalviVo.cls_explorer_item
            l_item.type = ZalviVo.enum_explorer_item_type.file
            l_item.path = l_tags.path
            l_item.text = l_tags.title
            l_item.image = l_tags.image
            l_item.t_info.Add("list_item_duration", l_tags.duration)
            l_item.t_info.Add("list_item_year", l_tags.year)
            l_item.t_info.Add("list_item_category", l_tags.category)
            l_item.t_info.Add("list_item_director", l_tags.realisator)
            l_item.t_info.Add("list_item_actors", l_tags.actors)
            l_item.t_info.Add("list_item_summary", l_tags.synopsis)
            l_item.t_info.Add("list_item_seen", l_tags.seen_duration)
            l_item.t_info.Add("list_item_description", l_tags.get_text)
            l_result.add(l_item)
        Next
        Return l_result
    End Function

#End Region

#Region "private"

    Private ReadOnly Property last_num() As Integer
        Get
            Dim l_max As Integer = 0
            For Each l_row As DataRow In ds.tbl_movie.Rows
                l_max = Math.Max(l_max, CInt(l_row("mov_num")))
            Next
            Return l_max
        End Get
    End Property

    Private Function get_row(ByVal e_path As String) As DataRow
        If IsNothing(e_path) Then Return Nothing
        SyncLock ds
            Return ds.tbl_movie.Rows.Find(e_path)
        End SyncLock
    End Function

    Private Function to_tags(ByVal e_row As DataRow) As cls_movie_tags
        Dim l_tags As New cls_movie_tags
        l_tags.path = e_row("mov_path").ToString
        l_tags.num = CInt(e_row("mov_num"))
        l_tags.title = e_row("mov_title").ToString
        l_tags.synopsis = e_row("mov_synopsis").ToString
        If Not IsDBNull(e_row("mov_year")) Then l_tags.year = CInt(e_row("mov_year"))
        l_tags.duration = e_row("mov_duration").ToString
        l_tags.realisator = e_row("mov_realisator").ToString
        l_tags.actors = e_row("mov_actors").ToString
        l_tags.category = e_row("mov_category").ToString
        l_tags.url = e_row("mov_url").ToString
        If Not IsDBNull(e_row("mov_image")) Then l_tags.image = cls_image.byte_array_to_img(CType(e_row("mov_image"), Byte()))
        Dim l_progress As Integer = CInt(e_row("mov_progress"))
        If l_progress = k_seen Then
            l_tags.seen_duration = cls_translation.get_translation("video", "progress_seen")
        ElseIf l_progress > 0 Then
            l_tags.seen_duration = cls_tools.second_to_time(l_progress \ 1000, False)
        End If
        Return l_tags
    End Function

    Private Sub update_field(ByVal e_column As String, ByVal e_value As Object, ByVal e_path As String)
        SyncLock ds
            Dim l_row As DataRow = get_row(e_path)
            If IsNothing(l_row) Then Exit Sub
            l_row(e_column) = If(IsNothing(e_value), DBNull.Value, e_value)
        End SyncLock
        save()
    End Sub

    Private Sub save()
        SyncLock ds
            ds.AcceptChanges()
            ds.WriteXml(xml_path, XmlWriteMode.WriteSchema)
        End SyncLock
        RaiseEvent evt_data_changed()
    End Sub

#End Region

End Class
