''' <summary>
''' Typed list of explorer sources, each an i_explorer; the indexer casts every stored element back
''' to that interface.
''' </summary>
Public Class col_explorer
    Inherits CollectionBase

        Default Public Property item(ByVal e_index As Integer) As i_explorer
            Get
                Return CType(Me.InnerList.Item(e_index), i_explorer)
            End Get
            Set(ByVal Value As i_explorer)
                Me.InnerList.Item(e_index) = Value
            End Set
        End Property

        Public Sub add(ByVal e_value As i_explorer)
            Me.InnerList.Add(e_value)
        End Sub


End Class
