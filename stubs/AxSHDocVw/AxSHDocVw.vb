' Stand-in for the Internet Explorer browser control (AxSHDocVw/SHDocVw), a renderer that can't
' be had here: it loads each page through the default proxy, keeps the URL, the title, the
' history and the page state the code reads (scroll position, value typed into the page, the last
' click), raises the navigation events and asks for the new windows a page's script opens
' (window.open), and draws nothing of the page.
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace SHDocVw
    Public Enum tagREADYSTATE
        READYSTATE_UNINITIALIZED = 0
        READYSTATE_LOADING = 1
        READYSTATE_LOADED = 2
        READYSTATE_INTERACTIVE = 3
        READYSTATE_COMPLETE = 4
    End Enum

    Public Enum OLECMDID
        OLECMDID_ZOOM = 19
    End Enum

    Public Enum OLECMDEXECOPT
        OLECMDEXECOPT_DODEFAULT = 0
        OLECMDEXECOPT_PROMPTUSER = 1
        OLECMDEXECOPT_DONTPROMPTUSER = 2
    End Enum
End Namespace

Namespace AxSHDocVw
    Public Class DWebBrowserEvents2_NewWindow3Event
        Public cancel As Boolean
        Public bstrUrl As String
    End Class

    Public Class DWebBrowserEvents2_NavigateErrorEvent
        Public cancel As Boolean
        Public uRL As Object
        Public statusCode As Object
    End Class

    Public Class DWebBrowserEvents2_NavigateComplete2Event
        Public uRL As Object
    End Class

    Public Class DWebBrowserEvents2_StatusTextChangeEvent
        Public text As String
    End Class

    ''' <summary>
    ''' The part of the page's document the code reads and writes.
    ''' </summary>
    Public Class cls_document
        Public title As String = ""
        Public html As String = ""
        Public body As New cls_element
        Public activeelement As New cls_element
    End Class

    Public Class cls_element
        Private _scroll_top As Integer
        Public value As String = ""

        ''' <summary>
        ''' As in a page, the scroll position stops at the top.
        ''' </summary>
        Public Property scrollTop() As Integer
            Get
                Return _scroll_top
            End Get
            Set(ByVal value As Integer)
                _scroll_top = Math.Max(0, value)
            End Set
        End Property
    End Class

    Public Class AxWebBrowser
        Inherits Control

        Public Event NewWindow3 As EventHandler(Of DWebBrowserEvents2_NewWindow3Event)
        Public Event NavigateError As EventHandler(Of DWebBrowserEvents2_NavigateErrorEvent)
        Public Event NavigateComplete2 As EventHandler(Of DWebBrowserEvents2_NavigateComplete2Event)
        Public Event StatusTextChange As EventHandler(Of DWebBrowserEvents2_StatusTextChangeEvent)

        Private history As New List(Of String)
        Private position As Integer = -1
        Private _document As New cls_document
        Private _ready_state As SHDocVw.tagREADYSTATE = SHDocVw.tagREADYSTATE.READYSTATE_UNINITIALIZED
        Public zoom As Integer = 3
        ''' <summary>
        ''' Where the page was last clicked, in the control's coordinates.
        ''' </summary>
        Public last_click As Drawing.Point

        ''' <summary>
        ''' The keys stay with the program's window, which reads the remote's commands.
        ''' </summary>
        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
        End Sub

        Public ReadOnly Property LocationURL() As String
            Get
                If position < 0 Then Return ""
                Return history(position)
            End Get
        End Property

        Public ReadOnly Property ReadyState() As SHDocVw.tagREADYSTATE
            Get
                Return _ready_state
            End Get
        End Property

        Public ReadOnly Property Document() As Object
            Get
                Return _document
            End Get
        End Property

        Public Sub Navigate(ByVal e_url As String)
            Navigate2(e_url)
        End Sub

        ''' <summary>
        ''' An address without a scheme that is no file is a web address, kept in its full form.
        ''' </summary>
        Public Sub Navigate2(ByVal e_url As Object)
            Dim l_url As String = e_url.ToString
            If Not l_url.Contains("://") AndAlso Not IO.File.Exists(l_url) Then l_url = "http://" & l_url
            If l_url.StartsWith("http") Then l_url = New Uri(l_url).AbsoluteUri
            While history.Count > position + 1
                history.RemoveAt(history.Count - 1)
            End While
            history.Add(l_url)
            position = history.Count - 1
            load()
        End Sub

        Public Sub GoBack()
            If position <= 0 Then Throw New InvalidOperationException("No previous page")
            position -= 1
            load()
        End Sub

        Public Sub GoForward()
            If position >= history.Count - 1 Then Throw New InvalidOperationException("No next page")
            position += 1
            load()
        End Sub

        Public Sub ExecWB(ByVal e_command As SHDocVw.OLECMDID, ByVal e_option As SHDocVw.OLECMDEXECOPT, ByVal e_in As Object, ByVal e_out As Object)
            If e_command = SHDocVw.OLECMDID.OLECMDID_ZOOM Then zoom = CInt(e_in)
        End Sub

        ''' <summary>
        ''' Reads the page (a web address through the default proxy, else a file), then raises the
        ''' status and navigation events; a page that fails raises NavigateError.
        ''' </summary>
        Private Sub load()
            Dim l_url As String = LocationURL
            _ready_state = SHDocVw.tagREADYSTATE.READYSTATE_LOADING
            _document = New cls_document
            RaiseEvent StatusTextChange(Me, New DWebBrowserEvents2_StatusTextChangeEvent With {.text = "Ouverture de " & l_url})
            Try
                If l_url.StartsWith("http") Then
                    Using l_client As New WebClient
                        _document.html = l_client.DownloadString(l_url)
                    End Using
                Else
                    _document.html = IO.File.ReadAllText(l_url.Replace("file:///", ""))
                End If
                Dim l_title As Match = Regex.Match(_document.html, "<title>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If l_title.Success Then _document.title = WebUtility.HtmlDecode(l_title.Groups(1).Value.Trim)
            Catch ex As Exception
                RaiseEvent NavigateError(Me, New DWebBrowserEvents2_NavigateErrorEvent With {.uRL = l_url, .statusCode = ex.Message})
            End Try
            _ready_state = SHDocVw.tagREADYSTATE.READYSTATE_COMPLETE
            RaiseEvent NavigateComplete2(Me, New DWebBrowserEvents2_NavigateComplete2Event With {.uRL = l_url})
            RaiseEvent StatusTextChange(Me, New DWebBrowserEvents2_StatusTextChangeEvent With {.text = "Terminé"})
            For Each l_popup As Match In Regex.Matches(_document.html, "window\.open\(\s*['""]([^'""]+)['""]")
                open_popup(l_popup.Groups(1).Value)
            Next
        End Sub

        ''' <summary>
        ''' A page asking for a new window.
        ''' </summary>
        Private Sub open_popup(ByVal e_url As String)
            Dim l_event As New DWebBrowserEvents2_NewWindow3Event With {.bstrUrl = e_url}
            RaiseEvent NewWindow3(Me, l_event)
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            last_click = e.Location
            MyBase.OnMouseClick(e)
        End Sub
    End Class
End Namespace
