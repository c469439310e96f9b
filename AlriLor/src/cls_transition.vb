Imports ZalviVo

''' <summary>
''' Animates one control between two geometries. Each step rewrites its position and size formulas,
''' spread over duration milliseconds.
''' </summary>
Public Class cls_transition
    Public screen As cls_screen
    Public name As String
    Public control_name As String
    Public control As cls_control

    ''' <summary>
    ''' These are formula strings, not numbers. Unset ones stay Nothing, which VB compares equal to
    ''' "", so start fills them from the control.
    ''' </summary>
    Public formule_start_x As String
    Public formule_start_y As String
    Public formule_start_width As String
    Public formule_start_height As String
    Public formule_start_zorder As String

    Public formule_end_x As String
    Public formule_end_y As String
    Public formule_end_width As String
    Public formule_end_height As String
    Public formule_end_zorder As String

    Public duration As Integer
    Public enabled As Boolean = False
    Public time_start As Long = -1
    Public time_stop As Long = -1

    Private reverse As Boolean = False

    Public Sub New(ByRef e_screen As cls_screen)
        screen = e_screen
    End Sub

    ''' <summary>
    ''' The name attribute is required, and duration defaults to 1000 ms when absent. top maps to y
    ''' and left maps to x.
    ''' </summary>
    Public Sub load_from_node(ByVal e_node As Xml.XmlNode, ByVal e_control_name As String)
        name = e_node.Attributes("name").Value
        control_name = e_control_name
        If Not IsNothing(e_node.Attributes("duration")) Then
            duration = e_node.Attributes("duration").Value
        Else
            duration = 1000
        End If
        If Not IsNothing(e_node.Attributes("start_top")) Then
            formule_start_y = e_node.Attributes("start_top").Value
        End If
        If Not IsNothing(e_node.Attributes("start_left")) Then
            formule_start_x = e_node.Attributes("start_left").Value
        End If
        If Not IsNothing(e_node.Attributes("start_width")) Then
            formule_start_width = e_node.Attributes("start_width").Value
        End If
        If Not IsNothing(e_node.Attributes("start_height")) Then
            formule_start_height = e_node.Attributes("start_height").Value
        End If
        If Not IsNothing(e_node.Attributes("start_zorder")) Then
            formule_start_zorder = e_node.Attributes("start_zorder").Value
        End If

        If Not IsNothing(e_node.Attributes("end_top")) Then
            formule_end_y = e_node.Attributes("end_top").Value
        End If
        If Not IsNothing(e_node.Attributes("end_left")) Then
            formule_end_x = e_node.Attributes("end_left").Value
        End If
        If Not IsNothing(e_node.Attributes("end_width")) Then
            formule_end_width = e_node.Attributes("end_width").Value
        End If
        If Not IsNothing(e_node.Attributes("end_height")) Then
            formule_end_height = e_node.Attributes("end_height").Value
        End If
        If Not IsNothing(e_node.Attributes("end_zorder")) Then
            formule_end_zorder = e_node.Attributes("end_zorder").Value
        End If
    End Sub

    Public Sub next_step()
        ' Elapsed share of duration. For example, 250 ms into a 1000 ms transition gives 25. It is
        ' clamped to 100 so the last frame lands on the end values. A zero duration stepped in the
        ' tick it started in gives NaN (0 / 0), which is taken as 100 too.
        Dim l_purcent = (Environment.TickCount - time_start) / duration * 100
        If l_purcent > 100 Or Double.IsNaN(l_purcent) Then
            l_purcent = 100
        End If
        If IsNothing(control) = False Then
            If reverse = False Then
                ' Builds start+((end) - (start)) * p / 100 as text. With start 10, end 110 and p
                ' 25 it evaluates to 35. The parentheses keep compound formulas intact.
                control.formule_left = formule_start_x & "+((" & formule_end_x & ") - (" & formule_start_x & ")) * " & CInt(l_purcent) & " / 100"
                control.formule_top = formule_start_y & "+((" & formule_end_y & ") - (" & formule_start_y & ")) * " & CInt(l_purcent) & " / 100"
                control.formule_height = formule_start_height & "+((" & formule_end_height & ") - (" & formule_start_height & ")) * " & CInt(l_purcent) & " / 100"
                control.formule_width = formule_start_width & "+((" & formule_end_width & ") - (" & formule_start_width & ")) * " & CInt(l_purcent) & " / 100"
            Else
                control.formule_left = formule_end_x & "+((" & formule_start_x & ") - (" & formule_end_x & ")) * " & CInt(l_purcent) & " / 100"
                control.formule_top = formule_end_y & "+((" & formule_start_y & ") - (" & formule_end_y & ")) * " & CInt(l_purcent) & " / 100"
                control.formule_height = formule_end_height & "+((" & formule_start_height & ") - (" & formule_end_height & ")) * " & CInt(l_purcent) & " / 100"
                control.formule_width = formule_end_width & "+((" & formule_start_width & ") - (" & formule_end_width & ")) * " & CInt(l_purcent) & " / 100"
            End If
            control.has_changes = True
        End If
        ' Disabled only after the 100% frame is written, so the final geometry is always applied.
        If l_purcent >= 100 Then
            enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Looks the control up by name on every start. If it is missing, this logs and returns without
    ''' touching the timing or enabled.
    ''' </summary>
    Public Sub start(Optional ByVal e_reverse As Boolean = False)
        control = screen.controls.get_control_by_name(control_name)
        If IsNothing(control) Then
            cls_log.log(cls_log.enum_log_criticity.error, "Impossible de trouver le control " & control_name & " pour la transition")
            Return
        End If
        reverse = e_reverse

        ' Resolved values are stored back in the fields, so later starts reuse them instead of
        ' re-reading the control.
        If formule_start_x = "" Then
            formule_start_x = control.formule_left
        End If
        If formule_start_y = "" Then
            formule_start_y = control.formule_top
        End If
        If formule_start_width = "" Then
            formule_start_width = control.formule_width
        End If
        If formule_start_height = "" Then
            formule_start_height = control.formule_height
        End If

        If formule_end_x = "" Then
            formule_end_x = control.formule_left
        ElseIf formule_end_x.StartsWith("+") Or formule_end_x.StartsWith("-") Then
            formule_end_x = control.formule_left + " " + formule_end_x
        End If
        If formule_end_y = "" Then
            formule_end_y = control.formule_top
        ElseIf formule_end_y.StartsWith("+") Or formule_end_y.StartsWith("-") Then
            formule_end_y = control.formule_top + " " + formule_end_y
        End If
        If formule_end_width = "" Then
            formule_end_width = control.formule_width
        ElseIf formule_end_width.StartsWith("+") Or formule_end_width.StartsWith("-") Then
            formule_end_width = control.formule_width + " " + formule_end_width
        End If
        If formule_end_height = "" Then
            formule_end_height = control.formule_height
        ElseIf formule_end_height.StartsWith("+") Or formule_end_height.StartsWith("-") Then
            formule_end_height = control.formule_height + " " + formule_end_height
        End If

        time_start = Environment.TickCount
        time_stop = Environment.TickCount + duration
        enabled = True
    End Sub
End Class
