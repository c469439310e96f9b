' Stand-in for the CD drive, a device that can't be attached here: the drive is the folder cdrom
' beside the program (DomotixTools.cls_cd_drive), and this program inserts a disc into it or
' ejects it.
'   stub_cd insert <xmcd file> [drive folder]   writes the disc that the xmcd entry describes (its
'       track offsets and length): disc.raw, the disc's audio from sector 0 (44.1 kHz, 16-bit
'       stereo, 2352 bytes a sector; a tone a track), then a TrackNN.cda entry a track (the RIFF
'       CDDA entry Windows lists for an audio CD: track number, start sector, length in sectors),
'       in a folder beside the drive that then takes the drive's place whole, as a disc comes.
'   stub_cd eject [drive folder]                empties the drive.
Module stub_cd

    Function Main(ByVal e_args As String()) As Integer
        If e_args.Length = 0 Then
            Console.WriteLine("stub_cd insert <xmcd file> [drive folder] | eject [drive folder]")
            Return 1
        End If
        Dim l_drive As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cdrom")
        If e_args(0) = "eject" Then
            If e_args.Length > 1 Then l_drive = e_args(1)
            If Directory.Exists(l_drive) Then
                For Each l_file As String In Directory.GetFiles(l_drive)
                    File.Delete(l_file)
                Next
            End If
            Return 0
        End If
        If e_args.Length > 2 Then l_drive = e_args(2)
        insert(e_args(1), l_drive)
        Return 0
    End Function

    Private Sub insert(ByVal e_entry As String, ByVal e_drive As String)
        Dim l_offsets As New List(Of Integer)
        Dim l_length As Integer = 0
        For Each l_line As String In File.ReadAllLines(e_entry)
            Dim l_text As String = l_line.TrimStart("#"c).Trim
            If l_line.StartsWith("#") AndAlso l_text <> "" AndAlso Char.IsDigit(l_text(0)) Then l_offsets.Add(CInt(l_text))
            If l_text.StartsWith("Disc length:") Then l_length = CInt(l_text.Substring(12).Trim.Split(" "c)(0))
        Next
        l_offsets.Add(l_length * 75)
        Dim l_disc_folder As String = e_drive.TrimEnd("/"c, "\"c) & ".inserting"
        Directory.CreateDirectory(l_disc_folder)
        Using l_disc As New FileStream(Path.Combine(l_disc_folder, "disc.raw"), FileMode.Create)
            For l_track As Integer = 0 To l_offsets.Count - 2
                write_tone(l_disc, (l_offsets(l_track + 1) - l_offsets(l_track)) * 588, 440 * (l_track + 2) / 2)
            Next
        End Using
        For l_track As Integer = 0 To l_offsets.Count - 2
            Dim l_start As Integer = l_offsets(l_track) - 150
            Dim l_sectors As Integer = l_offsets(l_track + 1) - l_offsets(l_track)
            Using l_writer As New BinaryWriter(File.Create(Path.Combine(l_disc_folder, "Track" & (l_track + 1).ToString("00") & ".cda")))
                l_writer.Write(Text.Encoding.ASCII.GetBytes("RIFF"))
                l_writer.Write(36)
                l_writer.Write(Text.Encoding.ASCII.GetBytes("CDDAfmt "))
                l_writer.Write(24)
                l_writer.Write(CShort(1))
                l_writer.Write(CShort(l_track + 1))
                l_writer.Write(&H12345678)
                l_writer.Write(l_start)
                l_writer.Write(l_sectors)
                l_writer.Write(msf(l_start + 150))
                l_writer.Write(msf(l_sectors))
            End Using
        Next
        If Directory.Exists(e_drive) Then Directory.Delete(e_drive, True)
        Directory.Move(l_disc_folder, e_drive)
    End Sub

    ''' <summary>
    ''' Frames, seconds, minutes, 0: a position in sectors (75 a second) as the entry keeps it.
    ''' </summary>
    Private Function msf(ByVal e_sectors As Integer) As Integer
        Return (e_sectors Mod 75) Or ((e_sectors \ 75 Mod 60) << 8) Or ((e_sectors \ 4500) << 16)
    End Function

    Private Sub write_tone(ByVal e_disc As Stream, ByVal e_samples As Integer, ByVal e_frequency As Double)
        Dim l_buffer(e_samples * 4 - 1) As Byte
        For l_sample As Integer = 0 To e_samples - 1
            Dim l_value As Short = CShort(3000 * Math.Sin(2 * Math.PI * e_frequency * l_sample / 44100))
            Dim l_bytes As Byte() = BitConverter.GetBytes(l_value)
            l_buffer(l_sample * 4) = l_bytes(0)
            l_buffer(l_sample * 4 + 1) = l_bytes(1)
            l_buffer(l_sample * 4 + 2) = l_bytes(0)
            l_buffer(l_sample * 4 + 3) = l_bytes(1)
        Next
        e_disc.Write(l_buffer, 0, l_buffer.Length)
    End Sub

End Module
