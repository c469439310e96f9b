Imports System.Xml
Imports ZalviVo.DomotixProperties
Imports ZalviVo
Imports DomotixTools

''' <summary>
''' Checkbox: a button that also draws a checked or unchecked image, placed by skin formulas
''' evaluated against the control size.
''' </summary>
Public Class cls_control_checkbox
    Inherits cls_control_button
#Region "properties"
    Public img_checked As System.Drawing.Image
    Public img_unchecked As System.Drawing.Image
    Public is_checked As cls_property_boolean

    Public ch_formule_top As String
    Public ch_formule_left As String
    Public ch_formule_width As String
    Public ch_formule_height As String
    Public ch_top As Integer
    Public ch_left As Integer
    Public ch_width As Integer
    Public ch_height As Integer

#End Region

#Region "méthodes"

    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)
        Dim img_src As String
        If Not IsNothing(e_node.Attributes("img_checked")) Then
            If Not e_node.Attributes("img_checked").Value = "" Then
                img_src = e_xml_dir + "\" + e_node.Attributes("img_checked").Value
                Me.img_checked = cls_image.load_image(img_src, True)
            End If

        End If
        If Not IsNothing(e_node.Attributes("img_unchecked")) Then
            If Not e_node.Attributes("img_unchecked").Value = "" Then
                img_src = e_xml_dir + "\" + e_node.Attributes("img_unchecked").Value
                Me.img_unchecked = cls_image.load_image(img_src, True)
            End If
        End If
        ' ch_* attributes are kept as formula strings and only evaluated in on_resize. Until then
        ' the box is at offset 0 with zero size.
        If Not IsNothing(e_node.Attributes("ch_top")) Then
            ch_formule_top = e_node.Attributes("ch_top").Value
        End If
        If Not IsNothing(e_node.Attributes("ch_left")) Then
            ch_formule_left = e_node.Attributes("ch_left").Value
        End If

        If Not IsNothing(e_node.Attributes("ch_width")) Then
            ch_formule_width = e_node.Attributes("ch_width").Value
        End If
        If Not IsNothing(e_node.Attributes("ch_height")) Then
            ch_formule_height = e_node.Attributes("ch_height").Value
        End If
    End Sub

    ''' <summary>
    ''' Replaces the button's draw completely, so a logo from the skin is loaded but never shown.
    ''' </summary>
    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        If Me.conditions.condition_is_satisfied = False Then Exit Sub
        Dim tmp_rect As Rectangle
        If stretch_image Then
            tmp_rect = New Rectangle(e_area.X, e_area.Y, e_area.Width, e_area.Height)
        Else
            Dim l_img As System.Drawing.Image = If(Me.img_selected, Me.img)
            If Not IsNothing(l_img) Then tmp_rect = New Rectangle(e_area.X, e_area.Y, l_img.Width, l_img.Height)
        End If

        If has_focus Then
            If Not IsNothing(Me.img_selected) Then e_g.DrawImage(Me.img_selected, tmp_rect)
        Else
            If Not IsNothing(Me.img) Then e_g.DrawImage(Me.img, tmp_rect)
        End If

        'on affiche la checkbox

        Dim position_ch As New Rectangle(e_area.X + ch_left, e_area.Y + ch_top, ch_width, ch_height)
        ' is_checked must exist (declare_properties) before the first draw. Both img_checked and
        ' img_unchecked must be set, since they are drawn without a check.
        If is_checked.value = True Then
            e_g.DrawImage(img_checked, position_ch)
        Else
            e_g.DrawImage(img_unchecked, position_ch)
        End If

        Dim val_txt As String
        Dim size As SizeF
        size = e_g.MeasureString(text, font)
        Dim x_txt, y_txt As Integer
        Select Case text_align_h
            Case cls_enumeration.enum_h_text_align.center
                ' Centred and left-aligned text is shifted by e_area.Height, keeping a square the
                ' height of the control for the box whatever ch_left or ch_width say. Example: 30 px
                ' high, left-aligned text starts at x+30. Right-aligned text ends at the right edge.
                x_txt = CInt(e_area.X + e_area.Height + (e_area.Width - size.Width) / 2)
            Case cls_enumeration.enum_h_text_align.left
                x_txt = CInt(e_area.X + e_area.Height)
            Case cls_enumeration.enum_h_text_align.right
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
        val_txt = text

        size = e_g.MeasureString(text, font)
        ' Same truncation as the button, but the space runs from x_txt to the right edge with no
        ' logo term.
        If size.Width + x_txt > e_area.X + e_area.Width Then
            While size.Width > e_area.Width - (x_txt - e_area.X) And val_txt.Length > 0
                val_txt = val_txt.Substring(0, val_txt.Length - 1)
                size = e_g.MeasureString(val_txt & "...", font)
            End While
            val_txt = val_txt & "..."
        End If
        If has_focus Then
            e_g.DrawString(val_txt, font, New SolidBrush(color_selected), x_txt, y_txt)
        Else
            e_g.DrawString(val_txt, font, New SolidBrush(color), x_txt, y_txt)
        End If

    End Sub

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
    End Sub

    Public Overrides Sub declare_properties(ByRef e_properties As ZalviVo.DomotixProperties.col_properties)
        ' Published as "is_checked" under "screen.<parent>.<name>", starting unchecked, so other
        ' parts can bind to it.
        is_checked = New cls_property_boolean("is_checked", "screen." & parent_name & "." & Me.name)

        is_checked.value = False
        e_properties.add(is_checked)

    End Sub

    Public Overrides Sub on_resize()
        compute_ch_margin_values()
    End Sub

    ''' <summary>
    ''' Each formula gets the control's height then width, and is recomputed on every resize.
    ''' </summary>
    Private Sub compute_ch_margin_values()
        'top left width & height
        ch_top = cls_calc.compute(ch_formule_top, size.Height, size.Width)
        ch_left = cls_calc.compute(ch_formule_left, size.Height, size.Width)
        ch_width = cls_calc.compute(ch_formule_width, size.Height, size.Width)
        ch_height = cls_calc.compute(ch_formule_height, size.Height, size.Width)
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)
        ' The button base skips text for checkboxes, so the label stays as the text attribute set
        ' it.
        If Not IsNothing(domotix_source) Then
            If domotix_source.Length = 0 Then Exit Sub
            Dim val_txt As String = domotix_source
            Dim l_source As cls_source
            For Each l_source In h_sources
                If Not IsNothing(l_source.value) Then
                    val_txt = val_txt.Replace("{" & l_source.name & "}", l_source.value.ToString)
                Else
                    val_txt = val_txt.Replace("{" & l_source.name & "}", "")
                End If
            Next

            'update checkbox
            If val_txt = "1" Or val_txt = "Oui" Or val_txt = "true" Then
                ' The filled-in template must match exactly and case-sensitively: only "1", "Oui"
                ' or "true" check the box. "True", "yes" or an empty result uncheck it.
                Me.is_checked.value = True
            Else
                Me.is_checked.value = False
            End If
        End If
    End Sub


#End Region
End Class
