''' <summary>
''' The web TV catalogue, kept in domotix_webtv.xml in the preferences folder (first taken from the
''' catalogue beside the module). As an explorer it lists all channels, the favourites, and the
''' channels by country; each item's path is the channel's number.
''' </summary>
Public Class cls_webtv_lib
    Implements ZalviVo.i_explorer

    Public Event evt_data_changed() Implements ZalviVo.i_explorer.evt_data_changed

    Private xml_path As String
    Private ds As New ds_webtv

    Public Sub New(ByVal e_pref_directory As String)
        xml_path = e_pref_directory & "domotix_webtv.xml"
        Dim l_file As String = xml_path
        If Not IO.File.Exists(l_file) Then l_file = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(cls_webtv_lib).Assembly.Location), "domotix_webtv.xml")
        Try
            ds.ReadXml(l_file)
        Catch ex As Exception
            ZalviVo.cls_log.log(ZalviVo.cls_log.enum_log_criticity.error, "Impossible de lire le catalogue webtv " & l_file & ": " & ex.Message)
        End Try
    End Sub

#Region "catalogue"

    ''' <summary>
    ''' Nothing for a number the catalogue doesn't hold.
    ''' </summary>
    Public Function get_webtv_by_num(ByVal e_num As Integer) As cls_webtv
        Dim l_row As DataRow = ds.tbl_webtv.Rows.Find(e_num)
        If IsNothing(l_row) Then Return Nothing
        Dim l_webtv As New cls_webtv(l_row("wtv_name").ToString)
        l_webtv.num = CInt(l_row("wtv_num"))
        l_webtv.country = l_row("wtv_country").ToString
        l_webtv.description = l_row("wtv_description").ToString
        l_webtv.url = l_row("wtv_url").ToString
        l_webtv.quality = l_row("wtv_quality").ToString
        If Not IsDBNull(l_row("wtv_rank")) Then l_webtv.rank = CInt(l_row("wtv_rank"))
        If Not IsDBNull(l_row("wtv_img")) Then l_webtv.img = DomotixTools.cls_image.byte_array_to_img(CType(l_row("wtv_img"), Byte()))
        Return l_webtv
    End Function

    ''' <summary>
    ''' Adds the channel at the end of the catalogue and returns its new number.
    ''' </summary>
    Public Function create_webtv(ByVal e_webtv As cls_webtv) As Integer
        Dim l_num As Integer = 1
        For Each l_existing As DataRow In ds.tbl_webtv.Rows
            l_num = Math.Max(l_num, CInt(l_existing("wtv_num")) + 1)
        Next
        Dim l_row As DataRow = ds.tbl_webtv.NewRow
        l_row("wtv_num") = l_num
        l_row("wtv_name") = e_webtv.name
        l_row("wtv_country") = e_webtv.country
        l_row("wtv_description") = e_webtv.description
        l_row("wtv_url") = e_webtv.url
        l_row("wtv_quality") = e_webtv.quality
        l_row("wtv_rank") = l_num
        l_row("wtv_favorite") = False
        If Not IsNothing(e_webtv.img) Then l_row("wtv_img") = DomotixTools.cls_image.image_to_byte_array(e_webtv.img)
        ds.tbl_webtv.Rows.Add(l_row)
        save()
        Return l_num
    End Function

    Public Sub delete_webtv(ByVal e_num As Integer)
        Dim l_row As DataRow = ds.tbl_webtv.Rows.Find(e_num)
        If IsNothing(l_row) Then Exit Sub
        ds.tbl_webtv.Rows.Remove(l_row)
        save()
    End Sub

    Public Sub add_to_favorites(ByVal e_num As Integer)
        set_field(e_num, "wtv_favorite", True)
    End Sub

    Public Sub remove_from_favorites(ByVal e_num As Integer)
        set_field(e_num, "wtv_favorite", False)
    End Sub

    Public Sub set_webtv_name(ByVal e_num As Integer, ByVal e_value As String)
        set_field(e_num, "wtv_name", e_value)
    End Sub

    Public Sub set_webtv_country(ByVal e_num As Integer, ByVal e_value As String)
        set_field(e_num, "wtv_country", e_value)
    End Sub

    Public Sub set_webtv_description(ByVal e_num As Integer, ByVal e_value As String)
        set_field(e_num, "wtv_description", e_value)
    End Sub

    Public Sub set_webtv_url(ByVal e_num As Integer, ByVal e_value As String)
        set_field(e_num, "wtv_url", e_value)
    End Sub

    Public Sub set_webtv_image(ByVal e_num As Integer, ByVal e_value As Image)
        set_field(e_num, "wtv_img", DomotixTools.cls_image.image_to_byte_array(e_value))
    End Sub

#End Region

#Region "i_explorer"

    ''' <summary>
    ''' All channels, the favourites, and the countries.
    ''' </summary>
    Public Property root_folders() As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.root_folders
        Get
            Dim l_result As New ZalviVo.col_explorer_item
            l_result.add(new_item(ZalviVo.enum_explorer_item_type.root, "Toutes les web TV", "all"))
            l_result.add(new_item(ZalviVo.enum_explorer_item_type.root, "Favoris", "favorites"))
            l_result.add(new_item(ZalviVo.enum_explorer_item_type.root, "Par pays", "country"))
            Return l_result
        End Get
        Set(ByVal value As ZalviVo.col_explorer_item)
        End Set
    End Property

    Public Property show_extension() As Boolean Implements ZalviVo.i_explorer.show_extension
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Under "country", one folder a country ("country\France").
    ''' </summary>
    Public Function get_folder_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.get_folder_list
        Dim l_result As New ZalviVo.col_explorer_item
        If e_current_path.TrimEnd("\"c) <> "country" Then Return l_result
        Dim l_countries As New List(Of String)
        For Each l_row As DataRow In ds.tbl_webtv.Rows
            If Not l_countries.Contains(l_row("wtv_country").ToString) Then l_countries.Add(l_row("wtv_country").ToString)
        Next
        l_countries.Sort()
        For Each l_country As String In l_countries
            l_result.add(new_item(ZalviVo.enum_explorer_item_type.folder, l_country, "country\" & l_country))
        Next
        Return l_result
    End Function

    ''' <summary>
    ''' The channels of "all", "favorites" or "country\&lt;country&gt;", in the catalogue's order.
    ''' </summary>
    Public Function get_file_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.get_file_list
        Dim l_path As String = e_current_path.TrimEnd("\"c)
        Dim l_result As New ZalviVo.col_explorer_item
        For Each l_row As DataRow In ds.tbl_webtv.Select("", "wtv_rank")
            Dim l_keep As Boolean
            If l_path = "all" Then
                l_keep = True
            ElseIf l_path = "favorites" Then
                l_keep = CBool(l_row("wtv_favorite"))
            Else
                l_keep = l_path = "country\" & l_row("wtv_country").ToString
            End If
            If l_keep Then
                Dim l_webtv As cls_webtv = get_webtv_by_num(CInt(l_row("wtv_num")))
                Dim l_item As ZalviVo.cls_explorer_item = new_item(ZalviVo.enum_explorer_item_type.file, l_webtv.name, l_webtv.num.ToString)
                l_item.image = l_webtv.img
                l_item.t_info.Add("list_item_country", l_webtv.country)
                l_item.t_info.Add("list_item_description", l_webtv.description)
                l_item.t_info.Add("list_item_favorite", l_row("wtv_favorite"))
                l_result.add(l_item)
            End If
        Next
        Return l_result
    End Function

    Public Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements ZalviVo.i_explorer.does_list_loading_gonna_be_long
        Return False
    End Function

#End Region

    Private Shared Function new_item(ByVal e_type As ZalviVo.enum_explorer_item_type, ByVal e_text As String, ByVal e_path As String) As ZalviVo.cls_explorer_item
        Dim l_item As New ZalviVo.cls_explorer_item
        l_item.type = e_type
        l_item.text = e_text
        l_item.path = e_path
        Return l_item
    End Function

    Private Sub set_field(ByVal e_num As Integer, ByVal e_column As String, ByVal e_value As Object)
        Dim l_row As DataRow = ds.tbl_webtv.Rows.Find(e_num)
        If IsNothing(l_row) Then Exit Sub
        l_row(e_column) = If(IsNothing(e_value), DBNull.Value, e_value)
        save()
    End Sub

    Private Sub save()
        ds.AcceptChanges()
        ds.WriteXml(xml_path)
        RaiseEvent evt_data_changed()
    End Sub

End Class

''' <summary>
''' The catalogue's rows, one per channel keyed by its number.
''' </summary>
Public Class ds_webtv
    Inherits DataSet

    Public ReadOnly tbl_webtv As DataTable

    Public Sub New()
        DataSetName = "ds_webtv"
        tbl_webtv = Tables.Add("tbl_webtv")
        tbl_webtv.Columns.Add("wtv_num", GetType(Integer))
        tbl_webtv.Columns.Add("wtv_name", GetType(String))
        tbl_webtv.Columns.Add("wtv_country", GetType(String))
        tbl_webtv.Columns.Add("wtv_description", GetType(String))
        tbl_webtv.Columns.Add("wtv_url", GetType(String))
        tbl_webtv.Columns.Add("wtv_img", GetType(Byte()))
        tbl_webtv.Columns.Add("wtv_quality", GetType(String))
        tbl_webtv.Columns.Add("wtv_rank", GetType(Integer))
        tbl_webtv.Columns.Add("wtv_favorite", GetType(Boolean)).DefaultValue = False
        tbl_webtv.PrimaryKey = New DataColumn() {tbl_webtv.Columns("wtv_num")}
    End Sub
End Class
