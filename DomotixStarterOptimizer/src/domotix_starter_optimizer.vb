' Precompiles or un-precompiles every .dll and .exe under the application's startup folder by
' running the runtime's ngen tool on each one. The two actions registered in declare_methods both
' walk the folder tree through parse_paths. For each binary, parse_paths first deletes any
' existing native image and, only when optimizing, then generates a fresh one. The wait dialog
' opens before the walk and closes after it, and each ngen run is waited on in turn, so the work
' runs one file at a time on the calling thread.
Imports ZalviVo
Imports ZalviVo.DomotixModules
Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixProperties
Imports System.Diagnostics
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports DomotixTools.cls_api

Public Class domotix_starter_optimizer : Inherits cls_module


    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("domotix_starter_optimizer", e_module_directory, e_pref_directory)

    End Sub

    ''' <summary>
    ''' Registers the two public subs under the keys "apply_optimization" and "remove_optimization";
    ''' both subs ignore the parameters they are passed.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        e_methods.add("apply_optimization", AddressOf apply_optimization, "Appliquer l'optimisation", "Aucun")
        e_methods.add("remove_optimization", AddressOf remove_optimization, "Supprimer l'optimisation", "Aucun")
    End Sub

    Public Sub apply_optimization(ByVal e_param As Object, ByVal e_param2 As Object)
        cls_binder.dialog_manager.show_wait("Optimisation des composants...")

        Dim module_path As String = Application.StartupPath
        parse_paths(module_path, True)

        cls_binder.dialog_manager.close_wait()
    End Sub

    Public Sub remove_optimization(ByVal e_param As Object, ByVal e_param2 As Object)
        cls_binder.dialog_manager.show_wait("Suppression des optimisations...")

        Dim module_path As String = Application.StartupPath
        parse_paths(module_path, False)

        cls_binder.dialog_manager.close_wait()
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)

    End Sub


   
    ''' <summary>
    ''' Walks depth-first, handling the files of the current folder before descending into its
    ''' subfolders. The delete step runs on every file even when optimizing, so re-applying replaces
    ''' existing images rather than adding to them.
    ''' </summary>
    Private Sub parse_paths(ByVal e_directory As String, ByVal e_optimize As Boolean)
        Dim bin_extensions As String = "dll;exe"
        For Each bin_type As String In bin_extensions.Split(CChar(";"))
             For Each file_path As String In Directory.GetFiles(e_directory, "*." & bin_type)
                remove_native_image(file_path)
                If e_optimize Then create_native_image(file_path)
            Next
        Next
        For Each sub_folder As String In Directory.GetDirectories(e_directory)
            parse_paths(sub_folder, e_optimize)
        Next

    End Sub

    Private Sub create_native_image(ByVal e_file_path As String)
        Dim runtime_directory As StringBuilder = New StringBuilder(1024)
        Dim api_directory_result As Integer
        ' The buffer receives the runtime install folder, and the ngen path below is built by
        ' plain concatenation, so that folder string must already end with a separator.
        GetCORSystemDirectory(runtime_directory, runtime_directory.Capacity, api_directory_result)
       

        ' The file path is wrapped in quotes so that a path containing spaces reaches ngen as a
        ' single argument.
        Dim proc_info As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(runtime_directory.ToString & "ngen.exe", """" & e_file_path & """")
        proc_info.WindowStyle = ProcessWindowStyle.Hidden
        cls_log.log(cls_log.enum_log_criticity.debug, proc_info.FileName & " " & proc_info.Arguments)
        Dim proc As System.Diagnostics.Process
        Try

            proc = Process.Start(proc_info)
            ' A failed launch is only logged, and parse_paths then moves on to the next file.
            proc.WaitForExit()
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la création de l'image native pour le fichier " & e_file_path & " :" & ex.Message)
        End Try

        ' Pumps pending window messages so the wait dialog can repaint between the blocking ngen
        ' runs.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub remove_native_image(ByVal e_file_path As String)
        Dim assembly_name As String
        ' Keeps the text after the last backslash, so "C:\app\Player.exe" gives "Player.exe"; with
        ' no backslash, LastIndexOf returns -1 and the whole string is kept.
        assembly_name = e_file_path.Substring(e_file_path.LastIndexOf("\") + 1)
        ' The assembly name ends at the last dot, so "C:\app\Bass.Net.dll" gives "Bass.Net".
        If assembly_name.IndexOf(".") > -1 Then assembly_name = assembly_name.Substring(0, assembly_name.LastIndexOf("."))

        Dim runtime_directory As StringBuilder = New StringBuilder(1024)
        Dim api_directory_result As Integer
        GetCORSystemDirectory(runtime_directory, runtime_directory.Capacity, api_directory_result)


        ' Unlike create_native_image, which passes the full file path, deletion passes only the
        ' assembly name derived above.
        Dim proc_info As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(runtime_directory.ToString & "ngen.exe", " /delete """ & (assembly_name) & """")
        proc_info.WindowStyle = ProcessWindowStyle.Hidden
        cls_log.log(cls_log.enum_log_criticity.debug, proc_info.FileName & " " & proc_info.Arguments)
        Dim proc As System.Diagnostics.Process
        Try

            proc = Process.Start(proc_info)
            proc.WaitForExit()
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la suppression de l'image native pour le fichier " & assembly_name & " :" & ex.Message)
        End Try

        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
