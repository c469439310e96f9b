''' <summary>
''' Images of one layout. They are disposed with the collection.
''' </summary>
Public Class col_image
    Inherits CollectionBase
    Implements IDisposable

#Region "Accesseurs"
    Default Public Property item(ByVal e_index As Integer) As Image
        Get
            'l'index peut ne pas exister si le layout est en cours d'initialisation
            If e_index < InnerList.Count Then
                Return CType(InnerList.Item(e_index), Image)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Image)
            InnerList.Item(e_index) = Value
        End Set
    End Property
#End Region

#Region "Ajout d'une image (seulement dans le constructeur de cls_screen_layout"
    Public Sub add(ByVal e_value As Image)
        InnerList.Add(e_value)
    End Sub
#End Region


#Region "Destruction"
    ''' <summary>
    ''' Disposes each image. Slots are set to Nothing, so Count is unchanged.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dim i_image As Integer
        For i_image = InnerList.Count - 1 To 0 Step -1
            CType(InnerList.Item(i_image), Image).Dispose()
            InnerList.Item(i_image) = Nothing
        Next
    End Sub
#End Region

End Class
