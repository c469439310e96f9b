' Stand-in for Bass.Net (see Bass.vb): the tag reader add-on and the file reader behind it, which
' takes a file's length and tags from its own data (ID3v2 and ID3v1 tags, MP3 frame headers, the
' WAV header, the .cda entry of a CD track).
Imports Un4seen.Bass

Namespace Un4seen.Bass.AddOn.Tags

    Public Class TAG_INFO
        Public title As String = ""
        Public artist As String = ""
        Public album As String = ""
        Public genre As String = ""
        Public year As String = ""
        Public track As String = ""
        Public filename As String = ""
        Friend channel As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal FileName As String)
            Me.filename = FileName
        End Sub

        ''' <summary>
        ''' Takes the stream's current META tag ("StreamTitle='Artist - Title';"). A META sync hands
        ''' 0 as its data, as BASS does, so 0 reads the tag from the channel this info was filled
        ''' from. True when the title or the artist changed.
        ''' </summary>
        Public Function UpdateFromMETA(ByVal data As Integer, ByVal utf8 As Boolean) As Boolean
            Dim l_channel As cls_channel = Bass.get_channel(channel)
            If IsNothing(l_channel) OrElse IsNothing(l_channel.meta) Then Return False
            Dim l_text As String = Text.RegularExpressions.Regex.Match(l_channel.meta, "StreamTitle='(.*?)';").Groups(1).Value
            Dim l_artist As String = ""
            Dim l_title As String = l_text
            If l_text.IndexOf(" - ") > 0 Then
                l_artist = l_text.Substring(0, l_text.IndexOf(" - "))
                l_title = l_text.Substring(l_text.IndexOf(" - ") + 3)
            End If
            If l_title = title AndAlso l_artist = artist Then Return False
            title = l_title
            artist = l_artist
            Return True
        End Function
    End Class

    ''' <summary>
    ''' The genre type the player asks about; the names of the ID3v1 genres are BassTags.ID3v1Genre.
    ''' </summary>
    Public NotInheritable Class ID3v1Genre
    End Class

    Public NotInheritable Class BassTags

        Public Shared ReadOnly ID3v1Genre As String() = {"Blues", "Classic Rock", "Country", "Dance", "Disco", "Funk", "Grunge", "Hip-Hop", "Jazz", "Metal", _
            "New Age", "Oldies", "Other", "Pop", "R&B", "Rap", "Reggae", "Rock", "Techno", "Industrial", "Alternative", "Ska", "Death Metal", "Pranks", _
            "Soundtrack", "Euro-Techno", "Ambient", "Trip-Hop", "Vocal", "Jazz+Funk", "Fusion", "Trance", "Classical", "Instrumental", "Acid", "House", _
            "Game", "Sound Clip", "Gospel", "Noise", "AlternRock", "Bass", "Soul", "Punk", "Space", "Meditative", "Instrumental Pop", "Instrumental Rock", _
            "Ethnic", "Gothic", "Darkwave", "Techno-Industrial", "Electronic", "Pop-Folk", "Eurodance", "Dream", "Southern Rock", "Comedy", "Cult", _
            "Gangsta", "Top 40", "Christian Rap", "Pop/Funk", "Jungle", "Native American", "Cabaret", "New Wave", "Psychadelic", "Rave", "Showtunes", _
            "Trailer", "Lo-Fi", "Tribal", "Acid Punk", "Acid Jazz", "Polka", "Retro", "Musical", "Rock & Roll", "Hard Rock", _
            "Folk", "Folk-Rock", "National Folk", "Swing", "Fast Fusion", "Bebop", "Latin", "Revival", "Celtic", "Bluegrass", "Avantgarde", _
            "Gothic Rock", "Progressive Rock", "Psychedelic Rock", "Symphonic Rock", "Slow Rock", "Big Band", "Chorus", "Easy Listening", _
            "Acoustic", "Humour", "Speech", "Chanson", "Opera", "Chamber Music", "Sonata", "Symphony", "Booty Bass", "Primus", "Porn Groove", _
            "Satire", "Slow Jam", "Club", "Tango", "Samba", "Folklore", "Ballad", "Power Ballad", "Rhythmic Soul", "Freestyle", "Duet", _
            "Punk Rock", "Drum Solo", "A capella", "Euro-House", "Dance Hall", "Goa", "Drum & Bass", "Club-House", "Hardcore", "Terror", _
            "Indie", "BritPop", "Afro-Punk", "Polsk Punk", "Beat", "Christian Gangsta Rap", "Heavy Metal", "Black Metal", "Crossover", _
            "Contemporary Christian", "Christian Rock", "Merengue", "Salsa", "Thrash Metal", "Anime", "JPop", "Synthpop", "Abstract", _
            "Art Rock", "Baroque", "Bhangra", "Big Beat", "Breakbeat", "Chillout", "Downtempo", "Dub", "EBM", "Eclectic", "Electro", _
            "Electroclash", "Emo", "Experimental", "Garage", "Global", "IDM", "Illbient", "Industro-Goth", "Jam Band", "Krautrock", _
            "Leftfield", "Lounge", "Math Rock", "New Romantic", "Nu-Breakz", "Post-Punk", "Post-Rock", "Psytrance", "Shoegaze", _
            "Space Rock", "Trop Rock", "World Music", "Neoclassical", "Audiobook", "Audio Theatre", "Neue Deutsche Welle", "Podcast", _
            "Indie Rock", "G-Funk", "Dubstep", "Garage Rock", "Psybient"}

        ''' <summary>
        ''' The tags of a file stream; a file with none is titled by its name.
        ''' </summary>
        Public Shared Function BASS_TAG_GetFromFile(ByVal handle As Integer, ByVal tags As TAG_INFO) As Boolean
            Dim l_channel As cls_channel = Bass.get_channel(handle)
            If IsNothing(l_channel) OrElse l_channel.length <= 0 Then Return False
            With l_channel.tags
                tags.title = .title
                tags.artist = .artist
                tags.album = .album
                tags.genre = .genre
                tags.year = .year
                tags.track = .track
            End With
            tags.filename = l_channel.source
            If tags.title = "" Then tags.title = Path.GetFileNameWithoutExtension(l_channel.source)
            tags.channel = handle
            Return True
        End Function

        ''' <summary>
        ''' The tags of a web radio: its ICY name and genre, then its current META title.
        ''' </summary>
        Public Shared Function BASS_TAG_GetFromURL(ByVal handle As Integer, ByVal tags As TAG_INFO) As Boolean
            Dim l_channel As cls_channel = Bass.get_channel(handle)
            If IsNothing(l_channel) OrElse (IsNothing(l_channel.icy_headers) AndAlso IsNothing(l_channel.meta)) Then Return False
            tags.channel = handle
            If Not IsNothing(l_channel.icy_headers) Then
                For Each l_header As String In l_channel.icy_headers
                    If l_header.StartsWith("icy-name:") Then tags.album = l_header.Substring(9).Trim
                    If l_header.StartsWith("icy-genre:") Then tags.genre = l_header.Substring(10).Trim
                Next
            End If
            tags.UpdateFromMETA(0, False)
            Return True
        End Function

        Friend Shared Function genre_name(ByVal e_genre As String) As String
            Dim l_match As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(e_genre, "^\(?(\d+)\)?(.*)$")
            If Not l_match.Success Then Return e_genre
            If l_match.Groups(2).Value <> "" Then Return l_match.Groups(2).Value
            Dim l_index As Integer = CInt(l_match.Groups(1).Value)
            If l_index < ID3v1Genre.Length Then Return ID3v1Genre(l_index)
            Return ""
        End Function
    End Class

