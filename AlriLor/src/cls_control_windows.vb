''' <summary>
''' Base for controls that host a real Windows Forms control. Size, position and visibility are
''' copied onto that control because it is not painted by draw.
''' </summary>
Public MustInherit Class cls_control_windows
    Inherits cls_control
    Public MustOverride Function get_control() As System.Windows.Forms.Control

    Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        Me.interact_on_clic = False
        Me.interact_on_mouse_move = False
        Me.can_focus = False
        Me.type = cls_control.enum_control_type.windows
        Me.transform_boolean_src_to_text = True
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)
    End Sub

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)

    End Sub

    Public Overrides Sub Dispose()

    End Sub

    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)

    End Sub

    Public Overrides Sub on_resize()
        ' get_control may return Nothing, for example before a control has been bound.
        If Not IsNothing(me.get_control) Then
            me.get_control.Size = Me.size
        End If
    End Sub
    Public Overrides Sub on_deplacement()
        If Not IsNothing(me.get_control) Then
            me.get_control.Location = Me.position
        End If
    End Sub

    Protected Overrides Sub handler_condition_changes(ByVal e_value As Boolean)
        MyBase.handler_condition_changes(e_value)
        Dim l_ctrl As Windows.Forms.Control = get_control()
        If Not IsNothing(l_ctrl) Then
            ' Hides the hosted control whenever the display conditions fail.
            l_ctrl.Visible = e_value
        End If
    End Sub
End Class
