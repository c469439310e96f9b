Public Enum enum_transition
    CenterGrow
    Fade
    HorizontalRotate
    VerticalRotate
    SlideDownToUp
    SlideLeftToRight
    SlideRightToLeft
    SlideUpToDown
End Enum

''' <summary>
''' The frames of a transition from one picture to another of the same size, in e_steps steps.
''' </summary>
Public Class cls_image_transition
    Implements IDisposable

    Private image_from As Bitmap
    Private image_to As Bitmap
    Private transition As enum_transition
    Private steps As Integer
    Private current_step As Integer = 0

    Public Sub New(ByVal e_from As Bitmap, ByVal e_to As Bitmap, ByVal e_transition As enum_transition, ByVal e_steps As Integer)
        image_from = e_from
        image_to = e_to
        transition = e_transition
        steps = Math.Max(1, e_steps)
    End Sub

    Public ReadOnly Property TransitionEnded() As Boolean
        Get
            Return current_step >= steps
        End Get
    End Property

    ''' <summary>
    ''' The next frame; the last one is the new picture itself.
    ''' </summary>
    Public Function GetNextImage() As Image
        If current_step < steps Then current_step += 1
        Dim l_rate As Double = current_step / steps
        Dim l_width As Integer = image_to.Width
        Dim l_height As Integer = image_to.Height
        Dim l_frame As New Bitmap(l_width, l_height)
        Using l_g As Graphics = Graphics.FromImage(l_frame)
            Select Case transition
                Case enum_transition.Fade
                    l_g.DrawImage(image_from, 0, 0, l_width, l_height)
                    Dim l_matrix As New ColorMatrix
                    l_matrix.Matrix33 = CSng(l_rate)
                    Dim l_attributes As New ImageAttributes
                    l_attributes.SetColorMatrix(l_matrix)
                    l_g.DrawImage(image_to, New Rectangle(0, 0, l_width, l_height), 0, 0, l_width, l_height, GraphicsUnit.Pixel, l_attributes)
                Case enum_transition.CenterGrow
                    l_g.DrawImage(image_from, 0, 0, l_width, l_height)
                    l_g.DrawImage(image_to, CInt(l_width * (1 - l_rate) / 2), CInt(l_height * (1 - l_rate) / 2), CInt(l_width * l_rate), CInt(l_height * l_rate))
                Case enum_transition.HorizontalRotate, enum_transition.VerticalRotate
                    ' The old picture folds to its middle line, then the new one unfolds from it.
                    Dim l_image As Bitmap = If(l_rate < 0.5, image_from, image_to)
                    Dim l_size As Double = Math.Abs(1 - 2 * l_rate)
                    If transition = enum_transition.HorizontalRotate Then
                        l_g.DrawImage(l_image, CInt(l_width * (1 - l_size) / 2), 0, CInt(l_width * l_size), l_height)
                    Else
                        l_g.DrawImage(l_image, 0, CInt(l_height * (1 - l_size) / 2), l_width, CInt(l_height * l_size))
                    End If
                Case Else
                    Dim l_dx As Integer = 0
                    Dim l_dy As Integer = 0
                    Select Case transition
                        Case enum_transition.SlideLeftToRight : l_dx = CInt(l_width * l_rate)
                        Case enum_transition.SlideRightToLeft : l_dx = -CInt(l_width * l_rate)
                        Case enum_transition.SlideUpToDown : l_dy = CInt(l_height * l_rate)
                        Case enum_transition.SlideDownToUp : l_dy = -CInt(l_height * l_rate)
                    End Select
                    l_g.DrawImage(image_from, l_dx, l_dy, l_width, l_height)
                    l_g.DrawImage(image_to, l_dx - Math.Sign(l_dx) * l_width, l_dy - Math.Sign(l_dy) * l_height, l_width, l_height)
            End Select
        End Using
        Return l_frame
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        image_from.Dispose()
        image_to.Dispose()
    End Sub
End Class
