Imports ZalviVo
Imports ZalviVo.DomotixProperties
Imports DomotixTools
Imports System.Xml

''' <summary>
''' Frame animation: draws one image from the skin's list and moves to the next image after every
''' draw, looping back to the first.
''' </summary>
Public Class cls_control_animation
    Inherits cls_control
    Private images As col_image
    Private current_img_id As Short = 0
    Private speed As Integer

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        interact_on_clic = False
        is_animated = True
        interact_on_mouse_move = False
        interact_on_mouse_scroll = False

        images = New col_image()
        transform_boolean_src_to_text = True
    End Sub

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)

    End Sub

    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        If Me.conditions.condition_is_satisfied = False Then Exit Sub
        Dim frame As Image
        ' The shrunk area only reaches MyBase.draw; the frame itself is always drawn at position
        ' and size.
        If breathe Then
            e_area.Location = New Point(e_area.Location.X + Me.breathe_value, e_area.Location.Y + Me.breathe_value)
            e_area.Size = New Size(e_area.Size.Width - 2 * Me.breathe_value, e_area.Size.Height - 2 * Me.breathe_value)
        End If

        frame = images.item(current_img_id)
        If Not IsNothing(frame) Then
            e_g.DrawImage(images.item(current_img_id), Me.position.X, _
            Me.position.Y, Me.size.Width, Me.size.Height)
        End If
        MyBase.draw(e_g, e_area)
    End Sub

    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)

    End Sub

    Public Overrides Sub on_resize()

    End Sub

    Public Overrides Sub Dispose()
        If Not IsNothing(images) Then
            images.Dispose()
            images = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Frames are the image_part children of an images node, kept in XML order, with paths relative
    ''' to e_xml_dir.
    ''' </summary>
    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)
        If Not IsNothing(e_node.Attributes("speed")) Then speed = CInt(e_node.Attributes("speed").Value)
        'init image list
        For Each child_node As XmlNode In e_node.ChildNodes
            If child_node.Name.ToLower = "images" Then
                For Each part_node As XmlNode In child_node.ChildNodes
                    If part_node.Name.ToLower = "image_part" Then
                        If Not IsNothing(part_node.Attributes("value")) Then
                            If IO.File.Exists(e_xml_dir + "\" + part_node.Attributes("value").Value) Then
                                images.add(Image.FromFile(e_xml_dir + "\" + part_node.Attributes("value").Value))
                            Else
                                ' A missing file still takes a slot, so frame numbering matches
                                ' the XML; draw skips that slot and shows nothing for that step.
                                images.add(Nothing)
                            End If

                        End If
                    End If
                Next
            End If
        Next
    End Sub

    Public Overrides Sub on_deplacement()

    End Sub

    Public Overrides Function get_xml_name() As String
        Return "animation"
    End Function

    Public Overrides Sub on_after_draw()
        MyBase.on_after_draw()
        ' With 3 frames the sequence is 0,1,2,0. With no frames the index stays 0.
        current_img_id += 1
        If current_img_id >= images.Count Then current_img_id = 0

        ' Flags a redraw so the next frame is shown.
        has_changes = True
    End Sub

    Public Overrides Sub do_ok()

    End Sub
End Class
