Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

''' <summary>
''' Dialog for reordering a list of texts. After validate, return_value holds the texts in the
''' order of their index.
''' </summary>
Public Class cls_dialog_sorter
	Inherits cls_dialog_base

	'Propriétés
	Public message As cls_property_string
	Public WithEvents list As cls_property_list

	'Variables
	Public return_value As ArrayList

	'V Fonctions
	'V 
	'V Constructeur
	Sub New()
		MyBase.New("dialog_sorter")
	End Sub

	'F Methodes
	'F 
	Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
		MyBase.declare_methods(e_methods)
		e_methods.add("validate", AddressOf Me.validate, "Valider les modifications", "Aucun")
		e_methods.add("activate", AddressOf Me.activate, "activer l'élément courant pour déplacement ou valdier position", "Aucun")
	End Sub

	Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)

		' Insert needs each item's index to be no greater than the number already inserted,
		' e.g. with indexes visited as 0,2,1 the second Insert throws. The capacity argument
		' does not add slots.
		Dim new_list As ArrayList = New ArrayList(list.value.Count)
		Dim list_data As cls_listview_data
		For Each list_data In list.value
			new_list.Insert(list_data.index, list_data.t_info("list_item_text"))
		Next

		return_value = new_list
		Me.has_finish = True
	End Sub

	Private Sub activate(ByVal e_param As Object, ByVal e_param2 As Object)
		'on active l'index (remonté par une cellule de list) 
		If Me.list.value.activated_index = CType(e_param, Int32) Then
			Me.list.value.activated_index = -1
		Else
			Me.list.value.activated_index = CType(e_param, Int32)
		End If
	End Sub

	'F Propriétés
	'F 
	Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
		MyBase.declare_properties(e_properties)
		Me.message = New cls_property_string("message", Me.module_name)
		Me.list = New cls_property_list("list", Me.module_name)
		e_properties.add(Me.message)
		e_properties.add(Me.list)
	End Sub

	Public Sub create_list(ByVal e_values As Collections.ArrayList)
		Me.list.clear(Nothing, Nothing)

		Dim int_index As Int32
		Dim list_data As cls_listview_data

		For int_index = 0 To e_values.Count - 1
			list_data = New cls_listview_data
			' index is zero-based; list_item_index is one-based for display, e.g. the third
			' value has index 2 and shows 3.
			list_data.index = int_index
			list_data.add_info("list_item_text", e_values(int_index))
			list_data.add_info("list_item_index", int_index + 1)
			Me.list.add_item(list_data, True)
		Next
	End Sub

End Class
