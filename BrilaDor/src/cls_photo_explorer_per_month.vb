' Shows the photo library as one folder per month that holds pictures. get_folder_list is called
' with an empty path and asks the library for its months. It turns each month into a folder item
' whose label gives the year, month name and picture count, and whose path is that month's date.
' get_file_list and does_list_loading_gonna_be_long parse such a path back into a year and month,
' then ask the same library for that month's pictures or its picture count. Only the root has
' folders and only month paths have files, so the view is two levels deep.
Imports ZalviVo
Namespace BrilaDor
Public Class cls_photo_explorer_per_month
    Implements i_explorer

    ' ____________________________________________________________
    Public obj_lib As cls_photo_lib

    ' ____________________________________________________________
    Public Sub New(ByVal e_directory As String, ByRef e_obj_lib As cls_photo_lib)
        obj_lib = e_obj_lib
    End Sub

    ' ____________________________________________________________
    Public Function get_file_list(ByVal e_current_path As String) As col_explorer_item Implements i_explorer.get_file_list
        ' Nothing or an empty path is the root, which holds folders only, so it gets an empty file
        ' list.
        If Not IsNothing(e_current_path) AndAlso e_current_path <> "" Then
            Dim obj_Date As Date
            ' Parsed with the invariant culture to read back the yyyy-MM-dd path made by
            ' get_folder_list; only year and month reach the library, and a path that is not a
            ' date throws here.
            obj_Date = Date.Parse(e_current_path, Globalization.CultureInfo.InvariantCulture)
            Return obj_lib.get_picture_for_period(obj_Date.Year, obj_Date.Month)
        Else
            Return New col_explorer_item
        End If
    End Function

    ' ____________________________________________________________
    Public Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements i_explorer.does_list_loading_gonna_be_long
        ' A null, empty or non-date path is always reported as quick to load.
        If IsNothing(e_path) OrElse e_path.Length = 0 Then Return False
        If IsDate(e_path) Then
            Dim d As Date
            d = Date.Parse(e_path, Globalization.CultureInfo.InvariantCulture)
            ' More than 50 pictures counts as long, so 50 gives False and 51 gives True.
            If obj_lib.get_file_nb_for_period(d.Year, d.Month) > 50 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ' ____________________________________________________________
    Public Function get_folder_list(ByVal e_current_path As String) As col_explorer_item Implements i_explorer.get_folder_list
        Dim col_temp As New col_explorer_item
        ' Only the empty root path yields folders; every month path falls through and returns the
        ' empty collection.
        Select Case e_current_path
            Case ""
                Dim i As Integer
                Dim obj_Item As cls_explorer_item
                Dim col_dates As ArrayList = obj_lib.get_month()
                Dim obj_Date As Date
                For i = 0 To col_dates.Count - 1
                    obj_Item = New cls_explorer_item
                    ' Each month entry is turned to text and parsed with the invariant culture; an
                    ' entry whose text is not a date throws and ends the listing.
                    obj_Date = Date.Parse(col_dates(i).ToString(), Globalization.CultureInfo.InvariantCulture)
                    obj_Item.type = enum_explorer_item_type.folder
                    ' The label is the year, then the current culture's month name from MonthName,
                    ' then the number of pictures of the month.
                    obj_Item.text = obj_Date.Year & " - " & MonthName(obj_Date.Month) & " (" & obj_lib.get_file_nb_for_period(obj_Date.Year, obj_Date.Month) & ")"
                    ' The path is the date as yyyy-MM-dd, which get_file_list and
                    ' does_list_loading_gonna_be_long parse back whatever the culture.
                    obj_Item.path = obj_Date.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                    col_temp.add(obj_Item)
                Next
        End Select
        Return col_temp
    End Function

    ' ____________________________________________________________
    ' ____________________________________________________________
    Public Event evt_data_changed() Implements i_explorer.evt_data_changed

    ' ____________________________________________________________
    Property root_folders() As col_explorer_item Implements i_explorer.root_folders
        Get
            ' The month view has no root folders of its own; each read returns a new empty
            ' collection.
            Return New col_explorer_item
        End Get
        Set(ByVal Value As col_explorer_item)
        End Set
    End Property

    ' ____________________________________________________________
    Property show_extension() As Boolean Implements i_explorer.show_extension
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
End Class
End Namespace
