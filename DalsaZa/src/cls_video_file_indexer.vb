''' <summary>
''' Handles newly detected video files for a file indexer base set up with given extensions, a
''' preferred directory and the "video" category. Files already in the video library are ignored;
''' otherwise the current search source is queried with the file name. The first proposition is
''' fetched in full by its num, given the file path and a generated cover when it has no image, then
''' stored. With no propositions, a bare entry titled by the file name is stored instead.
''' </summary>
Public Class cls_video_file_indexer

    Inherits ZalviVo.cls_file_indexer_base


    Private video_lib As cls_video_lib

    Private obj_search As cls_film_search_manager

    Public Sub New(ByVal e_extensions As String, ByVal e_pref_directory As String, ByRef e_video_lib As cls_video_lib, ByRef e_obj_search As cls_film_search_manager)

        MyBase.New(e_extensions, e_pref_directory, "video")

        video_lib = e_video_lib

        obj_search = e_obj_search

    End Sub

    Public Overrides Sub new_file_detected(ByVal e_file_path As String)

        If Not video_lib.video_exists_in_db(e_file_path) Then

            Dim l_film_name As String = IO.Path.GetFileNameWithoutExtension(e_file_path)
            Dim l_propositions As cls_movie_list

            Dim l_film As cls_movie_tags
            l_propositions = obj_search.current_source.get_propositions(l_film_name)
            If l_propositions.Count > 0 Then
                ' set_informations returns a new record that replaces the first proposition, so
                ' the path has to be assigned after this call.
                l_propositions(0) = obj_search.current_source.set_informations(l_propositions.Item(0).num)
                l_propositions(0).path = e_file_path
                If IsNothing(l_propositions(0).image) Then
                    l_propositions(0).generate_video_cover()
                End If
                video_lib.add_video_info(l_propositions(0))
            Else
                l_film = New cls_movie_tags
                l_film.path = e_file_path
                l_film.title = IO.Path.GetFileNameWithoutExtension(e_file_path)
                l_film.generate_video_cover()
                video_lib.add_video_info(l_film)
            End If
        End If

    End Sub

End Class
