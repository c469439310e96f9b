' Finds TV source implementations in plug-in DLLs, keeps one instance of each, and tracks which
' one is current. The constructor stores the directories, scans the folder tree and then activates
' the default source by name. After that, dialog handlers switch or reconfigure the current source
' and raise evt_source_has_change, while navigation handlers forward calls to it. current_source
' is shared, so every manager instance sees the same active source.
Imports System.Reflection
Imports System.Windows.Forms
Imports ZalviVo
Imports ZalviVo.cls_binder
Imports DomotixTools
Namespace MimeLor
Public Class cls_tv_source_manager
    Public sources As New col_tv_source
    ''' <summary>
    ''' Navigation calls do nothing while this is Nothing.
    ''' </summary>
    Public Shared current_source As cls_tv_source
    Private directory As String
    Private record_directory As String
    Private pref_directory As String

#Region "loading"
    Public Sub New(ByVal e_directory As String, ByVal e_default_source_name As String, ByVal e_record_directory As String, ByVal e_pref_directory As String)
        ' Directories are stored before loading because each discovered source is constructed from
        ' pref_directory and record_directory.
        record_directory = e_record_directory
        pref_directory = e_pref_directory
        directory = e_directory
        load_tv_sources()
        ' Runs after loading so that the default name can be found among the loaded sources.
        activate_source(e_default_source_name)
    End Sub

    ''' <summary>
    ''' called when the tv folder may have dlls, to load all
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub load_tv_sources()
        load_tv_sources(directory)
    End Sub
    ''' <summary>
    ''' Scans the folder's files and then recurses into every subfolder.
    ''' </summary>
    Private Sub load_tv_sources(ByVal e_directory As String)
        Dim sub_directory, asm_path As String
        For Each asm_path In IO.Directory.GetFiles(e_directory)
            If asm_path.EndsWith(".dll") Then
                Try
                    Dim asm As Assembly = Assembly.LoadFrom(asm_path)
                    For Each asm_type As Type In asm.GetTypes
                        ' Only non-abstract types whose direct base type is named cls_tv_source
                        ' are created, so a class deriving from another subclass is skipped. Each
                        ' needs a constructor that takes the preference folder and the record
                        ' folder as two arguments.
                        If Not (IsNothing(asm_type.BaseType)) AndAlso Not (asm_type.IsAbstract) AndAlso asm_type.BaseType.Name = "cls_tv_source" Then
                            Dim params_arr(1) As Object
                            params_arr(0) = pref_directory
                            params_arr(1) = record_directory
                            Dim tv_source As cls_tv_source = CType(Activator.CreateInstance(asm_type, params_arr), cls_tv_source)
                            sources.add(tv_source)
                        End If
                    Next
                Catch e As Exception
                    ' A failure to load the DLL, list its types or construct one of them is
                    ' logged, and the rest of that DLL's types are skipped; scanning continues
                    ' with the next file.
                    cls_log.log(cls_log.enum_log_criticity.error, "Impossible de charger les sources TV de " & asm_path & ": " & e.Message)
                End Try
            End If
        Next
        For Each sub_directory In IO.Directory.GetDirectories(e_directory)
            load_tv_sources(sub_directory)
        Next
    End Sub

    ''' <summary>
    ''' (dialog)
    ''' called on selecting a new tv source
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub select_tv_source(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim names_list As New ArrayList
        Dim src As cls_tv_source
        For Each src In sources
            names_list.Add(src.source_name)
        Next
        Dim i As Integer = dialog_manager.show_choice(cls_translation.get_translation("tv", "title_select_tv_source"), names_list)
        ' A result of -1 leaves the current source unchanged; otherwise the index maps back to a
        ' name in the order of sources.
        If i = -1 Then Exit Sub
        activate_source(names_list(i).ToString)
    End Sub

    ''' <summary>
    ''' sets to the current the tvsource with the given name. Creates the necessary files.
    ''' </summary>
    ''' <param name="e_source_name"></param>
    ''' <remarks></remarks>
    Public Sub activate_source(ByVal e_source_name As String)
        current_source = sources.get_source_from_name(e_source_name)
        ' Listeners receive the requested name, not a name read from the resulting source.
        RaiseEvent evt_source_has_change(e_source_name)
    End Sub
#End Region

    ''' <summary>
    ''' (dialog)
    ''' signal the current source that a configuration has been called by the user
    ''' will call configure in source if set and false returned on change.
    ''' raises a source_has_change event if correctly configured
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub configure_current_source(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(current_source) Then
            dialog_manager.show_info(cls_translation.get_translation("tv", "no_setting_available"))
            Exit Sub
        End If
        If current_source.configure() Then
            ' A successful configuration rebuilds the channel file from the source's own list
            ' before listeners are told, which resets activation, order and EPG associations.
            current_source.create_program_pref(current_source.channel_file_path)
            RaiseEvent evt_source_has_change(current_source.source_name)
        End If
    End Sub

#Region "navigation"

    ''' <summary>
    ''' Each navigation handler forwards to the current source and does nothing when no source is
    ''' set; the two parameters are not read.
    ''' </summary>
    Public Overridable Sub navigate_up(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then current_source.navigate_up()
    End Sub

    Public Overridable Sub navigate_down(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then current_source.navigate_down()
    End Sub

    Public Overridable Sub navigate_left(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then current_source.navigate_left()
    End Sub

    Public Overridable Sub navigate_right(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then current_source.navigate_right()
    End Sub

    Public Overridable Sub navigate_option(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then current_source.navigate_option()
    End Sub

    Public Overridable Sub navigate_ok(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(current_source) Then current_source.navigate_ok()
    End Sub

    Event evt_source_has_change(ByVal e_src_name As String)
#End Region


End Class
End Namespace
