''' <summary>
''' Ordered controls of one screen. Tracks which controls must be redrawn, which one has input
''' focus, and the range of focus indexes used for keyboard navigation.
''' </summary>
Public Class col_control
    Inherits CollectionBase
    Implements IDisposable

    ''' <summary>
    ''' Set by resizing, clicks, information updates and change events from the controls. Cleared at
    ''' the end of draw.
    ''' </summary>
    Public has_changes As Boolean = False
    ''' <summary>
    ''' When False, draw repaints every control whatever its own has_changes flag.
    ''' </summary>
    Public manage_subcontrols_has_changes As Boolean = True

    ''' <summary>
    ''' These start at the opposite ends of the Int16 range so that the first focusable index
    ''' replaces them. They stay there if update_zorder_values finds no focusable control.
    ''' </summary>
    Public bigger_index As Int16 = -32768
    Public smaller_index As Int16 = 32767

#Region "Accesseurs"
    'Il est volontairement implémenté en dur sans utiliser de collection interne car nous attribuons le focus d'entrée à l'un de ces membres
    'Cela pourrait être amélioré mais nous gagnons en rapidité de navigation...
    Private _active_control As cls_control = Nothing
    Public Property active_control() As cls_control
        Get
            Return _active_control
        End Get
        Set(ByVal Value As cls_control)
            ' Assigning Nothing is ignored and the current control keeps focus. mouse_move and the
            ' get_control_by_index lookups rely on this.
            If IsNothing(Value) Then Exit Property
            If Not IsNothing(_active_control) Then
                ' Controls are compared by id, so reassigning the same control leaves has_focus
                ' True.
                If Not Value.id = _active_control.id Then
                    _active_control.has_focus = False
                End If
            End If
            Value.has_focus = True

            _active_control = Value
        End Set
    End Property

    ''' <summary>
    ''' Out-of-range indexes throw from the underlying ArrayList.
    ''' </summary>
    Default Public Property item(ByVal e_index As Integer) As cls_control
        Get
            Return CType(InnerList.Item(e_index), cls_control)
        End Get
        Set(ByVal Value As cls_control)
            InnerList.Item(e_index) = Value
        End Set
    End Property
#End Region

#Region "Ajout d'un control"
    ''' <summary>
    ''' Subscribes to the control's change event so that a change in the control marks this
    ''' collection as changed. Duplicates are not checked, so adding a control twice subscribes
    ''' twice.
    ''' </summary>
    Public Sub add(ByVal e_value As cls_control)
        AddHandler e_value.evt_has_changes, AddressOf handler_control_has_changes
        InnerList.Add(e_value)

        ' Raised after insertion, so listeners already find the control in the list.
        RaiseEvent evt_control_added(e_value)
    End Sub
#End Region

#Region "Gestion du z-order"

    Public Sub update_zorder_values()
        ' This reorders InnerList itself, so item() positions and drawing order follow the
        ' comparer after this call. Indexes are only widened, never reset.
        InnerList.Sort(New cls_control.cls_sort_by_zorder)

        Dim l_control As cls_control
        For Each l_control In InnerList
            If l_control.can_focus And l_control.index > Me.bigger_index Then Me.bigger_index = l_control.index
            ' smaller_index skips controls whose index is -1.
            If l_control.can_focus And l_control.index < Me.smaller_index And l_control.index <> -1 Then Me.smaller_index = l_control.index
        Next
    End Sub
#End Region

#Region "Gestions des controls par nom"

    ''' <summary>
    ''' Returns the first match in list order, or Nothing when no name matches.
    ''' </summary>
    Public Function get_control_by_name(ByVal e_name As String) As cls_control
        Dim l_control As cls_control
        For Each l_control In InnerList
            If l_control.name = e_name Then Return l_control
        Next
    End Function

#End Region

