' Wraps a col_listview_data as a bindable property: rows are added, removed and selected here, and
' each push to targets sends the whole collection and then refreshes count. The collection's
' selection callback copies the selected row's info into current_item and its 1-based position
' into position. The sub-properties are only created in declare_properties, so that must run
' before add_item, clear or update_your_target.
Imports ZalviVo.DomotixMethods
Imports DomotixTools

Namespace DomotixProperties
Public Class cls_property_list
    Inherits cls_property_container

    Public current_item As cls_property_hashtable
    Public first_item As cls_property_hashtable

    Public count As cls_property_integer
    Public position As cls_property_integer

    ''' <summary>
    ''' Seeded with the current millisecond, so the seed is 0 to 999 and lists created in the same
    ''' millisecond draw the same sequence.
    ''' </summary>
    Private obj_random As New Random(DateTime.Now.Millisecond)

    Protected _value As col_listview_data
    Public Property value() As col_listview_data
        Get
            Return _value
        End Get
        Set(ByVal Value As col_listview_data)
            _value = Value
            Me.update_your_target()
        End Set
    End Property

    Public Sub New(ByVal e_name As String, ByVal e_module_name As String)
        MyBase.New(e_name, e_module_name)
        ' The collection id is built from both names, e.g. module "radio" and name "stations" give
        ' "data_pour_radio_stations".
        Me._value = New col_listview_data("data_pour_" & e_module_name & "_" & e_name)
        Me._value.evt_selected_index_change = AddressOf _value_evt_selected_index_change
    End Sub

    Public Sub add_item(ByRef e_item As cls_listview_data, Optional ByVal e_update_direct As Boolean = True)
        ' The new row's stored index is its position at the end, e.g. 3 when the list already
        ' holds three rows.
        e_item.index = Me._value.Count
        e_item.add_info("list_item_activated", "0")
        Me._value.Add(e_item)

        ' Only the first row after an empty list becomes first_item, including the first row added
        ' after a clear.
        If Me._value.Count = 1 Then
            Me.first_item.value = e_item.t_info
        End If

        ' Passing False lets a caller add many rows and push to targets once afterwards.
        If e_update_direct = True Then
            Me.update_your_target()
        End If
    End Sub

    ''' <summary>
    ''' Neither notifies targets nor renumbers the stored index of later rows.
    ''' </summary>
    Public Sub remove_item(ByVal e_index As Integer)
        Me._value.RemoveAt(e_index)
    End Sub

    Public Overloads Sub clear()
        Me.clear(Nothing, Nothing)
    End Sub

    Public Overloads Sub clear(ByVal e_param As Object, ByVal e_param2 As Object)
        Me._value.Clear()
        Me.current_item.value.Clear()
    End Sub

    Public Overloads Sub clear_with_dispose()
        Me.clear_with_dispose(Nothing, Nothing)
    End Sub

    Public Overloads Sub clear_with_dispose(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Walks from the end so each RemoveAt leaves the rows still to visit at their positions.
        For index As Integer = Me._value.Count - 1 To 0 Step -1
            Dim item As cls_listview_data = Me._value.item(index)
            item.Dispose()
            Me._value.RemoveAt(index)
        Next
    End Sub

    Public Sub select_previous(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Wraps from the first row to the last: with three rows, index 0 becomes 2. On an empty
        ' list this sets -1, which the selection callback ignores.
        If Me._value.selected_index > 0 Then
            Me._value.selected_index -= 1
        Else
            Me._value.selected_index = Me._value.Count - 1
        End If
    End Sub

    Public Sub select_next(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Wraps from the last row to the first: with three rows, index 2 becomes 0.
        If Me._value.selected_index < Me._value.Count - 1 Then
            Me._value.selected_index += 1
        Else
            Me._value.selected_index = 0
        End If
    End Sub

    Public Sub select_randomly(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The upper bound is exclusive, so any position 0 to Count-1 can come out; an empty list
        ' yields 0, which the callback rejects.
        Dim index_to_select As Integer = Me.obj_random.Next(0, Me._value.Count)
        Me._value.selected_index = index_to_select
    End Sub

    Public Overloads Sub select_randomly_with_condition(ByVal e_param As String, ByVal e_value As String)

        Dim index_to_select As Integer

        ' Nothing is selected when no item has the wanted value, an empty list included.
        Dim l_found As Boolean = False
        For Each obj_data As cls_listview_data In Me._value
            If Convert.ToString(obj_data.get_info(e_param)) = e_value Then l_found = True
        Next
        If Not l_found Then Return

        ' Draws until a matching row comes up, which ends because the check above found at least
        ' one.
        Do
            index_to_select = Me.obj_random.Next(0, Me._value.Count)
        Loop While Convert.ToString(Me._value(index_to_select).get_info(e_param)) <> e_value

        Me._value.selected_index = index_to_select

    End Sub


    ''' <summary>
    ''' Expects "key=value". Only the first two parts are used, so "a=b=c" matches "b". The first
    ''' matching item wins, and it is selected by its position in the list, which a removal or a sort
    ''' may have moved away from its stored index.
    ''' </summary>
    Public Sub select_from_criteria(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(e_param) = False Then
            Dim info_split As String() = e_param.ToString().Split("="c)
            ' Text without "=" splits into one part and selects nothing.
            If info_split.Length > 1 Then
                Dim key_to_compare As String = info_split(0)
                Dim value_to_compare As String = info_split(1)

                For Each obj_data As cls_listview_data In Me.value
                    If obj_data.t_info.ContainsKey(key_to_compare) = True Then
                        If obj_data.t_info.Item(key_to_compare).ToString() = value_to_compare Then
                            Me.value.selected_index = CType(Me.value, IList).IndexOf(obj_data)
                            Return
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    Public Sub remove_item(ByVal e_param As Object, ByVal e_param2 As Object)
        ' e_param arrives as an object, e.g. the text "2", which removes the third row; unlike the
        ' Integer overload, this one notifies targets.
        If IsNumeric(e_param) = False Then
            Return
        End If

        Me.value.RemoveAt(CInt(e_param))
        Me.update_your_target()
    End Sub


    ''' <summary>
    ''' For clear, clear_with_dispose and remove_item, AddressOf picks the overload whose signature
    ''' fits the delegate that add expects.
    ''' </summary>
    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        e_methods.add(Me.name & ".clear", AddressOf clear, "Vider la liste", "Aucun")
        e_methods.add(Me.name & ".clear_with_dispose", AddressOf clear_with_dispose, "Vider la liste et dispose les objets", "Aucun")
        e_methods.add(Me.name & ".select_next", AddressOf select_next, "sélectionner le prochaine élément", "Aucun")
        e_methods.add(Me.name & ".select_previous", AddressOf select_previous, "sélectionner l'élement précédent", "Aucun")
        e_methods.add(Me.name & ".select_randomly", AddressOf select_randomly, "sélectionner un élément aléatoirement", "Aucun")
        e_methods.add(Me.name & ".select_from_criteria", AddressOf select_from_criteria, "sélectionner un élément selon un critere", "nom_cle=valeur")
        e_methods.add(Me.name & ".remove_item", AddressOf remove_item, "Supprimer un élément", "Position")
    End Sub

    Public Overrides Sub update_your_target()

        ' Each target receives the collection object itself under module.name, not a copy of its
        ' rows.
        For Each obj_target As i_bindable_target In Me.targets
            If IsNothing(obj_target) = False And IsNothing(Me.value) = False Then
                obj_target.update_my_information(Me.module_name & "." & Me.name, (Me._value))
            End If
        Next

        Me.count.value = Me._value.Count
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)

        Me.current_item = New cls_property_hashtable("current_item", Me.module_name & "." & Me.name)
        Me.first_item = New cls_property_hashtable("first_item", Me.module_name & "." & Me.name)

        Me.count = New cls_property_integer("count", Me.module_name & "." & Me.name)
        Me.position = New cls_property_integer("position", Me.module_name & "." & Me.name)

        e_properties.add(Me.current_item)
        e_properties.add(Me.first_item)
        e_properties.add(Me.count)
        e_properties.add(Me.position)

    End Sub


    Private Sub _value_evt_selected_index_change(ByVal e_index As Integer)

        ' Out-of-range indices, such as -1 from an empty list, leave current_item and position as
        ' they were; otherwise index 0 gives position 1.
        If e_index < 0 Or e_index >= Me.value.Count Then
            Return
        End If

        Me.current_item.value = Me.value(e_index).t_info
        Me.position.value = e_index + 1

    End Sub

End Class
End Namespace
