''' <summary>
''' Finds the window whose class name is Shell_TrayWnd and passes show mode 5 or 0 to display or
''' hide it.
''' </summary>
Public Class cls_taskbar

    Public Shared Sub show_taskbar()
        Dim int_mode As Integer = 5
        Dim int_win As IntPtr

        int_win = cls_api.FindWindow("Shell_TrayWnd", vbNullString)
        cls_api.ShowWindow(int_win, int_mode)
    End Sub

    Public Shared Sub hide_taskbar()
        Dim int_mode As Integer = 0
        Dim int_win As IntPtr

        int_win = cls_api.FindWindow("Shell_TrayWnd", vbNullString)
        cls_api.ShowWindow(int_win, int_mode)
    End Sub

End Class
