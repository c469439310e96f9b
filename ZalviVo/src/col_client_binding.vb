''' <summary>
''' Collection de cls_client_binding
''' </summary>
''' <remarks></remarks>
Public Class col_client_binding
    Inherits System.Collections.CollectionBase

#Region " Accessors "


    Public Default Property item(ByVal e_index As Integer) As cls_client_binding
        Get
            Return CType(InnerList.Item(e_index), cls_client_binding)
        End Get
        Set(ByVal value As cls_client_binding)
            InnerList.Item(e_index) = value
        End Set
    End Property

    Public Overloads Sub add(ByRef e_value As cls_client_binding)
        InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' ajoute un binding à la collection.
    ''' </summary>
    ''' <param name="e_property_name"></param>
    ''' <param name="e_target"></param>
    ''' <remarks></remarks>
    Public Overloads Sub add(ByVal e_property_name As String, ByRef e_target As i_bindable_target)
        Dim tmp_binding As cls_client_binding
        For Each tmp_binding In InnerList
            If tmp_binding.property_name = e_property_name Then
                'property existante.  ajout du target
                tmp_binding.targets.add(e_target)
                Return
            End If
        Next

        'la proprité n'existe pas
        Dim new_binding As New cls_client_binding
        new_binding.property_name = e_property_name
        new_binding.targets.add(e_target)
        add(new_binding)
    End Sub

    ''' <summary>
    ''' retourne un binding pour une proprité données
    ''' </summary>
    ''' <param name="e_property"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_item_by_property_name(ByVal e_property As String) As cls_client_binding
        Dim tmp_binding As cls_client_binding, _return As cls_client_binding = Nothing
        For Each tmp_binding In InnerList
            If tmp_binding.property_name = e_property Then
                'trouvé
                _return = tmp_binding
                Exit For
            End If
        Next

        'proprité introuvable
        Return _return
    End Function

    ''' <summary>
    ''' supprime une entrée dans la collection pour une proprité donnée
    ''' </summary>
    ''' <param name="e_property"></param>
    ''' <remarks></remarks>
    Public Sub remove_item_by_property_name(ByVal e_property As String)
        For index As Integer = InnerList.Count - 1 To 0 Step -1
            Dim tmp_binding As cls_client_binding = CType(InnerList(index), cls_client_binding)
            If tmp_binding.property_name = e_property Then
                InnerList.RemoveAt(index)
            End If
        Next
    End Sub

#End Region
End Class
