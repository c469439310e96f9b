''' <summary>
''' Collection de cls_server_binding
''' </summary>
''' <remarks></remarks>
Public Class col_server_binding
    Inherits System.Collections.CollectionBase

#Region " Accessors "


    ''' <summary>
    ''' Items are stored untyped in InnerList and cast back to cls_server_binding when read.
    ''' </summary>
    Public Default Property item(ByVal e_index As Integer) As cls_server_binding
        Get
            Return CType(InnerList.Item(e_index), cls_server_binding)
        End Get
        Set(ByVal value As cls_server_binding)
            InnerList.Item(e_index) = value
        End Set
    End Property

    Public Overloads Sub add(ByRef e_value As cls_server_binding)
        InnerList.Add(e_value)
    End Sub

    ''' <summary>
    ''' Keeps at most one binding per property name and each client IP once per binding. For
    ''' example, add("x","a") twice leaves one binding holding ["a"], and a following add("x","b")
    ''' makes it ["a","b"].
    ''' </summary>
    Public Overloads Sub add(ByVal e_property_name As String, ByVal e_client_ip As String)
        Dim tmp_binding As cls_server_binding

        'ajout du client à un lien existant
        For Each tmp_binding In InnerList
            If tmp_binding.property_name = e_property_name Then
                For index_ip As Integer = 0 To tmp_binding.client_ip.Count - 1
                    If tmp_binding.client_ip(index_ip).ToString = e_client_ip Then
                        Return
                    End If
                Next
                tmp_binding.client_ip.Add(e_client_ip)
                Return
            End If
        Next

        Dim new_binding As New cls_server_binding
        new_binding.property_name = e_property_name
        new_binding.client_ip.Add(e_client_ip)
        ' When no binding exists for the name, the new one goes through the ByRef overload.
        add(new_binding)
    End Sub

    ''' <summary>
    ''' Returns the first binding whose property name matches, or Nothing if there is none.
    ''' </summary>
    Public Function get_item_by_property_name(ByVal e_property As String) As cls_server_binding
        Dim tmp_binding As cls_server_binding, _return As cls_server_binding = Nothing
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
    ''' Removes the IP from every binding, but a binding left with no IPs stays in the collection.
    ''' </summary>
    Public Sub remove_items_for_ip(ByVal e_ip As String)
        Dim index_item As Integer
        For index_item = 0 To InnerList.Count - 1
            Dim tmp_binding As cls_server_binding = CType(InnerList(index_item), cls_server_binding)
            If tmp_binding.client_ip.Contains(e_ip) Then
                tmp_binding.client_ip.Remove(e_ip)
            End If
        Next
    End Sub

#End Region
End Class
