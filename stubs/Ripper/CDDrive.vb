' Stand-in for the Ripper library (raw reads of an audio CD), which no registry serves. The drive
' is the CD stand-in (stubs/cd): a folder holding, for an inserted disc, one .cda entry a track
' (track number, start sector and length in sectors, as Windows lists an audio CD) and disc.raw,
' the disc's audio from sector 0 (44.1 kHz, 16-bit stereo, 2352 bytes a sector).

Public Class DataReadEventArgs
    Inherits EventArgs
    Public ReadOnly Data As Byte()
    Public ReadOnly DataSize As UInteger

    Public Sub New(ByVal e_data As Byte(), ByVal e_size As UInteger)
        Data = e_data
        DataSize = e_size
    End Sub
End Class

Public Delegate Sub CdDataReadEventHandler(ByVal sender As Object, ByVal ea As DataReadEventArgs)

Public Class CDDrive
    Private Const sector_size As Integer = 2352
    Private drive_root As String
    Private is_locked As Boolean
    ''' <summary>
    ''' The table of contents: start sector and length of each track, in track order.
    ''' </summary>
    Private starts, lengths As New List(Of Integer)

    ''' <summary>
    ''' Drive is the drive's root, as cls_cd_drive gives it.
    ''' </summary>
    Public Function Open(ByVal Drive As String) As Boolean
        drive_root = Drive
        Return Directory.Exists(drive_root)
    End Function

    Public Function IsCDReady() As Boolean
        Return Not IsNothing(drive_root) AndAlso Directory.Exists(drive_root) AndAlso Directory.GetFiles(drive_root, "*.cda").Length > 0
    End Function

    Public Function Refresh() As Boolean
        starts.Clear()
        lengths.Clear()
        If Not IsCDReady() Then Return False
        Dim l_toc As New SortedList(Of Integer, Integer())
        For Each l_file As String In Directory.GetFiles(drive_root, "*.cda")
            Dim l_entry As Byte() = File.ReadAllBytes(l_file)
            l_toc(BitConverter.ToInt16(l_entry, 22)) = New Integer() {BitConverter.ToInt32(l_entry, 28), BitConverter.ToInt32(l_entry, 32)}
        Next
        For Each l_track As Integer() In l_toc.Values
            starts.Add(l_track(0))
            lengths.Add(l_track(1))
        Next
        Return True
    End Function

    Public Function LockCD() As Boolean
        is_locked = IsCDReady()
        Return is_locked
    End Function

    Public Function UnLockCD() As Boolean
        is_locked = False
        Return True
    End Function

    Public Sub Close()
        UnLockCD()
        drive_root = Nothing
    End Sub

    Public Function GetNumTracks() As Integer
        Return starts.Count
    End Function

    ''' <summary>
    ''' Length of a track (from 1) in whole seconds.
    ''' </summary>
    Public Function GetSeconds(ByVal track As Integer) As Integer
        If track < 1 OrElse track > starts.Count Then Return -1
        Return lengths(track - 1) \ 75
    End Function

    ''' <summary>
    ''' The CDDB query of the disc: its disc id, the track count, each track's offset in frames
    ''' (start sector plus the 150 of the lead-in) and the disc's length in seconds.
    ''' </summary>
    Public Function GetCDDBQuery() As String
        If starts.Count = 0 Then Throw New InvalidOperationException("No disc")
        Dim l_sum As Integer = 0
        Dim l_offsets As New Text.StringBuilder
        For Each l_start As Integer In starts
            For Each l_digit As Char In ((l_start + 150) \ 75).ToString
                l_sum += AscW(l_digit) - 48
            Next
            l_offsets.Append(" " & (l_start + 150))
        Next
        Dim l_end As Integer = (starts(starts.Count - 1) + lengths(starts.Count - 1) + 150) \ 75
        Dim l_id As Long = (CLng(l_sum Mod 255) << 24) Or (CLng(l_end - (starts(0) + 150) \ 75) << 8) Or starts.Count
        Return l_id.ToString("x8") & " " & starts.Count & l_offsets.ToString & " " & l_end
    End Function

    ''' <summary>
    ''' Reads a track's sectors from the disc and hands them on in blocks; the bytes read.
    ''' </summary>
    Public Function ReadTrack(ByVal track As Integer, ByVal DataReadEvent As CdDataReadEventHandler, ByVal ProgressEvent As EventHandler) As Integer
        If track < 1 OrElse track > starts.Count OrElse Not File.Exists(Path.Combine(drive_root, "disc.raw")) Then Return -1
        Dim l_total As Long = CLng(lengths(track - 1)) * sector_size
        Dim l_read As Long = 0
        Using l_disc As New FileStream(Path.Combine(drive_root, "disc.raw"), FileMode.Open, FileAccess.Read)
            l_disc.Seek(CLng(starts(track - 1)) * sector_size, SeekOrigin.Begin)
            Dim l_buffer(16 * sector_size - 1) As Byte
            While l_read < l_total
                Dim l_count As Integer = l_disc.Read(l_buffer, 0, CInt(Math.Min(l_buffer.Length, l_total - l_read)))
                If l_count <= 0 Then Exit While
                l_read += l_count
                DataReadEvent.Invoke(Me, New DataReadEventArgs(l_buffer, CUInt(l_count)))
            End While
        End Using
        Return CInt(l_read)
    End Function
End Class
