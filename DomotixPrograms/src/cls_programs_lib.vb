' Serves an explorer view over programs kept as XML files in a programs subfolder of the given
' directory. The constructor creates that folder when needed and loads each .xml file into
' t_programs, keyed by program name. root_folders offers an all-programs entry plus one folder per
' distinct category, and get_file_list returns the programs of the chosen category, or all of them
' for the all-programs entry. create_program adds a file and a table entry, and delete_program
' removes the files and reloads the table from disk.
Imports ZalviVo
Imports System.Xml
Imports System.Xml.XPath
Imports DomotixTools

Public Class cls_programs_lib
    Implements i_explorer

    Private programs_directory As String
    ''' <summary>
    ''' Keyed by program name; a duplicate name replaces the former entry, and enumeration order
    ''' is not defined.
    ''' </summary>
    Public t_programs As Hashtable

    Public Sub New(ByVal e_directory As String)
        ' The subfolder name is appended directly, so e_directory must end with a separator:
        ' C:\Data\ gives C:\Data\programs\.
        programs_directory = e_directory & "programs\"

        If Not System.IO.Directory.Exists(programs_directory) Then
            System.IO.Directory.CreateDirectory(programs_directory)
        End If

        load_programs()
    End Sub

    ''' <summary>
    ''' Declared for the interface's data-changed event; this class never raises it.
    ''' </summary>
    Public Event evt_clear_cache() Implements ZalviVo.i_explorer.evt_data_changed

    ''' <summary>
    ''' Each item carries the program name as both path and text, which is also the key into
    ''' t_programs. Passing the translated all-programs text returns every program.
    ''' </summary>
    Public Function get_file_list(ByVal e_current_path As String) As col_explorer_item Implements ZalviVo.i_explorer.get_file_list
        Dim r_t_explorer_item As New col_explorer_item

        Dim oProgramItem As DictionaryEntry

        Dim newItem As cls_explorer_item
        For Each oProgramItem In t_programs
            If DirectCast(oProgramItem.Value, cls_program).category = e_current_path Or (e_current_path = cls_translation.get_translation("programs", "all_programs")) Then
                newItem = New cls_explorer_item
                newItem.path = DirectCast(oProgramItem.Value, cls_program).name
                newItem.type = enum_explorer_item_type.file
                newItem.text = DirectCast(oProgramItem.Value, cls_program).name
                newItem.image = DirectCast(oProgramItem.Value, cls_program).img
                r_t_explorer_item.add(newItem)
            End If
        Next

        Return r_t_explorer_item
    End Function

    ''' <summary>
    ''' Categories are flat, so no subfolders are returned.
    ''' </summary>
    Public Function get_folder_list(ByVal e_current_path As String) As col_explorer_item Implements ZalviVo.i_explorer.get_folder_list
        Dim r_t_explorer_item As New col_explorer_item

        Return r_t_explorer_item

    End Function


    ''' <summary>
    ''' The translated all-programs entry comes first, then each distinct category text once, in
    ''' hashtable order. The setter ignores its value.
    ''' </summary>
    Public Property root_folders() As col_explorer_item Implements ZalviVo.i_explorer.root_folders
        Get

            Dim r_t_explorer_item As New col_explorer_item


            Dim newItem As New cls_explorer_item
            newItem.path = cls_translation.get_translation("programs", "all_programs")
            newItem.text = cls_translation.get_translation("programs", "all_programs")
            newItem.type = enum_explorer_item_type.folder
            r_t_explorer_item.add(newItem)

            Dim oProgramItem As DictionaryEntry
            For Each oProgramItem In t_programs
                newItem = New cls_explorer_item
                newItem.path = DirectCast(oProgramItem.Value, cls_program).category
                newItem.text = DirectCast(oProgramItem.Value, cls_program).category
                newItem.type = enum_explorer_item_type.folder
                If Not r_t_explorer_item.does_item_text_exist(newItem.text) Then
                    r_t_explorer_item.add(newItem)
                End If
            Next

            Return r_t_explorer_item
        End Get
        Set(ByVal Value As col_explorer_item)

        End Set
    End Property

    ''' <summary>
    ''' Builds a new table instead of clearing the old one, so a reload drops programs whose files
    ''' are gone. EndsWith is case-sensitive here, so only names ending in lowercase .xml load, and
    ''' companion .img files are skipped; a file that fails to load throws out of the loop.
    ''' </summary>
    Public Sub load_programs()
        t_programs = New Hashtable

        Dim t_path_programs() As String = System.IO.Directory.GetFiles(programs_directory)

        Dim new_program As cls_program
        For Each path_file As String In t_path_programs
            If path_file.EndsWith(".xml") Then
                new_program = cls_program.create_program_from_xml_file(path_file)
                new_program.fill_shortcut_list()
                ' Of two files with the same name element, the last one read is kept.
                t_programs(new_program.name) = new_program
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies the programs into a new list whose order follows the hashtable.
    ''' </summary>
    Public Function get_arraylist_programs() As ArrayList
        Dim r_t_programs As New ArrayList
        Dim oProgramItem As DictionaryEntry
        For Each oProgramItem In t_programs
            r_t_programs.Add(oProgramItem.Value)
        Next
        Return r_t_programs
    End Function

    ''' <summary>
    ''' Deletes the XML file and the companion image, then reloads every program from disk; any
    ''' exception, including one from the reload, is returned as False.
    ''' </summary>
    Public Function delete_program(ByRef e_program As cls_program) As Boolean
        Try
            'delete the xml
            If System.IO.File.Exists(e_program.xml_path) Then
                System.IO.File.Delete(e_program.xml_path)
            End If
            'delete the img
            Dim imgPath As String = e_program.xml_path.Substring(0, e_program.xml_path.LastIndexOf(".xml")) & ".img"
            If System.IO.File.Exists(imgPath) Then
                System.IO.File.Delete(imgPath)
            End If

            t_programs.Remove(e_program.name)

            load_programs()
        Catch ex As Exception
            Return False
        End Try

        Return True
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
    ''' Placeholders for category, path and window title are set, then create_xml writes the file
    ''' and sets category to "Divers" on the object.
    ''' </summary>
    Public Function create_program(ByVal e_name As String) As cls_program
        ' The file is named after the program: an existing file is kept, and the program of this
        ' name, if any, is returned.
        If System.IO.File.Exists(programs_directory & e_name & ".xml") Then Return t_programs(e_name)
        Dim r_new As New cls_program
        r_new.name = e_name
        r_new.category = cls_translation.get_translation("programs", "Miscellaneous")
        r_new.path = cls_translation.get_translation("programs", "not_set")
        r_new.window_name = cls_translation.get_translation("programs", "not_set")
        ' The file name comes straight from e_name, so "Player" gives programs\Player.xml.
        r_new.xml_path = programs_directory & r_new.name & ".xml"
        r_new.create_xml()

        r_new.fill_shortcut_list()

        t_programs(r_new.name) = r_new

        Return r_new
    End Function

    ''' <summary>
    ''' Listing reads only the in-memory table, so it is always reported as quick.
    ''' </summary>
    Public Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements i_explorer.does_list_loading_gonna_be_long
        Return False
    End Function
End Class
