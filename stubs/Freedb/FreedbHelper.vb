' Stand-in for the Freedb client library, which no registry serves: asks a CDDB server through its
' HTTP interface (http://<site>/~cddb/cddb.cgi, reached through the default proxy) for the discs
' that match a query, and reads a disc's entry.
Imports System.Net

Public Class FreedbHelper
    Public UserName As String = ""
    Public Hostname As String = ""
    Public ClientName As String = ""
    Public Version As String = ""
    Private site As String = "freedb.freedb.org"

    Public Sub SetDefaultSiteAddress(ByVal e_site As String)
        site = e_site
    End Sub

    Private Function call_server(ByVal e_command As String) As String()
        Dim l_url As String = "http://" & site & "/~cddb/cddb.cgi?cmd=" & Uri.EscapeDataString(e_command).Replace("%20", "+") & _
            "&hello=" & Uri.EscapeDataString(UserName & " " & Hostname & " " & ClientName & " " & Version).Replace("%20", "+") & "&proto=6"
        Using l_client As New WebClient
            l_client.Proxy = WebRequest.DefaultWebProxy
            Return Text.Encoding.UTF8.GetString(l_client.DownloadData(l_url)).Replace(vbCr, "").Split(ChrW(10))
        End Using
    End Function

    ''' <summary>
    ''' The server's reply code: 200 gives the one match in queryResult, 210 and 211 the matches in
    ''' queryResultsColl, 202 none.
    ''' </summary>
    Public Function Query(ByVal querystring As String, ByRef queryResult As QueryResult, ByRef queryResultsColl As QueryResultCollection) As String
        Dim l_lines As String() = call_server("cddb query " & querystring)
        Dim l_code As String = l_lines(0).Split(" "c)(0)
        queryResult = Nothing
        queryResultsColl = Nothing
        If l_code = "200" Then
            queryResult = New QueryResult(l_lines(0).Substring(4))
        ElseIf l_code = "210" OrElse l_code = "211" Then
            queryResultsColl = New QueryResultCollection
            For l_index As Integer = 1 To l_lines.Length - 1
                If l_lines(l_index) = "." Then Exit For
                queryResultsColl.Add(New QueryResult(l_lines(l_index)))
            Next
        End If
        Return l_code
    End Function

    ''' <summary>
    ''' The server's reply code, 210 when the disc's entry was read into cdEntry.
    ''' </summary>
    Public Function Read(ByVal qr As QueryResult, ByRef cdEntry As CDEntry) As String
        Dim l_lines As String() = call_server("cddb read " & qr.Category & " " & qr.Discid)
        Dim l_code As String = l_lines(0).Split(" "c)(0)
        If l_code = "210" Then cdEntry = New CDEntry(l_lines, qr)
        Return l_code
    End Function
End Class

Public Class QueryResult
    Public Category, Discid, Artist, Title As String

    ''' <summary>
    ''' A match as the server lists it: "category discid Artist / Title".
    ''' </summary>
    Public Sub New(ByVal e_line As String)
        Dim l_parts As String() = e_line.Split(New Char() {" "c}, 3)
        Category = l_parts(0)
        Discid = l_parts(1)
        Dim l_title As String = If(l_parts.Length > 2, l_parts(2), "")
        Dim l_slash As Integer = l_title.IndexOf(" / ")
        Artist = If(l_slash >= 0, l_title.Substring(0, l_slash), l_title)
        Title = If(l_slash >= 0, l_title.Substring(l_slash + 3), l_title)
    End Sub
End Class

Public Class QueryResultCollection
    Inherits CollectionBase

    Public Sub Add(ByVal e_result As QueryResult)
        InnerList.Add(e_result)
    End Sub

    Default Public ReadOnly Property Item(ByVal e_index As Integer) As QueryResult
        Get
            Return CType(InnerList(e_index), QueryResult)
        End Get
    End Property
End Class

Public Class Track
    Public Property Title As String = ""
End Class

Public Class CDEntry
    Public Property Discid As String
    Public Property Artist As String
    Public Property Title As String
    Public Property Genre As String
    Public Property Year As String = ""
    Public Property Tracks As New List(Of Track)

    ''' <summary>
    ''' Reads the disc's entry (xmcd lines: DTITLE=Artist / Title, DYEAR, DGENRE, TTITLEn, a key
    ''' continued on the next lines of the same key).
    ''' </summary>
    Public Sub New(ByVal e_lines As String(), ByVal e_query As QueryResult)
        Discid = e_query.Discid
        Genre = e_query.Category
        Dim l_values As New Dictionary(Of String, String)
        For Each l_line As String In e_lines
            If l_line = "." Then Exit For
            Dim l_equal As Integer = l_line.IndexOf("="c)
            If l_line.StartsWith("#") OrElse l_equal < 0 Then Continue For
            Dim l_key As String = l_line.Substring(0, l_equal)
            If Not l_values.ContainsKey(l_key) Then l_values(l_key) = ""
            l_values(l_key) &= l_line.Substring(l_equal + 1)
        Next
        Dim l_title As String = If(l_values.ContainsKey("DTITLE"), l_values("DTITLE"), "")
        Dim l_slash As Integer = l_title.IndexOf(" / ")
        Artist = If(l_slash >= 0, l_title.Substring(0, l_slash), l_title)
        Title = If(l_slash >= 0, l_title.Substring(l_slash + 3), l_title)
        If l_values.ContainsKey("DYEAR") Then Year = l_values("DYEAR")
        If l_values.ContainsKey("DGENRE") AndAlso l_values("DGENRE") <> "" Then Genre = l_values("DGENRE")
        While l_values.ContainsKey("TTITLE" & Tracks.Count)
            Tracks.Add(New Track With {.Title = l_values("TTITLE" & Tracks.Count)})
        End While
    End Sub

    Public ReadOnly Property NumberOfTracks() As Integer
        Get
            Return Tracks.Count
        End Get
    End Property
End Class
