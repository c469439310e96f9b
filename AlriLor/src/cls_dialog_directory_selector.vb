Option Strict On
Option Explicit On

Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Public Class cls_dialog_directory_selector
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public list_dir_explorer As cls_property_explorer
    Public obj_explorer As cls_disk_explorer
    ''' <summary>
    ''' An empty string means the dialog was cancelled.
    ''' </summary>
    Public return_value As String = ""

#Region "Déclaration"

    Public Sub New()
        MyBase.New("dialog_directory_selector")
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)
        ' list_dir_explorer is created in declare_properties, so properties must be declared
        ' before methods.
        list_dir_explorer.declare_methods(e_methods)
        'Déclaration de la méthode permettant de valider la sélection de l'utilisateur
        e_methods.add("validate", New cls_method.dlg_method(AddressOf validate), "valider", "Chemin du dossier sélectionné")
        e_methods.add("cancel", New cls_method.dlg_method(AddressOf cancel), "annuler", "Aucun")
    End Sub

    'Cette méthode créé le retour de la boite de dialogue
    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        'Mémorisation de la valeur de retour
        return_value = e_param.ToString()
        ' e_param must not be Nothing, because ToString is called on it.
        has_finish = True
    End Sub

    'Cette méthode créé le retour de la boite de dialogue
    Private Sub select_none(ByVal e_param As Object, ByVal e_param2 As Object)
        'Mémorisation de la valeur de retour
        return_value = ""
        has_finish = True
    End Sub

    'Cette méthode créé le retour de la boite de dialogue
    Private Sub cancel(ByVal e_param As Object, ByVal e_param2 As Object)
        'Mémorisation de la valeur de retour
        return_value = ""
        has_finish = True
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)
        obj_explorer = New cls_disk_explorer("")
        obj_explorer.add_amovible_drives()
        obj_explorer.add_cdrom()
        obj_explorer.add_desktop()
        obj_explorer.add_my_documents()
        obj_explorer.add_network_drives()
        obj_explorer.add_partitions()
        ' The roots are sorted after being added, so their order on screen does not follow the
        ' order of these calls.
        obj_explorer.root_folders.sort()

        message = New cls_property_string("message", module_name)
        list_dir_explorer = New cls_property_explorer("list_dir_explorer", module_name, (obj_explorer))

        e_properties.add(message)
        e_properties.add(list_dir_explorer)
    End Sub

#End Region

End Class
