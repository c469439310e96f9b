Namespace BrilaDor
''' <summary>
''' Indexes in the background the pictures of the photo folders into the photo library.
''' </summary>
Public Class cls_photo_file_indexer
    Inherits ZalviVo.cls_file_indexer_base

    Private obj_lib As cls_photo_lib

    Public Sub New(ByVal e_extensions As String, ByVal e_pref_directory As String, ByRef e_obj_lib As cls_photo_lib)
        MyBase.New(e_extensions, e_pref_directory, "photo")
        obj_lib = e_obj_lib
    End Sub

    Public Overrides Sub new_file_detected(ByVal e_file_path As String)
        obj_lib.add_image(e_file_path)
    End Sub
End Class
End Namespace
