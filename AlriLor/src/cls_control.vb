Imports System.Xml
Imports ZalviVo


''' <summary>
''' Base class for every skin control. A derived class supplies input handling, layout reactions,
''' its XML name, ok handling and Dispose.
''' </summary>
Public MustInherit Class cls_control
    Implements System.IDisposable, i_bindable_target

    ''' <summary>
    ''' Shared counter. Ids start at 0 and follow creation order.
    ''' </summary>
    Public Shared id_sequence As Integer = 0
    Public zorder As Short
    ''' <summary>
    ''' -1 means the control has no place in the navigation order.
    ''' </summary>
    Public index As Short = -1 'utiliser pour la navigation
    Public id As Integer
    ''' <summary>
    ''' Starts True so the first draw happens.
    ''' </summary>
    Private _has_changes As Boolean = True
    Public Property has_changes() As Boolean
        Get
            Return _has_changes
        End Get
        Set(ByVal Value As Boolean)
            _has_changes = Value
            ' Only True raises the event. Clearing the flag is silent.
            If Value = True Then
                RaiseEvent evt_has_changes()
            End If
        End Set
    End Property
    Public selection_direction As cls_enumeration.enum_control_navigation_direction = cls_enumeration.enum_control_navigation_direction.none
    Public transform_boolean_src_to_text As Boolean = False
    Public parent_name As String
    Public type As cls_control.enum_control_type = cls_control.enum_control_type.gdi
    Public template As String
    Public WithEvents conditions As New col_condition ' collection de condition: + ou - de condition en et
    Public screen As cls_screen
    Public breathe As Boolean = False
    ''' <summary>
    ''' The sign flips at each end of the breathing range.
    ''' </summary>
    Private breathe_coef As Integer = 2
    Protected breathe_value As Integer

    Private Const breath_max As Integer = 10

    Private Shared _skin_mode_font As Font
    Private ReadOnly Property skin_mode_font() As Font
        Get
            ' Created once and shared by every control.
            If IsNothing(_skin_mode_font) Then _skin_mode_font = New System.Drawing.Font("arial", 8, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
            Return _skin_mode_font
        End Get
    End Property

    Private _name As String
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
            ' This runs from the base constructor, before a derived class's field initializers and
            ' constructor body. An override must not depend on them.
            declare_properties(properties)
        End Set
    End Property

    ' ---borders
    Private border_display As Boolean = False
    Private border_color As Color = Color.Black
    Private border_size As Integer = 2


    ' --- methods
    Public methods As New ZalviVo.DomotixMethods.col_methods
    Public properties As New ZalviVo.DomotixProperties.col_properties

    ' ---domotix
    Private _domotix_source As String

    Public domotix_function_validate As New col_function
    Public domotix_function_option As New col_function
    Public domotix_function_onfocus As New col_function

    Private _h_sources As New col_source
    Public Property h_sources() As col_source Implements i_bindable_target.h_sources
        Get
            Return _h_sources
        End Get
        Set(ByVal Value As col_source)
            _h_sources = Value
        End Set
    End Property

    Private _size As New System.Drawing.Size
    Private _position As New System.Drawing.Point
    Public formule_top, formule_left, formule_width, formule_height As String
    Public can_focus As Boolean = False
    Private _has_focus As Boolean = False
    Public is_animated As Boolean = False
    Public interact_on_clic As Boolean = False
    Public interact_on_mouse_move As Boolean = False
    Public interact_on_mouse_scroll As Boolean = False
    Private _mouse_is_on_me As Boolean = False

    Public Event evt_has_changes()


    Public Function point_is_on_me(ByVal e_point As Point) As Boolean
        ' Both edges are inclusive. A control 10 wide at X 0 accepts X from 0 to 10.
        If (e_point.X >= position.X And e_point.X <= (position.X + size.Width)) Then
            If (e_point.Y >= position.Y And e_point.Y <= (position.Y + size.Height)) Then
                Return True
            End If
            Return False
        End If
        Return False
    End Function

    '***************************************************
    ' proprietes


    ''' <summary>
    ''' Définir l'endronit ou le control est bindé sur le skin ou sur le theme
    ''' </summary>
    Public Property domotix_source() As String
        Get
            Return _domotix_source
        End Get
        Set(ByVal Value As String)
            _domotix_source = Value
            ' The old source's keys are removed; the conditions' keys are registered again, since a
            ' condition whose source is not listed is skipped during evaluation and counts as
            ' satisfied.
            h_sources.Clear()
            For Each l_condition As cls_condition In conditions
                register_source_keys(l_condition.expression)
            Next
            register_source_keys(domotix_source)
        End Set
    End Property

    ''' <summary>
    ''' Registers each {key} of e_text as a source: "{a} and {a}{b}" registers a and b once each.
    ''' Values start as "", which evaluation treats as null.
    ''' </summary>
    Private Sub register_source_keys(ByVal e_text As String)
        Dim l_regex As New System.Text.RegularExpressions.Regex("{([^}]*)}", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If l_regex.IsMatch(e_text) Then
            Dim l_match As System.Text.RegularExpressions.Match
            Dim l_key As String
            For Each l_match In l_regex.Matches(e_text)
                l_key = l_match.Groups(1).Value
                If Not h_sources.Contains(l_key) Then
                    h_sources.add(l_key, "")
                End If
            Next
        End If
    End Sub

    Public Property size() As Size
        Get
            Return _size
        End Get
        Set(ByVal Value As Size)
            ' on_resize runs and a redraw is requested only when the size really changes.
            If Not Value.Equals(_size) Then
                _size = Value
                Me.on_resize()
                has_changes = True
            End If
        End Set
    End Property

    Public Property position() As Point
        Get
            Return _position
        End Get
        Set(ByVal Value As Point)
            If Not Value.Equals(_position) Then
                If Not Value.Equals(_position) Then
                    _position = Value
                    Me.on_deplacement()
                    has_changes = True
                End If
            End If
        End Set
    End Property

    Public Property has_focus() As Boolean
        Get
            Return _has_focus
        End Get
        Set(ByVal Value As Boolean)
            If _has_focus <> Value Then
                _has_focus = Value
                has_changes = True
                ' onfocus functions run only on the transition into focus.
                If _has_focus = True Then
                    cls_navigator.execute_functions(domotix_function_onfocus, Nothing)
                End If

            End If

        End Set
    End Property

    Public Property mouse_is_on_me() As Boolean
        Get
            Return _mouse_is_on_me
        End Get
        Set(ByVal Value As Boolean)
            ' A redraw is requested even when the value does not change, so every mouse move asks
            ' for one.
            _mouse_is_on_me = Value
            has_changes = True
        End Set
    End Property

    '********************************************
    ' constructeur

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        ' parent_name and name must be set before declare_methods, because method keys are built
        ' from them.
        parent_name = e_parent_name
        screen = e_screen
        Me.name = e_name
        id = id_sequence
        ' The id is taken before declare_methods, so the id already belongs to this control.
        id_sequence += 1
        declare_methods(methods)
    End Sub

    Public MustOverride Sub click(ByVal e_position As System.Drawing.Point)
    Public MustOverride Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)
    Public MustOverride Sub on_resize()
    Public MustOverride Sub on_deplacement()
    Public MustOverride Function get_xml_name() As String

    Public Overridable Sub init_from_node(ByVal e_node As XmlNode, ByVal e_xml_dir As String)
        ' The template is applied first and recursively, using the skin path as its directory. The
        ' node's own settings then override scalar values. Conditions and functions from both are
        ' added together.
        If Not IsNothing(e_node.Attributes("template")) Then
            template = e_node.Attributes("template").Value
            Dim l_template As cls_template = cls_skin_manager.current_skin.templates.get_item_by_name(template)
            If Not IsNothing(l_template) Then
                init_from_node(l_template.node, cls_skin_manager.current_skin.path)
            Else
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de charger le template " & template)
            End If
        End If

        If Not IsNothing(e_node.Attributes("breathe")) Then
            ' Only "1" turns breathing on. Any other value turns it off.
            breathe = (e_node.Attributes("breathe").Value = "1")
        End If

        For Each l_child As XmlNode In e_node.ChildNodes
            Select Case l_child.Name.ToLower
                Case "conditions"
                    For Each l_child_child As XmlNode In l_child.ChildNodes
                        If l_child_child.Name.ToLower = "condition" Then
                            ' The expression and equal attributes are required. A missing one
                            ' throws, and the exception is not caught here.
                            Dim l_condition As New cls_condition(l_child_child.Attributes("expression").Value, l_child_child.Attributes("equal").Value)
                            If Not IsNothing(l_child_child.Attributes("reverse")) Then l_condition.reverse = (l_child_child.Attributes("reverse").Value = "1")
                            conditions.add(l_condition)
                            ' Source keys from the expression are registered so
                            ' update_my_information can store their values.
                            register_source_keys(l_condition.expression)
                        End If
                    Next
                Case "ctrl_border"
                    border_display = True
                    ' A non-numeric size throws InvalidCastException.
                    border_size = CType(l_child.Attributes("size").Value, Integer)
                    border_color = cls_skin_tools.get_color(l_child.Attributes("color").Value)
                Case "position"
                    ' Position formulas are kept as text here.
                    If Not IsNothing(l_child.Attributes("top")) Then formule_top = l_child.Attributes("top").Value
                    If Not IsNothing(l_child.Attributes("left")) Then formule_left = l_child.Attributes("left").Value
                    If Not IsNothing(l_child.Attributes("width")) Then formule_width = l_child.Attributes("width").Value
                    If Not IsNothing(l_child.Attributes("height")) Then formule_height = l_child.Attributes("height").Value
                    If Not IsNothing(l_child.Attributes("zorder")) Then zorder = CShort(l_child.Attributes("zorder").Value)
                    ' Both attributes are read only when can_focus is already True before this
                    ' node is read. In effect the attribute can only turn focus off.
                    If Not IsNothing(l_child.Attributes("index")) And can_focus Then index = CShort(l_child.Attributes("index").Value)
                    If Not IsNothing(l_child.Attributes("can_focus")) And can_focus Then can_focus = (l_child.Attributes("can_focus").Value = "1")
                Case "domotix_functions"
                    For Each l_child_function As XmlNode In l_child.ChildNodes
                        ' The event attribute is required. Unknown event names are ignored.
                        Select Case l_child_function.Attributes("event").Value
                            Case "validate"
                                Dim l_function As cls_function = cls_function.create_from_node(l_child_function, e_xml_dir)
                                domotix_function_validate.add(l_function)
                            Case "option"
                                Dim l_function As cls_function = cls_function.create_from_node(l_child_function, e_xml_dir)
                                domotix_function_option.add(l_function)
                            Case "onfocus"
                                Dim l_function As cls_function = cls_function.create_from_node(l_child_function, e_xml_dir)
                                domotix_function_onfocus.add(l_function)
                        End Select
                    Next
                Case "domotix_source"
                    If Not IsNothing(l_child.Attributes("value")) Then
                        Dim l_value As String = l_child.Attributes("value").Value
                        ' Order matters: $mypath becomes the XML directory, and the two characters
                        ' \n become a line break. Translation comes next, then the setter extracts
                        ' the source keys.
                        l_value = l_value.Replace("$mypath", e_xml_dir)
                        l_value = l_value.Replace("\n", ControlChars.NewLine)
                        l_value = translate(l_value)
                        domotix_source = l_value
                    End If
            End Select
        Next
    End Sub

    Public Overridable Sub mouse_move(ByVal e_position As System.Drawing.Point)
        mouse_is_on_me = True
    End Sub

    Public Overridable Sub reset()

    End Sub

    Public Overridable Sub do_option()

    End Sub
#Region " Publics"
    Public Overridable Sub [option](ByVal e_param As Object, ByVal e_param2 As Object)      'par defaut le control ne interargit pas avec l'option
        do_option()
    End Sub

    Public Function get_control_area() As Rectangle
        Return New Rectangle(position.X, position.Y, size.Width, size.Height)
    End Function

    Public Overridable Sub draw(ByVal e_g As Graphics, ByVal e_area As Rectangle)
        ' le on_draw est sensé gerer lui meme son re dessin bien que dans la pratique il n'est pas forcement aisé de verifier si il y a un chagnement graphique a refaire ou pas
        has_changes = False

        ' has_changes was already cleared above, so a hidden control is not redrawn until
        ' something sets the flag again.
        If Not conditions.condition_is_satisfied Then
            Exit Sub
        End If


        'dessin de la border si existante
        If border_display And border_size > 0 Then
            e_g.DrawRectangle(New Pen(border_color, border_size), e_area)
        End If
        'mode skin
        If cls_parameter.skin_mode.value Then
            ' Seeding with the id gives each control the same colour on every draw. Each component
            ' falls in 0 to 253.
            Dim l_random_object As New Random(Me.id)
            Dim l_random_color As Color = Color.FromArgb(l_random_object.Next(0, 254), l_random_object.Next(0, 254), l_random_object.Next(0, 254))
            ' The name is drawn in the inverted colour for contrast. For example, (10,200,50)
            ' gives (245,55,205).
            Dim l_random_inverted_color As Color = Color.FromArgb(255 - l_random_color.R, 255 - l_random_color.G, 255 - l_random_color.B)
            e_g.DrawRectangle(New System.Drawing.Pen(l_random_color, 2), e_area)
            If Not name = "" Then
                ' The label is placed in the bottom-right corner inside the area.
                Dim l_size As SizeF = e_g.MeasureString(name, skin_mode_font, 999)
                e_g.FillRectangle(New SolidBrush(l_random_color), e_area.X + e_area.Width - l_size.Width, e_area.Y + e_area.Height - l_size.Height, l_size.Width, l_size.Height)
                e_g.DrawString(name, skin_mode_font, New SolidBrush(l_random_inverted_color), e_area.X + e_area.Width - l_size.Width, e_area.Y + e_area.Height - l_size.Height)
            End If
        End If


    End Sub

    Public Overridable Sub update_my_information(ByVal e_name As String, ByRef e_value As Object) Implements i_bindable_target.update_my_information      ' mise à jour des sources de données par des events ou demande directe
        ' When the flag is set, a Boolean is stored as "Oui" or "Non", so conditions must compare
        ' against those words.
        If TypeOf e_value Is Boolean And transform_boolean_src_to_text Then
            ' e_name must already be a registered source key.
            h_sources.item(e_name).value = IIf(CType(e_value, Boolean), "Oui", "Non")
        Else
            h_sources.item(e_name).value = e_value
        End If
        Dim l_satisfied As Boolean = conditions.evaluate_conditions(h_sources)
        ' A redraw is requested only when the condition result flips. The property below then
        ' raises the change event.
        If l_satisfied <> conditions.condition_is_satisfied Then
            has_changes = True
        End If
        conditions.condition_is_satisfied = l_satisfied
    End Sub

    Public Overridable Sub bind(ByVal e_source As String, ByVal e_target As i_bindable_target)   ' uniquement pour le jour source il est necessaire de declarer un binding
        properties.add_property_handler(e_source, e_target, Nothing)
    End Sub
#End Region

#Region " exec"
#Region " Method calling"
    Public Sub execute_method(ByVal e_method_name As String, ByVal e_param As String, ByVal e_param2 As String)
        If methods.does_method_exists(e_method_name) Then
            ' Unknown method names are ignored.
            methods.get_item_from_name(e_method_name).method.Invoke(e_param, e_param2)
        End If
    End Sub
    Public Overridable Sub declare_methods(ByRef e_methods As ZalviVo.DomotixMethods.col_methods)
        ' Keys take the form screen.<parent_name>.<name>.ok.
        e_methods.add("screen." & parent_name & "." & name & ".ok", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf ok), "ok", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".do_number", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf do_number), "Simuler un chiffre", "Chiffre")
        e_methods.add("screen." & parent_name & "." & name & ".option", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf [option]), "Afficher les options", "Aucun")
        e_methods.add("screen." & parent_name & "." & name & ".set_source", New ZalviVo.DomotixMethods.cls_method.dlg_method(AddressOf set_source), "Définir la source du control", "source")
    End Sub
    Private Sub set_source(ByVal e_param As Object, ByVal e_param2 As Object)
        ' The new source is parsed first. Then the control is rebound to the source and to the
        ' screen sources.
        domotix_source = e_param.ToString ' dans la methode permettant de reinitialiser la source on reinitialise la matrice d'operation aussi
        cls_binder.bind_control_to_src(Me)
        cls_navigator.bind_controls_to_screen_source(Me)
    End Sub

    Public Sub ok(ByVal e_param As Object, ByVal e_param2 As Object)
        do_ok()
    End Sub

    Public MustOverride Sub do_ok()
    Public Overridable Sub do_left()

    End Sub

    Public Overridable Sub do_right()

    End Sub

    Public Overridable Sub do_up()

    End Sub

    Public Overridable Sub do_down()

    End Sub

    Public Overridable Sub do_number(ByVal e_param As Object, ByVal e_param2 As Object)
    End Sub

#End Region

    Public Overridable Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)

    End Sub

    ' ssub classe de comparaison
    Public Class cls_sort_by_zorder
        Implements System.Collections.IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim l_control1, l_control2 As cls_control
            l_control1 = CType(x, cls_control)
            l_control2 = CType(y, cls_control)
            If l_control1.zorder = l_control2.zorder Then
                Return 0
            ElseIf l_control1.zorder > l_control2.zorder Then
                ' Sorts by descending zorder, so zorder 5 comes before zorder 2.
                Return -1
            ElseIf l_control1.zorder < l_control2.zorder Then
                Return 1
            End If
        End Function
    End Class

    Public Enum enum_control_type As Integer
        gdi = 0
        windows = 1
    End Enum

    Protected Function translate(ByVal e_text As String) As String
        If IsNothing(e_text) Then Return e_text
        ' The match is greedy. In "#a# x #b#" it captures "a# x #b". Only the first match is
        ' replaced.
        Dim l_regex As New System.Text.RegularExpressions.Regex("#(.*)#")
        Dim l_match As System.Text.RegularExpressions.Match = l_regex.Match(e_text)
        If l_match.Success Then
            Dim l_text As String = DomotixTools.cls_translation.get_translation("skin", l_match.Groups(1).Value, New String() {})
            If l_text <> e_text Then
                e_text = e_text.Replace(l_match.Groups(0).Value, l_text)
            End If
        End If
        Return e_text
    End Function


    Public Overridable Sub on_after_draw()

        If breathe = True Then
            ' With step 2 from 0, the value climbs 2, 4, up to 10, then falls back to 0 and
            ' repeats. Each step requests a redraw.
            breathe_value += breathe_coef
            If breathe_value >= breath_max Then breathe_coef = -breathe_coef
            If breathe_value <= 0 Then breathe_coef = -breathe_coef
            has_changes = True
        End If
    End Sub

    Public Overridable Function get_bind_parameters() As DomotixTools.col_sh_data Implements i_bindable_target.get_bind_parameters
        Dim l_sh_data As New DomotixTools.col_sh_data
        ' The only bind parameter is the control id.
        l_sh_data.add(New DomotixTools.cls_sh_data("id", target_id))
        Return l_sh_data
    End Function
    '**************************************
    ' binder code
    Public ReadOnly Property target_id() As Integer Implements i_bindable_target.target_id
        Get
            Return id
        End Get
    End Property

#End Region

#Region " condition"

    Private Sub conditions_evt_condition_is_satisfied_changes(ByVal e_value As Boolean) Handles conditions.evt_condition_is_satisfied_changes
        handler_condition_changes(e_value)
    End Sub

    ''' <summary>
    ''' Called on every change in condition result. The default does nothing.
    ''' </summary>
    Protected Overridable Sub handler_condition_changes(ByVal e_value As Boolean)

    End Sub
#End Region

#Region " Interface IDisposable"
    ' IMPORTANT : l'interface IDisposable oblige a surcharger la methode Dispose()
    ' declarer ici la methode Dispose dans l'heritage fera traverser la creation de l'interface jusqu'aux classes enfants
    ' lors d'un heritage de class precisez le mot cle: overrides derriere le mot clé "public" ou "private"
    Public MustOverride Overloads Sub Dispose() Implements System.IDisposable.Dispose

#End Region

End Class
