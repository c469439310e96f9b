Imports MimeTec

''' <summary>
''' Form that draws its screen (get_associated_screen) through a double buffer. A timer redraws
''' the screen when one of its controls has changed; clicks, moves and the wheel go to the screen,
''' keys to the remote in use.
''' </summary>
Public Class frm_gdi_base
    Inherits Form

    Private double_buffer As Bitmap
    Private WithEvents tim_draw As New Timer
    Private Delegate Sub dlg_screen_has_changed()

    Public Sub New()
        MyBase.New()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.Opaque, True)
        AddHandler Me.KeyDown, AddressOf Form1_KeyDown
        AddHandler cls_navigator.evt_current_screen_has_changed, AddressOf handler_current_screen_has_changed
        tim_draw.Interval = 40
        tim_draw.Start()
    End Sub

    Public Overridable Function get_associated_screen() As cls_screen
        Return Nothing
    End Function

    ''' <summary>
    ''' Where the screen's origin lies on this form: its top-left corner unless a form shows only
    ''' part of the main area.
    ''' </summary>
    Protected Overridable Function get_origin() As Point
        Return Point.Empty
    End Function

    ''' <summary>
    ''' F5 reads the screen's XML file again.
    ''' </summary>
    Public Overridable Sub Form1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.F5 AndAlso Not IsNothing(get_associated_screen) Then
            get_associated_screen.recreate_from_xml()
            handler_current_screen_has_changed()
        End If
    End Sub

    Public Sub stop_draw()
        tim_draw.Stop()
    End Sub

    ''' <summary>
    ''' Lays the screen out on the whole form and redraws it.
    ''' </summary>
    Public Sub handler_current_screen_has_changed()
        If Me.InvokeRequired Then
            Me.BeginInvoke(New dlg_screen_has_changed(AddressOf handler_current_screen_has_changed))
            Exit Sub
        End If
        double_buffer = Nothing
        If Not IsNothing(get_associated_screen) Then get_associated_screen.on_resize(New Rectangle(Point.Empty, Me.ClientSize))
        Me.Invalidate()
    End Sub

    Private Sub tim_draw_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tim_draw.Tick
        If Not IsNothing(get_associated_screen) AndAlso get_associated_screen.controls.has_changes Then Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The changed controls' areas are cleared to the back colour, then the screen draws what
    ''' changed into the buffer, which is copied to the form.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim l_screen As cls_screen = get_associated_screen()
        If Me.ClientSize.Width <= 0 Or Me.ClientSize.Height <= 0 Then Exit Sub
        If IsNothing(double_buffer) OrElse double_buffer.Size <> Me.ClientSize Then
            double_buffer = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
            Graphics.FromImage(double_buffer).Clear(Me.BackColor)
            If Not IsNothing(l_screen) Then
                For Each l_control As cls_control In l_screen.controls
                    l_control.has_changes = True
                Next
            End If
        End If
        If Not IsNothing(l_screen) Then
            Using l_g As Graphics = Graphics.FromImage(double_buffer)
                l_g.TranslateTransform(-get_origin.X, -get_origin.Y)
                Dim l_clip As New Rectangle(e.ClipRectangle.X + get_origin.X, e.ClipRectangle.Y + get_origin.Y, e.ClipRectangle.Width, e.ClipRectangle.Height)
                Dim l_region As New Region(l_clip)
                For Each l_control As cls_control In l_screen.controls
                    If l_control.has_changes Then l_region.Union(l_control.get_control_area)
                Next
                l_g.FillRegion(New SolidBrush(Me.BackColor), l_region)
                l_screen.draw(l_g, New Rectangle(Point.Empty, Me.ClientSize), l_clip)
            End Using
            l_screen.on_after_draw()
        End If
        e.Graphics.DrawImage(double_buffer, 0, 0)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        handler_current_screen_has_changed()
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        If IsNothing(get_associated_screen) Then Exit Sub
        ' The click may open a dialog that waits for the user: the mouse is let go first, so that
        ' the dialog's window gets the next clicks.
        Me.Capture = False
        If e.Button = MouseButtons.Right Then
            get_associated_screen.do_option(e.Location + New Size(get_origin))
        Else
            get_associated_screen.click(e.Location + New Size(get_origin))
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If Not IsNothing(get_associated_screen) Then get_associated_screen.mouse_move(e.Location + New Size(get_origin))
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        If Not IsNothing(get_associated_screen) Then get_associated_screen.mouse_scroll(e.Location + New Size(get_origin), CShort(e.Delta))
    End Sub

    ''' <summary>
    ''' Keys reach the remote in use as its hook would see them (pressed, then released); a key
    ''' the remote turns into an action types nothing.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If cls_main_remote.key_event(e.KeyValue) Then e.SuppressKeyPress = True
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        cls_main_remote.key_event(e.KeyValue)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        ' Backspace is passed on too: the keyboard and numeric dialogs read char 8 as a delete.
        If Not Char.IsControl(e.KeyChar) OrElse e.KeyChar = ControlChars.Back Then cls_main_remote.char_typed(e.KeyChar)
    End Sub
End Class
