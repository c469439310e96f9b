''' <summary>
''' Wraps an event record and its optional scenario, and supplies it to list views as a hashtable of
''' list_item_ keys; col_events holds events in insertion order and finds one by num with a linear
''' scan.
''' </summary>
Public Class cls_event
    Implements ZalviVo.DomotixProperties.i_listview_data

    Public num As Long
    Public code, name As String

    Public scenario As cls_scenario

    Public Function get_listview_data() As System.Collections.Hashtable Implements ZalviVo.DomotixProperties.i_listview_data.get_listview_data
        Dim res As New Hashtable()
        res.Add("list_item_num", num)
        res.Add("list_item_code", code)
        res.Add("list_item_name", name)
        ' Without a scenario, the scenario name is an empty string and the list_item_scenario_num
        ' key is left out entirely.
        If Not IsNothing(scenario) Then
            res.Add("list_item_scenario_name", scenario.name)
            res.Add("list_item_scenario_num", scenario.num)
        Else
            res.Add("list_item_scenario_name", "")
        End If
        Return res
    End Function
End Class

Public Class col_events
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_event
        Get
            Return CType(InnerList(e_index), cls_event)
        End Get

        Set(ByVal Value As cls_event)
            InnerList(e_index) = Value
        End Set

    End Property

    Public Sub add(ByVal e_value As cls_event)
        InnerList.Add(e_value)
    End Sub


    Public Function get_item_by_num(ByVal e_num As Long) As cls_event
        Dim l_item As cls_event
        For Each l_item In InnerList
            ' The first match wins when nums repeat; if nothing matches, the loop ends and the
            ' function returns Nothing.
            If l_item.num = e_num Then Return l_item
        Next
    End Function

End Class
