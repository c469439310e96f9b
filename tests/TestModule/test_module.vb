''' <summary>
''' Test plug-in: a module the tests find with cls_binder.discover_modules, as the program finds
''' its plug-ins.
''' </summary>
Public Class test_module
    Inherits cls_module

    Public counter As cls_property_integer
    Public last_event As cls_event

    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        MyBase.New("test_module", e_module_directory, e_pref_directory)
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
        counter = New cls_property_integer("counter", module_name)
        e_properties.add(counter)
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
        e_methods.add("add", AddressOf add, "Ajoute au compteur", "Nombre")
    End Sub

    Public Overrides Sub declare_events(ByRef e_events As col_event)
        e_events.add(module_name, "changed", "Compteur changé")
    End Sub

    Public Sub add(ByVal e_param As Object, ByVal e_param2 As Object)
        counter.value += CInt(e_param)
        raise_event("changed", counter.value)
    End Sub

    Public Overrides Sub on_event_raised(ByVal e_event As cls_event, ByVal e_param As Object)
        last_event = e_event
    End Sub
End Class
