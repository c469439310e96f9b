' Scans a set of root folders on a background thread for files with chosen extensions, and hands
' each file created since that root's last scan to the subclass through new_file_detected. The
' last scan date per root lives in an XML history file that is read at construction and rewritten
' after each root. After a root is scanned, a FileSystemWatcher on it reports files created later
' through the same new_file_detected. Calling analyse again stops a running scan, drops all
' watchers and starts over.
Imports System.IO
Imports System.Threading

Public MustInherit Class cls_file_indexer_base
    Private root_folders As New ArrayList
    ''' <summary>
    ''' Must begin and end with a semicolon, as ";mp3;flac;": parse_folder and fsw_file_created
    ''' search it for ";ext;" without adding any.
    ''' </summary>
    Private extensions As String
    Private pref_path As String
    Private ds_history As xsd_file_indexer
    Private t As Thread
    Private name As String

    Private t_fsw As New Hashtable
    ''' <summary>
    ''' Shared, so every indexer instance reads and resets the same counter.
    ''' </summary>
    Private Shared nb_file_detected As Integer

    ''' <summary>
    ''' Called from the scan thread during analyse and from watcher event threads afterwards, so
    ''' overrides may run on either thread.
    ''' </summary>
    Public MustOverride Sub new_file_detected(ByVal e_file_path As String)

    Public Sub New(ByVal e_extensions As String, ByVal e_pref_directory As String, ByVal e_name As String)
        extensions = e_extensions
        ' e_pref_directory is joined without a separator: "C:\prefs\" with name "audio" gives
        ' "C:\prefs\file_indexer_audio.xml".
        pref_path = e_pref_directory + "file_indexer_" + e_name + ".xml"
        name = e_name

        'Lecture de l'historique'
        ds_history = New xsd_file_indexer
        If File.Exists(pref_path) Then
            Try
                ds_history.ReadXml(pref_path)
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la lecture du fichier xml pour d'indexer " + name + " : " + ex.Message)
                ' An unreadable history is logged and the file rewritten from whatever the dataset
                ' holds after the failed read.
                ds_history.WriteXml(pref_path)
            End Try
        Else
            ds_history.WriteXml(pref_path)
        End If
    End Sub

    Public Sub add_root_folder(ByVal e_path As String)
        ' Paths are compared as plain strings, so "C:\Music" and "C:\Music\" count as two roots.
        If root_folders.Contains(e_path) = False Then
            root_folders.Add(e_path)
        End If
    End Sub

    Public Sub remove_root_folder(ByVal e_path As String)
        If root_folders.Contains(e_path) = True Then
            root_folders.Remove(e_path)
        End If
    End Sub

    Public Sub clear_root_folders()
        root_folders.Clear()
    End Sub

    Public Sub analyse()
        ' Aborting a scan still running keeps one scan thread per indexer; as a background thread
        ' the new one does not keep the process alive.
        stop_analyse()

        t = New Thread(AddressOf start_analyse)
        t.IsBackground = True
        t.Priority = ThreadPriority.Lowest
        t.Start()
    End Sub

    Private Sub start_analyse()
        Dim root As String
        Dim fsw As IO.FileSystemWatcher
        Dim t_rows() As Data.DataRow
        Dim last_scan_date As DateTime
        Dim row As xsd_file_indexer.tbl_dir_historyRow

        'On arrete tous les file system watcher encore actif'
        Dim enu As IDictionaryEnumerator = t_fsw.GetEnumerator
        While enu.MoveNext
            fsw = CType(enu.Value, FileSystemWatcher)
            fsw.Dispose()
            fsw = Nothing
        End While
        t_fsw.Clear()

        nb_file_detected = 0

        'Début de l'analyse de tous les répertoires audio'
        ' A copy is walked: a folder added or removed meanwhile counts from the next analyse.
        For Each root In root_folders.ToArray
            If Directory.Exists(root) = True Then

                'Recherche de la date du dernier scan pour le répertoire'
                last_scan_date = DateTime.MinValue
                ' Single quotes are doubled for the DataTable filter syntax: a root C:\l'album\ is
                ' looked up as 'C:\l''album\'.
                t_rows = ds_history.tbl_dir_history.Select("h_directory = '" + root.Replace("'", "''") + "'")
                If t_rows.Length > 0 Then
                    last_scan_date = CType(t_rows(0)("h_last_scan_date"), DateTime)
                End If

                'Scan du répertoire audio'
                cls_log.log(cls_log.enum_log_criticity.info, "Analyse du répertoire audio " + root)

                parse_folder(root, last_scan_date)

                'Suppression de la date du dernier scan pour le répertoire scanné dans l'historique'
                t_rows = ds_history.tbl_dir_history.Select("h_directory = '" + root.Replace("'", "''") + "'")
                If t_rows.Length > 0 Then
                    t_rows(0).Delete()
                End If
                row = ds_history.tbl_dir_history.Newtbl_dir_historyRow
                row.h_directory = root
                row.h_last_scan_date = Date.Now
                ds_history.tbl_dir_history.Rows.Add(row)

                'Sauvegarde des infos'
                ds_history.AcceptChanges()
                ds_history.WriteXml(pref_path)

                fsw = New FileSystemWatcher
                ' Watched under the system's own separators: a chosen folder is kept as "<path>\".
                fsw.Path = root.Replace("\"c, Path.DirectorySeparatorChar)
                fsw.Filter = "*.*"
                fsw.IncludeSubdirectories = True
                ' Only creations are handled, in the root and every folder below it.
                AddHandler fsw.Created, AddressOf fsw_file_created
                fsw.EnableRaisingEvents = True
                ' Keyed by root so the next run can find and dispose it.
                t_fsw(root) = fsw
            End If

        Next

        ' Only files found by the scan are counted; files reported by watchers are passed on but
        ' never counted.
        If nb_file_detected > 0 Then
            cls_binder.dialog_manager.show_alert(Nothing, CType(nb_file_detected, String) + " nouveau(x) fichier(s) " + name + " indexé(s)", 5)

            RaiseEvent evt_indexation_ended_and_new_items_found()

        End If


        cls_log.log(cls_log.enum_log_criticity.info, "Analyse des répertoires " + name + " terminée (" + CType(nb_file_detected, String) + " nouveaux fichier(s) détectés")

        ' Clearing the reference means a later stop_analyse finds no thread to abort.
        t = Nothing
    End Sub

    ''' <summary>
    ''' A file counts when its creation time is strictly later than last_scan_date. Every subfolder is
    ''' entered, as a new file deeper down changes no time of the folders above it. PathTooLongException
    ''' is ignored silently. Other errors are logged and end this folder's scan.
    ''' </summary>
    Private Sub parse_folder(ByVal e_directory As String, ByVal last_scan_date As DateTime)
        Dim fichier, dir, extension As String

        If Directory.Exists(e_directory) = False Then Exit Sub

        Try
            'Recherche de tous les fichiers à indexer du répertoire courant'
            For Each fichier In Directory.GetFiles(e_directory)
                If DateTime.Compare(File.GetCreationTime(fichier), last_scan_date) > 0 Then
                    If fichier.IndexOf(".") > -1 Then
                        ' "C:\Music\Song.MP3" gives "mp3", looked up as ";mp3;".
                        extension = fichier.ToLower.Substring(fichier.LastIndexOf(".") + 1)
                        If extensions.IndexOf(";" + extension + ";") > -1 Then
                            nb_file_detected += 1
                            new_file_detected(fichier)
                        End If
                    End If
                End If
            Next

            For Each dir In Directory.GetDirectories(e_directory)

                ' Depth-first: each subfolder is fully scanned before the next sibling.
                parse_folder(dir, last_scan_date)

            Next

        Catch ex As PathTooLongException
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors du scan du dossier dans le file indexer " + name + " : " + ex.Message)
        End Try

    End Sub

    Private Sub stop_analyse()
        Try
            If IsNothing(t) = False Then
                ' Thread.Abort raises ThreadAbortException inside the scan; the history row of the
                ' root being scanned is then not updated.
                t.Abort()
                t = Nothing
            End If
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de stopper le thread pour l'analyse")
        End Try
    End Sub

    Private Sub fsw_file_created(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
        Dim extension As String

        If e.ChangeType = WatcherChangeTypes.Created Then
            ' GetExtension gives ".MP3", turned into "mp3"; a file with no extension gives "",
            ' which matches only if extensions contains ";;".
            extension = System.IO.Path.GetExtension(e.FullPath).Replace(".", "").ToLower
            If extensions.IndexOf(";" + extension + ";") > -1 Then
                new_file_detected(e.FullPath)
            End If
        End If
    End Sub

    Public Event evt_indexation_ended_and_new_items_found()

    Public Sub clear_scan_date()
        ' With no rows left, the next analyse treats every root as never scanned and reports every
        ' matching file again.
        ds_history.tbl_dir_history.Rows.Clear()
        ds_history.AcceptChanges()
        ds_history.WriteXml(pref_path)
    End Sub

End Class