#Region "Dessin et positionnement des controls"

    ''' <summary>
    ''' Draws in list order, so a later control paints over earlier ones.
    ''' </summary>
    Public Sub draw(ByRef e_g As Graphics, ByVal e_area As Rectangle)
        Dim i_control As Integer
        Dim l_control As cls_control
        For i_control = 0 To InnerList.Count - 1
            l_control = InnerList.Item(i_control)
            'si le control est redimensionné, son image ne correspond plus à sa taille et doit donc être redressée
            If l_control.has_changes Or Not Me.manage_subcontrols_has_changes Then
                Try
                    Dim l_area As New Rectangle(l_control.position.X, l_control.position.Y, l_control.size.Width, l_control.size.Height)
                    l_control.draw(e_g, l_area)
                Catch ex As Exception
                    ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Erreur lors du dessin du control " & l_control.name & " : " & ex.Message)
                End Try
            End If
        Next

        has_changes = False
    End Sub

    ''' <summary>
    ''' Mise à jour des dimensions et de la position du control par rapport au parent
    ''' </summary>
    Public Sub set_control_position_and_size(ByVal e_parent_area As Rectangle)
        ' Formulas are evaluated against the parent height and width. Only the position is offset
        ' by the parent origin. For example, with the parent at (100, 50) and formule_left giving
        ' 20, X becomes 120.
        Dim l_new_size As Size
        Dim l_new_x, l_new_y As Integer
        Dim l_control As cls_control
        For Each l_control In InnerList
            l_new_size = New Size

            'mise à jour des coordonnées du control
            l_new_x = e_parent_area.X + DomotixTools.cls_calc.compute(l_control.formule_left, e_parent_area.Height, e_parent_area.Width)
            l_new_y = e_parent_area.Y + DomotixTools.cls_calc.compute(l_control.formule_top, e_parent_area.Height, e_parent_area.Width)
            l_control.position = New Point(l_new_x, l_new_y)

            'mise à jour de la taille du control
            l_new_size.Height = DomotixTools.cls_calc.compute(l_control.formule_height, e_parent_area.Height, e_parent_area.Width)
            l_new_size.Width = DomotixTools.cls_calc.compute(l_control.formule_width, e_parent_area.Height, e_parent_area.Width)

            l_control.size = l_new_size
        Next

        ' Marks only the collection. Each control's own flag still decides whether draw repaints
        ' it.
        has_changes = True
    End Sub

#End Region

