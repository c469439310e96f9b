' Lists the files and subfolders of a disk path as explorer items, and builds the top-level root
' entries that an explorer shows before any folder is opened. get_file_list filters files by the
' allowed extensions and can hide their extensions. Both lists attach a cover image when a
' side-car ".dmtx" or ".tbn" file exists next to the item. The add_* methods append roots (given
' folders, hard disks, removable and network drives, CD drive, desktop, documents) to the shared
' root_folders collection in the order they are called. does_list_loading_gonna_be_long lets a
' caller predict a slow listing before asking for it.
Imports System.IO
Imports DomotixTools

Public Class cls_disk_explorer
    Implements i_explorer

    ''' <summary>
    ''' Semicolon-separated extensions without dots, such as "mp3;ogg"; an empty string lets
    ''' get_file_list accept every file. Entries are compared with lowercased extensions, so they
    ''' match only when written in lowercase.
    ''' </summary>
    Public allowed_file_extensions As String

    Public Event evt_data_changed() Implements ZalviVo.i_explorer.evt_data_changed

    Public Sub New(ByVal e_allowed_file_extensions As String)
        allowed_file_extensions = e_allowed_file_extensions
    End Sub

    ''' <summary>
    ''' Filled only by the add_* methods in call order; nothing here sorts or deduplicates it, so
    ''' calling add_partitions twice lists each disk twice.
    ''' </summary>
    Private _root_folders As New col_explorer_item
    Public Property root_folders() As col_explorer_item Implements i_explorer.root_folders
        Get
            Return _root_folders
        End Get
        Set(ByVal Value As col_explorer_item)
            _root_folders = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty list when the folder is missing or its files cannot be listed; otherwise
    ''' one item per accepted file, in the order GetFiles yields them. An exception on one file
    ''' drops only that file, through the empty Catch inside the loop.
    ''' </summary>
    Public Overridable Function get_file_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item Implements i_explorer.get_file_list
        Dim path As String
        Dim fichier As cls_explorer_item
        Dim i As Integer
        Dim extension, cover_path As String
        Dim ok As Boolean

        'Retour du résultat
        get_file_list = New col_explorer_item


        'Vérification de l'existance du répertoire'
        If Directory.Exists(e_current_path) = False Then
            Return get_file_list
        End If

        'Récupération du nombre total de fichiers dans le répertoire courant'
        Try
            ' Listing once up front lets an unreadable folder end the call with the empty result
            ' before the loop's own GetFiles runs.
            i = Directory.GetFiles(e_current_path).Length
        Catch ex As Exception
            Return get_file_list
        End Try

        '=====================================================================================
        'AJOUT DES FICHIERS
        '=====================================================================================
        For Each path In Directory.GetFiles(e_current_path)
            Try
                ok = False

                'Ajout du fichier au resultat
                fichier = New cls_explorer_item
                'Mise à jour du nom du fichier'
                fichier.text = path.Substring(path.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)

                'Mise à jour du path'
                fichier.path = path

                'Mise à jour du type
                fichier.type = enum_explorer_item_type.file


                If allowed_file_extensions.Length = 0 Then
                    ok = True
                Else
                    'Récupération de l'extension du fichier'
                    If fichier.text.LastIndexOf(".") > -1 Then
                        extension = fichier.text.Substring(fichier.text.LastIndexOf(".") + 1).ToLower
                        ' Both sides are wrapped in semicolons so only whole entries match: with
                        ' "mp3;ogg", "Song.MP3" gives ";mp3;" and is accepted, while "a.p3" gives
                        ' ";p3;" and is not. A name without a dot is refused whenever a list is
                        ' set.
                        If (";" & allowed_file_extensions & ";").IndexOf(";" & extension & ";") > -1 Then
                            ok = True
                        End If
                    End If
                End If

                'Si l'on ne souhaite pas afficher l'extension'
                If show_extension = False Then
                    If fichier.text.LastIndexOf(".") > -1 Then
                        fichier.text = fichier.text.Substring(0, fichier.text.LastIndexOf("."))
                    End If
                End If

                'Chargement de la grande image
                If fichier.path.EndsWith(".dmtx") Then ok = False

                cover_path = fichier.path + ".dmtx"
                If File.Exists(cover_path) Then
                    fichier.image = cls_image.load_image(cover_path, True)
                End If

                'Chargement de la petite image
                cover_path = fichier.path + ".tbn"
                If File.Exists(cover_path) Then
                    fichier.image = cls_image.load_image(cover_path, True)
                End If


                If ok = True Then
                    get_file_list.add(fichier)
                End If

            Catch ex As Exception
            End Try
        Next

    End Function

    ''' <summary>
    ''' Each folder path gets a trailing backslash, so its cover is looked for as folder.dmtx inside
    ''' it. The Try wraps the whole loop: an error stops the listing and returns the folders already
    ''' added, and a missing folder gives an empty list.
    ''' </summary>
    Public Overridable Function get_folder_list(ByVal e_current_path As String) As col_explorer_item Implements i_explorer.get_folder_list
        Dim path As String
        Dim folder As cls_explorer_item
        Dim cover_path As String

        get_folder_list = New col_explorer_item
        If Directory.Exists(e_current_path) Then
            '=====================================================================================
            'AJOUT DES DOSSIERS
            '=====================================================================================
            Try
                For Each path In Directory.GetDirectories(e_current_path)
                    'Ajout du dossier au résultat'
                    folder = New cls_explorer_item

                    'Mise à jour du nom du dossier'
                    folder.text = path.Substring(path.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)

                    'Mise à jour du path et du type
                    folder.path = path + "\"
                    folder.type = enum_explorer_item_type.folder
                    cover_path = folder.path + "folder.dmtx"
                    If File.Exists(cover_path) Then
                        folder.image = cls_image.load_image(cover_path, True)
                    End If

                    'Ajout du dossier au RESULTAT'
                    get_folder_list.add(folder)
                Next
            Catch ex As Exception
            End Try
        End If

    End Function

    Public Sub remove_all_root_folder()
        root_folders.Clear()
    End Sub

    ''' <summary>
    ''' root.path keeps e_path as given; only the copy used for the label and cover check gets a
    ''' trailing backslash. Example: "D:\Films" becomes "D:\Films\", splits into "D:", "Films", ""
    ''' and is labelled "FILMS sur D:", while "D:\" splits into two parts and is labelled "D:". An
    ''' empty path adds nothing.
    ''' </summary>
    Public Sub add_root_folder(ByVal e_path As String)
        Dim t_infos() As String
        Dim cover_path As String
        Dim root As New cls_explorer_item

        If e_path = "" Then Exit Sub

        'Mise à jour du path et du type de l'item'
        root.type = enum_explorer_item_type.root
        root.path = e_path

        'Récupération du nom du root soit "pour mon dossier'
        If e_path.EndsWith("\") = False Then
            e_path += "\"
        End If

        t_infos = e_path.Split("\"c)
        If t_infos.Length <= 2 Then
            root.text = t_infos(0).ToUpper
        Else
            root.text = t_infos(t_infos.Length - 2).ToUpper + " sur " + t_infos(0).ToUpper
        End If

        'Recherche de l'image du dossier
        If Directory.Exists(e_path) Then
            cover_path = e_path + "folder.dmtx"
            If File.Exists(cover_path) Then
                root.image = cls_image.load_image(cover_path, True)
            End If
        End If

        root_folders.add(root)
    End Sub

    ''' <summary>
    ''' Unlike the other roots, the label comes from the translation table and no cover is looked
    ''' for.
    ''' </summary>
    Public Sub add_cdrom()
        Dim cd_drive As New cls_explorer_item

        'Ajout du CDROM aux folders'
        cd_drive.text = cls_translation.get_translation("dmtx", "cd_drive")
        cd_drive.path = cls_cd_drive.cd_drive_letter
        cd_drive.type = enum_explorer_item_type.root
        If cd_drive.path <> ":\" Then Me.root_folders.add(cd_drive)
    End Sub

    Public Sub add_partitions()
        Dim path As String
        Dim lecteur As cls_explorer_item

        ' Each logical drive whose GetDriveType result is 3 becomes a root, in GetLogicalDrives
        ' order.
        For Each path In Directory.GetLogicalDrives
            'Si c'est un disque dur
            If cls_api.GetDriveType(path) = 3 Then
                lecteur = New cls_explorer_item
                lecteur.type = enum_explorer_item_type.root
                ' Dir with vbVolume returns the volume label, so "c:\" is labelled "C:\ SYSTEM"
                ' for a volume named SYSTEM, or just "C:\ " when it has none.
                lecteur.text = path.ToUpper + " " + Dir(path.ToUpper, vbVolume)
                lecteur.path = path
                Me.root_folders.add(lecteur)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works as add_partitions, keeping drives whose type code is 2 instead.
    ''' </summary>
    Public Sub add_amovible_drives()
        Dim path As String
        Dim lecteur As cls_explorer_item

        For Each path In Directory.GetLogicalDrives
            'Si c'est un lecteur amovible
            If cls_api.GetDriveType(path) = 2 Then
                lecteur = New cls_explorer_item
                lecteur.type = enum_explorer_item_type.root
                lecteur.text = path.ToUpper + " " + Dir(path.ToUpper, vbVolume)
                lecteur.path = path
                Me.root_folders.add(lecteur)
            End If
        Next
    End Sub

    Public Sub add_network_drives()
        Dim path As String
        Dim lecteur As cls_explorer_item
        Dim text, t_part() As String

        For Each path In Directory.GetLogicalDrives
            'Si c'est un lecteur réseau
            If cls_api.GetDriveType(path) = 4 Then
                lecteur = New cls_explorer_item
                lecteur.type = enum_explorer_item_type.root
                lecteur.path = path

                Try
                    text = Space(512)
                    ' text is a 512-space buffer the call fills with the drive's connection name;
                    ' Left(path, 2) turns "Z:\" into "Z:".
                    cls_api.WNetGetConnection(Left(path, 2), text, Len(text))
                    t_part = text.Split("\"c)
                    ' Split on backslashes, a name such as \\nas\media gives "", "", "nas",
                    ' "media" plus padding, so the label reads "media sur nas" once null
                    ' characters and spaces are removed. When the buffer holds no backslash,
                    ' t_part(2) throws and the label falls back to the drive letter.
                    lecteur.text = Trim(t_part(t_part.Length - 1).Replace(vbNullChar, "")) + " sur " + t_part(2)
                Catch ex As Exception
                    lecteur.text = path.ToUpper
                End Try
                Me.root_folders.add(lecteur)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The trailing backslash gives the same form get_folder_list uses for folders;
    ''' add_my_documents does the same for the Personal folder.
    ''' </summary>
    Public Function add_desktop() As Boolean
        Dim desktop As New cls_explorer_item
        desktop.type = enum_explorer_item_type.root
        desktop.text = cls_translation.get_translation("dmtx", "desktop")
        desktop.path = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) + "\"
        Me.root_folders.add(desktop)
    End Function

    Public Function add_my_documents() As Boolean
        Dim my_documents As New cls_explorer_item
        my_documents.type = enum_explorer_item_type.root
        my_documents.text = cls_translation.get_translation("dmtx", "my_documents")
        my_documents.path = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\"
        Me.root_folders.add(my_documents)
    End Function

    ''' <summary>
    ''' Example: "MY_SONG.MP3" becomes "my_song.mp3", then "My_song.mp3", then "My_song" and finally
    ''' "My song". e_txt must hold at least one character, as Substring(0, 1) needs it.
    ''' </summary>
    Private Function format_elt_text(ByVal e_txt As String, Optional ByVal e_show_extension As Boolean = False) As String
        'Mise en forme du texte avec la premièer lettre en majuscule'
        format_elt_text = e_txt.ToLower
        format_elt_text = format_elt_text.Substring(0, 1).ToUpper + format_elt_text.Substring(1)

        If e_show_extension = False Then
            'Suppression de l'extension'
            If format_elt_text.LastIndexOf(".") > 0 Then
                format_elt_text = format_elt_text.Substring(0, format_elt_text.LastIndexOf("."))
            End If
        End If

        'Remplacement de _ par un espace'
        format_elt_text = format_elt_text.Replace("_", " ")

    End Function

    Private _show_extension As Boolean = False
    Public Property show_extension() As Boolean Implements i_explorer.show_extension
        Get
            Return _show_extension
        End Get
        Set(ByVal Value As Boolean)
            _show_extension = Value
        End Set
    End Property

    ''' <summary>
    ''' Extensions are tried in the listed order, so any jpg in the folder wins over a png; the
    ''' first file that loads is returned, and Nothing when none loads or the folder cannot be read.
    ''' </summary>
    Protected Function create_folder_picture(ByVal e_dir As String) As Image
        Dim fichier, extension As String

        Try
            For Each extension In "jpg;jpeg;gif;tiff;png".Split(";"c)
                For Each fichier In Directory.GetFiles(e_dir, "*." + extension)
                    Try
                        ' A file that fails to load is skipped and the next match is tried.
                        Return cls_image.load_image(fichier, False)
                    Catch ex As Exception
                    End Try
                Next
            Next
        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Counts folders and files together: 60 subfolders and 41 files make 101, above 100, so True.
    ''' </summary>
    Public Overridable Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements i_explorer.does_list_loading_gonna_be_long
        If Directory.Exists(e_path) Then
            Try
                'S'il y a plus d'un certain nombre d'items
                If Directory.GetDirectories(e_path).Length + Directory.GetFiles(e_path).Length > 100 Then
                    Return True
                End If

            Catch ex As Exception
                ' An unreadable folder also counts as long; a missing folder falls through to the
                ' default False.
                Return True
            End Try
        End If

    End Function


End Class
