''' <summary>
''' Typed wrapper over CollectionBase for cls_receipt items; the indexer converts from the untyped
''' inner list, and add appends as is, with no check for duplicates or Nothing.
''' </summary>
Public Class col_receipt
    Inherits System.Collections.CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_receipt
        Get
            Return Me.InnerList(e_index)
        End Get
        Set(ByVal e_value As cls_receipt)
            Me.InnerList(e_index) = e_value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_receipt)
        Me.InnerList.Add(e_value)
    End Sub

End Class
