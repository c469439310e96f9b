Imports DomotixTools
Imports DomotixTools.cls_tools
Imports DomotixTools.cls_plugin

Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports System.Reflection.Assembly
Imports System.Drawing.Image

''' <summary>
''' Keeps favourites in a typed DataSet and writes the whole set back to the XML file after
''' every change.
''' </summary>
Public Class cls_favorites


    Private ds As New xsd_favorites
    Private xml_path As String

    Public Sub New(ByVal e_path As String)
        Me.xml_path = e_path
        ' Writing the empty set on first use makes sure the file exists for later loads.
        If File.Exists(Me.xml_path) Then
            ds.ReadXml(Me.xml_path)
        Else
            ds.WriteXml(Me.xml_path)
        End If
    End Sub

    Public Sub add_favorite(ByVal e_result As cls_result)
        Dim drow As xsd_favorites.tbl_favoritesRow

        drow = ds.tbl_favorites.Newtbl_favoritesRow()
        ' The date is not stored, so favourites come back with no date.
        drow.fav_duration = e_result.duration
        drow.fav_img_url = e_result.image_url
        ' The rank is stored as an Integer.
        drow.fav_rank = CInt(e_result.rank)
        drow.fav_title = e_result.title
        drow.fav_url = e_result.url

        ' No check for an existing URL is made, so adding the same video twice makes two rows.
        ds.tbl_favorites.Rows.Add(drow)

        ds.WriteXml(Me.xml_path)
    End Sub

    Public Sub delete_favorite(ByVal e_result As cls_result)
        ' Quotes are doubled to keep the URL a valid filter literal. Only the first
        ' matching row is deleted. When none matches, indexing (0) throws and the
        ' exception is passed on to the caller, as are errors writing the file.
        ds.tbl_favorites.Select("fav_url='" & Replace(e_result.url, "'", "''") & "'")(0).Delete()
        ds.WriteXml(Me.xml_path)
    End Sub

    Public Function get_list() As col_result
        Dim re As New col_result

        For Each ro As xsd_favorites.tbl_favoritesRow In ds.tbl_favorites.Rows
            Dim obj_result As New cls_result
            obj_result.duration = ro.fav_duration
            obj_result.image_url = ro.fav_img_url
            ' Each thumbnail is fetched again on every call.
            obj_result.image = cls_http.instance.get_picture(ro.fav_img_url, False)
            obj_result.rank = ro.fav_rank
            obj_result.title = ro.fav_title
            obj_result.url = ro.fav_url
            re.add(obj_result)
        Next

        Return re
    End Function

End Class
