' Shows a screen chosen by the form for a limited time. The form sets screen and delay, and the
' timer hides the control once delay seconds have passed since it last became visible. Until then,
' the timer repaints whenever the screen reports changed controls, and F5 rebuilds the screen from
' XML. Paints go through a client-sized bitmap drawn onto the control, and background erasing is
' skipped.
Imports DomotixTools
Imports System

Partial Public Class uc_osd
    Private double_buffer As Image
    Public screen As cls_screen
    ''' <summary>
    ''' Set only when the control becomes visible; no input handler here resets it.
    ''' </summary>
    Private last_input_tick As Long
    Public delay As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Without a screen nothing is drawn and the previous bitmap is kept.
        If IsNothing(screen) Then
            Return
        End If
        If IsNothing(double_buffer) = False Then
            double_buffer.Dispose()
        End If
        double_buffer = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
        'draw screen
        With screen
            Using buffer_graphics As Graphics = Graphics.FromImage(double_buffer)
                .draw(buffer_graphics, e.ClipRectangle, e.ClipRectangle)
            End Using
            'paste
            Using screen_graphics As Graphics = Me.CreateGraphics
                screen_graphics.DrawImage(double_buffer, 0, 0)
            End Using
            'clear double buffer
            GC.Collect()
        End With
    End Sub

    Private Sub uc_osd_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If IsNothing(screen) = False Then
            screen.on_resize(New Rectangle(0, 0, Me.Width, Me.Height))
        End If
        If Me.Visible = True Then
            last_input_tick = Environment.TickCount
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Me.Visible = False Then
            Return
        End If
        ' Example: with delay 5 the control hides on the first tick more than 5000 ms after it was
        ' shown.
        If Environment.TickCount - last_input_tick > (Me.delay * 1000) Then
            Me.Hide()
        End If
        If IsNothing(screen) = False Then
            If screen.controls.has_changes = True Then
                Me.Invalidate()
            End If
        End If
    End Sub

    Private Sub uc_osd_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F5
                If IsNothing(screen) = False Then
                    screen.recreate_from_xml()
                    Me.Invalidate()
                End If
        End Select
    End Sub

    Private Sub uc_osd_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
    End Sub
End Class
