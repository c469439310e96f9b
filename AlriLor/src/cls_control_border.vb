Imports DomotixTools
Imports System.Xml
Imports ZalviVo

''' <summary>
''' Nine-slice border: the skin image is cut once at load into four corners, four edges and a
''' centre, laid out as the grid below. Draw stretches edges and centre to the area while corners
''' keep their size.
''' </summary>
Public Class cls_control_border
    Inherits cls_control

    ' i   ii  iii
    ' iv   v  vi
    ' vii viii ix

    ' i
    Private hg As Bitmap
    ' ii
    Private h As Image
    ' iii
    Private hd As Image
    ' iv
    Private g As Image
    ' v
    Private c As Image
    ' vi
    Private d As Image
    ' vii
    Private bg As Image
    ' viii
    Private b As Image
    ' ix
    Private bd As Image
    Private border_size As Integer

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        interact_on_clic = False
        interact_on_mouse_move = False
        interact_on_mouse_scroll = False
        is_animated = False
    End Sub

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)

    End Sub

    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        ' Edges and centre are drawn 4 px longer than the gap and before the corners, so the
        ' corners cover the overlap. Example: width 200, border 10 gives a top edge from x+10 to
        ' x+194, and the right corner at x+190 hides the last 4 px.
        If Not IsNothing(h) Then e_g.DrawImage(h, e_area.X + border_size, e_area.Y, e_area.Width - 2 * border_size + 4, border_size)
        If Not IsNothing(g) Then e_g.DrawImage(g, e_area.X, e_area.Y + border_size, border_size, e_area.Height - 2 * border_size + 4)
        If Not IsNothing(c) Then e_g.DrawImage(c, e_area.X + border_size, e_area.Y + border_size, e_area.Width - 2 * border_size + 4, e_area.Height - 2 * border_size + 4)
        If Not IsNothing(d) Then e_g.DrawImage(d, e_area.X + e_area.Width - border_size, e_area.Y + border_size, border_size, e_area.Height - 2 * border_size + 4)
        ' Bottom and right offsets use corner sizes, which equal border_size because every corner
        ' is cut border_size square.
        If Not IsNothing(b) Then e_g.DrawImage(b, e_area.X + border_size, e_area.Y + e_area.Height - bg.Height, e_area.Width - 2 * border_size + 4, border_size)
        If Not IsNothing(hg) Then e_g.DrawImage(hg, e_area.X, e_area.Y)
        If Not IsNothing(hd) Then e_g.DrawImage(hd, e_area.X + e_area.Width - hd.Width, e_area.Y)
        If Not IsNothing(bg) Then e_g.DrawImage(bg, e_area.X, e_area.Y + e_area.Height - hg.Height)
        If Not IsNothing(bd) Then e_g.DrawImage(bd, e_area.X + e_area.Width - hd.Width, e_area.Y + e_area.Height - hg.Height)


        MyBase.draw(e_g, e_area)
    End Sub

    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)
        If Not IsNothing(e_node.Attributes("image")) Then
            Dim img As Image = cls_image.load_image(e_xml_dir + "\" + e_node.Attributes("image").Value, True)
            ' border_size must be read before cutting; without the attribute it stays 0.
            If Not IsNothing(e_node.Attributes("border_size")) Then border_size = CInt(e_node.Attributes("border_size").Value)
            ' Example: a 64x64 image with border 10 gives 10x10 corners, 44x10 top and bottom,
            ' 10x44 sides and a 44x44 centre. A border over half the image size gives a
            ' non-positive bitmap size and throws. Pieces not yet built stay Nothing and draw
            ' skips them.
            Try
                hg = New Bitmap(border_size, border_size)
                ' i
                Dim gfx As Graphics = Graphics.FromImage(hg)
                ' Copies the source region at 1:1 pixel scale into the piece.
                gfx.DrawImage(img, 0, 0, New Rectangle(0, 0, border_size, border_size), GraphicsUnit.Pixel)

                h = New Bitmap(img.Width - 2 * border_size, border_size)
                ' ii
                gfx = Graphics.FromImage(h)
                gfx.DrawImage(img, 0, 0, New Rectangle(border_size, 0, img.Width - 2 * border_size, border_size), GraphicsUnit.Pixel)

                hd = New Bitmap(border_size, border_size)
                ' iii
                gfx = Graphics.FromImage(hd)
                gfx.DrawImage(img, 0, 0, New Rectangle(img.Width - border_size, 0, border_size, border_size), GraphicsUnit.Pixel)

                g = New Bitmap(border_size, img.Height - border_size * 2)
                ' iv
                gfx = Graphics.FromImage(g)
                gfx.DrawImage(img, 0, 0, New Rectangle(0, border_size, border_size, img.Height - border_size * 2), GraphicsUnit.Pixel)

                c = New Bitmap(img.Width - border_size * 2, img.Height - border_size * 2)
                ' v
                gfx = Graphics.FromImage(c)
                gfx.DrawImage(img, 0, 0, New Rectangle(border_size, border_size, img.Width - border_size * 2, img.Height - border_size * 2), GraphicsUnit.Pixel)

                d = New Bitmap(border_size, img.Height - border_size * 2)
                ' vi
                gfx = Graphics.FromImage(d)
                gfx.DrawImage(img, 0, 0, New Rectangle(img.Width - border_size, border_size, border_size, img.Height - border_size * 2), GraphicsUnit.Pixel)

                bg = New Bitmap(border_size, border_size)
                ' vii
                gfx = Graphics.FromImage(bg)
                gfx.DrawImage(img, 0, 0, New Rectangle(0, img.Height - border_size, border_size, border_size), GraphicsUnit.Pixel)

                b = New Bitmap(img.Width - 2 * border_size, border_size)
                ' viii
                gfx = Graphics.FromImage(b)
                gfx.DrawImage(img, 0, 0, New Rectangle(border_size, img.Height - border_size, img.Width - 2 * border_size, border_size), GraphicsUnit.Pixel)

                bd = New Bitmap(border_size, border_size)
                ' ix
                gfx = Graphics.FromImage(bd)
                gfx.DrawImage(img, 0, 0, New Rectangle(img.Width - border_size, img.Height - border_size, border_size, border_size), GraphicsUnit.Pixel)
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la creation du control border " & Me.name & " : " & ex.Message)
            End Try

        End If
    End Sub

    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)

    End Sub

    Public Overrides Sub on_resize()

    End Sub

    Public Overrides Sub Dispose()
    End Sub

    Public Overrides Sub on_deplacement()

    End Sub

    Public Overrides Function get_xml_name() As String
        Return "border"
    End Function

    Public Overrides Sub do_ok()

    End Sub
End Class
