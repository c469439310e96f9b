' Typed list of cls_mime_part objects built on CollectionBase: the indexer casts each stored item
' back to cls_mime_part, and add appends in insertion order.
Option Explicit On
Option Strict On

Public Class col_mime_parts
    Inherits CollectionBase

    Default Public Property item(ByVal e_index As Integer) As cls_mime_part
        Get
            Return CType(InnerList.Item(e_index), cls_mime_part)
        End Get
        Set(ByVal Value As cls_mime_part)
            InnerList.Item(e_index) = Value
        End Set
    End Property

    Sub [add](ByVal e_value As cls_mime_part)
        InnerList.Add(e_value)
    End Sub

End Class
