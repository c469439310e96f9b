''' <summary>
''' Wraps the ActiveX web browser so a form can drive it through simple calls and hear back through
''' three events. Navigation goes through goto, back and forward, and a blank, missing URL loads a
''' generated black page. Popups are routed through the host via evt_confirm_open_popup, and
''' navigation completions and status text are forwarded as events. The click, scroll, text-size and
''' write helpers act on the current page or on screen coordinates computed from the parent's
''' position.
''' </summary>
Public Class ctrl_web
    Inherits AxSHDocVw.AxWebBrowser
    ''' <summary>
    ''' Each value is passed unchanged to ExecWB as the zoom argument, so only these three levels
    ''' are reachable through set_text_size.
    ''' </summary>
    Public Enum enum_text_size
        petit = 2
        moyen = 3
        grand = 4
    End Enum
    Public Event evt_confirm_open_popup(ByRef e_result As Boolean)
    Public Event evt_page_has_change(ByVal e_url As String)
    Public Event evt_status_text_change(ByVal e_text As String)
    Private Shared _no_page_url As String
    ''' <summary>
    ''' Built lazily on first read and then cached in the shared field for every instance. The black
    ''' page file is written into the startup folder only if it does not already exist.
    ''' </summary>
    Public Shared ReadOnly Property no_page_url As String
        Get
            If IsNothing(_no_page_url) Then
                _no_page_url = Application.StartupPath + "\nopage.html"
                If Not System.IO.File.Exists(_no_page_url) Then
                    Dim t_stream_writer As System.IO.StreamWriter
                    t_stream_writer = New System.IO.StreamWriter(_no_page_url)
                    t_stream_writer.Write("<html><body bgcolor=""#000000""></body></html>") : t_stream_writer.Close()
                End If
            End If
            Return _no_page_url
        End Get
    End Property
    ''' <summary>
    ''' Pumps the message loop so the browser can keep loading, and returns once it reports
    ''' complete. It gives up after 10000 ms of TickCount, so a page still loading at that point is
    ''' left unfinished.
    ''' </summary>
    Public Sub wait_until_page_load()
        Dim t_time As Long = Environment.TickCount
        While Not Me.ReadyState = SHDocVw.tagREADYSTATE.READYSTATE_COMPLETE
            System.Windows.Forms.Application.DoEvents()
            If Environment.TickCount - t_time > 10000 Then : Exit While : End If
        End While
    End Sub
    Public Sub set_text_size(ByVal e_size As enum_text_size)
        Try
            Me.ExecWB(SHDocVw.OLECMDID.OLECMDID_ZOOM, SHDocVw.OLECMDEXECOPT.OLECMDEXECOPT_DONTPROMPTUSER, e_size, 0)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub write(ByVal e_txt As String)
        Try
            Me.Document.activeelement.value = e_txt
        Catch ex As Exception
        End Try
    End Sub
    Public Function get_current_page_title() As String
        Try
            Return Me.Document.title
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function get_current_url() As String
        Try
            Return Me.LocationURL
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' The browser never opens its own popup window. If a handler sets the flag True, the popup URL
    ''' is loaded in this control; with no handler, the flag stays False and the popup is dropped.
    ''' </summary>
    Private Sub AxWebBrowser1_NewWindow3(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_NewWindow3Event) Handles Me.NewWindow3
        Dim t_result As Boolean
        RaiseEvent evt_confirm_open_popup(t_result)
        If t_result = True Then
            Me.Navigate(e.bstrUrl)
        End If
        e.cancel = True
    End Sub
    ''' <summary>
    ''' Cancelling stops the browser from showing its own error page.
    ''' </summary>
    Private Sub ctrl_web_NavigateError(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_NavigateErrorEvent) Handles Me.NavigateError
        e.cancel = True
    End Sub
    ''' <summary>
    ''' Builds a screen point from the parent's and this control's positions plus half the size. For
    ''' example, parent Left 100, control Left 10 and Width 300 give X = 260.
    ''' </summary>
    Public Sub click_center()
        If IsNothing(Me.Parent) Then Exit Sub
        Dim t_p As Point
        t_p.X = Me.Parent.Left + Me.Left + Me.Width / 2
        t_p.Y = Me.Parent.Top + Me.Top + Me.Height / 2
        DomotixTools.cls_mouse.clickat(t_p, DomotixTools.cls_mouse.mouse_buttons.left)
    End Sub
    Public Sub click_at(ByVal e_p As Point)
        If IsNothing(Me.Parent) Then Exit Sub
        Dim t_p As Point
        t_p.X = Me.Parent.Left + Me.Left + e_p.X
        t_p.Y = Me.Parent.Top + Me.Top + e_p.Y
        If TypeOf Me.Parent Is Form Then
            ' The point is moved down 20 pixels unless the parent form is borderless.
            If CType(Me.Parent, Form).FormBorderStyle <> FormBorderStyle.None Then
                t_p.Y += 20
            End If
        End If
        DomotixTools.cls_mouse.clickat(t_p, DomotixTools.cls_mouse.mouse_buttons.left)
    End Sub
    Public Sub [goto](ByVal e_url As String)
        Try
            ' Nothing also compares equal to "" in VB, so both empty and missing URLs load the
            ' generated page.
            If e_url = "" OrElse IsNothing(e_url) Then
                Navigate2(no_page_url)
            Else
                Navigate2(e_url.ToString)
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub back()
        Try
            Me.GoBack()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub forward()
        Try
            Me.GoForward()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ctrl_web_NavigateComplete2(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_NavigateComplete2Event) Handles Me.NavigateComplete2
        RaiseEvent evt_page_has_change(Me.LocationURL)
    End Sub
    ''' <summary>
    ''' Moves 40 pixels per call. Errors, such as no document being loaded, are ignored.
    ''' </summary>
    Public Sub scroll_up()
        Try
            Me.Document.body.scrollTop = Me.Document.body.scrollTop - 40
        Catch ex As Exception
        End Try
    End Sub
    Public Sub scroll_down()
        Try
            Me.Document.body.scrollTop = Me.Document.body.scrollTop + 40
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ctrl_web_StatusTextChange(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_StatusTextChangeEvent) Handles Me.StatusTextChange
        RaiseEvent evt_status_text_change(e.text)
    End Sub
End Class
