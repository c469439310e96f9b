Option Strict On

Imports ZalviVo
Imports DomotixTools
Imports ZalviVo.DomotixProperties
Imports System.Xml
Imports ZalviVo.DomotixMethods
Imports System.Drawing

''' <summary>
''' Shows text that can scroll. When scrolling is on, the text is wrapped into t_ligne and drawn
''' from first_displayed_line_index onward. The control publishes line_count, current_line,
''' displayed_item_count and has_more_pages as bindable properties.
''' </summary>
Public Class cls_control_textarea
    Inherits cls_control

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)


    End Sub


    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)

        If Not conditions.condition_is_satisfied Then Exit Sub

        Dim l_format As New StringFormat()
        l_format.FormatFlags = StringFormatFlags.LineLimit

        ' This is the area height divided by the height of one line, rounded down (the whole lines
        ' that fit). For example, 200 / 18 = 11.1 gives 11, and 37.9 gives 37. displayed_item_count
        ' must already exist from declare_properties.
        displayed_item_count.value = CInt(Math.Floor(e_area.Height / e_g.MeasureString("A", font).Height))
        ' Assigning g goes through the property setter, which wraps the text again with this
        ' Graphics. create_t_ligne exits while g is Nothing, so no wrapping happens before the
        ' first draw.
        g = e_g

        ' The shadow is drawn first, 2 px right and down, so the main text paints over it.
        If shadow Then
            e_g.DrawString(displayed_text, font, New SolidBrush(shadow_color), New RectangleF(e_area.X + 2, e_area.Y + 2, e_area.Width, e_area.Height), l_format)
        End If
        e_g.DrawString(displayed_text, font, New SolidBrush(color), New RectangleF(e_area.X, e_area.Y, e_area.Width, e_area.Height), l_format)
        ' This compares against the total line count and ignores the scroll position.
        If displayed_item_count.value >= t_ligne.Count Then
            has_more_pages.value = False
        Else
            has_more_pages.value = True
        End If
        MyBase.draw(e_g, e_area)
    End Sub


    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)

        ' Every attribute is optional. For the flags, only "1" turns the option on.
        If Not IsNothing(e_node.Attributes.GetNamedItem("value")) Then
            text = translate(e_node.Attributes.GetNamedItem("value").Value)
        End If

        If Not IsNothing(e_node.Attributes.GetNamedItem("forecolor")) Then
            color = cls_skin_tools.get_color(e_node.Attributes.GetNamedItem("forecolor").Value)
        End If

        If Not IsNothing(e_node.Attributes.GetNamedItem("enable_scroll")) Then
            enable_scroll = (e_node.Attributes.GetNamedItem("enable_scroll").Value = "1")
        End If
        If Not IsNothing(e_node.Attributes.GetNamedItem("always_show_end")) Then
            always_show_end = (e_node.Attributes.GetNamedItem("always_show_end").Value = "1")
        End If
        Dim o_node As XmlNode
        ' Child names are compared in lower case. Children other than font and shadow are ignored.
        For Each o_node In e_node.ChildNodes
            Select Case o_node.Name.ToLower
                Case "font"
                    font = cls_skin_tools.get_font(o_node)
                Case "shadow"
                    If Not IsNothing(o_node.Attributes.GetNamedItem("value")) Then
                        shadow = (o_node.Attributes.GetNamedItem("value").Value = "1")
                    End If
                    If Not IsNothing(o_node.Attributes.GetNamedItem("color")) Then
                        shadow_color = cls_skin_tools.get_color(o_node.Attributes.GetNamedItem("color").Value)
                    End If
            End Select

        Next

    End Sub



    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)
        If enable_scroll Then
            ' The wheel gives 120 per notch, and a positive delta scrolls up. A delta of -240
            ' moves 2 lines down. The setter clamps the result.
            first_displayed_line_index -= CInt(e_delta / 120)
            has_changes = True
        End If
    End Sub

    Public Overrides Sub on_resize()
        set_displayed_text()
    End Sub

    Public Overrides Sub Dispose()

        If Not IsNothing(font) Then
            font.Dispose()
            font = Nothing
        End If

    End Sub

    Public Property g() As System.Drawing.Graphics
        Get
            Return _g
        End Get
        Set(ByVal Value As System.Drawing.Graphics)
            _g = Value
            set_displayed_text()
        End Set
    End Property

    Private _g As System.Drawing.Graphics
    Private enable_scroll As Boolean = True
    Private always_show_end As Boolean = False
    Private is_scrolled As Boolean = False

    ''' <summary>
    ''' Setting text always returns to the first line. Through the index setter this updates
    ''' current_line and wraps again, so current_line must already exist.
    ''' </summary>
    Public Property text() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            _text = Value
            first_displayed_line_index = 0
            is_scrolled = False
        End Set
    End Property
    Public color As System.Drawing.Color = System.Drawing.Color.Black
    Public shadow As Boolean = False
    Public shadow_color As System.Drawing.Color = System.Drawing.Color.Black
    Public font As System.Drawing.Font

    Private displayed_text As String

    ''' <summary>
    ''' Holds one StringBuilder per wrapped line. Each line starts with a space because every word
    ''' is appended with a leading space.
    ''' </summary>
    Private t_ligne As New ArrayList
    Private _text As String
    Private _first_displayed_line_index As Integer = 0
    Public line_count As cls_property_integer
    Public current_line As cls_property_integer

    Public displayed_item_count As cls_property_integer
    Private has_more_pages As cls_property_boolean

    ''' <summary>
    ''' Exits without touching t_ligne when scrolling is off, text is Nothing, the width is 0 or no
    ''' Graphics is known yet.
    ''' </summary>
    Private Sub create_t_ligne()
        If Not enable_scroll Then Exit Sub
        If IsNothing(text) Then Exit Sub
        If Me.size.Width = 0 Then Exit Sub
        If IsNothing(g) Then Exit Sub

        Dim t_mot() As String
        t_ligne.Clear()
        Try
            ' Surrounding each line end (CrLf, or Lf as Mono's AppendLine writes) with spaces makes
            ' it a separate CrLf word, so it can end a line on its own.
            Dim l_text As String = text.Replace(vbCrLf, vbLf).Replace(vbLf, " " & vbCrLf & " ")
            t_mot = l_text.Split(New [Char]() {" "c})
            Dim mot_index As Integer = 0
            While mot_index < t_mot.Length
                Dim l_new_ligne As New System.Text.StringBuilder
                ' A word always goes onto an empty line even if it is wider than the control. This
                ' makes every pass consume at least one word, so the loop ends.
                While mot_index < t_mot.Length AndAlso ((g.MeasureString(l_new_ligne.ToString & " " & t_mot(mot_index).ToString, font).Width < size.Width) Or (l_new_ligne.Length = 0))
                    ' The CrLf word is used up without being appended, and the line ends there.
                    If t_mot(mot_index).EndsWith(vbCrLf) Then
                        mot_index += 1
                        Exit While
                    End If
                    l_new_ligne.Append(" " & t_mot(mot_index).ToString)
                    mot_index += 1
                End While
                t_ligne.Add(l_new_ligne)
            End While
            ' line_count is only updated when wrapping completes. Errors raised while measuring
            ' are ignored, and t_ligne keeps the lines already added.
            line_count.value = t_ligne.Count
        Catch ex As Exception

        End Try

    End Sub

    Private Sub set_displayed_text()
        If enable_scroll Then
            create_t_ligne()
            If always_show_end AndAlso Not is_scrolled Then
                ' Until the user scrolls from there (a new text goes back to the end).
                ' Starts far enough down to show the last lines. With 30 lines and 11 visible, it
                ' starts at 30 - 11 = 19. The backing field is written directly, so
                ' current_line is not updated and the setter does not run again.
                ' displayed_item_count comes from the draw under way.
                _first_displayed_line_index = t_ligne.Count - displayed_item_count.value
                If _first_displayed_line_index < 0 Then _first_displayed_line_index = 0
            End If

            Dim l_displayed_text As New System.Text.StringBuilder
            ' Every line from the first displayed one to the end is added. LineLimit in draw keeps
            ' only the whole lines that fit the area.
            For i As Integer = first_displayed_line_index To t_ligne.Count - 1
                If i < t_ligne.Count Then
                    l_displayed_text.Append(t_ligne(i).ToString & vbCrLf)
                End If
            Next
            displayed_text = l_displayed_text.ToString
        Else
            ' Without scrolling, the raw text is drawn and DrawString does the wrapping.
            displayed_text = text
        End If

        has_changes = True
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)

        ' domotix_source is a template. Each "{name}" is replaced by that source's value, or
        ' removed when the value is Nothing. For example, "Temp {t}" with t = 21 gives "Temp 21".
        If IsNothing(domotix_source) Then
            Exit Sub
        End If

        Dim l_domotix_source As cls_source
        Dim l_txt As String = domotix_source
        For Each l_domotix_source In h_sources
            If IsNothing(l_domotix_source.value) Then
                l_txt = l_txt.Replace("{" & l_domotix_source.name & "}", "")
            Else
                l_txt = l_txt.Replace("{" & l_domotix_source.name & "}", l_domotix_source.value.ToString)
            End If
        Next
        ' text is only assigned when it changes, because assigning it sends the scroll back to the
        ' top.
        If (text <> l_txt) Then
            text = l_txt
        End If
    End Sub

    Public Overrides Sub on_deplacement()


    End Sub

    Public Overrides Sub declare_methods(ByRef e_methods As DomotixMethods.col_methods)
        e_methods.add("screen." & parent_name & "." & Me.name & ".scroll_up", AddressOf scroll_up, "défilement du texte vers le haut", "Aucun")
        e_methods.add("screen." & parent_name & "." & Me.name & ".scroll_down", AddressOf scroll_down, "défilement du texte vers le bas", "Aucun")
    End Sub


    ''' <summary>
    ''' These methods act even when enable_scroll is off. The index setter keeps the value in range.
    ''' </summary>
    Public Sub scroll_down(ByVal e_param As Object, ByVal e_param2 As Object)
        first_displayed_line_index += 1
    End Sub

    Public Sub scroll_up(ByVal e_param As Object, ByVal e_param2 As Object)
        first_displayed_line_index -= 1

    End Sub


    Public Overrides Sub declare_properties(ByRef e_properties As DomotixProperties.col_properties)
        current_line = New cls_property_integer("current_line", "screen." & parent_name & "." & name)
        e_properties.add(current_line)
        line_count = New cls_property_integer("line_count", "screen." & parent_name & "." & name)
        e_properties.add(line_count)
        displayed_item_count = New cls_property_integer("displayed_item_count", "screen." & parent_name & "." & name)
        e_properties.add(displayed_item_count)
        has_more_pages = New cls_property_boolean("has_more_pages", "screen." & parent_name & "." & name)
        e_properties.add(has_more_pages)
    End Sub

    ''' <summary>
    ''' The value is kept in 0 to t_ligne.Count - 1. With no lines, the -1 is raised to 0. Every
    ''' assignment publishes current_line and wraps again.
    ''' </summary>
    Private Property first_displayed_line_index() As Integer
        Get
            Return _first_displayed_line_index
        End Get
        Set(ByVal Value As Integer)
            _first_displayed_line_index = Value
            If _first_displayed_line_index >= t_ligne.Count - 1 Then
                _first_displayed_line_index = t_ligne.Count - 1
            End If
            If _first_displayed_line_index < 0 Then
                _first_displayed_line_index = 0
            End If
            current_line.value = _first_displayed_line_index
            is_scrolled = True
            set_displayed_text()

        End Set
    End Property

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        ' This control reacts only to the mouse wheel and never takes clicks or focus.
        Me.interact_on_clic = False
        Me.interact_on_mouse_scroll = True
        Me.transform_boolean_src_to_text = True
        Me.can_focus = False
        transform_boolean_src_to_text = True
    End Sub

    Public Overrides Function get_xml_name() As String
        Return "textarea"
    End Function

    Public Overrides Sub do_ok()

    End Sub
End Class
