''' <summary>
''' The film library's rows (one per film, keyed by its path), saved as XML by cls_video_lib.
''' mov_progress is the position reached in milliseconds, cls_video_lib.k_seen once seen to the end.
''' </summary>
Public Class ds_movie_info
    Inherits DataSet

    Public ReadOnly tbl_movie As DataTable

    Public Sub New()
        DataSetName = "ds_movie_info"
        tbl_movie = Tables.Add("tbl_movie")
        tbl_movie.Columns.Add("mov_path", GetType(String))
        tbl_movie.Columns.Add("mov_num", GetType(Integer))
        tbl_movie.Columns.Add("mov_title", GetType(String))
        tbl_movie.Columns.Add("mov_synopsis", GetType(String))
        tbl_movie.Columns.Add("mov_year", GetType(Integer))
        tbl_movie.Columns.Add("mov_duration", GetType(String))
        tbl_movie.Columns.Add("mov_realisator", GetType(String))
        tbl_movie.Columns.Add("mov_actors", GetType(String))
        tbl_movie.Columns.Add("mov_category", GetType(String))
        tbl_movie.Columns.Add("mov_url", GetType(String))
        tbl_movie.Columns.Add("mov_image", GetType(Byte()))
        tbl_movie.Columns.Add("mov_progress", GetType(Integer)).DefaultValue = 0
        tbl_movie.PrimaryKey = New DataColumn() {tbl_movie.Columns("mov_path")}
    End Sub
End Class
