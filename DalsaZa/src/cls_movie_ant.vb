' Reads a movie catalog XML file and turns each child of a "Catalog" element's "Contents" node
' into a cls_movie_tags, which is added to a cls_movie_list. If the file is missing or the XML
' fails to load, a translated info dialog is shown and Nothing is returned instead of an empty
' list. Each film node is parsed in its own Try, so one bad entry is logged and skipped while the
' rest are still imported. Picture attributes are resolved against the catalog's folder through
' get_picture, which returns Nothing when the image cannot be loaded.
Imports System.Drawing

Public Class cls_movie_ant

    Public Shared Function scan_movie_ant_database(ByVal e_path As String) As cls_movie_list

        Dim l_result As New cls_movie_list

        ' The catalog's own folder is the base for relative Picture paths further down.
        Dim l_catalog_directory As String = IO.Path.GetDirectoryName(e_path)
        If Not System.IO.File.Exists(e_path) Then
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("video", "error_unable_to_find_file"))
            Return Nothing
        End If

        Dim l_xml_movie_ant As New Xml.XmlDocument

        Try
            l_xml_movie_ant.Load(e_path)
        Catch ex As Exception
            ZalviVo.cls_binder.dialog_manager.show_info(DomotixTools.cls_translation.get_translation("video", "error_enable_to_load_movie_ant_file"))
            Return Nothing
        End Try

        For Each l_base_node As Xml.XmlNode In l_xml_movie_ant.DocumentElement.ChildNodes
            If l_base_node.Name = "Catalog" Then
                For Each l_setting_node As Xml.XmlNode In l_base_node.ChildNodes
                    If l_setting_node.Name = "Contents" Then
                        For Each l_film_node As Xml.XmlNode In l_setting_node.ChildNodes

                            Dim l_film As New cls_movie_tags
                            Try
                                ' TranslatedTitle is read without a presence check, so a node
                                ' lacking it throws and is skipped through the Catch below.
                                l_film.title = l_film_node.Attributes("TranslatedTitle").Value
                                If Not IsNothing(l_film_node.Attributes("MediaLabel")) Then
                                    ' The path joins the label and title with a space, e.g.
                                    ' MediaLabel "DVD12" and title "Alien" give "DVD12 Alien".
                                    l_film.path = l_film_node.Attributes("MediaLabel").Value & " " & l_film.title
                                End If
                                ' VB treats an unset Nothing string as equal to "", so films
                                ' without MediaLabel also get the D:\ fallback path.
                                If l_film.path = "" Then
                                    l_film.path = "D:\"
                                End If
                                If Not IsNothing(l_film_node.Attributes("Director")) Then
                                    l_film.realisator = l_film_node.Attributes("Director").Value
                                End If
                                If Not IsNothing(l_film_node.Attributes("Category")) Then
                                    l_film.category = l_film_node.Attributes("Category").Value
                                End If
                                If Not IsNothing(l_film_node.Attributes("Actors")) Then
                                    l_film.actors = l_film_node.Attributes("Actors").Value
                                End If
                                If Not IsNothing(l_film_node.Attributes("Year")) Then
                                    ' CInt throws on a non-numeric year, which drops the whole
                                    ' film rather than just its year.
                                    l_film.year = CInt(l_film_node.Attributes("Year").Value)
                                End If
                                If Not IsNothing(l_film_node.Attributes("Description")) Then
                                    l_film.synopsis = l_film_node.Attributes("Description").Value
                                End If
                                If Not IsNothing(l_film_node.Attributes("Picture")) Then
                                    ' The Picture value is appended to the catalog directory with
                                    ' a backslash, so it is expected to be relative.
                                    l_film.image = get_picture(l_catalog_directory & "\" & l_film_node.Attributes("Picture").Value)
                                End If

                                l_result.add(l_film)
                            Catch ex As Exception
                                ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur sur import movie ant: " & ex.Message)
                            End Try
                        Next
                    End If
                Next
            End If
        Next

        Return l_result

    End Function

    Private Shared Function get_picture(ByVal e_path As String) As Image
        Try
            ' Any load failure becomes Nothing, so a missing cover never aborts the film being
            ' imported.
            Return DomotixTools.cls_image.load_image(e_path, False)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
