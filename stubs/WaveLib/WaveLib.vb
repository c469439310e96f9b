' Stand-in for the WaveLib library, which no registry serves: the PCM format description that
' Yeti's WaveWriter writes in a WAV header.
Public Class WaveFormat
    Public wFormatTag As Short = 1
    Public nChannels As Short
    Public nSamplesPerSec As Integer
    Public nAvgBytesPerSec As Integer
    Public nBlockAlign As Short
    Public wBitsPerSample As Short

    Public Sub New(ByVal rate As Integer, ByVal bits As Integer, ByVal channels As Integer)
        nChannels = CShort(channels)
        nSamplesPerSec = rate
        wBitsPerSample = CShort(bits)
        nBlockAlign = CShort(channels * bits \ 8)
        nAvgBytesPerSec = rate * nBlockAlign
    End Sub
End Class