End Namespace

Namespace Un4seen.Bass

    ''' <summary>
    ''' Reads what a stream needs from a media file: its length in decoded bytes and its tags.
    ''' </summary>
    Friend Class cls_media_file

        Private Shared ReadOnly mpeg1_bitrates As Integer() = {0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320}
        Private Shared ReadOnly mpeg2_bitrates As Integer() = {0, 8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160}
        Private Shared ReadOnly sample_rates As Integer() = {44100, 48000, 32000}

        Public Shared Function read(ByVal e_path As String, ByRef e_length As Long, ByVal e_tags As AddOn.Tags.TAG_INFO) As Boolean
            Dim l_data As Byte() = File.ReadAllBytes(e_path)
            If l_data.Length < 44 Then Return False
            Dim l_head As String = Encoding.ASCII.GetString(l_data, 0, 4) & Encoding.ASCII.GetString(l_data, 8, 4)
            Dim l_seconds As Double
            If l_head = "RIFFCDDA" Then
                ' a CD track: its length in 2352-byte sectors, 1/75 s each
                e_length = CLng(BitConverter.ToInt32(l_data, 32)) * 2352
                e_tags.track = BitConverter.ToInt16(l_data, 22).ToString
                Return e_length > 0
            ElseIf l_head = "RIFFWAVE" Then
                l_seconds = read_wav(l_data)
            Else
                l_seconds = read_mp3(l_data, e_tags)
            End If
            e_length = CLng(l_seconds * cls_channel.bytes_per_second)
            Return e_length > 0
        End Function

        Private Shared Function read_wav(ByVal e_data As Byte()) As Double
            Dim l_pos As Integer = 12
            Dim l_byte_rate As Integer = 0
            While l_pos + 8 <= e_data.Length
                Dim l_id As String = Encoding.ASCII.GetString(e_data, l_pos, 4)
                Dim l_size As Integer = BitConverter.ToInt32(e_data, l_pos + 4)
                If l_id = "fmt " Then l_byte_rate = BitConverter.ToInt32(e_data, l_pos + 16)
                If l_id = "data" AndAlso l_byte_rate > 0 Then Return Math.Min(l_size, e_data.Length - l_pos - 8) / l_byte_rate
                l_pos += 8 + l_size + (l_size Mod 2)
            End While
            Return 0
        End Function

        Private Shared Function read_mp3(ByVal e_data As Byte(), ByVal e_tags As AddOn.Tags.TAG_INFO) As Double
            Dim l_start As Integer = 0
            Dim l_end As Integer = e_data.Length
            If l_end >= 128 AndAlso Encoding.ASCII.GetString(e_data, l_end - 128, 3) = "TAG" Then
                l_end -= 128
                read_id3v1(e_data, l_end, e_tags)
            End If
            If Encoding.ASCII.GetString(e_data, 0, 3) = "ID3" Then
                l_start = 10 + syncsafe(e_data, 6)
                If (e_data(5) And &H10) <> 0 Then l_start += 10
                read_id3v2(e_data, Math.Min(l_start, e_data.Length), e_tags)
            End If
            ' the first frame header gives the bit rate; a Xing/Info frame gives the frame count
            For l_pos As Integer = l_start To Math.Min(l_end - 4, l_start + 65536)
                If e_data(l_pos) <> &HFF OrElse (e_data(l_pos + 1) And &HE6) <> &HE2 Then Continue For
                Dim l_version As Integer = (e_data(l_pos + 1) >> 3) And 3
                Dim l_rate_index As Integer = e_data(l_pos + 2) >> 4
                Dim l_freq_index As Integer = (e_data(l_pos + 2) >> 2) And 3
                If l_version = 1 OrElse l_rate_index = 0 OrElse l_rate_index = 15 OrElse l_freq_index = 3 Then Continue For
                Dim l_freq As Integer = sample_rates(l_freq_index) >> If(l_version = 3, 0, If(l_version = 2, 1, 2))
                Dim l_bitrate As Integer = If(l_version = 3, mpeg1_bitrates(l_rate_index), mpeg2_bitrates(l_rate_index))
                Dim l_mono As Boolean = (e_data(l_pos + 3) >> 6) = 3
                Dim l_xing As Integer = l_pos + 4 + If(l_version = 3, If(l_mono, 17, 32), If(l_mono, 9, 17))
                If l_xing + 12 <= l_end Then
                    Dim l_id As String = Encoding.ASCII.GetString(e_data, l_xing, 4)
                    If (l_id = "Xing" OrElse l_id = "Info") AndAlso (e_data(l_xing + 7) And 1) <> 0 Then
                        Return big_endian(e_data, l_xing + 8) * If(l_version = 3, 1152, 576) / l_freq
                    End If
                End If
                Return (l_end - l_pos) * 8.0 / (l_bitrate * 1000)
            Next
            Return 0
        End Function

        Private Shared Sub read_id3v1(ByVal e_data As Byte(), ByVal e_pos As Integer, ByVal e_tags As AddOn.Tags.TAG_INFO)
            e_tags.title = latin1(e_data, e_pos + 3, 30)
            e_tags.artist = latin1(e_data, e_pos + 33, 30)
            e_tags.album = latin1(e_data, e_pos + 63, 30)
            e_tags.year = latin1(e_data, e_pos + 93, 4)
            If e_data(e_pos + 125) = 0 AndAlso e_data(e_pos + 126) <> 0 Then e_tags.track = e_data(e_pos + 126).ToString
            If e_data(e_pos + 127) < AddOn.Tags.BassTags.ID3v1Genre.Length Then e_tags.genre = AddOn.Tags.BassTags.ID3v1Genre(e_data(e_pos + 127))
        End Sub

        ''' <summary>
        ''' Text frames of an ID3v2.2, 2.3 or 2.4 tag; they win over the ID3v1 tag.
        ''' </summary>
        Private Shared Sub read_id3v2(ByVal e_data As Byte(), ByVal e_end As Integer, ByVal e_tags As AddOn.Tags.TAG_INFO)
            Dim l_major As Integer = e_data(3)
            Dim l_pos As Integer = 10
            If (e_data(5) And &H40) <> 0 AndAlso l_major > 2 Then l_pos += If(l_major = 4, syncsafe(e_data, 10), 4 + big_endian(e_data, 10))
            Dim l_header As Integer = If(l_major = 2, 6, 10)
            While l_pos + l_header < e_end AndAlso e_data(l_pos) <> 0
                Dim l_id As String = Encoding.ASCII.GetString(e_data, l_pos, If(l_major = 2, 3, 4))
                Dim l_size As Integer
                If l_major = 2 Then
                    l_size = (CInt(e_data(l_pos + 3)) << 16) Or (CInt(e_data(l_pos + 4)) << 8) Or e_data(l_pos + 5)
                ElseIf l_major = 4 Then
                    l_size = syncsafe(e_data, l_pos + 4)
                Else
                    l_size = big_endian(e_data, l_pos + 4)
                End If
                If l_size <= 0 OrElse l_pos + l_header + l_size > e_end Then Exit While
                Dim l_text As String = id3v2_text(e_data, l_pos + l_header, l_size)
                If l_text <> "" Then
                    Select Case l_id
                        Case "TIT2", "TT2" : e_tags.title = l_text
                        Case "TPE1", "TP1" : e_tags.artist = l_text
                        Case "TALB", "TAL" : e_tags.album = l_text
                        Case "TCON", "TCO" : e_tags.genre = AddOn.Tags.BassTags.genre_name(l_text)
                        Case "TYER", "TYE", "TDRC" : e_tags.year = l_text
                        Case "TRCK", "TRK" : e_tags.track = l_text
                    End Select
                End If
                l_pos += l_header + l_size
            End While
        End Sub

        Private Shared Function id3v2_text(ByVal e_data As Byte(), ByVal e_pos As Integer, ByVal e_size As Integer) As String
            If e_size < 2 Then Return ""
            Dim l_encoding As Encoding
            Select Case e_data(e_pos)
                Case 1 : l_encoding = Encoding.Unicode
                Case 2 : l_encoding = Encoding.BigEndianUnicode
                Case 3 : l_encoding = Encoding.UTF8
                Case Else : l_encoding = Encoding.GetEncoding(28591)
            End Select
            Dim l_start As Integer = e_pos + 1
            Dim l_count As Integer = e_size - 1
            If e_data(e_pos) = 1 AndAlso l_count >= 2 AndAlso e_data(l_start) = &HFE Then l_encoding = Encoding.BigEndianUnicode
            If e_data(e_pos) = 1 AndAlso l_count >= 2 AndAlso (e_data(l_start) = &HFE OrElse e_data(l_start) = &HFF) Then
                l_start += 2
                l_count -= 2
            End If
            Return l_encoding.GetString(e_data, l_start, l_count).TrimEnd(ChrW(0)).Trim
        End Function

        Private Shared Function latin1(ByVal e_data As Byte(), ByVal e_pos As Integer, ByVal e_count As Integer) As String
            Return Encoding.GetEncoding(28591).GetString(e_data, e_pos, e_count).Split(ChrW(0))(0).Trim
        End Function

        Private Shared Function syncsafe(ByVal e_data As Byte(), ByVal e_pos As Integer) As Integer
            Return (CInt(e_data(e_pos)) << 21) Or (CInt(e_data(e_pos + 1)) << 14) Or (CInt(e_data(e_pos + 2)) << 7) Or e_data(e_pos + 3)
        End Function

        Private Shared Function big_endian(ByVal e_data As Byte(), ByVal e_pos As Integer) As Integer
            Return (CInt(e_data(e_pos)) << 24) Or (CInt(e_data(e_pos + 1)) << 16) Or (CInt(e_data(e_pos + 2)) << 8) Or e_data(e_pos + 3)
        End Function
    End Class

End Namespace
