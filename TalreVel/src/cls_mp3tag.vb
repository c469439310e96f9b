Imports Un4seen.Bass.AddOn.Tags

''' <summary>
''' The tags of one audio file, read through the audio player. A file with no title is named after
''' itself; duration reads "mm:ss".
''' </summary>
Public Class cls_mp3tag
    Public path As String = ""
    Public artist As String = ""
    Public title As String = ""
    Public album As String = ""
    Public genre As String = ""
    Public duration As String = ""

    Public Sub init(ByRef e_audio_player As WellaVik.cls_audio_player, ByVal e_path As String)
        Dim l_tag As WellaVik.cls_tag
        path = e_path
        title = e_path.Substring(e_path.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        If title.LastIndexOf(".") > 0 Then title = title.Substring(0, title.LastIndexOf("."))
        ' The player reads tags through one stream of its own, so two readers take turns.
        SyncLock e_audio_player
            l_tag = e_audio_player.get_file_tags(e_path)
        End SyncLock
        If IsNothing(l_tag) Then Exit Sub
        If l_tag.title <> "" Then title = l_tag.title
        artist = l_tag.artist
        album = l_tag.album
        genre = l_tag.genre
        duration = l_tag.duration
    End Sub

    Public Function get_picture() As Image
        Return cls_cover.get_cover(artist, album, title)
    End Function

    ''' <summary>
    ''' Number of an ID3v1 genre, whatever its case; 255 (no genre) for a name not in the list.
    ''' </summary>
    Public Shared Function get_genre_id(ByVal e_genre As String) As Byte
        For l_index As Integer = 0 To BassTags.ID3v1Genre.Length - 1
            If String.Compare(BassTags.ID3v1Genre(l_index), e_genre, True) = 0 Then Return CByte(l_index)
        Next
        Return 255
    End Function
End Class
