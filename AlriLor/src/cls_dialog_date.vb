Option Strict On
Option Explicit On

Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

Public Class cls_dialog_date
    Inherits cls_dialog_base

    Public message As cls_property_string
    Public Property value As cls_property_date
    Public list_date As cls_property_list
    ''' <summary>
    ''' Half-width of the date list in days. This gives 200 entries, from 100 days before now to
    ''' just under 100 days after.
    ''' </summary>
    Dim k_nb_date As Integer = 100
    ''' <summary>
    ''' The moment the date list was built; validate and update_selected_index_from_value count
    ''' from its day, as the list's labels do.
    ''' </summary>
    Dim list_built As Date

#Region "Déclaration"

    Public Sub New()
        MyBase.New("dialog_date")
        ' Built once, so the list is anchored on the day the dialog was constructed, and
        ' validate and update_selected_index_from_value count from that day too.
        list_built = Now
        Dim temp_value As Date = list_built.AddDays(-k_nb_date)
        While temp_value < Now.AddDays(k_nb_date)
            Dim ListViewItem As cls_listview_data
            ListViewItem = New cls_listview_data
            ListViewItem.add_info("list_item_date", temp_value.ToLongDateString)
            list_date.add_item(ListViewItem, True)
            temp_value = temp_value.AddDays(1)
        End While
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        MyBase.declare_methods(e_methods)
        'Déclaration de la méthode permettant de valider la sélection de l'utilisateur
        e_methods.add("validate", New cls_method.dlg_method(AddressOf validate), "valider", "Aucun")
        e_methods.add("cancel", New cls_method.dlg_method(AddressOf cancel), "annuler", "Aucun")
    End Sub

    'Cette méthode créé le retour de la boite de dialogue
    Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
        'Mémorisation de la valeur de retour
        value.value = list_built.Date().AddDays(-k_nb_date).AddDays(CInt(e_param))
        ' Index i maps to the list's day minus 100 days plus i, at midnight. Index 100 is the
        ' list's day, and index 103 is three days later.
        has_finish = True
    End Sub

    'Cette méthode créé le retour de la boite de dialogue
    Private Sub cancel(ByVal e_param As Object, ByVal e_param2 As Object)
        'Mémorisation de la valeur de retour
        value.value = Nothing
        ' Nothing here is the default Date.
        has_finish = True
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        MyBase.declare_properties(e_properties)
        message = New cls_property_string("message", module_name)
        value = New cls_property_date("value", module_name)
        list_date = New cls_property_list("list_date", module_name)

        e_properties.add(message)
        e_properties.add(value)
        e_properties.add(list_date)
    End Sub

#End Region

    Sub update_selected_index_from_value()
        If Not IsNothing(list_date) Then
            If value.value >= list_built.AddDays(-k_nb_date) And value.value < list_built.AddDays(k_nb_date) Then
                ' The inverse of validate: a value 3 days after the list's day gives index 103.
                ' Values outside the window leave the selection unchanged.
                list_date.value.selected_index = CInt(k_nb_date + DateDiff(DateInterval.Day, list_built.Date, value.value.Date))
            End If
        End If
    End Sub

End Class