#Region "Gestion des clics"
    ''' <summary>
    ''' Among clickable controls that contain the point and whose condition holds, the one with the
    ''' lowest zorder wins. On a tie the first in list order is kept.
    ''' </summary>
    Public Sub click(ByVal e_position As Point)
        Dim l_clicked_control As cls_control = Nothing
        Dim i As Integer
        For i = 0 To InnerList.Count - 1
            Dim l_ctrl As cls_control = CType(InnerList.Item(i), cls_control)
            If l_ctrl.interact_on_clic Then
                If l_ctrl.point_is_on_me(e_position) AndAlso l_ctrl.conditions.condition_is_satisfied Then
                    'Si un autre control au même emplacement que le premier a déjà été trouvé, il faut avoir une priorité pour celui situé au premier plan
                    If IsNothing(l_clicked_control) OrElse l_ctrl.zorder < l_clicked_control.zorder Then
                        l_clicked_control = l_ctrl
                    End If
                End If
            End If
        Next

        If Not IsNothing(l_clicked_control) Then
            ' The control receives coordinates relative to its origin. A click at (150, 80) on a
            ' control at (100, 50) gives (50, 30).
            Dim l_relative_position As Point = New Point(e_position.X - l_clicked_control.position.X, e_position.Y - l_clicked_control.position.Y)
            l_clicked_control.click(l_relative_position)
            has_changes = True
        End If
    End Sub

    ''' <summary>
    ''' Takes the first matching control in list order, ignoring zorder and conditions.
    ''' </summary>
    Public Sub do_option(ByVal e_position As Point)
        Dim i_control As Integer
        Dim l_control As cls_control
        For i_control = 0 To InnerList.Count - 1
            l_control = CType(InnerList.Item(i_control), cls_control)
            If l_control.interact_on_clic Then
                If l_control.point_is_on_me(e_position) Then
                    l_control.do_option()
                    Return
                End If
            End If
        Next
    End Sub

#End Region

#Region "Gestion des mouvements de la souris"
    ''' <summary>
    ''' Controls get the absolute position here, unlike click. The last focusable control under the
    ''' pointer in list order takes focus. If there is none, focus does not change.
    ''' </summary>
    Public Sub mouse_move(ByVal e_position As Point)
        Dim l_control As cls_control
        Dim l_focusable_control_under_mouse As cls_control = Nothing
        For Each l_control In InnerList
            If l_control.conditions.condition_is_satisfied AndAlso l_control.interact_on_mouse_move Then
                If l_control.point_is_on_me(e_position) Then
                    l_control.mouse_is_on_me = True
                    l_control.mouse_move(e_position)
                    If l_control.can_focus Then l_focusable_control_under_mouse = l_control
                Else
                    ' The flag is cleared only when the pointer leaves a control that had it.
                    If l_control.mouse_is_on_me Then l_control.mouse_is_on_me = False
                End If
            End If
        Next

        Me.active_control = l_focusable_control_under_mouse
    End Sub

    ''' <summary>
    ''' Every control under the point receives the scroll, not only the topmost one. Conditions are
    ''' not checked.
    ''' </summary>
    Public Sub mouse_scroll(ByVal e_position As Point, ByVal e_delta As Int16)
        Dim l_control As cls_control
        For Each l_control In InnerList
            If l_control.interact_on_mouse_scroll Then
                If l_control.point_is_on_me(e_position) Then
                    l_control.scroll(e_position, e_delta)
                End If
            End If
        Next
    End Sub
#End Region

#Region "Gestion des changements d'état de la collection"
    Public Event evt_has_changes()
    Private Sub handler_control_has_changes()
        has_changes = True
        RaiseEvent evt_has_changes()
    End Sub
#End Region

#Region "Gestion des requêtes d'exécution d'un contrôle"
    Public Event evt_execute_requested(ByVal e_action As String)
    Private Sub handler_control_execute_requested(ByVal e_action As String)
        RaiseEvent evt_execute_requested(e_action)
    End Sub
#End Region

#Region "Gestion de l'actualisation des informations"
    Public Event evt_control_added(ByRef e_ctrl As cls_control)
    Public Sub update_my_information(ByRef e_info As Hashtable)
        Dim l_control As cls_control
        For Each l_control In InnerList
            l_control.update_my_information("", CType(e_info, Object))
        Next

        has_changes = True
    End Sub
#End Region


#Region "Destruction"
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dim i_control As Integer
        ' Slots are set to Nothing rather than removed, so Count is unchanged after disposal.
        For i_control = InnerList.Count - 1 To 0 Step -1
            If TypeOf InnerList.Item(i_control) Is IDisposable Then
                CType(InnerList.Item(i_control), IDisposable).Dispose()
            End If
            InnerList.Item(i_control) = Nothing
        Next
    End Sub

    Public Sub reset()
        For Each l_control As cls_control In InnerList
            l_control.reset()
        Next
    End Sub
#End Region

#Region "Gestion de l'invalidation de sous-controles"

    ''' <summary>
    ''' Force le redessinage de tous les controles qui intersectent la zone passée en pramètre
    ''' </summary>
    Public Sub invalidate_controls_from_area(ByVal e_area As Rectangle)
        ' Only containers that intersect the area pass it down to their children, unchanged.
        For Each l_control As cls_control In InnerList
            If e_area.IntersectsWith(l_control.get_control_area) Then
                l_control.has_changes = True

                'Si le control est un container de controls enfants, ces derniers sont demandés à l'être aussi
                If TypeOf l_control Is cls_control_container Then
                    CType(l_control, cls_control_container).controls.invalidate_controls_from_area(e_area)
                End If
            End If
        Next
    End Sub
#End Region

