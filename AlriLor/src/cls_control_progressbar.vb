''' <summary>
''' Control ProgressBar
''' </summary>
Public Class cls_control_progressbar : Inherits cls_control

#Region " Variables "

    ''' <summary>Valeur minimale</summary>
    Public min As Integer = 0
    ''' <summary>Valeur maximale</summary>
    Public max As Integer = 100

    ''' <summary>Objet Domotix lié à la valeur actuelle du control</summary>
    Public _value As ZalviVo.DomotixProperties.cls_property_integer

    ''' <summary>Image du background de la progressbar</summary>
    Public img_background As Drawing.Image
    ''' <summary>Image de la partie remplie de la control</summary>
    Public img_progress As Drawing.Image
    ''' <summary>Image du curseur de la bar</summary>
    Public img_cursor As Drawing.Image

    Public margin_top As Short
    Public margin_left As Short
    Public margin_right As Short
    Public margin_bottom As Short

    ''' <summary>Indique si une interaction via l'interface est autorisee</summary>
    Private enable_user_changes As Boolean = False

#End Region

#Region " Proprietes "

    ''' <summary>
    ''' Reads and writes go through the bound property, so declare_properties must run before value
    ''' is used.
    ''' </summary>
    Public Property value() As Integer
        Get
            Return _value.value
        End Get
        Set(ByVal e_value As Integer)
            _value.value = e_value
            has_changes = True
        End Set
    End Property

#End Region

    '--------------------------------------------------------------------------------
    '% v0.9.0 20070814
    '--------------------------------------------------------------------------------

#Region " Init, Load, Release et Reset "

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)

        Me.interact_on_mouse_move = False
        Me.interact_on_clic = True
        Me.transform_boolean_src_to_text = True
    End Sub

    ''' <summary>
    ''' Does nothing unless enable_user_changes was set to "1" in the skin.
    ''' </summary>
    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)
        '---------- Sortie prématurée

        'Si on n'est pas autorisé à interagir sur le controle on sort
        If Me.enable_user_changes = False Then Exit Sub

        '---------- Calcul de la valeur stockée

        'On calcule le pourcentage atteind (0 à 100%)
        Me._value.value = (e_position.X / Me.size.Width) * 100

        '---------- Traitement lié au clic

        For Each cfunction As cls_function In Me.domotix_function_validate
            ' Without a parameter formula the function gets the integer value; otherwise each
            ' "{value}" in the formula is replaced by it.
            If cfunction.param_formule = "" Then
                cls_navigator.execute_function(cfunction, Me.value, Nothing)
            Else
                cls_navigator.execute_function(cfunction, cfunction.get_param_value.Replace("{value}", Me.value.ToString), Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws nothing, including the common part, while the display conditions are unmet.
    ''' </summary>
    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        '---------- Sortie prématurée

        If Not Me.conditions.condition_is_satisfied Then Exit Sub

        '---------- Déclarations et initialisation

        Dim drawing_width As Integer = e_area.Width - Me.margin_right - Me.margin_left

        '---------- Dessin du background

        If Not IsNothing(Me.img_background) Then
            e_g.DrawImage(Me.img_background, e_area.X, e_area.Y, e_area.Width, e_area.Height)
        End If

        '---------- Dessin de la barre de progression

        If Not IsNothing(Me.img_progress) Then
            ' The fill width is drawing_width x value / max, so max must not be 0. Example: 200 x
            ' 25 / 100 gives a 50 px fill.
            e_g.DrawImage(Me.img_progress, _
                          e_area.X + Me.margin_left, e_area.Y + Me.margin_top, _
                          CInt(drawing_width * (Me.value / Me.max)), e_area.Height - (Me.margin_top + Me.margin_bottom))
        End If

        '---------- Dessin du curseur

        If Not IsNothing(Me.img_cursor) Then
            ' The cursor is centred on the end of the fill and spans the full area height,
            ' ignoring the vertical margins.
            e_g.DrawImage(Me.img_cursor, _
                          e_area.X + Me.margin_left + CInt(drawing_width * (Me.value / Me.max) - (Me.img_cursor.Width / 2)), e_area.Y, _
                          Me.img_cursor.Width, e_area.Height)
        End If

        '---------- Dessin commun

        MyBase.draw(e_g, e_area)
    End Sub

    ''' <summary>
    ''' Image paths are relative to the skin's XML directory.
    ''' </summary>
    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        '---------- Init

        MyBase.init_from_node(e_node, e_xml_dir)

        '---------- Lecture des images

        If Not IsNothing(e_node.Attributes("bar")) Then Me.img_progress = DomotixTools.cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("bar").Value, True)
        If Not IsNothing(e_node.Attributes("cursor")) Then Me.img_cursor = DomotixTools.cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("cursor").Value, True)
        If Not IsNothing(e_node.Attributes("background")) Then Me.img_background = DomotixTools.cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("background").Value, True)

        '---------- Correction de la valeur

        If Not IsNothing(e_node.Attributes("enable_user_changes")) Then Me.enable_user_changes = e_node.Attributes("enable_user_changes").Value = "1"

        '---------- Lecture des marges

        For Each cnode As System.Xml.XmlNode In e_node.ChildNodes
            If cnode.Name.ToLower = "progress_margin" Then
                If Not IsNothing(cnode.Attributes("top")) Then Me.margin_top = CShort(cnode.Attributes("top").Value)
                If Not IsNothing(cnode.Attributes("left")) Then Me.margin_left = CShort(cnode.Attributes("left").Value)
                If Not IsNothing(cnode.Attributes("right")) Then Me.margin_right = CShort(cnode.Attributes("right").Value)
                If Not IsNothing(cnode.Attributes("bottom")) Then Me.margin_bottom = CShort(cnode.Attributes("bottom").Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pas de scrolling à la souris
    ''' </summary>
    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)
    End Sub

    Public Overrides Sub on_resize() : End Sub

    ''' <summary>
    ''' The three images are owned by this control and released here.
    ''' </summary>
    Public Overrides Sub Dispose()
        If Not IsNothing(Me.img_background) Then
            Me.img_background.Dispose()
            Me.img_background = Nothing
        End If

        If Not IsNothing(Me.img_cursor) Then
            Me.img_cursor.Dispose()
            Me.img_cursor = Nothing
        End If

        If Not IsNothing(Me.img_progress) Then
            Me.img_progress.Dispose()
            Me.img_progress = Nothing
        End If
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)

        If Not IsNothing(e_value) Then
            ' Only Integer values move the bar; other types, such as strings, are ignored.
            If TypeOf (e_value) Is Integer Then Me.value = CInt(e_value)
        End If
    End Sub

    Public Overrides Sub on_deplacement() : End Sub

#End Region

    '--------------------------------------------------------------------------------
    '%% Méthodes Domotix
    '--------------------------------------------------------------------------------

#Region " Propriétés "

    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        ' Exposed as property "value" under "screen.<parent>.<name>".
        Me._value = New ZalviVo.DomotixProperties.cls_property_integer("value", _
                                                                                "screen." & Me.parent_name & "." & Me.name)
        e_properties.add(Me._value)
    End Sub

#End Region

    '--------------------------------------------------------------------------------
    '%% Misc
    '--------------------------------------------------------------------------------

#Region " Misc "

    Public Overrides Function get_xml_name() As String
        Return "progressbar"
    End Function

#End Region

#Region " OK management "

    Public Overrides Sub do_ok() : End Sub

#End Region

End Class
