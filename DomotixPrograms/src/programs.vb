' Lets a user keep a catalogue of launchable programs, edit each entry through dialogs, and start
' them by name. create_objects builds the catalogue from the preferences directory.
' declare_properties wraps that catalogue in an explorer and creates the display properties.
' declare_methods registers the command handlers by name, so these three must run in that order.
' Most edit handlers follow one path: they check that a program is selected, ask a dialog, change
' and save that program, reload the catalogue, refresh the explorer, and then reassign the current
' program so its values are copied back into the display properties.
Imports System.IO
Imports System.Runtime.InteropServices


Public Class programs
    Inherits ZalviVo.DomotixModules.cls_module
    ''' <summary>
    ''' The catalogue the explorer shows; handlers look programs up in it by name through t_programs
    ''' and reload it after each saved edit. It stays Nothing until create_objects runs.
    ''' </summary>
    Private obj_programs_lib As cls_programs_lib
    ''' <summary>
    ''' page des programmes
    ''' </summary>
    Private WithEvents programs_explorer As ZalviVo.DomotixProperties.cls_property_explorer
    ''' <summary>
    ''' programme en cours d'édition
    ''' </summary>
    Private _current_program_to_edit As cls_program
    ''' <summary>
    ''' The setter copies every field of the given program into the matching display property.
    ''' Assigning the same object again therefore re-syncs the display, which is how the edit
    ''' handlers refresh it after a change.
    ''' </summary>
    Private Property current_program_to_edit() As cls_program
        Get
            Return _current_program_to_edit
        End Get
        Set(ByVal value As cls_program)
            _current_program_to_edit = value
            ' Assigning Nothing only clears the reference; the display properties keep showing the
            ' previously selected program.
            If Not IsNothing(value) Then
                Me.prog_category.value = value.category
                Me.prog_img.value = value.img
                Me.prog_name.value = value.name
                Me.prog_path.value = value.path
                Me.prog_quit_domotix.value = value.quit_domotix
                Me.prog_window_name.value = value.window_name
                Me.prog_shortcuts.value = value.shortcut_list
                Me.prog_hook.value = value.hook_application
            End If
        End Set
    End Property

    ''' <summary>
    ''' These display properties are Nothing until declare_properties creates them, so the
    ''' current_program_to_edit setter must not run before then.
    ''' </summary>
    Public prog_name As ZalviVo.DomotixProperties.cls_property_string
    Public prog_path As ZalviVo.DomotixProperties.cls_property_string
    Public prog_category As ZalviVo.DomotixProperties.cls_property_string
    Public prog_img As ZalviVo.DomotixProperties.cls_property_image
    Public prog_quit_domotix As ZalviVo.DomotixProperties.cls_property_boolean
    Public prog_window_name As ZalviVo.DomotixProperties.cls_property_string
    Public prog_shortcuts As ZalviVo.DomotixProperties.cls_property_list
    Public prog_hook As ZalviVo.DomotixProperties.cls_property_boolean

    Public Sub New(ByVal e_directory As String, ByVal e_pref_directory As String)
        MyBase.New("programs", e_directory, e_pref_directory)
        ' This is shared by every cls_program and is set here, once per module instance, from the
        ' module directory with the executable name appended, as a full path in the system's form
        ' (the waiter finds its own files beside it).
        cls_program.DomotixProgramsWaiterPath = IO.Path.GetFullPath(e_directory & "DomotixProgramsWaiter.exe")
    End Sub


    ''' <summary>
    ''' The explorer's own methods are registered first, through programs_explorer, which
    ''' declare_properties creates. If this runs earlier, that call fails on Nothing.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        programs_explorer.declare_methods(e_methods)
        e_methods.add("delete_program", AddressOf delete_program, "Supprimer une programme", "nom du programme")
        e_methods.add("create_new_program", AddressOf create_new_program, "créer un nouveau programme", "Aucun")
        e_methods.add("set_program_to_edit", AddressOf set_program_to_edit, "Définir le programme à éditer", "nom du programme")
        e_methods.add("set_program_name", AddressOf set_program_name, "définir le nom du programme courant", "nom du programme")
        e_methods.add("set_program_category", AddressOf set_program_category, "définir la catégorie du programme courant", "nom du programme")
        e_methods.add("set_program_path", AddressOf set_program_path, "Définir le chemin du programme courant", "nom du programme")
        e_methods.add("set_program_quit", AddressOf set_program_quit, "définir si on doit quitter domotix sur lancement du programme courant", "nom du programme")
        e_methods.add("set_program_window_name", AddressOf set_program_window_name, "définir le nom de la fenetre du programme courant", "nom du programme")
        e_methods.add("set_program_image", AddressOf set_program_image, "Définir l'image du programme courant", "nom du programme")
        e_methods.add("set_program_shortcut", AddressOf set_program_shortcut, "définir les raccourcis du programme courant", "nom du programme")
        e_methods.add("set_program_hook", AddressOf set_program_hook, "Définir si on hook le clavier du programme courant", "nom du programme")
        e_methods.add("launch_program", AddressOf launch_program, "lancer un programme", "nom du programme")
    End Sub
    ''' <summary>
    ''' e_param is the program name. It appears in the confirmation prompt and is the key for the
    ''' catalogue lookup. The explorer is refreshed only when the user confirms.
    ''' </summary>
    Public Sub delete_program(ByVal e_param As Object, ByVal e_param2 As Object)
        If ZalviVo.cls_binder.dialog_manager.show_yes_no(DomotixTools.cls_translation.get_translation("programs", "confirm_delete_program", e_param.ToString)) Then
            obj_programs_lib.delete_program(obj_programs_lib.t_programs(e_param.ToString))
            programs_explorer.update_your_target()
        End If
    End Sub

    ''' <summary>
    ''' An empty keyboard result is treated as a cancel. Otherwise the new program becomes the
    ''' current one, so the display shows its values at once.
    ''' </summary>
    Public Sub create_new_program(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_name As String
        l_name = ZalviVo.cls_binder.dialog_manager.show_keyboard(DomotixTools.cls_translation.get_translation("programs", "program_name"), "")
        If l_name = "" Then Exit Sub
        current_program_to_edit = obj_programs_lib.create_program(l_name)
        programs_explorer.update_your_target()
    End Sub

    Public Sub set_program_to_edit(ByVal e_param As Object, ByVal e_param2 As Object)
        ' e_param is passed to t_programs as it is, without ToString, and the result replaces the
        ' selection. The display only changes when the lookup returns a program.
        current_program_to_edit = obj_programs_lib.t_programs(e_param)
    End Sub

    Public Sub set_program_name(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_name As String
        If IsNothing(current_program_to_edit) Then Exit Sub
        ' The keyboard opens pre-filled with the current name. Because an empty result means
        ' cancel, a name can never be cleared to "".
        l_name = ZalviVo.cls_binder.dialog_manager.show_keyboard(DomotixTools.cls_translation.get_translation("programs", "type_program_name"), current_program_to_edit.name)
        If l_name = "" Then Exit Sub
        current_program_to_edit.name = l_name
        current_program_to_edit.save()
        ' The catalogue is reloaded so the explorer lists the saved change. The reassignment that
        ' follows pushes the new name into prog_name.
        obj_programs_lib.load_programs()
        programs_explorer.update_your_target()
        current_program_to_edit = current_program_to_edit
    End Sub

    Public Sub set_program_category(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(current_program_to_edit) Then Exit Sub
        Dim l_category As String
        l_category = ZalviVo.cls_binder.dialog_manager.show_keyboard(DomotixTools.cls_translation.get_translation("programs", "type_program_category"), current_program_to_edit.category)
        If l_category = "" Then Exit Sub
        current_program_to_edit.category = l_category
        current_program_to_edit.save()
        obj_programs_lib.load_programs()
        programs_explorer.update_your_target()
        current_program_to_edit = current_program_to_edit
    End Sub

    Public Sub set_program_path(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(current_program_to_edit) Then Exit Sub
        Dim l_path As String
        ' The file selector's result is stored as the path without further checks; an empty result
        ' is a cancel.
        l_path = ZalviVo.cls_binder.dialog_manager.show_file_selector(DomotixTools.cls_translation.get_translation("programs", "program_path"))
        If l_path = "" Then Exit Sub
        current_program_to_edit.path = l_path
        current_program_to_edit.save()
        obj_programs_lib.load_programs()
        programs_explorer.update_your_target()
        current_program_to_edit = current_program_to_edit
    End Sub

    Public Sub set_program_quit(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(current_program_to_edit) Then Exit Sub
        Dim l_quit As Boolean
        ' The prompt embeds prog_name.value, the displayed name, which the setter keeps equal to
        ' the current program's name. A yes/no answer has no cancel, so every answer is stored and
        ' saved.
        l_quit = ZalviVo.cls_binder.dialog_manager.show_yes_no(DomotixTools.cls_translation.get_translation("programs", "quit_domotix_on_program_launch", Me.prog_name.value))
        current_program_to_edit.quit_domotix = l_quit
        current_program_to_edit.save()
        obj_programs_lib.load_programs()
        programs_explorer.update_your_target()
        current_program_to_edit = current_program_to_edit
    End Sub

    Public Sub set_program_window_name(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(current_program_to_edit) Then Exit Sub
        ' The window name is obtained and set inside cls_program. Unlike the other edit handlers,
        ' this one makes no save call of its own before reloading the catalogue.
        current_program_to_edit.set_window_name()
        obj_programs_lib.load_programs()
        programs_explorer.update_your_target()
        current_program_to_edit = current_program_to_edit
    End Sub

    Public Sub set_program_image(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(current_program_to_edit) Then Exit Sub
        Dim l_image As String
        ' An empty selection cancels. Otherwise the image goes through set_image rather than a
        ' plain assignment, and the program is then saved like the other fields.
        l_image = ZalviVo.cls_binder.dialog_manager.show_image_selector(DomotixTools.cls_translation.get_translation("programs", "select_program_picture"))
        If l_image = "" Then Exit Sub
        current_program_to_edit.set_image(l_image)
        current_program_to_edit.save()
        obj_programs_lib.load_programs()
        programs_explorer.update_your_target()
        current_program_to_edit = current_program_to_edit
    End Sub

    Public Sub set_program_shortcut(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(current_program_to_edit) Then Exit Sub
        Dim l_shortcut As String
        ' e_param names the command that the shortcut is for; it is used both in the prompt and as
        ' the key given to set_shortcut. The dialog's result is not checked, so an empty shortcut
        ' is passed on as it is.
        l_shortcut = ZalviVo.cls_binder.dialog_manager.show_shortcut(DomotixTools.cls_translation.get_translation("programs", "set_shortcut_for_command", e_param.ToString), "")
        ' The catalogue is not reloaded; the shortcut list is shown again.
        current_program_to_edit.set_shortcut(e_param.ToString, l_shortcut)
        prog_shortcuts.value = current_program_to_edit.shortcut_list
    End Sub

    Public Sub set_program_hook(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(current_program_to_edit) Then Exit Sub
        Dim l_on As Boolean
        l_on = ZalviVo.cls_binder.dialog_manager.show_yes_no(DomotixTools.cls_translation.get_translation("programs", "does_domotix_manage_application_with_shortcuts"))
        current_program_to_edit.hook_application = l_on
        current_program_to_edit.save()
        obj_programs_lib.load_programs()
        programs_explorer.update_your_target()
        current_program_to_edit = current_program_to_edit
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        ' obj_programs_lib is only created in create_objects, which must run before this or the
        ' explorer receives Nothing.
        programs_explorer = New ZalviVo.DomotixProperties.cls_property_explorer("programs_explorer", Me.module_name, _
                                                                                 obj_programs_lib)
        e_properties.add(programs_explorer)
        ' The names passed here match the field names. These are the objects the
        ' current_program_to_edit setter writes into. If they are created again after a program is
        ' selected, they stay empty until the next assignment.
        prog_category = New ZalviVo.DomotixProperties.cls_property_string("prog_category", Me.module_name)
        e_properties.add(prog_category)
        prog_img = New ZalviVo.DomotixProperties.cls_property_image("prog_img", Me.module_name)
        e_properties.add(prog_img)
        prog_name = New ZalviVo.DomotixProperties.cls_property_string("prog_name", Me.module_name)
        e_properties.add(prog_name)
        prog_path = New ZalviVo.DomotixProperties.cls_property_string("prog_path", Me.module_name)
        e_properties.add(prog_path)
        prog_quit_domotix = New ZalviVo.DomotixProperties.cls_property_boolean("prog_quit_domotix", Me.module_name)
        e_properties.add(prog_quit_domotix)
        prog_window_name = New ZalviVo.DomotixProperties.cls_property_string("prog_window_name", Me.module_name)
        e_properties.add(prog_window_name)

        ' prog_shortcuts receives shortcut_list as a whole. set_program_shortcut reassigns it
        ' after each change, because that handler skips the reload-and-reassign path.
        prog_shortcuts = New ZalviVo.DomotixProperties.cls_property_list("prog_shortcuts", Me.module_name)
        e_properties.add(prog_shortcuts)

        ' prog_hook mirrors hook_application and is written only through the setter, like the
        ' other display properties.
        prog_hook = New ZalviVo.DomotixProperties.cls_property_boolean("prog_hook", Me.module_name)
        e_properties.add(prog_hook)

    End Sub

    ''' <summary>
    ''' The catalogue reads from the preferences directory, not the module directory that holds
    ''' DomotixProgramsWaiter.exe. This must run before declare_properties hands the catalogue to
    ''' the explorer.
    ''' </summary>
    Public Overrides Sub create_objects()
        obj_programs_lib = New cls_programs_lib(Me.pref_directory)
    End Sub

    ''' <summary>
    ''' The method is private but still callable by name, because declare_methods registers it
    ''' through AddressOf. It looks the program up by the name in e_param and does nothing when the
    ''' lookup returns Nothing. It leaves the program being edited and the display untouched.
    ''' </summary>
    Private Sub launch_program(ByVal e_param As Object, ByVal e_param2 As Object)
        Dim l_prog_name As String
        Dim l_prog As cls_program
        l_prog_name = e_param.ToString

        l_prog = obj_programs_lib.t_programs(l_prog_name)
        If Not IsNothing(l_prog) Then l_prog.launch()
    End Sub

End Class
