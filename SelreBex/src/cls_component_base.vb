''' <summary>
''' Base of every home-automation component (X10 module, web or exe action): its number, name and
''' room, the row it shows in the component list, and the commands each kind overrides.
''' </summary>
Public MustInherit Class cls_component_base
    Implements ZalviVo.DomotixProperties.i_listview_data

    Public Enum enum_component_nature
        appliance
        light
        store
        action
        scenario
        light_room
        dark_room
    End Enum

    Public num As Long
    Public name As String
    Public room As cls_room

    ''' <summary>
    ''' Shared by every component; the domotique module sets it before the data is loaded.
    ''' </summary>
    Public Shared obj_component_manager As cls_component_manager

    ''' <summary>
    ''' What a component sees happen, such as X10 traffic "x10 a3 100".
    ''' </summary>
    Public Shared Event evt_event(ByVal e_event As String)

    Public Sub New(ByVal e_num As Long, ByVal e_name As String, ByVal e_room As cls_room)
        num = e_num
        name = e_name
        room = e_room
    End Sub

    Public Shared Sub raise_evt_event(ByVal e_event As String)
        RaiseEvent evt_event(e_event)
    End Sub

    ''' <summary>
    ''' The type names each component class gives in get_type, as offered when adding one.
    ''' </summary>
    Public Shared Function get_component_type_list() As ArrayList
        Return New ArrayList(New String() {"X10 AM12", "X10 AW12", "X10 LM12", "X10 LM15", "X10 LW12", "X10 SW10", "X10 SWM1P", "EXE ACTION", "WEB ACTION", "WEB LAMP", "WEB STORE"})
    End Function

    Public Overridable Sub do_on()
    End Sub

    Public Overridable Sub do_off()
    End Sub

    Public Overridable Sub do_ok()
    End Sub

    Public Overridable Sub do_plus()
    End Sub

    Public Overridable Sub do_minus()
    End Sub

    Public Overridable Sub do_level(ByVal e_level As Long)
    End Sub

    Public MustOverride Function get_nature() As enum_component_nature
    Public MustOverride Function dimmer_management() As Boolean
    Public MustOverride Function get_type() As String
    ''' <summary>
    ''' The level, 0 (off) to 100.
    ''' </summary>
    Public MustOverride Function get_state() As Integer
    ''' <summary>
    ''' Asks the user for the component's settings; True when one was changed.
    ''' </summary>
    Public MustOverride Function configure_component() As Boolean

    Public Overrides Function ToString() As String
        Return name
    End Function

    ''' <summary>
    ''' The same keys as the scenario rows and the room rows of the component list.
    ''' </summary>
    Public Function get_listview_data() As Hashtable Implements ZalviVo.DomotixProperties.i_listview_data.get_listview_data
        Dim res As New Hashtable()
        Dim l_state As Integer = get_state()

        res.Add("list_item_num", num)
        res.Add("list_item_name", name)
        res.Add("list_item_room_id", room.num)
        res.Add("list_item_type", get_type())
        res.Add("list_item_dim_enable", IIf(dimmer_management(), "1", "0"))
        res.Add("list_item_state", l_state)
        res.Add("list_item_is_on", IIf(l_state > 0, "1", "0"))
        res.Add("list_item_nature", get_nature.ToString)
        res.Add("list_item_room_name", room.name)
        Return res
    End Function
End Class

Public Class col_component
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_component_base
        Get
            Return CType(InnerList(e_index), cls_component_base)
        End Get
        Set(ByVal Value As cls_component_base)
            InnerList(e_index) = Value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_component_base)
        InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Returns the component with this number, or Nothing.
    ''' </summary>
    Public Function get_item_by_num(ByVal e_num As Long) As cls_component_base
        Dim l_item As cls_component_base
        For Each l_item In InnerList
            If l_item.num = e_num Then Return l_item
        Next
        Return Nothing
    End Function
End Class
