Imports System.IO
Imports System.Text
Public Class cls_mp3_writer

    Private Shared _hasID3Tag As Boolean = False


    ''' <summary>
    ''' Ecrit les tags d'un mp3 TagV1.
    ''' </summary>
    ''' <param name="path">Chemin du fichier</param>
    ''' <param name="artist">Artiste</param>
    ''' <param name="title">Titre de la chanson</param>
    ''' <param name="album">Album</param>
    ''' <param name="year">Annee (4 chiffres seulement!)</param>
    ''' <param name="comment">Ajoute un petit commentaire (28 caracteres max)</param>
    ''' <param name="genre">Genre (voir table des genres ID3)</param>
    ''' <param name="TrackNumber">Numero de piste</param>
    Public Shared Sub write_mp3tag(ByVal path As String, ByVal artist As String, ByVal title As String, ByVal album As String, ByVal year As String, ByVal comment As String, ByVal genre As Byte, ByVal TrackNumber As Byte)

        ' ID3v1 field sizes are title, artist and album 30 bytes, year 4, and comment 28. The
        ' comment is kept to 28 so byte 125 stays zero and byte 126 counts as the track number
        ' (ID3v1.1).
        If title.Length > 30 Then title = title.Substring(0, 30)
        If artist.Length > 30 Then artist = artist.Substring(0, 30)
        If album.Length > 30 Then album = album.Substring(0, 30)
        If year.Length > 4 Then year = year.Substring(0, 4)
        If comment.Length > 28 Then comment = comment.Substring(0, 28)

        Dim i As Integer
        Dim enc As ASCIIEncoding
        Dim inputStream As FileStream
        ' Unused bytes stay zero, which pads each text field.
        Dim mp3tag(128) As Byte
        For i = 0 To mp3tag.Length - 1
            mp3tag(i) = 0
        Next

        ' One byte per character, so a field never exceeds its truncated length. Non-ASCII
        ' characters become "?".
        enc = New ASCIIEncoding
        Dim bytes() As Byte = enc.GetBytes("TAG")
        Array.Copy(bytes, 0, mp3tag, 0, bytes.Length)
        bytes = enc.GetBytes(title.Trim)
        ' Offsets are 0 "TAG", 3 title, 33 artist, 63 album, 93 year, 97 comment, 126 track
        ' and 127 genre.
        Array.Copy(bytes, 0, mp3tag, 3, bytes.Length)
        bytes = enc.GetBytes(artist.Trim)
        Array.Copy(bytes, 0, mp3tag, 33, bytes.Length)
        bytes = enc.GetBytes(album.Trim)
        Array.Copy(bytes, 0, mp3tag, 63, bytes.Length)
        bytes = enc.GetBytes(year.Trim)
        Array.Copy(bytes, 0, mp3tag, 93, bytes.Length)
        bytes = enc.GetBytes(comment.Trim)
        Array.Copy(bytes, 0, mp3tag, 97, bytes.Length)
        mp3tag(126) = TrackNumber
        mp3tag(127) = genre

        ' The file must already exist. Open and I/O errors are not caught here and reach the
        ' caller.
        inputStream = New FileStream(path, FileMode.Open)
        Try

        'Check whether this file already ends with a tag
        _hasID3Tag = False
        ' A file shorter than 128 bytes cannot hold a tag, and seeking 128 back from its end
        ' would fail.
        If inputStream.Length >= 128 Then
            Dim header(2) As Byte
            inputStream.Seek(-128, SeekOrigin.End)
            inputStream.Read(header, 0, 3)
            _hasID3Tag = (enc.GetString(header) = "TAG")
        End If

        If _hasID3Tag Then
            'We already have a tag in the file, overwrite it.
            inputStream.Seek(-128, SeekOrigin.End)
        Else
            'No tag yet, add it and set the flag.
            inputStream.Seek(0, SeekOrigin.End)
        End If

        ' Exactly 128 bytes are written, either over the old tag or appended after the audio
        ' data.
        inputStream.Write(mp3tag, 0, 128)
        Finally
            inputStream.Close()
        End Try

        _hasID3Tag = True
    End Sub

End Class
