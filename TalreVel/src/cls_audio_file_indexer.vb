''' <summary>
''' Feeds each file the base indexer reports, found with the given extensions and preferred
''' directory under the "audio" tag, into the shared audio library through insert_audio.
''' </summary>
Public Class cls_audio_file_indexer
    Inherits ZalviVo.cls_file_indexer_base


    Private audio_lib As cls_audio_lib

    Public Sub New(ByVal e_extensions As String, ByVal e_pref_directory As String, ByRef e_audio_lib As cls_audio_lib)

        MyBase.New(e_extensions, e_pref_directory, "audio")

        audio_lib = e_audio_lib

    End Sub


    Public Overrides Sub new_file_detected(ByVal e_file_path As String)

        audio_lib.insert_audio(e_file_path)

    End Sub


End Class
