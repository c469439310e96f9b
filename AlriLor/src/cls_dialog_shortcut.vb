Imports ZalviVo.DomotixMethods
Imports ZalviVo.DomotixProperties


''' <summary>
''' Dialog that builds a keyboard shortcut string from one modifier and one key. After validate,
''' return_value holds the combined string; after cancel, it holds "".
''' </summary>
Public Class cls_dialog_shortcut
	Inherits cls_dialog_base

	'Propriétés
	Public message As cls_property_string
	Public list_option As cls_property_list
	Public list_keys As cls_property_list
	'Variables
	Public return_value As String

	'V Fonctions
	'V 
	'V Constructeur
	Sub New()
		MyBase.New("dialog_shortcut")
	End Sub

	'F Methodes
	'F 

	Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
		MyBase.declare_methods(e_methods)

		e_methods.add("validate", AddressOf Me.validate, "valider la sélection", "Aucun")
		e_methods.add("cancel", AddressOf Me.cancel, "annuler", "Aucun")
	End Sub

	Private Sub validate(ByVal e_param As Object, ByVal e_param2 As Object)
		' Modifier value comes first, then key value, e.g. "^" & "S" gives "^S" and "+" &
		' "{F5}" gives "+{F5}". Both lists need a current item here.
		return_value = list_option.current_item.value("list_item_value").ToString & list_keys.current_item.value("list_item_value").ToString
		Me.has_finish = True
	End Sub

	Private Sub cancel(ByVal e_param As Object, ByVal e_param2 As Object)
		return_value = ""
		Me.has_finish = True
	End Sub


	'F Propriétés
	'F 
	Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
		MyBase.declare_properties(e_properties)
		Me.message = New cls_property_string("message", Me.module_name)
		e_properties.add(Me.message)
		Me.list_keys = New cls_property_list("list_keys", Me.module_name)
		e_properties.add(Me.list_keys)
		Me.list_option = New cls_property_list("list_option", Me.module_name)
		e_properties.add(Me.list_option)
		' Must run after both list properties are created above, because fill_list writes into
		' them.
		Me.fill_list()
	End Sub

	Private Sub fill_list()
		' Cleared first so that calling declare_properties again does not duplicate the
		' entries.
		Me.list_option.clear(Nothing, Nothing)

		Dim list_data As cls_listview_data
		Dim int_index As Int16

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Aucun")
		' Empty value, so choosing "Aucun" returns only the key, e.g. "A".
		list_data.add_info("list_item_value", "")
		Me.list_option.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Maj")
		list_data.add_info("list_item_value", "+")
		Me.list_option.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Ctrl")
		list_data.add_info("list_item_value", "^")
		Me.list_option.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Alt")
		list_data.add_info("list_item_value", "%")
		Me.list_option.add_item(list_data, True)

		Me.list_keys.clear(Nothing, Nothing)

		'Touches Alpha
		For int_index = 1 To 26
			list_data = New cls_listview_data()
			' Text and value are the same letter: index 1 gives "A", index 26 gives "Z".
			list_data.add_info("list_item_text", Chr(Asc("A") + (int_index - 1)))
			list_data.add_info("list_item_value", Chr(Asc("A") + (int_index - 1)))
			Me.list_keys.add_item(list_data, True)
		Next

		'Touches Numériques
		For int_index = 0 To 9
			list_data = New cls_listview_data()
			' Digits are stored as numbers; validate's ToString turns them into "0" to "9".
			list_data.add_info("list_item_text", int_index)
			list_data.add_info("list_item_value", int_index)
			Me.list_keys.add_item(list_data, True)
		Next

		'Touches F1 à F12
		For int_index = 1 To 12
			list_data = New cls_listview_data()
			list_data.add_info("list_item_text", "F" & int_index)
			' Named keys are wrapped in braces, e.g. index 5 gives text "F5" and value "{F5}".
			list_data.add_info("list_item_value", "{F" & int_index & "}")
			Me.list_keys.add_item(list_data, True)
		Next

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Espace")
		list_data.add_info("list_item_value", " ")
		Me.list_keys.add_item(list_data, True)


		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Delete")
		' Validate returns the value column, not the label, so this entry returns "{BS}".
		list_data.add_info("list_item_value", "{BS}")
		Me.list_keys.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Suppr")
		list_data.add_info("list_item_value", "{DEL}")
		Me.list_keys.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Fleche Bas")
		list_data.add_info("list_item_value", "{DOWN}")
		Me.list_keys.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Fleche Haut")
		list_data.add_info("list_item_value", "{UP}")
		Me.list_keys.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Fleche Gauche")
		list_data.add_info("list_item_value", "{LEFT}")
		Me.list_keys.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Fleche Droite")
		list_data.add_info("list_item_value", "{RIGHT}")
		Me.list_keys.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Entrée")
		list_data.add_info("list_item_value", "{ENTER}")
		Me.list_keys.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Escape")
		list_data.add_info("list_item_value", "{ESC}")
		Me.list_keys.add_item(list_data, True)

		list_data = New cls_listview_data()
		list_data.add_info("list_item_text", "Tabulation")
		list_data.add_info("list_item_value", "{TAB}")
		Me.list_keys.add_item(list_data, True)


		' Targets are refreshed once, after every item has been added.
		Me.list_keys.update_your_target()
		Me.list_option.update_your_target()

	End Sub


End Class
