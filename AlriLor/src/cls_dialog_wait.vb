Imports ZalviVo.DomotixProperties
Imports ZalviVo.DomotixMethods

''' <summary>
''' Dialog that only shows a message. It adds no methods, so nothing in this class sets
''' has_finish.
''' </summary>
Public Class cls_dialog_wait
	Inherits cls_dialog_base

	'Propriétés
	Public message As cls_property_string

	'V Fonctions
	'V 
	'V Constructeur
	Sub New()
		MyBase.New("dialog_wait")
	End Sub

	'F Methodes
	'F 
	Public Overrides Sub declare_methods(ByRef e_methods As col_methods)
		MyBase.declare_methods(e_methods)
	End Sub

	'F Propriétés
	'F 
	Public Overrides Sub declare_properties(ByRef e_properties As col_properties)
		MyBase.declare_properties(e_properties)
		Me.message = New cls_property_string("message", Me.module_name)
		e_properties.add(Me.message)
	End Sub

End Class
