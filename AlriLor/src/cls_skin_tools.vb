Public Class cls_skin_tools

    ''' <summary>
    ''' Accepts "transparent" in any case, or "r;g;b" with each part from 0 to 255, for example
    ''' "255;128;0". CByte throws on out-of-range or non-numeric parts. Any other number of parts
    ''' gives black.
    ''' </summary>
    Public Shared Function get_color(ByVal e_txt As String) As System.Drawing.Color
        If e_txt.ToLower = "transparent" Then Return Drawing.Color.Transparent
        Dim t_tab() As String = e_txt.Split(";"c)
        If t_tab.Length = 3 Then
            Return Drawing.Color.FromArgb(CByte(t_tab(0)), CByte(t_tab(1)), CByte(t_tab(2)))
        Else
            Return Drawing.Color.Black
        End If
    End Function
    ''' <summary>
    ''' A missing size gives 24, but an empty one gives 12. Only one style applies. Faces registered
    ''' in t_fonts by name take precedence over installed fonts.
    ''' </summary>
    Public Shared Function get_font(ByVal e_node As Xml.XmlNode) As System.Drawing.Font
        Dim font_name As String = "arial"
        Dim font_size As String = "24"
        Dim font_style As Drawing.FontStyle = Drawing.FontStyle.Regular
        Dim font As Drawing.Font
        If Not IsNothing(e_node.Attributes("face")) Then
            font_name = e_node.Attributes("face").Value
        End If
        If Not IsNothing(e_node.Attributes("size")) Then
            font_size = e_node.Attributes("size").Value
        End If
        If Not IsNothing(e_node.Attributes("style")) Then
            Select Case e_node.Attributes("style").Value.ToLower
                Case "bold"
                    font_style = Drawing.FontStyle.Bold
                Case "underline"
                    font_style = Drawing.FontStyle.Underline
                Case "italic"
                    font_style = Drawing.FontStyle.Italic
            End Select

        End If

        If font_name = "" Then font_name = "arial"
        If font_size = "" Then font_size = "12"
        If Not cls_skin_manager.t_fonts.ContainsKey(font_name.ToLower) Then
            font = New Drawing.Font(font_name, CSng(font_size), font_style, Drawing.GraphicsUnit.Point, CType(0, Byte))
        Else
            font = New Drawing.Font(CType(cls_skin_manager.t_fonts(font_name.ToLower), System.Drawing.FontFamily), CSng(font_size), font_style, Drawing.GraphicsUnit.Point, CType(0, Byte))
        End If
        Return font
    End Function
End Class
