Option Strict On
Option Explicit On

Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Public Class cls_dialog_hour
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public Property value As cls_property_date
    Public list_hour As cls_property_list
    Public list_minute As cls_property_list

#Region "Declaration"

    Public Sub New()
        MyBase.New("dialog_hour")
        ' Item i shows i as two digits, so each list's selected index equals the hour or minute it
        ' shows.
        For i As Int16 = 0 To 23
            Dim l_listviewItem As cls_listview_data
            l_listviewItem = New cls_listview_data()
            l_listviewItem.add_info("list_item_hour", Format(i, "00"))
            list_hour.add_item(l_listviewItem, True)
        Next
        For i As Int16 = 0 To 59
            Dim l_listviewItem As cls_listview_data
            l_listviewItem = New cls_listview_data()
            l_listviewItem.add_info("list_item_minute", Format(i, "00"))
            list_minute.add_item(l_listviewItem, True)
        Next
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)
        e_methods.add("validate", New cls_method.dlg_method(AddressOf validate), "valider", "Aucun")
        e_methods.add("cancel", New cls_method.dlg_method(AddressOf cancel), "annuler", "Aucun")
    End Sub

    Public Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        'Memorisation de la valeur de retour
        value.value = Today.AddHours(list_hour.value.selected_index()).AddMinutes(list_minute.value.selected_index())
        ' For example, hour index 7 and minute index 5 give 07:05 today. Only the time part carries
        ' meaning; the date keeps 00:00 apart from a cancel.
        has_finish = True
    End Sub

    Public Sub cancel(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Nothing is the default Date (Date.MinValue), which callers take as a cancel.
        value.value = Nothing
        has_finish = True
    End Sub


    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)
        message = New cls_property_string("message", module_name)
        value = New cls_property_date("value", module_name)
        list_hour = New cls_property_list("list_hour", module_name)
        list_minute = New cls_property_list("list_minute", module_name)

        e_properties.add(message)
        e_properties.add(value)
        e_properties.add(list_hour)
        e_properties.add(list_minute)
    End Sub

#End Region

    Sub update_selected_index_from_value()
        ' The inverse of validate. value must be set before this is called.
        list_hour.value.selected_index = value.value.Hour
        list_minute.value.selected_index = value.value.Minute
    End Sub

End Class
