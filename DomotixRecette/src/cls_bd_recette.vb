Imports ZalviVo
Imports System.Globalization

''' <summary>
''' The recipe library: the recipes of recettes.xml in the module folder, by category, and the
''' favourites kept in favorites.xml in the preferences folder. The explorer shows the categories
''' at its root and a category's recipes as its files.
''' </summary>
Public Class cls_bd_recette
    Implements ZalviVo.i_explorer
    Implements IDisposable

    Private receipts As New col_receipt
    Private categories As New List(Of String)
    Private favorites As New List(Of Integer)
    Private favorites_path As String
    Private _show_extension As Boolean

    Public Event evt_data_changed() Implements ZalviVo.i_explorer.evt_data_changed

    ''' <summary>
    ''' recettes.xml: &lt;recipes&gt;&lt;category name&gt;&lt;recipe num name difficulty cost
    ''' note time_prepare time_burn time_pause person_count image&gt; with summary, ingredients
    ''' and explanation as child elements. The image is a file of the module folder.
    ''' </summary>
    Public Sub New(ByVal e_module_directory As String, ByVal e_pref_directory As String)
        Dim l_doc As New XmlDocument
        l_doc.Load(e_module_directory & "recettes.xml")
        For Each l_category As XmlElement In l_doc.DocumentElement.SelectNodes("category")
            categories.Add(l_category.GetAttribute("name"))
            For Each l_node As XmlElement In l_category.SelectNodes("recipe")
                Dim l_receipt As New cls_receipt
                l_receipt.category = l_category.GetAttribute("name")
                l_receipt.num = CInt(l_node.GetAttribute("num"))
                l_receipt.name = l_node.GetAttribute("name")
                l_receipt.difficulty = CInt("0" & l_node.GetAttribute("difficulty"))
                l_receipt.cost = CInt("0" & l_node.GetAttribute("cost"))
                l_receipt.note = CInt("0" & l_node.GetAttribute("note"))
                l_receipt.time_prepare = l_node.GetAttribute("time_prepare")
                l_receipt.time_burn = l_node.GetAttribute("time_burn")
                l_receipt.time_pause = l_node.GetAttribute("time_pause")
                l_receipt.person_count = l_node.GetAttribute("person_count")
                l_receipt.summary = l_node.SelectSingleNode("summary").InnerText.Trim
                l_receipt.ingredients = l_node.SelectSingleNode("ingredients").InnerText.Trim
                l_receipt.explanation = l_node.SelectSingleNode("explanation").InnerText.Trim
                l_receipt.image = DomotixTools.cls_image.load_image(e_module_directory & l_node.GetAttribute("image"), False)
                receipts.add(l_receipt)
            Next
        Next

        favorites_path = e_pref_directory & "favorites.xml"
        If File.Exists(favorites_path) Then
            l_doc.Load(favorites_path)
            For Each l_node As XmlNode In l_doc.DocumentElement.SelectNodes("num")
                favorites.Add(CInt(l_node.InnerText))
            Next
        End If
        For Each l_receipt As cls_receipt In receipts
            l_receipt.is_favorite = favorites.Contains(l_receipt.num)
        Next
    End Sub

#Region "Recipes"

    ''' <summary>
    ''' Recipes whose name, summary or ingredients hold the keyword, case and accents ignored.
    ''' </summary>
    Public Function search(ByVal e_keyword As String) As col_receipt
        Dim l_result As New col_receipt
        Dim l_compare As CompareInfo = CultureInfo.InvariantCulture.CompareInfo
        Dim l_options As CompareOptions = CompareOptions.IgnoreCase Or CompareOptions.IgnoreNonSpace
        For Each l_receipt As cls_receipt In receipts
            If l_compare.IndexOf(l_receipt.name & vbLf & l_receipt.summary & vbLf & l_receipt.ingredients, e_keyword, l_options) >= 0 Then l_result.add(l_receipt)
        Next
        Return l_result
    End Function

    Public Function get_receipts_for_category(ByVal e_category As String) As col_receipt
        Dim l_result As New col_receipt
        For Each l_receipt As cls_receipt In receipts
            If l_receipt.category = e_category Then l_result.add(l_receipt)
        Next
        Return l_result
    End Function

    Public Function get_favorites() As col_receipt
        Dim l_result As New col_receipt
        For Each l_receipt As cls_receipt In receipts
            If l_receipt.is_favorite Then l_result.add(l_receipt)
        Next
        Return l_result
    End Function

    ''' <summary>
    ''' Nothing when no recipe has this number.
    ''' </summary>
    Public Function get_receipt_from_num(ByVal e_num As Integer) As cls_receipt
        For Each l_receipt As cls_receipt In receipts
            If l_receipt.num = e_num Then Return l_receipt
        Next
        Return Nothing
    End Function

#End Region

#Region "Favourites"

    Public Sub add_to_favorites(ByVal e_num As Integer)
        If favorites.Contains(e_num) Then Exit Sub
        favorites.Add(e_num)
        save_favorites(e_num, True)
    End Sub

    Public Sub remove_from_favorites(ByVal e_num As Integer)
        favorites.Remove(e_num)
        save_favorites(e_num, False)
    End Sub

    Private Sub save_favorites(ByVal e_num As Integer, ByVal e_is_favorite As Boolean)
        Dim l_receipt As cls_receipt = get_receipt_from_num(e_num)
        If Not IsNothing(l_receipt) Then l_receipt.is_favorite = e_is_favorite
        Dim l_doc As New XmlDocument
        l_doc.AppendChild(l_doc.CreateElement("favorites"))
        For Each l_num As Integer In favorites
            l_doc.DocumentElement.AppendChild(l_doc.CreateElement("num")).InnerText = l_num.ToString
        Next
        l_doc.Save(favorites_path)
        RaiseEvent evt_data_changed()
    End Sub

#End Region

#Region "i_explorer"

    Public Property root_folders() As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.root_folders
        Get
            Dim l_items As New col_explorer_item
            For Each l_category As String In categories
                Dim l_item As New cls_explorer_item
                l_item.text = l_category
                l_item.path = l_category
                l_item.type = enum_explorer_item_type.folder
                l_items.add(l_item)
            Next
            Return l_items
        End Get
        Set(ByVal value As ZalviVo.col_explorer_item)
        End Set
    End Property

    Public Property show_extension() As Boolean Implements ZalviVo.i_explorer.show_extension
        Get
            Return _show_extension
        End Get
        Set(ByVal value As Boolean)
            _show_extension = value
        End Set
    End Property

    Public Function get_folder_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.get_folder_list
        Return New col_explorer_item
    End Function

    ''' <summary>
    ''' The recipes of the category e_current_path, each with its number as path.
    ''' </summary>
    Public Function get_file_list(ByVal e_current_path As String) As ZalviVo.col_explorer_item Implements ZalviVo.i_explorer.get_file_list
        Dim l_items As New col_explorer_item
        For Each l_receipt As cls_receipt In get_receipts_for_category(e_current_path.TrimEnd("\"c))
            Dim l_item As New cls_explorer_item
            l_item.text = l_receipt.name
            l_item.path = l_receipt.num.ToString
            l_item.image = l_receipt.image
            l_item.type = enum_explorer_item_type.file
            l_item.t_info.Add(DomotixProperties.cls_listview_data.C_LIST_ITEM_NUM, l_receipt.num)
            l_items.add(l_item)
        Next
        Return l_items
    End Function

    Public Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements ZalviVo.i_explorer.does_list_loading_gonna_be_long
        Return False
    End Function

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
