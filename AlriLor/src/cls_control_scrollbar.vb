''' <summary>
''' Affiche un scrollbar : Images en fond, de la position de la liste visible à l'écran, du curseur représentant la position relative dans la liste
''' </summary>
Public Class cls_control_scrollbar : Inherits cls_control

#Region " Variables "

    ''' <summary>Image d'arrière plan du scrollbar</summary>
    Private img_back As Drawing.Image

    ''' <summary>Curseur du scrollbar</summary>
    Private img_cursor As Drawing.Image

    ''' <summary>Source dynamique de la position du scrollbar</summary>
    Private src_position As String
    ''' <summary>Source dynamique du nombre d'items</summary>
    Private src_count As String
    ''' <summary>Source dynamique du nombre d'items affichés à l'écran</summary>
    Private src_displayed_item_count As String

    ''' <summary>
    ''' Computed in draw and read by click. Until the first draw both are 0, so any click below the
    ''' top edge runs the down functions.
    ''' </summary>
    Private curseur_height As Integer
    Private curseur_top As Integer

    ''' <summary>Fonctions exécutées lors d'un clic au-dessus du curseur</summary>
    Public domotix_function_up As New col_function
    ''' <summary>Fonctions exécutées lors d'un clic en dessous du curseur</summary>
    Public domotix_function_down As New col_function

#End Region

