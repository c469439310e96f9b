Imports ZalviVo
Imports ZalviVo.DomotixProperties

''' <summary>
''' The music, CD and web radio tests run with the program started (it discovers the plug-ins)
''' and, while each test runs, a dialog that gives the test's answers.
''' </summary>
Public MustInherit Class music_test_base
    Implements IDisposable
    Protected dialog As test_dialog = music_test_env.dialog

    Public Sub New()
        music_test_env.init()
        dialog.install()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        dialog.Dispose()
    End Sub
End Class

''' <summary>
''' What the music, CD and web radio tests share: the program started, small tagged MP3 files, and
''' reading the modules' properties.
''' </summary>
Public Class music_test_env
    Public Shared dialog As New test_dialog
    Private Shared is_ready As Boolean

    ''' <summary>
    ''' The first time, the modules' preferences start empty, before the program starts.
    ''' </summary>
    Public Shared Sub init()
        If Not is_ready Then
            For Each l_module As String In New String() {"music", "cdaudio", "webradio"}
                Dim l_pref As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pref", l_module)
                If Directory.Exists(l_pref) Then Directory.Delete(l_pref, True)
            Next
            is_ready = True
        End If
        test_env.start_program()
        test_env.start_web()
    End Sub

    Public Shared Function prop(ByVal e_module As String, ByVal e_name As String) As Object
        Return cls_binder.get_property(e_module, e_name)
    End Function

    Public Shared Function text(ByVal e_module As String, ByVal e_name As String) As String
        Return CType(prop(e_module, e_name), cls_property_string).value
    End Function

    Public Shared Function flag(ByVal e_module As String, ByVal e_name As String) As Boolean
        Return CType(prop(e_module, e_name), cls_property_boolean).value
    End Function

    Public Shared Function list(ByVal e_module As String, ByVal e_name As String) As List(Of String)
        Dim l_values As New List(Of String)
        For Each l_item As cls_listview_data In CType(prop(e_module, e_name), cls_property_list).value
            l_values.Add(l_item.t_info(If(l_item.t_info.ContainsKey("list_item_title"), "list_item_title", "list_item_name")).ToString)
        Next
        Return l_values
    End Function

    Public Shared Function texts(ByVal e_items As col_explorer_item) As List(Of String)
        Dim l_texts As New List(Of String)
        For Each l_item As cls_explorer_item In e_items
            l_texts.Add(l_item.text)
        Next
        l_texts.Sort()
        Return l_texts
    End Function

    ''' <summary>
    ''' An MP3 file with an ID3v2.3 tag and e_seconds of 128 kb/s frames.
    ''' </summary>
    Public Shared Sub write_mp3(ByVal e_path As String, ByVal e_title As String, ByVal e_artist As String, ByVal e_album As String, ByVal e_genre As String, ByVal e_seconds As Integer)
        Dim l_frames As New MemoryStream
        For Each l_frame As String() In New String()() {New String() {"TIT2", e_title}, New String() {"TPE1", e_artist}, New String() {"TALB", e_album}, New String() {"TCON", e_genre}}
            Dim l_text As Byte() = System.Text.Encoding.GetEncoding(28591).GetBytes(l_frame(1))
            l_frames.Write(System.Text.Encoding.ASCII.GetBytes(l_frame(0)), 0, 4)
            l_frames.Write(New Byte() {0, 0, 0, CByte(l_text.Length + 1), 0, 0, 0}, 0, 7)
            l_frames.Write(l_text, 0, l_text.Length)
        Next
        Using l_file As New FileStream(e_path, FileMode.Create)
            l_file.Write(New Byte() {AscW("I"c), AscW("D"c), AscW("3"c), 3, 0, 0, 0, 0, CByte(l_frames.Length \ 128), CByte(l_frames.Length Mod 128)}, 0, 10)
            l_frames.WriteTo(l_file)
            l_file.Write(New Byte() {&HFF, &HFB, &H90, 0}, 0, 4)
            l_file.Write(New Byte(e_seconds * 16000 - 5) {}, 0, e_seconds * 16000 - 4)
        End Using
    End Sub
End Class
