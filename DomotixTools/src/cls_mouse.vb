''' <summary>
''' Clicks at a screen point, and hides the cursor while the mouse stays still.
''' </summary>
Public Class cls_mouse

    Public Enum mouse_buttons
        left
        right
        middle
    End Enum

    Private Const MOUSEEVENTF_LEFTDOWN As Integer = &H2
    Private Const MOUSEEVENTF_LEFTUP As Integer = &H4
    Private Const MOUSEEVENTF_RIGHTDOWN As Integer = &H8
    Private Const MOUSEEVENTF_RIGHTUP As Integer = &H10
    Private Const MOUSEEVENTF_MIDDLEDOWN As Integer = &H20
    Private Const MOUSEEVENTF_MIDDLEUP As Integer = &H40
    ''' <summary>
    ''' Seconds without a move before the cursor is hidden.
    ''' </summary>
    Private Const idle_delay As Integer = 5

    Private Declare Sub mouse_event Lib "user32" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As Integer)

    Public Shared cursor_is_visible As Boolean = True
    Private Shared WithEvents tim_idle As Timer
    Private Shared last_position As Point
    Private Shared last_move As Date

    Public Shared Sub clickat(ByVal e_point As Point, ByVal e_button As mouse_buttons)
        Cursor.Position = e_point
        Select Case e_button
            Case mouse_buttons.left
                mouse_event(MOUSEEVENTF_LEFTDOWN Or MOUSEEVENTF_LEFTUP, 0, 0, 0, 0)
            Case mouse_buttons.right
                mouse_event(MOUSEEVENTF_RIGHTDOWN Or MOUSEEVENTF_RIGHTUP, 0, 0, 0, 0)
            Case mouse_buttons.middle
                mouse_event(MOUSEEVENTF_MIDDLEDOWN Or MOUSEEVENTF_MIDDLEUP, 0, 0, 0, 0)
        End Select
    End Sub

    Public Shared Sub start_mouse_hiding_on_idle()
        last_position = Cursor.Position
        last_move = Now
        tim_idle = New Timer
        tim_idle.Interval = 500
        tim_idle.Start()
    End Sub

    Private Shared Sub tim_idle_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tim_idle.Tick
        If Cursor.Position <> last_position Then
            last_position = Cursor.Position
            last_move = Now
            If Not cursor_is_visible Then
                Cursor.Show()
                cursor_is_visible = True
            End If
        ElseIf cursor_is_visible AndAlso Now.Subtract(last_move).TotalSeconds >= idle_delay Then
            Cursor.Hide()
            cursor_is_visible = False
        End If
    End Sub

End Class