#Region "id de control"
    Public Sub select_first_control()
        ' Depends on update_zorder_values having set smaller_index. Falls through to the next
        ' index when that control is missing or its condition fails.
        Active_Control = get_control_by_index(smaller_index)
        If IsNothing(Active_Control) OrElse Not Active_Control.conditions.condition_is_satisfied Then select_next_control()
    End Sub

    Public Sub select_next_control()
        Dim l_current_index As Integer
        If IsNothing(Active_Control) Then
            ' With no active control, -1 makes the search start from the lowest index above -1.
            l_current_index = -1
        Else
            l_current_index = Active_Control.index
        End If

        Dim l_next_index As Integer = get_next_index(l_current_index)
        active_control = get_control_by_index(l_next_index)
    End Sub

    Public Sub select_previous_control()
        Dim l_current_index As Integer
        If IsNothing(Active_Control) Then
            l_current_index = -1
        Else
            l_current_index = Active_Control.index
        End If

        Dim l_previous_index As Integer = get_previous_index(l_current_index)
        active_control = get_control_by_index(l_previous_index)
    End Sub

    ''' <summary>
    ''' Finds the smallest focusable, condition-satisfied index strictly above current_index,
    ''' otherwise wraps to smaller_index. With indexes 2, 5 and 9: from 5 it gives 9, and from 9 it
    ''' gives 2.
    ''' </summary>
    Public Function get_next_index(ByVal current_index As Integer) As Integer
        Dim l_control As cls_control
        Dim l_next_index As Integer = Integer.MaxValue
        For Each l_control In InnerList
            If l_control.can_focus And l_control.index > current_index And l_control.index < l_next_index And l_control.conditions.condition_is_satisfied Then
                l_next_index = l_control.index
            End If
        Next

        'On revient au début si on a fait tout le tour
        If l_next_index = current_index Or l_next_index = Integer.MaxValue Then
            get_next_index = Me.smaller_index
        Else
            get_next_index = l_next_index
        End If
    End Function

    ''' <summary>
    ''' Mirror of get_next_index: the largest lower index, otherwise wraps to bigger_index.
    ''' </summary>
    Public Function get_previous_index(ByVal current_index As Integer) As Integer
        Dim l_control As cls_control
        Dim l_previous_index As Integer = Integer.MinValue
        For Each l_control In InnerList
            If l_control.can_focus And l_control.index < current_index And l_control.index > l_previous_index And l_control.conditions.condition_is_satisfied Then
                l_previous_index = l_control.index
            End If
        Next

        'On revient à la fin si on a fait tout le tour
        If l_previous_index = current_index Or l_previous_index = Integer.MinValue Then
            get_previous_index = Me.bigger_index
        Else
            get_previous_index = l_previous_index
        End If
    End Function

    ''' <summary>
    ''' Checks neither can_focus nor conditions. Returns Nothing when no index matches.
    ''' </summary>
    Public Function get_control_by_index(ByVal e_index As Integer) As cls_control
        Dim l_control As cls_control
        For Each l_control In InnerList
            If l_control.index = e_index Then Return l_control
        Next
    End Function
#End Region


#Region "Binding desl controls"
    Public Sub bind_controls()
        Dim l_control As cls_control
        For Each l_control In Me.InnerList
            ' Each control must implement i_bindable_target, otherwise CType throws
            ' InvalidCastException.
            ZalviVo.cls_binder.bind_control_to_src(CType(l_control, ZalviVo.i_bindable_target))
        Next
    End Sub
    Public Sub bind_controls_to_screen_source()
        Dim l_control As cls_control
        For Each l_control In Me.InnerList
            cls_navigator.bind_controls_to_screen_source(CType(l_control, ZalviVo.i_bindable_target))
        Next
    End Sub
#End Region


#Region "select upper_control"
    ''' <summary>
    ''' Active_Control must not be Nothing. Only controls whose bottom is at or above the active top
    ''' qualify. Distance runs from the active top-centre to the candidate bottom-centre. Active at
    ''' (100, 200), 60x40, gives p1 (130, 200). A candidate at (90, 100), 40x50, gives p2 (110,
    ''' 150), at distance 54. Strict &lt; keeps the earlier control on ties. With no candidate,
    ''' focus stays.
    ''' </summary>
    Public Sub select_upper_control()
        Dim l_candidate As cls_control = Nothing
        Dim l_distance = Integer.MaxValue

        Dim l_control As cls_control
        For Each l_control In InnerList
            If l_control.can_focus And Not l_control.id = Active_Control.id And l_control.conditions.condition_is_satisfied Then
                'Si le bas du control est au dessus...
                If l_control.position.Y + l_control.size.Height <= Active_Control.position.Y Then
                    'Calcule distance
                    Dim p1 As New Point(CType(Active_Control.position.X + Active_Control.size.Width / 2, Int32), Active_Control.position.Y)
                    Dim p2 As New Point(CType(l_control.position.X + l_control.size.Width / 2, Int32), l_control.position.Y + l_control.size.Height)

                    Dim l_temp_distance = compute_distance(p1, p2)
                    If l_temp_distance < l_distance Then
                        l_candidate = l_control
                        l_distance = l_temp_distance
                    End If
                End If
            End If
        Next

        If Not IsNothing(l_candidate) Then Active_Control = l_candidate
    End Sub

    ''' <summary>
    ''' Same rule downward: the candidate's top at or below the active bottom, measured between
    ''' bottom-centre and top-centre.
    ''' </summary>
    Public Sub select_down_control()
        Dim l_candidate As cls_control = Nothing
        Dim l_distance = Integer.MaxValue

        Dim l_control As cls_control
        For Each l_control In InnerList
            If l_control.can_focus And Not l_control.id = Active_Control.id And l_control.conditions.condition_is_satisfied Then
                'Si le haut du control est au dessous...
                If l_control.position.Y >= Active_Control.position.Y + Active_Control.size.Height Then
                    'Calcule distance
                    Dim p1 As New Point(CType(Active_Control.position.X + Active_Control.size.Width / 2, Int32), Active_Control.position.Y + Active_Control.size.Height)
                    Dim p2 As New Point(CType(l_control.position.X + l_control.size.Width / 2, Int32), l_control.position.Y)

                    Dim l_temp_distance = compute_distance(p1, p2)
                    If l_temp_distance < l_distance Then
                        l_candidate = l_control
                        l_distance = l_temp_distance
                    End If
                End If
            End If
        Next

        If Not IsNothing(l_candidate) Then Active_Control = l_candidate
    End Sub

    ''' <summary>
    ''' Measured from the active top-left corner to the candidate's right edge at mid-height.
    ''' </summary>
    Public Sub select_left_control()
        Dim l_candidate As cls_control = Nothing
        Dim l_distance = Integer.MaxValue

        Dim l_control As cls_control
        For Each l_control In InnerList
            If l_control.can_focus And Not l_control.id = Active_Control.id And l_control.conditions.condition_is_satisfied Then
                'Si la droite du control est à gauche...
                If l_control.position.X + l_control.size.Width <= Active_Control.position.X Then
                    'Calcule distance
                    Dim p1 As New Point(Active_Control.position.X, Active_Control.position.Y)
                    Dim p2 As New Point(l_control.position.X + l_control.size.Width, CType(l_control.position.Y + l_control.size.Height / 2, Int32))

                    Dim l_temp_distance = compute_distance(p1, p2)
                    If l_temp_distance < l_distance Then
                        l_candidate = l_control
                        l_distance = l_temp_distance
                    End If
                End If
            End If
        Next

        If Not IsNothing(l_candidate) Then Active_Control = l_candidate
    End Sub

    ''' <summary>
    ''' Measured from the active top-right corner to the candidate's left edge at mid-height.
    ''' </summary>
    Public Sub select_right_control()
        Dim l_candidate As cls_control = Nothing
        Dim l_distance = Integer.MaxValue

        Dim l_control As cls_control
        For Each l_control In InnerList
            If l_control.can_focus And Not l_control.id = Active_Control.id And l_control.conditions.condition_is_satisfied Then
                'Si la gauche du control est à droite...
                If l_control.position.X >= Active_Control.position.X + Active_Control.size.Width Then
                    'Calcule distance
                    Dim p1 As New Point(Active_Control.position.X + Active_Control.size.Width, Active_Control.position.Y)
                    Dim p2 As New Point(l_control.position.X, CType(l_control.position.Y + l_control.size.Height / 2, Int32))

                    Dim l_temp_distance = compute_distance(p1, p2)
                    If l_temp_distance < l_distance Then
                        l_candidate = l_control
                        l_distance = l_temp_distance
                    End If
                End If
            End If
        Next

        If Not IsNothing(l_candidate) Then Active_Control = l_candidate
    End Sub

    Private Function compute_distance(ByVal p1 As Point, ByVal p2 As Point) As Integer
        ' Euclidean distance rounded to Integer by CType, using banker's rounding.
        Return CType(Math.Sqrt(Math.Pow(Math.Abs(p1.X - p2.X), 2) + Math.Pow(Math.Abs(p1.Y - p2.Y), 2)), Integer)
    End Function

