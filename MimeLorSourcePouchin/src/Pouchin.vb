Imports DomotixTools
Imports ZalviVo
Imports System.Runtime.InteropServices
Imports System.Threading
Imports MimeLor
Imports MimeTec
Imports System.IO
Imports System.Text

Public Class Pouchin
    Inherits cls_tv_source
#Region "constants and enum"
    Private Const k_exe_name As String = "PouchinTVMod.exe"
    Private Const k_pref_directory_name As String = "Pouchin TV Mod"
    Private Const k_channel_file_name As String = "chaines.xml"
    Private Const k_config_file_name As String = "config.ini"
#End Region

#Region "attributes"
    Private WithEvents tim As System.Windows.Forms.Timer
    Private pouchin_path, pouchin_channels_path, pouchin_config_path As String
    Private pouchin_window_handle, domotix_handle As IntPtr
    Private pref As cls_pref
    Private Property pouchin_is_open As Boolean = False
    Private pouchin_is_mute As Boolean = False
    Private coef As Integer = -1
    Private WithEvents ctrl As uc_source_control
    Private WinMsgID As Integer = cls_api.RegisterWindowMessage("Domotix").ToString
    Private pouchin_process As Process
    Private current_channel_code As String
    Private Shared fsw As FileSystemWatcher
    Private created_record_file_path As String
#End Region

