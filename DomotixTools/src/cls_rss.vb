' Polls one RSS address on a timer and keeps a cleaned copy of its items, raising an event each
' time the list is rebuilt. The constructor starts a Threading.Timer whose callback starts a new
' thread per tick. That thread retrieves the feed and then, under feeds_lock, clears the shared
' col_feed and refills it with cls_feed objects whose text fields go through replace_html_entities
' and then remove_html_tags. The event hands out that same collection object rather than a
' snapshot.
Imports System.Threading

Public Class cls_rss
    Private url As String
    Private request_interval As Integer = 180
    Private WithEvents obj_rss As RssReader.RssReader
    Public feeds As col_feed
    Private tim As Threading.Timer
    Private ReadOnly feeds_lock As New Object
    Public index As String

    Public Event evt_new_item(ByVal e_sender As String, ByVal obj As col_feed)

    Public Sub New(ByVal e_index As String, ByVal e_url As String, ByVal e_request_interval As Integer)
        Dim timerDelegate As TimerCallback

        index = e_index
        feeds = New col_feed

        obj_rss = New RssReader.RssReader

        url = e_url
        request_interval = e_request_interval

        timerDelegate = AddressOf Me.tim_Tick
        ' A due time of 0 starts the first fetch at once; the period is in milliseconds, so an
        ' interval of 180 gives 180000 ms between fetches.
        tim = New Threading.Timer(timerDelegate, Nothing, 0, request_interval * 1000)

    End Sub

    Public Sub get_infos()
        ' Each call gets its own thread, so a slow fetch never blocks the timer, and two fetches
        ' can run at once; feeds_lock keeps their rebuilds from interleaving.
        Dim thr_rss As Threading.Thread = New Thread(AddressOf Me.thread_get_info)

        thr_rss.Name = "thread_get_info_rss"
        thr_rss.Start()
    End Sub

    Private Sub thread_get_info()
        Dim item As RssReader.RssItem
        Dim rss As New RssReader.RssFeed
        Dim new_id As String
        Dim new_feed As cls_feed

        ' With an empty url, rss stays the freshly constructed RssFeed, so the list is still
        ' cleared and the event still raised.
        If url <> "" Then
            Try
                rss = obj_rss.Retrieve(url)
            Catch ex As Exception
                ' A failed retrieval leaves the previous list untouched and raises no event.
                Exit Sub
            End Try
        End If

        SyncLock feeds_lock
            feeds.Clear()
            If IsNothing(rss.Items) = False Then
                For Each item In rss.Items

                    new_id = create_id(item)

                    new_feed = feeds.add(item, new_id)
                Next
            End If

            ' Raised while the lock is held, so handlers run on this worker thread and can read
            ' feeds before another fetch clears it.
            RaiseEvent evt_new_item(index, feeds)
        End SyncLock
    End Sub

    Private Function create_id(ByVal e_feed As RssReader.RssItem) As String
        ' Two items with the same author, title and description text get the same id.
        Return e_feed.Author & e_feed.Title & e_feed.Description
    End Function

    Private Sub tim_Tick(ByVal state As Object)
        Me.get_infos()
    End Sub
End Class

Public Class col_feed
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_feed
        Get
            Return CType(Me.InnerList(e_index), cls_feed)
        End Get
        Set(ByVal Value As cls_feed)
            Me.InnerList(e_index) = Value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_feed)
        Me.InnerList.Add(e_value)
    End Sub

    Public Function add(ByVal e_value As RssReader.RssItem, ByVal e_id As String) As cls_feed
        Dim new_feed As New cls_feed

        new_feed.Author = cls_http.remove_html_tags(cls_http.replace_html_entities(e_value.Author))
        new_feed.Comments = cls_http.remove_html_tags(cls_http.replace_html_entities(e_value.Comments))
        new_feed.descriptin = cls_http.remove_html_tags(cls_http.replace_html_entities(e_value.Description))
        new_feed.id = e_id
        new_feed.title = cls_http.remove_html_tags(cls_http.replace_html_entities(e_value.Title))
        new_feed.pub_date = e_value.Pubdate
        new_feed.link = e_value.Link
        Me.InnerList.Add(new_feed)
        Return new_feed
    End Function

    ''' <summary>
    ''' Linear scan by id; when nothing matches, the function ends and returns the Boolean default,
    ''' False.
    ''' </summary>
    Public Function does_item_id_exist(ByVal e_id As String) As Boolean
        Dim obj As cls_feed
        For Each obj In Me.InnerList
            If obj.id = e_id Then
                Return True
            End If
        Next
    End Function

End Class

Public Class cls_feed
    Public title As String
    Public descriptin As String
    Public Author As String
    Public Comments As String
    Public id As String
    ''' <summary>
    ''' Stamped when the cls_feed is built during a fetch, while pub_date keeps the feed's own
    ''' Pubdate string unchanged.
    ''' </summary>
    Public add_date As Date = Date.Now()
    Public pub_date As String
    Public link As String
End Class
