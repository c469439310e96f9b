' Hosts the main window, switches it between fullscreen and a windowed two-thirds size, and places
' three overlays (alert, OSD and sound) over the current navigator screen. Each show_ method lays
' out a named screen against the form's client area, then copies that screen's size and position
' to its overlay before making it visible. Window messages turn maximize into fullscreen and let a
' registered refresh message rebuild the current screen from XML. Closing asks the binder module
' to stop and can be vetoed.
Imports ZalviVo
Imports PeldaVan
Imports DomotixTools
Imports System

Partial Public Class frm_main

    Public is_fullscreen As Boolean = False

    Private normal_size As Size
    Private refresh_msg_id As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Only F5 reaches the base handler, after every visible overlay has been rebuilt from XML and
    ''' repainted. F12 is handled here alone, and other keys are ignored.
    ''' </summary>
    Public Overrides Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.F12
                If Me.is_fullscreen = True Then
                    Me.set_normal()
                Else
                    Me.set_fullscreen()
                End If
            Case Keys.F5
                If Me.Uc_osd.Visible = True Then
                    Me.Uc_osd.screen.recreate_from_xml()
                    Me.Uc_osd.Invalidate()
                End If
                If Me.Uc_alert.Visible = True Then
                    Me.Uc_alert.screen.recreate_from_xml()
                    Me.Uc_alert.Invalidate()
                End If
                If Me.Uc_sound.Visible = True Then
                    Me.Uc_sound.screen.recreate_from_xml()
                    Me.Uc_sound.Invalidate()
                End If
                MyBase.Form1_KeyDown(sender, e)
        End Select
    End Sub

    Const WM_SYSCOMMAND As Int32 = &H112
    Const SC_MAXIMIZE = &HF030 'Maximize the form (hide title bar)
    Const SC_MAXIMIZE2 = &HF032 ' same as SC_MAXIMIZE (MSDN)
    ''' <summary>
    ''' Returning early on a maximize command keeps the base class from maximizing the window
    ''' itself. The refresh id is registered in frm_main_Load, so any process that registers the
    ''' same message name can trigger a rebuild.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_SYSCOMMAND AndAlso (m.WParam.ToInt32 = SC_MAXIMIZE Or m.WParam.ToInt32 = SC_MAXIMIZE2) Then
            Me.set_fullscreen()
            Return
        End If
        If m.Msg = Me.refresh_msg_id Then
            If IsNothing(Me.get_associated_screen) = False Then
                Me.get_associated_screen.recreate_from_xml()
            End If
            handler_current_screen_has_changed()
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub frm_main_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub

    Private Sub Form1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        ' MousePosition is in screen coordinates, so only double-clicks within 20 pixels of the
        ' top of the screen leave fullscreen.
        If System.Windows.Forms.Control.MousePosition.Y < 20 And Me.is_fullscreen = True Then
            Me.set_normal()
        End If
    End Sub

    Public Sub set_fullscreen()
        cls_parameter.set_fullscreen_window(Me)
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Example: on a 1920x1080 primary screen the window becomes 1280x720. The current screen is
    ''' then laid out for the new client area and painted at once before the taskbar is shown again.
    ''' </summary>
    Public Sub set_normal()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.WindowState = Windows.Forms.FormWindowState.Normal
        Me.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 3 * 2
        Me.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 3 * 2
        Me.TopMost = False
        Me.is_fullscreen = False
        If IsNothing(cls_navigator.current_screen) = False Then
            cls_navigator.current_screen.on_resize(New Rectangle(0, 0, Me.ClientSize.Width, Me.ClientSize.Height))
        End If
        Using g As System.Drawing.Graphics = Me.CreateGraphics()
            Me.OnPaint(New PaintEventArgs(g, New Rectangle(0, 0, Me.ClientSize.Width, Me.ClientSize.Height)))
        End Using
        cls_taskbar.show_taskbar()
    End Sub

    ''' <summary>
    ''' Making the overlay visible raises its VisibleChanged, where it looks up dialog_alert again
    ''' and lays it out to the overlay's own size.
    ''' </summary>
    Public Sub show_alert()
        cls_navigator.get_screen_by_name("dialog_alert").on_resize(New Rectangle(0, 0, Me.ClientSize.Width, Me.ClientSize.Height))
        Uc_alert.Size = cls_navigator.get_screen_by_name("dialog_alert").size
        Uc_alert.Location = cls_navigator.get_screen_by_name("dialog_alert").position
        Uc_alert.BringToFront()
        Uc_alert.Visible = True
    End Sub

    Public Sub hide_alert()
        Me.Uc_alert.Visible = False
    End Sub

    ''' <summary>
    ''' e_delay is in seconds, since uc_osd multiplies it by 1000. A screen not yet loaded is built
    ''' from XML and gets first_enter_screen once. Hiding before showing makes the overlay raise
    ''' VisibleChanged again, which restarts its timeout. A name with no screen leaves the overlay
    ''' hidden.
    ''' </summary>
    Public Sub show_osd(ByVal e_screen_name As String, ByVal e_delay As Integer)
        Uc_osd.screen = cls_navigator.get_screen_by_name_without_loading(e_screen_name)
        If IsNothing(Uc_osd.screen) = False AndAlso Uc_osd.screen.is_load = False Then
            Uc_osd.screen.recreate_from_xml()
            cls_navigator.execute_screen_event("first_enter_screen", Uc_osd.screen)
        End If
        If Uc_osd.Visible = True Then
            Uc_osd.Visible = False
        End If
        If IsNothing(Uc_osd.screen) = False Then
            Uc_osd.screen.on_resize(New Rectangle(0, 0, Me.ClientSize.Width, Me.ClientSize.Height))
            Uc_osd.Size = Uc_osd.screen.size
            Uc_osd.Location = Uc_osd.screen.position
            Uc_osd.BringToFront()
            Uc_osd.delay = e_delay
            Uc_osd.Visible = True
        End If
    End Sub

    Public Sub hide_osd()
        Uc_osd.Visible = False
    End Sub

    Public Sub show_sound()
        cls_navigator.get_screen_by_name("dialog_sound").on_resize(New Rectangle(0, 0, Me.ClientSize.Width, Me.ClientSize.Height))
        Uc_sound.Size = cls_navigator.get_screen_by_name("dialog_sound").size
        Uc_sound.Location = cls_navigator.get_screen_by_name("dialog_sound").position
        Uc_sound.BringToFront()
        Uc_sound.Visible = True
    End Sub

    ''' <summary>
    ''' The stop event is raised even when the close is then cancelled. The taskbar and drawing are
    ''' handled only for a close that goes through.
    ''' </summary>
    Private Sub frm_main_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        cls_binder.h_modules.get_item_by_name("binder_module").objet.raise_event("dmtx_stop", "")
        If cls_binder.allow_to_quit = False Then
            e.Cancel = True
        End If
        If e.Cancel = False Then
            cls_taskbar.show_taskbar()
            Me.stop_draw()
        End If
    End Sub

    Public Overrides Function get_associated_screen() As cls_screen
        Return cls_navigator.current_screen
    End Function

    Private Sub frm_main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.refresh_msg_id = cls_api.RegisterWindowMessage("LorvelorRefresh")
    End Sub
End Class
