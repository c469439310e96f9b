''' <summary>
''' Picture effects of the skin's image control.
''' </summary>
Public Class cls_image

    ''' <summary>
    ''' The picture turned in 3D towards the left (e_effect_3d -1) or the right (1), each column
    ''' shortened towards the far side, and with its reflection fading below it when e_reflect.
    ''' </summary>
    Public Shared Function CreatePrettyPicture(ByVal e_image As Image, ByVal e_reflect As Boolean, ByVal e_effect_3d As Integer) As Image
        Dim l_width As Integer = e_image.Width
        Dim l_height As Integer = e_image.Height
        Dim l_picture As New Bitmap(l_width, l_height)
        Using l_g As Graphics = Graphics.FromImage(l_picture)
            If e_effect_3d = 0 Then
                l_g.DrawImage(e_image, 0, 0, l_width, l_height)
            Else
                For l_x As Integer = 0 To l_width - 1
                    ' The far edge keeps 80 % of the height.
                    Dim l_far As Double = If(e_effect_3d < 0, l_x / l_width, 1 - l_x / l_width)
                    Dim l_column As Integer = CInt(l_height * (1 - 0.2 * l_far))
                    l_g.DrawImage(e_image, New Rectangle(l_x, (l_height - l_column) \ 2, 1, l_column), New Rectangle(l_x, 0, 1, l_height), GraphicsUnit.Pixel)
                Next
            End If
        End Using
        If Not e_reflect Then Return l_picture
        Dim l_reflect_height As Integer = l_height \ 3
        Dim l_result As New Bitmap(l_width, l_height + l_reflect_height)
        Using l_g As Graphics = Graphics.FromImage(l_result)
            l_g.DrawImage(l_picture, 0, 0, l_width, l_height)
            Dim l_flipped As Bitmap = CType(l_picture.Clone, Bitmap)
            l_flipped.RotateFlip(RotateFlipType.RotateNoneFlipY)
            l_g.DrawImage(l_flipped, New Rectangle(0, l_height, l_width, l_reflect_height), New Rectangle(0, 0, l_width, l_reflect_height), GraphicsUnit.Pixel)
            Using l_fade As New LinearGradientBrush(New Rectangle(0, l_height, l_width, l_reflect_height + 1), Color.FromArgb(128, Color.Black), Color.Black, LinearGradientMode.Vertical)
                l_g.CompositingMode = CompositingMode.SourceOver
                l_g.FillRectangle(l_fade, 0, l_height, l_width, l_reflect_height)
            End Using
        End Using
        Return l_result
    End Function
End Class
