' Shows the dialog_sound screen as a short-lived overlay. Clicks go to the screen, and the timer
' repaints on control changes and hides the control once a second passes with no click or change.
' Unlike the other overlays, each paint draws the whole control area rather than the clip
' rectangle and disposes its bitmap right after.
Imports ZalviVo
Imports DomotixTools

Partial Public Class uc_sound
    Private double_buffer As Image
    Public screen As cls_screen

    Private last_input_tick As Long

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If IsNothing(screen) Then
            Return
        End If
        double_buffer = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
        'draw screen
        With screen
            Using g As Graphics = Graphics.FromImage(double_buffer)
                .draw(g, New Rectangle(0, 0, Me.Width, Me.Height), New Rectangle(0, 0, Me.Width, Me.Height))
            End Using
            'paste
            Using g As Graphics = Me.CreateGraphics
                g.DrawImage(double_buffer, 0, 0)
            End Using
            'clear double buffer
            double_buffer.Dispose()
            double_buffer = Nothing
            GC.Collect()
        End With
    End Sub

    Private Sub uc_sound_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        screen = cls_navigator.get_screen_by_name("dialog_sound")
        If IsNothing(screen) = False Then
            screen.on_resize(New Rectangle(0, 0, Me.Width, Me.Height))
        End If
        If Me.Visible = True Then
            last_input_tick = Environment.TickCount
        End If
    End Sub

    Private Sub uc_sound_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Passes the click point in control coordinates and restarts the one-second timeout.
    ''' </summary>
    Private Sub uc_sound_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If IsNothing(screen) Then
            Return
        End If
        screen.click(New Drawing.Point(e.X, e.Y))
        last_input_tick = Environment.TickCount
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Me.Visible = False Then
            Return
        End If
        If IsNothing(screen) Then
            Return
        End If
        If screen.controls.has_changes = True Then
            ' OnPaint never reads its argument, so it can be called with Nothing to redraw at once
            ' instead of waiting for a paint message.
            Me.OnPaint(Nothing)
            last_input_tick = Environment.TickCount
        End If
        ' Example: a change at tick 10000 keeps the control up until the first tick after 11000.
        If Environment.TickCount - last_input_tick > 1000 Then
            Me.Hide()
        End If
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
    End Sub
End Class
