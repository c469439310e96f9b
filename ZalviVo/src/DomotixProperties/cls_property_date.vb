' Date property that notifies targets only when the assigned date differs from the current one. It
' sends the date as a long date string rather than as a Date, and raises no change event.
Namespace DomotixProperties
Public Class cls_property_date
    Inherits cls_property
    Private _value As Date
    Public Shadows Property value() As Date
        Get
            Return _value
        End Get
        Set(ByVal Value As Date)
            If Value <> _value Then
                _value = Value
                update_your_target()
            End If
        End Set
    End Property
    Sub New(ByVal e_name As String, ByVal e_module_name As String)
        MyBase.New(e_name, e_module_name)
    End Sub

    Public Overrides Sub update_your_target()
        Dim my_target As I_bindable_target
        For Each my_target In targets
            If Not IsNothing(my_target) And Not IsNothing(value) Then
                ' ToLongDateString follows the current culture, so targets receive
                ' locale-dependent text.
                my_target.update_my_information(module_name & "." & name, value.ToLongDateString)
            End If
        Next
    End Sub
End Class
End Namespace
