' Holds one movie's descriptive fields and turns them into either a text summary or a 200x260
' cover bitmap. get_text joins the fields with labels from cls_translation, get_text_small returns
' that same text, and ToString returns only the title. generate_video_cover replaces the image
' field. It searches an image results page for the title and downloads the first jpg address it
' finds through cls_http. If it gets no picture, it uses an embedded resource instead, then draws
' the title below the picture.
Imports System.IO
Imports DomotixTools

Public Class cls_movie_tags

#Region "variables"

#Region "public variables"

  Public num As Integer
  Public title As String
  Public synopsis As String
  Public year As Integer
  Public image As Image
  Public duration As String
  Public realisator As String
  Public actors As String
  Public category As String
  Public url As String
  Public path As String

  Public seen_duration As String

#End Region

#Region "private variables"

  Const cover_width As Integer = 200
  Const cover_height As Integer = 260

#End Region

#End Region

#Region "public subes/functions"

  Public Function get_text() As String
    Dim str As String = ""

    ' The layout is year and category, then the duration with the seen duration in brackets, a
    ' blank line, the realisator and actors lines, a blank line, then the synopsis.
    str = str & year & " - " & category & vbNewLine
    str = str & Trim(duration) & " (" & cls_translation.get_translation("video", "seen_duration") & " " & seen_duration & ")" & vbNewLine & vbNewLine

    str = str & cls_translation.get_translation("video", "realisator") & realisator & vbNewLine
    str = str & cls_translation.get_translation("video", "actors") & actors & vbNewLine & vbNewLine

    str = str & synopsis & vbNewLine

    ' Any HTML &nbsp; entities left in the fields become plain spaces.
    str = str.Replace("&nbsp;", " ")

    Return str
  End Function

  Public Function get_text_small() As String
    Return get_text()
  End Function

  Public Overrides Function ToString() As String
    Return title
  End Function

  Public Sub generate_video_cover()
    ' This is a black canvas; the white fill below leaves a 2-pixel black border.
    image = New Bitmap(cls_movie_tags.cover_width, cls_movie_tags.cover_height)
    Dim graphic As Graphics = Graphics.FromImage(image)
    graphic.Clear(Color.Black)

    'draw rectangle
    graphic.FillRectangle(Brushes.White, 2, 2, cls_movie_tags.cover_width - 4, cls_movie_tags.cover_height - 4)

    'get image on internet
    Dim url As String = "http://images.google.fr/images?q=" & Uri.EscapeDataString(Me.title) & "&svnum=10&hl=fr&lr=&sa=G&imgsz=large|xlarge"
    Dim text As String = cls_http.instance.get_url(url)
    Dim regex_expression As String = "http([^""]*).jpg"
    Dim regex As New System.Text.RegularExpressions.Regex(regex_expression, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    Dim match As System.Text.RegularExpressions.Match = regex.Match(text)

    Dim pic_cover As Image = Nothing
    If match.Success = True Then
      Dim url_pic As String = match.Groups(0).Value()
      Dim index As Integer = url_pic.IndexOf(".jpg", StringComparison.OrdinalIgnoreCase) + 4
      url_pic = url_pic.Substring(0, index)
      pic_cover = cls_http.instance.get_picture(url_pic, False)
    End If

    'get default image
    Dim str As System.IO.Stream = Nothing
    If IsNothing(pic_cover) Then
      ' This is the fallback when no match was found or the download gave no image.
      str = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("DalsaZa.clap_cinema.png")
      pic_cover = Image.FromStream(str)
    End If

    'draw pic
    graphic.DrawImage(pic_cover, 4, 4, cls_movie_tags.cover_width - 8, cls_movie_tags.cover_width - 13)
    If Not IsNothing(str) Then
      pic_cover.Dispose()
      str.Dispose()
    End If

    'draw title
    Dim format As New StringFormat()
    format.Alignment = StringAlignment.Center
    Dim title_font As New Font("Arial", 18, FontStyle.Bold)
    ' The title box starts at y=195 and is 190 wide and 65 tall, so it ends at the canvas bottom
    ' of 260.
    graphic.DrawString(title, title_font, Brushes.Black, New RectangleF(5, cls_movie_tags.cover_width - 5, cls_movie_tags.cover_width - 10, cls_movie_tags.cover_height - 195), format)
    title_font.Dispose()
    graphic.Dispose()
  End Sub

#End Region
End Class
