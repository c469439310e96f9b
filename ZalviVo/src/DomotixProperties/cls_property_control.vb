' Property wrapping a Windows Forms control. Each assignment pushes the control to all bound
' targets under module_name.name, with no change check and no change event.
Namespace DomotixProperties
Public Class cls_property_control
    Inherits cls_property
    Private _value As Windows.Forms.Control
    Public Shadows Property value() As Windows.Forms.Control
        Get
            Return _value
        End Get
        Set(ByVal Value As Windows.Forms.Control)
            _value = Value
            update_your_target()
        End Set
    End Property
    Public Overrides Sub update_your_target()
        Dim my_target As I_bindable_target
        For Each my_target In targets
            If Not IsNothing(my_target) And Not IsNothing(value) Then
                my_target.update_my_information(module_name & "." & name, _value)
            End If
        Next
    End Sub

    Sub New(ByVal e_name As String, ByVal e_module_name As String, ByRef e_ctrl As Windows.Forms.Control)
        MyBase.New(e_name, e_module_name)
        ' Assigned through the property, but no targets exist yet during construction, so nothing
        ' is sent until add_handler.
        value = e_ctrl
    End Sub

End Class
End Namespace
