' Stores named two-argument callbacks, each with a description of itself and of its parameters, in
' a list that can be searched by name. Callers fill a col_methods through add, which wraps each
' delegate in a cls_method, then find an entry by name and invoke its method field with two
' objects.
Namespace DomotixMethods
    Public Class cls_method

        Public name As String
        Public description As String
        Public param_description As String
        Public param_description2 As String
        Public method As dlg_method
        Public Delegate Sub dlg_method(ByVal e_param As Object, ByVal e_param2 As Object)

        Public Sub New(ByVal e_name As String, ByVal e_method As dlg_method, ByVal e_description As String, ByVal e_param_description As String, ByVal e_param2_description As String)
            method = e_method
            name = e_name
            description = e_description
            param_description = e_param_description
            param_description2 = e_param2_description
        End Sub

        Public Sub New(ByVal e_name As String, ByVal e_method As dlg_method, ByVal e_description As String, ByVal e_param_description As String)
            ' The four-argument form sets the second parameter description to an empty string.
            Me.New(e_name, e_method, e_description, e_param_description, "")
        End Sub

    End Class


    Public Class col_methods
        Inherits CollectionBase

        Default Public Property item(ByVal e_index As Integer) As cls_method
            Get
                ' InnerList holds Object, so the value is converted to cls_method on return, and
                ' an index outside the list throws from the inner list.
                Return Me.InnerList(e_index)
            End Get
            Set(ByVal Value As cls_method)
                Me.InnerList(e_index) = Value
            End Set
        End Property

        Public Function get_item_from_name(ByVal e_method_name As String) As cls_method
            Dim i As Integer

            ' The scan runs in insertion order, so with duplicate names the first match wins, and
            ' if nothing matches the function returns Nothing.
            For i = 0 To Me.InnerList.Count - 1
                If (Me.item(i).name = e_method_name) Then
                    Return Me.item(i)
                End If

            Next i

        End Function

        Public Function does_method_exists(ByVal e_method_name As String) As Boolean
            Dim i As Integer

            For i = 0 To Me.InnerList.Count - 1
                ' This uses the same exact-name scan as get_item_from_name, so True here means
                ' that lookup returns an item.
                If (Me.item(i).name = e_method_name) Then
                    Return True
                End If

            Next i


            Return False
        End Function

        ''' <summary>
        ''' Neither add overload checks for an existing name, so adding the same name twice stores
        ''' both entries.
        ''' </summary>
        Public Overloads Sub add(ByVal e_method_name As String, ByRef e_method As cls_method.dlg_method, ByVal e_description As String, ByVal e_param_description As String)
            InnerList.Add(New cls_method(e_method_name, e_method, e_description, e_param_description))
        End Sub

        Public Overloads Sub add(ByVal e_method_name As String, ByRef e_method As cls_method.dlg_method, ByVal e_description As String, ByVal e_param_description As String, ByVal e_param2_description As String)
            InnerList.Add(New cls_method(e_method_name, e_method, e_description, e_param_description, e_param2_description))
        End Sub

    End Class

End Namespace
