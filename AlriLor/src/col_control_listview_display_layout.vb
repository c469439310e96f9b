''' <summary>
''' Holds at most one layout per display type and tracks which type is active.
''' </summary>
Public Class col_control_listview_display_layout
    Implements IDisposable

    ''' <summary>
    ''' The enumeration order of this Hashtable, not insertion order, sets the order
    ''' select_next_layout cycles through.
    ''' </summary>
    Private h_layouts As New Hashtable

#Region "Accesseurs"
    Private _current_layout_type As cls_enumeration.enum_listview_display_layout = cls_enumeration.enum_listview_display_layout.list
    Public Property current_layout_type() As cls_enumeration.enum_listview_display_layout
        Get
            Return _current_layout_type
        End Get
        Set(ByVal Value As cls_enumeration.enum_listview_display_layout)
            ' Raises the event even when the value is unchanged.
            _current_layout_type = Value
            RaiseEvent evt_has_changes()
        End Set
    End Property
#End Region

    Public Event evt_has_changes() 'Si le layout actif a changé
    Public Function get_current_layout() As cls_control_listview_layout
        Return get_layout(Me.current_layout_type)
    End Function

    ''' <summary>
    ''' Returns Nothing when no layout of that type was added. This includes the default list type.
    ''' </summary>
    Public Function get_layout(ByVal e_layout_type As cls_enumeration.enum_listview_display_layout) As cls_control_listview_layout
        If h_layouts.ContainsKey(e_layout_type) Then
            Return CType(h_layouts(e_layout_type), cls_control_listview_layout)
        End If
    End Function

    Public Sub add_layout(ByVal e_layout As cls_control_listview_layout)
        ' A second layout of an existing type is ignored and gets no handler.
        If Not h_layouts.ContainsKey(e_layout.display_layout) Then
            AddHandler e_layout.evt_has_changes, AddressOf handler_has_changes
            h_layouts.Add(e_layout.display_layout, e_layout)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim l_entry As DictionaryEntry
        Dim l_item As cls_control_listview_layout
        For Each l_entry In h_layouts
            l_item = CType(l_entry.Value, cls_control_listview_layout)
            l_item.Dispose()
            l_item = Nothing
        Next
    End Sub

    Public Sub handler_has_changes()
        RaiseEvent evt_has_changes()
    End Sub

    Public Sub on_resize()
        Dim l_entry As DictionaryEntry
        For Each l_entry In h_layouts
            CType(l_entry.Value, cls_control_listview_layout).on_resize()
        Next
    End Sub

    ''' <summary>
    ''' Moves to the layout enumerated after the current one and wraps to the first. Nothing changes
    ''' if the current type has no layout.
    ''' </summary>
    Public Sub select_next_layout()
        'On ne cherche la couche suivante que si plusieurs couches sont disponibles
        If Me.h_layouts.Count <= 1 Then Exit Sub

        Dim l_entry As DictionaryEntry
        Dim l_candidate As cls_control_listview_layout
        Dim l_next_is_good As Boolean = False
        l_candidate = Nothing
        Dim l_layout As cls_control_listview_layout
        For Each l_entry In Me.h_layouts
            l_layout = CType(l_entry.Value, cls_control_listview_layout)
            ' Keeps the first enumerated layout for the wrap-around.
            If IsNothing(l_candidate) Then l_candidate = l_layout

            If l_layout.display_layout = Me.current_layout_type Then
                l_next_is_good = True
            Else
                If l_next_is_good Then
                    'La couche précédente était la couche courante : on sélectionne celle-ci
                    Me.current_layout_type = l_layout.display_layout
                    Exit Sub
                End If
            End If
        Next

        'Si lors du dernier tour, la couche actuelle était trouvée, c'est que la couche courante était la dernière
        'On revient donc au début
        If l_next_is_good Then
            Me.current_layout_type = l_candidate.display_layout
        End If
    End Sub

End Class
