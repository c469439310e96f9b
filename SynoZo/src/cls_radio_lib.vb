' Keeps a web radio list in an XML file, loaded into a DataSet, and shows it to an explorer as
' category folders holding radio files. download_data must run before browsing or editing. It
' fetches the list and logos only when the XML file is missing, then loads ds and raises the
' data-changed event. Browsing returns empty collections while ds is unset. Edits act on the first
' table and rewrite the whole XML file after each change. Each radio is keyed by wr_num, which
' also names its logo file num.jpg in logo_directory.
Imports System.IO
Imports ZalviVo
Imports DomotixTools

Public Class cls_radio_lib
	Implements i_explorer

	Public ds As DataSet
	Private _server_url As String = ""
	''' <summary>
	''' Asks the web service once for the base URL. If the call throws, the error is logged and the
	''' value stays empty, so the next read retries. File names are appended directly, so the value
	''' is expected to end with a slash.
	''' </summary>
	Private Readonly Property server_url() As String
		Get
			If _server_url = "" Then
				Dim t_ws_webradio As New SynoZo.ws_webradio.ws_webradio
				Try
					_server_url = t_ws_webradio.get_logo_directory()
				Catch ex As Exception
					cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérer l'url du dossier des webradios: " + ex.message) 
				End Try
			End If
			Return _server_url
		End Get
	End Property
	Dim webradio_file_url As String
	Public logo_directory As String
	Public webradio_directory As String
	Public xml_path As String
	'Map les fonctions de i_explorer
	Private Event evt_clear_cache() Implements i_explorer.evt_data_changed
	Private _show_extension As Boolean = False
	''' <summary>
	''' e_directory is concatenated without a separator, so it must end with one: "C:\d\" gives
	''' "C:\d\webradio.xml" and "C:\d\logo". Reading server_url here makes the web service call at
	''' construction.
	''' </summary>
	Public Sub New(ByVal e_directory As String)
		webradio_file_url = server_url & "webradio.xml"
		xml_path = e_directory & "webradio.xml"
		webradio_directory = e_directory
		logo_directory = e_directory & "logo"
	End Sub
	''' <summary>
	''' Path "all" selects every row. Otherwise the part before the first backslash is the category,
	''' with quotes doubled for the DataTable expression, so "Rock\x" filters on wr_category =
	''' 'Rock'. Each item's path is the stream URL, and its logo is loaded from num.jpg.
	''' </summary>
	Public Function get_file_list(ByVal e_current_path As String) As col_explorer_item Implements i_explorer.get_file_list
		Dim ret As New col_explorer_item
		If IsNothing(ds) = True Then
			Return ret
		End If
		If ds.Tables.Count = 0 Then
			Return ret
		End If
		'On remplit la liste avec tous les items correspondant à la catégorie spécifiée dans le chemin courant
		Dim filter As String
		Dim temp_split() As String = e_current_path.Split(New Char() {"\"c})
		If e_current_path = "all" Then
			filter = "1=1"
		Else
			filter = "wr_category = '" & Replace(temp_split(0), "'", "''") & "'"
		End If
		Dim item As DataRow
		For Each item In ds.Tables(0).Select(filter)
			Dim t_webradio As New cls_explorer_item
			t_webradio.text = item("wr_nom").ToString
			t_webradio.path = item("wr_url").ToString
			t_webradio.t_info.Add("list_item_num", item("wr_num").ToString)
			t_webradio.type = enum_explorer_item_type.file
			t_webradio.image = cls_image.load_image(logo_directory & "\" & item("wr_num").ToString & ".jpg", False)
			ret.add(t_webradio)
		Next
		ret.sort()
		Return ret
	End Function
	''' <summary>
	''' Categories are flat, so there are never subfolders.
	''' </summary>
	Public Function get_folder_list(ByVal e_current_path As String) As col_explorer_item Implements i_explorer.get_folder_list
		Return New col_explorer_item
	End Function
	''' <summary>
	''' Builds one folder per category, deduplicated on display text. Text longer than 2 chars is
	''' recased ("ROCK" becomes "Rock"), so "rock" and "ROCK" merge, keeping the path of whichever
	''' row came first. The set accessor ignores its value.
	''' </summary>
	Public Property root_folders() As col_explorer_item Implements i_explorer.root_folders
		Get
			Dim ret As New col_explorer_item
			If IsNothing(ds) = True Then
				Return ret
			End If
			If ds.Tables.Count = 0 Then
				Return ret
			End If
			Dim t_webradio As New cls_explorer_item
			For Each item As DataRow In ds.Tables(0).Rows
				t_webradio = New cls_explorer_item
				t_webradio.path = item("wr_category").ToString
				t_webradio.text = item("wr_category").ToString
				If t_webradio.text.Length > 2 Then
					t_webradio.text = t_webradio.text.Substring(0, 1).ToUpper + t_webradio.text.Substring(1).ToLower
				End If
				t_webradio.type = enum_explorer_item_type.folder
				If ret.does_item_text_exist(t_webradio.text) = False Then
					ret.add(t_webradio)
				End If
			Next
			' Adds the extra "Toutes" folder, whose "all" path makes get_file_list return every
			' radio.
			t_webradio = New cls_explorer_item
			t_webradio.path = "all"
			t_webradio.text = "Toutes"
			t_webradio.type = enum_explorer_item_type.folder
			ret.add(t_webradio)
			ret.sort()
			Return ret
		End Get
		Set(ByVal Value As col_explorer_item)

		End Set
	End Property
	''' <summary>
	''' Takes the first row with this URL. With no match, indexing the empty result throws to the
	''' caller, unlike the numeric overload. The ByRef argument is not modified.
	''' </summary>
	Public Function get_obj_radio(ByRef e_radio_url As String) As cls_radio
		Dim ret As New cls_radio
		Dim t_radio As DataRow = ds.Tables(0).Select("wr_url = '" & Replace(e_radio_url, "'", "''") & "'")(0)
		ret.num = CInt(t_radio("wr_num"))
		ret.name = t_radio("wr_nom").ToString
		ret.url = e_radio_url
		ret.category = t_radio("wr_category").ToString

		Dim logo_path As String = logo_directory & "\" & ret.num & ".jpg"
		' image stays Nothing when no logo file exists.
		If IO.File.Exists(logo_path) Then
			ret.image = cls_image.load_image(logo_path, False)
		End If

		t_radio = Nothing
		Return ret
	End Function
	''' <summary>
	''' Any failure, including an unknown number, is logged and a default cls_radio (num 0, empty
	''' fields) is returned instead of throwing.
	''' </summary>
	Public Function get_obj_radio(ByRef e_radio_num As Integer) As cls_radio
		Dim ret As New cls_radio
		Try
			Dim t_radio As DataRow = ds.Tables(0).Select("wr_num = '" & e_radio_num & "'")(0)
			ret.num = CInt(t_radio("wr_num"))
			ret.name = t_radio("wr_nom").ToString
			ret.url = t_radio("wr_url").ToString
			ret.category = t_radio("wr_category").ToString

			Dim logo_path As String = logo_directory & "\" & ret.num & ".jpg"
			If IO.File.Exists(logo_path) Then
				ret.image = cls_image.load_image(logo_path, False)
			End If

			t_radio = Nothing
		Catch ex As Exception
			cls_log.log(cls_log.enum_log_criticity.error, "Impossible de récupérer les informations sur la webradio no " & e_radio_num)
		End Try
		Return ret
	End Function
	''' <summary>
	''' An existing XML file is reused as is and nothing is downloaded. Only when it is absent are
	''' the list and the logos fetched. ds is rebuilt from disk in both cases.
	''' </summary>
	Public Function download_data() As Boolean
		If IO.Directory.Exists(logo_directory) = False Then
			IO.Directory.CreateDirectory(logo_directory)
		End If
		If IO.File.Exists(xml_path) = False Then
			If cls_http.instance.download_file(webradio_file_url, xml_path) = False Then
				cls_binder.dialog_manager.show_info(cls_translation.get_translation("webradio", "unable_to_download_list"))
				Return False
			Else
				'On télécharge les logos
				Dim t_xml_doc As New Xml.XmlDocument
				t_xml_doc.Load(xml_path)
				' Each child of the root is one radio record, and its wr_num element gives the
				' logo name. The result of each logo download is not checked.
				For Each t_item As Xml.XmlNode In t_xml_doc.DocumentElement.ChildNodes
					For Each t_sub_item As Xml.XmlNode In t_item.ChildNodes
						If t_sub_item.Name = "wr_num" Then
							Dim t_logo_url As String = server_url & "radio_logo/" & t_sub_item.InnerText & ".jpg"
							Dim t_path As String = logo_directory & "\" & t_sub_item.InnerText & ".jpg"
							' A number containing path segments such as ..\ would resolve outside
							' logo_directory, so such entries are logged and skipped. Existing
							' logos are not downloaded again.
							If is_in_logo_directory(t_path) = False Then
								cls_log.log(cls_log.enum_log_criticity.error, "Numéro de webradio invalide: " & t_sub_item.InnerText)
							ElseIf IO.File.Exists(t_path) = False Then
								cls_http.instance.download_file(t_logo_url, t_path)
							End If
						End If
					Next
				Next
			End If
		End If
		' A new DataSet replaces the old one, so unsaved in-memory changes give way to the file
		' contents.
		ds = New DataSet
		ds.ReadXml(xml_path)
		RaiseEvent evt_clear_cache()
		Return True
	End Function
	Public Property show_extension() As Boolean Implements i_explorer.show_extension
		Get
			Return _show_extension
		End Get
		Set(ByVal Value As Boolean)
			_show_extension = Value
		End Set
	End Property
	Public Function does_list_loading_gonna_be_long(ByVal e_path As String) As Boolean Implements i_explorer.does_list_loading_gonna_be_long
		Return False
	End Function
	''' <summary>
	''' Appends a separator to the base so a sibling such as "C:\d\logo2\1.jpg" does not pass as
	''' inside "C:\d\logo\". Invalid paths make GetFullPath throw, which yields False.
	''' </summary>
	Private Function is_in_logo_directory(ByVal e_path As String) As Boolean
		Try
			Dim t_base As String = IO.Path.GetFullPath(logo_directory).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
			Dim t_full As String = IO.Path.GetFullPath(e_path)
			Return t_full.StartsWith(t_base, StringComparison.OrdinalIgnoreCase)
		Catch ex As Exception
			Return False
		End Try
	End Function
#Region "Data"
	''' <summary>
	''' Throws if no row has this number. AcceptChanges removes the deleted row before the file is
	''' rewritten.
	''' </summary>
	Public Sub delete(ByVal e_radio_num As Integer)
		ds.Tables(0).Select("wr_num = '" & e_radio_num & "'")(0).Delete()
    	ds.AcceptChanges()
    	ds.WriteXml(xml_path)
	End Sub
	''' <summary>
	''' The row gets a fresh number and wr_enable "true", and is saved before any logo is fetched.
	''' The logo lookup uses the radio name, and the new number is returned.
	''' </summary>
	Public Function add_radio(ByVal e_radio As cls_radio, Optional ByVal e_add_logo As Boolean = True) As Integer
		Dim t_row As DataRow = ds.Tables(0).NewRow
		Dim num As Integer = create_radio_num()
		t_row("wr_num") = num
		t_row("wr_enable") = "true"
		t_row("wr_nom") = e_radio.name
		t_row("wr_category") = e_radio.category
		t_row("wr_url") = e_radio.url
		ds.Tables(0).Rows.Add(t_row)
		ds.Tables(0).AcceptChanges()
		ds.WriteXml(xml_path)

		'Creation du logo
		If e_add_logo = True Then
			cls_radio_logo_searcher.create_radio_logo(logo_directory & "\" & num.ToString & ".jpg", e_radio.name)
		End If
		Return num
	End Function
	''' <summary>
	''' Like the other setters, this throws when the number is absent and rewrites the whole file.
	''' </summary>
	Public Sub set_radio_name(ByVal e_radio_num As Integer, ByVal e_name As String)
    Dim t_row As DataRow = ds.Tables(0).Select("wr_num = '" & e_radio_num.ToString & "'")(0)
    t_row("wr_nom") = e_name
    ds.AcceptChanges()
    ds.WriteXml(xml_path)
	End Sub
  Public Sub set_radio_category(ByVal e_radio_num As Integer, ByVal e_category As String)
    Dim t_row As DataRow = ds.Tables(0).Select("wr_num = '" & e_radio_num.ToString & "'")(0)
    t_row("wr_category") = e_category
    ds.AcceptChanges()
    ds.WriteXml(xml_path)
  End Sub
  Public Sub set_radio_url(ByVal e_radio_num As Integer, ByVal e_url As String)
    Dim t_row As DataRow = ds.Tables(0).Select("wr_num = '" & e_radio_num.ToString & "'")(0)
    t_row("wr_url") = e_url
    ds.AcceptChanges()
    ds.WriteXml(xml_path)
  End Sub
	''' <summary>
	''' Creates a placeholder radio with an empty URL and the translated "misc" category, then
	''' returns its number.
	''' </summary>
	Public Function create_radio(ByVal e_name As String) As Integer
		Dim t_row As DataRow = ds.Tables(0).NewRow
    Dim radio_num As Integer = create_radio_num()
		t_row("wr_num") = radio_num
		t_row("wr_enable") = "true"
		t_row("wr_nom") = e_name
		t_row("wr_category") = cls_translation.get_translation("webradio", "misc")
		t_row("wr_url") = ""
		ds.Tables(0).Rows.Add(t_row)
		ds.Tables(0).AcceptChanges()
		ds.WriteXml(xml_path)
    Return radio_num
	End Function
  ''' <summary>
  ''' Starts at 999 plus the row count and steps up to the first unused number. With rows 1000, 1001
  ''' and 1002, it starts at 1002, finds it taken, and returns 1003.
  ''' </summary>
  Private Function create_radio_num() As Integer
    Dim t_num As Integer = 999 + ds.Tables(0).Rows.Count
    Do While ds.Tables(0).Select("wr_num = '" & t_num.ToString & "'").Length > 0
      t_num = t_num + 1
    Loop
    Return t_num
  End Function
#End Region

End Class
