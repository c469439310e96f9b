' Stand-in for the Yeti.MMedia library, which no registry serves: the WAV writer the CD ripper
' calls. It writes the RIFF header of the format it is given, then the PCM data, and sets the sizes
' when it is closed.
Public Class WaveWriter
    Private stream As Stream
    Private format As WaveLib.WaveFormat
    Private data_size As Integer

    Public Sub New(ByVal Output As Stream, ByVal Format As WaveLib.WaveFormat)
        stream = Output
        Me.format = Format
        write_header()
    End Sub

    Public Sub Write(ByVal buffer As Byte(), ByVal index As Integer, ByVal count As Integer)
        stream.Write(buffer, index, count)
        data_size += count
    End Sub

    Public Sub Close()
        stream.Seek(0, SeekOrigin.Begin)
        write_header()
        stream.Flush()
    End Sub

    Private Sub write_header()
        Dim l_writer As New BinaryWriter(New MemoryStream)
        l_writer.Write(Text.Encoding.ASCII.GetBytes("RIFF"))
        l_writer.Write(36 + data_size)
        l_writer.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
        l_writer.Write(16)
        l_writer.Write(format.wFormatTag)
        l_writer.Write(format.nChannels)
        l_writer.Write(format.nSamplesPerSec)
        l_writer.Write(format.nAvgBytesPerSec)
        l_writer.Write(format.nBlockAlign)
        l_writer.Write(format.wBitsPerSample)
        l_writer.Write(Text.Encoding.ASCII.GetBytes("data"))
        l_writer.Write(data_size)
        Dim l_header As Byte() = CType(l_writer.BaseStream, MemoryStream).ToArray
        stream.Write(l_header, 0, l_header.Length)
    End Sub
End Class
