Imports DomotixTools

''' <summary>
''' Draws one of three images. The state follows a Boolean source, and a click runs the validate
''' functions.
''' </summary>
Public Class cls_control_toggle_button
    Inherits cls_control

    Public img_enabled As Image
    Public img_disabled As Image
    Public img_rollover As Image
    Private _enabled As Boolean = False

    'l'état du bouton
    Public Property enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal Value As Boolean)
            ' has_changes is only raised on a real change, so repeating the same value does not
            ' cause a redraw.
            If Value <> _enabled Then
                _enabled = Value
                has_changes = True
            End If
        End Set
    End Property




    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        If Not conditions.condition_is_satisfied Then Exit Sub
        ' Nothing is drawn unless both the enabled and disabled images are loaded. The hover image
        ' is optional.
        If Not IsNothing(img_disabled) Then
            If IsNothing(img_enabled) Then Exit Sub
            ' The area is shrunk by breathe_value on every side. For example, 100x40 with a value
            ' of 4 is drawn as 92x32 at offset (4,4).
            If breathe Then
                e_area.Location = New System.Drawing.Point(e_area.Location.X + breathe_value, e_area.Location.Y + breathe_value)
                e_area.Size = New System.Drawing.Size(e_area.Size.Width - (2 * breathe_value), e_area.Size.Height - (2 * breathe_value))
            End If

            ' The hover image takes precedence over the state image.
            If mouse_is_on_me And (Not IsNothing(img_rollover)) Then
                e_g.DrawImage(img_rollover, e_area.X, e_area.Y, e_area.Width, e_area.Height)
            ElseIf enabled Then
                e_g.DrawImage(img_enabled, e_area.X, e_area.Y, e_area.Width, e_area.Height)
            Else
                e_g.DrawImage(img_disabled, e_area.X, e_area.Y, e_area.Width, e_area.Height)
            End If
            MyBase.draw(e_g, e_area)
        End If
    End Sub

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        Me.interact_on_clic = True

        Me.interact_on_mouse_move = True
        Me.transform_boolean_src_to_text = True

    End Sub

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)
        ' A click does not change enabled. The state only follows the bound value.
        Call cls_navigator.execute_functions(domotix_function_validate, Nothing)
    End Sub


    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)

        MyBase.init_from_node(e_node, e_xml_dir)

        If Not IsNothing(e_node.Attributes.GetNamedItem("img_enable")) Then
            ' Image paths are relative to the skin directory.
            Me.img_enabled = DomotixTools.cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("img_enable").Value, True)
        End If
        If Not IsNothing(e_node.Attributes.GetNamedItem("img_disable")) Then
            Me.img_disabled = DomotixTools.cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("img_disable").Value, True)
        End If
        If Not IsNothing(e_node.Attributes.GetNamedItem("img_hover")) Then
            Me.img_rollover = cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("img_hover").Value, True)
        End If

    End Sub

    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)

    End Sub

    Public Overrides Sub on_resize()

    End Sub

    Public Overrides Sub Dispose()

        If Not IsNothing(img_disabled) Then
            img_disabled.Dispose()
            img_disabled = Nothing
        End If

        If Not IsNothing(img_enabled) Then
            img_enabled.Dispose()
            img_enabled = Nothing
        End If

        If Not IsNothing(img_rollover) Then
            img_rollover.Dispose()
            img_rollover = Nothing
        End If

    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)

        If Not IsNothing(e_value) And Not IsNothing(domotix_source) Then
            ' Only an update for a {key} of the source changes the state. Values
            ' that are not Boolean leave the state unchanged.
            If TypeOf e_value Is Boolean And Me.domotix_source.IndexOf("{" & e_name & "}") > -1 Then
                enabled = CBool(e_value)
            End If
        End If
    End Sub
    Public Overrides Sub on_deplacement()


    End Sub
    Public Overrides Function get_xml_name() As String
        Return "toggle_button"
    End Function

    Public Overrides Sub do_ok()

    End Sub

End Class
