Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

''' <summary>
''' Question dialog. Both handlers set has_finish, and return_value tells which one ran.
''' </summary>
Public Class cls_dialog_yes_no
	Inherits cls_dialog_base

	'Propriétés
	Public message As cls_property_string 'Message de question

	'Variables
	Public return_value As Boolean = False


	'V Fonctions
	'V 
	'V Constructeur
	Sub New()
		MyBase.New("dialog_yes_no")
	End Sub

	'F Methodes
	'F 
	Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
		MyBase.declare_methods(e_methods)
		e_methods.add("do_yes", AddressOf Me.do_yes, "dire oui", "Aucun")
		e_methods.add("do_no", AddressOf Me.do_no, "dire non", "Aucun")
	End Sub

	Private Sub do_yes(ByVal e_param As Object, ByVal e_param2 As Object)
		Me.return_value = True
		Me.has_finish = True
	End Sub

	Private Sub do_no(ByVal e_param As Object, ByVal e_param2 As Object)
		Me.return_value = False
		Me.has_finish = True
	End Sub

	'F Propriétés
	'F 
	Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
		MyBase.declare_properties(e_properties)
		Me.message = New cls_property_string("message", Me.module_name)
		e_properties.add(Me.message)
	End Sub


End Class
