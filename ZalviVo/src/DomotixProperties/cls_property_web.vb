' A property holding a web link, a URL and a title, that pushes the link object to bound targets
' whenever it is assigned.
Namespace DomotixProperties
Public Class cls_property_web
    Inherits cls_property

    Sub New(ByVal e_name As String, ByVal e_module_name As String)
        MyBase.New(e_name, e_module_name)
    End Sub

    Public Overrides Sub update_your_target()

        For Each obj_target As i_bindable_target In Me.targets
            ' A Nothing value notifies no target at all.
            If IsNothing(obj_target) = False And IsNothing(Me.value) = False Then
                obj_target.update_my_information(Me.module_name & "." & Me.name, (Me._value))
            End If
        Next

    End Sub

    Private _value As cls_web_data
    Public Property value() As cls_web_data
        Get
            Return Me._value
        End Get
        Set(ByVal Value As cls_web_data)
            ' Every assignment notifies, even when the same object is assigned again.
            Me._value = Value
            Me.update_your_target()

        End Set
    End Property
End Class

''' <summary>
''' Plain pair of URL and title, passed to targets as is.
''' </summary>
Public Class cls_web_data
    Public url As String
    Public title As String

    Public Sub New(ByVal e_url As String, ByVal e_title As String)
        Me.url = e_url
        Me.title = e_title
    End Sub

End Class
End Namespace
