Option Strict On
Option Explicit On

Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Public Class cls_dialog_choice
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public list As cls_property_list
    ''' <summary>
    ''' Holds -1 until the first validate. Later calls keep the previous answer until validate runs
    ''' again.
    ''' </summary>
    Public return_value As Integer = -1

#Region "Déclaration"

    Public Sub New()
        MyBase.New("dialog_choice")
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)
        'Déclaration de la méthode permettant de valider la sélection de l'utilisateur
        e_methods.add("validate", New cls_method.dlg_method(AddressOf validate), "valider", "Aucun")
    End Sub

    'Cette méthode créé le retour de la boite de dialogue
    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        'Mémorisation de la valeur de retour
        return_value = CInt(e_param)
        ' CInt throws if e_param does not convert to Integer, and then has_finish is never set.
        has_finish = True
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)
        message = New cls_property_string("message", module_name)
        list = New cls_property_list("list", module_name)
        e_properties.add(message)
        e_properties.add(list)
    End Sub

#End Region

End Class
