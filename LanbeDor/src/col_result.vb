''' <summary>
''' Typed list of cls_result built on CollectionBase: the default item property casts stored entries
''' back to cls_result, and add appends to the end.
''' </summary>
Public Class col_result
  Inherits System.Collections.CollectionBase

#Region "CONSTRUCTEUR/DESTRUCTEUR"
  Public Sub New()

  End Sub
#End Region

#Region "PROPRIETES"
  Default Public Property item(ByVal e_index As Integer) As cls_result
    Get
      Return CType(Me.InnerList.Item(e_index), cls_result)
    End Get
    Set(ByVal Value As cls_result)
      Me.InnerList.Item(e_index) = Value
    End Set
  End Property
#End Region

#Region "FUNCTION"
  Public Sub add(ByVal e_value As cls_result)
    Me.InnerList.Add(e_value)
  End Sub
#End Region

End Class
