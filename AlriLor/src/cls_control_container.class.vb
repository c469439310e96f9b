Imports ZalviVo

Public Class cls_control_container

    Inherits cls_control
    Public WithEvents controls As col_control

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        controls = New col_control
    End Sub


    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)

    End Sub

    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        ' Children are drawn first, so whatever the base draw paints ends up on top of them.
        Me.controls.draw(e_g, e_area)
        MyBase.draw(e_g, e_area)
    End Sub

    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)

    End Sub

    Public Overrides Sub on_resize()
        ' Children are laid out from the container's own origin (0,0) and its current size, not
        ' from its position on screen.
        Me.controls.set_control_position_and_size(New Rectangle(0, 0, Me.size.Width, Me.size.Height))
    End Sub

    ''' <summary>
    ''' A change in any child marks the whole container for redraw.
    ''' </summary>
    Private Sub controls_evt_has_changes() Handles controls.evt_has_changes
        has_changes = True
    End Sub

    Public Overrides Sub Dispose()
        Me.controls.Dispose()
    End Sub

    Public Overrides Sub reset()
        Me.controls.reset()
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)
        For Each ctrl As cls_control In Me.controls

            ' e_value must hold a Hashtable keyed by source name, because it is cast to one for
            ' each child. Each child only gets the names it declares as sources, and names missing
            ' from the table are skipped.
            Dim h_source_values As Collections.Hashtable = e_value

            If ctrl.h_sources.Count > 0 Then
                For i As Integer = 0 To ctrl.h_sources.Count - 1
                    If h_source_values.ContainsKey(ctrl.h_sources(i).name) Then

                        ' The stored source value is only updated when the collection can also be
                        ' looked up by that name. The child is notified either way.
                        If ctrl.h_sources.Contains(ctrl.h_sources(i).name) Then
                            ctrl.h_sources(ctrl.h_sources(i).name).value = h_source_values(ctrl.h_sources(i).name)
                        End If
                        ctrl.update_my_information(ctrl.h_sources(i).name, h_source_values(ctrl.h_sources(i).name))
                    End If
                Next
            End If

        Next
    End Sub


    Public Overrides Sub on_deplacement()

    End Sub

    Public Overrides Function get_xml_name() As String
        Return "container"
    End Function


    Public Overrides Sub do_ok()

    End Sub
End Class