#Region "overrides"
    ''' <summary>
    ''' Each child of the root element becomes a channel. "Nom" sets both the display and EPG names
    ''' and "Numero" sets the code. A child with neither is still added. A missing file gives an
    ''' empty list.
    ''' </summary>
    Protected Overrides Function get_inner_list() As col_tv_channel
        Dim xn As Xml.XmlNode
        Dim list As New col_tv_channel
        If Not File.Exists(pouchin_channels_path) Then
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de localiser le fichier des chaines pour pouchin")
            Return list
        End If

        cls_log.log(cls_log.enum_log_criticity.info, "Fichiers des chaines pour Pouchin: " & pouchin_channels_path)

        Dim sr As New StreamReader(pouchin_channels_path)
        Dim doc As New Xml.XmlDocument
        doc.Load(pouchin_channels_path)

        For Each xn In doc.DocumentElement.ChildNodes
            Dim chaine As New cls_tv_channel
            For Each xn2 As Xml.XmlNode In xn.ChildNodes
                Select Case xn2.Name
                    Case "Nom"
                        chaine.name = xn2.InnerText
                        chaine.epg_name = xn2.InnerText
                    Case "Numero"
                        chaine.code = xn2.InnerText
                End Select
            Next
            list.add(chaine)
        Next
        cls_log.log(cls_log.enum_log_criticity.info, list.Count & " Chaines trouvées dans le fichier " & pouchin_channels_path)
        Return list
    End Function
#End Region

#Region "constructor"
    Sub New(ByVal e_working_path As String, ByVal e_record_directory As String)
        MyBase.New("PouchinTV", e_working_path, e_record_directory)
        ctrl = New uc_source_control
        pref = New cls_pref(working_path & "\pouchin.xml")
        pref.add_parameter("pouchin_directory", "C:\Program Files\PouchinTvMod\", cls_pref.enum_parameter_type.[string], "Dossier KTV", "Dossier d'installation de KTV", True, "", "Tous")
        pref.add_parameter("record_type", "TS", cls_pref.enum_parameter_type.[string], "Type d'enregistrement: PS ou TS", "Type d'enregistrement: PS ou TS", True, "", "Tous")
        pref.add_parameter("wait_for_handle_delay", "5000", cls_pref.enum_parameter_type.[string], "Temps a attendre avant de récupérer le handle de pouchin", "", True, "", "Tous")
        pref.save()

        read_pouchin_files()

        domotix_handle = cls_api.FindWindow(vbNullString, "Domotix")
    End Sub
#End Region

#Region "privates"
    Private Sub update_config_file()
        Dim config_text As String
        If File.Exists(pouchin_config_path) Then
            ' Encoding.Default is used for both reading and writing, so the accented key names
            ' keep matching and are written back in the same encoding.
            Dim sr As New StreamReader(pouchin_config_path, Encoding.Default)
            Dim line As String

            ' Rebuilds the whole file in memory. The video and screenshot folders are pointed at
            ' the records directory, the window is forced menu-less at 0,0 sized 10x10, and every
            ' other line is copied unchanged.
            Do
                line = sr.ReadLine
                If IsNothing(line) Then
                    Exit Do
                ElseIf line.StartsWith("Répertoire vidéo=") Then
                    config_text &= "Répertoire vidéo=" & cls_tv_source.records_directory & vbCrLf
                ElseIf line.StartsWith("Répertoire screenshots=") Then
                    config_text &= "Répertoire screenshots=" & cls_tv_source.records_directory & vbCrLf
                ElseIf line.StartsWith("État fenêtre=") Then
                    config_text &= "État fenêtre=Sans menus" & vbCrLf
                ElseIf line.StartsWith("Position fenêtre=") Then
                    config_text &= "Position fenêtre=0,0,10,10" & vbCrLf
                Else
                    config_text &= line & vbCrLf
                End If
            Loop While Not IsNothing(line)
            sr.Close()

            ' Overwrites the config file with the rebuilt text.
            Dim sw As New StreamWriter(pouchin_config_path, False, Encoding.Default)
            sw.Write(config_text)
            sw.Close()
        Else
            cls_log.log(cls_log.enum_log_criticity.error, cls_translation.get_translation("tv", "unable_to_edit_pouchin_preferences"))
        End If
    End Sub

    Private Sub start_pouchin()
        If Not File.Exists(pouchin_path) Then
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de lancer Pouchin a cet emplacement: " & pouchin_path)
            cls_binder.dialog_manager.show_info(cls_translation.get_translation("tv", "pouchin_path_is_incorrect"))
        Else
            pouchin_process = New Process
            pouchin_process.StartInfo.FileName = pouchin_path
            pouchin_process.StartInfo.WorkingDirectory = pref.get_param("pouchin_directory")
            pouchin_process.Start()
            ' Waits the configured delay (default 5000 ms) for the viewer's window to appear
            ' before looking it up by its title. The setting must parse as an integer or CInt
            ' throws here.
            Thread.Sleep(CInt(pref.get_param("wait_for_handle_delay")))
            ' FindWindow returns a zero handle if no window has this title yet. The steps below
            ' still run and the viewer is still marked open.
            pouchin_window_handle = cls_api.FindWindow(vbNullString, k_pref_directory_name)
            cls_log.log(cls_log.enum_log_criticity.info, "handle de Pouchin: " & pouchin_window_handle.ToString)
            ' Re-parents the viewer's window into the control so it is drawn inside the media
            ' centre.
            cls_api.SetParent(pouchin_window_handle, ctrl.Handle)
            cls_keyboard_remote.hook_external_application(pouchin_window_handle)
            pouchin_is_open = True

            Thread.Sleep(2000)
            ajust_pouchin()

            ' Gives focus back to the media centre, whose window handle was found once in the
            ' constructor.
            cls_api.SetForegroundWindow(domotix_handle)
        End If
    End Sub

    Private Sub stop_pouchin()
        Try
            ' &H10 is WM_CLOSE. It asks the window to close before the process itself is closed
            ' and killed below.
            cls_api.SendMessage(pouchin_window_handle, &H10, 0, 0)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de fermer ktv: " & ex.Message)
        End Try
        Try
            If Not IsNothing(pouchin_process) Then
                pouchin_process.CloseMainWindow()
                pouchin_process.Kill()
                pouchin_process = Nothing
            End If
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de fermer le process pouchin:" & ex.Message)
        End Try
        cls_keyboard_remote.unhook_external_application(pouchin_window_handle)
        pouchin_is_open = False
        current_channel_code = ""
    End Sub

    Private Sub ajust_pouchin()
        If Not IsNothing(ctrl) Then
            ' No sizing is done until the control sits on a form. ParentChanged re-runs this once
            ' it does.
            If IsNothing(ctrl.ParentForm) Then Exit Sub
            Dim result As Boolean
            Dim h As Integer = ctrl.Height + coef
            Dim w As Integer = ctrl.Width + coef
            Dim x As Integer = 0
            Dim y As Integer = 0
            result = cls_api.MoveWindow(pouchin_window_handle, x, y, w, h, True)
            ' The sign flips on every call, so successive sizes alternate one pixel below and one
            ' above the control. For an 800x600 control that is 799x599, then 801x601, so
            ' MoveWindow never gets the same size twice in a row.
            coef = -coef
        End If
    End Sub

    Private Sub send_key_to_pouchin(ByVal e_key As String)
        ' The viewer is unhooked and remote keyboard events are turned off while the keys are
        ' sent. The previous enabled state is restored afterwards rather than forced on.
        cls_keyboard_remote.unhook_external_application(pouchin_window_handle)
        Dim enabled As Boolean = cls_keyboard_remote.enable_keyboard_event
        cls_keyboard_remote.enable_keyboard_event = False
        ctrl.BringToFront()
        cls_api.SetForegroundWindow(pouchin_window_handle)
        ' The pauses give the viewer time to take focus before the keys go out, and time to handle
        ' them before focus moves back.
        Thread.Sleep(300)
        SendKeys.SendWait(e_key)
        Thread.Sleep(300)
        cls_keyboard_remote.enable_keyboard_event = enabled
        cls_keyboard_remote.hook_external_application(pouchin_window_handle)
        cls_api.SetForegroundWindow(domotix_handle)
    End Sub

    Private Sub read_pouchin_files()
        ' The directory setting is joined to the exe name with no separator, so it must end with a
        ' backslash, as the default does.
        pouchin_path = pref.get_param("pouchin_directory") & k_exe_name
        pouchin_config_path = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Pouchin TV Mod\" & k_config_file_name
        pouchin_channels_path = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Pouchin TV Mod\" & k_channel_file_name
        If Not File.Exists(pouchin_path) Then
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur: impossible de trouver le logiciel Pouchin à cet emplacement: " & pouchin_path)
        Else
            update_config_file()
        End If
    End Sub

    ''' <summary>
    ''' Only the first file created in the records directory is kept as the recording. The watcher
    ''' then disposes itself, so later files are ignored.
    ''' </summary>
    Private Sub on_record_created(ByVal source As Object, ByVal e As FileSystemEventArgs)
        If e.ChangeType = WatcherChangeTypes.Created Then
            created_record_file_path = e.FullPath
            fsw.EnableRaisingEvents = False
            Try
                fsw.Dispose()
            Catch ex As Exception
            End Try
        End If
    End Sub
#End Region

#Region "ctrl"
    Private t As Thread
    Private Sub ctrl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctrl.Resize
        ajust_pouchin()
    End Sub

    Private Sub ctrl_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctrl.ParentChanged
        If Not IsNothing(ctrl.ParentForm) Then
            AddHandler ctrl.ParentForm.Move, AddressOf ctrl_Move
            ajust_pouchin()
        End If
    End Sub

    Private Sub ctrl_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctrl.Move
        ajust_pouchin()
    End Sub

    Private Sub ctrl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctrl.VisibleChanged
        If ctrl.Visible Then
            Dim t As New Thread(AddressOf launch_thread)
            t.Start()
        End If
    End Sub

    Private Sub launch_thread()
        ' Waits 200 ms after the control becomes visible before sizing the viewer to it.
        Thread.Sleep(200)
        ajust_pouchin()
    End Sub
#End Region

#Region "pouchin specific functions"
    Public Overrides Sub show_channel(ByVal channel_code As String)
        If Not pouchin_is_open Then
            cls_binder.dialog_manager.show_wait(cls_translation.get_translation("tv", "opening_pouchin"))
            start_pouchin()
            cls_binder.dialog_manager.close_wait()
        End If
        ' The channel code is typed into the viewer through SendKeys, so any character SendKeys
        ' treats as special would be read as a command.
        send_key_to_pouchin(channel_code)
        current_channel_code = channel_code
    End Sub

    Public Overrides Sub [stop]()
        stop_pouchin()
    End Sub

    Public Overrides Function configure() As Boolean
        Dim choices As New Collections.ArrayList
        choices.Add(cls_translation.get_translation("tv", "set_pouchin_path"))
        choices.Add(cls_translation.get_translation("tv", "pouchin_record_type") & ": " & pref.get_param("record_type"))
        Dim choice As Integer = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("tv", "pouchin_options"), choices)
        Select Case choice
            Case 0
                If cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation("tv", "change_pouchin_directory", pref.get_param("pouchin_directory"))) Then
                    Dim path As String = cls_binder.dialog_manager.show_directory_selector(cls_translation.get_translation("tv", "pouchin_directory"))
                    If path <> "" Then
                        pref.set_param("pouchin_directory", path)
                        pref.save()
                        read_pouchin_files()
                        Return True
                    End If
                End If
            Case 1
                Dim record_types As New Collections.ArrayList
                record_types.Add("PS")
                record_types.Add("TS")
                choice = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("tv", "pouchin_record_type"), record_types)
                ' A negative index means no choice was made, and the setting is left unchanged.
                If choice > -1 Then
                    pref.set_param("record_type", record_types(choice).ToString)
                    pref.save()
                    Return True
                End If
        End Select
        Return False
    End Function

    Public Overrides Sub start_record(ByVal e_record As MimeLor.cls_record)
        MyBase.start_record(e_record)
        If Not pouchin_is_open Then start_pouchin()
        ' The channel is only changed when it differs. stop_pouchin clears the current code, so
        ' the channel is always sent again after a restart.
        If current_channel_code <> e_record.channel_code Then show_channel(e_record.channel_code)

        ' A fresh watcher is created for each recording. It is Shared, so all instances use a
        ' single watcher.
        fsw = New FileSystemWatcher
        fsw.Path = cls_tv_source.records_directory
        fsw.Filter = "*.*"
        fsw.IncludeSubdirectories = False
        AddHandler fsw.Created, AddressOf on_record_created
        fsw.EnableRaisingEvents = True

        cls_keyboard_remote.unhook_external_application(pouchin_window_handle)
        cls_api.SetForegroundWindow(pouchin_window_handle)
        ' The comparison ignores case. Any value other than PS or TS sends no key, and nothing is
        ' recorded.
        Select Case pref.get_param("record_type").ToLower
            Case "ps"
                send_key_to_pouchin("^ ")
            Case "ts"
                send_key_to_pouchin("^t")
        End Select
        cls_keyboard_remote.hook_external_application(pouchin_window_handle)
    End Sub

    Public Overrides Sub stop_record()
        cls_keyboard_remote.unhook_external_application(pouchin_window_handle)
        cls_api.SetForegroundWindow(pouchin_window_handle)
        ' "^~" is Ctrl+Enter in SendKeys notation. Send does not wait for the keys to be
        ' processed.
        SendKeys.Send("^~")
        cls_keyboard_remote.hook_external_application(pouchin_window_handle)
        cls_binder.dialog_manager.show_wait(cls_translation.get_translation("tv", "ending_record"))
        Dim d As Date = Now
        ' Pumps messages for five seconds so the viewer can finish writing and the watcher
        ' callback can run before the rename.
        Do Until DateDiff(DateInterval.Second, d, Now) >= 5
            Application.DoEvents()
        Loop
        Try
            ' If the watcher saw no file, the rename fails and is only logged.
            File.Move(created_record_file_path, current_record.path)
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "impossible de renommer le fichier d'enregistrement pour Pouchin: " & ex.Message)
        End Try
        cls_binder.dialog_manager.close_wait()
        MyBase.stop_record()
    End Sub
#End Region

    Public Overrides Function get_control() As MimeLor.uc_source_control
        Return ctrl
    End Function

    Public Overrides Function source_manage_navigation() As Boolean
        Return False
    End Function
End Class
