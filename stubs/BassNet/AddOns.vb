' Stand-in for Bass.Net (see Bass.vb): the format add-ons the audio player calls. Each opens its
' stream through the same reader; a file this stand-in can't read gives 0, as BASS does.

Namespace Un4seen.Bass.AddOn.Wma
    Public NotInheritable Class BassWma
        ''' <summary>
        ''' A file, or a stream on the web (the address a playlist points at).
        ''' </summary>
        Public Shared Function BASS_WMA_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As BASSStream) As Integer
            Return cls_channel.open(file)
        End Function
    End Class
End Namespace

Namespace Un4seen.Bass.AddOn.Cd
    Public NotInheritable Class BassCd
        ''' <summary>
        ''' A track of the disc, from its .cda entry in the drive.
        ''' </summary>
        Public Shared Function BASS_CD_StreamCreateFile(ByVal file As String, ByVal flags As BASSStream) As Integer
            Return cls_channel.open(file)
        End Function

        Public Shared Function BASS_CD_Release(ByVal drive As Integer) As Boolean
            Return True
        End Function
    End Class
End Namespace

Namespace Un4seen.Bass.AddOn.Flac
    Public NotInheritable Class BassFlac
        Public Shared Function BASS_FLAC_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As BASSStream) As Integer
            Return cls_channel.open(file)
        End Function
    End Class
End Namespace

Namespace Un4seen.Bass.AddOn.Ape
    Public NotInheritable Class BassApe
        Public Shared Function BASS_APE_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As BASSStream) As Integer
            Return cls_channel.open(file)
        End Function
    End Class
End Namespace

Namespace Un4seen.Bass.AddOn.Alac
    Public NotInheritable Class BassAlac
        Public Shared Function BASS_ALAC_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As BASSStream) As Integer
            Return cls_channel.open(file)
        End Function
    End Class
End Namespace

Namespace Un4seen.Bass.AddOn.Aac
    Public NotInheritable Class BassAac
        Public Shared Function BASS_MP4_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As BASSStream) As Integer
            Return cls_channel.open(file)
        End Function
    End Class
End Namespace

Namespace Un4seen.Bass.AddOn.Mpc
    Public NotInheritable Class BassMpc
        Public Shared Function BASS_MPC_StreamCreateFile(ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As BASSStream) As Integer
            Return cls_channel.open(file)
        End Function
    End Class
End Namespace
