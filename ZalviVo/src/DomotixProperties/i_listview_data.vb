' Implemented by types that supply their list view data as a Hashtable.
Namespace DomotixProperties
    Public Interface i_listview_data
        Function get_listview_data() As Hashtable
    End Interface
End Namespace
