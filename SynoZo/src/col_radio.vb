''' <summary>
''' Typed list of cls_radio built on CollectionBase. The indexer and get_item_by_index both cast the
''' stored object, and add appends without any checks.
''' </summary>
Public Class col_radio
	Inherits CollectionBase
	Default Public Property item(ByVal e_index As Integer) As cls_radio
		Get
			Return CType(Me.InnerList(e_index), cls_radio)
		End Get
		Set(ByVal Value As cls_radio)
			Me.InnerList(e_index) = Value
		End Set
	End Property

	Public Sub add(ByVal e_value As cls_radio)
		Me.InnerList.Add(e_value)
	End Sub

	Public Function get_item_by_index(ByVal e_index As Integer) As cls_radio
		Return CType((Me.InnerList(e_index)), cls_radio)
	End Function
End Class
