' Shows the dialog_alert screen as an overlay that closes when clicked. Each paint draws the
' screen into a new client-sized bitmap, then copies it onto the control with its own Graphics.
' The empty OnPaintBackground skips background erasing. Every visibility change, showing or
' hiding, looks up dialog_alert again and lays it out to the control's size.
Imports ZalviVo
Imports DomotixTools
Imports System

Partial Public Class uc_alert
    Private double_buffer As Image
    Public screen As cls_screen

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If IsNothing(double_buffer) = False Then double_buffer.Dispose()
        double_buffer = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
        'draw screen
        If IsNothing(screen) = False Then
            Using buffer_graphics As Graphics = Graphics.FromImage(double_buffer)
                screen.draw(buffer_graphics, e.ClipRectangle, e.ClipRectangle)
            End Using
        End If
        'paste
        Using control_graphics As Graphics = Me.CreateGraphics
            control_graphics.DrawImage(double_buffer, 0, 0)
        End Using
        'clear double buffer
        GC.Collect()
    End Sub

    Private Sub uc_alert_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        screen = cls_navigator.get_screen_by_name("dialog_alert")
        If IsNothing(screen) = False Then
            screen.on_resize(New Rectangle(0, 0, Me.Width, Me.Height))
        End If
    End Sub

    Private Sub uc_alert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Me.Visible = False
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
    End Sub
End Class
