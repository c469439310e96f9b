Imports ZalviVo

Imports System.Xml
Imports System.Xml.Schema

''' <summary>
''' Shared store of control property values, kept in controls_viewstate.xml. init must run
''' first, since ds is Nothing before it.
''' </summary>
Public Class cls_view_state
	Shared xml_path As String
	Shared ds As ds_viewstate
	Private Shared viewstate_cleared As Boolean = False

	Public Shared Sub init(ByVal e_directory As String)
		' The directory is joined without a separator, so it must end with one, e.g.
		' "C:\data\".
		xml_path = e_directory & "controls_viewstate.xml"
		ds = New ds_viewstate

		If IO.File.Exists(xml_path) Then

			Try
				' If reading fails, the error is logged and the dataset keeps whatever loaded.
				ds.ReadXml(xml_path)
			Catch ex As Exception
				Call cls_log.log(cls_log.enum_log_criticity.error, _
				"Impossible de charger le fichier " & xml_path & vbCrLf & ex.Message)
			End Try
		End If

	End Sub

	Public Shared Sub store_viewstate(ByVal e_ctrl As String, ByVal e_property_name As String, ByVal e_value As String)
		' Once cleared, every later store is ignored for the rest of the process.
		If viewstate_cleared Then Exit Sub
		'supprime l'ancienne valeur s'il y a lieu
		Dim rows() As ds_viewstate.tbl_viewstateRow = CType(ds.tbl_viewstate.Select("vs_ctrl_name = '" & Replace(e_ctrl, "'", "''") & "' and vs_property = '" & Replace(e_property_name, "'", "''") & "'"), ds_viewstate.tbl_viewstateRow())
		If rows.Length > 0 Then
			' Only the first match is removed, then a new row is added, keeping one row per
			' control and property.
			rows(0).Delete()
			ds.AcceptChanges()
		End If

		'crée un nouvel enregistrement
		Dim the_row As ds_viewstate.tbl_viewstateRow

		the_row = ds.tbl_viewstate.Newtbl_viewstateRow()
		the_row.vs_ctrl_name = e_ctrl
		the_row.vs_property = e_property_name
		the_row.vs_value = e_value
		ds.tbl_viewstate.Rows.Add(the_row)
		ds.AcceptChanges()

		'Save the file
		Try
			' Write errors are ignored; the value still stays in memory.
			ds.WriteXml(xml_path)
		Catch ex As Exception

		End Try
	End Sub

	Public Shared Function get_viewstate(ByVal e_ctrl As String, ByVal e_property_name As String) As String
		Dim rows() As ds_viewstate.tbl_viewstateRow = CType(ds.tbl_viewstate.Select("vs_ctrl_name = '" & Replace(e_ctrl, "'", "''") & "' and vs_property = '" & Replace(e_property_name, "'", "''") & "'"), ds_viewstate.tbl_viewstateRow())

		If rows.Length > 0 Then
			Return rows(0).vs_value
		Else
			' Returns "" when nothing is stored, which looks the same as a stored empty value.
			Return ""
		End If
	End Function

	Public Shared Sub clear_viewstate()
		ds.Tables(0).Clear()
		ds.AcceptChanges()
		Try
			ds.WriteXml(xml_path)
		Catch ex As Exception

		End Try

		viewstate_cleared = True
	End Sub
End Class
