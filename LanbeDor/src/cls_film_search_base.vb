''' <summary>
''' Base for film sources. Subclasses supply regions, theatres, per-theatre films and weekly
''' releases. The base adds choose_cinema, a dialog sequence built on these, and a movie cache keyed
''' by movie number. The cache is a typed dataset loaded from movie_cache.xml when the object is
''' built, pruned of rows older than 21 days, and written back in full after every addition.
''' Subclasses read it through get_from_cache and fill it through add_to_cache.
''' </summary>
Public MustInherit Class cls_film_search_base
    Public Enum enum_cinema_week
        current = 0
        [next] = 1
    End Enum

    Private ds As xsd_movie
    Private xml_path As String

    Public MustOverride Function get_localization_list() As ArrayList

    Public MustOverride Function get_cinema_list(ByVal e_localization As cls_localization) As ArrayList

    Public MustOverride Function get_cinema_films(ByVal e_cine As cls_cinema) As cls_movie_list

    Public MustOverride Function get_new_film_for_week(ByVal e_week As enum_cinema_week) As cls_movie_list

    ''' <summary>
    ''' Sources returning False skip the region step, and get_cinema_list then receives Nothing.
    ''' </summary>
    Public Overridable Function source_manage_dept() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when a dialog is cancelled or no theatre is found. Only a missing region
    ''' choice shows a message.
    ''' </summary>
    Public Function choose_cinema() As cls_cinema
        Dim dept_list As ArrayList
        Dim cine_list As ArrayList
        Dim cine_index As Integer
        Dim dept_index As Integer

        'Récupération des départements
        'Sélection du département
        If source_manage_dept() Then
            ZalviVo.cls_binder.dialog_manager.show_wait(DomotixTools.cls_translation.get_translation("cinema", "downloading_department_list", New String(-1) {}))
            dept_list = get_localization_list()
            ZalviVo.cls_binder.dialog_manager.close_wait()

            dept_index = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("cinema", "title_select_departement", New String(-1) {}), dept_list)

            If dept_index = -1 Then
                ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("cinema", "error_department_selection_required", New String(-1) {}))
                Return Nothing
            End If
        End If

        'Récupération des cinémas
        'Sélection du cinéma
        If source_manage_dept() Then
            ' Repeats the check above, so dept_list and dept_index are read only on the branch
            ' where they were set.
            ZalviVo.cls_binder.dialog_manager.show_wait(DomotixTools.cls_translation.get_translation("cinema", "downloading_cinema_list", New String(-1) {}))
            cine_list = get_cinema_list(CType(dept_list(dept_index), cls_localization))
        Else
            cine_list = get_cinema_list(Nothing)
        End If
        ' Runs on both branches, even though a wait dialog was opened only on the region branch.
        ZalviVo.cls_binder.dialog_manager.close_wait()

        If cine_list.Count = 0 Then
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("cinema", "no_cinema_found", New String(-1) {}))
            Return Nothing
        End If

        cine_index = ZalviVo.cls_binder.dialog_manager.show_choice(DomotixTools.cls_translation.get_translation("cinema", "title_select_cinema", New String(-1) {}), cine_list)

        If cine_index = -1 Then
            Return Nothing
        End If

        ' Items are cast back to cls_cinema, so get_cinema_list must fill the list with cls_cinema
        ' objects.
        Return CType(cine_list(cine_index), cls_cinema)
    End Function

    Public Sub New(ByVal e_directory As String)
        ' The directory is concatenated as is, so it must end with a path separator. For example,
        ' "prefs\" gives "prefs\movie_cache.xml".
        xml_path = e_directory & "movie_cache.xml"

        ds = New xsd_movie

        ' An existing cache is loaded and pruned. Otherwise the empty dataset is written, so the
        ' file exists from then on.
        If IO.File.Exists(xml_path) Then
            ds.ReadXml(xml_path)
            clean_file()
        Else
            ds.WriteXml(xml_path)
        End If
    End Sub

    'Retourne un objet tag film à partir de son numéro
    Protected Function get_from_cache(ByVal e_num As Integer) As cls_movie_tags
        Dim rows As DataRow()
        Dim row As xsd_movie.tbl_movieRow
        Dim result As cls_movie_tags

        'data
        rows = ds.tbl_movie.Select("mov_num = " & e_num)

        If IsNothing(rows) OrElse rows.Length = 0 Then
            Return Nothing
        End If

        row = CType(rows(0), xsd_movie.tbl_movieRow)

        result = New cls_movie_tags

        ' A null column leaves the field at its default: Nothing for strings and images, 0 for
        ' numbers.
        If Not row.Ismov_actorsNull Then
            result.actors = row.mov_actors
        End If

        If Not row.Ismov_categoryNull Then
            result.category = row.mov_category
        End If

        If Not row.Ismov_durationNull Then
            result.duration = row.mov_duration
        End If

        If Not row.Ismov_imageNull Then
            ' Images are stored as byte arrays and converted back here.
            result.image = DomotixTools.cls_image.byte_array_to_img(row.mov_image)
        End If

        result.num = row.mov_num

        If Not row.Ismov_realisatorNull Then
            result.realisator = row.mov_realisator
        End If

        If Not row.Ismov_synopsisNull Then
            result.synopsis = row.mov_synopsis
        End If

        If Not row.Ismov_titleNull Then
            result.title = row.mov_title
        End If

        If Not row.Ismov_urlNull Then
            result.url = row.mov_url
        End If

        If Not row.Ismov_yearNull Then
            result.year = row.mov_year
        End If

        Return result
    End Function

    'ajoute un objet film dans le cache
    Protected Sub add_to_cache(ByVal e_movie As cls_movie_tags)
        Dim row As xsd_movie.tbl_movieRow
        Dim tbl As xsd_movie.tbl_movieDataTable
        Dim img As Byte()

        tbl = ds.tbl_movie

        'data
        row = tbl.Newtbl_movieRow

        row.mov_actors = e_movie.actors
        row.mov_category = e_movie.category
        row.mov_duration = e_movie.duration
        img = DomotixTools.cls_image.image_to_byte_array(e_movie.image)

        row.mov_image = img
        row.mov_realisator = e_movie.realisator
        row.mov_synopsis = e_movie.synopsis
        row.mov_url = e_movie.url
        row.mov_year = e_movie.year
        row.mov_num = e_movie.num
        row.mov_title = e_movie.title

        ' This insertion time is what clean_file compares against.
        row.mov_date_ajout = Date.Now

        tbl.Rows.Add(row)

        ds.WriteXml(xml_path)
    End Sub

    'Enlève les fichie de plus de 3 semaines
    Private Sub clean_file()
        Dim rows As DataRow()
        Dim row As xsd_movie.tbl_movieRow

        ' The cutoff is 21 days before now. A row added 22 days ago is selected, while one added
        ' 20 days ago is kept.
        rows = Me.ds.tbl_movie.Select("mov_date_ajout < '" & DateTime.Now.AddDays(-21) & "'")
        For Each row In rows
            ' Delete marks the rows, and the following WriteXml saves the dataset without them.
            row.Delete()
        Next

        ds.WriteXml(xml_path)
    End Sub

End Class
