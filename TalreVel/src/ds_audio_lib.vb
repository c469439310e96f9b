''' <summary>
''' The rows of the music library (what lorvelor_audio.mdb holds under Jet), kept as XML: one row a
''' file, keyed by its path.
''' </summary>
Public Class ds_audio_lib
    Inherits DataSet

    Public ReadOnly tbl_audio As DataTable

    Public Sub New()
        DataSetName = "ds_audio_lib"
        tbl_audio = Tables.Add("tbl_audio")
        For Each l_column As String In New String() {"au_path", "au_title", "au_artist", "au_album", "au_genre", "au_duration"}
            tbl_audio.Columns.Add(l_column, GetType(String))
        Next
        tbl_audio.PrimaryKey = New DataColumn() {tbl_audio.Columns("au_path")}
    End Sub
End Class
