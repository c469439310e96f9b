Imports System.IO
Imports ZalviVo

Namespace BrilaDor
''' <summary>
''' The photo library: each picture indexed, under the month of its file date, kept in xsd_photo
''' (picture_lib.xml in the preference folder), and its thumbnail in cls_vignette's database.
''' e_directory must end with a separator.
''' </summary>
Public Class cls_photo_lib
    Private xml_path As String
    Private ds As New xsd_photo
    Private obj_vignette As cls_vignette

    Public Sub New(ByVal e_directory As String)
        xml_path = e_directory & "picture_lib.xml"
        If File.Exists(xml_path) Then
            Try
                ds.ReadXml(xml_path)
            Catch ex As Exception
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de lire la base photo: " & ex.Message)
            End Try
        End If
        obj_vignette = New cls_vignette(e_directory)
    End Sub

    ''' <summary>
    ''' A thumbnail database that can't be reached is logged; the library goes on without it.
    ''' </summary>
    Private Function thumb(ByVal e_action As Func(Of Object)) As Object
        Try
            Return e_action()
        Catch ex As Exception
            cls_log.log(cls_log.enum_log_criticity.debug, "Base des vignettes photo indisponible: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A picture already in the library keeps its month; only its thumbnail is made again.
    ''' </summary>
    Public Sub add_image(ByVal e_path As String)
        e_path = system_path(e_path)
        SyncLock ds
            If IsNothing(ds.tbl_photo.FindBypict_path(e_path)) Then
                Dim l_row As xsd_photo.tbl_photoRow = ds.tbl_photo.Newtbl_photoRow
                l_row.pict_path = e_path
                l_row.pict_date = File.GetLastWriteTime(e_path)
                ds.tbl_photo.Rows.Add(l_row)
                ds.WriteXml(xml_path)
            End If
        End SyncLock
        thumb(Function() obj_vignette.create_thumb(e_path))
    End Sub

    ''' <summary>
    ''' Each picture under one path: where the system's separator is not "\", each "\" becomes it
    ''' and doubled separators are collapsed.
    ''' </summary>
    Private Shared Function system_path(ByVal e_path As String) As String
        If Path.DirectorySeparatorChar = "\"c Then Return e_path
        Return e_path.Replace("\", Path.DirectorySeparatorChar).Replace(Path.DirectorySeparatorChar & Path.DirectorySeparatorChar, Path.DirectorySeparatorChar)
    End Function

    Public Sub delete_thumb(ByVal e_path As String)
        e_path = system_path(e_path)
        thumb(Function()
                  obj_vignette.delete_thumb(e_path)
                  Return Nothing
              End Function)
    End Sub

    Public Sub reset_db()
        SyncLock ds
            ds.tbl_photo.Clear()
            ds.WriteXml(xml_path)
        End SyncLock
        thumb(Function()
                  obj_vignette.empty_db()
                  Return Nothing
              End Function)
    End Sub

    ''' <summary>
    ''' The months that hold pictures, latest first, as "yyyy-MM-01".
    ''' </summary>
    Public Function get_month() As ArrayList
        Dim l_months As New ArrayList
        For Each l_row As xsd_photo.tbl_photoRow In rows_for_period(0, 0)
            Dim l_month As String = l_row.pict_date.ToString("yyyy-MM-01", Globalization.CultureInfo.InvariantCulture)
            If Not l_months.Contains(l_month) Then l_months.Add(l_month)
        Next
        l_months.Sort()
        l_months.Reverse()
        Return l_months
    End Function

    Public Function get_picture_for_period(ByVal e_year As Integer, ByVal e_month As Integer) As col_explorer_item
        Dim l_result As New col_explorer_item
        For Each l_row As xsd_photo.tbl_photoRow In rows_for_period(e_year, e_month)
            Dim l_item As New cls_explorer_item
            l_item.type = enum_explorer_item_type.file
            l_item.path = l_row.pict_path
            l_item.text = Path.GetFileNameWithoutExtension(l_row.pict_path)
            l_item.image = thumb(Function() obj_vignette.get_thumb(l_row.pict_path))
            l_result.add(l_item)
        Next
        Return l_result
    End Function

    Public Function get_file_nb_for_period(ByVal e_year As Integer, ByVal e_month As Integer) As Integer
        Return rows_for_period(e_year, e_month).Count
    End Function

    ''' <summary>
    ''' The pictures of one month in date order; year 0 gives all of them.
    ''' </summary>
    Private Function rows_for_period(ByVal e_year As Integer, ByVal e_month As Integer) As List(Of xsd_photo.tbl_photoRow)
        Dim l_rows As New List(Of xsd_photo.tbl_photoRow)
        SyncLock ds
            For Each l_row As xsd_photo.tbl_photoRow In ds.tbl_photo.Rows
                If e_year = 0 OrElse (l_row.pict_date.Year = e_year AndAlso l_row.pict_date.Month = e_month) Then l_rows.Add(l_row)
            Next
        End SyncLock
        l_rows.Sort(Function(a, b) a.pict_date.CompareTo(b.pict_date))
        Return l_rows
    End Function
End Class
End Namespace