#Region " Init, Load, Release et Reset "

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)

        Me.interact_on_clic = True
        Me.interact_on_mouse_move = False
        Me.interact_on_mouse_scroll = True
        Me.is_animated = False
        Me.can_focus = False

        Me.transform_boolean_src_to_text = True
    End Sub

    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)

        '---------- Chargement des images

        If Not IsNothing(e_node.Attributes("back_img")) AndAlso e_node.Attributes("back_img").Value <> "" Then Me.img_back = DomotixTools.cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("back_img").Value, True)
        If Not IsNothing(e_node.Attributes("cursor_img")) AndAlso e_node.Attributes("cursor_img").Value <> "" Then Me.img_cursor = DomotixTools.cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("cursor_img").Value, True)

        '---------- Chargement des sources et des fonctions

        Dim cnode As System.Xml.XmlNode
        Dim function_up As cls_function
        Dim function_down As cls_function

        For Each cnode In e_node.ChildNodes
            Select Case cnode.Name.ToLower
                Case "position_source"
                    ' Braces are stripped so the name matches the h_sources key; the node must
                    ' carry a value attribute. The source is registered empty if it is new.
                    Me.src_position = cnode.Attributes("value").Value.Replace("{", "").Replace("}", "")
                    If Not h_sources.contains(Me.src_position) Then h_sources.add(Me.src_position, "")
                Case "count_source"
                    Me.src_count = cnode.Attributes("value").Value.Replace("{", "").Replace("}", "")
                    If Not h_sources.contains(Me.src_count) Then h_sources.add(Me.src_count, "")
                Case "displayed_item_count_source"
                    Me.src_displayed_item_count = cnode.Attributes("value").Value.Replace("{", "").Replace("}", "")
                    If Not h_sources.contains(Me.src_displayed_item_count) Then h_sources.add(Me.src_displayed_item_count, "")
                Case "domotix_functions"
                    For Each ccnode As System.Xml.XmlNode In cnode.ChildNodes
                        ' Each function node needs event and value attributes; events other than
                        ' "up" and "down" are ignored.
                        Dim e_event As String = ccnode.Attributes("event").Value
                        If e_event = "up" Then
                            function_up = New cls_function
                            function_up.name = ccnode.Attributes("value").Value
                            function_up.[event] = cls_enumeration.enum_function_event.up
                            If Not IsNothing(ccnode.Attributes("param")) Then
                                function_up.param_formule = ccnode.Attributes("param").Value
                            End If

                            Me.domotix_function_up.add(function_up)
                        ElseIf e_event = "down" Then
                            function_down = New cls_function
                            function_down.name = ccnode.Attributes("value").Value
                            function_down.[event] = cls_enumeration.enum_function_event.down
                            If Not IsNothing(ccnode.Attributes("param")) Then
                                function_down.param_formule = ccnode.Attributes("param").Value
                            End If

                            Me.domotix_function_down.add(function_down)
                        End If
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' A click above the cursor runs the up functions and one below it runs the down functions; a
    ''' click on the cursor itself does nothing.
    ''' </summary>
    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)
        '---------- Traitement du clic

        If e_position.Y < Me.curseur_top Then
            For Each cfunc As cls_function In Me.domotix_function_up
                cls_navigator.execute_function(cfunc, Nothing, Nothing)
            Next
        End If

        If e_position.Y > Me.curseur_top + Me.curseur_height Then
            For Each cfunc As cls_function In Me.domotix_function_down
                cls_navigator.execute_function(cfunc, Nothing, Nothing)
            Next
        End If
    End Sub

    Public Overrides Sub Dispose() : End Sub

    Public Overrides Sub on_deplacement() : End Sub

    Public Overrides Sub on_resize() : End Sub

    ''' <summary>
    ''' Callback pour le scrolling de la souris
    ''' </summary>
    ''' <param name="e_position">Position du curseur sur la fenetre</param>
    ''' <param name="e_delta">Sens de scrolling : + = up, - = down </param>
    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short) : End Sub

    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        '---------- Sortie prématurée

        If Not Me.conditions.condition_is_satisfied Then Exit Sub

        '---------- Lecture des infos dynamiques

        Dim displayed_item_count As Integer
        Dim position As Integer
        Dim item_count As Integer

        ' A missing or non-numeric source abandons the whole draw silently.
        Try
            position = CInt(Me.h_sources.item(Me.src_position).value)
            item_count = CInt(Me.h_sources.item(Me.src_count).value)
            displayed_item_count = CInt(Me.h_sources.item(Me.src_displayed_item_count).value)
        Catch ex As Exception
            Exit Sub
        End Try

        ' Nothing is drawn for an empty list or when every item already fits on screen.
        If item_count = 0 Then Exit Sub
        If displayed_item_count >= item_count Then Exit Sub

        '---------- Dessin du back

        If Not IsNothing(Me.img_back) Then e_g.DrawImage(Me.img_back, e_area)

        '---------- Calcul de la position du curseur

        'Taille du curseur
        If displayed_item_count <= item_count Then
            ' Cursor height is proportional to the visible share and position is a 0-based index.
            ' Example: area 300 high, 10 of 40 items gives height 75, and position 39 gives top 39
            ' x 225 / 39 = 225, the bottom.
            Me.curseur_height = CInt(displayed_item_count * e_area.Height / item_count)
            Me.curseur_top = CInt(position * (e_area.Height - curseur_height) / (item_count - 1))
        Else
            Me.curseur_top = 0
            Me.curseur_height = e_area.Height
        End If

        ' Keeps the cursor inside the area when position goes past the last index.
        If Me.curseur_top + Me.curseur_height > e_area.Height Then Me.curseur_top = e_area.Height - Me.curseur_height

        '---------- Dessin du curseur

        If Not IsNothing(Me.img_cursor) Then
            e_g.DrawImage(Me.img_cursor, e_area.X, e_area.Y + Me.curseur_top, e_area.Width, Me.curseur_height)
        End If

        '---------- Dessin common

        MyBase.draw(e_g, e_area)
    End Sub

#End Region

    '--------------------------------------------------------------------------------
    '%% Propriétés
    '--------------------------------------------------------------------------------

#Region " Update Props "

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)

        ' Every source update forces a redraw; the values themselves are read in draw.
        Me.has_changes = True

        'Remarque : Pas de gestion de source ici, mais directement dans le Draw.
    End Sub

#End Region

    '--------------------------------------------------------------------------------
    '%% Misc
    '--------------------------------------------------------------------------------

#Region " Misc "

    Public Overrides Function get_xml_name() As String
        Return "scrollbar"
    End Function

#End Region

#Region " OK management "

    Public Overrides Sub do_ok() : End Sub

#End Region

End Class
