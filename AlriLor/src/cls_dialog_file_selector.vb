Option Strict On
Option Explicit On

Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Public Class cls_dialog_file_selector
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public list_file_explorer As cls_property_explorer
    Public obj_explorer As cls_disk_explorer
    ''' <summary>
    ''' An empty string means the dialog was cancelled.
    ''' </summary>
    Public return_value As String = ""

#Region "Declaration"

    Public Sub New()
        MyBase.New("dialog_file_selector")
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)
        ' list_file_explorer is created in declare_properties, so properties must be declared
        ' before methods.
        list_file_explorer.declare_methods(e_methods)
        'Declaration de la mÃ©thode permettant de valider la selection de l'utilisateur
        e_methods.add("validate", New cls_method.dlg_method(AddressOf validate), "valider", "chemin du fichier")
        e_methods.add("cancel", New cls_method.dlg_method(AddressOf cancel), "annuler", "Aucun")
    End Sub

    'Cette mÃ©thode cree le retour de la boite de dialogue
    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        'Memorisation de la valeur de retour
        return_value = e_param.ToString()
        ' e_param must not be Nothing, because ToString is called on it.
        has_finish = True
    End Sub

    'Cette mÃ©thode cree le retour de la boite de dialogue
    Private Sub cancel(ByVal e_param As Object, ByVal e_param2 As Object)
        'Memorisation de la valeur de retour
        return_value = ""
        has_finish = True
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)
        obj_explorer = New cls_disk_explorer("")
        ' This is the only setup that differs from the directory selector.
        obj_explorer.show_extension = True
        obj_explorer.add_amovible_drives()
        obj_explorer.add_cdrom()
        obj_explorer.add_desktop()
        obj_explorer.add_my_documents()
        obj_explorer.add_network_drives()
        obj_explorer.add_partitions()
        obj_explorer.root_folders.sort()

        message = New cls_property_string("message", module_name)
        list_file_explorer = New cls_property_explorer("list_file_explorer", module_name, (obj_explorer))

        e_properties.add(message)
        e_properties.add(list_file_explorer)
    End Sub

#End Region

End Class
