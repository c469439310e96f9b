''' <summary>
''' Typed list of explorer items. does_item_text_exist finds a label by exact, case-sensitive match
''' and returns False when none matches. Clone copies each item through its own Clone, so the list
''' and items are new while images stay shared. sort orders items by label through their CompareTo
''' and swallows any sort error.
''' </summary>
Public Class col_explorer_item
    Inherits CollectionBase
    Implements ICloneable

    Default Public Property item(ByVal e_index As Integer) As cls_explorer_item
        Get
            Return CType(Me.InnerList.Item(e_index), cls_explorer_item)
        End Get
        Set(ByVal Value As cls_explorer_item)
            Me.InnerList.Item(e_index) = Value
        End Set
    End Property

    Public Sub add(ByVal e_value As cls_explorer_item)
        Me.InnerList.Add(e_value)
    End Sub

    Public Function does_item_text_exist(ByVal e_text As String) As Boolean

        Dim item As cls_explorer_item

        For Each item In Me.InnerList
            If item.text = e_text Then Return True
        Next

    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim resultat As New col_explorer_item
        Dim item As cls_explorer_item

        For Each item In Me.InnerList
            resultat.add(CType(item.Clone, cls_explorer_item))
        Next

        Return resultat
    End Function

    Public Sub sort()
        Try
            Me.InnerList.Sort()
        Catch ex As Exception
        End Try
    End Sub

End Class
