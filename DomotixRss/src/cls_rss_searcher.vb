' Sends a keyword to a remote search page and scrapes the returned HTML into a collection of
' stream entries, using three regular expressions in turn. The name pattern runs first and creates
' one entry per match. Descriptions and URLs are then assigned by position, so the nth match fills
' the nth entry. An empty response skips all parsing and returns an empty collection.
Imports System.Text.regularexpressions

Public Class cls_rss_searcher

    Public Sub New()
    End Sub

    Public Function search(ByVal e_keyword As String) As col_rss_stream
        Dim html As String
        Dim result As New col_rss_stream
        ' The keyword is URL-encoded so that spaces or ampersands cannot split the query string.
        Dim url As String = "http://www.lamoooche.com/rechercher_fil_information.php?mMotsCles=" & Web.HttpUtility.UrlEncode(e_keyword)
        html = DomotixTools.cls_http.instance.get_url(url)

        If Not html = "" Then

            'get names
            Dim pattern As String = "<a href=""..(\d*),flux-rss-([^""]*)"" title=""D.eacute;tail du flux ([^""]*)"">([^""]*)</a>"
            Dim objRegex As New System.Text.RegularExpressions.Regex(pattern, RegexOptions.IgnoreCase)
            If objRegex.IsMatch(html) Then
                ' Only group 4, the link text, is read. The three earlier groups are captured but
                ' not used.
                For Each foundMatch As Match In objRegex.Matches(html)
                    Dim obj As New cls_rss_stream
                    obj.name = foundMatch.Groups(4).Value
                    result.add(obj)
                Next
            End If

            'get description
            pattern = "<div class=""fiche-flux-rss-desc"" ><em>([^<]*)</em>"
            objRegex = New System.Text.RegularExpressions.Regex(pattern, RegexOptions.IgnoreCase)
            If objRegex.IsMatch(html) Then
                Dim num As Integer = 0
                For Each foundMatch As Match In objRegex.Matches(html)
                    ' Matches are paired with entries by index. With 3 names and 5 descriptions,
                    ' descriptions 4 and 5 are dropped. With 5 names and 3 descriptions, the last
                    ' two entries keep a Nothing description.
                    If num < result.count Then
                        Dim obj As cls_rss_stream = result.Items(num)
                        obj.description = foundMatch.Groups(1).Value
                    End If
                    num += 1
                Next
            End If

            'get url
            pattern = "<input name=""urlrss"" class=""formulaire_field"" type=""text"" value=""([^""]*)"" size=""55"" maxlength=""255"" />"
            objRegex = New System.Text.RegularExpressions.Regex(pattern, RegexOptions.IgnoreCase)
            If objRegex.IsMatch(html) Then
                Dim num As Integer = 0
                For Each foundMatch As Match In objRegex.Matches(html)
                    ' Same positional pairing as the descriptions, so a page whose blocks are out
                    ' of step would attach URLs to the wrong names.
                    If num < result.count Then
                        Dim obj As cls_rss_stream = result.Items(num)
                        obj.url = foundMatch.Groups(1).Value
                    End If
                    num += 1
                Next
            End If
        End If
        Return result
    End Function
End Class

Public Class cls_rss_stream
    Public name As String
    Public url As String
    Public description As String
End Class

''' <summary>
''' Typed wrapper over CollectionBase. Add and the default Items indexer go through the untyped
''' inner List, and Count comes from the base class.
''' </summary>
Public Class col_rss_stream
    Inherits CollectionBase


    Public Sub Add(ByVal elt As cls_rss_stream)
        Me.List.Add(elt)
    End Sub

    Default Public ReadOnly Property Items(ByVal Index As Integer) As cls_rss_stream
        Get
            Return Me.List(Index)
        End Get
    End Property
End Class
