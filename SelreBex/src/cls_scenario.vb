''' <summary>
''' Models a scenario as a numbered, named set of actions, each of which links a component num to a
''' level. col_scenario_action and col_scenario keep their entries in insertion order and find them
''' by linear scan, returning the first match or Nothing. cls_scenario presents itself to list views
''' with the same keys a component row uses, so scenarios can be listed alongside components.
''' </summary>
Public Class cls_scenario_action
    Public sca_num As Long
    Public sca_comp_num As Long
    Public sca_sc_num As Long
    Public sca_level As Long


End Class

Public Class col_scenario_action
    Inherits CollectionBase
    Default Public Property item(ByVal e_index As Integer) As cls_scenario_action
        Get
            Return CType(InnerList(e_index), cls_scenario_action)
        End Get

        Set(ByVal Value As cls_scenario_action)
            InnerList(e_index) = Value
        End Set

    End Property

    Public Sub add(ByVal e_value As cls_scenario_action)
        InnerList.Add(e_value)
    End Sub


    Public Function get_as_arraylist() As ArrayList
        Return InnerList
    End Function

    ''' <summary>
    ''' Finds the action for a component; if a scenario holds several actions for the same
    ''' component, only the first one is returned.
    ''' </summary>
    Public Function get_item_by_component(ByVal e_component_num As Long) As cls_scenario_action
        Dim l_item As cls_scenario_action
        For Each l_item In InnerList
            If l_item.sca_comp_num = e_component_num Then Return l_item
        Next
    End Function

    Public Sub remove_by_num(ByVal e_sca_num As Long)
        Dim l_item As cls_scenario_action
        Dim i As Integer
        ' Removes only the first action with the given sca_num and returns at once, so the loop
        ' never continues over a list that has shrunk; an unknown num leaves the list unchanged.
        For i = 0 To InnerList.Count - 1
            l_item = InnerList(i)
            If l_item.sca_num = e_sca_num Then
                InnerList.Remove(l_item)
                Return
            End If
        Next

    End Sub
End Class
Public Class cls_scenario
    Implements ZalviVo.DomotixProperties.i_listview_data
    Public num As Long
    Public name As String
    Public actions As col_scenario_action

    'list of all component who compose the scenario

    Public Overrides Function ToString() As String
        Return name
    End Function

    'mantain compatibility with cls_component
    Public Function get_listview_data() As Hashtable Implements ZalviVo.DomotixProperties.i_listview_data.get_listview_data
        Dim res As New Hashtable()

        ' The num is prefixed, so scenario 4 appears as the text scenario_4 rather than as a bare
        ' number.
        res.Add("list_item_num", "scenario_" & num)
        res.Add("list_item_name", name)
        ' Fixed placeholder values fill the room, dimming, on and state keys, so the row carries
        ' the same keys as a component row.
        res.Add("list_item_room_id", "-1")
        res.Add("list_item_type", "scenario")
        res.Add("list_item_dim_enable", "0")
        res.Add("list_item_is_on", "0")
        res.Add("list_item_state", "")
        res.Add("list_item_nature", cls_component_base.enum_component_nature.scenario.ToString)

        'for the list view on the left panel
        res.Add("list_item_room_name", "Scenario")
        Return res
    End Function
End Class

Public Class col_scenario
    Inherits CollectionBase
    Default Public Property item(ByVal e_index As Integer) As cls_scenario
        Get
            Return CType(InnerList(e_index), cls_scenario)
        End Get

        Set(ByVal Value As cls_scenario)
            InnerList(e_index) = Value
        End Set

    End Property

    Public Sub add(ByVal e_value As cls_scenario)
        InnerList.Add(e_value)
    End Sub

    Public Function get_item_by_num(ByVal e_num As Long) As cls_scenario
        Dim l_item As cls_scenario
        For Each l_item In InnerList
            If l_item.num = e_num Then Return l_item
        Next
    End Function

    Public Function get_item_by_name(ByVal e_name As String) As cls_scenario
        Dim l_item As cls_scenario
        For Each l_item In InnerList
            If l_item.name = e_name Then Return l_item
        Next
    End Function

    Public Function get_as_arraylist() As ArrayList
        Return InnerList
    End Function

End Class
