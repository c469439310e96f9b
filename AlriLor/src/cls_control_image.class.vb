Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports ZalviVo
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports System.Xml
Imports DomotixTools

Public Class cls_control_image
    Inherits cls_control
    Private backcolor As Color
    Public image_size As cls_enumeration.enum_img_size
    Private _image As Image

    Public margin_top As Integer
    Public margin_bottom As Integer
    Public margin_left As Integer
    Public margin_right As Integer
    Public overlapped_image As Image
    Public img_reflect As Boolean
    Public effect_3d As Integer
    ''' <summary>
    ''' A value of -1 means no transition.
    ''' </summary>
    Public transition As DomotixImageTransformer.enum_transition = -1
    Private obj_transition As DomotixImageTransformer.cls_image_transition
    Private img_loaded_path As String
    Private value_changed As Boolean
  
    Public Property image() As Image
        Get
            Return _image
        End Get
        Set(ByVal value As Image)

            Dim use_transition As Boolean = False
            Dim ancienne_image As Bitmap
            ' The transition is used only when animations are enabled, an old and a new picture
            ' both exist, a transition is set, the control has a size and the screen is active.
            ' Otherwise the picture is swapped at once.
            If cls_parameter.enable_animations.value Then
                If Not IsNothing(_image) Then
                    If Not IsNothing(value) Then
                        If Not Me.transition = -1 Then
                            If Me.size.Height + Me.size.Width > 0 Then
                                If Me.screen.is_active Then
                                    use_transition = True
                                End If
                            End If

                        End If
                    End If
                End If
            End If
            ' The old picture must be cloned before _image is replaced, because
            ' create_displayed_image also overwrites _image.
            If use_transition Then ancienne_image = _image.Clone

            _image = value

            ' Overlay and effects are applied before the frames are built, so the last frame
            ' matches the final display.
            create_displayed_image()

            If use_transition Then
                Dim image_1 As Bitmap
                Dim image_2 As Bitmap
                ' Both frames are scaled to the size actually drawn. Normal and stretch modes give
                ' the full area, and zoom mode gives the fitted size. Scaled_zoom mode keeps the
                ' picture's own size, so that draw crops each frame as it crops the picture.
                Dim drawn_size As Point = Me.get_drawn_image_size(New Rectangle(0, 0, Me.size.Width, Me.size.Height))


                image_1 = New Bitmap(drawn_size.X, drawn_size.Y)
                Graphics.FromImage(image_1).DrawImage(ancienne_image, 0, 0, drawn_size.X, drawn_size.Y)
                image_2 = New Bitmap(drawn_size.X, drawn_size.Y)
                Graphics.FromImage(image_2).DrawImage(_image, 0, 0, drawn_size.X, drawn_size.Y)

                obj_transition = New DomotixImageTransformer.cls_image_transition(image_1, image_2, Me.transition, 5)

                ' While a transition runs, _image holds an intermediate frame, not the loaded
                ' picture.
                _image = obj_transition.GetNextImage
            End If


            has_changes = True
        End Set
    End Property

    Public Sub New(ByVal e_parent_name As String, ByVal e_name As String, ByRef e_screen As cls_screen)
        MyBase.New(e_parent_name, e_name, e_screen)
        backcolor = Color.Transparent
        image_size = cls_enumeration.enum_img_size.zoom
        Me.interact_on_clic = False
        Me.interact_on_mouse_move = False
        transform_boolean_src_to_text = True
    End Sub

    Public Overrides Sub click(ByVal e_position As System.Drawing.Point)

    End Sub

    Public Overrides Sub draw(ByVal e_g As System.Drawing.Graphics, ByVal e_area As System.Drawing.Rectangle)
        If Not IsNothing(image) Then
            If e_area.Height <= 0 Then Exit Sub 'bug en cas d'image + taille, la ractange est en cours de redimensionnement, une fraction de seconde, la hauteur est -x le 1er draw
            If image.PixelFormat = Imaging.PixelFormat.Undefined Then Exit Sub
            If Not Me.conditions.condition_is_satisfied Then Exit Sub
            If Me.breathe Then
                ' Breathing shrinks the area by breathe_value on each side. A value of 5 removes
                ' 10 px of width and height.
                e_area.Location = New Point(e_area.Location.X + Me.breathe_value, e_area.Location.Y + Me.breathe_value)
                e_area.Size = New Size(e_area.Size.Width - (2 * Me.breathe_value), e_area.Size.Height - (2 * Me.breathe_value))
            End If

            If Not Me.backcolor.Equals(Color.Transparent) Then
                e_g.FillRectangle(New SolidBrush(Me.backcolor), e_area)
            End If

            Try

                Select Case image_size
                    Case cls_enumeration.enum_img_size.normal
                        e_g.DrawImage(image, e_area.X, e_area.Y, e_area.Width, e_area.Height)

                    Case cls_enumeration.enum_img_size.stretch
                        e_g.DrawImage(image, e_area.X, e_area.Y, e_area.Width, e_area.Height)

                    Case cls_enumeration.enum_img_size.zoom
                        Dim zoom As Double
                        ' Zoom fits the whole picture and centres it. Example: an 800x600 picture
                        ' in a 400x400 area gives ratios 2 and 1.5, so zoom is 2 and it draws
                        ' 400x300 at a y offset of 50.
                        Dim width_ratio As Double = image.Width / e_area.Width
                        Dim height_ratio As Double = image.Height / e_area.Height
                        zoom = IIf(width_ratio > height_ratio, width_ratio, height_ratio)
                        Dim redim_img_width As Integer = image.Width / zoom
                        Dim redim_img_height As Integer = image.Height / zoom
                        Dim drawing_img_X As Integer = e_area.X + ((e_area.Width - redim_img_width) / 2)
                        Dim drawing_img_Y As Integer = e_area.Y + ((e_area.Height - redim_img_height) / 2)
                        e_g.DrawImage(image, drawing_img_X, drawing_img_Y, redim_img_width, redim_img_height)
                    Case cls_enumeration.enum_img_size.scaled_zoom

                        ' Scaled zoom fills the width and crops the height around the centre.
                        ' Example: a 400x400 picture in a 200x100 area uses source rows 100 to
                        ' 300.
                        Dim img_height_proportionnal As Integer = e_area.Height / (e_area.Width / image.Width)
                        Dim src_rectangle As New RectangleF(0, CInt((image.Height - img_height_proportionnal) / 2), image.Width, img_height_proportionnal)

                        ' src_rectangle is the part of the picture that is drawn into the area.
                        e_g.DrawImage(image, New RectangleF(e_area.X, e_area.Y, e_area.Width, e_area.Height), src_rectangle, GraphicsUnit.Pixel)
                End Select


                MyBase.draw(e_g, e_area)

            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Erreur sur draw du ctrl image: " & ex.Message)
            End Try
        End If
    End Sub

    Private Function get_drawn_image_size(ByVal e_area As System.Drawing.Rectangle) As Point
        Dim re As New Point

        Select Case image_size
            Case cls_enumeration.enum_img_size.scaled_zoom
                re = New Point(image.Width, image.Height)
            Case cls_enumeration.enum_img_size.stretch
                re = New Point(e_area.Width, e_area.Height)

            Case cls_enumeration.enum_img_size.normal
                re.X = e_area.Width
                re.Y = e_area.Height

            Case cls_enumeration.enum_img_size.zoom
                Dim zoom As Double
                Dim width_ratio As Double = image.Width / e_area.Width
                Dim height_ratio As Double = image.Height / e_area.Height
                zoom = IIf(width_ratio > height_ratio, width_ratio, height_ratio)
                re.X = image.Width / zoom
                re.Y = image.Height / zoom
        End Select

        Return re
    End Function

    Public Overrides Sub init_from_node(ByVal e_node As System.Xml.XmlNode, ByVal e_xml_dir As String)
        MyBase.init_from_node(e_node, e_xml_dir)

        If Not IsNothing(e_node.Attributes("value")) Then
            ' Paths are relative to the XML file's directory.
            If Not e_node.Attributes("value").Value = "" Then image = cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("value").Value, True)
        End If

        If Not IsNothing(e_node.Attributes("backcolor")) Then
            If Not e_node.Attributes("backcolor").Value = "" Then backcolor = cls_skin_tools.get_color(e_node.Attributes("backcolor").Value)
        End If

        ' "auto" takes the loaded picture's pixel size, so the value attribute must be loaded
        ' first.
        If formule_height = "auto" And Not IsNothing(image) Then formule_height = image.Height.ToString
        If formule_width = "auto" And Not IsNothing(image) Then formule_width = image.Width.ToString
        ' Only "1" turns reflection on.
        If Not IsNothing(e_node.Attributes("img_reflect")) Then img_reflect = e_node.Attributes("img_reflect").Value = "1"
        If Not IsNothing(e_node.Attributes("effect_3d")) Then
            Select Case e_node.Attributes("effect_3d").Value
                Case "none" : effect_3d = 0
                Case "left" : effect_3d = -1
                Case "right" : effect_3d = 1
            End Select
        End If
        If Not IsNothing(e_node.Attributes("transition")) Then
            Select Case e_node.Attributes("transition").Value
                Case "center_grow" : transition = DomotixImageTransformer.enum_transition.CenterGrow
                Case "fade" : transition = DomotixImageTransformer.enum_transition.Fade
                Case "rotate_horizontal" : transition = DomotixImageTransformer.enum_transition.HorizontalRotate
                Case "rotate_vertical" : transition = DomotixImageTransformer.enum_transition.VerticalRotate
                Case "slide_down_to_up" : transition = DomotixImageTransformer.enum_transition.SlideDownToUp
                Case "slide_left_to_right" : transition = DomotixImageTransformer.enum_transition.SlideLeftToRight
                Case "slide_right_to_left" : transition = DomotixImageTransformer.enum_transition.SlideRightToLeft
                Case "slide_up_to_down" : transition = DomotixImageTransformer.enum_transition.SlideUpToDown
            End Select

        End If

        If Not IsNothing(e_node.Attributes("overlapped_image")) Then
            If Not e_node.Attributes("overlapped_image").Value = "" Then Me.overlapped_image = cls_image.load_image(e_xml_dir & "\" & e_node.Attributes("overlapped_image").Value, True)
        End If


        If Not IsNothing(e_node.Attributes("mode")) Then
            ' The mode is matched case-insensitively. Unknown modes keep the zoom default.
            Select Case e_node.Attributes("mode").Value.ToLower
                Case "normal" : image_size = cls_enumeration.enum_img_size.normal
                Case "stretch" : image_size = cls_enumeration.enum_img_size.stretch
                Case "zoom" : image_size = cls_enumeration.enum_img_size.zoom
                Case "scaled_zoom" : image_size = cls_enumeration.enum_img_size.scaled_zoom
            End Select
        End If

        For Each node As XmlNode In e_node.ChildNodes
            Select Case node.Name.ToLower
                Case "margin"

                    If Not IsNothing(node.Attributes("top")) Then
                        ' Margin text is converted implicitly to Integer, so a non-numeric value
                        ' throws.
                        If Not node.Attributes("top").Value = "" Then Me.margin_top = node.Attributes("top").Value
                    End If
              
                    If Not IsNothing(node.Attributes("left")) Then
                        If Not node.Attributes("left").Value = "" Then Me.margin_left = node.Attributes("left").Value
                    End If
                
                    If Not IsNothing(node.Attributes("right")) Then
                        If Not node.Attributes("right").Value = "" Then Me.margin_right = node.Attributes("right").Value
                    End If
                 
                    If Not IsNothing(node.Attributes("bottom")) Then
                        If Not node.Attributes("bottom").Value = "" Then Me.margin_bottom = node.Attributes("bottom").Value
                    End If
            End Select
        Next
        ' This runs again here because the image setter above ran before the overlay, margins,
        ' reflection and tilt were read.
        create_displayed_image()
    End Sub

    Public Overrides Sub scroll(ByVal e_position As System.Drawing.Point, ByVal e_delta As Short)

    End Sub

    Public Overrides Sub on_resize()

    End Sub
  
    Public Overrides Sub Dispose()
        If Not IsNothing(image) Then _image = Nothing
    End Sub

    Public Overrides Sub update_my_information(ByVal e_name As String, ByRef e_value As Object)
        MyBase.update_my_information(e_name, e_value)
        ' With no source template, data updates never change the picture.
        If Me.domotix_source = "" Then Exit Sub
        ' An Image or Nothing is displayed directly without building a path.
        If TypeOf (e_value) Is Image Or (IsNothing(e_value) = True) Then
            Me.image = e_value
        Else
            ' domotix_source is a template. Each {name} is replaced by that source's non-Bitmap,
            ' non-null value, so "{temp}.png" with temp=21 becomes "21.png".
            Dim chemin_image As String = Me.domotix_source

            For Each p_source As cls_source In h_sources
                If Not TypeOf p_source.value Is Bitmap Then
                    If Not IsNothing(p_source.value) Then
                        Me.value_changed = True

                        chemin_image = chemin_image.Replace("{" & p_source.name & "}", CStr(p_source.value))
                    End If
                End If
            Next

            If chemin_image = "" Then
                Me.image = Nothing

            ElseIf chemin_image.ToLower.StartsWith("http://") Then
                Try
                    Me.image = cls_http.instance.get_picture(chemin_image, True)
                Catch ex As Exception
                    ' A failed download clears the picture. A failed file load keeps the previous
                    ' one, and a path that does not exist changes nothing.
                    Me.image = Nothing
                    cls_log.log(cls_log.enum_log_criticity.error, "Impossible d'afficher l'image a partir de cette adresse: " & chemin_image & " - " & ex.Message)
                End Try
            ElseIf IO.File.Exists(chemin_image) Then
                img_loaded_path = chemin_image
                Try
                    Me.image = cls_image.load_image(chemin_image, True)
                Catch ex As Exception
                    cls_log.log(cls_log.enum_log_criticity.error, "Errreur lors du chargement de l'image: " & ex.Message)
                End Try
            End If

        End If
    End Sub

  

    Public Overrides Sub on_deplacement()

    End Sub

    Public Overrides Function get_xml_name() As String
        Return "image"
    End Function

  

    ''' <summary>
    ''' Each call builds on whatever _image currently holds. Calling it twice on the same picture
    ''' stacks the overlay and effects again.
    ''' </summary>
    Private Function create_displayed_image() As Image
        If Not IsNothing(Me._image) Then
            If Not IsNothing(Me.overlapped_image) Then
                Dim re_dim As Double = 1
                ' An overlay larger than the picture in either dimension scales the picture up by
                ' the bigger ratio. Example: a 100x50 picture with a 200x200 overlay gives ratios
                ' 2 and 4, so the picture becomes 400x200 plus margins.
                If Me._image.Width < Me.overlapped_image.Width Or Me._image.Height < Me.overlapped_image.Height Then
                    Dim width_ratio As Double = Me.overlapped_image.Width / Me._image.Width
                    Dim height_ratio As Double = Me.overlapped_image.Height / Me._image.Height
                    re_dim = IIf(width_ratio > height_ratio, width_ratio, height_ratio)
                End If

                Dim img_combinee As New Bitmap(CInt(Me._image.Width * re_dim + margin_left + margin_right), CInt(Me.image.Height * re_dim + (margin_bottom + margin_top)))
                Dim g As Graphics = System.Drawing.Graphics.FromImage(img_combinee)
                g.DrawImage(Me._image, margin_left, margin_top, CInt(Me._image.Width * re_dim), CInt(Me._image.Height * re_dim))
                ' The overlay is stretched over the whole canvas, margins included.
                g.DrawImage(Me.overlapped_image, 0, 0, img_combinee.Width, img_combinee.Height)
                Me._image = img_combinee

            End If

            If Me.img_reflect Or Not Me.effect_3d = 0 Then
                ' This runs after the overlay, so reflection and tilt apply to the combined
                ' picture.
                Me._image = DomotixImageTransformer.cls_image.CreatePrettyPicture(Me._image, True, Me.effect_3d)
            End If
        End If
    End Function

    Public Overrides Sub on_after_draw()
        MyBase.on_after_draw()
        ' After each draw, the next frame is taken and another redraw is requested. Once the
        ' transition ends, the transition object is disposed.
        If Not IsNothing(obj_transition) Then
            _image = obj_transition.GetNextImage
            has_changes = True
            If obj_transition.TransitionEnded Then
                obj_transition.Dispose()
                obj_transition = Nothing
            End If
        End If
    End Sub

    Public Overrides Sub do_ok()

    End Sub
End Class
