Option Strict On
Imports System.Drawing.Bitmap
Imports DomotixTools
''' <summary>
''' One screen built from an XML skin file. It owns its controls, commands and screen events. While
''' active, it polls a background timer that raises the "timer" and "on_idle_time" events on the UI
''' thread.
''' </summary>
Public Class cls_screen
    Implements IDisposable

#Region "Owned Instance Variables"
    Public events As New col_screen_event
    Public WithEvents controls As col_control

    Public screen_type As cls_enumeration.enum_screen_type
    Public name As String
    Public public_name As String
    Public xml_path As String
    Public is_load As Boolean = False
    Public is_corrupted As Boolean = False


    Private _is_active As Boolean = False
    Public commands As New col_command
    Public size As New Size
    Public position As New Point
    ''' <summary>
    ''' Layout formulas are evaluated by cls_calc against the parent area in on_resize. These
    ''' defaults apply when the root node has no top, left, width or height attribute.
    ''' </summary>
    Public formule_top As String = "0"
    Public formule_left As String = "0"
    Public formule_height As String = "myheight"
    Public formule_width As String = "mywidth"
    Public show_loading As Boolean = True
    Public opacity As Integer = 100
    Public hide_from_history As Boolean = False

    Private Delegate Sub dlg_add_control(ByVal e_value As System.Windows.Forms.Control)
    Private handler As dlg_add_control
    Private param() As Object = New Object(0) {}

    Private tim As System.Threading.Timer
    Private timerDelegate As System.Threading.TimerCallback = AddressOf tim_Tick
    Private tick_lock As New Object


    Private event_timer As cls_screen_event
    Private event_idle_time As cls_screen_event
    ''' <summary>
    ''' Both hold Environment.TickCount values in milliseconds. They are compared in tenths of a
    ''' second in tim_Tick.
    ''' </summary>
    Private last_time_for_timer As Long
    Private last_time_for_idle_time As Long


    Private Delegate Sub dlg_execute_screen_event(ByVal e_event_name As String, ByRef e_screen As cls_screen)
    Private handler_execute_screen_event As dlg_execute_screen_event
#End Region

#Region "Owned Properties"
    Public Property is_active() As Boolean
        Get
            Return _is_active
        End Get
        Set(ByVal value As Boolean)
            ' Only a change to active re-reads the timer and idle events and restarts polling. Any
            ' earlier timer is disposed first, so two polls never overlap.
            If _is_active <> value Then
                If value Then
                    event_timer = events.get_item_by_name("timer")
                    event_idle_time = events.get_item_by_name("on_idle_time")
                    last_time_for_idle_time = Environment.TickCount
                    last_time_for_timer = Environment.TickCount

                    If Not IsNothing(tim) Then
                        tim.Dispose()
                        tim = Nothing
                    End If

                    ' The callback runs on a thread-pool thread: at once (due time 0), then every
                    ' 100 ms.
                    tim = New System.Threading.Timer(timerDelegate, Nothing, 0, 100)


                    last_time_for_timer = Environment.TickCount
                End If

            End If
            ' Deactivating always drops the timer, even when the screen was already inactive.
            If (Not value) Then
                If Not IsNothing(tim) Then
                    tim.Dispose()
                    tim = Nothing
                End If

            End If
            _is_active = value
            If _is_active Then
                ' This runs on every assignment of True. A selection is kept only if its control's
                ' conditions still hold; otherwise the first control is selected.
                If IsNothing(controls.active_control) OrElse Not controls.active_control.conditions.condition_is_satisfied Then
                    controls.select_first_control()
                End If
            End If
        End Set
    End Property
#End Region

#Region "Owned Method"
    Public Sub New(ByVal e_xml_path As String)
        xml_path = e_xml_path

        controls = New col_control
    End Sub
    ''' <summary>
    ''' Redraws only what changed. The clip is the invalidated rectangle plus the area of every
    ''' control already flagged or overlapping that rectangle. A second pass flags every control
    ''' overlapping one of those areas, so neighbours are repainted. Controls flagged in that pass
    ''' do not add their own areas in turn.
    ''' </summary>
    Public Sub draw(ByRef e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle, ByVal e_invalidate_rect As Rectangle)
        Dim ctrl As cls_control
        ' Alert screens keep the caller's origin; other screens draw at their computed position.
        ' e_area is passed by value, so only this call sees the change.
        If screen_type <> cls_enumeration.enum_screen_type.alert Then
            e_area.X = position.X
            e_area.Y = position.Y
        End If
        Dim x As Integer
        Dim clip_region As New Region
        clip_region.MakeEmpty()
        If Not IsNothing(e_invalidate_rect) Then
            clip_region.Union(e_invalidate_rect)
        End If
        Dim changed_areas As New ArrayList
        For Each ctrl In controls
            If ctrl.has_changes Then
                changed_areas.Add(ctrl.get_control_area)
                ' The area just added is the last entry of changed_areas.
                clip_region.Union(CType(changed_areas(changed_areas.Count - 1), Rectangle))
            Else
                If (e_invalidate_rect.IntersectsWith(ctrl.get_control_area)) Then
                    ctrl.has_changes = True
                    changed_areas.Add(ctrl.get_control_area)
                    clip_region.Union(CType(changed_areas(changed_areas.Count - 1), Rectangle))

                End If
            End If
        Next
        ' The clip must be set before drawing so pixels outside the changed areas are left
        ' untouched.
        e_g.Clip = clip_region
        For Each ctrl In controls
            For x = 0 To changed_areas.Count - 1
                If ctrl.get_control_area.IntersectsWith(CType(changed_areas(x), Rectangle)) Then
                    ctrl.has_changes = True
                End If
            Next
        Next
        controls.draw(e_g, e_area)
    End Sub
    Public Sub click(ByVal e_position As Point)
        controls.click(e_position)
    End Sub
    Public Sub do_option(ByVal e_position As Point)
        controls.do_option(e_position)
    End Sub
    Public Sub mouse_move(ByVal e_position As Point)
        ' Moves are ignored while the cursor is hidden.
        If cls_mouse.cursor_is_visible Then
            controls.mouse_move(e_position)
        End If
    End Sub
    Public Sub mouse_scroll(ByVal e_position As Point, ByVal e_delta As Short)
        controls.mouse_scroll(e_position, e_delta)
    End Sub
    ''' <summary>
    ''' Every formula receives the parent height first, then the width, the same argument order used
    ''' in add_special_controls.
    ''' </summary>
    Public Sub on_resize(ByVal e_area As Rectangle)
        size.Width = cls_calc.compute(formule_width, e_area.Height, e_area.Width)
        size.Height = cls_calc.compute(formule_height, e_area.Height, e_area.Width)
        position.X = cls_calc.compute(formule_left, e_area.Height, e_area.Width)
        position.Y = cls_calc.compute(formule_top, e_area.Height, e_area.Width)
        ' Same origin rule as in draw: alerts keep the area's origin and only take the computed
        ' size.
        If screen_type <> cls_enumeration.enum_screen_type.alert Then
            e_area.X = position.X
            e_area.Y = position.Y
        End If
        e_area.Width = size.Width
        e_area.Height = size.Height
        controls.set_control_position_and_size(e_area)
    End Sub
    Public Sub select_next_control()
        controls.select_next_control()
    End Sub
    Public Sub select_previous_control()
        controls.select_previous_control()
    End Sub
    Public Sub select_first_control()
        controls.select_first_control()
    End Sub
    ''' <summary>
    ''' Places native controls on the form. Their formulas use the screen size, not the form area,
    ''' and the result is offset by the screen position. For example, a screen at (100, 50) with
    ''' formule_left giving 20 puts the control at X = 120. Visibility follows the conditions at the
    ''' moment of adding.
    ''' </summary>
    Public Sub add_special_controls(ByRef e_form As System.Windows.Forms.Form)
        Dim ctrl As cls_control

        For Each ctrl In controls
            If TypeOf ctrl Is cls_control_windows Then

                Dim ctrl_win As Control
                ctrl_win = (CType(ctrl, cls_control_windows)).get_control()
                If Not IsNothing(ctrl_win) Then
                    Dim clientsize As New Size
                    Dim new_x As Integer = position.X + cls_calc.compute(ctrl.formule_left, size.Height, size.Width)
                    Dim new_y As Integer = position.Y + cls_calc.compute(ctrl.formule_top, size.Height, size.Width)
                    ctrl_win.Location = New Point(new_x, new_y)
                    clientsize.Height = cls_calc.compute(ctrl.formule_height, size.Height, size.Width)
                    clientsize.Width = cls_calc.compute(ctrl.formule_width, size.Height, size.Width)
                    ctrl_win.Size = clientsize
                    ctrl_win.Visible = ctrl.conditions.condition_is_satisfied
                    e_form.Controls.Add(ctrl_win)
                    ctrl_win.BringToFront()
                    ' Messages are pumped after each control is added, so other form handlers can
                    ' run before the loop finishes.
                    Application.DoEvents()
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Order matters: controls are cleared, the file and its includes are loaded, bindings are
    ''' made, then the lowest-index control becomes active. Commands and events are not cleared
    ''' here, so a reload merges into them.
    ''' </summary>
    Public Sub recreate_from_xml()
        controls.Clear()
        cls_xml_to_screen.create_screen_from_xml(xml_path, Me)
        controls.bind_controls()
        controls.bind_controls_to_screen_source()
        controls.active_control = controls.get_control_by_index(controls.smaller_index)
    End Sub
    ''' <summary>
    ''' A name with no matching command does nothing.
    ''' </summary>
    Public Sub execute_command(ByVal e_command As String)
        Dim t_cmd As cls_command
        t_cmd = commands.get_item_by_name(e_command)
        If Not IsNothing(t_cmd) Then
            cls_navigator.execute_functions(t_cmd.functions, Nothing)
        End If
    End Sub
    Public Sub select_upper_control()
        controls.select_upper_control()
    End Sub
    Public Sub select_down_control()
        controls.select_down_control()
    End Sub
    Public Sub select_left_control()
        controls.select_left_control()
    End Sub
    Public Sub select_right_control()
        controls.select_right_control()
    End Sub

    Public Sub auto_navigate_left()
        controls.auto_navigate_left()
    End Sub
    Public Sub auto_navigate_right()
        controls.auto_navigate_right()
    End Sub
    Public Sub auto_navigate_up()
        controls.auto_navigate_up()
    End Sub
    Public Sub auto_navigate_down()
        controls.auto_navigate_down()
    End Sub
    Public Sub select_control_by_index(ByVal e_index As Integer)
        controls.select_control_by_index(e_index)
    End Sub
    Public Sub select_control_by_name(ByVal e_name As String)
        controls.select_control_by_name(e_name)
    End Sub
    ''' <summary>
    ''' Runs off the UI thread; Invoke marshals each event to the main form and blocks until it
    ''' returns. on_idle_time needs a function to have run at least once (last_function_time &gt;
    ''' 0). More than param tenths must also have passed both since that function and since the last
    ''' idle event. For example, param "50" means more than 5000 ms. A poll that comes while an
    ''' earlier one still waits for the UI thread returns at once, so a slow handler is not queued
    ''' again.
    ''' </summary>
    Private Sub tim_Tick(ByVal [state] As Object)
        If Not System.Threading.Monitor.TryEnter(tick_lock) Then Exit Sub
        Try
            If Not IsNothing(event_idle_time) AndAlso CLng(cls_navigator.last_function_time.value) > 0 AndAlso ((Environment.TickCount - CLng(cls_navigator.last_function_time.value)) / 100) > CInt(event_idle_time.param) AndAlso ((Environment.TickCount - last_time_for_idle_time) / 100) > CInt(event_idle_time.param) Then
                handler_execute_screen_event = New dlg_execute_screen_event(AddressOf cls_navigator.execute_screen_event)
                Dim t_params(1) As Object
                t_params(0) = "on_idle_time"
                t_params(1) = Me
                cls_navigator.main_form.Invoke(handler_execute_screen_event, t_params)
                ' The reset comes after Invoke returns, so the next interval starts once the
                ' handler has finished.
                last_time_for_idle_time = Environment.TickCount

            End If

            ' Unlike idle, the timer fires at or above param tenths. Because the poll runs every
            ' 100 ms, a param of 10 fires every 1000 to 1100 ms.
            If Not IsNothing(event_timer) AndAlso (Environment.TickCount - last_time_for_timer) / 100 >= CInt(event_timer.param) Then
                handler_execute_screen_event = New dlg_execute_screen_event(AddressOf cls_navigator.execute_screen_event)
                Dim t_params(1) As Object
                t_params(0) = "timer"
                t_params(1) = Me

                cls_navigator.main_form.Invoke(handler_execute_screen_event, t_params)
                last_time_for_timer = Environment.TickCount
            End If

        Catch ex As Exception
            ' A non-numeric param or a failed Invoke is logged, and the next tick tries again.
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur dans le timer pour la gestion de l'idle time sur les écrans " & ex.Message)
        Finally
            System.Threading.Monitor.Exit(tick_lock)
        End Try
    End Sub

    Private disposedValue As Boolean = False    ' To detect redundant calls
    ''' <summary>
    ''' The disposing flag is not consulted. The timer and controls are released on the first call
    ''' only.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If Not IsNothing(tim) Then
                tim.Dispose()
                tim = Nothing
            End If
            controls.Dispose()
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Controls get the after-draw pass only while the screen is active.
    ''' </summary>
    Public Sub on_after_draw()
        If is_active Then
            controls.on_after_draw()
        End If
    End Sub

#End Region


End Class
