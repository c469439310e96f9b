Imports DomotixTools
Imports ZalviVo.DomotixProperties
Imports System.Drawing
Imports System.Xml
Imports DomotixImageTransformer

Public Class cls_control_listview
    Inherits cls_control

    'DECLARATION DE TOUTE LES PROPRIETES
#Region "propriétés"

    ' pour savoir si on autorise de voir les disques réseaux
    Dim enable_explorer As Boolean = False
    Dim explorer_initial_path As String = ""
    Dim explorer_lock_root_path As String = ""
    Public domotix_function_file As New col_function
    Public domotix_function_folder As New col_function
    Dim hide_files As Boolean = False
    Dim hide_folders As Boolean = False
    Dim hide_roots As Boolean = False
    Dim show_return As Boolean = False
    Dim current_path As cls_property_string
    Dim is_at_root As cls_property_boolean
    ''' <summary>
    ''' Paths left by goto, popped by "back".
    ''' </summary>
    Dim path_stack As New Stack
    Private previous_path As String = ""

    Dim sort_enabled As Boolean = False
    Dim sort_property As String = ""
    Dim sort_order As String = ""
    Dim filter As String

    ''' <summary>
    ''' Fonction executee lors du changement de selection
    ''' </summary>
    ''' <remarks></remarks>
    Public domotix_function_selection_change As New col_function

    ''' <summary>
    ''' Control afficher lorsque la liste de données est vide
    ''' </summary>
    ''' <remarks></remarks>
    Public control_on_empty As cls_control_container

    ''' <summary>
    ''' Control afficher lorsque la liste de données est vide et que la case est sélectionnée
    ''' </summary>
    ''' <remarks></remarks>
    Public control_on_empty_selected As cls_control_container

    ''' <summary>
    ''' Collection contenant toutes les disposition
    ''' </summary>
    ''' <remarks></remarks>
    Public WithEvents layouts As New col_control_listview_display_layout

    ''' <summary>
    ''' Renferme le nom du layout en cours d'utilisation
    ''' </summary>
    ''' <remarks></remarks>
    Public current_layout_name As cls_property_string

    ''' <summary>
    ''' Renferme l'index of the current displayed item
    ''' </summary>
    ''' <remarks></remarks>
    Private _current_index As cls_property_integer

    ''' <summary>
    ''' Renferme le nombre d'element affiché + 1 que current_index
    ''' </summary>
    ''' <remarks></remarks>
    Private _current_index_from_1 As cls_property_integer

    ''' <summary>
    ''' Renferme le nombre d'element dans current_data
    ''' </summary>
    ''' <remarks></remarks>
    Private _item_count As cls_property_integer

    ''' <summary>
    ''' Renferme l'item affiché (dans la liste affichée)
    ''' </summary>
    ''' <remarks></remarks>
    Private _current_item As cls_property_hashtable
    Private _displayed_item_count As cls_property_integer

    '''<summary>
    '''Indique si on doit appliquer la validation à chaque changement d'index
    '''</summary>
    '''<remarks></remarks>
    Dim validate_on_index_change As Boolean = False

    '''<summary>
    '''Indique si on doit affiché la surbrillance lorsque le focus est perdu
    '''</summary>
    '''<remarks></remarks>
    Public hide_selection As Boolean = True

    '''<summary>
    '''Indique si le hover selectionne l
    '''</summary>
    '''<remarks></remarks>
    Public select_on_hover As Boolean = True

    '''<summary>
    '''Stocke les données à afficher
    '''</summary>
    '''<remarks></remarks>
    Public data As ZalviVo.DomotixProperties.col_listview_data

    Private displayed_data As col_listview_data

    ''' <summary>
    ''' Le premier element affiché est numéro n de la collection
    ''' </summary>
    ''' <remarks></remarks>
    Dim first_displayed_index As Short = 0

    ''' <summary>
    ''' Indique si le control dispose d'une page suivante
    ''' </summary>
    ''' <remarks></remarks>
    Private has_more_pages As cls_property_boolean

    Dim margin_top As Integer
    Dim margin_left As Integer
    Dim margin_right As Integer
    Dim margin_bottom As Integer

    ''' <summary>
    ''' Last digit key, the letter position reached on it, and the TickCount of the press. do_number
    ''' uses these for multi-tap.
    ''' </summary>
    Dim last_button As String
    Dim last_button_pos As Integer
    Dim last_button_time As Long

    Dim allow_item_deplacement As Boolean = False

    ''' <summary>
    ''' Le nom de la liste item à prendre en compte pour le lettre shotcut
    ''' </summary>
    ''' <remarks></remarks>
    Dim main_list_item As String = "list_item_text"

    Dim refuse_viewstate As Boolean = False

    Dim autonavigate_on_bound As Boolean = False

    ''' <summary>
    ''' Indique qu'on agrandit les item pour remplir tout l'espace affecté au listview
    ''' </summary>
    ''' <remarks></remarks>
    Dim maximize_item_size As Boolean = False

#End Region

    'IMPLEMENTE LES PROPRIETES PARTAGEES
#Region "propriétés partagées"

    'Constructeur
    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        data = New col_listview_data("col_pour_" & e_parent_name & "_" & e_name)
        control_on_empty = New cls_control_container(name, "", e_screen)
        control_on_empty_selected = New cls_control_container(name, "", e_screen)
        control_on_empty.controls.manage_subcontrols_has_changes = False
        control_on_empty_selected.controls.manage_subcontrols_has_changes = False
        can_focus = True
        interact_on_clic = True
        interact_on_mouse_move = True
        interact_on_mouse_scroll = True
        is_animated = False
        transform_boolean_src_to_text = True
        ' Vertical navigation is the default. The selection_direction attribute can override it.
        selection_direction = cls_enumeration.enum_control_navigation_direction.vertical


    End Sub

    ''' <summary>
    ''' Renferme l'index current_index. Set une nouvelle valeur dans la variable de présentation si la source est définie
    ''' </summary>
    ''' <remarks></remarks>
    Public Property current_index() As Short
        Get
            Return _current_index.value
        End Get
        Set(ByVal value As Short)
            ' Until a source delivers data, displayed_data is Nothing and every assignment is
            ' dropped, so current_index keeps its previous value and no selection-change functions
            ' run.
            If IsNothing(displayed_data) Then Return
            ' Out-of-range values wrap when items cannot be moved and clamp when they can. With 5
            ' items and no reordering, -1 becomes 4 and 5 becomes 0. With reordering, -1 becomes 0
            ' and 5 becomes 4.
            If value < 0 Then
                'Si on n'autorise pas de reorganiser les items, on envoit à la fin, s'il y a des items
                If allow_item_deplacement = False Then
                    ' On an empty list this yields -1, which the next test leaves as is, so
                    ' current_index reads -1 and current_index_from_1 reads 0.
                    value = displayed_data.Count - 1
                    '... sinon on reste sur le premier item
                Else
                    value = 0
                End If
            End If
            If value >= displayed_data.Count Then
                'S'il faut permettre de déplacer les items, on ne boucle pas
                If allow_item_deplacement = False Then
                    value = 0
                Else
                    value = displayed_data.Count - 1
                End If


            End If
            _current_index.value = value
            _current_index_from_1.value = value + 1
            ' The list is empty or the index is -1 only when Count is 0, so this guard keeps
            ' get_item from being called with -1.
            If displayed_data.Count > 0 Then
                If Not IsNothing(displayed_data) Then
                    If show_return Then
                        ' With show_return set, the collection's own selected_index is kept one
                        ' below current_index, so index 3 stores 2.
                        displayed_data.selected_index = value - 1
                    Else
                        displayed_data.selected_index = value
                    End If
                End If
                If Not IsNothing(displayed_data) Then _current_item.value = displayed_data.item(value).t_info
                'Exécute le validate si c'est demandé
                If validate_on_index_change = True Then
                    Me.do_ok()
                End If
            End If


            ' While an item is activated (activated_index > -1), moving the selection swaps the
            ' selected and activated entries and rewrites their index fields to match their new
            ' positions. activated_index then follows the selection, so the activated item travels
            ' with the cursor.
            If allow_item_deplacement = True Then
                If displayed_data.activated_index > -1 Then

                    Dim temp As cls_listview_data
                    temp = displayed_data.item(displayed_data.selected_index)
                    displayed_data.item(displayed_data.selected_index) = displayed_data.item(displayed_data.activated_index)
                    displayed_data.item(displayed_data.activated_index) = temp
                    displayed_data.item(displayed_data.selected_index).index = displayed_data.selected_index
                    displayed_data.item(displayed_data.activated_index).index = displayed_data.activated_index
                    displayed_data.activated_index = displayed_data.selected_index

                End If
            End If

            'Exécute les fonctions associés à l'index selectionné
            cls_navigator.execute_functions(domotix_function_selection_change, Nothing)

            has_changes = True
        End Set
    End Property

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)
        ' Only the margins are removed here. mouse_move also subtracts the control position. A hit
        ' test returning -1 leaves the selection as it is, but do_ok still runs on the current
        ' item.
        e_position.Y -= margin_top
        e_position.X -= margin_left
        Dim index_clicked As Integer = layouts.get_current_layout.get_item_index_at_position(e_position, size)
        If index_clicked > -1 Then
            current_index = index_clicked
        End If
        Me.do_ok()
    End Sub

    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        If IsNothing(layouts.get_current_layout()) Then Return
        If conditions.condition_is_satisfied = False Then Return

        e_area.X += margin_left
        e_area.Y += margin_top
        e_area.Width -= (margin_left + margin_right)
        e_area.Height -= (margin_top + margin_bottom)

        'Réinitialise la taille des items, au cas où
        layouts.get_current_layout.compute_item_size(size)
        layouts.get_current_layout.listview_area = e_area

        'Si aucun donneés, affiche le control alternatif
        If IsNothing(displayed_data) OrElse displayed_data.Count = 0 Then
            ' The empty-state container is drawn over the whole control rectangle, not the area
            ' reduced by the margins.
            Dim pos As New Rectangle(position.X, position.Y, size.Width, size.Height)
            If Me.has_focus = True OrElse hide_selection = False Then
                control_on_empty_selected.controls.set_control_position_and_size(pos)
                control_on_empty_selected.draw(e_g, pos)
            Else
                control_on_empty.controls.set_control_position_and_size(pos)
                control_on_empty.draw(e_g, pos)
            End If
            _displayed_item_count.value = 0
            has_more_pages.value = False
        Else
            layouts.get_current_layout.draw(e_g, e_area, current_index, displayed_data, Me.has_focus OrElse hide_selection = False)
            ' select_next_page and select_previous_page read this value, so paging depends on the
            ' last draw. Before any draw it is 0.
            _displayed_item_count.value = layouts.get_current_layout.displayed_item_count
            ' This is true when more items exist than the layout can show at this size. For
            ' example, 12 items with 5 displayable gives True.
            has_more_pages.value = displayed_data.Count > layouts.get_current_layout.get_displayable_item_count(size)
        End If

        MyBase.draw(e_g, e_area)
    End Sub

    Public Overrides Sub init_from_node(ByVal e_node As Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)

        ' These two attributes go through CInt, so a non-numeric value throws. The others below
        ' are true only for the exact string "1".
        If Not IsNothing(e_node.Attributes("hide_selection")) Then hide_selection = CInt(e_node.Attributes("hide_selection").Value) = 1
        If Not IsNothing(e_node.Attributes("validate_on_index_change")) Then validate_on_index_change = CInt(e_node.Attributes("validate_on_index_change").Value) = 1
        If Not IsNothing(e_node.Attributes("select_on_hover")) Then select_on_hover = e_node.Attributes("select_on_hover").Value = "1"
        If Not IsNothing(e_node.Attributes("hide_files")) Then hide_files = e_node.Attributes("hide_files").Value = "1"
        If Not IsNothing(e_node.Attributes("hide_folders")) Then hide_folders = e_node.Attributes("hide_folders").Value = "1"
        If Not IsNothing(e_node.Attributes("hide_roots")) Then hide_roots = e_node.Attributes("hide_roots").Value = "1"
        If Not IsNothing(e_node.Attributes("show_return")) Then show_return = e_node.Attributes("show_return").Value = "1"
        If Not IsNothing(e_node.Attributes("refuse_viewstate")) Then refuse_viewstate = e_node.Attributes("refuse_viewstate").Value = "1"
        If Not IsNothing(e_node.Attributes("autonavigate_on_bound")) Then autonavigate_on_bound = e_node.Attributes("autonavigate_on_bound").Value = "1"
        ' Attributes are read before child nodes, so this value is in place when the layouts below
        ' copy it.
        If Not IsNothing(e_node.Attributes("maximize_item_size")) Then maximize_item_size = e_node.Attributes("maximize_item_size").Value = "1"
        If Not IsNothing(e_node.Attributes("enable_explorer")) Then enable_explorer = e_node.Attributes("enable_explorer").Value = "1"
        If Not IsNothing(e_node.Attributes("initial_path")) Then
            explorer_initial_path = e_node.Attributes("initial_path").Value
            ' current_path is created in declare_properties, which must have run before this
            ' method.
            current_path.value = explorer_initial_path
        End If
        If Not IsNothing(e_node.Attributes("lock_root_path")) Then
            explorer_lock_root_path = e_node.Attributes("lock_root_path").Value
        End If
        If Not IsNothing(e_node.Attributes("filter")) Then
            filter = e_node.Attributes("filter").Value
        End If
        If Not IsNothing(e_node.Attributes("enable_sort")) Then
            sort_enabled = e_node.Attributes("enable_sort").Value = "1"
        End If
        If Not IsNothing(e_node.Attributes("sort_property")) Then
            sort_property = e_node.Attributes("sort_property").Value
        End If
        If Not IsNothing(e_node.Attributes("sort_order")) Then
            sort_order = e_node.Attributes("sort_order").Value
        End If
        If Not IsNothing(e_node.Attributes("selection_direction")) Then
            Select Case e_node.Attributes("selection_direction").Value
                Case "horizontal"
                    selection_direction = cls_enumeration.enum_control_navigation_direction.horizontal
                Case "vertical"
                    selection_direction = cls_enumeration.enum_control_navigation_direction.vertical
                Case "all"
                    selection_direction = cls_enumeration.enum_control_navigation_direction.all
                Case "none"
                    selection_direction = cls_enumeration.enum_control_navigation_direction.none
            End Select
        End If
        If Not IsNothing(e_node.Attributes("allow_item_deplacement")) Then allow_item_deplacement = e_node.Attributes("allow_item_deplacement").Value = "1"
        If Not IsNothing(e_node.Attributes("main_list_item")) AndAlso e_node.Attributes("main_list_item").Value <> "" Then main_list_item = e_node.Attributes("main_list_item").Value

        Dim child As XmlNode
        Dim item_node As XmlNode
        For Each child In e_node.ChildNodes
            Select Case child.Name.ToLower
                Case "domotix_functions"
                    Dim node_function As XmlNode
                    Dim temp_function_file, temp_function_folder, temp_function_selection_change As cls_function
                    For Each node_function In child.ChildNodes
                        ' Each function node needs "event" and "value" attributes. A missing
                        ' "event" throws, and an unknown event is ignored. "folder" maps to the
                        ' deeper_folder event.
                        If node_function.Attributes("event").Value = "file" Then
                            temp_function_file = New cls_function
                            temp_function_file.[event] = cls_enumeration.enum_function_event.file
                            temp_function_file.name = node_function.Attributes("value").Value
                            If Not IsNothing(node_function.Attributes("param")) Then temp_function_file.param_formule = node_function.Attributes("param").Value
                            domotix_function_file.add(temp_function_file)
                        End If
                        If node_function.Attributes("event").Value = "folder" Then
                            temp_function_folder = New cls_function
                            temp_function_folder.[event] = cls_enumeration.enum_function_event.deeper_folder
                            temp_function_folder.name = node_function.Attributes("value").Value
                            If Not IsNothing(node_function.Attributes("param")) Then temp_function_folder.param_formule = node_function.Attributes("param").Value
                            domotix_function_folder.add(temp_function_folder)
                        End If
                        If node_function.Attributes("event").Value = "selection_change" Then
                            temp_function_selection_change = New cls_function
                            temp_function_selection_change.[event] = cls_enumeration.enum_function_event.selection_change
                            temp_function_selection_change.name = node_function.Attributes("value").Value
                            If Not IsNothing(node_function.Attributes("param")) Then temp_function_selection_change.param_formule = node_function.Attributes("param").Value
                            domotix_function_selection_change.add(temp_function_selection_change)
                        End If
                    Next
                Case "listview_margin"
                    ' Margins are read only when "top" is present. left, right and bottom are then
                    ' required and are converted from text to Integer.
                    If Not IsNothing(child.Attributes("top")) Then
                        margin_top = child.Attributes("top").Value
                        margin_left = child.Attributes("left").Value
                        margin_right = child.Attributes("right").Value
                        margin_bottom = child.Attributes("bottom").Value
                    End If
                Case "content"
                    'on lance une routine avec la source derrière
                    Dim i As Integer = 0
                    Dim temp_data As cls_listview_data
                    Dim info_element As XmlNode
                    For Each item_node In child.ChildNodes
                        temp_data = New cls_listview_data
                        ' Items are numbered in document order. Each info node becomes the key
                        ' "list_item_" + name, holding its text, or an image loaded from a path
                        ' relative to the XML folder.
                        temp_data.index = i
                        Dim info_value
                        For Each info_element In item_node.ChildNodes
                            Select Case info_element.Attributes("type").Value
                                Case "text"
                                    info_value = info_element.Attributes("value").Value
                                Case "image"
                                    info_value = DomotixTools.cls_image.load_image(e_xml_dir & "\" & info_element.Attributes("value").Value, True)
                            End Select
                            temp_data.t_info.Add("list_item_" & info_element.Attributes("name").Value, info_value)
                        Next
                        data.add(temp_data)
                        i += 1
                    Next
                    MyClass.data = data
                    apply_filter()
                    ' Setting the index during load already fires the selection-change functions
                    ' that were read so far.
                    current_index = 0
                Case "display_empty"
                    cls_xml_to_screen.create_control_from_node(child, control_on_empty.controls, e_xml_dir, name, screen)
                Case "display_empty_selected"
                    cls_xml_to_screen.create_control_from_node(child, control_on_empty_selected.controls, e_xml_dir, name, screen)
                Case "display_layouts"
                    Dim layout_node As XmlNode
                    Dim layout_child As XmlNode
                    Dim temp_layout As cls_control_listview_layout
                    Dim temp_type As cls_enumeration.enum_listview_display_layout
                    For Each layout_node In child.ChildNodes
                        If layout_node.Name.ToLower = "display_layout" Then
                            'On crée un layout selon son type
                            If Not IsNothing(layout_node.Attributes("type")) Then
                                Select Case layout_node.Attributes("type").Value
                                    Case "list"
                                        temp_type = cls_enumeration.enum_listview_display_layout.list
                                        temp_layout = New cls_control_listview_layout_list(screen)
                                    Case "icon"
                                        temp_type = cls_enumeration.enum_listview_display_layout.icon
                                        temp_layout = New cls_control_listview_layout_icon(screen)
                                    Case "circle"
                                        temp_type = cls_enumeration.enum_listview_display_layout.circle
                                        temp_layout = New cls_control_listview_layout_circle(screen)
                                    Case "pyramid"
                                        temp_type = cls_enumeration.enum_listview_display_layout.pyramid
                                        temp_layout = New cls_control_listview_layout_pyramid(screen)
                                End Select

                            End If
                            For Each layout_child In layout_node.ChildNodes
                                Select Case layout_child.Name.ToLower
                                    Case "item_size"
                                        temp_layout.formule_item_height = layout_child.Attributes("height").Value
                                        temp_layout.formule_item_width = layout_child.Attributes("width").Value
                                    Case "special_properties"
                                        Dim property_node As XmlNode
                                        For Each property_node In layout_child.ChildNodes
                                            If property_node.Name.ToLower = "property" AndAlso (Not IsNothing(property_node.Attributes("name")) And Not IsNothing(property_node.Attributes("value"))) Then
                                                ' When a property name repeats, the first value is
                                                ' kept.
                                                If temp_layout.special_properties.ContainsKey(property_node.Attributes("name").Value) = False Then
                                                    temp_layout.special_properties.Add(property_node.Attributes("name").Value, property_node.Attributes("value").Value)
                                                End If
                                            End If

                                        Next
                                    Case "normal_item"
                                        cls_xml_to_screen.create_control_from_node(layout_child, temp_layout.controls_normal.controls, e_xml_dir, name, screen)
                                    Case "selected_item"
                                        cls_xml_to_screen.create_control_from_node(layout_child, temp_layout.controls_selected.controls, e_xml_dir, name, screen)
                                End Select
                            Next
                            temp_layout.maximize_item_size = maximize_item_size
                            layouts.add_layout(temp_layout)
                        End If
                    Next
            End Select

        Next
        ' The default layout is applied first. A layout saved in the view state under
        ' "parent.name" overrides it unless refuse_viewstate is set.
        If Not IsNothing(e_node.Attributes("default_layout")) Then set_layout(e_node.Attributes("default_layout").Value.ToLower, Nothing)

        Dim presentation As String
        presentation = cls_view_state.get_viewstate(parent_name & "." & name, "display_layout_type")
        If refuse_viewstate = False And presentation <> "" Then
            set_layout(presentation, Nothing)
        End If

    End Sub

    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)
        ' One wheel notch is 120, so each notch moves one item, and a positive delta moves toward
        ' the top. CShort rounds halves to even: a delta of 60 gives 0 and 180 gives 2.
        current_index -= CShort(e_delta / 120)
        has_changes = True

    End Sub

    Public Overrides Sub on_resize()
        layouts.on_resize()
        ' The empty-state containers take the control's own size and position, the same rectangle
        ' draw uses for them.
        control_on_empty.size = size
        control_on_empty.position = position
        control_on_empty.on_resize()
        control_on_empty_selected.size = size
        control_on_empty_selected.position = position
        control_on_empty_selected.on_resize()

    End Sub

    Public Overrides Sub Dispose()
        control_on_empty.Dispose()
        control_on_empty_selected.Dispose()
        data.Dispose()
        layouts.Dispose()
    End Sub

    ''' <summary>
    ''' Executé lors du suppression ou création d'un layout
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub layouts_evt_has_changes() Handles layouts.evt_has_changes
        ' Keeps the published layout name in line with whichever layout the collection now holds
        ' as current.
        current_layout_name.value = layouts.get_current_layout.get_layout_name()
        has_changes = True
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)

        If Not IsNothing(e_value) AndAlso TypeOf e_value Is col_listview_data Then
            Dim new_data = DirectCast(e_value, col_listview_data)

            'Si la source évoue sur tout le printanier, on rafraichit sinon on attend un message
            If new_data.target_id.Length = 0 OrElse new_data.target_id = target_id.ToString Then
                'Dès qu'on reçoit une valeur, on se cale sur le premier elt affiché
                layouts.get_current_layout.first_displayed_index = 0

                Dim clear_current_item As Boolean = False
                ' This is decided before data is replaced, so it records whether the previous list
                ' was empty.
                If IsNothing(data) OrElse data.Count = 0 Then clear_current_item = True

                data = new_data
                apply_filter()

                If enable_explorer Then
                    ' In explorer mode the selection comes from the source's selected_index, for
                    ' example the folder returned from.
                    current_index = data.selected_index
                End If


                ' The index resets to 0 when the old list was empty, when no item is current yet
                ' but data exists, or when the old index is beyond the new count.
                If clear_current_item = True OrElse (_current_item.value.Count = 0 AndAlso data.Count > 0) OrElse (current_index >= new_data.Count) Then current_index = 0

                has_changes = True
                ' current_item is refreshed here too, because when current_index is not reassigned
                ' above, the setter does not run and the old item would stay.
                If Not IsNothing(_current_item) AndAlso displayed_data.Count > current_index Then
                    _current_item.value = displayed_data.item(current_index).t_info
                End If
            End If


        End If
    End Sub

    Public Overrides Sub on_deplacement()

    End Sub

    Public Overrides Sub do_ok()

        If IsNothing(displayed_data) Then
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "La source n'est pas définit pour le listview " & name)
            Return
        End If

        If displayed_data.Count = 0 Then Return

        Dim target_function As col_function = Nothing

        ' An item with list_item_type "file" uses the file functions. "folder", "root" and "back"
        ' use the folder functions. Any other type, or no matching functions, falls back to the
        ' validate functions.
        If Not IsNothing(domotix_function_file) AndAlso domotix_function_file.Count > 0 Then
            If _current_item.value.ContainsKey("list_item_type") AndAlso _current_item.value("list_item_type").ToString = "file" Then
                target_function = domotix_function_file
            End If
        End If

        If Not IsNothing(domotix_function_folder) AndAlso domotix_function_folder.Count > 0 AndAlso _current_item.value.ContainsKey("list_item_type") Then
            Select Case _current_item.value("list_item_type").ToString
                Case "folder", "root", "back"
                    target_function = domotix_function_folder
            End Select
        End If

        If IsNothing(target_function) Then target_function = domotix_function_validate

        Dim fct As cls_function
        Dim function_param As String

        For Each fct In target_function

            If fct.get_param_value.Length > 0 Then
                function_param = fct.get_param_value()
                ' A parameter naming an item field, such as "list_item_text", is replaced by that
                ' field's value for the current item. A name not present in the item is passed as
                ' written.
                If fct.get_param_value.StartsWith("list_item") AndAlso displayed_data.item(current_index).t_info.ContainsKey(function_param) Then
                    function_param = displayed_data.item(current_index).t_info(fct.get_param_value).ToString
                End If

                'Vérifie si le parametre veut être remplacé (genre {name})
                Dim match As System.Text.RegularExpressions.Match
                ' Only the first {key} is replaced. With list_item_text = "Song", "play
                ' {list_item_text}" becomes "play Song". A key not found in the item leaves the
                ' braces in place.
                Dim regexp As New System.Text.RegularExpressions.Regex("{([^}]*)}", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                match = regexp.Match(function_param)
                If match.Success Then
                    If match.Groups.Count >= 2 Then
                        'si la clef correspond à un champ du selection set
                        If displayed_data.item(current_index).t_info.ContainsKey(match.Groups(1).Value) Then
                            function_param = function_param.Replace(match.Groups(0).Value, displayed_data.item(current_index).t_info(match.Groups(1).Value).ToString)
                        End If
                    End If

                End If
            Else
                ' With no parameter, the function receives the selected index as text.
                function_param = current_index.ToString
            End If

            ' The parameter is computed even for functions whose conditions then skip them.
            If fct.conditions.condition_is_satisfied Then
                cls_navigator.execute_function(fct, function_param, Nothing)
            End If

        Next
    End Sub

    Public Overrides Sub do_option()
        Dim fct As cls_function

        For Each fct In domotix_function_option

            'Execute les fonctions avec les parametres
            Dim function_param As String
            If fct.get_param_value.Length > 0 Then
                function_param = fct.get_param_value()
                If fct.get_param_value.StartsWith("list_item") Then
                    ' Here a list_item parameter is looked up without a ContainsKey test, and the
                    ' parameterless case passes current_index as a Short, not as text.
                    function_param = displayed_data.item(current_index).t_info(fct.get_param_value).ToString
                End If
                cls_navigator.execute_function(fct, function_param, Nothing)
            Else
                cls_navigator.execute_function(fct, current_index, Nothing)
            End If

        Next

    End Sub


    'declare toutes les propriétés liées au control
    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)

        ' Every property is published under "screen.<parent>.<name>", the same prefix
        ' declare_methods uses for the methods.
        _current_index = New cls_property_integer("current_index", "screen." & parent_name & "." & name)
        _current_index_from_1 = New cls_property_integer("current_index_from_1", "screen." & parent_name & "." & name)
        ' Starts at 1 so it reads 1 before any item has been selected.
        _current_index_from_1.value = 1
        _item_count = New cls_property_integer("item_count", "screen." & parent_name & "." & name)
        _current_item = New cls_property_hashtable("current_item", "screen." & parent_name & "." & name)
        _displayed_item_count = New cls_property_integer("displayed_item_count", "screen." & parent_name & "." & name)
        current_layout_name = New cls_property_string("current_layout_name", "screen." & parent_name & "." & name)

        current_path = New cls_property_string("current_path", "screen." & parent_name & "." & name)
        current_path.value = ""
        has_more_pages = New cls_property_boolean("has_more_pages", "screen." & parent_name & "." & name)
        is_at_root = New cls_property_boolean("is_at_root", "screen." & parent_name & "." & name)
        ' Starts true, before any path has been visited.
        is_at_root.value = True

        e_properties.add(_current_index)
        e_properties.add(_item_count)
        e_properties.add(_current_item)
        e_properties.add(current_layout_name)
        e_properties.add(_current_index_from_1)
        e_properties.add(_displayed_item_count)

        e_properties.add(current_path)
        e_properties.add(has_more_pages)
        e_properties.add(is_at_root)

    End Sub

#End Region

    'AJOUTE LES METHODES PROPRE A CET OBJET
#Region "méthodes"

    ''' <summary>
    ''' Change l'item selectionné pour sélectionner le nième item, ou le premier si indéfini
    ''' </summary>
    ''' <param name="param_value">index de l'item à sélectionner</param>
    ''' <remarks></remarks>	
    Public Sub select_index(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Non-numeric parameters are ignored, and the selection stays unchanged.
        If IsNumeric(e_param) Then
            current_index = e_param
        End If
    End Sub

    ''' <summary>
    ''' Change l'item selectionné pour sélectionner le suivant
    ''' </summary>
    ''' <param name="param_value"></param>
    ''' <remarks></remarks>
    Public Sub select_next(ByVal e_param As Object, ByVal e_param2 As Object)
        current_index += 1
    End Sub

    ''' <summary>
    ''' Change l'item selectionné pour sélectionner le précédent
    ''' </summary>
    ''' <param name="param_value"></param>
    ''' <remarks></remarks>
    Public Sub select_previous(ByVal e_param As Object, ByVal e_param2 As Object)
        current_index -= 1
    End Sub

    ''' <summary>
    ''' Sélectionne le premier élément de la liste
    ''' </summary>
    ''' <param name="param_value"></param>
    ''' <remarks></remarks>
    Public Sub select_first(ByVal e_param As Object, ByVal e_param2 As Object)
        current_index = 0
    End Sub

    ''' <summary>
    ''' Sélectionne le dernier élément de la liste
    ''' </summary>
    ''' <param name="param_value"></param>
    ''' <remarks></remarks>
    Public Sub select_last(ByVal e_param As Object, ByVal e_param2 As Object)
        If IsNothing(displayed_data) Then Return
        ' On an empty list this assigns -1, which the setter keeps as -1.
        current_index = displayed_data.Count - 1
    End Sub

    ''' <summary>
    ''' Change le layout par sa valeur
    ''' </summary>
    ''' <param name="e_param">Le type</param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub set_layout(ByVal e_param As Object, ByVal e_param2 As Object)
        If TypeOf e_param Is String Then
            Select Case e_param.ToString
                Case "icon"
                    layouts.current_layout_type = cls_enumeration.enum_listview_display_layout.icon
                Case "list"
                    layouts.current_layout_type = cls_enumeration.enum_listview_display_layout.list
                Case "circle"
                    layouts.current_layout_type = cls_enumeration.enum_listview_display_layout.circle
                Case "pyramid"
                    layouts.current_layout_type = cls_enumeration.enum_listview_display_layout.pyramid
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Alterne les types de layouts disponible
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub toggle_layout(ByVal e_param As Object, ByVal e_param2 As Object)
        layouts.select_next_layout()
    End Sub

    Public Sub select_next_page(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Example: at index 0 with 5 items shown and 12 in the list, 0+5 <= 12, so the selection
        ' moves to index 4. If fewer than a page of items lie after the selection, it goes to the
        ' last item.
        If _current_index.value + _displayed_item_count.value <= _item_count.value Then
            current_index = _current_index.value + _displayed_item_count.value - 1
        Else
            current_index = _item_count.value - 1
        End If

    End Sub

    Public Sub select_previous_page(ByVal e_param As Object, ByVal e_param2 As Object)
        If _current_index.value - _displayed_item_count.value >= 0 Then
            ' The selection steps back by one less than a page. At index 10 with 5 shown, it lands
            ' on 6. If fewer than a page of items lie before the selection, it goes to 0.
            current_index = current_index - CShort(_displayed_item_count.value - 1)
        Else
            current_index = 0
        End If
    End Sub

    Public Sub [goto](ByVal e_param As Object, ByVal e_param2 As Object)
        ' previous_path is kept only for a "back" move and is cleared on any other move.
        ' get_bind_parameters sends it to the source.
        previous_path = ""
        ' "0" stands for the top level and is turned into an empty path.
        If e_param.ToString = "0" Then e_param = ""
        If e_param.ToString = "back" Then
            previous_path = current_path.value
            ' Before any goto the stack is empty, and "back" goes to the lock root path (the top
            ' level when none is set).
            e_param = If(path_stack.Count > 0, path_stack.Pop, explorer_lock_root_path).ToString
        Else
            If IsNothing(current_path.value) Then
                ' Each forward move pushes the path being left, with Nothing stored as "", so
                ' "back" can return to it.
                path_stack.Push("") ' add value on stack
            Else
                path_stack.Push(current_path.value)
            End If
        End If
        current_path.value = e_param.ToString
        ' is_at_root is true only when the new path equals the lock root path exactly, as a
        ' string.
        is_at_root.value = (current_path.value = explorer_lock_root_path)
        ' auto traitement de la source
        Dim laSource As String = Me.domotix_source.Replace("{", "").Replace("}", "")
        ZalviVo.cls_binder.bind_property_to_src(laSource, Me, Nothing)


    End Sub
    Public Sub goto_by_position(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(e_param) Then
            [goto](e_param.ToString, Nothing)
        End If
    End Sub

    Public Sub back(ByVal e_param As Object, ByVal e_param2 As Object)
        [goto]("back", Nothing)
    End Sub

    Public Sub set_lock_root_path(ByVal e_param As Object, ByVal e_param2 As Object)
        If Not IsNothing(e_param) Then
            explorer_lock_root_path = e_param.ToString
        End If
    End Sub

    Public Sub select_next_file(ByVal e_param As Object, ByVal e_param2 As Object)
        'cherche vers la fin
        Dim i As Integer
        ' The search runs forward from just after the selection, then from the top. If no item has
        ' list_item_type "file", the selection does not change.
        If current_index < displayed_data.Count - 1 Then
            For i = current_index + 1 To displayed_data.Count - 1
                Dim current_elt As cls_listview_data = displayed_data.item(i)
                If current_elt.t_info.ContainsKey("list_item_type") AndAlso current_elt.t_info("list_item_type").ToString = "file" Then
                    current_index = i
                    Return
                End If
            Next
        End If

        'Si rien on cherche à partir du début
        For i = 0 To displayed_data.Count - 1
            Dim current_elt As cls_listview_data = displayed_data.item(i)
            If current_elt.t_info.ContainsKey("list_item_type") AndAlso current_elt.t_info("list_item_type").ToString = "file" Then
                current_index = i
                Return
            End If
        Next

    End Sub

    Public Sub select_previous_file(ByVal e_param As Object, ByVal e_param2 As Object)

        'cherche vers le début
        Dim i As Integer
        ' This mirrors select_next_file: it searches backward from just before the selection, then
        ' from the end.
        If current_index > 0 Then
            For i = current_index - 1 To 0 Step -1
                Dim current_elt As cls_listview_data = displayed_data.item(i)
                If current_elt.t_info.ContainsKey("list_item_type") AndAlso current_elt.t_info("list_item_type").ToString = "file" Then
                    current_index = i
                    Return
                End If
            Next
        End If

        'Si rien on cherche à partir de la fin
        For i = displayed_data.Count - 1 To 0 Step -1
            Dim current_elt As cls_listview_data = displayed_data.item(i)
            If current_elt.t_info.ContainsKey("list_item_type") AndAlso current_elt.t_info("list_item_type").ToString = "file" Then
                current_index = i
                Return
            End If
        Next
    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        MyBase.declare_methods(e_methods)
        e_methods.add("screen." & parent_name & "." & name & ".select_next", AddressOf Me.select_next, "Sélectionner l'élément suivant", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".select_previous", AddressOf Me.select_previous, "sélectionner l'élément précédent", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".set_layout", AddressOf Me.set_layout, "définir la présentation du lsitview", "nom de la présentation (list, icon...)")

        e_methods.add("screen." & parent_name & "." & name & ".select_first", AddressOf Me.select_first, "sélectionner le premier élément", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".select_last", AddressOf Me.select_last, "sélectionner le dernier élément", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".select_index", AddressOf Me.select_index, "sélectionner le nième élément", "index de l'elt à sélectionner")
        e_methods.add("screen." & parent_name & "." & name & ".toggle_layout", AddressOf Me.toggle_layout, "Sélectionner la présentation suivante", "Aucun")


        e_methods.add("screen." & parent_name & "." & name & ".move_up", AddressOf Me.move_up, "haut", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".move_down", AddressOf Me.move_down, "bas", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".move_left", AddressOf Me.move_left, "gauche", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".move_right", AddressOf Me.move_right, "droite", "Aucun")

        e_methods.add("screen." & parent_name & "." & name & ".ok", AddressOf Me.ok, "ok", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".option", AddressOf Me.[option], "Executer les fonctions liées aux options", "Aucun")

        e_methods.add("screen." & parent_name & "." & name & ".set_filter", AddressOf Me.set_filter, "Filtrer les lignes affichées", "Filtre (nom du critere = valeur)")
        e_methods.add("screen." & parent_name & "." & name & ".clear_filter", AddressOf Me.clear_filter, "Annuler le filtre", "Aucun")

        e_methods.add("screen." & parent_name & "." & name & ".select_next_page", AddressOf Me.select_next_page, "sélectionne la prochaine page", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".select_previous_page", AddressOf Me.select_previous_page, "Filtrer les lignes affichées", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".goto", AddressOf Me.[goto], "Aller à un répertoire spécifique", "chemin du répertoire ou aller")
        e_methods.add("screen." & parent_name & "." & name & ".goto_by_position", AddressOf Me.goto_by_position, "Aller à un répertoire spécifique", "chemin du répertoire ou aller en positions (genre 0\1\2)")
        e_methods.add("screen." & parent_name & "." & name & ".set_lock_root_path", AddressOf Me.set_lock_root_path, "Définir le chemin le plus haut au dessus duquel l'utilisateur ne pourra pas aller", "chemin")
        e_methods.add("screen." & parent_name & "." & name & ".select_next_file", AddressOf Me.select_next_file, "Sélectionne le fichier suivant", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".select_previous_file", AddressOf Me.select_previous_file, "Sélectionne le fichier précdent", "aucun")

        e_methods.add("screen." & parent_name & "." & name & ".back", AddressOf Me.back, "Aller dans le répertoire parent", "aucun")


    End Sub

    Public Overrides Sub do_down()
        move_down(Nothing, Nothing)
    End Sub

    Public Overrides Sub do_left()
        move_left(Nothing, Nothing)
    End Sub

    Public Overrides Sub do_right()
        move_right(Nothing, Nothing)
    End Sub

    Public Overrides Sub do_up()
        move_up(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Fonction de déplacement HAUT
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub move_up(ByVal e_param As Object, ByVal e_param2 As Object)
        ' And does not short-circuit, so the bound test runs even when autonavigate_on_bound is
        ' off, and a current layout must exist. The bound test is given data.Count, the unfiltered
        ' count.
        If autonavigate_on_bound And layouts.get_current_layout.are_you_on_up_bound(current_index, data.Count) Then
            ' At the edge of the layout, focus moves to the neighbouring control instead of moving
            ' the selection.
            cls_navigator.get_active_screen.select_upper_control()
        Else
            current_index = layouts.get_current_layout.move_up(current_index)
        End If
    End Sub

    ''' <summary>
    ''' Fonction de déplacement BAS
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub move_down(ByVal e_param As Object, ByVal e_param2 As Object)
        If autonavigate_on_bound And layouts.get_current_layout.are_you_on_down_bound(current_index, data.Count) Then
            cls_navigator.get_active_screen.select_down_control()
        Else
            current_index = layouts.get_current_layout.move_down(current_index)
        End If
    End Sub

    ''' <summary>
    ''' Fonction de déplacement GAUCHE
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub move_left(ByVal e_param As Object, ByVal e_param2 As Object)
        If autonavigate_on_bound And layouts.get_current_layout.are_you_on_left_bound(current_index, data.Count) Then
            cls_navigator.get_active_screen.select_left_control()
        Else
            current_index = layouts.get_current_layout.move_left(current_index)
        End If
    End Sub

    ''' <summary>
    ''' Fonction de déplacement DROITE
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Sub move_right(ByVal e_param As Object, ByVal e_param2 As Object)
        If autonavigate_on_bound And layouts.get_current_layout.are_you_on_right_bound(current_index, data.Count) Then
            cls_navigator.get_active_screen.select_right_control()
        Else
            current_index = layouts.get_current_layout.move_right(current_index)
        End If

    End Sub

    Public Overrides Sub mouse_move(ByVal e_position As System.Drawing.Point)

        If IsNothing(displayed_data) Then Return
        If displayed_data.Count = 0 Then Return

        'Déplace la selection
        If select_on_hover And (layouts.current_layout_type = cls_enumeration.enum_listview_display_layout.icon Or layouts.current_layout_type = cls_enumeration.enum_listview_display_layout.list) Then
            e_position.Y -= (margin_top + Me.position.Y)
            e_position.X -= (margin_left + Me.position.X)
            Dim index_hover As Integer = layouts.get_current_layout.get_item_index_at_position(e_position, size)
            ' Reassigning only when the index differs keeps hovering over the same item from
            ' refiring the selection-change functions and, with validate_on_index_change, do_ok.
            If index_hover > -1 AndAlso index_hover <> current_index Then
                current_index = index_hover
            End If
        End If
    End Sub

    ''' <summary>
    ''' Effectue la sélection d'un item à partir d'une touche numériquegue
    ''' </summary>
    ''' <param name="e_param"></param>
    ''' <param name="e_param2"></param>
    ''' <remarks></remarks>
    Public Overrides Sub do_number(ByVal e_param As Object, ByVal e_param2 As Object)
        ' Phone-keypad multi-tap. 0 and 1 jump to the first item, and 2–9 cycle through their
        ' letters. t_keys is keyed by strings, so e_param must be a string digit: an Integer, or
        ' any other key, is not found and Chars fails.
        Dim key As String = e_param.ToString

        If key = "0" OrElse key = "1" Then
            MyClass.select_first(Nothing, Nothing)
            Return
        End If

        'Check la dernière touche appuyée
        Dim delta As Integer
        Dim letter As String

        t_keys.Clear()
        t_keys.Add("2", "abc")
        t_keys.Add("3", "def")
        t_keys.Add("4", "ghi")
        t_keys.Add("5", "jkl")
        t_keys.Add("6", "mno")
        t_keys.Add("7", "pqrs")
        t_keys.Add("8", "tuv")
        t_keys.Add("9", "wxyz")

        ' The same key pressed again within 1000 ms moves to the next letter of that key and wraps
        ' around. Pressing "7" four times quickly gives p, q, r, s, and a fifth press gives p
        ' again. A slower press, or a different key, starts over at the first letter.
        delta = System.Environment.TickCount - last_button_time
        last_button_time = System.Environment.TickCount
        If last_button <> "" AndAlso delta < 1000 AndAlso e_param.ToString = last_button Then
            last_button_pos += 1
            If last_button_pos > t_keys(e_param).ToString.Length - 1 Then last_button_pos = 0
            letter = t_keys(e_param).ToString.Chars(last_button_pos)
        Else
            last_button_pos = 0
            letter = t_keys(e_param).ToString.Chars(last_button_pos)

        End If

        MyClass.select_item_from_first_letter(letter)
        last_button = e_param.ToString
    End Sub

    ''' <summary>
    ''' Letter table for do_number. It is cleared and refilled on each keypress.
    ''' </summary>
    Dim t_keys As New Hashtable

    Private Sub select_item_from_first_letter(ByVal e_letter As String)
        'select dans current_data le premier item (ou le selectionned_index class listview) dont le main list item (défini par un attribut cf listview.main_list_item) commence par le premier caractère de e_letter en ne prenant en compte que lui

        If main_list_item = "" Then Return

        ' select_index is given the item's position in displayed_data, not its stored index field
        ' (its position in load order), which differs after filtering or sorting.
        For Each item As cls_listview_data In displayed_data
            ' The item text is lowercased, and t_keys holds only lowercase letters, so the match
            ' ignores case.
            If Not IsNothing(item.t_info(main_list_item)) AndAlso item.t_info(main_list_item).ToString.ToLower.StartsWith(e_letter) Then
                select_index(CType(displayed_data, IList).IndexOf(item), Nothing)
                Return
            End If
        Next
    End Sub

    Public Sub set_filter(ByVal e_param As Object, ByVal e_param2 As Object)
        filter = e_param.ToString

        apply_filter()
        select_index(0, Nothing)
        has_changes = True
    End Sub
    Public Sub clear_filter(ByVal e_param As Object, ByVal e_param2 As Object)
        ' This copies data without clearing filter. The next apply_filter, for example when new
        ' data arrives, filters again with the old criteria.
        displayed_data = data.Clone
        select_index(0, Nothing)
        has_changes = True
    End Sub


    Private Sub apply_filter()


        ' Without a filter, displayed_data is the same object as data, not a copy. Sorting and
        ' item swaps then change data itself. With a filter, data stays untouched and only the
        ' clone is changed.
        displayed_data = MyClass.data
        ' Nothing compares equal to "" for VB strings, so an unset filter also skips this block.
        If filter <> "" Then
            Dim filters As New col_filter(filter)
            ' hide_files, hide_folders and show_return only decide whether a filtered copy is
            ' made. Which items are removed is decided by col_filter alone.
            If filters.Count > 0 Or hide_files Or hide_folders Or show_return = False Then

                displayed_data = MyClass.data.Clone
                Dim i As Integer
                ' Items are removed from the end backwards so RemoveAt does not shift the
                ' positions still to be tested.
                For i = displayed_data.Count - 1 To 0 Step -1
                    If filters.test_item(displayed_data.item(i).t_info) = False Then
                        displayed_data.RemoveAt(i)
                    End If
                Next
            End If
        End If
        ' item_count counts the items left after filtering, not the loaded items. Paging relies on
        ' this value.
        _item_count.value = displayed_data.Count

        ' Any sort_order other than "ascending", including an empty one, sorts descending.
        If sort_enabled Then
            'Effectue le tri
            displayed_data.sort(sort_property, IIf(sort_order = "ascending", SortOrder.Ascending, SortOrder.Descending))
        End If
    End Sub
    Public Overrides Function get_xml_name() As String
        Return "listview"
    End Function

    Public Overrides Sub on_after_draw()
        MyBase.on_after_draw()
        layouts.get_current_layout.on_after_draw()
    End Sub

    Public Overrides Function get_bind_parameters() As DomotixTools.col_sh_data
        Dim result As New DomotixTools.col_sh_data
        ' envoi de la source du current path s'il y en a une
        result.add("current_path", IIf(Not IsNothing(current_path.value), current_path.value, ""))
        result.add("hide_files", hide_files)
        result.add("hide_folders", hide_folders)
        result.add("show_return", show_return)
        result.add("hide_roots", hide_roots)
        result.add("lock_root_path", explorer_lock_root_path)
        result.add("previous_path", previous_path)
        result.add("id", target_id)
        Return result
    End Function

#End Region

End Class
