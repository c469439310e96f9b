Imports ZalviVo.DomotixProperties

''' <summary>
''' The pyramid's drawing: items_count items in one column around the selected one, which is
''' drawn at full item size in the middle; each step away makes an item smaller. When the
''' selection moves, every item slides from its old place to its new one.
''' </summary>
Partial Public Class cls_control_listview_layout_pyramid

    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle, ByVal e_selected_index As Int16, ByRef e_data As col_listview_data, ByVal e_show_selection As Boolean)
        listview_area = e_area
        nb_increasing_items = CShort(get_displayable_item_count(item_size) \ 2)
        If Not is_playing_transition AndAlso e_selected_index <> last_selected_index Then
            If cls_parameter.enable_animations.value Then
                transition_direction = If(e_selected_index > last_selected_index, enum_transition_direction.right, enum_transition_direction.left)
                sav_selected_index = e_selected_index
                transition_purcent = 0
                is_playing_transition = True
            Else
                last_selected_index = e_selected_index
            End If
        End If
        first_displayed_index = Math.Max(0, e_selected_index - nb_increasing_items)
        t_item_area.Clear()
        t_ctrl = New ArrayList
        For l_index As Integer = first_displayed_index To Math.Min(e_data.Count - 1, e_selected_index + nb_increasing_items)
            Dim l_item As New ctrl
            l_item.data_index = l_index
            l_item.area = get_slot(l_index - e_selected_index, e_area)
            If is_playing_transition Then l_item.area = compute_position_for_transition(get_slot(l_index - last_selected_index, e_area), l_item.area, transition_purcent)
            If l_index = e_selected_index And e_show_selection Then
                l_item.container = controls_selected
            Else
                l_item.container = controls_normal
            End If
            l_item.container.update_my_information("", e_data.Item(l_index).t_info)
            l_item.container.controls.set_control_position_and_size(l_item.area)
            l_item.container.draw(e_g, l_item.area)
            t_item_area.Add(l_item.area)
            t_ctrl.Add(l_item)
        Next
    End Sub

    ''' <summary>
    ''' Place of the item e_offset steps from the selected one: one item height apart, centred on
    ''' the area, shrinking by a share of the size per step; offsets beyond the pyramid keep the
    ''' last place, so items slide in from its ends.
    ''' </summary>
    Private Function get_slot(ByVal e_offset As Integer, ByVal e_area As Rectangle) As Rectangle
        e_offset = Math.Max(-nb_increasing_items, Math.Min(nb_increasing_items, e_offset))
        Dim l_scale As Double = 1 - Math.Abs(e_offset) / (nb_increasing_items + 1) / 2
        Dim l_width As Integer = CInt(item_size.Width * l_scale)
        Dim l_height As Integer = CInt(item_size.Height * l_scale)
        Dim l_center_y As Integer = e_area.Y + e_area.Height \ 2 + e_offset * item_size.Height
        Return New Rectangle(e_area.X + (e_area.Width - l_width) \ 2, l_center_y - l_height \ 2, l_width, l_height)
    End Function
End Class