#End Region

#Region "Selection automatique du prochain control sur changement de direction"
    ''' <summary>
    ''' A control navigable horizontally or in all directions handles the key itself and keeps
    ''' focus. Otherwise focus moves spatially. Without an active control this does nothing.
    ''' </summary>
    Public Sub auto_navigate_left()
        If IsNothing(Active_Control) Then Exit Sub

        If Active_Control.selection_direction = cls_enumeration.enum_control_navigation_direction.all Or Active_Control.selection_direction = cls_enumeration.enum_control_navigation_direction.horizontal Then
            Active_Control.do_left()
        Else
            select_left_control()
        End If
    End Sub
    Public Sub auto_navigate_right()
        If IsNothing(Active_Control) Then Exit Sub

        If Active_Control.selection_direction = cls_enumeration.enum_control_navigation_direction.all Or Active_Control.selection_direction = cls_enumeration.enum_control_navigation_direction.horizontal Then
            Active_Control.do_right()
        Else
            select_right_control()
        End If
    End Sub
    ''' <summary>
    ''' Same rule for the vertical direction.
    ''' </summary>
    Public Sub auto_navigate_up()
        If IsNothing(Active_Control) Then Exit Sub

        If Active_Control.selection_direction = cls_enumeration.enum_control_navigation_direction.all Or Active_Control.selection_direction = cls_enumeration.enum_control_navigation_direction.vertical Then
            Active_Control.do_up()
        Else
            select_upper_control()
        End If
    End Sub
    Public Sub auto_navigate_down()
        If IsNothing(Active_Control) Then Exit Sub

        If Active_Control.selection_direction = cls_enumeration.enum_control_navigation_direction.all Or Active_Control.selection_direction = cls_enumeration.enum_control_navigation_direction.vertical Then
            Active_Control.do_down()
        Else
            select_down_control()
        End If
    End Sub
#End Region

#Region "correspondance entre index et control"
    ''' <summary>
    ''' Unlike get_control_by_index, the control's condition must hold. Focus is unchanged when
    ''' nothing matches.
    ''' </summary>
    Public Sub select_control_by_index(ByVal e_index As Integer)
        For Each l_ctrl As cls_control In Me.InnerList
            If l_ctrl.index = e_index AndAlso l_ctrl.conditions.condition_is_satisfied Then
                Me.Active_Control = l_ctrl
                Return
            End If
        Next
    End Sub
#End Region

#Region "correspondance entre name et control"
    Public Sub select_control_by_name(ByVal e_name As String)
        For Each l_ctrl As cls_control In Me.InnerList
            If l_ctrl.name = e_name AndAlso l_ctrl.conditions.condition_is_satisfied Then
                Me.Active_Control = l_ctrl
                Return
            End If
        Next
    End Sub
#End Region

    Public Sub on_after_draw()
        Dim l_ctrl As cls_control
        For Each l_ctrl In InnerList
            ' Controls whose condition fails are skipped.
            If l_ctrl.conditions.condition_is_satisfied Then l_ctrl.on_after_draw()
        Next
    End Sub
End Class
