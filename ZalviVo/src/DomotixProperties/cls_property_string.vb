' A string property that pushes its text to bound targets and raises a change event, only when the
' value actually changes.
Namespace DomotixProperties
Public Class cls_property_string
    Inherits cls_property
    Private _value As String
    Public Property value() As String
        Get
            Return _value
        End Get
        Set(ByVal e_value As String)
            ' VB string comparison treats Nothing and "" as equal, so setting "" on a fresh
            ' property notifies no one; targets are updated before the event fires.
            If e_value <> _value Then
                _value = e_value
                Me.update_your_target()

                ' Raise value_has_changed event.
                Me.raise_evt_value_has_changed()

            End If
        End Set
    End Property

    Public Sub New(ByVal e_name As String, ByVal e_module_name As String)
        MyBase.New(e_name, e_module_name)
    End Sub

    Public Overrides Sub update_your_target()

        For Each obj_target As i_bindable_target In Me.targets
            If IsNothing(obj_target) = False Then
                ' Nothing is sent as an empty string.
                If IsNothing(Me.value) = True Then
                    obj_target.update_my_information(Me.module_name & "." & Me.name, "")
                Else
                    obj_target.update_my_information(Me.module_name & "." & Me.name, Me.value.ToString)
                End If
            End If
        Next

    End Sub

End Class
End Namespace
