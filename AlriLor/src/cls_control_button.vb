Imports System.Drawing
Imports DomotixTools
Imports System.Xml
Imports ZalviVo.DomotixProperties
Imports ZalviVo

''' <summary>
''' Button: background image (hover image while focused), optional logo on the left, and text that
''' can come from bound live values.
''' </summary>
Public Class cls_control_button
    Inherits cls_control

#Region "properties"
    Public img As Image
    Public img_selected As Image
    Public img_logo As Image
    Private _text As String
    Public text_align_h As cls_enumeration.enum_h_text_align = cls_enumeration.enum_h_text_align.center
    Public text_align_v As cls_enumeration.enum_v_text_align = cls_enumeration.enum_v_text_align.center
    Public font As Font
    Public color As Color = Color.Black
    Public color_selected As Color = Color.Black
    Public stretch_image As Boolean = True
    Public Property text() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            ' Only a changed value resets the control and flags a redraw, so setting the same text
            ' again costs nothing.
            If _text <> Value Then
                Me.reset()
                has_changes = True
            End If
            _text = Value
        End Set
    End Property

#End Region

#Region "méthodes"


    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        If Me.conditions.condition_is_satisfied = False Then Exit Sub

        Dim tmp_rect As Rectangle
        If stretch_image Then
            tmp_rect = New Rectangle(e_area.X, e_area.Y, e_area.Width, e_area.Height)
        Else
            ' Without stretching, both states are drawn at img_selected's size, or at img's when the
            ' skin sets no img_hover.
            Dim l_img As Image = If(Me.img_selected, Me.img)
            If Not IsNothing(l_img) Then tmp_rect = New Rectangle(e_area.X, e_area.Y, l_img.Width, l_img.Height)
        End If

        If has_focus Then
            If Not IsNothing(Me.img_selected) Then e_g.DrawImage(Me.img_selected, tmp_rect)
        Else
            If Not IsNothing(Me.img) Then e_g.DrawImage(Me.img, tmp_rect)
        End If

        Dim val_txt As String
        Dim size As SizeF
        Dim icon_width As Integer = 0
        Dim x_txt, y_txt As Integer

        If Not IsNothing(img_logo) Then
            ' Logo is a square of side Height-10 inset 5 px. icon_width = Height-5 reserves it
            ' plus a 5 px gap. Example: height 40 gives a 30x30 logo and text starting at x+35.
            Dim rect_logo As New Rectangle(e_area.X + 5, _
                                           e_area.Y + 5, _
                                           e_area.Height - 10, _
                                           e_area.Height - 10)
            e_g.DrawImage(Me.img_logo, rect_logo)
            icon_width = e_area.Height - 5
        End If
        size = e_g.MeasureString(Me.text, Me.font)
        Select Case text_align_h
            Case cls_enumeration.enum_h_text_align.center
                ' Centred over the full width, then shifted right by the logo space.
                x_txt = CInt(e_area.X + icon_width + (e_area.Width - size.Width) / 2)
            Case cls_enumeration.enum_h_text_align.left
                x_txt = CInt(e_area.X + icon_width)
            Case cls_enumeration.enum_h_text_align.right
                ' Right alignment ignores the logo space.
                x_txt = CInt(e_area.X + e_area.Width - size.Width)
        End Select
        Select Case text_align_v
            Case cls_enumeration.enum_v_text_align.top
                y_txt = CInt(e_area.Y)
            Case cls_enumeration.enum_v_text_align.center
                y_txt = CInt(e_area.Y + (e_area.Height - size.Height) / 2)
            Case cls_enumeration.enum_v_text_align.bottom
                y_txt = CInt(e_area.Y + e_area.Height - size.Height)
        End Select
        val_txt = Me.text

        size = e_g.MeasureString(Me.text, Me.font)
        ' On overflow, trailing characters are dropped one at a time until the rest plus "..."
        ' fits. The first pass compares the full text without "...". Text that cannot fit at all
        ' ends as "..." alone.
        If size.Width + x_txt > e_area.X + e_area.Width Then
            While (size.Width > e_area.Width - (x_txt - e_area.X)) And val_txt.Length > 0
                val_txt = val_txt.Substring(0, val_txt.Length - 1)
                size = e_g.MeasureString(val_txt & "...", Me.font)
            End While
            val_txt = val_txt & "..."
        End If
        If has_focus Then
            e_g.DrawString(val_txt, Me.font, New SolidBrush(Me.color_selected), x_txt, y_txt)
        Else
            e_g.DrawString(val_txt, Me.font, New SolidBrush(Me.color), x_txt, y_txt)
        End If
        MyBase.draw(e_g, e_area)
    End Sub

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        interact_on_clic = True
        interact_on_mouse_move = True
        can_focus = True
        transform_boolean_src_to_text = True
    End Sub

    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)

        If Not IsNothing(e_node.Attributes("img")) Then
            ' An empty attribute counts as absent: the image stays Nothing and draw skips it.
            If Not e_node.Attributes("img").Value = "" Then
                Me.img = cls_image.load_image(e_xml_dir + "\" + e_node.Attributes("img").Value, True)
            End If
        End If

        If Not IsNothing(e_node.Attributes("img_hover")) Then
            If Not e_node.Attributes("img_hover").Value = "" Then
                Me.img_selected = cls_image.load_image(e_xml_dir + "\" + e_node.Attributes("img_hover").Value, True)
            End If

        End If
        If Not IsNothing(e_node.Attributes("logo")) Then
            If Not e_node.Attributes("logo").Value = "" Then
                Me.img_logo = cls_image.load_image(e_xml_dir + "\" + e_node.Attributes("logo").Value, True)
            End If

        End If

        If Not IsNothing(e_node.Attributes("text")) Then
            Me.text = Me.translate(e_node.Attributes("text").Value)
        End If

        ' Sets only horizontal alignment, and unknown values keep center. Vertical alignment
        ' always stays center.
        If Not IsNothing(e_node.Attributes("text_align")) Then
            Dim l_text_align As String = e_node.Attributes("text_align").Value.ToLower
            If l_text_align = "left" Then
                text_align_h = cls_enumeration.enum_h_text_align.left
            ElseIf l_text_align = "right" Then
                text_align_h = cls_enumeration.enum_h_text_align.right
            ElseIf l_text_align = "center" Then
                text_align_h = cls_enumeration.enum_h_text_align.center
            End If

        End If

        If Not IsNothing(e_node.Attributes("stretch_image")) Then
            ' Only "1" enables stretching; any other value, even "true", disables it.
            stretch_image = (e_node.Attributes("stretch_image").Value = "1")
        End If

        ' Later font or text_color nodes overwrite earlier ones.
        For Each n As XmlNode In e_node.ChildNodes
            If n.Name.ToLower = "font" Then
                Me.font = cls_skin_tools.get_font(n)
            End If
            If n.Name.ToLower = "text_color" Then
                If Not IsNothing(n.Attributes("normal")) Then
                    Me.color = cls_skin_tools.get_color(n.Attributes("normal").Value)
                End If
                If Not IsNothing(n.Attributes("selected")) Then
                    Me.color_selected = cls_skin_tools.get_color(n.Attributes("selected").Value)
                End If
            End If
        Next
    End Sub

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)
        Me.do_ok()
    End Sub

    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)

    End Sub

    Public Overrides Sub on_resize()

    End Sub

    Public Overrides Sub Dispose()
        If Not IsNothing(img) Then
            img.Dispose()
            img = Nothing
        End If
        If Not IsNothing(img_selected) Then
            img_selected.Dispose()
            img_selected = Nothing
        End If
        If Not IsNothing(font) Then
            font.Dispose()
            font = Nothing
        End If
    End Sub

    Public Overrides Sub on_deplacement()

    End Sub


    Public Overrides Sub do_ok()
        ' Both click and do_ok run the validate functions.
        cls_navigator.execute_functions(Me.domotix_function_validate, Nothing)
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)

        ' Checkboxes turn the bound value into a checked state instead of text, in their own
        ' override.
        If Not TypeOf Me Is cls_control_checkbox Then
            If Not IsNothing(domotix_source) Then
                If domotix_source.Length = 0 Then Exit Sub
                ' {name} placeholders are filled with current source values; a source with no
                ' value gives "". Example: "{temp} °C" with temp = 21.5 gives "21.5 °C".
                ' Placeholders with no matching source stay as written.
                Dim val_txt As String = domotix_source
                Dim l_source As cls_source
                For Each l_source In h_sources
                    If Not IsNothing(l_source.value) Then
                        val_txt = val_txt.Replace("{" & l_source.name & "}", l_source.value.ToString)
                    Else
                        val_txt = val_txt.Replace("{" & l_source.name & "}", "")
                    End If
                Next
                ' Through the text property, so a redraw is flagged only when the result differs.
                Me.text = translate(val_txt)
            End If
        End If

    End Sub

    Public Overrides Function get_xml_name() As String
        Return "button"
    End Function

#End Region

End Class
